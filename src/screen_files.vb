''' <summary>
''' Lets the user choose the two input files, the log and report files and a choices file, checks
''' each enabled field, and then runs the processing on a worker thread. screen_open_activated2
''' decides which fields are enabled from three things: the processing flag, whether set 1 already
''' has a filename, and the active menu option. Each pass that leaves the fields open ends in
''' file_leave, which runs checkcontinue and copies changed field texts into the shared cDeclares
''' values and gedcompare.ini. The browse buttons fill a field through getfn and then call
''' file_leave the same way. Button2 sets processing, locks the form through the same pass and
''' starts doprocess on an STA thread. When fread raises finished, the form is closed on the UI
''' thread with f4closing cleared, so the close does not call stopprog.
''' </summary>
Public Class screen_files
    Const modnum As Integer = 15
    Public processing As Boolean = False
    Dim restart As Boolean = False
    Dim langact As Boolean = False
    Dim screenact As Boolean = False
    ''' <summary>
    ''' The worker thread that Button2_Click creates to run doprocess, so the UI stays responsive
    ''' during a run.
    ''' </summary>
    Public dothread As Threading.Thread
    ''' <summary>
    ''' Set the first time activatelanguage is applied, so later Load events do not translate the
    ''' form again; it is only set once cDeclares.pastinit is true.
    ''' </summary>
    Public languageactivated As Boolean = False
    ''' <summary>
    ''' While true, a close request calls stopprog(False). finished and Button6 clear it first.
    ''' Load, activation and mnuExit set it back to true.
    ''' </summary>
    Dim f4closing As Boolean = True

    ''' <summary>
    ''' Button2_Click has no Handles clause, so its click handler is attached here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler Button2.Click, AddressOf Button2_Click
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        ' Shown modal to this form and disposed as soon as the dialog returns.
        Dim aboutForm As New FrmAbout
        aboutForm.ShowDialog(Me)
        aboutForm.Dispose()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        ' Ensures the close below goes through stopprog even if a finished run had cleared the
        ' flag.
        f4closing = True
        Me.Close()
    End Sub

    Private Sub mnuContentsHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuIndexHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuIndexHelp.Click
        Help.ShowHelpIndex(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuSearchHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuSearchHelp.Click
        ' The empty keyword opens the help file's search tab with no preset term.
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub

    ''' <summary>
    ''' Copies the form's current position and size into the shared cDeclares values that setsize
    ''' and screen_open_load read, so a screen that opens next can use the same bounds.
    ''' </summary>
    Private Sub aftresize()
        cDeclares.locationnow.X = Me.Location.X
        cDeclares.locationnow.Y = Me.Location.Y
        cDeclares.sizenow.Height = Me.Size.Height
        cDeclares.sizenow.Width = Me.Size.Width
    End Sub
    ''' <summary>
    ''' Restores the bounds shared through cDeclares when the form loads; screen_open_load does the
    ''' same SetBounds again on the same Load event.
    ''' </summary>
    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'alle resizes en dergelijke moeten omgezet zijn naar handle hieieronder, anders zal de start image verkeerd staan
        Me.SetBounds(cDeclares.locationnow.X, cDeclares.locationnow.Y, cDeclares.sizenow.Width, cDeclares.sizenow.Height)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the open-file dialog starting at startval with the given filter. exist is False for
    ''' log, report and choices files, which may be new names; the input files must already exist.
    ''' The ShowDialog result is not checked, so the caller gets the dialog's FileName whether the
    ''' user picked a file or cancelled.
    ''' </summary>
    Private Function getfn(ByVal startval As String, ByVal filter As String, Optional ByVal exist As Boolean = True) As String
        OpenFileDialog1.FileName = startval
        OpenFileDialog1.AddExtension = True
        If exist Then
            OpenFileDialog1.CheckFileExists = True
        Else
            OpenFileDialog1.CheckFileExists = False
        End If
        OpenFileDialog1.ValidateNames = True
        OpenFileDialog1.Filter = filter
        OpenFileDialog1.ShowDialog(Me)
        ' Sets the shared cDeclares.screenres to 3 after every dialog, whatever the user chose.
        cDeclares.screenres = 3
        Return OpenFileDialog1.FileName
    End Function

    ''' <summary>
    ''' Each enabled file field must name a file that opens for reading; the log and report fields
    ''' one that opens for appending, as the log writes do, so a new name is made there. Disabled
    ''' fields are not checked. The first failure disables Button2, logs a message, moves focus to
    ''' that field and skips the remaining checks.
    ''' </summary>
    Private Sub checkcontinue()
        ' Starts enabled; the first failing check below turns it off again.
        Button2.Enabled = True
        If file1.Enabled Then
            Dim fileNum As Integer
            Try
                ' FreeFile gives an unused file number. The file is closed straight after opening,
                ' so a passing check leaves no handle open.
                fileNum = FreeFile()
                FileOpen(fileNum, file1.Text, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                Dim flindin(0) As Integer
                flindin(0) = fileNum
                ' FileClose takes its file numbers as an array, here holding just the one number.
                FileClose(flindin)
            Catch
                Button2.Enabled = False
                logsconsolelog("U dient een geldige naam voor bestand 1 op te geven", -1, Nothing, True, False)
                file1.Focus()
                Exit Sub
            End Try
        End If

        If file2.Enabled Then
            Dim fileNum As Integer
            Try
                fileNum = FreeFile()
                FileOpen(fileNum, file2.Text, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                Dim flindin(0) As Integer
                flindin(0) = fileNum
                FileClose(flindin)
            Catch
                Button2.Enabled = False
                logsconsolelog("U dient een geldige naam voor bestand 2 op te geven", -1, Nothing, True, False)
                file2.Focus()
                Exit Sub
            End Try
        End If
        If logfile.Enabled Then
            Dim fileNum As Integer
            Try
                fileNum = FreeFile()
                ' Append mode creates the file when it is missing, so a new log name passes as
                ' long as its folder exists and the file can be written.
                FileOpen(fileNum, logfile.Text, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                Dim flindin(0) As Integer
                flindin(0) = fileNum
                FileClose(flindin)
            Catch
                Button2.Enabled = False
                logsconsolelog("U dient een geldige naam voor het logbestand op te geven", -1, Nothing, True, False)
                logfile.Focus()
                Exit Sub
            End Try
        End If
        If reportfile.Enabled Then
            Dim fileNum As Integer
            Try
                fileNum = FreeFile()
                FileOpen(fileNum, reportfile.Text, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                Dim flindin(0) As Integer
                flindin(0) = fileNum
                FileClose(flindin)
            Catch
                Button2.Enabled = False
                logsconsolelog("U dient een geldige naam voor het rapportbestand op te geven", -1, Nothing, True, False)
                reportfile.Focus()
                Exit Sub
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Besides restoring bounds, gives each direct child control the form's own help keyword with
    ''' the keyword-index navigator, so F1 on any of them opens the same help entry. Nested controls
    ''' are not visited because Me.Controls is not recursed.
    ''' </summary>
    Private Sub screen_open_load( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(cDeclares.locationnow.X, cDeclares.locationnow.Y, cDeclares.sizenow.Width, cDeclares.sizenow.Height)
        Me.Refresh()
        processing = False
        Dim ctl As Control
        For Each ctl In Me.Controls
            HelpProvider1.SetShowHelp(ctl, True)
            HelpProvider1.SetHelpKeyword(ctl, HelpProvider1.GetHelpKeyword(Me))
            HelpProvider1.SetHelpNavigator(ctl, HelpNavigator.KeywordIndex)
        Next

        ' Translates the form once, and only after program start-up has set cDeclares.pastinit.
        If Not languageactivated And cDeclares.pastinit Then
            languageactivated = True
            activatelanguage(Me, cDeclares.taalnaam)
        End If
        ' The caption joins a fixed prefix with the text the language file holds under
        ' "_Bestanden".
        Me.Text = "GEDCOMpare 7.6:  " & cDeclares.taalfile.getvalue("_Bestanden", Nothing)
        f4closing = True

    End Sub
    ''' <summary>
    ''' Activation and focus both run the state pass below and register this form as the default log
    ''' screen. DoEvents then lets pending messages, such as repaints from the pass, run.
    ''' </summary>
    Private Sub screen_open_activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus, MyBase.GotFocus
        cDeclares.defaultlogscreen = Me
        screen_open_activated2()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Re-applies which fields are enabled on every activation and from Button2_Click. While
    ''' nothing is being processed, it also revalidates the fields through file_leave.
    ''' </summary>
    Private Sub screen_open_activated2()
        cDeclares.defaultlogscreen = Me
        f4closing = True

        ' Placeholder arguments so that file_leave can be called directly rather than from an
        ' event.
        Dim sender As New System.Object
        Dim e As New System.EventArgs
        Me.AcceptButton = Button2
        ' The size is forced back to the shared size on each activation, overriding any resize the
        ' user made.
        Me.Size = cDeclares.sizenow
        'update the screen according to the state required
        logsconsolelog("", cDeclares.fnumlog, Nothing, True, False)

        If processing = False Then
            titel.Text = "Geef de te gebruiken bestanden op"
            Button2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            ' While set 1 has no filename yet, only the first input, the choices file, the log and
            ' the report are open; file 2 and its browse button stay off.
            If Module1.gsets.dc(1).filename Is Nothing Then
                Label1.Enabled = True
                Label2.Enabled = False
                Label3.Enabled = True
                Label5.Enabled = True
                Label4.Enabled = True
                file1.Enabled = True
                file2.Enabled = False
                logfile.Enabled = True
                reportfile.Enabled = True
                TextBox1.Enabled = True
                Button1.Enabled = True
                Button3.Enabled = False
                Button4.Enabled = True
                Button5.Enabled = True
                Button7.Enabled = True
                file_leave(sender, e)

            Else

                ' Once set 1 has a filename, the menu option decides which fields are open.
                ' Options 1, 5 and 6 only need log and report; options 2, 3 and 4 also need file
                ' 2. Any other option, such as 0, leaves the enable states from the previous pass
                ' and skips file_leave.
                Select Case Module1.menu1.activeoption
                    Case 1, 5, 6
                        Label1.Enabled = False
                        Label2.Enabled = False
                        Label3.Enabled = True
                        Label5.Enabled = True
                        Label4.Enabled = False
                        file1.Enabled = False
                        file2.Enabled = False
                        logfile.Enabled = True
                        reportfile.Enabled = True
                        TextBox1.Enabled = False
                        Button1.Enabled = False
                        Button3.Enabled = False
                        Button4.Enabled = True
                        Button5.Enabled = True
                        Button7.Enabled = False
                        file_leave(sender, e)

                    Case 2, 3, 4
                        Label1.Enabled = False
                        Label2.Enabled = True
                        Label3.Enabled = True
                        Label5.Enabled = True
                        Label4.Enabled = False
                        file1.Enabled = False
                        file2.Enabled = True
                        logfile.Enabled = True
                        reportfile.Enabled = True
                        TextBox1.Enabled = False
                        Button1.Enabled = False
                        Button3.Enabled = True
                        Button4.Enabled = True
                        Button5.Enabled = True
                        Button7.Enabled = False
                        file_leave(sender, e)

                End Select
            End If

        Else
            ' While processing, every field, browse button, checkbox and Button2 is disabled, and
            ' AcceptButton is cleared so Enter cannot start a second run.
            titel.Text = "Bezig met gegevensverwerking"
            Label1.Enabled = False
            Label2.Enabled = False
            Label4.Enabled = False
            file1.Enabled = False
            file2.Enabled = False
            TextBox1.Enabled = False
            Button1.Enabled = False
            Button3.Enabled = False
            Button7.Enabled = False
            Label3.Enabled = False
            Label5.Enabled = False
            reportfile.Enabled = False
            logfile.Enabled = False
            Button3.Enabled = False
            Button2.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            Me.AcceptButton = Nothing
            Button2.Enabled = False
            logsstatusbarupd("", "", "")

        End If
        logsconsolelog("", -1, Nothing, True, False)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Runs when any file field loses focus and after each browse. checkcontinue runs first, then
    ''' each field whose text differs from its cDeclares value is stored there and written to
    ''' gedcompare.ini under its own key, so unchanged fields cause no ini write.
    ''' </summary>
    Private Sub file_leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles logfile.Leave, reportfile.Leave, file1.Leave, file2.Leave, TextBox1.Leave
        checkcontinue()
        If cDeclares.filename1 <> file1.Text Then
            cDeclares.filename1 = file1.Text
            cDeclares.gedini.setvalue("filename1", cDeclares.filename1, cDeclares.inidir & "\gedcompare.ini")
        End If

        If cDeclares.filename2 <> file2.Text Then
            cDeclares.filename2 = file2.Text
            cDeclares.gedini.setvalue("filename2", cDeclares.filename2, cDeclares.inidir & "\gedcompare.ini")
        End If
        If cDeclares.filenamerep <> reportfile.Text Then
            cDeclares.filenamerep = reportfile.Text
            cDeclares.gedini.setvalue("filenamerep", cDeclares.filenamerep, cDeclares.inidir & "\gedcompare.ini")
            logsconsolelog("Rapportbestand gaat verder in " & cDeclares.filenamerep, cDeclares.fnumrep, Nothing, True, False)
            logsconsolelog("Logbestand gaat verder in " & cDeclares.filenamerep, cDeclares.fnumlog, Nothing, False, False)
        End If
        ' The choices file is only picked up while file1 is enabled. Any change of name empties
        ' the handmatige_keuzes table. An empty name leaves the table empty and writes nothing to
        ' the ini, so the old value stays stored there.
        If cDeclares.filenamekeuzes <> TextBox1.Text And file1.Enabled Then
            cDeclares.filenamekeuzes = TextBox1.Text
            Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
            If cDeclares.filenamekeuzes <> "" Then
                cDeclares.gedini.setvalue("filenamekeuzes", cDeclares.filenamekeuzes, cDeclares.inidir & "\gedcompare.ini")
                Try
                    Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
                    Dim settings As New System.Xml.XmlReaderSettings
                    ' The reader neither processes a DTD nor resolves external references while
                    ' the choices file is read.
                    settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                    settings.XmlResolver = Nothing
                    Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(cDeclares.filenamekeuzes, settings)
                        ' IgnoreSchema loads the rows into the dataset's existing tables and
                        ' ignores any schema inside the file.
                        Module1.dups2.Dataset21.ReadXml(reader, XmlReadMode.IgnoreSchema)
                    End Using
                Catch ex As Exception

                End Try
            End If
        End If

        ' The change of log file is announced in both the report and the log.
        If cDeclares.filenamelog <> logfile.Text Then
            cDeclares.filenamelog = logfile.Text
            cDeclares.gedini.setvalue("filenamelog", cDeclares.filenamelog, cDeclares.inidir & "\gedcompare.ini")
            logsconsolelog("Logbestand gaat verder in " & cDeclares.filenamelog, cDeclares.fnumrep, Nothing, True, False)
            logsconsolelog("Logbestand gaat verder in " & cDeclares.filenamelog, cDeclares.fnumlog, Nothing, False, False)
        End If


    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The first input must be an existing GEDCOM file; file_leave then validates and stores
        ' it.
        file1.Text = getfn(file1.Text, "GEDCOM files (*.GED)|*.GED")
        file_leave(sender, e)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        file2.Text = getfn(file2.Text, "GEDCOM files (*.GED)|*.GED")
        file_leave(sender, e)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The log may be a new file, so existence is not required; checkcontinue later tests that
        ' it can be appended to.
        logfile.Text = getfn(logfile.Text, "GEDCOMpare log files (*.log.HTM)|*.log.HTM", False)
        file_leave(sender, e)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        reportfile.Text = getfn(reportfile.Text, "GEDCOMpare report files (*.report.HTM)|*.report.HTM", False)
        file_leave(sender, e)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Cleared before calling stopprog directly, so that if the form is then closed, the
        ' closing handlers do not call stopprog a second time.
        f4closing = False
        stopprog(False)
    End Sub

    Private Sub formclosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If f4closing Then
            stopprog(False)
        End If

    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' The dialog starts from the stored choices name rather than the current text of TextBox1.
        TextBox1.Text = getfn(cDeclares.filenamekeuzes, "Gedcompare keuze files (*.GXL)|*.GXL", False)
        file_leave(sender, e)
    End Sub

    ''' <summary>
    ''' Runs on every close request; while f4closing is true it hands over to stopprog(False).
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If Me.f4closing Then
            stopprog(False)
        End If
    End Sub
    ''' <summary>
    ''' Reached on the UI thread through BeginInvoke from fread_finished. Clearing the flag lets the
    ''' form close after a run without stopping the program.
    ''' </summary>
    Public Sub finished()
        f4closing = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Locks the fields, opens log and report, and reads and processes the files of the chosen
    ''' menu option on a worker thread; finished() closes the screen when that thread is done.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Set before the state pass so that screen_open_activated2 takes its locking branch.
        processing = True
        screen_open_activated2()
        logsopenfiles(CheckBox4.Checked, CheckBox3.Checked)
        cDeclares.procopt_enrich = Module1.menu1.procopt_enrich.Checked
        ' The choices dialog is only shown when a choices file is named.
        If cDeclares.filenamekeuzes <> "" Then
            Module1.keuzes = New updatekeuzes
            dodialog(Module1.keuzes)
        End If
        ' Sets how many data sets to read: options 0 and 1 give 1, options 2 to 4 give 2, and any
        ' other option gives 0. For example, option 5 gives 0, and doprocess then sets commondsn
        ' to 1 itself.
        Select Case Module1.menu1.activeoption
            Case 0, 1 : commondsntoread = 1
            Case 2, 3, 4 : commondsntoread = 2
            Case Else : commondsntoread = 0
        End Select
        ' Subscribed before the thread starts, so a finished event raised during the run cannot be
        ' missed.
        AddHandler Module1.fread.finished, AddressOf fread_finished
        dothread = New Threading.Thread(AddressOf doprocess)
        ' The apartment state has to be set before Start; the worker thread runs in a
        ' single-threaded apartment.
        dothread.SetApartmentState(Threading.ApartmentState.STA)
        dothread.Start()
    End Sub
    ''' <summary>
    ''' Option 5 repairs the data already read in set 1 before the usual processing.
    ''' </summary>
    Private Sub doprocess()
        If Module1.menu1.activeoption = 5 Then
            commondsn = 1
            Module1.fread.postread_stub()
        End If
        ' Runs for every option, after the repair step that only option 5 does.
        Module1.fread.proces_gedcom_in_stub()
    End Sub
    ''' <summary>
    ''' Unsubscribes first so this handler does not pile up across runs. BeginInvoke then queues
    ''' finished on the form's UI thread without waiting, whichever thread raised the event.
    ''' </summary>
    Private Sub fread_finished()
        RemoveHandler Module1.fread.finished, AddressOf fread_finished
        Me.BeginInvoke(New MethodInvoker(AddressOf finished))
    End Sub
End Class
