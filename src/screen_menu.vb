''' <summary>
''' Menu form where the user picks one processing action for the loaded data, sets two process
''' options, and can open the log or report file. Each activation or focus gain resets the form.
''' Help keywords are copied to the controls, the language is applied once, and the enabled actions
''' depend on whether gsets.dc(1).filename is set: only RadioButton0 is usable when it is Nothing.
''' The option handler turns the checked button into activeoption and enables the enrich and
''' privfilter boxes to match, while the privfilter box mirrors its state into
''' menuopt_procopt_privfilter. Every button press stores the form's bounds through aftresize,
''' setsize restores them on activation, and Button1 closes the form with the choice left in the
''' public activeoption field.
''' </summary>
Public Class screen_menu

#Region "delcarations"

    Private noclosing As Boolean = False
    Public activator As System.Windows.Forms.Form
    ''' <summary>
    ''' Chosen action: 0 to 6 for RadioButton0 to RadioButton6, 7 for RadioButton10, and -1 when a
    ''' file is loaded and nothing is chosen yet.
    ''' </summary>
    Public activeoption As Integer = 0
    Private stap As Integer = -1
    Public Event backfrommenu()
    Public maxfiles As Integer
    ''' <summary>
    ''' Backing field for languageactivated; once set, activatelanguage is not run again on later
    ''' activations.
    ''' </summary>
    Public langact As Boolean = False

    Public Property languageactivated() As Boolean
        Get
            Return langact
        End Get
        Set(ByVal Value As Boolean)
            langact = Value
        End Set
    End Property
#End Region
#Region "menuitems"
    ''' <summary>
    ''' The debugger steps over this handler instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        ' The about box is shown modally with this form as owner and disposed afterwards, because
        ' a form shown with ShowDialog is not disposed when it closes.
        Dim abo As New FrmAbout
        abo.ShowDialog(Me)
        abo.Dispose()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        ' Exit from the menu takes the same path as Button2, so bounds are stored before stopprog
        ' runs.
        Button2_Click(sender, e)

    End Sub
    Private Sub mnuContentsHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

#End Region
#Region " Help Handlers"

    ' This handles displaying help in the index.
    Private Sub mnuIndexHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuIndexHelp.Click
        Help.ShowHelpIndex(Me, HelpProvider1.HelpNamespace)
    End Sub

    ' Handles displaying help in the search window
    Private Sub mnuSearchHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSearchHelp.Click
        ' The Find navigator with an empty keyword opens the help search page.
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub

#End Region
#Region "subs"
    ''' <summary>
    ''' Copies the current bounds into locationnow and sizenow, which setsize reads back on the next
    ''' activation; every button handler calls this first.
    ''' </summary>
    Private Sub aftresize()
        locationnow.X = Me.Location.X
        locationnow.Y = Me.Location.Y
        sizenow.Height = Me.Size.Height
        sizenow.Width = Me.Size.Width
    End Sub
    ''' <summary>
    ''' On activation the form is put back at the bounds that aftresize stored.
    ''' </summary>
    Private Sub setsize(ByVal sennder As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Location = locationnow

        Me.SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' This runs on every Activated and GotFocus event, not once, so the whole reset below repeats
    ''' each time the form comes back to the front.
    ''' </summary>
    Private Sub screen_menu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.GotFocus
        Try
            Dim contr As Windows.Forms.Control

            ' Only direct children are in Me.Controls, so controls nested in group boxes do not
            ' get the form's help keyword here.
            For Each contr In Me.Controls
                Me.HelpProvider1.SetShowHelp(contr, True)
                Me.HelpProvider1.SetHelpKeyword(contr, Me.HelpProvider1.GetHelpKeyword(Me))
                Me.HelpProvider1.SetHelpNavigator(contr, HelpNavigator.Topic)
            Next

            ' Runs once, and only after pastinit is set; the title is rebuilt from the language
            ' file's _Menuscherm entry.
            If Not languageactivated And pastinit Then
                languageactivated = True
                activatelanguage(Me, taalnaam)
                Me.Text = "GEDCOMpare 7.6" + ":  " + taalfile.getvalue("_Menuscherm", Nothing)
                Me.Refresh()
            End If
            Me.procopt_enrich.Enabled = False
            Me.procopt_enrich.Checked = False
            Me.procopt_privfilter.Enabled = False
            Me.procopt_privfilter.Checked = False
            ' A new menu's box is unchecked already, so the line above raises no CheckedChanged.
            menuopt_procopt_privfilter = False
            ' When persons are loaded but no file name is in memory, the name is read back from
            ' the ini key filename1; if the read fails it is ignored and filename stays Nothing.
            If gsets.dc(1).filename Is Nothing And gsets.dc(1).numpersons > 0 Then

                Try
                    gsets.dc(1).filename = gedini.getvalue("filename1", fnameini)
                Catch
                End Try

            End If
            ' With no file, only action 0 can be picked; with a file, action 0 is locked and the
            ' others are opened.
            If gsets.dc(1).filename Is Nothing Then
                Me.RadioButton0.Enabled = True
                Me.RadioButton1.Enabled = False
                Me.RadioButton2.Enabled = False
                Me.RadioButton3.Enabled = False
                Me.RadioButton4.Enabled = False
                Me.RadioButton5.Enabled = False
                Me.RadioButton6.Enabled = False
                Me.RadioButton10.Enabled = False
            Else
                Me.RadioButton0.Enabled = False
                Me.RadioButton1.Enabled = True
                Me.RadioButton2.Enabled = True
                Me.RadioButton3.Enabled = True
                Me.RadioButton4.Enabled = True
                Me.RadioButton5.Enabled = True
                Me.RadioButton6.Enabled = True
                Me.RadioButton10.Enabled = True
            End If

            defaultlogscreen = Me
            Me.Refresh()
            Me.Focus()

            logsconsolelog("", -1, Nothing, True, False)
            Me.GroupBox2.Visible = False
            ' Each actual change raises RadioButton0_CheckedChanged; with every button unchecked,
            ' that handler keeps the previous activeoption.
            Me.RadioButton0.Checked = False
            Me.RadioButton1.Checked = False
            Me.RadioButton2.Checked = False
            Me.RadioButton3.Checked = False
            Me.RadioButton4.Checked = False
            Me.RadioButton5.Checked = False
            Me.RadioButton6.Checked = False
            Me.RadioButton10.Checked = False
            Me.eliminate.Checked = False
            ' RadioButton8 has no handler in this form, so checking it sets no action.
            Me.RadioButton8.Checked = True
            If gsets.dc(1).filename Is Nothing Then
                activeoption = 0
                ' Checking RadioButton0 raises the option handler, which enables enrich;
                ' privfilter is left as it was, because the no-file Select there has no case for
                ' 0.
                Me.RadioButton0.Checked = True
            Else
                activeoption = -1
                ' Every action button is now unchecked, so Button1 does nothing until the user
                ' picks one.
                Me.RadioButton6.Checked = False
            End If
            logsconsolelog("", -1, Nothing, True, False)

        Catch exc As Exception
            Dim innertext As String = ""
            If Not exc.InnerException Is Nothing Then innertext = exc.InnerException.ToString
            MsgBox(innertext + vbCrLf + exc.Message)
        End Try
        ' Both options end disabled even after an exception, but for the preselected option 0 the
        ' enrich box stays usable; the option handler enables them again when an action is chosen.
        Me.procopt_enrich.Enabled = (activeoption = 0)
        Me.procopt_privfilter.Enabled = False

    End Sub

    ''' <summary>
    ''' Handles all eight action buttons, both on check and on uncheck; since it reads every button,
    ''' the sender does not matter.
    ''' </summary>
    Private Sub RadioButton0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton0.CheckedChanged, RadioButton1.CheckedChanged, RadioButton5.CheckedChanged, RadioButton4.CheckedChanged, RadioButton3.CheckedChanged, RadioButton2.CheckedChanged, RadioButton6.CheckedChanged, RadioButton10.CheckedChanged

        If Me.RadioButton0.Checked Then activeoption = 0
        If Me.RadioButton1.Checked Then activeoption = 1
        If Me.RadioButton2.Checked Then activeoption = 2
        If Me.RadioButton3.Checked Then activeoption = 3
        If Me.RadioButton4.Checked Then activeoption = 4
        If Me.RadioButton5.Checked Then activeoption = 5
        If Me.RadioButton6.Checked Then activeoption = 6
        ' RadioButton10 maps to 7, not 10, so the Select cases below use 7 for it.
        If Me.RadioButton10.Checked Then activeoption = 7

        ' Example: with no file and RadioButton10 checked, activeoption becomes 7, and both enrich
        ' and privfilter become enabled and unchecked; for 0 or 1 no case matches and privfilter
        ' keeps its state.
        If gsets.dc(1).filename Is Nothing Then
            Me.procopt_enrich.Enabled = True
            Me.procopt_enrich.Checked = False
            Select Case activeoption
                Case 5, 6, 7 : Me.procopt_privfilter.Enabled = True
                    Me.procopt_privfilter.Checked = False
                Case 2, 3, 4 : Me.procopt_privfilter.Enabled = False
                    Me.procopt_privfilter.Checked = False
            End Select
        Else
            ' With a file, 1 disables both boxes, 5 to 7 enable only privfilter, and 0, 2, 3 and 4
            ' enable only enrich; every case unchecks both, so switching action resets the
            ' options.
            Select Case activeoption
                Case 1 : Me.procopt_enrich.Enabled = False
                    Me.procopt_enrich.Checked = False
                    Me.procopt_privfilter.Enabled = False
                    Me.procopt_privfilter.Checked = False
                Case 5, 6, 7 : Me.procopt_enrich.Enabled = False
                    Me.procopt_enrich.Checked = False
                    Me.procopt_privfilter.Enabled = True
                    Me.procopt_privfilter.Checked = False
                Case 0, 2, 3, 4 : Me.procopt_enrich.Enabled = True
                    Me.procopt_enrich.Checked = False
                    Me.procopt_privfilter.Enabled = False
                    Me.procopt_privfilter.Checked = False
            End Select
        End If


        ' GroupBox2 is shown for action 1 only.
        If RadioButton1.Checked Then
            Me.GroupBox2.Visible = True
        Else
            Me.GroupBox2.Visible = False
        End If

    End Sub

    Private Sub RadioButton7_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged
        ' The event also fires when the button is unchecked; returning then keeps the log from
        ' being started twice per click.
        If Not RadioButton7.Checked Then
            Return
        End If
        Dim logstart As System.Diagnostics.Process = New System.Diagnostics.Process
        logstart.StartInfo.FileName = filenamelog
        logstart.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
        ' Without a program for .htm files the start fails; the menu stays open.
        Try
            logstart.Start()
        Catch ex As Exception
            MsgBox(filenamelog & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub RadioButton9_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton9.CheckedChanged
        If Not RadioButton9.Checked Then
            Return
        End If
        Dim logstart As System.Diagnostics.Process = New System.Diagnostics.Process
        ' Same as RadioButton7, but for the report file.
        logstart.StartInfo.FileName = filenamerep
        logstart.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
        Try
            logstart.Start()
        Catch ex As Exception
            MsgBox(filenamerep & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        aftresize()

        ' The form closes only when one of the eight action buttons is checked; otherwise the
        ' press only stores bounds.
        If Me.RadioButton0.Checked Or Me.RadioButton1.Checked Or Me.RadioButton2.Checked Or Me.RadioButton3.Checked Or Me.RadioButton4.Checked Or Me.RadioButton5.Checked Or Me.RadioButton6.Checked _
        Or Me.RadioButton10.Checked Then
            Me.Cursor = Cursors.WaitCursor
            Me.StatusBar1.Text = ""
            Me.Close()
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        aftresize()
        ' Bounds are stored first, then control goes to stopprog with False.
        stopprog(False)
    End Sub

    Private Sub procopt_privfilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles procopt_privfilter.CheckedChanged
        ' Every activation unchecks the box and sets this flag back to False.
        menuopt_procopt_privfilter = Me.procopt_privfilter.Checked
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.aftresize()
        ' With no persons loaded, the button does nothing beyond storing bounds.
        If gsets.dc(1).numpersons > 0 Then

            ' Yes shows screen_gedcom_out modally through the shared ged_out, which is cleared
            ' afterwards; either answer then closes the menu.
            If MsgBox("Wilt u de huidige situatie nog veiligstellen?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ged_out = New screen_gedcom_out
                ged_out.ShowDialog()
                ged_out = Nothing


            End If
            Me.Close()


        End If

    End Sub

    ''' <summary>
    ''' On entering, leaving or hovering, layout is resumed and the form repainted.
    ''' </summary>
    Private Sub screen_menu_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave, Me.Enter, Me.MouseHover, Me.MouseLeave
        Me.ResumeLayout()
        Me.Refresh()
    End Sub

#End Region
End Class
