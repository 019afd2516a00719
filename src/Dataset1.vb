''' <summary>
''' A DataSet without tables; its users only call AcceptChanges and RejectChanges on it.
''' </summary>
Public Class Dataset1
    Inherits System.Data.DataSet
End Class
