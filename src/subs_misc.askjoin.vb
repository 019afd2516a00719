' Decides, for a pair of person, family or source records in one dataset, whether to merge them,
' and then carries out the choice. askjoin checks the pair, reduces both record lists with
' calcdiv, and either picks a merge on its own or asks through getdupl_optsnew. The numbered
' answer then leads to mergeperson, mergefams, droppersonrels, dropfamrels, removechilfromfam or
' notsameas entries. The global procopt_automatic_merge changes the noques and mustask flags, and
' stopproces is checked between steps. The pers1/pers2, fams1/fams2 selections and the cDeclares
' arrays are shared state that the helpers read.
Imports Microsoft.Win32.Registry
Partial Module subs_misc
    ''' <summary>
    ''' Returns True after a merge whose second record no longer decodes, after one record is
    ''' dropped and marked, or after a child is taken out of a parent family. With
    ''' procopt_automatic_merge at -1 it also returns True when two families match. Every other path
    ''' ends with the default False, and the refs branch never sets the result.
    ''' </summary>
    Public Function askjoin(ByVal ques As String, _
        ByVal type As String, ByVal ida As String, ByVal idb As String, ByVal dsn As Integer, _
        ByVal noques As Boolean, ByVal mustask As Boolean, Optional ByVal numc As Integer = -1) _
        As Boolean
        'vraagt of ida en idb samengevoegd moeten worden. Dit hangt af van de type match
        'type moet een type zijn waarbij het fast report twee types is (b.v. parents en familie)
        'numc. Geeft aan het nummer samengevoegd child(namelijk case zeker-joinparent match)
        'boolean noques. Indien true wordt de vraag niet aan gebruiker gesteld (maar automatisch met juist antw.)
        'boolean mustask. Indien true wordt de vraag gesteld maar mag 'last match' niet genomen worden
        Dim longa() As gedcomrec, longb() As gedcomrec
        Dim numa As Integer, numb As Integer, ok As Boolean
        Dim juist As Boolean = False
        ' Mapping of procopt_automatic_merge: -1, 2, 3 and any value of 4 or more suppress the
        ' question. 1 and 2 set mustask, so the criteria checks further on are skipped.
        If procopt_automatic_merge = -1 Then noques = True 'alleen bij direct samenvoegen
        If procopt_automatic_merge = 1 Then noques = juist Or noques 'er moet gevraagd maar met juiste antwoord juist!!!
        If procopt_automatic_merge = 1 Then mustask = True
        If procopt_automatic_merge = 2 Then mustask = True
        If procopt_automatic_merge = 2 Then noques = True
        If procopt_automatic_merge = 3 Then noques = True
        If procopt_automatic_merge >= 4 Then noques = True
        Dim domerge As Integer
        ' Equal ids return False before any decoding or lookup.
        If ida = idb Then askjoin = False : Exit Function 'worden al gejoined
        Dim ona() As gedcomrec, onb() As gedcomrec
        ' dcl is only a copy of dsn, so dc(dcl) and dc(dsn) are the same dataset throughout.
        Dim dcl As Integer = dsn
        Select Case type
            Case "person", "eega", "kids", "handgekozenpers"
                numa = gsets.dc(dsn).decodepersnum(ida, False)
                numb = gsets.dc(dsn).decodepersnum(idb, False)
                ' A negative index means the id did not decode; Exit Function then returns False.
                If numa < 0 Or numb < 0 Then Exit Function
                ' Only non-hand types are screened by name: if either person's name is in
                ' verbodennamen the call returns False. Hand-chosen pairs skip that screen but are
                ' always asked, with mustask True and noques False.
                If type.StartsWith("hand") = False Then
                    If verbodennamen.contains(gsets.dc(dcl).pers(numa).name) Then Exit Function
                    If verbodennamen.contains(gsets.dc(dcl).pers(numb).name) = False Then GoTo namesok
                    Exit Function
                End If
                mustask = True : noques = False
