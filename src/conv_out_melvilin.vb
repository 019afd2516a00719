''' <summary>
''' Turns the GEDCOM lines of one top-level record, held 1-based in recsin as level/tag/data
''' records, into output lines in recsout for the output dialect. conversion_out_melvilin builds a
''' space-joined path of tag names for each line, such as "INDI BIRT DATE", and dispatches on it to
''' handler subs that share the ByRef indices i (input) and j (next free output slot); each handler
''' copies, rewrites, consumes child lines or buffers them. Birth, death and family notes wait in
''' module-level buffers until proc_inidend and proc_endfam write them out, which happens when a
''' FAM, HEAD, INDI, OBJE, SOUR or SUBM path starts or when the input ends. Inline sources are
''' collected in recsout2, which is appended after recsout. Settings holding -1 are asked for
''' through getparameter the first time a handler needs them, and module-level flags and counters
''' carry state between handlers until the closing routines reset them.
''' </summary>
Module conv_out_melvilin
    ''' <summary>
    ''' Label built by getsourcenaam for the source being handled; proc_allsour sets it again on
    ''' every source line.
    ''' </summary>
    Dim sourid As String
    ''' <summary>
    ''' Preset number returned by getparameter in opts_melvilin_out, which picks how the output
    ''' options are filled.
    ''' </summary>
    Dim optset_out As Int32
    ''' <summary>
    ''' Number of sources seen in the current record. It restarts at each FAM and INDI line and at
    ''' every conversion, goes into the ids built by getsourceid and into the "Bron N" texts, and
    ''' grows by one only at the end of proc_allsour.
    ''' </summary>
    Dim sourcecnt As Int32
    Dim actiondone As Boolean
    ''' <summary>
    ''' Index into gsets.dc of the dataset being converted. It is copied from dsnin at the start of
    ''' each conversion, so every handler decodes persons, families and references against the same
    ''' set.
    ''' </summary>
    Dim dsn As Int32
    ''' <summary>
    ''' Side result of procdate: an explanatory remark for a date it rewrote, or "" when there is
    ''' none. Callers read it straight after each procdate call, because the next call overwrites
    ''' it.
    ''' </summary>
    Dim datanotetext As String
    Private Const modnum As Int32 = 22

    ''' <summary>
    ''' Xref id of the current individual without its @ signs, set when an INDI line starts.
    ''' </summary>
    Dim indiid As String
    ''' <summary>
    ''' Xref id of the current family without its @ signs, set when a FAM line starts.
    ''' </summary>
    Dim famid As String

    Dim numbirtnotes As Int32 = 0
    ''' <summary>
    ''' Notes gathered for the birth event of the current individual: christening and birth notes
    ''' plus date remarks. Slots 1 to numbirtnotes are used and slot 0 stays empty. A 251st note
    ''' throws, and the Catch in conversion_out_melvilin logs that and stops. proc_inidend writes
    ''' the notes and resets the count.
    ''' </summary>
    Dim birtnotes(250) As gedcomrec
    ''' <summary>
    ''' Source records built by proc_movesour for inline sources. They are appended after recsout at
    ''' the end of a conversion, and the array is then cut back to its single slot 0.
    ''' </summary>
    Dim recsout2(0) As gedcomrec

    Dim numfamnotes As Int32 = 0
    Dim numdeatnotes As Int32 = 0
    ''' <summary>
    ''' Family notes with numfamnotes as their count, filled from slot 1 and limited to 250 like
    ''' birtnotes. proc_endfam writes them at the family's current output end and forces the first
    ''' one to level 1.
    ''' </summary>
    Dim famnotes(250) As gedcomrec
    ''' <summary>
    ''' Notes for the death event, also fed by burial and cremation notes and by date remarks.
    ''' proc_inidend places them under the existing death event or under a new one it creates.
    ''' </summary>
    Dim deatnotes(250) As gedcomrec
    ''' <summary>
    ''' Whether an INDI or FAM record is open. The next FAM, HEAD, INDI, OBJE, SOUR or SUBM path, or
    ''' the end of input, closes the open one through proc_inidend or proc_endfam.
    ''' </summary>
    Dim isindi As Boolean = False
    Dim isfam As Boolean = False
    ''' <summary>
    ''' marfound records that the open family has a marriage line. marrtype holds the type from a
    ''' FAM TYPE or FAM MARR TYPE line, normalized to Partners or UNKNOWN for the recognized
    ''' prefixes, and proc_endfam writes it as the marriage type.
    ''' </summary>
    Dim marfound As Boolean = False
    Dim marrtype As String = ""
    ''' <summary>
    ''' Whether the current individual has its own birth or death line. This decides whether
    ''' proc_inidend appends the buffered notes to that event or builds a new event for them.
    ''' </summary>
    Dim birtfound As Boolean = False
    Dim deatfound As Boolean = False

    ''' <summary>
    ''' Zero, or minus the output index of the family's first marriage line; the minus sign marks
    ''' that a position is stored. proc_fammarrtype resets it to 0 once an explicit type line has
    ''' been written. While it is still negative, proc_endfam inserts a type line below slot
    ''' -typset.
    ''' </summary>
    Dim typset As Int32 = 0
    ''' <summary>
    ''' Nickname from an INDI NICK line, held until proc_inidend inserts it; a later NICK overwrites
    ''' an earlier one.
    ''' </summary>
    Dim indinick As String = ""
    ''' <summary>
    ''' Converts one top-level record. recsin is changed in place: lines are inserted, removed and
    ''' appended. recsout is resized to 1000 and filled from index 1, and dsnin picks the dataset.
    ''' An exception raised in any handler reaches the Catch at the bottom, which logs it and stops
    ''' the program.
    ''' </summary>
    Public Sub conversion_out_melvilin(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef seqnum As Int32, ByVal dsnin As Int32)
        Try
            'event bron geboorte sterfte huwelijk
            '******************************************************************************

            If recsin(1).tag = 142 Then
                ' Pre-pass for a record whose first line has tag 142. Starting at index 2, because
                ' index 1 is the header itself, it scans up to the first level-0 line or the array
                ' end. Each tag-174 line adds CHURCH, each tag-213 line adds the category of its
                ' code, and each tag-164 line without a tag-213 child adds "Civil". The list then
                ' decides whether the relation type line must become a note.
                Dim gefound As Int32 = 2
                Dim ik As Int32
                Dim retval As Int32
                Dim partparstring As String
                Dim stringelements As commonconstandstrucs.stringarray
                stringelements.reset()
                While recsin(gefound).level > 0
                    If recsin(gefound).tag = 174 Then stringelements.add("CHURCH")
                    If recsin(gefound).tag = 213 Then
                        ' The full data is compared here, so only exact codes match. For instance
                        ' "PARTNERS" falls to Case Else and counts as CIVIL, while the rewrite
                        ' further down compares only the first six upper-case characters.
                        Select Case recsin(gefound).data
                            Case "GEREGI" : stringelements.add("Geregistreerd")
                            Case "LIVING", "_LIV", "PARTNE" : stringelements.add("Partners")
                            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM" : stringelements.add("UNKNOWN")
                            Case "RELIGI", "ORDI", "CHURCH", "KERKEL" : stringelements.add("CHURCH")
                            Case Else : stringelements.add("CIVIL")
                        End Select
                    End If

                    ' A tag-213 child adds its own category when the outer loop reaches it, so
                    ' this lookahead adds "Civil" only when the tag-164 line has no such child.
                    If recsin(gefound).tag = 164 Then
                        Dim reckgevon As Boolean = False
                        ik = 1
                        ' The lookahead gives up and counts "Civil" once gefound plus twice ik
                        ' passes the upper bound. With gefound 5 and an upper bound of 10, ik 1
                        ' and 2 are tested (5+4 ≤ 10), and at ik 3 it stops.
                        If gefound + ik + ik > recsin.GetUpperBound(0) Then
                            stringelements.add("Civil")
                            reckgevon = True
                        End If


                        If Not reckgevon Then
                            ' A next line at level 1 or lower means the tag-164 line has no
                            ' children at all.
                            If recsin(gefound + ik).level <= 1 Then
                                stringelements.add("Civil")
                                reckgevon = True
                            End If
                        End If
                        If Not reckgevon Then
                            While recsin(gefound + ik).tag <> 213
                                ik += 1
                                If gefound + ik + ik > recsin.GetUpperBound(0) Then
                                    stringelements.add("Civil")
                                    Exit While
                                End If
                                If recsin(gefound + ik).level <= 1 Then
                                    stringelements.add("Civil")
                                    Exit While
                                End If

                            End While
                        End If
                    End If

                    gefound = gefound + 1
                    If gefound > recsin.GetUpperBound(0) Then Exit While
                End While
                ' Rewriting needs an upper bound of at least 2 in stringelements and at least one
                ' CIVIL entry. It is skipped when the bound is exactly 2 and both CHURCH and CIVIL
                ' are present.
                If stringelements.valuesgetupperbound <> 1 Then
                    If stringelements.valuesgetupperbound >= 2 Then
                        'criterium drie achter elkaar
                        If Not (stringelements.contains("CHURCH") And stringelements.contains("CIVIL") And stringelements.valuesgetupperbound = 2) Then
                            If stringelements.contains("CIVIL") Then
                                gefound = 2
                                ' Finds the first tag-213 line of the record. The search stops
                                ' early at the array end or at a level-0 line, and the check below
                                ' guards against gefound having run past the upper bound.
                                While recsin(gefound).tag <> 213
                                    gefound += 1
                                    If gefound > recsin.GetUpperBound(0) OrElse recsin(gefound).level <= 0 Then
                                        Exit While
                                    End If
                                End While
                                If gefound <= recsin.GetUpperBound(0) Then
                                    ik = gefound
                                    If recsin(gefound).tag = 213 Then
                                        ' Only the first six upper-case characters decide.
                                        ' "Extramarital" gives "EXTRAM" and "Non married" gives
                                        ' "NON MA", so both are rewritten.
                                        partparstring = Left(recsin(gefound).data.ToUpper, 6)
                                        Select Case partparstring
                                            Case "LIVING", "_LIV", "PARTNE", "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                                                ' The type line itself becomes a tag-168 note with
                                                ' language text. A "2 CONT Details hierbij zijn:"
                                                ' line is inserted right after it to gather the
                                                ' event details that follow.
                                                recsin(ik).tag = 168
                                                recsin(ik).data = taalfile.getvalue("_indezerelatieisnaasthethuwelijkooksprakevan") & " " & "andere samenlevingsvormen."
                                                insertgedcomrec(recsin, ik + 1)
                                                fillrec("2 CONT Details hierbij zijn:", recsin(ik + 1))
                                                Dim trouwgevonden As Boolean = False
                                                ik = ik + 2
                                                ' plaats holds the index of that inserted CONT line.
                                                ' Each tag-125 or tag-180 child found below is added
                                                ' to its text with a date or place label and then
                                                ' removed from recsin.
                                                Dim plaats As Object
                                                plaats = ik - 1
                                                ' The scan ends at the first line of level 1 or
                                                ' lower. Because the test is ik < upper bound, the
                                                ' line at the upper bound itself is not examined.
                                                While ik < recsin.GetUpperBound(0)
                                                    If recsin(ik).level <= 1 Then Exit While
                                                    Select Case recsin(ik).tag
                                                        Case 125
                                                            recsin(ik).tag = 119
                                                            recsin(plaats).data = recsin(plaats).data & "   " & taalfile.getvalue("_date") & ": " & recsin(ik).data
                                                            removegedcomrec(recsin, ik)
                                                            ' After removegedcomrec the following line has moved
                                                            ' into slot ik, so ik steps back before the shared
                                                            ' ik += 1 to examine that line.
                                                            ik -= 1
                                                            trouwgevonden = True
                                                        Case 180
                                                            recsin(ik).tag = 119
                                                            recsin(plaats).data = recsin(plaats).data & "   " & taalfile.getvalue("_place") & ": " & recsin(ik).data
                                                            removegedcomrec(recsin, ik)
                                                            ik -= 1
                                                            trouwgevonden = True
                                                    End Select
                                                    ik += 1
                                                End While

                                                ' When no date or place was found, the CONT line
                                                ' would carry no details, so it is removed again and
                                                ' ik follows the shift.
                                                If Not trouwgevonden Then
                                                    removegedcomrec(recsin, plaats)
                                                    ik -= 1
                                                End If
                                                gefound = ik
                                        End Select
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

            End If
            '******************************************************************************

            If optsetout = -1 Then getinidata()

            ' dsn and sourcecnt are module-level, so they are set before any handler runs. When
            ' optsetout was -1, getinidata has just loaded the settings from the ini file.
            dsn = dsnin
            sourcecnt = 0

            Dim targets(0) As sourrefrecs
            Dim numsources As Int32
            Dim toptargets() As sourrecs
            ' path1 holds the tag text per level and path2 the joined path down to that level, so
            ' levels 0 to 9 are supported. A line at level 10 or deeper would index past these
            ' arrays and end in the Catch.
            Dim path1(9), path2(9) As String
            ' Handlers write recsout(j) by index, so room for 1000 output lines is made first.
            ' Only the data of each slot is cleared, so string calls on untouched slots meet ""
            ' rather than Nothing; level and tag keep whatever the slot held.
            ReDim Preserve recsout(1000)
            Dim i As Int32
            Dim j As Int32
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""

            Next

            If recsin Is Nothing Then Exit Sub
            ' The array must start with a level-0 line. Otherwise the message shows the first
            ' line's level, tag text and data, and the program is stopped.
            If recsin(1).level <> 0 Then
                MsgBox(taalfile.getvalue("_Generalerrormessage") & vbCr & recsin(1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(True)
            End If

            ' i walks recsin and j is the next free slot in recsout, both starting at 1. Handlers
            ' get them ByRef and may move i past child lines they consume, so the loop's own i + 1
            ' lands on the next line nobody has handled yet.
            i = 1
            j = 1

            isfam = False
            isindi = False

            marfound = False
            birtfound = False
            deatfound = False
            ' The upper bound is read again on every pass, because proc_movesour,
            ' copyandattsource, proc_indiobje and the INDI NAME SOUR case insert, remove or append
            ' lines in recsin during the loop.
            Do While i <= recsin.GetUpperBound(0)
                Dim levelnr As Int32
                ' Nothing data is replaced with "" so that Left, InStr and StartsWith in the
                ' handlers always work on a string.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                levelnr = recsin(i).level

                ' A level-0 line starts a new path, and a deeper line extends its parent's path. A
                ' level-2 line below INDI and BIRT gets "INDI BIRT" plus its own tag text, for
                ' example "INDI BIRT DATE". The tag text is the gedtags enum name without its
                ' first character.
                If levelnr = 0 Then
                    path1(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)   'path2 is de pre-pad tot op dit niveau
                    path2(0) = path1(0)
                Else
                    path1(levelnr) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)   'path2 is de pre-pad tot op dit niveau
                    path2(levelnr) = (path2(levelnr - 1) & " " & path1(levelnr)).Trim
                End If
                actiondone = False
                ' Each path picks one handler, and a path not listed falls to Case Else and goes
                ' to recnochange.
                Select Case path2(levelnr).ToUpper

                    ' A new family first closes whatever record is open, so buffered notes land in
                    ' the output before this line is copied. The family id is the text between the
                    ' first two @ signs, so "@F12@" gives "F12". Data without a second @ makes
                    ' Left receive a length of -1, which throws.
                    Case "FAM"
                        'cleanup individu events
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If
                        sourcecnt = 0
                        isfam = True
                        isindi = False
                        famid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        famid = Left(famid, InStr(famid, "@") - 1)
                        recnochange(i, j, recsin, recsout)
                    Case "FAM CHIL PEDI"
                        procfamchilpedi(i, j, recsin, recsout)
                    Case "FAM DIV NOTE"
                        proc_divnote(i, j, recsin, recsout)

                    Case "FAM DIV SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    ' The family number for the event comes from the record header's xref,
                    ' recsin(1).data, decoded in dataset dsn.
                    Case "FAM EVEN" : proc_fameven(i, j, recsin, recsout, gsets.dc(dsn).decodefamsnum(recsin(1).data), dsn)

                    Case "FAM HUSB NOTE" : proc_famhusbnote(i, j, recsin, recsout)

                    ' MARB and MARL share proc_fammarl_ald; the last argument says whether the
                    ' MARB settings apply.
                    Case "FAM MARB" : proc_fammarb_ald(i, j, recsin, recsout)
                    Case "FAM MARL" : proc_fammarl_ald(i, j, recsin, recsout, False)
                    Case "FAM SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    Case "FAM ORDI" 'type ordinantie wordt interpreteerd als huwelijk
                        ' The input line is not copied. In its place a level-1 tag-164 line with a
                        ' "Religious" tag-213 child is written, and typset keeps minus its output
                        ' index unless an earlier marriage already set it.
                        marfound = True
                        If typset = 0 Then typset = -j
                        'doe een insert op de plaats van marr
                        recsout(j + 0).level = 1
                        recsout(j + 0).tag = 164
                        recsout(j + 1).level = 2
                        recsout(j + 1).tag = 213
                        recsout(j + 1).data = "Religious"
                        j = j + 2

                    ' Only the first marriage of a family sets typset, to minus the index this
                    ' line is copied to, so proc_endfam can later insert a type line directly
                    ' under it.
                    Case "FAM MARR"
                        marfound = True
                        If typset = 0 Then
                            typset = -j
                        End If
                        recnochange(i, j, recsin, recsout)

                    Case "FAM MARR DATE" : proc_marrdate(i, j, recsin, recsout)

                    Case "FAM MARR NOTE", "FAM NOTE" : proc_famnote(i, j, recsin, recsout)

                    Case "FAM MARR RELI" : proc_marrreli(i, j, recsin, recsout)

                    Case "FAM MARR SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "FAM MARR TYPE" : proc_fammarrtype(i, j, recsin, recsout)

                    ' recnochange advances j, so j - 1 is the line it just wrote, and unslash is
                    ' applied to that copy's data. The other WITN, PLAC and time paths below use
                    ' the same pattern.
                    Case "FAM MARR WITN", "FAM WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)

                    Case "FAM TYPE" : proc_famtype(i, j, recsin, recsout)

                    Case "FAM WIFE NOTE" : proc_famwifenote(i, j, recsin, recsout)

                    ' HEAD closes open records the way FAM and INDI do, but opens neither kind.
                    Case "HEAD"
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)

                    ' Closes records as for FAM. The nickname and the source count restart so
                    ' nothing carries over from the previous individual. indiid is cut from
                    ' between the @ signs in the same way as famid.
                    Case "INDI"
                        'cleanup individu events
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If
                        sourcecnt = 0
                        isfam = False
                        isindi = True
                        indinick = ""
                        indiid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        indiid = Left(indiid, InStr(indiid, "@") - 1)
                        recnochange(i, j, recsin, recsout)

                    Case "INDI ADOP" : proc_indiadop(i, j, recsin, recsout)

                    Case "INDI NICK" : proc_indinick(i, j, recsin, recsout)

                    Case "INDI ADOP PLAC" : proc_indiadopplac(i, j, recsin, recsout)
                    Case "INDI ADOP DATE" : proc_indiadopdate(i, j, recsin, recsout)
                    Case "INDI ADOP SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    ' An INDI ADOP SOUR NOTE line is passed to no handler, so no output line is
                    ' written for it.
                    Case "INDI ADOP SOUR NOTE"
                    Case "INDI ADOP TYPE" : proc_indiadoptype(i, j, recsin, recsout)

                    Case "INDI ALIA" : proc_alia(fsname, i, j, recsin, recsout)
                    Case "INDI ALIA NOTE" : recnochange(i, j, recsin, recsout)

                    ' Setting birtfound makes proc_inidend add the buffered birth notes under this
                    ' event instead of creating a new one. INDI DEAT does the same for deaths and
                    ' replaces the copied data with "Y".
                    Case "INDI BIRT" : birtfound = True : recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT DATE" : proc_birtdate(i, j, recsin, recsout)
                    Case "INDI BIRT NOTE" : proc_birtnote(i, j, recsin, recsout)
                    Case "INDI BIRT SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI BIRT TIME" : proc_time(i, j, recsin, recsout)
                    Case "INDI BIRT TYPE" : recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)

                    Case "INDI BURI DATE" : proc_buridate(i, j, recsin, recsout)
                    Case "INDI BURI NOTE" : proc_burinote(i, j, recsin, recsout)
                    Case "INDI BURI SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    ' CHR and BAPM share their handlers, so both produce the tag-110 line that
                    ' proc_chrreli searches back for.
                    Case "INDI CHR" : proc_chr(i, j, recsin, recsout)
                    Case "INDI CHR DATE" : proc_chrdate(i, j, recsin, recsout)
                    Case "INDI CHR NOTE" : proc_chrnote(i, j, recsin, recsout)
                    Case "INDI CHR RELI" : proc_chrreli(i, j, recsin, recsout)
                    Case "INDI CHR SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI CHR WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)
                    Case "INDI BAPM" : proc_chr(i, j, recsin, recsout)
                    Case "INDI BAPM DATE" : proc_chrdate(i, j, recsin, recsout)
                    Case "INDI BAPM NOTE" : proc_chrnote(i, j, recsin, recsout)
                    Case "INDI BAPM RELI" : proc_chrreli(i, j, recsin, recsout)
                    Case "INDI BAPM SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI BAPT WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)
                    Case "INDI CREM DATE", "INDI CREM _MELVILIN_TIME" : proc_cremdate(i, j, recsin, recsout)
                    Case "INDI CREM NOTE" : proc_cremnote(i, j, recsin, recsout)
                    Case "INDI CREM PLAC", "INDI CREM WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)
                    Case "INDI CREM SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI DEAT" : deatfound = True : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = "Y"
                    Case "INDI DEAT CAUS" : recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT DATE" : proc_deatdate(i, j, recsin, recsout)
                    Case "INDI DEAT NOTE" : proc_deatnote(i, j, recsin, recsout)
                    Case "INDI DEAT PLAC", "INDI DEAT WITN", "INDI DEAT _MELVILIN_TIME" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)
                    Case "INDI DEAT SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI DEAT TIME" : proc_time(i, j, recsin, recsout)
                    Case "INDI DEAT TYPE" : proc_deattype(i, j, recsin, recsout)
                    Case "INDI EVEN DATE" : proc_evendate(i, j, recsin, recsout)
                    Case "INDI EVEN SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    Case "INDI EVEN WITN" : recnochange(i, j, recsin, recsout) : recsout(j - 1).data = unslash(recsout(j - 1).data)

                    Case "INDI FAMC NOTE" : proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case "INDI FAMC PEDI" : proc_indifamcnotepedi(i, j, recsin, recsout)
                    ' A name without any slash gets "/ /" appended, so "Anna" becomes "Anna/ /"
                    ' before it is copied; the change is made in recsin itself.
                    Case "INDI NAME"
                        If InStr(recsin(i).data, "/") <= 0 Then
                            recsin(i).data = recsin(i).data & "/ /"
                        End If
                        recnochange(i, j, recsin, recsout)
                    ' A name's source is lifted to level 1. If the next line is already level 1,
                    ' the source has no children and is copied at level 1. Otherwise the source
                    ' and its subtree are copied to the end of the current record, and the lines
                    ' at their old place are skipped here. A source on the last line of recsin
                    ' produces no output.
                    Case "INDI NAME SOUR"
                        Dim sou1 As Int32 = i
                        If i < recsin.GetUpperBound(0) Then
                            If recsin(1 + i).level = 1 Then
                                recsin(i).level = 1
                                recnochange(i, j, recsin, recsout)
                            Else
                                ' puthere ends at the next level-0 line, or one past the upper
                                ' bound when none follows. The copies are inserted there, so the
                                ' main loop meets them later as level-1 lines with the path "INDI
                                ' SOUR".
                                Dim puthere As Int32
                                For puthere = i + 1 To recsin.GetUpperBound(0)
                                    If recsin(puthere).level = 0 Then Exit For

                                Next
                                insertgedcomrec(recsin, puthere)
                                recsin(puthere) = recsin(i)
                                recsin(puthere).level = 1
                                puthere += 1
                                i += 1
                                ' Each child is copied with its level made relative to the source
                                ' and placed below level 1, so a level-3 child of a level-2 source
                                ' becomes level 2. The walk stops at the first line at or above
                                ' the source's level and steps i back, so the main loop resumes on
                                ' that line.
                                While i <= recsin.GetUpperBound(0)
                                    If recsin(i).level <= recsin(sou1).level Then
                                        i -= 1

                                        Exit While
                                    Else
                                        insertgedcomrec(recsin, puthere)
                                        recsin(puthere) = recsin(i)
                                        recsin(puthere).level = CType(CType(recsin(i).level - recsin(sou1).level, Byte) + 1, Byte)
                                        puthere += 1

                                    End If
                                    i += 1
                                End While

                            End If
                        End If
                    Case "INDI NAME ALIA" : proc_alia(fsname, i, j, recsin, recsout)
                    Case "INDI NAME NICK" : recnochange(i, j, recsin, recsout)
                    Case "INDI NAME NOTE" : proc_namenote(i, j, recsin, recsout)
                    Case "INDI OBJE" : proc_indiobje(i, j, recsin, recsout)
                    Case "INDI OBJE FILE" : proc_objefile(i, j, recsin, recsout)

                    Case "INDI OCCU" : proc_Occu(i, j, recsin, recsout)
                    Case "INDI OCCU DATE" : proc_occudate(i, j, recsin, recsout)
                    Case "INDI OCCU NOTE" : proc_occuNote(i, j, recsin, recsout)
                    Case "INDI OCCU SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    ' The phone number goes to rectonote with a fixed label in front.
                    Case "INDI PHON" : rectonote(i, j, recsin, recsout, "Telefoonnummer: ", False)
                    Case "INDI REFN" : recnochange(i, j, recsin, recsout)
                    Case "INDI RELI SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    ' RESI and ADDR lines both go to proc_indiresi, which also consumes their
                    ' child lines.
                    Case "INDI RESI", "INDI ADDR" : proc_indiresi(i, j, recsin, recsout)
                    Case "INDI _TITL" : proc_indititl(i, j, recsin, recsout)

                    Case "INDI SOUR" : proc_allsour(i, j, recsin, recsout, path2(levelnr))
                    ' Unlike HEAD and SUBM, the level-0 OBJE line itself is not written; its child
                    ' lines still reach Case Else and are copied.
                    Case "OBJE"
                        'cleanup individu events
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If

                        isfam = False
                        isindi = False
                    ' A level-0 source closes open records and then goes to proc_allsour, which
                    ' passes it straight to proc_sour when its tag is 201.
                    Case "SOUR"
                        'cleanup individu events
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If

                        isfam = False
                        isindi = False
                        proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    Case "SUBM"
                        'cleanup individu events
                        If isindi Then
                            proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)
                        End If
                        If isfam Then
                            proc_endfam(i, j, recsin, recsout)
                        End If

                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)

                    Case "SOUR"
                        proc_allsour(i, j, recsin, recsout, path2(levelnr))

                    ' procasso copies the ASSO line together with the following lines whose tags
                    ' are 6, 185, 213 or 168.
                    Case "INDI ASSO"
                        procasso(i, j, recsin, recsout)

                        'gebruik dit ook als iets gespecificeerd moet worden dat niet in de subroutine recnochange gewoon wordt meegenomen

                    Case "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", _
                        "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", _
                        "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", _
                        "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", _
                        "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", _
                        "INDI _NOCOLOR", "INDI _REFERENCE", _
                        "FAM HUSB _QUAY", "FAM CHIL _QUAY", "FAM CHIL _QUAY"
                        recnochange(i, j, recsin, recsout)

                    Case Else
                        recnochange(i, j, recsin, recsout)
                End Select
                i = i + 1
            Loop

            ' The end of input closes whatever individual or family is still open, exactly as a
            ' following FAM or INDI line would.
            If isindi Then proc_inidend(i, j, recsin, recsout, numsources, indiid, toptargets, targets)

            If isfam Then proc_endfam(i, j, recsin, recsout)

            ' j - 1 is the last written slot, so the array is cut to the lines produced. Then each
            ' record of recsout2 from slot 1 on is appended, which puts the moved sources after
            ' all other output.
            ReDim Preserve recsout(j - 1)
            For i = 1 To recsout2.GetUpperBound(0)
                ReDim Preserve recsout(recsout.GetUpperBound(0) + 1)
                recsout(recsout.GetUpperBound(0)) = recsout2(i)
            Next

            ' Post-pass over the output. Below each line with tag 141, 192 or 94, the first
            ' tag-125 line becomes a range unless it already starts with BETWEEN or FROM, so "1
            ' JAN 1900" becomes "FROM 1 JAN 1900 TO 1 JAN 1900". The walk stops before a line
            ' whose successor is level 1, and dates are checked from the second line after the
            ' tagged line on.
            For i = 1 To recsout.GetUpperBound(0)
                If recsout(i).tag = 141 Or recsout(i).tag = 192 Or recsout(i).tag = 94 Then
                    Dim ike As Int32 = i + 1
                    While ike < recsout.GetUpperBound(0)
                        If recsout(ike + 1).level = 1 Then Exit While
                        ike += 1
                        If recsout(ike).tag = 125 Then
                            If recsout(ike).data.ToUpper.StartsWith("BETWEEN") Or recsout(ike).data.ToUpper.StartsWith("FROM") Then
                                Exit While
                            Else
                                recsout(ike).data = ("FROM ") & recsout(ike).data & " TO " & recsout(ike).data
                                Exit While
                            End If
                        End If
                    End While
                End If
            Next
            ' Reset so the next conversion starts with no moved sources.
            ReDim recsout2(0)

        Catch ex As Exception
            ' Every exception from the handlers lands here. The message, the stack trace and any
            ' inner exception are logged, and then the program is stopped.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbNewLine & ex.Message & ex.StackTrace, fnumlog, , True)
            If ex.InnerException IsNot Nothing Then
                logsconsolelog(ex.InnerException.ToString & vbNewLine & Environment.StackTrace, fnumlog, , True)
            End If

            stopprog(True)
        End Try


    End Sub

    ''' <summary>
    ''' Copies an ASSO line, then each following line whose tag is 6, 185, 213 or 168, at any level,
    ''' stopping at the first other tag or the array end. A tag-213 line sets eventtype. A tag-168
    ''' line's data is decoded as a family number when eventtype is "FAM" and as a person number
    ''' otherwise, which includes the case where no tag-213 line came first.
    ''' </summary>
    Private Sub procasso(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recnochange(i, j, recsin, recsout)

        Dim eventtype As String
        While i < recsin.GetUpperBound(0)
            Select Case recsin(i + 1).tag
                Case 6, 185, 213, 168
                    i = i + 1
                    recnochange(i, j, recsin, recsout)
                    If recsin(i).tag = 213 Then eventtype = recsin(i).data
                    If recsin(i).tag = 168 Then
                        ' IIf evaluates both decode calls before choosing, so decodefamsnum and
                        ' decodepersnum both run on the data. The result is written into recsin
                        ' after recnochange has already been called for this line.
                        recsin(i).data = IIf(eventtype = "FAM", gsets.dc(dsn).decodefamsnum(recsin(i).data).ToString, gsets.dc(dsn).decodepersnum(recsin(i).data).ToString)
                    End If

                Case Else : Exit Sub
            End Select

        End While
    End Sub
    ''' <summary>
    ''' Turns an alias into three output lines: a level-1 tag-141 event, a level-2 tag-213 type from
    ''' gedouttext(88), and a level-2 tag-168 line with the alias text. j moves by three.
    ''' </summary>
    Private Sub proc_alia(ByRef fsname As String, ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'in gen naam zetten
        recsout(j + 0).level = 1
        recsout(j + 0).tag = 141
        recsout(j + 1).level = 2
        recsout(j + 1).tag = 213
        recsout(j + 1).data = upfirst(gedouttext(88))
        recsout(j + 2).level = 2
        recsout(j + 2).tag = 168
        recsout(j + 2).data = recsin(i).data
        j = j + 3

    End Sub

    ''' <summary>
    ''' Splits a family event between the two partners instead of writing it to recsout. Each child
    ''' line of the event is copied into two buffers that start with a level-1 tag-141 line. Each
    ''' buffer then goes to gedoutprepare for the husband and for the wife, but only when that
    ''' partner's decoded number is above 0. i ends on the event's last child, so the main loop
    ''' continues after the event.
    ''' </summary>
    Private Sub proc_fameven(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef famno As Int32, ByRef dsn As Int32)
        'Kies nu naar husband of wife
        'van verdeling familie gebeurtenissen splitsing naar individuen hierbij verwerken

        Dim pers1 As Int32
        Dim namehelper1 As String
        Dim pers2 As Int32
        Dim namehelper2 As String
        ' Each buffer can hold four times the input length; after the copy loop both are cut back
        ' to the last filled slot.
        Dim indinotelinesrec1(4 * recsin.GetUpperBound(0)) As gedcomrec
        Dim indinotelinesrec2(4 * recsin.GetUpperBound(0)) As gedcomrec

        pers1 = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(famno).husbid)
        pers2 = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(famno).wifeid)
        namehelper1 = gsets.dc(dsn).pers(pers1).name
        namehelper2 = gsets.dc(dsn).pers(pers2).name
        Dim ind1 As Int32 = 1
        Dim ind2 As Int32 = 1
        indinotelinesrec1(ind1).level = 1
        indinotelinesrec1(ind1).tag = 141
        indinotelinesrec2(ind2).level = 1
        indinotelinesrec2(ind2).tag = 141

        ' The loop stops at a line of level 1 or lower; the level is compared with the string "1",
        ' which Visual Basic converts for the comparison.
        While i < recsin.GetUpperBound(0)
            Dim notragedone As Boolean = False

            If recsin(i + 1).level <= "1" Then Exit While
            ind1 += 1
            ind2 += 1

            ' Tag-168 lines get the other partner's name through gedouttext(90). The name goes
            ' after the text when the note starts with gedouttext(156) and before it otherwise.
            ' notragedone is declared inside the loop with an initializer, so it is False again on
            ' every pass, and every tag-168 line is given the name.
            If recsin(i + 1).tag = 168 And Left(recsin(i + 1).data, Len(gedouttext(156))) = gedouttext(156) Then
                indinotelinesrec1(ind1) = recsin(i + 1)
                indinotelinesrec1(ind1).data = recsin(i + 1).data & "(" & varinlitteral(upfirst(gedouttext(90)), namehelper2) & ")"
                indinotelinesrec2(ind2) = recsin(i + 1)
                indinotelinesrec2(ind2).data = recsin(i + 1).data & "(" & varinlitteral(upfirst(gedouttext(90)), namehelper1) & ")"
                notragedone = True
            ElseIf recsin(i + 1).tag = 168 And Not notragedone Then
                indinotelinesrec1(ind1) = recsin(i + 1)
                indinotelinesrec1(ind1).data = "(" & varinlitteral(upfirst(gedouttext(90)), namehelper2) & ") " & recsin(i + 1).data

                indinotelinesrec2(ind2) = recsin(i + 1)
                indinotelinesrec2(ind2).data = "(" & varinlitteral(upfirst(gedouttext(90)), namehelper1) & ") " & recsin(i + 1).data
                notragedone = True
            Else
                indinotelinesrec1(ind1) = recsin(i + 1)

                indinotelinesrec2(ind2) = recsin(i + 1)

            End If
            i += 1
        End While
        ReDim Preserve indinotelinesrec1(ind1)
        ReDim Preserve indinotelinesrec2(ind2)
        If pers1 > 0 Then gedoutprepare(pers1, indinotelinesrec1)
        If pers2 > 0 Then gedoutprepare(pers2, indinotelinesrec2)
    End Sub

    ''' <summary>
    ''' Applies the preset chosen through getparameter. Preset 1 fixes the output options to set
    ''' values, 2 reads them from the ini file through getinidata, and 3 sets them to -1 so each
    ''' handler asks for its own option the first time it needs it. Preset 1 leaves
    ''' nomarroutprocopt_ald as it was.
    ''' </summary>
    Sub opts_melvilin_out()
        optset_out = getparameter("optset", optsetout, "_welke set opties voor het uitvoer dialect moet worden gebruikt", optset_options, optsetout)
        Select Case optset_out
            Case 1
                melvilindatecommentprocopt_ald = 2
                chrrelioutprocopt_ald = 2
                fammarloutprocopt_ald = 3
                fammarboutprocopt_ald = 2
                multimedpathprocopt_ald = 1
                multimedpathname_ald = "materiaal\"
                sourceformatprocopt_ald = 2
                addnoteitemreference_ald = 1
                addsourcefacts_ald = 2

            Case 2
                getinidata()
            Case 3

                nomarroutprocopt_ald = -1
                melvilindatecommentprocopt_ald = -1
                chrrelioutprocopt_ald = -1
                fammarloutprocopt_ald = -1
                fammarboutprocopt_ald = -1
                multimedpathprocopt_ald = -1

                multimedpathname_ald = -1
                sourceformatprocopt_ald = -1
                addnoteitemreference_ald = -1
                addsourcefacts_ald = -1
        End Select

    End Sub

    ''' <summary>
    ''' Turns a marriage RELI line into a family note labelled with gedouttext(92). Nothing reaches
    ''' recsout until proc_endfam writes famnotes.
    ''' </summary>
    Private Sub proc_marrreli(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        numfamnotes += 1
        famnotes(numfamnotes).level = 1
        famnotes(numfamnotes).tag = 168
        famnotes(numfamnotes).data = upfirst(gedouttext(92)) & " " & recsin(i).data
    End Sub


    ''' <summary>
    ''' Places a christening religion according to chrrelioutprocopt_ald, asking for the option
    ''' first when it is -1. Option 1 copies the line, 2 adds a separate event before the
    ''' christening, 3 adds a labelled note to the birth notes, and 4 adds a note right under the
    ''' christening line. Options 2 and 4 need a tag-110 line written earlier by proc_chr, which
    ''' they find by searching back from j - 1.
    ''' </summary>
    Private Sub proc_chrreli(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim pofs As Int32
        If chrrelioutprocopt_ald = -1 Then getparameter("chrrelioutprocopt_ald", chrrelioutprocopt_ald, chrrelioutprocopt_ald_question, chrrelioutprocopt_ald_options, 0)
        Select Case chrrelioutprocopt_ald
            Case 1
                'uitvoeren als note met labelwijziging
                recnochange(i, j, recsin, recsout)
            Case 2
                'toevoegen toevoegen aan gebeurtenis bij gebeurtenis nascahtcomponent kerk
                pofs = j - 1
                While recsout(pofs).tag <> 110
                    pofs -= 1
                End While
                ' The three new lines go in at the christening line's own position and push it
                ' down. The new event, typed gedouttext(97) with the religion in a tag-168 child,
                ' therefore sits directly before the christening, and j grows by three.
                insertgedcomrec(recsout, pofs, , 3)
                recsout(pofs).level = 1
                recsout(pofs).tag = 141
                recsout(pofs + 1).level = 2
                recsout(pofs + 1).tag = 213
                recsout(pofs + 1).data = upfirst(gedouttext(97))
                recsout(pofs + 2).level = 2
                recsout(pofs + 2).tag = 168
                recsout(pofs + 2).data = recsin(i).data

                j = j + 3
            Case 3
                'toevoegen aan gebeurtenis met labelwijziging
                numbirtnotes += 1
                birtnotes(numbirtnotes).level = 2
                birtnotes(numbirtnotes).tag = 168

                birtnotes(numbirtnotes).data = varinlitteral(upfirst(gedouttext(93)), recsin(i).data)
            Case 4
                'toevoegen toevoegen aan gebeurtenis bij juiste plaats

                pofs = j - 1
                While recsout(pofs).tag <> 110
                    pofs -= 1
                End While
                ' The note goes directly below the christening line, so that it belongs to it.
                pofs += 1
                insertgedcomrec(recsout, pofs)
                recsout(pofs).level = 2
                recsout(pofs).tag = 168
                recsout(pofs).data = recsin(i).data

                j = j + 1
        End Select

    End Sub

    ''' <summary>
    ''' Closes a family. It writes the buffered family notes at j and makes sure the marriage has a
    ''' type line. It then resets the family state and, when procopt_completefams is 2, fills in
    ''' missing marriage details.
    ''' </summary>
    Private Sub proc_endfam(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'deze routine wordt alleen bij einde bestand, einde persoon en einde familie aangeroepen

        Dim ih As Int32
        Dim jh As Int32
        If numfamnotes > 0 Then
            ' Only the first buffered note is forced to level 1. Later notes keep the level their
            ' handler gave them, such as level 3 for continuation lines.
            famnotes(1).level = 1
            For ih = 1 To numfamnotes
                recsout(j) = famnotes(ih)
                j = j + 1
            Next ih
        End If

        ' A family without a marriage line gets a level-1 tag-164 line with a tag-213 type,
        ' written after the notes. The type is the stored marrtype when there is one. Otherwise
        ' nomarroutprocopt_ald decides: 1 writes "Unknown" only if there were family notes, 2
        ' writes "Civil", 3 always writes "Unknown", and any other value writes nothing.
        If Not marfound Then
            Select Case marrtype
                Case "" 'ophaal meeting typemarrriage
                    If nomarroutprocopt_ald = -1 Then getparameter("nomarroutprocopt_ald", nomarroutprocopt_ald, nomarroutprocopt_ald_question, nomarroutprocopt_ald_options, 0)
                    Select Case nomarroutprocopt_ald

                        Case 1 'overzetten naar note bij huw
                            If numfamnotes > 0 Then
                                recsout(j).level = 1
                                recsout(j).tag = 164
                                recsout(j + 1).level = 2
                                recsout(j + 1).tag = 213
                                recsout(j + 1).data = "Unknown"
                                j = j + 2
                            End If
                        Case 2 'Uitvoeren als Niet gehuwd
                            recsout(j).level = 1
                            recsout(j).tag = 164
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = 213
                            recsout(j + 1).data = "Civil"
                            j = j + 2
                        Case 3 'altijd onbekend toevoegen
                            recsout(j).level = 1
                            recsout(j).tag = 164
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = 213
                            recsout(j + 1).data = "Unknown"
                            j = j + 2
                    End Select
                Case Else
                    recsout(j).level = 1
                    recsout(j).tag = 164
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 213
                    recsout(j + 1).data = marrtype
                    j = j + 2
            End Select

            'zit geen marr tay erin niet relevant
        ElseIf marfound And (typset < 0) Then

            ' A marriage was written and no explicit type line followed it, so a type line is
            ' inserted under slot -typset. The walk moves forward from there to the first level-0
            ' or "1 MARR" line. With typset -14 and "1 MARR" in slot 14, "Civil" or marrtype is
            ' inserted as a level-2 tag-213 line in slot 15, and j grows by one. If a level-0 line
            ' is found instead, the same insert is made and a level-1 tag-164 line is also
            ' appended at j.
            jh = -typset
            While jh >= 1
                If recsout(jh).level = "0" Or recsout(jh).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(jh).tag), 2) = "1 MARR" Then
                    Select Case recsout(jh).level
                        Case 0
                            jh = -typset
                            insertgedcomrec(recsout, jh + 1, , 1)
                            j = j + 1
                            recsout(j).level = 1
                            recsout(j).tag = 164
                            j = j + 1
                        Case 1
                            jh = -typset
                            insertgedcomrec(recsout, jh + 1, , 1)
                            j = j + 1
                    End Select
                    If marrtype = "" Then
                        recsout(jh + 1).level = 2
                        recsout(jh + 1).tag = 213
                        recsout(jh + 1).data = "Civil"
                    Else
                        recsout(jh + 1).level = 2
                        recsout(jh + 1).tag = 213
                        recsout(jh + 1).data = marrtype
                    End If

                    Exit While
                End If
                jh += 1
            End While
        Else

            ' typset was reset by proc_fammarrtype, so the type line already exists. This walk
            ' only locates the last "1 MARR" line and writes nothing.
            jh = j - 1
            While recsout(jh).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(jh).tag), 2) <> "1 MARR"
                jh -= 1
            End While
        End If


        ' The family state is cleared so the next family starts without the previous marriage,
        ' type or notes.
        typset = 0
        marfound = False
        isfam = False
        numfamnotes = 0
        marrtype = ""

        ' Collects date, place and type of the family's tag-164 lines, starting from the last
        ' level-0 line before j. The arrays hold two marriages; a third one throws.
        If procopt_completefams = 2 Then
            Dim types(2) As String
            Dim dates(2) As String
            Dim places(2) As String
            Dim marnum As Int32 = 0
            Dim trbsline(2) As Int32
            ' The scan starts at the last level-0 line before j, which is the family header, and
            ' runs to the upper bound of recsout. trbsline keeps the index of each tag-164 line.
            For jh = j - 1 To 1 Step -1
                If recsout(jh).level = "0" Then Exit For
            Next
            For jh = jh To recsout.GetUpperBound(0)
                If recsout(jh).tag = 164 Then
                    marnum += 1
                    trbsline(marnum) = jh
                    ' The details come from the lines after the tag-164 line up to the next
                    ' level-1 line, recognized by the texts "2 DATE", "2 PLAC" and "2 TYPE". A
                    ' missing detail stays Nothing, and the tests below rely on that.
                    For ih = jh + 1 To recsout.GetUpperBound(0)
                        If recsout(ih).level = "1" Then Exit For
                        If recsout(ih).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(ih).tag), 2) = "2 DATE" Then
                            dates(marnum) = recsout(ih).data
                        End If
                        If recsout(ih).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(ih).tag), 2) = "2 PLAC" Then
                            places(marnum) = recsout(ih).data
                        End If
                        If recsout(ih).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(ih).tag), 2) = "2 TYPE" Then
                            types(marnum) = recsout(ih).data
                        End If
                    Next
                End If
            Next

            ' When there are two marriages, one RELIGIOUS without date or place and the other
            ' CIVIL, the religious one borrows from the civil one. It takes the civil date, with
            ' ABT added unless the date already contains ABT, plus note gedouttext(57). Without a
            ' date it takes the place plus note gedouttext(58). If neither exists, both marriages
            ' get a place line with gedouttext(84). ih = 3 - jh picks the other of slots 1 and 2,
            ' so a civil "12 MAY 1950" becomes "ABT 12 MAY 1950" under the religious marriage.
            If marnum = 2 Then
                For jh = 1 To 2
                    If UCase(types(jh)) = "RELIGIOUS" And places(jh) Is Nothing And dates(jh) Is Nothing Then
                        ih = 3 - jh
                        If UCase(types(ih)) = "CIVIL" Then
                            If dates(ih) IsNot Nothing Then
                                insertgedcomrec(recsout, trbsline(jh) + 1, , 2)
                                j = j + 2
                                If InStr(dates(ih), "ABT") = 0 Then dates(ih) = "ABT " & dates(ih)
                                recsout(trbsline(jh) + 1).level = 2
                                recsout(trbsline(jh) + 1).tag = 125
                                recsout(trbsline(jh) + 1).data = dates(ih)
                                recsout(trbsline(jh) + 2).level = 2
                                recsout(trbsline(jh) + 2).tag = 168

                                recsout(trbsline(jh) + 2).data = gedouttext(57)

                                Exit For
                            ElseIf places(ih) IsNot Nothing Then
                                insertgedcomrec(recsout, trbsline(jh) + 1, , 2)
                                j = j + 2
                                recsout(trbsline(jh) + 1).level = 2
                                recsout(trbsline(jh) + 1).tag = 180
                                recsout(trbsline(jh) + 1).data = places(ih)

                                recsout(trbsline(jh) + 2).level = 2
                                recsout(trbsline(jh) + 2).tag = 168
                                recsout(trbsline(jh) + 2).data = gedouttext(58)
                                Exit For
                            Else
                                insertgedcomrec(recsout, trbsline(ih) + 1)
                                j += 1
                                recsout(trbsline(ih) + 1).level = 2
                                recsout(trbsline(ih) + 1).tag = 180
                                recsout(trbsline(ih) + 1).data = gedouttext(84)
                                ' The first insert moves a later marriage down by one.
                                If trbsline(ih) < trbsline(jh) Then trbsline(jh) += 1
                                insertgedcomrec(recsout, trbsline(jh) + 1)
                                j += 1
                                recsout(trbsline(jh) + 1).level = 2
                                recsout(trbsline(jh) + 1).tag = 180
                                recsout(trbsline(jh) + 1).data = gedouttext(84)
                                Exit For
                            End If
                        End If
                    End If
                Next
            ElseIf marnum = 1 AndAlso dates(1) Is Nothing And places(1) Is Nothing Then
                insertgedcomrec(recsout, trbsline(1) + 1)
                j += 1
                recsout(trbsline(1) + 1).level = 2
                recsout(trbsline(1) + 1).tag = 180
                recsout(trbsline(1) + 1).data = gedouttext(84)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes an individual. It inserts the pending nickname and places the buffered birth and
    ''' death notes. It then resets the person state and writes the dataset sources and source
    ''' references it was given.
    ''' </summary>
    Private Sub proc_inidend(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef numsources As Int32, ByVal indiid As String, ByRef sources() As sourrecs, ByRef sourcerefs() As sourrefrecs)
        'deze routine wordt alleen bij einde individu of bestand aangeroepen


        Dim k As Int32
        Dim k1 As Int32
        Dim k2 As Int32
        Dim k3 As Int32
        Dim recs() As gedcomrec
        Dim sourcepath(4) As String

        If indinick <> "" Then
            'juiste plaats zoeken
            For k = recsout.GetUpperBound(0) To 1 Step -1
                ' The search starts at the array's upper bound, not at j, and stops at the last
                ' tag-166 line. The nickname goes right under that line as a level-2 tag-167 line.
                If recsout(k).tag = 166 Then
                    insertgedcomrec(recsout, k + 1)
                    recsout(k + 1).level = 2
                    recsout(k + 1).tag = 167
                    recsout(k + 1).data = indinick
                    j += 1
                    Exit For
                End If
            Next
        End If

        ' The individual has no birth line of its own. A level-1 tag-103 line is written at j even
        ' when there are no notes, followed by the numbirtnotes buffered notes. The insert opens
        ' as many slots as birtnotes' upper bound (250), but j moves past only the event line and
        ' the filled notes.
        If Not birtfound Then
            'maak een nieuwe birt event en zet alle info erin
            recsout(j).level = 1
            recsout(j).tag = 103
            If numbirtnotes > 0 Then
                insertgedcomrec(recsout, j + 1, , birtnotes.GetUpperBound(0))
                For k = 1 To numbirtnotes
                    recsout(j + k) = birtnotes(k)
                Next
            End If
            j = j + 1 + numbirtnotes
        Else
            ' A birth event exists, so the notes go at the end of its subtree. Starting from the
            ' last "1 BIRT" line before j, k moves to the next level-1 line or to j. With "1 BIRT"
            ' at 20, a date at 21 and "1 DEAT" at 22, the notes fill slots from 22 on and push the
            ' death event down.
            k = j - 1
            While (recsout(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k).tag), 2)) <> "1 BIRT"
                k -= 1
            End While
            k += 1
            While recsout(k).level <> "1" And k <> j
                k += 1
            End While
            insertgedcomrec(recsout, k, , numbirtnotes)
            For k1 = 1 To numbirtnotes
                recsout(k + k1 - 1) = birtnotes(k1)
            Next
            j = j + numbirtnotes

        End If

        ' Death notes create a level-1 tag-126 event only when there are notes; an individual with
        ' neither a death line nor notes gets no such event.
        If Not deatfound Then
            If numdeatnotes > 0 Then
                recsout(j).level = 1
                recsout(j).tag = 126
                insertgedcomrec(recsout, j + 1, , deatnotes.GetUpperBound(0))
                For k1 = 1 To numdeatnotes
                    recsout(j + k1) = deatnotes(k1)
                Next
                j = j + 1 + numdeatnotes
            End If
        Else
            ' Same placement as for the birth notes, searching back for the last "1 DEAT" line.
            If numdeatnotes > 0 Then
                k = j - 1
                While (recsout(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k).tag), 2)) <> "1 DEAT"
                    k -= 1
                End While
                k += 1
                While recsout(k).level <> "1" And k <> j
                    k += 1
                End While
                insertgedcomrec(recsout, k, , numdeatnotes)
                For k2 = 1 To numdeatnotes
                    recsout(k + k2 - 1) = deatnotes(k2)
                Next
                j = j + numdeatnotes
            End If

        End If
        ' The person state is reset, so the next individual starts with empty note buffers and
        ' cleared event flags.
        birtfound = False
        deatfound = False
        numbirtnotes = 0
        numdeatnotes = 0

        k = j - 1
        While recsout(k).level <> "0" And recsout(k).tag <> 110
            k = k - 1
        End While

        'sources toevoegen
        isindi = False
        ' For each of the numsources sources, the lines that refsrecs returns for that number are
        ' appended at j.
        For k = 1 To numsources
            k3 = j
            recs = gsets.dc(dsn).refsrecs(k, True, dialect_out)
            j = k3
            For k1 = 1 To recs.GetUpperBound(0)
                recsout(j) = recs(k1)
                j = j + 1
            Next
        Next

        ' Each source reference is inserted after the first output line whose "level TAGNAME" text
        ' equals its linkto; without a match, k1 ends at j + 1. The check below builds "level
        ' TAGNAME data" from the line after k1. When that text differs from linkto, a linkto line
        ' made by fillrec and the source record are appended at j.
        For k = 1 To sourcerefs.GetUpperBound(0)
            For k1 = 1 To j
                If recsout(k1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k1).tag), 2) = sourcerefs(k).linkto Then
                    insertgedcomrec(recsout, k1 + 1)
                    j += 1
                    recsout(k1 + 1) = sourcerefs(k).sourrec
                    Exit For
                End If
            Next
            sourcepath(0) = (recsout(k1 + 1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k1 + 1).tag), 2) & " " & recsout(k1 + 1).data)

            If sourcepath(0) <> sourcerefs(k).linkto Then
                fillrec(sourcerefs(k).linkto, recsout(j))
                recsout(j + 1) = sourcerefs(k).sourrec
                j = j + 2
            End If

        Next

    End Sub

    Private Function getsourceid(ByVal recsin() As gedcomrec, ByVal ii As Int32) As String

        Try
            getsourceid = "@" & Mid(recsin(1).data, 2, Len(recsin(1).data) - 2) & "bron" & sourcecnt.ToString & "@"
        Catch
            MsgBox("fout bij maken souceid in blok met regel(1):" & recsin(1).toprintline)
            getsourceid = "error" & sourcecnt.ToString
        End Try


    End Function

    ''' <summary>
    ''' Labels a source by the event it belongs to. The walk goes back from ii to the nearest
    ''' level-1 line, maps that line's tag to a language text and appends sourcecnt. A source under
    ''' a tag-103 line with count 1 gives the "_birt" text followed by "1". A tag not listed leaves
    ''' just the number, and with no level-1 line before ii the walk ends at slot 0 and uses that
    ''' slot's tag.
    ''' </summary>
    Private Function getsourcenaam(ByVal recsin() As gedcomrec, ByVal ii As Int32) As String

        Dim i2 As Int32 = ii
        While i2 > 0
            If recsin(i2).level = 1 Then
                Exit While

            End If
            i2 -= 1
        End While
        Dim [event] As String = ""
        Select Case recsin(i2).tag
            Case 166 : [event] = taalfile.getvalue("_name")
            Case 198 : [event] = taalfile.getvalue("_sex")
            Case 103 : [event] = taalfile.getvalue("_birt")
            Case 126 : [event] = taalfile.getvalue("_deat")
            Case 110, 101 : [event] = taalfile.getvalue("_bapm")
            Case 173 : [event] = taalfile.getvalue("_occu")
            Case 192 : [event] = taalfile.getvalue("_resi")
            Case 104 : [event] = taalfile.getvalue("_buri")
            Case 121 : [event] = taalfile.getvalue("_crem")
            Case 55 : [event] = taalfile.getvalue("_tbs")
            Case 57 : [event] = taalfile.getvalue("_missing")
            Case 172 : [event] = taalfile.getvalue("_obje")
            Case 141 : [event] = taalfile.getvalue("_even")
            Case 211 : [event] = taalfile.getvalue("_titl")
            Case 163, 161 : [event] = taalfile.getvalue("marl")
            Case 164 : [event] = taalfile.getvalue("_marr")
            Case 129 : [event] = taalfile.getvalue("_div")
        End Select

        Try
            getsourcenaam = [event] & sourcecnt.ToString
        Catch
            getsourcenaam = "12345"
        End Try

    End Function

    ''' <summary>
    ''' Moves an inline source, one whose data does not start with "@", out of the record. The line
    ''' gets the generated source id as its data, and its child lines are taken out of recsin.
    ''' proc_sour formats them, and the result goes to recsout2, so it appears after all other
    ''' output as a separate record.
    ''' </summary>
    Private Sub proc_movesour(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        ' reci gathers the source line and its subtree, with up to 1000 slots, and reco receives
        ' the formatted output of proc_sour.
        Dim reci(1000) As gedcomrec

        Dim reco(1000) As gedcomrec
        Dim jj As Int32
        Dim j1 As Int32
        Dim j2 As Int32
        Dim j3 As Int32

        reci(1) = recsin(i)
        Dim moveeventtype As Object
        moveeventtype = ""
        moveeventtype = reci(1).data
        reci(1).data = getsourceid(recsin, i)
        j2 = 2

        ' Empty data adds no extra line. Otherwise, for example, data "Doopboek" on a level-2
        ' source becomes the line "3 SOUR Doopboek", built by fillrec.
        If moveeventtype <> "" Then
            fillrec(reci(1).level + 1 & " SOUR " & moveeventtype, reci(j2))
            j2 += 1
        End If
        ' Each child is removed from recsin after it is copied, so slot i + 1 always holds the
        ' next candidate. The loop ends at the first line that is not deeper than the source.
        While i < recsin.GetUpperBound(0)
            If recsin(i + 1).level <= recsin(i).level Then
                Exit While

            End If
            reci(j2) = recsin(i + 1)

            removegedcomrec(recsin, i + 1)

            j2 = j2 + 1
        End While
        j2 -= 1
        ReDim Preserve reci(j2)
        ' Levels are made relative to the source line by going from the last slot back to slot 1.
        ' Going forward would zero reci(1).level first and leave every other level unchanged. A
        ' level-2 source with a level-3 child gives levels 0 and 1.
        For j3 = j2 To 1 Step -1
            reci(j3).level -= reci(1).level
        Next

        jj = 1
        j1 = 1
        ' proc_sour starts at jj = 1 and leaves j1 at its next free slot in reco.
        Call proc_sour(jj, j1, reci, reco)

        j3 = j - 1
        While recsout(j3).level > 0
            j3 -= 1
        End While
        For j2 = 1 To j1
            ReDim Preserve recsout2(recsout2.GetUpperBound(0) + 1)
            recsout2(recsout2.GetUpperBound(0)) = reco(j2)
        Next


    End Sub

    ''' <summary>
    ''' Handles every source line. A level-0 tag-201 line is formatted by proc_sour alone. Otherwise
    ''' a reference, data starting with "@", is copied into recsin by copyandattsource, and inline
    ''' data is moved to recsout2 by proc_movesour. Then either a tag-201 link with the generated id
    ''' is written, or a reference note plus a four-line tag-141 event that points to the source.
    ''' sourcecnt grows by one at the end.
    ''' </summary>
    Private Sub proc_allsour(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal totlev As String)
        Dim jhh As Int32
        sourid = getsourcenaam(recsin, i)

        ' addsourcefacts_ald is asked for here when it is -1, before the level-0 case returns.
        If addsourcefacts_ald = -1 Then getparameter("addsourcefacts_ald", addsourcefacts_ald, addsourcefacts_ald_question, addsourcefacts_ald_options, 0)
        If (recsin(i).level = 0 And recsin(i).tag = 201) Then
            Call proc_sour(i, j, recsin, recsout)
            Exit Sub

        End If

        If Mid(recsin(i).data, 1, 1) = "@" Then
            Call copyandattsource(i, j, recsin, recsout, dsn)
        Else
            proc_movesour(i, j, recsin, recsout)
        End If
        ' getsourceid depends only on recsin(1) and sourcecnt, and sourcecnt grows only at the end
        ' of this sub. The id written here therefore matches the one that copyandattsource or
        ' proc_movesour gave the source record. The plain link is used when addsourcefacts_ald is
        ' 2 or the record's first line has tag 142.
        If addsourcefacts_ald = 2 Or recsin(1).tag = 142 Then
            recsout(j).level = recsin(i).level

            recsout(j).tag = 201


            recsout(j).data = getsourceid(recsin, i)


            j = j + 1

        Else


            ' Walks back from j to the nearest level-1 output line that is not a tag-141 line: the
            ' fact this source belongs to.
            jhh = j
            While jhh > 0
                If recsout(jhh).level = 1 And recsout(jhh).tag <> 141 Then Exit While
                jhh -= 1
            End While
            ' If that fact is the last line written, the reference note is simply appended at j.
            ' Otherwise a note under the fact that already starts with "Brongegevens bij feiten
            ' onder code" gets " en " and the new number added. In any other case a new note is
            ' inserted directly below the fact.
            If jhh = j - 1 Then

                recsout(j).level = recsin(i).level
                recsout(j).tag = 168
                recsout(j).data = "Brongeggevens bij feiten onder code " & sourcecnt.ToString
                j += 1
            Else
                If recsout(jhh + 1).data.StartsWith("Brongegevens bij feiten onder code") Then
                    recsout(jhh + 1).data = recsout(jhh + 1).data & " en " & sourcecnt.ToString

                Else
                    insertgedcomrec(recsout, jhh + 1)
                    recsout(jhh + 1).level = recsin(i).level
                    recsout(jhh + 1).tag = 168
                    recsout(jhh + 1).data = "Brongegevens bij feiten onder code " & sourcecnt.ToString
                    j += 1
                End If


            End If
            ' The four-line event is a level-1 tag-141 line, a tag-213 type holding
            ' gedouttext(156), a tag-201 line with the source id, and a tag-168 note "Bron N". The
            ' slots are filled out of order, but j then moves past all four at once.
            recsout(j).level = 1
            recsout(j).tag = 141
            recsout(j).data = ""
            recsout(j + 3).level = 2
            recsout(j + 3).tag = 168
            recsout(j + 3).data = "Bron " & sourcecnt.ToString

            recsout(j + 1).level = 2
            recsout(j + 1).tag = 213
            recsout(j + 1).data = gedouttext(156)

            recsout(j + 2).level = 2
            recsout(j + 2).tag = 201
            recsout(j + 2).data = getsourceid(recsin, i)
            j += 4

        End If
        sourcecnt += 1

    End Sub

    ''' <summary>
    ''' Resolves a source reference by looking up the line's data plus its tag text with
    ''' decoderefsnum. The line's data becomes the generated source id. The referenced record's
    ''' lines are appended to the end of recsin, the first of them carrying the same id. The
    ''' citation's own child lines are then moved behind them, with their levels lowered by the
    ''' citation's level, and the main loop meets all these lines later.
    ''' </summary>
    Private Sub copyandattsource(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal dsn As Int32)
        Dim refnum As Int32 = gsets.dc(dsn).decoderefsnum(recsin(i).data & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2))
        recsin(i).data = getsourceid(recsin, i)
        Dim startins As Int32 = recsin.GetUpperBound(0) + 1
        ReDim Preserve recsin(recsin.GetUpperBound(0) + gsets.dc(dsn).refs(refnum).recs.GetUpperBound(0))

        Dim j1 As Int32
        For j1 = 1 To gsets.dc(dsn).refs(refnum).recs.GetUpperBound(0)
            recsin(startins + j1 - 1) = gsets.dc(dsn).refs(refnum).recs(j1)

        Next
        recsin(startins).data = getsourceid(recsin, i)

        ' Each moved child is removed from its old place, so j1 keeps pointing at the next child.
        ' A child "3 PAGE 5" of a level-2 citation ends up as "1 PAGE 5" at the end of recsin.
        j1 = i + 1
        While recsin(j1).level > recsin(i).level

            ReDim Preserve recsin(recsin.GetUpperBound(0) + 1)
            recsin(recsin.GetUpperBound(0)) = recsin(j1)
            recsin(recsin.GetUpperBound(0)).level -= recsin(i).level
            removegedcomrec(recsin, j1)
        End While
    End Sub

    ''' <summary>
    ''' Writes a source's head line unchanged and turns its children into level-1 output lines.
    ''' First the children's values are gathered by tag, and a later line with the same tag
    ''' overwrites an earlier value. The exceptions are tag-209 text, which is joined with spaces,
    ''' and tag-168 notes, of which up to 150 are kept. The values are then written in a fixed
    ''' order, and i ends on the last line consumed.
    ''' </summary>
    Private Sub proc_sour(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Dim value1 As Object
        Dim k As Int32
        Dim k1 As Int32
        Dim found201 As String = ""
        Dim found205 As Int32

        Dim found168(150) As String
        Dim found154 As String = ""
        Dim found175 As String = ""
        Dim found155 As String = ""
        Dim found166 As String = ""
        Dim misprtext As String = ""
        Dim subjectline As String = ""
        Dim refernumb As String = ""
        Dim type125 As String = ""
        Dim agency180 As String = ""
        Dim repos184 As String = ""
        Dim title184 As String = ""
        Dim text1 As String = ""
        Dim special1 As String = ""
        Dim defint113 As String = ""
        Dim title211 As String = ""
        '2 TITL Bron voor geboorte
        value1 = recsin(i).level
        recsout(j) = recsin(i)
        j = j + 1
        i = i + 1
        For k = i To recsin.GetUpperBound(0)
            ' i already points at the first child, so that line is always read as a child whatever
            ' its level. The level check applies from the second line on, and the first line at or
            ' above the head's level ends the gathering.
            If recsin(k).level <= value1 And k > i Then Exit For
            Select Case recsin(k).tag
                Case 209
                    subjectline = subjectline & " " & recsin(k).data
                Case 125
                    type125 = recsin(k).data
                Case 180
                    agency180 = recsin(k).data
                Case 186
                    refernumb = recsin(k).data
                Case 190
                    misprtext = recsin(k).data
                Case 113
                    defint113 = recsin(k).data
                Case 201
                    found201 = recsin(k).data
                Case 168
                    found205 += 1
                    found168(found205) = recsin(k).data
                Case 105
                    special1 = recsin(k).data
                Case 154
                    found154 = recsin(k).data
                Case 175
                    found175 = recsin(k).data
                Case 155
                    found155 = recsin(k).data
                Case 166
                    found166 = recsin(k).data
                Case 211
                    title211 = recsin(k).data
                    'korte titel tot 139
                Case 184
                    repos184 = recsin(k).data
                Case 100
                    title184 = recsin(k).data
                Case 204
                    text1 = recsin(k).data
                Case Else
            End Select
        Next

        Dim possmispr As String = ""
        ' A tag-201 value is put in front of the joined tag-209 text that forms the TEXT line.
        If found201 <> "" Then
            subjectline = found201 & " " & subjectline
        End If

        If title211 <> "" Then
            fillrec("1 TITL " & title211, recsout(j))
            j += 1
        End If
        If subjectline <> "" Then
            fillrec("1 TEXT  " & subjectline, recsout(j))
            j += 1
        End If
        If title184 <> "" Then
            recsout(j).level = 1
            recsout(j).tag = 100
            recsout(j).data = title184
            j += 1
        End If
        If repos184 <> "" Then
            recsout(j).level = 1
            recsout(j).tag = 184
            recsout(j).data = " " & repos184
            j += 1
        End If
        ' wasnote is set only when a tag-204 text was written as the first NOTE line. In that case
        ' each later field follows as a CONT line. Without it, every field becomes its own level-1
        ' NOTE line.
        Dim wasnote As Boolean = False


        If text1 <> "" Then
            fillrec("1 NOTE " & taalfile.getvalue("_Subject") & ": " & text1, recsout(j))
            wasnote = True
            j += 1
        End If
        If found166 <> "" Then
            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(74), found166), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(74), found166), recsout(j))
            End If
            j += 1
        End If

        If special1 <> "" Then

            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(75), special1), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(75), special1), recsout(j))
            End If
            j += 1
        End If
        If type125 <> "" Then

            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(76), type125), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(76), type125), recsout(j))
            End If
            j += 1
        End If
        If agency180 <> "" Then

            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(77), agency180), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(77), agency180), recsout(j))
            End If
            j += 1
        End If

        If misprtext <> "" Then

            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(78), misprtext), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(78), misprtext), recsout(j))
            End If
            j += 1
        End If


        If defint113 <> "" Then

            If Not wasnote Then
                fillrec("1 NOTE " & taalfile.getvalue("_Clas") & ": " & defint113, recsout(j))
            Else
                fillrec("1 CONT " & taalfile.getvalue("_Clas") & ": " & defint113, recsout(j))
            End If
            j += 1
        End If

        If found154 <> "" Then
            If Not wasnote Then
                fillrec("1 NOTE " & varinlitteral(gedouttext(79), found154), recsout(j))
            Else
                fillrec("1 CONT " & varinlitteral(gedouttext(79), found154), recsout(j))
            End If
            j += 1
        End If
        ' Tag-155 and tag-175 values share the label gedouttext(80) and are written in that order.
        For Each found As String In {found155, found175}
            If found <> "" Then
                If Not wasnote Then
                    fillrec("1 NOTE " & varinlitteral(gedouttext(80), found), recsout(j))
                Else
                    fillrec("1 CONT " & varinlitteral(gedouttext(80), found), recsout(j))
                End If
                j += 1
            End If
        Next
        If refernumb <> "" Then
            If Not wasnote Then
                fillrec("1 NOTE Refentienummer:" & refernumb, recsout(j))
            Else
                fillrec("1 CONT Refentienummer:" & refernumb, recsout(j))
            End If
            j += 1
        End If
        ' The gathered tag-168 notes are written last at level 1, as tag 168, or as tag-119
        ' continuation lines after a NOTE line.
        If found205 > 0 Then
            For k1 = 1 To found205
                recsout(j).level = 1
                If Not wasnote Then
                    recsout(j).tag = 168
                Else
                    recsout(j).tag = 119
                End If
                recsout(j).data = found168(k1)

                j += 1
            Next
        End If

        ' k stopped at the first line past the source's subtree, or one past the upper bound.
        ' Setting i = k - 1 lets the main loop's i + 1 land on that line.
        i = k - 1

    End Sub

    ''' <summary>
    ''' Turns a MARL or MARB event into family notes or level-1 tag-163 lines. It first derives the
    ''' relation type of the whole family, which picks the wording. It then gathers the event's
    ''' date, place, type, source, witness and other child texts and builds one sentence from them.
    ''' The output follows fammarboutprocopt_ald for MARB or fammarloutprocopt_ald for MARL.
    ''' Whatever the option, i ends on the last line of the event's subtree.
    ''' </summary>
    Private Sub proc_fammarl_ald(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef ismarb As Boolean)


        'Lees alle data op en plaats de informatie waar het thuishoort

        'bepaal de type van de relatie Onderzoek het relatie geriste veld door gegevens en kies de correcte string om van te gebruiken
        Dim foundrefnote As String
        Dim ik As Int32
        Dim ir As Int32
        Dim notetext As String
        Dim notetextkort As String
        Dim im As Int32
        Dim div64 As Boolean
        Dim slgmethode As Boolean
        Dim partner As Boolean
        Dim civil As Boolean
        Dim religious As Boolean
        Dim unknown As Boolean = False
        Dim dr9 As Boolean = False


        ik = i
        'Bepaal het type
        im = i - 1
        ' The type scan covers the whole family record, from the level-0 line before i up to the
        ' next level-0 line. Tags 163 and 161 set slgmethode and div64, and TYPE lines reading
        ' REGISTERED, PARTNERS, RELIGIOUS, CIVIL or UNKNOWN set the matching flags.
        While recsin(im).level <> "0"
            im -= 1
        End While


        For im = im + 1 To recsin.GetUpperBound(0)
            If recsin(im).level = "0" Then Exit For
            If recsin(im).tag = 163 Then slgmethode = True
            If recsin(im).tag = 161 Then div64 = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(im).tag), 2) & " " & recsin(im).data).ToUpper = "TYPE REGISTERED" Then
                partner = True
            End If
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(im).tag), 2) & " " & recsin(im).data).ToUpper = "TYPE RELIGIOUS" Then religious = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(im).tag), 2) & " " & recsin(im).data).ToUpper = "TYPE PARTNERS" Then partner = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(im).tag), 2) & " " & recsin(im).data).ToUpper = "TYPE CIVIL" Then civil = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(im).tag), 2) & " " & recsin(im).data).ToUpper = "TYPE UNKNOWN" Then unknown = True
        Next
        ' A family with no partner, religious or civil type counts as unknown. Civil or religious
        ' takes precedence over partner when both occur.
        If Not partner And Not dr9 And Not religious And Not civil Then unknown = True

        ' The two texts chosen differ only when the family has both a tag-163 and a tag-161 line;
        ' then foundrefnote gets its own gedouttext entry.
        If religious Or civil Then
            If slgmethode And div64 Then
                foundrefnote = gedouttext(60)
                notetext = gedouttext(61)
            Else
                foundrefnote = gedouttext(61)
                notetext = gedouttext(61)

            End If
        ElseIf partner Then
            If slgmethode And div64 Then
                foundrefnote = gedouttext(62)
                notetext = gedouttext(63)

            Else
                foundrefnote = gedouttext(63)
                notetext = gedouttext(63)

            End If
        ElseIf dr9 Then
            If slgmethode And div64 Then
                foundrefnote = gedouttext(62)
                notetext = gedouttext(64)

            Else
                foundrefnote = gedouttext(64)
                notetext = gedouttext(64)

            End If
        Else
            If slgmethode And div64 Then
                foundrefnote = gedouttext(60)
                notetext = gedouttext(61)
            Else
                foundrefnote = gedouttext(61)
                notetext = gedouttext(61)

            End If
        End If

        'Bepaal locatie

        If ismarb Then
            ' MARB lines use foundrefnote as the short label and the MARB option, while MARL lines
            ' use notetext and the MARL option. From here on im holds that option.
            If fammarboutprocopt_ald = -1 Then getparameter("fammarboutprocopt_ald", fammarboutprocopt_ald, fammarboutprocopt_ald_question, fammarboutprocopt_ald_options, 0)
            im = fammarboutprocopt_ald
            notetextkort = foundrefnote
        Else
            If fammarloutprocopt_ald = -1 Then getparameter("fammarloutprocopt_ald", fammarloutprocopt_ald, fammarloutprocopt_ald_question, fammarloutprocopt_ald_options, 0)
            im = fammarloutprocopt_ald
            notetextkort = notetext
        End If

        ir = 1 + i 'loop alle records af
        Dim typeevent As String
        Dim evenna As String
        Dim placeevent As String
        typeevent = ""
        evenna = ""
        placeevent = ""

        Dim brononder As String = ""
        Dim witnes As String = ""
        Dim datetrbs As String = ""

        ' Only the event's children, at level 2 or deeper, are read; a level-1 or level-0 line
        ' ends the gathering. Lines with no special role are added to evenna, each after a vbCr.
        While ir <= recsin.GetUpperBound(0)

            If recsin(ir).level < 2 Then Exit While
            If recsin(ir).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(ir).tag), 2) = "2 TYPE" Then

                Select Case recsin(ir).data.ToUpper
                    Case "CIVIL" : typeevent = gedouttext(65)
                    Case "RELIGIOUS" : typeevent = gedouttext(66)
                    Case Else : typeevent = recsin(ir).data
                End Select
            ElseIf recsin(ir).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(ir).tag), 2) = "2 SOUR" Then
                brononder = recsin(ir).data
            ElseIf recsin(ir).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(ir).tag), 2) = "2 DATE" Then
                ' procdate rewrites the date inside recsin itself, because the array element's
                ' field is passed ByRef. Any remark it makes is added to evenna as "2 NOTE" text.
                procdate(recsin(ir).data)
                datetrbs = recsin(ir).data
                If datanotetext <> "" Then evenna = evenna & vbCr & "2 NOTE " & datanotetext

            ElseIf recsin(ir).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(ir).tag), 2) = "2 PLAC" Then
                placeevent = recsin(ir).data
            ElseIf recsin(ir).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(ir).tag), 2) = "2 WITN" Then
                witnes = recsin(ir).data
            Else
                evenna = evenna & vbCr & recsin(ir).data
            End If
            ir = ir + 1

        End While
        ' A missing date is replaced by gedouttext(67). The sentence is built from the date, the
        ' optional place, the relation wording, the optional type, a full stop, and the optional
        ' source and witness parts.
        If datetrbs = "" Then datetrbs = gedouttext(67)
        Dim gebeuritenstring As String
        gebeuritenstring = varinlitteral(gedouttext(68), datetrbs)
        If placeevent <> "" Then gebeuritenstring = gebeuritenstring & varinlitteral(gedouttext(69), placeevent)
        gebeuritenstring = gebeuritenstring & varinlitteral(gedouttext(70), notetextkort)

        If typeevent <> "" Then gebeuritenstring = gebeuritenstring & varinlitteral(gedouttext(71), typeevent)
        gebeuritenstring = gebeuritenstring & "."
        If brononder <> "" Then gebeuritenstring = gebeuritenstring & " " & upfirst(gedouttext(72)) & ": " & brononder & "."
        If witnes <> "" Then gebeuritenstring = gebeuritenstring & upfirst(gedouttext(10)) & ": " & witnes & "."

        ' im picks the output. Option 1 writes a level-1 tag-163 line and copies the children.
        ' Option 2 writes the sentence and the evenna pieces as family notes. Option 3 acts like 2
        ' when a type was given or no relation type was found, and like 1 otherwise. Option 4
        ' skips the event without output.
        Select Case im
            ' In this mode a tag-161 child becomes another level-1 tag-163 line, and tag-168
            ' children go to famnotes with the short label in front. All other children are
            ' copied.
            Case 1
                recsout(j).level = 1
                recsout(j).tag = 163
                j += 1
                i = i + 1
                While i <= recsin.GetUpperBound(0)
                    If recsin(i).level < 2 Then Exit While
                    If recsin(i).tag <> 168 Then
                        If recsin(i).tag = 161 Then
                            recsout(j).level = 1
                            recsout(j).tag = 163
                            j += 1
                        Else
                            recnochange(i, j, recsin, recsout)
                        End If

                    Else
                        numfamnotes += 1
                        famnotes(numfamnotes) = recsin(i)
                        famnotes(numfamnotes).data = "(" & notetextkort & ") " & recsin(i).data
                    End If
                    i = i + 1
                End While
            Case 2
                numfamnotes += 1
                famnotes(numfamnotes).level = 1
                famnotes(numfamnotes).tag = 168
                famnotes(numfamnotes).data = gebeuritenstring
                ' evenna starts with a vbCr, so each round drops one leading character and takes
                ' the text up to the next vbCr, keeping that vbCr for the next round. vbCr & "a" &
                ' vbCr & "b" gives the notes "(label) a" and "(label) b".
                While Len(evenna) > 0
                    evenna = Mid(evenna, 2)
                    numfamnotes += 1
                    If InStr(evenna, vbCr) > 0 Then

                        famnotes(numfamnotes).level = 1
                        famnotes(numfamnotes).tag = 168
                        famnotes(numfamnotes).data = "(" & notetextkort & ") " & Left(evenna, InStr(evenna, vbCr) - 1)
                        evenna = Mid(evenna, InStr(evenna, vbCr))
                    Else
                        famnotes(numfamnotes).level = 1
                        famnotes(numfamnotes).tag = 168
                        famnotes(numfamnotes).data = "(" & notetextkort & ") " & evenna
                        evenna = ""
                    End If

                End While
            Case 3
                If typeevent <> "" Or Not (civil Or religious Or partner Or dr9) Then
                    numfamnotes += 1
                    famnotes(numfamnotes).level = 1
                    famnotes(numfamnotes).tag = 168
                    famnotes(numfamnotes).data = gebeuritenstring
                    While Len(evenna) > 0
                        evenna = Mid(evenna, 2)
                        numfamnotes += 1
                        If InStr(evenna, vbCr) > 0 Then

                            famnotes(numfamnotes).level = 1
                            famnotes(numfamnotes).tag = 168
                            famnotes(numfamnotes).data = "(" & notetextkort & ") " & Left(evenna, InStr(evenna, vbCr) - 1)
                            evenna = Mid(evenna, InStr(evenna, vbCr))
                        Else
                            famnotes(numfamnotes).level = 1
                            famnotes(numfamnotes).tag = 168
                            famnotes(numfamnotes).data = "(" & notetextkort & ") " & evenna
                            evenna = ""
                        End If

                    End While

                Else
                    recsout(j).level = 1
                    recsout(j).tag = 163
                    j += 1
                    i = i + 1
                    While i <= recsin.GetUpperBound(0)
                        If recsin(i).level < 2 Then Exit While
                        If recsin(i).tag <> 168 Then
                            If recsin(i).tag = 161 Then
                                recsout(j).level = 1
                                recsout(j).tag = 163
                                j += 1
                            Else
                                recnochange(i, j, recsin, recsout)
                            End If

                        Else
                            numfamnotes += 1
                            famnotes(numfamnotes) = recsin(i)
                            famnotes(numfamnotes).data = "(" & notetextkort & ") " & recsin(i).data
                        End If
                        i = i + 1
                    End While
                End If
            Case 4
                i = i + 1
                While Not (i > recsin.GetUpperBound(0) Or recsin(i).level < 2)
                    i = i + 1
                End While
        End Select

        ' Rewinds to the MARL or MARB line and steps to the last line of its subtree. The main
        ' loop then continues after the event, however far the chosen case moved i.
        i = ik


        im = i + 1
        While im <= recsin.GetUpperBound(0)
            If recsin(im).level <= recsin(i).level Then Exit While
            im = im + 1
        End While
        i = im - 1


    End Sub

    Private Sub proc_fammarb_ald(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        proc_fammarl_ald(i, j, recsin, recsout, True)
    End Sub

    ''' <summary>
    ''' Writes a level-1 tag-110 line without data for CHR and BAPM; proc_chrreli searches back for
    ''' this line.
    ''' </summary>
    Private Sub proc_chr(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 110
        j = j + 1

    End Sub

    ''' <summary>
    ''' Christening notes are buffered with the birth notes, so proc_inidend places them under the
    ''' birth event. With addnoteitemreference_ald 2, the gedouttext(97) label goes in front.
    ''' </summary>
    Private Sub proc_chrnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numbirtnotes += 1
        birtnotes(numbirtnotes).level = 2
        birtnotes(numbirtnotes).tag = 168
        If addnoteitemreference_ald = 2 Then
            birtnotes(numbirtnotes).data = "(" & upfirst(gedouttext(97)) & ") " & recsin(i).data
        Else
            birtnotes(numbirtnotes).data = recsin(i).data
        End If
        ' Following tag-168 lines below level 1 become level-3 tag-119 lines and tag-119 lines are
        ' kept as they are. The first other tag is handed back to the main loop by stepping i back.
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 And recsin(i).level > 1 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes).level = 3
                birtnotes(numbirtnotes).data = (recsin(i).data)
                birtnotes(numbirtnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Same gathering as proc_chrnote with the label gedouttext(98). The note goes to birtnotes,
    ''' and its continuation lines follow at level 3.
    ''' </summary>
    Private Sub proc_birtnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numbirtnotes += 1
        birtnotes(numbirtnotes).level = 2
        birtnotes(numbirtnotes).tag = 168

        If addnoteitemreference_ald = 2 Then
            birtnotes(numbirtnotes).data = "(" & upfirst(gedouttext(98)) & ") " & recsin(i).data
        Else
            birtnotes(numbirtnotes).data = recsin(i).data
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 And recsin(i).level > 1 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes).level = 3
                birtnotes(numbirtnotes).data = (recsin(i).data)
                birtnotes(numbirtnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numbirtnotes += 1
                birtnotes(numbirtnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While


    End Sub

    ''' <summary>
    ''' Death notes go to deatnotes, labelled gedouttext(99) when addnoteitemreference_ald is 2, and
    ''' proc_inidend places them under the death event.
    ''' </summary>
    Private Sub proc_deatnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = 168

        If addnoteitemreference_ald = 2 Then
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(99)) & ") " & recsin(i).data
        Else
            deatnotes(numdeatnotes).data = recsin(i).data
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While


    End Sub

    ''' <summary>
    ''' Burial notes also go to deatnotes. Both option branches put the gedouttext(101) label in
    ''' front, so addnoteitemreference_ald does not change the result.
    ''' </summary>
    Private Sub proc_burinote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = 168

        If addnoteitemreference_ald = 2 Then
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(101)) & ") " & recsin(i).data
        Else
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(101)) & ") " & recsin(i).data
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While


    End Sub
    ''' <summary>
    ''' Cremation notes go to deatnotes like death notes, labelled gedouttext(100) when
    ''' addnoteitemreference_ald is 2.
    ''' </summary>
    Private Sub proc_cremnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = 168

        If addnoteitemreference_ald = 2 Then
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(100)) & ") " & recsin(i).data
        Else
            deatnotes(numdeatnotes).data = recsin(i).data
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 And recsin(i).level > 1 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While


    End Sub

    ''' <summary>
    ''' Writes the death type as a level-2 tag-106 line.
    ''' </summary>
    Private Sub proc_deattype(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = 106
        recsout(j).data = recsin(i).data

        j = j + 1

    End Sub

    ''' <summary>
    ''' Stores the family type for proc_endfam without writing a line. The first six upper-case
    ''' characters decide: "Living together" gives "LIVING" and becomes "Partners", and
    ''' "Extramarital" gives "EXTRAM" and becomes "UNKNOWN". Shorter codes such as "_LIV" or "EXTRA"
    ''' match only data of exactly that length, and anything else is kept as written.
    ''' </summary>
    Private Sub proc_famtype(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        marrtype = recsin(i).data
        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING", "_LIV", "PARTNE"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same normalization as proc_famtype but also writes the type at once with the
    ''' normalized data. typset is reset to 0, so proc_endfam does not insert a second type line
    ''' under the marriage.
    ''' </summary>
    Private Sub proc_fammarrtype(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        typset = 0
        marrtype = recsin(i).data
        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING", "_LIV", "PARTNE"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select

        recsout(j) = recsin(i)
        recsout(j).data = marrtype
        j = j + 1

    End Sub

    ''' <summary>
    ''' Gathers a family note and its following lines into famnotes. Each following tag-168 line,
    ''' whatever its level, becomes a level-1 tag-119 line, and tag-119 lines are kept. The first
    ''' other line is left for the main loop by stepping i back.
    ''' </summary>
    Private Sub proc_famnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        numfamnotes += 1
        famnotes(numfamnotes).level = 1
        famnotes(numfamnotes).tag = 168
        famnotes(numfamnotes).data = recsin(i).data

        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 1
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While

    End Sub

    Private Sub proc_buritype(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        numdeatnotes += 1
        deatnotes(numdeatnotes).level = 2
        deatnotes(numdeatnotes).tag = 168
        deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(101)) & ") " & recsin(i).data


        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes).level = 3
                deatnotes(numdeatnotes).data = (recsin(i).data)
                deatnotes(numdeatnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numdeatnotes += 1
                deatnotes(numdeatnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If

        End While


    End Sub


    ''' <summary>
    ''' Unlike most note handlers, this one writes name notes directly to recsout at level 2, with
    ''' "(Naam) " in front when addnoteitemreference_ald is 2. Following tag-168 lines become
    ''' level-3 tag-119 lines.
    ''' </summary>
    Private Sub proc_namenote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        recsout(j).level = 2
        recsout(j).tag = 168
        If addnoteitemreference_ald = 2 Then
            recsout(j).data = "(Naam) " & recsin(i).data
        Else
            recsout(j).data = recsin(i).data
        End If
        j += 1
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                recsout(j).level = 3
                recsout(j).data = recsin(i).data
                recsout(j).tag = 119
                j += 1
            ElseIf recsin(i).tag = 119 Then
                recsout(j) = recsin(i)
                j += 1
            Else
                i = i - 1
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Divorce notes go to famnotes, with "(Scheiding)" in front and no space after it when
    ''' addnoteitemreference_ald is 2. Continuation lines are handled as in proc_famnote.
    ''' </summary>
    Private Sub proc_divnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        numfamnotes += 1
        famnotes(numfamnotes).level = 1
        famnotes(numfamnotes).tag = 168
        If addnoteitemreference_ald = 2 Then
            famnotes(numfamnotes).data = "(Scheiding)" & recsin(i).data
        Else
            famnotes(numfamnotes).data = (recsin(i).data)
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 1
                famnotes(numfamnotes).data = recsin(i).data
                famnotes(numfamnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numfamnotes += 1

                famnotes(numfamnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' An adoption becomes a generic level-1 tag-141 event typed gedouttext(113). Its DATE child
    ''' goes to proc_indiadopdate, and its PLAC and TYPE children become labelled level-2 notes.
    ''' </summary>
    Private Sub proc_indiadop(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 141
        recsout(j + 1).level = 2
        recsout(j + 1).tag = 213
        recsout(j + 1).data = upfirst(gedouttext(113))
        j = j + 2
    End Sub

    ''' <summary>
    ''' Writes the adoption type as a level-2 note labelled gedouttext(114).
    ''' </summary>
    Private Sub proc_indiadoptype(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = 168
        recsout(j).data = upfirst(gedouttext(114)) & ": " & recsin(i).data
        j = j + 1

    End Sub


    ''' <summary>
    ''' Writes the adoption place as a level-2 note labelled gedouttext(42).
    ''' </summary>
    Private Sub proc_indiadopplac(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = 168
        recsout(j).data = upfirst(gedouttext(42)) & ": " & recsin(i).data
        j = j + 1
    End Sub

    ''' <summary>
    ''' FAMC NOTE and FAMC PEDI lines both become level-1 notes labelled gedouttext(55).
    ''' </summary>
    Private Sub proc_indifamcnotepedi(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = "(" & upfirst(gedouttext(55)) & ") " & recsin(i).data
        j = j + 1

    End Sub

    Private Sub proc_indifamsnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'let op hoofdlettre gebruik 
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)

        Dim famno As Int32
        Dim husbandid As String
        Dim wifeid As String
        Dim partnername As String
        Dim setnum As Int32
        setnum = dsn

        famno = Val(Right(recsin(i).data, recsin(i).data.LastIndexOf(" ") + 1))

        If gsets.dc(setnum).fams(famno).husbid <> indiid Then
            husbandid = gsets.dc(setnum).fams(famno).husbid
            partnername = unslash(gsets.dc(setnum).pers(gsets.dc(setnum).decodepersnum(husbandid)).name)


        Else
            wifeid = gsets.dc(setnum).fams(famno).wifeid
            partnername = unslash(gsets.dc(setnum).pers(gsets.dc(setnum).decodepersnum(wifeid)).name)

        End If
        recsout(j).level = 1
        recsout(j).tag = 168
        If addnoteitemreference_ald = 2 Then
            recsout(j).data = "(" & varinlitteral(upfirst(gedouttext(56)), partnername) & ") " & recsin(i).data
        Else

            recsout(j).data = recsin(i).data
        End If
        j = j + 1

    End Sub
    Private Sub proc_famchilnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)

        Dim childno As Int32
        Dim ij As Int32 = i
        While recsin(ij).tag <> 109
            ij -= 1
        End While
        childno = Val(recsin(ij).data)

        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(childno).name)) > 0 Then
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            famnotes(numfamnotes).data = (recsin(i).data)

        Else
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            If addnoteitemreference_ald = 2 Then
                famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(112)), gsets.dc(dsn).pers(childno).name), gsets.dc(dsn).pers(childno).birtdate) & ") " & recsin(i).data
            Else
                famnotes(numfamnotes).data = (recsin(i).data)
            End If
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While
    End Sub
    ''' <summary>
    ''' Handles a note on a family's husband. The person number is Val of the nearest tag-152 line
    ''' at or above i, so such a line must exist. A note that already contains the partner's
    ''' unslashed name is kept as it is. Otherwise, with addnoteitemreference_ald 2, a label built
    ''' from gedouttext(111), the name and the birth date goes in front. Following tag-168 lines
    ''' become level-3 tag-119 lines.
    ''' </summary>
    Private Sub proc_famhusbnote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)

        Dim partner As Int32
        Dim ij As Int32 = i
        While recsin(ij).tag <> 152
            ij -= 1
        End While
        partner = Val(recsin(ij).data)

        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(partner).name)) > 0 Then
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            famnotes(numfamnotes).data = (recsin(i).data)

        Else
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            If addnoteitemreference_ald = 2 Then
                famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(111)), gsets.dc(dsn).pers(partner).name), gsets.dc(dsn).pers(partner).birtdate) & ") " & recsin(i).data
            Else
                famnotes(numfamnotes).data = (recsin(i).data)
            End If
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' Same as proc_famhusbnote, but the person comes from the nearest tag-216 line at or above i.
    ''' </summary>
    Private Sub proc_famwifenote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        If addnoteitemreference_ald = -1 Then getparameter("addnoteitemreference_ald", addnoteitemreference_ald, addnoteitemreference_ald_question, addnoteitemreference_ald_options, 0)
        Dim partner As Int32
        Dim ij As Int32 = i
        While recsin(ij).tag <> 216
            ij -= 1
        End While
        partner = Val(recsin(ij).data)

        numfamnotes += 1
        If InStr(recsin(i).data, unslash(gsets.dc(dsn).pers(partner).name)) > 0 Then
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            famnotes(numfamnotes).data = (recsin(i).data)

        Else
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            If addnoteitemreference_ald = 2 Then
                famnotes(numfamnotes).data = "(" & varinlitteral(varinlitteral(upfirst(gedouttext(111)), gsets.dc(dsn).pers(partner).name), gsets.dc(dsn).pers(partner).birtdate) & ") " & recsin(i).data
            Else
                famnotes(numfamnotes).data = (recsin(i).data)
            End If
        End If
        While i < recsin.GetUpperBound(0)
            i = i + 1
            If recsin(i).tag = 168 Then
                numfamnotes += 1
                famnotes(numfamnotes).level = 3
                famnotes(numfamnotes).data = (recsin(i).data)
                famnotes(numfamnotes).tag = 119
            ElseIf recsin(i).tag = 119 Then
                numfamnotes += 1
                famnotes(numfamnotes) = recsin(i)
            Else
                i = i - 1
                Exit While
            End If
        End While

    End Sub
    ''' <summary>
    ''' Rebuilds a residence or address block. The line and its children at level 2 or deeper are
    ''' gathered into recsin3 from index refnum on, and their values are picked out by tag. A
    ''' level-1 tag-192 line is written, with the address, its parts, the state, the date and the
    ''' notes below it. i ends on the last child.
    ''' </summary>
    Private Sub proc_indiresi(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Dim cens As String = ""
        Dim vill As String = ""
        Dim state As String = ""
        Dim adr1 As String = ""
        Dim adr2 As String = ""
        Dim addepdress As String = ""
        Dim phone(4 * recsin.GetUpperBound(0)) As String
        Dim i1 As Int32 = 0

        Dim phone1 As Int32 = 1

        ' refnum is looked up from the line's data plus its tag text. When it is above 0, the
        ' referenced lines are fetched and refnum becomes their upper bound, so the current line
        ' takes that last slot and the scan below starts there.
        Dim refnum As Int32 = gsets.dc(dsn).decoderefsnum(recsin(i).data & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2))
        Dim city As String = ""
        Dim adate As String = ""
        Dim recsin3(0) As gedcomrec
        If refnum > 0 Then
            recsin3 = gsets.dc(dsn).refsrecs(refnum, False, "")
            refnum = recsin3.GetUpperBound(0)
        Else : refnum = 0
        End If
        Dim rangeadd As Int32 = 0
        ReDim Preserve recsin3(refnum + rangeadd)
        recsin3(refnum + rangeadd) = recsin(i + rangeadd)
        While i + rangeadd < recsin.GetUpperBound(0)
            rangeadd += 1
            If recsin(i + rangeadd).level < 2 Then
                Exit While
            Else
                ReDim Preserve recsin3(refnum + rangeadd)
                recsin3(refnum + rangeadd) = recsin(i + rangeadd)
            End If
        End While
        ' Drops the slot reserved for the line that ended the gathering.
        ReDim Preserve recsin3(refnum + rangeadd - 1)
        While refnum <= recsin3.GetUpperBound(0)
            Select Case recsin3(refnum).tag
                Case 112 : adr1 = recsin3(refnum).data
                Case 123 : adr2 = recsin3(refnum).data
                Case 201 : state = recsin3(refnum).data
                Case 168, 119
                    i1 += 1
                    phone(i1) = recsin3(refnum).data

                ' The date may stay a range. A remark from procdate joins the notes list, so it is
                ' written with the other notes.
                Case 125
                    procdate(recsin3(refnum).data, True)
                    adate = recsin3(refnum).data
                    If datanotetext <> "" Then
                        i1 += 1
                        phone(i1) = datanotetext 'notes voor meerdere perioden in 1 file te kunnen opnemen

                    End If
                Case 180 : city = recsin3(refnum).data
                Case 178 : vill = recsin3(refnum).data
                Case 181 : cens = recsin3(refnum).data
                Case 94
                    addepdress = recsin3(refnum).data
                    ' A tag-119 line directly after the address is joined to it.
                    If refnum < recsin3.GetUpperBound(0) Then
                        If recsin3(refnum + 1).tag = 119 Then
                            refnum += 1
                            addepdress = addepdress & " " & recsin3(refnum).data
                        End If
                    End If
            End Select

            refnum += 1
        End While

        recsout(j).level = 1
        recsout(j).tag = 192
        j += 1
        ' The level-2 tag-94 line is written whenever any address part is known, even when the
        ' address text is empty, so the level-3 parts below always have a parent. For tag 112,
        ' adr1 takes precedence over city.
        If addepdress <> "" Or cens <> "" Or vill <> "" Or adr1 <> "" Or adr2 <> "" Or city <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 94
            recsout(j).data = addepdress
            j = j + 1
        End If


        If cens <> "" Then
            recsout(j).level = 3
            recsout(j).tag = 181
            recsout(j).data = cens
            j = j + 1
        End If

        If adr1 <> "" Then
            recsout(j).level = 3
            recsout(j).tag = 112
            recsout(j).data = adr1
            j = j + 1
        ElseIf city <> "" Then
            recsout(j).level = 3
            recsout(j).tag = 112
            recsout(j).data = city
            j = j + 1
        End If
        If adr2 <> "" Then
            recsout(j).level = 3
            recsout(j).tag = 123
            recsout(j).data = adr2
            j = j + 1
        End If

        If state <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 201
            recsout(j).data = state
            j = j + 1
        End If

        If adate <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 125
            recsout(j).data = adate
            j = j + 1
        End If

        ' phone1 starts at 1, so all i1 gathered notes are always written as level-2 tag-168
        ' lines.
        If phone1 > 0 Then
            For phone1 = 1 To i1
                recsout(j).level = 2
                recsout(j).tag = 168
                recsout(j).data = "" & phone(phone1)
                j = j + 1
            Next

        End If


        If vill <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = varinlitteral(upfirst(gedouttext(103)), vill)
            j = j + 1
        End If
        ' rangeadd points at the line that ended the gathering, so i lands on the last child and
        ' the main loop continues from the next line.
        i = rangeadd + i - 1
    End Sub

    ''' <summary>
    ''' Rewrites a date string in place and sets datanotetext to a remark or "". Without
    ''' rangeallowed, a BET date or one containing " To " becomes an ABT date computed by calcdate,
    ''' and the remark is gedouttext(110) with the original text. With rangeallowed, "BET x AND y"
    ''' becomes "FROM x TO y", a FROM…TO date is kept, and "x TO y" gets FROM in front. In the
    ''' remaining cases FROM becomes AFT, and EST forms become ABT with remark gedouttext(109).
    ''' </summary>
    Private Sub procdate(ByRef record As String, Optional ByVal rangeallowed As Boolean = False)
        Dim isert As Int32
        Dim dt As Date
        If melvilindatecommentprocopt_ald = -1 Then getparameter("melvilindatecommentprocopt_ald", melvilindatecommentprocopt_ald, melvilindatecommentprocopt_ald_question, melvilindatecommentprocopt_ald_options, 0)

        datanotetext = ""
        ' These early Exit Sub paths return before the melvilindatecommentprocopt_ald = 2 check at
        ' the end, so their remark survives that option.
        If Not rangeallowed Then
            If Left(record, 3) = "BET" Or InStr(record, " To ") > 0 Then
                datanotetext = gedouttext(110) & ": " & record
                isert = InStr(record, "TO") - 2
                If isert = -2 Then isert = InStr(record, "AND") - 2
                dt = calcdate(record)
                record = "ABT " & datetostring(dt)
                Exit Sub
            End If

        ElseIf rangeallowed = True Then
            If Left(record, 3) = "BET" Then
                datanotetext = gedouttext(110) & ": " & record
                ' Both positions are taken before any change, so AND must be replaced before BET;
                ' putting the four letters "FROM" in first would shift where AND sits. "BET 1900
                ' AND 1910" becomes "BET 1900 TO 1910" and then "FROM 1900 TO 1910".
                Dim cpyf As Int32 = 1
                Dim cpyt As Int32 = InStr(record, "AND")

                record = Left(record, cpyt - 1) & "TO" & Mid(record, cpyt + 3)
                record = Left(record, cpyf - 1) & "FROM" & Mid(record, cpyf + 3)

                Exit Sub
            ElseIf Left(record.ToUpper, 4) = "FROM" And InStr(record, "TO ") > 0 Then
                Exit Sub
            ElseIf InStr(record, " TO ") > 1 Then
                record = "FROM " & record
                Exit Sub
            End If
        End If


        ' A FROM date not handled above becomes AFT with no remark, so "FROM 1900" gives "AFT
        ' 1900".
        If InStr(record, "FROM") > 0 Then
            record = Left(record, InStr(record, "FROM") - 1) & "AFT" & Mid(record, InStr(record, "FROM") + 4)
            Exit Sub
        Else


            ' "ABT EST" and "EST ABT" are tested before a lone EST, so the pair collapses into one
            ' ABT. Seven characters are cut and the following space stays, so "ABT EST 1900"
            ' becomes "ABT 1900"; "EST 1900" also becomes "ABT 1900".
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
        End If




        If InStr(record, "FROM") > 0 Then
            If InStr(record, "FROM") > 1 Then
                record = Left(record, InStr(record, "FROM") - 1) & "ABT" & Mid(record, InStr(record, "FROM") + 4)
                datanotetext = gedouttext(108)
            Else
                record = "ABT" & Mid(record, InStr(record, "FROM") + 4)
                datanotetext = gedouttext(108)
            End If


        End If

        ' Option 2 suppresses the date remark for every path that reaches this point.
        If melvilindatecommentprocopt_ald = 2 Then
            datanotetext = ""
        End If
    End Sub

    ''' <summary>
    ''' Formats a date as day, three-letter month and year. The month is read from a 36-letter
    ''' string at position 1 + (month - 1) * 3, so March starts at 7 and 5 March 1901 gives "5 MAR
    ''' 1901". The day has no leading zero.
    ''' </summary>
    Private Function datetostring(ByVal datum As Date) As Object
        datetostring = datum.Day & " " & Mid("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", 1 + (datum.Month - 1) * 3, 3) & " " & datum.Year
    End Function

    Private Sub proc_divdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan 
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        If datanotetext <> "" Then
            numfamnotes += 1
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            famnotes(numfamnotes).data = "(" & upfirst(gedouttext(107)) & ") " & datanotetext
        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Copies the marriage date with procdate applied; any remark goes to the family notes,
    ''' labelled gedouttext(106).
    ''' </summary>
    Private Sub proc_marrdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        If datanotetext <> "" Then
            numfamnotes += 1
            famnotes(numfamnotes).level = 1
            famnotes(numfamnotes).tag = 168
            famnotes(numfamnotes).data = "(" & upfirst(gedouttext(106)) & ") " & datanotetext
        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Copies the birth date with procdate applied; any remark is written right after it as a
    ''' level-2 note labelled gedouttext(98).
    ''' </summary>
    Private Sub proc_birtdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum 
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "(" & upfirst(gedouttext(98)) & ") " & datanotetext
            j = j + 1

        End If
    End Sub

    ''' <summary>
    ''' Christening date remarks go to the birth notes, as christening notes do.
    ''' </summary>
    Private Sub proc_chrdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        If datanotetext <> "" Then
            numbirtnotes += 1
            birtnotes(numbirtnotes).level = 2
            birtnotes(numbirtnotes).tag = 168
            birtnotes(numbirtnotes).data = "(" & upfirst(gedouttext(97)) & ") " & datanotetext

        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Burial date remarks go to the death notes, labelled gedouttext(101). proc_deatdate and
    ''' proc_cremdate below do the same with their own labels.
    ''' </summary>
    Private Sub proc_buridate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
        If datanotetext <> "" Then
            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = 168
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(101)) & ") " & datanotetext

        End If
    End Sub

    Private Sub proc_deatdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
        If datanotetext <> "" Then
            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = 168
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(99)) & ") " & datanotetext

        End If
    End Sub
    Private Sub proc_cremdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
        If datanotetext <> "" Then
            numdeatnotes += 1
            deatnotes(numdeatnotes).level = 2
            deatnotes(numdeatnotes).tag = 168
            deatnotes(numdeatnotes).data = "(" & upfirst(gedouttext(100)) & ") " & datanotetext

        End If
    End Sub

    ''' <summary>
    ''' Adoption, event and occupation dates allow ranges, and a remark goes right after the date
    ''' without a label.
    ''' </summary>
    Private Sub proc_indiadopdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'echte datum op basis van kleiner dan 
        recsout(j) = recsin(i)
        procdate(recsout(j).data, True)
        j = j + 1

        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "" & datanotetext
            j = j + 1

        End If
    End Sub

    Private Sub proc_evendate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'zit niet in inititiaze instellingen 
        recsout(j) = recsin(i)
        procdate(recsout(j).data, True)
        j = j + 1
        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "" & datanotetext
            j = j + 1

        End If
    End Sub

    Private Sub proc_occudate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        procdate(recsout(j).data, True)
        j = j + 1
        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "" & datanotetext
            j = j + 1

        End If

    End Sub
    Private Sub proc_residate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'zit niet in inititiaze instellingen 
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1

        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "" & datanotetext
            j = j + 1

        End If
    End Sub

    Private Sub proc_sourdate(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'zit niet in inititiaze instellingen 
        recsout(j) = recsin(i)
        procdate(recsout(j).data)
        j = j + 1
        If datanotetext <> "" Then
            recsout(j).level = 2
            recsout(j).tag = 168
            recsout(j).data = "" & datanotetext
            j = j + 1

        End If
    End Sub

    ''' <summary>
    ''' Loads the output settings from the ini file. A setting missing there gets its default, and
    ''' Val turns non-numeric text into 0.
    ''' </summary>
    Private Sub getinidata()
        Dim inival As String
        inival = gedini.getvalue("nomarroutprocopt_ald", fnameini)
        If inival Is Nothing Then
            nomarroutprocopt_ald = 2
        Else
            nomarroutprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("addsourcefacts_ald", fnameini)
        If inival Is Nothing Then
            addsourcefacts_ald = 2
        Else
            addsourcefacts_ald = Val(inival)
        End If

        inival = gedini.getvalue("melvilindatecommentprocopt_ald", fnameini)
        If inival Is Nothing Then
            melvilindatecommentprocopt_ald = 2
        Else
            melvilindatecommentprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("chrrelioutprocopt_ald", fnameini)
        If inival Is Nothing Then
            chrrelioutprocopt_ald = 2
        Else
            chrrelioutprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("fammarloutprocopt_ald", fnameini)
        If inival Is Nothing Then
            fammarloutprocopt_ald = 3
        Else
            fammarloutprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("fammarboutprocopt_ald", fnameini)
        If inival Is Nothing Then
            fammarboutprocopt_ald = 2
        Else
            fammarboutprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("multimedpathname_ald", fnameini)
        If inival Is Nothing Then
            multimedpathname_ald = "materiaal\"
        Else
            multimedpathname_ald = inival
        End If

        inival = gedini.getvalue("multimedpathprocopt_ald", fnameini)
        If inival Is Nothing Then
            multimedpathprocopt_ald = 1
        Else
            multimedpathprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("sourceformatprocopt_ald", fnameini)
        If inival Is Nothing Then
            sourceformatprocopt_ald = 2
        Else
            sourceformatprocopt_ald = Val(inival)
        End If

        inival = gedini.getvalue("multimedtooutput", fnameini)
        If inival Is Nothing Then
            multimedtooutput = 2
        Else
            multimedtooutput = Val(inival)
        End If
        inival = gedini.getvalue("addnoteitemreference_ald", fnameini)
        If inival Is Nothing Then
            addnoteitemreference_ald = 1
        Else
            addnoteitemreference_ald = Val(inival)
        End If

    End Sub

    ''' <summary>
    ''' Copies a time line with its tag changed to 56.
    ''' </summary>
    Private Sub proc_time(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        recsout(j).tag = 56
        j = j + 1
    End Sub

    ''' <summary>
    ''' Writes a media file path according to multimedpathprocopt_ald. Option 1 copies it and option
    ''' 2 keeps only the part after the last backslash. Option 3 asks for a folder each time, stores
    ''' the answer in the ini file and puts it before the file name, while option 4 uses the stored
    ''' folder without asking. Any other value, including -1 since the option is not asked for here,
    ''' writes nothing.
    ''' </summary>
    Private Sub proc_objefile(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Select Case multimedpathprocopt_ald
            Case 1
                recnochange(i, j, recsin, recsout)
            ' LastIndexOf is zero-based and Mid is one-based, hence the + 2. In "C:\foto\a.jpg"
            ' the last backslash is at 7, and Mid from 9 gives "a.jpg". A path whose only
            ' backslash is its first character is copied unchanged.
            Case 2
                If recsin(i).data.LastIndexOf("\") > 0 Then
                    recsout(j) = recsin(i)
                    recsout(j).data = Mid(recsin(i).data, recsin(i).data.LastIndexOf("\") + 2)
                    j = j + 1
                Else
                    recnochange(i, j, recsin, recsout)
                End If

            Case 3
                multimedpathname_ald = InputBox(varinlitteral(upfirst(getlanvalue(multimedpathname_ald_question, "multimedpathname_ald_question", filenametaal)), recsin(i).data), , multimedpathname_ald)
                gedini.setvalue("multimedpathname_ald", multimedpathname_ald, fnameini)
                If recsin(i).data.LastIndexOf("\") > 0 Then
                    recsout(j) = recsin(i)
                    recsout(j).data = (multimedpathname_ald & Mid(recsin(i).data, recsin(i).data.LastIndexOf("\") + 2))
                Else
                    recsout(j) = recsin(i)
                    recsout(j).data = (multimedpathname_ald & recsin(i).data)

                End If
                j = j + 1
            Case 4
                If recsin(i).data.LastIndexOf("\") > 0 Then
                    recsout(j) = recsin(i)
                    recsout(j).data = (multimedpathname_ald & Mid(recsin(i).data, recsin(i).data.LastIndexOf("\") + 2))
                Else
                    recsout(j) = recsin(i)
                    recsout(j).data = (multimedpathname_ald & recsin(i).data)

                End If
                j = j + 1
        End Select
    End Sub

    ''' <summary>
    ''' Copies a custom title line with its tag changed to 211.
    ''' </summary>
    Private Sub proc_indititl(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        recsout(j).tag = 211
        j = j + 1
    End Sub
    ''' <summary>
    ''' Adds an occupation note to the first tag-168 line found between the nearest earlier tag-173
    ''' line and j, joined with a space, so notes "a" and then "b" give "a b". The search back needs
    ''' a tag-173 line. Without such a note line, this line is copied instead.
    ''' </summary>
    Private Sub proc_occuNote(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim II2 As Int32 = j
        'positioneer op de occu
        While recsout(II2).tag <> 173
            II2 -= 1
        End While
        While recsout(II2).tag <> 168 And II2 <= j
            II2 += 1
        End While
        If recsout(II2).tag = 168 Then
            recsout(II2).data = recsout(II2).data & " " & recsin(i).data
        Else
            recnochange(i, j, recsin, recsout)
        End If

    End Sub

    Private Sub proc_Occu(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        j = j + 1
    End Sub
    Private Sub procfamchilpedi(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recnochange(i, j, recsin, recsout)
    End Sub
    ''' <summary>
    ''' Only stores the nickname; proc_inidend inserts it when the individual is closed.
    ''' </summary>
    Private Sub proc_indinick(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        indinick = recsin(i).data
    End Sub

    ''' <summary>
    ''' Resolves an object reference, that is data ending in "@". The key is the text from the first
    ''' "@" plus " OBJE", tried again with " PHOTO" when the lookup gives less than 1. The
    ''' referenced lines from slot 2 on are inserted after line i, their levels raised by line i's
    ''' level. Line i's data is then cleared and i stepped back, so the main loop copies line i and
    ''' then meets the inserted lines under paths such as "INDI OBJE FILE".
    ''' </summary>
    Private Sub proc_indiobje(ByRef i As Int32, ByRef j As Int32, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'verwerkt aangepast
        If Right(recsin(i).data, 1) = "@" Then
            Dim key As String = ((Mid(recsin(i).data, InStr(recsin(i).data, "@")) & " OBJE"))
            Dim m As Int32
            Dim og As Int32 = dsn
            Dim recs As Int32 = CType(gsets.dc(og).decoderefsnum(key), Int32)


            If recs < 1 Then
                key = ((Mid(recsin(i).data, InStr(recsin(i).data, "@")) & " PHOTO"))
                recs = CType(gsets.dc(og).decoderefsnum(key), Int32)
            End If
            recsin(i).data = ""
            Dim recsin3() As gedcomrec = gsets.dc(og).refsrecs(recs, True, dialect_out)
            For m = 2 To recsin3.GetUpperBound(0)
                insertgedcomrec(recsin, i + m - 1)
                recsin(i + m - 1) = recsin3(m)
                recsin(i + m - 1).level += recsin(i).level

            Next
            i = i - 1
        Else
            recnochange(i, j, recsin, recsout)
        End If
    End Sub

    ''' <summary>
    ''' A source bundle with a record count and its lines as text; proc_inidend receives an array of
    ''' these as its sources.
    ''' </summary>
    Public Structure sourrecs
        Dim numrecords As Int32
        Dim records() As String
    End Structure

    ''' <summary>
    ''' A source record to be placed under the output line whose "level TAGNAME" text equals linkto,
    ''' as proc_inidend does.
    ''' </summary>
    Public Structure sourrefrecs
        Dim linkto As String
        Dim sourrec As gedcomrec
    End Structure
End Module
