' Reads GEDCOM genealogy files into the per-dataset store gsets.dc(dsn) and then links the
' pointers between the stored records. A prescan pass counts level-0 records by kind and picks up
' the header's CHAR, SOUR and DEST values. The add routines each collect one level-0 record with
' its sub-lines through readinputline, send SOUR and NOTE lines through procnote_general, and
' store the result of convertrecsin. Through the ByRef regel they hand the next record's header
' line back to the caller. Both passes increment the class counters numpers, numfams and numrefs,
' and resolverefsfase1 later walks the stored persons, families and other records to resolve their
' pointers.
Imports gedcompare_7._3.gedcomset
Imports gedcompare_7._3.commonconstandstrucs
Imports System.IO

Partial Public Class readinput
    Public Sub perfprescan(dsn As Integer)
        Dim fs As FileStream
        Dim bs As StreamReader
        Dim eof As Boolean = False
        ' Destination and dialect are cleared so that a header without DEST or SOUR leaves them
        ' empty; encode is not cleared here.
        gsets.dc(dsn).destination = ""
        gsets.dc(dsn).dialect = ""
        fs = New FileStream(gsets.dc(dsn).filename, FileMode.Open, FileAccess.Read)
        ' The file is decoded with code page 850 during the prescan, whatever CHAR value the
        ' header declares.
        bs = New StreamReader(fs, System.Text.Encoding.GetEncoding(850))
        bs.BaseStream.Seek(0, SeekOrigin.Begin)
        numpers = 0
        numfams = 0
        numrefs = 0
        numphot = 0
        ' Here eof does not mean end of file. It means a line has already been read ahead by the
        ' HEAD loop, so the next pass must analyse regel without reading a new line.
        Do While bs.Peek > -1 Or eof
            If Not eof Then
                regel = bs.ReadLine.TrimStart()
            End If
            eof = False
            Select Case Left(regel, 6)                                                  'Analyse van de regel
                Case "0 HEAD"
                    ' Scans header sub-lines until the next level-0 line. Mid(regel, 8) drops the
                    ' seven-character prefix, so "1 CHAR ANSEL" gives "ANSEL".
                    Do While bs.Peek > -1
                        regel = bs.ReadLine.TrimStart()
                        If Left(regel, 1) = "0" Then Exit Do         'Als het eerste getal een nul is, dan is er een nieuw record begonnen
                        If Left(regel, 6) = "1 CHAR" Then gsets.dc(dsn).encode = Mid(regel, 8)
                        If Left(regel, 6) = "1 SOUR" Then gsets.dc(dsn).dialect = Mid(regel, 8)
                        If Left(regel, 6) = "1 DEST" Then gsets.dc(dsn).destination = Mid(regel, 8)
                    Loop
                    ' The loop stopped on a line that has been read but not yet analysed. This
                    ' flag makes the outer loop process that line instead of skipping it.
                    eof = True
                ' The trailer is neither counted nor analysed.
                Case "0 TRLR"
                Case Else
                    If Left(regel, 1) = "0" Then                      'Als het eerste getal een nul is, dan is er een nieuw record begonnen
                        ' LastIndexOf is zero-based and Mid is one-based, so +2 starts just after
                        ' the last space. For "0 @I1@ INDI" the last space is at 6, so Mid from 8
                        ' gives "INDI".
                        Dim srtl As String = Mid(regel.Trim, regel.LastIndexOf(" ") + 2)
                        If srtl = "INDI" Or srtl = "INDIVIDUAL" Then numpers += 1 : GoTo eind
                        If srtl = "FAM" Or srtl = "FAMILY" Then numfams += 1 : GoTo eind
                        ' Every other level-0 record, such as a note or source, is counted as a
                        ' reference block.
                        If Left(regel, 1) = "0" Then numrefs += 1 : GoTo eind
                    End If
            End Select
