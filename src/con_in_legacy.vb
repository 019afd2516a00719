''' <summary>
''' Adapts legacy text lines in place: _UID becomes REFN, some tags are emptied, and NAME, WITN and
''' DATE values are reformatted.
''' </summary>
Module con_in_legacy
    'reformat the lines and reset some items for legacy
    Sub conversion_in_legacy(ByRef recs() As String)
        Dim tagtext, line As String
        For recnum As Integer = 1 To recs.GetUpperBound(0)
            line = recs(recnum)
            ' The tag sits in columns 3 to 6, assuming a one-digit level and a space.
            tagtext = Mid(line, 3, 4)
            Select Case tagtext
                Case "_UID"
                    Mid(line, 3, 4) = "REFN"
                    recs(recnum) = line
                Case "_PRI", "_TYP", "_NAM", "MAP ", "ALT ", "LATI", "LONG"
                    ' Emptied rather than removed, so array indexes stay unchanged.
                    recs(recnum) = ""
                Case "NAME", "WITN"
                    line = Left(line, 7) & formatname(Mid(line, 8))
                    recs(recnum) = line
                Case "DATE"
                    line = Left(line, 7) & formatdate(Mid(line, 8), False, "")
                    recs(recnum) = line
            End Select
        Next
    End Sub
End Module
