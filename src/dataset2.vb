''' <summary>
''' The manual choices read from and written to the .GXL choices file: one table "handmatige keuzes"
''' with nine text columns.
''' </summary>
Public Class dataset2
    Inherits System.Data.DataSet

    Public ReadOnly handmatige_keuzes As New System.Data.DataTable("handmatige keuzes")

    Public Sub New()
        MyBase.New()
        DataSetName = "dataset2"
        For Each kolom As String In New String() {"tag", "value1", "value2", "eigen invoer", "actie1", "actie2", "actie3", "gebruik bij merge", "gebruik bij inlezen"}
            ' A row added in the grid starts with "" in each cell, not DBNull: an empty cell is then
            ' written as an empty element and read back as "", which the merge reads as text.
            handmatige_keuzes.Columns.Add(kolom, GetType(String)).DefaultValue = ""
        Next
        Tables.Add(handmatige_keuzes)
    End Sub
End Class
