Imports System.Windows.Forms
''' <summary>
''' Starts the program's own objects as Module1.main does, in a fresh working folder, and answers
''' the dialogs the program shows while a test runs.
''' </summary>
Public Module TestSupport
    Private started As Boolean
    Public workdir As String

    Public Sub StartProgram()
        If started Then Return
        started = True
        workdir = Path.Combine(Path.GetTempPath(), "gedcompare-tests-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(workdir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lang.nederlands.ini"), Path.Combine(workdir, "lang.nederlands.ini"), True)
        File.WriteAllText(Path.Combine(workdir, "gedcompare.ini"), "0" & vbCrLf & "0" & vbCrLf)
        ChDir(workdir)
        cDeclares.inidir = workdir
        Module1.initobjects()
    End Sub

    ''' <summary>The path of a file in tests/data.</summary>
    Public Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    ''' <summary>
    ''' Runs work while a timer answers each dialog that opens: answer gets the form and returns
    ''' True when it has answered it; otherwise the dialog's accept button is pressed, or it is closed.
    ''' </summary>
    Public Sub WithAnswers(work As Action, Optional answer As Func(Of Form, Boolean) = Nothing)
        Dim seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Visible AndAlso f.Modal AndAlso Not seen.Contains(f) Then
                                       seen.Add(f)
                                       If answer IsNot Nothing AndAlso answer(f) Then Continue For
                                       If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            work()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>Reads a GEDCOM file into set dsn (1 or 2) as screen_files does for menu option 0.</summary>
    Public Sub ReadFile(name As String, Optional dsn As Integer = 1, Optional answer As Func(Of Form, Boolean) = Nothing)
        StartProgram()
        If dsn = 1 Then cDeclares.filename1 = DataFile(name) Else cDeclares.filename2 = DataFile(name)
        Module1.gsets.dc(dsn) = New gedcomset(dsn)
        cDeclares.commondsn = dsn
        WithAnswers(Sub() Module1.fread.proces_gedcom_in(), answer)
    End Sub

    ''' <summary>
    ''' Writes set 1 to outfile in the given dialect as screen_gedcom_out's OK does with its
    ''' defaults, and returns the lines written.
    ''' </summary>
    Public Function WriteSet1(dialect As String, outfile As String, Optional answer As Func(Of Form, Boolean) = Nothing) As String()
        cDeclares.dialect_out = dialect
        cDeclares.decdeat = True
        cDeclares.filenamegedout = outfile
        cDeclares.commondsntowrite = 1
        WithAnswers(Sub() cDeclares.go.writegecomout(), answer)
        Return File.ReadAllLines(outfile)
    End Function
End Module
