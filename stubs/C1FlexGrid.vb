' Stand-in for the outside grid control C1.Win.C1FlexGrid.C1FlexGrid (used by updatekeuzes).
' It is not that control: a DataGridView that shows and edits its DataSource/DataMember table,
' with only the members this program calls.
Namespace Global.C1.Win.C1FlexGrid

    Public Enum AllowDraggingEnum
        Both
    End Enum

    Public Enum AllowFreezingEnum
        Both
    End Enum

    Public Enum AllowResizingEnum
        Both
    End Enum

    Public Enum AllowSortingEnum
        MultiColumn
    End Enum

    Public Enum AutoSearchEnum
        FromTop
    End Enum

    ''' <summary>
    ''' The cell styles, kept as the definition string they are built from.
    ''' </summary>
    Public Class CellStyleCollection
        Public ReadOnly Definition As String

        Public Sub New(ByVal styledef As String)
            Definition = styledef
        End Sub
    End Class

    Public Class C1FlexGrid
        Inherits System.Windows.Forms.DataGridView

        Public Property AllowDragging As AllowDraggingEnum
        Public Property AllowFreezing As AllowFreezingEnum
        Public Property AllowResizing As AllowResizingEnum
        Public Property AllowSorting As AllowSortingEnum
        Public Property AutoSearch As AutoSearchEnum
        Public Property AutoSearchDelay As Integer
        Public Property ColumnInfo As String
        Public Property ExtendLastCol As Boolean
        Public Property Styles As CellStyleCollection

        Public Property AllowAddNew() As Boolean
            Get
                Return AllowUserToAddRows
            End Get
            Set(ByVal Value As Boolean)
                AllowUserToAddRows = Value
            End Set
        End Property

        Public Property AllowDelete() As Boolean
            Get
                Return AllowUserToDeleteRows
            End Get
            Set(ByVal Value As Boolean)
                AllowUserToDeleteRows = Value
            End Set
        End Property

        Private ReadOnly rowsinfo As New RowCollection(Me)

        Public Shadows ReadOnly Property Rows() As RowCollection
            Get
                Return rowsinfo
            End Get
        End Property

        ''' <summary>
        ''' Rows.Count reads the rows of the grid. The bound table decides the rows, so a count
        ''' that is set is not used.
        ''' </summary>
        Public Class RowCollection
            Private ReadOnly grid As C1FlexGrid

            Public Sub New(ByVal owner As C1FlexGrid)
                grid = owner
            End Sub

            Public Property Count() As Integer
                Get
                    Return grid.RowCount
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property
        End Class

        Public Sub AutoSizeCols()
            showtablerows()
            AutoResizeColumns()
        End Sub

        Public Sub AutoSizeRows()
            AutoResizeRows()
        End Sub

        Public Overrides Sub Refresh()
            showtablerows()
            MyBase.Refresh()
        End Sub

        ''' <summary>
        ''' Under Mono the DataGridView takes a row that the code adds to the bound table while the
        ''' new-row line shows for that new-row line, so one row is missing; switching the new-row
        ''' line off and on again shows the rows of the table. The caller calls AutoSizeCols and
        ''' Refresh after it has filled the table.
        ''' </summary>
        Private Sub showtablerows()
            If AllowUserToAddRows Then
                AllowUserToAddRows = False
                AllowUserToAddRows = True
            End If
        End Sub

        ''' <summary>
        ''' When the user leaves the grid (for example for a button that saves the table), the edit of
        ''' the current row is ended, so the typed values are in the table. OnUserAddedRow adds a row
        ''' to the table whenever the user enters the new-row line, also when nothing is typed in it;
        ''' such empty rows are dropped here.
        ''' </summary>
        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            EndEdit()
            BindingContext(DataSource, DataMember).EndCurrentEdit()
            dropemptyrows()
            MyBase.OnLeave(e)
        End Sub

        ''' <summary>
        ''' The program saves the bound table (AcceptChanges, WriteXml) without leaving the grid, for
        ''' example after Escape in the new-row line; an all-empty row is dropped when it is
        ''' committed, so it is not saved.
        ''' </summary>
        Protected Overrides Sub OnDataSourceChanged(ByVal e As System.EventArgs)
            MyBase.OnDataSourceChanged(e)
            AddHandler CType(DataSource, System.Data.DataSet).Tables(DataMember).RowChanged, AddressOf droponcommit
        End Sub

        Private Sub droponcommit(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
            If e.Action = System.Data.DataRowAction.Commit AndAlso e.Row.RowState = System.Data.DataRowState.Unchanged AndAlso isempty(e.Row) Then e.Row.Table.Rows.Remove(e.Row)
        End Sub

        ''' <summary>
        ''' Under Mono the DataGridView also adds rows to the table when a change of the table by the
        ''' program (a reload, the commit of a save) moves it onto the new-row line, and a row that it
        ''' adds itself stays its new row, so that no next row can be typed. A row is added here to
        ''' the table, only while the user works in the grid, and the user types in it.
        ''' </summary>
        Protected Overrides Sub OnUserAddedRow(ByVal e As System.Windows.Forms.DataGridViewRowEventArgs)
            If ContainsFocus Then
                Dim col As Integer = CurrentCellAddress.X
                Dim table As System.Data.DataTable = CType(DataSource, System.Data.DataSet).Tables(DataMember)
                table.Rows.Add(table.NewRow())
                CurrentCell = MyBase.Rows(NewRowIndex - 1).Cells(col)
            End If
        End Sub

        ''' <summary>
        ''' Under Mono, Escape in a cell moves the focus out of the grid and a click does not bring it
        ''' back; the click does so here.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not ContainsFocus Then Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Private Shared Function isempty(ByVal row As System.Data.DataRow) As Boolean
            Return Array.TrueForAll(row.ItemArray, Function(v) Convert.ToString(v) = "")
        End Function

        Private Sub dropemptyrows()
            Dim lijst As IList = CType(BindingContext(DataSource, DataMember), System.Windows.Forms.CurrencyManager).List
            For i As Integer = lijst.Count - 1 To 0 Step -1
                Dim drv As System.Data.DataRowView = lijst(i)
                If isempty(drv.Row) Then drv.Row.Table.Rows.Remove(drv.Row)
            Next
        End Sub
    End Class

End Namespace
