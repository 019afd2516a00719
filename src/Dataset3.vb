''' <summary>
''' The associations (ASSO) of one gedcomset: table asstable with the columns indivan, indinaar,
''' rela, famnaar and quay.
''' </summary>
Public Class Dataset3
    Inherits System.Data.DataSet

    Public ReadOnly asstable As New asstableDataTable

    Public Sub New()
        MyBase.New()
        DataSetName = "Dataset3"
        Tables.Add(asstable)
    End Sub

    Public Class asstableDataTable
        Inherits System.Data.DataTable

        Public Sub New()
            MyBase.New("asstable")
            For Each kolom As String In New String() {"indivan", "indinaar", "rela", "famnaar", "quay"}
                Columns.Add(kolom, GetType(String))
            Next
        End Sub

        Public Sub AddasstableRow(ByVal indivan As String, ByVal indinaar As String, ByVal rela As String, ByVal famnaar As String, ByVal quay As String)
            Rows.Add(indivan, indinaar, rela, famnaar, quay)
        End Sub
    End Class
End Class