' GoTo eind jumps here so that after one count the remaining tests are skipped.
eind:
        Loop
        bs.Close()
        logsconsolelog("Voorscan van " & gsets.dc(dsn).fsname & " afgelopen", fnumlog, Nothing, False, False)
    End Sub
    Public Sub addfam(dsn As Integer, Optional recsin() As gedcomrec = Nothing, Optional ByRef regel As String = Nothing)
        Dim change As Boolean = False
        numfams += 1
        ' The family array grows only when the new count passes its upper bound, so a presized
        ' array from the prescan is reused.
        If numfams > gsets.dc(dsn).fams.GetUpperBound(0) Then
            ReDim Preserve gsets.dc(dsn).fams(numfams)         'Extra gedcomrecord toevoegen indien nodig
        End If

        ' With no lines supplied, the record is read from the input. regel holds its level-0 line
        ' on entry and, on return, the line that starts the next record or "EOF REACHED".
        If recsin Is Nothing Then
            ReDim Preserve recsin(1000)
            Dim recnum As Integer = 0
            recnum = recnum + 1
            fillrec(regel, recsin(recnum))
            regel = readinputline(dsn, channeldsn)

            Do Until regel = "EOF REACHED" Or Left$(regel, 1) = "0"  'Als het eerste getal een nul is, dan is er een nieuw record begonnen
                If regel <> "" Then
                    recnum = recnum + 1
                    fillrec(regel, recsin(recnum))
                End If
                regel = readinputline(dsn, channeldsn)
            Loop
            ' Options 2 and 3 add a pointer to a shared note and options 4 and 5 a pointer to a
            ' shared source. Both are built from TimeStr, so every record read in the same run
            ' gets the same tag.
            If procopt_commonsource = 2 Or procopt_commonsource = 3 Then
                recnum = recnum + 1
                fillrec("1 NOTE @commonnote" & TimeStr & "@", recsin(recnum))
            End If
            If procopt_commonsource = 4 Or procopt_commonsource = 5 Then
                recnum = recnum + 1
                fillrec("1 SOUR @commonnote" & TimeStr & "@", recsin(recnum))
            End If
            ReDim Preserve recsin(recnum)   'Het record naar de exacte lengte teruglezen
        End If

        Dim recs(1100) As gedcomrec
        Dim i As Integer = 1
        Dim ii As Integer = 0
        ' Slot 0 is unused; the lines run from index 1. Non-SOUR/NOTE lines are copied in order
        ' into recs, using ii as the write cursor. SOUR and NOTE lines are handed to
        ' procnote_general with both cursors instead of being copied directly.
        Do While i <= recsin.GetUpperBound(0)
            If recsin(i).tag = gedtags.TSOUR Or recsin(i).tag = gedtags.TNOTE Then
                procnote_general(i, ii, recsin, recs, dsn, False)  'False = eerste aanroep. Als een 2de keer aangeroepen, dan true
                i += 1
            Else
                ii += 1
                recs(ii) = recsin(i)
                i += 1
            End If
        Loop
        ' This trims recs to the ii lines written, so convertrecsin sees no empty trailing slots.
        ReDim Preserve recs(ii)
        gsets.dc(dsn).fams(numfams).recs = convertrecsin(recs, dsn)  'lees het record in
        ' The id comes from the data field of the first line, which is the level-0 header.
        gsets.dc(dsn).fams(numfams).id = recsin(1).data
        gsets.dc(dsn).fams(numfams).orgdsn = dsn
    End Sub

    Public Sub addref(dsn As Integer, soort As String, name As String, text As String)
        Dim gedtag As String
        Dim gedcomrecsrt As String
        numrefs += 1
        ' The reference array is always resized to exactly numrefs entries, so each call adds one
        ' slot.
        ReDim Preserve gsets.dc(dsn).refs(numrefs)         'Extra gedcomrecord toevoegen indien nodig
        gsets.dc(dsn).refs(numrefs) = New refrecords
        With gsets.dc(dsn).refs(numrefs)
            ' The array has upper bound 2, giving slots 1 and 2 for the two lines; slot 0 is
            ' unused.
            .recs = New commonconstandstrucs.gedcomrec(2) {}
            gedtag = "CONT"
            gedcomrecsrt = "0 @" & name & "@ " & soort
            fillrec(gedcomrecsrt, .recs(1))
            gedcomrecsrt = "1 " & gedtag & " " & text
            fillrec(gedcomrecsrt, .recs(2))
            .id = "@" & name & "@ " & soort
            .resolved = False
            .origid = .id
            .analyse(dsn)
        End With
    End Sub
    ''' <summary>
    ''' Reads a reference record, or takes the lines given in recsin, and stores it the same way
    ''' addperson and addfam do. No common note or source pointer is appended here.
    ''' </summary>
    Public Sub addref(dsn As Integer, Optional recsin() As gedcomrec = Nothing, Optional ByRef regel As String = Nothing)
        numrefs += 1
        ReDim Preserve gsets.dc(dsn).refs(numrefs)         'Extra gedcomrecord toevoegen indien nodig
        gsets.dc(dsn).refs(numrefs) = New refrecords
        With gsets.dc(dsn).refs(numrefs)
            If recsin Is Nothing Then
                ReDim .recs(10000)
                Dim recnum As Integer = 0
                recnum = recnum + 1
                fillrec(regel, .recs(recnum))
                regel = readinputline(dsn, channeldsn)
                Dim toevoeging As Integer

                Do Until regel = "EOF REACHED" Or Left$(regel, 1) = "0"  'Als het eerste getal een nul is, dan is er een nieuw record begonnen
                    If regel <> "" Then
                        toevoeging = 1
                        recnum = recnum + 1
                        fillrec(regel, .recs(recnum))
                    End If
                    regel = readinputline(dsn, channeldsn)
                Loop
                ReDim Preserve .recs(recnum)   'Het record naar de exacte lengte teruglezen
            Else : .recs = recsin
            End If
            ' The work buffer keeps at least 100 spare slots past the input length, with a minimum
            ' upper bound of 1000.
            Dim recs(Math.Max(1000, .recs.GetUpperBound(0) + 100)) As gedcomrec
            Dim i As Integer = 1
            Dim ii As Integer = 0
            Do While i <= .recs.GetUpperBound(0)
                If .recs(i).tag = gedtags.TSOUR Or .recs(i).tag = gedtags.TNOTE Then
                    procnote_general(i, ii, .recs, recs, dsn, False)  'False = eerste aanroep. Als een 2de keer aangeroepen, dan true
                    i += 1
                Else
                    ii += 1
                    recs(ii) = .recs(i)
                    i += 1
                End If
            Loop
            ReDim Preserve recs(ii)
            .recs = convertrecsin(recs, dsn)
            ' The enum names carry a one-letter prefix, which Mid from 2 removes. A first line
            ' with data "@N1@" and tag TNOTE gives id "@N1@ NOTE", the same form the other
            ' overload builds.
            .id = .recs(1).data & " " & Mid$([Enum].GetName(GetType(gedtags), .recs(1).tag), 2)
            .origid = .id
            For r As Integer = 1 To .recs.GetUpperBound(0)
                ' When the first line is a HEAD or TRLR header, the sub returns before analyse
                ' runs.
                If .recs(1).toprintline = "0 HEAD" Or .recs(1).toprintline = "0 TRLR" Then Exit Sub
                .origid = .id
            Next
            .analyse(dsn)
        End With
    End Sub
    ''' <summary>
    ''' Works like addfam but for persons. Here recsin is ByRef, so a caller that passes Nothing
    ''' gets back the array that was read.
    ''' </summary>
    Public Sub addperson(ByVal dsn As Integer, Optional ByRef recsin() As gedcomrec = Nothing, Optional ByRef regel As String = Nothing)
        Dim change As Boolean = False
        numpers += 1
        If numpers > gsets.dc(dsn).pers.GetUpperBound(0) Then
            ReDim Preserve gsets.dc(dsn).pers(numpers)         'Extra gedcomrecord toevoegen indien nodig
        End If

        If recsin Is Nothing Then
            ReDim Preserve recsin(1000)
            Dim recnum As Integer = 0
            recnum = recnum + 1
            fillrec(regel, recsin(recnum))
            regel = readinputline(dsn, channeldsn)

            Do Until regel = "EOF REACHED" Or Left$(regel, 1) = "0"  'Als het eerste getal een nul is, dan is er een nieuw record begonnen
                If regel <> "" Then
                    recnum = recnum + 1
                    fillrec(regel, recsin(recnum))
                End If
                regel = readinputline(dsn, channeldsn)
            Loop
            If procopt_commonsource = 2 Or procopt_commonsource = 3 Then
                recnum = recnum + 1
                fillrec("1 NOTE @commonnote" & TimeStr & "@", recsin(recnum))
            End If
            If procopt_commonsource = 4 Or procopt_commonsource = 5 Then
                recnum = recnum + 1
                fillrec("1 SOUR @commonnote" & TimeStr & "@", recsin(recnum))
            End If
            ReDim Preserve recsin(recnum)   'Het record naar de exacte lengte teruglezen
        End If

        Dim recs(1100) As gedcomrec
        Dim i As Integer = 1
        Dim ii As Integer = 0
        Do While i <= recsin.GetUpperBound(0)
            If recsin(i).tag = gedtags.TSOUR Or recsin(i).tag = gedtags.TNOTE Then
                procnote_general(i, ii, recsin, recs, dsn, False)  'False = eerste aanroep. Als een 2de keer aangeroepen, dan true
                i += 1
            Else
                ii += 1
                recs(ii) = recsin(i)
                i += 1
            End If
        Loop
        ReDim Preserve recs(ii)
        gsets.dc(dsn).pers(numpers).recs = convertrecsin(recs, dsn)  'lees het record in
        gsets.dc(dsn).pers(numpers).id = recsin(1).data
        gsets.dc(dsn).pers(numpers).orgdsn = dsn
    End Sub

    Public Sub resolverefsfase1(dsn As Integer, ByRef added As Boolean)
        ' When no person, family or reference count has changed since the last run, the pointers
        ' were already checked and nothing is done.
        If gsets.dc(dsn).numfatlastpoinchack = gsets.dc(dsn).numrelations _
            And gsets.dc(dsn).numratlastpoinchack = gsets.dc(dsn).numrefblocks _
            And gsets.dc(dsn).numpatlastpoinchack = gsets.dc(dsn).numpersons Then Exit Sub
        Dim reslv As Boolean = True
        While reslv
            reslv = False
            With gsets.dc(dsn)
                Dim i As Integer
                Dim bval As Boolean = False
                For i = 1 To .numpersons
                    ' An id ending in "#" marks a record that is already resolved, the same test
                    ' perresolve applies, so it is skipped.
                    If Right(.pers(i).id, 1) <> "#" Then
                        ' The status bar is updated at record 1 and then every 250 records.
                        ' Integer division makes i \ 250 * 250 equal i only for multiples of 250,
                        ' so 500 updates and 501 does not.
                        If i = 1 Or i \ 250 * 250 = i Then logsstatusbarupd(gsets.dc(dsn).fsname, taalfile.getvalue("_checkingpointers", Nothing), taalfile.getvalue("_person", Nothing) & " " & i.ToString & " " & taalfile.getvalue("_outof", Nothing) & " " & .numpersons.ToString)
                        perresolve(dsn, i)
                    End If
                Next

                For i = 1 To .numrelations
                    If Right(.fams(i).id, 1) <> "#" Then
                        If i = 1 Or i \ 250 * 250 = i Then logsstatusbarupd(gsets.dc(dsn).fsname, taalfile.getvalue("_checkingpointers", Nothing), taalfile.getvalue("_relation", Nothing) & " " & i.ToString & " " & taalfile.getvalue("_outof", Nothing) & " " & .numrelations.ToString)
                        reslv = False
                        famresolve(dsn, i)
                    End If
                Next

                For i = 1 To .numrefblocks
                    If Right(.refs(i).id, 1) <> "#" Then
                        If i = 1 Or i \ 250 * 250 = i Then logsstatusbarupd(gsets.dc(dsn).fsname, taalfile.getvalue("_checkingpointers", Nothing), taalfile.getvalue("_otherdata", Nothing) & " " & i.ToString & " " & taalfile.getvalue("_outof", Nothing) & " " & .numrefblocks.ToString)
                        refresolve(dsn, i)
                    End If
                Next
                ' The added flag is raised when no person id table exists yet and persons are
                ' present, or when the person count differs from the table's upper bound.
                If .persids Is Nothing Then
                    If .numpersons > 0 Then added = True
                    .decodepersnum(.pers(1).id, False)
                Else
                    If .numpersons <> .persids.GetUpperBound(0) Then added = True
                End If
            End With
        End While
        ' The counts are saved so that the next call can take the early exit when nothing new was
        ' added.
        gsets.dc(dsn).numfatlastpoinchack = gsets.dc(dsn).numrelations
        gsets.dc(dsn).numratlastpoinchack = gsets.dc(dsn).numrefblocks
        gsets.dc(dsn).numpatlastpoinchack = gsets.dc(dsn).numpersons
        logsstatusbarupd("", "", "")  'Statusbar leegmaken
    End Sub

    Public Sub perresolve(dsn As Integer, ByRef persno As Integer)
        With gsets.dc(dsn)
            ' A record with no lines, or one already marked resolved with "#", is left untouched.
            If .pers(persno).numrecords = 0 Or Right(.pers(persno).id, 1) = "#" Then Exit Sub 'Afbreken bij null-records of als al opgelost
            ' The changes made here and the restore after the loop bracket the pointer work, so
            ' the two calls must stay paired around it.
            change_dub_at_sign(.pers(persno).recs, .pers(persno).numrecords)
            ' Starts at 2 to skip the level-0 line, which holds the record's own id and not a
            ' pointer.
            Dim t As Integer = 2
            Do While t <= .pers(persno).numrecords
                Select Case .pers(persno).recs(t).tag
                    Case gedtags.TFAMC, gedtags.TFAMS
                        resolvefamcs(dsn, persno, .pers(persno).recs(t))
                    Case Else
                        ' The data is treated as a pointer only when it starts with "@" and has
                        ' another "@" from the third character on. "@S1@" matches, while "@@" does
                        ' not.
                        If Left(.pers(persno).recs(t).data, 1) = "@" AndAlso InStr(Mid(.pers(persno).recs(t).data, 3), "@") > 0 Then
                            Select Case resolverefs(dsn, .pers(persno).recs(t))
                                Case Is <= 0 'Geen pointer gevonden
                                    ' A pointer that resolverefs cannot match, meaning a result of
                                    ' zero or less, is removed from the person's lines.
                                    removegedcomrec(.pers(persno).recs, t)
                            End Select
                        End If
                End Select
                t += 1
            Loop
            restore_dub_at_sign(.pers(persno).recs, .pers(persno).numrecords)
        End With
    End Sub

End Class
