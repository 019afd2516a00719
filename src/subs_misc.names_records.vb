' Name and GEDCOM-record helpers: up1 recases a name word by word, fillrec splits a GEDCOM text
' line into level, tag and data, and several routines copy records from recsin to recsout. The
' copy routines take the positions i and j by reference and move them as they read or write, so
' the caller's loop continues where they stopped. recsout must have room for what is written:
' growrecsout adds blocks of 1000 past j, recnochange grows it only up to index j, and
' copycontinuations relies on the caller. famspartnername and rebuilsindices read the shared data
' sets in gsets.dc.
Partial Module subs_misc
    Function up1(ByVal var As String) As String
        Dim invar As String = CType(var.Clone, String), i As Integer, outstring As String _
        , outstring2 As String, outstring3 As String, inwaarde As String, wl As String
        ' prefix(n) holds the separators after word infix(n); slot 0 has no word and holds the
        ' separators that lead the string.
        Dim prefix(0), infix(0), sep As String
        Dim k As Integer, inleidstring As String, isroman As Object

        prefix(0) = ""
        infix(0) = ""
        ' Space, underscore and tilde together add at most one space; '.' and '/' go in front, and
        ' the others are appended.
        While invar.IndexOfAny(CType("/. _-()~", Char())) = 0
            sep = Microsoft.VisualBasic.Left(invar, 1)
            Select Case sep
                Case "~", "_", " "
                    If prefix(0) Is Nothing Then prefix(0) = " " Else If prefix(0).IndexOf(" ") < 0 Then prefix(0) += " "
                    invar = Mid(invar, 2)
                Case "-"
                    If prefix(0) Is Nothing Then prefix(0) = "-" Else prefix(0) += "-"
                    invar = Mid(invar, 2)
                Case "("
                    If prefix(0) Is Nothing Then prefix(0) = "(" Else prefix(0) += "("
                    invar = Mid(invar, 2)
                Case ")"
                    If prefix(0) Is Nothing Then prefix(0) = ")" Else prefix(0) += ")"
                    invar = Mid(invar, 2)
                Case "."
                    If prefix(0) Is Nothing Then prefix(0) = "." Else prefix(0) = "." & prefix(0)
                    invar = Mid(invar, 2)
                Case "/"
                    If prefix(0) Is Nothing Then prefix(0) = "/" Else prefix(0) = "/" & prefix(0)
                    invar = Mid(invar, 2)
            End Select
        End While
        ' Each pass cuts the word before the first separator into a new slot. Mid then starts at
        ' that separator, and the inner loop moves the whole run of separators into the new prefix
        ' slot.
        While invar.IndexOfAny(CType("/. ( )_-~ ", Char())) >= 0
            ReDim Preserve infix(UBound(infix) + 1), prefix(UBound(prefix) + 1)
            infix(infix.GetUpperBound(0)) = Microsoft.VisualBasic.Left(invar, invar.IndexOfAny(CType("/.( ) _-~", Char())))
            invar = Microsoft.VisualBasic.Mid(invar, invar.IndexOfAny(CType("/. ( )_-~", Char())) + 1)
            While invar.IndexOfAny(CType("/. _( )-~", Char())) = 0
                wl = Microsoft.VisualBasic.Left(invar, 1)
                Select Case wl
                    Case "~", "_", " "
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = " " Else If prefix(prefix.GetUpperBound(0)).IndexOf(" ") < 0 Then prefix(prefix.GetUpperBound(0)) += " "
                        invar = Mid(invar, 2)
                    Case "("
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = "(" Else prefix(prefix.GetUpperBound(0)) += "("
                        invar = Mid(invar, 2)
                    Case ")"
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = ")" Else prefix(prefix.GetUpperBound(0)) += ")"
                        invar = Mid(invar, 2)
                    Case "-"
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = "-" Else prefix(prefix.GetUpperBound(0)) += "-"
                        invar = Mid(invar, 2)
                    Case "."
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = "." Else prefix(prefix.GetUpperBound(0)) = "." & prefix(prefix.GetUpperBound(0))
                        invar = Mid(invar, 2)
                    Case "/"
                        If prefix(prefix.GetUpperBound(0)) Is Nothing Then prefix(prefix.GetUpperBound(0)) = "/" Else prefix(prefix.GetUpperBound(0)) = "/" & prefix(prefix.GetUpperBound(0))
                        invar = Mid(invar, 2)
                End Select
                If prefix(prefix.GetUpperBound(0)) = "" Then prefix(prefix.GetUpperBound(0)) = " "
                If invar.Length = 0 Then Exit While
            End While
            If invar.Length = 0 Then Exit While
        End While
        ' A last word without a trailing separator is still taken as a word.
        If invar.Length > 0 Then
            ReDim Preserve infix(UBound(infix) + 1), prefix(UBound(prefix) + 1)
            infix(infix.GetUpperBound(0)) = invar
        End If
        'prefix bepalen
        For i = 0 To prefix.GetUpperBound(0)
            inwaarde = prefix(i)
            outstring2 = ""
            If InStr(inwaarde, " ") > 0 Then
                outstring2 += " "
                Mid(inwaarde, InStr(inwaarde, " "), 1) = "+"
            End If
            If InStr(inwaarde, ".") > 0 Then
                outstring2 += "."
                Mid(inwaarde, InStr(inwaarde, "."), 1) = "+"
            End If
            If InStr(inwaarde, ")") > 0 Then
                outstring2 += ")"
                Mid(inwaarde, InStr(inwaarde, ")"), 1) = "+"
            End If
            If InStr(inwaarde, "/") > 0 Then
                outstring2 += "/"
                Mid(inwaarde, InStr(inwaarde, "/"), 1) = "+"
            End If
            If InStr(inwaarde, "(") > 0 Then
                outstring2 += "("
                Mid(inwaarde, InStr(inwaarde, "("), 1) = "+"
            End If
            If InStr(inwaarde, "-") > 0 Then
                outstring2 += "-"
                Mid(inwaarde, InStr(inwaarde, "-"), 1) = "+"
            End If
            If outstring2 = "" Then outstring2 = " "
            prefix(i) = outstring2
        Next
        ' A word that ends the string has no separators after it, so its slot, set to a space
        ' above, is emptied again.
        If invar.Length > 0 Then prefix(prefix.GetUpperBound(0)) = ""
        'infix bepalen
        For i = 1 To infix.GetUpperBound(0)
            inwaarde = infix(i)
            outstring3 = inwaarde.ToLower
            ' A particle stays lowercase only when it already is lowercase and follows a space or
            ' slash. Otherwise it gets one leading capital, so VAN after a space, or van after
            ' '-', gives Van.
            If outstring3 = "van" Or outstring3 = "den" Or outstring3 = "uit" Or outstring3 = "de" Or _
                   outstring3 = "der" Or outstring3 = "del" Or outstring3 = "voor" Or outstring3 = "zu" Or _
                   outstring3 = "le" Or outstring3 = "la" Or outstring3 = "het" Or _
                   outstring3 = "in" Or outstring3 = "onder" Or outstring3 = "op" Or _
                   outstring3 = "te" Or outstring3 = "ter" Or outstring3 = "ten" Or _
                   outstring3 = "van" Or outstring3 = "von" Or outstring3 = "zu" Or _
                   outstring3 = "thoe" Or outstring3 = "doe" Or outstring3 = "die" Or _
                   outstring3 = "und" Or outstring3 = "du" Or outstring3 = "auf" Or _
                   outstring3 = "in" Or outstring3 = "l" Or outstring3 = "s" Or _
                   outstring3 = "a" Or outstring3 = "t" Or outstring3 = "tot" Or outstring3 = "en" Then

                If Not (inwaarde = inwaarde.ToLower And prefix(i - 1).IndexOfAny(CType(" /", Char())) >= 0) Then
                    inwaarde = inwaarde.ToLower
                    Mid(inwaarde, 1, 1) = Mid(inwaarde, 1, 1).ToUpper
                End If
            Else
                ' Leading characters from i, v, l and x in either case, '|' and ')' are stripped.
                ' The word counts as Roman only when stripping reaches its last character, that is
                ' when all of it is in the set: xiv is Roman, xa is not.
                inleidstring = inwaarde.Clone
                isroman = False
                Do While inleidstring.IndexOfAny(CType("|ivlxIVLX)", Char())) = 0
                    If inleidstring.Length = 1 Then isroman = True
                    inleidstring = Mid(inleidstring, 2)
                Loop
                If inleidstring.Length <> 1 And inleidstring.IndexOfAny(CType("|ivlxIVLX)", Char())) = 0 Then isroman = False
                If isroman And (prefix(i - 1).IndexOfAny(CType(" /", Char())) >= 0) Then
                    inwaarde = inwaarde.ToUpper
                    isroman = False
                Else
                    ' Words of two or more letters after a space, slash or lone hyphen, or first
                    ' in the name, get one leading capital with the rest lowercase. A leading ij
                    ' becomes IJ, so ijsselmuiden gives IJsselmuiden.
                    If inwaarde.Length > 1 And (prefix(i - 1).IndexOfAny(CType(" /", Char())) >= 0 Or prefix(i - 1) = "-" Or i = 1) Then
                        If inwaarde.ToLower.StartsWith("ij") Then
                            If inwaarde.Length = 2 Then inwaarde = "IJ" Else inwaarde = "IJ" & Mid(inwaarde, 3).ToLower
                        Else
                            inwaarde = Mid(inwaarde, 1, 1).ToUpper + Mid(inwaarde, 2).ToLower
                        End If
                        ' Only the first apostrophe counts, and not when it ends the word. At the
                        ' start, the next letter is raised; elsewhere, the letter before it is
                        ' lowered and the one after it raised, so D'ANCONA gives d'Ancona.
                        If inwaarde.IndexOf("'") >= 0 Then
                            If inwaarde.IndexOf("'") <> inwaarde.Length - 1 Then
                                If inwaarde.IndexOf("'") = 0 Then
                                    Mid(inwaarde, 2, 1) = Mid(inwaarde, 2, 1).ToUpper
                                Else
                                    Mid(inwaarde, inwaarde.IndexOf("'"), 1) = Mid(inwaarde, inwaarde.IndexOf("'"), 1).ToLower
                                    Mid(inwaarde, inwaarde.IndexOf("'") + 2, 1) = Mid(inwaarde, inwaarde.IndexOf("'") + 2, 1).ToUpper
                                End If
                            End If
                        End If
                    Else
                        ' Single letters, and later words whose separators before them hold no
                        ' space or slash and are not a lone hyphen, are uppercased after a space
                        ' or slash and lowercased otherwise. An initial j after a space gives J.
                        If prefix(i - 1).IndexOfAny(CType(" /", Char())) >= 0 Then
                            inwaarde = inwaarde.ToUpper
                        Else
                            inwaarde = inwaarde.ToLower
                        End If
                    End If
                End If
            End If
            infix(i) = inwaarde
        Next
        For i = 0 To infix.GetUpperBound(0)
            k = i
            ' The result is prefix(0) followed by each word and its trailing separators.
            If k = 0 Then outstring = prefix(0) Else outstring = outstring & infix(i) & prefix(i)
        Next
        Return outstring
    End Function
    Public Sub rebuilsindices(ByVal dsn As Integer)
        If gsets.dc(dsn).perssl_search IsNot Nothing Then gsets.dc(dsn).persbuildsearchsl(commonequls, Nothing)
    End Sub
    ''' <summary>
    ''' The level comes from the first character alone, and the tag is looked up in gedtags by its
    ''' text with 'T' in front.
    ''' </summary>
    Public Sub fillrec(ByRef value As String, ByRef rec As commonconstandstrucs.gedcomrec)
        If value Is Nothing Then rec.data = "" : Exit Sub
        If value.Trim = "" Then rec.data = "" : Exit Sub
        rec.level = Val(Microsoft.VisualBasic.Left(value, 1))
        ' A level-0 line not ending in '@' has its id before the tag. So 0 @I1@ INDI gives tag
        ' INDI and data @I1@, while 0 HEAD has no '@', so LastIndexOf's -1 gives tag HEAD and
        ' empty data. A failure leaves tag and data as they were.
        If rec.level = 0 And Microsoft.VisualBasic.Right(value, 1) <> "@" Then
            Try
                rec.tag = System.Enum.Parse(GetType(commonconstandstrucs.gedtags), "T" + Microsoft.VisualBasic.Mid(value, value.LastIndexOf("@") + 3).Trim)
                rec.data = Microsoft.VisualBasic.Mid(value, 3, Math.Max(value.LastIndexOf("@"), 0)).Trim
            Catch
            End Try
        Else
            Try
                ' The tag runs from position 3 to the next space and data is the rest, so 1 NAME
                ' Jan /Jansen/ gives NAME and Jan /Jansen/. No space after the tag makes the Mid
                ' length -1, which throws just as an unknown tag does. The next try then takes the
                ' whole rest as the tag, with empty data.
                rec.tag = System.Enum.Parse(GetType(commonconstandstrucs.gedtags), "T" + Microsoft.VisualBasic.Mid(value, 3, InStr(Microsoft.VisualBasic.Mid(value, 3), " ") - 1))
                rec.data = Mid((value), InStr(Microsoft.VisualBasic.Mid(value, 3), " ") + 3)
            Catch
                Try
                    rec.tag = System.Enum.Parse(GetType(commonconstandstrucs.gedtags), "T" + Microsoft.VisualBasic.Mid(value, 3).Trim)
                    rec.data = ""
                Catch
                    ' Last resort: for i from 4 up, the first i - 3 characters from position 3 are
                    ' tried as a tag, so the shortest matching piece wins and data starts right
                    ' after it. 255 marks no match, which stores tag 168 with the trimmed line
                    ' from position 2 as data; both outcomes are logged.
                    Dim i As Integer = 4
                    Do While i <= Len(value) + 1
                        Try
                            rec.tag = 255
                            rec.tag = System.Enum.Parse(GetType(commonconstandstrucs.gedtags), "T" + Microsoft.VisualBasic.Mid(value, 3, i - 3).Trim)
                        Catch
                            i += 1
                        End Try
                        If rec.tag <> 255 Then Exit Do
                    Loop
                    If rec.tag = 255 Then
                        logsconsolelog(taalfile.getvalue("_record niet herkend", Nothing) + ": " + value, 0, "consist", True, False)
                        rec.tag = 168
                        rec.data = Microsoft.VisualBasic.Mid(value, 2).Trim
                    Else
                        rec.data = Mid((value), i)
                        logsconsolelog(taalfile.getvalue("_record niet herkend", Nothing) + ": " + value + ". " + taalfile.getvalue("_Verwerkt als ", Nothing) + Microsoft.VisualBasic.Mid(value, 3, i - 2), 0, "consist", True, False)
                    End If
                End Try
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Before a handler writes up to ahead slots past j: when those pass the end of recsout, it
    ''' grows by 1000 slots and the slots from j on get empty data, as the input converters preset
    ''' their first 1000.
    ''' </summary>
    Sub growrecsout(ByRef recsout() As commonconstandstrucs.gedcomrec, ByVal j As Integer, ByVal ahead As Integer)
        If j + ahead <= recsout.GetUpperBound(0) Then Exit Sub
        ' The new end is j + 1000. With j = 1500, ahead = 3 and an end of 1500, recsout grows to
        ' 2500 and slots 1500 to 2500 get empty data.
        ReDim Preserve recsout(j + 1000)
        For k As Integer = j To recsout.GetUpperBound(0)
            recsout(k).data = ""
        Next
    End Sub
    Sub recnochange(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        Dim k As Integer = i
        ' recsout grows only up to index j; i is left for the caller to advance.
        If j > recsout.GetUpperBound(0) Then ReDim Preserve recsout(j)
        recsout(j) = recsin(i)
        j += 1
    End Sub
    ''' <summary>
    ''' Returns the name of the other partner in the family of the FAMS line above record i, for the
    ''' person whose id (without the "@") is indiid, in data set dsn: the husband unless the husband
    ''' is that person, then the wife. A family without another partner gives an empty name.
    ''' </summary>
    Function famspartnername(ByVal i As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByVal dsn As Integer, ByVal indiid As String) As String
        ' Walks back from i to the nearest FAMS line at or above it, which must exist; i is ByVal,
        ' so the caller's position stays put.
        Do Until recsin(i).tag = commonconstandstrucs.gedtags.TFAMS
            i -= 1
        Loop
        With gsets.dc(dsn)
            Dim famnum As Integer = .decodefamsnum(recsin(i).data)
            ' husbid is compared in '@' form, and an empty partner id returns an empty name before
            ' any lookup.
            Dim partnerid As String = If(.fams(famnum).husbid <> "@" & indiid & "@", .fams(famnum).husbid, .fams(famnum).wifeid)
            If partnerid = "" Then Return ""
            Return unslash(.pers(.decodepersnum(partnerid, False)).name)
        End With
    End Function
    ''' <summary>
    ''' Copies the CONT and CONC lines after record i at level 2, below a note written at level 1,
    ''' and leaves i on the last line copied.
    ''' </summary>
    Sub copycontinuations(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As commonconstandstrucs.gedcomrec, ByRef recsout() As commonconstandstrucs.gedcomrec)
        ' AndAlso stops before reading past the last record. recsout is not grown here, so the
        ' caller must leave room; with no continuation lines, i and j stay unchanged.
        Do While i < recsin.GetUpperBound(0) AndAlso (recsin(i + 1).tag = commonconstandstrucs.gedtags.TCONT Or recsin(i + 1).tag = commonconstandstrucs.gedtags.TCONC)
            i += 1
            recsout(j) = recsin(i)
            recsout(j).level = 2
            j += 1
        Loop
    End Sub
    ''' <summary>
    ''' Doubles each single quote in place, so d'Ancona becomes d''Ancona. A quote at the very end
    ''' is doubled too, and Nothing becomes an empty string.
    ''' </summary>
    Sub dubsinquote(ByRef val As String)
        Dim loc As Integer, lok As String
        lok = val
        loc = InStr(lok, "'")
        val = ""
        Do While loc > 0
            val += Microsoft.VisualBasic.Left(lok, loc) + "'"
            If lok.Length > loc Then
                lok = Microsoft.VisualBasic.Mid(lok, loc + 1)
            Else
                lok = ""
                Exit Do
            End If
            loc = InStr(lok, "'")
        Loop
        val += lok
    End Sub
    Sub dodialog(ByRef screen As System.Windows.Forms.Form)
        ' ShowDialog fails on a form that is already visible, so the form is hidden first, and its
        ' cursor goes back to the default before it is shown.
        screen.Hide()
        screen.Cursor = Windows.Forms.Cursors.Default
        screen.ShowDialog()
    End Sub
End Module
