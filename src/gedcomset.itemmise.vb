' Builds sectioned report lines from a person's GEDCOM-style records, applies value-replacement
' rules to those records, re-derives a person's summary fields, and holds family-record members
' for copying, spouse keys and member counts. itemmise walks a fixed layout template, opening one
' reportitems box per "beginbox" entry and filling it through procesitem. Each procesitem call
' consumes one matching level-1 record, plus its subordinates when asked, and zeroes that record's
' level so the final wildcard pass only picks up what no earlier tag took. change edits matching
' records in place and, when anything changed, calls analyse and logs the rule. analyse resets and
' recomputes dates, places, sex, name keys and birth/death fallbacks from recs, and may append a
' sex record or a birth line.
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Xml.XPath

Imports C1.Win.C1FlexGrid
Imports gedcompare_7._3.commonconstandstrucs


Partial Public Structure gedcomset
    
    Partial Public Structure persrecords

        ''' <summary>
        ''' Appends to item the first record in hrecs, searched from index 1, whose trimmed print
        ''' line starts with "1 " plus ruletype; with ruletype "*" it takes the first record still
        ''' at level 1. Returns whether one was found. ruletype must be four characters for the
        ''' six-character prefix compare, hence "SEX " and "CHR " with a trailing space. itemlines
        ''' is the shared write cursor into item.data and item.level and is incremented before each
        ''' write, so slot 0 stays empty and the caller must have sized the arrays.
        ''' </summary>
        Public Function procesitem(ByVal hrecs() As gedcomrec, ByVal ruletype As String, ByVal istring As String, ByRef item As reportitems, ByRef itemlines As Integer, ByVal lang As Boolean, Optional ByVal verplower As Boolean = False, Optional ByVal meerdere As Boolean = False) As Boolean

            Dim lo1 As Integer
            Dim gevonden As Boolean = False
            Dim tempcontext As String
            Dim hline As Integer

            For lo1 = 1 To hrecs.GetUpperBound(0)
                If Mid(hrecs(lo1).toprintline.Trim, 1, 6) = "1 " & ruletype Or (hrecs(lo1).level = 1 And ruletype = "*") Then
                    gevonden = True
                    hline = lo1
                    itemlines += 1

                    ' Data ending in a slash goes through unslash before display, and the result
                    ' is written back into hrecs.
                    If hrecs(lo1).data <> "" Then
                        If hrecs(lo1).data.EndsWith("/") Then
                            hrecs(lo1).data = unslash(hrecs(lo1).data)
                        End If
                    End If

                    ' istring "*" shows the print line from its third character, i.e. the tag and
                    ' value without the level digit and space. An empty istring shows the bare
                    ' data. Any other label gives, for example, "Geboorte: " followed by the data.
                    item.data(itemlines) = IIf(istring = "*", Mid(hrecs(lo1).toprintline.Trim, 3), IIf(istring = "", hrecs(lo1).data, istring & ": " & hrecs(lo1).data))
                    item.level(itemlines) = hrecs(lo1).level

                    ' Subordinate records are copied only in the full report (lang) or when the
                    ' caller forces them (verplower). The loop stops at the next record of level 1
                    ' or lower, leaving that record for later calls.
                    If lang Or verplower Then
                        Do While lo1 < hrecs.GetUpperBound(0)
                            lo1 += 1
                            If hrecs(lo1).level <= 1 Then Exit Do
                            itemlines += 1
                            item.data(itemlines) = ""
                            item.level(itemlines) = hrecs(lo1).level
                            tempcontext = Mid(hrecs(lo1).toprintline.Trim, 3, 4)
                            ' For these tags the tag itself is dropped: Mid from 7 on "2 DATE 1
                            ' JAN 1900" gives " 1 JAN 1900" with its leading space. Other
                            ' subordinate tags are shown together with their tag.
                            If tempcontext = "FAMS" Or tempcontext = "FAMC" Or tempcontext = "NOTE" Or tempcontext = "CHIL" Or tempcontext = "HUSB" Or tempcontext = "WIFE" _
                                Or tempcontext = "DATE" Or tempcontext = "PLAC" Or tempcontext = "CONT" Or tempcontext = "CONC" _
                                Then
                                item.data(itemlines) = Mid(hrecs(lo1).toprintline.Trim, 7)
                            Else
                                item.data(itemlines) = Mid(hrecs(lo1).toprintline.Trim, 3)
                            End If
                        Loop
                    End If
                    ' Zeroing the matched record's level takes it out of the level-1 test of the
                    ' "*" rule, so the "rest" loop in itemmise ends once no level-1 record is
                    ' left. Subordinate records keep their levels.
                    hrecs(hline).level = 0

                    ' With meerdere, a single-space line at the previous line's level separates
                    ' repeated items such as several events.
                    If meerdere Then
                        itemlines += 1
                        item.data(itemlines) = " "
                        item.level(itemlines) = item.level(itemlines - 1)
                    End If
                    ' Only one record is taken per call, so callers loop on the return value to
                    ' collect repeats.
                    Exit For
                End If

            Next

            Return gevonden

        End Function

        ''' <summary>
        ''' Returns the person's report as an array of boxes. Index 0 is unused, index 1 holds the
        ''' id line, and each later index holds one template section. Each section's data and level
        ''' arrays are 1-based, with an upper bound equal to the number of lines written.
        ''' </summary>
        Public Function itemmise(ByVal dsn As Integer) As reportitems()
            Dim lrecs() As gedcomrec
            Dim lines() As String
            Dim lo1, lengte, itemlines, itemsaant As Integer
            Dim itemarray() As reportitems
            ' taal is True for the full report, which makes procesitem include subordinate records
            ' for every tag.
            Dim taal As Boolean = Not files.Beknoptrapport.Checked
            Dim tempmain As String
            Dim tempB, tempC, tempD, tempE, tempF, tempG, tempH, tempI As Boolean

            ' The two report modes fetch the person's records with different option flags, and
            ' lrecs is filled by reference.
            If files.Beknoptrapport.Checked = False Then
                gsets.dc(dsn).getpersondatarecsnew(gsets.dc(dsn).decodepersnum(Me.id, False), lrecs, False, True, False)
            Else
                gsets.dc(dsn).getpersondatarecsnew(gsets.dc(dsn).decodepersnum(Me.id, False), lrecs, True, False, True)
            End If

            ' In the layout template, each "beginbox name" opens a section, the tag entries after
            ' it fill that section in order, and "endbox" closes it. Entry 0 is blank because the
            ' loop starts at 1, and only the first four characters of each entry are matched.
            lines = New String() {"", _
              "beginbox basisgegevens", "NAME", "SEX", "BIRT", "BAPM", "DEAT", _
              "BURI", "endbox", "beginbox feiten", "EVEN", "ADDR", "RELI", "OCCU", "endbox", _
              "beginbox aantekeningen", "NOTE", _
              "endbox", "beginbox gezin met ouders", _
              "FAMC", "endbox", _
              "beginbox eigen gezin", _
              "FAMS", _
              "endbox", _
              "beginbox overige", _
              "rest", _
              "endbox"}

            ' Room for 100 boxes, trimmed to the used count at the end.
            ReDim itemarray(100)

            lengte = lines.GetUpperBound(0)
            itemsaant = 0
            itemlines = 0
            ' Box 1 is the id line, so the first template section becomes box 2.
            itemsaant = 1

            itemarray(1).type = "id"
            ReDim itemarray(1).data(1)
            ReDim itemarray(1).level(1)
            ' The dataset name is taken from orgdsn, not from the dsn argument.
            itemarray(1).data(1) = Me.id & " in dataset " & gsets.dc(orgdsn).filename
            itemarray(1).level(1) = 1

            For lo1 = 1 To lengte
                tempmain = Mid(lines(lo1), 1, 4)
                If tempmain = "endb" Then
                    ' Trims the section's arrays from 1000 slots to the lines actually written; an
                    ' empty section keeps only slot 0.
                    ReDim Preserve itemarray(itemsaant).data(itemlines)
                    ReDim Preserve itemarray(itemsaant).level(itemlines)
                ElseIf tempmain = "begi" Then
                    itemsaant += 1
                    ' A section holds at most 1000 lines, and procesitem writing beyond that
                    ' raises an index error.
                    ReDim itemarray(itemsaant).data(1000)
                    ReDim itemarray(itemsaant).level(1000)
                    ' IndexOf is zero-based and Mid one-based, so +2 starts just after the space.
                    ' For example, "beginbox feiten" has its space at index 8, and Mid from 10
                    ' gives "feiten".
                    itemarray(itemsaant).type = Mid(lines(lo1), lines(lo1).IndexOf(" ") + 2)
                    itemlines = 0
                ElseIf tempmain = "NAME" Then
                    procesitem(lrecs, "NAME", "Naam", itemarray(itemsaant), itemlines, taal)

                ElseIf tempmain = "SEX" Then
                    ' The template entry "SEX" has three characters, so Mid(...,1,4) still equals
                    ' "SEX", while the rule passes "SEX " padded to four.
                    procesitem(lrecs, "SEX ", "Geslacht", itemarray(itemsaant), itemlines, taal)

                ElseIf tempmain = "BIRT" Then
                    ' Birth, baptism, death and burial pass verplower True, so their dates and
                    ' places appear even in the concise report.
                    procesitem(lrecs, "BIRT", "Geboorte", itemarray(itemsaant), itemlines, taal, True)

                ElseIf tempmain = "BAPM" Then
                    procesitem(lrecs, "BAPM", "Doop", itemarray(itemsaant), itemlines, taal, True)
                    ' A baptism may also be recorded as CHR. Both are tried, and any found are
                    ' shown under the same label.
                    procesitem(lrecs, "CHR ", "Doop", itemarray(itemsaant), itemlines, taal, True)

                ElseIf tempmain = "DEAT" Then
                    procesitem(lrecs, "DEAT", "Overlijden", itemarray(itemsaant), itemlines, taal, True)

                ElseIf tempmain = "BURI" Then
                    procesitem(lrecs, "BURI", "Begrafenis", itemarray(itemsaant), itemlines, taal, True)
                    ' Cremation is listed in the same section as burial.
                    procesitem(lrecs, "CREM", "Crematie", itemarray(itemsaant), itemlines, taal, True)

                ElseIf tempmain = "EVEN" Then
                    ' Repeatable tags loop until procesitem finds no further match, and each found
                    ' item is followed by a separator line.
                    tempB = True
                    Do While tempB
                        tempB = procesitem(lrecs, "EVEN", "Feit/gebeurtenis", itemarray(itemsaant), itemlines, taal, False, True)
                    Loop
                ElseIf tempmain = "ADDR" Then
                    tempC = True
                    Do While tempC
                        tempC = procesitem(lrecs, "ADDR", "Adres", itemarray(itemsaant), itemlines, taal, False, True)
                    Loop
                ElseIf tempmain = "RELI" Then
                    ' Only the first religion record is taken.
                    procesitem(lrecs, "RELI", "Geloof", itemarray(itemsaant), itemlines, taal, True, True)
                ElseIf tempmain = "OCCU" Then
                    tempD = True
                    Do While tempD
                        tempD = procesitem(lrecs, "OCCU", "Beroep", itemarray(itemsaant), itemlines, taal, False, True)
                    Loop
                ElseIf tempmain = "NOTE" Then
                    tempE = True
                    Do While tempE
                        tempE = procesitem(lrecs, "NOTE", "Aantekening", itemarray(itemsaant), itemlines, taal, False, True)
                    Loop
                ElseIf tempmain = "SOUR" Then
                    tempF = True
                    Do While tempF
                        tempF = procesitem(lrecs, "SOUR", "Bron", itemarray(itemsaant), itemlines, taal, True)
                    Loop
                ElseIf tempmain = "FAMC" Then
                    tempG = True
                    Do While tempG
                        tempG = procesitem(lrecs, "FAMC", "Gezin met ouders", itemarray(itemsaant), itemlines, taal, True, True)
                    Loop
                ElseIf tempmain = "FAMS" Then
                    tempH = True
                    Do While tempH
                        tempH = procesitem(lrecs, "FAMS", "Gezin met partner", itemarray(itemsaant), itemlines, taal, True, True)
                    Loop
                    ''''''''overige''''''''''''''''
                ElseIf tempmain = "rest" Then
                    ' The wildcard pass shows every level-1 record not zeroed by an earlier match,
                    ' each as its print line minus the level digit.
                    tempI = True
                    Do While tempI
                        tempI = procesitem(lrecs, "*", "*", itemarray(itemsaant), itemlines, taal, False, True)
                    Loop
                End If
            Next

            ReDim Preserve itemarray(itemsaant)

            Return itemarray
        End Function


        ''' <summary>
        ''' Applies a replacement rule to every record whose tag equals Labelint. A trimmed value
        ''' equal to text1 becomes Text2 when optie2 is "gebruiken". A value equal to Text2 becomes
        ''' text1 when optie1 is "gebruiken". Otherwise either value becomes a non-empty Text3 when
        ''' optie3 is "gebruiken". The text1 test runs first, so a value matching both is treated as
        ''' text1.
        ''' </summary>
        Public Shadows Sub change(ByVal dsn As Integer, ByVal Labelint As Integer, ByVal text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal optie1 As String, ByVal optie2 As String, ByVal optie3 As String)
            Dim lo1, ltag As Integer
            Dim tempString As String
            Dim tempString2 As String
            Dim alteredflag As Boolean = False

            ' Persons without an id, or whose id ends in "#", are left untouched.
            If id Is Nothing Then Exit Sub
            If id.EndsWith("#") Then Exit Sub

            If Not recs Is Nothing Then
                ' The log message is built before any edit, so it carries the name as it was
                ' before the rule.
                tempString = "Regel toegepast op persoon " & expname(False)

                For lo1 = 1 To numrecords
                    ltag = recs(lo1).tag

                    If ltag = Labelint Then
                        tempString2 = recs(lo1).data.Trim
                        If tempString2 = text1 Then
                            If optie2 = "gebruiken" Then
                                recs(lo1).data = Text2
                                alteredflag = True
                            ElseIf Not optie3 Is Nothing Then
                                If optie3 = "gebruiken" And Text3 <> "" Then
                                    recs(lo1).data = Text3
                                    alteredflag = True
                                End If
                            End If
                        ElseIf tempString2 = Text2 Then
                            If optie1 = "gebruiken" Then
                                recs(lo1).data = text1
                                alteredflag = True
                            ElseIf Not optie3 Is Nothing And Text3 <> "" Then
                                If optie3 = "gebruiken" Then
                                    recs(lo1).data = Text3
                                    alteredflag = True
                                End If
                            End If
                        End If
                    End If

                Next
                ' Only when something changed is the person re-analysed, so derived fields follow
                ' the edited records, and the message written to both the log and the report.
                If alteredflag Then
                    analyse(dsn)
                    logsconsolelog(tempString, fnumlog, Nothing, False, False)
                    logsconsolelog(tempString, fnumrep, Nothing, False, False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Recomputes the person's derived fields from recs in a single pass over the 1-based array
        ''' up to its upper bound, resetting the fields first. As a side effect, dates are
        ''' normalised and written back into the records.
        ''' </summary>
        Public Shadows Sub analyse(ByVal dsn As Integer)
            Dim lo1, taglevel As Integer
            Dim lc As Boolean = False
            Dim calledbytestdata As Boolean = False
            ' calledbytestdata is True when the call stack mentions gedcom_in (case-insensitive,
            ' at any position after 0), and it is passed on to formatdate.
            If Environment.StackTrace.ToLower.IndexOf("gedcom_in") > 0 Then calledbytestdata = True

            Dim innhlvl As Boolean = False


            Dim tempA As Boolean
            Dim tempstring As String

            resolved = False

            marrdates = Nothing

            birtdate = ""
            birtplac = ""

            buridate = ""
            buriplac = ""

            chrdate = ""
            chrplac = ""

            sex = "U"
            nick = ""
            name = ""

            deatdate = ""
            deatplac = ""

            dead = False

            hasfamc = False
            hasfams = False

            origid = Me.id

            lo1 = 0

            Do While lo1 < recs.GetUpperBound(0)
                lo1 += 1

                If recs(lo1).data Is Nothing Then recs(lo1).data = ""

                ' A stillborn marker in any record sets innhlvl, which at the end copies the birth
                ' date into the death date.
                If recs(lo1).data.ToLower = "stillborn" Or recs(lo1).data.ToLower = "doodgeboren" Then innhlvl = True
                ' taglevel remembers the tag of the latest level-1 record, so the level-2 dates
                ' and places that follow are attributed to that event.
                If recs(lo1).level = 1 Then
                    taglevel = recs(lo1).tag
                End If

                Select Case recs(lo1).tag
                    Case 103
                        ' Seeing tag 103 records that such an event exists; without one, a "1
                        ' BIRT" line is appended after the loop.
                        tempA = True
                    Case 192
                    Case 195
                        rin = recs(lo1).data
                    Case 186
                        refn = recs(lo1).data
                    Case 194
                        rfn = recs(lo1).data

                    Case 167 'nick
                        nick = recs(lo1).data
                    Case 166 'name
                        ' Only the level-1 name is formatted and stored back.
                        If recs(lo1).level = 1 Then
                            name = formatname(recs(lo1).data)
                            recs(lo1).data = name
                        End If
                    Case 125 'Date
                        ' Dates count only at level 2, and the parent tag chooses which field
                        ' receives the normalised value and its calcdate form. For example, a date
                        ' under tag 126 fills deatdate and cdeatdate.
                        If recs(lo1).level = 2 Then
                            Select Case taglevel
                                Case 103
                                    birtdate = formatdate(recs(lo1).data, calledbytestdata, expname(False))
                                    recs(lo1).data = birtdate

                                    cbirtdate = calcdate(birtdate)
                                Case 110
                                    chrdate = formatdate(recs(lo1).data, calledbytestdata, expname(False))
                                    recs(lo1).data = chrdate
                                    cchrdate = calcdate(chrdate)

                                Case 126
                                    deatdate = formatdate(recs(lo1).data, calledbytestdata, expname(False))
                                    recs(lo1).data = deatdate

                                    cdeatdate = calcdate(deatdate)

                                Case 104, 121
                                    buridate = formatdate(recs(lo1).data, calledbytestdata, expname(False))
                                    recs(lo1).data = buridate
                                    cburidate = calcdate(buridate)

                                Case Else
                                    ' Dates under other events are still normalised in the record
                                    ' but kept in no field.
                                    recs(lo1).data = formatdate(recs(lo1).data, calledbytestdata, expname(False))

                            End Select

                        End If

                    Case 180 'place
                        ' taglevel is turned into text and compared with the numbers by implicit
                        ' conversion. The place's own level is not checked, so any place record
                        ' after a matching level-1 record sets the field, and a later one
                        ' overwrites it.
                        tempstring = Left(taglevel, 6)
                        If tempstring = 103 Then
                            birtplac = recs(lo1).data

                        ElseIf tempstring = 110 Then
                            chrplac = recs(lo1).data

                        ElseIf tempstring = 126 Then
                            deatplac = recs(lo1).data
                        ElseIf tempstring = 104 Or tempstring = 121 Then
                            buriplac = recs(lo1).data

                        End If

                    Case 198 'sex
                        sex = recs(lo1).data

                    Case 104, 121, 126 'deat/buri
                        ' Any record carrying one of these tags marks the person dead.
                        dead = True

                    Case 144 'fams
                        hasfams = True
                    Case 143 'famc
                        hasfamc = True

                End Select
                lc = False

            Loop

            If sex Is Nothing Then sex = "U"
            If sex = "" Then sex = "U"

            ' With unknown sex and a spouse family, sex is inferred from the partner: a wife whose
            ' husband is "M" becomes "F", and a husband whose wife is "F" becomes "M". The first
            ' family that decides it ends the search.
            If sex = "U" And hasfams Then
                'special case, change into gender if married-partner is known and has gender set
                Dim tfams As Integer
                Dim twife As Integer
                Dim thusb As Integer
                Dim tlo1 As Integer
                Dim tlrec As gedcomrec

                For tlo1 = 1 To numrecords
                    If recs(tlo1).tag = 144 Then
                        tfams = gsets.dc(dsn).decodefamsnum(recs(tlo1).data, False)
                        If tfams > 0 Then
                            ' Families with neither spouse id set are skipped.
                            If Not (gsets.dc(dsn).fams(tfams).husbid = "" And gsets.dc(dsn).fams(tfams).wifeid = "") Then
                                If gsets.dc(dsn).fams(tfams).wifeid = Me.id Then
                                    thusb = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(tfams).husbid, False)
                                    If thusb > 0 Then
                                        If Not gsets.dc(dsn).pers(thusb).sex Is Nothing Then
                                            If gsets.dc(dsn).pers(thusb).sex.ToUpper = "M" Then
                                                sex = "F"
                                                Exit For
                                            End If
                                        End If
                                    End If
                                ElseIf gsets.dc(dsn).fams(tfams).husbid = Me.id Then
                                    twife = gsets.dc(dsn).decodepersnum(gsets.dc(dsn).fams(tfams).wifeid, False)
                                    If twife > 0 Then
                                        If Not gsets.dc(dsn).pers(twife).sex Is Nothing Then
                                            If gsets.dc(dsn).pers(twife).sex.ToUpper = "F" Then
                                                sex = "M"
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next tlo1
                ' A confirmed sex is written into the existing sex record, or a new level-1 record
                ' is added.
                If sex <> "U" Then
                    'indien geslacht bevestigd is, tag toevoegen of nieuwe # verhogen.
                    For tlo1 = 1 To numrecords
                        If recs(tlo1).tag = 198 Then
                            recs(tlo1).data = sex
                            Exit For
                        End If
                    Next tlo1
                    ' After a For loop runs to completion, tlo1 is numrecords + 1, so this detects
                    ' that no sex record was found.
                    If tlo1 > numrecords Then
                        tlrec.level = 1
                        tlrec.tag = 198
                        tlrec.data = sex
                        recsadd(tlrec, 0)
                    End If
                End If
            End If

            ' Names without a slash are wrapped whole, e.g. "Jan" becomes "/Jan/".
            If InStr(name, "/") = 0 Then name = "/" + name + "/"

            If origid = "" Then origid = Me.id
            If birtplac <> "" Then wbirtplac = calcwimdex(birtplac)
            If chrplac <> "" Then wchrplac = calcwimdex(chrplac)
            If deatplac <> "" Then wdeatplac = calcwimdex(deatplac)
            If buriplac <> "" Then wburiplac = calcwimdex(buriplac)

            ' The a-prefixed fields use birth data if a birth date exists, otherwise christening
            ' data, and likewise death or else burial. The choice rests on the date alone, so the
            ' place comes from the same event even when it is empty.
            If birtdate <> "" Then
                abirtdate = birtdate
                cabirtdate = cbirtdate
                abirtplac = birtplac
                wabirtplac = wbirtplac
            Else
                abirtdate = chrdate
                cabirtdate = cchrdate
                abirtplac = chrplac
                wabirtplac = wchrplac
            End If

            If deatdate <> "" Then
                adeatdate = deatdate
                cadeatdate = cdeatdate
                adeatplac = deatplac
                wadeatplac = wdeatplac
            Else
                adeatdate = buridate
                cadeatdate = cburidate
                adeatplac = buriplac
                wadeatplac = wburiplac

            End If

            Try
                ' Given-name key comes from the text before the first slash, surname key from the
                ' text between it and the last character. For "Jan /Smit/" the slash is at index
                ' 4, giving "Jan ", then Mid from 6 for 10 - 4 - 2 = 4 characters, "Smit". Any
                ' failure leaves the key empty.
                vnwimdex = calcwimdex(Left(name, name.IndexOf("/")))
            Catch
                vnwimdex = ""
            End Try
            Try
                anwimdex = calcwimdex(Mid(name, name.IndexOf("/") + 2, Len(name) - name.IndexOf("/") - 2))
            Catch
                anwimdex = ""
            End Try

            If Not tempA Then
                ' lo1 now equals the upper bound of recs, so the birth line goes one past it and
                ' numrecords is set to that position.
                lo1 += 1
                Me.numrecords = lo1
                records(lo1) = "1 BIRT"
            End If

            If innhlvl Then
                ' This runs after the a-prefixed fields were set, so adeatdate keeps its earlier
                ' value.
                deatdate = birtdate
                cdeatdate = cbirtdate
            End If

        End Sub

    End Structure


    Partial Public Structure famrecords
        Dim needscanningforredundancy As Boolean
        Dim id As String

        Dim filtered As Boolean

        Dim husbid, wifeid As String
        ''' <summary>
        ''' chilid is used from index 1: chilcnt reports its upper bound, so slot 0 is not counted.
        ''' </summary>
        Dim chilid() As String
        ''' <summary>
        ''' Setting the count resizes chilid with Preserve. With upper bound 3, setting 5 grows it
        ''' to 0..5, setting 1 keeps 0..1, and the same value changes nothing. A negative value is
        ''' rethrown as a plain Exception with the index error's message. A Nothing chilid is
        ''' allocated fresh because GetUpperBound raises NullReferenceException.
        ''' </summary>
        Public Property chilcnt() As Integer
            Get
                If Not chilid Is Nothing Then
                    Return chilid.GetUpperBound(0)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                Try
                    Select Case value
                        Case Is > chilid.GetUpperBound(0)
                            ReDim Preserve chilid(value)
                        Case chilid.GetUpperBound(0)
                            'chilid stays the same
                        Case 0 To chilid.GetUpperBound(0) - 1
                            ReDim Preserve chilid(value)
                        Case Else
                            Throw New System.IndexOutOfRangeException
                    End Select
                Catch nrex As NullReferenceException
                    ReDim chilid(value)
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
            End Set
        End Property
        Dim maybegay As Integer
        Dim resolved As Boolean

        Dim endcause, startdate, enddate As String
        Dim calcminage As Integer

        Dim copietooutput As Boolean


        Public maybesameas, notsameas As stringarray
        Dim origid As String
        Dim recs() As gedcomrec


        Dim orgdsn As Integer
        Dim startplac As String


        Public Sub makecopy(ByRef target As famrecords, ByVal dsn As Integer)
            ' On Error Resume Next skips any field whose Clone fails, such as a Nothing string,
            ' leaving that target field as it was.
            On Error Resume Next

            target.needscanningforredundancy = Me.needscanningforredundancy
            target.id = CType(Me.id.Clone, String)

            target.filtered = Me.filtered

            target.husbid = CType(Me.husbid.Clone, String)
            target.wifeid = CType(Me.wifeid.Clone, String)
            ' Array Clone makes a shallow copy of the element array.
            target.chilid = CType(Me.chilid.Clone, String())
            ' chilid already has the matching size here, so this hits the equal-size case of the
            ' setter.
            target.chilcnt = Me.chilcnt
            target.maybegay = Me.maybegay
            target.resolved = Me.resolved


            target.endcause = CType(Me.endcause.Clone, String)
            target.startdate = CType(Me.startdate.Clone, String)
            target.enddate = CType(Me.enddate.Clone, String)
            target.calcminage = Me.calcminage

            target.copietooutput = Me.copietooutput

            target.notsameas = Me.notsameas
            target.origid = CType(Me.origid.Clone, String)
            target.recs = CType(Me.recs.Clone, gedcomrec())
            On Error GoTo 0

            ' Error handling is restored before the target's analyse, so failures there propagate
            ' to the caller.
            target.analyse(dsn)
        End Sub

        ''' <summary>
        ''' Husband's key in dataset dsn, built by concatenating his given-name and surname keys;
        ''' wwifeid does the same for the wife.
        ''' </summary>
        ReadOnly Property whusbid(ByVal dsn As Integer) As String
            Get
                Dim lo1 As Object
                Dim myvnwind As String
                lo1 = gsets.dc(dsn).decodepersnum(Me.husbid, False)
                myvnwind = gsets.dc(dsn).pers(lo1).vnwimdex
                myvnwind = myvnwind + gsets.dc(dsn).pers(lo1).anwimdex

                Return myvnwind
            End Get
        End Property

        ReadOnly Property wwifeid(ByVal dsn As Integer) As String
            Get
                Dim lo1 As Object
                Dim myvnwind As String

                lo1 = gsets.dc(dsn).decodepersnum(wifeid, False)
                myvnwind = gsets.dc(dsn).pers(lo1).vnwimdex
                myvnwind = myvnwind + gsets.dc(dsn).pers(lo1).anwimdex

                Return myvnwind
            End Get
        End Property

        ''' <summary>
        ''' Default property giving a couple key built from both spouses' name keys. With both ids
        ''' present it is the husband's key, ";" and the wife's key. With one present, the missing
        ''' side's key stays Nothing, and the final comparison replaces the provisional string with
        ''' both keys joined by "; " in ascending order. With neither present it is empty.
        ''' </summary>
        Default ReadOnly Property partstring(ByVal dsn) As String
            Get
                Dim tempstring As String

                Dim a, b As String
                If Not (iswimnull(Me.husbid, True) Or iswimnull(Me.wifeid, True)) Then
                    Dim lo1 As Integer

                    lo1 = gsets.dc(dsn).decodepersnum(husbid, False)
                    If lo1 >= 0 Then
                        a = gsets.dc(dsn).pers(lo1).vnwimdex + gsets.dc(dsn).pers(lo1).anwimdex
                    End If
                    lo1 = gsets.dc(dsn).decodepersnum(wifeid, False)
                    If lo1 >= 0 Then
                        b = gsets.dc(dsn).pers(lo1).vnwimdex + gsets.dc(dsn).pers(lo1).anwimdex
                    End If

                    tempstring = a & ";" & b

                ElseIf Not (iswimnull(Me.husbid, True) And iswimnull(Me.wifeid, True)) Then
                    Dim lo1 As Integer

                    If iswimnull(husbid, True) Then
                        lo1 = gsets.dc(dsn).decodepersnum(wifeid, False)
                        If lo1 >= 0 Then
                            b = gsets.dc(dsn).pers(lo1).vnwimdex + gsets.dc(dsn).pers(lo1).anwimdex
                        End If
                        tempstring = "0;" & b

                    Else
                        lo1 = gsets.dc(dsn).decodepersnum(husbid, False)
                        If lo1 >= 0 Then
                            a = gsets.dc(dsn).pers(lo1).vnwimdex + gsets.dc(dsn).pers(lo1).anwimdex
                        End If
                        tempstring = b & ";0"
                    End If
                    If b > a Then
                        tempstring = a & "; " & b
                    Else
                        tempstring = b & "; " & a
                    End If
                Else

                    tempstring = ""
                End If
                Return tempstring
            End Get
        End Property


        ''' <summary>
        ''' Counts each spouse id that is not Nothing plus chilcnt. For example, a husband, no wife
        ''' and two children give 3.
        ''' </summary>
        Public ReadOnly Property numpersons() As Integer
            Get
                Dim ltemp As Integer = 0
                If Me.husbid Is Nothing = False Then ltemp += 1
                If Me.wifeid Is Nothing = False Then ltemp += 1
                ltemp += Me.chilcnt
                Return ltemp
            End Get
        End Property


    End Structure

End Structure
