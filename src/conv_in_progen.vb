''' <summary>
''' Rewrites a GEDCOM record array into another dialect by copying records from recsin to recsout
''' and renaming, merging, moving or dropping some of them on the way. conversion_in_progen walks
''' the input with the module-level cursor i and the output cursor j. For each record it builds the
''' blank-separated path of tags from its level-0 ancestor down, and picks a handler by that path.
''' Each handler takes i and j ByRef, writes at j and advances j once per record written, and may
''' advance i to consume following input records, leaving i on the last one it used because the main
''' loop adds one. Some handlers instead insert records at earlier output slots or further ahead in
''' the input. The cursors and the level arrays are module state, so calls must not overlap.
''' </summary>
Module conv_in_progen
    Private Const modnum As Integer = 22
    ''' <summary>
    ''' i is the input cursor and j the next free output slot; the main loop passes these fields to
    ''' every handler by reference, so handler changes carry back into the loop.
    ''' </summary>
    Private currentlevel, i, j As Integer
    Private numnames As Integer = 0
    Private actiondone As Boolean
    Private dsn As Integer
    ''' <summary>
    ''' level(n) holds the tag of the latest record seen at level n and totallevel(n) the path down
    ''' to it, so levels 0 to 9 fit; a deeper record raises an index error that the Catch below logs
    ''' before stopping.
    ''' </summary>
    Private level(9) As String
    Private totallevel(9) As String
    Private livingfound As Boolean = False
    Private deatfound As Boolean = False
    Private isindi As Boolean = False


    Public Sub conversion_in_progen(ByVal fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal dsnin As Integer)
        '******************************************************************
        '*                                                                *
        '*  subroutine to transform ind records to gedcompare dialect     *
        '*  backward and , hopefully also forward                         *
        '*  input:      file name                                         *
        '*              input array of data records                       *
        '*              input datasetnumber (this will be obsolute        *
        '*              later on when we can find it from recsin          *
        '*  output:     output array of records in progen dialect         *
        '*  written: aug 2019                                             *
        '*  last change sept 2019                                         *
        '*                                                                *
        '******************************************************************

        Try
            dsn = dsnin

            ' Output starts with room for 1000 records, numbered from 1. The main loop adds more
            ' before the handlers, which write at most one slot past j, can pass its end.
            ReDim recsout(1000)
            ' Filling data with "" in slots 1 to 1000 means a handler that sets only level and tag
            ' there, as proc_famordi does for EVEN, leaves empty data rather than Nothing.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next


            If recsin(1).level <> 0 Then         'first record must be 0 HEAD
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & recsin(1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(False)
            End If

            ' Both cursors start at 1 because this code never uses slot 0 of either array.
            i = 1
            j = 1
            deatfound = False
            livingfound = False
            isindi = False
            Do While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 1)
                ' Nothing becomes "" so handlers can concatenate and copy data without a null
                ' check.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                currentlevel = recsin(i).level
                'get the right part for the current level, up till the first blank (does not matter for most code but for unknown tags there really is a blank between tag and actual data)
                'For testing it might be handy to turn this off
                If currentlevel = 0 Then
                    ' Mid from position 2 drops the first character of the enum member name, so a
                    ' member such as TNOTE gives the tag text NOTE.
                    level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    If level(currentlevel).IndexOf(" ") > 0 Then level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    ' The path joins the parent level's path with this tag, e.g. INDI at level 0,
                    ' BIRT at 1 and SOUR at 2 give "INDI BIRT SOUR". It relies on the latest
                    ' record one level up being the real parent.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) + " " + level(currentlevel)
                End If

                'analyse total and perform action if needed
                actiondone = False
                ' Cases with no body, such as "INDI CHAN" and "FAM RFN", write nothing and leave j
                ' alone, so those records are dropped from the output; their subrecords still
                ' arrive here under their own, longer paths.
                Select Case totallevel(currentlevel)
                    Case "INDI ADDR"
                        proc_indiaddr(i, j, recsin, recsout)

                    Case "INDI PHON"
                        proc_indiphon(i, j, recsin, recsout)

                    Case "INDI BIRT SOUR", "INDI BIRT SOUR TITL", "INDI BIRT SOUR REFN", "INDI BIRT SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BIRT _WITN", "INDI BIRT WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI BURI SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BURI SOUR TITL"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BURI SOUR REFN"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI BURI SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI CHAN", "INDI CHAN DATE"

                    Case "INDI CREM SOUR", "INDI CREM SOUR TITL", "INDI CREM SOUR REFN", "INDI CREM SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI _CREM"
                        recnochange(i, j, recsin, recsout)
                        ' The code treats recsout(j - 1) as the copy recnochange just wrote, so
                        ' only its tag changes and its level and data stay as read.
                        recsout(j - 1).tag = gedtags.TCREM

                    Case "INDI _CREM SOUR", "INDI _CREM SOUR TITL", "INDI _CREM SOUR REFN", "INDI _CREM SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI CHR NICK"
                        proc_chrnick(i, j, recsin, recsout)

                    Case "INDI CHR SOUR", "INDI CHR SOUR TITL", "INDI CHR SOUR REFN", "INDI CHR SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI CHR _WITN", "INDI CHR WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI DEAT _WITN", "INDI DEAT _WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "INDI DEAT SOUR", "INDI DEAT SOUR TITL", "INDI DEAT SOUR REFN", "INDI DEAT SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "INDI NAME _ALIA" ' alias as in gramps standard
                        proc_indi_alia(i, j, recsin, recsout)

                    Case "INDI NAME NICK"  ' alias is recorded as donic in gdl
                        recnochange(i, j, recsin, recsout)
                        recsout(j - 1).tag = gedtags.TALIA

                    Case "INDI NAME ALIA", "INDI NAME COMM"
                        recnochange(i, j, recsin, recsout)
                        recsout(j - 1).tag = gedtags.TALIA

                    Case "INDI CODE"
                        recnochange(i, j, recsin, recsout)
                        recsout(j - 1).tag = gedtags.TRFN

                    Case "INDI RFN"
                        proc_rfn(i, j, recsin, recsout)

                    Case "INDI ALIA"
                        proc_indialia(i, j, recsin, recsout)

                    Case "INDI SEX"
                        proc_indisex(i, j, recsin, recsout)

                    Case "INDI _COMM", "INDI COMM"
                        proc_comm(i, j, recsin, recsout)

                    Case "INDI _TITL3"
                        ' to satisfy gedcompare program _titl3 is stored in the note of GDL, and is removed at input
                        rectonote(i, j, recsin, recsout, recsin(i).data, False)

                    Case "INDI TITL"
                        proc_titl(i, j, recsin, recsout)

                    Case "FAM CHAN", "FAM CHAN DATE"

                    Case "FAM MARB _WITN", "FAM MARB WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "FAM MARB SOUR", "FAM MARB SOUR TITL", "FAM MARB SOUR REFN", "FAM MARB SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM REGS"
                        ' The tag is changed in the input record itself before the copy, so the
                        ' output record comes out as MARR and recsin keeps that change too.
                        recsin(i).tag = gedtags.TMARR
                        recnochange(i, j, recsin, recsout)

                    Case "FAM REGS _WITN", "FAM REGS WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "FAM REGS SOUR"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM REGS SOUR TITL", "FAM REGS SOUR REFN", "FAM REGS SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM MARR"
                        proc_fammarr(i, j, recsin, recsout)

                    Case "FAM MARR SOUR", "FAM MARR SOUR TITL", "FAM MARR SOUR REFN", "FAM MARR SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM MARR _WITN", "FAM MARR WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "FAM ORDI"
                        proc_famordi(i, j, recsin, recsout)

                    Case "FAM ORDI DATE"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI PLAC"
                        recnochange(i, j, recsin, recsout)

                    Case "FAM ORDI _CHUR", "FAM ORDI RELI"
                        ' The church or religion value becomes a note whose data is gedouttext(48)
                        ' passed through upfirst, a blank and the original value.
                        rectonote(i, j, recsin, recsout, upfirst(gedouttext(48)) & " " & recsin(i).data, False)

                    Case "FAM ORDI SOUR", "FAM ORDI SOUR TITL", "FAM ORDI SOUR REFN", "FAM ORDI SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM ORDI _WITN", "FAM ORDI WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "FAM _LIV"
                        proc_fam_liv(i, j, recsin, recsout)

                    Case "FAM _LIV SOUR", "FAM _LIV SOUR TITL", "FAM _LIV SOUR REFN", "FAM _LIV SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM DIV SOUR", "FAM DIV SOUR TITL", "FAM DIV SOUR REFN", "FAM DIV SOUR TEXT"
                        proc_sour(i, j, recsin, recsout)

                    Case "FAM WITN"
                        proc_witn(i, j, recsin, recsout)

                    Case "FAM RFN"

                    Case "FAM REFN", "FAM CODE"
                        ' The code record is always written as a level-1 NOTE whose data is
                        ' gedouttext(104), ": " and the original value, whatever level it had.
                        recsout(j).level = 1
                        recsout(j).tag = gedtags.TNOTE
                        recsout(j).data = gedouttext(104) + ": " + recsin(i).data
                        j += 1

                    Case "FAM _COMM", "FAM COMM"
                        proc_comm(i, j, recsin, recsout)

                    Case Else
                        ' Any path not listed above is copied as it is.
                        recnochange(i, j, recsin, recsout)
                End Select

                i += 1
            Loop

            ' The output is cut down to the j - 1 records actually written, dropping the spare
            ' slots left by the growth above.
            ReDim Preserve recsout(j - 1)

        Catch ex As Exception
            ' Any exception ends the conversion: the message and both stack traces go to the log,
            ' then the program stops.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex.Message + ex.StackTrace, fnumlog, Nothing, True, True)
            logsconsolelog(If(ex.InnerException Is Nothing, "", ex.InnerException.ToString) + vbNewLine + Environment.StackTrace, fnumlog, Nothing, True, True)
            stopprog(True)
        End Try

    End Sub
    Private Sub proc_indisex(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Only the value "v" or "V" is changed, to "F"; every other sex value, including "", is
        ' copied unchanged.
        Select Case recsin(i).data
            Case "v", "V"
                recsout(j) = recsin(i)
                recsout(j).data = "F"
                j += 1

            Case Else
                recnochange(i, j, recsin, recsout)
        End Select
    End Sub
    Private Sub proc_indialia(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The nickname goes in as a NICK record at output slot 2, right after the first output
        ' record, not at j. Everything from slot 2 on moves up one place, so j is raised to keep
        ' pointing past the last written record. The ALIA record itself is not copied.
        insertgedcomrec(recsout, 2, -1, 1)
        recsout(2).level = 1
        recsout(2).tag = gedtags.TNICK
        recsout(2).data = recsin(i).data
        j += 1
    End Sub
    Private Sub proc_witn(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Only level, tag and data of the slot are set here, and the input level is kept, so the
        ' witness stays under the same event as in the input.
        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TWITN
        recsout(j).data = recsin(i).data
        j += 1
    End Sub
    Private Sub proc_comm(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Comment records become NOTE records at the same level with the same data.
        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = recsin(i).data
        j += 1
    End Sub

    Private Sub proc_rfn(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TRFN
        recsout(j).data = recsin(i).data
        j += 1
    End Sub

    Private Sub proc_fammarr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The MARR record is copied first, which advances j, so the level-2 TYPE Civil written
        ' next lands directly below it.
        recnochange(i, j, recsin, recsout)
        recsout(j).level = 2
        recsout(j).tag = gedtags.TTYPE
        recsout(j).data = "Civil"
        j += 1
    End Sub
    Private Sub proc_famordi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The ORDI record is replaced by a level-1 EVEN with no data of its own plus a level-2
        ' TYPE Religious. ORDI DATE and PLAC records that follow are copied at level 2 and so end
        ' up under this EVEN.
        recsout(j).level = 1
        recsout(j).tag = gedtags.TEVEN
        j += 1
        recsout(j).level = 2
        recsout(j).tag = gedtags.TTYPE
        recsout(j).data = "Religious"
        j += 1
    End Sub

    Private Sub proc_fam_liv(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Same pattern as proc_famordi: the living-together record becomes a level-1 EVEN with a
        ' level-2 TYPE "Living together", and its own data is not carried over.
        recsout(j).level = 1
        recsout(j).tag = gedtags.TEVEN
        j += 1
        recsout(j).level = 2
        recsout(j).tag = gedtags.TTYPE
        recsout(j).data = "Living together"
        j += 1
    End Sub

    ''' <summary>
    ''' Copies the source record and then each following record that is deeper and tagged DATA, RFN,
    ''' TEXT or NOTE, which the main loop then never sees. It stops at the first record at the same
    ''' or a higher level or with any other tag. E.g. SOUR at 10 (level 2), TEXT at 11 (level 3),
    ''' DATE at 12 (level 2): records 10 and 11 are copied and the loop stops at 12.
    ''' </summary>
    Private Sub proc_sour(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim startpos As Integer
        startpos = i
        recnochange(i, j, recsin, recsout)
        i += 1
        Do While i <= recsin.GetUpperBound(0)
            If recsin(i).level <= recsin(startpos).level Then Exit Do
            Select Case recsin(i).tag
                Case gedtags.TDATA, gedtags.TRFN, gedtags.TTEXT, gedtags.TNOTE
                Case Else
                    Exit Do
            End Select
            recnochange(i, j, recsin, recsout)
            i += 1
        Loop
        ' Stepping back one leaves i on the last record consumed, 11 in the example, so the main
        ' loop's i += 1 resumes at 12 rather than skipping it.
        i -= 1
    End Sub

    Private Sub proc_titl(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Each PERI record that directly follows the title, at any level, is consumed and its data
        ' appended to the copied title after a blank, e.g. TITL "dr" then PERI "ir" gives "dr ir".
        ' The loop stops before the last input index so that i + 1 is always valid.
        recnochange(i, j, recsin, recsout)

        Do While i < recsin.GetUpperBound(0)
            If recsin(i + 1).tag <> gedtags.TPERI Then Exit Do
            i += 1
            recsout(j - 1).data += " " + recsin(i).data
        Loop
    End Sub

    Private Sub proc_chrnick(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Like proc_indialia, but the christening nickname goes to output slot 2 as an ALIA
        ' record, and j is raised for the shift.
        insertgedcomrec(recsout, 2, -1, 1)
        recsout(2).level = 1
        recsout(2).tag = gedtags.TALIA
        recsout(2).data = recsin(i).data
        j += 1
    End Sub

    Private Sub proc_indi_alia(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The alias goes to output slot 2 as a level-1 NOTE whose data is the upfirst form of
        ' gedouttext(102) in "(…: )" followed by the alias, and j is raised for the shift.
        insertgedcomrec(recsout, 2, -1, 1)
        recsout(2).level = 1
        recsout(2).tag = gedtags.TNOTE
        recsout(2).data = "(" + upfirst(gedouttext(102)) + ": )" + recsin(i).data
        j += 1
    End Sub

    Private Sub proc_indiphon(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' insert note after
        Dim k As Integer = j - 1

        ' find first occurrence of fone before ourselves, if any
        For k = j - 1 To 1 Step -1
            If recsout(k).tag = gedtags.TPHON Then Exit For
        Next

        ' if none, find first occurrence coming afte ourselves, if any
        If k = 0 Then
            ' When no PHON was found behind, the backward loop has ended with k = 0. When none
            ' lies ahead either, this loop ends with k one past the upper bound, which the next
            ' test checks.
            For k = i + 1 To recsin.GetUpperBound(0)
                If recsin(k).tag = gedtags.TPHON Then Exit For
            Next
            If k > recsin.GetUpperBound(0) Then
                recsout(j).level = 1
                recsout(j).tag = gedtags.TNOTE
                ' With no PHON anywhere, the number becomes a level-1 note built by varinlitteral
                ' from gedouttext(103) and the number.
                recsout(j).data = upfirst(varinlitteral(gedouttext(103), recsin(i).data))
                j += 1
            Else
                ' A PHON still to come in the input gets the number as a level-1 note right after
                ' it, so the main loop emits it when it reaches that point. Nothing is written
                ' now, so j stays unchanged. The insert lies past i, so the current position stays
                ' valid.
                insertgedcomrec(recsin, k + 1, -1, 1)
                recsin(k + 1).level = 1
                recsin(k + 1).tag = gedtags.TNOTE
                recsin(k + 1).data = recsin(i).data
            End If
        Else
            ' An earlier PHON in the output gets the number as a QUAY one level below it. Every
            ' output record after it moves up one slot, hence j += 1.
            insertgedcomrec(recsout, k + 1, -1, 1)
            ' The QUAY is placed one level below the PHON found, whatever that PHON's level is.
            recsout(k + 1).level = recsout(k).level + 1
            recsout(k + 1).tag = gedtags.TQUAY
            recsout(k + 1).data = recsin(i).data
            j += 1
        End If
    End Sub

    Private Sub proc_indiaddr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' Same three-way placement as proc_indiphon, but for ADDR, and the value always becomes a
        ' NOTE. The backward search covers the whole output down to slot 1, so an ADDR written for
        ' an earlier record also matches.
        Dim k As Integer = j - 1
        For k = j - 1 To 1 Step -1
            If recsout(k).tag = gedtags.TADDR Then Exit For
        Next
        ' k = 0 means the backward search found no ADDR; the forward search then ends with k past
        ' the upper bound if no ADDR lies ahead either.
        If k = 0 Then
            For k = i + 1 To recsin.GetUpperBound(0)
                If recsin(k).tag = gedtags.TADDR Then Exit For
            Next
            If k > recsin.GetUpperBound(0) Then
                ' With no ADDR anywhere, the value becomes a level-1 note built the same way as
                ' the phone note.
                recsout(j).level = 1
                recsout(j).tag = gedtags.TNOTE
                recsout(j).data = upfirst(varinlitteral(gedouttext(103), recsin(i).data))
                j += 1
            Else
                ' An ADDR still ahead in the input gets a level-1 NOTE right after it, which the
                ' main loop later copies. j stays the same because nothing is written now, and i
                ' stays valid because the insert lies past it.
                insertgedcomrec(recsin, k + 1, -1, 1)
                recsin(k + 1).level = 1
                recsin(k + 1).tag = gedtags.TNOTE
                recsin(k + 1).data = recsin(i).data
            End If
        Else
            ' An earlier ADDR in the output gets the value as a NOTE one level below it. Every
            ' output record after it moves up one slot, hence the j += 1.
            insertgedcomrec(recsout, k + 1, -1, 1)
            recsout(k + 1).level = recsout(k).level + 1
            recsout(k + 1).tag = gedtags.TNOTE
            recsout(k + 1).data = recsin(i).data
            j += 1
        End If
    End Sub
End Module
