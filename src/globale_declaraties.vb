' Holds the family (relationship) records of a GEDCOM set, each kept as an array of level/tag/data
' entries in recs, with slot 0 left unused so that record numbers start at 1. Lines come in
' through recsadd or the records property and are read back as GEDCOM text lines. analyse then
' derives the start date, start place, partner ids and child ids from these lines and reorders
' them into a fixed tag order. itemmise uses procesitem to turn a fetched copy of the lines into
' boxed report sections, and marks each matched level-1 line as used by setting its level to 0.
' change rewrites matching data values, reruns analyse and, when the long report is selected, logs
' a before/after table.
Partial Public Structure gedcomset
Partial Structure famrecords
    ''' <summary>
    ''' Builds "(husband, wife)" from the expname of each partner. A partner whose id is empty, or
    ''' whose id decodes to a number of 0 or less, is shown with the language-file text stored under
    ''' _Maleunk or _Femaleunk instead.
    ''' </summary>
    ReadOnly Property expid(ByVal dsn As Integer) As String
        Get
            Dim t As String
            If husbid = "" = True Or gsets.dc(dsn).decodepersnum(husbid, False) <= 0 Then
                t = "(" & taalfile.getvalue("_Maleunk") & ", "
            Else
                t = "(" & gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(husbid, False)).expname & ", "
            End If
            If wifeid = "" = True Or gsets.dc(dsn).decodepersnum(wifeid, False) <= 0 Then
                t &= taalfile.getvalue("_Femaleunk") & ")"
            Else
                t &= gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(wifeid, False)).expname & ")"
            End If
            Return t
        End Get
    End Property
    ''' <summary>
    ''' Because slot 0 is never used for a record, the upper bound of recs is both the index and the
    ''' count of the last record. It is 0 when recs has not been created yet.
    ''' </summary>
    Property numrecords() As Integer 'Array index for last item created by filler
        Get
            If recs Is Nothing = True Then
                Return 0
            End If
            Return recs.GetUpperBound(0)
        End Get
        Set(ByVal value As Integer)
            Dim e1 As NullReferenceException
            Dim ex As Exception
            Try
                ' Growing or shrinking keeps the existing entries (ReDim Preserve). A value equal
                ' to the current bound leaves the array untouched.
                Select Case value
                    Case Is > recs.GetUpperBound(0)
                        ReDim Preserve recs(value)
                    Case Is = recs.GetUpperBound(0)
                        'do nothng
                    Case Is < 0
                        Throw New IndexOutOfRangeException
                    Case Else
                        ReDim Preserve recs(value)
                End Select
            Catch e1
                ReDim recs(value)
            Catch ex
                ' Any other failure, including the IndexOutOfRangeException for a negative size,
                ' is rethrown as a plain Exception that carries only the message.
                Throw New Exception(ex.Message)
            End Try
        End Set
    End Property

    Sub recsadd(ByVal value As gedcomrec, Optional ByRef location As Integer = 0)
        ' With the default location of 0 the record is appended. When recs is Nothing the first
        ' record goes into index 1, leaving index 0 empty.
        If location = 0 Then
            If recs Is Nothing = False Then
                ReDim Preserve recs(recs.GetUpperBound(0) + 1)
            Else
                ReDim recs(1)
            End If
            recs(recs.GetUpperBound(0)).tag = value.tag
            recs(recs.GetUpperBound(0)).level = value.level
            recs(recs.GetUpperBound(0)).data = value.data
        Else
            ' For a non-zero location, insertgedcomrec is called with recs and that location, and
            ' the fields at that index are then overwritten with the new record's values.
            insertgedcomrec(recs, location, -1, 1)
            recs(location).tag = value.tag
            recs(location).level = value.level
            recs(location).data = value.data
        End If
    End Sub

    Property records(ByVal recnum As Integer) As Object
        Get
            ' A negative recnum asks for every record at once. The result is a string array
            ' indexed like recs, with entry 0 set to Nothing.
            Select Case recnum
                Case Is > numrecords
                    Throw New System.IndexOutOfRangeException
                Case Is < 0
                    'Return array with all record message
                    If numrecords = 0 Then Return Nothing
                    Dim t(numrecords) As String
                    Dim i As Integer
                    t(0) = Nothing
                    For i = 1 To numrecords
                        ' As a side effect, reading all records replaces Nothing data in recs with
                        ' an empty string. The single-record read below returns Nothing for such a
                        ' record instead.
                        If recs(i).data Is Nothing = True Then
                            recs(i).data = ""
                        End If
                        With recs(i)
                            If recs(i).level = 0 Then
                                t(i) = .level.ToString & " " & recs(i).data & " " & Mid(System.Enum.GetName(GetType(gedtags), recs(i).tag), 2)
                            Else
                                t(i) = .level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recs(i).tag), 2) & " " & recs(i).data
                            End If
                        End With
                    Next
                    Return t
                Case Else
                    With recs(recnum)
                        If .data Is Nothing = False Then
                            If recs(recnum).level = 0 Then
                                Return .level.ToString & " " & recs(recnum).data & " " & Mid(System.Enum.GetName(GetType(gedtags), recs(recnum).tag), 2)
                            Else
                                Return .level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recs(recnum).tag), 2) & " " & recs(recnum).data
                            End If
                        Else
                            Return Nothing
                        End If
                    End With
            End Select
        End Get
        Set(ByVal Value As Object)
            Select Case recnum
                ' Only the position directly after the last record may be written beyond the end,
                ' which appends one record; any larger index throws. fillrec is called with the
                ' value and the record at that position.
                Case Is > numrecords
                    If recnum = numrecords + 1 Then
                        numrecords += 1
                        ReDim Preserve recs(numrecords)
                        fillrec(Value, recs(recnum))
                    Else
                        Throw New System.IndexOutOfRangeException
                    End If
                ' A negative recnum takes an array of lines, sizes recs to that array's upper
                ' bound and fills positions 1 onward, so entry 0 of the input is ignored.
                Case Is < 0
                    ReDim Preserve recs(Value.getupperbound(0))
                    numrecords = Value.getupperbound(0)
                    Dim i As Integer
                    For i = 1 To Value.getupperbound(0)
                        fillrec(Value(i), recs(i))
                    Next
                Case Else
                    fillrec(Value, recs(recnum))
            End Select
        End Set
    End Property

    'analyse brengt bestandslocaties en waarden op recs level 1 naar vaste plaats
    Public Sub analyse(ByVal dsn As Integer)
        'resolveer link van relaties
        Dim i, t, last1, cc As Integer
        Dim onderwerp As String
        ' The derived fields are reset on every call, so a record that no longer has a MARR or
        ' MARB date keeps an empty start date rather than a stale one.
        startdate = "" 'Standaard is de waarde van een relatie een lege string. In logica wordt een lege string behandeld als laagste waarde
        startplac = ""
        calcminage = -1
        maybegay = 0
        If id Is Nothing = True Then
            id = recs(1).data
        End If
        If id = "" = True Then
            id = recs(1).data
        End If
        origid = id
        resolved = False
        ReDim chilid(0)
        chilcnt = 0
        i = 1
        Do Until i > (recs.GetUpperBound(0))
            ' onderwerp remembers the tag of the most recent level-1 record, so each level-2 DATE
            ' or PLAC is attributed to the event line above it.
            If recs(i).level = 1 Then onderwerp = recs(i).tag
            Select Case recs(i).tag
                Case gedtags.TDATE
                    If recs(i).level = 2 Then
                        ' Dates are only reformatted when the current stack trace text contains
                        ' "gedcom_in" (checked case-insensitively). Calls from elsewhere leave the
                        ' date text unchanged.
                        If System.Environment.StackTrace.ToLower.IndexOf("gedcom_in") > 0 Then
                            recs(i).data = formatdate(recs(i).data, True, "Relatie " & IIf(expid(dsn) <> "", expid(dsn), " met gedcomcode " & id))
                        End If
                        If recs(i).level = 1 Then
                            startdate = recs(i).data
                        Else
                            ' A MARR date always wins. It overwrites any date already taken from
                            ' MARB, while a MARB date is used only while no start date has been
                            ' set yet.
                            Select Case onderwerp
                                Case gedtags.TMARR
                                    startdate = recs(i).data
                                Case gedtags.TMARB
                                    If startdate = "" = True Then
                                        startdate = recs(i).data
                                    End If
                            End Select
                        End If
                    End If
                Case gedtags.TPLAC
                    'test is toegevoegd vanwege corrupte gedcomrecord
                    If recs(i).level = 2 Then
                        If recs(i).level = 1 Then
                            startplac = recs(i).data
                        Else
                            Select Case onderwerp
                                Case gedtags.TMARR
                                    startplac = recs(i).data
                                Case gedtags.TMARB
                                    If startplac = "" = True Then
                                        startplac = recs(i).data
                                    End If
                            End Select
                        End If
                    End If
                Case gedtags.TCHIL
                    chilcnt += 1
                    ReDim Preserve chilid(chilcnt)
                    chilid(chilcnt) = recs(i).data
                Case gedtags.THUSB
                    husbid = recs(i).data
                Case gedtags.TWIFE
                    wifeid = recs(i).data
                Case gedtags.TTYPE
                    If recs(i).level = 2 Then
                        ' The comparison uses only the first six characters, trimmed and in upper
                        ' case, so "Religious" and "RELIGI" both match.
                        Select Case Left(recs(i).data, 6).Trim.ToUpper
                            Case "RELIGI", "CURCH", "CHURCH", "ORDI", "KERKEL"
                                ' The loop walks back to the owning level-0 or level-1 line. If
                                ' that line is a MARR, the event is retagged as MARB. If the walk
                                ' reaches index 0, nothing is retagged.
                                t = i - 1
                                Do While recs(t).level > 1
                                    t -= 1
                                    If t = 0 Then Exit Do
                                Loop
                                If t > 0 Then
                                    If recs(t).tag = gedtags.TMARR Then recs(t).tag = gedtags.TMARB
                                End If
                            Case "CIVIL", "BURGER", "UNKNOW", "PARTNE", "GEREGI", "REGIST", "UITGES"
                            Case Else
                                logsconsolelog("Niet herkend type in FAM op regel: " & recs(i).toprintline, 0, Nothing, True, False)
                        End Select
                    ElseIf recs(i).level = 1 Then
                        Dim t1 As String
                        t1 = "1 ORDI"
                        ' A TYPE line found at level 1 is replaced as a whole by passing "1 ORDI"
                        ' to fillrec for that record.
                        fillrec(t1, recs(i))
                    End If
            End Select
            i += 1
        Loop
        ' This pass runs from the end towards the start, so any shifting of later entries caused
        ' by removegedcomrec cannot skip records that have not been visited yet. It matches the
        ' complete data text, so "CURCH" or "RELI" causes a retag above but no removal here.
        For t = i - 1 To 1 Step -1
            If recs(t).level = 2 And recs(t).tag = gedtags.TTYPE Then
                Select Case recs(t).data.ToUpper
                    Case "RELIGIOUS", "CHURCH", "ORDI", "KERKELIJK"
                        removegedcomrec(recs, t)
                    Case Else
                End Select
            End If
        Next
        'Fam records in orde plaatsen
        Dim role_fam, role_me As Integer()
        '1e bepaal voorkomende tags
        role_fam = New Integer() {gedtags.TFAM, gedtags.THUSB, gedtags.TWIFE, gedtags.TCHIL, gedtags.TNOTE, gedtags.TMARR, gedtags.TMARB, gedtags.TDIV, gedtags.TSOUR, 0}
        ' Level-2 children of each copied top line are moved in this order: DATE, PLAC, TYPE,
        ' NOTE, SOUR, and then all remaining children in their original order. For example, "1
        ' MARR / 2 PLAC X / 2 DATE Y" becomes "1 MARR / 2 DATE Y / 2 PLAC X".
        role_me = New Integer() {gedtags.TDATE, gedtags.TPLAC, gedtags.TTYPE, gedtags.TNOTE, gedtags.TSOUR, 0}
        '2e zet in aanvangslijst
        '3e houd obv ruletype waardes livel=0  en level=1 bij
        '4e check role statement per starting level 1 waardes
        cc = 0
        last1 = 1
        ' newrecs has the same bound as recs, so the reordering keeps the number of records. Every
        ' record is copied exactly once, either in the ordered passes or in the leftover pass
        ' below.
        Dim newrecs(recs.GetUpperBound(0)) As gedcomrec
        Do Until role_fam(cc) <= 0
            i = 1
            Do Until i > numrecords
                If recs(i).tag = role_fam(cc) And recs(i).level <= 1 Then
                    With newrecs(last1)
                        .level = Val(recs(i).level)
                        .tag = Val(recs(i).tag)
                        .data = recs(i).data.Clone
                    End With
                    last1 += 1
                    ' Setting the tag to 0 marks this source line as used, so neither the
                    ' stop-marker branch nor the leftover pass copies it a second time.
                    recs(i).tag = 0
                    Dim st_1 As Integer = i + 1
                    Dim st As Integer = 0
                    If st_1 <= recs.GetUpperBound(0) Then
                        t = st_1
                        Do While st <= role_me.GetUpperBound(0)
                            If role_me(st) > 0 Then
                                t = st_1
                                Do While t <= recs.GetUpperBound(0)
                                    If recs(t).level <= 1 Then Exit Do
                                    If recs(t).tag = role_me(st) And recs(t).level = 2 Then
                                        With newrecs(last1)
                                            .level = recs(t).level
                                            .tag = recs(t).tag
                                            .data = recs(t).data.Clone
                                        End With
                                        recs(t).tag = 0
                                        last1 += 1
                                        t += 1
                                        ' Level-3 and deeper lines under a moved level-2 line
                                        ' travel with it. The loop stops at the next line of level
                                        ' 2 or less.
                                        Do While t <= recs.GetUpperBound(0)
                                            If recs(t).level <= 2 Then Exit Do
                                            With newrecs(last1)
                                                .level = recs(t).level
                                                .tag = recs(t).tag
                                                .data = recs(t).data.Clone
                                            End With
                                            recs(t).tag = 0
                                            last1 += 1
                                            t += 1
                                        Loop
                                        ' Stepping back one place cancels the increment below, so
                                        ' the line that ended the deeper loop is itself checked
                                        ' against the current tag.
                                        t -= 1
                                    End If
                                    t += 1
                                Loop
                            Else
                                ' When role_me reaches its stop marker, every child of this top
                                ' line that is still unused is copied in its original order.
                                For t = st_1 To recs.GetUpperBound(0)
                                    If recs(t).level < 2 Then Exit For
                                    If recs(t).tag > 0 Then
                                        newrecs(last1) = recs(t)
                                        recs(t).tag = 0
                                        last1 += 1
                                    End If
                                Next
                            End If
                            st += 1
                        Loop
                    End If

                End If
                i += 1
            Loop
            cc += 1
        Loop
        ' Top lines whose tags are not in role_fam, together with their children, are appended at
        ' the end in their original order.
        For i = 1 To recs.GetUpperBound(0)
            If recs(i).tag > 0 Then
                newrecs(last1) = recs(i)
                last1 += 1
            End If
        Next
        For t = 1 To newrecs.GetUpperBound(0)
            recs(t).data = newrecs(t).data
            recs(t).tag = newrecs(t).tag
            recs(t).level = newrecs(t).level
        Next
    End Sub
    Function procesitem(ByVal hrecs() As gedcomrec, ByVal ruletype As String, ByVal istring As String, ByRef item As reportitems, ByRef itemlines As Integer, ByVal lang As Boolean, Optional ByVal verplower As Boolean = False, Optional ByVal meerdere As Boolean = False) As Boolean
        Dim i, t As Integer
        Dim tag As String
        Dim itemfound As Boolean = False
        For i = 1 To hrecs.GetUpperBound(0)
            ' The match is made on the first six characters of the trimmed print line, so "1 DIV"
            ' also matches. A ruletype of "*" accepts any level-1 line. Only the first matching
            ' line is handled on each call.
            If Mid(hrecs(i).toprintline.Trim, 1, 6).Trim = "1 " & ruletype Or (hrecs(i).level = 1 And ruletype = "*") Then
                itemfound = True
                t = i
                itemlines += 1
                ' hrecs is passed ByVal, but it is still the caller's array. This unslash edit,
                ' and the level change below, are therefore kept in the caller's copy.
                If hrecs(i).data <> "" AndAlso hrecs(i).data.EndsWith("/") Then hrecs(i).data = unslash(hrecs(i).data)
                ' An istring of "*" gives the print line without its leading "1 ". An empty
                ' istring gives the data alone. Any other istring gives a label, for example
                ' "Scheiding: 1990".
                item.data(itemlines) = IIf(istring = "*", Mid(hrecs(i).toprintline.Trim, 3), IIf(istring = "", hrecs(i).data, istring & ": " & hrecs(i).data))
                item.level(itemlines) = hrecs(i).level
                ' In long mode the deeper lines below the match are added as well. For NOTE, DATE,
                ' PLAC, CONT and CONC lines the tag is cut off, so only the text after it remains.
                If lang = True Or verplower = True Then
                    Do Until i >= hrecs.GetUpperBound(0)
                        i += 1
                        If hrecs(i).level <= 1 Then Exit Do
                        itemlines += 1
                        item.data(itemlines) = Mid(hrecs(i).toprintline.Trim, 3)
                        item.level(itemlines) = hrecs(i).level
                        tag = Mid(hrecs(i).toprintline.Trim, 3, 4)
                        If tag = "NOTE" Or tag = "DATE" Or tag = "PLAC" Or tag = "CONT" Or tag = "CONC" Then
                            item.data(itemlines) = Mid(hrecs(i).toprintline.Trim, 7)
                        End If
                    Loop
                End If
                ' Setting the level to 0 stops this line from matching again. This is what ends
                ' the "Do While t" loops in itemmise: each call uses up one line and returns False
                ' once no match is left.
                hrecs(t).level = 0
                If meerdere = False Then Exit For
                ' With meerdere set, a blank spacer line is added after the item, at the same
                ' level as the line before it.
                itemlines += 1
                item.data(itemlines) = " "
                item.level(itemlines) = item.level(itemlines - 1)
                Exit For
            End If
        Next
        Return itemfound
    End Function
    Function itemmise(ByVal dsn As Integer) As reportitems()
        Dim famrecs() As gedcomrec
        ' The concise report option decides which flags are passed to getfamrecs when the family
        ' lines are fetched.
        If Module1.files.Beknoptrapport.Checked = True Then
            gsets.dc(dsn).getfamrecs(gsets.dc(dsn).decodefamsnum(id, False), famrecs, False, True, False) 'Haal de relatierecords eerste keer op met de beknopte records
        Else
            gsets.dc(dsn).getfamrecs(gsets.dc(dsn).decodefamsnum(id, False), famrecs, False, False, True)
        End If
        Dim gedcomobjectitems() As String
        Dim lang As Boolean
        ' This list drives the layout of the report. Each "beginbox" starts a section whose type
        ' is the text after the space. Entry 0 is skipped by the loop below.
        gedcomobjectitems = {"", _
        "beginbox partners", _
        "HUSB", "WIFE", _
        "endbox", _
        "beginbox kinderen", _
        "CHIL", _
        "endbox", _
        "beginbox verloving", _
        "MARL", "MARB", _
        "endbox", _
        "beginbox huwelijk", _
        "ORDI", "MARR", _
        "endbox", _
        "beginbox scheiding", _
        "DIV", _
        "endbox", _
        "beginbox aantekeningen", _
        "NOTE", _
        "endbox", _
        "beginbox overige", _
        "rest", _
        "endbox"}
        Dim rti(100) As reportitems
        Dim ni, z, capt As Integer
        Dim tag As String
        ni = 0
        capt = 0
        lang = Not Module1.files.Beknoptrapport.Checked
        ni = 1
        ' Section 1 always holds the identifier line. The boxed sections start at index 2.
        rti(1).type = "id"
        ReDim rti(1).data(1)
        ReDim rti(1).level(1)
        rti(1).data(1) = id & " in dataset " & gsets.dc(orgdsn).filename
        rti(1).level(1) = 1

        For z = 1 To gedcomobjectitems.GetUpperBound(0)
            tag = Mid(gedcomobjectitems(z), 1, 4)
            If tag = "endb" Then
                ' The 1000-line buffer of the current section is cut down to the number of lines
                ' actually written to it.
                ReDim Preserve rti(ni).data(capt) : ReDim Preserve rti(ni).level(capt)
            ElseIf tag = "begi" Then
                ni = ni + 1
                ReDim rti(ni).data(1000) : ReDim rti(ni).level(1000)
                rti(ni).type = Mid(gedcomobjectitems(z), gedcomobjectitems(z).IndexOf(" ") + 2)
                capt = 0
            ElseIf tag = "HUSB" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "HUSB", "", rti(ni), capt, lang)
                Loop
            ElseIf tag = "WIFE" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "WIFE", "", rti(ni), capt, lang)
                Loop
            ElseIf tag = "CHIL" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "CHIL", "", rti(ni), capt, lang)
                Loop
            ElseIf tag = "MARL" Then
                procesitem(famrecs, "MARL", "Ondertrouw", rti(ni), capt, lang)
            ElseIf tag = "MARB" Then
                procesitem(famrecs, "MARB", "Verloving", rti(ni), capt, lang)
            ElseIf tag = "ORDI" Then
                procesitem(famrecs, "ORDI", "Kerkelijke inzegening", rti(ni), capt, lang)
            ElseIf tag = "MARR" Then
                procesitem(famrecs, "MARR", "Officiele aanvang", rti(ni), capt, lang)
            ElseIf tag = "DIV" Then
                procesitem(famrecs, "DIV", "Scheiding", rti(ni), capt, lang)
                ' Both DIV and _DIV lines are placed in the divorce box.
                procesitem(famrecs, "_DIV", "Scheiding", rti(ni), capt, lang)
            ElseIf tag = "NOTE" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "NOTE", "Aantekening", rti(ni), capt, lang, False, True)
                Loop
            ElseIf tag = "SOUR" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "SOUR", "Bron", rti(ni), capt, lang, True)
                Loop
            ElseIf tag = "rest" Then
                Dim t As Boolean = True
                Do While t
                    t = procesitem(famrecs, "*", "*", rti(ni), capt, lang, False, True)
                Loop
            End If
        Next z
        ' rti is trimmed to the number of sections actually used, from a fixed capacity of 100.
        ReDim Preserve rti(ni)
        Return rti
    End Function

    Sub change(ByVal dsn As Integer, ByVal Labelint As Integer, ByVal text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal optie1 As String, ByVal optie2 As String, ByVal optie3 As String)
        Dim updated As Boolean = False
        If id Is Nothing Then Exit Sub
        ' Records whose id is Nothing or ends with "#" are never changed.
        If id.EndsWith("#") = True Then Exit Sub
        If recs Is Nothing = False Then
            Dim total1 As String
            Dim rti(), oldrti() As reportitems
            Dim m As Integer
            total1 = "Regel toegepast op relatie  " & Me.expid(dsn)
            ' The before-snapshot for the change log is only built when the long report is
            ' selected.
            If Module1.files.Beknoptrapport.Checked = False Then
                oldrti = gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(id, False)).itemmise(dsn)
            End If
            For m = 1 To numrecords
                With recs(m)
                    If .tag = Labelint Then
                        ' The replacement works in both directions. Data equal to text1 becomes
                        ' Text2 when optie2 is "gebruiken", and data equal to Text2 becomes text1
                        ' when optie1 is "gebruiken". Otherwise a non-empty Text3 is used when
                        ' optie3 is "gebruiken". For example, with text1 "Amsterdam", Text2
                        ' "A'dam" and optie2 "gebruiken", every "Amsterdam" becomes "A'dam". If
                        ' text1 equals Text2, only the first case applies.
                        Select Case .data
                            Case text1
                                If optie2 = "gebruiken" Then
                                    .data = Text2
                                    updated = True
                                ElseIf optie3 Is Nothing = False Then
                                    If optie3 = "gebruiken" And Text3 <> "" Then
                                        .data = Text3
                                        updated = True
                                    End If
                                End If
                            Case Text2
                                If optie1 = "gebruiken" Then
                                    .data = text1
                                    updated = True
                                ElseIf optie3 Is Nothing = False Then
                                    If optie3 = "gebruiken" And Text3 <> "" Then
                                        .data = Text3
                                        updated = True
                                    End If
                                End If
                        End Select
                    End If
                End With
            Next
            ' analyse is run again so that start date, start place and line order reflect the
            ' edited values. The before and after report items are then written out as one logged
            ' HTML table.
            If updated = True Then
                analyse(dsn)
                If Module1.files.Beknoptrapport.Checked = False Then
                    rti = gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(id, False)).itemmise(dsn)
                    total1 = total1 & writeitemtablehtmllong(oldrti, rti, Nothing)
                    logsconsolelog(total1, fnumrep, Nothing, False, False)
                End If
            End If
        End If
    End Sub

End Structure

Partial Structure refrecords
    Dim reffed, filtered As Boolean
    Dim calcminage As Integer 'als geen minage bekend calcminage = -1
    Dim resolved As Boolean
    Dim copietooutput As Boolean

End Structure

End Structure
