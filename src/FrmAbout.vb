''' <summary>
''' The About box opened from the Help menu of every screen: the program's version and OK.
''' </summary>
Public Class FrmAbout

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
