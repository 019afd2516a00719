''' <summary>
''' Serves translated interface strings, keyed by case-insensitive names, from a plain text file
''' whose path is the shared filenametaal. The file is read lazily into items and stringarrayitems
''' on first use, and again after filenametaal changes. Every set rewrites the whole file through
''' saveini. A key not yet present is translated via lang_supp_gui.getvertaling and stored. A
''' missing string list is copied from the Dutch reference file and translated element by element.
''' </summary>
Public Class taalbest
    Private reflangfile As New class_ini
    Const modnum = 10
    ''' <summary>
    ''' Compared with filenametaal to detect that the language file changed; also shown in name.
    ''' </summary>
    Private fnameopened As String = "no file opened yet"
    Private items() As iniitem
    Private stringarrayitems() As inistringarrayitem
    Private numvars As Integer
    Private numstringarrayvars As Integer
    ''' <summary>
    ''' False until readini has run for the current file; each public method reads the file first
    ''' while this is False.
    ''' </summary>
    Private iniimageread As Boolean = False
    Shadows ReadOnly Property name() As String
        Get
            name = "language handler " + fnameopened
        End Get
    End Property
    Public Structure iniitem
        Dim varname As String
        Dim varvalue As String
    End Structure
    ''' <summary>
    ''' When filenametaal differs from the file already loaded, the cache is marked stale so the
    ''' caller's next readini loads the new file. Before the first read it does nothing, since
    ''' readini loads filenametaal anyway.
    ''' </summary>
    Private Sub checkfilenames()
        If fnameopened <> filenametaal And iniimageread Then
            iniimageread = False
            fnameopened = filenametaal
        End If
    End Sub
    Public Structure inistringarrayitem
        Dim varname As String
        Dim varvalue() As String
    End Structure
    ''' <summary>
    ''' Lookup ignores case. On a miss, reftext (or the key itself when reftext is Nothing) is
    ''' translated, stored under the key and saved. Being ByRef, the caller's reftext also receives
    ''' the translation. DebuggerStepThrough makes the debugger step over these methods.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function getvalue(ByVal qvarname As String, Optional ByRef reftext As String = Nothing) As String
        checkfilenames()
        Dim i As Integer
        If Not iniimageread Then readini()
        For i = 1 To numvars
            If items(i).varname.ToLower = qvarname.ToLower Then Return items(i).varvalue
        Next i
        If reftext Is Nothing Then reftext = qvarname
        reftext = lang_supp_gui.getvertaling(filenametaal, reftext)
        setvalue(qvarname, reftext)
        Return reftext
    End Function
    ''' <summary>
    ''' Updates an existing key in place or appends a new one stored in lower case, then rewrites
    ''' the file; it always returns True.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function setvalue(ByVal qvarname As String, ByRef qvarvalue As String) As Boolean
        checkfilenames()
        Dim i As Integer
        If Not iniimageread Then readini()
        Dim found = False
        For i = 1 To numvars
            If items(i).varname.ToLower = qvarname.ToLower Then
                items(i).varvalue = qvarvalue
                found = True
                Exit For
            End If
        Next i

        If found = False Then
            numvars = numvars + 1
            ReDim Preserve items(numvars)
            items(numvars).varvalue = qvarvalue
            items(numvars).varname = qvarname.ToLower
        End If
        saveini()
        Return True
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Public Function getstringarrayvalues(ByVal qvarname As String) As String()
        checkfilenames()
        Dim j As Integer
        Dim i As Integer

        If Not iniimageread Then readini()
        ' Returns Nothing when no lists are cached at all, before the reference file is tried, so
        ' a language file with no list section never gets lists from the reference.
        If numstringarrayvars = 0 Then Return Nothing
        For i = 1 To numstringarrayvars
            If stringarrayitems(i).varname.ToLower = qvarname.ToLower Then Return stringarrayitems(i).varvalue
        Next i

        ' A missing list is read from the reference file in inidir. Element 0 is not translated,
        ' and a list holding only element 0 counts as empty.
        Dim ret = reflangfile.getstringarrayvalues(qvarname, inidir + "\lang.nederlands.ini")
        If ret Is Nothing Then Return ret
        If ret.GetUpperBound(0) = 0 Then Return Nothing
        For j = 1 To ret.GetUpperBound(0)
            ret(j) = lang_supp_gui.getvertaling(filenametaal, ret(j))
        Next
        setstringarrayvalues(qvarname, ret, filenametaal)


        Return ret
    End Function
    ''' <summary>
    ''' Same pattern as setvalue for lists; the cache keeps the caller's array reference, so later
    ''' edits to that array show in the cache.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Function setstringarrayvalues(ByVal qvarname As String, ByRef qvarvalue() As String, ByVal filenametaal As String) As Boolean
        checkfilenames()

        Dim i As Integer
        If Not iniimageread Then readini()

        Dim found = False
        For i = 1 To numstringarrayvars
            If stringarrayitems(i).varname.ToLower = qvarname.ToLower Then
                stringarrayitems(i).varvalue = qvarvalue
                found = True
                Exit For
            End If
        Next i

        If found = False Then
            ReDim Preserve stringarrayitems(numstringarrayvars + 1)
            numstringarrayvars += 1
            stringarrayitems(numstringarrayvars).varvalue = qvarvalue
            stringarrayitems(numstringarrayvars).varname = qvarname.ToLower
        End If
        saveini()

        Return True

    End Function
    ''' <summary>
    ''' File layout: scalar count, then a name line and a value line per item, then a list count,
    ''' then per list its name, its upper bound mx and mx+1 value lines. A list with bound 2 takes
    ''' its name line, a "2" line and three value lines.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub readini()
        Dim i As Integer
        Dim j As Integer
        Dim mx As Integer
        Try
            FileOpen(fnumini, filenametaal, OpenMode.Input)
            numvars = CInt(LineInput(fnumini))
            ReDim items(numvars)
            For i = 1 To numvars
                items(i).varname = LineInput(fnumini)
                items(i).varvalue = LineInput(fnumini)
            Next
            numstringarrayvars = 0
            ' The list section has its own guard, so a file that ends after the scalar pairs still
            ' loads with zero lists.
            Try
                numstringarrayvars = CInt(LineInput(fnumini))
            Catch
                numstringarrayvars = 0
            End Try

            ReDim stringarrayitems(numstringarrayvars)
            For i = 1 To numstringarrayvars
                stringarrayitems(i).varname = LineInput(fnumini)
                mx = CInt(Val(LineInput(fnumini)))
                ReDim stringarrayitems(i).varvalue(mx)
                For j = 0 To mx
                    stringarrayitems(i).varvalue(j) = LineInput(fnumini)
                Next j
            Next i

        Catch
            MsgBox(" oude ini bestand weg ofcorrupt. opent een nieuw: " + filenametaal)
            numvars = 0
            numstringarrayvars = 0
        Finally
            FileClose(fnumini)
            iniimageread = True
            fnameopened = filenametaal
        End Try
    End Sub
    ''' <summary>
    ''' Writes exactly the layout readini expects, so the two must change together; each list's
    ''' upper bound line comes from its array.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Sub saveini()
        Dim i As Integer
        Dim j As Integer
        Try
            FileOpen(fnumini, filenametaal, OpenMode.Output)
            PrintLine(fnumini, numvars)
            For i = 1 To numvars
                PrintLine(fnumini, items(i).varname)
                PrintLine(fnumini, items(i).varvalue)
            Next
            PrintLine(fnumini, numstringarrayvars)
            For i = 1 To numstringarrayvars
                PrintLine(fnumini, stringarrayitems(i).varname)
                PrintLine(fnumini, stringarrayitems(i).varvalue.GetUpperBound(0))
                For j = 0 To stringarrayitems(i).varvalue.GetUpperBound(0)
                    PrintLine(fnumini, stringarrayitems(i).varvalue(j))
                Next j
            Next i
        Catch
            ' The error message text is itself looked up through getvalue.
            MsgBox(getvalue("_generalerror") + vbCrLf + Err.Description + vbCrLf + Err.Source)
        Finally
            FileClose(fnumini)
        End Try
    End Sub

End Class
