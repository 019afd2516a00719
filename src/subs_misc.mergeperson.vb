' Merges a second person into a first within one data set, builds a combined record list and then
' retires the second person. mergeperson takes snapshots of both persons and refuses merges where
' one person's children are too young for the other. It then walks the first person's records one
' level-1 group at a time and pairs each group with the second person's group of the same tag.
' Along the way it reconciles single values, tag-125 subrecords (compared as ranges) and tag-180
' subrecords (compared as text). Conflicts it cannot settle go to addvaluetouse, and a False
' answer restores both persons from the snapshots. The module-level counters mergenestinglevel and
' mergeintmedresultscounter let only the outermost call write the accumulated before/after HTML
' report.
Partial Module subs_misc
    ''' <summary>
    ''' use1 and use2 choose whose data survives. When only use2 is set, the two persons are swapped
    ''' so pers1 is always the kept record. When use2 ends up False, the second person's records are
    ''' dropped instead of merged. forced skips the child-age checks.
    ''' </summary>
    Public Sub mergeperson(ByVal use1 As Boolean, ByVal use2 As Boolean, ByVal noques As Boolean, ByVal dsn As Integer, ByVal forced As Boolean)
        Dim bestaat, hasres As Boolean
        Dim valueis1, valueis2 As String
        Dim gc1(), gc2(), gcx As commonconstandstrucs.gedcomrec
        Dim gedcomrec1, gedcomrec2 As Integer
        Dim usesx As Object
        Dim currentptr As Integer
        Dim bestaatlijst() As Boolean
        Dim ugsb(), gsc() As Integer
        Dim currentres2, currentres2fam As commonconstandstrucs.reportitems()
        tekstregels = ""
        Dim resaantpers1 As gedcomset.persrecords
        Dim hasadded As Boolean
        Dim recmerged As gedcomset.persrecords
        resaantpers1 = Nothing
        ' Snapshots are taken before anything changes. Every abort after the merge has started
        ' copies them back with makecopy, so neither person is left half-merged.
        gsets.dc(dsn).pers(gsets.dc(dsn).pers1).makecopy(resaantpers1, dsn)
        Dim resaantpers2 As gedcomset.persrecords
        resaantpers2 = Nothing
        gsets.dc(dsn).pers(gsets.dc(dsn).pers2).makecopy(resaantpers2, dsn)
        recmerged = Nothing
        hasadded = True
        With gsets.dc(dsn)
            If .pers1 <= 0 Or .pers2 <= 0 Then
                Exit Sub
            End If
            ' An id ending in "#" marks a person already merged away (this routine appends it at
            ' the end). A recs array of length 1 has nothing past the unused index 0, since
            ' records are read from index 1. Either case ends the merge.
            If Right(.pers(gsets.dc(dsn).pers1).id, 1) = "#" Or .pers(gsets.dc(dsn).pers1).recs.Length = 1 Then
                Exit Sub
            End If
            If Right(.pers(gsets.dc(dsn).pers2).id, 1) = "#" Or .pers(gsets.dc(dsn).pers2).recs.Length = 1 Then
                Exit Sub
            End If
            ' Both persons are analysed before hasfams and cabirtdate are read in the checks
            ' below.
            .pers(.pers1).analyse(dsn)
            .pers(.pers2).analyse(dsn)
            ' Plausibility check, run unless forced: the other person must be old enough to be
            ' compared with each child of this person's families.
            If forced = False Then
                If .pers(.pers1).hasfams = True Then
                    Dim childcount As Integer = 0
                    For Each gc As commonconstandstrucs.gedcomrec In .pers(.pers1).recs
                        ' Tag-144 records carry a family reference. Inside that family, each
                        ' tag-109 record decodes to a person number, and those persons are treated
                        ' as children.
                        If gc.tag = 144 Then
                            ' If a family or person lookup fails, the Catch skips the rest of that
                            ' family's check without refusing the merge.
                            Try
                                For Each famrec As commonconstandstrucs.gedcomrec In .fams(.decodefamsnum(gc.data, False)).recs
                                    If famrec.tag = 109 Then
                                        Dim cn As Integer = .decodepersnum(famrec.data, False)
                                        ' If either person is listed among the other's children,
                                        ' the merge would make someone their own child, so it is
                                        ' refused.
                                        If cn = .pers2 Or cn = .pers1 Then
                                            Exit Sub
                                        End If
                                        If notwimnull(.pers(cn).cabirtdate) And notwimnull(.pers(.pers2).cabirtdate) Then
                                            ' Example: pers2 was born in 1900 and a child in 1910.
                                            ' Since 1910 <= 1900+13, the merge ends. A child born
                                            ' in 1920 is counted instead.
                                            If .pers(cn).cabirtdate <= .pers(.pers2).cabirtdate.AddYears(13) Then
                                                Exit Sub
                                            Else
                                                childcount = childcount + 1
                                            End If
                                        End If
                                    End If
                                Next
                                ' A family that has children, none of whom could be dated against
                                ' the other's known birth date, also refuses the merge.
                                If childcount <= 0 And .fams(.decodefamsnum(gc.data, False)).chilcnt > 0 And notwimnull(.pers(.pers2).cabirtdate) Then Exit Sub
                            Catch
                            End Try
                        End If
                    Next
                End If
                ' Same check mirrored: pers2's children are tested against pers1's birth date.
                If .pers(.pers2).hasfams = True Then
                    Dim childcount As Integer = 0
                    For Each gc As commonconstandstrucs.gedcomrec In .pers(.pers2).recs
                        If gc.tag = 144 Then
                            Try
                                For Each famrec As commonconstandstrucs.gedcomrec In .fams(.decodefamsnum(gc.data, False)).recs
                                    If famrec.tag = 109 Then
                                        Dim cn As Integer = .decodepersnum(famrec.data, False)
                                        If cn = .pers2 Or cn = .pers1 Then
                                            Exit Sub
                                        End If
                                        If notwimnull(.pers(cn).cabirtdate) And notwimnull(.pers(.pers1).cabirtdate) Then
                                            If .pers(cn).cabirtdate <= .pers(.pers1).cabirtdate.AddYears(13) Then
                                                Exit Sub
                                            Else
                                                childcount = childcount + 1
                                            End If
                                        End If
                                    End If
                                Next
                                If childcount <= 0 And .fams(.decodefamsnum(gc.data, False)).chilcnt > 0 And notwimnull(.pers(.pers1).cabirtdate) Then Exit Sub
                            Catch
                            End Try
                        End If
                    Next
                End If
            End If
            .getpersondatarecsnew(.pers1, gc1, True, True, False)
            If gsets.dc(dsn).pers2 < 0 Then
                Exit Sub
            End If
            .getpersondatarecsnew(.pers2, gc2, True, True, False)
            Dim ignorerecs As Integer
            ' From here on the merge is on record: a nesting level and a report slot are claimed.
            ' Each later abort winds mergenestinglevel down by one and sets
            ' mergeintmedresultscounter to currentptr - 1 before it restores the snapshots.
            mergenestinglevel = mergenestinglevel + 1
            mergeintmedresultscounter = mergeintmedresultscounter + 1
            currentptr = mergeintmedresultscounter
            ' items1 and items2 are captured before any swap, so the report shows both persons as
            ' they were.
            mergeintmedresults(mergeintmedresultscounter).textbefore = "<div class=""newpage""><P>De volgende personen worden samengevoegd:" & vbCrLf & "</div>"
            mergeintmedresults(currentptr).items1 = gsets.dc(dsn).pers(.pers1).itemmise(dsn)
            mergeintmedresults(currentptr).items2 = gsets.dc(dsn).pers(.pers2).itemmise(dsn)
            mergeintmedresults(currentptr).type = "pers"
            ' Swapping the indexes and the snapshots together keeps each snapshot tied to the
            ' person it came from.
            If use1 = False Then
                If use2 = True Then
                    usesx = gsets.dc(dsn).pers1
                    gsets.dc(dsn).pers1 = gsets.dc(dsn).pers2
                    gsets.dc(dsn).pers2 = usesx
                    Dim resswap As gedcomset.persrecords = resaantpers1
                    resaantpers1 = resaantpers2
                    resaantpers2 = resswap
                    use1 = True
                    use2 = False
                End If
            End If
            'moeten üit gc 'doopsgezind en indidolle weg dus
            gedcomrec1 = 1
            ' Each level-1 record tagged 143 or 144 is removed together with the deeper-level
            ' records that follow it.
            Do While gedcomrec1 <= gc2.GetUpperBound(0)
                Select Case gc2(gedcomrec1).tag
                    Case 143, 144
                        removegedcomrec(gc2, gedcomrec1)
                        Do Until gedcomrec1 > gc2.GetUpperBound(0)
                            If gc2(gedcomrec1).level > 1 Then
                                removegedcomrec(gc2, gedcomrec1)
                            Else
                                Exit Do
                            End If
                        Loop
                        ' Removal shifts the next record into the current slot. Stepping back
                        ' cancels the increment below so that record is examined too.
                        gedcomrec1 = gedcomrec1 - 1
                End Select
                gedcomrec1 = gedcomrec1 + 1
            Loop
            ReDim bestaatlijst(12)
            bestaat = False
            'vb.net moeten we hier geen kopie maken van gc1, gc2 anders worden ze ook in het bestand meegeschreven, 
            'en dat willen we natuurlijk niet want anders nemen we iets mee wat niet moest en kwijt raken wat moest
            gc1 = CType(.pers(.pers1).recs.Clone(), commonconstandstrucs.gedcomrec())
            gc2 = CType(.pers(.pers2).recs.Clone(), commonconstandstrucs.gedcomrec())
            ' A leading tag-153 record at index 1 is dropped from both working copies before they
            ' are compared.
            If gc1(1).tag = 153 Then removegedcomrec(gc1, 1)
            If gc2(1).tag = 153 Then removegedcomrec(gc2, 1)
            ReDim ugsb(0)
            ReDim gsc(0)
            calcdiv(gc1, gc2, "")
            recmerged = .pers(.pers1)
            recmerged.recs = CType(.pers(.pers1).recs.Clone(), commonconstandstrucs.gedcomrec())
            Dim gc1x As commonconstandstrucs.gedcomrec()
            gc1x = CType(gc1.Clone(), commonconstandstrucs.gedcomrec())
            calcdiv(recmerged.recs, gc1x, "nofilter")

            ' pers1's first record goes in at position 1. The cleanup loop near the end stops at
            ' index 2, so this slot is never touched there.
            recmerged.recsadd(.pers(.pers1).recs(1), 1)
            ignorerecs = 1

            ' Without use2, gc2 is cleared. Every pairing step below checks for Nothing and then
            ' just copies pers1's records.
            If use2 = False Then
                gc2 = Nothing
            End If
            gedcomrec1 = 1
            ' gc1 is consumed rather than stepped through. Each branch removes the record at
            ' gedcomrec1, whose index stays put, and the loop ends once gc1 has nothing above
            ' index 0.
            Do While gedcomrec1 <= gc1.GetUpperBound(0)
                If gc1(gedcomrec1).level = 1 Then
                    Select Case gc1(gedcomrec1).tag
                        ' Tags 166, 198 and 195 are treated as single values. The first level-1
                        ' record of the same tag in gc2 is paired with this one and the two are
                        ' reconciled.
                        Case 166, 198, 195
                            Dim matched As Boolean = False
                            valueis1 = gc1(gedcomrec1).data
                            If gc2 Is Nothing = False Then
                                For gedcomrec2 = 1 To gc2.GetUpperBound(0)
                                    If gc2(gedcomrec2).level = 1 AndAlso gc2(gedcomrec2).tag = gc1(gedcomrec1).tag Then
                                        valueis2 = CType(gc2(gedcomrec2).data, String)
                                        If valueis1 <> "" And valueis2 <> "" Then
                                            If valueis1 <> valueis2 Then
                                                ' For tag 195, differing values keep pers1's value,
                                                ' and no question is asked.
                                                If gc1(gedcomrec1).tag = 195 Then
                                                    valueis1 = valueis1
                                                Else
                                                    Dim newrec1 As commonconstandstrucs.gedcomrec
                                                    newrec1.level = 1
                                                    newrec1.tag = gc1(gedcomrec1).tag
                                                    hasadded = False
                                                    ' For 166 and 198, differing non-empty values go to
                                                    ' addvaluetouse, which receives recmerged and can
                                                    ' add the chosen value itself.
                                                    hasadded = addvaluetouse(newrec1.tag, "pers", 0, gsets.dc(dsn).pers1id, gsets.dc(dsn).pers2id, CType(valueis1, String), CType(valueis2, String), Nothing, recmerged, dsn, 0)
                                                    If hasadded = False Then ' opklaringang2 andere waarden
                                                        ' Rollback: releases this call's report slot and
                                                        ' nesting level, and writes both snapshots back
                                                        ' before leaving.
                                                        mergeintmedresultscounter = currentptr - 1
                                                        mergenestinglevel = mergenestinglevel - 1
                                                        resaantpers1.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers1), dsn)
                                                        resaantpers2.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers2), dsn)
                                                        Exit Sub
                                                    End If
                                                    ' Cleared so the block below does not add a second
                                                    ' record for this tag.
                                                    valueis1 = ""
                                                End If
                                            Else
                                                ' Equal values: the gc1 record is copied here.
                                                ' Because valueis1 is still set, the block below
                                                ' then adds a record with the same value again.
                                                recmerged.recsadd(gc1(gedcomrec1), 0)
                                            End If
                                        ElseIf gc1(gedcomrec1).tag = 198 Then
                                            If CType(valueis1, String) = "" Then valueis1 = valueis2
                                            If CType(valueis1, String) = "U" And CType(valueis2, String) <> "U" Then
                                                valueis1 = valueis2
                                            End If
                                            If CType(valueis2, String) = "U" And CType(valueis1, String) <> "U" Then
                                                valueis2 = valueis1
                                            End If
                                        ElseIf CType(valueis1, String) = "" And CType(valueis2, String) <> "" Then
                                            valueis1 = valueis2
                                        ElseIf CType(valueis2, String) = "" And CType(valueis1, String) <> "" Then
                                            'need this do not remove
                                            valueis1 = valueis1
                                        End If
                                        If CType(valueis1, String) <> "" Then
                                            gcx.level = 1
                                            gcx.tag = gc1(gedcomrec1).tag
                                            gcx.data = valueis1
                                            recmerged.recsadd(gcx, 0)
                                        End If

                                        matched = True
                                        ' Both paired parent records are removed. Their
                                        ' deeper-level subrecords, pers1's first, are then copied
                                        ' into recmerged and removed.
                                        removegedcomrec(gc1, gedcomrec1)
                                        removegedcomrec(gc2, gedcomrec2)
                                        Do Until gedcomrec1 > gc1.GetUpperBound(0)
                                            If gc1(gedcomrec1).level < 2 Then
                                                Exit Do
                                            End If
                                            recmerged.recsadd(gc1(gedcomrec1), 0)
                                            removegedcomrec(gc1, gedcomrec1)
                                        Loop
                                        Do Until gedcomrec2 > gc2.GetUpperBound(0)
                                            If gc2(gedcomrec2).level < 2 Then
                                                Exit Do
                                            End If
                                            recmerged.recsadd(gc2(gedcomrec2), 0)
                                            removegedcomrec(gc2, gedcomrec2)
                                        Loop
                                        gedcomrec2 = gedcomrec2 - 1
                                        Exit For
                                    End If
                                Next
                            End If
                            ' When gc2 is absent or holds no record of this tag, only pers1's
                            ' level-1 record is copied here. Its subrecords stay in gc1 and are
                            ' copied one by one by the non-level-1 branch at the end of the loop.
                            If matched = False AndAlso gedcomrec1 <= gc1.GetUpperBound(0) Then
                                If valueis1 = gc1(gedcomrec1).data Then recmerged.recsadd(gc1(gedcomrec1), 0) : removegedcomrec(gc1, gedcomrec1)
                            End If
                            Continue Do
                        ' For these tags, tag-125 subrecords are combined with rangesoverlap and
                        ' tag-180 subrecords by text containment. Other subrecords of both persons
                        ' are kept as they are.
                        Case 103, 110, 101, 126, 104, 121, 55, 57
                            Dim rec1usRelated As Integer
                            rec1usRelated = gc1(gedcomrec1).tag
                            ' ignorerecs finds the first level-1 record of this tag already in
                            ' recmerged. If there is none, the gc1 record is inserted at
                            ' numrecords + 1. In both cases ignorerecs ends just after it, so
                            ' later insertions land directly beneath that parent, in order.
                            ignorerecs = 1
                            With recmerged
                                Do Until ignorerecs > .numrecords
                                    If .recs(ignorerecs).level = 1 And .recs(ignorerecs).tag = rec1usRelated Then
                                        Exit Do
                                    End If
                                    ignorerecs = ignorerecs + 1
                                Loop
                                If ignorerecs > .numrecords Then
                                    recmerged.recsadd(gc1(gedcomrec1), ignorerecs)
                                    ignorerecs = ignorerecs + 1
                                Else
                                    ignorerecs = ignorerecs + 1
                                End If
                            End With

                            ' The 125 and 180 values are collected from both sides rather than
                            ' copied, so that at most one of each is written back.
                            Dim dataval1, placeval1, dataval2, placeval2 As String
                            dataval1 = ""
                            placeval2 = ""
                            placeval1 = ""
                            dataval2 = ""
                            If gc2 Is Nothing = False Then
                                ' Only the first level-1 gc2 record of the same tag is consumed.
                                ' Further gc2 records of that tag stay in gc2 and are appended
                                ' after the main loop.
                                For gedcomrec2 = 1 To gc2.GetUpperBound(0)
                                    If gc2(gedcomrec2).level = 1 And gc2(gedcomrec2).tag = rec1usRelated Then
                                        removegedcomrec(gc2, gedcomrec2)
                                        Do Until gedcomrec2 > gc2.GetUpperBound(0)
                                            If gc2(gedcomrec2).level < 2 Then
                                                Exit Do
                                            End If
                                            If gc2(gedcomrec2).tag = 125 Then
                                                dataval2 = gc2(gedcomrec2).data
                                            ElseIf gc2(gedcomrec2).tag = 180 Then
                                                placeval2 = gc2(gedcomrec2).data
                                            Else
                                                recmerged.recsadd(gc2(gedcomrec2), ignorerecs)
                                                ignorerecs = ignorerecs + 1
                                            End If
                                            removegedcomrec(gc2, gedcomrec2)
                                        Loop
                                        gedcomrec2 = gedcomrec2 - 1
                                        Exit For
                                    End If
                                Next
                            End If

                            ' pers1's parent record is removed the same way. Its 125 and 180
                            ' values are captured and its other subrecords are inserted after the
                            ' ones from gc2.
                            removegedcomrec(gc1, gedcomrec1)
                            Do Until gedcomrec1 > gc1.GetUpperBound(0)
                                If gc1(gedcomrec1).level < 2 Then
                                    Exit Do
                                End If
                                If gc1(gedcomrec1).tag = 125 Then
                                    dataval1 = gc1(gedcomrec1).data
                                ElseIf gc1(gedcomrec1).tag = 180 Then
                                    placeval1 = gc1(gedcomrec1).data
                                Else
                                    recmerged.recsadd(gc1(gedcomrec1), ignorerecs)
                                    ignorerecs = ignorerecs + 1
                                End If
                                removegedcomrec(gc1, gedcomrec1)
                            Loop
                            ' gcx is reused. level and tag are set before each use, and data is
                            ' set in each branch that writes it.
                            gcx.level = 2
                            gcx.tag = 125
                            If dataval1 = "" And dataval2 = "" Then
                                'nothing to add
                            ElseIf dataval1 <> "" And dataval2 = "" Then
                                gcx.data = dataval1
                                recmerged.recsadd(gcx, ignorerecs)
                                ignorerecs = ignorerecs + 1
                            ElseIf dataval1 = "" And dataval2 <> "" Then
                                gcx.data = dataval2
                                recmerged.recsadd(gcx, ignorerecs)
                                ignorerecs = ignorerecs + 1
                            ElseIf dataval1 <> "" And dataval2 <> "" Then
                                hasres = False
                                ' When both sides have a 125 value, rangesoverlap is given both
                                ' values plus gcx.data. If it reports an overlap, gcx is stored.
                                ' Otherwise the choice goes to addvaluetouse at position
                                ' ignorerecs.
                                If rangesoverlap(dataval1, dataval2, gcx.data) Then
                                    recmerged.recsadd(gcx, ignorerecs)
                                    ignorerecs = ignorerecs + 1
                                    hasres = True
                                Else
                                    hasres = addvaluetouse(rec1usRelated, "pers", gcx.tag, gsets.dc(dsn).pers1id, gsets.dc(dsn).pers2id, CType(dataval1, String), CType(dataval2, String), Nothing, recmerged, dsn, ignorerecs)
                                End If
                                ' Rollback is identical to the one for single values: counters are
                                ' restored, both snapshots are written back, and the routine
                                ' exits.
                                If hasres = False Then
                                    mergenestinglevel = mergenestinglevel - 1
                                    mergeintmedresultscounter = currentptr - 1
                                    resaantpers1.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers1), dsn)
                                    resaantpers2.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers2), dsn)
                                    Exit Sub
                                End If
                            End If
                            ' Place-like values: an empty side takes the other side's value. When
                            ' one value contains the other, pers1's value is kept in both
                            ' directions.
                            gcx.level = 2
                            gcx.tag = 180
                            If placeval1 = "" And placeval2 = "" Then
                                'nothing to add
                            ElseIf placeval1 <> "" And placeval2 = "" Then
                                gcx.data = placeval1
                                recmerged.recsadd(gcx, ignorerecs)
                                ignorerecs = ignorerecs + 1
                            ElseIf placeval1 = "" And placeval2 <> "" Then
                                gcx.data = placeval2
                                recmerged.recsadd(gcx, ignorerecs)
                                ignorerecs = ignorerecs + 1
                            ElseIf placeval1 <> "" And placeval2 <> "" Then
                                'choose worf when in 1 or vice versa
                                If InStr(placeval1, placeval2) > 0 Then
                                    gcx.data = placeval1
                                    recmerged.recsadd(gcx, ignorerecs)
                                    ignorerecs = ignorerecs + 1
                                    ' if in, use worf
                                ElseIf InStr(placeval2, placeval1) > 0 Then
                                    ' Example: placeval1 "Oost" and placeval2 "Oost, Noord" end up
                                    ' stored as "Oost", the same value the branch above would
                                    ' keep.
                                    gcx.data = placeval1
                                    recmerged.recsadd(gcx, ignorerecs)
                                    ignorerecs = ignorerecs + 1

                                Else
                                    ' Places where neither contains the other go to addvaluetouse.
                                    ' False rolls back exactly as above.
                                    hasres = False
                                    hasres = addvaluetouse(rec1usRelated, "pers", gcx.tag, gsets.dc(dsn).pers1id, gsets.dc(dsn).pers2id, CType(placeval1, String), CType(placeval2, String), Nothing, recmerged, dsn, ignorerecs)
                                    If hasres = False Then
                                        mergenestinglevel = mergenestinglevel - 1
                                        mergeintmedresultscounter = currentptr - 1
                                        resaantpers1.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers1), dsn)
                                        resaantpers2.makecopy(gsets.dc(dsn).pers(gsets.dc(dsn).pers2), dsn)
                                        Exit Sub
                                    End If
                                End If
                            End If
                            Continue Do
                        Case Else
                    End Select

                    ' Any other level-1 tag is copied together with all of its deeper-level
                    ' subrecords, in order.
                    recmerged.recsadd(gc1(gedcomrec1), 0)
                    removegedcomrec(gc1, gedcomrec1)
                    Do Until gedcomrec1 > gc1.GetUpperBound(0)
                        If gc1(gedcomrec1).level < 2 Then
                            Exit Do
                        End If
                        recmerged.recsadd(gc1(gedcomrec1), 0)
                        removegedcomrec(gc1, gedcomrec1)
                    Loop
                Else
                    ' A record not at level 1 here is one whose parent was already handled, so it
                    ' is copied directly.
                    recmerged.recsadd(gc1(gedcomrec1), 0)
                    removegedcomrec(gc1, gedcomrec1)

                End If
            Loop


            ' Whatever is left in gc2 (records never paired, with their subrecords) is appended.
            ' GetUpperBound of 0 means only the unused slot remains.
            If gc2 Is Nothing = False AndAlso gc2.GetUpperBound(0) <> 0 Then
                'nu kun je namen etc gewoon toevoegen.
                For gcnum As Integer = 1 To gc2.GetUpperBound(0)
                    recmerged.recsadd(gc2(gcnum), 0)
                Next
            End If
            gedcomrec1 = recmerged.recs.GetUpperBound(0)

            ' Walking backwards lets a removal shift only records already visited. Nothing data
            ' becomes "", and records with level and tag both 0 are dropped.
            Do While gedcomrec1 >= 2
                If recmerged.recs(gedcomrec1).data Is Nothing = True Then
                    recmerged.recs(gedcomrec1).data = ""
                End If
                If recmerged.recs(gedcomrec1).level = 0 And recmerged.recs(gedcomrec1).tag = 0 Then
                    removegedcomrec(recmerged.recs, gedcomrec1)
                    logsconsolelog("removing empty record" & gedcomrec1.ToString, 0, Nothing, True, False)
                End If
                gedcomrec1 = gedcomrec1 - 1
            Loop
            gedcomrec1 = 1
            ' The merged record replaces pers1. pers1's id is reapplied as both id and origid, and
            ' the record is flagged for a redundancy scan.
            .pers(.pers1) = recmerged
            .pers(.pers1).id = .pers1id
            .pers(.pers1).origid = .pers1id
            .pers(.pers1).needscanningforredundancy = True
            ' Links held by pers2 are handed to pers1 by droppersonrels and by the two
            ' assosetfieldto calls, each of which is given pers2id and then pers1id.
            droppersonrels(dsn, .pers2, .pers1)
            .assosetfieldto("indivan", .pers2id, .pers1id)
            .assosetfieldto("indinaar", .pers2id, .pers1id)
            ' The "#" suffix is what the early checks test for, so this person cannot be merged
            ' again.
            .pers(.pers2).id &= "#"
            .removepersidfromlist(.pers2id)
            opschonenpersoon(.pers(.pers1), dsn)
            ' Cleanup passes run on the final record list before it is analysed again.
            verwijderdubbelerecords(.pers(.pers1).recs)
            .pers(.pers1).analyse(dsn)
            .pers(.pers1).orgdsn = dsn
            mergeintmedresults(currentptr).type = "pers"
            ' idafter lets the report look up the surviving record later, even though its index
            ' may have changed by then.
            mergeintmedresults(currentptr).idafter = .pers1id
            mergenestinglevel = mergenestinglevel - 1
        End With

        ' Only the outermost call writes the report. Nested merges leave their entries in
        ' mergeintmedresults for it.
        If mergenestinglevel = 0 Then
            ' Entries are written from the newest down to this call's own. Each one combines the
            ' saved before-items with the current items of the record found by idafter, using a
            ' person or family lookup as the type says.
            For gedcomrec1 = mergeintmedresultscounter To currentptr Step -1
                If mergeintmedresults(gedcomrec1).type = "pers" Then
                    ' A failed person lookup skips that entry's report without stopping the loop.
                    Try
                        currentres2 = gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(mergeintmedresults(gedcomrec1).idafter, False)).itemmise(dsn)
                        logsconsolelog(mergeintmedresults(gedcomrec1).textbefore & gedcomset.writeitemtablehtmllong(mergeintmedresults(gedcomrec1).items1, mergeintmedresults(gedcomrec1).items2, currentres2), fnumrep, Nothing, False, False)
                    Catch
                    End Try
                Else
                    currentres2fam = gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(mergeintmedresults(gedcomrec1).idafter, False)).itemmise(dsn)
                    logsconsolelog(mergeintmedresults(gedcomrec1).textbefore & gedcomset.writeitemtablehtmllong(mergeintmedresults(gedcomrec1).items1, mergeintmedresults(gedcomrec1).items2, currentres2fam), fnumrep, Nothing, False, False)
                End If
                ' VB evaluates the For bounds once, so resetting the counter does not cut the loop
                ' short. At the end the counter is currentptr - 1, which frees every written slot.
                mergeintmedresultscounter = currentptr - 1
            Next
        End If
    End Sub

End Module
