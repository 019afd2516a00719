''' <summary>
''' Writes program messages to two HTML files, a log and a report, and mirrors them in the status
''' bar of a form. logsopenfiles creates each file fresh with an HTML header. logsconsolelog routes
''' one message to a message box, the status bar and a file. logsschrijfregel appends a single line
''' by opening and closing the file each time, and logsclosefiles appends the closing tags. The
''' shared file numbers fnumlog and fnumrep select which file a call writes to.
''' </summary>
Module logging
    Const modnum = 23
    Public context As String
    ''' <summary>
    ''' These are the last texts shown in the three status bar parts; logsstatusbarupd reuses them
    ''' for any part passed as Nothing.
    ''' </summary>
    Public statusbarpart1, statusbarpart2, statusbarpart3 As String
    Public logsconsoleblock As Boolean = False
    Public consolelines(0) As String
    ''' <summary>
    ''' One message can go to up to three places, each gated separately: a message box with a time
    ''' prefix, the status bar and a file. A filnum of 0 means the log file.
    ''' </summary>
    Public Sub logsconsolelog(ByVal boodschap As String, Optional ByVal filnum As Integer = 0, Optional ByVal dummy As Object = Nothing, Optional ByVal onscreen As Boolean = True, Optional ByVal msgboxx As Boolean = False)
        Static iindexx As Integer = 0
        Dim dataregel As String
        ' Nothing compares equal to "" in VB, so a Nothing message gets an empty line here; the
        ' next check turns it into "" so Trim below cannot fail.
        If boodschap <> "" Then
            dataregel = calctime() & " " & boodschap
        Else
            dataregel = ""
        End If
        If boodschap Is Nothing Then boodschap = ""
        If filnum = 0 Then filnum = fnumlog
        If filnum = fnumrep Then
            onscreen = False
        End If

        ' The box shows the time-prefixed text and is suppressed when procopt_automatic_merge is 4
        ' or more.
        If msgboxx And Not (procopt_automatic_merge >= 4) Then
            MsgBox(dataregel)
        End If
        If onscreen Then
            ' Only the first status part is passed, so parts two and three take their default ""
            ' and are cleared.
            If boodschap <> "" Then logsstatusbarupd(boodschap)
        End If
        lastfile = filnum
        dataregel = calctime() & " " & boodschap
        ' Blank or whitespace-only messages and file numbers of 0 or less are not written.
        If filnum > 0 And Not (boodschap.Trim = "") Then logsschrijfregel(filnum, boodschap)


    End Sub
    ''' <summary>
    ''' Turns the text into HTML lines and appends it to the log or report file, opening and closing
    ''' the file on every call so each line is on disk when the call returns.
    ''' </summary>
    Public Sub logsschrijfregel(ByVal fnum As Integer, ByVal text As String)
        Dim loc As Integer
        ' Every CRLF becomes "<br />", searching from the end each time; e.g. "a"+CRLF+"b" gives
        ' loc 1, Left keeps "a" and Mid(…, 4) resumes at "b". This runs first so the line breaks
        ' inserted by the next loop are not converted.
        loc = text.LastIndexOf(vbCrLf)
        Do While loc > 0
            text = Left(text, loc) & "<br />" & Mid(text, loc + 3)
            loc = text.LastIndexOf(vbCrLf)
        Loop
        ' Inserts a CRLF inside each "><" pair, so "<b><i>" becomes "<b>", CRLF, "<i>"; a split
        ' pair no longer matches, so the backward search moves on and the loop ends.
        loc = text.LastIndexOf("><")
        Do While loc > 0
            text = Left(text, loc + 1) & vbCrLf & Mid(text, loc + 2)
            loc = text.LastIndexOf("><")
        Loop
        Try
            ' Any number other than fnumlog opens the report file name. If the open fails, the
            ' message is shown and End stops the whole program.
            FileOpen(fnum, IIf(fnum = fnumlog, filenamelog, filenamerep), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try
        ' Report text is written raw, while log text is wrapped as a table row with the time in
        ' the first cell, fitting the table opened by the log header.
        If fnum = fnumrep Then
            PrintLine(fnum, text)
        Else

            PrintLine(fnum, "<tr valign=" & Chr(34) & "top" & Chr(34) & " " & " >" & "<td>" & calctime() & "</td><td>" & text & "</td></tr>")
        End If
        FileClose(fnum)
    End Sub
    ''' <summary>
    ''' Appends the closing tags to the chosen files. Open and write errors are ignored, and both
    ''' file numbers are closed whatever the flags are.
    ''' </summary>
    Public Sub logsclosefiles(ByVal newrep As Boolean, ByVal newlog As Boolean)
        Try

            If newrep Then
                FileOpen(fnumrep, filenamerep, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(fnumrep, "</table>")
                PrintLine(fnumrep, "</body>")
                PrintLine(fnumrep, "</html>")
            End If
        Catch
        End Try
        FileClose(fnumrep)
        Try
            If newlog Then
                FileOpen(fnumlog, filenamelog, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(fnumlog, "</table>")
                PrintLine(fnumlog, "</body>")
                PrintLine(fnumlog, "</html>")
            End If
        Catch
        End Try
        FileClose(fnumlog)
    End Sub
    ''' <summary>
    ''' Starts a new log file, a new report file or both: OpenMode.Output discards any existing
    ''' content, and each new file begins with an HTML header and shared styles.
    ''' </summary>
    Public Sub logsopenfiles(ByVal newrep As Boolean, ByVal newlog As Boolean)

        FileClose(fnumrep, fnumlog)


        Try


            If newrep Then
                logsclosefiles(newrep, False)
                FileOpen(fnumrep, filenamerep, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
                PrintLine(fnumrep, "<!DOCTYPE HTML PUBLIC " & Chr(34) & "-//W3C//DTD HTML 4.01 Transitional//EN" & Chr(34) & " " & Chr(34) & "http://www.w3.org/TR/html401/loose.dtd" & Chr(34) & ">")
                PrintLine(fnumrep, "<html>")
                PrintLine(fnumrep, "<head>")
                PrintLine(fnumrep, "<meta http-equiv=" & Chr(34) & "Content-Style-Type" & Chr(34) & " content=" & Chr(34) & "text/css" & Chr(34) & " " & ">")
                PrintLine(fnumrep, "<title>" & "GEDCOMpare rapport" & "</title>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h1{" & vbTab & "font-size: 14pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h2{" & vbTab & "font-size: 12pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h3{" & vbTab & "font-size: 10pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " body{" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " table{" & vbTab & "border: thin solid;" & vbTab & "padding: 0px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 5 px;}" & "  --></style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " table.noframe{" & vbTab & "border: none;" & vbTab & "padding: 0px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 0 px;}" & "  --></style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " td{" & vbTab & "border: thin solid;" & vbTab & "padding: 5px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;}" & " --></style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " td.noframe{" & vbTab & "border: none;" & vbTab & "padding: 5px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;}" & " --></style>")
                PrintLine(fnumrep, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " div.newpage { page-break-before: always }" & "  --></style>")
                PrintLine(fnumrep, "</head>")
                PrintLine(fnumrep, "<body>")
                ' The report header stops at <body>; unlike the log header it opens no table.
                FileClose(fnumrep)
            End If
            If newlog Then
                logsclosefiles(False, newlog)
                FileOpen(fnumlog, filenamelog, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
                PrintLine(fnumlog, "<!DOCTYPE HTML PUBLIC " & Chr(34) & "-//W3C//DTD HTML 4.01 Transitional//EN" & Chr(34) & " " & Chr(34) & "http://www.w3.org/TR/html401/loose.dtd" & Chr(34) & ">")
                PrintLine(fnumlog, "<html>")
                PrintLine(fnumlog, "<head>")
                PrintLine(fnumlog, "<meta http-equiv=" & Chr(34) & "Content-Style_Type" & Chr(34) & " content=" & Chr(34) & "text/css" & Chr(34) & " " & ">")
                PrintLine(fnumlog, "<title>" & "GEDCOMpare log" & "</title>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h1{" & vbTab & "font-size: 14pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h2{" & vbTab & "font-size: 12pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " h3{" & vbTab & "font-size: 10pt;" & vbTab & "font-family: verdana; font-style: bold;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " body{" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "} -->" & "</style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " table{" & vbTab & "border: thin solid;" & vbTab & "padding: 0px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 5 px;}" & "  --></style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " table.noframe{" & vbTab & "border: none;" & vbTab & "padding: 0px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 0 px;}" & "  --></style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " td{" & vbTab & "border: thin solid;" & vbTab & "padding: 5px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;}" & " --></style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " td.noframe{" & vbTab & "border: none;" & vbTab & "padding: 0px;" & vbTab & "font-size: 7pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;}" & " --></style>")
                PrintLine(fnumlog, "<style type=" & Chr(34) & "text/css" & Chr(34) & ">" & "<!-- " & " div.newpage { page-break-before: always }" & "  --></style>")
                PrintLine(fnumlog, "</head>")
                PrintLine(fnumlog, "<body>")
                ' Rows from logsschrijfregel go inside this table until logsclosefiles writes
                ' </table>.
                PrintLine(fnumlog, "<table width=" & Chr(34) & "95%" & Chr(34) & " >")
                FileClose(fnumlog)
            End If

        Catch ex As Exception

            ' Errors are shown with their source and stack trace but, unlike a failed append, do
            ' not stop the program; the final FileClose runs either way.
            MsgBox(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace)
        End Try

        FileClose(fnumrep, fnumlog)

    End Sub
    ''' <summary>
    ''' Sets the three status bar parts and shows them joined by two spaces. A part passed as
    ''' Nothing keeps its previous text, while an omitted part becomes empty; e.g.
    ''' logsstatusbarupd(Nothing, "x") keeps part one, sets part two to "x" and clears part three.
    ''' </summary>
    Public Sub logsstatusbarupd(Optional ByVal regel1 As String = "", Optional ByVal regel2 As String = "", Optional ByVal regel3 As String = "")
        If regel1 Is Nothing Then regel1 = statusbarpart1
        If regel2 Is Nothing Then regel2 = statusbarpart2

        If regel3 Is Nothing Then regel3 = statusbarpart3
        statusbarpart1 = regel1
        statusbarpart2 = regel2
        statusbarpart3 = regel3

        ' Falls back to the files form when no log screen is set. The text is assigned late-bound,
        ' and any failure, such as a form without Statusbar1, is ignored.
        If defaultlogscreen Is Nothing Then defaultlogscreen = files
        Try
            defaultlogscreen.Statusbar1.text = regel1 & "  " & regel2 & "  " & regel3 '(if regels are empty they can not be seen either

        Catch ex As Exception
        End Try
    End Sub


End Module
