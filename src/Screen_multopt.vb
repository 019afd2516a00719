' Lets the user pick a processing option from a list box, then either continues or ends the
' program. While the form is active it registers itself as the default log screen, sets screenres
' to 3, reapplies its saved bounds and points every control at the form's help keyword. The
' f4closing flag decides whether closing the form also calls stopprog. The Exit menu and the
' window's own close leave it True. Button2 clears it after storing the selection and setting
' screenres to 1.
Imports System.ComponentModel
Public Class Screen_multopt

#Region "Eigenschappen"
    Dim langact As Boolean = False, reg1 As String, reg2 As String, reg3 As String
    Const modnum = 25
    ''' <summary>
    ''' Starts True, so closing through the window's close box ends the program just as the Exit
    ''' menu does.
    ''' </summary>
    Dim f4closing As Boolean = True
#End Region
#Region "Props"
    Property languageactivated() As Boolean
        Get
            Return langact
        End Get
        Set(ByVal Value As Boolean)
            langact = Value
        End Set
    End Property
#End Region

#Region "Basic Functions"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim frmabout As New FrmAbout
        frmabout.ShowDialog(Me)
        frmabout.Dispose()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuExit.Click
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
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace, System.Windows.Forms.HelpNavigator.Find, "")
    End Sub

    ''' <summary>
    ''' Copies the current position and size into the shared locationnow and sizenow, which setsize
    ''' reapplies whenever the form is activated.
    ''' </summary>
    Private Sub aftresize()
        locationnow.X = Me.Location.X
        locationnow.Y = Me.Location.Y
        sizenow.Height = Me.Size.Height
        sizenow.Width = Me.Size.Width
    End Sub
    ''' <summary>
    ''' Runs on both Activated and GotFocus, so any move or resize made after the last aftresize
    ''' call is undone when the form regains focus.
    ''' </summary>
    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.GotFocus
        Me.SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Me.Refresh()
    End Sub

    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The status bar update runs on every close, before the decision whether to stop the
        ' program.
        logsstatusbarupd(reg1, reg2, reg3)
        If f4closing Then
            stopprog(False)
        End If
    End Sub
#End Region

#Region "Forgot"
    Private Sub screen_open_activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.GotFocus
        Dim ctl As Control
        defaultlogscreen = Me
        ' Stays 3 while the form is shown; Button2 changes it to 1 to report that the user
        ' continued.
        screenres = 3
        Button1.Enabled = True
        Button2.Enabled = True
        Button2.Focus()
        Me.Text = "GEDCOMpare 7.6:  " & taalfile.getvalue("_Keuzescherm", Nothing)
        For Each ctl In Me.Controls
            HelpProvider1.SetShowHelp(ctl, True)
            HelpProvider1.SetHelpKeyword(ctl, HelpProvider1.GetHelpKeyword(Me))
            HelpProvider1.SetHelpNavigator(ctl, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Next ctl

    End Sub
#End Region

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' SelectedIndex is -1 when no list entry is selected, and that value is stored unchanged.
        conv_procopt = ListBox1.SelectedIndex

        screenres = 1
        f4closing = False
        Me.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Cleared first so that, if the form closes as a result, the Closing handler does not call
        ' stopprog a second time.
        f4closing = False
        stopprog(False)
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' A second handler on Button2.Click saves the form's bounds, shows the wait cursor and clears
    ''' the status bar.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call aftresize()
        Cursor = Cursors.WaitCursor
        StatusBar1.Text = ""
    End Sub

End Class
