' Copies a parsed GEDCOM record array into a fresh output array, routing each input record by its
' full tag path. The path is rebuilt for each record from per-level tag names kept in module
' arrays, so records must arrive in file order, with each record's parent level seen before it.
' Every path, listed or not, is handed to recnochange together with the input cursor i and the
' output cursor j. Afterwards the output array is shrunk past its trailing empty slots. Any
' exception is logged with stack traces and ends the program through stopprog.
Imports gedcompare_7._3.commonconstandstrucs

Module conv_in_famyx
    Const modnum As Integer = 22
    'lokale variables
    Dim currentlevel As Integer 'level 0 is het totale level, level 1 is het 0-level, level 2 is het 1-level,enz...
    ''' <summary>
    ''' Holds the last tag name seen at each record level, indexed directly by the record's level (0
    ''' to 9). A record deeper than level 9 raises an out-of-range error, which the handler logs
    ''' before stopping.
    ''' </summary>
    Dim level(9) As String
    ''' <summary>
    ''' Entry n is the space-joined path from level 0 down to level n. For example, a level-1 NAME
    ''' record under a level-0 INDI record gives "INDI NAME". Entries deeper than the current record
    ''' may be stale until a record at that level overwrites them.
    ''' </summary>
    Dim totallevel(9) As String
    ''' <summary>
    ''' Module-level cursors: i walks recsin and j tracks the output position. Both are passed to
    ''' recnochange for every record.
    ''' </summary>
    Dim i As Integer
    Dim j As Integer
    Dim actiondone As Boolean
    Dim dsn As Integer

    Dim numnames As Integer = 0
    ''' <summary>
    ''' These flags are module fields, so they keep their values between calls. The conversion
    ''' resets them at its start, but numnames is not reset there.
    ''' </summary>
    Dim livingfound As Boolean = False
    Dim deatfound As Boolean = False
    Dim isindi As Boolean = False

    ''' <summary>
    ''' Fills recsout from recsin, which is read from index 1 upward. recsin(1) must be a level-0
    ''' record, because every deeper path is built on totallevel(0).
    ''' </summary>
    Public Sub conversion_in_famyx(ByVal fsname As String, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim fileref As String
        Try
            ' Allocates slots 0..1000, replacing whatever the caller passed in. Only slots 1..1000
            ' get empty data, since records are used from index 1.
            ReDim recsout(1000)
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next i

            ' Stops the program when the first record is not level 0. Before stopping, it shows
            ' the localized general error with that record's level, tag name and data.
            If recsin(1).level <> 0 Then 'het eerste record van het bestand moet level nul hebben , eventueel zijn er parameters op ingevoegd
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) + vbCr + CStr(recsin(1).level) + " " + Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(1).tag), 2) + " " + recsin(1).data)
                stopprog(True)
            End If
            ' Both cursors start at the first record, and the flags are cleared so that no state
            ' carries over from an earlier conversion.
            i = 1
            j = 1
            deatfound = False
            livingfound = False
            isindi = False

            Do While i <= recsin.GetUpperBound(0)

                ' Normalizes missing data to an empty string, so that later string handling of
                ' this record sees "" instead of Nothing.
                If recsin(i).data Is Nothing Then
                    recsin(i).data = ""
                End If
                If i > recsin.GetUpperBound(0) Then
                    Exit Do
                End If
                ' The record's level picks both the slot in level and the parent entry used to
                ' build the path.
                currentlevel = recsin(i).level
                If currentlevel = 0 Then
                    ' The tag name is the gedtags enum member name without its first character. A
                    ' level-0 record starts a new path on its own.
                    level(0) = Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    ' Keeps only the text before the first space. The test is > 0, so a space at
                    ' position 0 does not shorten the name.
                    If level(currentlevel).IndexOf(" ") > 0 Then
                        level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    End If
                    ' Worked example: a level-2 DATE record following "INDI BIRT" gives "INDI BIRT
                    ' DATE". If a record skips a level, for example level 0 followed directly by
                    ' level 2, the parent entry is whatever an earlier record left there, or
                    ' Nothing.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) + " " + level(currentlevel)
                End If

                ' Reset for each record before dispatch. Nothing in this method sets it to True.
                actiondone = False
                fileref = totallevel(currentlevel)
                ' Each listed case, and Case Else, makes the same recnochange call with the same
                ' arguments. The output therefore does not depend on which path matched; the
                ' listed paths only name the expected tags explicitly.
                Select Case fileref

                    Case "USER _VAR5"
                        recnochange(i, j, recsin, recsout)

                    Case "USER _VAR4"
                        recnochange(i, j, recsin, recsout)

                    Case "USER _VAR3"
                        recnochange(i, j, recsin, recsout)

                    Case "USER _VAR2"
                        recnochange(i, j, recsin, recsout)

                    Case "USER _VAR1"
                        recnochange(i, j, recsin, recsout)

                    Case "USER NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI _TITL3"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI _TITL2"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI _PATR"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI TITL"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI SEX"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI _EMAIL"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI PHON"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI ADDR"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI ADDR STAE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI ADDR POST"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI ADDR CTRY"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI RESI ADDR CITY"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI OCCU"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI OCCU NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NAME"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NAME _ALIA"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NAME SURN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NAME NICK"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI NAME GIVN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI FAMS"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI FAMC"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT SOUR TITL"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI DEAT CTRY"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR SOUR"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR SOUR TITL"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR RELI"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHR CTRY"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHAN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI CHAN DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BURI CTRY"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT TIME"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT SOUR"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT SOUR TITL"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "INDI BIRT CTRY"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM WIFE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI _CHUR"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI SOUR"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI RELI()"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI RELI"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR SOUR"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR SOUR TITL"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR SOUR TEXT"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR SOUR REFN"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR NOTE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR NOTE CONT"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR NOTE CONC"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM HUSB"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM DIV"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM DIV PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM DIV DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM CHIL"
                        recnochange(i, j, recsin, recsout)

                    Case Else
                        recnochange(i, j, recsin, recsout)

                End Select
                ' Only i is advanced here, by exactly one input record per pass. j moves only as
                ' far as recnochange moves it.
                i = i + 1
            Loop

            ' Starts at the top slot and walks down past slots whose level and tag are both 0,
            ' which slots that were never written still hold. Example: if the last written slot is
            ' 250, slots 251..1000 are dropped and the upper bound becomes 250. A real final
            ' record with level 0 and tag value 0 would be dropped as well.
            j = recsout.GetUpperBound(0)
            Do While recsout(j).level = 0 And recsout(j).tag = 0
                j = j - 1
            Loop
            ' Preserve keeps slots 0..j with their contents while releasing the unused tail.
            ReDim Preserve recsout(j)

        Catch ex As Exception
            ' Logs the message and stack trace to fnumlog. It then logs the inner exception when
            ' there is one, or the current environment stack otherwise, before stopping the
            ' program with stopprog(True).
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex.Message & ex.StackTrace, fnumlog, Nothing, True, True)
            If Not ex.InnerException Is Nothing Then
                logsconsolelog(ex.InnerException.ToString & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
            Else
                logsconsolelog(Environment.StackTrace, fnumlog, Nothing, True, True)
            End If
            stopprog(True)
        End Try
    End Sub
End Module