namesok:        If thesearenotgenerations(dsn, numa, numb) = False Then Return False 'generations? 
                ' A pair is refused when either person lists the other in notsameas, so an earlier
                ' "Zeker geen match" answer stops later questions about the same pair.
                If gsets.dc(dcl).pers(numb).notsameas.contains(gsets.dc(dcl).pers(numa).id) _
                    Or gsets.dc(dcl).pers(numa).notsameas.contains(gsets.dc(dcl).pers(numb).id) Then Exit Function
                ' pers1 and pers2 must point at the pair before the dialog, because a choice of 4
                ' is recorded through pers1/pers2 and pers1id/pers2id.
                gsets.dc(dsn).pers1 = numa : gsets.dc(dsn).pers2 = numb
                gsets.dc(dcl).getpersondatarecsnew(numa, longa, False, True, True)
                gsets.dc(dcl).getpersondatarecsnew(numb, longb, False, True, True)
                ' ona and onb are copies, so calcdiv works on them while longa and longb keep the
                ' lists as fetched.
                ReDim ona(UBound(longa)), onb(UBound(longb))
                Array.Copy(longa, ona, UBound(longa) + 1)
                Array.Copy(longb, onb, UBound(longb) + 1)
                ' commonskips is saved and its entries from index 1 upward are set to False, so
                ' calcdiv runs with no skips. The saved array is put back right after calcdiv;
                ' index 0 is never touched.
                Dim oldsecs As Object = commonskips.Clone()
                For t As Integer = 1 To UBound(commonskips) : commonskips(t) = False : Next

                domerge = 0
                calcdiv(ona, onb, "")
                commonskips = oldsecs.clone
                ' An upper bound of zero on either side after calcdiv counts as identical persons.
                ' That gives domerge 11 without a question, but only when noques holds and the
                ' type is not hand-chosen.
                If (UBound(ona) = 0 Or UBound(onb) = 0) And noques And type.StartsWith("hand") = False Then domerge = 11 'identieke personen
                ' The checks run only when mustask is False. Failing meetcriteria turns the
                ' automatic answer back into a question. A date-range conflict (result below zero)
                ' with procopt_automatic_merge above 3 returns False without asking.
                If mustask = False Then
                    If meetcriteria(dsn, numa, numb, dsn, False) = False Then noques = False
                    If (daterangesnotconflict(dsn, numa, numb, dsn, "") < 0 And procopt_automatic_merge > 3) Then Return False
                    'niet dezelfde geschatte geboortedatum (+/- 8 jaar?)
                End If
                If domerge <> 11 Then
                    ' Index 0 is empty so that the choice numbers 1 to 5 line up with the labels.
                    ' getdupl_optsnew returns the chosen number.
                    Dim dupopts() As String = {"", "Samenvoegen", "Laat linker vervallen", _
                 "Laat rechter vervallen", "Zeker geen match", _
                  "Geen bewezen match (evnt. later weer vragen)"}
                    ' The automatic path sets 11 only when noques holds, limitedcontent returns
                    ' "goed" and the type is not hand-chosen; otherwise the dialog decides.
                    ok = noques And limitedcontent(ona, onb, numa, numb) = "goed" And type.StartsWith("handgekozen") = False
                    If ok Then domerge = 11 Else domerge = getdupl_optsnew(ques, dupopts, "pduplopts", 0, ona, onb, type, False, numa, numb, mustask, "pers", dsn)
                    If domerge = 4 Then gsets.dc(dcl).pers(gsets.dc(dcl).pers1).notsameas.add(gsets.dc(dcl).pers2id)
                    If domerge = 4 Then gsets.dc(dcl).pers(gsets.dc(dcl).pers2).notsameas.add(gsets.dc(dcl).pers1id)
                End If
                Select Case domerge
                    Case 1, 11
                        ' mustask turns an automatic 11 into 1. The last argument of mergeperson
                        ' is therefore True only for a merge that was asked, or forced to be
                        ' asked.
                        If mustask Then domerge = 1

                        ' In mode -1 persons are never merged; the call stops with False after the
                        ' assessment.
                        If procopt_automatic_merge = -1 Then Return False 'vragen

                        Dim oldnum As Integer = gsets.dc(dsn).numpersons
                        ' The caller's pers1id/pers2id are saved and restored around mergeperson.
                        ' rem2id is read after pers1/pers2 are reset, so that its decoding
                        ' afterwards shows whether the second person was absorbed.
                        Dim oldid1 As String = gsets.dc(dsn).pers1id, oldid2 As String = gsets.dc(dsn).pers2id
                        gsets.dc(dsn).pers1 = numa : gsets.dc(dsn).pers2 = numb
                        Dim rem2id As Object = gsets.dc(dcl).pers2id
                        mergeperson(True, True, True, dsn, domerge = 1)

                        gsets.dc(dsn).pers1id = oldid1 : gsets.dc(dsn).pers2id = oldid2
                        ' If the second id no longer decodes, the merge removed it and True is
                        ' returned. Otherwise control drops out of the Select and the result is
                        ' False.
                        If gsets.dc(dcl).decodepersnum(rem2id, False) < 0 Then Return True
                    Case 2
                        ' The left person is stripped of its family links and other lines, and its
                        ' id gets a trailing "#". For example @I7@ becomes @I7@#, so it no longer
                        ' equals the unmarked id.
                        droppersonrels(dsn, numa, 0)
                        gsets.dc(dsn).pers(numa).id = gsets.dc(dsn).pers(numa).id & "#"
                        Return True
                    Case 3
                        droppersonrels(dsn, numb, 0)
                        gsets.dc(dsn).pers(numb).id = gsets.dc(dsn).pers(numb).id & "#"
                        Return True
                    Case 4 'notsameas
                        ' Choice 4 stores each id in the other person's notsameas list, which the
                        ' refusal check above reads on later calls.
                        gsets.dc(dcl).pers(numb).notsameas.add(gsets.dc(dcl).pers(numa).id)
                        gsets.dc(dcl).pers(numa).notsameas.add(gsets.dc(dcl).pers(numb).id)
                    Case 5
                    ' Choice 6 stops with False. Choices 5 and 7 to 10 change nothing and also end
                    ' with False.
                    Case 6 'huidige persoon samenvoegen stop proces
                        Return False
                    Case 7, 8, 9, 10
                End Select
            Case "fams", "parents", "handgekozenfams"
                numa = gsets.dc(dsn).decodefamsnum(ida, False)
                numb = gsets.dc(dsn).decodefamsnum(idb, False)
                If numa < 0 Or numb < 0 Then Exit Function
                ' Family criteria apply only without mustask. stopproces is checked right after,
                ' so an abort ends with False before any records are fetched.
                If mustask = False Then
                    If meetfcriteria(dsn, numa, numb, False) = False Then Return False
                    If stopproces Then Exit Function
                End If

                gsets.dc(dcl).getfamrecs(numa, longa, False, False, False)
                gsets.dc(dcl).getfamrecs(numb, longb, False, False, False)
                ' The cDeclares long and short arrays are module-level state filled here. Both
                ' start as full copies of each family's records.
                ReDim cDeclares.longa(UBound(longa)), cDeclares.longb(UBound(longb)), cDeclares.shorta(UBound(longa)), cDeclares.shortb(UBound(longb))
                Array.Copy(longa, cDeclares.longa, UBound(longa) + 1)
                Array.Copy(longb, cDeclares.longb, UBound(longb) + 1)
                Array.Copy(longa, cDeclares.shorta, UBound(longa) + 1)
                Array.Copy(longb, cDeclares.shortb, UBound(longb) + 1)

                ' Clone makes new arrays over the same elements for calcdiv to reduce.
                ona = longa.Clone : onb = longb.Clone
                calcdiv(ona, onb, "")
                'fams waar alleen typen verschillen
                If (gsets.dc(dcl).fams(numa).wifeid = gsets.dc(dcl).fams(numb).wifeid _
            And gsets.dc(dcl).fams(numa).husbid = gsets.dc(dcl).fams(numb).husbid) _
                Or (UBound(ona) = 0 And UBound(onb) = 0) Then
                    ' Families with the same husband and wife ids, or with nothing left on either
                    ' side after calcdiv, count as the same. Mode -1 returns True here without
                    ' merging, unlike the person branch, which returns False in that mode.
                    If procopt_automatic_merge = -1 Then Return True Else domerge = 11 'domerge=11 G R O T E   H O E V E E L H E I D
                    If stopproces Then Exit Function
                End If

                ' domerge still 0 means no automatic decision was reached, so a label set is
                ' chosen by type.
                If domerge = 0 Then
                    ' noques survives only when meetp2criteria passes and the type is not
                    ' hand-chosen.
                    If noques Then noques = meetp2criteria(dsn, numa, numb) And type.StartsWith("hand") = False
                    If type = "fams" Then
                        If Not noques Then
                            Dim dupopts() As String = {"", "Samenvoegen", _
                               "Laat linker vervallen", _
                            "Laat rechter vervalllen", _
                             "Zeker geen match", _
                              "Geen bewezen match (evnt. later weer vragen)"}
                            domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, False, numa, numb, mustask, "fams", dsn)
                        Else
                            ok = noques And limitedcontent(ona, onb, numa, numb) = "goed"
                            If ok Then
                                domerge = 11
                            Else
                                Dim dupopts() As String = {"", "Samenvoegen", _
                                      "Laat linker vervallen", _
                                   "Laat rechter vervalllen", _
                                    "Zeker geen match", _
                                     "Geen bewezen match (evnt. later weer vragen)"}

                                domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, False, numa, numb, mustask, "fams", dsn)
                            End If
                        End If
                    ElseIf type = "parents" Then
                        ' For parents, choices 2 to 4 mean taking the child out of the left, right
                        ' or both families, and 5 and 6 mean leave unchanged.
                        If Not noques Then
                            Dim dupopts() As String = {"", "Samenvoegen", _
                                "Geen kind van linker", _
                              "Geen kind van rechter", "Geen kind van links of rechts", _
                               "Onduidelijk, niets wijzigen", _
                                "Betreft Stief-, Adoptief- of pleegouders. Niets wijzigen"}
                            domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, False, numa, numb, mustask, "fams", dsn)
                        Else
                            ok = noques And limitedcontent(ona, onb, numa, numb) = "goed"
                            If ok Then
                                domerge = 11
                            Else
                                Dim dupopts() As String = {"", "Samenvoegen", _
                                    "Geen kind van linker", _
                                  "Geen kind van rechter", "Geen kind van links of rechts", _
                                   "Onduidelijk, niets wijzigen", _
                                    "Betreft Stief-, Adoptief- of pleegouders. Niets wijzigen"}

                                ' The automatic fallback differs from the asked path only in
                                ' passing True as the eighth argument.
                                domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, True, numa, numb, mustask, "fams", dsn)
                            End If
                        End If
                    Else 'handg
                        If Not noques Then
                            ' The asked hand-chosen dialog labels only choices 1 and 5; choices 2
                            ' to 4 are empty strings.
                            Dim dupopts() As String = {"", "Samenvoegen", _
                                                 "", "", "", _
                                                  "Onduidelijk, niets wijzigen"}
                            domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, False, numa, numb, mustask, "fams", dsn)
                        Else
                            ok = noques And limitedcontent(ona, onb, numa, numb) = "goed"
                            If ok Then
                                domerge = 11
                            Else
                                ' The hand-chosen fallback shows the parents labels, but the
                                ' action taken is the plain family one further on, because only
                                ' type "parents" takes the child-removal branch.
                                Dim dupopts() As String = {"", "Samenvoegen", _
                                   "Geen kind van linker", "Geen kind van rechter", _
                                    "Geen kind van links of rechts", "Onduidelijk, niets wijzigen", "Betreft Stief-, Adoptief- of pleegouders. Niets wijzigen"}

                                domerge = getdupl_optsnew(ques, dupopts, "fduplopts", 0, ona, onb, type, True, numa, numb, mustask, "fams", dsn)
                            End If
                        End If
                    End If
                End If
                If stopproces Then Exit Function
                If type = "parents" Then 'notainen
                    Select Case domerge
                        ' A merge in mode -1 only reports True. Otherwise fams1id and fams2id are
                        ' saved and restored around mergefams, and childid tells afterwards
                        ' whether the second family was absorbed.
                        Case 1, 11 'links(1) en is juist(11). 
                            If procopt_automatic_merge = -1 Then Return True


                            Dim oldnum As Object = gsets.dc(dsn).numrelations, oldid1 As Object = gsets.dc(dsn).fams1id, oldid2 As Object = gsets.dc(dsn).fams2id
                            gsets.dc(dsn).fams1 = numa : gsets.dc(dsn).fams2 = numb
                            Dim childid As Object = gsets.dc(dcl).fams2id 'moet kind zijn opgedrogen
                            ' The last argument is False only when procopt_automatic_merge is 4.
                            mergefams(True, True, True, dsn, False, True, procopt_automatic_merge <> 4)
                            gsets.dc(dsn).fams1id = oldid1 : gsets.dc(dsn).fams2id = oldid2
                            If gsets.dc(dcl).decodefamsnum(childid, False) < 0 Then Return True
                        Case 2
                            ' numc is the child number given by the caller; it is -1 when the
                            ' caller leaves it out.
                            removechilfromfam(dsn, numa, numc)
                            Return True  'link heeft wel andere tak 
                        Case 3
                            removechilfromfam(dsn, numb, numc)
                            Return True  'rechterfam.is tak waar partner op indirecte wijze aan huwelijk is gekoppeld.
                        Case 4
                            removechilfromfam(dsn, numa, numc)
                            removechilfromfam(dsn, numb, numc)
                            Return True
                        Case 5 'algemeen:iets anders onduidelijk-->niets wijzigen
                            Return False 'niets wijzigen
                        Case 6
                            ' Choice 6 adds each family to the other's notsameas list and changes
                            ' nothing else.
                            gsets.dc(dsn).fams(numa).notsameas.add(gsets.dc(dsn).fams(numb).id) : gsets.dc(dsn).fams(numb).notsameas.add(gsets.dc(dsn).fams(numa).id)
                            Return False
                        Case 7, 8, 9, 10
                    End Select
                Else 'kan type of type niet nagegaan worden dan deze vraag=niets wijzigen
                    ' Both "fams" and "handgekozenfams" take these actions, whichever label set
                    ' was shown.
                    Select Case domerge
                        Case 1, 11 'links en is juist of rechts en leeg
                            If procopt_automatic_merge = -1 Then Return True
                            Dim ONum As Object = gsets.dc(dsn).numrelations, OId1 As Object = gsets.dc(dsn).fams1id, OId2 As Object = gsets.dc(dsn).fams2id
                            gsets.dc(dsn).fams1 = numa : gsets.dc(dsn).fams2 = numb
                            Dim childid As Object = gsets.dc(dcl).fams2id 'moet kind zijn opgedrogen
                            mergefams(True, True, True, dsn, False, True, procopt_automatic_merge <> 4)
                            gsets.dc(dsn).fams1id = OId1 : gsets.dc(dsn).fams2id = OId2
                            If gsets.dc(dcl).decodefamsnum(childid, False) < 0 Then Return True

                        Case 2
                            ' As in the person branch, the dropped family's id gets a trailing "#"
                            ' after its links are removed.
                            dropfamrels(dsn, numa, 0)
                            gsets.dc(dsn).fams(numa).id = gsets.dc(dsn).fams(numa).id & "#"
                            Return True
                        Case 3
                            dropfamrels(dsn, numb, 0)
                            gsets.dc(dsn).fams(numb).id = gsets.dc(dsn).fams(numb).id & "#"
                            Return True
                        ' Choice 4 only records notsameas, and choice 5 does nothing; both end
                        ' with False.
                        Case 4
                            gsets.dc(dsn).fams(numa).notsameas.add(gsets.dc(dsn).fams(numb).id) : gsets.dc(dsn).fams(numb).notsameas.add(gsets.dc(dsn).fams(numa).id)
                        Case 5

                    End Select
                End If
                If stopproces Then Exit Function
            Case "refs" 'algemeen
                numa = gsets.dc(dsn).decoderefsnum(ida, False)
                numb = gsets.dc(dsn).decoderefsnum(idb, False)
                If numa < 0 Or numb < 0 Then Exit Function
                ' longa refers to the refs entry's own array, since arrays are reference types.
                ' The Clone below gives ona and onb separate arrays, and no calcdiv runs, so the
                ' dialog sees the full lists.
                longa = gsets.dc(dcl).refs(numa).recs
                longb = gsets.dc(dcl).refs(numb).recs
                ReDim cDeclares.longa(UBound(longa)), cDeclares.longb(UBound(longb)), cDeclares.shorta(UBound(longa)), cDeclares.shortb(UBound(longb))
                Array.Copy(longa, cDeclares.longa, UBound(longa) + 1)
                Array.Copy(longb, cDeclares.longb, UBound(longb) + 1)
                Array.Copy(longa, cDeclares.shorta, UBound(longa) + 1)
                Array.Copy(longb, cDeclares.shortb, UBound(longb) + 1)
                ona = longa.Clone : onb = longb.Clone
                Dim dupopts() As String = {"", "Samenvoegen", _
                        "Laat links vervallen", _
                      "Laat rechts vervalllen", _
                       "Zeker geen match", _
                        "Geen bewezen match (evnt. later weer vragen)", "Programma afbreken en later vervolgen"}
                ' Seven labels: choice 6 offers to stop the program, next to the five usual
                ' answers.
                domerge = getdupl_optsnew(ques, dupopts, "rduplopts", 0, ona, onb, type, False, numa, numb, mustask, "refs", dsn)

                If stopproces Then Exit Function
                ' The last character of the id is replaced by "newid", the index and "@". For
                ' example, @R5@ with numa 12 becomes @R5newid12@.
                If domerge = 2 Then 'verschillende notainen + betekenis fam
                    gsets.dc(dcl).refs(numa).id = Left(gsets.dc(dcl).refs(numa).id, Len(gsets.dc(dcl).refs(numa).id) - 1) & "newid" & numa.ToString & "@"
                End If
                If domerge = 3 Then 'totaal verschillend
                    gsets.dc(dcl).refs(numb).id = Left(gsets.dc(dcl).refs(numb).id, Len(gsets.dc(dcl).refs(numb).id) - 1) & "newid" & numb.ToString & "@"
                End If
                ' Choices 5 and 6 blank the id of the left or right source and the data of its
                ' element at index 1.
                If domerge = 5 Then gsets.dc(dcl).refs(numa).id = ""
                If domerge = 5 Then gsets.dc(dcl).refs(numa).recs(1).data = ""
                If domerge = 6 Then gsets.dc(dcl).refs(numb).id = ""
                If domerge = 6 Then gsets.dc(dcl).refs(numb).recs(1).data = ""
            Case Else
                ' An unknown type is logged and the call returns False.
                logsconsolelog("niet herkend type in askjoin: " & type, 0, Nothing, True, True)
        End Select
    End Function
    ''' <summary>
    ''' Takes person nummer out of every family it links to. With replaceby 0 its member lines are
    ''' deleted from those families; otherwise they are repointed to person replaceby, and the
    ''' person's link lines are copied to it.
    ''' </summary>
    Public Sub droppersonrels(ByVal dsn As Integer, ByVal nummer As Integer, Optional ByVal replaceby As Integer = 0)
        Dim i As Integer, fn As Integer, t As Integer
        With gsets.dc(dsn)
            ' The For bound is fixed when the loop starts while records get removed, so the extra
            ' test leaves the loop once f passes the current count.
            For f = 1 To .pers(nummer).numrecords
                If f > .pers(nummer).numrecords Then Exit For
                ' Records tagged 143 or 144 carry a family id in their data. Only an index above 0
                ' is followed.
                If .pers(nummer).recs(f).tag = 143 Or .pers(nummer).recs(f).tag = 144 Then
                    t = f
                    fn = gsets.dc(dsn).decodefamsnum(.pers(nummer).recs(f).data, False)
                    If fn > 0 Then
                        ' The family lines are walked backwards, so a removal only shifts lines
                        ' that were already visited.
                        For i = gsets.dc(dsn).fams(fn).numrecords To 1 Step -1
                            If gsets.dc(dsn).fams(fn).recs(i).tag = 152 Or gsets.dc(dsn).fams(fn).recs(i).tag = 109 _
                            Or gsets.dc(dsn).fams(fn).recs(i).tag = 216 _
                                Then 'husb of wife of chil. fam heeft verwijzing naar persoon
                                'persoon ook verwijderen uit record
                                If gsets.dc(dsn).pers(nummer).origid = gsets.dc(dsn).fams(fn).recs(i).data Then
                                    ' The matching member line is removed, and then every
                                    ' following line with level 2 or more. Each of these slides
                                    ' into index i in turn.
                                    If replaceby = 0 Then
                                        removegedcomrec(gsets.dc(dsn).fams(fn).recs, i)
                                        While i <= UBound(gsets.dc(dsn).fams(fn).recs)
                                            If gsets.dc(dsn).fams(fn).recs(i).level < 2 Then Exit While
                                            removegedcomrec(gsets.dc(dsn).fams(fn).recs, i)
                                        End While
                                        If .pers(nummer).recs(f).tag = 109 Then 'verwijs ook uit kinderen-gedeelte
                                            For id = 1 To .fams(fn).chilcnt
                                                If gsets.dc(dsn).fams(fn).chilid(id) = gsets.dc(dsn).pers(nummer).origid Then
                                                    removeline(gsets.dc(dsn).fams(fn).chilid, id, -1, 1)
                                                    id = 0
                                                End If
                                            Next 'alle children gedeelte
                                        End If
                                    Else 'vertaal oud indi+data in nieuw indi+data en schrijf naar fam.rec.
                                        ' The family line is repointed to the replacement's
                                        ' origid, and the person's link record with its deeper
                                        ' lines is appended to replaceby. f is then reset to t so
                                        ' the outer scan goes on from the link record.
                                        gsets.dc(dsn).fams(fn).recs(i).data = gsets.dc(dsn).pers(replaceby).origid
                                        gsets.dc(dsn).pers(replaceby).recsadd(gsets.dc(dsn).pers(nummer).recs(f), 0)
                                        f += 1
                                        While f <= gsets.dc(dsn).pers(nummer).numrecords
                                            If gsets.dc(dsn).pers(nummer).recs(f).level < 2 Then Exit While
                                            gsets.dc(dsn).pers(replaceby).recsadd(gsets.dc(dsn).pers(nummer).recs(f), 0)
                                            f += 1
                                        End While
                                        f = t
                                    End If
                                End If
                            End If
                        Next 'alle family records
                        ' The family's partners and children are taken again from the lines left.
                        If replaceby = 0 Then
                            .fams(fn).husbid = "" : .fams(fn).wifeid = ""
                            .fams(fn).analyse(dsn)
                        End If
                    End If
                Else
                    ' Any other record is removed with its deeper lines, and f is set to 0 so that
                    ' Next restarts the scan at record 1. For example, removing record 2 means the
                    ' next pass begins again at record 1.
                    removegedcomrec(gsets.dc(dsn).pers(nummer).recs, f)
                    While f <= gsets.dc(dsn).pers(nummer).numrecords
                        If gsets.dc(dsn).pers(nummer).recs(f).level < 2 Then Exit While
                        removegedcomrec(gsets.dc(dsn).pers(nummer).recs, f)
                    End While
                    f = 0
                End If
            Next 'alle person records
        End With
    End Sub
    ''' <summary>
    ''' Mirror of droppersonrels for family nummer: unlinks it from each member person, or repoints
    ''' the persons to family replaceby and copies the member lines there.
    ''' </summary>
    Public Sub dropfamrels(ByVal dsn As Integer, ByVal nummer As Integer, Optional ByVal replaceby As Integer = 0)
        Dim i As Integer, pn As Integer, t As Integer
        With gsets.dc(dsn)
            For f = 1 To .fams(nummer).numrecords
                If f > .fams(nummer).numrecords Then Exit For
                t = f
                ' Member lines hold a person id. Only a decoded index above 0 is followed into
                ' that person's records.
                If .fams(nummer).recs(f).tag = 109 Or .fams(nummer).recs(f).tag = 152 _
                Or .fams(nummer).recs(f).tag = 216 Then 'kind
                    pn = gsets.dc(dsn).decodepersnum(.fams(nummer).recs(f).data, False)
                    If pn > 0 Then
                        'kind verwijderen in personen-records 
                        For i = gsets.dc(dsn).pers(pn).numrecords To 1 Step -1
                            If gsets.dc(dsn).pers(pn).recs(i).tag = 144 Or _
                            gsets.dc(dsn).pers(pn).recs(i).tag = 143 Then 'verwijzing naar children van fam
                                ' Only person links whose data equals this family's origid are
                                ' affected; they are scanned backwards so that removals stay in
                                ' place.
                                If .fams(nummer).origid = gsets.dc(dsn).pers(pn).recs(i).data Then
                                    If replaceby = 0 Then
                                        removegedcomrec(gsets.dc(dsn).pers(pn).recs, i)
                                        While i <= UBound(gsets.dc(dsn).pers(pn).recs)
                                            If gsets.dc(dsn).pers(pn).recs(i).level < 2 Then Exit While
                                            removegedcomrec(gsets.dc(dsn).pers(pn).recs, i)
                                        End While
                                        ' After a removal the family's cached husband, wife and
                                        ' child count are cleared, and the person is re-analysed
                                        ' from its remaining lines.
                                        .fams(nummer).husbid = "" : .fams(nummer).wifeid = "" : .fams(nummer).chilcnt = 0
                                        gsets.dc(dsn).pers(pn).analyse(dsn)
                                    Else 'transleren oud-ind + data in nieuw-ind + data naar tevens kind-rel. persoon
                                        ' In the replace path the person's link is repointed and
                                        ' re-analysed, and the member line with its deeper lines
                                        ' moves to replaceby. Exit For then ends the person scan
                                        ' after the first match.
                                        gsets.dc(dsn).pers(pn).recs(i).data = gsets.dc(dsn).fams(replaceby).origid
                                        gsets.dc(dsn).pers(pn).analyse(dsn)
                                        gsets.dc(dsn).fams(replaceby).recsadd(gsets.dc(dsn).fams(nummer).recs(f), 0)
                                        f += 1
                                        While f <= gsets.dc(dsn).fams(nummer).numrecords
                                            If gsets.dc(dsn).fams(nummer).recs(f).level < 2 Then Exit While
                                            gsets.dc(dsn).fams(replaceby).recsadd(gsets.dc(dsn).fams(nummer).recs(f), 0)
                                            f += 1
                                        End While
                                        gsets.dc(dsn).fams(replaceby).analyse(dsn)
                                        f = t
                                        Exit For
                                    End If
                                End If
                            End If
                        Next 'toevoeg aan oude persoon
                    End If
                Else
                    ' Records that are not member lines are removed with their deeper lines, and
                    ' the scan restarts from record 1, as in droppersonrels.
                    removegedcomrec(gsets.dc(dsn).fams(nummer).recs, f)
                    While f <= gsets.dc(dsn).fams(nummer).numrecords
                        If gsets.dc(dsn).fams(nummer).recs(f).level < 2 Then Exit While
                        removegedcomrec(gsets.dc(dsn).fams(nummer).recs, f)
                    End While
                    f = 0
                End If
            Next
        End With
    End Sub

End Module
