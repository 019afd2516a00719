''' <summary>
''' Passes the input records through as they are: if record 1 is not at level 0 it shows an error
''' and calls stopprog, and otherwise recsout becomes a shallow Array.Clone copy of recsin, which
''' replaces the 1000-slot array set up first.
''' </summary>
Friend Module conv_in_SDL

    Private Const modnum As Integer = 22

    Private currentlevel As Integer
    Private i As Integer
    Private j As Integer
    Private actiondone As Boolean



    Private numnames As Integer = 0
    Private level(9) As String
    Private totallevel(9) As String


    Sub conversion_in_SDL(ByVal fsname As String,
                              ByRef recsin() As gedcomrec,
                              ByRef recsout() As gedcomrec)

        ReDim recsout(1000)

        For i = 1 To recsout.GetUpperBound(0)
            recsout(i).data = ""
        Next

        If recsin(1).level <> 0 Then
            MsgBox(taalfile.getvalue("_Generalerrormessage") & vbCr &
                   recsin(1).level.ToString & " " &
                   Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
            stopprog(False)
        End If

        recsout = CType(recsin.Clone, gedcomrec())

    End Sub

End Module
