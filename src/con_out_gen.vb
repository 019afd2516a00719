''' <summary>
''' Copies parsed records into a fresh output array, sending certain tag paths to special handling
''' and copying the rest unchanged, then appends any collected note records. The module-level
''' counters i and j hold the input and output positions across the helper calls. The level and
''' totallevel arrays hold the current chain of tags by depth.
''' </summary>
Module con_out_gen
    Dim currentlevel, i, j, dsn As Integer
    Dim level(9) As String
    Dim totallevel(9) As String

    Dim actiondone As Boolean

    Sub conversion_out_general(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef seqnum As Integer, ByVal dsnin As Integer)
        Dim y, x As Integer
        ReDim notetemp(0)
        dsn = dsnin
        ntcnt = 0  'if note on two lines be careful not to duplicate level with conc on the second line
        ReDim recsout(1000)
        ' Output is preallocated to 1000 slots and trimmed to size at the end.
        For i = 1 To recsout.GetUpperBound(0) : recsout(i).data = "" : Next i
        If recsin Is Nothing Then Exit Sub
        If recsin.GetUpperBound(0) = 0 Then Exit Sub
        ' The first record must be at level 0; otherwise an error is shown and the program is
        ' stopped.
        If recsin(1).level <> 0 Then MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & recsin(1).level.ToString & " " & Mid([Enum].GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data) : stopprog(False)
        i = 1
        j = 1
        While i <= recsin.GetUpperBound(0)
            x = 0
            If recsin(i).data = Nothing Then recsin(i).data = ""
            Select Case x
                Case Is >= 0
                    currentlevel = recsin(i).level
                    ' totallevel joins the tags from level 0 downward, e.g. INDI at level 0 then
                    ' ASSO at level 1 gives "INDI ASSO"; each enum name loses its first character.
                    If currentlevel = 0 Then level(0) = Mid([Enum].GetName(GetType(gedtags), recsin(i).tag), 2) : totallevel(0) = level(0) Else level(currentlevel) = Mid([Enum].GetName(GetType(gedtags), recsin(i).tag), 2) : totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                    Select Case totallevel(currentlevel).ToUpper
                        Case "INDI ASSO", "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", "FAM HUSB _QUAY", "FAM WIFE _QUAY", "FAM CHIL _QUAY"
                            procmelvilinspecials(i, j, recsin, recsout, totallevel(currentlevel))
                        Case Else
                            recnochange(i, j, recsin, recsout)
                    End Select
            End Select
            i += 1
        End While
        Try
            For y = 1 To notetemp.GetUpperBound(0)
                ' When consecutive notes start with the same first word of gedouttext(145), the
                ' later note drops that repeated word.
                recsout(j) = notetemp(y) : If y > 1 Then If Left(notetemp(y).data, InStr(gedouttext(145), " ")) = Left(gedouttext(145), InStr(gedouttext(145), " ")) And Left(notetemp(y - 1).data, InStr(gedouttext(145), " ")) = Left(notetemp(y).data, InStr(gedouttext(145), " ")) Then recsout(j).data = Mid(recsout(j).data, InStr(gedouttext(145), " ") + 1)
                j = j + 1
            Next y
        Catch
            i += 0
        End Try
        ' j points one past the last written slot, so the array shrinks to the filled records.
        ReDim Preserve recsout(j - 1)
    End Sub
End Module
