' Loads one GEDCOM file into the data set selected by commondsn, then checks and repairs it.
' proces_gedcom_in runs a prescan to size the person, family and reference arrays, converts the
' file to a temporary copy when its dialect or encoding needs it, reads the header, asks the
' per-file options and hands level-0 records to the add routines. It then analyses the records,
' removes duplicate ids, resolves references and, depending on the active menu option, runs
' postread and execeerderekeuzes. All three methods work on the same gsets.dc entry and on shared
' globals such as numpers, numfams and numrefs.
Option Strict Off
Option Explicit On
Partial Public Class readinput


    Public Sub proces_gedcom_in()

        Dim herhaal As Boolean
        Dim herhaal2 As Boolean
        Dim bestand As String
        Dim eoffound As Boolean
        Dim foutje As Boolean
        Dim count, prtvar, processed, tel As Integer
        ' Only dsn values 1 and 2 pick a filename; for any other value bestand stays empty.
        dsn = commondsn


        If dsn = 1 Then
            bestand = filename1
            gsets.dc(dsn).filename = filename1
        ElseIf dsn = 2 Then
            bestand = filename2
            gsets.dc(dsn).filename = filename2
        End If

        numpers = 0
        numlinksadded = 0
        numunknownsadded = 0
        gedouttext = taalfile.getstringarrayvalues("_gedouttext")

        eoffound = True

        Dim nt As String

        If bestand <> "" Then
            gsets.dc(dsn).filename = bestand
        Else
            If dsn = 1 Then
                gsets.dc(dsn).filename = filename1
            End If
            If dsn = 2 Then
                gsets.dc(dsn).filename = filename2
            End If
        End If


        gsets.dc(dsn).dsn = dsn

        logsconsolelog(taalfile.getvalue("_startreading") + gsets.dc(dsn).filename, fnumlog)
        logsstatusbarupd(taalfile.getvalue("_startprescan") + " " + gsets.dc(dsn).fsname)
        ' After the prescan, numpers, numfams and numrefs hold the record totals, which give the
        ' progress denominator and the array sizes below.
        perfprescan(dsn)
        count = numpers + numfams + numrefs

        ' ReDim x(n) gives indexes 0 to n and the loops below use 1 to n, so slot 0 stays unused.
        ' The counters are then zeroed so they can act as running counts in the read loop, where
        ' they drive the progress figure.
        ReDim gsets.dc(dsn).pers(numpers)
        ReDim gsets.dc(dsn).fams(numfams)
        ReDim gsets.dc(dsn).refs(numrefs)

        numpers = 0
        numfams = 0
        numrefs = 0
        numphot = 0


        channeldsn = FreeFile()

        If gsets.dc(dsn).encode <> "ANSI" Then
            logsstatusbarupd(taalfile.getvalue("_changeencoding"))
        End If

        ' The HAZA dialect wins over the encoding. Every branch except plain ANSI first calls a
        ' converter and then opens the file named as the input plus "hulp". The dialect and
        ' encoding tested here are the values set before the header is read.
        If gsets.dc(dsn).dialect.ToUpper.StartsWith("HAZA") Then

            convhaza(dsn, gsets.dc(dsn).filename)
            FileOpen(channeldsn, gsets.dc(dsn).filename & "hulp", OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
        ElseIf gsets.dc(dsn).encode IsNot Nothing Then
            Select Case gsets.dc(dsn).encode.ToUpper
                Case "ANSI"
                    FileOpen(channeldsn, gsets.dc(dsn).filename, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
                Case "ANSEL"
                    convansel(dsn, gsets.dc(dsn).filename)
                    FileOpen(channeldsn, gsets.dc(dsn).filename & "hulp", OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
                Case Else
                    convrest(dsn, gsets.dc(dsn).filename)
                    FileOpen(channeldsn, gsets.dc(dsn).filename & "hulp", OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
            End Select
        Else
            convrest(dsn, gsets.dc(dsn).filename)
            FileOpen(channeldsn, gsets.dc(dsn).filename & "hulp", OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
        End If

        pastheader = False
        ' If the first line is not "0 HEAD", regel keeps it and the record loop below starts from
        ' that line.
        regel = readinputline(dsn, channeldsn)
        If Left(regel.Trim, 6) = "0 HEAD" Then
            regel = readinputline(dsn, channeldsn)

            ' The header ends at the first "0 @" record, the end-of-file marker or the trailer.
            Do Until Left(regel.Trim, 3) = "0 @" Or regel = "EOF REACHED" Or regel = "0 TRLR"

                ' readftwschema returns the next line itself, so Continue skips the read at the
                ' bottom of the loop.
                If Left(regel, 9) = "1 _SCHEMA" And (gsets.dc(dsn).destination = "FTW" Or gsets.dc(dsn).dialect = "FTW") Then
                    regel = readftwschema(dsn)
                    Continue Do
                End If
                ' Mid$(regel, 8) takes the text after the seven-character prefix, so "1 CHAR
                ' ANSEL" gives "ANSEL".
                If Left(regel, 6) = "1 CHAR" Then
                    gsets.dc(dsn).encode = Mid$(regel, 8)
                End If
                If Left(regel, 6) = "1 SOUR" Then
                    gsets.dc(dsn).dialect = Mid$(regel, 8)
                End If
                If Left(regel, 6) = "1 DEST" Then
                    gsets.dc(dsn).destination = Mid$(regel, 8)
                End If
                regel = readinputline(dsn, channeldsn)
            Loop
            ' When SOUR is missing or is GEDCOMPARE, a usable DEST becomes the dialect. For
            ' example, an empty dialect with DEST "FTW" yields "FTW".
            If gsets.dc(dsn).dialect = "" Or gsets.dc(dsn).dialect.ToUpper = "GEDCOMPARE" Then
                If Not gsets.dc(dsn).destination = "" And Not gsets.dc(dsn).destination.ToUpper = "GEDCOMPARE" Then
                    gsets.dc(dsn).dialect = gsets.dc(dsn).destination
                End If
            End If


        End If


        'ophalen van partijen

        Dim incr As Integer
        incr = 0
        pastheader = True
        'check for commonsource
        getparameter("procopt_commonsource", procopt_commonsource, procopt_commonsource_question, procopt_commonsource_options, 1, gsets.dc(dsn).filename, "*##*")

        updatescreen()

        If procopt_commonsource > 1 Then
            ' InputBox returns an empty string when cancelled, so a cancel or an empty answer
            ' resets the option to 1 and no shared record is added.
            procopt_commonsource_text = InputBox(taalfile.getvalue("_identifier"))
        End If
        If procopt_commonsource_text = "" Then
            procopt_commonsource = 1
        End If
        If procopt_commonsource > 1 Then
            ' Values 2 and 3 add a NOTE and 4 or more add a SOUR, with an id built from the clock;
            ' at 14:05:09 the id is "commonnote140509".
            TimeStr = Format(Now(), "HHmmss")
            If procopt_commonsource < 4 Then
                addref(dsn, "NOTE", "commonnote" & TimeStr, procopt_commonsource_text)
            Else
                addref(dsn, "SOUR", "commonnote" & TimeStr, procopt_commonsource_text)
            End If
        End If
        updatescreen()

        getparameter("concnoblank", concnoblank, concnoblank_question, concnoblank_options, 1, gsets.dc(dsn).filename, "*##*")

        updatescreen()

        getparameter("procopt_hiddenrefs", procopt_hiddenrefs, procopt_hiddenrefs_question, procopt_hiddenrefs_options, 2, gsets.dc(dsn).filename, "*##*")


        updatescreen()

        logsconsolelog("Dialect van bestand " + gsets.dc(dsn).filename + " is " + gsets.dc(dsn).dialect, cDeclares.fnumlog)
        ' Only the HAZA variants and MELVILIN change any setting here.
        Select Case gsets.dc(dsn).dialect.ToUpper
            Case "HAZADATA", "HAZA-DATA", "HAZA-21", "HAZA"
                opts_hazadata_in(1)
            Case "FTW", "GD-WIN", "GDWIN"
                'geen opties

            Case "MELVILIN"
                multimedtooutput = True
            Case "PRO-GEN", "PROGEN", "SDL", "STAMBOOM DE LUXE", "REUNION", "General", "undefined"
                'geen opties
        End Select


        ' Lines not at level 0 are read past in the Else branch. A level-0 line is not read past
        ' here, so the add routines must leave regel on a later line, or the loop would not
        ' advance.
        Do Until regel = "EOF REACHED" Or regel.Trim = "0 TRLR"
            If Left(regel, 1) = "0" Then
                ' Progress is logged when processed Mod 150 equals 1, that is at 1, 151, 301 and
                ' so on. With 151 processed out of 600, prtvar becomes 25.
                processed = numpers + numfams + numrefs - 1
                prtvar = 100 * processed / count
                tel = processed Mod 150
                If tel = 1 Then

                    logsstatusbarupd(taalfile.getvalue("_reading") + " " + gsets.dc(dsn).fsname + " Af: " + prtvar.ToString + "%   Nu bij regel:   " + regel.Trim)
                End If
                ' The record type is taken from the last four characters of the trimmed line. The
                ' leading space in " FAM" means "0 @F1@ FAM" matches, and anything that is neither
                ' INDI nor FAM goes to addref.
                nt = Right(regel.Trim, 4)
                Select Case nt
                    Case "INDI"

                        addperson(dsn, Nothing, regel)
                    Case " FAM"

                        addfam(dsn, , regel)

                    Case Else
                        addref(dsn, , regel)

                End Select

            Else
                regel = readinputline(dsn, channeldsn)
            End If
        Loop

        logsstatusbarupd("Klaar met inlezen van de gegevens. Voert nu enkele controles uit")
        ' Each person and family read in is unfiltered and analysed once before duplicate checks
        ' run.
        For incr = 1 To gsets.dc(dsn).numpersons
            gsets.dc(dsn).pers(incr).filtered = False

            gsets.dc(dsn).pers(incr).analyse(dsn)
        Next

        For incr = 1 To gsets.dc(dsn).numrelations

            gsets.dc(dsn).fams(incr).filtered = False
            gsets.dc(dsn).fams(incr).analyse(dsn)
        Next
        ' Enrichment runs only for the GDWIN dialect and only when procopt_enrich is set.
        If gsets.dc(dsn).dialect.ToUpper = "GDWIN" Or gsets.dc(dsn).dialect.ToUpper = "GD-WIN" Then
            If procopt_enrich Then
                sub_enrich_GDWIN(dsn, gsets.dc(dsn).filename)
            End If
        End If


        FileClose(channeldsn)
        IO.File.Delete("dum###dumchannel###")
        logsstatusbarupd(taalfile.getvalue("_checking"), " ", taalfile.getvalue("_dubids"))

        count = gsets.dc(dsn).numpersons + gsets.dc(dsn).numrelations

        processed = 0

        logsconsoleblock = True
        dispstatus(dsn)
        Dim tm As Integer
        ' The merge option is saved and restored around the duplicate and reference steps, so
        ' changes those calls make to it do not last.
        tm = procopt_automatic_merge

        gsets.dc(dsn).dubfamsid()
        gsets.dc(dsn).dubpersid()
        dubrefsid(dsn)

        Call fread.resolverefsfase1(dsn, herhaal2)
        ' Stored manual choices are replayed only when a choices file name is set.
        If filenamekeuzes <> "" Then
            fread.execeerderekeuzes(dsn)
        End If

        procopt_automatic_merge = tm

        logsconsoleblock = False
        ' The channel was already closed above; a second close is attempted with any error
        ' ignored.
        Try
            FileClose(channeldsn)
        Catch
        End Try

        Try
            ' Removes the converted "hulp" copy; errors are ignored.
            IO.File.Delete(gsets.dc(dsn).filename & "hulp")
        Catch
        End Try

        ' Option 1 runs the extra pass only when eliminate is checked, while options 4 and 5
        ' always run it, replaying choices a second time if they were replayed above.
        Select Case menu1.activeoption
            Case 1
                '2de bestand inlezen na een read
                If menu1.eliminate.Checked Then
                    Call resolverefsfase1(dsn, herhaal)
                    Call fread.postread()
                    fread.execeerderekeuzes(dsn)
                End If
            Case 4, 5
                Call resolverefsfase1(dsn, herhaal)
                Call fread.postread()
                fread.execeerderekeuzes(dsn)

        End Select

        Dim teller As Integer

        ' The analysis loops run up to the array bounds, which postread trims to the record
        ' counts.
        loopcheck(dsn, foutje)


        logsstatusbarupd("Analyseert de persoonsgegevens")
        For teller = 1 To gsets.dc(dsn).pers.GetUpperBound(0)
            gsets.dc(dsn).pers(teller).analyse(dsn)
        Next
        logsstatusbarupd("Analyseert de relatiegegevens")
        For teller = 1 To gsets.dc(dsn).fams.GetUpperBound(0)
            gsets.dc(dsn).fams(teller).analyse(dsn)
        Next

        logsstatusbarupd(taalfile.getvalue("_wait for input"))

    End Sub
    ''' <summary>
    ''' Replays rows of the manual-choice table in order through dochangeall; an empty table returns
    ''' at once.
    ''' </summary>
    Public Sub execeerderekeuzes(ByVal dsn As Integer)
        Dim nregels As Integer
        Dim teller As Integer
        If dups2.Dataset21.handmatige_keuzes.Rows.Count = 0 Then Exit Sub
        nregels = dups2.Dataset21.handmatige_keuzes.Rows.Count
        Dim row As DataRow
        For teller = 1 To nregels
            row = dups2.Dataset21.handmatige_keuzes.Rows(teller - 1)

            Dim a As Integer
            ' Null cells are set to "" so that the late-bound ToLower and the string building
            ' below work on strings.
            For a = 1 To row.ItemArray.Length
                If row(a - 1) Is DBNull.Value Then
                    row.BeginEdit()
                    row(a - 1) = ""
                    row.EndEdit()
                End If
            Next
            dataset11.AcceptChanges()
            ' Only rows whose "gebruik bij inlezen" column equals "ja", ignoring case, are
            ' applied; each is logged to both the log and the report before the change.
            If row("gebruik bij inlezen").tolower = "ja" Then
                logsstatusbarupd("verwerkt keuzesbestand, regel " & teller.ToString & " van " & nregels.ToString)

                Dim ms As Object

                ms = "verwerkt keuzesbestand, regel " + teller.ToString + " van " + nregels.ToString + vbCrLf + "tag = " + row("tag") + vbCrLf + "gedcom waarde 1 = '" + row("value1") + "' met actie: " + row("actie1") + vbCrLf + "gedcom waarde 2 = '" + row("value2") + "' met actie: " + row("actie2") + vbCrLf + "eigeninvoer = '" + row("eigen invoer") + "' met actie: " + row("actie3")
                logsconsolelog(ms, cDeclares.fnumlog, , False)
                logsconsolelog(ms, cDeclares.fnumrep, , False)

                dochangeall(dsn, row("tag"), row("value1"), row("value2"), row("eigen invoer"), row("actie1"), row("actie2"), row("actie3"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs postread unless skipchecks is set.
    ''' </summary>
    Public Sub postread_stub()
        If Not skipchecks Then

            Call postread()
        End If
    End Sub
    ''' <summary>
    ''' Tidies the data set chosen by commondsn after reading: schema rewrite for FTW, loop and
    ''' pointer checks, family and parent checks, index rebuild, optional hidden-reference search
    ''' and array trimming. Any exception is logged and stops the program.
    ''' </summary>
    Public Sub postread()

        Dim interimresult As Boolean
        Dim dsnv As Integer


        dsnv = commondsn
        interimresult = True

        Dim loopdetected As Boolean = False
        Try

            Dim incr As Integer

            '''''''''''''''''''''''''''''' FTW-conversie to goede schema '''''''''''''''''''''''''''''''''''
            If gsets.dc(dsnv).dialect = "FTW" Then
                For incr = 1 To gsets.dc(dsnv).numpersons
                    gsets.dc(dsnv).pers(incr).recs = ftwresolveschema(dsnv, gsets.dc(dsnv).pers(incr).recs)
                Next
                For incr = 1 To gsets.dc(dsnv).numrelations
                    gsets.dc(dsnv).fams(incr).recs = ftwresolveschema(dsnv, gsets.dc(dsnv).fams(incr).recs)
                Next

                For incr = 1 To gsets.dc(dsnv).numrefblocks
                    gsets.dc(dsnv).refs(incr).recs = ftwresolveschema(dsnv, gsets.dc(dsnv).refs(incr).recs)
                Next incr


            End If
            loopcheck(dsnv, interimresult)

            logsstatusbarupd(taalfile.getvalue("_checkingpointers"), " ", " ")


            Call resolverefsfase1(dsnv, interimresult)

            logsstatusbarupd("Controleert gezinsamenstelling")

            checkduphw(dsnv, interimresult)

            logsstatusbarupd("Zoekt naar teveel ouders voor een persoon")
            multipleparents(dsnv, interimresult, False)

            ' A stop request ends the method here, skipping every later step.
            If stopproces Then Exit Sub

            Dim foutje As Boolean

            Call fread.resolverefsfase1(dsnv, foutje)

            ' After rebuilding indices and ids, the global counters are synced with the data set's
            ' counts.
            rebuilsindices(dsnv)
            gsets.dc(dsnv).resetid()
            numfams = gsets.dc(dsnv).numrelations
            numrefs = gsets.dc(dsnv).numrefblocks
            numpers = gsets.dc(dsnv).numpersons
            ' checkduphw sets the flag when it reports another case, so the loop repeats until a
            ' pass reports none.
            interimresult = True
            While interimresult
                interimresult = False
                checkduphw(dsnv, interimresult)
            End While

            logsstatusbarupd(taalfile.getvalue("_Analysing") + " " + gsets.dc(dsnv).filename, " ", " ")


            ' The hidden-reference search runs only when the option equals 2, the default passed
            ' to getparameter during reading.
            If procopt_hiddenrefs = 2 Then
                logsstatusbarupd(taalfile.getvalue("_Zoektverborgenverwijzingenin") & " " & gsets.dc(dsnv).filename)

                hiddenrefs(dsnv)
            End If
            ' The refnfrom and refnto maps are cleared after the search.
            gsets.dc(dsnv).refnfrom = Nothing
            gsets.dc(dsnv).refnto = Nothing

            logsstatusbarupd(taalfile.getvalue("_herstellenpointers") + " " + gsets.dc(dsnv).filename)

            gsets.dc(dsnv).removeblanks()

            ' After removeblanks, ReDim Preserve shrinks each array to its count, keeping slots 0
            ' to n.
            ReDim Preserve gsets.dc(dsnv).fams(gsets.dc(dsnv).numrelations)
            ReDim Preserve gsets.dc(dsnv).pers(gsets.dc(dsnv).numpersons)
            ReDim Preserve gsets.dc(dsnv).refs(gsets.dc(dsnv).numrefblocks)

            logsconsolelog(gsets.dc(dsnv).filename + " " + taalfile.getvalue("_finalcontent"), 0)
            logsconsolelog(gsets.dc(dsnv).filename + " " + taalfile.getvalue("_numrefs") + " " + (gsets.dc(dsnv).numrefblocks).ToString, cDeclares.fnumlog)
            logsconsolelog(gsets.dc(dsnv).filename + " " + taalfile.getvalue("_numfams") + " " + (gsets.dc(dsnv).numrelations).ToString, cDeclares.fnumlog)
            logsconsolelog(gsets.dc(dsnv).filename + " " + taalfile.getvalue("_numpers") + " " + (gsets.dc(dsnv).numpersons).ToString, cDeclares.fnumlog)

            logsconsolelog(gsets.dc(dsnv).filename + " " + taalfile.getvalue("_readdond"), cDeclares.fnumlog)
            logsstatusbarupd("")
        Catch ex As Exception
            ' Logs the message, stack trace and any inner exception, then calls stopprog(True)
            ' instead of continuing.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" + vbCrLf + ex.Message + ex.StackTrace, cDeclares.fnumlog, , True, True)
            If ex.InnerException IsNot Nothing Then
                logsconsolelog(ex.InnerException.ToString + vbCrLf + Environment.StackTrace, cDeclares.fnumlog, , True, True)
            End If
            stopprog(True)

        End Try

    End Sub

End Class
