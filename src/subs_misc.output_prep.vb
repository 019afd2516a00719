' Prepares genealogy data for GEDCOM export: it normalises personal names into "given/surname/"
' form, builds export IDs for persons, families and reference blocks, queues extra records per
' person, folds NOTE continuation lines and writes records to a log file. The ID functions share
' the module-level idtorin switch, which is settled on the first ID request and then reused, and
' they number items across all data sets in gsets.dc by adding the counts of earlier sets.
' gedoutprepare fills preparedinserts from index 1, and sortinserts then orders those entries by
' person.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Partial Module subs_misc
    ''' <summary>
    ''' Returns "NN" for Nothing or empty input. Names with fewer than two slashes go straight
    ''' through up1, and all other names are rebuilt as given part, then "/surname/", before up1 and
    ''' a final Trim.
    ''' </summary>
    Function formatname(ByVal namein As String) As String
        'splits een naam in surname / givname/ suffix


        Dim nm, gvnm As String
        Dim blanknameallowed As Boolean
        If namein Is Nothing Then Return "NN"

        If namein = "" Then Return "NN"

        blanknameallowed = True
        If namein.LastIndexOf("/") = namein.IndexOf("/") Then
            Return up1(namein)
        Else 'the normal path
            nm = namein
            nm.Trim()
            ' Each ~ or _ after the first character becomes a blank; the loop test is > 0, so a
            ' character at position 0 stays.
            While nm.IndexOfAny("~_") > 0
                'have to do this - kleinonderzoek.ged has non-standard distinguishing characters in name
                'replaces any ~, with a blank - hope this doesn't cause a problem     3.3.15 ~ to _
                Mid(nm, nm.IndexOfAny("~_") + 1, 1) = " "
            End While
            ' Moves parentheses inside the slashes, e.g. "John (/Warden/)" becomes "John
            ' /(Warden)/".
            While nm.IndexOf("(/") > 0
                'deal with /(Warden)/
                Mid(nm, nm.IndexOf("(/") + 1, 2) = "/("
            End While
            While nm.IndexOf("/)") > 0
                Mid(nm, nm.IndexOf("/)") + 1, 2) = ")/"
            End While
            ' For a leading slash the surname comes first, e.g. "/Smit/ Jan" gives surname "Smit"
            ' and rest "Jan", so gvnm is "Jan/Smit/".
            If Left(nm, 1) = "/" Then 'only surname e.g. //Jozeph
                Dim nametemp As String
                Dim surname As String
                nametemp = Mid(nm, 2)
                surname = Left(nametemp, InStr(nametemp, "/") - 1)
                surname = Trim(surname)
                nametemp = Mid(nametemp, InStr(nametemp, "/") + 1)
                nametemp = Trim(nametemp)
                surname = nametemp & "/" & surname & "/"
                gvnm = surname
            ElseIf InStr(namein, "/") > 0 Then 'normal
                '** define gvnm
                Dim gvnmpart, surnmpart As Object
                ' The given part is the text before the first slash, trimmed.
                gvnmpart = Left(nm, InStr(nm, "/") - 1)
                gvnmpart = gvnmpart.Trim
                ' Removes one blank from each pair of blanks until none are left, e.g. "Jan
                ' Piet" becomes "Jan Piet".
                While InStr(CStr(gvnmpart), "  ") <> 0
                    Dim p1, p2 As String
                    p1 = Left(gvnmpart, InStr(gvnmpart, "  "))
                    p2 = Mid(gvnmpart, InStr(gvnmpart, "  ") + 2)
                    gvnmpart = p1 & p2
                End While
                ''5.40p

                surnmpart = Mid(nm, InStr(nm, "/") + 1)
                ' The surname is the text between the first and second slash, so anything after
                ' the second slash is dropped: "Jan  Piet /Smit/ Jr" gives "Jan Piet/Smit/" before
                ' up1.
                surnmpart = Left(surnmpart, InStr(CStr(surnmpart), "/") - 1)
                surnmpart = surnmpart.Trim

                gvnm = gvnmpart & "/" & surnmpart & "/"

            Else  'no slash
                gvnm = nm.Trim

            End If

        End If
        gvnm = up1(gvnm)
        gvnm = gvnm.Trim()
        Return gvnm

    End Function
    ''' <summary>
    ''' Returns "" for Nothing and otherwise turns every slash into a blank and trims the ends, e.g.
    ''' "John /Smith/" gives "John  Smith" with the inner blanks kept.
    ''' </summary>
    Public Function unslash(ByVal name As String) As String
        'rmeove / / and blanks
        Dim outname As String
        If name Is Nothing Then Return ""
        If name = "" Then Return name

        outname = name
        While InStr(outname, "/") > 0
            Mid(outname, InStr(outname, "/"), 1) = " "
        End While
        Return outname.Trim
    End Function
    ''' <summary>
    ''' Adds the records at indexes 1 to the upper bound of recordtoadd (index 0 is ignored) to the
    ''' entry for personid, and creates that entry if none exists.
    ''' </summary>
    Sub gedoutprepare(ByVal personid As Integer, ByVal recordtoadd() As gedcomrec)
        Dim i, j, k As Integer
        If preparedinserts IsNot Nothing Then
            For i = 1 To preparedinserts.GetUpperBound(0)
                If preparedinserts(i).personid = personid Then
                    ' The array grows by the number of new records, e.g. numrecs 3 plus upper
                    ' bound 2 gives room up to index 5, and the new records go into slots 4 and 5.
                    ReDim Preserve preparedinserts(i).recordtoinsert(preparedinserts(i).numrecs + recordtoadd.GetUpperBound(0))
                    For j = 1 To recordtoadd.GetUpperBound(0)
                        preparedinserts(i).numrecs = preparedinserts(i).numrecs + 1
                        preparedinserts(i).recordtoinsert(preparedinserts(i).numrecs) = recordtoadd(j)
                    Next
                    Return
                End If
            Next
            ' No entry matched, so one slot is added at the end and filled below.
            ReDim Preserve preparedinserts(preparedinserts.GetUpperBound(0) + 1)
        Else
            ' The first call creates slots 0 and 1, and only slot 1 is used.
            ReDim preparedinserts(1)
        End If
        k = preparedinserts.GetUpperBound(0)
        preparedinserts(k).personid = personid
        preparedinserts(k).numrecs = 0
        ReDim preparedinserts(k).recordtoinsert(recordtoadd.GetUpperBound(0))
        For j = 1 To recordtoadd.GetUpperBound(0)
            preparedinserts(k).numrecs = preparedinserts(k).numrecs + 1
            preparedinserts(k).recordtoinsert(preparedinserts(k).numrecs) = recordtoadd(j)
        Next
    End Sub
    ''' <summary>
    ''' Bubble sort of preparedinserts(1..upper bound) by ascending personid; slot 0 is not touched,
    ''' and equal ids are never swapped. preparedinserts must already exist, because GetUpperBound
    ''' is called on it.
    ''' </summary>
    Sub sortinserts()
        Dim k As Integer
        Dim i As Integer
        Dim insrectemp As insert 'insert record temp 8.00.4
        For k = preparedinserts.GetUpperBound(0) To 2 Step -1
            For i = 1 To k - 1
                If preparedinserts(i).personid > preparedinserts(i + 1).personid Then
                    insrectemp = preparedinserts(i)
                    preparedinserts(i) = preparedinserts(i + 1)
                    preparedinserts(i + 1) = insrectemp
                End If
            Next
        Next
    End Sub

    Function persnumtoidstring(ByVal persnum As Integer, ByVal dsn As Integer) As String
        'convert sequential number of person to ID string for export IN RIN FORMAT
        Dim dsncounter As Integer

        ' -1 means the mode is not set yet: no output dialect gives 2, OEDIPUS gives 3, and any
        ' other dialect asks getparameter. The result is kept for later calls.
        If idtorin = -1 Then
            If dialect_out Is Nothing Then
                idtorin = 2
            ElseIf dialect_out.ToUpper = "OEDIPUS" Then
                idtorin = 3
            Else
                getparameter("idtorin", idtorin, idtorin_question, idtorin_options, 0, "*##*", "*##*")
            End If
        End If
        If idtorin = 2 Then
            Return gsets.dc(dsn).pers(persnum).origid
        ElseIf idtorin = 1 Then
            ' Any error while reading the RIN is ignored, and the code falls through to sequential
            ' numbering.
            Try
                If gsets.dc(dsn).pers(persnum).rin <> "" Then
                    Return "@I" & gsets.dc(dsn).pers(persnum).rin & "@"
                End If
            Catch
            End Try
            ' Offsets by the person counts of earlier data sets, e.g. dsn 3 with output_seq_num 5
            ' and earlier counts 100 and 40 gives "@I145@".
            persnum = gsets.dc(dsn).pers(persnum).output_seq_num
            For dsncounter = 1 To dsn - 1
                persnum = persnum + gsets.dc(dsncounter).numpersons
            Next
            '** on first merger can't know RIN, so make it sequential
            persnumtoidstring = "@I"
            persnumtoidstring = persnumtoidstring & Format(persnum, "######") & "@"
        Else
            persnum = gsets.dc(dsn).pers(persnum).output_seq_num
            For dsncounter = 1 To dsn - 1
                persnum = persnum + gsets.dc(dsncounter).numpersons
            Next
            '** on first merger can't know RIN, so make it sequential
            persnumtoidstring = "@I"
            persnumtoidstring = persnumtoidstring & Format(persnum, "######") & "@"
        End If
    End Function

    ''' <summary>
    ''' Returns a family's export ID: mode 2 gives the original ID, mode 1 builds the ID from the
    ''' spouses' RINs, and other modes number families sequentially across data sets.
    ''' </summary>
    Function famsnumtoidstring(ByVal famsnum As Integer, ByVal dsn As Integer) As String
        'convert sequential number of FAM to ID string for export
        Dim husbrin, wiferin, outstr As String
        Dim husbseqnum, wifeseqnum, dsncounter As Integer
        If idtorin = -1 Then
            If dialect_out Is Nothing Then
                idtorin = 2
            ElseIf dialect_out.ToUpper = "OEDIPUS" Then
                idtorin = 3
            Else
                getparameter("idtorin", idtorin, idtorin_question, idtorin_options, 0, "*##*", "*##*")
            End If
        End If
        If idtorin = 2 Then
            Return gsets.dc(dsn).fams(famsnum).origid
        ElseIf idtorin = 1 Then
            Dim m As Integer
            m = dsn
            husbrin = ""
            wiferin = ""
            Try
                ' The husband's and wife's IDs are turned into person numbers, and a RIN is kept
                ' only when that number is positive and the RIN is not empty.
                If Not iswimnull(gsets.dc(m).fams(famsnum).husbid, True) Then
                    husbseqnum = gsets.dc(m).decodepersnum(gsets.dc(m).fams(famsnum).husbid, False)
                    If husbseqnum > 0 Then
                        If gsets.dc(m).pers(husbseqnum).rin <> "" Then
                            husbrin = gsets.dc(m).pers(husbseqnum).rin

                        End If
                    End If
                End If
                If Not iswimnull(gsets.dc(m).fams(famsnum).wifeid, True) Then
                    wifeseqnum = gsets.dc(m).decodepersnum(gsets.dc(m).fams(famsnum).wifeid, False)
                    If wifeseqnum > 0 Then
                        If gsets.dc(m).pers(wifeseqnum).rin <> "" Then
                            wiferin = gsets.dc(m).pers(wifeseqnum).rin

                        End If
                    End If

                End If
                ' Husband RIN 12 and wife RIN 7 give "@F12_7@", a wife alone gives "@F7X@", and a
                ' husband alone gives "@FX12@". With no RINs, or on any error, the original ID is
                ' returned.
                If husbrin = "" And wiferin = "" Then
                    Return gsets.dc(dsn).fams(famsnum).origid
                ElseIf husbrin = "" Then
                    Return "@F" & wiferin & "X@" '16 oct 2017   5.4o
                ElseIf wiferin = "" Then
                    Return "@FX" & husbrin & "@" '16 oct 2017   5.4o
                Else
                    Return "@F" & husbrin & "_" & wiferin & "@"
                End If
            Catch
                Return gsets.dc(dsn).fams(famsnum).origid
            End Try
        Else
            ' As for person IDs, the family counts of all earlier data sets are added.
            For dsncounter = 1 To dsn - 1
                famsnum = famsnum + gsets.dc(dsncounter).numrelations
            Next
            Return "@F" & famsnum.ToString & "@"
        End If
    End Function
    Function refsnumtoidstring(ByVal persnum As Integer, ByVal dsn As Integer) As String


        'convert sequential number of person to ID string for export in RIN format only
        Dim dsncounter As Integer

        'N.B. idtorin set elsewhere

        For dsncounter = 1 To dsn - 1 '5.40y
            persnum = persnum + gsets.dc(dsncounter).numrefblocks
        Next
        '** on first merger can't know RIN, so make it sequential
        refsnumtoidstring = "@R"
        refsnumtoidstring = refsnumtoidstring & Format(persnum, "######") & "@"
    End Function
    ''' <summary>
    ''' Copies the NOTE at recsin(i) into recsout, together with the lines that continue it. j is
    ''' the last slot written in recsout, and on return i is the last record used, so the caller can
    ''' go on from i+1.
    ''' </summary>
    Sub procnote_general(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal dsn As Integer, ByVal merge As Boolean)
        Dim lev1val As Byte
        Dim ii As Integer
        lev1val = recsin(i).level
        ii = i
        j = j + 1
        recsout(j) = recsin(i)
        If lev1val = 0 Then 'deal with inline note  e.g. 0 @N23@ NOTE bhjnjhhjbhjhbnhj   CONT hkjhjhkhjk
            ' The record after a level-0 note takes the tag of recsin(1), so unless it is level 0
            ' the loop copies it as a separate line.
            recsin(i + 1).tag = recsin(1).tag
            While i < recsin.GetUpperBound(0)
                If recsin(i + 1).level = 0 Then Exit Sub
                If recsin(i + 1).tag = gedtags.TCONT Then 'if 119 (ref) don't want to lose it
                    recsin(i + 1).level = 1
                    j = j + 1
                    recsout(j) = recsin(i + 1)
                    i = i + 1
                ElseIf recsin(i + 1).tag = recsin(1).tag Then 'deal with conts and concs
                    j = j + 1
                    recsout(j) = recsin(i + 1)
                    i = i + 1
                Else 'it's concs
                    ' When concnoblank is 1, a blank is placed between joined texts.
                    If concnoblank = 1 Then
                        recsout(j).data = recsout(j).data & " "
                    End If
                    recsout(j).data = recsout(j).data & recsin(i + 1).data
                    i = i + 1 'get the next one
                End If
            End While
        Else
            ' A note at a deeper level takes only the following lines at its own level or deeper.
            If i + 1 <= recsin.GetUpperBound(0) Then
                If recsin(i + 1).level >= lev1val Then
                    i = i + 1
                    While i <= recsin.GetUpperBound(0)

                        ' Following lines at the note's level or deeper are kept: NOTE lines are
                        ' copied at the note's level and CONT lines one level below it, CONC text
                        ' is joined to the last output line.
                        Select Case recsin(i).tag
                            Case gedtags.TCONT, gedtags.TNOTE
                                recsin(i).level = lev1val + If(recsin(i).tag = gedtags.TCONT, 1, 0)
                                j = j + 1
                                recsout(j) = recsin(i)
                            Case gedtags.TCONC
                                If concnoblank = 1 Then
                                    recsout(j).data = recsout(j).data & " "
                                End If
                                recsout(j).data = recsout(j).data & recsin(i).data
                            Case Else
                                ' Any other tag ends the note; i goes back one so that the caller
                                ' reads this record next.
                                i = i - 1 'repoint to last cont/concorremove this
                                Exit Sub
                        End Select
                        If i = recsin.GetUpperBound(0) Then
                            Exit While
                        ElseIf recsin(i + 1).level = 0 Then
                            Exit While
                        ElseIf recsin(i + 1).level < lev1val Then
                            Exit While
                        Else
                            i = i + 1
                        End If
                    End While
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overwrites recsout(j) with a NOTE at recsin(i)'s level that carries text, and leaves j at
    ''' the next free slot, unlike procnote_general. With lowerlevs, the deeper records that follow
    ''' are folded into this note and i moves past them.
    ''' </summary>
    Sub rectonote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal text As String, Optional ByVal lowerlevs As Boolean = False)
        recsout(j).data = text
        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TNOTE
        j = j + 1
        If lowerlevs Then
            While i < recsin.GetUpperBound(0)
                If recsin(i + 1).level <= recsout(j - 1).level Then Exit While
                i = i + 1

                ' Each folded record adds ",  " plus its enum member name, ": " and its data, e.g.
                ' a TNOTE with data "x" adds ",  TNOTE: x".
                recsout(j - 1).data = recsout(j - 1).data & ",  " & System.Enum.GetName(GetType(gedtags), recsin(i).tag) & ": " & recsin(i).data

            End While

        End If
    End Sub

    Private Sub setconvopts(ByVal dsn As Integer, ByVal optsetnum As Integer)
        'General combinations of conversion options
        Select Case gsets.dc(dsn).dialect.ToUpper
            Case "HAZADATA", "HAZA-DATA", "HAZA-21", "MELVILIN"  ' HAZA DATA 5.15 added Melvilin 5.21
        End Select


    End Sub
    ''' <summary>
    ''' Adds one to the single-digit level at the start of a GEDCOM line, e.g. "1 NAME Jan" becomes
    ''' "2 NAME Jan".
    ''' </summary>
    Function uplevel(ByVal regel As String) As String
        ' tweaks the level in the first chr of regel by one level up
        Mid(regel, 1, 1) = (Val(Left(regel, 1)) + 1).ToString
        Return regel
    End Function
    ''' <summary>
    ''' Writes a record to log file fileno as indentation, level, tag name without its first
    ''' character, and data.
    ''' </summary>
    Sub writerecout(ByVal rec As gedcomrec, ByVal fileno As Integer)
        Dim spaces As String
        Dim dummy As Integer
        spaces = ""
        ' Three blanks for each level plus one set, so level 0 gets three blanks.
        For dummy = 0 To rec.level
            spaces = spaces & "   "
        Next
        ' FAMS and FAMC at level 1 show a translated label from taalfile instead of their data,
        ' and at level 2 they show only level and data.
        If rec.level = 1 And rec.tag = gedtags.TFAMS Then
            logsschrijfregel(fileno, spaces & "         " & rec.level.ToString & " " & Mid$(System.Enum.GetName(GetType(gedtags), rec.tag), 2) & "  " & upfirst(taalfile.getvalue("_Fampar", Nothing)))
        ElseIf rec.level = 2 And rec.tag = gedtags.TFAMS Then
            logsschrijfregel(fileno, spaces & "         " & rec.level.ToString & " " & rec.data)
        ElseIf rec.level = 1 And rec.tag = gedtags.TFAMC Then
            logsschrijfregel(fileno, spaces & "         " & rec.level.ToString & " " & Mid$(System.Enum.GetName(GetType(gedtags), rec.tag), 2) & "  " & upfirst(taalfile.getvalue("_Famself", Nothing)))
        ElseIf rec.level = 2 And rec.tag = gedtags.TFAMC Then
            logsschrijfregel(fileno, spaces & "         " & rec.level.ToString & " " & rec.data)
        Else
            logsschrijfregel(fileno, spaces & "         " & rec.level.ToString & " " & Mid$(System.Enum.GetName(GetType(gedtags), rec.tag), 2) & " " & rec.data)
        End If
    End Sub
    ''' <summary>
    ''' "fAMILY" becomes "Family"; an empty string stays empty.
    ''' </summary>
    Function upfirst(ByVal var As String) As String
        upfirst = Left(var, 1).ToUpper & Mid(var, 2).ToLower
    End Function

End Module
