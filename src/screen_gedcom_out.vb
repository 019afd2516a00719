' Lets the user pick an output GEDCOM file and a dialect, then writes the file and closes. Each
' dialect radio button stores its name in dialect_out and calls optchanged, which proposes a
' timestamped file name built from filename1. Text box changes go through file_leave, which copies
' the name into filenamegedout and enables Button2. Button2_Click reads the dialect again from the
' radio buttons on ged_out and runs any option routine for that dialect; doit then saves the name,
' calls go.writegecomout and closes the form. The f4closing flag decides whether closing also
' calls stopprog: it starts True, and the paths that finish a write or stop on purpose clear it
' first.
Partial Public Class screen_gedcom_out

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The About box is shown modally with this form as owner, and is disposed afterwards because
    ''' closing a form shown with ShowDialog does not dispose it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim Messageform As New FrmAbout
        Messageform.ShowDialog(Me)

        Messageform.Dispose()

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        ' With the flag set, form1_closing calls stopprog(False) while this form closes.
        f4closing = True
        Me.Close()
    End Sub

    Private Sub mnuContentsHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuIndexHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuIndexHelp.Click
        System.Windows.Forms.Help.ShowHelpIndex(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuSearchHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSearchHelp.Click
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub
    Private Sub aftresize()
        ' Saves the current position and size in cDeclares; Button2_Click calls this before
        ' writing.
        cDeclares.locationnow.X = Me.Location.X : cDeclares.locationnow.Y = Me.Location.Y
        cDeclares.sizenow.Height = Me.Size.Height : cDeclares.sizenow.Width = Me.Size.Width
    End Sub


    Private Sub setsize(ByVal sennder As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus
        ' Reapplies the stored locationnow and sizenow each time the form is activated or focused.
        SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Refresh()
    End Sub

    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' An aborted dialog sets screenres to 3, the same value screen_open_activated sets on each
        ' activation.
        If DialogResult = DialogResult.Abort Then screenres = 3
        If f4closing Then stopprog(False)

    End Sub
    ''' <summary>
    ''' This runs on every Activated and GotFocus. Each time it takes UTF-8 from the check box, resets screenres,
    ''' and reloads the text box from filenamegedout.
    ''' </summary>
    Private Sub screen_open_activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus
        ' Button2 stays disabled after activation unless the text assignment below changes the
        ' box, so that TextChanged and file_leave enable it again.
        Button2.Enabled = False
        ' The language is applied once, and only after pastinit is set; languageactivated then
        ' blocks repeats.
        If languageactivated = False And pastinit = True Then
            languageactivated = True
            activatelanguage(Me, taalnaam)
        End If
        defaultlogscreen = Me
        achtbits = CheckBox2.Checked
        screenres = 3
        TextBox1.Text = filenamegedout
        Update()
        logsconsolelog("", -1, Nothing, True, False)
        Refresh()

        Text = "GEDCOMpare 7.6" & ":  " & taalfile.getvalue("_Uitvoer", Nothing)
        Dim c As Control
        ' Every control gets the form's help keyword and opens the help index when F1 is pressed.
        For Each c In Controls
            HelpProvider1.SetShowHelp(c, True)
            HelpProvider1.SetHelpKeyword(c, HelpProvider1.GetHelpKeyword(Me))
            HelpProvider1.SetHelpNavigator(c, HelpNavigator.KeywordIndex)
        Next

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Passing False for exist lets the dialog accept an output name that does not exist yet;
        ' file_leave then stores it.
        TextBox1.Text = getfn(TextBox1.Text, "GEDCOM files (*.GED)|*.GED", False)

        file_leave(sender, e)
        Refresh()

    End Sub

    Private Function getfn(ByVal startval As String, ByVal filter As String, ByVal exist As Boolean) As String
        OpenFileDialog1.FileName = startval
        OpenFileDialog1.AddExtension = True
        If exist Then
            OpenFileDialog1.CheckFileExists = True
        Else
            OpenFileDialog1.CheckFileExists = False
        End If
        OpenFileDialog1.ValidateNames = True
        OpenFileDialog1.Filter = filter
        ' Show the dialog...
        OpenFileDialog1.ShowDialog()

        ' The dialog result is not checked, so on cancel the caller gets whatever FileName holds,
        ' starting from startval.
        Return (OpenFileDialog1.FileName)

    End Function

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Button2.Enabled = False
        file_leave(sender, e)
    End Sub

    Private Sub file_leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Leave
        ' While menu1 is unset or the box is empty, nothing is stored and Button2 stays as
        ' TextChanged left it.
        If menu1 Is Nothing Then Exit Sub
        If TextBox1.Text = "" Then Exit Sub

        Button2.Enabled = True
        filenamegedout = TextBox1.Text
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        aftresize()
        Me.Cursor = Cursors.WaitCursor
        StatusBar1.Text = ""
        ' The name goes into gsets.dc(1) and into the settings file under "filename"; doit repeats
        ' this under "filename1".
        gsets.dc(1).filename = TextBox1.Text : filename1 = TextBox1.Text : gedini.setvalue("filename", filename1, fnameini)
        Button2.Enabled = False : decdeat = CheckBox1.Checked
        Dim dialect2 As Integer = 0

        ' If none of these is checked, dialect_out keeps the value set by the last radio handler;
        ' only when that is empty too does the click end here, restoring the cursor and the
        ' button.
        If ged_out.Radio_KSTableau.Checked Then dialect_out = "KSTableau"
        If ged_out.radio_general.Checked Then dialect_out = "General"
        If ged_out.radio_progen.Checked Then dialect_out = "PROGEN"
        If ged_out.radio_Melvilin.Checked Then dialect_out = "Melvilin"
        If ged_out.radio_SDL.Checked Then dialect_out = "SDL"
        If ged_out.Radio_phpgedview.Checked Then dialect_out = "PHP"
        If ged_out.Radio_oedipus.Checked Then dialect_out = "OEDIPUS"
        If ged_out.Radio_HuMogen.Checked Then dialect_out = "HuMoGen"
        If ged_out.Radio_famyx.Checked Then dialect_out = "FamYx"

        If dialect_out = "" Then
            Me.Cursor = Cursors.Default : Button2.Enabled = True
            Exit Sub
        End If
        ' Only PROGEN, MELVILIN, PHP and OEDIPUS apply extra output options here; every other
        ' dialect goes straight to the write.
        Select Case dialect_out.ToUpper
            ' The match is made on the upper-cased name, so "Melvilin" meets "MELVILIN", while
            ' "FamYx" falls to Case Else.
            Case "PROGEN", "PRO-GEN"
                opts_progen_out()
            Case "MELVILIN"
                opts_melvilin_out()
            Case "PHP"
                opts_phpgedview_out()
            Case "OEDIPUS"
                opts_oedipus_out()
            Case "KSTABLEAU"
                'nop
            Case "HUMOGEN", "HUMO"
                'nop
            Case "STAMBOOM DE LUXE", "SDL"
                'nop
            Case Else
        End Select
        doit()
        f4closing = False
    End Sub
    Private Sub doit()
        ' An empty output name logs a message with code 0 and enables Button2 again instead of
        ' writing.
        If filenamegedout = "" Then
            logsconsolelog("Vult u eerst een naam voor het uitvoerbestand in", 0, Nothing, True, True)
            Me.Cursor = Cursors.Default : Button2.Enabled = True
            Exit Sub

        End If
        Button2.Enabled = False

        gsets.dc(1).filename = filenamegedout
        gedini.setvalue("filename1", filenamegedout, fnameini) : filename1 = filenamegedout
        commondsntowrite = 1
        ' writegecomout is called directly, so openforinput is cleared and the form closed only
        ' after it returns.
        go.writegecomout()
        openforinput = False
        gedoutfinishEventHandler()

    End Sub
    Public Sub gedoutfinishEventHandler()
        ' Clearing f4closing first keeps form1_closing from calling stopprog, so a finished write
        ' closes only this form.
        f4closing = False
        Me.Close()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' stopprog is called directly here, and the cleared flag keeps form1_closing from calling
        ' it a second time if the form then closes.
        f4closing = False
        stopprog(False)


    End Sub
    Private Sub radio_Melvilin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio_Melvilin.CheckedChanged
        If radio_Melvilin.Checked Then
            dialect_out = "Melvilin"
            optchanged()
        End If

    End Sub
    Private Sub optchanged()
        Dim e As System.EventArgs = Nothing

        ' The name is rebuilt only when the dialect changes, so selecting the same dialect again
        ' keeps a name the user typed.
        If prevdialout <> dialect_out Then
            prevdialout = dialect_out
            If notwimnull(filename1) Then

                If Len(filename1) > 4 Then
                    ' Example: "fam.ged" has no ".result_on_", so its last four characters are cut
                    ' to give "fam", and the new name is "fam", a space, the MMddHHmm stamp of
                    ' now, a space and "PROGEN.ged". For "fam.result_on_x.ged" the cut is made
                    ' just before ".result_on_". A match at index 0 is not cut there, because pos
                    ' must be above 0.
                    Dim pos As Integer = filename1.IndexOf(".result_on_")
                    Dim nieuwefnaam As String
                    If pos > 0 Then
                        nieuwefnaam = Microsoft.VisualBasic.Left(filename1, pos)
                    Else
                        ' The length check above 4 ensures this cut leaves at least one character.
                        nieuwefnaam = Microsoft.VisualBasic.Left(filename1, Len(filename1) - 4)
                    End If
                    filenamegedout = nieuwefnaam & " " & Format(Now, "MMddHHmm") & " " & dialect_out & ".ged"
                    TextBox1.Text = filenamegedout
                    file_leave(Me, e)
                End If
            Else ' leeg file in console wegschrijven
                ' With no usable filename1 the box is cleared, and file_leave then exits on the
                ' empty text, so Button2 is not enabled.
                filenamegedout = ""
                TextBox1.Text = ""
            End If
        End If
        ' screenres is reset to 0 on every radio selection, even when the name is not rebuilt.
        screenres = 0
    End Sub
    Private Sub radio_SDL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio_SDL.CheckedChanged
        If radio_SDL.Checked = True Then
            dialect_out = "SDL"
            optchanged()
        End If
    End Sub


    Private Sub radio_progen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio_progen.CheckedChanged
        If radio_progen.Checked = True Then
            dialect_out = "PROGEN"
            optchanged()
            ' idtorin is set to 2 for PROGEN and to 1 for PHP; other dialects leave it unchanged.
            idtorin = 2

        End If
    End Sub

    Private Sub Radio_oedipus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_oedipus.CheckedChanged
        If Radio_oedipus.Checked = True Then
            dialect_out = "OEDIPUS"
            optchanged()
        End If
    End Sub

    Private Sub Radio_KSTableau_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_KSTableau.CheckedChanged
        If Radio_KSTableau.Checked = True Then
            dialect_out = "KSTableau"
            optchanged()
        End If
    End Sub

    Private Sub Radio_phpgedview_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_phpgedview.CheckedChanged
        If Radio_phpgedview.Checked = True Then
            dialect_out = "PHP"
            optchanged()
            idtorin = 1
        End If
    End Sub

    Private Sub Radio_HuMogen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_HuMogen.CheckedChanged
        If Radio_HuMogen.Checked = True Then
            dialect_out = "HuMoGen"
            optchanged()
        End If

    End Sub

    Private Sub Radio_famyx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio_famyx.CheckedChanged
        If Radio_famyx.Checked = True Then
            ' This lower-case "famyx" differs from the "FamYx" set in Button2_Click, and it is
            ' this spelling that appears in the suggested file name.
            dialect_out = "famyx"
            optchanged()
        End If
    End Sub
    Private Sub Radio_General_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio_general.CheckedChanged
        If radio_general.Checked = True Then
            dialect_out = "General"
            optchanged()
        End If

    End Sub
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        ' Keeps achtbits in step with the check box between activations.
        achtbits = CheckBox2.Checked
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' The base OnClosing raises the Closing event that form1_closing handles.
        MyBase.OnClosing(e)
    End Sub
    Const modnum As Integer = 21
    ''' <summary>
    ''' Starts True so that closing through the window frame also calls stopprog; paths that finish
    ''' the write or stop on purpose clear it.
    ''' </summary>
    Private f4closing As Boolean = True
    ''' <summary>
    ''' Starts empty so that the first dialect chosen always rebuilds the output name in optchanged.
    ''' </summary>
    Private prevdialout As String = ""
    Private prevrec As String
    ''' <summary>
    ''' Set once activatelanguage has run, so the form's text is translated only once.
    ''' </summary>
    Public languageactivated As Boolean = False
    Private openforinput As Boolean = True


End Class
