' Converts input files line by line into a helper file, named after the original with "hulp"
' appended, and decides which input files must be read again. The three converters differ only in
' decoding: the default encoding with byte order mark detection, code page 850, or the default
' encoding with two-character accent codes rewritten through translateline. All three write
' through the shared file number fnumconvertuit, so one conversion must close its output before
' another opens. proces_gedcom_in_stub re-reads only the files whose name changed, then refreshes
' the active screen, raises finished and ends its own thread.
Imports System.IO
Imports System.Text

Partial Public Class readinput
    ' bevat de readinput-class. Met deze class wordt de te vergelijken invoer ingelezen en bewerkt

    Public Event finished As finishedEventHandler

    Public fnames() As String       'namen van de te lezen files
    Public dialects() As String     'dialect voor de te lezen files
    Public destinations() As String 'waar moet input naar geschreven worden?

    Public pastheader As Boolean = False
    Public numlinksadded, numunknownsadded As Integer

    ''' <summary>
    ''' Declared with upper bound 250, so indices 0 to 250 give 251 slots.
    ''' </summary>
    Public inbuf(250) As String         'de buffer waaruit de input gelezen wordt
    Public inbuflen As Integer          'lengte van de buffer. Om te zorgen dat bij lezen laatste regel niet verwerkt wordt zolang deze niet goed binnen is
    Public inbufpos As Integer      'positie waar net gelezen is

    Public famreffedto As New mysisl
    Public refreffedto As New mysisl
    Public persreffedto As New mysisl


    Public numpers, numfams, numrefs, numphot As Integer

    Public channeldsn As Integer

    Public regel, hs, nexttoread As String

    Public filepath As String
    Public dsn As Integer

    ''' <summary>
    ''' Copies filenamein to filenamein &amp; "hulp" with leading whitespace stripped from every
    ''' line; the dsn parameter is not read here.
    ''' </summary>
    Public Sub convrest(ByVal dsn As Integer, ByRef filenamein As String)
        ' convert the files saved in code page 437
        ' for reading RELCOD
        ' Write a file in the same format, but in code page 850

        Dim regelin As String = "",
           fstreamin As FileStream,
           streamin As StreamReader

        fstreamin = New FileStream(filenamein, FileMode.Open, FileAccess.Read)
        ' With detectEncodingFromByteOrderMarks set to True, a byte order mark at the start of the
        ' file overrides Encoding.Default.
        streamin = New StreamReader(fstreamin, Text.Encoding.Default, True)

        ' FileOpen in Output mode creates the helper file or truncates an existing one, so a
        ' repeated run never appends to old output.
        FileOpen(fnumconvertuit, filenamein & "hulp", OpenMode.Output, OpenAccess.Write,
           OpenShare.Shared)
        streamin.BaseStream.Seek(0, SeekOrigin.Begin)
        ' Peek returns -1 only at end of stream, so a last line without a trailing newline is
        ' still read and written.
        Do While streamin.Peek() > -1
            ' TrimStart removes only leading whitespace; trailing spaces survive, and PrintLine
            ' adds a line ending to each output line.
            PrintLine(fnumconvertuit, streamin.ReadLine().TrimStart)
        Loop
        ' The helper file is closed before the input stream; both handles are released on this
        ' path.
        FileClose(fnumconvertuit)
        streamin.Close()
    End Sub
    ''' <summary>
    ''' Same copy as convrest, but decoded explicitly as code page 850 with no byte order mark
    ''' detection.
    ''' </summary>
    Public Sub convhaza(ByVal dsn As Integer, ByRef filenamein As String)
        ' convert the files saved in code page 850

        Dim regelin As String = "",
            fstreamin As FileStream,
            streamin As StreamReader

        fstreamin = New FileStream(filenamein, FileMode.Open, FileAccess.Read)
        streamin = New StreamReader(fstreamin, Text.Encoding.GetEncoding(850))

        FileOpen(fnumconvertuit, filenamein & "hulp", OpenMode.Output, OpenAccess.Write,
            OpenShare.Shared)
        streamin.BaseStream.Seek(0, SeekOrigin.Begin)
        Do While streamin.Peek() > -1
            PrintLine(fnumconvertuit, streamin.ReadLine().TrimStart)
        Loop
        FileClose(fnumconvertuit)
        streamin.Close()
    End Sub
    ''' <summary>
    ''' Same copy loop as the other converters, except each trimmed line first passes through
    ''' translateline and a failed translation aborts the copy.
    ''' </summary>
    Public Sub convansel(ByVal dsn As Integer, ByRef filenamein As String)
        ' convert the files with accent codes
        ' a temporary file is created. It is moved to the name of the original file later.

        Dim regelin As String = "",
            fstreamin As FileStream,
            streamin As StreamReader,
            regelout As String

        fstreamin = New FileStream(filenamein, FileMode.Open, FileAccess.Read)
        streamin = New StreamReader(fstreamin, Text.Encoding.Default)

        FileOpen(fnumconvertuit, filenamein & "hulp", OpenMode.Output, OpenAccess.Write,
           OpenShare.Shared)
        streamin.BaseStream.Seek(0, SeekOrigin.Begin)
        Do While streamin.Peek() > -1
            ' Trimming happens before translation, so leading whitespace never reaches
            ' translateline.
            regelout = translateline(streamin.ReadLine().TrimStart)
            If regelout <> "error" Then
                PrintLine(fnumconvertuit, regelout)
            Else
                ' On failure the helper file is closed first, then the message lm(22) is filled in
                ' with the file number dsn and logged, and stopprog(True) is called.
                FileClose(fnumconvertuit)
                logsconsolelog(varinlitteral(lm(22), dsn.ToString), 0, Nothing, True, True)
                stopprog(True)
            End If
        Loop
        FileClose(fnumconvertuit)
        streamin.Close()
    End Sub
    ''' <summary>
    ''' Builds a new string from line, which is not modified despite ByRef; returns the literal
    ''' "error" when a line ends in an unpaired accent code.
    ''' </summary>
    Public Function translateline(ByRef line As String) As String
        ' translate the accent codes in the input line to special characters
        Dim numint, numint2 As Integer
        Dim newline As String = ""
        ' Mid is 1-based, so teller runs from 1 to the length; an empty line skips the loop and
        ' returns "".
        For teller As Integer = 1 To Len(line)
            numint = Asc(Mid(line, teller, 1))
            ' Codes up to 127, plus 148, are copied unchanged; every other code starts a
            ' two-character accent sequence.
            If numint <= 127 Or numint = 148 Then
                newline = newline & Chr(numint)
            Else
                ' A high code as the last character has no partner letter; the text before it is
                ' put into the "_illchar" message and logged.
                If teller = Len(line) Then
                    logsconsolelog(upfirst(varinlitteral(taalfile.getvalue("_illchar", Nothing), Left(line, teller - 1))),
                                fnumlog, Nothing, True, False)
                    Return "error"
                Else
                    ' The partner letter is read here, and raising the For counter makes the next
                    ' iteration skip it, so the pair becomes one output character.
                    numint2 = Asc(Mid(line, teller + 1, 1))
                    teller = teller + 1
                    ' The first code picks the accent and the letter picks the base: 225 gives
                    ' grave, 226 acute, 227 circumflex, 228 tilde on a, n and o, 232 diaeresis,
                    ' 240 cedilla on c. For example, "Caf" followed by code 226 and "e" gives
                    ' "Café". A pair not listed appends nothing, and both characters are dropped.
                    Select Case numint
                        Case 225
                            Select Case numint2
                                Case Asc("a")
                                    newline = newline & "à"
                                Case Asc("e")
                                    newline = newline & "è"
                                Case Asc("i")
                                    newline = newline & "ì"
                                Case Asc("o")
                                    newline = newline & "ò"
                                Case Asc("u")
                                    newline = newline & "ù"
                                Case Asc("A")
                                    newline = newline & "À"
                                Case Asc("E")
                                    newline = newline & "È"
                                Case Asc("I")
                                    newline = newline & "Ì"
                                Case Asc("O")
                                    newline = newline & "Ò"
                                Case Asc("U")
                                    newline = newline & "Ù"
                            End Select
                        Case 226
                            Select Case numint2
                                Case Asc("a")
                                    newline = newline & "á"
                                Case Asc("e")
                                    newline = newline & "é"
                                Case Asc("i")
                                    newline = newline & "í"
                                Case Asc("o")
                                    newline = newline & "ó"
                                Case Asc("u")
                                    newline = newline & "ú"
                                Case Asc("A")
                                    newline = newline & "Á"
                                Case Asc("E")
                                    newline = newline & "É"
                                Case Asc("I")
                                    newline = newline & "Í"
                                Case Asc("O")
                                    newline = newline & "Ó"
                                Case Asc("U")
                                    newline = newline & "Ú"
                            End Select
                        Case 227
                            Select Case numint2
                                Case Asc("a")
                                    newline = newline & "â"
                                Case Asc("e")
                                    newline = newline & "ê"
                                Case Asc("i")
                                    newline = newline & "î"
                                Case Asc("o")
                                    newline = newline & "ô"
                                Case Asc("u")
                                    newline = newline & "û"
                                Case Asc("A")
                                    newline = newline & "Â"
                                Case Asc("E")
                                    newline = newline & "Ê"
                                Case Asc("I")
                                    newline = newline & "Î"
                                Case Asc("O")
                                    newline = newline & "Ô"
                                Case Asc("U")
                                    newline = newline & "Û"
                            End Select
                        Case 228
                            Select Case numint2
                                Case Asc("a")
                                    newline = newline & "ã"
                                Case Asc("n")
                                    newline = newline & "ñ"
                                Case Asc("o")
                                    newline = newline & "õ"
                                Case Asc("A")
                                    newline = newline & "Ã"
                                Case Asc("N")
                                    newline = newline & "Ñ"
                                Case Asc("O")
                                    newline = newline & "Õ"
                            End Select
                        Case 232
                            Select Case numint2
                                Case Asc("a")
                                    newline = newline & "ä"
                                Case Asc("e")
                                    newline = newline & "ë"
                                Case Asc("i")
                                    newline = newline & "ï"
                                Case Asc("o")
                                    newline = newline & "ö"
                                Case Asc("u")
                                    newline = newline & "ü"
                                Case Asc("A")
                                    newline = newline & "Ä"
                                Case Asc("E")
                                    newline = newline & "Ë"
                                Case Asc("I")
                                    newline = newline & "Ï"
                                Case Asc("O")
                                    newline = newline & "Ö"
                                Case Asc("U")
                                    newline = newline & "Ü"
                            End Select
                        Case 240
                            Select Case numint2
                                Case Asc("c")
                                    newline = newline & "ç"
                                Case Asc("C")
                                    newline = newline & "Ç"
                            End Select
                    End Select
                End If
            End If
        Next
        ' Reached only when every high code found its partner letter.
        Return newline
    End Function

    ''' <summary>
    ''' Runs on its own thread: it re-reads changed files, refreshes the screen, then signals
    ''' completion through finished.
    ''' </summary>
    Public Sub proces_gedcom_in_stub()

        ' alleen die dingen opnieuw verwerken die veranderd zijn, tenzij ver_1page true is.
        ' in dat geval alles opnieuw lezen, denk aan waarschuwing in source!

        ' veranderen: namen van files; files waar iets mee geschied is
        ' moeten people, family of marriage opnieuw worden ingelezen?

        If Not (files.file1.Text = gsets.dc(1).filename And files.file2.Text = gsets.dc(2).filename) Then
            Dim handelend As Boolean = False
            ' commondsntoread chooses which files may be re-read: 0 none, 1 only the first, 2 only
            ' the second, 3 both. In each case a file is read again only if its name box differs
            ' from the stored filename in gsets.
            Select Case commondsntoread
                Case 0
                    ' niets gedaan
                Case 1
                    If files.file1.Text <> gsets.dc(1).filename Then
                        ' commondsn is set to the file's number before each proces_gedcom_in call.
                        commondsn = 1
                        proces_gedcom_in()
                    End If
                Case 2
                    If files.file2.Text <> gsets.dc(2).filename Then
                        commondsn = 2
                        proces_gedcom_in()
                        ' After the second file is read on its own, commondsn goes back to 1
                        ' before postread runs; cases 1 and 3 do not call postread.
                        commondsn = 1
                        postread()
                    End If
                Case 3
                    If files.file1.Text <> gsets.dc(1).filename Then
                        commondsn = 1
                        proces_gedcom_in()
                    End If
                    If files.file2.Text <> gsets.dc(2).filename Then
                        commondsn = 2
                        proces_gedcom_in()
                    End If
            End Select
        End If
        ' vervolgens moet één van de twee schermen, of beide, verwerkt worden
        Select Case menu1.activeoption
            ' Only menu options 1 to 4 redraw through handlescreen; any other option goes straight
            ' to the event.
            Case 1, 2, 3, 4
                ds.handlescreen()
        End Select
        ' finished must be raised before Abort, because Abort throws ThreadAbortException in this
        ' thread and nothing after it runs.
        RaiseEvent finished()
        Threading.Thread.CurrentThread.Abort()

    End Sub

End Class
