' Finds persons and relations that appear twice, either inside one GEDCOM set or between two sets
' held in gsets.dc, and then merges them or reports them. dodupin1a drives the interactive
' elimination inside one set. It cleans relations, calls getmatches to narrow each person's
' maybesameas list, offers each pair to askjoin, and then runs a pairwise name and birth scan. It
' repeats this until the person count stops changing, and then asks for the intermediate result to
' be saved. dodupin2 merges nothing; it writes an HTML report of candidate relations and persons,
' building a combined set when a separate third slot is given. Both rely on getmatches rewriting
' the maybesameas lists before those lists are read.
Imports System.Math
Imports System.Windows.Forms
Imports gedcompare_7._3.subs_date
Imports gedcompare_7._3.subs_substrings
Imports gedcompare_7._3.subs_gedcom
Partial Module subs_misc

    ''' <summary>
    ''' Eliminates duplicates inside set dsn. maxchanges caps the number of counted changes, and 0
    ''' means no cap: one limit test requires maxchanges &lt;&gt; 0, and the others compare a count
    ''' that is at least 1 after incrementing. The sub returns early when stopproces is set or the
    ''' cap is hit, and in both cases no save dialog is shown.
    ''' </summary>
    Public Sub dodupin1a(ByRef dsn As Integer, _
                         ByRef eqals() As Boolean, _
                         ByRef skips() As Boolean, _
                         ByRef changed As Boolean, _
                       Optional ByVal maxchanges As Integer = 0)


        Dim reccount As Integer
        Dim pinc As Integer
        Dim ip As Integer
        Dim recsold As Integer
        Dim savefilename As String
        Dim succes As Boolean
        Dim succes2 As Boolean
        Dim bmv1(), bmv2() As Integer
        Dim ontwerpfirst As Boolean

        Dim lookatpersons As Boolean = True
        ' Without the eliminate option nothing is merged. Passing the same set as both sides and
        ' as the target makes dodupin2 only report possible duplicates within dsn.
        If menu1.eliminate.Checked = False Then
            dodupin2(dsn, dsn, eqals, skips, False, dsn) ' normaal is ingang dodupin1a vanaf menu zonder eliminate , dus dodupin2
            '                     waarbij gezocht wordt of meerdere personen
            '                     in bestand2 verwijzen naar een persoon in bestand 1
            Exit Sub
        End If  ' als geen eliminate nodig is in het heletnormale deel met eerst elimduprels = true
        ' The merge mode askjoin works by (1 asks every pair ... 4 asks nothing); -1 stands for not
        ' asked yet, the answer is kept in gedcompare.ini and offered again at the next start.
        If procopt_automatic_merge = -1 Then getparameter("procopt_automatic_merge", procopt_automatic_merge, procopt_automatic_merge_question, procopt_automatic_merge_options, 0)
        fread.multipleparents(dsn, lookatpersons, False)
        fread.resolverefsfase1(dsn, False) '  verwijdert header- en fam-recods die 2 of meer 
        ' persoons- resp header-refs hebben en dus niet als familienaam gebruikt moeten worden
        '  en alle header refs voor zover nodig herstelt
        ontwerpfirst = True
        recsold = 0
        changed = False
        Dim countduprel As Integer = 0
        Dim stop1 As Integer = 0

        Dim maxloops As Integer
        Dim countloops As Integer
        Dim rct As Integer
        Dim gdnr As Integer = dsn

        ' The heading is written only while double_id_header_set is False, and setting the flag
        ' afterwards keeps later calls from writing it again.
        If double_id_header_set = False Then
            logsconsolelog("<h1>" _
                  & "Overzicht van de samenvoegwerkzaamheden " _
                  & "in " + gsets.dc(dsn).filename + "</h1> ", fnumrep, Nothing, True, False)
            dispstatus(dsn)
            double_id_header_set = True
        End If
        Dim plsoos

        Dim np As Integer = gsets.dc(gdnr).numpersons
        Dim nf As Integer = gsets.dc(gdnr).numrelations
        Dim hw As Integer = gsets.dc(gdnr).numrefblocks

        ' Set before the passes start, and reset to False only on the path that reaches the save
        ' step.
        logsconsoleblock = True

