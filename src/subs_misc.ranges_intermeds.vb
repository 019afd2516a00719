Imports System.IO

Partial Module subs_misc
    ''' <summary>
    ''' Date 1 fills fields 1 (start) and 2 (end), and date 2 fills fields 3 (start) and 4 (end).
    ''' Keywords are matched case-sensitively, so phrases are expected in upper case as in GEDCOM.
    ''' </summary>
    Public Function rangesoverlap(ByVal datestr1 As String, ByVal datestr2 As String, ByRef overlap As String) As Boolean
        ' Test for overlap in date ranges
        '
        ' Returns:  True if overlap
        '           overlap - the overlapping date or range
        '
        ' Passed:   datestr1, datestr2 - ranges to be tested
        Dim x As Integer
        Dim i(4) As Integer
        Dim j(4) As Integer
        Dim y(4) As Integer
        Dim t(4) As String
        Dim beststart As Date, bestend As Date
        Dim maxstartdate As Date, firststartdate As Date, secondstartdate As Date
        Dim minenddate As Date, firstenddate As Date, secondenddate As Date
        Dim beststartdate As Date, bestenddate As Date
        Dim compdate1 As String, compdate2 As Object
        Dim comp1est As Boolean, comp2est As Boolean, comp1abt As Boolean
        Dim beststartcode As Integer, bestendcode As Integer
        Dim strabtestcal As String
        Dim vatestcal As Boolean
        Dim strabt(4) As String
        Dim ls As String
        Dim ls2 As String
        Dim k As Integer

        If datestr1 Is Nothing Then datestr1 = ""
        If datestr2 Is Nothing Then datestr2 = ""
        datestr1 = datestr1.Trim
        datestr2 = datestr2.Trim

        ' check for identical entries or for blank entries -
        ' then life is easy
        If datestr1.ToUpper.Trim <> "" And _
            datestr1.ToUpper.Trim = datestr2.ToUpper.Trim Then
            overlap = datestr1.ToUpper.Trim
            Return True
        ElseIf datestr1.ToUpper.Trim = "" Then
            overlap = datestr2.ToUpper.Trim
            Return True
        ElseIf datestr2.ToUpper.Trim = "" Then
            overlap = datestr1.ToUpper.Trim
            Return True
        End If

        ' initialize
        vatestcal = False

        ' look for "from...to" etc. in text 1
        If Left(datestr1, 7) = "BETWEEN" Then
            ' A BETWEEN phrase must contain AND, and a FROM phrase must contain TO. Without it
            ' InStr returns 0, the length given to Mid is negative and Mid raises an exception.
            ' "BETWEEN 1850 AND 1860" gives 1850 and 1860.
            t(1) = Mid(datestr1, 8, InStr(datestr1, "AND") - 8).Trim
            t(2) = Mid(datestr1, InStr(datestr1, "AND") + 3).Trim
        ElseIf Left(datestr1, 4) = "FROM" Then
            t(1) = Mid(datestr1, 5, InStr(datestr1, "TO") - 5).Trim
            t(2) = Mid(datestr1, InStr(datestr1, "TO") + 2).Trim
        ElseIf InStr(datestr1, "BEF") > 0 Then
            ' The whole phrase, keyword included, becomes one end of the range and the other end
            ' is left empty. BEF bounds only the end and AFT only the start.
            t(2) = datestr1
            t(1) = ""
        ElseIf InStr(datestr1, "AFT") > 0 Then
            t(1) = datestr1
            t(2) = ""
        Else
            ' does not contain comparison operators
            t(2) = datestr1
            ' A plain date is both start and end of its own range.
            t(1) = datestr1
        End If

        ' same for date 2
        If Left(datestr2, 7) = "BETWEEN" Then
            t(3) = Mid(datestr2, 8, InStr(datestr2, "AND") - 8).Trim
            t(4) = Mid(datestr2, InStr(datestr2, "AND") + 3).Trim
        ElseIf Left(datestr2, 4) = "FROM" Then
            t(3) = Mid(datestr2, 5, InStr(datestr2, "TO") - 5).Trim
            t(4) = Mid(datestr2, InStr(datestr2, "TO") + 2).Trim
        ElseIf InStr(datestr2, "BEF") > 0 Then
            t(4) = datestr2
            t(3) = ""
        ElseIf InStr(datestr2, "AFT") > 0 Then
            t(3) = datestr2
            t(4) = ""
        Else
            t(3) = datestr2
            t(4) = datestr2
        End If

        ' extract years and months/days from the four fields
        For x = 1 To 4
            i(x) = 0
            j(x) = 0
            y(x) = 0
            ' Empty fields keep year, month and day at 0, which leaves their date unset below.
            If t(x) Is Nothing Then GoTo skiploop
            If t(x) = "" Then GoTo skiploop

            ' remove trailing blanks, convert month text to GEDCOM format
            t(x) = t(x).Trim
            ' Dutch month abbreviations MRT, MEI and OKT are rewritten in place to MAR, MAY and
            ' OCT before the month lookup. Only the first occurrence of each is replaced.
            If InStr(t(x).ToUpper, "MRT") > 0 Then Mid(t(x), InStr(t(x).ToUpper, "MRT"), 3) = "MAR"
            If InStr(t(x).ToUpper, "MEI") > 0 Then Mid(t(x), InStr(t(x).ToUpper, "MEI"), 3) = "MAY"
            If InStr(t(x).ToUpper, "OKT") > 0 Then Mid(t(x), InStr(t(x).ToUpper, "OKT"), 3) = "OCT"
            If t(x).IndexOf(" ") <= 0 Then
                ' there is no " " in a string that *should* be just a year
                ' - assume we have only year
                i(x) = Val(t(x))
                j(x) = 0
                y(x) = 0
                strabt(x) = ""
            Else
                ' The last word is the year, and words before it are peeled off from the right.
                ' "ABT 5 MAR 1850" gives year 1850, then month MAR, then day 5, and the remaining
                ' "ABT" is kept in strabt as the qualifier.
                i(x) = Val(Mid(t(x), t(x).LastIndexOf(" ") + 1))
                ls = Left(t(x), t(x).LastIndexOf(" ") + 1).Trim
                k = 0

                If (ls).IndexOf(" ") > 0 Then
                    ' string contains more than one space - last element is month, first elements are text
                    ls2 = Mid(ls, (ls).LastIndexOf(" ") + 1).Trim
                    ls = Left(ls, (ls).LastIndexOf(" ") + 1).Trim
                Else
                    ' string contains exactly one space - last element is month
                    ls2 = (ls).Trim
                    ls = ""
                End If
                ' Each month takes three letters in the lookup string, so a match at position 1, 4
                ' ... 34 maps to month 1 to 12. MAR is found at 7, giving (7 + 2) \ 3 = 3; no month
                ' (ABT, EST, CAL) gives 0.
                k = (InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", ls2.ToUpper) + 2) \ 3
                If k < 1 Then
                    ' if here, three element string without month is assumed to contain
                    '   text with a forced out year
                    j(x) = 0
                    y(x) = 0
                    strabt(x) = (ls & " " & ls2).Trim
                Else
                    ' if here, one or three element string with month
                    j(x) = k
                    If (ls).IndexOf(" ") > 0 Then
                        ' three element string with month
                        ls2 = Mid(ls, (ls).LastIndexOf(" ") + 1).Trim
                        ls = Left(ls, (ls).LastIndexOf(" ") + 1).Trim
                    Else
                        ' one element string with month
                        ls2 = (ls).Trim
                        ls = ""
                    End If
                    y(x) = Val(ls2)
                    If y(x) > 0 Then
                        strabt(x) = ls
                    Else
                        strabt(x) = (ls & " " & ls2).Trim
                    End If
                End If

            End If
skiploop:
        Next

        ' ** begin date range test - convert GEDCOM date to "real" date, using
        '   first day of range if no addl info available
        beststart = CDate(Nothing)
        bestend = CDate(Nothing)
        secondstartdate = CDate(Nothing)
        secondenddate = CDate(Nothing)
        If i(1) > 0 Then
            ' Dates are built by adding to CDate(Nothing), which is 1 Jan 0001, so adding year-1,
            ' month-1 and day-1 gives the literal date. "5 MAR 1850" becomes 1849 years, 2 months
            ' and 4 days after 1 Jan 0001, which is 5 Mar 1850.
            beststart = DateAdd(DateInterval.Year, i(1) - 1, beststart)
            If j(1) > 0 Then
                beststart = DateAdd(DateInterval.Month, j(1) - 1, beststart)
                If y(1) > 0 Then
                    beststart = DateAdd(DateInterval.Day, y(1) - 1, beststart)
                End If
            End If

        End If
        If i(2) > 0 Then
            secondstartdate = DateAdd(DateInterval.Year, i(2) - 1, secondstartdate)
            If j(2) > 0 Then
                secondstartdate = DateAdd(DateInterval.Month, j(2) - 1, secondstartdate)
                If y(2) > 0 Then
                    secondstartdate = DateAdd(DateInterval.Day, y(2) - 1, secondstartdate)
                Else
                    ' A month without a day ends on that month's last day, e.g. FEB 1900 gives 28
                    ' Feb 1900.
                    secondstartdate = DateAdd(DateInterval.Day, DateTime.DaysInMonth(i(2), j(2)) - 1, secondstartdate)
                End If
            Else
                ' End fields 2 and 4 fill missing parts with the last possible day, so a bare year
                ' ends on 31 Dec (11 months plus 30 days after 1 Jan). Start fields 1 and 3 use 1
                ' Jan instead.
                secondstartdate = DateAdd(DateInterval.Month, 11, secondstartdate)
                secondstartdate = DateAdd(DateInterval.Day, 30, secondstartdate)
            End If

        End If
        If i(3) > 0 Then
            bestend = DateAdd(DateInterval.Year, i(3) - 1, bestend)
            If j(3) > 0 Then
                bestend = DateAdd(DateInterval.Month, j(3) - 1, bestend)
                If y(3) > 0 Then
                    bestend = DateAdd(DateInterval.Day, y(3) - 1, bestend)
                End If
            End If

        End If
        If i(4) > 0 Then
            secondenddate = DateAdd(DateInterval.Year, i(4) - 1, secondenddate)
            If j(4) > 0 Then
                secondenddate = DateAdd(DateInterval.Month, j(4) - 1, secondenddate)
                If y(4) > 0 Then
                    secondenddate = DateAdd(DateInterval.Day, y(4) - 1, secondenddate)
                Else
                    secondenddate = DateAdd(DateInterval.Day, (DateTime.DaysInMonth(i(4), j(4)) - 1), secondenddate)
                End If
            Else
                secondenddate = DateAdd(DateInterval.Month, 11, secondenddate)
                secondenddate = DateAdd(DateInterval.Day, 30, secondenddate)
            End If
        End If

        ' Field texts are rebuilt from the qualifier and the formatted date. Later steps search
        ' these texts for AFT, BEF, ABT and EST and return them as the overlap. The dates go to
        ' formatdate as day, month name and year, whatever the machine's date format.
        Dim ic As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        t(1) = strabt(1) & " " & formatdate(beststart.ToString("dd MMM yyyy", ic), False, "")
        t(2) = strabt(2) & " " & formatdate(secondstartdate.ToString("dd MMM yyyy", ic), False, "")
        t(3) = strabt(3) & " " & formatdate(bestend.ToString("dd MMM yyyy", ic), False, "")
        t(4) = strabt(4) & " " & formatdate(secondenddate.ToString("dd MMM yyyy", ic), False, "")

        If InStr(t(1), "AFT") > 0 AndAlso secondstartdate = beststart Then
            secondstartdate = CDate(Nothing)
        End If
        If InStr(t(1), "BEF") > 0 AndAlso secondstartdate = beststart Then
            beststart = CDate(Nothing)
        End If
        If InStr(t(3), "AFT") > 0 AndAlso secondenddate = bestend Then
            secondenddate = CDate(Nothing)
        End If
        If InStr(t(3), "BEF") > 0 AndAlso secondenddate = bestend Then
            bestend = CDate(Nothing)
        End If

        ' CDate(Nothing) marks an unset date. When both dates lack a start, the earlier of the two
        ' ends is returned. When both lack an end, the later start is returned.
        If bestend = CDate(Nothing) And beststart = CDate(Nothing) Then
            If secondenddate < secondstartdate Then
                overlap = t(4)
            Else
                overlap = t(2)
            End If
            Return True
        End If
        If secondstartdate = CDate(Nothing) And secondenddate = CDate(Nothing) Then
            If bestend > beststart Then
                overlap = t(3)
            Else
                overlap = t(1)
            End If
            Return True
        End If

        ' make sensible values for beg and end dates for comparison purposes
        minenddate = beststart
        maxstartdate = bestend
        firststartdate = secondstartdate
        firstenddate = secondenddate
        ' for an approx (ABT etc.) date, widen the date by 15 days, 6 months
        '  or 2 years for comparison
        If beststart <> CDate(Nothing) And (InStr(t(1), "ABT") > 0 Or InStr(t(1), "EST") > 0) Then
            If y(1) > 0 Then
                minenddate = DateAdd(DateInterval.Day, -15, beststart)
            ElseIf j(1) > 0 Then
                minenddate = DateAdd(DateInterval.Month, -6, beststart)
            Else
                minenddate = DateAdd(DateInterval.Year, -2, beststart)
            End If
        ElseIf beststart <> CDate(Nothing) Then
            minenddate = beststart
        End If
        If secondstartdate <> CDate(Nothing) And (InStr(t(2), "ABT") > 0 Or InStr(t(2), "EST") > 0) Then
            If y(2) > 0 Then
                firststartdate = DateAdd(DateInterval.Day, 15, secondstartdate)
            ElseIf j(2) > 0 Then
                firststartdate = DateAdd(DateInterval.Month, 6, secondstartdate)
            Else
                firststartdate = DateAdd(DateInterval.Year, 2, secondstartdate)
            End If
        ElseIf secondstartdate <> CDate(Nothing) Then
            firststartdate = secondstartdate
        End If
        If bestend <> CDate(Nothing) And (InStr(t(3), "ABT") > 0 Or InStr(t(3), "EST") > 0) Then
            If y(3) > 0 Then
                maxstartdate = DateAdd(DateInterval.Day, -15, bestend)
            ElseIf j(3) > 0 Then
                maxstartdate = DateAdd(DateInterval.Month, -6, bestend)
            Else
                maxstartdate = DateAdd(DateInterval.Year, -2, bestend)
            End If
        ElseIf bestend <> CDate(Nothing) Then
            maxstartdate = bestend
        End If
        If secondenddate <> CDate(Nothing) And (InStr(t(4), "ABT") > 0 Or InStr(t(4), "EST") > 0) Then
            If secondenddate <> CDate(Nothing) And (InStr(t(4), "ABT") > 0 Or InStr(t(4), "EST") > 0) Then
                If y(4) > 0 Then
                    firstenddate = DateAdd(DateInterval.Day, 15, secondenddate)
                ElseIf j(4) > 0 Then
                    firstenddate = DateAdd(DateInterval.Month, 6, secondenddate)
                Else
                    firstenddate = DateAdd(DateInterval.Year, 2, secondenddate)
                End If
            End If
        ElseIf secondenddate <> CDate(Nothing) Then
            firstenddate = secondenddate
        End If

        ' find best start date
        bestenddate = CDate(Nothing)
        beststartdate = CDate(Nothing)
        ' Codes 1 to 4 name the field a chosen date came from and later index t, i, j and y. Each
        ' code must stay paired with its date: 1 beststart, 2 secondstartdate, 3 bestend, 4
        ' secondenddate.
        If firststartdate = CDate(Nothing) Then
            If firstenddate = CDate(Nothing) Then
                beststartdate = CDate(Nothing)
            Else
                beststartdate = secondenddate
                beststartcode = 4
            End If
        ElseIf firstenddate = CDate(Nothing) Then
            beststartdate = secondstartdate
            beststartcode = 2
        ElseIf firstenddate < firststartdate Then
            beststartdate = secondenddate
            beststartcode = 4
        Else
            beststartdate = secondstartdate
            beststartcode = 2
        End If

        ' find best end date
        If minenddate = CDate(Nothing) Then
            If maxstartdate = CDate(Nothing) Then
                bestenddate = CDate(Nothing)
            Else
                bestenddate = bestend
                bestendcode = 3
            End If
        ElseIf maxstartdate = CDate(Nothing) Then
            bestenddate = beststart
            bestendcode = 1
        Else
            If maxstartdate > minenddate Then
                bestenddate = bestend
                bestendcode = 3
            Else
                bestenddate = beststart
                bestendcode = 1
            End If
        End If

        ' ** DATE RANGE TEST LOGIC:
        ' If the beginning of the date range of the shorter
        ' range is after the end of the longer range or vice versa, then
        ' fail.  Otherwise pass

        ' test unbounded for bef or aft and both begin/end dates undefined
        ' otherwise may allow +/- 35 years
        If bestenddate = CDate(Nothing) And Math.Abs(secondstartdate.Year - secondenddate.Year) > 35 Then
            Return False
        ElseIf beststartdate = CDate(Nothing) And Math.Abs(beststart.Year - bestend.Year) > 35 Then
            Return False
        End If

        ' overlap test logic
        If bestenddate = CDate(Nothing) Then
            If beststartdate = CDate(Nothing) Then
                ' both underdetermined - set return value to false, overlap to =""
                overlap = ""
                rangesoverlap = False
                Exit Function
            Else
                overlap = t(beststartcode)
                Return True
            End If
        ElseIf beststartdate = CDate(Nothing) Then
            overlap = t(bestendcode)
            Return True
        ElseIf bestenddate = beststartdate Then
            ' if the two dates are the same, see if the strings agree
            If t(beststartcode) = t(bestendcode) Then
                overlap = t(beststartcode)
                Return True
            Else
                comp1est = False
                comp1abt = False
                comp2est = False
                compdate1 = t(bestendcode).Clone
                Do Until compdate1 = ""
                    Try
                        ' When no space remains, IndexOf gives -1 and Left raises an exception.
                        ' The Catch then takes the rest as the last word and ends the loop.
                        strabtestcal = Left(compdate1, (compdate1.IndexOf(" ")))
                    Catch
                        strabtestcal = compdate1
                        compdate1 = ""
                    End Try
                    ' A qualifier found in either text is kept in the result, so both texts' ABT,
                    ' EST and CAL are merged.
                    Select Case strabtestcal
                        Case "ABT"
                            comp1est = True
                        Case "EST"
                            comp2est = True
                        Case "CAL"
                            comp1abt = True
                    End Select
                    If Len(strabtestcal) <> Len(compdate1) - 1 Then
                        compdate1 = Mid(compdate1, (compdate1.IndexOf(" ")) + 2)
                    Else
                        compdate1 = ""
                    End If
                Loop
                compdate2 = t(beststartcode).Clone
                Do Until compdate2 = ""
                    Try
                        strabtestcal = Left(compdate2, (compdate2.IndexOf(" ")))
                    Catch
                        strabtestcal = compdate2
                        compdate2 = ""
                    End Try
                    Select Case strabtestcal
                        Case "ABT"
                            comp1est = True
                        Case "EST"
                            comp2est = True
                        Case "CAL"
                            comp1abt = True
                    End Select
                    If Len(strabtestcal) <> Len(compdate2) - 1 Then
                        compdate2 = Mid(compdate2, (compdate2.IndexOf(" ")) + 2)
                    Else
                        compdate2 = ""
                    End If
                Loop

                overlap = ""
                If comp1est = True Then overlap = overlap & "ABT "
                If comp2est = True Then overlap = overlap & "EST "
                If comp1abt = True Then overlap = overlap & "CAL "

                ' The day is zero-padded to two digits and the month name is taken from j's
                ' three-letter slot, e.g. day 5 and month 3 give "05" and "MAR".
                If y(bestendcode) > 0 Then
                    If y(bestendcode) < 10 Then
                        overlap = overlap & " 0" & y(bestendcode).ToString
                    Else
                        overlap = overlap & " " & y(bestendcode).ToString
                    End If
                End If
                If j(bestendcode) > 0 Then
                    overlap = overlap & " " & Mid("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", (3 * (j(bestendcode)) - 2), 3)
                End If
                overlap = overlap & " " & i(bestendcode).ToString
                Return True
            End If
        ElseIf bestenddate > beststartdate Then
            Return False
        Else
            ' ranges overlap - return the overlapping range
            overlap = "BETWEEN " & t(bestendcode) & " AND " & t(beststartcode)
            Return True
        End If
    End Function

    ''' <summary>
    ''' An empty string counts as empty. With isgedcomid true, a string ending in "#" is empty too.
    ''' A value that passes the isgedcomid test is left at the function's default, False.
    ''' </summary>
    Public Function iswimnull(ByVal objectin As Object, ByVal isgedcomid As Object) As Boolean
        ' Test for null or "empty" variables
        '
        ' Returns:  True if empty or null
        '           False if:
        '               String - Not null and length > 0
        '               number - Not null and not 0
        '               date - not null and greater than 0
        '
        ' Passed:   objectin - thing to be tested
        '           isgedcomid - if true, objectin is to be tested as a GEDCOM
        '               identifier:  empty if it ends with "#" or is not above 0
        If objectin = Nothing Then Return True
        ' The type name decides the test. Every type other than String and DateTime is compared
        ' with 0, and with isgedcomid true, values at or below 0 count as empty.
        Select Case objectin.GetType.ToString
            Case "System.String"
                If objectin Is Nothing Then
                    iswimnull = True
                ElseIf objectin = "" Then
                    iswimnull = True
                ElseIf CBool(isgedcomid) Then
                    If Right(CStr(objectin), 1) = "#" Then iswimnull = True
                Else
                    iswimnull = False
                End If
            Case "System.DateTime"
                If objectin Is Nothing Then
                    iswimnull = True
                ElseIf objectin = #12:00:00 AM# Then
                    iswimnull = True
                Else
                    iswimnull = False
                End If
            Case Else
                If objectin Is Nothing Then
                    iswimnull = True
                ElseIf objectin = 0 Then
                    iswimnull = True
                ElseIf CBool(isgedcomid) Then
                    If objectin <= 0 Then iswimnull = True
                Else
                    iswimnull = False
                End If
        End Select
    End Function


    Public Sub separout(ByVal filenum As Integer)
        ' output separator lines to log
        ' if output file is open, add separator
        ' otherwise open it
        Try
            logsschrijfregel(filenum, "")
            logsschrijfregel(filenum, "______________________________________")
            logsschrijfregel(filenum, "")
            logsschrijfregel(filenum, "")
        Catch
            logsopenfiles(False, False)
            logsschrijfregel(filenum, "")
            logsschrijfregel(filenum, "______________________________________")
            logsschrijfregel(filenum, "")
            logsschrijfregel(filenum, "")
        End Try

    End Sub

    Public Sub removeintermeds()
        ' remove intermediate files

        Try
            File.Delete(cDeclares.inidir & "dum###dum###.dum")
        Catch
        End Try
        Try
            ' "temp" is appended to the full file name, so "a.ged" gives "a.gedtemp".
            File.Delete(cDeclares.filename1 & "temp")
        Catch
        End Try
        Try
            File.Delete(cDeclares.filename2 & "temp")
        Catch
        End Try


    End Sub


End Module
