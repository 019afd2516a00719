' Reads a GEDCOM file one line per call. Each level-0 record is first gathered, with all its
' deeper lines, into the shared buffer inbuf and repaired there; its lines are then handed out one
' at a time, with rewrites that depend on the tag. State kept between calls lives in fields: hs
' holds the current line, nexttoread holds the level-0 line that ended the previous record, and
' inbufpos and inbuflen are the cursor and size of the buffered record. For each record,
' readinputline calls proccsta for the Reunion dialect, then procconc to fold or rewrite CONC and
' CONT lines, then conversion_in_legacy for Legacy. change_dub_at_sign and restore_dub_at_sign
' work as a pair that masks and unmasks @ signs in parsed data, while famextra and chilextra add
' an empty family and a CHIL link to gsets.dc(dsn).
Partial Public Class readinput


    ''' <summary>
    ''' Returns the next processed line of open file filenum, or "EOF REACHED" once the file is at
    ''' its end and the buffered record has been handed out; filenum must be open for the VB
    ''' LineInput/EOF/Loc functions.
    ''' </summary>
    Function readinputline(ByVal dsn As Integer, ByRef filenum As Integer) As String

        Dim concatstuff, aa As String, i As Integer
        Dim b As Boolean
        Dim g As commonconstandstrucs.gedcomrec
        Dim oldtag, patstr As String

        ' Loc is 0 only before the first read, so this block runs once per file: it skips leading
        ' blank lines and keeps the first real line as the start of the first record.
        If Loc(filenum) = 0 Then
            hs = LineInput(filenum).TrimStart()

            Do While (hs = "" And EOF(filenum) = False)
                hs = LineInput(filenum).TrimStart()
                maakkortetags(hs)
            Loop

            nexttoread = hs
            inbufpos = 0 'nullen
            inbuflen = 0

        End If
        ' A new record is read only when every buffered line has been handed out.
        If Loc(filenum) = 0 Or inbufpos = inbuflen Then


            If EOF(filenum) = True Then Return "EOF REACHED"

            ' Slot 0 is unused; record lines start at index 1, and the first slot is filled with
            ' the level-0 line kept from the previous read.
            ReDim inbuf(500)
            inbufpos = 1

            ' The body ends in Exit Do, so it runs a single pass; the inner Exit Do leaves early
            ' when the next level-0 line is met.
            Do While inbufpos <= 1

                inbuf(inbufpos) = nexttoread

                While EOF(filenum) = False

                    hs = LineInput(filenum).TrimStart()
                    ' Blank lines and lines whose tag at positions 3-6 is RESN are skipped and
                    ' never enter the buffer.
                    While (hs = "" Or Mid(hs, 3, 4) = "RESN") And EOF(filenum) = False
                        hs = LineInput(filenum).TrimStart()
                    End While
                    If EOF(filenum) = False Then

                        b = False
                        ' A line that does not begin with a digit (IndexOfAny gives -1 or a later
                        ' position) is treated as wrapped text, so "1 NOTE first" followed by
                        ' "part two" becomes "1 NOTE first part two".
                        If hs.IndexOfAny("0123456789") <> 0 Then
                            hs = hs.Trim
                            If inbufpos >= 1 Then
                                inbuf(inbufpos) = inbuf(inbufpos) & " " & hs
                            End If
                            b = True
                        Else
                            ' After the header, a line that fillrec parses so that its data equals
                            ' everything after the first character is also glued to the previous
                            ' line, and this is logged.
                            If pastheader = True Then
                                fillrec((hs), g)
                                If g.data = Mid(hs, 2) Then
                                    hs = hs.Trim
                                    logsconsolelog(" De regel is achter de vorige geplakt", cDeclares.fnumlog, Nothing, True, False)
                                    If inbufpos >= 1 Then
                                        inbuf(inbufpos) = inbuf(inbufpos) & " " & hs
                                    End If
                                    b = True
                                End If
                            End If
                        End If
                        If b = False Then

                            maakkortetags(hs)

                            ' Deeper lines join the current record, and the buffer grows by 500
                            ' slots when it is full.
                            If Left((hs), 1) <> "0" Then
                                inbufpos = inbufpos + 1
                                If inbufpos > UBound(inbuf) Then
                                    ReDim Preserve inbuf(UBound(inbuf) + 500)
                                End If
                                inbuf(inbufpos) = hs
                            Else
                                ' A level-0 line closes the record and is kept for the next call's
                                ' inbuf(1).
                                nexttoread = hs
                                Exit Do
                            End If

                        End If
                    End If

                End While
                Exit Do
            Loop
            aa = inbuf(1)
            'controleren of extra id netjes geformatteerd is
            ' Text after the tag of a record with an id ("0 @N1@ NOTE text") moves to a new
            ' level-1 line right below the 0-line; maakkortetags left a blank after every line.
            If Left((aa), 1) = "0" AndAlso Mid(aa, 3, 1) = "@" Then
                ' Example: "0 @N1@ NOTE some text" gives IndexOf("@",3)=5, so Mid from 8 yields
                ' "NOTE some text"; inbuf(2) becomes "1 NOTE some text" and inbuf(1) is cut to "0
                ' @N1@ NOTE ".
                concatstuff = Mid(aa, aa.IndexOf("@", 3) + 3).Trim
                If InStr(concatstuff, " ") > 0 Then
                    insertline(inbuf, 2, inbufpos, 1)
                    inbuf(2) = Val(Left((aa), 1) + 1).ToString & " " & concatstuff & Mid(aa, InStr(aa, concatstuff) + Len(concatstuff) + 1)
                    concatstuff = Left(concatstuff, InStr(concatstuff, " ") - 1)
                    aa = Left(aa, InStr(aa, concatstuff) + Len(concatstuff))
                    inbuf(1) = aa
                End If
            End If

            ' Cuts the buffer to the lines used; inbuflen is the end mark tested above.
            ReDim Preserve inbuf(inbufpos)
            inbuflen = inbufpos

            ' A record made of only its level-0 line skips the dialect and CONC/CONT passes and is
            ' only logged.
            If inbuflen > 1 Then


                If gsets.dc(dsn).dialect.ToUpper = "REUNION" Then proccsta(inbuf, inbuflen, dsn)

                procconc(inbuf, inbuflen, dsn)
                If gsets.dc(dsn).dialect.ToUpper = "LEGACY" Then conversion_in_legacy(inbuf)
            Else
                logsconsolelog("No data follows record '" & inbuf(1) & "'. This record is discarded (and may be reported missing later on.", 0, "consist", True, False)

            End If
            ' Zero here makes the increment below hand out inbuf(1) first.
            inbufpos = 0
        End If
        inbufpos += 1
        hs = inbuf(inbufpos)


        ' A FAMC/FAMS/HUSB/WIFE/CHIL line of length 6 to 9 carries at most three data characters;
        ' for example "1 HUSB" becomes "1 ERR Data following tag to short in record '1 HUSB' ".
        ' Length 5 or less is not checked.
        Select Case Len(hs)
            Case Is >= 5
                If Len(hs) = 5 Then Exit Select
                Select Case Len(hs)
                    Case 6, 7, 8, 9
                        patstr = Mid(hs, 3, 4)
                        If patstr = "FAMC" OrElse patstr = "FAMS" OrElse patstr = "HUSB" OrElse patstr = "WIFE" OrElse _
                           patstr = "CHIL" Then
                            ' Level-3 CHIL and FAMC lines are exempt from the length check.
                            If Not (Left(hs, 1) = "3" And (Mid(hs, 3, 4) = "CHIL" Or Mid(hs, 3, 4) = "FAMC")) Then
                                logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_datatoshort", Nothing) & " '" & hs, 0, "consist", True, False)
                                hs = Left(hs, 2) & "ERR Data following tag to short in record '" & hs & "' "
                            End If
                        End If
                    Case Else

                End Select
        End Select


        ' The tag is read as positions 3-6, which assumes a one-digit level; three-letter tags
        ' keep a trailing blank, so AGE is compared after TrimEnd.
        oldtag = Mid(hs, 3, 4)

        If oldtag = "DATE" Then

            patstr = Mid(hs, 8).Trim
            ' Angle brackets around a date are dropped: "2 DATE <1 JAN 1900>" becomes "2 DATE 1
            ' JAN 1900".
            If patstr.StartsWith("<") And patstr.EndsWith(">") Then
                patstr = Mid(patstr, 2, Len(patstr) - 2).Trim
                hs = Left(hs, 7) & patstr
            End If

        ElseIf oldtag = "PLAC" Then

            patstr = Mid(hs, 8).Trim
            If patstr.StartsWith("<") And patstr.EndsWith(">") Then
                patstr = Mid(patstr, 2, Len(patstr) - 2).Trim
                hs = Left(hs, 7) & patstr
            End If
            ' A leading "of" is dropped from the place, so "2 PLAC <of Leiden>" ends as "2 PLAC
            ' Leiden".
            If patstr.ToLower.StartsWith("of,") Or patstr.ToLower.StartsWith("of ") Then
                patstr = Mid(patstr, 4).Trim
                hs = Left(hs, 7) & patstr
            End If
        ElseIf oldtag.TrimEnd = "AGE" Then
            ' "2 AGE 34" becomes "2 NOTE  Leeftijd 34", since Mid from 7 starts at the age value.
            hs = Left(hs, 1) & " NOTE  Leeftijd " & Mid(hs, 7)
        ElseIf oldtag = "TIME" Then
        Else
            If oldtag = "DEAT" Then
                ' Any data on a DEAT line is replaced: "1 DEAT 1900" becomes "1 DEAT Y".
                hs = Left(hs, 6) & " Y"
            ElseIf oldtag = "TYPE" Then
                hs = Left(hs, 6) & Mid(hs, 7).ToLower
            ElseIf oldtag = "MARS" Then
                ' MARS becomes MARR, and "2 TYPE Partners" is inserted right after it whatever the
                ' MARS level is; inbuflen grows so the next call hands out the inserted line.
                Mid(hs, 3, 4) = "MARR"
                insertline(inbuf, inbufpos + 1, -1, 1)
                inbuflen += 1
                inbuf(inbufpos + 1) = "2 TYPE Partners"
            End If
        End If
        ' For FTW, any non-record line whose tag, prefixed with "T", is not a gedtags name is kept
        ' under _SCHEMASOLVE, so "1 _MILT text" becomes "1 _SCHEMASOLVE _MILT text".
        If (gsets.dc(dsn).dialect = "FTW" Or gsets.dc(dsn).destination = "FTW") And pastheader Then
            If Mid(hs, 3, 1) <> "@" Then
                aa = Mid(hs, 3)
                If InStr(aa, " ") > 0 Then aa = Left(aa, InStr(aa, " "))
                Try
                    'wordt de constante gevonden?
                    i = [Enum].Parse(GetType(commonconstandstrucs.gedtags), "T" & aa)
                Catch
                    hs = Left(hs, 1) & " _SCHEMASOLVE " & Mid(hs, 3)

                End Try
            End If
        End If

        Return hs

    End Function


    ''' <summary>
    ''' Masks @ signs in the data of recs(1..recscount) so later parsing does not take them for
    ''' pointers; restore_dub_at_sign must run afterwards over the same records.
    ''' </summary>
    Sub change_dub_at_sign(ByRef recs() As gedcomrec, ByRef recscount As Integer)

        Dim pos As Integer
        Dim i As Integer

        For i = 1 To recscount
            ' Doubled signs are replaced first so that "@@" does not turn into two single-sign
            ' markers; neither marker contains "@", so both loops end.
            pos = InStr(recs(i).data, "@@")
            Do While pos > 0
                recs(i).data = Left(recs(i).data, pos - 1) & "$€€$" & Mid(recs(i).data, pos + 2)
                pos = InStr(recs(i).data, "@@")
            Loop
            ' Data that begins with "@" keeps its single signs; only doubled ones are masked.
            If Left(recs(i).data, 1) <> "@" Then 'record can't start with @ because it is the first 
                ' one on the line
                pos = InStr(recs(i).data, "@")
                Do While pos > 0

                    recs(i).data = Left(recs(i).data, pos - 1) & "$€##€$" & Mid(recs(i).data, pos + 1)
                    pos = InStr(recs(i).data, "@")

                Loop

            End If
        Next i

    End Sub

    ''' <summary>
    ''' Reverses change_dub_at_sign: "$€€$" becomes "@@" and "$€##€$" becomes "@", using the marker
    ''' lengths 4 and 6 to skip the replaced text.
    ''' </summary>
    Sub restore_dub_at_sign(ByRef recs() As gedcomrec, ByRef recscount As Integer)

        Dim pos As Integer
        Dim i As Integer

        For i = 1 To recscount

            pos = InStr(recs(i).data, "$€€$")
            Do While pos > 0
                recs(i).data = Left(recs(i).data, pos - 1) & "@@" & Mid(recs(i).data, pos + 4)
                pos = InStr(recs(i).data, "$€€$")
            Loop
            pos = InStr(recs(i).data, "$€##€$")
            Do While pos > 0

                recs(i).data = Left(recs(i).data, pos - 1) & "@" & Mid(recs(i).data, pos + 6)
                pos = InStr(recs(i).data, "$€##€$")
            Loop
        Next i

    End Sub

    ''' <summary>
    ''' Moves each CSTA line that follows a CHIL line out of the family record and into the person
    ''' record whose first line's data equals the child id; recscount shrinks by one for each line
    ''' removed.
    ''' </summary>
    Sub proccsta(ByRef records() As String, ByRef recscount As Integer, ByRef dsn As Integer)

        Dim id As String
        Dim i, j As Integer

        For i = 1 To recscount - 1
            If Mid(records(i), 3, 4) = "CHIL" Then

                Do While (Mid(records(i + 1), 3, 4) = "CSTA")

                    ' The id is the text after the last blank, so "1 CHIL @I5@" gives "@I5@".
                    id = Mid((records(i)), (records(i)).LastIndexOf(" ") + 2)

                    For j = 1 To numpers
                        ' Searches persons 1 to numpers; the CSTA line is stored after that
                        ' person's last record and removed here.
                        If gsets.dc(dsn).pers(j).recs(1).data = id Then

                            gsets.dc(dsn).pers(j).records(gsets.dc(dsn).pers(j).numrecords + 1) = (records(i + 1))
                            gsets.dc(dsn).pers(j).recs(gsets.dc(dsn).pers(j).numrecords).level = 1

                            removestring(records, i + 1)
                            recscount -= 1
                            If i <> recscount Then Continue Do Else Exit For
                        End If
                    Next
                    ' A loop index beyond numpers means no person matched; the CSTA line is logged
                    ' and dropped anyway.
                    If j > numpers Then
                        logsconsolelog("Fout bij verwerken CSTA record voor persoon met ID " & id & ". Persoon niet gevonden", 0, Nothing, True, False)
                        removestring(records, i + 1)
                        recscount -= 1

                    End If
                    ' Stops when the CHIL line has become the last line, so records(i + 1) is
                    ' never read beyond the record.
                    If i = recscount Then Exit Do
                Loop
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Folds and rewrites CONC/CONT continuation lines of one buffered record in place, with
    ''' branches for the FTW, SDL and HAZA dialects, then shrinks records to the new recscount.
    ''' </summary>
    Sub procconc(ByRef records() As String, ByRef recscount As Integer, ByRef dsn As Integer)

        'plakt CONC- en CONT-regels achter de voorgaande regel
        Dim concatstuff, lineid, dia As String
        Dim i As Integer

        Dim reccnt As Integer
        ' Runs backwards so removing an empty line does not skip the line after it.
        For i = recscount To 1 Step -1

            records(i) = records(i).TrimStart()
            If records(i) = "" Then removeline(records, i, -1, 1)

        Next i


        ' A level-0 line ending in NOTE has its second line forced to "2 CONC" and its CONT lines
        ' given level 2.
        If (Left(records(1), 1) = "0") Then
            If Right(records(1), 4) = "NOTE" Then
                Mid(records(2), 1, 6) = "2 CONC"

                For i = 3 To recscount
                    If Mid(records(i), 3, 4) = "CONT" Then Mid(records(i), 1, 6) = "2 CONT"

                Next i
            End If
        End If

        If Mid(records(1), 3, 1) = "@" Or (records(1)).LastIndexOf(" ") = 1 Then
            If Mid(records(2), 3, 4) = "CONC" Then
                Mid(records(2), 3, 4) = "CONT"
            End If
        End If

        If gsets.dc(dsn).dialect = "FTW" Then
            i = 1
            Do While i < recscount
                dia = Mid(records(i), 3, 4)

                If dia = "SOUR" Then
                    If (Mid(records(i + 1), 3, 4) = "CONC") Then
                        ' With concnoblank = 2, Mid from 8 drops the blank after CONC ("2 CONC
                        ' abc" adds "abc"); otherwise Mid from 7 keeps it (" abc").
                        If (concnoblank = 2) And Len(records(i)) >= 7 Then
                            records(i) = records(i) & Mid(records(i + 1), 8)
                        Else
                            records(i) = records(i) & Mid(records(1 + i), 7)
                        End If
                        removeline(records, i + 1, -1, 1)
                        recscount -= 1
                    End If
                End If
                i += 1
            Loop
        End If

        ' Removes one of two blanks after the tag: "1 NOTE  text" becomes "1 NOTE text".
        If gsets.dc(dsn).dialect = "SDL" Or gsets.dc(dsn).dialect = "Stamboom De Luxe" Then
            For i = 1 To recscount
                dia = Mid(records(i), 3, 4)
                If dia = "NOTE" OrElse dia = "CONC" OrElse dia = "CONT" Then
                    If Mid(records(i), 8, 1) = " " Then
                        records(i) = Left(records(i), 6) & Mid(records(i), 8)
                    End If
                End If
            Next i
        End If

        ' HAZA folds every deeper CONT and CONC line into the NOTE line itself; CONT text is
        ' appended with its blank and no line break.
        If Left(gsets.dc(dsn).dialect, 4).ToUpper = "HAZA" Then
            i = 1
            Do While i <= recscount - 1
                If Mid(records(i), 3, 4) = "NOTE" AndAlso i < recscount Then

                    reccnt = 1
                    ' Compares one-digit levels with Val; the first line at the NOTE's level or
                    ' higher ends the fold.
                    Do While Val(Left(records(i + reccnt), 1)) >= (Val(Left(records(i), 1)) + 1)

                        dia = Mid(records(i + reccnt), 3, 4)
                        If dia = "CONT" Then
                            records(i) = records(i) & Mid(records(i + reccnt), 7)
                            removeline(records, i + reccnt, -1, 1)
                            recscount -= 1

                        ElseIf dia = "CONC" Then
                            ' A CONC with no data still adds one blank to the NOTE.
                            If Len(records(i + reccnt)) <= 6 Then records(i) = records(i) & " "

                            If (concnoblank = 2) And Len(records(i + reccnt)) >= 7 Then
                                records(i) = records(i) & Mid(records(i + reccnt), 8)
                            Else
                                records(i) = records(i) & Mid(records(i + reccnt), 7)
                            End If
                            removeline(records, i + reccnt, -1, 1)
                            recscount -= 1
                        Else
                            Exit Do
                        End If
                        If i + reccnt > recscount Then Exit Do
                    Loop
                    ' Lines are removed, so reccnt stays 1 and i is unchanged here before the step
                    ' below.
                    i = i + reccnt - 1
                End If
                i += 1
            Loop
        Else

            ' Stops one line early because each step reads records(i + 1).
            i = 1
            Do While i <= recscount - 1 'vanaf recs na header
                reccnt = 1

                Select Case Mid(records(i), 3, 4)
                    ' ADDR and RESI lines keep their continuation lines untouched.
                    Case "ADDR", "RESI"
                    Case "NOTE"
                        dia = Mid(records(i + 1), 3, 4)
                        If dia <> "CONT" Then
                            ' A CONC after a NOTE is merged; i is lowered so the same NOTE is
                            ' checked again for another CONC. CONT lines stay.
                            If dia = "CONC" Then
                                If Len(records(i)) <= 6 Then records(i) = records(i) & " "

                                If (concnoblank = 2) And Len(records(i)) >= 7 Then
                                    records(i) = records(i) & Mid(records(i + 1), 8)
                                Else
                                    records(i) = records(i) & Mid(records(1 + i), 7)
                                End If
                                removeline(records, i + 1, -1, 1)

                                recscount -= 1
                                i += -1
                            End If
                        End If

                    Case Else

                        dia = Mid(records(i + 1), 3, 4)

                        ' A CONT becomes a sibling line with the parent's level and tag, so "1
                        ' TEXT a" and "2 CONT b" give lineid "1 TEXT " and "1 TEXT  b".
                        If dia = "CONT" Then

                            If InStr(records(i), "@") = 3 Then
                                concatstuff = "1 " & Mid(records(1), (records(1).Trim).LastIndexOf(" ") + 2)
                            Else
                                concatstuff = Left(records(i), 2 + (Mid((records(i)), 3)).IndexOf(" ") - 1)
                            End If

                            If i = 1 Then
                                lineid = concatstuff
                            Else
                                If Mid(records(i), 3).IndexOf(" ") < 0 Then
                                    lineid = records(i)

                                Else
                                    lineid = Left(records(i), 2) & Mid(records(i), 3, Mid(records(i), 3).IndexOf(" ") + 1)
                                End If
                            End If


                            records(i + 1) = lineid & " " & Mid(records(i + 1), 8)
                        ElseIf dia = "CONC" Then

                            If Len(records(i)) <= 6 Then records(i) = records(i) & " "

                            If (concnoblank = 2) And Len(records(i)) >= 7 Then
                                records(i) = records(i) & Mid(records(i + 1), 8)
                            Else
                                records(i) = records(i) & Mid(records(1 + i), 7)
                            End If

                            removeline(records, i + 1, -1, 1)
                            recscount -= 1
                            ' Lowering i makes the same line absorb any further CONC lines.
                            i += -1


                        End If
                End Select
                i += 1
            Loop
        End If

        ' Drops the slots freed by removed lines so the array length matches recscount.
        ReDim Preserve records(recscount)
    End Sub

    ''' <summary>
    ''' Appends an empty family to data set dsn, with one level-0 FAM line whose data is idextra,
    ''' counts it in numrelations and numunknownsadded, and returns decodefamsnum's result for
    ''' idextra.
    ''' </summary>
    Function famextra(ByVal dsn As Integer, ByRef reason As String, ByRef idextra As String) As Integer

        Dim i As Integer

        With gsets.dc(dsn)
            ' The new family goes one past the current upper bound of fams.
            i = .fams.GetUpperBound(0) + 1
            .numrelations += 1
            ReDim Preserve .fams(i)
            .fams(i) = New gedcomset.famrecords

            numunknownsadded += 1

            'lege FAM-rec aanmaken voor onbekende relatie.

            .fams(i).chilcnt = 0
            .fams(i).numrecords = 1
            .fams(i).id = idextra

            .fams(i).origid = idextra
            .fams(i).maybegay = 0
            ' recs starts at index 1, leaving room for lines inserted later.
            ReDim Preserve .fams(i).recs(1) 'starting at one for inserting of new lines
            .fams(i).recs(1).level = 0
            .fams(i).recs(1).tag = gedtags.tFAM
            .fams(i).recs(1).data = idextra

            ReDim .famsids(0)
            ' famsids is reset to a single slot before the id is looked up.
            Return .decodefamsnum(idextra, False)
        End With

    End Function
    ''' <summary>
    ''' Adds person idnumextra's id as a level-1 CHIL line and as a chilid entry to family famnum,
    ''' then rebuilds the indices of dsn.
    ''' </summary>
    Sub chilextra(ByVal dsn As Integer, ByRef reason As String, ByRef famnum As Integer, ByRef idnumextra As Integer, Optional ByRef early As Boolean = False, Optional ByRef refssladd As Boolean = True, Optional ByRef docheck As Boolean = True)

        Dim chilid As String


        With gsets.dc(dsn)
            ' chilid is created on first use; its index 0 stays unused because chilcnt is raised
            ' before it is used as an index.
            If .fams(famnum).chilid Is Nothing Then
                ReDim .fams(famnum).chilid(1)

            End If

            chilid = .pers(idnumextra).id
            .fams(famnum).chilcnt += 1
            .fams(famnum).numrecords += 1

            ' Writes into recs at the new numrecords without resizing it, so recs must already
            ' have that slot.
            .fams(famnum).recs(.fams(famnum).numrecords).level = 1
            .fams(famnum).recs(.fams(famnum).numrecords).tag = gedtags.tCHIL
            .fams(famnum).recs(.fams(famnum).numrecords).data = chilid
            .fams(famnum).chilid(.fams(famnum).chilcnt) = chilid

            rebuilsindices(dsn)
        End With


    End Sub

End Class
