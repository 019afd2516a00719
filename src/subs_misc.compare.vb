' Compares two loaded data sets by merging them into a new combined set and writing Dutch HTML
' report sections to the report file fnumrep. compare2 appends the combined set and calls
' checkduplrels and getmatches before it reads any maybesameas match lists. It then reports, for
' each relation and each person of the first set, either that it has no match or a side-by-side
' table with its best match. getpotentials fills person maybesameas lists in a set by grouping its
' persons under several search-key passes. The print routines write one candidate pair as a table,
' and chilonly tests the tags of a record list.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Module subs_misc
    ''' <summary>
    ''' Relations are reported first, then persons. The relation part reads match lists from the
    ''' combined set dsn3, and the person part reads them from dsn1 itself.
    ''' </summary>
    Public Sub compare2(ByRef dsn1 As Integer, ByRef dsn2 As Integer, ByRef eqals() As Boolean, ByRef skips() As Boolean)
        Dim i, j, dsn3 As Integer
        Dim m As Integer
        Dim n As Integer
        Dim nums1() As Integer
        Dim nums2() As Integer
        Dim equiv As Boolean
        ' The combined set gets the next free index in gsets.dc. Because dsn1 is added before
        ' dsn2, the loops below can assume that relation i of dsn1 is relation i of dsn3, and that
        ' dsn2's relations are numbered after dsn1.numrelations.
        dsn3 = gsets.dc.GetUpperBound(0) + 1
        ReDim Preserve gsets.dc(dsn3)
        gsets.dc(dsn3) = New gedcomset(dsn3)
        gsets.dc(dsn3).adddata(dsn1)
        gsets.dc(dsn3).adddata(dsn2)
        Dim foundit(15) As Boolean
        logsstatusbarupd("Analyseert de relaties")
        logsconsolelog("<h1>Vergelijking van de bestanden " + gsets.dc(dsn1).filename + " en " + gsets.dc(dsn2).filename + "</h1>", fnumrep, , True)

        logsconsolelog("<h2>Vergelijking van de relaties.</h2>", fnumrep, , True)

        ' The last argument passes dsn1's relation count, which is the boundary between the two
        ' files' relations in the combined set.
        fread.checkduplrels(dsn3, equiv, False, True, 0, gsets.dc(dsn1).numrelations)
        logsconsolelog("<h3>Overzicht van de relaties in " + gsets.dc(dsn1).filename + " zonder waarschijnlijke match in " + gsets.dc(dsn2).filename + " bezien vanuit het eerstgenoemde bestand.</h3 >", fnumrep, , True)
        Dim s As String
        For i = 1 To gsets.dc(dsn1).numrelations

            ' i \ 250 * 250 = i holds only for multiples of 250: for 500, 500 \ 250 = 2 and 2 *
            ' 250 = 500, while 501 gives 500. So the status bar changes every 250 relations.
            If i \ 250 * 250 = i Then
                logsstatusbarupd("Schrijft lijst van relaties in slechts 1 bestand. Bezig met relatie " + i.ToString + " van " + gsets.dc(dsn3).numrelations.ToString + " relaties")
            End If

            ' An upper bound of 0 means the list holds no values, since values are read from index
            ' 1 upward.
            If gsets.dc(dsn3).fams(i).maybesameas.valuesgetupperbound = 0 Then
                s = "<div class=""newpage"">De volgende relatie uit " + gsets.dc(dsn1).filename + " heeft geen match in " + gsets.dc(dsn2).filename + "</div>"
                Dim k As reportItems(), l As reportItems()
                k = gsets.dc(dsn1).fams(i).itemmise(dsn1)
                s += gedcomset.writeitemtablehtmllong(k)
                logsconsolelog(s, fnumrep)
            End If
        Next

        logsconsolelog("<h3>Overzicht van de relaties in " + gsets.dc(dsn1).filename + " met hun meest waarschijnlijke match in " + gsets.dc(dsn2).filename + " bezien vanuit het eerstgenoemde bestand.</h3 >", fnumrep, , True)

        For i = 1 To gsets.dc(dsn1).numrelations
            If gsets.dc(dsn3).fams(i).maybesameas.valuesgetupperbound <> 0 Then
                Dim alts As reportItems(), alts2() As reportItems
                Dim maybe As String = ""
                Dim bestjsame As Integer = 0
                Dim bestpercsame As Double = 0
                Dim fams1(), fams2(), fams3() As gedcomrec, thisone As Integer
                thisone = 0

                If i \ 250 * 250 = i Then
                    logsstatusbarupd("Schrijft lijst met beste matches. Bezig met relatie " + i.ToString + " van " + gsets.dc(dsn3).numrelations.ToString + " relaties")
                End If

                ' fams1 holds the records of relation i in the combined set; each candidate is
                ' measured against it.
                gsets.dc(dsn3).getfamrecs(i, fams1, False, False, False)
                For m = 1 To gsets.dc(dsn3).fams(i).maybesameas.valuesgetupperbound
                    s = gsets.dc(dsn3).fams(i).maybesameas.getvalues(m)
                    ' Only candidates numbered above dsn1.numrelations come from dsn2. Candidates
                    ' that point back into dsn1 are skipped.
                    If gsets.dc(dsn3).decodefamsnum(s) > gsets.dc(dsn1).numrelations Then
                        thisone = gsets.dc(dsn3).decodefamsnum(s)
                        gsets.dc(dsn3).getfamrecs(thisone, fams2, False, False, False)
                        ' Clones are passed so that calcdiv can change fams3 and fams4 while fams1
                        ' and fams2 keep the original counts for the percentages below.
                        fams3 = fams1.Clone
                        Dim fams4() As gedcomrec = fams2.Clone
                        calcdiv(fams3, fams4)
                        ' Each side's score is the share of records that calcdiv removed. For
                        ' example, 10 records reduced to 4 give 100 * (1 - 4 / 10) = 60, and 8
                        ' reduced to 2 give 75, so the average is 67.5.
                        Dim div11 As Double = 100 * (1 - fams3.GetUpperBound(0) / fams1.GetUpperBound(0))
                        Dim div12 As Double = 100 * (1 - fams4.GetUpperBound(0) / fams2.GetUpperBound(0))
                        div11 = (div11 + div12) / 2
                        ' Because the test is >=, a tie goes to the later candidate.
                        If div11 >= bestpercsame Then
                            bestpercsame = div11
                            bestjsame = thisone
                        End If
                    End If
                Next
                ' If no score reached the starting 0, the last dsn2 candidate seen is used. If
                ' there was none, thisone is still 0 and the relation is left out of this section.
                If bestjsame = 0 Then bestjsame = thisone
                If bestjsame = 0 Then Continue For

                s = "<div class=""newpage"">De volgende relaties beschrijven de beste match voor de relatie (links)  uit " + gsets.dc(dsn1).filename + " die gevonden is in " + gsets.dc(dsn2).filename + "</div>"

                alts = gsets.dc(dsn1).fams(i).itemmise(dsn1)
                ' Subtracting dsn1.numrelations turns the combined-set number back into dsn2's own
                ' relation number.
                alts2 = gsets.dc(dsn2).fams(bestjsame - gsets.dc(dsn1).numrelations).itemmise(dsn2)
                s += gedcomset.writeitemtablehtmllong(alts, alts2)

                logsconsolelog(s, fnumrep)

            End If
        Next

        For i = 1 To 15
            foundit(i) = False
        Next
        ' Criteria 9 to 13 are turned on in the shared commonskips array before getmatches runs,
        ' and they stay set after this sub returns.
        commonskips(9) = True
        commonskips(10) = True
        commonskips(11) = True
        commonskips(12) = True
        commonskips(13) = True
        getmatches(dsn1, dsn2, nums1, nums2, True, dsn3)
        logsconsolelog("<h2>Vergelijkingen van de personen</h2>", fnumrep, , True)
        logsconsolelog("<h3>Overzicht van de personen in " + gsets.dc(dsn1).filename + " zonder waarschijnlijke match in " + gsets.dc(dsn2).filename + " bezien vanuit het eerstgenoemde bestand.</h3 >", fnumrep, , True)
        For i = 1 To gsets.dc(dsn1).numpersons
            If i \ 250 * 250 = i Then
                logsstatusbarupd("Schrijft lijst van personen in slechts 1 bestand. Bezig met persoon " + i.ToString + " van " + gsets.dc(dsn1).numpersons.ToString + " personen")
            End If
            ' Person matches are read from dsn1's own persons, not from the combined set.
            If gsets.dc(dsn1).pers(i).maybesameas.valuesgetupperbound = 0 Then
                s = "De volgende persoon uit " + gsets.dc(dsn1).filename + " heeft geen match in " + gsets.dc(dsn2).filename + vbCrLf
                Dim k As reportItems(), l As reportItems()
                k = gsets.dc(dsn1).pers(i).itemmise(dsn1)
                s += gedcomset.writeitemtablehtmllong(k)
                logsconsolelog(s, fnumrep)
            End If
        Next

        logsconsolelog("<h3>Overzicht van de personen in " + gsets.dc(dsn1).filename + " met hun meest waarschijnlijke match in " + gsets.dc(dsn2).filename + " bezien vanuit het eerstgenoemde bestand.</h3 >", fnumrep, , True)

        For i = 1 To gsets.dc(dsn1).numpersons
            If i \ 250 * 250 = i Then
                logsstatusbarupd("Schrijft lijst met beste matches. Bezig met persoon " + i.ToString + " van " + gsets.dc(dsn1).numpersons.ToString + " personen")
            End If
            If gsets.dc(dsn1).pers(i).maybesameas.valuesgetupperbound <> 0 Then
                Dim alts As reportItems(), alts2() As reportItems
                Dim bestisame As String
                ' The first stored value is taken as the best match. It is decoded with dsn2's
                ' decodepersnum and used as a person index in dsn2.
                bestisame = gsets.dc(dsn1).pers(i).maybesameas.getvalues(1)
                Dim k As Integer = gsets.dc(dsn2).decodepersnum(bestisame)
                s = "De volgende personen beschrijven de beste match voor de persoon uit " + gsets.dc(dsn1).filename + " die gevonden is in " + gsets.dc(dsn2).filename + vbCrLf
                alts = gsets.dc(dsn1).pers(i).itemmise(dsn1)
                alts2 = gsets.dc(dsn2).pers(k).itemmise(dsn2)
                s += gedcomset.writeitemtablehtmllong(alts, alts2)

                logsconsolelog(s, fnumrep)
            End If
        Next


    End Sub
    ''' <summary>
    ''' Runs one search pass per entry of ksl. Each pass turns on only the listed criteria, builds
    ''' dsn3's search list, and cross-links every pair of persons that fall in the same key group
    ''' through their maybesameas lists. Pairs found in several passes are added again in each pass.
    ''' </summary>
    Public Sub getpotentials(ByRef dsn1 As Integer, ByRef dsn2 As Integer, ByRef dsn3 As Integer)
        Dim iwork1 As Integer = 0
        Dim i, swapi, ii, locationinbig, scannr As Integer
        Dim eqalssave() As Boolean = commonequls.Clone
        Dim numsinfld As Integer
        ii = 0


        Dim falr() As String
        Dim ksl() As String
        Dim work1() As String
        Dim work2() As Integer
        Dim ik, ib, id As Integer
        ' Index 0 is never used as a pass, so there are five passes: criteria 1; 7, 8 and 1; 2, 3
        ' and 4; 13; and 14.
        ksl = New String() {"", "1", "7 8 1", "2 3 4", "13", "14"}
        work1 = ksl
        For ipresent As Integer = 1 To work1.GetUpperBound(0)
            ' Every criterion is cleared first, so a setting from an earlier pass does not carry
            ' over into the next one.
            For ik = 1 To commonequls.GetUpperBound(0)
                commonequls(ik) = False
            Next
            For ik = 1 To 14
                ' The pass string is split on spaces, so only whole criterion numbers are turned
                ' on: "13" turns on 13 only.
                If System.Array.IndexOf(work1(ipresent).Split(" "c), ik.ToString) >= 0 Then
                    commonequls(ik) = True
                End If
            Next
            logsstatusbarupd("Zoekt mogelijke dubbelen. doorgang " + ipresent.ToString + " van " + work1.GetUpperBound(0).ToString)


            ' The search list is rebuilt for each pass because the active criteria decide which
            ' persons share a key.
            gsets.dc(dsn3).persbuildsearchsl(commonequls, Nothing)

            ib = 0
            id = 0

            ' ib only changes inside getgroupatkeypos, so the loop ends only when that call moves
            ' ib up to the list's capacity.
            Do While ib < gsets.dc(dsn3).perssl_search.capacity
                id = id + 1
                If id \ 10 * 10 = id Then
                    logsstatusbarupd("Zoekt mogelijke dubbelen. doorgang " + ipresent.ToString + " van " + work1.GetUpperBound(0).ToString + " percentage af: " + Int(100 * ib / gsets.dc(dsn3).perssl_search.capacity).ToString)
                End If


                ' iwork1 is the number of entries in the group, and falr holds them from index 1.
                iwork1 = gsets.dc(dsn3).perssl_search.getgroupatkeypos(ib, falr)
                ReDim work2(iwork1)
                ' A group with a single person has no pair to link.
                If iwork1 > 1 Then
                    For i = 1 To iwork1
                        work2(i) = gsets.dc(dsn3).decodepersnum(falr(i))
                    Next
                    ' The decoded numbers and the strings in falr are sorted together, so after
                    ' the sort work2(swapi) <= work2(i) for every pair visited.
                    System.Array.Sort(work2, falr)
                    For swapi = 1 To iwork1 - 1
                        For i = swapi + 1 To iwork1
                            ' When two files are compared, only cross-file pairs are linked. For
                            ' example, with 100 persons in dsn1 and a group {40, 90, 130}, the
                            ' pairs 40–130 and 90–130 are linked but 40–90 is not.
                            If dsn3 <> dsn1 Then
                                If work2(i) > gsets.dc(dsn1).numpersons And work2(swapi) <= gsets.dc(dsn1).numpersons Then
                                    gsets.dc(dsn3).pers(work2(swapi)).maybesameas.add(falr(i))
                                    gsets.dc(dsn3).pers(work2(i)).maybesameas.add(falr(swapi))
                                End If
                            Else
                                ' When dsn3 is dsn1, the search looks within one set, so every
                                ' pair in the group is linked both ways.
                                gsets.dc(dsn3).pers(work2(swapi)).maybesameas.add(falr(i))
                                gsets.dc(dsn3).pers(work2(i)).maybesameas.add(falr(swapi))
                            End If

                        Next
                    Next

                End If
            Loop
        Next


    End Sub
    ''' <summary>
    ''' Writes one suspected duplicate pair with calcmatch's percentage and whether meetcriteria
    ''' returned a nonzero value, which is printed as True or False.
    ''' </summary>
    Sub printdupldata(ByVal dsn1 As Integer, ByVal dsn2 As Integer, ByVal i As Integer, ByVal j As Integer, Optional ByVal comparing As Boolean = False)

        Dim nr As Integer
        Dim perc As Integer
        Dim s As String
        Dim andere As Integer
        ' Nothing is computed or written unless fnumrep is positive.
        If fnumrep <= 0 Then Exit Sub
        nr = calcmatch(i, j, dsn1, dsn2)

        andere = meetcriteria(dsn1, i, j, dsn2)

        logsschrijfregel(fnumrep, "<div class=""newpage"">De volgende personen zijn mogelijk dubbelen van elkaar (percentage overeenkomstige relevante gegevens=" + nr.ToString + " alternatieve eisen=" + (andere <> 0).ToString + "</div> <br />")
        Dim alts, alts2 As reportItems()
        alts = gsets.dc(dsn1).pers(i).itemmise(dsn1)
        alts2 = gsets.dc(dsn2).pers(j).itemmise(dsn2)
        s = gedcomset.writeitemtablehtmllong(alts, alts2)

        logsschrijfregel(fnumrep, s)

    End Sub
    ''' <summary>
    ''' Writes one suspected duplicate relation pair as a side-by-side table of dsn1's relation i
    ''' and dsn2's relation j.
    ''' </summary>
    Sub printduplfamsdata(ByVal dsn1 As Integer, ByVal dsn2 As Integer, ByVal i As Integer, ByVal j As Integer, Optional ByVal comparing As Boolean = False)

        Dim s As String
        ' Only a negative fnumrep stops output here, so a value of 0 still writes.
        If fnumrep < 0 Then Exit Sub
        logsschrijfregel(fnumrep, "<div class=""newpage"">De volgende relaties zijn mogelijk dubbelen van elkaar</div>")
        Dim alts, alts2 As reportItems()
        alts = gsets.dc(dsn1).fams(i).itemmise(dsn1)
        alts2 = gsets.dc(dsn2).fams(j).itemmise(dsn2)
        s = gedcomset.writeitemtablehtmllong(alts, alts2)

        logsschrijfregel(fnumrep, s)

    End Sub
    ''' <summary>
    ''' Returns True when every record from index 1 upward has tag 109 or 144. A list with an upper
    ''' bound of 0 has nothing to check, so it also returns True.
    ''' </summary>
    Function chilonly(ByVal recsin() As gedcomrec) As Boolean
        For i As Integer = 1 To recsin.GetUpperBound(0)
            If Not (recsin(i).tag = 109 Or recsin(i).tag = 144) Then
                Return False
            End If
        Next
        Return True
    End Function
End Module
