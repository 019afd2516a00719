Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Partial Module subs_misc

    ''' <summary>
    ''' Takes the date part of a GEDCOM line, or a bare date, and returns it as "dd MMM yyyy", "MMM
    ''' yyyy" or "yyyy", keeping any qualifiers such as ABT, BEF, FROM…TO or BETWEEN…AND in front.
    ''' Ranges are split and each half is formatted by a recursive call. A plain date is cut into up
    ''' to three parts, and each part is given the role of year, month or day. When the parts are
    ''' ambiguous, the order of the last fully resolved date, kept in prevjaardeel, prevmaanddeel
    ''' and prevdagdeel, is used, so the result can depend on which dates were formatted before.
    ''' </summary>
    Function formatdate(ByVal record As String, Optional ByVal sendmessage As Boolean = False, Optional ByVal location As String = "") As String
        ' neemt record in date-deel van gedcom formaat
        ' produceert datum in formaat dd mmm yyyy
        ' met eventueel voortgezet TO dd mmm yyyy
        Dim newdate As String, newdate2 As String, monthpart As String, oldmonth As String, daypart As String
        Dim monthnum As Integer, yearnum As Integer, daynum As Integer
        Dim datepart As String, frompart As String, topart As String, restpart As String
        Dim monthnum1 As Integer, yearnum1 As Integer, daynum1 As Integer, monthtxt As String
        Dim tmpstring As String, foutmsg As String, tmpdatepart As String
        Dim baseyear As Integer, basemonth As Integer, baseday As Integer
        Dim diffyear As Integer, diffmonth As Integer, diffday As Integer
        Dim dateproblem As Integer, i As Integer, slashloc As Integer
        Dim basedate As System.DateTime
        Dim backupgedcomdate As String
        Dim tmptaalstr As String

        ' ======================== formatdate  ==================
        If record Is Nothing Then
            formatdate = ""
            Exit Function
        End If
        If record.Trim = "" Then
            formatdate = ""
            Exit Function
        End If
        ' Keeps the text as it was passed in, because record is upper-cased and rewritten below
        ' and the message box in the Catch must show the original line.
        backupgedcomdate = record.Clone
        Try
            record = record.ToUpper
            record = maakkortemaanden(record)
            ' Any text containing "&#" is rejected outright and returns "", with a log message
            ' only when sendmessage is set.
            If InStr(record, "&#") > 0 Then
                record.Replace("&", "&amp;")
                ' Only the last "&" is rewritten for the message, so "A&#B" is logged as
                ' "A&amp;#B".
                record = Left(record, record.LastIndexOf("&")) & "&amp;" & Mid(record, record.LastIndexOf("&") + 2)
                If sendmessage Then
                    foutmsg = ""
                    foutmsg &= "Onbegrijpelijke data in : " & record & "  De datum is verwijderd"
                    foutmsg += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                    logsconsolelog(foutmsg, fnumlog, Nothing, False, False)
                End If
                Return ""
            End If
            monthtxt = ""
            ' A full GEDCOM line such as "2 DATE 12 MAR 1900" has DATE at positions 3 to 6. The
            ' first seven characters "2 DATE " then become datepart and are put back in front of
            ' the result, and restpart holds "12 MAR 1900".
            If Mid(record, 3, 4) = "DATE" Then
                record = record.TrimEnd(" "c, "."c)
                datepart = Left(record, 7)
                restpart = Mid(record, 8)
            Else
                datepart = ""
                restpart = record
            End If
            ' When the third character from the end is a dot, as in "1900.XY", the last three
            ' characters are held in monthtxt and appended unchanged to a successfully built date
            ' at the end.
            If Len(restpart) > 3 And Mid(restpart, Len(restpart) - 2, 1) = "." Then
                monthtxt = Right(restpart, 3)
                restpart = Left(restpart, Len(restpart) - 3)
            End If
            ' Symbol prefixes are rewritten to keywords so that the loop below handles them like
            ' the written forms.
            If Left(restpart, 1) = "<" Then restpart = "BEF " & Mid(restpart, 2)
            If Left(restpart, 1) = ">" Then restpart = "AFT " & Mid(restpart, 2)
            If Left(restpart, 1) = "±" Then restpart = "ABT " & Mid(restpart, 2)
            If Left(restpart, 1) = "~" Then restpart = "ABT " & Mid(restpart, 2)
            ' normalize datepart dutch --> english
            Dim repeatdepart As Boolean = True
            ' Qualifier words are peeled off one at a time and collected in datepart in their
            ' English GEDCOM form, so "ABT BEF 1900" leaves datepart "ABT BEF " and restpart "
            ' 1900". The loop stops at the first token that is not a qualifier.
            While repeatdepart
                repeatdepart = False
                Select Case Left(restpart.Trim, 3).ToUpper
                    Case "TO "
                        datepart &= "TO " ' temporary solution
                        restpart = Mid(restpart, 4)
                        repeatdepart = True
                    Case "RON"
                        datepart &= "ABT "
                        restpart = Mid(restpart, 5)
                        repeatdepart = True
                    Case "BER"
                        datepart &= "CAL "
                        restpart = Mid(restpart, 4)
                        repeatdepart = True
                    Case "BEF", "AFT", "EST", "CAL"
                        datepart &= Left(restpart.Trim, 3) & " "
                        restpart = Mid(restpart, 4)
                        repeatdepart = True
                    Case "CA ", "CA.", "ABT"
                        datepart &= "ABT "
                        restpart = Mid(restpart, 4)
                        repeatdepart = True
                    Case "NA "
                        datepart &= "AFT "
                        restpart = Mid(restpart, 4)
                        repeatdepart = True
                    ' A token starting with VOO that is not VOOR leaves repeatdepart False, so the
                    ' loop ends and the token stays in restpart.
                    Case "VOO"
                        If Left(restpart.Trim, 4).ToUpper = "VOOR" Then
                            datepart &= "BEF "
                            restpart = Mid(restpart, 5)
                            repeatdepart = True
                        End If
                End Select
            End While
            monthpart = ""
            daypart = ""
            oldmonth = ""
            basedate = New System.DateTime(0)
            ' Any "TO" left in restpart makes this a FROM…TO range. For "FROM 1900 TO 1910",
            ' slashloc is 11 and the text between FROM and TO is " 1900 ". Without FROM,
            ' everything before TO is taken as the start.
            slashloc = InStr(restpart.ToUpper, "TO")
            If slashloc > 0 Then
                Dim slashloc1 As Integer = InStr(restpart.ToUpper, "FROM")
                If slashloc1 > 0 Then
                    frompart = Mid(restpart, slashloc1 + 4, slashloc - slashloc1 - 4)
                Else
                    frompart = Mid(restpart, 1, slashloc - 1)
                End If
                ' Each half goes through formatdate again, so both ends are normalised by the same
                ' rules and may themselves carry qualifiers.
                frompart = formatdate(frompart, sendmessage, location)
                topart = Mid(restpart, slashloc + 2)
                topart = formatdate(topart, sendmessage, location)
                formatdate = datepart & "FROM " & frompart & " TO " & topart
                ' When nothing usable precedes TO, only the TO half is kept, preceded by datepart.
                If frompart = "" Then formatdate = datepart & " TO " & topart
                Exit Function
            End If
            ' BET and BETWEEN are both accepted. The keyword is skipped by its length, 3 or 7
            ' characters, and datepart gets " BETWEEN ".
            If restpart.ToUpper.Trim.StartsWith("BET") Then
                If restpart.ToUpper.Trim.ToUpper.StartsWith("BETWEEN") Then
                    datepart &= " BETWEEN "
                    restpart = Mid(restpart.Trim, 8).Trim
                Else
                    datepart &= " BETWEEN "
                    restpart = Mid(restpart.Trim, 4).Trim
                End If
                ' normalize BETWEEN lft AND rght
                If restpart.ToUpper.IndexOf("AND") > 0 Then
                    ' "1900 AND 1910" has AND at index 5, so lft is "1900" and rght is Mid from
                    ' position 9, trimmed to "1910". The result is datepart followed by "1900 AND
                    ' 1910".
                    Dim lft As String = Left(restpart, restpart.ToUpper.IndexOf("AND")).Trim
                    Dim rght As String = Mid(restpart, restpart.ToUpper.IndexOf("AND") + 4).Trim
                    lft = formatdate(lft, sendmessage, location)
                    rght = formatdate(rght, sendmessage, location)
                    formatdate = datepart & lft & " AND " & rght
                ElseIf restpart.ToUpper.IndexOf("\") > 0 And restpart.ToUpper.IndexOf("\") = restpart.ToUpper.LastIndexOf("\") Then
                    Dim lft As String = Left(restpart, restpart.ToUpper.IndexOf("\")).Trim
                    Dim rght As String = Mid(restpart, restpart.ToUpper.IndexOf("\") + 2).Trim
                    lft = formatdate(lft, sendmessage, location)
                    rght = formatdate(rght, sendmessage, location)
                    formatdate = datepart & lft & " AND " & rght
                ElseIf restpart.ToUpper.IndexOf("/") > 0 And restpart.ToUpper.IndexOf("/") = restpart.ToUpper.LastIndexOf("/") Then
                    Dim lft As String = Left(restpart, restpart.ToUpper.IndexOf("/")).Trim
                    Dim rght As String = Mid(restpart, restpart.ToUpper.IndexOf("/") + 2).Trim
                    lft = formatdate(lft, sendmessage, location)
                    rght = formatdate(rght, sendmessage, location)
                    formatdate = datepart & lft & " AND " & rght
                ElseIf restpart.ToUpper.IndexOf("-") > 0 And restpart.ToUpper.IndexOf("-") = restpart.ToUpper.LastIndexOf("-") Then
                    Dim lft As String = Left(restpart, restpart.ToUpper.IndexOf("-")).Trim
                    Dim rght As String = Mid(restpart, restpart.ToUpper.IndexOf("-") + 2).Trim
                    lft = formatdate(lft, sendmessage, location)
                    rght = formatdate(rght, sendmessage, location)
                    formatdate = datepart & lft & " AND " & rght
                ElseIf restpart.ToUpper.IndexOf(".") > 0 And restpart.ToUpper.IndexOf(".") = restpart.ToUpper.LastIndexOf(".") Then
                    Dim lft As String = Left(restpart, restpart.ToUpper.IndexOf(".")).Trim
                    Dim rght As String = Mid(restpart, restpart.ToUpper.IndexOf(".") + 2).Trim
                    lft = formatdate(lft, sendmessage, location)
                    rght = formatdate(rght, sendmessage, location)
                    formatdate = datepart & lft & " AND " & rght
                Else
                    ' A BETWEEN with no usable split returns the upper-cased record and, if asked,
                    ' logs the message found under "_Novaliddate".
                    formatdate = record
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                End If
                Exit Function
            End If
            ' Even without BET, exactly one dash, backslash, slash or dot is read as a range, so
            ' "1900-1910" becomes " BETWEEN 1900 AND 1910". A date with two such characters, like
            ' "12-03-1900", skips these blocks and is parsed as a single date below.
            If restpart.IndexOf("-") > 0 And restpart.IndexOf("-") = restpart.LastIndexOf("-") Then
                Dim lft As String = Left(restpart, restpart.IndexOf("-"))
                lft = formatdate(lft, sendmessage, location)
                Dim rght As String = Mid(restpart, restpart.IndexOf("-") + 2)
                rght = formatdate(rght, sendmessage, location)
                formatdate = datepart & " BETWEEN " & lft & " AND " & rght
                Exit Function
            End If
            If restpart.IndexOf("\") > 0 And restpart.IndexOf("\") = restpart.LastIndexOf("\") Then
                Dim lft As String = Left(restpart, restpart.IndexOf("\"))
                lft = formatdate(lft, sendmessage, location)
                Dim rght As String = Mid(restpart, restpart.IndexOf("\") + 2)
                rght = formatdate(rght, sendmessage, location)
                formatdate = datepart & " BETWEEN " & lft & " AND " & rght
                Exit Function
            End If
            If restpart.IndexOf("/") > 0 And restpart.IndexOf("/") = restpart.LastIndexOf("/") Then
                Dim lft As String = Left(restpart, restpart.IndexOf("/"))
                lft = formatdate(lft, sendmessage, location)
                Dim rght As String = Mid(restpart, restpart.IndexOf("/") + 2)
                rght = formatdate(rght, sendmessage, location)
                formatdate = datepart & " BETWEEN " & lft & " AND " & rght
                Exit Function
            End If
            If restpart.IndexOf(".") > 0 And restpart.IndexOf(".") = restpart.LastIndexOf(".") Then
                Dim lft As String = Left(restpart, restpart.IndexOf("."))
                lft = formatdate(lft, sendmessage, location)
                Dim rght As String = Mid(restpart, restpart.IndexOf(".") + 2)
                rght = formatdate(rght, sendmessage, location)
                formatdate = datepart & " BETWEEN " & lft & " AND " & rght
                Exit Function
            End If
            ' From here the date is taken as up to three parts. daynum holds the value of the last
            ' part, monthnum the middle part and yearnum the first part.
            daynum = 0
            monthnum = 0
            yearnum = 0
            monthnum1 = 0
            daynum1 = 0
            yearnum1 = 0
            ' -99 marks "not yet assigned" for the year, month and day values, and is turned into
            ' 0 for month and day before the date is built.
            baseyear = -99
            basemonth = -99
            baseday = -99
            ' find separator (space, dash or dot)
            tmpdatepart = restpart.Trim
            Dim sep As String
            ' The separator is whichever of space, dash or dot occurs last. For "12.03.1900" both
            ' LastIndexOf(" ") and LastIndexOf("-") are -1, so sep first becomes "-" and then "."
            ' because the last dot is at index 5.
            If tmpdatepart.LastIndexOf(" ") > tmpdatepart.LastIndexOf("-") Then sep = " " Else sep = "-"
            If tmpdatepart.LastIndexOf(".") > tmpdatepart.LastIndexOf(sep) Then sep = "."
            If tmpdatepart.LastIndexOf(".") > tmpdatepart.LastIndexOf(sep) Then sep = "."
            ' Every other separator character is rewritten to sep, so "12 MAR-1900" with sep "-"
            ' becomes "12-MAR-1900" and splits evenly.
            If sep <> "." Then

                While InStr(tmpdatepart, ".") > 0
                    tmpdatepart = Left(tmpdatepart, InStr(tmpdatepart, ".") - 1) & sep & Mid(tmpdatepart, InStr(tmpdatepart, ".") + 1)
                End While
            End If

            If sep <> "." Then
                While InStr(tmpdatepart, ".") > 0
                    tmpdatepart = Left(tmpdatepart, InStr(tmpdatepart, ".") - 1) & sep & Mid(tmpdatepart, InStr(tmpdatepart, ".") + 1)
                End While
            End If
            If sep <> "-" Then
                While InStr(tmpdatepart, "-") > 0
                    tmpdatepart = Left(tmpdatepart, InStr(tmpdatepart, "-") - 1) & sep & Mid(tmpdatepart, InStr(tmpdatepart, "-") + 1)
                End While
            End If
            If sep <> " " Then
                While InStr(tmpdatepart, " ") > 0
                    tmpdatepart = Left(tmpdatepart, InStr(tmpdatepart, " ") - 1) & sep & Mid(tmpdatepart, InStr(tmpdatepart, " ") + 1)
                End While
            End If
            ' The last part follows the final separator. With no separator, Left gets a negative
            ' length and throws, so the Catch makes the whole text the last part and leaves the
            ' others empty; "1900" gives last part "1900" and middle and first parts "".
            Try
                monthpart = Mid(tmpdatepart, tmpdatepart.LastIndexOf(sep) + 2)
                daypart = Left(tmpdatepart, tmpdatepart.LastIndexOf(sep))
            Catch
                monthpart = tmpdatepart
                daypart = ""
            End Try
            ' The same split is applied to what remains, giving the middle part and the first
            ' part. With only two parts, as in "MAR-1900", the middle part is "MAR" and the first
            ' part is empty.
            Try
                oldmonth = Mid(daypart, daypart.LastIndexOf(sep) + 2)
                tmpdatepart = Left(daypart, daypart.LastIndexOf(sep))
            Catch
                oldmonth = daypart
                tmpdatepart = ""
            End Try
            ' daypart now holds the first part. Val reads only leading digits, so month names and
            ' empty parts give 0 and are looked up by name further down.
            daypart = tmpdatepart
            Try
                daynum = Val(monthpart)
            Catch
                daynum = 0
            End Try
            Try
                monthnum = Val(oldmonth)
            Catch
                monthnum = 0
            End Try
            Try
                yearnum = Val(daypart)
            Catch
                yearnum = 0
            End Try
            ' bepaal jaardeel
            If daynum > 31 Then ' jaar
                ' A number above 31 can only be a year. monthnum1 records which part holds the
                ' year: 1 for the last part, 2 for the middle and 3 for the first.
                monthnum1 = 1
                baseyear = daynum
                ' Two parts above 31 cannot both be the year, so the record is returned as it
                ' stands, with a message when sendmessage is set.
                If monthnum > 31 And yearnum = 0 And daynum > monthnum Then
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                    formatdate = record
                    Exit Function
                End If
                If monthnum > 31 Or yearnum > 31 Then
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                    formatdate = record
                    If formatdate = "0:00:00" Then formatdate = ""
                    Exit Function
                End If
            ElseIf monthnum > 31 Then
                ' The middle part is the year when it is above 31 and the last part is not; the
                ' first part must then stay at 31 or below.
                monthnum1 = 2
                baseyear = monthnum
                If yearnum > 31 Then
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                    formatdate = record
                    If formatdate = "0:00:00" Then formatdate = ""
                    Exit Function
                End If
            ElseIf yearnum > 31 Then
                ' The first part is taken as the year only when neither later part is above 31.
                monthnum1 = 3
                baseyear = yearnum
            End If
            If baseyear <> -99 Then
                If daynum > 12 And monthnum1 <> 1 Then
                    ' Once a year is placed, a number above 12 in another part must be the day.
                    ' yearnum1 records that part the same way, and a second part above 12 outside
                    ' the year part rejects the date.
                    yearnum1 = 1
                    baseday = daynum
                    ' inconsistent info in date e
                    If monthnum > 12 And monthnum1 <> 2 Or yearnum > 12 And monthnum1 <> 3 Then
                        If sendmessage Then
                            tmptaalstr = ""
                            tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                            tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                            logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                        End If
                        formatdate = record
                        If formatdate = "0:00:00" Then formatdate = ""
                        Exit Function
                    End If
                ElseIf monthnum > 12 And monthnum1 <> 2 Then
                    ' The middle part is the day when the last part is not.
                    yearnum1 = 2
                    baseday = monthnum
                    If yearnum > 12 And monthnum1 <> 3 Then
                        If sendmessage Then
                            tmptaalstr = ""
                            tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                            tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                            logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                        End If
                        formatdate = record
                        If formatdate = "0:00:00" Then formatdate = ""
                        Exit Function
                    End If
                ElseIf yearnum > 12 And monthnum1 <> 3 Then
                    yearnum1 = 3
                    baseday = yearnum
                End If
            End If
            ' A last part above 12 marks the last part as the day even when no year was found. The
            ' branches below can still replace this from the stored order.
            If daynum > 12 And monthnum1 <> 1 Then
                yearnum1 = 1
            End If
            ' ======================== monthname ====================
            If daynum = 0 Then
                ' Month names are only looked up in parts whose numeric value is 0. The first
                ' three letters decide, and English and Dutch abbreviations are both accepted.
                ' daynum1 records which part holds the month, here 1 for the last part.
                tmpstring = Left(monthpart.Trim, 3).ToUpper
                If tmpstring = "JAN" Then
                    daynum = 1
                ElseIf tmpstring = "FEB" Then
                    daynum = 2
                ElseIf tmpstring = "MAA" Or tmpstring = "MAR" Or tmpstring = "MRT" Then
                    daynum = 3
                ElseIf tmpstring = "APR" Then
                    daynum = 4
                ElseIf tmpstring = "MAY" Or tmpstring = "MEI" Then
                    daynum = 5
                ElseIf tmpstring = "JUN" Then
                    daynum = 6
                ElseIf tmpstring = "JUL" Then
                    daynum = 7
                ElseIf tmpstring = "AUG" Then
                    daynum = 8
                ElseIf tmpstring = "SEP" Then
                    daynum = 9
                ElseIf tmpstring = "OCT" Or tmpstring = "OKT" Then
                    daynum = 10
                ElseIf tmpstring = "NOV" Then
                    daynum = 11
                ElseIf tmpstring = "DEC" Then
                    daynum = 12
                Else
                    daynum = 0
                End If
                If daynum <> 0 Then
                    daynum1 = 1
                    basemonth = daynum
                End If
            End If
            If monthnum = 0 Then
                ' A month name in the middle part is rejected when the last part was already read
                ' as a month. Otherwise daynum1 becomes 2.
                tmpstring = Left(oldmonth.Trim, 3).ToUpper
                If tmpstring = "JAN" Then
                    monthnum = 1
                ElseIf tmpstring = "FEB" Then
                    monthnum = 2
                ElseIf tmpstring = "MAA" Or tmpstring = "MAR" Or tmpstring = "MRT" Then
                    monthnum = 3
                ElseIf tmpstring = "APR" Then
                    monthnum = 4
                ElseIf tmpstring = "MAY" Or tmpstring = "MEI" Then
                    monthnum = 5
                ElseIf tmpstring = "JUN" Then
                    monthnum = 6
                ElseIf tmpstring = "JUL" Then
                    monthnum = 7
                ElseIf tmpstring = "AUG" Then
                    monthnum = 8
                ElseIf tmpstring = "SEP" Then
                    monthnum = 9
                ElseIf tmpstring = "OCT" Or tmpstring = "OKT" Then
                    monthnum = 10
                ElseIf tmpstring = "NOV" Then
                    monthnum = 11
                ElseIf tmpstring = "DEC" Then
                    monthnum = 12
                Else
                    monthnum = 0
                End If
                If monthnum <> 0 And basemonth <> -99 Then
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                    formatdate = record
                    If formatdate = "0:00:00" Then formatdate = ""
                    Exit Function
                ElseIf monthnum > 0 Then
                    basemonth = monthnum
                    daynum1 = 2
                End If
            End If
            If yearnum = 0 Then
                ' Same lookup for the first part. A second month name rejects the date, and a
                ' single one sets daynum1 to 3.
                tmpstring = Left(daypart.Trim, 3).ToUpper
                If tmpstring = "JAN" Then
                    yearnum = 1
                ElseIf tmpstring = "FEB" Then
                    yearnum = 2
                ElseIf tmpstring = "MAA" Or tmpstring = "MAR" Then
                    yearnum = 3
                ElseIf tmpstring = "APR" Then
                    yearnum = 4
                ElseIf tmpstring = "MAY" Or tmpstring = "MEI" Then
                    yearnum = 5
                ElseIf tmpstring = "JUN" Then
                    yearnum = 6
                ElseIf tmpstring = "JUL" Then
                    yearnum = 7
                ElseIf tmpstring = "AUG" Then
                    yearnum = 8
                ElseIf tmpstring = "SEP" Then
                    yearnum = 9
                ElseIf tmpstring = "OCT" Or tmpstring = "OKT" Then
                    yearnum = 10
                ElseIf tmpstring = "NOV" Then
                    yearnum = 11
                ElseIf tmpstring = "DEC" Then
                    yearnum = 12
                Else
                    yearnum = 0
                End If

                If yearnum <> 0 And basemonth <> -99 Then
                    If sendmessage Then
                        tmptaalstr = ""
                        tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                        tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                        logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                    End If
                    formatdate = record
                    If formatdate = "0:00:00" Then formatdate = ""
                    Exit Function
                ElseIf yearnum > 0 Then
                    basemonth = yearnum
                    daynum1 = 3
                End If
            End If
            ' Parts are numbered 1, 2 and 3, which sum to 6, so once two roles are placed the
            ' third is 6 minus the other two. In "12 MAR 1900" the year is part 1 and the month
            ' part 2, so the day is part 6 - 1 - 2 = 3, and baseday becomes 12.
            If monthnum1 > 0 And daynum1 > 0 And yearnum1 > 0 Then
                ' no change
            ElseIf monthnum1 > 0 And daynum1 > 0 And yearnum1 = 0 Then
                ' The day value is copied from whichever part its number points to.
                yearnum1 = 6 - monthnum1 - daynum1
                If yearnum1 = 1 Then baseday = daynum
                If yearnum1 = 2 Then baseday = monthnum
                If yearnum1 = 3 Then baseday = yearnum
            ElseIf monthnum1 > 0 And daynum1 = 0 And yearnum1 > 0 Then
                daynum1 = 6 - monthnum1 - yearnum1
                If daynum1 = 1 Then basemonth = daynum
                If daynum1 = 2 Then basemonth = monthnum
                If daynum1 = 3 Then basemonth = yearnum
            ElseIf monthnum1 > 0 And daynum1 = 0 And yearnum1 = 0 Then
                ' Only the year is known, as in "03-04-1900". Day and month take the part
                ' positions of the last fully resolved date, unless that position is the year's,
                ' in which case prevjaardeel is used. After "25-12-1899" set day=3 and month=2,
                ' this date becomes 03 APR 1900.
                If prevdagdeel <> monthnum1 Then
                    yearnum1 = prevdagdeel
                Else
                    yearnum1 = prevjaardeel
                End If
                If yearnum1 = 1 Then baseday = daynum
                If yearnum1 = 2 Then baseday = monthnum
                If yearnum1 = 3 Then baseday = yearnum
                If prevmaanddeel <> monthnum1 Then
                    daynum1 = prevmaanddeel
                Else
                    daynum1 = prevjaardeel
                End If
                If daynum1 = 1 Then basemonth = daynum
                If daynum1 = 2 Then basemonth = monthnum
                If daynum1 = 3 Then basemonth = yearnum
            ElseIf monthnum1 = 0 And daynum1 > 0 And yearnum1 = 0 Then
                ' Only the month is known. The day and year positions come from the stored order
                ' where they do not clash with the month's position.
                If prevdagdeel <> daynum1 Then
                    yearnum1 = prevdagdeel
                End If
                If yearnum1 = 1 Then baseday = daynum
                If yearnum1 = 2 Then baseday = monthnum
                If yearnum1 = 3 Then baseday = yearnum
                If prevjaardeel <> daynum1 Then
                    monthnum1 = prevjaardeel
                End If
                If monthnum1 = 1 Then baseyear = daynum
                If monthnum1 = 2 Then baseyear = monthnum
                If monthnum1 = 3 Then baseyear = yearnum
            Else
                ' In every other partial case, all three roles are taken from the stored order of
                ' the last fully resolved date.
                monthnum1 = prevjaardeel
                If monthnum1 = 1 Then baseyear = daynum
                If monthnum1 = 2 Then baseyear = monthnum
                If monthnum1 = 3 Then baseyear = yearnum
                daynum1 = prevmaanddeel
                If daynum1 = 1 Then basemonth = daynum
                If daynum1 = 2 Then basemonth = monthnum
                If daynum1 = 3 Then basemonth = yearnum
                yearnum1 = prevdagdeel
                If yearnum1 = 1 Then baseday = daynum
                If yearnum1 = 2 Then baseday = monthnum
                If yearnum1 = 3 Then baseday = yearnum
            End If
            ' A fully placed date stores its order in the shared prev variables, and later
            ' ambiguous dates follow that order.
            If monthnum1 > 0 And daynum1 > 0 And yearnum1 > 0 Then
                prevjaardeel = monthnum1
                prevmaanddeel = daynum1
                prevdagdeel = yearnum1
            End If
            ' When nothing could be placed, the first part is read as the year, the middle as the
            ' month and the last as the day.
            If monthnum1 = 0 And daynum1 = 0 And yearnum1 = 0 Then
                monthnum1 = 3
                baseyear = yearnum
                yearnum1 = 1
                baseday = daynum
                daynum1 = 2
                basemonth = monthnum
            End If
            ' A missing month or day becomes 0, which shortens the output to "MMM yyyy" or "yyyy".
            If basemonth = -99 Then basemonth = 0
            If baseday = -99 Then baseday = 0
            ' ============================ construct ===============
            If baseyear > 2050 Then
                ' Years above 2050 are refused, and the record is returned as it stands.
                If sendmessage Then
                    tmptaalstr = ""
                    tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                    tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                    logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
                End If
                formatdate = record
                If formatdate = "0:00:00" Then formatdate = ""
                Exit Function
            End If
            ' Only a year above 31 yields a built date; anything else falls through to the
            ' invalid-date return at the end.
            If baseyear > 31 Then
                ' The date is built by adding offsets to DateTime(0), which is 1 Jan 0001. For 12
                ' MAR 1900 that is 1899 years, 2 months and 11 days. A day past the end of its
                ' month rolls forward, so day 31 of February 1900 comes out as 03 Mar 1900.
                basedate = basedate.AddYears(baseyear - 1)
                newdate = baseyear.ToString
                If basemonth > 0 Then
                    basedate = basedate.AddMonths(basemonth - 1)
                    ' InvariantCulture makes the month abbreviation English whatever the machine's
                    ' culture.
                    newdate = basedate.ToString("MMM yyyy", Globalization.CultureInfo.InvariantCulture)
                    If baseday > 0 Then
                        basedate = basedate.AddDays(baseday - 1)
                        newdate = basedate.ToString("dd MMM yyyy", Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                ' Any Dutch abbreviation still present is swapped for its English form by splicing
                ' around its position.
                If InStr(newdate, "MRT") > 0 Then
                    dateproblem = InStr(newdate, "MRT")
                    newdate = Left(newdate, dateproblem - 1) & "MAR" & Mid(newdate, dateproblem + 3)
                End If
                If InStr(newdate, "MEI") > 0 Then
                    dateproblem = InStr(newdate, "MEI")
                    newdate = Left(newdate, dateproblem - 1) & "MAY" & Mid(newdate, dateproblem + 3)
                End If
                If InStr(newdate, "OKT") > 0 Then
                    dateproblem = InStr(newdate, "OKT")
                    newdate = Left(newdate, dateproblem - 1) & "OCT" & Mid(newdate, dateproblem + 3)
                End If
                ' The result is the qualifiers, then the built date, then any three-character
                ' suffix set aside at the start.
                formatdate = datepart & newdate & monthtxt
                Exit Function
            End If
            ' A year of 31 or below, or no year at all, lands here and returns the record with the
            ' "_Novaliddate" message.
            If sendmessage Then
                tmptaalstr = ""
                tmptaalstr &= upfirst(varinlitteral(taalfile.getvalue("_Novaliddate", Nothing), record))
                tmptaalstr += IIf(location <> "", "<br>Locatie van de fout: " & location, "")
                logsconsolelog(tmptaalstr, fnumlog, Nothing, False, False)
            End If
            formatdate = record
        Catch
            ' Any exception during parsing shows the original text in a message box and calls
            ' stopprog(True) instead of returning a value.
            MsgBox(backupgedcomdate & vbNewLine & "De ""datum"" in bovenstaande regel is de oorzaak van het afbreken van het programma. Coorigeer uw bestand voor het opnieuw te proberen")
            stopprog(True)
        End Try ' ======================== end   ========================

    End Function

End Module
