' Compares two columns of a table as indented lists, and detaches a person from a family as a
' child. isdeelvan turns each column into path strings, cancels the paths both sides share and
' classifies what is left. removechilfromfam edits the family's child list and records and the
' person's records in gsets.dc, so neither side still refers to the other.
Imports System.io
Partial Module subs_misc
    Function isdeelvan(ByVal inp As DataTable) As Integer
        'returns: 0: inp is evenveel deel van as from (als er zowel een nieuwe als een verv is)
        '         1: inp is meer deel (en dus minder niet deel)
        '         2: inp is minder deel van from (en dus meer niet deel)
        Dim x, y As Integer
        Dim ags(), ams() As String
        Dim hulp1a(), hulp2a() As Char
        ReDim ags(inp.Rows.Count), ams(inp.Rows.Count), hulp1a(inp.Rows.Count), hulp2a(inp.Rows.Count)
        ' Slot 0 holds a sentinel, so data sits at 1..Count and an upper bound of 0 later means no
        ' entries remain.
        ags(0) = "9" : ams(0) = "9"
        For x = 1 To inp.Rows.Count
            ags(x) = inp.Rows(x - 1).Item(0).trim : hulp1a(x) = Left(ags(x), 1)
            ams(x) = inp.Rows(x - 1).Item(1).trim : hulp2a(x) = Left(ams(x), 1)
            ' Walks back over earlier rows and prepends each one whose first character is lower
            ' and rises to the next row, e.g. "1a","2b","2c" give "1a|2b" and "1a|2c".
            For y = x - 1 To 1 Step -1
                If hulp1a(x) > hulp1a(y) And hulp1a(y) < hulp1a(y + 1) Then ags(x) = ags(y) & "|" & ags(x)
                If hulp2a(x) > hulp2a(y) And hulp2a(y) < hulp2a(y + 1) Then ams(x) = ams(y) & "|" & ams(x)
            Next
        Next x
        ' Each ags path cancels at most one equal ams path, so duplicates are matched pair by
        ' pair.
        For x = inp.Rows.Count To 1 Step -1
            For y = ams.GetUpperBound(0) To 1 Step -1
                If ags(x) = ams(y) Then removeline(ags, x) : removeline(ams, y) : Exit For
            Next y
        Next x
        For x = ags.GetUpperBound(0) To 1 Step -1 : If ags(x) = "" Then removeline(ags, x)
        Next x
        For x = ams.GetUpperBound(0) To 1 Step -1 : If ams(x) = "" Then removeline(ams, x)
        Next x
        If ams.GetUpperBound(0) = 0 And ags.GetUpperBound(0) = 0 Then Return 1
        If ams.GetUpperBound(0) = 0 Then Return 2
        If ags.GetUpperBound(0) = 0 Then Return 1
        ' With one leftover path per side, paths sharing the tail from the first "|" are compared
        ' on their first segments, otherwise on the whole text; if the ags text begins with the
        ' ams text the result is 2, the reverse gives 1.
        If ags.GetUpperBound(0) = 1 AndAlso ams.GetUpperBound(0) = 1 Then
            If InStr(ags(1), "|") > 0 And InStr(ams(1), "|") > 0 Then    'deals with initials and space problems
                If Mid(ags(1), InStr(ags(1), "|")) = Mid(ams(1), InStr(ams(1), "|")) Then
                    If InStr(Left(ags(1), InStr(ags(1), "|")), Left(ams(1), InStr(ams(1), "|"))) = 1 Then Return 2
                    If InStr(Left(ams(1), InStr(ams(1), "|")), Left(ags(1), InStr(ags(1), "|"))) = 1 Then Return 1
                End If
            Else
                If InStr(ags(1), ams(1)) = 1 Then Return 2
                If InStr(ams(1), ags(1)) = 1 Then Return 1
            End If
        End If
        Return 0
    End Function
    Sub removechilfromfam(ByVal dsn As Integer, ByVal famno As Integer, ByVal persno As Integer)
        'also removes all fam-chil link in the person
        Dim y, yy As Integer
        With gsets.dc(dsn)
            If .fams(famno).chilcnt > 0 Then
                y = 1
                ' Setting y to 0 after a removal restarts the scan at 1, so repeated matches are
                ' all removed.
                While y <= .fams(famno).chilcnt
                    If .fams(famno).chilid(y) = gsets.dc(dsn).pers(persno).id Then
                        removestring(.fams(famno).chilid, y) : y = 0
                    End If
                    y += 1
                End While
                y = 1
                While y <= .fams(famno).numrecords
                    If .fams(famno).recs(y).tag = 109 AndAlso .fams(famno).recs(y).data = gsets.dc(dsn).pers(persno).id Then
                        removegedcomrec(.fams(famno).recs, y) : y = 0
                    End If
                    y += 1
                End While
            End If
            yy = dsn
            ' The person's records are cleaned even when the family lists no children.
            With .pers(persno)
                y = 1
                While y <= .numrecords
                    If .recs(y).tag = 143 AndAlso .recs(y).data = gsets.dc(yy).fams(famno).id Then
                        removegedcomrec(.recs, y) : y = 0
                    End If
                    y += 1
                End While
            End With
        End With

    End Sub

End Module
