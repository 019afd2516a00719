' Merges a second family record (the entry at index fams2 of gsets.dc(dsn)) into the first (index
' fams1), collects the combined lines in thisfamrecord and writes them back into the fams1 entry.
' Once both partners' person ids are settled through askjoin, lines are consumed from the front of
' working copies of both records. Some level-1 tags are paired with the other record's same-tag
' line and reconciled by equality, substring containment or rangesoverlap, with addvaluetouse
' settling real conflicts, and every other line is copied through. A conflict that addvaluetouse
' refuses restores both entries from snapshots taken on entry and unwinds the shared counters. On
' success the second record gets a "#" suffix, is dropped from the family list and has its links
' moved to the first. The shared mergenestinglevel and mergeintmedresults state hold before/after
' report items for this call and for calls made while it runs, and only the outermost call writes
' them out.
Option Strict Off
Option Explicit On

Imports gedcompare_7._3.gedcomset
Imports gedcompare_7._3.commonconstandstrucs
Imports gedcompare_7._3.castcommon
Imports gedcompare_7._3.constants
Imports gedcompare_7._3.logging
Imports gedcompare_7._3.cDeclares
Imports VB = Microsoft.VisualBasic
Imports gedcompare_7._3.edcomsubs

Partial Module subs_misc
    ''' <summary>
    ''' use1 and use2 choose whose lines are kept, and opschoon turns on the person clean-up of
    ''' source-type lines near the end. Example: use1 False with use2 True swaps the two indexes so
    ''' the old fams2 record becomes the kept side; use1 True with use2 True keeps both; use2 False,
    ''' whatever use1 is, ignores the second record's lines.
    ''' </summary>
    Sub mergefams(ByVal use1 As Boolean, ByVal use2 As Boolean, ByVal noques As Boolean, ByVal dsn As Integer, ByVal forced As Boolean, ByVal opschoon As Boolean, Optional ByVal mustask As Boolean = False)
        Dim j As Integer
        Dim thisfamrecord As famrecords, nfamrrecord As gedcomrec
        Dim sgedcomrec(), sgedcomrec2() As gedcomrec
        Dim linesmatch As Boolean
        Dim oldfam1, oldfam2 As famrecords

        ' Snapshots taken before anything changes. X.makecopy(Y, dsn) copies X into Y, so the
        ' reversed calls in the abort paths copy these back over the stored entries.
        oldfam1 = New famrecords
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).makecopy(oldfam1, dsn)
        oldfam2 = New famrecords
        gsets.dc(dsn).fams(gsets.dc(dsn).fams2).makecopy(oldfam2, dsn)
        thisfamrecord = New famrecords
        linesmatch = True

        Try
            ' A second record with no id cannot be merged, so the call returns with nothing
            ' changed.
            If gsets.dc(dsn).fams(gsets.dc(dsn).fams2).id Is Nothing Then Exit Sub
            ' An id ending in "#" marks a record already merged away (the suffix is added near the
            ' end). recs.Length 1 means no lines, because line lists here are read from index 1.
            ' In either case the first slot simply takes the second entry and the second slot is
            ' cleared, with no report or nesting bookkeeping.
            If Right(gsets.dc(dsn).fams(gsets.dc(dsn).fams1).id, 1) = "#" _
            Or gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs.Length = 1 Then
                gsets.dc(dsn).fams(gsets.dc(dsn).fams1) = gsets.dc(dsn).fams(gsets.dc(dsn).fams2)
                gsets.dc(dsn).fams(gsets.dc(dsn).fams2) = New famrecords
                Exit Sub
            End If
            If gsets.dc(dsn).fams(gsets.dc(dsn).fams1).id Is Nothing Then Exit Sub
            ' Mirror case: a merged-away or empty second record is discarded and the first is left
            ' untouched.
            If Right(gsets.dc(dsn).fams(gsets.dc(dsn).fams2).id, 1) = "#" _
            Or gsets.dc(dsn).fams(gsets.dc(dsn).fams2).recs.Length = 1 Then
                gsets.dc(dsn).fams(gsets.dc(dsn).fams2) = New famrecords
                Exit Sub
            End If
        Catch
            ' Any exception during these checks, such as a recs array that is Nothing, ends the
            ' call with nothing merged.
            Exit Sub
        End Try

        gsets.dc(dsn).getfamrecs(gsets.dc(dsn).fams1, sgedcomrec, False, False, False)
        gsets.dc(dsn).getfamrecs(gsets.dc(dsn).fams2, sgedcomrec2, False, False, False)
        ' Partner ids are read before the possible swap of fams1 and fams2 below, so askjoin sees
        ' them in the caller's order.
        Dim mergehusb1id As String = gsets.dc(dsn).fams(gsets.dc(dsn).fams1).husbid
        Dim mergehusb2id As String = gsets.dc(dsn).fams(gsets.dc(dsn).fams2).husbid
        Dim mergewife1id As String = gsets.dc(dsn).fams(gsets.dc(dsn).fams1).wifeid
        Dim mergewife2id As String = gsets.dc(dsn).fams(gsets.dc(dsn).fams2).wifeid

        Dim same As Boolean = False
        ' Each merge raises the nesting level and claims the next report slot. mc1 remembers this
        ' call's slot, so every exit can drop it, together with anything added after it, by
        ' setting the counter back to mc1 - 1.
        mergenestinglevel += 1
        mergeintmedresultscounter += 1
        Dim mc1 As Integer = mergeintmedresultscounter
        ' The before-state of both records is captured now; the after-state is read only when the
        ' outermost merge writes the report.
        mergeintmedresults(mc1).textbefore = "<div class=""newpage""><p>De volgende relaties worden samengevoegd:</p></div>"
        mergeintmedresults(mc1).items1 = _
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).itemmise(dsn)
        mergeintmedresults(mc1).items2 = _
        gsets.dc(dsn).fams(gsets.dc(dsn).fams2).itemmise(dsn)

        ' Partners are reconciled only when both ids decode to a positive person number. If either
        ' side has no husband, or both name the same person, nothing is asked.
        If gsets.dc(dsn).decodepersnum(mergehusb1id) > 0 And _
        gsets.dc(dsn).decodepersnum(mergehusb2id) > 0 Then
            If mergehusb1id <> mergehusb2id Then

                ' askjoin runs in automatic mode unless procopt_automatic_merge is 4. A False
                ' answer means the two partners are not joined, so the families cannot merge and
                ' the call unwinds before either record is touched.
                same = askjoin("De volgende personen zijn als manlijke partner betrokken bij het samenvoegen van twee relaties. Geef aan wat te doen.", "eega", mergehusb1id, mergehusb2id, dsn, False, _
                procopt_automatic_merge <> 4, -1)
                If same = False Then
                    mergenestinglevel -= 1
                    mergeintmedresultscounter = mc1 - 1
                    Exit Sub
                End If

                ' stopproces is checked even after a successful join, so a stop request ends the
                ' merge before any line changes.
                If stopproces = True Then
                    mergenestinglevel -= 1
                    mergeintmedresultscounter = mc1 - 1
                    Exit Sub
                End If
            End If
        End If

        same = False
        If gsets.dc(dsn).decodepersnum(mergewife1id) > 0 _
                And gsets.dc(dsn).decodepersnum(mergewife2id) > 0 Then
            If mergewife1id <> mergewife2id Then

                ' Same rules as for the husband: a False answer or a stop request releases the
                ' slot and the nesting level.
                same = askjoin("De volgende personen zijn als vrouwelijke partner betrokken bij het samenvoegen van twee relaties. Geef aan wat te doen.", "person", _
                                mergewife1id, mergewife2id, dsn, False,
                                procopt_automatic_merge <> 4, -1)
                If same = False Then
                    mergenestinglevel -= 1
                    mergeintmedresultscounter = mc1 - 1
                    Exit Sub
                End If

                If stopproces = True Then
                    mergenestinglevel -= 1
                    mergeintmedresultscounter = mc1 - 1
                    Exit Sub
                End If
            End If
        End If

        ' After this block use2 is True only when both records' lines are wanted.
        If use1 = False Then
            If use2 Then
                Dim aap As Object = gsets.dc(dsn).fams1
                gsets.dc(dsn).fams1 = gsets.dc(dsn).fams2
                gsets.dc(dsn).fams2 = aap
                use1 = True
                use2 = False
            End If
        End If
        Dim sgedcomrec3(12) As Boolean
        linesmatch = False
        ' Working copies. Lines are removed from these as they are consumed, while the stored
        ' arrays stay as they were until the result is written back.
        Dim famrecs1() As gedcomrec = gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs.Clone
        Dim famrecs2() As gedcomrec = gsets.dc(dsn).fams(gsets.dc(dsn).fams2).recs.Clone

        'remove sources from differing records
        Dim z As Integer = 1
        ' Lines tagged 152, 216 or 109 are stripped from the second copy only, together with every
        ' deeper line under them, so they are not carried over when its leftovers are appended at
        ' the end. z is stepped back once so the line that slid into position z is checked on the
        ' next pass.
        While z <= famrecs2.GetUpperBound(0)
            Select Case famrecs2(z).tag
                Case 152, 216, 109 '{momenten. stukken, bron,Document
                    removegedcomrec(famrecs2, z)
                    While z <= famrecs2.GetUpperBound(0)
                        If famrecs2(z).level <= 1 Then
                            Exit While
                        End If
                        removegedcomrec(famrecs2, z)
                    End While
                    z = z - 1
            End Select
            z += 1
        End While

        ' A leading tag 142 line is dropped from each copy before the pairing loop.
        If famrecs1(1).tag = 142 Then removegedcomrec(famrecs1, 1)
        If famrecs2(1).tag = 142 Then removegedcomrec(famrecs2, 1)
        Dim varstach1(0) As Integer
        Dim varstach2(0) As Integer
        calcdiv(famrecs1, famrecs2, "")


        ' The result starts from the stored first record. After calcdiv, the first record's stored
        ' line at index 1 is put back at position 1.
        thisfamrecord = gsets.dc(dsn).fams(gsets.dc(dsn).fams1)
        thisfamrecord.recs = gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs.Clone

        Dim gedcomrecout1() As gedcomrec = famrecs1.Clone
        'calc div single only uses left on second run, gedcomrecout1  is dummy
        calcdiv(thisfamrecord.recs, gedcomrecout1, "nofilter")
        thisfamrecord.recsadd(gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs(1), 1)
        Dim lastused As Integer = 1
        ' With use2 False the second copy is discarded, so every famrecs2 branch below is skipped
        ' and nothing is appended at the end.
        If use2 = False Then
            famrecs2 = Nothing
        End If

        Dim z2 As Integer = 1
        ' z2 never advances. Every branch removes the line at z2 from famrecs1, so lines are
        ' consumed from the front, and the loop ends once nothing past slot 0 remains.
        While z2 <= famrecs1.GetUpperBound(0)
            If famrecs1(z2).level = 1 Then

                Select Case famrecs1(z2).tag
                    'so far no need tyo go deeper
                    Case 213

                        ' Only the first level-1 213 line of famrecs2 is paired with this one.
                        ' Later 213 lines there wait for another 213 line of famrecs1 or are
                        ' appended at the end.
                        Dim recnum As Integer = famrecs1(z2).tag
                        Dim linetotest As String = famrecs1(z2).data
                        Dim linetobetested As String
                        Dim idrecord As gedcomrec
                        Dim nl As Integer = 1
                        If Not (famrecs2 Is Nothing) Then
                            Do Until nl > famrecs2.GetUpperBound(0)
                                If famrecs2(nl).level = 1 Then
                                    If famrecs2(nl).tag = 213 Then
                                        linetobetested = _
                                        famrecs2(nl).data
                                        ' Two different non-empty values go to addvaluetouse
                                        ' together with the result record. False aborts the whole
                                        ' merge; True clears linetotest so no extra 213 line is
                                        ' added here. When one side is empty the other's value is
                                        ' used, e.g. "" and "X" gives "X".
                                        If linetotest <> "" And linetobetested <> "" Then
                                            If linetotest <> linetobetested Then

                                                If addvaluetouse(recnum, "fams", 0,
                                                gsets.dc(dsn).fams1id, gsets.dc(dsn).fams2id,
                                                linetotest, linetobetested, thisfamrecord, _
                                                 New persrecords, dsn) = False Then
                                                    ' Abort path: both stored entries get their
                                                    ' snapshots back, and the report slot and nesting
                                                    ' level are released.
                                                    oldfam1.makecopy(
                                                     gsets.dc(dsn).fams(gsets.dc(dsn).fams1), dsn)
                                                    oldfam2.makecopy(
                                                     gsets.dc(dsn).fams(gsets.dc(dsn).fams2), dsn)
                                                    mergeintmedresultscounter = mc1 - 1
                                                    mergenestinglevel -= 1
                                                    Exit Sub
                                                Else
                                                    linetotest = ""
                                                End If
                                            End If
                                        ElseIf linetotest = "" And linetobetested <> "" Then
                                            linetotest = linetobetested
                                        ElseIf linetobetested = "" And linetotest <> "" Then
                                            linetotest = linetotest
                                        End If
                                        If linetotest <> "" Then
                                            ' The kept value is written as a fresh level-1 213
                                            ' line. Only level, tag and data are set on idrecord.
                                            idrecord.level = 1
                                            idrecord.tag = 213
                                            idrecord.data = linetotest
                                            thisfamrecord.recsadd(idrecord)
                                        End If

                                        ' Both matched lines are consumed, and the line of the first
                                        ' record that slid into position z2 is handled on its own.
                                        removegedcomrec(famrecs1, z2)
                                        ' Only the two level-1 lines go here. Deeper lines under
                                        ' the famrecs1 line reach the result through the outer
                                        ' Else branch on later passes, while those under the
                                        ' famrecs2 line stay there until the final append.
                                        removegedcomrec(famrecs2, nl)
                                        Continue While
                                    End If

                                End If
                                nl += 1
                            Loop
                        End If
                        ' Reached only when no 213 line was paired. linetotest still equals the
                        ' line's data, so the unmatched line is copied as it stands and removed.
                        If z2 <= famrecs1.GetUpperBound(0) Then 'if nores are left
                            If linetotest = famrecs1(z2).data Then
                                'als deze regel al niet was samengevoegd in bovenstaande
                                'bijvoorbeeld root samenvoegen, dan nu op basis van data samenvoegen
                                thisfamrecord.recsadd(famrecs1(z2))
                                removegedcomrec(famrecs1, z2)
                            End If
                        End If

                    Case 125
                        Dim recnum As Integer = famrecs1(z2).tag
                        Dim linetotest As String = famrecs1(z2).data
                        Dim linetobetested As String
                        Dim overlaprange As String
                        Dim persrecfound As gedcomrec
                        Dim nl As Integer = 1
                        If Not (famrecs2 Is Nothing) Then
                            Do Until nl > famrecs2.GetUpperBound(0)
                                If famrecs2(nl).level = 1 Then
                                    If famrecs2(nl).tag = 125 Then
                                        linetobetested = _
                                        famrecs2(nl).data
                                        If linetotest <> "" And linetobetested <> "" Then
                                            ' Containment keeps the longer text in both variables.
                                            ' With "1900" here and "ABT 1900" there, the first
                                            ' InStr gives 0 and the second gives 5, so "ABT 1900"
                                            ' is kept.
                                            If InStr(linetotest, linetobetested) > 0 Then
                                                linetobetested = linetotest
                                            ElseIf InStr(linetobetested, linetotest) > 0 Then
                                                linetotest = linetobetested
                                            ElseIf linetotest <> linetobetested Then
                                                'compare dates
                                                If rangesoverlap(linetotest, linetobetested, overlaprange) = False Then

                                                    If addvaluetouse(recnum, "fams",
                                                    0, gsets.dc(dsn).fams1id,
                                                    gsets.dc(dsn).fams2id, linetotest,
                                                    linetobetested, thisfamrecord,
                                                    New persrecords, dsn) = False Then
                                                        oldfam1.makecopy(
                                                        gsets.dc(dsn).fams(gsets.dc(dsn).fams1), dsn)
                                                        oldfam2.makecopy(
                                                         gsets.dc(dsn).fams(gsets.dc(dsn).fams2), dsn)
                                                        mergeintmedresultscounter = mc1 - 1
                                                        mergenestinglevel -= 1
                                                        Exit Sub
                                                    Else
                                                        linetotest = ""
                                                    End If
                                                End If
                                            End If

                                        ElseIf linetotest = "" And linetobetested <> "" Then
                                            linetotest = linetobetested
                                        ElseIf linetobetested = "" And linetotest <> "" Then
                                            linetotest = linetotest
                                        End If
                                        ' As in the 213 branch, a reconciled value becomes a new
                                        ' level-1 line, and a value cleared by addvaluetouse adds
                                        ' nothing here.
                                        If linetotest <> "" Then
                                            persrecfound.level = 1
                                            persrecfound.tag = 125
                                            persrecfound.data = linetotest
                                            thisfamrecord.recsadd(persrecfound)
                                        End If

                                        removegedcomrec(famrecs1, z2)
                                        removegedcomrec(famrecs2, nl)
                                        Continue While
                                    End If

                                End If
                                nl += 1
                            Loop
                        End If
                        ' An unpaired 125 line is copied unchanged, as in the 213 branch.
                        If z2 <= famrecs1.GetUpperBound(0) Then 'if  recs left
                            If linetotest = famrecs1(z2).data Then
                                'als deze regel al niet was samengevoegd in bovenstaande
                                'bijvoorbeeld root samenvoegen, dan nu op basis van data samenvoegen
                                thisfamrecord.recsadd(famrecs1(z2))
                                removegedcomrec(famrecs1, z2)
                            End If
                        End If

                        'merge one or unique occurences
                    Case 174, 163, 161, 129, 164

                        Dim row1, row2 As String
                        Dim indexonefams, recnumtocheck As Integer, linetobetested As String
                        ' These tags keep a single header in the result. Each same-tag block of
                        ' both records is folded under it: deeper 125, 180 and 213 lines are
                        ' reduced to one value each, and all other deeper lines are inserted after
                        ' the header.
                        recnumtocheck = famrecs1(z2).tag
                        'finding start of tag
                        Dim i As Integer = 1
                        ' The loop leaves i at the first level-1 line with this tag in the result,
                        ' or at numrecords + 1 when there is none.
                        For i = 1 To thisfamrecord.numrecords
                            If thisfamrecord.recs(i).level = 1 _
                            And thisfamrecord.recs(i).tag = recnumtocheck Then Exit For
                        Next i
                        ' A new header is inserted at i. Either way i then points just past the
                        ' header, and each insertion at i below is followed by i += 1, so the
                        ' inserted lines keep their order.
                        If i > thisfamrecord.numrecords Then
                            'if not existing yet, add line and end pointer to it
                            thisfamrecord.recsadd(famrecs1(z2), i)
                            i += 1
                        Else
                            'else move pointer to end of  section
                            i += 1
                        End If

                        row1 = "" : row2 = ""
                        Dim row1start As String = "" : Dim row2start As String = ""
                        Dim row1txt As String = "" : Dim row2txt As String = ""
                        indexonefams = 1
                        If Not (famrecs2 Is Nothing) Then

                            ' Every famrecs2 block with this tag is folded in, not just the first.
                            ' For tags 125, 180 and 213 a later block overwrites the value read
                            ' from an earlier one.
                            Do Until indexonefams > famrecs2.GetUpperBound(0)
                                If famrecs2(indexonefams).level = 1 And _
                                famrecs2(indexonefams).tag = recnumtocheck Then
                                    removegedcomrec(famrecs2, indexonefams)
                                    'check if record complete
                                    Do Until indexonefams > famrecs2.GetUpperBound(0)
                                        If famrecs2(indexonefams).level < 2 Then Exit Do
                                        ' Second-record values land in row1start (125), row1txt
                                        ' (180) and row2txt (213).
                                        If famrecs2(indexonefams).tag = 125 Then
                                            row1start = _
                                            famrecs2(indexonefams).data
                                        ElseIf famrecs2(indexonefams).tag = 180 Then
                                            row1txt = _
                                            famrecs2(indexonefams).data
                                        ElseIf famrecs2(indexonefams).tag = 213 Then
                                            row2txt = _
                                             famrecs2(indexonefams).data
                                        Else
                                            thisfamrecord.recsadd(famrecs2(indexonefams), i)
                                            i += 1
                                        End If
                                        removegedcomrec(famrecs2, indexonefams)
                                    Loop

                                    ' Stepping back one makes the scan look again at the line
                                    ' before the removed block before moving on.
                                    indexonefams -= 1

                                    'a deeper level?
                                Else
                                    indexonefams += 1
                                End If
                            Loop
                        End If

                        ' The first record's own header goes now; it was added above only when the
                        ' result had none.
                        removegedcomrec(famrecs1, z2)

                        'check if record complete
                        Do Until z2 > famrecs1.GetUpperBound(0)
                            If famrecs1(z2).level < 2 Then Exit Do
                            ' First-record values land in row1 (125), row2 (180) and row2start
                            ' (213).
                            If famrecs1(z2).tag = 125 Then
                                row1 = _
                                famrecs1(z2).data
                            ElseIf famrecs1(z2).tag = 180 Then
                                row2 = _
                                famrecs1(z2).data
                            ElseIf famrecs1(z2).tag = 213 Then
                                row2start = _
                                 famrecs1(z2).data
                            Else
                                thisfamrecord.recsadd(famrecs1(z2), i)
                                i += 1
                            End If
                            removegedcomrec(famrecs1, z2)
                        Loop

                        'compare the sums
                        nfamrrecord.level = 2
                        ' Pairs compared below, first record then second: row1 with row1start for
                        ' 125, row2 with row1txt for 180, and row2start with row2txt for 213. If
                        ' only one side has a value, that value is used.
                        nfamrrecord.tag = 125
                        If row1 <> "" Or row1start <> "" Then
                            If row1 <> "" And row1start = "" Then
                                nfamrrecord.data = row1
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row1 = "" And row1start <> "" Then
                                nfamrrecord.data = row1start
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row1 <> "" And row1start <> "" Then
                                ' nfamrrecord.data is passed as rangesoverlap's third argument, so
                                ' on an overlap the added line carries whatever value that call
                                ' left there.
                                If rangesoverlap(row1, row1start,
                                             nfamrrecord.data) = True Then
                                    thisfamrecord.recsadd(nfamrrecord, i)
                                    i += 1
                                Else
                                    ' A conflict goes to addvaluetouse with the sub-tag and the
                                    ' insert position i. A False result restores both records and
                                    ' unwinds, as in the branches above.
                                    Dim addedok As Boolean = _
                                    addvaluetouse(recnumtocheck, "fams", 125,
                                    gsets.dc(dsn).fams1id, gsets.dc(dsn).fams2id, row1,
                                                  row1start, thisfamrecord, New persrecords, dsn,
                                                  i)
                                    If addedok = False Then
                                        oldfam1.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams1), dsn)
                                        oldfam2.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams2), dsn)
                                        mergeintmedresultscounter = mc1 - 1
                                        mergenestinglevel -= 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                        nfamrrecord.level = 2
                        nfamrrecord.tag = 180
                        If row2 <> "" Or row1txt <> "" Then
                            If row2 <> "" And row1txt = "" Then
                                nfamrrecord.data = row2
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row2 = "" And row1txt <> "" Then
                                nfamrrecord.data = row1txt
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row2 <> "" And row1txt <> "" Then
                                ' Text pairs use containment: "Church" and "Old Church" give InStr
                                ' 0 one way and 5 the other, so "Old Church" is kept. Only strings
                                ' that do not contain each other go to addvaluetouse.
                                If InStr(row2, row1txt) > 0 Then
                                    nfamrrecord.data = row2
                                    thisfamrecord.recsadd(nfamrrecord, i)
                                    i += 1
                                ElseIf InStr(row1txt, row2) > 0 Then
                                    nfamrrecord.data = row1txt
                                    thisfamrecord.recsadd(nfamrrecord, i)
                                    i += 1
                                Else
                                    Dim addedok As Boolean = _
                                    addvaluetouse(recnumtocheck, "fams", 180,
                                    gsets.dc(dsn).fams1id, gsets.dc(dsn).fams2id, row2,
                                    row1txt, thisfamrecord, New persrecords, dsn, i)

                                    If addedok = False Then
                                        oldfam1.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams1), dsn)
                                        oldfam2.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams2), dsn)
                                        mergeintmedresultscounter = mc1 - 1
                                        mergenestinglevel -= 1
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                        nfamrrecord.level = 2
                        nfamrrecord.tag = 213
                        If row2start <> "" Or row2txt <> "" Then
                            If row2start <> "" And row2txt = "" Then
                                nfamrrecord.data = row2start
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row2start = "" And row2txt <> "" Then
                                nfamrrecord.data = row2txt
                                thisfamrecord.recsadd(nfamrrecord, i)
                                i += 1
                            ElseIf row2start <> "" And row2txt <> "" Then
                                ' Same containment rule for the 213 pair.
                                If InStr(row2start, row2txt) > 0 Then
                                    nfamrrecord.data = row2start
                                    thisfamrecord.recsadd(nfamrrecord, i)
                                    i += 1
                                ElseIf InStr(row2txt, row2start) > 0 Then
                                    nfamrrecord.data = row2txt
                                    thisfamrecord.recsadd(nfamrrecord, i)
                                    i += 1
                                Else
                                    Dim addedok As Boolean = _
                                    addvaluetouse(recnumtocheck, "fams", 213, _
                                        gsets.dc(dsn).fams1id, gsets.dc(dsn).fams2id, row2start, _
                                                   row2txt, thisfamrecord, New persrecords, dsn, i)
                                    If addedok = False Then
                                        oldfam1.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams1), _
                                         dsn)
                                        oldfam2.makecopy(gsets.dc(dsn).fams(gsets.dc(dsn).fams2), _
                                         dsn)
                                        mergeintmedresultscounter = _
                                         mc1 - 1
                                        mergenestinglevel -= 1
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Case Else
                        ' Any other level-1 line is copied with its whole block of deeper lines,
                        ' without looking at famrecs2. A same-tag block there is appended by the
                        ' final loop.
                        thisfamrecord.recsadd(famrecs1(z2))
                        removegedcomrec(famrecs1, z2)
                        While z2 <= famrecs1.GetUpperBound(0)
                            If famrecs1(z2).level < 2 Then Exit While
                            thisfamrecord.recsadd(famrecs1(z2))
                            removegedcomrec(famrecs1, z2)
                        End While
                End Select


            Else
                ' Lines that are not level 1 arrive here when an earlier branch left them behind,
                ' e.g. the deeper lines under a paired 213 or 125 line, and are copied one at a
                ' time.
                thisfamrecord.recsadd(famrecs1(z2))
                removegedcomrec(famrecs1, z2)
            End If
        End While

        ' Whatever the pairing did not consume from the second record is appended in order. An
        ' upper bound of 0 means only slot 0 is left.
        If Not (famrecs2 Is Nothing) AndAlso famrecs2.GetUpperBound(0) <> 0 Then
            For l As Integer = 1 To famrecs2.GetUpperBound(0)
                thisfamrecord.recsadd(famrecs2(l))
            Next
        End If
        j = thisfamrecord.recs.GetUpperBound(0)
        ' Walking down from the end means a removal only shifts lines already checked. Index 1 is
        ' never removed.
        While j >= 2
            If thisfamrecord.recs(j).level = 0 And thisfamrecord.recs(j).tag = 0 Then 'dangling
                removegedcomrec(thisfamrecord.recs, j)
                logsconsolelog("removing empty record" & j.ToString)
            End If
            j -= 1
        End While


        'remove empty notes and fix textline
        j = 1
        j = thisfamrecord.recs.GetUpperBound(0)
        ' Second pass repeats the dangling-line check and also turns Nothing data into empty
        ' strings.
        While j >= 2
            If thisfamrecord.recs(j).level = 0 And thisfamrecord.recs(j).tag = 0 Then 'dangling
                removegedcomrec(thisfamrecord.recs, j)
                logsconsolelog("removing empty record" & j.ToString)
            End If
            If thisfamrecord.recs(j).data Is Nothing Then thisfamrecord.recs(j).data = ""
            j -= 1
        End While

        gsets.dc(dsn).resetid()
        ' The merged lines replace the first entry's lines, and its id and origid are both set to
        ' fams1id.
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs = thisfamrecord.recs
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).id = gsets.dc(dsn).fams1id 'in case of redundancy
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).origid = gsets.dc(dsn).fams1id 'in case of redundancy

        Dim tobemerged As Integer = Array.BinarySearch(gsets.dc(dsn).famsids,
                                          gsets.dc(dsn).fams2id)

        ' People and associations that point to the second record are relinked to fams1 before
        ' its members are cleaned, so a link turned into a repeat of one to fams1 goes.
        dropfamrels(dsn, gsets.dc(dsn).fams2, gsets.dc(dsn).fams1)
        gsets.dc(dsn).assosetfieldto("famnaar", gsets.dc(dsn).fams2id, gsets.dc(dsn).fams1id)

        'adapt indiv records
        For j = gsets.dc(dsn).fams(gsets.dc(dsn).fams1).numrecords To 1 Step -1
            'required with indirect referencing impacted records
            'in a skin tag loop

            Select Case gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs(j).tag
                ' The loop runs backwards so a removed line does not make it skip the next one.
                ' For these tags the data is decoded as a person number, and with opschoon set
                ' that person goes through opschonenpersoon. If any of this throws, the line is
                ' removed. With opschoon False nothing in the Try runs, so nothing is removed.
                Case 152, 216, 109  '{bron: momenten. stukken,: Document Documentnummer

                    Try
                        If opschoon Then
                            opschonenpersoon(
                             gsets.dc(dsn).pers(
                gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs(j).data)),
                             dsn, False)
                        End If

                    Catch
                        removegedcomrec(gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs, j)
                    End Try


            End Select

        Next


        ' This "#" suffix is what the checks at the top test for, so a later mergefams on this
        ' entry replaces or discards it instead of merging it again.
        gsets.dc(dsn).fams(gsets.dc(dsn).fams2).id = gsets.dc(dsn).fams(gsets.dc(dsn).fams2).id & "#"
        gsets.dc(dsn).removefromfamslist(gsets.dc(dsn).fams2id)
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).needscanningforredundancy = True
        numchanges += 1
        ' Duplicate lines are dropped and the record is re-analysed, since the merge can leave the
        ' same line from both records.
        verwijderdubbelerecords(gsets.dc(dsn).fams(gsets.dc(dsn).fams1).recs)
        gsets.dc(dsn).removeredancyfrommerging(gsets.dc(dsn).fams1)
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).analyse(dsn)
        gsets.dc(dsn).fams(gsets.dc(dsn).fams1).orgdsn = dsn

        'add results to  results list to export later
        mergeintmedresults(mc1).type = "fams"
        ' idafter lets the report find the merged record again by id when it is written.
        mergeintmedresults(mc1).idafter = gsets.dc(dsn).fams1id
        mergenestinglevel -= 1

        ' Only the outermost merge writes the report. Slots from the newest down to mc1, including
        ' those added by calls made during this one, are each logged as a before/after table and
        ' then released by resetting the counter.
        If mergenestinglevel = 0 Then
            For z = mergeintmedresultscounter To mc1 Step -1
                If mergeintmedresults(z).type = "pers" Then
                    Try
                        ' A person entry whose lookup or table build throws is skipped silently;
                        ' the family branch below has no such guard.
                        Dim itemmise() As reportitems = gsets.dc(dsn).pers(
                        gsets.dc(dsn).decodepersnum(mergeintmedresults(z).idafter)).itemmise(dsn)
                        logsconsolelog(mergeintmedresults(z).textbefore &
                                    gedcomset.writeitemtablehtmllong(mergeintmedresults(z).items1,
                                    mergeintmedresults(z).items2, itemmise), fnumrep)
                    Catch
                    End Try
                Else
                    Dim itemmise() As reportitems = gsets.dc(dsn).fams(
                     gsets.dc(dsn).decodefamsnum(mergeintmedresults(z).idafter)).itemmise(dsn)
                    logsconsolelog(mergeintmedresults(z).textbefore &
                    gedcomset.writeitemtablehtmllong(mergeintmedresults(z).items1,
                    mergeintmedresults(z).items2, itemmise), fnumrep)
                End If
            Next
            mergeintmedresultscounter = mc1 - 1
        End If

    End Sub

End Module
