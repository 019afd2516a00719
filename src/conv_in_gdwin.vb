''' <summary>
''' Converts an array of GEDCOM records, indexed from 1, into a new output array by walking the
''' input once and dispatching each record on its tag path. The path joins the tags of a record and
''' its ancestors, rebuilt in the module-level level and totallevel arrays from each record's level
''' number, so input must start at level 0 and levels must stay within 0 to 9. The main loop owns
''' both cursors: i in the input and j, the next free output slot. Handlers get both ByRef, advance
''' j past what they write, and proc_sour also moves i over the records it takes. Unlisted paths go
''' to recnochange, INDI CHAN with its DATE and TIME records are dropped, and the output is cut to
''' its filled length at the end.
''' </summary>
Module conv_in_gdwin
    Private Const modnum As Integer = 22

    ''' <summary>
    ''' Tag name per level for the current branch; a level above 9 raises an exception, which the
    ''' Catch block handles.
    ''' </summary>
    Private level(9) As String
    ''' <summary>
    ''' Path strings per level, such as "INDI BIRT SOUR"; entry n is built from entry n-1.
    ''' </summary>
    Private totallevel(9) As String
    Private currentlevel As Integer
    Private livingfound As Boolean = False
    Private deatfound As Boolean = False
    Private isindi As Boolean = False

    Private i As Integer
    Private j As Integer

    Private actiondone As Boolean
    Private dsn As Integer
    Private numnames As Integer = 0

Public Sub conversion_in_gdwin(ByVal fsname As String, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        Try
            ' Output starts with room for 1000 records and j is the next free slot, counted from
            ' 1. The main loop adds more before the handlers, which write at most one slot past j,
            ' can pass its end.
            ReDim recsout(1000)
            ' Slots within the first 1000 start with empty data, so a slot filled without setting
            ' data, such as the MARR from proc_famordi, holds an empty string.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next
            ' The first record must be level 0, or there is no parent path to build on.
            If recsin(1).level <> 0 Then
                MsgBox(taalfile.getvalue("_Generalerrormessage") & vbCr & _
                    recsin(1).level.ToString & " " & _
                    Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(1).tag), 2) & " " & _
                    recsin(1).data)

                stopprog(True)
            End If

            i = 1
            j = 1

            deatfound = False
            livingfound = False
            isindi = False

            'conversions are independant of version
            While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 1)
                ' Fixed in the caller's array, so later handlers never see Nothing data.
                If recsin(i).data Is Nothing Then
                    recsin(i).data = ""
                End If
                currentlevel = recsin(i).level
                ' Example: "0 INDI", "1 BIRT", "2 SOUR" give the paths "INDI", "INDI BIRT" and
                ' "INDI BIRT SOUR". Mid drops the first character of the enum name, so TBIRT
                ' becomes BIRT. Stale deeper entries from earlier branches do no harm, because
                ' only entry n-1 is read.
                If currentlevel = 0 Then
                    level(0) = Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid([Enum].GetName(GetType(commonconstandstrucs.gedtags), recsin(i).tag), 2)
                    If level(currentlevel).IndexOf(" ") > 0 Then
                        level(currentlevel) = Microsoft.VisualBasic.Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    End If
                    totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                End If

                actiondone = False 'is this rec already transcribed

                '------------------------------------------------------start with specials. First independent from versions------------

                Select Case totallevel(currentlevel)
                    Case "INDI BIRT SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BIRT WITN" 'this woukld be strange
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI BURI SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BURI WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI CHAN"
                        'niet transporteren

                    Case "INDI CHAN DATE", "INDI CHAN DATE TIME"
                        'niet transporteren

                    Case "INDI CREM SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI CREM WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI CHR SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI CHR WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI DEAT SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI DEAT WITN"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI NAME ALIA"
                        proc_indialia(i, j, recsin, recsout)

                    Case "FAM MARB SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM MARR"
                        proc_fammarr(i, j, recsin, recsout)

                    Case "FAM MARR SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM ORDI"
                        proc_famordi(i, j, recsin, recsout)

                    Case "FAM ORDI RELI"
                        ' The RELI value becomes note text: gedouttext(48), passed through
                        ' upfirst, then a space and the record's data.
                        rectonote(i, j, recsin, recsout, upfirst(gedouttext(48)) & " " & recsin(i).data, False)

                    Case "FAM ORDI SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM ORDI SOUR REFN"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM DIV SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case Else
                        recnochange(i, j, recsin, recsout)

                End Select

                i = i + 1
            End While

            ' j is one past the last filled slot, so this keeps slots 0 to j-1.
            ReDim Preserve recsout(-1 + j)


        Catch myerror As Exception
            ' Any exception, including a level above 9, ends up here and is logged before
            ' stopprog.
            logsconsolelog("Een fout weerhoudt het systeemervan verder te gaan, gebruik de gegevens op het volgende scherm om de fout te melden", fnumlog, Nothing, True, True)
            logsconsolelog(myerror.ToString, fnumlog, Nothing, True, True)
            stopprog(True)
        End Try


    End Sub

    Private Sub proc_indialia(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The alias is not written at j but as a level 1 ALIA record at output slot 2, after the
        ' insertgedcomrec call there; j still moves on by one.
        insertgedcomrec(recsout, 2, -1, 1)
        recsout(2).level = 1
        recsout(2).tag = commonconstandstrucs.gedtags.TALIA
        recsout(2).data = recsin(i).data
        j = j + 1
    End Sub
    Private Sub proc_witn(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' Keeps the level and data but sets the tag to WITN.
        recsout(j).level = recsin(i).level
        recsout(j).tag = commonconstandstrucs.gedtags.TWITN
        recsout(j).data = recsin(i).data
        j = j + 1
    End Sub
    Private Sub proc_fammarr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The MARR record goes through recnochange first; a level 2 TYPE Civil record then follows
        ' it at j as recnochange leaves it.
        recnochange(i, j, recsin, recsout)
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TTYPE
        recsout(j).data = "Civil"
        j = j + 1
    End Sub


    Private Sub proc_famordi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' The ORDI record becomes two output records, a level 1 MARR and a level 2 TYPE Religious,
        ' so j moves by two.
        recsout(j).level = 1
        recsout(j).tag = commonconstandstrucs.gedtags.TMARR
        j = j + 1
        recsout(j).level = 2
        recsout(j).tag = commonconstandstrucs.gedtags.TTYPE
        recsout(j).data = "Religious"
        j = j + 1
    End Sub
    Private Sub proc_sour(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim k As Integer

        k = i
        ' The SOUR record itself is handled first; k then scans the records after it.
        recnochange(i, j, recsin, recsout)
        k = k + 1
        Do While k <= recsin.GetUpperBound(0)
            ' Only the tag is checked, not the level: each following DATA, PAGE, QUAY or ROLE
            ' record is passed straight to recnochange without path dispatch, and the first other
            ' tag ends the scan.
            Select Case recsin(k).tag
                Case commonconstandstrucs.gedtags.TDATA, commonconstandstrucs.gedtags.TPAGE, _
                    commonconstandstrucs.gedtags.TQUAY, commonconstandstrucs.gedtags.TROLE
                    recnochange(k, j, recsin, recsout)
                Case Else
                    Exit Do
            End Select
            k = k + 1
        Loop
        ' The main loop adds 1 next. Example: SOUR at 10, PAGE at 11, QUAY at 12, NOTE at 13. The
        ' scan stops with k at 13, i becomes 12, and the loop resumes at 13.
        i = k - 1
    End Sub

End Module
