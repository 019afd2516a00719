' Collects a text in the Output box that must be wrapped in double quotes, and validates it before
' the form closes. Each time the form is activated or gets focus, it restores its saved bounds,
' applies its help keyword to every control, makes itself the default log screen and clears the
' message log. The f4closing flag decides whether closing the form also calls stopprog. Button2
' closes the form with valid text without stopping, while Button1 and the other close paths call
' stopprog.
Imports System.ComponentModel

Public Class screen_vertaal
    Inherits System.Windows.Forms.Form
    Public languageactivated As Boolean = False
    Private Const modnum As Int32 = 19
    ''' <summary>
    ''' True means a close should also call stopprog; each button sets it to False before closing or
    ''' stopping.
    ''' </summary>
    Private f4closing As Boolean = True
#Region "Windows Form Designer generated code"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim F As New FrmAbout()
        F.ShowDialog(Me)
        F.Dispose()
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        f4closing = True

        Me.Close()
    End Sub
    Private Sub mnuContentsHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuIndexHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuIndexHelp.Click
        Help.ShowHelpIndex(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuSearchHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSearchHelp.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub
#End Region
    ''' <summary>
    ''' Saves the current bounds into the shared locationnow and sizenow, which setsize reapplies on
    ''' the next activation.
    ''' </summary>
    Private Sub aftresize()
        locationnow.X = Me.Location.X
        locationnow.Y = Me.Location.Y
        sizenow.Height = Me.Size.Height
        sizenow.Width = Me.Size.Width
    End Sub
    ''' <summary>
    ''' Reapplies the bounds last saved by aftresize whenever the form is activated or focused.
    ''' </summary>
    Private Sub setsize(ByVal sennder As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus
        SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Refresh()
    End Sub

    Private Sub form1_load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = "GEDCOMpare 7.6" & ":  " & taalfile.getvalue("_Vertalen", Nothing)
    End Sub

    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If f4closing Then stopprog(True)
    End Sub

    Private Sub screen_open_activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus
        Dim ct As Control
        For Each ct In Me.Controls
            HelpProvider1.SetShowHelp(ct, True)
            HelpProvider1.SetHelpKeyword(ct, HelpProvider1.GetHelpKeyword(Me))
            HelpProvider1.SetHelpNavigator(ct, HelpNavigator.KeywordIndex)
        Next ct

        defaultlogscreen = Me
        meslog.Visible = True
        meslog.Text = ""
        Button2.Enabled = True
        logsconsolelog("", -1, Nothing, True, False)
        Output.Focus()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        aftresize()
        ' Needs a quote at both ends and at least 3 characters, so "ab" wrapped in quotes passes,
        ' while a pair of bare quotes (length 2) or unquoted abc logs the _Betweenquotes message
        ' and keeps the form open.
        If Strings.Right(Output.Text, 1) <> """" Or Strings.Left(Output.Text, 1) <> """" Or Len(Output.Text) < 3 Then
            logsconsolelog(taalfile.getvalue("_Betweenquotes", Nothing), fnumlog, Nothing, True, False)
            Exit Sub
        Else
            ' Clearing the flag lets this close skip stopprog.
            f4closing = False
            Me.Close()
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        f4closing = False
        stopprog(False)
    End Sub

    ''' <summary>
    ''' Calls stopprog(False) only for closes not started by either button, such as the Exit menu or
    ''' the window's close box.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        If f4closing Then stopprog(False)
    End Sub

End Class
