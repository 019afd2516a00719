''' <summary>
''' Merges six tab-separated tables found in the GEDCOM file's folder into the already loaded
''' dataset gsets.dc(dsn), adding families, source lines, reference blocks and citations.
''' sub_enrich_GDWIN reads the tables in a fixed order. huweltab and persotab first check or extend
''' families and persons, adrestab and documtab then append reference blocks, and paindex and
''' pdindex attach data to persons before rebuilsindices runs. paindex looks up adrestab blocks by
''' their id, so adrestab has to be read before it. Three helpers each insert one line below the
''' first record that carries a given tag code, with teksten supplying prefixes for two of them and
''' regel serving as the line buffer for every table loop.
''' </summary>
Module enrich_GDWIN
    Const modnum = 29
    ''' <summary>
    ''' Shared line buffer for all table loops. Each field read takes the text before the next tab
    ''' and then cuts the consumed part off the front of regel.
    ''' </summary>
    Dim regel As String
    ''' <summary>
    ''' Localized prefixes indexed by the teskttouse argument of insertakto and insertaknu; the
    ''' calls here use indices 5 to 11. The array is filled once, when the module initializes.
    ''' </summary>
    Dim teksten As String() = taalfile.getstringarrayvalues("teskttouse")
    ''' <summary>
    ''' Reassigned with FreeFile before each table is opened, so this initial value is never the one
    ''' used to read a table.
    ''' </summary>
    Dim filno As Integer = FreeFile()

    ''' <summary>
    ''' dsn selects the dataset in gsets.dc, and gedcomfile is used only to locate the folder
    ''' holding the tables. When a table row disagrees with the loaded persons or families, a
    ''' message box is shown and stopprog(True) is called.
    ''' </summary>
    Public Sub sub_enrich_GDWIN(ByVal dsn As Integer, ByVal gedcomfile As String)

        Dim intn, marr, pref, marb, divr, voorttot, voorttov, toevtot, toevtov, doopdtot, doopptov, doopptot, begrtot, begrdtot, begrptot, begrpl As String
        Dim persnu1, persnu2, tpref, sub_key As String
        Dim relnum, epsnum1, epsnum2, i As Integer
        Dim refnr, argiftenr1, refsnum, sccntr, apos As Integer
        Dim persnum1, fname, naam, taantekst, taantgiftepsnum, artargifte, aantargifte, bijzonderheden, numa, Etot As String
        Dim Ed, ingnr1, ingnr2, scheiddatfr, scheiddatto, nog1, nog2, geboorteinfo, ontbgegevens, titel, mtitel, deftitel, voorstzinn As String
        Dim moederid, vaderid, kindid, pind2 As String
        Dim teksta, teksth, teksti, m, note, statusdat, ynote, docnr, zz As String
        Dim nogg, naambet, nog, snogg, refdata As String
        Dim pi As Boolean
        Dim persid, pachuw, gedpersid As Object

        Const emptystring As String = "*##*"
        ' procoptsourseqnum_gdw is read once here and checked in the adrestab loop, where a value
        ' of 1 adds a sequence-number line to every address block.
        getparameter("procoptsourseqnum_gdw", procoptsourseqnum_gdw, procoptsourseqnum_gdw_question, procoptsourseqnum_gdw_options, 0, emptystring, emptystring)

        ' Folder part of the path, up to the platform's last separator: "C:\data\tree.ged" gives
        ' "C:\data" on Windows, "/data/tree.ged" gives "/data" on Linux.
        Dim testfile As String = Left(gedcomfile, gedcomfile.LastIndexOf(IO.Path.DirectorySeparatorChar))

        ' Probe pass: each of the six tables is opened and closed straight away. If any open
        ' fails, the method logs a message and returns before changing the dataset, so everything
        ' after this block can assume all six files exist.
        Try
            filno = FreeFile()
            FileOpen(filno, testfile + "\adrestab.txt", OpenMode.Input)
            FileClose(filno)
            FileOpen(filno, testfile + "\huweltab.txt", OpenMode.Input)
            FileClose(filno)
            FileOpen(filno, testfile + "\documtab.txt", OpenMode.Input)
            FileClose(filno)
            FileOpen(filno, testfile + "\persotab.txt", OpenMode.Input)
            FileClose(filno)
            FileOpen(filno, testfile + "\paindex.txt", OpenMode.Input)
            FileClose(filno)
            FileOpen(filno, testfile + "\pdindex.txt", OpenMode.Input)
            FileClose(filno)
        Catch

            logsconsolelog(taalfile.getvalue("_notdoingenrichment"), 0, Nothing, True)
            FileClose(filno)
            Exit Sub
        End Try
        filno = FreeFile()

        logsconsolelog("Start verwerking huweltab", , , True)
        FileOpen(filno, testfile + "\huweltab.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ' The first line is read and discarded as a header. The loop then reads the next line
        ' before processing it, so testing EOF before the read still lets the last data line be
        ' handled.
        regel = LineInput(filno).TrimStart(" "c)
        While EOF(filno) = False

            ' relnum still holds the family from the previous line here, so the counter lags one
            ' row behind.
            logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "huweltab.txt", "fam " + relnum.ToString + "/" + gsets.dc(dsn).numrelations.ToString)
            regel = LineInput(filno).TrimStart(" "c)
            ' Parsing pattern used throughout: Left keeps the text before the tab, and Mid
            ' continues at IndexOf + 2 because IndexOf is zero-based while Mid is one-based. For
            ' "12<tab>x", IndexOf is 2 and Mid starts at 4, giving "x". Every field read with Left
            ' must be followed by a tab.
            intn = Left(regel, regel.IndexOf(vbTab)).Trim
            ' Table numbers are zero-based and GEDCOM ids are one-based, so intn "0" becomes
            ' "@F1@". A result of 0 or less from decodefamsnum means the family is not in the
            ' loaded GEDCOM.
            relnum = gsets.dc(dsn).decodefamsnum("@F" + (Val(intn) + 1).ToString + "@")
            If relnum <= 0 Then
                ' The new family goes into the next free slot. Records 1 to 3 are reserved: the
                ' header is written now, while WIFE and HUSB are filled in below once the spouse
                ' order is settled.
                gsets.dc(dsn).numrelations += 1
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    .id = "@F" + (Val(intn) + 1).ToString + "@"
                    .origid = .id
                    logsconsolelog("Voegt relatie " + gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).id + " toe uit huweltab.")
                    gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).chilcnt = 0
                    gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).numrecords = 3
                    gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).records(1) = "0 " + gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).id + " FAM"
                End With
                relnum = gsets.dc(dsn).numrelations
                ' Field order in a huweltab row, after the family number: MARB date, place and
                ' number; MARR date, place and number; ORDI date, place, number and RELI value;
                ' divorce; bride; groom; tpref; then three note fields.
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                marr = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                pref = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                marb = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                doopdtot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                doopptot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                doopptov = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                begrdtot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                begrtot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                begrptot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                begrpl = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                divr = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                persnu2 = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                persnu1 = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                tpref = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                voorttot = Left(regel, regel.IndexOf(vbTab)).Trim
                regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                voorttov = Left(regel, regel.IndexOf(vbTab)).Trim
                ' The last field is taken as the whole remainder after the tab that follows
                ' voorttov, so it needs no trailing tab.
                toevtot = Mid(regel, regel.IndexOf(vbTab) + 2)
                '    Laatst rekening houden met juiste volgorde (1 bruidegom, 2 bruid......)
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    ' persnu1 (the groom column) becomes the husband and persnu2 (the bride
                    ' column) the wife, each shifted by one to a GEDCOM id.
                    .husbid = "@I" + (Val(persnu1) + 1).ToString + "@"
                    .wifeid = "@I" + (Val(persnu2) + 1).ToString + "@"
                End With
                ' The two are swapped only when the loaded sexes are exactly reversed (husband
                ' "F", wife "M"). Same-sex or unknown combinations keep the table's order.
                If gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).husbid)).sex = "F" And gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).wifeid)).sex = "M" Then
                    Dim zhw As String = gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).wifeid
                    gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).wifeid = gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).husbid
                    gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).husbid = zhw
                End If
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    .chilcnt = 0
                    ' Written after the possible swap, so the reserved slots 2 and 3 name the
                    ' final roles.
                    .records(2) = "1 WIFE " + .wifeid
                    logsconsolelog("Bruid = " + gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).wifeid)).name)
                    .records(3) = "1 HUSB " + .husbid
                    logsconsolelog("Bruidegom = " + gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(gsets.dc(dsn).numrelations).husbid)).name)
                End With
                relnum = gsets.dc(dsn).numrelations
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    ' Each event group line (MARB, MARR, ORDI) is added only when at least one of
                    ' its fields is non-empty, followed by DATE and PLAC sublines. The insert
                    ' helpers search the record list for a tag code and put the new line after the
                    ' first match, adding nothing when no match exists, so they are called only
                    ' after the group's lines are written.
                    If marr <> "" Or pref <> "" Or marb <> "" Then
                        .numrecords += 1
                        .records(.numrecords) = "1 MARB"
                        If marr <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 DATE " + marr
                        End If
                        If pref <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 PLAC " + pref
                        End If
                        If marb <> "" Then insertaknu(161, 9, marb, relnum, dsn)
                        ' The note fields are checked only inside their group's condition, so a
                        ' note whose group has no date, place or number adds nothing.
                        If voorttov <> "" Then insertfnot(161, voorttov, relnum, dsn)
                    End If
                    If doopdtot <> "" Or doopptot <> "" Or doopptov <> "" Then
                        .numrecords += 1
                        .records(.numrecords) = "1 MARR"
                        If doopdtot <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 DATE " + doopdtot
                        End If
                        If doopptot <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 PLAC " + doopptot
                        End If
                        If doopptov <> "" Then insertaknu(164, 10, doopptov, relnum, dsn)
                        If voorttot <> "" Then insertfnot(164, voorttot, relnum, dsn)
                    End If
                    ' The RELI value in begrpl does not open the ORDI group by itself; it is
                    ' written only when a date, place or number is also present.
                    If begrdtot <> "" Or begrtot <> "" Or begrptot <> "" Then
                        .numrecords += 1
                        .records(.numrecords) = "1 ORDI"
                        If begrdtot <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 DATE " + begrdtot
                        End If
                        If begrtot <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 PLAC " + begrtot
                        End If
                        If begrpl <> "" Then
                            .numrecords += 1
                            .records(.numrecords) = "2 RELI " + begrpl
                        End If
                        If begrptot <> "" Then insertaknu(174, 11, begrptot, relnum, dsn)
                        If toevtot <> "" Then insertfnot(174, toevtot, relnum, dsn)
                    End If
                    If divr <> "" Then
                        .numrecords += 1
                        .records(.numrecords) = "1 DIV " + divr
                    End If
                    ' FAMS links go to both spouses only in this new-family branch; families that
                    ' were already loaded keep the links they have.
                    sub_key = gsets.dc(dsn).fams(relnum).id
                    epsnum2 = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(relnum).husbid)
                    gsets.dc(dsn).pers(epsnum2).numrecords += 1
                    gsets.dc(dsn).pers(epsnum2).records(gsets.dc(dsn).pers(epsnum2).numrecords) = "1 FAMS " + sub_key
                    epsnum2 = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(relnum).wifeid)
                    gsets.dc(dsn).pers(epsnum2).numrecords += 1
                    gsets.dc(dsn).pers(epsnum2).records(gsets.dc(dsn).pers(epsnum2).numrecords) = "1 FAMS " + sub_key
                End With
            Else
                ' For a family that was already loaded, only the three source numbers are
                ' inserted. Dates, places, notes and the divorce field are parsed but not written,
                ' and the spouses are checked against the row.
                With gsets.dc(dsn).fams(relnum)
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    marr = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    pref = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    marb = Left(regel, regel.IndexOf(vbTab)).Trim
                    If marb <> "" Then insertaknu(161, 9, marb, relnum, dsn)
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    doopdtot = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    doopptot = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    doopptov = Left(regel, regel.IndexOf(vbTab)).Trim
                    If doopptov <> "" Then insertaknu(164, 10, doopptov, relnum, dsn)
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    begrdtot = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    begrtot = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    begrptot = Left(regel, regel.IndexOf(vbTab)).Trim
                    If begrptot <> "" Then insertaknu(174, 11, begrptot, relnum, dsn)
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    begrpl = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    divr = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    persnu2 = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    persnu1 = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    tpref = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    voorttot = Left(regel, regel.IndexOf(vbTab)).Trim
                    regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
                    voorttov = Left(regel, regel.IndexOf(vbTab)).Trim
                    toevtot = Mid(regel, regel.IndexOf(vbTab) + 2)
                    persid = gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.husbid)).id
                    pachuw = gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.wifeid)).id
                    ' Either spouse order is accepted, because the new-family branch may have
                    ' swapped them. For example, a bride of 3 and a groom of 7 pass as @I4@/@I8@
                    ' in either the wife/husb or husb/wife slots.
                    If Not (((persid = "@I" + (Val(persnu1) + 1).ToString + "@") And (pachuw = "@I" + (Val(persnu2) + 1).ToString + "@")) Or ((pachuw = "@I" + (Val(persnu1) + 1).ToString + "@") And (persid = "@I" + (Val(persnu2) + 1).ToString + "@"))) Then
                        ' On a mismatch, both the table ids and the loaded ids are shown before
                        ' stopprog(True) ends processing.
                        MsgBox("Mismatch huweltab.text <-------------> gedcom" + vbCr + " bruid: @I" + (Val(persnu2) + 1).ToString + "@" + vbCr + " bruidegom: " + "@I" + (Val(persnu1) + 1).ToString + "@" + vbCr + " wife: " + pachuw + vbCr + " husb: " + persid)
                        stopprog(True)
                    End If
                End With
            End If
        End While
        FileClose(filno)
        logsconsolelog("Einde verwerking huweltab", , , True)

        logsconsolelog("Start verwerking persotab", , , True)
        filno = FreeFile()
        filno = FreeFile()
        FileOpen(filno, testfile + "\persotab.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ' Header line, discarded as in huweltab.
        regel = LineInput(filno).TrimStart(" "c)
        ' persotab is read in step with pers(1..numpersons): the k-th data line is taken to
        ' describe the k-th loaded person. The identity check below stops the program when that
        ' pairing fails.
        For relnum = 1 To gsets.dc(dsn).numpersons
            logsstatusbarupd(taalfile.getvalue("doingenrichment") + " " + gsets.dc(dsn).fsname, "persotab.txt", "pers " + relnum.ToString + "/" + gsets.dc(dsn).numpersons.ToString)
            ' epsnum1 and epsnum2 hold the dataset and person index that the identity check below
            ' uses.
            epsnum1 = dsn : epsnum2 = relnum
            regel = LineInput(filno).TrimStart(" "c)
            persnum1 = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            persnu2 = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            pref = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            naam = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            fname = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            taantekst = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            taantgiftepsnum = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            artargifte = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            toevtot = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            numa = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            Etot = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ingnr2 = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            scheiddatfr = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            nog2 = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            nog1 = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            Ed = Left(regel, regel.IndexOf(vbTab)).Trim
            ' Source-number lines are inserted while the row is parsed, before the identity check.
            ' Ed, voorttot, toevtov and ingnr1 go under tag codes 103, 110, 126 and 104, with
            ' teksten prefixes 5 to 8.
            If Ed <> "" Then insertakto(103, 5, Ed, relnum, dsn)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            scheiddatto = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            voorttot = Left(regel, regel.IndexOf(vbTab)).Trim
            If voorttot <> "" Then insertakto(110, 6, voorttot, relnum, dsn)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            aantargifte = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            bijzonderheden = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            toevtov = Left(regel, regel.IndexOf(vbTab)).Trim
            If toevtov <> "" Then insertakto(126, 7, toevtov, relnum, dsn)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            geboorteinfo = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ingnr1 = Left(regel, regel.IndexOf(vbTab)).Trim
            If ingnr1 <> "" Then insertakto(104, 8, ingnr1, relnum, dsn)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ontbgegevens = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            titel = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            mtitel = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            deftitel = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            voorstzinn = Left(regel, regel.IndexOf(vbTab)).Trim

            ' The person's own id is looked up again through decodepersnum. The row matches when
            ' that id equals "@I" + (persnum1 + 1) + "@" or the plain numeric form, and when the
            ' stored name equals formatname of naam/pref/.
            gedpersid = gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(epsnum1).pers(epsnum2).id)).id
            If Not ((gedpersid = "@I" + (Val(persnum1) + 1).ToString + "@" Or gedpersid = Val(persnum1 + 1 + 1).ToString) And gsets.dc(epsnum1).pers(epsnum2).name.Trim = formatname(naam + "/" + pref + "/")) Then
                MsgBox("Mismatch persotab.text <-------------> gedcom" + vbCr + "           @I" + (Val(persnum1) + 1).ToString + "@" + "              " + gsets.dc(epsnum1).pers(epsnum2).id + vbCr + "          " + "'" + (naam + "/" + pref + "/").Trim + "'" + "            " + "'" + gsets.dc(epsnum1).pers(epsnum2).name.Trim + "'")
                stopprog(True)
            End If
            'Een "-1" geldt als een uitzondering.
            If nog2 = "-1" And Val(nog1) >= 0 Then
                gsets.dc(dsn).numrelations += 1
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    moederid = "@I" + (Val(nog1) + 1).ToString + "@"
                    kindid = "@I" + (Val(persnum1) + 1).ToString + "@"
                    ' Example: nog1 "4" and persnum1 "9" give the id "@fammoth5chil10@", with WIFE
                    ' @I5@ and CHIL @I10@.
                    pind2 = "@fammoth" + (Val(nog1) + 1).ToString + "chil" + (Val(persnum1) + 1).ToString + "@"
                    .id = pind2
                    .origid = .id
                    .husbid = ""
                    .wifeid = moederid
                    .chilcnt = 1
                    .chilid(1) = kindid
                    .numrecords = 3
                    .records(1) = "0 " + pind2 + " FAM"
                    .records(2) = "1 WIFE " + moederid
                    .records(3) = "1 CHIL " + kindid
                End With
                ' The child (the current person, pers(relnum)) gets a FAMC link, and the mother,
                ' found through decodepersnum, gets a FAMS link to the new family.
                With gsets.dc(dsn).pers(relnum)
                    .numrecords += 1
                    .records(.numrecords) = "1 FAMC " + pind2
                End With
                With gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(moederid))
                    .numrecords += 1
                    .records(.numrecords) = "1 FAMS " + pind2
                End With
            End If
            ' Mirror case for a known father and a missing mother. The id keeps the same
            ' "@fammoth" prefix. When both columns are -1, or both are non-negative, no family is
            ' created here.
            If Val(nog2) >= 0 And nog1 = "-1" Then
                gsets.dc(dsn).numrelations += 1
                With gsets.dc(dsn).fams(gsets.dc(dsn).numrelations)
                    vaderid = "@I" + (Val(nog2) + 1).ToString + "@"
                    kindid = "@I" + (Val(persnum1) + 1).ToString + "@"
                    pind2 = "@fammoth" + (Val(nog2) + 1).ToString + "chil" + (Val(persnum1) + 1).ToString + "@"
                    .id = pind2
                    .origid = .id
                    .wifeid = ""
                    .husbid = vaderid
                    .chilcnt = 1
                    .chilid(1) = kindid
                    .numrecords = 3
                    .records(1) = "0 " + pind2 + " FAM"
                    .records(2) = "1 HUSB " + vaderid
                    .records(3) = "1 CHIL " + kindid
                End With
                With gsets.dc(dsn).pers(relnum)
                    .numrecords += 1
                    .records(.numrecords) = "1 FAMC " + pind2
                End With
                With gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(vaderid))
                    .numrecords += 1
                    .records(.numrecords) = "1 FAMS " + pind2
                End With
            End If
        Next relnum
        FileClose(filno)
        logsconsolelog("Eind verwerking persotab", , , True)

        logsconsolelog("Start verwerking adrestab", , , True)
        logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "adrestab.txt", "")
        filno = FreeFile()
        FileOpen(filno, testfile + "\adrestab.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ' The header line is dropped without trimming, then the first data line is read. The loop
        ' ends at the first empty line or after the line read when EOF is reached.
        regel = LineInput(filno)
        regel = LineInput(filno).TrimStart(" "c)
        While regel <> ""
            ' Val turns a non-numeric field into 0.
            refnr = Val(Left(regel, regel.IndexOf(vbTab)).Trim)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            teksta = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            teksth = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            teksti = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            m = Left(regel, regel.IndexOf(vbTab)).Trim
            With gsets.dc(dsn)
                ' The block array grows with ReDim Preserve only when it is full, so existing
                ' blocks keep their data.
                .numrefblocks += 1
                If .refs.GetUpperBound(0) < .numrefblocks Then ReDim Preserve .refs(.numrefblocks)
                With .refs(.numrefblocks)
                    .numrecords = 1
                    ' The id carries a " RESI" suffix, while the first record's data is the bare
                    ' "@GDWIN<n>@". paindex finds this block by the full id through decoderefsnum.
                    .id = "@GDWIN" + refnr.ToString + "@ RESI"
                    .origid = .id
                    ' Block layout: a level-0 header with tag 192, an empty level-1 record with
                    ' tag 94, and level-2 records with tags 119, 112 and 181 for the non-empty
                    ' text fields.
                    .recs(.numrecords).level = 0
                    .recs(.numrecords).tag = 192
                    .recs(.numrecords).data = "@GDWIN" + refnr.ToString + "@"
                    .numrecords += 1
                    .recs(.numrecords).level = 1
                    .recs(.numrecords).tag = 94
                    .recs(.numrecords).data = ""
                    If teksta <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 2 : .recs(.numrecords).tag = 119
                        .recs(.numrecords).data = teksta
                    End If
                    If teksth <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 2 : .recs(.numrecords).tag = 112
                        .recs(.numrecords).data = teksth
                    End If
                    If teksti <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 2 : .recs(.numrecords).tag = 181
                        .recs(.numrecords).data = teksti
                    End If
                    ' m is split at each "@" into level-1 records with tag 168. "a@b@c" gives
                    ' three records "a", "b" and "c"; without "@" the whole m is one record, and a
                    ' trailing "@" leaves an empty last record.
                    If m.Trim <> "" Then
                        apos = InStr(m, "@")
                        While apos > 0
                            .numrecords += 1
                            .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 168
                            .recs(.numrecords).data = Left(m, apos - 1)
                            m = Mid(m, apos + 1)
                            apos = InStr(m, "@")
                        End While
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 168 : .recs(.numrecords).data = m
                    End If
                    If procoptsourseqnum_gdw = 1 Then
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 168
                        .recs(.numrecords).data = taalfile.getvalue("_docseqnum") + refnr.ToString
                    End If
                End With
            End With
            ' EOF is tested after the line is processed, so the final line is still added.
            If EOF(filno) = True Then Exit While
            regel = LineInput(filno).TrimStart(" "c)
        End While
        FileClose(filno)

        logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "paindex.txt", "")
        filno = FreeFile()
        logsconsolelog("Einde verwerking adrestab", , , True)

        logsconsolelog("Start verwerking paindex", , , True)
        FileOpen(filno, testfile + "\paindex.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        regel = LineInput(filno)
        regel = LineInput(filno).TrimStart(" "c)
        While regel <> ""
            ' The person column plus 1 is numeric addition in VB when a string meets a number, so
            ' "4" becomes 5 and looks up "@I5@".
            epsnum1 = gsets.dc(dsn).decodepersnum("@I" + Val(Left(regel, regel.IndexOf(vbTab)).Trim + 1).ToString + "@")
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            refsnum = Val(Left(regel, regel.IndexOf(vbTab)).Trim)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ' The third field is an adrestab number. Adding " RESI" rebuilds the id of a block
            ' created above, which is why adrestab is read before this table.
            argiftenr1 = gsets.dc(dsn).decoderefsnum("@GDWIN" + Left(regel, regel.IndexOf(vbTab)).Trim + "@ RESI")
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ' When no further tab follows, Left gets -1 and throws, so nogg becomes empty.
            ' Mid(regel, 1) then keeps the whole remainder, and that lone value ends up in
            ' naambet.
            Try
                nogg = Left(regel, regel.IndexOf(vbTab)).Trim
            Catch
                nogg = ""
            End Try
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            Try
                naambet = regel
            Catch
                naambet = ""
            End Try
            ' The person gets an empty level-1 record with tag 192. Records 2 onward of the
            ' address block are then copied one level deeper, so the block's level-1 tag-94 record
            ' becomes level 2 and its text fields level 3, while the block header is replaced by
            ' the person's own line.
            With gsets.dc(dsn).pers(epsnum1)
                .numrecords += 1 : .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 192 : .recs(.numrecords).data = ""
                For i = 2 To gsets.dc(dsn).refs(argiftenr1).numrecords
                    .numrecords += 1 : .records(.numrecords) = gsets.dc(dsn).refs(argiftenr1)(i)
                    .recs(.numrecords).level += 1
                Next
                ' Builds "FROM a TO b", "FROM a" or " TO b" (with a leading space). A part is
                ' dropped when formatdate returns blank, and the result is appended as a level-2
                ' tag-125 record after the copied lines.
                nog = ""
                If Not (nogg = "" And naambet = "") Then
                    snogg = ""
                    If nogg <> "" Then snogg = formatdate(nogg, True, "Persoon: " + .expname)
                    If snogg.Trim <> "" Then nog = "FROM " + snogg
                    snogg = ""
                    If naambet <> "" Then snogg = formatdate(naambet, True, "Persoon: " + .expname)
                    If snogg.Trim <> "" Then nog += " TO " + snogg
                End If
                If nog <> "" Then
                    .numrecords += 1 : .recs(.numrecords).level = 2 : .recs(.numrecords).tag = 125 : .recs(.numrecords).data = nog
                End If
            End With
            If EOF(filno) = True Then Exit While
            regel = LineInput(filno).TrimStart(" "c)
        End While
        FileClose(filno)
        logsconsolelog("Einde verwerking pA-index", , , True)
        logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "documtab.txt", "")
        filno = FreeFile()
        ' documtab rows become source blocks with the same header handling and stop conditions as
        ' adrestab.
        FileOpen(filno, testfile + "\documtab.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        regel = LineInput(filno)
        regel = LineInput(filno).TrimStart(" "c)
        While regel <> ""
            docnr = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            note = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            statusdat = Left(regel, regel.IndexOf(vbTab)).Trim
            ' statusdat is formatted straight away, with "In documtab.txt" passed as context. An
            ' empty result skips the date record below.
            ynote = formatdate(statusdat, True, "In documtab.txt")
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            teksta = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            teksth = Left(regel, regel.IndexOf(vbTab)).Trim
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            m = Left(regel, regel.IndexOf(vbTab)).Trim
            With gsets.dc(dsn)
                .numrefblocks += 1
                If .refs.GetUpperBound(0) < .numrefblocks Then
                    ReDim Preserve .refs(.numrefblocks)
                End If
                With .refs(.numrefblocks)
                    .numrecords = 1
                    ' Source blocks use the suffix " SOUR", but their first record's data has the
                    ' same "@GDWIN<n>@" form as the address blocks.
                    .id = "@GDWIN" + docnr.ToString + "@ SOUR"
                    .origid = .id
                    .recs(.numrecords).level = 0
                    .recs(.numrecords).tag = 201 'sour
                    .recs(.numrecords).data = "@GDWIN" + docnr.ToString + "@"
                    If note <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 155 : .recs(.numrecords).data = note
                    End If
                    If ynote <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 125 : .recs(.numrecords).data = ynote
                    End If
                    If teksta <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 211 : .recs(.numrecords).data = teksta
                    End If
                    If teksth <> "" Then
                        .numrecords += 1
                        .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 190
                        .recs(.numrecords).data = teksth
                    End If
                    ' The first "@"-separated piece becomes a level-1 record with tag 209, and
                    ' every later piece a level-2 record with tag 119 below it. "x@y@z" gives x at
                    ' level 1, then y and z at level 2; without "@" the whole m is one level-1
                    ' tag-209 record. The string zz is converted to the numeric level.
                    If m.Trim <> "" Then
                        ' refnr is reused here as the position of the next "@".
                        refnr = InStr(m, "@")
                        sccntr = 209 : zz = "1"
                        While refnr > 0
                            .numrecords += 1
                            .recs(.numrecords).level = zz : .recs(.numrecords).tag = sccntr : .recs(.numrecords).data = Left(m, refnr - 1)
                            sccntr = 119 : zz = "2"
                            m = Mid(m, refnr + 1)
                            refnr = InStr(m, "@")
                        End While
                        .numrecords += 1
                        .recs(.numrecords).level = zz : .recs(.numrecords).tag = sccntr : .recs(.numrecords).data = m
                    End If
                End With
            End With
            If EOF(filno) = True Then Exit While
            regel = LineInput(filno).TrimStart(" "c)
        End While
        FileClose(filno)
        logsconsolelog("einde verwerking documtab", , , True)
        logsconsolelog("start verwerking pdindex", , , True)
        logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "pdindex.txt", "")
        filno = FreeFile()
        FileOpen(filno, testfile + "\pdindex.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        regel = LineInput(filno)
        regel = LineInput(filno).TrimStart(" "c)
        While regel <> ""
            ' One is added to the document number here and subtracted again for the citation data:
            ' a field of "7" gives 8 and then "@GDWIN7@".
            epsnum1 = Val(Left(regel, regel.IndexOf(vbTab)).Trim) + 1
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            refnr = Val(Left(regel, regel.IndexOf(vbTab)).Trim)
            regel = Mid(regel, regel.IndexOf(vbTab) + 2).TrimStart(" "c)
            ' The third column is the zero-based person number, shifted by one the same way as in
            ' paindex.
            epsnum2 = gsets.dc(dsn).decodepersnum("@I" + Val(Left(regel, regel.IndexOf(vbTab)).Trim + 1).ToString + "@")
            With gsets.dc(dsn).pers(epsnum2)
                ' The citation only names the documtab block by its data; it is not resolved to a
                ' block index here.
                .numrecords += 1 : .recs(.numrecords).level = 1 : .recs(.numrecords).tag = 201
                .recs(.numrecords).data = "@GDWIN" + (epsnum1 - 1).ToString + "@"
                'toelichtende tekst
                If refnr = 2 Then
                    .numrecords += 1
                    .records(.numrecords) = "2 NOTE (Alleen secundaire informatie)"
                End If
                pi = False
                If gsets.dc(dsn).numrefblocks > 0 Then
                    ' numrecords + 1 - refnr points at the tag-201 citation in both flag cases:
                    ' with refnr 1 it is the last record, and with refnr 2 it is the one before
                    ' the NOTE. The last block is compared first, then the blocks are scanned from
                    ' 1 until the data matches.
                    If gsets.dc(dsn).refs(gsets.dc(dsn).numrefblocks).recs(1).data = .recs(.numrecords + 1 - refnr).data Then
                        pi = True
                    End If
                    If pi = False Then
                        refdata = .recs(.numrecords + 1 - refnr).data
                        For i = 1 To gsets.dc(dsn).numrefblocks
                            If gsets.dc(dsn).refs(i).recs(1).data = refdata Then Exit For
                        Next
                    End If
                End If

            End With
            If EOF(filno) = True Then Exit While
            regel = LineInput(filno).TrimStart(" "c)
        End While
        FileClose(filno)
        ' Runs once, after every table has appended its families, blocks and records.
        rebuilsindices(dsn)
        logsconsolelog("einde verwerking pdindex", , , True)


        logsstatusbarupd(taalfile.getvalue("_doingenrichment") + " " + gsets.dc(dsn).fsname, "persotab.txt", "")
    End Sub

    ''' <summary>
    ''' Puts a localized source-number line under the first person record with tag code tagbefore.
    ''' For example, tagbefore 103, teskttouse 5 and "A12" put a tag-201 record with data teksten(5)
    ''' + " A12" one level below the first tag-103 record. When no record has that tag, nothing
    ''' changes.
    ''' </summary>
    Public Sub insertakto(ByVal tagbefore As Integer, ByVal teskttouse As Integer, ByVal aktenummer As String, ByVal personsequencenumber As Integer, ByVal dsn As Integer)

        With gsets.dc(dsn).pers(personsequencenumber)
            For m As Integer = 1 To .numrecords
                If .recs(m).tag = tagbefore Then
                    ' The new record is written into slot m + 1 after insertgedcomrec is called
                    ' for it. Exit For stops the scan right after, so the shifted records are not
                    ' visited and later matches get no line.
                    insertgedcomrec(.recs, m + 1)
                    .recs(m + 1).level = .recs(m).level + 1
                    .recs(m + 1).tag = 201
                    .recs(m + 1).data = teksten(teskttouse) + " " + aktenummer
                    Exit For
                End If
            Next m
        End With
    End Sub

    ''' <summary>
    ''' Same insertion as insertakto, but into the records of family relatienum. Only the first
    ''' record with tag code tagbefore gets the tag-201 line built from teksten(teskttouse) and
    ''' aktenummer.
    ''' </summary>
    Public Sub insertaknu(ByVal tagbefore As Integer, ByVal teskttouse As Integer, ByVal aktenummer As String, ByVal relatienum As Integer, ByVal dsn As Integer)

        With gsets.dc(dsn).fams(relatienum)
            For f As Integer = 1 To .numrecords
                If .recs(f).tag = tagbefore Then
                    insertgedcomrec(.recs, f + 1)
                    .recs(f + 1).level = .recs(f).level + 1
                    .recs(f + 1).tag = 201
                    .recs(f + 1).data = teksten(teskttouse) + " " + aktenummer
                    Exit For
                End If
            Next f
        End With
    End Sub

    ''' <summary>
    ''' Unlike the other two helpers, teskttouse here is the note text itself rather than an index
    ''' into teksten. It is inserted as a tag-168 record one level below the first record with tag
    ''' code tagbefore.
    ''' </summary>
    Public Sub insertfnot(ByVal tagbefore As Integer, ByVal teskttouse As String, ByVal relatienum As Integer, ByVal dsn As Integer)

        With gsets.dc(dsn).fams(relatienum)
            For f As Integer = 1 To .numrecords
                If .recs(f).tag = tagbefore Then
                    insertgedcomrec(.recs, f + 1)
                    .recs(f + 1).level = .recs(f).level + 1
                    .recs(f + 1).tag = 168
                    .recs(f + 1).data = teskttouse
                    Exit For
                End If
            Next f
        End With
    End Sub

End Module
