' Holds the lookup, filtering, age-estimation and export-conversion routines for a genealogy data
' set of person, family and reference records, each kept in a 1-based array with slot 0 unused.
' Id-to-index lookups sort a parallel pair of id keys and array indexes once with Array.Sort, then
' answer each query with Array.BinarySearch. The age routines estimate a minimum age for persons
' and families from dates and linked relatives, and cache it in calcminage. The filter routines
' compare those ages with the cDeclares.procopt_* thresholds to set the filtered flags on persons,
' families and references.
Partial Public Structure gedcomset

    ''' <summary>
    ''' Turns a family id into an index into fams. A positive result is a family that has records
    ''' and an id not ending in "#". A family with no records gives Not index, so index 5 gives -6.
    ''' An id ending in "#" gives -index. An id that is not found gives BinarySearch's negative
    ''' value. No relations gives -1, and empty input gives -100000. forcerebuild is not read.
    ''' </summary>
    Public Function decodefamsnum(ByVal input As String, Optional ByVal forcerebuild As Boolean = False) As Integer
        Dim a, b As Integer

        If input Is Nothing Then
            Return -100000
        End If

        If input Is "" Then
            Return -100000
        End If

        If fnummers Is Nothing Then
            ReDim fnummers(0)
        End If
        If famsids Is Nothing Then
            ReDim famsids(0)
        End If

        ' Returning -1 here, before the index is touched, keeps an empty data set from building
        ' lookup arrays out of an empty fams.
        If Me.numrelations = 0 Then  'if the relation list is empty
            decodefamsnum = -1
            Exit Function
        End If

        If Not famsids.GetUpperBound(0) = fnummers.GetUpperBound(0) Then
            ReDim famsids(0)
            'make sure the next loop is executed is something goes wrong there
        End If
        ' The index is rebuilt only while one of the arrays has a single element, so families
        ' added or changed after that build are not seen until the arrays are reset to that state.
        If (famsids.Length = 1 Or fnummers.Length = 1) Then
            'the first time recods are abandoned using array.resize, one dimention remains, and it is not thrown away by the garbage collector
            'to prevent this and prevent memory leaks, if one of the arrays has only one value, they are reinitiated. This is expexted to happen only once.
            ReDim fnummers(fams.GetUpperBound(0))
            ReDim famsids(fams.GetUpperBound(0))
            famsids(0) = "@@" 'to start the sort with.
            fnummers(0) = 0
            ' Slot 0 is skipped, so each family 1..upper bound contributes its origid and its own
            ' index, and the sort keeps each index beside its id.
            For a = 1 To fams.GetUpperBound(0)
                famsids(a) = fams(a).origid
                fnummers(a) = a
            Next a
            Array.Sort(famsids, fnummers)
        End If

        ' The test below is a > 0, so a hit at position 0, where the "@@" filler or a missing key
        ' may sort, never counts as a match.
        a = Array.BinarySearch(famsids, input)

        If a > 0 Then
            a = fnummers(a)
            ' A family whose recs array is still Nothing is reported with Not a, the bitwise
            ' complement (-a-1). That keeps it negative and distinct from the -a used for "#" ids,
            ' and callers that only accept values above 0 skip both.
            If fams(a).recs Is Nothing Then 'the fam has not been built yet
                Return Not a
            End If
            If Right(fams(a).id, 1) = "#" Then
                Return -a
            End If
        End If

        Return a

    End Function
    ''' <summary>
    ''' Returns the fams indexes of every family whose wife key equals input, in elements 1..count,
    ''' with element 0 unused. It returns Nothing for a Nothing input or when there is no match.
    ''' With nochange False, the sorted wife and husband indexes are rebuilt first.
    ''' </summary>
    Public Function decodefamsnumsforwifeid(ByVal input As String, ByVal nochange As Boolean) As Integer()
        Dim retarr() As Integer
        If input Is Nothing Then
            Return Nothing
        End If
        If Not nochange Then
            buildhwindices()
        End If
        Dim strtadr, retidx, endadr As Integer
        ' BinarySearch may land on any one of several equal keys, so the two loops below widen the
        ' hit to the whole run of equal ids.
        strtadr = Array.BinarySearch(wifeids, input)
        If strtadr > 0 Then
            ' This walks back until a key differs or slot 0 is reached. The += 1 after the loop
            ' then moves to the first matching slot.
            endadr = strtadr - 1
            If strtadr > 0 Then
                Do While wifeids(endadr) = input
                    endadr -= 1
                    If endadr = 0 Then Exit Do
                Loop
            End If
            endadr += 1
            retidx = strtadr + 1
            If (retidx <= wifeids.GetUpperBound(0)) Then
                Do While wifeids(retidx) = input
                    retidx += 1
                    If retidx > wifeids.GetUpperBound(0) Then Exit Do
                Loop
            End If
            retidx -= 1
            ' Example: equal keys at sorted positions 3..5 and a hit at 4 give endadr 3 and retidx
            ' 5. The upper bound is 5-3+1 = 3, and elements 1..3 take wifeidnums(3..5).
            ReDim Preserve retarr(retidx - endadr + 1)
            For retidx = 1 To retarr.GetUpperBound(0)
                retarr(retidx) = wifeidnums(endadr + retidx - 1)
            Next

        End If
        Return retarr
    End Function
    ''' <summary>
    ''' Builds the two sorted lookups used by the wife and husband searches. Each key comes from
    ''' wwifeid(dsn) or whusbid(dsn), and the parallel array carries the fams index through the
    ''' sort.
    ''' </summary>
    Public Sub buildhwindices()
        ReDim wifeidnums(fams.GetUpperBound(0))
        ReDim wifeids(fams.GetUpperBound(0))
        wifeids(0) = "@@" 'to start the sort with.
        wifeidnums(0) = 0
        Dim a As Integer
        For a = 1 To fams.GetUpperBound(0)
            ' A family with an empty wife id leaves a Nothing key with index 0. The default
            ' comparer sorts Nothing before every string, so these slots gather at the low end and
            ' never match a search.
            If Not fams(a).wifeid = "" Then
                wifeids(a) = fams(a).wwifeid(dsn)
                wifeidnums(a) = a
            End If
        Next a
        Array.Sort(wifeids, wifeidnums)
        ReDim husbidnums(fams.GetUpperBound(0))
        ReDim husbids(fams.GetUpperBound(0))
        husbids(0) = "@@" 'to start the sort with.
        husbidnums(0) = 0
        For a = 1 To fams.GetUpperBound(0)
            If Not fams(a).husbid = "" Then
                husbids(a) = fams(a).whusbid(dsn)
                husbidnums(a) = a
            End If
        Next a
        Array.Sort(husbids, husbidnums)

    End Sub
    ''' <summary>
    ''' Same run-widening search as the wife version, on the husband lookup. Here the backward walk
    ''' is also skipped when the hit is at position 1.
    ''' </summary>
    Public Function decodefamsnumsforhusbid(ByVal input As String, ByVal nochange As Boolean) As Integer()
        Dim retarr() As Integer
        If input Is Nothing Then
            Return Nothing
        End If
        If Not nochange Then
            buildhwindices()
        End If
        Dim strtadr, retidx, endadr As Integer
        strtadr = Array.BinarySearch(husbids, input)
        If strtadr > 0 Then
            endadr = strtadr - 1
            If endadr > 0 Then
                Do While husbids(endadr) = input
                    endadr -= 1
                    If endadr = 0 Then Exit Do
                Loop
            End If
            endadr += 1
            retidx = strtadr + 1
            If (retidx <= husbids.GetUpperBound(0)) Then
                Do While husbids(retidx) = input
                    retidx += 1
                    If retidx > husbids.GetUpperBound(0) Then Exit Do
                Loop
            End If
            retidx -= 1
            ReDim Preserve retarr(retidx - endadr + 1)
            For retidx = 1 To retarr.GetUpperBound(0)
                retarr(retidx) = husbidnums(endadr + retidx - 1)
            Next

        End If
        Return retarr

    End Function
    ''' <summary>
    ''' Turns a reference id into an index into refs. A positive result is a reference whose id does
    ''' not end in "#". Such an id gives -index, a miss gives BinarySearch's negative value, and
    ''' empty input gives -1000000.
    ''' </summary>
    Public Function decoderefsnum(ByVal input As String, Optional ByVal forcerebuild As Boolean = False) As Integer
        Dim a, b As Integer
        Dim srchcrit As String

        If input Is Nothing Then
            Return -1000000
        End If

        If input Is "" Then
            Return -1000000
        End If

        If rnummers Is Nothing Then
            ReDim rnummers(0)
        End If

        ' The first build keys on id. The check below rebuilds keyed on id as well whenever the
        ' bounds disagree with refs or rnummers.
        If refsids Is Nothing Or forcerebuild Then
            ReDim rnummers(refs.GetUpperBound(0))
            ReDim refsids(refs.GetUpperBound(0))
            refsids(0) = "@@" 'to start the sort with.
            For a = 1 To refs.GetUpperBound(0)
                refsids(a) = refs(a).id
                rnummers(a) = a
            Next a
            Array.Sort(refsids, rnummers)
        End If
        If Not refsids.GetUpperBound(0) = refs.GetUpperBound(0) Or Not refsids.GetUpperBound(0) = rnummers.GetUpperBound(0) Then
            ReDim rnummers(refs.GetUpperBound(0))
            ReDim refsids(refs.GetUpperBound(0))
            refsids(0) = "@@" 'to start the sort with.
            For a = 1 To refs.GetUpperBound(0)
                refsids(a) = refs(a).id
                rnummers(a) = a
            Next a
            Array.Sort(refsids, rnummers)
        End If
        ' Trailing question marks are swapped for one "@", so "@R12?" and "@R12??" are both looked
        ' up as "@R12@".
        If Right(input, 1) = "?" Then
            srchcrit = input.TrimEnd("?"c) + "@"
        Else
            srchcrit = input
        End If
        b = Array.BinarySearch(refsids, srchcrit)
        If b > 0 Then
            b = rnummers(b)
            If Right(refs(b).id, 1) = "#" Then
                Return -b
            End If
            Return b
        Else
            Return b
        End If
    End Function
    ''' <summary>
    ''' Builds a display list of one family's records in recsout, elements 1..count with 0 unused.
    ''' With parentsonly, it holds only labelled husband and wife names. Otherwise partners and
    ''' children are turned into labelled names, and the other records are copied. A negative
    ''' famsnum returns at once and leaves recsout as it was.
    ''' </summary>
    Public Sub getfamrecs(ByRef famsnum As Integer, ByRef recsout() As gedcomrec, ByVal parentsonly As Boolean, ByVal shownummer As Boolean, ByVal expsournote As Boolean)
        If famsnum < 0 Then
            Exit Sub
        End If
        Dim a, b, c As Integer
        Dim strbuifam(4000) As gedcomrec
        Dim rbakgedc() As gedcomrec
        If expsournote Then
            ' With expsournote the records come from famsrecsfilled. Otherwise a clone of
            ' fams(famsnum).recs is used, so the edits below never touch the stored family.
            rbakgedc = Me.famsrecsfilled(famsnum, False, "")
        Else
            rbakgedc = CType(fams(famsnum).recs.Clone(), gedcomrec())
        End If
        c = 0

        b = 2
        If shownummer Then
            b = 1
        End If
        Dim sexstr As String
        ' For each partner, a slot is claimed first and handed back (c - 1) when the id does not
        ' decode to a person. A family with no resolvable partners thus ends with an upper bound
        ' of 0.
        If parentsonly Then
            ReDim strbuifam(2)
            c = 0
            If Not fams(famsnum).husbid = "" Then
                c = c + 1
                strbuifam(c).level = 1
                strbuifam(c).tag = 152 'parent
                If decodepersnum(fams(famsnum).husbid, False) > 0 Then
                    strbuifam(c).data = "Man: " & pers(Me.decodepersnum(fams(famsnum).husbid, False)).expname(False)
                Else
                    c = c - 1
                End If
            End If
            ReDim Preserve strbuifam(c)
            If Not fams(famsnum).wifeid = "" Then
                c = c + 1
                If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                strbuifam(c).level = 1
                strbuifam(c).tag = 216 'parent
                If decodepersnum(fams(famsnum).wifeid, False) > 0 Then
                    strbuifam(c).data = "Vrouw: " & pers(decodepersnum(fams(famsnum).wifeid, False)).expname(False)
                Else
                    c = c - 1
                End If

            End If
            ReDim Preserve strbuifam(c)

        Else
            ' When shown, the family id goes first as a level 0 record with tag 142.
            If shownummer Then
                c = c + 1
                If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                strbuifam(c).level = 0
                strbuifam(c).tag = 142
                strbuifam(c).data = fams(famsnum).id
            End If
            Dim prevexpname As String
            ' Reading starts at element 2, so elements 0 and 1 of the source list are never copied
            ' into the output.
            For b = 2 To rbakgedc.GetUpperBound(0)
                Select Case rbakgedc(b).tag
                    Case 152, 216, 109
                        Select Case rbakgedc(b).tag

                            Case 152 'parent husband
                                c = c + 1
                                If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                                strbuifam(c).level = 1
                                strbuifam(c).tag = 152
                                If Me.decodepersnum(rbakgedc(b).data, False) > 0 Then
                                    strbuifam(c).data = "Man: " & pers(Me.decodepersnum(rbakgedc(b).data, False)).expname(False)
                                Else
                                    c = c - 1
                                End If
                            Case 216 'parent wife
                                c = c + 1
                                If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                                strbuifam(c).level = 1
                                strbuifam(c).tag = 216
                                If decodepersnum(rbakgedc(b).data, False) > 0 Then
                                    strbuifam(c).data = "Vrouw: " & pers(Me.decodepersnum(rbakgedc(b).data, False)).expname(False)
                                Else
                                    c = c - 1
                                End If
                            Case 109
                                c = c + 1
                                If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                                strbuifam(c).level = 1
                                strbuifam(c).tag = 216
                                If decodepersnum(rbakgedc(b).data, False) > 0 Then
                                    ' Sex M or m gives "Zoon: ", F or f gives "Dochter: ", and
                                    ' anything else, including an empty sex, gives "Onb gesl: ".
                                    Select Case pers(decodepersnum(rbakgedc(b).data, False)).sex
                                        Case "M", "m"
                                            sexstr = "Zoon: "
                                        Case "F", "f"
                                            sexstr = "Dochter: "
                                        Case Else
                                            sexstr = "Onb gesl: "
                                    End Select
                                    strbuifam(c).level = 1
                                    strbuifam(c).tag = 109
                                    strbuifam(c).data = sexstr & pers(Me.decodepersnum(rbakgedc(b).data, False)).expname(False)
                                Else
                                    c = c - 1
                                End If


                        End Select
                        ' Only a member that decodes to a person and is followed by a level 2
                        ' record is decorated. The last record has no follower, so it is excluded
                        ' to keep b + 1 in range.
                        If Not b = rbakgedc.GetUpperBound(0) Then
                            If decodepersnum(rbakgedc(b).data, False) > 0 Then
                                ' A level 2 tag 168 record after a member becomes a level 1 tag
                                ' 168 line, "(" & name & ")" followed by its data. The loop still
                                ' reaches that record later and copies it once more through the
                                ' default branch.
                                If rbakgedc(b + 1).tag = 168 And rbakgedc(b + 1).level = 2 Then
                                    c += 1
                                    prevexpname = unslash(pers(decodepersnum(rbakgedc(b).data, False)).name)
                                    If c >= strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                                    strbuifam(c).level = 1
                                    strbuifam(c).tag = 168
                                    strbuifam(c).data = "(" & prevexpname & ")" & rbakgedc(b + 1).data
                                End If
                                If rbakgedc(b + 1).tag = 185 And rbakgedc(b + 1).level = 2 Then
                                    If c > strbuifam.GetUpperBound(0) Then ReDim Preserve strbuifam(c + 100)
                                    c = c + 1
                                    strbuifam(c) = rbakgedc(b + 1)
                                    prevexpname = unslash(pers(decodepersnum(rbakgedc(b).data, False)).name)
                                    strbuifam(c).data = "QUAY " & strbuifam(c).data & " (" & prevexpname & ")"
                                    strbuifam(c).tag = 144
                                    ' A level 2 tag 185 record is re-emitted with tag 144 at level
                                    ' 3, as "QUAY " & data & " (" & name & ")".
                                    strbuifam(c).level = rbakgedc(b + 1).level + CByte(1)

                                End If
                            End If
                        End If

                    Case Else
                        'bewaren originele record
                        c = c + 1
                        strbuifam(c) = rbakgedc(b)
                End Select
            Next b


            ' The list is trimmed to the c records used. Nothing data is replaced by "", so
            ' callers can use every output line as a string.
            ReDim Preserve strbuifam(c)
            For b = 1 To c
                If strbuifam(b).data Is Nothing Then strbuifam(b).data = ""
            Next b
        End If
        recsout = CType(strbuifam.Clone, gedcomrec())
    End Sub
    ''' <summary>
    ''' Converts a record list to the output dialect by calling the matching conversion_out_*
    ''' routine. Matching is case-insensitive. Because recsin is ByRef, the tag 174 rewrite is
    ''' visible to the caller. An unknown dialect returns 1001 empty records.
    ''' </summary>
    Public Function convertrecsintermed(ByRef recsin() As gedcomrec, ByRef dialect_out As String, ByRef seqnum As Integer, ByRef dsn As Integer) As gedcomrec()

        Dim a As Integer
        Dim retvar() As gedcomrec
        ' The rewrite applies only when record 1 has tag 142. The walk goes from the end down to
        ' 2, so each record inserted at a + 1 shifts only entries already visited.
        If recsin(1).tag = 142 Then
            For a = recsin.GetUpperBound(0) To 2 Step -1
                If recsin(a).tag = 174 Then 'convert to EVEN TYPE Religious
                    insertgedcomrec(recsin, a + 1, -1, 1)
                    recsin(a).tag = 164
                    fillrec("2 TYPE Religious", recsin(a + 1))
                End If
            Next
        End If
        ' The converters below are given recsin2, the copy taken here after the tag 174 rewrite.
        cDeclares.recsin2 = CType(recsin.Clone, gedcomrec())
        'conversion is taking place here.
        ReDim retvar(1000)
        Select Case dialect_out.ToLower
            Case "none", "general", "general", "famyx", "geneaal", "reunion"
                conversion_out_general(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "melvilin", "melvilin"
                conversion_out_melvilin(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "progen", "pro-gen", "pro-gen"
                conversion_out_progen(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "sdl", "humogen", "humo"
                conversion_out_SDLuxe(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "php"
                conversion_out_phpgedview(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "oedipus"
                conversion_out_oedipus(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)
            Case "kstableau"
                conversion_out_kstableau(filein.shortname, cDeclares.recsin2, retvar, seqnum, dsn)

        End Select
        Return retvar
    End Function
    ''' <summary>
    ''' Flags families, plus their husband, wife and children, whose estimated years since marriage
    ''' (marrage) are below procopt_yearsaftermarrunseen. Person flags are only ever set to True
    ''' here, so flags from selectfilteredindi stay in place.
    ''' </summary>
    Public Sub selectfilteredfams()
        Dim again As Boolean
        Dim newfams, oldfams, f, c, newpers, oldpers As Integer
        Dim pass As Integer = 0
        oldpers = 0
        newpers = 0
        newfams = 0
        oldfams = 0
        oldpers = countpersfiltered()
        oldfams = countfamsfiltered()
        again = True
        Dim changed As Boolean
        ' Passes repeat until one pass leaves both filtered counts as they were. The first pass is
        ' compared with the counts taken before the family flags were cleared.
        Do While again
            pass += 1
            again = False
            For f = 1 To numrelations
                With fams(f)
                    ' Family flags are cleared only on the first pass, so families flagged in a
                    ' pass stay flagged and are skipped later.
                    If pass = 1 Then
                        .filtered = False
                    End If
                    If Not .filtered And cDeclares.procopt_filtermarrdate AndAlso marrage(f, changed) < cDeclares.procopt_yearsaftermarrunseen Then
                        .filtered = True
                        If decodepersnum(.husbid, False) > 0 Then
                            pers(decodepersnum(.husbid, False)).filtered = True
                        End If
                        If decodepersnum(.wifeid, False) > 0 Then
                            pers(decodepersnum(.wifeid, False)).filtered = True
                        End If
                        For c = 1 To .chilcnt
                            If decodepersnum(.chilid(c), False) > 0 Then
                                pers(decodepersnum(.chilid(c), False)).filtered = True
                            End If
                        Next c
                    End If
                End With
            Next f
            newpers = countpersfiltered()
            newfams = countfamsfiltered()
            If newpers = oldpers And newfams = oldfams Then
                again = False
            Else
                again = True
            End If
            oldpers = newpers
            oldfams = newfams
        Loop
    End Sub
    ''' <summary>
    ''' Recomputes every person's filtered flag from the procopt filters and then flags every
    ''' reference block. All ages are computed in a first loop, so each later test reads a
    ''' calcminage that has already been filled in.
    ''' </summary>
    Public Sub selectfilteredindi()
        Dim a, b As Integer
        Dim changed As Boolean
        Dim deadyears As Integer
        For a = 1 To numpersons
            pers(a).calcminage = persage(a, changed)
        Next a
        For a = 1 To numpersons
            pers(a).filtered = False
            ' The living test takes a person marked typeliv, or not marked dead, whose estimated
            ' age is still under the assumed-dead threshold.
            If cDeclares.procopt_filterliving AndAlso (pers(a).typeliv Or Not pers(a).dead) AndAlso pers(a).calcminage < cDeclares.procopt_yearsbeforeassumeddead Then
                pers(a).filtered = True
            End If
            If cDeclares.procopt_filterundead AndAlso Not pers(a).dead Then
                pers(a).filtered = True
            End If
            ' Each of the following tests runs only while the person is still unflagged, so the
            ' first rule that matches decides.
            If Not pers(a).filtered And cDeclares.procopt_filterborn AndAlso pers(a).calcminage < cDeclares.procopt_yearsafterbirthunseen Then
                pers(a).filtered = True
            End If
            If Not pers(a).filtered And cDeclares.procopt_filterdead Then
                deadyears = pers(a).yearsdead(dsn)
                ' Without a known death, the years dead are estimated from the age. For example,
                ' age 110 with a 100-year threshold counts as 10 years dead.
                If deadyears = -1 Then
                    deadyears = pers(a).calcminage - cDeclares.procopt_yearsbeforeassumeddead
                End If
                If deadyears < cDeclares.procopt_yearsafterdeadunseen Then
                    pers(a).filtered = True
                End If
            End If
            ' A last name must match a filter entry exactly, and the search stops at the first
            ' match.
            If Not pers(a).filtered And cDeclares.procopt_filterlastname Then
                For b = 0 To cDeclares.lastnamefilter.GetUpperBound(0)
                    If cDeclares.lastnamefilter(b) = pers(a).lastname Then
                        pers(a).filtered = True
                        Exit For
                    End If
                Next b
            End If
        Next a
        For a = 1 To numrefblocks
            refs(a).filtered = True
        Next a
    End Sub
    ''' <summary>
    ''' Flips only the person flags. Family and reference flags are left as they are.
    ''' </summary>
    Public Sub invertfilteredindi()
        Dim a As Integer
        For a = 1 To numpersons
            pers(a).filtered = Not pers(a).filtered
        Next a
    End Sub
    ''' <summary>
    ''' Counts flagged persons 1..numpersons. Slot 0 is never counted.
    ''' </summary>
    Public Function countpersfiltered() As Integer
        Dim a As Integer
        Dim cnt As Integer = 0
        For a = 1 To numpersons
            If pers(a).filtered Then
                cnt += 1
            End If
        Next a
        Return cnt
    End Function
    Public Function countfamsfiltered() As Integer
        Dim a As Integer
        Dim cnt As Integer = 0
        For a = 1 To numrelations
            If fams(a).filtered Then
                cnt += 1
            End If
        Next a
        Return cnt
    End Function

    ''' <summary>
    ''' Returns the family's minimum age in years, the largest of its stored calcminage and the
    ''' values found in its records. When that raises the stored value, it saves it and sets
    ''' changed. changed is never reset to False here.
    ''' </summary>
    Public Function marrage(ByRef i As Integer, ByRef changed As Boolean) As Integer
        Dim a As Integer
        Dim marridate As Date
        Dim foundmarr As Boolean
        Dim calcyear As Integer = -1

        With fams(i)
            calcyear = .calcminage
            foundmarr = False
            ' A level 1 tag 164, 161, 163 or 73 opens an event. A later level 2 tag 125 inside it
            ' is read as its date, and any other level 1 tag closes it.
            For a = 1 To .numrecords
                Select Case .recs(a).tag
                    Case 164, 161, 163, 73
                        If .recs(a).level = 1 Then foundmarr = True
                    Case 125
                        If foundmarr Then
                            If .recs(a).level = 2 Then
                                ' A date that throws or yields a year below 5 is replaced by Now,
                                ' so that record adds 0 years.
                                Try
                                    marridate = calcdate(.recs(a).data)
                                    If marridate.Year < 5 Then Throw New Exception
                                Catch
                                    marridate = Now
                                End Try
                                If Now.Year - marridate.Year > calcyear Then calcyear = Now.Year - marridate.Year
                            End If
                        End If
                    ' A partner with a death date counts as the years since that death. One
                    ' without a death date counts as their estimated age minus 50, so a partner
                    ' aged 80 adds 30.
                    Case 152, 216 'detect parent (152=husband, 216=wife)
                        Dim parentcalcage As Integer
                        If decodepersnum(.recs(a).data, False) > 0 Then
                            If pers(decodepersnum(.recs(a).data, False)).deatdate <> "" Then

                                parentcalcage = Now.Year - calcdate(pers(decodepersnum(.recs(a).data, False)).deatdate).Year
                            Else
                                parentcalcage = persage(decodepersnum(.recs(a).data, False), changed) - 50
                            End If
                            If parentcalcage > calcyear Then calcyear = parentcalcage
                        End If
                    ' A child counts with its own estimated age. Example: a marriage 40 years
                    ' back, a living husband aged 80 and a child aged 45 give 45.
                    Case 109
                        Dim childcalcage As Object
                        If decodepersnum(.recs(a).data, False) > 0 Then
                            childcalcage = persage(decodepersnum(.recs(a).data, False), changed)
                            If childcalcage > calcyear Then calcyear = childcalcage
                        End If
                    Case Else
                        If .recs(a).level = 1 Then foundmarr = False
                End Select
            Next
            If .calcminage < calcyear Then
                changed = True
                .calcminage = calcyear
            End If
            Return .calcminage
        End With
    End Function
    ''' <summary>
    ''' Runs persage2 and leaves loopfound False on return.
    ''' </summary>
    Public Function persage(ByRef i As Integer, ByRef changed As Boolean) As Integer
        loopfound = False
        persage = persage2(i, changed)
        loopfound = False
    End Function
    ''' <summary>
    ''' Clears loopfound and loopitems before calling loopage2 with a start depth of 0 and -1 as its
    ''' last argument.
    ''' </summary>
    Public Function loopage(ByRef i As Integer, ByVal forcecalc As Boolean, ByVal maxgenerations As Integer) As Integer
        loopfound = False
        ReDim loopitems(0)
        loopfound = False
        loopage = loopage2(i, forcecalc, 0, maxgenerations, -1)
    End Function
    ''' <summary>
    ''' Estimates the minimum age of person i and caches it in calcminage. Any value above -1 is
    ''' returned as it stands with changed False, so a cached age is never raised by this method. An
    ''' index below 1 gives 0.
    ''' </summary>
    Public Function persage2(ByRef i As Integer, ByRef changed As Boolean) As Integer
        Dim a, b As Integer
        Dim fam As Integer
        Dim assumedminage As Object
        Dim fammaxage As Integer
        If i < 1 Then Return (0) 'If missing return zero
        With pers(i)
            If .calcminage > -1 Then
                changed = False
                Return (.calcminage)
            End If
            ' Only the -1 sentinel is seeded from wouldbeage(dsn). Other negative values go on as
            ' they are.
            If .calcminage = -1 Then
                .calcminage = .wouldbeage(dsn)
            End If
            fammaxage = .calcminage
            ' The years since death count as a lower bound on age too.
            If .yearsdead(dsn) > .calcminage Then fammaxage = .yearsdead(dsn)
            'detect the relation linking the parent and child. we can then derive childbirth ages and death ages.
            For a = 1 To .numrecords
                Select Case .recs(a).tag
                    Case 144 'detect birth relation (if any) and assume both father and mother are at least 10 years older than the child
                        ' decodefamsnum is negative for unbuilt or "#" families and for misses, so
                        ' only built, usable families add to the estimate.
                        fam = decodefamsnum(.recs(a).data, False)
                        If fam > 0 Then
                            assumedminage = fams(fam).calcminage + 10
                            If assumedminage > fammaxage Then fammaxage = assumedminage
                            With fams(fam)
                                ' Each listed child adds its calcminage plus 10, and a child with
                                ' a known death adds yearsdead plus 10 as well. For example, own
                                ' age 30, family age 25 and one child aged 40 give max(30, 35, 50)
                                ' = 50.
                                For b = 1 To .chilcnt
                                    assumedminage = Me.decodepersnum(.chilid(b), False)
                                    If assumedminage > 0 Then
                                        assumedminage = pers(assumedminage).calcminage + 10
                                        If assumedminage > fammaxage Then fammaxage = assumedminage
                                        If pers(Me.decodepersnum(.chilid(b), False)).yearsdead(dsn) > -1 Then 'how old was the child when we last saw it?
                                            assumedminage = pers(Me.decodepersnum(.chilid(b), False)).yearsdead(dsn) + 10
                                        End If
                                        If assumedminage > fammaxage Then fammaxage = assumedminage
                                    End If
                                Next
                            End With
                        End If
                End Select
            Next a
            ' The age is stored and changed is set only when the estimate rises above the seeded
            ' value.
            If fammaxage > .calcminage Then
                .calcminage = fammaxage
                changed = True
            End If
            Return .calcminage
        End With

    End Function

End Structure
