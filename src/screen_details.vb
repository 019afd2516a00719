''' <summary>
''' Shows the details of one person of gsets.dc(dsn), as writepersonlong writes them.
''' </summary>
Public Class screen_details
    Public dsn As Integer = 1
    Public persnum As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' writepersonlong writes to the report file; here that file is pointed at tempfile for the
    ''' duration of the call, and what it holds then is shown.
    ''' </summary>
    Private Sub screen_details_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim keeprep As String = filenamerep
        If IO.File.Exists(tempfile) Then IO.File.Delete(tempfile)
        filenamerep = tempfile
        Try
            gsets.dc(dsn).writepersonlong(persnum, fnumrep, Me)
        Finally
            filenamerep = keeprep
        End Try
        TextBox1.Text = IO.File.ReadAllText(tempfile, System.Text.Encoding.Default)
        TextBox1.Select(0, 0)
        Text = "GEDCOMpare 7.6" & ":  " & unslash(gsets.dc(dsn).pers(persnum).name)
    End Sub
End Class
