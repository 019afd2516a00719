' Merges person records that share a GEDCOM id, runs analysis over all persons and relations,
' renders report items as nested HTML lists and tables, and writes association and witness lines
' to the GEDCOM output. The nested persrecords structure also spreads a "filtered" mark from one
' person outward through linked families, reaching the data through gsets.dc(dsn). Shared state
' includes pers, fams, numpersons, numrelations, the persids/pnummers pair, the output file number
' fnumgedout and the partssl list. Each set of filter flags works as a visited mark, so the
' recursive spread stops at people it has already reached.
Partial Public Structure gedcomset
    Public Sub dubpersid()
        Dim td, dt As Integer
        Dim pn1, pn2 As Integer
        ' The caller's automatic-merge option is saved here and forced to 4 while duplicates are
        ' merged, then put back at the end of the sub.
        Dim knipper As Integer = cDeclares.procopt_automatic_merge
        cDeclares.procopt_automatic_merge = 4
        Dim doorgaan As Boolean

        doorgaan = True
        While doorgaan
            dispstatus(dsn)
            doorgaan = False
            ' persids is emptied before the decodepersnum call, so the comparisons below only see
            ' entries placed there after this point.
            ReDim persids(0)
            If numpersons = 0 Then
                logsconsolelog("Het bestand " & filename & " bevat geen gegevens van personen en kan daarom niet worden verwerkt. Het programma wordt afgebroken en u zult (eventueel vanuit de laatste veiligstelling) opnieuw moeten beginnen.", fnumlog, Nothing, True, True)
            End If
            decodepersnum(pers(1).id, True)
            ' The code uses position td in persids and pnummers as a pair: persids(td) is the id
            ' compared and pnummers(td) is the index into pers. Example: if positions 3, 4 and 5
            ' hold the same id, td=3 merges 4 and 5 into the person at pnummers(3) and marks both,
            ' so td=4 and td=5 then do nothing.
            For td = 1 To numpersons - 1
                pn1 = pnummers(td)
                ' An id ending in "#" was already merged into an earlier person, so it can neither
                ' absorb nor be absorbed again.
                If Not pers(pn1).id.EndsWith("#") Then

                    For dt = td + 1 To numpersons
                        ' The scan stops at the first differing id, which only finds every copy if
                        ' equal ids sit next to each other in persids.
                        If persids(dt) <> persids(td) Then Exit For
                        pn2 = pnummers(dt)
                        If Not pers(pn2).id.EndsWith("#") Then
                            logsconsolelog("Het volgende gedcom-id komt meer dan eens voor: " & pers(pn1).id, fnumlog, Nothing, True, False)
                            ' Every record of the duplicate is appended to the first person, with
                            ' 0 as the second argument to recsadd. The duplicate is then tagged
                            ' with "#" and kept in pers rather than deleted here.
                            For recsnum As Short = 1 To pers(pn2).numrecords
                                pers(pn1).recsadd(pers(pn2).recs(recsnum), 0)
                            Next

                            ' Both persons may have carried the same records, so the merged list
                            ' is passed to verwijderdubbelerecords straight after the copy.
                            verwijderdubbelerecords(pers(pn1).recs)

                            'de volgende persoon overslaan
                            pers(pn2).id &= "#"
                        End If
                    Next

                End If
            Next
        End While

        ' removeblanks runs after all merging and before the merge option is restored, so it still
        ' sees option value 4.
        removeblanks()

        ' persids is only needed during the merge, so it is cut back to one slot once the work is
        ' done.
        ReDim persids(0)
        cDeclares.procopt_automatic_merge = knipper

    End Sub
    ''' <summary>
    ''' Rebuilds partssl from scratch on each call, pairing each relation's non-empty value at index
    ''' dsn with that relation's id.
    ''' </summary>
    Public Sub buildpartssl(ByVal dsn)
        Dim td, sortval As Integer

        sortval = 0
        partssl = New mysssl

        ' Relations are visited from the highest number down, so the highest-numbered relation is
        ' added to partssl first.
        For td = Me.numrelations To 1 Step -1
            ' Relations with an empty value at dsn are left out of the list.
            If Me.fams(td)(dsn) <> "" Then
                partssl.add(Me.fams(td)(dsn), Me.fams(td).id)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends the entries of item.data (from index 1) to addtotext, using item.level to open and
    ''' close nested "&lt;ul&gt;" lists. Example, levels 1,2,2,1: the output is entry1, "&lt;ul
    ''' compact&gt;&lt;LI&gt;", entry2, "&lt;li&gt;", entry3, "&lt;/ul&gt;&lt;br /&gt;&lt;br /&gt;",
    ''' entry4.
    ''' </summary>
    Public Shared Sub printitemhtmllong(ByRef addtotext As String, ByVal item As reportitems)
        ' Index 0 of data is not used, so an upper bound of 0 means there is nothing to print.
        If item.data.GetUpperBound(0) = 0 Then Exit Sub
        For ti As Integer = 1 To item.data.GetUpperBound(0)
            addtotext &= item.data(ti)

            ' Each entry is compared with the next one's level. The entry at or past the last
            ' index of level instead goes to the Else branch, which closes any lists still open.
            If ti < item.level.GetUpperBound(0) Then
                If item.level(ti) < item.level(ti + 1) Then
                    ' When the next entry is deeper, exactly one list is opened, however large the
                    ' jump in level.
                    addtotext &= "<ul compact><LI>"
                ElseIf item.level(ti) > item.level(ti + 1) Then
                    ' When the next entry is shallower, one "</ul>" is written for each level of
                    ' the drop. For example, going from 3 to 1 closes two lists.
                    For hti As Integer = 1 To item.level(ti) - item.level(ti + 1)
                        addtotext &= "</ul>"
                    Next
                    If item.level(ti + 1) > 1 Then
                        addtotext &= "<li>"
                    Else
                        addtotext &= "<br /><br />"
                    End If
                ElseIf item.level(ti + 1) > 1 Then
                    ' A next entry at the same nested level only gets a new list item if its text
                    ' is not blank.
                    If item.data(ti + 1).Trim <> "" Then
                        addtotext &= "<li>"
                    End If
                Else
                    ' Two top-level entries in a row are separated by a double line break instead
                    ' of list markup.
                    addtotext &= "<br /><br />"
                End If
            Else
                ' At the last entry, level - 1 lists are closed. This assumes level 1 is the
                ' outermost level, where no list is open.
                If item.level(ti) > 1 Then
                    For hti As Integer = 1 To item.level(ti) - 1
                        addtotext &= "</ul>"
                    Next
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs analyse(dsn) on every person first and then on every relation, each in index order.
    ''' </summary>
    Public Sub analyse()
        Dim td As Integer
        For td = 1 To numpersons
            pers(td).analyse(dsn)
        Next
        For td = 1 To numrelations
            fams(td).analyse(dsn)
        Next
    End Sub
    ''' <summary>
    ''' Builds an HTML table with one row per entry of items1 (from index 1). Each row's first cell
    ''' holds the entry's type and the remaining cells hold the matching entry of items1, items2 and
    ''' items3. The optional arrays are read with the same row index, so they must be at least as
    ''' long as items1.
    ''' </summary>
    Public Shared Function writeitemtablehtmllong(ByVal items1() As reportitems, Optional ByVal items2() As reportitems = Nothing, Optional ByVal items3() As reportitems = Nothing) As String
        Dim lijnen, kolommen As Integer

        ' The column count follows which optional arrays were given. The 90% left beside the 10%
        ' type cell is split evenly: 90%, 45% or 30% per column.
        kolommen = 1
        If Not items2 Is Nothing Then kolommen = 2
        If Not items3 Is Nothing Then kolommen = 3

        ' The function's own name serves as the buffer, and it is passed ByRef to
        ' printitemhtmllong so each item's HTML is appended to it in place.
        writeitemtablehtmllong = "<table width=""100%"">"
        For lijnen = 1 To items1.GetUpperBound(0)
            writeitemtablehtmllong &= "<tr valign=""top"" ><td width=""10%"">" & items1(lijnen).type & "</td>"
            Select Case kolommen
                Case 1
                    ' Items with no data entries get class "noframe" so the stylesheet can draw
                    ' empty cells differently.
                    writeitemtablehtmllong &= "<td width=""90%""" & IIf(items1(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"
                    printitemhtmllong(writeitemtablehtmllong, items1(lijnen))

                    writeitemtablehtmllong &= "</td>"

                Case 2
                    writeitemtablehtmllong &= "<td width=""45%""" & IIf(items1(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"

                    printitemhtmllong(writeitemtablehtmllong, items1(lijnen))

                    writeitemtablehtmllong &= "</td>"
                    writeitemtablehtmllong &= "<td width=""45%""" & IIf(items2(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"

                    printitemhtmllong(writeitemtablehtmllong, items2(lijnen))

                    writeitemtablehtmllong &= "</td>"

                Case 3
                    writeitemtablehtmllong &= "<td width=""30%""" & IIf(items1(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"

                    printitemhtmllong(writeitemtablehtmllong, items1(lijnen))

                    writeitemtablehtmllong &= "</td>"
                    writeitemtablehtmllong &= "<td width=""30%""" & IIf(items2(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"

                    printitemhtmllong(writeitemtablehtmllong, items2(lijnen))

                    writeitemtablehtmllong &= "</td>"
                    writeitemtablehtmllong &= "<td width=""30%""" & IIf(items3(lijnen).data.GetUpperBound(0) = 0, " class=""noframe""", " ") & ">"

                    printitemhtmllong(writeitemtablehtmllong, items3(lijnen))
                    writeitemtablehtmllong &= "</td>"
            End Select
            writeitemtablehtmllong &= "</tr>"
        Next
        writeitemtablehtmllong &= "</table> "

    End Function

    ''' <summary>
    ''' Writes association rows for person or family number num to the GEDCOM output file. In the
    ''' rows, "." marks an empty field, indivan is the person the link starts from, indinaar is the
    ''' person it points to, and famnaar is the family it points to. Rows whose ids do not decode to
    ''' a number above 0 are skipped.
    ''' </summary>
    Public Sub printasso(ByVal type As String, ByVal num As Integer)
        ' All ids written out are converted with the common output dataset number, not with this
        ' set's dsn.
        Dim dsnwrite As Short = commondsntowrite
        Dim assorows() As DataRow
        Dim idstr As String
        Dim omschrijving As String

        Select Case type
            Case "indi"
                If pers(num).filtered Then Exit Sub
                ' For melvilin, links are written only as ASSO lines from the indivan side, and the
                ' "fam" case writes nothing. Other dialects get EVEN or NOTE text from both sides
                ' instead.
                Select Case dialect_out.ToLower
                    Case "melvilin"
                        ' Only rows starting from this person are written here; rows pointing at
                        ' this person are not read in this dialect.
                        assorows = assoget("indivan", pers(num).id)
                        If assorows.Length <> 0 Then
                            For Each assorow As DataRow In assorows
                                ' A row is used only if its target person decodes, and its family
                                ' field is either empty or also decodes.
                                If decodepersnum(assorow("indinaar"), False) > 0 AndAlso (assorow("famnaar") = "." Or decodefamsnum(assorow("famnaar"), False) > 0) Then
                                    If assorow("famnaar") <> "." Then
                                        If Not pers(decodepersnum(assorow("indinaar"), False)).filtered Then
                                            If assorow("famnaar") <> "." AndAlso Not fams(decodefamsnum(assorow("famnaar"), False)).filtered Then
                                                PrintLine(fnumgedout, "1 ASSO " & famsnumtoidstring(decodefamsnum(assorow("famnaar"), False), dsnwrite))
                                                If Not assorow("quay") = "." Then
                                                    PrintLine(fnumgedout, "2 QUAY " + assorow("QUAY"))
                                                End If
                                                PrintLine(fnumgedout, "2 TYPE FAM")
                                                PrintLine(fnumgedout, "2 RELA " + assorow("rela"))
                                                idstr = persnumtoidstring(decodepersnum(assorow("indinaar"), False), dsnwrite)
                                                ' Mid drops the first and last character of the id
                                                ' string, so an id returned as "@I12@" is written as
                                                ' "I12" in the note.
                                                idstr = Mid(idstr, 2, idstr.Length - 2)
                                                PrintLine(fnumgedout, "3 NOTE INDI " & idstr)
                                            End If
                                        End If
                                    Else
                                        ' A person-only link writes ASSO to that person with TYPE
                                        ' INDI, and no filtered check is made on the target here.
                                        PrintLine(fnumgedout, "1 ASSO " & persnumtoidstring(decodepersnum(assorow("indinaar"), False), dsnwrite))
                                        If Not assorow("quay") = "." Then
                                            PrintLine(fnumgedout, "2 QUAY " + assorow("QUAY"))
                                        End If
                                        PrintLine(fnumgedout, "2 TYPE INDI")
                                        PrintLine(fnumgedout, "2 RELA " + assorow("rela"))
                                    End If
                                End If
                            Next
                        End If
                    ' Other dialects turn known relation kinds into EVEN records with Dutch
                    ' descriptions, written from both the witness side and the subject side.
                    Case Else
                        assorows = assoget("indivan", pers(num).id)
                        If assorows.Length <> 0 Then
                            For Each assorow As DataRow In assorows
                                If decodepersnum(assorow("indinaar"), False) > 0 AndAlso (assorow("famnaar") = "." Or decodefamsnum(assorow("famnaar"), False) > 0) Then
                                    omschrijving = ""
                                    ' A row with no family describes a person event, such as a
                                    ' birth or death registration, baptism or burial. A row with a
                                    ' family describes a civil, religious or registered union, or
                                    ' a burial.
                                    Select Case assorow("famnaar")
                                        Case "."
                                            If Not pers(decodepersnum(assorow("indinaar"), False)).filtered Then
                                                Select Case assorow("rela")
                                                    Case "birth registration"
                                                        omschrijving = "aangifte geboorte"
                                                    Case "baptize"
                                                        omschrijving = "doop"
                                                    Case "death registration"
                                                        omschrijving = "aangifte overlijden"
                                                    Case "burial"
                                                        omschrijving = "begrafenis"
                                                End Select
                                            End If
                                        Case Else
                                            If Not fams(decodefamsnum(assorow("famnaar"), False)).filtered Then
                                                Select Case assorow("rela")
                                                    Case "civil"
                                                        omschrijving = "burgerlijk huwelijk"
                                                    Case "religious"
                                                        omschrijving = "kerkelijk huwelijk"
                                                    Case "registered"
                                                        omschrijving = "aanvang geregistreerd partnerschap"
                                                    Case "burial"
                                                        omschrijving = "begrafenis"
                                                End Select
                                            End If
                                    End Select
                                    ' Unknown rela values, and targets that are filtered out,
                                    ' leave omschrijving empty, so nothing is written for that
                                    ' row.
                                    If omschrijving <> "" Then
                                        PrintLine(fnumgedout, "1 EVEN")
                                        PrintLine(fnumgedout, "2 TYPE Getuige bij")
                                        If assorow("famnaar") = "." Then
                                            PrintLine(fnumgedout, "2 NOTE " & omschrijving & " van " & pers(decodepersnum(assorow("indinaar"), False)).expname(False))
                                        Else
                                            PrintLine(fnumgedout, "2 NOTE " & omschrijving & " van " & fams(decodefamsnum(assorow("famnaar"), False)).expid(dsnwrite))
                                        End If
                                        If Not assorow("quay") = "." Then
                                            ' The quay value is passed through as text inside a
                                            ' CONC line. The text states a scale of 0 to 3 but
                                            ' does not check the value against it.
                                            PrintLine(fnumgedout, "2 CONC met een zekerheid van " + assorow("quay") + " op een schaal van 0 tot 3.")
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' Rows that point at this person are written from the subject's side,
                        ' naming the witness (indivan), who must decode and must not be filtered.
                        assorows = assoget("indinaar", pers(num).id)
                        If assorows.Length <> 0 Then
                            For Each assorow As DataRow In assorows
                                ' The family field is checked for validity but not used further.
                                ' Only person-event rela values map to a description, so
                                ' family-kind rows produce no output here.
                                If decodepersnum(assorow("indivan"), False) > 0 AndAlso (assorow("famnaar") = "." Or decodefamsnum(assorow("famnaar"), False) > 0) AndAlso Not pers(decodepersnum(assorow("indivan"), False)).filtered Then
                                    omschrijving = ""
                                    Select Case assorow("rela")
                                        Case "birth registration"
                                            omschrijving = "aangifte geboorte"
                                        Case "baptize"
                                            omschrijving = "doop"
                                        Case "death registration"
                                            omschrijving = "aangifte overlijden"
                                        Case "burial"
                                            omschrijving = "begrafenis"
                                    End Select
                                    If omschrijving <> "" Then
                                        PrintLine(fnumgedout, "1 EVEN")
                                        PrintLine(fnumgedout, "2 TYPE Aanw. getuige")
                                        PrintLine(fnumgedout, "2 NOTE " & omschrijving & ":  " & pers(decodepersnum(assorow("indivan"), False)).expname(False))
                                        If Not assorow("quay") = "." Then
                                            PrintLine(fnumgedout, "2 CONC met een zekerheid van " + assorow("quay") + " op een schaal van 0 tot 3.")
                                        End If
                                    End If
                                End If
                            Next
                        End If
                End Select
            ' For melvilin, family records get nothing, because that dialect writes links only
            ' from the person side.
            Case "fam"
                If dialect_out.ToLower <> "melvilin" Then
                    assorows = assoget("famnaar", fams(num).id)
                    If assorows.Length <> 0 Then
                        For Each assorow As DataRow In assorows
                            ' Both persons in the row must decode, and the witness (indivan) must
                            ' not be filtered. A "burial" rela has no mapping here, so it is only
                            ' reported on the person side.
                            If decodepersnum(assorow("indinaar"), False) > 0 AndAlso decodepersnum(assorow("indivan"), False) > 0 AndAlso Not pers(decodepersnum(assorow("indivan"), False)).filtered Then
                                omschrijving = ""
                                Select Case assorow("rela")
                                    Case "civil"
                                        omschrijving = "burgerlijk huwelijk"
                                    Case "religious"
                                        omschrijving = "kerkelijk huwelijk"
                                    Case "registered"
                                        omschrijving = "aanvang geregistreerd partnerschap"
                                End Select
                                If omschrijving <> "" Then
                                    ' A family witness is written as a plain level-1 NOTE rather
                                    ' than an EVEN record, with the certainty as a level-2 CONC
                                    ' under it.
                                    PrintLine(fnumgedout, "1 NOTE ALs getuige bij " & omschrijving & " was aanwezig " & pers(decodepersnum(assorow("indivan"), False)).expname(False))
                                    If Not assorow("quay") = "." Then
                                        PrintLine(fnumgedout, "2 CONC met een zekerheid van " + assorow("quay") + " op een schaal van 0 tot 3.")
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
        End Select
    End Sub

    Partial Public Structure persrecords
        'bestmatchid en _value zijn uitsluitend bedoeld om tijdelijke gegevens in op te slaan
        Public bestmatchid As String 'wordt gebruikt bij het opsporen van dubbele personen
        Public bestmatchvalue As Integer 'wordt gebruikt bij het opsporen van dubbele personen

        'De volgende variabelen worden gebruikt bij relatie-rapporten
        Public fatherid, motherid As String
        Public needscanningforredundancy As Boolean

        Public hasfamc As Boolean
        Public hasfams As Boolean

        Public rin As String
        Public refn As String
        Public rfn As String

        ''' <summary>
        ''' In dubpersid, a "#" added to the end of this id marks a duplicate whose records were
        ''' merged into another person.
        ''' </summary>
        Public id As String
        Public output_seq_num As Integer
        ''' <summary>
        ''' Set by addtosplit. printasso skips any person with this flag set.
        ''' </summary>
        Public filtered As Boolean
        Public resolved As Boolean
        Public name As String
        Public nick As String
        Public sex As String
        Public birtdate As String
        Public birtplac As String
        Public chrdate As String
        Public chrplac As String
        Public deatdate As String
        Public deatplac As String
        Public buridate As String
        Public buriplac As String
        Public isdead As Boolean
        Public persagebeingcalculated As Boolean
        Public notsameas As commonconstandstrucs.stringarray
        Public maybesameas As commonconstandstrucs.stringarray
        Public origid As String
        Public abirtdate As String
        Public adeatdate As String
        Public adeatplac As String
        Public cbirtdate As Date
        Public cdeatdate As Date
        Public cabirtdate As Date
        Public cadeatdate As Date
        Public cchrdate As Date
        Public cburidate As Date
        Public vnwimdex As String
        Public anwimdex As String
        Public abirtplac As String
        Public wabirtplac As String
        Public wadeatplac As String
        Public wbirtplac, wburiplac, wchrplac As String
        Public recs() As gedcomrec
        Public calcminage As Integer
        Public wdeatplac As String
        Public marrdates() As Integer
        'vlaggen
        Public mustselself As Boolean
        Public mustsel As Boolean
        Public mustselng As Boolean
        Public mustselvg As Boolean
        ''' <summary>
        ''' vgfiltered and ngfiltered are set on entry to filtervg and filterng, so each direction
        ''' of the spread runs at most once for each person.
        ''' </summary>
        Public vgfiltered As Boolean
        Public ngfiltered As Boolean
        Public orgdsn As Integer

        ''' <summary>
        ''' Marks this person filtered, spreads the mark in the vg and/or ng direction when asked
        ''' and not already done, and then calls addparentsandchildern(dsn).
        ''' </summary>
        Public Sub addtosplit(ByVal vg As Boolean, ByVal ng As Boolean, ByVal dsn As Integer)
            filtered = True

            If Not vgfiltered Then
                If vg Then filtervg(dsn, True)
            End If
            If Not ngfiltered Then
                If ng Then filterng(dsn, True)
            End If
            addparentsandchildern(dsn)


        End Sub

        ''' <summary>
        ''' For each tag 143 record of this person, marks the linked family filtered. It then calls
        ''' addtosplit on that family's members found in tag 152 and tag 216 records, passing
        ''' higherlevels as vg and False as ng, so the spread keeps going in this direction only.
        ''' </summary>
        Public Sub filtervg(ByVal dsn As Integer, Optional ByVal higherlevels As Boolean = True)
            Dim td, ts, dz As Integer

            If vgfiltered Then Exit Sub
            ' The flag is set before recursing, because the people reached may lead back to this
            ' person, and the check above then ends that call at once.
            vgfiltered = True

            For td = 1 To Me.numrecords
                If Me.recs(td).tag = 143 Then
                    ts = gsets.dc(dsn).decodefamsnum(Me.recs(td).data, False)
                    '7.4.6 bugfix
                    If ts > 0 Then
                        ' A family number of 0 or less means the id did not decode, so nothing is
                        ' marked for that record.
                        gsets.dc(dsn).fams(ts).filtered = True
                        For dz = 1 To gsets.dc(dsn).fams(ts).numrecords
                            ' Each member id is decoded twice, once for the check and once for the
                            ' index. Members whose id does not decode are passed over.
                            If gsets.dc(dsn).fams(ts).recs(dz).tag = 152 AndAlso gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False) > 0 Then
                                gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False)).addtosplit(higherlevels, False, dsn)
                            End If
                            If gsets.dc(dsn).fams(ts).recs(dz).tag = 216 AndAlso gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False) > 0 Then
                                gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False)).addtosplit(higherlevels, False, dsn)
                            End If
                        Next
                    End If
                End If
            Next

            vgfiltered = higherlevels Or vgfiltered
        End Sub
        ''' <summary>
        ''' The ng counterpart of filtervg: it follows this person's tag 144 records to their
        ''' families, marks each one filtered, and calls addtosplit(False, True) on the members
        ''' listed in tag 109 records.
        ''' </summary>
        Public Sub filterng(ByVal dsn As Integer, Optional ByVal lowerlevels As Boolean = True)
            Dim td, ts, dz As Integer

            If ngfiltered Then Exit Sub
            ngfiltered = True

            For td = 1 To Me.numrecords
                If Me.recs(td).tag = 144 Then
                    ts = gsets.dc(dsn).decodefamsnum(Me.recs(td).data, False)
                    If ts > 0 Then
                        gsets.dc(dsn).fams(ts).filtered = True
                        For dz = 1 To gsets.dc(dsn).fams(ts).numrecords
                            ' Only tag 109 members are followed, and they are given ng=True and
                            ' vg=False, so this branch never turns back into the vg direction.
                            If gsets.dc(dsn).fams(ts).recs(dz).tag = 109 AndAlso gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False) > 0 Then
                                gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(ts).recs(dz).data, False)).addtosplit(False, True, dsn)
                            End If
                        Next
                    End If
                End If
            Next

            ngfiltered = lowerlevels Or ngfiltered
        End Sub


    End Structure

End Structure
