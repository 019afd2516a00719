''' <summary>
''' Writes dataset commondsntowrite out as a GEDCOM file, with all passes printing through file
''' number fnumgedout. Persons go first in output_seq_num order, then families, then reference
''' blocks flagged copietooutput; procrectorecsout sets that flag during the family pass. Person and
''' family records have their pointers replaced by the lines of the referenced block, are converted
''' by convertrecsintermed to dialect_out, and get output ids from persnumtoidstring and
''' famsnumtoidstring. Most lines go through procrec, which aligns NOTE runs against the shared
''' prevrec field and wraps long data into CONC lines. A copy pass from "temp" to "temp2" adds
''' prepared inserts, and the result is re-encoded or copied to filenamegedout.
''' </summary>
Class writegedcomout
    Const modnum As Integer = 2
    ''' <summary>
    ''' Level of the NOTE line before the current one. procrec sets it and gives it to a NOTE that
    ''' follows a NOTE.
    ''' </summary>
    Dim levelnote As Byte
    ''' <summary>
    ''' Last record handed to procrec or procrectorecsout; procrec checks the next record's level
    ''' and tag against it. writegecomout replaces it with an empty gedcomrec before each person and
    ''' after lines it prints itself, so a NOTE run never continues across those.
    ''' </summary>
    Dim prevrec As gedcomrec


    Dim action As String
    Dim runningfor As String
    Dim stilltogo As String

    Public ReadOnly Property name() As String
        Get
            Return "thread_gedcomout"
        End Get
    End Property
    ''' <summary>
    ''' Runs the whole export inside one Try: loop check and ages first, then the header, the
    ''' person, family and reference passes into the temp file, the insert copy into temp2, and the
    ''' final write. Sequence numbers are set before any record is written. The reference pass must
    ''' come after the family pass. Any exception is logged and ends the program through
    ''' stopprog(True).
    ''' </summary>
    Sub writegecomout()
        Dim newrecs() As gedcomrec
        Dim d As Integer = commondsntowrite
        Dim oldrecs() As gedcomrec
        Dim still As Integer
        Dim temp As Integer
        Dim datevalues() As DateTime
        Dim recnums() As Integer
        Dim recnume() As Integer
        Dim seqno() As Integer

        Try
            Dim recmale As Boolean
            Dim indos As Object = Nothing

            logsstatusbarupd(taalfile.getvalue("_preparations", Nothing), taalfile.getvalue("_Buildindex", Nothing), "")

            ' The loop calls fread.loopcheck at least once and repeats it for as long as a call
            ' leaves recmale True. calculateages runs only after that.
            recmale = True
            While recmale
                recmale = False
                fread.loopcheck(d, recmale)
            End While
            fread.calculateages(d)
            prevrec = New gedcomrec
            ' Whatever is open on fnumgedout is closed first. Every pass writes to filenamegedout
            ' & "temp", and the target name is written only at the end.
            FileClose(fnumgedout)
            FileOpen(fnumgedout, filenamegedout & "temp", OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
            PrintLine(fnumgedout, "0 HEAD")
            PrintLine(fnumgedout, "1 SOUR GEDCOMpare")
            PrintLine(fnumgedout, "2 CORP Example Software")
            PrintLine(fnumgedout, "3 ADDR www.genealogy.example")
            ' VB compares Nothing as equal to "", so an unset dialect_out also puts the dataset's
            ' own dialect in the DEST line.
            If dialect_out <> "" Then
                PrintLine(fnumgedout, "1 DEST " & dialect_out)
            Else
                PrintLine(fnumgedout, "1 DEST " & gsets.dc(d).dialect)
            End If
            PrintLine(fnumgedout, "1 SUBM UNKNOWN")

            ' The CHAR line follows achtbits, the same flag that picks UTF-8 re-encoding of the
            ' final file below.
            If achtbits = True Then
                PrintLine(fnumgedout, "1 CHAR UTF8")
            Else
                PrintLine(fnumgedout, "1 CHAR ANSI")
            End If
            PrintLine(fnumgedout, "1 GEDC")
            PrintLine(fnumgedout, "2 VERS 5.5")
            PrintLine(fnumgedout, "2 FORM LINEAGE-LINKED")
            Dim persons As New myiisl

            Dim newntok As Integer
            ' sourceset and d hold the same dataset number; both names are used below for that one
            ' dataset.
            Dim sourceset As Integer = d

            ' A dialect_out that was Nothing takes the dataset dialect here and keeps it for the
            ' converters and record builders of all passes.
            If dialect_out Is Nothing Then dialect_out = gsets.dc(sourceset).dialect

            ' Each person is added with calcminage as key and its number as value. The order that
            ' persons keeps decides the output order.
            For newntok = 1 To gsets.dc(sourceset).numpersons
                persons.add(gsets.dc(sourceset).pers(newntok).calcminage, newntok)
            Next newntok
            persons.trimtosize()
            ' Walking persons from its last index down, index numpersons-1 gets output_seq_num 1.
            ' With 3 persons, index 2 gets 1, index 1 gets 2 and index 0 gets 3.
            For still = gsets.dc(sourceset).numpersons To 1 Step -1
                newntok = persons.getbyindex(still - 1)
                gsets.dc(sourceset).pers(newntok).output_seq_num = gsets.dc(sourceset).numpersons - still + 1
            Next still
            gsets.dc(sourceset).famsids = Nothing
            gsets.dc(sourceset).persids = Nothing
            logsstatusbarupd(taalfile.getvalue("_pass1persons", Nothing), "", "")
            Dim onerec As Integer
            ' Same walk as the numbering above, so INDI records come out in output_seq_num order.
            For still = gsets.dc(sourceset).numpersons To 1 Step -1
                newntok = persons.getbyindex(still - 1)
                ' The dataset's default indexer gives this person's records, applying the privacy
                ' filter flag. Slot 0 is not used.
                oldrecs = gsets.dc(sourceset)(newntok, menuopt_procopt_privfilter)
                If oldrecs IsNot Nothing Then
                    ' A Length of 1 means there is no record at index 1 or above, so nothing is
                    ' written for that person.
                    If oldrecs.Length <> 1 Then
                        Dim minrec As Integer
                        verwijderdubbelerecords(oldrecs)
                        onerec = 2
                        ' The scan starts at record 2, so record 1 is never expanded.
                        ' GetUpperBound is read again on every round because inserts and removals
                        ' change the array.
                        Do While onerec <= oldrecs.GetUpperBound(0)
                            If oldrecs(onerec).data Is Nothing Then oldrecs(onerec).data = ""
                            Select Case oldrecs(onerec).tag
                                Case gedtags.TFAMC, gedtags.TFAMS
                                Case Else


                                    ' A pointer starts with "@" and holds a second one from position 3 on,
                                    ' as the reader takes it; other text with an "@" is written as it is.
                                    If oldrecs(onerec).data.IndexOf("@@") < 0 Then
                                        If oldrecs(onerec).data.IndexOf("@") = 0 Then
                                            If oldrecs(onerec).data.LastIndexOf("@") >= 2 Then
                                                ' The lookup key is the pointer text, a space, and
                                                ' the tag name without its first letter. For
                                                ' example, data "@N5@" on a TNOTE line gives "@N5@
                                                ' NOTE".
                                                Dim refnum As Integer = gsets.dc(sourceset).decoderefsnum(oldrecs(onerec).data & " " & Mid(System.Enum.GetName(GetType(gedtags), oldrecs(onerec).tag), 2), False)

                                                If refnum >= 0 Then

                                                    ' Note and source blocks are read as one text line:
                                                    ' the text goes on the pointer line.
                                                    If oldrecs(onerec).tag = gedtags.TNOTE Or oldrecs(onerec).tag = gedtags.TSOUR Then
                                                        ' Example: take a block of 4 records under a level-2
                                                        ' SOUR pointer. Record 2's text goes onto the
                                                        ' pointer line, and records 3 and 4 are inserted
                                                        ' right after it at their own levels plus 2.
                                                        Dim maxaantal As Integer = gsets.dc(sourceset).refs(refnum).numrecords
                                                        Dim oorlevel = oldrecs(onerec).level
                                                        oldrecs(onerec).data = gsets.dc(sourceset).refs(refnum).recs(2).data
                                                        For ro As Integer = 3 To maxaantal
                                                            ' The target index rises with ro, so the block keeps
                                                            ' its own record order after the reference. Levels
                                                            ' shift by the pointer's level, so the block's level-1
                                                            ' CONT lines stand one level below the pointer line.
                                                            insertgedcomrec(oldrecs, onerec + ro - 2, -1, 1)
                                                            oldrecs(onerec + ro - 2) = gsets.dc(sourceset).refs(refnum).recs(ro)
                                                            oldrecs(onerec + ro - 2).level += oorlevel
                                                        Next
                                                        ' Setting onerec to 1 restarts the scan at record 2
                                                        ' after the increment, so pointers inside the
                                                        ' inserted lines are looked up as well.
                                                        onerec = 1
                                                    Else
                                                        Dim maxaantal As Integer = gsets.dc(sourceset).refs(refnum).numrecords
                                                        ' For other tags, the pointer line keeps its tag
                                                        ' with empty data, and the block's records 2 to
                                                        ' numrecords follow it, shifted by the pointer's
                                                        ' level. Under a level-1 pointer, a block line of
                                                        ' level 1 becomes level 2.
                                                        Dim oorlevel = oldrecs(onerec).level + 1
                                                        oldrecs(onerec).data = ""
                                                        For ro As Integer = 2 To maxaantal
                                                            insertgedcomrec(oldrecs, onerec + ro - 1, -1, 1)
                                                            oldrecs(onerec + ro - 1) = gsets.dc(sourceset).refs(refnum).recs(ro)
                                                            oldrecs(onerec + ro - 1).level += (oorlevel - 1)
                                                        Next
                                                        onerec = 1
                                                    End If
                                                Else
                                                    ' A pointer that decodes to a negative number is
                                                    ' dropped. Stepping back one makes the loop look
                                                    ' next at the record that moved into this slot.
                                                    removegedcomrec(oldrecs, onerec)
                                                    onerec -= 1
                                                End If
                                            End If
                                        End If
                                    End If
                            End Select

                            onerec += 1
                        Loop
                        ' The family pass passes its family number in the place where -1 stands
                        ' here.
                        oldrecs = gsets.dc(d).convertrecsintermed(oldrecs, dialect_out, -1, d)


                        verwijderdubbelerecords(oldrecs)
                        If oldrecs IsNot Nothing Then


                            ' With decdeat set, a person with no DEAT line and a wouldbeage of 120
                            ' or more gets "1 DEAT Y" right after record 1. At 119, nothing is
                            ' added.
                            If decdeat = True Then
                                Dim mindeat As Integer
                                For mindeat = 1 To oldrecs.GetUpperBound(0)
                                    If oldrecs(mindeat).tag = gedtags.TDEAT Then Exit For
                                Next mindeat
                                ' When no DEAT is found, the For loop ends with mindeat one past
                                ' the upper bound, which is what this test checks.
                                If mindeat > oldrecs.GetUpperBound(0) Then
                                    If gsets.dc(sourceset).pers(newntok).wouldbeage(d) >= 120 Then
                                        insertgedcomrec(oldrecs, 2, -1, 1)
                                        oldrecs(2).level = 1
                                        oldrecs(2).tag = gedtags.TDEAT
                                        oldrecs(2).data = "Y"
                                    End If
                                End If

                            End If
                            If oldrecs IsNot Nothing Then


                                Dim minyear As Integer
                                ' minyear stops one short of the last record, so minyear + 1 is
                                ' always a valid index.
                                For minyear = 1 To oldrecs.GetUpperBound(0) - 1
                                    If oldrecs(minyear).tag = gedtags.TFAMS Then
                                        For minrec = minyear + 1 To oldrecs.GetUpperBound(0)
                                            If oldrecs(minrec).tag = gedtags.TFAMS Then
                                                If gsets.dc(sourceset).decodefamsnum(oldrecs(minyear).data, False) > 0 And gsets.dc(sourceset).decodefamsnum(oldrecs(minrec).data, False) > 0 And oldrecs(minyear + 1).level < 2 And (minrec = oldrecs.GetUpperBound(0) OrElse oldrecs(minrec + 1).level < 2) Then
                                                    ' An exchange sort on the family's calcminage puts
                                                    ' the larger value first, e.g. 50 before 30. FAMS
                                                    ' whose number does not decode above 0, and FAMS
                                                    ' with lines below them (a note), are never
                                                    ' swapped, so those lines stay under their own FAMS.
                                                    If gsets.dc(d).fams(gsets.dc(sourceset).decodefamsnum(oldrecs(minyear).data, False)).calcminage < gsets.dc(d).fams(gsets.dc(sourceset).decodefamsnum(oldrecs(minrec).data, False)).calcminage Then
                                                        Dim maxtempy As gedcomrec = oldrecs(minrec)
                                                        oldrecs(minrec) = oldrecs(minyear)
                                                        oldrecs(minyear) = maxtempy

                                                    End If
                                                End If
                                            End If
                                        Next minrec
                                    End If
                                Next minyear


                                ' Pointer data is cut after its last "@", so "@S10@ p.4" becomes
                                ' "@S10@". A last "@" at index 3 or lower, as in "@S1@ p.4",
                                ' leaves the data as it is. Any error on a line is ignored.
                                For minrec = 2 To oldrecs.GetUpperBound(0)
                                    Try
                                        If Left(oldrecs(minrec).data, 1) = "@" Then
                                            If oldrecs(minrec).data.LastIndexOf("@") > 3 Then
                                                oldrecs(minrec).data = Left(oldrecs(minrec).data, oldrecs(minrec).data.LastIndexOf("@") + 1)
                                            End If
                                        End If
                                    Catch
                                    End Try
                                Next minrec
                            End If

                            Dim idstring As String = "0 " & persnumtoidstring(newntok, d) & " INDI"
                            If idstring = "0  INDI" Then
                                idstring = idstring & "fout"
                            End If
                            ' The INDI line is built from the output id, not taken from record 1.
                            PrintLine(fnumgedout, idstring)
                            If gsets.dc(sourceset).pers(newntok).filtered Then PrintLine(fnumgedout, "1 RESN Er zijn gegevens niet in dit bestand opgenomen om privacy redenen")

                            prevrec = New gedcomrec
                            Dim startindi As Integer = 1
                            ' When record 1 is the INDI line, already printed as idstring, output
                            ' starts at record 2.
                            If oldrecs(1).tag = gedtags.TINDI Then startindi = 2
                            verwijderdubbelerecords(oldrecs)
                            For onerec = startindi To oldrecs.GetUpperBound(0)
                                If oldrecs(onerec).tag = gedtags.TNOTE Then

                                    ' A note holding "met de vermelding levend" is left out only
                                    ' when calcminage is under 100. At 80 it is dropped; at 100 it
                                    ' is written.
                                    If (InStr(oldrecs(onerec).data, "met de vermelding levend") > 0 And gsets.dc(sourceset).pers(newntok).calcminage < 100) = False Then
                                        procrec(d, oldrecs(onerec))
                                    End If
                                ElseIf oldrecs(onerec).tag = gedtags.TFAMC Or oldrecs(onerec).tag = gedtags.TFAMS Then
                                    ' FAMC/FAMS lines whose family number does not decode above 0,
                                    ' or whose family famsrecs drops (filter level 6, neither spouse
                                    ' left), are not written. The others get the output id. The mark
                                    ' famsrecs sets on the family is left to the family pass. Without
                                    ' the filter famsrecs keeps every family and is not asked.
                                    Dim famnum As Integer = gsets.dc(sourceset).decodefamsnum(oldrecs(onerec).data, False)
                                    Dim famwritten As Boolean = famnum > 0
                                    If famwritten And menuopt_procopt_privfilter Then
                                        Dim famfiltered As Boolean = gsets.dc(sourceset).fams(famnum).filtered
                                        famwritten = gsets.dc(sourceset).famsrecs(famnum, False, dialect_out, menuopt_procopt_privfilter) IsNot Nothing
                                        gsets.dc(sourceset).fams(famnum).filtered = famfiltered
                                    End If
                                    If famwritten Then
                                        Dim newrec As gedcomrec
                                        newrec.level = oldrecs(onerec).level
                                        newrec.tag = oldrecs(onerec).tag
                                        newrec.data = famsnumtoidstring(gsets.dc(sourceset).decodefamsnum(oldrecs(onerec).data, False), d)
                                        PrintLine(fnumgedout, newrec.toprintline)
                                    End If
                                    prevrec = New gedcomrec
                                Else
                                    ' Printed without wrapping at 74 characters, since only
                                    ' procrec splits lines.
                                    PrintLine(fnumgedout, oldrecs(onerec).toprintline)
                                    ' These lines bypass procrec too, e.g. the SOUR above a source's NOTE.
                                    prevrec = New gedcomrec
                                End If
                            Next
                        End If
                        ' Runs for every person whose records held anything past slot 0, also when
                        ' conversion left oldrecs Nothing.
                        gsets.dc(d).printasso("indi", newntok)
                    Else
                        ' record vervalt
                    End If
                End If

            Next still

            logsstatusbarupd(taalfile.getvalue("_pass1relrecs", Nothing), "", "")
            ' Families are taken in stored order 1 to numrelations. Each one is gathered in
            ' newrecs and printed at the end of its own round.
            For still = 1 To gsets.dc(sourceset).numrelations
                Dim arglevel As Integer = 0
                Dim numargs As Integer = 0
                Dim husfiltered As Boolean = False
                Dim wiffiltered As Boolean = False
                Dim prevfound As Boolean = False
                ' numargs restarts at 1, and ReDim Preserve cuts newrecs to slots 0 and 1, which
                ' drops the previous family's lines. Slot 1 is kept for the FAM line.
                numargs += 1
                ReDim Preserve newrecs(numargs)

                oldrecs = gsets.dc(sourceset).famsrecs(still, False, dialect_out, menuopt_procopt_privfilter)
                If oldrecs IsNot Nothing Then

                    If oldrecs.Length <> 1 Then
                        onerec = 2
                        ' Same pointer expansion and restart as in the person pass, except that
                        ' HUSB, WIFE and CHIL lines are left alone instead of FAMC and FAMS.
                        Do While onerec <= oldrecs.GetUpperBound(0)

                            If oldrecs(onerec).data Is Nothing Then oldrecs(onerec).data = ""
                            Select Case oldrecs(onerec).tag
                                Case gedtags.THUSB
                                Case gedtags.TWIFE
                                Case gedtags.TCHIL
                                Case Else
                                    If oldrecs(onerec).data.IndexOf("@@") < 0 AndAlso oldrecs(onerec).data.IndexOf("@") = 0 Then
                                        If oldrecs(onerec).data.LastIndexOf("@") >= 2 Then
                                            Dim refnum As Integer = gsets.dc(sourceset).decoderefsnum(oldrecs(onerec).data & " " & Mid(System.Enum.GetName(GetType(gedtags), oldrecs(onerec).tag), 2), False)
                                            If refnum >= 0 Then
                                                If oldrecs(onerec).tag = gedtags.TNOTE Or oldrecs(onerec).tag = gedtags.TSOUR Then
                                                    Dim maxaantal As Integer = gsets.dc(sourceset).refs(refnum).numrecords
                                                    Dim oorlevel = oldrecs(onerec).level
                                                    oldrecs(onerec).data = gsets.dc(sourceset).refs(refnum).recs(2).data
                                                    For ro As Integer = 3 To maxaantal
                                                        insertgedcomrec(oldrecs, onerec + ro - 2, -1, 1)
                                                        oldrecs(onerec + ro - 2) = gsets.dc(sourceset).refs(refnum).recs(ro)
                                                        oldrecs(onerec + ro - 2).level += oorlevel
                                                    Next
                                                    onerec = 1
                                                Else
                                                    Dim maxaantal As Integer = gsets.dc(sourceset).refs(refnum).numrecords
                                                    Dim oorlevel = oldrecs(onerec).level + 1
                                                    oldrecs(onerec).data = ""
                                                    For ro As Integer = 2 To maxaantal
                                                        insertgedcomrec(oldrecs, onerec + ro - 1, -1, 1)
                                                        oldrecs(onerec + ro - 1) = gsets.dc(sourceset).refs(refnum).recs(ro)
                                                        oldrecs(onerec + ro - 1).level += (oorlevel - 1)
                                                    Next
                                                    onerec = 1
                                                End If
                                            Else


                                                ' The unresolved pointer line is dropped, and the
                                                ' record that moves into its slot is checked next.
                                                removegedcomrec(oldrecs, onerec)
                                                onerec -= 1

                                            End If
                                        End If
                                    End If
                            End Select

                            onerec += 1
                        Loop
                        ' Converted after the expansion, as persons are, so the converters see the
                        ' sources; they get the family's own id line, as famsrecs gave them.
                        oldrecs(1).data = gsets.dc(sourceset).fams(still).recs(1).data
                        oldrecs = gsets.dc(d).convertrecsintermed(oldrecs, dialect_out, still, d)

                        If oldrecs IsNot Nothing Then

                            ' The family goes on only if it has lines beyond its id line.
                            If oldrecs.GetUpperBound(0) > 1 Then
                                Dim minrec As Integer
                                Dim minyear As Integer

                                ' A spouse id that does not decode above 0 counts as not filtered.
                                If gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).husbid, False) > 0 Then
                                    husfiltered = gsets.dc(sourceset).pers(gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).husbid, False)).filtered
                                Else
                                    husfiltered = False
                                End If
                                If gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).wifeid, False) > 0 Then
                                    wiffiltered = gsets.dc(sourceset).pers(gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).wifeid, False)).filtered
                                Else
                                    wiffiltered = False
                                End If
                                ' One filtered spouse marks the whole family filtered, and that
                                ' mark stays on the family after the write.
                                If husfiltered Or wiffiltered Then gsets.dc(sourceset).fams(still).filtered = True
                                ' Level 6 removes the HUSB line and the deeper lines under it. The
                                ' loop exits right away because the array has shrunk.
                                If husfiltered And gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).husbid, False) <> 0 And filterlevel = 6 Then
                                    For minrec = 1 To oldrecs.GetUpperBound(0)
                                        ' The line must be at level 1 with data equal to the
                                        ' stored husbid, so a HUSB line nested under another line
                                        ' is not removed.
                                        If oldrecs(minrec).level = 1 And oldrecs(minrec).tag = gedtags.THUSB And oldrecs(minrec).data = gsets.dc(sourceset).fams(still).husbid Then
                                            removegedcomrec(oldrecs, minrec)
                                            While minrec <= oldrecs.GetUpperBound(0)
                                                If oldrecs(minrec).level <= 1 Then
                                                    Exit While
                                                Else
                                                    removegedcomrec(oldrecs, minrec)
                                                End If
                                            End While
                                            Exit For
                                        End If
                                    Next minrec
                                End If
                                ' The wife's line and the lines under it are removed the same way
                                ' as the husband's.
                                If wiffiltered And gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).wifeid, False) <> 0 And filterlevel = 6 Then
                                    For minrec = 1 To oldrecs.GetUpperBound(0)
                                        If oldrecs(minrec).level = 1 And oldrecs(minrec).tag = gedtags.TWIFE And oldrecs(minrec).data = gsets.dc(sourceset).fams(still).wifeid Then
                                            removegedcomrec(oldrecs, minrec)
                                            While minrec <= oldrecs.GetUpperBound(0)
                                                If oldrecs(minrec).level <= 1 Then
                                                    Exit While
                                                Else
                                                    removegedcomrec(oldrecs, minrec)
                                                End If
                                            End While
                                            Exit For
                                        End If
                                    Next minrec
                                End If
                                If filterlevel = 6 Then
                                    ' Each filtered child of the family loses its level-1 CHIL
                                    ' line, found by data equal to chilid as a string, and the
                                    ' deeper lines under it.
                                    For minrec = 1 To gsets.dc(sourceset).fams(still).chilcnt
                                        If gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).chilid(minrec), False) > 0 Then
                                            If gsets.dc(sourceset).pers(gsets.dc(sourceset).decodepersnum(gsets.dc(sourceset).fams(still).chilid(minrec), False)).filtered Then
                                                For minyear = 1 To oldrecs.GetUpperBound(0)
                                                    If oldrecs(minyear).level = 1 And oldrecs(minyear).tag = gedtags.TCHIL And oldrecs(minyear).data = gsets.dc(sourceset).fams(still).chilid(minrec).ToString Then
                                                        removegedcomrec(oldrecs, minyear)
                                                        ' removegedcomrec shifts the next record into
                                                        ' minyear, so the index stays put while lines deeper
                                                        ' than level 1 are removed.
                                                        While minyear <= oldrecs.GetUpperBound(0)
                                                            If oldrecs(minyear).level <= 1 Then
                                                                Exit While
                                                            Else
                                                                removegedcomrec(oldrecs, minyear)
                                                            End If
                                                        End While
                                                        Exit For
                                                    End If
                                                Next minyear

                                            End If
                                        End If
                                    Next minrec


                                End If


                                Dim amnt As Integer = 0

                                verwijderdubbelerecords(oldrecs)
                                ' amnt counts the HUSB, WIFE and CHIL lines left after filtering
                                ' and dedup. A family with none, such as one whose only spouse was
                                ' removed at level 6, gets no FAM record.
                                For minrec = 1 To oldrecs.GetUpperBound(0)
                                    Select Case oldrecs(minrec).tag
                                        Case gedtags.THUSB
                                        Case gedtags.TWIFE
                                        Case gedtags.TCHIL
                                        Case Else
                                            Continue For
                                    End Select
                                    amnt += 1
                                Next minrec

                                If amnt >= 1 Then
                                    newrecs(numargs).level = 0
                                    ' The FAM line goes into slot 1 with the family's output id.
                                    newrecs(numargs).data = famsnumtoidstring(still, d)
                                    newrecs(numargs).tag = gedtags.TFAM
                                    ' Sorting
                                    arglevel = 0
                                    ' Children are collected in four parallel arrays whose slot 0
                                    ' stays unused; arglevel counts them.
                                    ReDim datevalues(arglevel)
                                    ReDim seqno(arglevel)
                                    ReDim recnume(arglevel)
                                    ReDim recnums(arglevel)
                                    datevalues(0) = Nothing
                                    seqno(0) = 0
                                    For onerec = 2 To oldrecs.GetUpperBound(0)
                                        Select Case oldrecs(onerec).tag
                                            Case gedtags.THUSB
                                                numargs += 1
                                                ReDim Preserve newrecs(numargs)
                                                newrecs(numargs).level = oldrecs(onerec).level
                                                newrecs(numargs).tag = oldrecs(onerec).tag
                                                ' HUSB and WIFE lines are copied into newrecs with
                                                ' their data replaced by the person's output id.
                                                newrecs(numargs).data = persnumtoidstring(gsets.dc(d).decodepersnum(oldrecs(onerec).data, False), d)
                                            Case gedtags.TWIFE
                                                numargs += 1
                                                ReDim Preserve newrecs(numargs)
                                                newrecs(numargs).level = oldrecs(onerec).level
                                                newrecs(numargs).tag = oldrecs(onerec).tag
                                                newrecs(numargs).data = persnumtoidstring(gsets.dc(d).decodepersnum(oldrecs(onerec).data, False), d)
                                            Case gedtags.TCHIL
                                                ' CHIL lines that decode to a person number of 1 or
                                                ' above are held back, so they can be written sorted
                                                ' after all other family lines. Other CHIL lines are
                                                ' dropped.
                                                If gsets.dc(d).decodepersnum(oldrecs(onerec).data, False) >= 1 Then
                                                    arglevel += 1
                                                    ReDim Preserve datevalues(arglevel)
                                                    ReDim Preserve seqno(arglevel)
                                                    ReDim Preserve recnume(arglevel)
                                                    ReDim Preserve recnums(arglevel)
                                                    ' The sort key starts at year 1 and moves to year
                                                    ' Now.Year - calcminage, so a child with calcminage
                                                    ' 30 gets a date in year Now.Year - 30. A calcminage
                                                    ' of 120 or more keeps year 1.
                                                    Dim minnum As Date = New Date(0)
                                                    If gsets.dc(sourceset).pers(gsets.dc(d).decodepersnum(oldrecs(onerec).data, False)).calcminage < 120 Then
                                                        minnum = minnum.AddYears((Now.Year - 1) - gsets.dc(sourceset).pers(gsets.dc(d).decodepersnum(oldrecs(onerec).data, False)).calcminage)
                                                    End If
                                                    datevalues(arglevel) = minnum
                                                    ' recnume holds the CHIL line's index and recnums
                                                    ' the last index of its block, found by stepping
                                                    ' over following lines deeper than level 1. onerec
                                                    ' ends on that last line, so the For loop continues
                                                    ' after the block.
                                                    recnume(arglevel) = onerec
                                                    While onerec < oldrecs.GetUpperBound(0)
                                                        If oldrecs(onerec + 1).level <= 1 Then Exit While
                                                        onerec += 1
                                                    End While
                                                    recnums(arglevel) = onerec
                                                    seqno(arglevel) = arglevel
                                                End If
                                            Case Else
                                                ' Every other line goes through procrectorecsout. It
                                                ' may cut a pointer inside the data and flag the
                                                ' referenced block for the reference pass, then
                                                ' appends the line to newrecs.
                                                procrectorecsout(d, oldrecs(onerec), newrecs, numargs)
                                        End Select
                                        Dim sortnow As Boolean = False
                                        ' The children are sorted and written once the last line
                                        ' is reached, or when the next line is level 0.
                                        If onerec = oldrecs.GetUpperBound(0) Then
                                            sortnow = True
                                        ElseIf oldrecs(onerec + 1).level = 0 Then
                                            sortnow = True
                                        End If
                                        If sortnow Then


                                            ' BdataSort reorders the block ranges by their date
                                            ' keys. recnums goes in as the third argument and
                                            ' recnume as the fourth, and both follow the same
                                            ' keys.
                                            BdataSort(datevalues, seqno, recnums, recnume)


                                            ' sorteer zo nodig 

                                            For temp = arglevel To 1 Step -1
                                                ' Blocks are taken from the last sorted slot to the
                                                ' first, so the latest date comes first. For
                                                ' example, children with calcminage 10 and 30 are
                                                ' written 10 first, and a key left at year 1 comes
                                                ' last.
                                                For zze As Integer = recnume(temp) To recnums(temp)
                                                    numargs += 1
                                                    ReDim Preserve newrecs(numargs)
                                                    newrecs(numargs) = oldrecs(zze)
                                                    If zze = recnume(temp) Then
                                                        ' Only the CHIL line of each block gets the output
                                                        ' id; the lines under it are copied unchanged.
                                                        newrecs(numargs).data = persnumtoidstring(gsets.dc(d).decodepersnum(oldrecs(zze).data, False), d)
                                                    End If
                                                Next
                                            Next temp
                                            arglevel = 0

                                        End If


                                    Next onerec
                                    ' newrecs is written in collected order through procrec: the
                                    ' FAM line, then the other lines as they came, then the sorted
                                    ' children.
                                    For zze As Integer = 1 To numargs
                                        procrec(d, newrecs(zze))
                                    Next zze
                                End If

                            End If
                        End If
                        ' Runs for each family that famsrecs returned lines for, whether or not a
                        ' FAM line was written.
                        gsets.dc(d).printasso("fam", still)

                    End If
                End If
            Next still

            logsstatusbarupd(taalfile.getvalue("_pass1refrecs", Nothing), "", "")
            ' Only blocks flagged copietooutput and not filtered are written, each once, in block
            ' order.
            For still = 1 To gsets.dc(sourceset).numrefblocks
                If gsets.dc(sourceset).refs(still).copietooutput = True Then
                    If gsets.dc(sourceset).refs(still).filtered Then
                        ' refsets worden niet opgenomen
                    Else
                        oldrecs = gsets.dc(sourceset).refsrecs(still, True, dialect_out)
                        If oldrecs IsNot Nothing Then
                            verwijderdubbelerecords(oldrecs)
                            For onerec = 2 To oldrecs.GetUpperBound(0)
                                If oldrecs(onerec).data IsNot Nothing Then
                                    Try
                                        ' Data with two "@" that are more than one character apart
                                        ' is cut after the last one, so "@S1@ see" becomes "@S1@".
                                        ' A single "@", as in "x@y", leaves the data unchanged. An
                                        ' error shows in a MsgBox and the loop goes on.
                                        If oldrecs(onerec).data.IndexOf("@") + 1 < oldrecs(onerec).data.LastIndexOf("@") Then
                                            oldrecs(onerec).data = Left(oldrecs(onerec).data, oldrecs(onerec).data.LastIndexOf("@") + 1)
                                        End If
                                    Catch
                                        MsgBox(Err.Description)
                                    End Try
                                End If
                            Next onerec

                            For onerec = 1 To oldrecs.GetUpperBound(0)
                                procrec(d, oldrecs(onerec))
                            Next onerec

                        End If
                    End If
                End If

            Next still
            ' The copy pass below stops at this TRLR line.
            PrintLine(fnumgedout, "0 TRLR")
            FileClose(fnumgedout)
            logsstatusbarupd(taalfile.getvalue("_pass1final", Nothing), "", "")

            ' misschien zijn er nog preparedinserts
            ' die moeten in de file staan maar
            ' voorlopig zet ik ze in een temp file en voeg ze daar aan toe
            ' The copy to temp2 adds the prepared inserts of a person at the end of its record.
            If preparedinserts IsNot Nothing Then sortinserts()
            ' Both file numbers are closed before temp is reopened for reading on fnumgedouttemp
            ' and temp2 is opened for writing on fnumgedout. From here on, procrec writes into
            ' temp2.
            FileClose(fnumgedout, fnumgedouttemp)
            FileOpen(fnumgedouttemp, filenamegedout & "temp", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            FileOpen(fnumgedout, filenamegedout & "temp2", OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
            Dim regel As String
            Dim insertfor As Integer = 0
            ' The first line is copied as read; each later line is checked before it is printed on
            ' the next round.
            regel = LineInput(fnumgedouttemp)
            Do While regel <> "0 TRLR"
                PrintLine(fnumgedout, regel)
                regel = LineInput(fnumgedouttemp)
                ' Blank lines and lines starting "0  _wegg" are skipped, but lines below such a
                ' line are not.
                While regel = "" Or Left(regel, 8) = "0  _wegg"
                    regel = LineInput(fnumgedouttemp)
                End While
                If preparedinserts IsNot Nothing Then
                    ' Inserts for the person found on an earlier INDI line are written through
                    ' procrec when the next level-0 line arrives, before that line is printed.
                    If insertfor > 0 And Left(regel, 1) = "0" Then
                        For ins As Integer = 1 To preparedinserts(insertfor).numrecs
                            procrec(d, preparedinserts(insertfor).recordtoinsert(ins))
                        Next
                        insertfor = 0
                    End If
                    For ins As Integer = 1 To preparedinserts.GetUpperBound(0)
                        ' insertfor takes the last insert entry, counting from index 1, whose
                        ' personid matches this INDI line.
                        If regel = "0 " & persnumtoidstring(preparedinserts(ins).personid, d) & " INDI" Then insertfor = ins
                    Next
                End If
            Loop
            ' The loop ends holding "0 TRLR" unprinted, so it is written here.
            PrintLine(fnumgedout, regel)
            FileClose(fnumgedout, fnumgedouttemp)
            ' The inserts belong to this write only.
            preparedinserts = Nothing

            If achtbits = True Then
                Dim kstr As String = ""
                Dim fs As System.IO.FileStream
                Dim sr As System.IO.StreamReader
                Dim sw As System.IO.StreamWriter
                Dim fs2 As System.IO.FileStream
                fs = New System.IO.FileStream(filenamegedout & "temp2", IO.FileMode.Open, IO.FileAccess.Read)

                ' temp2 is read with Encoding.Default and written whole as UTF-8. A StreamWriter
                ' with Encoding.UTF8 puts a byte order mark at the start of the file.
                sr = New System.IO.StreamReader(fs, System.Text.Encoding.Default)

                fs2 = New System.IO.FileStream(filenamegedout, IO.FileMode.Create, IO.FileAccess.Write)
                sw = New System.IO.StreamWriter(fs2, System.Text.Encoding.UTF8)

                sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                sw.Write(sr.ReadToEnd)
                sw.Flush()
                sw.Close()

                While sr.Peek > -1
                    PrintLine(fnumgedout, sr.ReadLine)
                End While
                FileClose(fnumgedout)
                sr.Close()
                System.IO.File.Delete(filenamegedout & "temp2")
            Else
                Try
                    ' The target is deleted first, and any error there is ignored.
                    System.IO.File.Delete(filenamegedout)
                Catch ex As Exception
                    'File doesnt exist...
                End Try

                Try
                    ' The copy overwrites the target, and temp2 is deleted only if the copy
                    ' succeeded.
                    System.IO.File.Copy(filenamegedout & "temp2", filenamegedout, True)
                    System.IO.File.Delete(filenamegedout & "temp2")
                Catch ex As Exception
                    ' The message names the temp2 path, so the output can still be found there.
                    MsgBox("Het opgegeven bestand kan niet worden gemaakt. Uw uitvoer staat in" & vbCrLf & filenamegedout & "temp2")
                End Try

            End If
            ' temp is deleted on both branches, once the final file is written.
            System.IO.File.Delete(filenamegedout & "temp")
        Catch ex As Exception
            ' The message and stack trace, then any inner exception and the current stack, go to
            ' the log before stopprog(True).
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex.Message & ex.StackTrace, fnumlog, Nothing, True, True)
            Dim innertext As String = ""
            If ex.InnerException IsNot Nothing Then innertext = ex.InnerException.ToString
            logsconsolelog(innertext & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)

            stopprog(True)
        End Try


    End Sub

    ''' <summary>
    ''' Writes one record to fnumgedout. A NOTE following a NOTE first gets the earlier note's
    ''' level, then data longer than 74 characters is split into CONC lines. rec is ByRef, so the
    ''' level change reaches the caller's copy.
    ''' </summary>
    Private Sub procrec(ByVal dsn As Integer, ByRef rec As gedcomrec)
        Const maxarr As Integer = 2000
        Dim newrec(maxarr) As gedcomrec, strlen As Integer
        Dim t1 As Short, s As Short
        Dim levelcheck As Byte

        levelcheck = rec.level
        ' Example: after a level-2 NOTE, a level-3 NOTE is written at level 2. A NOTE at level 1
        ' after it stays at 1, since its level is lower. When the earlier NOTE was level 0, rec is
        ' raised to 1 but levelcheck stays 0.
        If levelcheck >= prevrec.level Then

            If prevrec.tag = gedtags.TNOTE Then
                If rec.tag = gedtags.TNOTE Then
                    levelnote = prevrec.level
                    rec.level = levelnote
                    levelcheck = levelnote
                    If rec.level = 0 Then rec.level = 1
                    rec.tag = gedtags.TNOTE
                End If
            End If
        End If

        newrec(1) = rec
        ' prevrec keeps the whole unsplit record.
        prevrec = rec
        t1 = 1
        ' Each round cuts two characters before the last space within the first 74 characters.
        ' With that space at index 60, the line keeps 58 characters and the CONC line starts at
        ' index 58, so the pieces join back without loss. If there is no space after index 17, the
        ' cut falls after 68 characters. CONC lines are one level below levelcheck, and up to 2000
        ' pieces fit in newrec.
        Do While Len(newrec(t1).data) > 74
            strlen = Left(newrec(t1).data, 74).LastIndexOf(" ")
            If strlen <= 17 Then strlen = 70
            newrec(t1 + 1).data = Mid(newrec(t1).data, strlen - 1)
            newrec(t1).data = Left(newrec(t1).data, strlen - 2)
            t1 += 1
            newrec(t1).tag = gedtags.TCONC
            newrec(t1).level = levelcheck + 1
        Loop
        For s = 1 To t1
            PrintLine(fnumgedout, newrec(s).toprintline)
        Next s
    End Sub
    ''' <summary>
    ''' Appends rec to recsout after recscount, growing the array by one. When the data holds a
    ''' pointer after its sixth character, the referenced block is looked up and flagged for the
    ''' reference pass, and the data is cut right after the pointer.
    ''' </summary>
    Private Sub procrectorecsout(ByVal dsn As Integer, ByRef rec As gedcomrec, ByRef recsout() As gedcomrec, ByRef recscount As Integer)
        If InStr(rec.data, "@@") = 0 Then
            ' Example: in "see page @S12@ x", the first "@" is at position 10, so aux is "@S12@"
            ' and, on a TSOUR line, the key is "@S12@ SOUR". If the block is found, the data
            ' becomes "see page @S12@".
            If InStr(rec.data, "@") > 6 Then
                Dim aux As String = Mid(rec.data, InStr(rec.data, "@"), _
                    InStr(Mid(rec.data, InStr(rec.data, "@") + 1), "@") + 1)

                If InStr(Mid(rec.data, InStr(rec.data, "@") + 1), "@") > 0 Then
                    Dim aux2 As String
                    aux2 = aux & " " & Mid(System.Enum.GetName(GetType(gedtags), rec.tag), 2)

                    Dim refsnum As Integer
                    ' FAMS and FAMC pointers are not looked up but are still appended.
                    If rec.tag <> gedtags.TFAMS And rec.tag <> gedtags.TFAMC Then
                        refsnum = gsets.dc(dsn).decoderefsnum(aux2, False)
                        If refsnum < 0 Then
                            ' Not turns a negative result r into -r-1, for example -5 into 4. The
                            ' id at that index, or else the one before it, must start with aux;
                            ' otherwise refsnum becomes 0 and nothing is flagged.
                            refsnum = Not (refsnum)
                            If Not Left(gsets.dc(dsn).refsids(refsnum), Len(aux)) = aux Then
                                If Left(gsets.dc(dsn).refsids(refsnum - 1), Len(aux)) = aux Then
                                    refsnum -= 1
                                Else
                                    refsnum = 0
                                End If
                            End If
                        End If

                        If refsnum > 0 Then
                            ' The reference pass further down copies the blocks marked here that
                            ' are not filtered. That pass must therefore stay after this family
                            ' pass, or blocks that families point at are lost.
                            gsets.dc(dsn).refs(refsnum).filtered = False
                            gsets.dc(dsn).refs(refsnum).copietooutput = True
                            rec.data = Left(rec.data, InStr(Mid(rec.data, InStr(rec.data, "@") + 1), "@") + InStr(rec.data, "@"))
                        End If
                    End If
                End If
            End If
        End If
        recscount = recscount + 1
        ReDim Preserve recsout(recscount)
        recsout(recscount) = rec
        prevrec = rec
    End Sub
    ''' <summary>
    ''' Sorts slots 1 up of the four parallel arrays by the values in dates and leaves slot 0 alone.
    ''' Example: dates (year 50, year 10) with recsnos (5, 9) become (year 10, year 50) and (9, 5).
    ''' With no children, the work arrays are empty and nothing changes.
    ''' </summary>
    Public Sub BdataSort(ByRef dates() As DateTime, ByRef seqno() As Integer, ByRef recsnoe() As Integer, ByRef recsnos() As Integer)
        Dim temporder(dates.GetUpperBound(0) - 1) As DateTime, tempseq(dates.GetUpperBound(0) - 1) As Integer
        Dim sortdates(dates.GetUpperBound(0) - 1) As Date, sortrecs(dates.GetUpperBound(0) - 1) As Integer
        Dim recen(dates.GetUpperBound(0) - 1) As Date, recns(dates.GetUpperBound(0) - 1) As Integer
        Array.Copy(dates, 1, temporder, 0, dates.GetUpperBound(0))
        Array.Copy(seqno, 1, tempseq, 0, seqno.GetUpperBound(0))
        Array.Copy(dates, 1, sortdates, 0, dates.GetUpperBound(0))
        Array.Copy(dates, 1, recen, 0, dates.GetUpperBound(0))
        Array.Copy(recsnoe, 1, sortrecs, 0, recsnoe.GetUpperBound(0))
        Array.Copy(recsnos, 1, recns, 0, recsnos.GetUpperBound(0))
        ' Array.Sort(keys, items) moves each item with its key. sortdates and recen are separate
        ' copies of dates that serve only as keys and are not copied back.
        Array.Sort(temporder, tempseq)
        Array.Sort(sortdates, sortrecs)
        Array.Sort(recen, recns)
        Array.Copy(temporder, 0, dates, 1, dates.GetUpperBound(0))
        Array.Copy(tempseq, 0, seqno, 1, seqno.GetUpperBound(0))
        Array.Copy(sortrecs, 0, recsnoe, 1, recsnoe.GetUpperBound(0))
        Array.Copy(recns, 0, recsnos, 1, recsnos.GetUpperBound(0))

    End Sub
    Sub swap(ByRef a As Object, ByRef b As Object)
        Dim tmp As Object
        tmp = a
        a = b
        b = tmp
    End Sub

End Class
