' Merges and tidies genealogical record sets held in the pers, fams and refs arrays. These arrays
' are 1-based with slot 0 unused, and an entry is marked deleted by an id ending in "#". adddata
' appends another loaded set from gsets.dc, giving every "@" reference a set-specific prefix so
' the ids stay distinct, then calls analyse and resetid to rebuild derived family fields.
' dubfamsid folds families with the same id together and compacts the arrays with removeblanks.
' removeredancyfrommerging removes repeated husband, wife and child records within a family, using
' askjoin to decide whether distinct people should be joined. loopage2 walks from a person through
' family and child records to find a cycle, recording each step of it in loopitems.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1TrueDBGrid
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel.ByteConverter


Partial Public Structure gedcomset



#Region "indentme"
    ''' <summary>
    ''' Detects a cycle in the chain from person i through family and child records.
    ''' persagebeingcalculated marks people on the current path, and calcminage -2 means not yet
    ''' visited. forcecalc resets both for everyone; recursive calls pass False, so the reset only
    ''' happens at the top call. The function returns the cached calcminage for a visited person, -1
    ''' when it recorded a loop step, and otherwise reaches End Function and yields 0. A child equal
    ''' to j, when j is not -1, counts as a loop at once. Recursion only happens when generation
    ''' &gt;= maxgeneration, and it passes generation unchanged.
    ''' </summary>
    Public Function loopage2(ByRef i As Integer, ByVal forcecalc As Boolean, ByVal generation As Integer, ByVal maxgeneration As Integer, Optional ByVal j As Integer = -1) As Integer
        Dim chilrecnum, chilnum, numrecs As Integer
        Dim msg As String
        Dim pos As Integer
        Dim famnum As Integer
        Dim z4 As Integer
        Dim famous As String
        Dim txt As String
        Dim cchil, famkid As Integer


        If forcecalc Then
            For chilrecnum = 1 To numpersons
                pers(chilrecnum).persagebeingcalculated = False
                pers(chilrecnum).calcminage = -2
            Next chilrecnum
        End If
        Dim p = i
        ' Reaching a person already on the path closes a cycle. loopitems is resized to keep slots
        ' 0 and 1, this person becomes loopfirst, and the function returns 0 so the callers on the
        ' way back record the loop.
        If pers(p).persagebeingcalculated Then
            loopfound = True
            ReDim Preserve loopitems(1)
            pers(p).persagebeingcalculated = False
            loopfirst = i

        Else
            pers(p).persagebeingcalculated = True
            If pers(p).calcminage = -2 Or forcecalc Then
                numrecs = pers(p).numrecords
                For chilrecnum = 1 To numrecs
                    ' Tag 144 records point from a person to a family; tag 109 records in that
                    ' family point to its children.
                    If pers(p).recs(chilrecnum).tag = 144 Then
                        famnum = decodefamsnum(pers(p).recs(chilrecnum).data, False)
                        If famnum > 0 Then
                            For cchil = 1 To fams(famnum).numrecords
                                If fams(famnum).recs(cchil).tag = 109 Then
                                    chilnum = decodepersnum(fams(famnum).recs(cchil).data, False)
                                    If Not j = -1 And chilnum = j Then
                                        loopfound = True
                                    Else
                                        If (generation >= maxgeneration) Then
                                            If chilnum > 0 Then
                                                chilnum = loopage2(chilnum, False, generation, maxgeneration) + 10
                                            End If
                                        End If
                                    End If
                                End If
                                ' Once a loop is flagged, each frame the recursion unwinds through
                                ' fills the top slot of loopitems with this person, the family and
                                ' the child record that led on, then adds a fresh slot. For a
                                ' cycle A to B to A entered at A: the inner A sets loopfirst, B's
                                ' frame records B with child A, and A's outer frame records A with
                                ' child B, then clears loopfound because i = loopfirst.
                                If loopfound Then
                                    msg = pers(i).expname(False)
                                    famkid = decodepersnum(fams(famnum).recs(cchil).data, False)
                                    If famkid > 0 Then
                                        famous = pers(decodepersnum(fams(famnum).recs(cchil).data, False)).expname(False)
                                        pos = loopitems.GetUpperBound(0)
                                        txt = msg & " " & taalfile.getvalue("_Loopfound4", Nothing) & " " & famous
                                        loopitems(pos).text = txt
                                        loopitems(pos).famnum = famnum
                                        loopitems(pos).chilrecnum = cchil
                                        loopitems(pos).chilnum = decodepersnum(fams(famnum).recs(cchil).data, False)
                                        ' famcrecnum is the child's tag 143 record that points
                                        ' back to this family. It is found by a full scan in which
                                        ' the last match wins, and stays unchanged when none
                                        ' matches.
                                        For z4 = 1 To pers(loopitems(pos).chilnum).recs.GetUpperBound(0)
                                            If pers(loopitems(pos).chilnum).recs(z4).tag = 143 And decodefamsnum(pers(loopitems(pos).chilnum).recs(z4).data, False) = famnum Then
                                                loopitems(pos).famcrecnum = z4
                                            End If
                                        Next z4

                                        pers(i).persagebeingcalculated = False
                                        ' Reaching the person where the cycle was entered ends the
                                        ' loop, so frames further up add no items.
                                        If i = loopfirst Then
                                            loopfound = False
                                        End If

                                        ReDim Preserve loopitems(loopitems.GetUpperBound(0) + 1)

                                        pers(i).calcminage = -1
                                        Return -1
                                    End If
                                End If
                            Next cchil
                        End If
                    End If


                Next chilrecnum
                ' A full scan without a loop marks the person as scanned (-1) and falls through,
                ' so 0 is returned.
                pers(i).persagebeingcalculated = False
                pers(i).calcminage = -1
            Else
                ' An already scanned person that is not forced returns the cached value, which is
                ' -1 after any completed scan.
                pers(i).persagebeingcalculated = False
                Return pers(i).calcminage
            End If
        End If
    End Function

#End Region

#Region "adddata"
    Public Sub adddata(ByVal dsnin As Integer)
        logsstatusbarupd("Maakt werkkopie van bestand " & dsnin.ToString, "", "")


        Dim dssn As Integer
        Dim attndtbl As DataRow

        dssn = dsnin

        Dim tmppers = numpersons
        Dim tmprels = numrelations
        Dim tmprefs = numrefblocks
        ' The arrays are grown to hold every source entry; skipped entries leave unused slots at
        ' the end, which only the counters exclude.
        ReDim Preserve pers(tmppers + gsets.dc(dssn).numpersons)
        ReDim Preserve fams(tmprels + gsets.dc(dssn).numrelations)
        ReDim Preserve refs(tmprefs + gsets.dc(dssn).numrefblocks)
        For z = 1 To gsets.dc(dssn).numpersons
            If gsets.dc(dssn).pers(z).id IsNot Nothing Then
                If Not Right(gsets.dc(dssn).pers(z).id, 1) = "#" Then

                    ' The records come back 1-based, so their upper bound is the record count, and
                    ' recs(1) carries the person's own id.
                    Dim tmpr As gedcomrec() = gsets.dc(dsnin).persrecs(z, False)
                    tmppers += 1
                    pers(tmppers) = gsets.dc(dssn).pers(z)
                    pers(tmppers).numrecords = tmpr.GetUpperBound(0)
                    pers(tmppers).recs = tmpr
                    pers(tmppers).calcminage = -1

                    With pers(tmppers)
                        ' A name marked "(toegevoegd" gets the source file name appended, both on
                        ' the name field and on each tag 166 record.
                        If InStr(.name, "(toegevoegd") > 0 Then
                            .name = .name & "(uit bestand: " & gsets.dc(dsnin).filename & ")"
                        End If
                        .recs(1).data = "@f" & dssn.ToString & "*" & Mid(.recs(1).data, 2)
                        .id = .recs(1).data
                        .origid = .id
                        For y = 2 To .numrecords
                            If .recs(y).tag = 166 Then
                                If (InStr(.name, "(toegevoegd") > 0) Then
                                    .recs(y).data = .recs(y).data & "(uit bestand: " & gsets.dc(dsnin).filename & ")"
                                End If
                            End If
                            If Left(.recs(y).data, 1) = "@" Then
                                .recs(y).data = "@f" & dssn.ToString & "*" & Mid(.recs(y).data, 2)
                            End If
                        Next
                        ' dus niet not same as
                        If .notsameas.values IsNot Nothing Then
                            Dim notsameas As New stringarray
                            Dim numnotsameas = .notsameas.valuesgetupperbound
                            Dim tmp As String

                            For y = 1 To numnotsameas
                                tmp = CStr(.notsameas.getvalues(y))
                                tmp = "@f" & dssn.ToString & "*" & Mid(tmp, 2)
                                notsameas.add(tmp)
                            Next
                            .notsameas = notsameas
                        End If

                    End With

                End If
            End If

        Next
        numpersons = tmppers
        For z = 1 To gsets.dc(dssn).numrelations
            If gsets.dc(dssn).fams(z).id IsNot Nothing Then
                If Not Right(gsets.dc(dssn).fams(z).id, 1) = "#" Then
                    Dim tmpr As gedcomrec() = gsets.dc(dsnin).famsrecs(z, False, "", False)
                    tmprels += 1
                    fams(tmprels) = gsets.dc(dssn).fams(z)
                    fams(tmprels).recs = tmpr
                    With fams(tmprels)
                        .recs(1).data = "@f" & dssn.ToString & "*" & Mid(.id, 2)
                        .id = .recs(1).data
                        .origid = .id
                        For y = 2 To .numrecords
                            If Left(.recs(y).data, 1) = "@" Then
                                .recs(y).data = "@f" & dssn.ToString & "*" & Mid(.recs(y).data, 2)
                            End If
                        Next
                        If .notsameas.values <> "" Then
                            ' Example with dsnin 3: "@F1@@F2@" becomes "@f3*F1@@f3*F2@".
                            Dim haaknheck As Boolean = True
                            Dim tmpnotsameas As String
                            tmpnotsameas = .notsameas.values
                            .notsameas.values = ""
                            For x = 1 To tmpnotsameas.Length
                                ' Only every other "@" is replaced by "@f", the file number and "*".
                                ' The first "@" of each pair opens an id, and the second closes it
                                ' and is copied as it is.
                                If Mid(tmpnotsameas, x, 1) = "@" Then
                                    If haaknheck Then
                                        .notsameas.values &= "@f" & dssn.ToString & "*"
                                    Else
                                        .notsameas.values &= Mid(tmpnotsameas, x, 1)
                                    End If
                                    haaknheck = Not haaknheck
                                Else
                                    .notsameas.values &= Mid(tmpnotsameas, x, 1)
                                End If
                            Next
                        Else
                            .notsameas.reset()
                        End If
                    End With
                End If

            End If
        Next


        ' The id lookups were built from the old ids, so they are dropped once the ids change.
        persids = Nothing


        numrelations = tmprels
        If gsets.dc(dssn).numrefblocks > 0 Then
            ' Source blocks are taken from last to first, so they are appended in reverse order.
            ' Each level-0 record starts a new block here: refs is resized to exactly the new
            ' count, which drops the spare slots reserved earlier, and x restarts at 0.
            For z = gsets.dc(dssn).numrefblocks To 1 Step -1
                If Not IsNothing(gsets.dc(dssn).refs(z).recs) Then
                    Dim tmpr As gedcomrec() = gsets.dc(dsnin).refsrecs(z, False, "")
                    Dim x As Integer
                    For y = 1 To tmpr.GetUpperBound(0)
                        If tmpr(y).level = 0 Then
                            tmprefs += 1
                            numrefblocks = tmprefs
                            ReDim Preserve refs(tmprefs)
                            x = 0
                        End If
                        x += 1
                        ReDim Preserve refs(tmprefs).recs(x)
                        refs(tmprefs).recs(x) = tmpr(y)
                        If Left(refs(tmprefs).recs(x).data, 1) = "@" Then
                            refs(tmprefs).recs(x).data = "@f" & dssn.ToString & "*" & Mid(refs(tmprefs).recs(x).data, 2)
                        End If
                        If x = 1 Then
                            ' The block id is the trimmed printed first record without its first
                            ' two characters, taken after the prefix was added.
                            refs(tmprefs).id = Mid(refs(tmprefs).recs(1).toprintline.Trim, 3)
                            refs(tmprefs).reffed = True
                        End If
                        numrefs = numrefblocks
                    Next
                End If

            Next
        End If

        gsets.dc(dssn).famsids = Nothing
        famsids = Nothing

        ' analyse runs on the merged persons and families; association rows are copied afterward,
        ' and resetid runs last.
        analyse()

        ' Association rows get the same prefix on each id column. A "." stands for no value in
        ' famnaar and is left unchanged; rela and quay are no ids and are copied as they are.
        For Each row As DataRow In gsets.dc(dssn).dataset33.asstable.Rows
            attndtbl = dataset33.asstable.NewRow
            attndtbl.item("indivan") = "@f" & dssn.ToString & "*" & Mid(row("indivan"), 2)
            attndtbl.item("indinaar") = "@f" & dssn.ToString & "*" & Mid(row("indinaar"), 2)

            attndtbl.item("rela") = row("rela")
            attndtbl.item("quay") = row("quay")
            ' IIf evaluates both branches, so the prefixed form is also built for "."; only the
            ' chosen value is stored.
            attndtbl.item("famnaar") = IIf(row("famnaar") <> ".", "@f" & dssn.ToString & "*" & Mid(row("famnaar"), 2), ".")
            dataset33.asstable.Rows.Add(attndtbl)

        Next

        resetid()
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds husbid, wifeid and chilid of every family from its records: tag 152 is the husband,
    ''' 216 the wife and 109 a child. A later husband or wife record overwrites an earlier one.
    ''' chilid is filled from index 1 without resizing, so it must already have room for every
    ''' child.
    ''' </summary>
    Public Sub resetid()
        For z = 1 To numrelations
            fams(z).husbid = Nothing
            fams(z).wifeid = Nothing
            fams(z).chilcnt = 0
            For y = 1 To fams(z).numrecords
                Select Case fams(z).recs(y).tag
                    Case 152
                        fams(z).husbid = fams(z).recs(y).data
                    Case 216
                        fams(z).wifeid = fams(z).recs(y).data
                    Case 109
                        fams(z).chilcnt += 1
                        fams(z).chilid(fams(z).chilcnt) = fams(z).recs(y).data
                End Select
            Next
        Next
    End Sub
#Region "removeblanks"

    ''' <summary>
    ''' Compacts pers and fams in place and keeps their order: each kept entry moves down to the
    ''' next free index from 1, then the array is cut to the kept count. A person with no id is
    ''' first given "#" so it is dropped with the other marked entries. For example, ids I1, I2# and
    ''' I3 leave pers(1)=I1, pers(2)=I3 and an upper bound of 2. Slot 0 is never touched.
    ''' </summary>
    Public Sub removeblanks()
        GC.Collect()
        Dim nonblankindex As Integer
        nonblankindex = 0
        For y = 1 To numpersons

            If pers(y).id Is Nothing Then
                pers(y).id = "#"
            End If

            If Not (pers(y).id.EndsWith("#") Or pers(y).recs Is Nothing) Then
                nonblankindex += 1
                pers(nonblankindex) = pers(y)

                ' Positions change, so the person id lookup is cleared.
                persids = Nothing

            End If
        Next
        ReDim Preserve pers(nonblankindex)

        nonblankindex = 0
        For y = 1 To numrelations
            If Not (Right(fams(y).id, 1) = "#" Or fams(y).recs Is Nothing) Then

                nonblankindex += 1
                fams(nonblankindex) = fams(y)
                ' Family positions change, so the family id lookup is cleared.
                famsids = Nothing
            End If
        Next

        ReDim Preserve fams(nonblankindex)

    End Sub
#End Region

    ''' <summary>
    ''' With famno &lt;= 0, the method calls itself on each family flagged
    ''' needscanningforredundancy, clears that flag, then refreshes the status. For one family it
    ''' makes three passes over the records: husbands (152), wives (216), then children (109). In
    ''' each pass, an exact duplicate reference or a reference that decodes to no person is removed,
    ''' and distinct people in the same role go to askjoin. A change restarts the pass from record
    ''' 1. isactive blocks re-entry while a family is being handled, and stopproces aborts.
    ''' </summary>
    Public Sub removeredancyfrommerging(ByRef famno As Integer)
        Dim famid As Integer
        Dim recordx As Integer
        Dim recordx2 As Integer
        Dim andereouderal As Boolean
        Dim waarde1, waarde2 As Object


        If famno <= 0 Then
            famid = 1
            While famid <= numrelations
                If fams(famid).needscanningforredundancy Then

                    fams(famid).needscanningforredundancy = True

                    removeredancyfrommerging(famid)
                    fams(famid).needscanningforredundancy = False
                End If
                famid += 1
            End While
            dispstatus(dsn)
            Exit Sub
        End If
        If isactive Then Exit Sub


        If fams(famno).needscanningforredundancy Then
            isactive = True

            recordx = 1
            andereouderal = True
            With fams(famno)
                ' herhaal deze loop alleen al er relaties zijn weggehaald
                recordx = 1
                ' The loop test is < numrecords, so the last record is only examined as the later
                ' member of a pair.
                While recordx < .numrecords
                    andereouderal = False

                    Select Case .recs(recordx).tag
                        Case 152
                            ' man
                            If gsets.dc(dsn).decodepersnum(.recs(recordx).data, False) > 0 Then
                                recordx2 = recordx + 1
                                While recordx2 <= .numrecords
                                    If .recs(recordx2).tag = 152 Then
                                        ' The same reference twice: the later record is removed
                                        ' and the pass restarts, since the positions have shifted.
                                        If .recs(recordx).data = .recs(recordx2).data Then
                                            andereouderal = True

                                            removegedcomrec(.recs, recordx2)
                                            recordx = 0
                                            Exit While
                                        ElseIf gsets.dc(dsn).decodepersnum(.recs(recordx2).data, False) > 0 Then
                                            ' askjoin is asked about two different men on one
                                            ' relation. The inner scan goes on, so the answer for
                                            ' the last pair checked decides whether the pass
                                            ' restarts.
                                            andereouderal = askjoin("De volgende personen zijn als manlijke partner bij dezelfde relatie vermeld. Geef aan wat te doen.", "person", .recs(recordx).data, .recs(recordx2).data, dsn, False, False, -1)
                                            If stopproces Then isactive = False : Exit Sub


                                        End If
                                    End If
                                    recordx2 += 1
                                End While
                            Else
                                ' A husband reference that decodes to no person is removed, and
                                ' the pass restarts.
                                removegedcomrec(.recs, recordx)
                                andereouderal = True
                            End If
                    End Select
                    If andereouderal Then recordx = 0
                    recordx += 1
                End While

                andereouderal = True
                recordx = 1
                ' herhaal deze loop alleen al er relaties zijn weggehaald
                While recordx < .numrecords
                    andereouderal = False

                    Select Case .recs(recordx).tag
                        Case 216
                            ' vrouw
                            If gsets.dc(dsn).decodepersnum(.recs(recordx).data, False) > 0 Then
                                recordx2 = recordx + 1
                                While recordx2 <= .numrecords
                                    If .recs(recordx2).tag = 216 Then
                                        If .recs(recordx).data = .recs(recordx2).data Then
                                            andereouderal = True

                                            removegedcomrec(.recs, recordx2)
                                            recordx = 0
                                            Exit While
                                        ElseIf gsets.dc(dsn).decodepersnum(.recs(recordx2).data, False) > 0 Then
                                            andereouderal = askjoin("De volgende personen zijn als vrouwelijke partner bij dezelfde relatie vermeld. Geef aan wat te doen.", "person", .recs(recordx).data, .recs(recordx2).data, dsn, False, False, -1)
                                            ' Unlike the husband pass, a positive answer stops the
                                            ' inner scan at once.
                                            If andereouderal Then Exit While

                                            If stopproces Then isactive = False : Exit Sub
                                        End If
                                    End If
                                    recordx2 += 1
                                End While
                            Else
                                removegedcomrec(.recs, recordx)
                                andereouderal = True
                            End If
                    End Select
                    If andereouderal Then recordx = 0
                    recordx += 1
                End While

                andereouderal = True
                While andereouderal
                    andereouderal = False
                    recordx = 1
                    While recordx < .numrecords
                        andereouderal = False
                        Select Case .recs(recordx).tag
                            Case 109
                                If gsets.dc(dsn).decodepersnum(.recs(recordx).data, False) > 0 Then
                                    recordx2 = recordx + 1
                                    While recordx2 <= .numrecords
                                        If .recs(recordx2).tag = 109 Then
                                            If .recs(recordx).data = .recs(recordx2).data Then
                                                andereouderal = True

                                                removegedcomrec(.recs, recordx2)
                                                recordx = 0
                                                Exit While
                                            ElseIf decodepersnum(.recs(recordx2).data, False) > 0 Then
                                                Dim personenzijngelijk As Boolean = False

                                                waarde1 = decodepersnum(.recs(recordx).data, False)
                                                waarde2 = decodepersnum(.recs(recordx2).data, False)


                                                ' Two children are only compared when neither
                                                ' person's not-same-as list names the other.
                                                If Not gsets.dc(dsn).pers(waarde1).notsameas.contains(.recs(recordx2).data) And Not gsets.dc(dsn).pers(waarde2).notsameas.contains(.recs(recordx).data) Then
                                                    Dim tmp1, tmp2 As String

                                                    ' The first given name is the text before the first
                                                    ' space, so "Jan Pieter" gives "Jan". A name
                                                    ' starting with a space has IndexOf 0 and is used
                                                    ' whole.
                                                    If pers(waarde1).firstname.IndexOf(" ") > 0 Then
                                                        tmp1 = Left(pers(waarde1).firstname, pers(waarde1).firstname.IndexOf(" "))
                                                    Else
                                                        tmp1 = pers(waarde1).firstname
                                                    End If

                                                    If pers(waarde2).firstname.IndexOf(" ") > 0 Then
                                                        tmp2 = Left(pers(waarde2).firstname, pers(waarde2).firstname.IndexOf(" "))
                                                    Else
                                                        tmp2 = pers(waarde2).firstname
                                                    End If

                                                    ' Candidates need the same vnwimdex or the same
                                                    ' first given name, and the same sex or either sex
                                                    ' "U".
                                                    If (pers(waarde1).vnwimdex = pers(waarde2).vnwimdex Or tmp1 = tmp2) And
                                   (pers(waarde1).sex = pers(waarde2).sex Or pers(waarde1).sex = "U" Or pers(waarde2).sex = "U") Then
                                                        Dim errormsg As String
                                                        personenzijngelijk = rangesoverlap(pers(waarde1).birtdate, pers(waarde2).birtdate, errormsg)


                                                        ' Overlapping birth ranges, or
                                                        ' procopt_automatic_merge = 1, lead on to
                                                        ' daterangesnotconflict. Its result allows the
                                                        ' question when it is 1 or more, or when it is 0 and
                                                        ' the setting is above 1. For example, a result of 0
                                                        ' passes with setting 4 but not with setting 1.
                                                        If personenzijngelijk Or procopt_automatic_merge = 1 Then
                                                            Dim tmp5 As Integer = daterangesnotconflict(dsn, waarde1, waarde2, dsn, "kids")

                                                            If tmp5 >= 1 Or (procopt_automatic_merge > 1 And tmp5 >= 0) Then
                                                                Dim aantalindividuswasbijstarten = gsets.dc(dsn).numpersons

                                                                Dim beslissinggenomen As Boolean = False

                                                                beslissinggenomen = askjoin("De volgende personen staan als kinderen in één gezin. Het zou om hetzelfde kind kunnen gaan, maar ook  om meerlingen, of gewoon broers of zussen. GEDCOMpare heeft onvoldoende informatie om dat vast te stellen. Geef aan wat te doen.", "kids", .recs(recordx).data, .recs(recordx2).data, dsn, False, False, Not procopt_automatic_merge = 4)
                                                                ' A drop in the person count of set dsn shows that
                                                                ' askjoin joined the two children. The family's
                                                                ' records are then de-duplicated and reanalysed,
                                                                ' isactive is cleared, and husbid, wifeid and chilid
                                                                ' are rebuilt from the records at recordx2 onward
                                                                ' before the pass restarts.
                                                                If gsets.dc(dsn).numpersons < aantalindividuswasbijstarten Then
                                                                    .chilcnt = 0

                                                                    verwijderdubbelerecords(fams(famno).recs)
                                                                    isactive = False


                                                                    fams(famno).needscanningforredundancy = False
                                                                    fams(famno).analyse(dsn)

                                                                    dispstatus(dsn)
                                                                    .chilid = New String(0) {}
                                                                    While recordx2 <= .numrecords
                                                                        Select Case .recs(recordx2).tag
                                                                            Case 152 'koppelen man partner
                                                                                .husbid = .recs(recordx2).data
                                                                            Case 216 'koppelen vrouw partner
                                                                                .wifeid = .recs(recordx2).data
                                                                            Case 109 'koppelen kids
                                                                                .chilcnt += 1
                                                                                ReDim Preserve fams(famno).chilid(.chilcnt)
                                                                                .chilid(.chilcnt) = .recs(recordx2).data
                                                                        End Select
                                                                        recordx2 += 1
                                                                    End While
                                                                    recordx = 0
                                                                    Exit While

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        recordx2 += 1
                                    End While

                                End If
                        End Select

                        If andereouderal Then
                            recordx = 0
                        End If


                        recordx += 1
                    End While
                End While
            End With
        End If
        isactive = False
    End Sub

#Region "removing data"
    ''' <summary>
    ''' Shifts the persons after pos down by one and drops the last array slot. numpersons is left
    ''' as it is, and the array's upper bound must equal numpersons for the dropped slot to be the
    ''' duplicated one.
    ''' </summary>
    Sub removepersrec(ByVal pos As Integer)
        For y = pos To numpersons - 1

            pers(y) = pers(y + 1)

        Next
        ReDim Preserve pers(pers.GetUpperBound(0) - 1)

    End Sub

    ''' <summary>
    ''' Shifts the ref blocks down and lowers numrefblocks but keeps the array size, so the old last
    ''' block stays duplicated in the slot past the new count.
    ''' </summary>
    Sub removerefsrec(ByVal pos As Integer)
        For y = pos To numrefblocks - 1

            refs(y) = refs(y + 1)

        Next
        numrefblocks -= 1
    End Sub
    ''' <summary>
    ''' Works like removepersrec, but for families; numrelations is not changed here.
    ''' </summary>
    Sub removefamsrec(ByVal pos As Integer)
        For y = pos To numrelations - 1

            fams(y) = fams(y + 1)

        Next
        ReDim Preserve fams(fams.GetUpperBound(0) - 1)

    End Sub

#End Region

#Region "vergelijkfam"
    ''' <summary>
    ''' Merges families that share a gedcom id. Every record of a later family is added to the first
    ''' one, duplicate records are removed, and the later family is marked with "#" so that
    ''' removeblanks drops it. procopt_automatic_merge is set to 4 for the run and restored
    ''' afterward. A set without relations ends the whole program through End.
    ''' </summary>
    Public Sub dubfamsid()
        Dim fn1, fn2 As Integer
        Dim x, y As Integer
        Dim recordx As Short
        Dim c1 As Boolean
        Dim backup As Integer = procopt_automatic_merge
        procopt_automatic_merge = 4 ' niet vragen
        c1 = True
        While c1
            dispstatus(dsn)
            c1 = False


            ReDim famsids(0)

            If numrelations = 0 Then
                MsgBox("Het bestand " & filename & " bevat geen gegevens van relaties en kan daarom niet worden verwerkt. Het programma wordt afgebroken en u zult (eventueel vanuit de laatste veiligstelling) opnieuw moeten beginnen.")
                logsconsolelog("Het bestand " & filename & " bevat geen gegevens van relaties en kan daarom niet worden verwerkt. Het programma wordt afgebroken en u zult (eventueel vanuit de laatste veiligstelling) opnieuw moeten beginnen.", fnumlog, Nothing, True, True)
                End
            End If

            ' This call must fill famsids and fnummers, which the loop below reads up to index
            ' numrelations.
            decodefamsnum(fams(1).id, True)

            For fn1 = 1 To numrelations - 1

                x = fnummers(fn1)

                If Not fams(x).id.EndsWith("#") Then

                    For fn2 = fn1 + 1 To numrelations
                        ' The inner scan stops at the first differing famsids entry, so only runs
                        ' of equal adjacent ids are merged; fnummers maps each position to its
                        ' family index.
                        If famsids(fn2) <> famsids(fn1) Then Exit For

                        y = fnummers(fn2)
                        If Not fams(y).id.EndsWith("#") Then
                            logsconsolelog("Het volgende gedcom-id komt meer dan eens voor: " & fams(x).id, fnumlog, Nothing, True, False)
                            For recordx = 1 To fams(y).numrecords
                                fams(x).recsadd(fams(y).recs(recordx), 0)
                            Next
                            verwijderdubbelerecords(fams(x).recs)
                            fams(y).id &= "#"
                        End If
                    Next
                End If
            Next

            ' famsids is cleared before compacting, since the family indices are about to change.
            ReDim famsids(0)
            removeblanks()
        End While
        procopt_automatic_merge = backup
    End Sub

#End Region


End Structure
