' Patches a loaded dataset, gsets.dc(dsn), by adding missing links and records: spouse references
' on a family, FAMC and FAMS links on a person, placeholder individuals and placeholder ref
' blocks. It also asks the user how to settle a couple whose sexes or roles clash, repeats age
' calculation until nothing changes, and finds duplicate relations to join or mark. All routines
' write straight into the shared pers, fams and refs arrays and into module counters
' (numlinksadded, indiadded, numunknownsadded, numrefs). Adding a person or ref block empties
' persids or refsids. checkduplrels rebuilds its partner list on every pass because joins change
' the family set.
Imports gedcompare_7._3.commonconstandstrucs
Imports gedcompare_7._3.gedcomset

Partial Public Class readinput
    ''' <summary>
    ''' Adds the person chosen by idnumextra as a tag-216 spouse record of family famnum, the tag
    ''' that maybegay pairs with wifeid. It returns False and changes nothing when the family's
    ''' current wife already has a FAMS (tag 144) record pointing at this family. Otherwise it
    ''' returns True. For example, if wifeid decodes to person 12 and person 12 holds "1 FAMS" with
    ''' the family id, the result is False.
    ''' </summary>
    Public Function WIFEextra(ByVal dsn As Integer, ByRef reason As String, ByRef famnum As Integer, ByRef idnumextra As String, Optional ByRef early As Boolean = False, Optional ByRef refssladd As Boolean = True, Optional ByRef docheck As Boolean = True) As Boolean
        Dim persextid As String
        Dim psnum As Integer
        Dim i, j As Integer
        j = dsn
        ' The id is read before any check so that the same value fills both the new record and, if
        ' needed, wifeid.
        persextid = gsets.dc(j).pers(idnumextra).id

        ' A wifeid that does not decode to a person number above 0 skips the check, so the record
        ' is appended.
        If Not gsets.dc(j).fams(famnum).wifeid Is Nothing Then
            psnum = gsets.dc(j).decodepersnum(gsets.dc(j).fams(famnum).wifeid)
            If psnum > 0 Then
                For i = 1 To gsets.dc(j).pers(psnum).numrecords
                    If gsets.dc(j).pers(psnum).recs(i).tag = 144 And gsets.dc(j).pers(psnum).recs(i).data = gsets.dc(j).fams(famnum).id Then
                        ' pffff.. wait.. this fam seems to exist on the other file, so..
                        ' this should not happen, normally, but bad files hapen
                        ' try next extra person
                        Return False
                    End If
                Next
            End If
        End If
        ' The new record goes into recs at the new count; recs is not resized here, so it must
        ' already have that slot.
        gsets.dc(j).fams(famnum).numrecords += 1
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).level = 1
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).tag = 216
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).data = persextid
        ' wifeid is filled only when it is Nothing or empty. An existing wife keeps her place as
        ' wifeid even though a second tag-216 record is now appended.
        If gsets.dc(j).fams(famnum).wifeid Is Nothing Then
            gsets.dc(j).fams(famnum).wifeid = persextid
        End If
        If gsets.dc(j).fams(famnum).wifeid = "" Then
            gsets.dc(j).fams(famnum).wifeid = persextid
        End If
        Return True
    End Function
    ''' <summary>
    ''' Mirror of WIFEextra for the husband side: it checks husbid, appends a tag-152 record and
    ''' fills husbid only when it is Nothing or empty. It returns False without changes if the
    ''' current husband already has a FAMS record for this family.
    ''' </summary>
    Public Function HUSBextra(ByVal dsn As Integer, ByRef reason As String, ByRef famnum As Integer, ByRef idnumextra As String, Optional ByRef early As Boolean = False, Optional ByRef refssladd As Boolean = True, Optional ByRef docheck As Boolean = True) As Boolean
        Dim persextid As String
        Dim psnum As Integer
        Dim i, j As Integer
        j = dsn
        persextid = gsets.dc(j).pers(idnumextra).id
        If Not gsets.dc(j).fams(famnum).husbid Is Nothing Then
            psnum = gsets.dc(j).decodepersnum(gsets.dc(j).fams(famnum).husbid)
            If psnum > 0 Then
                For i = 1 To gsets.dc(j).pers(psnum).numrecords
                    If gsets.dc(j).pers(psnum).recs(i).tag = 144 And gsets.dc(j).pers(psnum).recs(i).data = gsets.dc(j).fams(famnum).id Then
                        ' pffff.. wait.. this fam seems to exist on the other file, so..
                        ' this should not happen, normally, but bad files hapen
                        ' try next extra person
                        Return False
                    End If
                Next
            End If
        End If
        gsets.dc(j).fams(famnum).numrecords += 1
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).level = 1
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).tag = 152
        gsets.dc(j).fams(famnum).recs(gsets.dc(j).fams(famnum).numrecords).data = persextid
        If gsets.dc(j).fams(famnum).husbid Is Nothing Then
            gsets.dc(j).fams(famnum).husbid = persextid
        End If
        If gsets.dc(j).fams(famnum).husbid = "" Then
            gsets.dc(j).fams(famnum).husbid = persextid
        End If
        Return True
    End Function
    ''' <summary>
    ''' Appends a level-1 FAMC record to person persnum whose data is the family id idnumextra. Only
    ''' the person side is written; the family gets no matching child record here.
    ''' </summary>
    Sub famcextra(ByVal dsn As Integer, ByRef reason As String, ByRef persnum As Integer, ByRef idnumextra As String, ByRef famnum As Integer, Optional ByRef early As Boolean = False, Optional ByRef refssladd As Boolean = True, Optional ByRef docheck As Boolean = True)

        ' link to fam
        Dim persname As String
        Dim samp As Boolean
        Dim i, j As Integer
        j = dsn
        persname = gsets.dc(j).pers(persnum).name
        samp = False
        ' numlinksadded counts only FAMC links; famsextra leaves it untouched.
        numlinksadded += 1
        gsets.dc(j).pers(persnum).numrecords += 1
        gsets.dc(j).pers(persnum).recs(gsets.dc(j).pers(persnum).numrecords).level = 1
        gsets.dc(j).pers(persnum).recs(gsets.dc(j).pers(persnum).numrecords).tag = 143 ' :=  "FAMC"
        gsets.dc(j).pers(persnum).recs(gsets.dc(j).pers(persnum).numrecords).data = idnumextra.ToString
    End Sub
    ''' <summary>
    ''' Appends a level-1 FAMS record with the family id idnumextra to person persnum. Unlike
    ''' famcextra it changes no counter, and nothing is written on the family side.
    ''' </summary>
    Sub famsextra(ByVal dsn As Integer, ByRef reason As String, ByRef persnum As Integer, ByRef idnumextra As String, ByRef famnum As Integer,
                  Optional ByRef early As Boolean = False, Optional ByRef refssladd As Boolean = True, Optional ByRef docheck As Boolean = True)
        ' link to fam
        Dim persname As String
        persname = gsets.dc(dsn).pers(persnum).name
        gsets.dc(dsn).pers(persnum).numrecords += 1
        gsets.dc(dsn).pers(persnum).recs(gsets.dc(dsn).pers(persnum).numrecords).level = 1
        gsets.dc(dsn).pers(persnum).recs(gsets.dc(dsn).pers(persnum).numrecords).tag = 144 ' :=  "FAMS"
        gsets.dc(dsn).pers(persnum).recs(gsets.dc(dsn).pers(persnum).numrecords).data = idnumextra.ToString
    End Sub
    ''' <summary>
    ''' Creates a new ref block at index numrefblocks + 1 holding one record, "0 " followed by the
    ''' id, and logs the reason. The module variable numrefs is left equal to the new block count.
    ''' </summary>
    Sub refextra(ByVal dsn As Integer, ByRef reason As String, ByRef idextra As String)
        gsets.dc(dsn).numrefblocks += 1
        numunknownsadded += 1
        numrefs = gsets.dc(dsn).numrefblocks
        gsets.dc(dsn).refs(numrefs).numrecords = 1
        gsets.dc(dsn).refs(numrefs).id = idextra
        ReDim gsets.dc(dsn).refs(numrefs).recs(1)
        ' The block is addressed through its default indexer, so the record text is stored as a
        ' raw line and not as level, tag and data fields.
        gsets.dc(dsn).refs(numrefs)(1) = "0 " & idextra
        logsconsolelog("Toegevoegd refblok met id " & idextra & " wegens: " & reason)
        ' refsids is cut back to a single empty slot so that it no longer reflects the block set
        ' as it was before this one was added.
        ReDim gsets.dc(dsn).refsids(0)
    End Sub
    ''' <summary>
    ''' Appends a placeholder individual at a new last index of pers, with blank event data, an INDI
    ''' record, a NAME record and, unless the sex is "U", a SEX record. The name gets a running
    ''' number from indiadded so that each placeholder is distinct.
    ''' </summary>
    Sub indiextra(ByVal dsn As Integer, ByRef reason As String, ByRef idextra As String, Optional ByRef sexextra As String = "U", Optional ByRef naamextra As String = "", Optional ByRef early As Boolean = False)
        ' add missing individual
        Dim persextname As String
        Dim persextnum As Integer
        Dim up As String()
        Dim j As Integer
        Dim i As Integer
        j = dsn
        ' An empty name falls back to the text gedouttext(46); whatever name is used is split at
        ' its first "/" below.
        If naamextra = "" Then naamextra = gedouttext(46)
        indiadded += 1
        numunknownsadded += 1
        ' Inserts "(", gedouttext(47), the counter and ")" before the surname slashes. For "John
        ' /Doe/" with indiadded now 3 this gives "John (" + gedouttext(47) + "3)/Doe/". A name
        ' without "/" makes InStr return 0, and Left then gets -1, which raises an exception.
        up = New String() {Left(naamextra, InStr(naamextra, "/") - 1), "(", gedouttext(47), indiadded.ToString, ")", Mid(naamextra, InStr(naamextra, "/"))}
        persextname = String.Concat(up)
        ' pers grows by exactly one, so the new person's index is the new upper bound.
        ReDim Preserve gsets.dc(j).pers(gsets.dc(j).pers.GetUpperBound(0) + 1)
        persextnum = gsets.dc(j).pers.GetUpperBound(0)
        gsets.dc(j).personsadded = True
        gsets.dc(j).pers(persextnum).numrecords = 1
        gsets.dc(j).pers(persextnum).calcminage = -1
        gsets.dc(j).pers(persextnum).origid = idextra
        gsets.dc(j).pers(persextnum).id = idextra
        gsets.dc(j).pers(persextnum).sex = sexextra
        gsets.dc(j).pers(persextnum).name = persextname
        gsets.dc(j).pers(persextnum).birtdate = ""
        gsets.dc(j).pers(persextnum).cbirtdate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).abirtdate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).birtplac = ""
        gsets.dc(j).pers(persextnum).wbirtplac = "0000000"
        gsets.dc(j).pers(persextnum).abirtplac = ""
        gsets.dc(j).pers(persextnum).wabirtplac = "0000000"
        gsets.dc(j).pers(persextnum).chrdate = ""
        gsets.dc(j).pers(persextnum).cchrdate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).chrplac = ""
        gsets.dc(j).pers(persextnum).wchrplac = "0000000"
        gsets.dc(j).pers(persextnum).deatdate = ""
        gsets.dc(j).pers(persextnum).cdeatdate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).adeatdate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).deatplac = ""
        gsets.dc(j).pers(persextnum).wdeatplac = "0000000"
        gsets.dc(j).pers(persextnum).buridate = ""
        gsets.dc(j).pers(persextnum).cburidate = "12:00:00 AM"
        gsets.dc(j).pers(persextnum).buriplac = ""
        gsets.dc(j).pers(persextnum).wburiplac = "0000000"
        gsets.dc(j).pers(persextnum).anwimdex = ""
        gsets.dc(j).pers(persextnum).vnwimdex = ""
        ' recs is reset to slots 1 and 2 for the INDI and NAME records; slot 3 is added only when
        ' a sex other than "U" is given.
        ReDim gsets.dc(j).pers(persextnum).recs(2)

        With gsets.dc(j).pers(persextnum).recs(1)
            .level = 0
            .tag = 153 '= ("INDI")
            .data = idextra
        End With
        With gsets.dc(j).pers(persextnum).recs(2)
            .level = 1
            .tag = 166 '= ("NAME")
            .data = persextname
        End With
        If sexextra <> "U" Then
            ReDim Preserve gsets.dc(j).pers(persextnum).recs(3)
            With gsets.dc(j).pers(persextnum).recs(3)
                .level = 1
                .tag = 198 '= ("SEX")
                .data = sexextra
            End With
        End If
        ' persids is cut back to a single empty slot after the person is added, in the same way
        ' refextra treats refsids.
        ReDim gsets.dc(j).persids(0)
    End Sub


    ''' <summary>
    ''' Lets the user decide what to do with family i, whose members persnum and partnum clash in
    ''' sex or role. The chosen option either drops the relation, flips one or both sexes, swaps one
    ''' or both spouse tags, or removes both recorded sexes. Options 5 and any other value leave the
    ''' data unchanged.
    ''' </summary>
    Sub maybegay(ByVal dsn As Integer, ByRef i As Integer, ByRef persnum As Integer, ByRef partnum As Integer)
        Dim pers As String
        Dim convopt As Integer
        Dim qst As String
        Dim persn As String
        Dim spars(7) As String
        Dim ii, j, psnum, prtnum, iii As Integer
        Dim id As String
        pers = gsets.dc(dsn).pers(partnum).expname
        spars(1) = taalfile.getvalue("_delrel")
        spars(2) = varinlitteral(taalfile.getvalue("_wrongsex"), gsets.dc(dsn).pers(persnum).expname)
        spars(3) = varinlitteral(taalfile.getvalue("_wrongrole"), gsets.dc(dsn).pers(persnum).expname)
        spars(4) = taalfile.getvalue("_gayrel")
        spars(5) = taalfile.getvalue("_leavedata")
        spars(6) = "De Beide geslachten zijn fout (omgewisseld)"
        spars(7) = "de beide rollen zijn fout (omgewisseld)"
        qst = taalfile.getvalue("_gayquestion")
        persn = gsets.dc(dsn).pers(persnum).expname
        ' The first placeholder in the question is filled with persnum's name and the second with
        ' partnum's name.
        qst = varinlitteral(varinlitteral(qst, persn), pers)
        Call getconvprocopt(convopt, qst, spars(1), spars(2), spars(3), spars(4), spars(5), spars(6), spars(7))
        Call updatescreen()
        ' Options 6 and 7 are the two-person versions of 2 and 3, so each shares a branch with its
        ' single-person form.
        Select Case convopt
            Case 1 'drop relation
                ' After the links are dropped, "#" is appended to the id, so the family no longer
                ' carries its former id.
                Call dropfamrels(dsn, i)
                gsets.dc(dsn).fams(i).id = gsets.dc(dsn).fams(i).id & "#"

            Case 2, 6 'change sex
                persn = gsets.dc(dsn).pers(persnum).id
                id = persn
                For j = 1 To gsets.dc(dsn).pers(persnum).numrecords
                    If gsets.dc(dsn).pers(persnum).recs(j).tag = 198 Then
                        ' The opposite sex is computed from the sex field, which is still
                        ' unchanged, so every SEX record gets the new value. Any value other than
                        ' "M", including "U", becomes "M". The field itself is flipped only after
                        ' the loop for that reason.
                        gsets.dc(dsn).pers(persnum).recs(j).data = IIf(gsets.dc(dsn).pers(persnum).sex = "M", "F", "M")

                    End If
                Next j
                gsets.dc(dsn).pers(persnum).sex = IIf(gsets.dc(dsn).pers(persnum).sex = "M", "F", "M")
                If convopt = 6 Then
                    persn = gsets.dc(dsn).pers(partnum).id
                    For j = 1 To gsets.dc(dsn).pers(partnum).numrecords
                        If gsets.dc(dsn).pers(partnum).recs(j).tag = 198 Then
                            gsets.dc(dsn).pers(partnum).recs(j).data = IIf(gsets.dc(dsn).pers(partnum).sex = "M", "F", "M")

                        End If
                    Next j
                    gsets.dc(dsn).pers(partnum).sex = IIf(gsets.dc(dsn).pers(partnum).sex = "M", "F", "M")
                End If


            ' Each family record carrying the person's id switches between tag 152 (husbid) and
            ' tag 216 (wifeid), and the matching id field is set. The id field of the side being
            ' left is not cleared here.
            Case 3, 7 'change role of person
                id = gsets.dc(dsn).pers(persnum).id
                For j = 1 To gsets.dc(dsn).fams(i).numrecords
                    If gsets.dc(dsn).fams(i).recs(j).data = id Then
                        If gsets.dc(dsn).fams(i).recs(j).tag = 152 Then
                            gsets.dc(dsn).fams(i).recs(j).tag = 216
                            gsets.dc(dsn).fams(i).wifeid = id
                        ElseIf gsets.dc(dsn).fams(i).recs(j).tag = 216 Then
                            gsets.dc(dsn).fams(i).recs(j).tag = 152
                            gsets.dc(dsn).fams(i).husbid = id
                        End If
                    End If
                Next j
                If convopt = 7 Then
                    id = gsets.dc(dsn).pers(partnum).id
                    For j = 1 To gsets.dc(dsn).fams(i).numrecords
                        If gsets.dc(dsn).fams(i).recs(j).data = id Then
                            If gsets.dc(dsn).fams(i).recs(j).tag = 152 Then
                                gsets.dc(dsn).fams(i).recs(j).tag = 216
                                gsets.dc(dsn).fams(i).wifeid = id
                            ElseIf gsets.dc(dsn).fams(i).recs(j).tag = 216 Then
                                gsets.dc(dsn).fams(i).recs(j).tag = 152
                                gsets.dc(dsn).fams(i).husbid = id
                            End If
                        End If
                    Next j
                End If

            ' Keeps the relation and removes the recorded sex of both people: EVEN, TYPE and NOTE
            ' lines naming the current sex are written to records, then sex becomes Nothing and
            ' SEX (tag 198) records are removed.
            Case 4
                gsets.dc(dsn).pers(persnum).records(gsets.dc(dsn).pers(persnum).numrecords + 1) = "1 EVEN"
                gsets.dc(dsn).pers(persnum).records(gsets.dc(dsn).pers(persnum).numrecords + 1) = "2 TYPE " & taalfile.getvalue("_sex")
                If gsets.dc(dsn).pers(persnum).sex = "F" Then
                    gsets.dc(dsn).pers(persnum).records(gsets.dc(dsn).pers(persnum).numrecords + 1) = "2 NOTE " & taalfile.getvalue("_female")
                Else
                    gsets.dc(dsn).pers(persnum).records(gsets.dc(dsn).pers(persnum).numrecords + 1) = "2 NOTE " & taalfile.getvalue("_male")

                End If
                gsets.dc(dsn).pers(persnum).sex = Nothing
                For ii = 1 To gsets.dc(dsn).pers(persnum).numrecords
                    If gsets.dc(dsn).pers(persnum).recs(ii).tag = 198 Then removegedcomrec(gsets.dc(dsn).pers(persnum).recs, ii)
                Next ii

                gsets.dc(dsn).pers(partnum).records(gsets.dc(dsn).pers(partnum).numrecords + 1) = "1 EVEN"
                gsets.dc(dsn).pers(partnum).records(gsets.dc(dsn).pers(partnum).numrecords + 1) = "2 TYPE " & taalfile.getvalue("_sex")
                If gsets.dc(dsn).pers(partnum).sex = "F" Then
                    gsets.dc(dsn).pers(partnum).records(gsets.dc(dsn).pers(partnum).numrecords + 1) = "2 NOTE " & taalfile.getvalue("_female")
                Else
                    gsets.dc(dsn).pers(partnum).records(gsets.dc(dsn).pers(partnum).numrecords + 1) = "2 NOTE " & taalfile.getvalue("_male")

                End If
                gsets.dc(dsn).pers(partnum).sex = Nothing
                ' iii advances only when the record at it is kept, so after a removal the same
                ' position is examined again.
                iii = 1
                Do Until iii > gsets.dc(dsn).pers(partnum).numrecords
                    If gsets.dc(dsn).pers(partnum).recs(iii).tag = 198 Then
                        removegedcomrec(gsets.dc(dsn).pers(partnum).recs, iii)
                    Else
                        iii = iii + 1
                    End If
                Loop

        End Select
    End Sub

    ''' <summary>
    ''' Resets every person and family calcminage to -1, then repeatedly runs persage on all persons
    ''' and marrage on all relations. It stops after a pass in which neither reports a change, or
    ''' after 10 passes, whichever comes first. Progress is shown as a row of asterisks in the
    ''' status bar.
    ''' </summary>
    Public Sub calculateages(ByVal dsn As Integer)
        Dim lst As String = "******************************"
        Dim hcc As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim cc As Boolean
        Dim cc2 As Boolean
        Dim teller As Integer
        Dim uu As Double
        Dim aant As Integer
        Dim aa, bb As Integer
        logsstatusbarupd(taalfile.getvalue("_checking") & " " & gsets.dc(dsn).fsname, " ", "sort")
        ' Clearing persagebeingcalculated before the passes means no person is still marked as in
        ' progress from an earlier run.
        For aant = 1 To gsets.dc(dsn).numpersons
            gsets.dc(dsn).pers(aant).calcminage = -1
            gsets.dc(dsn).pers(aant).persagebeingcalculated = False
        Next aant
        For aant = 1 To gsets.dc(dsn).numrelations
            gsets.dc(dsn).fams(aant).calcminage = -1
        Next aant
        hcc = True
        i = 0
        teller = 0
        ' The 10-pass cap ends the loop even if the calculations keep reporting changes.
        Do While hcc And i < 10
            hcc = False
            i = i + 1
            For aant = 1 To gsets.dc(dsn).numpersons
                cc = False
                gsets.dc(dsn).persage(aant, cc)
                If cc = True Then teller = teller + 1
                If 0 = aant Or aant = 1 Then
                    If lst = Int(aant * 100 / gsets.dc(dsn).numpersons) & "%" Then
                        logsstatusbarupd(taalfile.getvalue("_checking") & " " & gsets.dc(dsn).fsname, " ", "sort " & lst)
                        teller = 0
                    End If
                End If
                If cc = True Then hcc = True
            Next aant
            teller = 0
            For aant = 1 To gsets.dc(dsn).numrelations
                cc2 = False
                ' teller counts relations whose marrage reported a change. Every 25 such changes
                ' the row grows by one asterisk, and a full row of 30 is emptied. lst starts full,
                ' so the first tick empties it and the next one shows "*".
                If teller = 25 Then
                    If Len(lst) < 30 Then
                        lst = lst & "*"
                    Else
                        lst = ""
                    End If
                    logsstatusbarupd(taalfile.getvalue("_checking") & " " & gsets.dc(dsn).fsname, " ", "sort " & lst)
                    teller = 0
                End If
                gsets.dc(dsn).marrage(aant, cc2)
                If cc2 = True Then teller = teller + 1
                If cc2 = True Then hcc = True
            Next aant
        Loop
    End Sub

    ''' <summary>
    ''' Finds relations that share a partner key and asks the user to join them; in list mode it
    ''' only marks them in maybesameas. Two families qualify when they are distinct, their start
    ''' places match by calcwimdex or either place is empty, and their start dates overlap. changed
    ''' is True when the number of relations changed.
    ''' </summary>
    Public Sub checkduplrels(ByVal dsn As Integer, ByRef changed As Boolean, Optional ByVal useshort As Boolean = False, Optional ByVal listonly As Boolean = False,
                             Optional ByVal maxchanges As Integer = 0, Optional ByVal split As Integer = 0)
        Dim bb As Integer = 0
        changed = False
        Dim aant As Integer
        Dim cnt As Integer
        Dim nk As Integer
        Dim matches() As Integer
        Dim keys() As String
        Dim values() As String
        Dim vali As Integer
        Dim valj As Integer
        Dim numvals As Integer
        Dim famnum1, famnum2 As Integer
        Dim currsp1, currsp2 As Integer
        Dim cresp1, cresp2 As Integer
        Dim dstr As String
        Dim alloc As Boolean
        Dim msg As String
        With gsets.dc(dsn)
            ' A list marks its pairs afresh: the marks of an earlier list may name families merged
            ' away since.
            If listonly Then
                For famnum1 = 1 To .numrelations : .fams(famnum1).maybesameas.reset() : Next
            End If
            aant = 0
            ' Passes repeat until one pass ends with the same relation count it started with,
            ' because a join alters the families behind the key list. In list mode nothing is
            ' joined, so a single pass runs.
            Do While aant <> gsets.dc(dsn).numrelations
                gsets.dc(dsn).buildpartssl(dsn)
                aant = gsets.dc(dsn).numrelations
                ' keys holds each duplicated partner key, and matches(nk) holds how many values
                ' share that key.
                gsets.dc(dsn).partssl.getdupkeys(keys, matches)
                For nk = 1 To keys.GetUpperBound(0)
                    If keys(nk) IsNot Nothing Then
                        ' values is sized to the match count and is used from index 1, so vali
                        ' stops one short of matches(nk) and valj runs to the end. This visits
                        ' each unordered pair once.
                        ReDim values(matches(nk))
                        gsets.dc(dsn).partssl.listofvaluesforkey(keys(nk), values)
                        numvals = matches(nk)
                        For vali = 1 To matches(nk) - 1
                            ' Entries that decode to 0 or less are skipped, as are pairs that
                            ' decode to the same family.
                            famnum1 = .decodefamsnum(values(vali))
                            If famnum1 > 0 Then
                                For valj = vali + 1 To values.GetUpperBound(0)
                                    famnum2 = .decodefamsnum(values(valj))
                                    If famnum2 > 0 Then
                                        If famnum1 <> famnum2 Then
                                            If calcwimdex(.fams(famnum1).startplac) = calcwimdex(.fams(famnum2).startplac) Or .fams(famnum2).startplac = "" Or .fams(famnum1).startplac = "" Then
                                                ' rangesoverlap also receives dstr; only its True or
                                                ' False result decides whether the pair goes on.
                                                If rangesoverlap(.fams(famnum1).startdate, .fams(famnum2).startdate, dstr) Then
                                                    If Not listonly Then
                                                        ' only alter if not in list mode
                                                        alloc = askjoin(taalfile.getvalue("_identicalpartners"), "fams", values(vali), values(valj), dsn, False, False)
                                                        If alloc Then
                                                            bb += 1
                                                            If bb Mod 50 = 0 Then dispstatus(dsn)
                                                            ' maxchanges 0 means no limit. Before exiting here
                                                            ' the changed check below is applied, so an early
                                                            ' stop still reports the joins made.
                                                            If bb >= maxchanges And maxchanges > 0 Then
                                                                If aant <> gsets.dc(dsn).numrelations Then changed = True
                                                                Exit Sub
                                                            End If
                                                        End If
                                                    Else
                                                        ' With split above 0, only pairs on opposite sides
                                                        ' of that index are marked. With split 100, families
                                                        ' 40 and 130 are marked, but 40 and 90 are not.
                                                        If split > 0 Then
                                                            If (famnum1 <= split And famnum2 > split) Or (famnum2 <= split And famnum1 > split) Then
                                                                .fams(famnum1).maybesameas.add(.fams(famnum2).id)
                                                                .fams(famnum2).maybesameas.add(.fams(famnum1).id)
                                                            End If
                                                        Else
                                                            .fams(famnum1).maybesameas.add(.fams(famnum2).id)
                                                            .fams(famnum2).maybesameas.add(.fams(famnum1).id)

                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                Next valj
                            End If
                        Next vali

                    End If
                Next nk 'key
                ' changed depends only on the relation count, so joins that leave the count the
                ' same are not reported.
                If aant <> gsets.dc(dsn).numrelations Then changed = True
            Loop
            If (menu1.activeoption = 1 And menu1.eliminate.Checked) Or (menu1.activeoption = 4 Or menu1.activeoption = 5) Then

            End If
        End With
    End Sub
End Class
