''' <summary>
''' The option dialog of getparameter and the conversion questions: the question in Problem and up
''' to seven options. OK (or the close box) hands the number of the checked option back in
''' conv_procopt.
''' </summary>
Public Class screen_opts_conv
    Public languageactivated As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub screen_opts_conv_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The callers read the answer from conv_procopt after the dialog; closed by OK or by its
        ' window's close box, it stays open until an option is checked.
        conv_procopt = 0
        If option1.Checked Then conv_procopt = 1
        If option2.Checked Then conv_procopt = 2
        If option3.Checked Then conv_procopt = 3
        If option4.Checked Then conv_procopt = 4
        If option5.Checked Then conv_procopt = 5
        If option6.Checked Then conv_procopt = 6
        If Option7.Checked Then conv_procopt = 7
        e.Cancel = conv_procopt = 0
    End Sub

End Class