phaseb:
        rct = gsets.dc(gdnr).numrelations
        Dim countrefs, countpers1 As Integer
        countrefs = gsets.dc(gdnr).numrefblocks
        countpers1 = gsets.dc(gdnr).numpersons
        plsoos = 0

' stop1 holds the person count at the start of a pass, and the outer loop repeats until a whole
' pass, including the pairwise scan, removes no person. For example, a pass that starts with 500
' persons and merges two leaves 498, so another pass runs; a pass that starts and ends at 498 ends
' the loop.
loopduprel:

        ' #1: Check of een persoon twee gezinnen heeft.
        '  ND dat kan in strijd zijn met de ged-exportcapaciteit 

        Do While stop1 <> gsets.dc(dsn).numpersons
            stop1 = gsets.dc(dsn).numpersons
            countloops = 0
            ' The inner loop repeats cleanup, matching and joining until one of its own passes
            ' leaves the person count unchanged.
            Do While countloops <> gsets.dc(dsn).numpersons
                plsoos = plsoos + 1
                countloops = gsets.dc(dsn).numpersons
                maxloops = 0
                maxloops = gsets.dc(dsn).numpersons

                dispstatus(dsn)
                ' plsoos starts at 0 and is incremented just above this test, so this block runs
                ' on every inner pass.
                If plsoos >= 1 Then
                    fread.multipleparents(dsn, lookatpersons, False)
                    If stopproces = True Then Exit Sub ' stop bij ctrlescape
                    ontwerpfirst = False ' vermijdt herhaling multipple recs
                    commonskips(9) = True 'parents
                    commonskips(10) = True 'hw used as parent
                    commonskips(11) = True  'dubl fams
                    commonskips(12) = True  'dubl children
                    commonskips(13) = True  'ind used in multiple fams
                    lookatpersons = True
                    reccount = 1
                    logsstatusbarupd("zoekt dubbele relaties", "", "")
                    lookatpersons = False
                    gsets.dc(dsn).resetid()

                    ' restant carries the remaining budget of changes into checkduplrels, and
                    ' whatever value it holds afterwards is added to countduprel.
                    Dim restant As Integer = maxchanges - countduprel
                    dispstatus(dsn)
                    fread.checkduplrels(dsn, lookatpersons, False, False, restant, 0)
                    dispstatus(dsn)
                    countduprel = countduprel + restant
                    ' exit aanpassingen 18. 12. 08 - bug
                    If countduprel >= maxchanges And maxchanges <> 0 Then
                        MsgBox(taalfile.getvalue("_procedurestppoeduseoption1inthemenuforbulk", Nothing))
                        Exit Sub
                    End If

                    commondsn = dsn
                    '
                    dispstatus(dsn)
                    logsstatusbarupd("Controleert gezinsamenstelling", "", "")
                    fread.checkduphw(dsn, changed)
                    gsets.dc(dsn).resetid()
                End If


                fread.multipleparents(dsn, lookatpersons, False)
                logsstatusbarupd(taalfile.getvalue("_Analysing", Nothing) + " " + gsets.dc(gdnr).filename, "", "")
                gsets.dc(dsn).removeblanks()

                If stopproces = True Then Exit Sub

                Dim yp(gsets.dc(gdnr).numpersons) As stringarray

                dispstatus(dsn)
                ' With bestonly True and the same set on both sides, each person's maybesameas is
                ' replaced by the candidates with the highest calcmatch score, and the loop below
                ' offers these for joining.
                getmatches(dsn, dsn, bmv1, bmv2, True, dsn)

                reccount = 1

                While reccount <= gsets.dc(gdnr).numpersons

                    ' Integer division makes the status text update at person 1 and at every
                    ' multiple of 100. For example, 300\100*100 is 300, while 250\100*100 is 200,
                    ' so 250 is not shown.
                    If (reccount \ 100 * 100 = reccount) Or reccount = 1 Then

                        logsstatusbarupd("Elimineert dubbelen.  Bezig met persoon " _
                         & reccount.ToString() + " (en diens relaties) van " _
                         & gsets.dc(gdnr).numpersons.ToString & " personen", "", "")
                    End If
                    If gsets.dc(gdnr).pers(reccount).id Is Nothing Then
                        'id bestaat niet meer de persoon in persoon1 is in een eerdere ronde opgegaan bij een dubbele persoon
                        'dus ; niets doen, goto endloop. 
                        GoTo endloop
                    End If

                    Dim j1 As Integer

                    For j1 = 1 To gsets.dc(gdnr).pers(reccount).maybesameas.valuesgetupperbound
                        gsets.dc(dsn).pers2id = gsets.dc(gdnr).pers(reccount).maybesameas.getvalues(j1)
                        ' A candidate id that no longer decodes to a person is skipped. After both
                        ' ids are set, pers1 and pers2 are compared, and askjoin is called only
                        ' when they differ.
                        If gsets.dc(gdnr).decodepersnum(gsets.dc(gdnr).pers2id, False) > 0 Then
                            gsets.dc(dsn).pers1id = gsets.dc(gdnr).pers(reccount).id
                            If (gsets.dc(dsn).pers1 <> gsets.dc(dsn).pers2) Then
                                succes = askjoin("De volgende gegevens lijken twee maal dezelfde persoon te betreffen" & vbCrLf & "geef aan wat te doen", "person", gsets.dc(gdnr).pers(reccount).id, _
                                                 gsets.dc(gdnr).pers(reccount).maybesameas.getvalues(j1), dsn, False, False, 0)
                            End If
                            If stopproces = True Then Exit Sub
                            If succes = True Then
                                countduprel = countduprel + 1
                                ' Equality is enough because countduprel grows by one at a time
                                ' here; with maxchanges 0 it never matches.
                                If countduprel = maxchanges Then
                                    dispstatus(dsn)
                                    MsgBox(taalfile.getvalue("_procedurestppoeduseoption1inthemenuforbulk", Nothing))
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    'core subroutine:
endloop:
                    reccount = reccount + 1
                End While  ' reccount loop on persons

                dispstatus(dsn)
                logsstatusbarupd("zoekt relaties met 3 of meer partners", "", "")
                gsets.dc(dsn).resetid()

                ' Relations are checked once more after the joins of this pass, because merged
                ' persons can leave relations with too many partners.
                fread.checkduphw(dsn, lookatpersons)
                logsstatusbarupd("Verwijdert vervallen gegevens", "", "")

            Loop            '     While countloops <> gsets.dc(dsn).numpersons 'loop  until all biased relations have been removed

            ' This is a second matching route that does not use maybesameas. Every pair of
            ' remaining persons, with reccount below pinc, is compared when both have the same
            ' name and both have a birth date and birth place filled in. Starting pinc at reccount
            ' + 1 looks at each pair once, and the outer bound leaves the last person only as
            ' pinc. The work grows with the square of the person count.
            reccount = 1
            While reccount <= gsets.dc(gdnr).numpersons - 1

                If gsets.dc(gdnr).pers(reccount).id IsNot Nothing Then
                    ' dat duurt ng wel een tijdje voor iemand als eerste persoon in een relatie voorkomt
                    pinc = reccount + 1
                    While pinc <= gsets.dc(gdnr).numpersons

                        If gsets.dc(gdnr).pers(pinc).id IsNot Nothing Then
                            If gsets.dc(gdnr).pers(reccount).name = gsets.dc(gdnr).pers(pinc).name Then
                                If Not (gsets.dc(gdnr).pers(reccount).abirtdate = "") And _
                                    Not (gsets.dc(gdnr).pers(pinc).abirtdate = "") And _
                                    Not (gsets.dc(gdnr).pers(reccount).abirtplac = "") And _
                                    Not (gsets.dc(gdnr).pers(pinc).abirtplac = "") Then

                                    ' Both record sets are fetched into the shared recseta and
                                    ' recsetb. calcdiv then works on the cloned arrays kopp1 and
                                    ' kopp2, and their lengths afterwards decide whether the pair
                                    ' goes on.
                                    gsets.dc(gdnr).getpersondatarecsnew(reccount, recseta, False, False, True)
                                    gsets.dc(gdnr).getpersondatarecsnew(pinc, recsetb, False, False, True)

                                    Dim kopp1() As Gedcomrec = recseta.Clone
                                    Dim kopp2() As Gedcomrec = recsetb.Clone

                                    calcdiv(kopp1, kopp2, "nofilter")
                                    ' A pair goes on when either side has length 1 after calcdiv,
                                    ' or when limitedcontent returns "goed" for the pair.
                                    If kopp1.Length = 1 Or kopp2.Length = 1 Or limitedcontent(kopp1, kopp2, reccount, pinc) = "goed" Then
                                        'core subroutine
                                        gsets.dc(gdnr).pers1id = gsets.dc(gdnr).pers(reccount).id
                                        gsets.dc(gdnr).pers2id = gsets.dc(gdnr).pers(pinc).id
                                        ' 
                                        succes2 = False
                                        ' A result of 1 or more always leads to askjoin, 0 leads
                                        ' there only when procopt_automatic_merge is 1, and a
                                        ' negative result never does. For example, ip 0 with merge
                                        ' mode 2 skips the pair.
                                        ip = daterangesnotconflict(dsn, reccount, pinc, dsn, "")
                                        If ip >= 1 Or (procopt_automatic_merge = 1 And ip >= 0) Then
                                            succes2 = askjoin("Onderstaande gegevens zouden al dan niet op dezelfde persoon kunnen slaan", "person", _
                                                            gsets.dc(gdnr).pers(reccount).id, gsets.dc(gdnr).pers(pinc).id, dsn, False, False, 0)

                                        End If
                                        If stopproces = True Then Exit Sub
                                        If succes2 = True Then
                                            countduprel = countduprel + 1
                                            If countduprel = maxchanges Then
                                                MsgBox(taalfile.getvalue("_procedurestppoeduseoption1inthemenuforbulk", Nothing))
                                                Exit Sub
                                            End If
                                        End If
                                        dispstatus(dsn)
                                        logsstatusbarupd("Elimineert dubbelen. Bezig met persoon " _
                                        & reccount.ToString() + " (en diens relaties) van " _
                                        & gsets.dc(gdnr).numpersons.ToString & " personen", "", "")
                                    End If
                                End If
                            End If
                        End If
                        pinc = pinc + 1
                    End While
                End If  '<------------ einde aubm
                reccount = reccount + 1
            End While

