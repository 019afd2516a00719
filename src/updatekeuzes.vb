Public Class updatekeuzes
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' If this is True when the form closes, Closing calls stopprog(False). The buttons clear it
    ''' before Close, and after Load only the Exit menu sets it back to True.
    ''' </summary>
    Dim f4closing As Boolean = True
#Region " foute menuitems weaghalen"
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuAbout.Click
        Dim f As New FrmAbout()
        f.ShowDialog(Me)
        f.Dispose()
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuExit.Click
        f4closing = True
        Me.Close()
    End Sub
    Private Sub mnuContentsHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContentsHelp.Click
        Help.ShowHelp(Me, Me.HelpProvider1.HelpNamespace)
    End Sub
    Private Sub mnuIndexHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuIndexHelp.Click
        Help.ShowHelpIndex(Me, Me.HelpProvider1.HelpNamespace)
    End Sub
    Private Sub mnuSearchHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSearchHelp.Click
        Help.ShowHelp(Me, Me.HelpProvider1.HelpNamespace, HelpNavigator.Find, "")
    End Sub

#End Region
    Private Sub aftresize()
        locationnow.X = Me.Location.X
        locationnow.Y = Me.Location.Y
        sizenow.Height = Me.Size.Height
        sizenow.Width = Me.Size.Width

    End Sub
    ''' <summary>
    ''' Reapplies the bounds last stored by aftresize whenever the form is activated.
    ''' </summary>
    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.GotFocus, MyBase.GotFocus
        Me.SetBounds(locationnow.X, locationnow.Y, sizenow.Width, sizenow.Height)
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' This runs once, as the form is shown, so the table is read from filenamekeuzes then and
    ''' edits in the grid stay when the form is activated again.
    ''' </summary>
    Private Sub updatekeuzes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        f4closing = False
        defaultlogscreen = Me
        For Each Cntrl As Control In Me.Controls
            HelpProvider1.SetShowHelp(Cntrl, True)
            HelpProvider1.SetHelpKeyword(Cntrl, HelpProvider1.GetHelpKeyword(Me))
            HelpProvider1.SetHelpNavigator(Cntrl, HelpNavigator.KeywordIndex)
        Next
        Try
            ' ReadXml adds rows to those already present, so the table is emptied first to avoid
            ' duplicate rows. The rows read are accepted, so RejectChanges goes back to them.
            Dataset21.handmatige_keuzes.Rows.Clear()
            Dataset21.ReadXml(filenamekeuzes, XmlReadMode.Auto)
            Dataset21.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        C1FlexGrid1.AutoSizeCols()
        C1FlexGrid1.AutoSizeRows()
        C1FlexGrid1.Refresh()
        ' Replaces the designer help path with the file in inidir.
        HelpProvider1.HelpNamespace = inidir & "\gedcompare7.chm"
        HelpProvider1.SetShowHelp(Me, False)

    End Sub

#Region " buttons "
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        aftresize()
        ' Commits the grid edits so deleted rows are dropped before the file is written.
        Dataset21.AcceptChanges()
        Dataset21.WriteXml(filenamekeuzes, XmlWriteMode.IgnoreSchema)
        ' The read that follows takes the choices from dups2, so it gets them as saved here.
        dups2.Dataset21.handmatige_keuzes.Rows.Clear()
        dups2.Dataset21.ReadXml(filenamekeuzes, XmlReadMode.IgnoreSchema)
        Dim logstring As String = "Het keuzebestand dat wordt gebruikt heeft (na eventuele wijzigingewn door de gebruiker) de volgende inhoud: <br>"
        logstring += "<table><tr><th>GEDCOM tag</th><th>waarde 1</th><th>waarde 2</th><th>eigen invoer</th><th>optie 1</th><th>optie 2</th><th>optie 3</th><th>gebruik bij merge</th><th>gebruik bij inlezen</th></tr>"
        ' One HTML table row per choice. A null cell is written as empty text.
        For rownum As Integer = 1 To Dataset21.handmatige_keuzes.Rows.Count
            logstring += "<tr>"
            Dim dr As DataRow = Dataset21.handmatige_keuzes.Rows(rownum - 1)
            For columnnum As Integer = 1 To dr.ItemArray.Length
                logstring = logstring & "<td>" & dr.ItemArray(columnnum - 1).ToString & "</td>"
            Next
            logstring += "</tr>"
        Next
        logstring += "</table>"
        logsconsolelog(logstring, fnumlog, Nothing, False, False)
        f4closing = False
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dataset21.RejectChanges()
        f4closing = False
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        aftresize()
        logsconsolelog("Het keuzebestand is door de gebruiker uitgeschakeld", 0, Nothing, True, False)
        Dataset21.RejectChanges()
        filenamekeuzes = ""
        f4closing = False
        Me.Close()
    End Sub
#End Region

    Private Sub updatekeuzes_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' tagmetrules holds each tag once between underscores; for example, NAME and BIRT give
        ' "_NAME__BIRT_". InStr returns 0 for a tag not yet listed. This runs on every close,
        ' whichever button was used. Select() leaves out the rows deleted in the grid.
        For Each dr As DataRow In Dataset21.handmatige_keuzes.Select()
            If InStr(tagmetrules, "_" + dr("tag") + "_") <= 0 Then
                tagmetrules += "_" + dr("tag") + "_"
            End If
        Next
        If f4closing Then
            stopprog(False)
        End If
    End Sub
End Class
