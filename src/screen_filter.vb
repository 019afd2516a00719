''' <summary>
''' The privacy filter settings. The controls start at the *_def values; OK sets the options and
''' marks the persons and families of set 1 that the filter hides.
''' </summary>
Public Class screen_filter
    ''' <summary>
    ''' Set on the first Load that runs after pastinit, so activatelanguage runs at most once per
    ''' instance of the form.
    ''' </summary>
    Public languageactivated As Boolean = False
    ''' <summary>
    ''' While True, closing the form also calls stopprog(False); only the OK button clears it before
    ''' closing.
    ''' </summary>
    Dim f4closing As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim aboutForm As New FrmAbout
        aboutForm.ShowDialog(Me)
        aboutForm.Dispose()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExit.Click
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
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub

    ''' <summary>
    ''' Stores the form's position and size in cDeclares so the next form's Load (setsize) opens
    ''' with the same bounds.
    ''' </summary>
    Private Sub aftresize()
        cDeclares.locationnow.X = Me.Location.X
        cDeclares.locationnow.Y = Me.Location.Y
        cDeclares.sizenow.Height = Me.Size.Height
        cDeclares.sizenow.Width = Me.Size.Width
    End Sub

    ''' <summary>
    ''' Takes the bounds that aftresize last stored in cDeclares, so all forms open where the
    ''' previous one was closed.
    ''' </summary>
    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(cDeclares.locationnow.X, cDeclares.locationnow.Y, cDeclares.sizenow.Width, cDeclares.sizenow.Height)
        ' Before pastinit the language is not applied and languageactivated stays False, so a
        ' later Load can still apply it.
        If Not languageactivated And cDeclares.pastinit Then
            languageactivated = True
            activatelanguage(Me, cDeclares.taalnaam)
        End If
        Me.Text = "GEDCOMpare 7.6:  Privacy filter"
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The bounds are saved on every close; the program stops only when the form was not closed
    ''' through OK.
    ''' </summary>
    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        aftresize()
        If f4closing Then stopprog(False)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The options go into cDeclares before the two filter calls below run on set 1.
        cDeclares.procopt_filterliving = procopt_filterliving.Checked
        cDeclares.procopt_filterundead = procopt_filterundead.Checked
        cDeclares.procopt_filterborn = procopt_filterborn.Checked
        cDeclares.procopt_filterdead = procopt_filterdead.Checked
        cDeclares.procopt_filtermarrdate = procopt_filtermarrdate.Checked
        cDeclares.procopt_filterlastname = procopt_filterlastname.Checked
        cDeclares.lastnamefilter = lastnamefilter.Lines
        cDeclares.procopt_yearsbeforeassumeddead = procopt_yearsbeforeassumeddead.Value
        cDeclares.procopt_yearsafterbirthunseen = procopt_yearsafterbirthunseen.Value
        cDeclares.procopt_yearsafterdeadunseen = procopt_yearsafterdeadunseen.Value
        cDeclares.procopt_yearsaftermarrunseen = procopt_yearsaftermarrunseen.Value
        ' The combo index is stored one-based, e.g. the first entry (index 0) gives level 1; with
        ' nothing selected (index -1) it stores 0.
        cDeclares.filterlevel = filterlevel.SelectedIndex + 1
        Me.Cursor = Cursors.WaitCursor
        ' The flow writes set 1. selectfilteredindi resets every person's mark, so it runs first;
        ' selectfilteredfams then adds the families and their members.
        gsets.dc(1).selectfilteredindi()
        gsets.dc(1).selectfilteredfams()
        Me.Cursor = Cursors.Default
        ' Cleared so this Close returns to the caller instead of ending the program through
        ' form1_closing.
        f4closing = False
        Me.Close()
    End Sub
End Class