Elim_pers_at_rel_name:

            reccount = 1
            'Remaining spectacles in the coming cycle goes wrong because exact_match=2 excludes persons1
            If stopproces = True Then Exit Sub

        Loop              '  While stop1 <> gsets.dc(dsn).numpersons 'loop after changes have been made

        savefilename = filename1
        logsconsoleblock = False
        MsgBox("U moet nu eerst het tussenresultaat opslaan, zodat u een veilig punt heeft van waaruit u verder kunt gaan als u in een van de volgende stappen een fout maakt")
        ' When the work was done in slot 0, slot 1 is given the same set, because the output file
        ' name below is set on gsets.dc(1).
        If dsn = 0 Then
            gsets.dc(1) = gsets.dc(0)
        End If
        ' Left up to LastIndexOf("\") keeps the folder without the file name. When the log and the
        ' report share a folder (compared case-insensitively), the intermediate file goes there,
        ' otherwise it goes to the Desktop. The name is gdctussenres, then the current time as
        ' yyyyMMdd.HHmm. and then ged.
        Dim dr1 As String = Left(filenamelog, filenamelog.LastIndexOf("\")) ' eerst gsets.dc(gdnr).filename
        Dim dr2 As String = Left(filenamerep, filenamerep.LastIndexOf("\"))
        If dr1.ToUpper = dr2.ToUpper Then              '<------------------------------------
            filename1 = dr2 & "\gdctussenres" & Format(Now(), "yyyyMMdd.HHmm.") & "ged"
        Else
            filename1 = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\gdctussenres" & Format(Now(), "yyyyMMdd.HHmm.") & "ged"
        End If
        gsets.dc(1).filename = filename1

        ' ged_out is set to Nothing after the dialog, so each call works with a newly created
        ' screen.
        ged_out = New screen_gedcom_out
        dodialog(ged_out)
        ged_out = Nothing

    End Sub

    ''' <summary>
    ''' Reports possible duplicate relations and persons between sets dsn1 and dsn2, or inside dsn1
    ''' when both are the same. dsn3 selects the set used for matching: -1 means dsn1, and any other
    ''' slot is rebuilt as dsn1 followed by dsn2.
    ''' </summary>
    Public Sub dodupin2(ByRef dsn1 As Integer, ByRef dsn2 As Integer, _
                        ByRef eqals() As Boolean, ByRef skips() As Boolean, _
                        ByRef changed As Boolean, ByVal dsn3 As Integer)


        Dim bmv1(), bmv2() As Integer
        If dsn3 = -1 Then
            dsn3 = dsn1
        End If
        ' The combined set receives dsn1 first and then dsn2, so items from dsn2 sit after those
        ' of dsn1, and dsn1's counts serve as the offset back. ReDim Preserve grows the array when
        ' dsn3 lies past its end and keeps the sets already stored.
        If dsn3 <> dsn1 Then
            If dsn3 > gsets.dc.GetUpperBound(0) Then
                ReDim Preserve gsets.dc(dsn3)
            End If
            gsets.dc(dsn3) = New gedcomset(dsn3)
            gsets.dc(dsn3).adddata(dsn1)
            gsets.dc(dsn3).adddata(dsn2)
        End If

        Dim exactpos As Integer

        logsstatusbarupd("Analyseert de relaties", "", "")
        Dim report As String
        Dim dsnfnum, dsnftotrel, dsnfnumprev As Integer
        Dim fid, fid_ As String
        If dsn2 <> dsn1 Then
            logsconsolelog("<h1>" _
                  & "Mogelijk overlap van de relaties tussen " + gsets.dc(dsn1).filename + " en " + gsets.dc(dsn2).filename _
                  + "</h1>", fnumrep, Nothing, True, False)
            dsnfnum = dsn1
            dsnftotrel = dsn2
        Else
            logsconsolelog("<h1>" _
            & "Mogelijke dubbele relaties in bestand " + gsets.dc(dsn1).filename + "</h1>", fnumrep, Nothing, True, False)
            dsnfnum = dsn1
            dsnftotrel = dsn1
        End If

        ' The last argument is the relation offset: 0 when dsn3 is dsn1, otherwise the relation
        ' count of dsn1.
        fread.checkduplrels(dsn3, changed, False, True, 0, IIf(dsn3 = dsn1, 0, gsets.dc(dsn1).numrelations))
        ' these are possible maybe sameas's -- meaning a possible fam-record in the other gedcom
        Dim dsn_fam_data As Integer = dsn3
        Dim incrs As Integer
        Dim cm As Integer
        ' Only dsn1's relations are scanned, but their candidates are read from dsn3. Between two
        ' files, a candidate counts only when it decodes past dsn1's relations, that is, when it
        ' comes from dsn2. Inside one file, exactpos > incrs reports each pair once. For example,
        ' with 40 relations in dsn1, a candidate at position 45 is printed against relation 5 of
        ' dsn2.
        For incrs = 1 To gsets.dc(dsn1).numrelations


            ' The status text updates every 50 relations, using the same integer-division test as
            ' the person loops.
            If incrs \ 50 * 50 = incrs Then

                logsstatusbarupd("Schrijft lijst mogelijke dubbelen. Bezig met relatie " _
                 & incrs.ToString() + " van " _
                 & gsets.dc(dsn_fam_data).numrelations.ToString & " relaties", "", "")

            End If
            For cm = 1 To gsets.dc(dsn_fam_data).fams(incrs).maybesameas.valuesgetupperbound
                'start core subroutine
                fid = gsets.dc(dsn_fam_data).fams(incrs).maybesameas.getvalues(cm)
                If dsn1 = dsn2 Or gsets.dc(dsn_fam_data).decodefamsnum(fid, False) > gsets.dc(dsn1).numrelations Then
                    exactpos = gsets.dc(dsn_fam_data).decodefamsnum(fid, False)
                    If meetfcriteria(dsn3, incrs, exactpos, (dsn3 <> 0)) And exactpos > incrs Then

                        report = "<div class=""newpage"">" _
                     & " De volgende relaties hebben betrekking op de partners met" _
                     & " gelijk klinkende namen en zouden dezelfde relatie kunnen betreffen:" & "</div>"
                        dsnfnumprev = incrs
                        report = report _
                        & gedcomset.writeitemtablehtmllong(gsets.dc(dsn1).fams(incrs).itemmise(dsn1), gsets.dc(dsn2).fams(exactpos - IIf(dsn3 = dsn1, 0, gsets.dc(dsn1).numrelations)).itemmise(dsn2), Nothing) _
                        & "<br>"
                        logsconsolelog(report, fnumrep, Nothing, False, False)

                    End If
                End If
            Next

        Next

        commonskips(9) = True 'parents
        commonskips(10) = True 'hw used as parent
        commonskips(11) = True  'dubl fams
        commonskips(12) = True  'dubl children
        commonskips(13) = True  'ind used in multiple fams

        ' With bestonly False, every candidate that passes getmatches' tests is kept, so the
        ' person report below can list several candidates per person.
        getmatches(dsn1, dsn2, bmv1, bmv2, False, dsn3)


        If dsn2 <> dsn1 Then
            logsconsolelog("<h1                                       >" _
                  & "Mogelijk overlap in personen (niet op basis van relaties) tussen " + gsets.dc(dsn1).filename + " en " + gsets.dc(dsn2).filename _
                  + "</h1>", fnumrep, Nothing, True, False)
            logsconsolelog("<h2>" _
           & "Gesorteerd op persoonsid in " + gsets.dc(dsn1).filename _
           + "</h2>", fnumrep, Nothing, True, False)
            dsnfnum = dsn1
            dsnftotrel = dsn2
        Else
            logsconsolelog("<h1>" _
                 & "Mogelijke dubbelen in bestand " + gsets.dc(dsn1).filename + "</h1>", fnumrep, Nothing, True, False)
            dsnfnum = dsn1
            dsnftotrel = dsn1
        End If
        Dim dsncalface As Integer = dsn1
        Dim bm As Integer

        ' Each person of dsn1 is printed against each kept candidate that passes meetcriteria. The
        ' id is decoded directly in dsnftotrel, so no offset is subtracted here.
        For incrs = 1 To gsets.dc(dsncalface).numpersons

            If incrs \ 250 * 250 = incrs Then

                logsstatusbarupd("Schrijft lijst mogelijke dubbelen. Bezig met persoon " _
                 & incrs.ToString() + " van " _
                 & gsets.dc(dsncalface).numpersons.ToString & " personen", "", "")

            End If

            bm = incrs
            For cm = 1 To gsets.dc(dsncalface).pers(bm).maybesameas.valuesgetupperbound
                fid_ = gsets.dc(dsncalface).pers(bm).maybesameas.getvalues(cm)
                If meetcriteria(dsnfnum, incrs, gsets.dc(dsnftotrel).decodepersnum(fid_, False), dsnftotrel, False) Then
                    printdupldata(dsnfnum, dsnftotrel, incrs, gsets.dc(dsnftotrel).decodepersnum(fid_, False), False)
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Scores the candidates in each dsn1 person's maybesameas list and replaces the list with the
    ''' candidates that pass. analyse and getpotentials run first. Candidates are read and decoded
    ''' in set dsn3, then shifted back by dsn1's person count when dsn3 is a separate combined set.
    ''' With bestonly, only the top score survives and ties are kept; otherwise every passing
    ''' candidate is kept.
    ''' </summary>
    Public Sub getmatches(ByRef dsn1 As Integer, ByRef dsn2 As Integer, ByRef bmv1() As Integer, _
                          ByRef bmv2() As Integer, ByVal bestonly As Boolean, ByVal dsn3 As Integer)
        'wijzigt alleen de sameas van persoonsrecord 
        If dsn3 = -1 Then
            dsn3 = dsn1
        End If

        gsets.dc(dsn1).analyse()
        gsets.dc(dsn2).analyse()
        getpotentials(dsn1, dsn2, dsn3)


        Dim persfound As Integer = 0
        Dim p2 As stringarray
        Dim found_id_scounta As String
        Dim mv As Integer
        Dim dsnfnum, cim As Integer
        dsnfnum = dsn3

        ' bmv1 is sized from dsn3 but indexed by dsn1 persons. Each slot is zeroed when its person
        ' is reached, and only bestonly mode raises it to the best kept score.
        ReDim bmv1(gsets.dc(dsnfnum).numpersons) 'gauranties ook best_match_val1 is 0 after the loop
        For cim = 1 To gsets.dc(dsn1).numpersons
            ' p2 is reset for each person, so a person with no passing candidate ends with a reset
            ' list.
            p2.reset()
            bmv1(cim) = 0
            If cim \ 50 * 50 = cim Or cim = 1 Then

                logsstatusbarupd("Evalueert gevonden opties. Persoon " _
                 & cim.ToString() + " van " _
                 & gsets.dc(dsnfnum).numpersons.ToString() + "  Gevonden: " + persfound.ToString & "", "", "")

            End If

            ' A list that is Nothing or has upper bound 0 has no candidates, and the empty
            ' branches leave p2 as it was reset.
            If gsets.dc(dsnfnum).pers(cim).maybesameas.values Is Nothing Then
            ElseIf gsets.dc(dsnfnum).pers(cim).maybesameas.valuesgetupperbound = 0 Then
            Else
                Dim scounta As Integer
                Dim scountb As Integer
                For scounta = 1 To gsets.dc(dsnfnum).pers(cim).maybesameas.valuesgetupperbound
                    found_id_scounta = gsets.dc(dsnfnum).pers(cim).maybesameas.getvalues(scounta)
                    ' Ids that do not decode to a person (result 0 or below) are skipped.
                    If gsets.dc(dsnfnum).decodepersnum(found_id_scounta, False) <= 0 Then
                        Continue For
                    End If

                    ' For example, when dsn1 has 200 persons and dsn3 is a separate combined set,
                    ' an id decoding to 215 gives scountb 15, which is person 15 of dsn2. When
                    ' dsn3 is dsn1, no offset is subtracted.
                    scountb = CType(gsets.dc(dsnfnum).decodepersnum(found_id_scounta, False) - IIf(dsn3 = dsn1, 0, gsets.dc(dsn1).numpersons), Integer)

                    ' Pairs whose date ranges conflict, with a result of 0 or below, are dropped
                    ' before scoring, so calcmatch runs only for pairs that pass this test.
                    If daterangesnotconflict(dsn1, cim, scountb, dsn2, "") <= 0 Then
                        Continue For
                    End If
                    mv = calcmatch(cim, scountb, dsn1, dsn2)

                    ' And binds tighter than OrElse, so a candidate scoring perc_equalvalue or
                    ' more always passes. One scoring below that passes only if meetcriteria is
                    ' true and the score is above a third of perc_equalvalue. A true brosys always
                    ' rejects. With perc_equalvalue 60, a score of 30 needs meetcriteria and a score
                    ' of 15 never passes. Continue For drops only this candidate; the scan goes on
                    ' with the remaining candidates of this person.
                    If Not (meetcriteria(dsn1, cim, scountb, dsn2, False) And mv > perc_equalvalue / 3) And mv < perc_equalvalue OrElse brosys(dsn1, cim, scountb, dsn2) Then

                        Continue For

                    End If

                    ' For example, in bestonly mode with scores 70, 85 and 85 in that order, the
                    ' list first holds the 70 candidate, is reset by the first 85, and then keeps
                    ' both 85 candidates.
                    If bestonly = True Then
                        If mv > bmv1(cim) Then
                            bmv1(cim) = mv
                            p2.reset()
                            p2.add(gsets.dc(dsn2).pers(scountb).id)
                        ElseIf mv = bmv1(cim) Then
                            p2.add(gsets.dc(dsn2).pers(scountb).id)

                        End If
                    Else
                        p2.add(gsets.dc(dsn2).pers(scountb).id)
                    End If

                    ' persfound counts every passing candidate, including those later displaced by
                    ' a higher score, and is used only in the status text.
                    persfound = persfound + 1

                Next   ' scount2 loop tegenover all maybesameas recs of pers1

            End If
            ' The list is written to dsn1 while candidates were read from dsn3. When these are the
            ' same set, the previous candidates are replaced by the filtered ones.
            gsets.dc(dsn1).pers(cim).maybesameas = p2

        Next   ' scount1 loop tergenover all persons1
    End Sub

 End Module
