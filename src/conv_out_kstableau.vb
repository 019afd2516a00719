' Rewrites a list of GEDCOM lines, held as level/tag/data records, into a second list.
' conversion_out_kstableau walks the input once, builds each line's tag path from its ancestors,
' and dispatches on that path to a handler that copies, retags, reshapes or holds back the line.
' Every handler gets the input index i and output index j ByRef; it may consume several input
' lines or emit several output lines, leaving i on the last line it consumed and j on the next
' free slot. Notes for birth-side events, death-side events and the family are buffered in
' module-level arrays. They are written only when the record closes: proc_inidend closes an
' individual and proc_endfam a family, each run when the next HEAD, INDI, FAM or SUBM line arrives
' and once after the loop. Those closers clear most of the shared state, so handlers must run in
' input order within a single call.
Imports gedcompare_7._3.cDeclares
Imports gedcompare_7._3.commonconstandstrucs
Module conv_out_kstableau

    Private optset_out As Integer
    Private actiondone As Boolean
    ''' <summary>
    ''' Data-set index passed in by the caller; it selects gsets.dc(dsn) when persons and partner
    ''' names are looked up for note labels.
    ''' </summary>
    Private dsn As Integer
    ''' <summary>
    ''' Side result of procdate: empty when the date was left unchanged, otherwise the text
    ''' explaining the rewrite. Each caller reads it straight after the call, before another
    ''' procdate call overwrites it.
    ''' </summary>
    Private datanotetext As String
    ''' <summary>
    ''' Cross-reference of the current individual, taken as the text between the first two @ signs
    ''' of its level-0 data; it is passed to famspartnername for FAMS notes.
    ''' </summary>
    Private indiid As String
    Private famid As String
    ''' <summary>
    ''' Birth-side notes buffered for the current individual use indices 1 to numbirtnotes, so the
    ''' count is also the last used index and index 0 stays empty. The birth, christening and
    ''' baptism handlers fill them, and proc_inidend writes and clears them.
    ''' </summary>
    Private numbirtnotes As Integer = 0
    Private birtnotes(250) As gedcomrec
    ''' <summary>
    ''' Count of family notes in famnotes, using the same 1-based scheme. The MARL/MARB, divorce,
    ''' marriage-date, family-note and spouse/child note handlers add to it; proc_endfam writes the
    ''' notes and resets it.
    ''' </summary>
    Private numfamnotes As Integer = 0
    ''' <summary>
    ''' Count of death-side notes in deatnotes, filled by the death, burial and cremation handlers
    ''' and flushed by proc_inidend.
    ''' </summary>
    Private numdeatnotes As Integer = 0
    Private famnotes(250) As gedcomrec
    Private deatnotes(250) As gedcomrec
    ''' <summary>
    ''' Whether an INDI or FAM record is open and waiting for its closer. At most one is true at a
    ''' time, because each level-0 case sets one flag and clears the other.
    ''' </summary>
    Private isindi As Boolean = False
    Private isfam As Boolean = False
    ''' <summary>
    ''' Set when the family has a MARR line, whether copied or made from ORDI. proc_endfam uses it
    ''' to choose between creating a marriage event and completing the existing one.
    ''' </summary>
    Private marfound As Boolean = False
    ''' <summary>
    ''' Marriage type after mapping, from FAM TYPE or FAM MARR TYPE; an empty value means none was
    ''' given.
    ''' </summary>
    Private marrtype As String = ""
    ''' <summary>
    ''' Whether the individual already has a BIRT or DEAT line, so proc_inidend either creates the
    ''' event or inserts the buffered notes under the existing one.
    ''' </summary>
    Private birtfound As Boolean = False
    Private deatfound As Boolean = False
    ''' <summary>
    ''' Zero when unset; otherwise minus the output index of the family's first MARR line. A MARR
    ''' TYPE line resets it to zero, so a negative value at family end means a TYPE line still has
    ''' to be inserted after that MARR.
    ''' </summary>
    Private typset As Integer = 0
    ''' <summary>
    ''' Containers for source lines and source references; they appear only as parameter types of
    ''' proc_inidend, and every call here passes Nothing for them.
    ''' </summary>
    Private Structure sourrecs
        Dim numrecords As Integer
        Dim records() As String
    End Structure
    Public Structure sourrefrecs
        Dim linkto As String
        Dim sourrec As gedcomrec
    End Structure

    ''' <summary>
    ''' Fills recsout from recsin. Both arrays are 1-based; recsout is sized to 1000 slots and
    ''' trimmed to the written count at the end. recsin must start with a level-0 line. fsname is
    ''' only handed to proc_alia. Any exception is logged with its full text and stops the program
    ''' through subs_misc.stopprog.
    ''' </summary>
    Public Sub conversion_out_kstableau(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef seqnum As Integer, ByVal dsnin As Integer)
        Dim lev, i, j As Integer

        Try
            dsn = dsnin
            ' Tag name and accumulated path per level, for levels 0 to 9. Paths join ancestor tag
            ' names with spaces: INDI at level 0, BIRT at 1 and DATE at 2 give "INDI BIRT DATE".
            Dim tagnames(9) As String
            Dim tagpaths(9) As String
            ReDim recsout(1000)

            ' Each slot starts with empty data rather than Nothing, so handlers can concatenate
            ' and search output data without null checks.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next

            ' With no input the trim at the end is skipped, so recsout keeps its 1000 empty slots.
            If recsin Is Nothing Then Exit Sub

            ' The first line must open a record; otherwise the general error message from taalfile
            ' is shown with that line's level, tag and data, and the program stops.
            If recsin(1).level <> 0 Then
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & recsin(1).level.ToString & " " & Mid([Enum].GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                subs_misc.stopprog(True)
            End If

            ' i reads recsin and j is the next free slot in recsout; both start at 1 because index
            ' 0 is not used.
            i = 1
            j = 1
            isfam = False
            isindi = False
            marfound = False
            birtfound = False
            deatfound = False

            Do While i <= recsin.GetUpperBound(0)
                ' Turning Nothing into an empty string lets every handler apply string functions
                ' to data.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                lev = recsin(i).level
                If lev = 0 Then
                    ' Enum names carry a one-character prefix before the GEDCOM tag, which
                    ' Mid(..., 2) strips: gedtags.TBIRT gives BIRT. The comparisons with texts
                    ' such as "1 MARR" below rely on this.
                    tagnames(0) = Mid([Enum].GetName(GetType(gedtags), recsin(i).tag), 2)
                    tagpaths(0) = tagnames(0)
                Else
                    tagnames(lev) = Mid([Enum].GetName(GetType(gedtags), recsin(i).tag), 2)
                    ' A deeper line overwrites only its own level's slot and builds on its
                    ' parent's path. Slots for deeper levels keep values from earlier lines but
                    ' are not read for this line.
                    tagpaths(lev) = tagpaths(lev - 1) & " " & tagnames(lev)
                End If

                actiondone = False

                ' Dispatch uses the full upper-cased path, so the same tag is treated differently
                ' depending on where it sits. Paths not listed go to recnochange, the shared
                ' default.
                Select Case tagpaths(lev).ToUpper
                    ' An ORDI line becomes a MARR event with TYPE Religious and counts as a
                    ' marriage for proc_endfam. typset records this MARR's position only if no
                    ' earlier one was recorded.
                    Case "FAM ORDI"
                        marfound = True
                        If typset = 0 Then typset = -j
                        recsout(j).level = 1
                        recsout(j).tag = gedtags.TMARR
                        recsout(j + 1).level = 2
                        recsout(j + 1).tag = gedtags.TTYPE
                        recsout(j + 1).data = "Religious"
                        j += 2
                    Case "FAM"
                        ' A new family first closes any individual or family still open, so the
                        ' buffered notes land in the record they belong to.
                        If isindi Then proc_inidend(i, j, recsin, recsout, 0, indiid, Nothing, Nothing)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = True
                        isindi = False
                        ' Text between the first two @ signs: data "@F3@" gives "F3@" after the
                        ' Mid and then "F3" after the Left.
                        famid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        famid = Left(famid, InStr(famid, "@") - 1)
                        recnochange(i, j, recsin, recsout)
                    Case "FAM CHIL NOTE"
                        proc_famchilnote(i, j, recsin, recsout)
                    Case "FAM DIV DATE"
                        proc_divdate(i, j, recsin, recsout)
                    Case "FAM DIV NOTE"
                        proc_divnote(i, j, recsin, recsout)
                    Case "FAM DIV PLAC"
                        proc_divplac(i, j, recsin, recsout)
                    Case "FAM HUSB NOTE"
                        proc_famhusbnote(i, j, recsin, recsout)
                    ' MARB and MARL both go through proc_fammarl_ald, which consumes the whole
                    ' event subtree; the Boolean argument says which of the two it is.
                    Case "FAM MARB"
                        proc_fammarb_ald(i, j, recsin, recsout)
                    Case "FAM MARL"
                        proc_fammarl_ald(i, j, recsin, recsout, False)
                    Case "FAM MARR"
                        ' An existing MARR is copied and its position remembered; if no MARR TYPE
                        ' follows it, proc_endfam later inserts a TYPE line after it.
                        marfound = True
                        If typset = 0 Then typset = -j
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR TYPE"
                        proc_fammarrtype(i, j, recsin, recsout)
                    Case "FAM MARR DATE"
                        proc_marrdate(i, j, recsin, recsout)
                    ' A note on the family itself and a note on its marriage share one buffer and
                    ' are written under the marriage when the family closes.
                    Case "FAM MARR NOTE", "FAM NOTE"
                        proc_famnote(i, j, recsin, recsout)
                    ' FAM TYPE writes nothing itself; it only sets marrtype for proc_endfam.
                    Case "FAM TYPE"
                        proc_famtype(i, j, recsin, recsout)
                    Case "FAM WIFE NOTE"
                        proc_famwifenote(i, j, recsin, recsout)
                    Case "HEAD"
                        ' HEAD also closes any open record, so notes buffered before it are
                        ' written before the header line.
                        If isindi Then proc_inidend(i, j, recsin, recsout, 0, indiid, Nothing, Nothing)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    Case "INDI"
                        If isindi Then proc_inidend(i, j, recsin, recsout, 0, indiid, Nothing, Nothing)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = True
                        indiid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        indiid = Left(indiid, InStr(indiid, "@") - 1)
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ADOP TYPE"
                        proc_indiadoptype(i, j, recsin, recsout)
                    Case "INDI ADOP"
                        proc_indiadop(i, j, recsin, recsout)
                    Case "INDI ADOP DATE"
                        proc_indiadopdate(i, j, recsin, recsout)
                    Case "INDI ADOP PLAC"
                        proc_indiadopplac(i, j, recsin, recsout)
                    Case "INDI ALIA"
                        proc_alia(fsname, i, j, recsin, recsout)
                    Case "INDI BIRT"
                        ' This flag lets proc_inidend put buffered birth notes under this BIRT
                        ' instead of creating a new one.
                        birtfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT DATE"
                        proc_birtdate(i, j, recsin, recsout)
                    Case "INDI BIRT NOTE"
                        proc_birtnote(i, j, recsin, recsout)
                    Case "INDI BIRT TIME"
                        ' Birth and death times are both kept, retagged by proc_time.
                        proc_time(i, j, recsin, recsout)
                    Case "INDI BURI DATE"
                        proc_buridate(i, j, recsin, recsout)
                    Case "INDI BURI NOTE"
                        proc_burinote(i, j, recsin, recsout)
                    Case "INDI BURI TYPE"
                        proc_buritype(i, j, recsin, recsout)
                    Case "INDI CHR"
                        proc_chr(i, j, recsin, recsout)
                    ' Christening and baptism dates and notes share handlers, so their
                    ' explanations and notes join the birth-side buffer.
                    Case "INDI CHR DATE", "INDI BAPM DATE"
                        proc_chrdate(i, j, recsin, recsout)
                    Case "INDI CHR NOTE", "INDI BAPM NOTE"
                        proc_chrnote(i, j, recsin, recsout)
                    Case "INDI CREM DATE"
                        proc_cremdate(i, j, recsin, recsout)
                    Case "INDI CREM NOTE"
                        proc_cremnote(i, j, recsin, recsout)
                    Case "INDI DEAT"
                        deatfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT DATE"
                        proc_deatdate(i, j, recsin, recsout)
                    Case "INDI DEAT NOTE"
                        proc_deatnote(i, j, recsin, recsout)
                    Case "INDI DEAT TIME"
                        proc_time(i, j, recsin, recsout)
                    Case "INDI DEAT TYPE"
                        ' A death TYPE is passed through as a line, whereas a burial TYPE is
                        ' turned into a death-side note.
                        recnochange(i, j, recsin, recsout)
                    Case "INDI FAMC NOTE", "INDI FAMC PEDI"
                        ' FAMC notes and pedigree lines are lifted to notes directly on the
                        ' individual.
                        proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case "INDI FAMS NOTE"
                        proc_indifamsnote(i, j, recsin, recsout)
                    Case "INDI NAME"
                        procindiname(i, j, recsin, recsout)
                    Case "INDI OCCU"
                        proc_Occu(i, j, recsin, recsout)
                    Case "INDI OCCU DATE"
                        proc_occudate(i, j, recsin, recsout)
                    Case "INDI OCCU NOTE"
                        proc_occuNote(i, j, recsin, recsout)
                    Case "INDI TITL"
                        proc_indititl(i, j, recsin, recsout)
                    Case "SUBM"
                        ' SUBM closes any open record before it is passed on.
                        If isindi Then proc_inidend(i, j, recsin, recsout, 0, indiid, Nothing, Nothing)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    ' A level-0 SOUR line itself is not written; its sub-lines have paths
                    ' beginning with "SOUR " and reach Case Else.
                    Case "SOUR"
                    Case "TRLR"
                        recnochange(i, j, recsin, recsout)
                    Case "INDI ASSO", "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", "FAM HUSB _QUAY", "FAM WIFE _QUAY", "FAM CHIL _QUAY"
                        ' These paths are handed to conv_in_melvilin.procmelvilinspecials together
                        ' with the path text, so that routine can tell which one it received; i
                        ' and j are shared ByRef as with the local handlers.
                        conv_in_melvilin.procmelvilinspecials(i, j, recsin, recsout, tagpaths(lev))
                    Case Else
                        recnochange(i, j, recsin, recsout)
                End Select

                ' Moves past the last line the handler consumed. Handlers that read ahead step
                ' back one line when they meet a line they do not own, so that line is dispatched
                ' here next.
                i += 1
            Loop

            ' The last individual or family has no following level-0 line to close it, so it is
            ' closed here.
            If isindi Then proc_inidend(i, j, recsin, recsout, 0, indiid, Nothing, Nothing)
            If isfam Then proc_endfam(i, j, recsin, recsout)

            ' j is one past the last written record, so the new upper bound equals the number of
            ' written records.
            ReDim Preserve recsout(j - 1)

        Catch ex As Exception
            ' Any failure in the conversion is written to the console log, followed by the full
            ' exception text, and then ends the program.
            logging.logsconsolelog("Een fout weerhoudt het systeemervan verder te gaan, gebruik de gegevens op het volgende scherm om de fout te melden", fnumlog, Nothing, True, True)
            logging.logsconsolelog(ex.ToString, fnumlog, Nothing, True, True)
            subs_misc.stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the alias as a level-1 ALIA line with the same data. fsname is not read, and any
    ''' sub-lines are left for the main loop.
    ''' </summary>
    Private Sub proc_alia(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = 1
        recsout(j).tag = gedtags.TALIA
        recsout(j).data = recsin(i).data
        j += 1
    End Sub

    ''' <summary>
    ''' Maps the family type onto a marriage type by its first six upper-cased characters: "Living
    ''' together" gives "LIVING" and so "Partners"; "Non-marital" or "Extramarital" give "UNKNOWN".
    ''' "EXTRA" has five characters, so it matches only data that is exactly that word, in any case.
    ''' Nothing is written here.
    ''' </summary>
    Private Sub proc_famtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        marrtype = recsin(i).data

        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select
    End Sub

    ''' <summary>
    ''' Closes the current family. It makes sure a marriage event exists and carries a TYPE, writes
    ''' the buffered family notes under it, and clears the family state. When procopt_completefams
    ''' is 2, it also fills a missing date or place on the family's marriage events. Each insert
    ''' shifts later output down, so j grows by the number of lines inserted.
    ''' </summary>
    Private Sub proc_endfam(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Dim testlevel As Byte
        Dim j2 As Integer

        ' No MARR or ORDI was seen. Whether a marriage event is created depends on the FAM TYPE
        ' value and, when none was given, on nomarroutprocopt_ald.
        If (marfound = False) Then


            Select Case marrtype

                Case ""
                    ' Option 1 creates a MARR with TYPE Unknown only when there are notes to
                    ' carry. Option 2 always creates a Civil one and option 3 always an Unknown
                    ' one. Option 4 creates nothing, and the buffered notes are then discarded
                    ' when the count is cleared below.
                    Select Case nomarroutprocopt_ald
                        Case 1
                            If numfamnotes <= 0 Then Exit Select
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = gedtags.TTYPE
                            recsout(j + 1).data = "Unknown"
                            j += 2

                            For no = 1 To numfamnotes
                                recsout(j) = famnotes(no)
                                j += 1
                            Next
                        Case 2
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = gedtags.TTYPE
                            recsout(j + 1).data = "Civil"
                            j += 2

                            If numfamnotes <= 0 Then Exit Select

                            For no = 1 To numfamnotes
                                recsout(j) = famnotes(no)
                                j += 1
                            Next
                        Case 3
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = gedtags.TTYPE
                            recsout(j + 1).data = "Unknown"
                            j += 2

                            If numfamnotes <= 0 Then Exit Select
                            For no = 1 To numfamnotes
                                recsout(j) = famnotes(no)
                                j += 1
                            Next

                        Case 4

                    End Select

                Case Else

                    ' A FAM TYPE was given, so the marriage is created with that type, such as
                    ' "Partners" for a living-together family, followed by the notes.
                    recsout(j).level = 1
                    recsout(j).tag = gedtags.TMARR
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = gedtags.TTYPE
                    recsout(j + 1).data = marrtype
                    j += 2

                    If numfamnotes <= 0 Then Exit Select
                    For no = 1 To numfamnotes
                        recsout(j) = famnotes(no)
                        j += 1
                    Next

                    Exit Select
            End Select

        ElseIf marfound = True And typset < 0 Then

            ' A MARR exists but no TYPE followed it. Starting from the recorded MARR position,
            ' find that MARR (or a level-0 line) and open a slot right after it for a TYPE line.
            ' The TYPE is Civil when no FAM TYPE was given, otherwise marrtype.
            j2 = -typset
            Do While j2 >= 1
                If recsout(j2).level = 0 Or (recsout(j2).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j2).tag), 2) = "1 MARR") Then
                    testlevel = recsout(j2).level
                    Select Case testlevel
                        Case 0

                            j2 = -typset

                            insertgedcomrec(recsout, j2 + 1, -1, 1)

                            j += 1
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR

                            j += 1

                        Case 1
                            j2 = -typset
                            insertgedcomrec(recsout, j2 + 1, -1, 1)

                            j += 1
                    End Select
                    If marrtype = "" Then
                        recsout(j2 + 1).level = 2
                        recsout(j2 + 1).tag = gedtags.TTYPE
                        recsout(j2 + 1).data = "Civil"
                    Else
                        recsout(j2 + 1).level = 2
                        recsout(j2 + 1).tag = gedtags.TTYPE
                        recsout(j2 + 1).data = marrtype
                    End If

                    Exit Do
                End If
                j2 += 1
            Loop

            ' Family notes are written into slots opened right after the MARR line. j grows by
            ' their count because the lines after them have moved down.
            If numfamnotes > 0 Then
                insertgedcomrec(recsout, j2 + 1, -1, numfamnotes)
                j2 += 1
                For no = 1 To numfamnotes
                    recsout(j2) = famnotes(no)
                    j2 += 1
                Next
                j += numfamnotes
            End If
        Else

            ' The TYPE is already present, so walk back from the last written line to the family's
            ' most recent level-1 MARR and insert the notes right after it. marfound guarantees
            ' such a line was written for this family.
            j2 = j - 1
            Do Until recsout(j2).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j2).tag), 2) = "1 MARR"
                j2 -= 1
            Loop

            If numfamnotes > 0 Then
                insertgedcomrec(recsout, j2 + 1, -1, numfamnotes)
                j2 += 1
                For no = 1 To numfamnotes
                    recsout(j2) = famnotes(no)
                    j2 += 1
                Next
                j += numfamnotes
            End If
        End If

        ' Clearing here keeps one family's marriage state and notes from carrying over into the
        ' next family.
        typset = 0
        marfound = False
        isfam = False
        numfamnotes = 0
        marrtype = ""

        ' Completion pass: from the family's level-0 line onward, count the MARR events and record
        ' each one's position and its level-2 DATE, PLAC and TYPE. A MARR's scan stops at the next
        ' level-1 line.
        If procopt_completefams = 2 Then
            ' Index k holds the TYPE, DATE and PLAC of the k-th MARR found. Nothing means the
            ' sub-line was absent, which is treated differently from a line that is present but
            ' empty.
            Dim althus(2) As String
            Dim husbandmotherdate(2) As String
            Dim husbandmotherplace(2) As String
            Dim alternfamcountr As Integer = 0
            Dim alternfamsover(2) As Integer
            Dim b As Integer

            ' b ends as the highest index before j whose level is 0, and the event scan starts
            ' from there.
            For b = j - 1 To 1 Step -1
                If recsout(b).level = 0 Then Exit For
            Next

            For i2 = b To recsout.GetUpperBound(0)
                If recsout(i2).tag = gedtags.TMARR Then
                    alternfamcountr += 1
                    alternfamsover(alternfamcountr) = i2
                    Dim i3 = i2 + 1
                    For j3 = i3 To recsout.GetUpperBound(0)

                        If recsout(j3).level = 1 Then
                            Exit For
                        End If
                        If recsout(j3).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j3).tag), 2) = "2 DATE" Then
                            husbandmotherdate(alternfamcountr) = recsout(j3).data
                        End If
                        If recsout(j3).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j3).tag), 2) = "2 PLAC" Then
                            husbandmotherplace(alternfamcountr) = recsout(j3).data
                        End If
                        If recsout(j3).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j3).tag), 2) = "2 TYPE" Then
                            althus(alternfamcountr) = recsout(j3).data
                        End If
                    Next
                End If

            Next
            ' With two events, a Religious one that has neither date nor place borrows from a
            ' Civil partner: the partner's date with ABT, otherwise its place, each followed by an
            ' explanatory note. If the Civil event has neither, both events get the placeholder
            ' place gedouttext(84). alt2 = 3 - alt1 picks the other event, so 1 pairs with 2.
            If alternfamcountr = 2 Then
                For alt1 = 1 To 2
                    If UCase(althus(alt1)) = "RELIGIOUS" And husbandmotherplace(alt1) Is Nothing And husbandmotherdate(alt1) Is Nothing Then
                        Dim alt2 As Integer

                        alt2 = 3 - alt1

                        If UCase(althus(alt2)) = "CIVIL" Then 'inject date in other family event , if possible
                            If husbandmotherdate(alt2) Is Nothing = False Then

                                ' Two slots are opened right after the Religious MARR and filled
                                ' with the borrowed DATE and its note.
                                insertgedcomrec(recsout, alternfamsover(alt1) + 1, -1, 2)
                                j += 2
                                ' "12 MAY 1900" becomes "ABT 12 MAY 1900"; a date that already
                                ' contains ABT keeps its form.
                                If InStr(husbandmotherdate(alt2), "ABT") = 0 Then husbandmotherdate(alt2) = "ABT " & husbandmotherdate(alt2)
                                recsout(alternfamsover(alt1) + 1).level = 2
                                recsout(alternfamsover(alt1) + 1).tag = gedtags.TDATE
                                recsout(alternfamsover(alt1) + 1).data = husbandmotherdate(alt2)
                                recsout(alternfamsover(alt1) + 2).level = 2
                                recsout(alternfamsover(alt1) + 2).tag = gedtags.TNOTE
                                recsout(alternfamsover(alt1) + 2).data = gedouttext(57)
                                Exit For
                            ElseIf husbandmotherplace(alt2) Is Nothing = False Then
                                ' No civil date, but a civil place: the place is borrowed instead,
                                ' with its own note.
                                insertgedcomrec(recsout, alternfamsover(alt1) + 1, -1, 2)
                                j += 2
                                recsout(alternfamsover(alt1) + 1).level = 2
                                recsout(alternfamsover(alt1) + 1).tag = gedtags.TPLAC
                                recsout(alternfamsover(alt1) + 1).data = husbandmotherplace(alt2)
                                recsout(alternfamsover(alt1) + 2).level = 2
                                recsout(alternfamsover(alt1) + 2).tag = gedtags.TNOTE
                                recsout(alternfamsover(alt1) + 2).data = gedouttext(58)
                                Exit For

                            Else

                                ' Neither event has date or place: the Civil one gets the
                                ' placeholder place first.
                                insertgedcomrec(recsout, alternfamsover(alt2) + 1, -1, 1)

                                j += 1
                                recsout(alternfamsover(alt2) + 1).level = 2
                                recsout(alternfamsover(alt2) + 1).tag = gedtags.TPLAC
                                recsout(alternfamsover(alt2) + 1).data = gedouttext(84)
                                ' The first insert moves a later event down by one.
                                If alternfamsover(alt2) < alternfamsover(alt1) Then alternfamsover(alt1) += 1
                                insertgedcomrec(recsout, alternfamsover(alt1) + 1, -1, 1)

                                j += 1

                                recsout(alternfamsover(alt1) + 1).level = 2
                                recsout(alternfamsover(alt1) + 1).tag = gedtags.TPLAC
                                recsout(alternfamsover(alt1) + 1).data = gedouttext(84)

                                Exit For

                            End If
                        End If
                    End If
                Next

            ElseIf alternfamcountr = 1 Then
                ' A single marriage event with neither date nor place gets the placeholder place.
                If husbandmotherplace(1) Is Nothing = True And husbandmotherdate(1) Is Nothing = True Then
                    insertgedcomrec(recsout, alternfamsover(1) + 1, -1, 1)
                    j += 1

                    recsout(alternfamsover(1) + 1).level = 2
                    recsout(alternfamsover(1) + 1).tag = gedtags.TPLAC
                    recsout(alternfamsover(1) + 1).data = gedouttext(84)

                End If

            End If

        End If
        Exit Sub

    End Sub
    ''' <summary>
    ''' Closes the current individual. It makes sure a BIRT line exists and puts the buffered
    ''' birth-side notes under it, then puts the death-side notes under DEAT, creating DEAT only
    ''' when there are such notes. It then clears the per-individual state; numsources, sources and
    ''' sourcerefs are not read.
    ''' </summary>
    Private Sub proc_inidend(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef numsources As Integer, ByVal indiid As String, ByRef sources() As sourrecs, ByRef sourcerefs() As sourrefrecs)

        'fill out birth and death as necessary

        'BIRT record first
        If birtfound = False Then
            recsout(j).level = 1
            recsout(j).tag = gedtags.TBIRT
            If numbirtnotes > 0 Then
                insertgedcomrec(recsout, j + 1, -1, birtnotes.GetUpperBound(0))
                For nn = 1 To numbirtnotes
                    recsout(j + nn) = birtnotes(nn)
                Next
            End If
            j = j + 1 + numbirtnotes
        Else
            ' BIRT exists: walk back from the last written line to the nearest "1 BIRT", then
            ' forward to the end of its subtree, which is the next level-1 line or j if BIRT is
            ' last. The notes are inserted there so they follow BIRT's own sub-lines. With BIRT at
            ' 20, its DATE at 21 and OCCU at 22, the notes go in at 22 and OCCU moves down.
            Dim mypat As Integer
            mypat = j - 1
            Do Until recsout(mypat).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(mypat).tag), 2) = "1 BIRT"
                mypat -= 1
            Loop

            mypat += 1
            Do Until recsout(mypat).level = 1 Or mypat = j
                mypat += 1
            Loop

            insertgedcomrec(recsout, mypat, -1, numbirtnotes)
            For nn = 1 To numbirtnotes
                recsout(mypat + nn - 1) = birtnotes(nn)
            Next
            j += numbirtnotes
        End If

        'DEAT record after BIRT
        If deatfound = False Then

            ' Without death-side notes, no empty DEAT is created.
            If numdeatnotes > 0 Then
                recsout(j).level = 1
                recsout(j).tag = gedtags.TDEAT
                insertgedcomrec(recsout, j + 1, -1, deatnotes.GetUpperBound(0))
                For nn = 1 To numdeatnotes
                    recsout(j + nn) = deatnotes(nn)
                Next
                j += 1 + numdeatnotes
            End If
        Else
            ' Same placement as for birth, searching back for "1 DEAT" and forward to the end of
            ' its subtree.
            If numdeatnotes > 0 Then
                Dim j3 As Integer
                j3 = j - 1
                Do Until recsout(j3).level & " " & Mid([Enum].GetName(GetType(gedtags), recsout(j3).tag), 2) = "1 DEAT"
                    j3 -= 1
                Loop

                j3 += 1

                Do Until recsout(j3).level = 1 Or j3 = j
                    j3 += 1
                Loop

                insertgedcomrec(recsout, j3, -1, numdeatnotes)
                For nn = 1 To numdeatnotes
                    recsout(j3 + nn - 1) = deatnotes(nn)
                Next
                j += numdeatnotes
            End If
        End If

        'reset birth and death info
        birtfound = False
        ' Clearing the flags and counts keeps one person's notes from landing under the next
        ' person.
        deatfound = False
        numbirtnotes = 0
        numdeatnotes = 0

        Dim ij As Integer
        ij = j - 1
        Do Until recsout(ij).level = 0 Or recsout(ij).tag = gedtags.TCHR
            ij -= 1
        Loop

        isindi = False

    End Sub

    ''' <summary>
    ''' Handles a MARL or MARB event (ismarb tells which) and consumes all its sub-lines. It first
    ''' scans the whole family record for MARL and MARB events and TYPE values to choose the event's
    ''' label. It then gathers the event's sub-lines into a sentence and detail lines. Finally, by
    ''' fammarboutprocopt_ald or fammarloutprocopt_ald, it writes a MARL event, stores the content
    ''' as family notes, or drops it.
    ''' </summary>
    Private Sub proc_fammarl_ald(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef ismarb As Boolean)

        Dim marrteks, margrteks As String
        Dim margrrel As Boolean
        Dim margrreg As Boolean
        Dim margrpart As Boolean
        Dim margrcivil As Boolean
        Dim margrblank As Boolean

        Dim margrsam As Boolean
        Dim margrkircl As Boolean
        Dim mstart, t, mt As Integer

        margrrel = False
        margrpart = False
        margrreg = False
        margrcivil = False
        margrsam = False
        margrkircl = False
        margrblank = False
        ' mstart keeps the event's own index, so the final skip is measured from it whatever the
        ' chosen option did to i.
        mstart = i
        ' Walk back to the family's level-0 line, then forward to the next level-0 line, so the
        ' flags describe the whole family rather than this event alone. This needs a level-0 line
        ' somewhere above i.
        t = i - 1

        Do Until recsin(t).level = 0
            t -= 1
        Loop
        t += 1

        Do Until t > recsin.GetUpperBound(0) OrElse recsin(t).level = 0
            If recsin(t).tag = gedtags.TMARL Then margrsam = True
            If (recsin(t).tag = gedtags.TMARB) Then margrkircl = True

            ' Tag and data are compared as one upper-cased string: a TYPE line with data "Civil"
            ' gives "TYPE CIVIL". The tag is matched at any level within the family.
            If ((Mid([Enum].GetName(GetType(gedtags), recsin(t).tag), 2) & " " & recsin(t).data).ToUpper = "TYPE REGISTERED") Then margrreg = True
            If ((Mid([Enum].GetName(GetType(gedtags), recsin(t).tag), 2) & " " & recsin(t).data).ToUpper = "TYPE RELIGIOUS") Then margrrel = True
            If ((Mid([Enum].GetName(GetType(gedtags), recsin(t).tag), 2) & " " & recsin(t).data).ToUpper = "TYPE PARTNERS") Then margrpart = True
            If ((Mid([Enum].GetName(GetType(gedtags), recsin(t).tag), 2) & " " & recsin(t).data).ToUpper = "TYPE CIVIL") Then margrcivil = True
            If ((Mid([Enum].GetName(GetType(gedtags), recsin(t).tag), 2) & " " & recsin(t).data).ToUpper = "TYPE UNKNOWN") Then margrblank = True
            t += 1
        Loop

        ' A family with no recognised marriage type counts as blank.
        If Not margrreg And Not margrpart And Not margrrel And Not margrcivil Then margrblank = True

        ' Each type category selects texts from gedouttext. When the family has both MARL and
        ' MARB, the MARB text (margrteks) differs from the MARL text (marrteks); otherwise both
        ' are the same. The religious-or-civil case and the blank case use the same pair.
        If margrrel = True Or margrcivil = True Then
            If margrsam And margrkircl Then
                margrteks = gedouttext(60)
                marrteks = gedouttext(61)
            Else
                margrteks = gedouttext(61)
                marrteks = gedouttext(61)

            End If
        ElseIf margrreg = True Then
            If margrsam And margrkircl Then
                margrteks = gedouttext(62)
                marrteks = gedouttext(63)


            Else
                margrteks = gedouttext(63)
                marrteks = gedouttext(63)
            End If
        ElseIf margrpart = True Then
            If margrsam And margrkircl Then
                margrteks = gedouttext(62)
                marrteks = gedouttext(64)


            Else
                margrteks = gedouttext(64)
                marrteks = gedouttext(64)
            End If

        Else
            If margrsam And margrkircl Then
                margrteks = gedouttext(60)
                marrteks = gedouttext(61)


            Else
                margrteks = gedouttext(61)
                marrteks = gedouttext(61)
            End If
        End If

        Dim fammarbout As String

        Dim razz As Integer
        ' razz is the output option for this kind of event, and fammarbout is the label used in
        ' note prefixes and in the sentence.
        If ismarb Then
            razz = fammarboutprocopt_ald
            fammarbout = margrteks
        Else
            razz = fammarloutprocopt_ald
            fammarbout = marrteks
        End If

        ' Gather the event's sub-lines, level 2 and deeper, up to the next line at level 1 or 0.
        mt = 1 + i
        Dim fammardetajl, fammardato, fammarplace, fammartype, fammarsour, fammartext As String

        fammardetajl = "" : fammarplace = "" : fammardato = "" : fammartype = "" : fammarsour = ""
        Do Until mt > recsin.GetUpperBound(0) OrElse recsin(mt).level < 2
            If recsin(mt).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(mt).tag), 2) = "2 TYPE" Then

                ' TYPE Civil and Religious are replaced by gedouttext(65) and gedouttext(66);
                ' other values are kept as given.
                Select Case recsin(mt).data.ToUpper
                    Case "CIVIL"
                        fammartype = gedouttext(65)
                    Case "RELIGIOUS"
                        fammartype = gedouttext(66)
                    Case Else
                        fammartype = recsin(mt).data
                End Select

            ElseIf recsin(mt).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(mt).tag), 2) = "2 SOUR" Then
                fammarsour = recsin(mt).data
            ElseIf recsin(mt).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(mt).tag), 2) = "2 DATE" Then
                ' The date is rewritten with ranges not allowed. Any explanation from procdate is
                ' kept as an extra detail line starting with "2 NOTE ".
                procdate(recsin(mt).data, False)
                fammardato = recsin(mt).data
                If Not datanotetext = "" Then
                    fammardetajl = fammardetajl & vbCr & "2 NOTE " & datanotetext
                End If
            ElseIf recsin(mt).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(mt).tag), 2) = "2 PLAC" Then

                fammarplace = recsin(mt).data
            ElseIf recsin(mt).level & " " & Mid([Enum].GetName(GetType(gedtags), recsin(mt).tag), 2) = "2 WITN" Then
            Else
                ' Other sub-lines add only their data text, each preceded by vbCr, which the
                ' note-splitting loops below rely on. WITN lines are left out.
                fammardetajl = fammardetajl & vbCr & recsin(mt).data
            End If
            mt += 1
        Loop

        If fammardato <> "" Then
            fammardato = gedouttext(67)
        End If

        ' The sentence joins the filled templates gedouttext(68) to gedouttext(71) in that order;
        ' place and type are used only when present. It ends with a full stop and, when a SOUR was
        ' found, the capitalised gedouttext(72), a colon and the source.
        fammartext = varinlitteral(gedouttext(68), fammardato)

        If Not fammarplace = "" Then
            fammartext = fammartext & varinlitteral(gedouttext(69), fammarplace)
        End If
        fammartext = fammartext & varinlitteral(gedouttext(70), fammarbout)
        If fammartype <> "" Then
            fammartext = fammartext & varinlitteral(gedouttext(71), fammartype)
        End If
        fammartext = fammartext & "."

        If Not fammarsour = "" Then fammartext = fammartext & " " & upfirst(gedouttext(72)) & ": " & fammarsour & "."


        ' Option 1 writes the event as a level-1 MARL and passes its sub-lines to recnochange.
        ' NOTE sub-lines instead become family notes prefixed with the label in parentheses, and a
        ' nested MARB is also written as MARL.
        Select Case razz

            Case 1

                recsout(j).level = 1
                recsout(j).tag = gedtags.TMARL
                j += 1
                i += 1


                Do Until i > recsin.GetUpperBound(0) OrElse recsin(i).level < 2

                    If Not recsin(i).tag = gedtags.TNOTE Then

                        If recsin(i).tag = gedtags.TMARB Then
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARL
                            j += 1
                        Else

                            recnochange(i, j, recsin, recsout)

                        End If
                    Else
                        numfamnotes += 1

                        famnotes(numfamnotes) = recsin(i)
                        famnotes(numfamnotes).data = ("(" & fammarbout & ") " & recsin(i).data)


                    End If
                    i += 1
                Loop

            Case 2 'marr event saved as notes



                ' One note holds the whole sentence; each detail line then becomes its own
                ' prefixed note.
                numfamnotes += 1
                famnotes(numfamnotes).level = 2
                famnotes(numfamnotes).tag = gedtags.TNOTE
                famnotes(numfamnotes).data = (fammartext)

                ' fammardetajl is a run of pieces, each led by vbCr. Each pass strips the leading
                ' vbCr, cuts up to the next vbCr and keeps the rest from that vbCr onward. vbCr &
                ' "a" & vbCr & "b" gives the notes "(label) a" and "(label) b".
                Do While Len(fammardetajl) > 0

                    fammardetajl = Mid(fammardetajl, 2)
                    numfamnotes += 1
                    If InStr(fammardetajl, vbCr) > 0 Then
                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = gedtags.TNOTE
                        famnotes(numfamnotes).data = "(" & fammarbout & ") " & Left(fammardetajl, InStr(fammardetajl, vbCr) - 1)
                        fammardetajl = Mid(fammardetajl, InStr(fammardetajl, vbCr))

                    Else

                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = gedtags.TNOTE
                        famnotes(numfamnotes).data = ("(" & fammarbout & ") " & fammardetajl)

                        fammardetajl = "" 'to cause exit

                    End If


                Loop


            Case 3

                ' Option 3 stores the event as notes when it has a TYPE sub-line or the family has
                ' no recognised marriage type; otherwise it writes the event as option 1 does.
                If (fammartype <> "" Or (margrcivil = False And margrrel = False And margrreg = False And margrpart = False)) Then
                    'marriage event saved as one note in marriage event
                    numfamnotes += 1
                    famnotes(numfamnotes).level = 2
                    famnotes(numfamnotes).tag = gedtags.TNOTE
                    famnotes(numfamnotes).data = (fammartext)

                    Do While Len(fammardetajl) > 0

                        fammardetajl = Mid(fammardetajl, 2)
                        numfamnotes += 1
                        If InStr(fammardetajl, vbCr) > 0 Then
                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = gedtags.TNOTE
                            famnotes(numfamnotes).data = "(" & fammarbout & ") " & Left(fammardetajl, InStr(fammardetajl, vbCr) - 1)
                            fammardetajl = Mid(fammardetajl, InStr(fammardetajl, vbCr))

                        Else

                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = gedtags.TNOTE
                            famnotes(numfamnotes).data = ("(" & fammarbout & ") " & fammardetajl)

                            fammardetajl = "" ' to cause exit

                        End If


                    Loop
                Else

                    recsout(j).level = 1
                    recsout(j).tag = gedtags.TMARL
                    j += 1
                    i += 1


                    Do Until i > recsin.GetUpperBound(0) OrElse recsin(i).level < 2
                        If Not recsin(i).tag = gedtags.TNOTE Then

                            If recsin(i).tag = gedtags.TMARB Then
                                recsout(j).level = 1
                                recsout(j).tag = gedtags.TMARL
                                j += 1

                            Else


                                recnochange(i, j, recsin, recsout)

                            End If
                        Else


                            numfamnotes += 1

                            famnotes(numfamnotes) = recsin(i)
                            famnotes(numfamnotes).data = ("(" & fammarbout & ") " & recsin(i).data)

                        End If

                        i += 1
                    Loop

                End If
            Case 4
                ' Option 4 drops the event with all its sub-lines.
                i += 1


                Do Until i > recsin.GetUpperBound(0) Or recsin(i).level < 2
                    i += 1
                Loop

        End Select

        ' Whatever the option did, i is set to the last line of the event's subtree, just before
        ' the first later line at the same or a higher level. The main loop therefore continues
        ' with the next sibling.
        i = mstart
        mt = mstart + 1
        Do Until mt > recsin.GetUpperBound(0) OrElse recsin(mt).level <= recsin(i).level
            mt += 1
        Loop

        i = mt - 1
    End Sub


    ''' <summary>
    ''' MARB goes through the same routine, with the MARB option and label.
    ''' </summary>
    Private Sub proc_fammarb_ald(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        proc_fammarl_ald(i, j, recsin, recsout, True)
    End Sub
    ''' <summary>
    ''' Writes only the level-1 CHR line; its DATE and NOTE sub-lines are dispatched separately by
    ''' the main loop.
    ''' </summary>
    Private Sub proc_chr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = 1
        recsout(j).tag = gedtags.TCHR


        j += 1
    End Sub
    ''' <summary>
    ''' Turns a christening or baptism note into a birth-side note labelled with gedouttext(97), so
    ''' proc_inidend files it under BIRT.
    ''' </summary>
    Private Sub proc_chrnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        numbirtnotes += 1
        birtnotes(numbirtnotes).level = 2
        birtnotes(numbirtnotes).tag = gedtags.TNOTE

        birtnotes(numbirtnotes).data = ("(" & upfirst(gedouttext(97)) & ") " & recsin(i).data)

        ' The first note gets a label. Further EVENT_NOTE lines below level 1 become level-3
        ' NOTE_TEXT continuations, and NOTE_TEXT lines are copied as they are.
        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes).level = 3
                birtnotes(numbirtnotes).data = (recsin(i).data)
                birtnotes(numbirtnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numbirtnotes += 1
                birtnotes(numbirtnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Birth notes are buffered with the label gedouttext(98) rather than written in place, so they
    ''' come after BIRT's other sub-lines when the individual closes. Further NOTE lines below level
    ''' 1 become CONT continuations and CONT lines are kept. The first other line is stepped back
    ''' over so the main loop handles it.
    ''' </summary>
    Private Sub proc_birtnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numbirtnotes += 1
        birtnotes(numbirtnotes).level = 2
        birtnotes(numbirtnotes).tag = gedtags.TNOTE

        birtnotes(numbirtnotes).data = ("(" & upfirst(gedouttext(98)) & ") " & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes).level = 3
                birtnotes(numbirtnotes).data = (recsin(i).data)
                birtnotes(numbirtnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numbirtnotes += 1
                birtnotes(numbirtnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub


    ''' <summary>
    ''' Death notes are buffered the same way with the label gedouttext(99), for placement under
    ''' DEAT.
    ''' </summary>
    Private Sub proc_deatnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = gedtags.TNOTE

        deatnotes(numdeatnotes).data = ("(" & upfirst(gedouttext(99)) & ") " & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Burial notes join the death-side buffer with the label gedouttext(101), so they end up under
    ''' DEAT.
    ''' </summary>
    Private Sub proc_burinote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = gedtags.TNOTE

        deatnotes(numdeatnotes).data = ("(" & upfirst(gedouttext(101)) & ") " & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Cremation notes join the death-side buffer with the label gedouttext(100).
    ''' </summary>
    Private Sub proc_cremnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = gedtags.TNOTE

        deatnotes(numdeatnotes).data = ("(" & upfirst(gedouttext(100)) & ") " & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub


    Private Sub proc_deattype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


    End Sub
    ''' <summary>
    ''' Uses the same mapping as proc_famtype, but also writes the TYPE line with the mapped value.
    ''' typset is cleared because the marriage now has its TYPE, so proc_endfam adds none.
    ''' </summary>
    Private Sub proc_fammarrtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        typset = 0
        marrtype = recsin(i).data

        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select
        recsout(j) = recsin(i)
        recsout(j).data = marrtype
        j += 1
    End Sub
    ''' <summary>
    ''' Family and marriage notes are buffered without a label. Unlike the labelled note handlers,
    ''' any following NOTE line, at any level, is taken as a continuation, and copied CONT lines are
    ''' set to level 3.
    ''' </summary>
    Private Sub proc_famnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        numfamnotes += 1
        famnotes(numfamnotes).level = 2
        famnotes(numfamnotes).tag = gedtags.TNOTE

        famnotes(numfamnotes).data = (recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)
                famnotes(numfamnotes).level = 3

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub

    ''' <summary>
    ''' A burial TYPE is not kept as a TYPE line. Like a burial note, it becomes a death-side note
    ''' with the label gedouttext(101).
    ''' </summary>
    Private Sub proc_buritype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = gedtags.TNOTE

        deatnotes(numdeatnotes).data = ("(" & upfirst(gedouttext(101)) & ") " & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub


    ''' <summary>
    ''' Copies the NAME line, then handles its level-2 sub-lines up to the first line at another
    ''' level. A NOTE becomes a labelled level-2 note with its continuations, and a NAME or SURN
    ''' sub-line is folded into the copied name in parentheses. Other level-2 sub-lines are not
    ''' written.
    ''' </summary>
    Private Sub procindiname(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim alia1, alia2 As String
        recnochange(i, j, recsin, recsout)
        Dim jind As Integer = 1
        ' cjind is the output index of the NAME line just copied, which the name-folding branch
        ' edits.
        Dim cjind = j - 1

        Do Until i + jind > recsin.GetUpperBound(0) OrElse recsin(i + jind).level <> 2

            Select Case recsin(i + jind).tag

                Case gedtags.TNOTE
                    recsout(j).level = 2
                    recsout(j).tag = gedtags.TNOTE
                    recsout(j).data = ("(" & upfirst(gedouttext(104)) & ") " & recsin(i + jind).data)
                    j += 1

                    Do While i < recsin.GetUpperBound(0)
                        jind += 1
                        If recsin(i + jind).tag = gedtags.TNOTE And recsin(i + jind).level = 2 Then
                            recsout(j).level = 3

                            recsout(j).data = (recsin(i + jind).data)
                            recsout(j).tag = gedtags.TCONT
                            j += 1
                        ElseIf recsin(i + jind).tag = gedtags.TCONT Then
                            recsout(j) = recsin(i + jind)

                            j += 1
                        Else
                            i -= 1
                            Exit Do
                        End If
                    Loop

                Case gedtags.TNAME, gedtags.TSURN
                    Try


                        ' The extra name goes before the first slash. "John /Smith/" with SURN
                        ' "Smyth" becomes "John  (Smyth)/Smith/", and a second one gives "John
                        ' (Smyth, Other)/Smith/". Without a slash InStr returns 0, so Left gets
                        ' length -1 and throws, and the Catch appends " (Smyth)" at the end
                        ' instead.
                        alia2 = Left(recsout(cjind).data, InStr(recsout(cjind).data, "/") - 1)
                        alia1 = Mid(recsout(cjind).data, InStr(recsout(cjind).data, "/"))
                        If Right(alia2, 1) = ")" Then
                            alia2 = Left(alia2, Len(alia2) - 1) & ", " & recsin(i + jind).data & ")"
                        Else
                            alia2 &= " (" & recsin(i + jind).data & ")"

                        End If

                        recsout(cjind).data = alia2 & alia1
                    Catch
                        recsout(cjind).data = recsout(cjind).data & " (" & recsin(i + jind).data & ")"

                    End Try

            End Select

            jind += 1
        Loop
        i += jind - 1
    End Sub

    ''' <summary>
    ''' Divorce notes go to the family buffer with the label gedouttext(107). Following NOTE lines
    ''' become CONT continuations, and CONT lines keep their own level.
    ''' </summary>
    Private Sub proc_divnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numfamnotes += 1
        famnotes(numfamnotes).level = 2
        famnotes(numfamnotes).tag = gedtags.TNOTE

        famnotes(numfamnotes).data = ("(" & upfirst(gedouttext(107)) & ")" & recsin(i).data)

        Do While i < recsin.GetUpperBound(0)
            i += 1
            If recsin(i).tag = gedtags.TNOTE Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' An adoption is written as a generic level-1 EVEN with a TYPE holding the capitalised
    ''' gedouttext(113). Its DATE, PLAC and TYPE sub-lines reach their own cases and land under this
    ''' EVEN.
    ''' </summary>
    Private Sub proc_indiadop(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)



        recsout(j).level = 1
        recsout(j).tag = gedtags.TEVEN
        recsout(j + 1).level = 2
        recsout(j + 1).tag = gedtags.TTYPE
        recsout(j + 1).data = upfirst(gedouttext(113))
        j += 2

    End Sub
    ''' <summary>
    ''' The adoption type becomes a level-2 note under that EVEN, in the form label, colon, value.
    ''' </summary>
    Private Sub proc_indiadoptype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = 2
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = upfirst(gedouttext(114)) & ": " & recsin(i).data

        j += 1

    End Sub
    ''' <summary>
    ''' The adoption place is written as a level-2 note, not as PLAC, in the same label-colon-value
    ''' form.
    ''' </summary>
    Private Sub proc_indiadopplac(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = 2
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = upfirst(gedouttext(42)) & ": " & recsin(i).data

        j += 1

    End Sub

    ''' <summary>
    ''' FAMC notes and FAMC PEDI lines both become level-1 notes on the individual, labelled with
    ''' gedouttext(55), because they are lifted out from under FAMC.
    ''' </summary>
    Private Sub proc_indifamcnotepedi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = "(" & upfirst(gedouttext(55)) & ") " & recsin(i).data
        j += 1

    End Sub
    Private Sub proc_indifamsnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The note is labelled with the partner's name when famspartnername finds one for this
        ' line and the current individual; an empty name leaves the note without a label.
        Dim namex As String = famspartnername(i, recsin, dsn, indiid)

        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = If(namex = "", "", "(" & varinlitteral(upfirst(gedouttext(56)), namex) & ") ") & recsin(i).data

        j += 1
        ' The note's continuation lines follow it one level below it.
        copycontinuations(i, j, recsin, recsout)

    End Sub

    ''' <summary>
    ''' Labels a child note with the child's name and birth date, unless the note already contains
    ''' the name after unslash. The nearest CHIL line above gives the person number, as Val of its
    ''' data, into gsets.dc(dsn).pers. The note and its continuations go to the family buffer.
    ''' </summary>
    Private Sub proc_famchilnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim ref As Integer

        ref = i
        Do Until recsin(ref).tag = gedtags.TCHIL
            ref -= 1
        Loop
        ref = CInt(Val(recsin(ref).data))
        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(ref).name)) > 0 Then
            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = recsin(i).data
        Else

            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(112)), gsets.dc(dsn).pers(ref).name), gsets.dc(dsn).pers(ref).birtdate) & ") " & recsin(i).data
        End If


        Do While i < recsin.GetUpperBound(0)

            i += 1
            If recsin(i).tag = gedtags.TNOTE Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Same as for a child note, using the nearest HUSB line above and the label gedouttext(111).
    ''' </summary>
    Private Sub proc_famhusbnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim ref As Integer


        ref = i
        Do Until recsin(ref).tag = gedtags.THUSB
            ref -= 1
        Loop
        ref = CInt(Val(recsin(ref).data))
        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(ref).name)) > 0 Then
            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = recsin(i).data
        Else

            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(111)), gsets.dc(dsn).pers(ref).name), gsets.dc(dsn).pers(ref).birtdate) & ") " & recsin(i).data
        End If

        Do While i < recsin.GetUpperBound(0)

            i += 1
            If recsin(i).tag = gedtags.TNOTE Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Same as for a husband note, using the nearest WIFE line above.
    ''' </summary>
    Private Sub proc_famwifenote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim ref As Integer


        ref = i
        Do Until recsin(ref).tag = gedtags.TWIFE
            ref -= 1
        Loop
        ref = CInt(Val(recsin(ref).data))
        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(ref).name)) > 0 Then
            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = recsin(i).data
        Else

            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(111)), gsets.dc(dsn).pers(ref).name), gsets.dc(dsn).pers(ref).birtdate) & ") " & recsin(i).data
        End If

        Do While i < recsin.GetUpperBound(0)

            i += 1

            If recsin(i).tag = gedtags.TNOTE Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = gedtags.TCONT

            ElseIf recsin(i).tag = gedtags.TCONT Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)

            Else
                i -= 1
                Exit Sub
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Rewrites a GEDCOM date in place and leaves an explanation in datanotetext, or an empty
    ''' string when nothing changed. With rangeallowed False, BET ranges become one ABT date and
    ''' FROM becomes AFT. With True, BET x AND y becomes FROM x TO y, a bare x TO y gets FROM, and
    ''' FROM without TO becomes AFT. In both modes EST, ABT EST and EST ABT become ABT.
    ''' </summary>
    Private Sub procdate(ByRef record As String, ByVal rangeallowed As Boolean)

        datanotetext = ""
        If rangeallowed = False Then
            If Left(record, 3) = "BET" Or InStr(record, " To ") > 0 Then
                ' The note keeps the original text after the label gedouttext(110), e.g. "label:
                ' BET 1900 AND 1910".
                datanotetext = gedouttext(110) & ": " & record

                Dim startf As Integer = (InStr(record, "TO") - 2)
                If startf = -2 Then startf = (InStr(record, "AND") - 2)

                Dim datum As Date

                datum = calcdate(record)
                Dim datumdato As Date
                datumdato = datum

                ' The range collapses to one approximate date taken from calcdate and formatted by
                ' datetostring, e.g. "ABT 5 MAR 1901".
                record = "ABT " & datetostring((datumdato))
                Exit Sub
            End If

        ElseIf rangeallowed = True Then


            If Left(record, 3) = "BET" Then
                datanotetext = gedouttext(110) & ": " & record
                Dim end1f As Integer
                Dim startf As Integer = 1
                end1f = InStr(record, "AND")
                ' "BET 1900 AND 1910": AND is at position 10, so the first step gives "BET 1900 TO
                ' 1910". The second step replaces the first three characters with FROM, giving
                ' "FROM 1900 TO 1910".
                record = Left(record, end1f - 1) & "TO" & Mid(record, end1f + 3)
                record = Left(record, startf - 1) & "FROM" & Mid(record, startf + 3)
                Exit Sub
            ElseIf Left(record.ToUpper, 4) = "FROM" And InStr(record, "TO ") > 0 Then

                Exit Sub
            ElseIf InStr(record, " TO ") > 0 Then

                ' "1900 TO 1910" becomes "FROM 1900 TO 1910".
                record = "FROM " & record
                Exit Sub

            End If
        End If

        ' "FROM 1900" becomes "AFT 1900", and the note holds the original text.
        If InStr(record, "FROM") > 0 Then
            datanotetext = gedouttext(110) & ": " & record
            record = Left(record, InStr(record, "FROM") - 1) & "AFT" & Mid(record, InStr(record, "FROM") + 4)
            Exit Sub
        End If

        ' EST forms are replaced by ABT wherever they occur: "EST 1850" gives "ABT 1850". The
        ' combined forms are tested first, so "ABT EST 1850" gives "ABT 1850" rather than "ABT ABT
        ' 1850". The note here is gedouttext(109) alone, without the old date.
        If InStr(record, "ABT EST") > 0 Then
            If InStr(record, "ABT EST") > 1 Then
                record = Left(record, InStr(record, "ABT EST") - 1) & "ABT" & Mid(record, InStr(record, "ABT EST") + 7)
                datanotetext = gedouttext(109)
            Else
                record = "ABT" & Mid(record, InStr(record, "ABT EST") + 7)
                datanotetext = gedouttext(109)
            End If
        ElseIf InStr(record, "EST ABT") > 0 Then
            If InStr(record, "EST ABT") > 1 Then
                record = Left(record, InStr(record, "EST ABT") - 1) & "ABT" & Mid(record, InStr(record, "EST ABT") + 7)
                datanotetext = gedouttext(109)
            Else
                record = "ABT" & Mid(record, InStr(record, "EST ABT") + 7)
                datanotetext = gedouttext(109)
            End If
        ElseIf InStr(record, "EST") > 0 Then
            If InStr(record, "EST") > 1 Then
                record = Left(record, InStr(record, "EST") - 1) & "ABT" & Mid(record, InStr(record, "EST") + 3)
                datanotetext = gedouttext(109)
            Else
                record = "ABT" & Mid(record, InStr(record, "EST") + 3)
                datanotetext = gedouttext(109)
            End If
        End If

        If InStr(record, "FROM") > 0 Then
            If InStr(record, "FROM") > 1 Then
                record = Left(record, InStr(record, "FROM") - 1) & "ABT" & Mid(record, InStr(record, "FROM") + 4)
                datanotetext = gedouttext(108)
            Else
                record = "ABT" & Mid(record, InStr(record, "FROM") + 3)
                datanotetext = gedouttext(108)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Formats a date as day, upper-case three-letter month and year, without padding. 5 March 1901
    ''' gives "5 MAR 1901", because month 3 starts at character 1 + 2 * 3 = 7 of the month string.
    ''' </summary>
    Private Function datetostring(ByVal datum As Date)
        Dim ddato, mdato, adato As Integer
        Dim smdato As String

        ddato = datum.Day
        mdato = datum.Month
        adato = datum.Year

        smdato = Mid("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", 1 + (mdato - 1) * 3, 3)
        datetostring = ddato.ToString & " " & smdato & " " & adato.ToString
    End Function

    ''' <summary>
    ''' Copies the DATE line and rewrites the copy's date, since recsout(j).data is passed ByRef.
    ''' Any explanation goes to the family buffer with the divorce label gedouttext(107).
    ''' </summary>
    Private Sub proc_divdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        If Not datanotetext = "" Then

            numfamnotes += 1
            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = "(" & upfirst(gedouttext(107)) & ") " & datanotetext
        End If

        j += 1


    End Sub
    ''' <summary>
    ''' Same as the divorce date, with the marriage label gedouttext(106) on the buffered
    ''' explanation.
    ''' </summary>
    Private Sub proc_marrdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        If Not datanotetext = "" Then

            numfamnotes += 1
            famnotes(numfamnotes).level = 2
            famnotes(numfamnotes).tag = gedtags.TNOTE

            famnotes(numfamnotes).data = "(" & upfirst(gedouttext(106)) & ") " & datanotetext
        End If

        j += 1


    End Sub
    ''' <summary>
    ''' Unlike the other date handlers that explain a rewrite, this one writes the explanation at
    ''' once. It becomes a level-2 NOTE right after the DATE line, under the same BIRT, rather than
    ''' going to a buffer.
    ''' </summary>
    Private Sub proc_birtdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        j += 1
        If Not datanotetext = "" Then

            recsout(j).level = 2
            recsout(j).tag = gedtags.TNOTE

            recsout(j).data = "(" & upfirst(gedouttext(98)) & ") " & datanotetext
            j += 1
        End If

    End Sub
    ''' <summary>
    ''' The explanation goes to the birth-side buffer with the christening label gedouttext(97).
    ''' </summary>
    Private Sub proc_chrdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)

        If Not datanotetext = "" Then

            numbirtnotes += 1
            birtnotes(numbirtnotes).level = 2
            birtnotes(numbirtnotes).tag = gedtags.TNOTE

            birtnotes(numbirtnotes).data = "(" & upfirst(gedouttext(97)) & ") " & datanotetext
        End If

        j += 1

    End Sub
    ''' <summary>
    ''' The explanation goes to the death-side buffer with the burial label gedouttext(101).
    ''' </summary>
    Private Sub proc_buridate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        j += 1

        If Not datanotetext = "" Then

            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = gedtags.TNOTE

            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(101)) & ") " & datanotetext
        End If

    End Sub

    ''' <summary>
    ''' The explanation goes to the death-side buffer with the death label gedouttext(99).
    ''' </summary>
    Private Sub proc_deatdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        j += 1

        If Not datanotetext = "" Then

            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = gedtags.TNOTE

            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(99)) & ") " & datanotetext
        End If

    End Sub
    ''' <summary>
    ''' The explanation goes to the death-side buffer with the cremation label gedouttext(100).
    ''' </summary>
    Private Sub proc_cremdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        procdate(recsout(j).data, False)
        j += 1

        If Not datanotetext = "" Then

            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = gedtags.TNOTE

            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(100)) & ") " & datanotetext
        End If

    End Sub

    ''' <summary>
    ''' Ranges are allowed here, so a BET date becomes FROM ... TO. The explanation is written
    ''' without a label as a level-2 NOTE right after the DATE line.
    ''' </summary>
    Private Sub proc_indiadopdate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        recsout(j) = recsin(i)

        procdate(recsout(j).data, True)
        j += 1
        If Not datanotetext = "" Then

            recsout(j).level = 2
            recsout(j).tag = gedtags.TNOTE

            recsout(j).data = "" & datanotetext
            j += 1
        End If

    End Sub
    ''' <summary>
    ''' Same as the adoption date: ranges kept, explanation written directly after the DATE line.
    ''' </summary>
    Private Sub proc_occudate(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        recsout(j) = recsin(i)

        procdate(recsout(j).data, True)
        j += 1
        If Not datanotetext = "" Then

            recsout(j).level = 2
            recsout(j).tag = gedtags.TNOTE

            recsout(j).data = "" & datanotetext
            j += 1
        End If

    End Sub


    ''' <summary>
    ''' The divorce place is not written as a line. It becomes a family note from the template
    ''' gedouttext(86) filled with the place, and j stays unchanged.
    ''' </summary>
    Private Sub proc_divplac(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        numfamnotes += 1
        famnotes(numfamnotes).level = 2
        famnotes(numfamnotes).tag = gedtags.TNOTE

        famnotes(numfamnotes).data = varinlitteral(upfirst(gedouttext(86)), recsin(i).data)


    End Sub
    ''' <summary>
    ''' The TIME line keeps its level and data but is retagged T_MELVILIN_TIME.
    ''' </summary>
    Private Sub proc_time(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        recsout(j).tag = gedtags.T_MELVILIN_TIME



        j += 1

    End Sub
    ''' <summary>
    ''' The title line keeps its level and data and is written with the tag TTITL.
    ''' </summary>
    Private Sub proc_indititl(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        recsout(j).tag = gedtags.TTITL


        j += 1

    End Sub

    ''' <summary>
    ''' Appends an occupation note to the NOTE that follows the nearest earlier OCCU line in the
    ''' output, such as the NOTE proc_Occu adds for long occupations. If no NOTE is found up to j,
    ''' the line goes to recnochange. An OCCU line must already be in the output, or the backward
    ''' walk has nothing to stop on.
    ''' </summary>
    Private Sub proc_occuNote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim b As Integer
        b = j
        Do Until recsout(b).tag = gedtags.TOCCU
            b -= 1
        Loop

        ' The forward search stops at the first NOTE or once it passes j.
        Do Until (recsout(b).tag = gedtags.TNOTE Or b > j)

            b += 1
        Loop

        If recsout(b).tag = gedtags.TNOTE Then

            recsout(b).data = recsout(b).data & " " & recsin(i).data
        Else

            recnochange(i, j, recsin, recsout)
        End If

    End Sub
    ''' <summary>
    ''' Occupations of 35 characters or more are cut at the last space within their first 35
    ''' characters, otherwise at the last backslash, opening parenthesis or full stop, otherwise at
    ''' exactly 35. The cut text is followed by gedouttext(105), and the full text goes into a NOTE
    ''' one level deeper on the next line. "Farmer and innkeeper in the village of X" keeps "Farmer
    ''' and innkeeper in the", since the last space in the first 35 characters is at zero-based
    ''' index 27.
    ''' </summary>
    Private Sub proc_Occu(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim kk As String
        recsout(j) = recsin(i)

        If Len(recsout(j).data) >= 35 Then


            Dim bp As Integer

            ' LastIndexOf is zero-based, so Left(data, bp) keeps the text before the break
            ' character. A break found at index 0 counts as none found.
            bp = Left(recsout(j).data, 35).LastIndexOf(" ")
            If bp <= 0 Then bp = Left(recsout(j).data, 35).LastIndexOf("\")
            If bp <= 0 Then bp = Left(recsout(j).data, 35).LastIndexOf("(")
            If bp <= 0 Then bp = Left(recsout(j).data, 35).LastIndexOf(".")
            If bp <= 0 Then bp = 35

            kk = recsout(j).data
            recsout(j).data = Left(recsout(j).data, bp) & " " & gedouttext(105)

            j += 1
            recsout(j).level = recsout(j - 1).level + 1
            recsout(j).tag = gedtags.TNOTE
            recsout(j).data = kk
        End If

        j += 1
    End Sub

End Module
