''' <summary>
''' Converts one array of GEDCOM-style records into a rewritten output array. conversion_in_Reunion
''' walks the input once and stores each record's tag path, such as "INDI ADDR CONT", in the shared
''' level and totallevel arrays. It picks a handler by that path to copy, retag, merge or expand the
''' record. The input position i and output position j are shared with the handlers by reference,
''' and some handlers insert, remove or append records in recsin that the loop then reads.
''' </summary>
Friend Module conv_in_reunion

    Private Const modnum As Integer = 22

    Private currentlevel As Integer
    Private i As Integer
    Private j As Integer
    Private dsn As Integer
    Private actiondone As Boolean

    Private numnames As Integer = 0
    ''' <summary>
    ''' level holds the tag name last seen at each depth, and totallevel holds the space-joined path
    ''' down to that depth; both have slots 0 to 9, so record levels must stay in that range.
    ''' </summary>
    Private level(9) As String
    Private totallevel(9) As String
    Private livingfound As Boolean = False
    Private deatfound As Boolean = False
    Private isindi As Boolean = False


    Sub conversion_in_Reunion(ByVal fsname As String,
                              ByRef recsin() As gedcomrec,
                              ByRef recsout() As gedcomrec,
                              ByVal dsn As Integer)

        Try

            dsn = dsn
            ' The output starts with 1000 slots; the main loop adds more before the handlers, which
            ' write up to two slots ahead of j, can pass its end.
            ReDim recsout(1000)

            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next

            If recsin(1).level <> 0 Then
                MsgBox(taalfile.getvalue("_Generalerrormessage") & vbCr &
                       recsin(1).level.ToString & " " &
                       Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(True)
            End If

            i = 1
            j = 1

            deatfound = False
            livingfound = False
            isindi = False

            While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 2)

                ' Missing data becomes an empty string before any handler reads it, because
                ' handlers such as procmfrel call ToLower on it and others concatenate it.
                If recsin(i).data Is Nothing Then
                    recsin(i).data = ""
                End If

                If i > recsin.GetUpperBound(0) Then
                    Exit While
                End If

                currentlevel = recsin(i).level

                If currentlevel = 0 Then

                    ' Enum names carry a one-character prefix, as in TFAMC or T_MREL, so Mid from
                    ' position 2 gives the bare tag, FAMC or _MREL.
                    level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)

                Else

                    level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    If level(currentlevel).IndexOf(" ") > 0 Then
                        level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    End If
                    ' The path extends the one kept for the parent depth, so INDI at 0, ADDR at 1
                    ' and CONT at 2 give "INDI ADDR CONT"; this relies on a shallower record
                    ' having set totallevel(currentlevel - 1) earlier.
                    totallevel(currentlevel) = (totallevel(currentlevel - 1) & " " & level(currentlevel)).Trim

                End If

                actiondone = False

                ' A FAMC record writes nothing, and a STAT directly after it is skipped as well;
                ' any other child of the FAMC is read on a later pass under the FAMC path and
                ' copied by Case Else.
                If recsin(i).tag = gedtags.TFAMC Then
                    If i < recsin.GetUpperBound(0) Then
                        If recsin(i + 1).tag = gedtags.TSTAT Then
                            i = i + 1
                        End If
                    End If
                Else

                    Select Case totallevel(currentlevel)


                        Case "INDI ADDR",
                             "INDI ADDR CONT",
                             "INDI ADDR PHON"
                            procindiaddr(i, j, recsin, recsout)


                        Case "INDI EDUC"
                            procindioccu(i, j, recsin, recsout)

                        Case "INDI EDUC DATE",
                             "INDI EDUC TYPE",
                             "INDI EDUC SOUR",
                             "INDI EDUC NOTE"
                            conv_in_melvilin.proc_indieduc(i, j, recsin, recsout)


                        Case "INDI EVEN"
                            procindioccu(i, j, recsin, recsout)

                        Case "INDI _MDCL"
                            procmedical(i, j, recsin, recsout)

                        Case "INDI NAME NSFX"
                            procnspfx(i, j, recsin, recsout)
                        Case "INDI NAME NPFX"
                            procnspfx(i, j, recsin, recsout)

                        Case "INDI NAME SPFX"
                            procspfx(i, j, recsin, recsout)

                        Case "INDI OCCU"
                            procindioccu(i, j, recsin, recsout)

                        ' proc_claw ignores the index it is given and writes a fixed civil MARR
                        ' pair, so the CLAW data itself is not carried over; its DATE, SOUR and
                        ' PLAC children are copied by the next case.
                        Case "FAM CLAW"
                            proc_claw(1, j, recsin, recsout)


                        'FAM CLAW
                        Case "FAM CLAW DATE",
                             "FAM CLAW SOUR",
                             "FAM CLAW PLAC"
                            recnochange(i, j, recsin, recsout)

                        Case "FAM CHIL"
                            recnochange(i, j, recsin, recsout)

                        Case "FAM CHIL _MREL"
                            procmfrel(i, j, recsin, recsout)
                        Case "FAM CHIL _FREL"
                            procmfrel(i, j, recsin, recsout)

                        Case "FAM DIVF"
                            recnochange(i, j, recsin, recsout)
                            ' The copy just written sits at j - 1 and is retagged as DIV, keeping
                            ' its level and data.
                            recsout(j - 1).tag = gedtags.TDIV

                            'SOURCE

                        Case "SOUR TITL",
                             "SOUR PERI",
                             "SOUR EDTN"
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = gedtags.TTITL

                        Case "SOUR URL"
                            ' The URL moves to a NOTE record with a prefix, so "abc" becomes "URL:
                            ' abc".
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = gedtags.TNOTE
                            recsout(j - 1).data = "URL:  " & recsout(j - 1).data

                        Case "SOUR REPO",
                             "SOUR LOCA"
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = gedtags.TTEMP

                        Case "SOUR REGI"
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = gedtags.TTEMP

                        Case "SOUR REPO MEDI"
                            ' The medium is not copied as it is: a NOTE at the same level carries
                            ' it after a fixed label.
                            recsout(j).level = recsin(i).level
                            recsout(j).tag = gedtags.TNOTE
                            recsout(j).data = "Opslagmedium: " & recsin(i).data
                            j += 1

                        Case "INDI RESI"
                            indiresi(i, j, recsin, recsout)

                        ' The path is the bare tag only for a level-0 NOTE, so this handler takes
                        ' top-level notes and consumes their whole subtree.
                        Case "NOTE"
                            procnote_reunion(i, j, recsin, recsout, dsn, False)

                        Case Else
                            recnochange(i, j, recsin, recsout)

                    End Select

                End If

                ' Handlers that consume children leave i on the last one, and procindioccu steps
                ' back one so its rewrite is read again, so this single step fits both cases.
                i = i + 1
            End While

            ' j ends one past the last record written, so this cuts the spare slots from the end
            ' of recsout.
            ReDim Preserve recsout(j - 1)

        Catch e As Exception

            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf &
                                    e.Message & e.StackTrace, fnumlog, Nothing, True, True)
            If Not e.InnerException Is Nothing Then
                logsconsolelog(e.InnerException.ToString & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
            End If
            stopprog(True)

        End Try


    End Sub

    ''' <summary>
    ''' Copies a RESI with every deeper record, then adds a level-2 NOTE right after the RESI that
    ''' repeats the RESI data.
    ''' </summary>
    Private Sub indiresi(ByRef i As Integer,
                          ByRef j As Integer,
                          ByRef recsin() As gedcomrec,
                          ByRef recsout() As gedcomrec)

        Dim savej As Integer

        ' savej is where the RESI copy lands, so the NOTE can later be slotted in directly after
        ' it.
        savej = j

        recnochange(i, j, recsin, recsout)
        i = i + 1
        While i <= recsin.GetUpperBound(0) AndAlso recsin(i).level > 1
            recnochange(i, j, recsin, recsout)
            i = i + 1
        End While

        ' Inserting one slot at savej + 1 pushes the copied children down by one, hence j + 1; a
        ' RESI at 10 with two children leaves j at 13, and after the insert the NOTE is at 11, the
        ' children are at 12 and 13, and j is 14.
        insertgedcomrec(recsout, savej + 1, , 1)
        j = j + 1
        recsout(savej + 1).level = 2
        recsout(savej + 1).tag = gedtags.TNOTE
        recsout(savej + 1).data = recsout(savej).data

        ' The loop stopped on the first record outside the subtree; stepping back leaves i on the
        ' last consumed record, ready for the main loop's increment.
        i = i - 1

    End Sub

    ''' <summary>
    ''' Turns a parent relation into a PEDI record; "natural" writes nothing.
    ''' </summary>
    Private Sub procmfrel(ByRef i As Integer,
                          ByRef j As Integer,
                          ByRef recsin() As gedcomrec,
                          ByRef recsout() As gedcomrec)


        ' The comparison ignores case, so "Natural" and "NATURAL" also write nothing and the
        ' record is dropped.
        Select Case recsin(i).data.ToLower

            Case "natural"

            Case Else
                ' When the next record has the same value, ignoring case, one unprefixed PEDI
                ' is written from it and it is skipped.
                If i < recsin.GetUpperBound(0) AndAlso recsin(i + 1).data.ToLower = recsin(i).data.ToLower Then
                    ' The next record, whatever its tag, is consumed, and the PEDI takes its level
                    ' and spelling; _MREL "adopted" followed by _FREL "Adopted" gives one PEDI
                    ' "Adopted".
                    i = i + 1
                    recsout(j).level = recsin(i).level
                    recsout(j).tag = gedtags.TPEDI
                    recsout(j).data = recsin(i).data
                    j = j + 1
                Else
                    recsout(j).level = recsin(i).level
                    recsout(j).tag = gedtags.TPEDI
                    ' Otherwise, also when this is the last record, the value is marked "(M) "
                    ' for a _MREL tag and "(F) " for any other tag.
                    If recsin(i).tag = gedtags.T_MREL Then
                        recsout(j).data = "(M) " & recsin(i).data
                    Else
                        recsout(j).data = "(F) " & recsin(i).data
                    End If
                    j = j + 1

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Builds a RESI, ADDR, CONT chain at j, j + 1 and j + 2 and folds every deeper record into
    ''' the CONT data, after the address itself.
    ''' </summary>
    Sub procindiaddr(ByRef i As Integer,
                       ByRef j As Integer,
                       ByRef recsin() As gedcomrec,
                       ByRef recsout() As gedcomrec)

        ' The RESI keeps the input level, and ADDR and CONT sit one and two deeper, so a level-1
        ' ADDR gives levels 1, 2 and 3.
        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TRESI
        recsout(j).data = ""

        recsout(j + 1).level = recsin(i).level + 1
        recsout(j + 1).tag = gedtags.TADDR
        recsout(j + 1).data = ""

        recsout(j + 2).level = recsin(i).level + 2
        recsout(j + 2).tag = gedtags.TCONT
        recsout(j + 2).data = recsin(i).data

        ' removegedcomrec takes each folded child out of recsin, so i + 1 names the next candidate
        ' on every pass and the main loop never sees those children.
        While (i + 1) <= recsin.GetUpperBound(0)

            If recsin(i + 1).level <= recsin(i).level Then
                Exit While
            Else
                ' Each child adds ", " plus its value, so "Main St" with child "Springfield"
                ' gives "Main St, Springfield".
                recsout(j + 2).data &= ", " & recsin(i + 1).data
                removegedcomrec(recsin, i + 1)
            End If

        End While
        j = j + 3

    End Sub

    ''' <summary>
    ''' A medical record becomes a level-1 EVEN with a level-2 TYPE from gedouttext(151) and a
    ''' level-2 NOTE holding the text, whatever the input level.
    ''' </summary>
    Sub procmedical(ByRef i As Integer,
                       ByRef j As Integer,
                       ByRef recsin() As gedcomrec,
                       ByRef recsout() As gedcomrec)

        recsout(j).level = 1
        recsout(j).tag = gedtags.TEVEN
        recsout(j).data = ""

        recsout(j + 1).level = 2
        recsout(j + 1).tag = gedtags.TTYPE
        recsout(j + 1).data = gedouttext(151)

        recsout(j + 2).level = 2
        recsout(j + 2).tag = gedtags.TNOTE
        recsout(j + 2).data = recsin(i).data

        ' Records below the medical entry are not consumed here; the main loop reads them next
        ' under the "INDI _MDCL" path, and Case Else copies them at their own levels.
        j = j + 3


    End Sub

    ''' <summary>
    ''' Writes a fixed level-1 MARR and a level-2 TYPE Civil through fillrec at j and j + 1, then
    ''' moves j past both; i and the input records are not read.
    ''' </summary>
    Sub proc_claw(ByRef i As Integer,
                  ByRef j As Integer,
                  ByRef recsin() As gedcomrec,
                  ByRef recsout() As gedcomrec)

        fillrec("1 MARR", recsout(j))
        fillrec("2 TYPE Civil", recsout(j + 1))
        j = j + 2


    End Sub

    ''' <summary>
    ''' Copies a note record with all records below it. CONC text is merged into the record written
    ''' before it, and CONT copies take the tag of the starting record. A SOUR with empty data gets
    ''' a generated pointer, and its subtree is moved to the end of recsin instead of into the
    ''' output, so the main loop later reads it as a new top-level source.
    ''' </summary>
    Sub procnote_reunion(ByRef i As Integer,
                          ByRef j As Integer,
                          ByRef recsin() As gedcomrec,
                          ByRef recsout() As gedcomrec,
                          ByVal dsn As Integer,
                          ByVal merge As Boolean)

        'ik lees de volgende regels tussen nivo 1, aan het einde gaat de teller nog steeds 1 te ver

        Dim deeplevel As Byte

        Dim nadres As Integer
        Dim naam As String

        deeplevel = recsin(i).level
        naam = "@" & Mid(recsin(i).data, 2, Len(recsin(i).data) - 2) & "NOTESOURCE@"
        nadres = i

        While i <= recsin.GetUpperBound(0)

            Dim sublevel

            Select Case recsin(i).tag

                Case gedtags.TNOTE, gedtags.TREFN
                    recnochange(i, j, recsin, recsout)
                    i = i + 1

                Case gedtags.TCONT
                    recnochange(i, j, recsin, recsout)
                    ' The CONT copy takes the tag of the record at nadres, so continuation lines
                    ' become separate records rather than joined text.
                    recsout(j - 1).tag = recsin(nadres).tag
                    i = i + 1

                Case gedtags.TCONC
                    ' CONC text is joined with no separator onto whatever record was written last,
                    ' so "abc" followed by "def" gives "abcdef".
                    recsout(j - 1).data &= recsin(i).data
                    i = i + 1

                Case gedtags.TSOUR
                    If recsin(i).data = "" Then
                        ' For note data "@N1@" and i = 57, naam is "@N1NOTESOURCE@" and the
                        ' pointer becomes "@N1NOTESOURCE57@"; the input index keeps the pointers
                        ' from one note distinct.
                        recsin(i).data = Left(naam, naam.LastIndexOf("@")) & i.ToString & "@"
                        recnochange(i, j, recsin, recsout)
                        sublevel = recsin(i).level
                        ReDim Preserve recsin(recsin.GetUpperBound(0) + 1)
                        recsin(recsin.GetUpperBound(0)) = recsin(i)
                        ' Each appended copy is lowered by the SOUR's level, so a level-1 SOUR
                        ' becomes level 0 and its level-2 children become level 1; the main loop
                        ' rechecks the upper bound on every pass, so it reaches these records
                        ' last.
                        recsin(recsin.GetUpperBound(0)).level -= sublevel
                        i = i + 1
                        While i <= recsin.GetUpperBound(0)
                            If recsin(i).level <= sublevel Then
                                Exit While
                            Else
                                ReDim Preserve recsin(recsin.GetUpperBound(0) + 1)
                                recsin(recsin.GetUpperBound(0)) = recsin(i)
                                recsin(recsin.GetUpperBound(0)).level -= sublevel
                                i = i + 1
                            End If
                        End While
                    Else
                        recnochange(i, j, recsin, recsout)
                        i = i + 1
                    End If

                Case Else
                    recnochange(i, j, recsin, recsout)
                    i = i + 1

            End Select

            If i > recsin.GetUpperBound(0) Then
                Exit While
            End If

            ' Stepping back leaves i on the note's last record so the main loop's increment
            ' reaches the next one; when reading ran past the end, no step back is needed.
            If recsin(i).level <= deeplevel Then
                i = i - 1
                Exit While
            End If

        End While


    End Sub

    ''' <summary>
    ''' A title prefix or suffix becomes an EVEN, TYPE, NOTE group placed at output positions 2 to 4
    ''' rather than at j.
    ''' </summary>
    Private Sub procnspfx(ByRef i As Integer,
                          ByRef j As Integer,
                          ByRef recsin() As gedcomrec,
                          ByRef recsout() As gedcomrec)

        ' Three slots open at index 2, right after the first output record, so the group lands
        ' near the start whatever j is; everything already written from index 2 on moves down
        ' three places, hence j + 3.
        insertgedcomrec(recsout, 2, , 3)
        j = j + 3

        recsout(2).level = 1
        recsout(2).tag = gedtags.TEVEN
        recsout(2).data = ""
        recsout(3).level = 2
        recsout(3).tag = gedtags.TTYPE
        If recsin(i).tag = gedtags.TNPFX Then
            recsout(3).data = "Titel voor de naam"
        Else
            recsout(3).data = "Titel achter de naam"
        End If
        recsout(4).level = 2
        recsout(4).tag = gedtags.TNOTE
        recsout(4).data = recsin(i).data

    End Sub

    ''' <summary>
    ''' Puts a surname prefix into the last NAME record already written, scanning back from j - 1,
    ''' so a NAME must exist before j; it adds no record and leaves j unchanged. With a slash, the
    ''' prefix goes right after the first slash, so "John /Smith/" with "van" gives "John /van
    ''' Smith/"; without a slash it is appended after a comma, giving "John, van".
    ''' </summary>
    Private Sub procspfx(ByRef i As Integer,
                      ByRef j As Integer,
                      ByRef recsin() As gedcomrec,
                      ByRef recsout() As gedcomrec)

        Dim namestart As Integer
        Dim nameend As Integer

        namestart = j - 1

        While recsout(namestart).tag <> gedtags.TNAME
            namestart -= 1
        End While

        nameend = InStr(recsout(namestart).data, "/")
        If nameend <= 0 Then
            recsout(namestart).data &= ", " & recsin(i).data
        Else
            recsout(namestart).data = Left(recsout(namestart).data, nameend) & recsin(i).data & " " & Mid(recsout(namestart).data, nameend + 1)
        End If


    End Sub

    ''' <summary>
    ''' Handles OCCU, EDUC and EVEN facts. After the subtree levels are adjusted, any fact other
    ''' than OCCU is copied unchanged, while an OCCU is rewritten inside recsin into an EVEN with
    ''' new TYPE and NOTE records.
    ''' </summary>
    Private Sub procindioccu(ByRef i As Integer,
                          ByRef j As Integer,
                          ByRef recsin() As gedcomrec,
                          ByRef recsout() As gedcomrec)

        'eerst de [bron en] het adres naar 2 verhogen
        Dim x As Integer = i + 1
        ' CORP and NOTE records below the fact are raised to level 2.
        While x <= recsin.GetUpperBound(0) AndAlso recsin(x).level > 1
            If recsin(x).tag = gedtags.TCORP Then
                recsin(x).level = 2
            End If
            If recsin(x).tag = gedtags.TNOTE Then
                recsin(x).level = 2
            End If
            x = x + 1
        End While

        If recsin(i).tag <> gedtags.TOCCU Then
            recnochange(i, j, recsin, recsout)
        Else
            'verander het in een facts die ingelezen moet worden en voeg de NOTE toe
            recsin(i).level = 1
            recsin(i).tag = gedtags.TEVEN
            ' A TYPE line and a NOTE with the occupation are inserted after the OCCU; "1 OCCU
            ' Baker" becomes "1 EVEN", "2 TYPE Beroep", "2 NOTE Baker".
            insertgedcomrec(recsin, i + 1, , 2)
            fillrec("2 TYPE Beroep", recsin(i + 1))
            fillrec("2 NOTE " & recsin(i).data, recsin(i + 2))
            ' The data is cleared only after fillrec has copied it into the NOTE.
            recsin(i).data = ""
            ' Steps back so the main loop reads the rewritten EVEN next, which procindioccu (Case
            ' "INDI EVEN") then copies unchanged.
            i = i - 1

        End If


    End Sub


End Module
