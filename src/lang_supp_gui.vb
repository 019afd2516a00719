''' <summary>
''' Shows the modal vertaal form so the user can translate one default text, and returns the typed
''' result. While the form is open getvertaalactive stays True, so any nested call returns its text
''' untranslated.
''' </summary>
Module lang_supp_gui
    Public Function getvertaling(ByRef filenametaal As String, ByRef deftext As String) As String
        If getvertaalactive Then Return deftext
        If deftext Is Nothing Then Return ""
        If deftext.Trim = "" Then Return "" 'It is better not to return a non-empty string for an empty definition
        Dim getvertaalactive_prev As Boolean
        getvertaalactive_prev = getvertaalactive
        Dim filenaamtaal As String

        Dim textoutp As String
        ' Keeps the part between the last two dots, e.g. "x.abc.txt" gives "x.abc" and then "abc";
        ' Mid is 1-based, hence +2 to step past the dot.
        filenaamtaal = Left(filenametaal, filenametaal.LastIndexOf("."))
        filenaamtaal = Mid(filenaamtaal, filenaamtaal.LastIndexOf(".") + 2)

        getvertaalactive = True
        vertaal.taal.Text = filenaamtaal
        ' The quotes make leading and trailing spaces visible in the form; the Mid on return cuts
        ' the first and last characters off again.
        vertaal.input.Text = Chr(34) & deftext & Chr(34)
        vertaal.Output.Text = Chr(34) & deftext & Chr(34)
        If Not getvertaalactive_prev Then
            vertaal.ShowInTaskbar = True
            vertaal.ShowDialog()
            textoutp = vertaal.Output.Text
            getvertaalactive = False
            Return Mid(textoutp, 2, Len(textoutp) - 2)
        Else


            textoutp = InputBox(Chr(34) & deftext & Chr(34) & vbCrLf & vbCrLf & "in " & taalnaam & " is ", , Chr(34) & deftext & Chr(34))
            If Left(textoutp, 1) = Chr(34) Then textoutp = Mid(textoutp, 2)
            If Right(textoutp, 1) = Chr(34) Then textoutp = Left(textoutp, Len(textoutp) - 1)
            getvertaalactive = False
            Return textoutp

        End If
    End Function
End Module
