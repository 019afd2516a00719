''' <summary>
''' The family list of gsets.dc(dsn): search by a partner's name and delete.
''' </summary>
Public Class screen_famslist
    Public dsn As Integer = 1
    Public sortCondition As String = ""
    Public languageactivated As Boolean = False
    Dim table As DataTable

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
        stopprog(False)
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

    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(cDeclares.locationnow.X, cDeclares.locationnow.Y, cDeclares.sizenow.Width, cDeclares.sizenow.Height)
        If Not languageactivated And cDeclares.pastinit Then
            languageactivated = True
            activatelanguage(Me, cDeclares.taalnaam)
        End If
        Me.Text = "GEDCOMpare 7.6:  Relaties"
        filltable()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' One row per family; nr is the family's index in fams() and stays hidden.
    ''' </summary>
    Private Sub filltable()
        Dim i As Integer
        table = New DataTable("relaties")
        table.Columns.Add("nr", GetType(Integer))
        table.Columns.Add("id")
        table.Columns.Add("man")
        table.Columns.Add("vrouw")
        table.Columns.Add("huwelijk", GetType(listdate))
        table.Columns.Add("plaats")
        table.Columns.Add("kinderen", GetType(Integer))
        For i = 1 To gsets.dc(dsn).numrelations
            With gsets.dc(dsn).fams(i)
                table.Rows.Add(i, .id, persname(.husbid), persname(.wifeid), New listdate(.startdate), .startplac, .chilcnt)
            End With
        Next
        table.DefaultView.Sort = sortCondition
        DataGridView1.DataSource = table.DefaultView
        DataGridView1.ReadOnly = True
        DataGridView1.Columns("nr").Visible = False
        DataGridView1.AutoResizeColumns()
        Label2.Text = "Sortering: " & sortCondition
    End Sub

    Private Function persname(ByVal id As String) As String
        Dim n As Integer = gsets.dc(dsn).decodepersnum(id, False)
        If n > 0 Then Return unslash(gsets.dc(dsn).pers(n).name)
        Return id
    End Function

    Private Sub DataGridView1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Sorted
        sortCondition = table.DefaultView.Sort
        Label2.Text = "Sortering: " & sortCondition
    End Sub

    ''' <summary>
    ''' Finds the persons by name as the person list does, then selects their families.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim equals(14) As Boolean
        Dim results() As String = Nothing
        Dim relations() As String
        Dim row As DataGridViewRow
        Dim i As Integer
        Dim found As Boolean = False
        equals(1) = True
        gsets.dc(dsn).getpersonseqfromsearch(calcwimdex(TextBox1.Text) & calcwimdex(TextBox2.Text), equals, results, Nothing)
        For i = 1 To results.GetUpperBound(0)
            relations = gsets.dc(dsn).getrelationsfromsearch(results(i))
            ' The search list still holds persons deleted in the person list; they have no families.
            If relations Is Nothing Then Continue For
            For Each row In DataGridView1.Rows
                If Array.IndexOf(relations, row.Cells("id").Value) > 0 Then
                    If Not found Then DataGridView1.CurrentCell = row.Cells("man")
                    row.Selected = True
                    found = True
                End If
            Next
        Next
        If Not found Then MsgBox("Geen relatie gevonden")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim nr As Integer = DataGridView1.CurrentRow.Cells("nr").Value
        If MsgBox("Relatie " & gsets.dc(dsn).fams(nr).id & " verwijderen?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        ' The members' FAMS and FAMC lines that point to the family go with it.
        dropfamrels(dsn, nr)
        gsets.dc(dsn).removefamsrec(nr)
        ' The removal moves the later families, so the index decodefamsnum keeps is rebuilt.
        gsets.dc(dsn).famsids = Nothing
        filltable()
    End Sub
End Class
