Option Strict Off
Option Explicit On

Partial Public Class screen_dispdiv

    ''' <summary>
    ''' Only the designer controls are built here; the hosted browser is created later, on
    ''' activations that follow the first load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Stays Nothing until the first activation after Load, then is replaced by a fresh instance on
    ''' each such activation.
    ''' </summary>
    Friend WithEvents ieForHosting As AxSHDocVw.AxWebBrowser

    ''' <summary>
    ''' The about box is shown modally with this form as owner and disposed afterwards, because a
    ''' form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    <DebuggerStepThrough()> Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim frm As FrmAbout
        frm = New FrmAbout
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Close still goes through OnClosing, so this menu item closes the form only once optionset is
    ''' above 0.
    ''' </summary>
    <DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        f4closing = True
        Close()
    End Sub

    Private Sub mnuContentsHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        Help.ShowHelp(Me, Me.HelpProvider1.HelpNamespace)
    End Sub

    Private Sub mnuIndexHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuIndexHelp.Click
        Help.ShowHelpIndex(Me, Me.HelpProvider1.HelpNamespace)
    End Sub

    ''' <summary>
    ''' Opens the search page of the same help file with an empty search term.
    ''' </summary>
    Private Sub mnuSearchHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSearchHelp.Click
        Help.ShowHelp(Me, Me.HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub

    ''' <summary>
    ''' Saves the current bounds so that setsize can restore them; Button2 calls this just before
    ''' closing.
    ''' </summary>
    Private Sub aftresize()
        locationnow.X = Me.Location.X
        locationnow.Y = Me.Location.Y
        sizenow.Height = Size.Height
        sizenow.Width = Size.Width
    End Sub
    ''' <summary>
    ''' On every activation or focus the form is moved back to whatever locationnow and sizenow
    ''' hold, so moves or resizes since the last aftresize call are undone.
    ''' </summary>
    Private Sub setsize(ByVal sennder As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.GotFocus
        Me.SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Me.Refresh()
    End Sub
    Private Const modnum As Integer = 24
    Private langact As Boolean = False
    ''' <summary>
    ''' Ensures activatelanguage runs at most once for this form instance.
    ''' </summary>
    Public Property languageactivated() As Boolean
        Get
            Return langact
        End Get
        Set(ByVal Value As Boolean)
            langact = Value
        End Set
    End Property
    Protected htmlDocActiveX As mshtml.IHTMLDocument2
    Protected ieElement As mshtml.IHTMLElement
    ''' <summary>
    ''' 0 means nothing has been chosen; 1 to 6 stand for RadioButton1, 2, 3, 4, 7 and 8, in that
    ''' order.
    ''' </summary>
    Public optionset As Integer = 0
    Private reg1 As String
    Private reg2 As String
    Private reg3 As String
    ''' <summary>
    ''' Runs on Load, Activated and GotFocus. The first call only sets up help and language and sets
    ''' loaded. Every later call replaces the browser control in Panel2 and loads tempfile into it.
    ''' </summary>
    Private Sub screen_open_activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load, Me.Activated, Me.GotFocus
        Dim objc As Control
        ' loaded is False only on the first call, which is normally Load, so the browser is not
        ' built during Load.
        If loaded Then
            ' The previous browser is removed and disposed before a new one is made, so repeated
            ' activations do not pile up controls in Panel2.
            If ieForHosting IsNot Nothing Then
                Panel2.Controls.Remove(ieForHosting)
                ieForHosting.Dispose()
            End If
            ieForHosting = New AxSHDocVw.AxWebBrowser
            ' Navigate is called only after EndInit, once the ActiveX control is added, docked and
            ' initialised.
            ieForHosting.BeginInit()
            Panel2.Controls.AddRange(New Control() {ieForHosting})
            ieForHosting.Dock = DockStyle.Fill
            ieForHosting.EndInit()
            ieForHosting.Navigate("file:///" & tempfile)
        Else
            optionset = 0
            ' Only direct children of the form get the form's help keyword; controls nested inside
            ' panels are not reached by this loop.
            For Each objc In Me.Controls
                HelpProvider1.SetShowHelp(objc, True)
                HelpProvider1.SetHelpKeyword(objc, Me.HelpProvider1.GetHelpKeyword(Me))
                HelpProvider1.SetHelpNavigator(objc, HelpNavigator.KeywordIndex)
            Next
            ' inladen van taal
            If Me.languageactivated = False And pastinit = True Then
                Me.languageactivated = True

                Call activatelanguage(Me, taalnaam)
            End If
            loaded = True
        End If

        f4closing = True
        Me.Enabled = False
        ' Later checks win. For example, if RadioButton2 and RadioButton7 were both checked in
        ' different containers, optionset would end as 5.
        If Me.RadioButton1.Checked = True Then optionset = 1
        If Me.RadioButton2.Checked = True Then optionset = 2
        If Me.RadioButton3.Checked = True Then optionset = 3
        If Me.RadioButton4.Checked = True Then optionset = 4
        If Me.RadioButton7.Checked = True Then optionset = 5
        If Me.RadioButton8.Checked = True Then optionset = 6
        ' Buttons with a trimmed caption of two characters or fewer are hidden. For example, " ab
        ' " trims to length 2 and is hidden.
        If Me.RadioButton1.Text.Trim.Length <= 2 Then Me.RadioButton1.Visible = False
        If Me.RadioButton2.Text.Trim.Length <= 2 Then Me.RadioButton2.Visible = False
        If Me.RadioButton3.Text.Trim.Length <= 2 Then Me.RadioButton3.Visible = False
        If Me.RadioButton4.Text.Trim.Length <= 2 Then Me.RadioButton4.Visible = False
        If Me.RadioButton7.Text.Trim.Length <= 2 Then Me.RadioButton7.Visible = False
        If Me.RadioButton8.Text.Trim.Length <= 2 Then Me.RadioButton8.Visible = False

        Me.Enabled = True
        logsconsolelog("", -1, Nothing, True, False)
        Me.Refresh()
        Me.Text = "GEDCOMpare 7.6:  " & taalfile.getvalue("_Mogelijkedubbelen", Nothing)

        ' Button3 is hidden when any method name on the current call stack contains PERSLIST or
        ' FAMSLIST, compared without regard to case.
        If InStr(Environment.StackTrace.ToUpper, "PERSLIST") > 0 Or InStr(Environment.StackTrace.ToUpper, "FAMSLIST") > 0 Then
            Me.Button3.Visible = False
        Else
            Me.Button3.Visible = True
        End If
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call aftresize()

        Me.Cursor = Cursors.WaitCursor
        Me.StatusBar1.Text = ""
        Dim langwis As Integer = 0
        '   item of personen vermelden
        If Me.optionset <> 0 Then
            screenres = 1
            f4closing = False
            defaultlogscreen = Nothing
            logsconsolelog("", 0, Nothing, True, False)
            logsstatusbarupd("", "", "")
            Me.Close()
        Else
            MsgBox("U dient aan te geven wat er met de gegeven op het scherm moet gebeuren")
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the button being unchecked and the one being checked, so all
    ''' are re-read. If none is checked, optionset keeps its previous value.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton8.CheckedChanged, RadioButton7.CheckedChanged
        If RadioButton1.Checked = True Then optionset = 1
        If RadioButton2.Checked = True Then optionset = 2
        If RadioButton3.Checked = True Then optionset = 3
        If RadioButton4.Checked = True Then optionset = 4
        If RadioButton7.Checked = True Then optionset = 5
        If RadioButton8.Checked = True Then optionset = 6
    End Sub

    ''' <summary>
    ''' Works like Button2 but sets stopproces instead of screenres, and does not save bounds first.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If Me.optionset <> 0 Then
            stopproces = True
            Me.Cursor = Cursors.WaitCursor
            Me.StatusBar1.Text = ""
            f4closing = False
            Me.Close()
        Else
            MsgBox("U dient aan te geven wat er met de gegeven op het scherm moet gebeuren")
        End If
    End Sub
    ''' <summary>
    ''' Any close, including the window's close box, is cancelled while optionset is 0 or below.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If optionset <= 0 Then
            e.Cancel = True
        End If
    End Sub
    Private f4closing As Boolean = True
    ''' <summary>
    ''' Set to True at the end of the first screen_open_activated call and never cleared.
    ''' </summary>
    Private loaded As Boolean = False
End Class
