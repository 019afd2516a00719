''' <summary>
''' The person list of gsets.dc(dsn): search, details, delete, the family list, and the marks
''' (pers().filtered) that option 7 keeps and that the privacy filter hides.
''' </summary>
Public Class screen_perslist
    Public dsn As Integer = 1
    Public sortCondition As String = ""
    Public languageactivated As Boolean = False
    Dim f4closing As Boolean = True
    Dim marking As Boolean = False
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

    Private Sub aftresize()
        cDeclares.locationnow.X = Me.Location.X
        cDeclares.locationnow.Y = Me.Location.Y
        cDeclares.sizenow.Height = Me.Size.Height
        cDeclares.sizenow.Width = Me.Size.Width
    End Sub

    Private Sub setsize(ByVal sennder As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(cDeclares.locationnow.X, cDeclares.locationnow.Y, cDeclares.sizenow.Width, cDeclares.sizenow.Height)
        If Not languageactivated And cDeclares.pastinit Then
            languageactivated = True
            activatelanguage(Me, cDeclares.taalnaam)
        End If
        Me.Text = "GEDCOMpare 7.6:  Personen"
        ' Option 7 marks the persons that go into the new file; options 5 and 6 show the persons
        ' the privacy filter marked.
        Select Case menu1.activeoption
            Case 7
                marking = True
                Label1.Text = "Markeer de personen voor het nieuwe bestand"
                Button5.Visible = True : CheckBox1.Visible = True : CheckBox2.Visible = True
            Case 5, 6
                marking = True
                Label1.Text = "Gemarkeerde personen worden gefilterd"
                Button6.Visible = True
        End Select
        filltable()
        Me.Refresh()
    End Sub

    Private Sub form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        aftresize()
        If f4closing Then stopprog(False)
    End Sub

    ''' <summary>
    ''' One row per person; nr is the person's index in pers() and stays hidden.
    ''' </summary>
    Private Sub filltable()
        Dim i As Integer
        Dim c As DataColumn
        table = New DataTable("personen")
        table.Columns.Add("nr", GetType(Integer))
        table.Columns.Add("id")
        table.Columns.Add("naam")
        table.Columns.Add("geslacht")
        table.Columns.Add("geboren", GetType(listdate))
        table.Columns.Add("geboorteplaats")
        table.Columns.Add("gedoopt", GetType(listdate))
        table.Columns.Add("doopplaats")
        table.Columns.Add("overleden", GetType(listdate))
        table.Columns.Add("overlijdensplaats")
        table.Columns.Add("gemarkeerd", GetType(Boolean))
        For i = 1 To gsets.dc(dsn).numpersons
            With gsets.dc(dsn).pers(i)
                table.Rows.Add(i, .id, unslash(.name), .sex, New listdate(.birtdate), .birtplac, New listdate(.chrdate), .chrplac, New listdate(.deatdate), .deatplac, .filtered)
            End With
        Next
        For Each c In table.Columns
            c.ReadOnly = c.ColumnName <> "gemarkeerd"
        Next
        AddHandler table.ColumnChanged, AddressOf table_ColumnChanged
        table.DefaultView.Sort = sortCondition
        DataGridView1.DataSource = table.DefaultView
        DataGridView1.Columns("nr").Visible = False
        DataGridView1.Columns("gemarkeerd").Visible = marking
        DataGridView1.AutoResizeColumns()
        Label2.Text = "Sortering: " & sortCondition
    End Sub

    ''' <summary>
    ''' Puts the marks of pers() back into the list after a routine changed them.
    ''' </summary>
    Private Sub showmarks()
        Dim row As DataRow
        For Each row In table.Rows
            row("gemarkeerd") = gsets.dc(dsn).pers(row("nr")).filtered
        Next
    End Sub

    Private Function currentpers() As Integer
        Return DataGridView1.CurrentRow.Cells("nr").Value
    End Function

    Private Sub table_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        If e.Column.ColumnName = "gemarkeerd" Then gsets.dc(dsn).pers(e.Row("nr")).filtered = e.Row("gemarkeerd")
    End Sub

    ' A check box cell passes its value on only when the edit is committed.
    Private Sub DataGridView1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.CurrentCellDirtyStateChanged
        If DataGridView1.IsCurrentCellDirty Then DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub DataGridView1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Sorted
        sortCondition = table.DefaultView.Sort
        Label2.Text = "Sortering: " & sortCondition
    End Sub

    ''' <summary>
    ''' The search key is built as persbuildsearchsl builds it for equals(1): the name index of the
    ''' first names followed by that of the last name.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim equals(14) As Boolean
        Dim results() As String = Nothing
        Dim row As DataGridViewRow
        Dim found As Boolean = False
        equals(1) = True
        gsets.dc(dsn).getpersonseqfromsearch(calcwimdex(TextBox1.Text) & calcwimdex(TextBox2.Text), equals, results, Nothing)
        For Each row In DataGridView1.Rows
            If Array.IndexOf(results, row.Cells("id").Value) > 0 Then
                If Not found Then DataGridView1.CurrentCell = row.Cells("naam")
                row.Selected = True
                found = True
            End If
        Next
        If Not found Then MsgBox("Geen persoon gevonden")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        details = New screen_details
        details.dsn = dsn
        details.persnum = currentpers()
        details.ShowDialog(Me)
        details = Nothing
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim nr As Integer = currentpers()
        If MsgBox(unslash(gsets.dc(dsn).pers(nr).name) & " verwijderen?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        ' The families' HUSB, WIFE and CHIL lines that point to the person go with it.
        droppersonrels(dsn, nr)
        gsets.dc(dsn).removepersrec(nr)
        ' The removal moves the later persons, so the index decodepersnum keeps is rebuilt.
        gsets.dc(dsn).persids = Nothing
        filltable()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        famslist = New screen_famslist
        famslist.dsn = dsn
        famslist.ShowDialog(Me)
        famslist = Nothing
    End Sub

    ''' <summary>
    ''' Option 7: marks the chosen person with parents, children and partners, and with the boxes
    ''' also all ancestors or descendants.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        gsets.dc(dsn).pers(currentpers()).addtosplit(CheckBox1.Checked, CheckBox2.Checked, dsn)
        showmarks()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        gsets.dc(dsn).invertfilteredindi()
        showmarks()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        f4closing = False
        Me.Close()
    End Sub
End Class

''' <summary>
''' A date column of the person and family lists: it shows the date as written and sorts by the
''' date calcdate reads from it.
''' </summary>
Public Class listdate
    Implements IComparable
    Private ReadOnly text As String

    Public Sub New(ByVal datetext As String)
        text = datetext
    End Sub

    Public Function CompareTo(ByVal other As Object) As Integer Implements IComparable.CompareTo
        Return calcdate(text).CompareTo(calcdate(CType(other, listdate).text))
    End Function

    Public Overrides Function ToString() As String
        Return text
    End Function
End Class
