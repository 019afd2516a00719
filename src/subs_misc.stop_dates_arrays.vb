' Helper routines for the program: shutting it down, reading the first date of a GEDCOM-style date
' phrase into a Date, tidying TIME values, putting a value into a message template, normalising
' month names, and inserting or removing entries in arrays. The array helpers share one
' convention: the optional ByRef linescount is treated like the upper bound of the used part of a
' larger buffer and is adjusted in place, while the default -1 makes the array's own upper bound
' the limit and resizes the array with ReDim Preserve. maakkortemaanden produces the upper-case
' three-letter month names that calcdate looks up.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Partial Module subs_misc

    ''' <summary>
    ''' With abort set, it closes the logs, open files and intermediate files with no question
    ''' asked. Otherwise it asks first and does the same cleanup only on Yes. End terminates the
    ''' process at once, so nothing after this call runs in either case.
    ''' </summary>
    Public Sub stopprog(ByVal abort As Boolean)

        ' asks if you really wants to stop, and if so
        ' close the comparefiles and .ged files
        ' then stops the program

        If abort Then
            logsclosefiles(True, True)
            FileClose()
            removeintermeds()
            End
        End If

        ' Style 4 shows Yes and No buttons. Any answer other than Yes returns to the caller and
        ' the program keeps running.
        If MsgBox("Weet u zeker dat u het programma wilt beëindigen?", 4 + 0 + 0, "GEDCOMpare 7.6") = MsgBoxResult.Yes Then
            FileClose()
            removeintermeds()
            logsclosefiles(True, True)
            End
        End If

    End Sub

    ''' <summary>
    ''' Returns the first date found in the record. Day, month and year that are missing default to
    ''' 1, and an empty or unreadable record gives Nothing, which is 0001-01-01. For example, "FROM
    ''' 5 MAR 1900 TO 1910" gives 1900-03-05. The record itself is not changed.
    ''' </summary>
    Public Function calcdate(ByRef record As String) As Date

        ' from a given date record take the first date
        ' finally convert this to a DateTime value

        Dim indat As Date
        Dim datestr, indatstr, dinmhstr, jarestr As String
        Dim mnd As Integer
        Dim jar As Integer
        Dim ttt As Integer

        datestr = ""
        indatstr = ""
        dinmhstr = ""
        jarestr = ""
        Dim daterecord As String
        jar = 0
        mnd = 0
        ttt = 0
        If record = "" Then
            Return Nothing
        End If
        ' Only the part before a range's " AND " or " TO " is kept. InStr points at the space
        ' before the keyword, so Left keeps that space and Trim removes it: "FROM 5 MAR 1900 TO
        ' 1910" becomes "FROM 5 MAR 1900".
        If InStr(record.ToUpper, " AND ") > 0 Then
            daterecord = Microsoft.VisualBasic.Left(record, InStr(record.ToUpper, " AND ")).Trim
        ElseIf InStr(record.ToUpper, " TO ") > 0 Then
            daterecord = Microsoft.VisualBasic.Left(record, InStr(record.ToUpper, " TO ")).Trim
        Else
            daterecord = record.Clone
        End If
        ' With no space in the text, InStr returns 0 and Left(-1) throws, so a one-word record
        ' such as "1900" goes straight into datestr and all word splitting is skipped.
        Try
            indatstr = Left(daterecord, InStr(daterecord, " ") - 1)
        Catch
            datestr = daterecord
        End Try
        If datestr = "" Then
            Dim er As Exception
            ' Leading qualifier words in the list are dropped one by one. The first word not in
            ' the list ends the loop and stays as indatstr. If a qualifier is the last word, the
            ' Catch empties indatstr and the loop ends.
            While indatstr <> ""
                ' set phrase descriptions
                Select Case indatstr.ToUpper
                    Case "WFT"
                    Case "ABT"
                    Case "EST"
                    Case "FROM"
                    Case "BETWEEN"
                    Case "CAL"
                    Case "BEF"
                    Case "AFT"
                    Case Else
                        Exit While
                End Select
                Try
                    daterecord = Mid(daterecord, InStr(daterecord, " ")).Trim
                    indatstr = Left(daterecord, InStr(daterecord, " ") - 1)
                Catch
                    indatstr = ""
                End Try
            End While

            ' The remaining text is split at spaces into day, month and year. InStr is 1-based and
            ' Substring is 0-based, so Substring(InStr(..)) starts just after the space: "5 MAR
            ' 1900" gives datestr "5" and then "MAR 1900".
            Try
                datestr = Left(daterecord, InStr(daterecord, " ") - 1).Trim
                daterecord = daterecord.Substring(InStr(daterecord, " ")).Trim
                Try
                    dinmhstr = Left(daterecord, InStr(daterecord, " ") - 1).Trim
                    daterecord = daterecord.Substring(InStr(daterecord, " ")).Trim
                    jarestr = daterecord
                Catch er
                    If dinmhstr = "" Then
                        dinmhstr = daterecord
                        jarestr = ""
                    Else
                        jarestr = daterecord
                    End If
                End Try
            Catch
                ' A single word left after the qualifiers becomes datestr, for example "ABT 1900"
                ' gives "1900".
                If datestr = "" Then
                    datestr = daterecord
                    daterecord = ""
                Else
                    daterecord = ""
                End If
            End Try
        End If
        ' Start from the zero Date (0001-01-01). Each known part is added below as an offset from
        ' it.
        calcdate = Nothing
        Try
            If jarestr <> "" Then
                ' For a double year such as "1700/01", only the digits before the slash are used.
                If InStr(jarestr, "/") > 0 Then
                    jarestr = Microsoft.VisualBasic.Left(jarestr, InStr(jarestr, "/") - 1)
                End If
                jar = Val(jarestr)
                ttt = Val(datestr)
                ' Each month takes three characters, so a match at position p gives (2 + p) \ 3;
                ' "MAR" is found at 7, giving (2 + 7) \ 3 = 3, and no match gives 0.
                mnd = (2 + InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", dinmhstr.ToUpper)) \ 3
                If mnd = 0 Then mnd = (2 + InStr("JANFEBMRTAPRMEIJUNJULAUGSEPOKTNOVDEC", dinmhstr.ToUpper)) \ 3

            ElseIf dinmhstr <> "" Then
                ' Two words can be "month year" (e.g. "MAR 1900" gives month 3, year 1900), "day
                ' month" (e.g. "5 MAR" gives day 5, month 3, year left as 1), or two numbers taken
                ' as day and year. CInt of (2 + p) / 3 is exact here, because p is always 1, 4, 7
                ' and so on.
                If InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", datestr.ToUpper) > 0 Then
                    jar = Val(dinmhstr)
                    mnd = CInt((2 + InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", datestr.ToUpper)) / 3)
                ElseIf InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", dinmhstr.ToUpper) > 0 Then
                    ttt = Val(datestr)
                    mnd = CInt((2 + InStr("JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", dinmhstr.ToUpper)) / 3)
                Else
                    jar = Val(dinmhstr)
                    ttt = Val(datestr)
                End If
            Else
                ' A single number above 31 is taken as a year. A smaller number sets nothing, and
                ' the result stays 0001-01-01.
                If Val(datestr) > 31 Then
                    jar = Val(datestr)
                Else
                    ' mogelijk zijn het maanden
                End If
            End If

            ' ttt is het dagnummer, mnd is het maandnummer 1..12, jar is het jaar
            ' en nu een DateTime value vormen
            Try
                ' Each part is added as an offset, so a day past the end of its month rolls
                ' forward. For example, 30 FEB 1900 gives 1900-02-01 plus 29 days, which is
                ' 1900-03-02. An overflow is swallowed and leaves the value reached so far.
                If jar > 0 Then
                    calcdate = calcdate.AddYears(jar - 1)
                End If

                If mnd > 0 Then
                    calcdate = calcdate.AddMonths(mnd - 1)
                End If

                If ttt > 0 Then
                    calcdate = calcdate.AddDays(ttt - 1)
                End If
            Catch
            End Try
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Replaces the text from "*#" through the next "#*" with var. For example, "ERROR TEKST*#x#*
    ''' rest" with var "42" gives "ERROR TEKST42 rest". Without "*#", Left(-1) throws and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function varinlitteral(ByVal line As String, ByVal var As String) As String

        ' In replacestring ERROR TEKST*#varpart#*
        ' replaces #*..*# with the var

        Dim returnstring As String
        Dim selstring As String

        returnstring = ""
        selstring = line
        returnstring = ""
        Try
            returnstring = Microsoft.VisualBasic.Left(selstring, InStr(selstring, "*#") - 1)
        Catch
            Exit Function
        End Try
        returnstring = returnstring & var
        Try
            returnstring = returnstring & Mid(selstring, InStr(selstring, "#*") + 2)
        Catch
            Exit Function
        Finally
        End Try
        varinlitteral = returnstring

    End Function

    ''' <summary>
    ''' Returns the record's description followed by the time as HH:mm, so "2 TIME 322" gives "2
    ''' TIME " &amp; " 03:22". If the time part has fewer than three digits after trimming, no value
    ''' is assigned and the result is Nothing.
    ''' </summary>
    Public Function formtime(ByVal dsn As Integer, ByVal record As String) As String

        ' has the format 2 TIME 322
        ' we formatting to 05-06-54 09:55 using the strings day and month

        Dim tijstr, beschr As String

        ' "TIME" at positions 3 to 6 matches a one-digit level followed by a space. The first
        ' seven characters, including the trailing space, become the description.
        If Mid(record, 3, 4) = "TIME" Then
            beschr = Left(record, 7)
            tijstr = Mid(record, 8)
        Else
            beschr = ""
            tijstr = record
        End If

        ' remove extra characters

        Do While Len(tijstr) > 0
            ' Non-digit characters are removed from both ends, so quotes or letters around the
            ' time do not stop CDate.
            If Microsoft.VisualBasic.Left(tijstr, 1) < "0" Or Microsoft.VisualBasic.Left(tijstr, 1) > "9" Then
                tijstr = Mid(tijstr, 2)
            Else
                Exit Do
            End If
        Loop
        Do While Len(tijstr) > 0
            If Microsoft.VisualBasic.Right(tijstr, 1) < "0" Or Microsoft.VisualBasic.Right(tijstr, 1) > "9" Then
                tijstr = Microsoft.VisualBasic.Left(tijstr, Len(tijstr) - 1)
            Else
                Exit Do
            End If
        Loop

        Try
            If Len(tijstr) < 3 Then Exit Try

            ' dot is also a legal delimiter, replace it with semicolon
            If InStr(tijstr, ".") > 0 Then
                ' Only the first dot becomes a colon, so "9.55" is read as "9:55".
                tijstr = Microsoft.VisualBasic.Left(tijstr, InStr(tijstr, ".") - 1) & ":" & Mid(tijstr, InStr(tijstr, ".") + 1)
            End If

            ' Without a colon, the last two digits are taken as minutes: "322" becomes "3:22", and
            ' "0955" becomes "09:55".
            If InStr(tijstr, ":") = 0 Then
                ' add semicolon if the two last digits are minutes
                tijstr = Microsoft.VisualBasic.Left(tijstr, Len(tijstr) - 2) & ":" & Microsoft.VisualBasic.Right(tijstr, 2)
            End If
            Dim tim As Date = CDate(tijstr)
            formtime = beschr & " " & Format(tim, "HH:mm")
        Catch
            ' If CDate fails (for example "2560" becomes "25:60"), the record is logged under the
            ' file name of data set dsn and returned unchanged.
            logsconsolelog(gsets.dc(dsn).fsname & " " & taalfile.getvalue("_Timeerror", Nothing) & record, fnumlog, Nothing, True, False)
            formtime = record
        End Try

    End Function

    ''' <summary>
    ''' Opens numlines empty slots at pos by shifting later entries up. For example, {a,b,c} with
    ''' pos 1 gives {a,"",b,c}. When pos is one past the end, the array grows so that slots pos+1 to
    ''' pos+numlines are set to "", and linescount is left as it was.
    ''' </summary>
    Public Sub insertline(ByRef lines() As String, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' adding a new record at the defined position
        Dim k, ll, kl As Integer

        If pos = lines.GetUpperBound(0) + 1 Then
            ' there is no line yet present
            ReDim Preserve lines(pos + numlines)
            For kl = 1 To numlines
                lines(pos + kl) = ""
            Next
            Exit Sub
        End If

        If linescount = -1 Then
            ll = lines.GetUpperBound(0)
        Else
            ll = linescount
        End If
        If ll + numlines > lines.GetUpperBound(0) Then
            ReDim Preserve lines(ll + numlines)
        End If
        ' The shift starts from the physical upper bound, not from ll. In buffer mode, entries in
        ' the last numlines slots are overwritten.
        For k = lines.GetUpperBound(0) To pos + numlines Step -1
            lines(k) = lines(k - numlines)
        Next
        For kl = 1 To numlines
            lines(pos + kl - 1) = ""
        Next
        If linescount > -1 Then
            linescount = linescount + numlines
        Else
            ' ll is the old upper bound here, and the array was already grown to ll + numlines
            ' above, so its size stays the same.
            ReDim Preserve lines(ll + numlines)
        End If

    End Sub
    ''' <summary>
    ''' Works like insertline, but fills the opened slots with new persrecords. When appending one
    ''' past the end, the added slots keep their default value.
    ''' </summary>
    Public Sub insertpersrec(ByRef lines() As gedcomset.persrecords, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' adding a new record at the defined position
        Dim k, ll, kl As Integer

        If pos = lines.GetUpperBound(0) + 1 Then
            ' there is no line yet present
            ReDim Preserve lines(pos + numlines)
            Exit Sub
        End If

        If linescount = -1 Then
            ll = lines.GetUpperBound(0)
        Else
            ll = linescount
        End If
        If ll + numlines > lines.GetUpperBound(0) Then
            ReDim Preserve lines(ll + numlines)
        End If
        For k = lines.GetUpperBound(0) To pos + numlines Step -1
            lines(k) = lines(k - numlines)
        Next
        For kl = 1 To numlines
            lines(pos + kl - 1) = New gedcomset.persrecords
        Next
        If linescount > -1 Then
            linescount = linescount + numlines
        Else
            ReDim Preserve lines(ll + numlines)
        End If

    End Sub
    ''' <summary>
    ''' Works like insertline for famrecords, with the same append path that leaves the new slots at
    ''' their default value.
    ''' </summary>
    Public Sub insertfamrec(ByRef lines() As gedcomset.famrecords, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' adding a new record at the defined position
        Dim k, ll, kl As Integer

        If pos = lines.GetUpperBound(0) + 1 Then
            ' there is no line yet present
            ReDim Preserve lines(pos + numlines)
            Exit Sub
        End If

        If linescount = -1 Then
            ll = lines.GetUpperBound(0)
        Else
            ll = linescount
        End If
        If ll + numlines > lines.GetUpperBound(0) Then
            ReDim Preserve lines(ll + numlines)
        End If
        For k = lines.GetUpperBound(0) To pos + numlines Step -1
            lines(k) = lines(k - numlines)
        Next
        For kl = 1 To numlines
            lines(pos + kl - 1) = New gedcomset.famrecords
        Next
        If linescount > -1 Then
            linescount = linescount + numlines
        Else
            ReDim Preserve lines(ll + numlines)
        End If

    End Sub
    ''' <summary>
    ''' Shifts entries after the removed block down over it. For example, {a,b,c,d} with pos 1 and
    ''' numlines 2 gives {a,d}. In buffer mode only linescount drops, and the old values past the
    ''' used part are left in place.
    ''' </summary>
    Public Sub removeline(ByRef lines() As String, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' deleting a record from the given position
        Dim k, ll, lla As Integer

        lla = lines.GetUpperBound(0)
        If linescount = -1 Then
            ll = lines.GetUpperBound(0)
        Else
            ll = linescount
        End If

        ' Removing as many entries as there are, or more, gives a new single-slot array in array
        ' mode, or sets linescount to 0 in buffer mode.
        If ll - numlines < 0 Then
            ' there is no line yet present
            If linescount = -1 Then
                ReDim lines(0)
            Else
                linescount = 0
            End If
            Exit Sub
        End If
        For k = pos To ll - numlines
            lines(k) = lines(k + numlines)
        Next
        If linescount > -1 Then
            linescount = linescount - numlines
        Else
            ReDim Preserve lines(lla - numlines)
        End If

    End Sub
    ''' <summary>
    ''' Inserts numlines blank records, marked with level 99, tag 0 and empty data. A pos past the
    ''' upper bound only grows the array by numlines and leaves the new records unset.
    ''' </summary>
    Public Sub insertgedcomrec(ByRef lines() As gedcomrec, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' adding a new record at the defined position
        Dim k, ll, kl As Integer

        If pos > lines.GetUpperBound(0) Then
            ReDim Preserve lines(lines.GetUpperBound(0) + numlines)
            Exit Sub
        End If

        If linescount = -1 Then
            ll = lines.GetUpperBound(0)
        Else
            ll = linescount
        End If

        If pos = lines.GetUpperBound(0) + 1 Then
            ' there is no line yet present
            ReDim Preserve lines(pos + numlines)
            For kl = 1 To numlines
                lines(pos + kl).data = ""
            Next
            Exit Sub
        End If

        ' The array is resized to exactly ll + numlines. In buffer mode, slots beyond that size
        ' are dropped.
        ReDim Preserve lines(ll + numlines)
        If pos = ll + 1 Then
            ' at the end of the existing array
            ' no need to move entries
        Else
            For k = lines.GetUpperBound(0) To pos + numlines Step -1
                lines(k) = lines(k - numlines)
            Next
        End If
        ' fill the place with empty entries
        For kl = 1 To numlines
            lines(pos + kl - 1).level = 99
            lines(pos + kl - 1).tag = 0
            lines(pos + kl - 1).data = ""
        Next
        If linescount > -1 Then
            linescount = linescount + numlines
        End If

    End Sub
    ''' <summary>
    ''' Removes numlines entries at pos. linescount is ignored, and the array always shrinks. If
    ''' numlines reaches the element count, a single zero element is left instead.
    ''' </summary>
    Public Sub removeint32(ByRef lines() As Int32, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' deleting a record from the given position
        Dim k, ll As Integer

        ll = lines.GetUpperBound(0)
        If ll - numlines < 0 Then
            ' there is no line yet present
            ReDim lines(0)
            Exit Sub
        End If
        For k = pos To ll - numlines
            lines(k) = lines(k + numlines)
        Next
        ReDim Preserve lines(lines.GetUpperBound(0) - numlines)

    End Sub
    ''' <summary>
    ''' Works the same as removeint32 for Int64 arrays.
    ''' </summary>
    Public Sub removelong(ByRef lines() As Int64, ByVal pos As Integer, Optional ByRef linescount As Integer = -1, Optional ByVal numlines As Integer = 1)

        ' deleting a record from the given position
        Dim k, ll As Integer

        ll = lines.GetUpperBound(0)
        If ll - numlines < 0 Then
            ' there is no line yet present
            ReDim lines(0)
            Exit Sub
        End If
        For k = pos To ll - numlines
            lines(k) = lines(k + numlines)
        Next
        ReDim Preserve lines(lines.GetUpperBound(0) - numlines)

    End Sub
    ''' <summary>
    ''' Removes one record at pos. Removing the only record leaves a single default record, so the
    ''' array never becomes empty.
    ''' </summary>
    Public Sub removegedcomrec(ByRef lines() As gedcomrec, ByVal pos As Integer)

        ' deleting a record from the given position
        Dim k, ll As Integer

        ll = lines.GetUpperBound(0)
        If ll - 1 < 0 Then
            ' there is no line yet present
            ReDim lines(0)
            Exit Sub
        End If
        For k = pos To ll - 1
            lines(k) = lines(k + 1)
        Next
        ReDim Preserve lines(lines.GetUpperBound(0) - 1)

    End Sub
    ''' <summary>
    ''' Removes one string at pos. As with removegedcomrec, the last remaining slot is replaced by a
    ''' new single-slot array.
    ''' </summary>
    Public Sub removestring(ByRef lines() As String, ByVal pos As Integer)

        ' deleting a record from the given position
        Dim k, ll As Integer

        ll = lines.GetUpperBound(0)
        If ll - 1 < 0 Then
            ' there is no line yet present
            ReDim lines(0)
            Exit Sub
        End If
        For k = pos To ll - 1
            lines(k) = lines(k + 1)
        Next
        ReDim Preserve lines(lines.GetUpperBound(0) - 1)

    End Sub
    ''' <summary>
    ''' Has the same body as removestring: shifts one slot down from pos and shrinks the array by
    ''' one.
    ''' </summary>
    Public Sub removekey(ByRef lines() As String, ByVal pos As Integer)

        ' deleting a record from the given position
        Dim k, ll As Integer

        ll = lines.GetUpperBound(0)
        If ll - 1 < 0 Then
            ' there is no line yet present
            ReDim lines(0)
            Exit Sub
        End If
        For k = pos To ll - 1
            lines(k) = lines(k + 1)
        Next
        ReDim Preserve lines(lines.GetUpperBound(0) - 1)

    End Sub
    ''' <summary>
    ''' Returns a time-of-day prefix for log lines, such as "09:05:03: ".
    ''' </summary>
    Public Function calctime() As String

        ' For logging

        Return Format(Now(), "HH:mm:ss") & ": "

    End Function
    ''' <summary>
    ''' datein is changed in place for the caller. The returned copy is also upper-cased, has
    ''' repeated spaces collapsed and leading zeros removed, so "12 januari 1969" is returned as "12
    ''' JAN 1969".
    ''' </summary>
    Public Function maakkortemaanden(ByRef datein As String) As String

        ' From datein the months January .. December are replaced by JAN given language
        ' XX JANUARI 1969 is converted to XX JAN 1969

        Dim ls As String
        Dim i As Integer
        Dim langleng(), kortleng() As String

        ' january should be the first because the fall in january could be recognized as june 

        langleng = New String() {"", "januari", "january", "februari", "february", "maart", "march", "april", "mei", "juni", "june", "juli", "july", "augustus", "august", "september", "oktober", "october", "november", "december"}
        ' Each short form ends with a space because the replacement below also drops the one
        ' character that follows the full name.
        kortleng = New String() {"", "JAN ", "JAN ", "FEB ", "FEB ", "MAR ", "MAR ", "APR ", "MAY ", "JUN ", "JUN ", "JUL ", "JUL ", "AUG ", "AUG ", "SEP ", "OCT ", "OCT ", "NOV ", "DEC "}
        ' The order matters. "augustus" must come before "august", or the shorter name would match
        ' inside it and leave "s" behind.
        For i = 1 To langleng.GetUpperBound(0)
            Do While datein.ToLower.IndexOf(langleng(i)) >= 0
                ' IndexOf is 0-based and Mid is 1-based, so the Mid start p + len + 2 skips the
                ' name and the next character. In "12 januari 1969", p = 3 and the text after Mid
                ' is "1969".
                datein = Left(datein, datein.ToLower.IndexOf(langleng(i))) & kortleng(i) & Microsoft.VisualBasic.Mid(datein, datein.ToLower.IndexOf(langleng(i)) + Len(langleng(i)) + 2)
            Loop
        Next

        ls = datein
        ls = ls.ToUpper
        ' The leading space lets the first word also match the " 0" pattern below.
        ls = " " & ls
        ' remove possible double blanks
        Do While InStr(ls, "  ") <> 0
            ls = Left(ls, InStr(ls, "  ") - 1) & " " & Mid(ls, InStr(ls, "  ") + 2)
        Loop
        ' day 08 has to become 8 to recognize it
        Do While InStr(ls, " 0") <> 0
            ' Each pass removes one zero after a space, so " 008" becomes " 8" after two passes.
            ls = Left(ls, InStr(ls, " 0") - 1) & " " & Mid(ls, InStr(ls, " 0") + 2)
        Loop
        ls = ls.Trim
        maakkortemaanden = ls

    End Function

End Module
