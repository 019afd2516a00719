''' <summary>
''' Keys and values are parallel arrays. Only indexes 0 to members-1 hold entries, and any slots
''' after them are spare. Key lookups keep both arrays in key order.
''' </summary>
Public Class mysssl
    ' A class to provide replacement for the c# dsn structure StringStringList.
    ' Sequential string Key + string value type
    ' with BinarySearchf, indexof, and sorting capabilities using C#- like syntax.

    ' Similar to the VB array or collection, except that it allows a dsn approach to:
    ' indexofkey performing a binary search (requires Append and sorting),
    ' also removal by key (drop )
    ' also sorts on keys
    Const modnum As Integer = 11

    Public keys(0) As String
    Private values(0) As String 'In this build corresponds to the value associated with teh Value
    Private issorted As Boolean
    Private members As Integer
    Sub initialise()

        issorted = False
        members = 0
        ReDim values(0)
        ReDim keys(0)
    End Sub
    ''' <summary>
    ''' Writes issorted, the count, then alternating key and value lines; restr reads them back in
    ''' exactly this order.
    ''' </summary>
    Public Sub dumpp(ByRef fnumdump)
        Dim index As Integer

        'due to the append mechanism, persistence has to be sequential or a sort or a value.
        '  WE WILL assume ascending key order always for a rapid restart. This is safer too.

        WriteLine(fnumdump, issorted)
        WriteLine(fnumdump, members)
        For index = 1 To members
            WriteLine(fnumdump, keys(index - 1))
            WriteLine(fnumdump, values(index - 1))
        Next index
    End Sub
    Public Sub restr(ByRef fnumdump)


        Input(CInt(fnumdump), issorted)
        Input(CInt(fnumdump), members)
        ' The arrays are sized exactly to the stored count, so the first later add grows them.
        ReDim keys(members - 1)
        ReDim values(members - 1)
        Dim index As Integer
        For index = 1 To members
            Input(CInt(fnumdump), keys(index - 1))
            Input(CInt(fnumdump), values(index - 1))

        Next index

    End Sub


    Public Property capacity() As Integer
        Get
            Return keys.Length
        End Get
        Set(ByVal Value As Integer)
            ' Both arrays are resized together. add only tests keys for room, so values must never
            ' be shorter.
            ReDim Preserve keys(Value - 1)
            ReDim Preserve values(Value - 1)
        End Set
    End Property
    Public ReadOnly Property count() As Integer
        Get
            Return members
        End Get
    End Property

    ''' <summary>
    ''' members is raised before the write, so the new entry lands at members-1. When keys is full
    ''' the write throws, the Catch grows both arrays and retries, and Finally stores the value
    ''' either way. From one slot, the second add grows the arrays to members+1001 = 1003 slots.
    ''' </summary>
    Public Sub add(ByRef key As String, ByRef value As String)
        members += 1
        Try
            keys(members - 1) = key
        Catch
            ReDim Preserve keys(members + 1000)
            ReDim Preserve values(members + 1000)

            keys(members - 1) = key
        Finally
            values(members - 1) = value
            issorted = False
        End Try

    End Sub

    Public Function getbyindex(ByRef index As Integer) As String
        Return values(index)
    End Function

    Public Function indexofkey(ByRef key As String) As Integer
        ' Sorting first trims both arrays to exactly members slots, so the next add always takes
        ' the growth path again.
        If Not issorted Then trimtosize()
        ' A negative result means the key is absent. With repeated keys the match may be any
        ' member of the run.
        indexofkey = Array.BinarySearch(keys, key)
        Return indexofkey
    End Function

    Public Sub listofvaluesforkey(ByRef key As String, ByRef valuelist() As String)
        Dim quitflag As Boolean
        Dim first, last, index As Integer
        index = indexofkey(key)
        If index < 0 Or index > members Then
            ReDim valuelist(0)
            Exit Sub
        End If
        last = index
        quitflag = True
        ' BinarySearch may land anywhere inside a run of equal keys, so walk back to the run's
        ' first entry and then forward to its last.
        While index > 0 And quitflag
            If keys(index - 1) = key Then
                index -= 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        first = index

        quitflag = True
        While last < members - 1 And quitflag
            If keys(last + 1) = key Then
                last += 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        ' The result is 1-based: slot 0 stays empty and the values fill 1 to n, so keys B,B,B give
        ' an upper bound of 3. A missing key gives a single empty slot with upper bound 0.
        ReDim valuelist(last - first + 1)
        Dim ii As Integer
        For ii = 1 To last - first + 1
            valuelist(ii) = values(ii + first - 1)
        Next ii


    End Sub
    Public Sub trimtosize()
        ReDim Preserve keys(members - 1)
        ReDim Preserve values(members - 1)
        Array.Sort(keys, values)
        issorted = True
    End Sub
    Public Sub getdupkeys(ByRef keyarray() As String, ByRef occarray() As Integer)
        Dim thiskey As String
        Dim occurrences As Integer
        trimtosize()

        thiskey = ""
        ' Slot 0 of both result arrays is a placeholder and duplicates start at index 1. For
        ' sorted keys A,A,B,C,C,C this yields A with 2 and C with 3.
        ReDim keyarray(0)
        ReDim occarray(0)

        Dim i As Integer
        For i = 0 To keys.GetUpperBound(0)
            If thiskey = keys(i) Then
                occurrences += 1
            Else
                If occurrences > 1 Then
                    ReDim Preserve keyarray(keyarray.GetUpperBound(0) + 1)
                    ReDim Preserve occarray(occarray.GetUpperBound(0) + 1)
                    keyarray(keyarray.GetUpperBound(0)) = thiskey
                    occarray(occarray.GetUpperBound(0)) = occurrences
                End If
                thiskey = keys(i)
                occurrences = 1
            End If
        Next
        ' The last run has no following different key to flush it, so it is checked once more
        ' after the loop.
        If occurrences > 1 Then
            ReDim Preserve keyarray(keyarray.GetUpperBound(0) + 1)
            ReDim Preserve occarray(occarray.GetUpperBound(0) + 1)
            keyarray(keyarray.GetUpperBound(0)) = thiskey
            occarray(occarray.GetUpperBound(0)) = occurrences
        End If
    End Sub

    ''' <summary>
    ''' Keys must already be sorted, as this does not sort. Finds the next run of two or more equal
    ''' keys from position, fills occarray from index 1 with the run's values and returns the run
    ''' length. It moves position just past the run, so repeated calls walk every group. With none
    ''' left, position becomes members+1, 0 is returned and occarray is left as passed.
    ''' </summary>
    Public Function getgroupatkeypos(ByRef position As Integer, ByRef occarray() As String) As Integer
        Dim offset, ii As Integer
        ' if no more groups, then return positon > members+1 and groupsize 0 with empty array.

        For ii = position To members - 2
            offset = 1
            While keys(ii + offset) = keys(ii)
                offset += 1
                ' Stops the run before reading beyond the last entry.
                If ii + offset = members Then Exit While
            End While

            If offset = 1 Then
                'the key appears only once here so go round again 
            Else 'we have reached the end of the sequence
                ReDim occarray(offset)
                For jj As Integer = 1 To offset
                    occarray(jj) = values(ii + jj - 1)
                    position = ii + offset
                Next jj
                Return offset
            End If


        Next ii
        'we fell through - there is nothing.
        position = members + 1
        Return 0



    End Function

    Protected Sub dispose()
        keys = Nothing
        values = Nothing
    End Sub
    Public Function indexofvalue(ByRef value As String) As Integer
        Dim i As Integer



        indexofvalue = -1
        ' Scans the whole array, including spare slots past count, and returns the first match in
        ' the current order, or -1. A later sort changes the positions.
        For i = 0 To values.GetUpperBound(0)
            If values(i) = value Then Exit For
        Next i
        If i > values.GetUpperBound(0) Then i = -1
        indexofvalue = i
        Exit Function

    End Function


    Public Function keyatindex(ByRef index As Integer) As String
        Return keys(index)
    End Function

    Public Sub drop(ByVal key As Object, ByVal value As Object)
        Dim quitflag As Boolean
        Dim first, last, index As Integer
        index = indexofkey(key)
        If index < 0 Or index > members Then Exit Sub
        last = index
        quitflag = True
        While index > 0 And quitflag
            If keys(index - 1) = key Then
                index -= 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        first = index
        ' index advances only when the value differs, so after a removal the same position is
        ' tested again. Every entry with this key and value is dropped, while other values under
        ' the key stay.
        Do While index < members
            'cycle down until either end of array, different key or same key and same value
            If keys(index) <> key Then
                Exit Sub
            ElseIf values(index) = value Then
                removeline(values, index, -1, 1)
                removeline(keys, index, -1, 1)
                members -= 1

            Else
                index += 1
            End If

        Loop
    End Sub

End Class

Public Class mysisl
    ' A class to provide replacement for the c# dsn structure StringIntList.
    ' Sequential  string Key + integer value type
    ' with BinarySearchf, indexof, and sorting capabilities using C#- like syntax.

    ' Similar to the VB array or collection, except that it allows a dsn approach to:
    ' indexofkey performing a binary search (requires Append and sorting),
    ' also removal by key (drop ) 
    ' also sorts on keys

    Public keys(0) As String
    Private values(0) As Integer 'In this build corresponds to the integer associated with teh Value
    Private issorted As Boolean
    Private members As Integer = 0
    Private valuesorted As Boolean = False 'issorted(value) implies  !issorted (key)
    Sub initialise()

        issorted = False
        members = 0
    End Sub

    Public Property capacity() As Integer
        Get
            Return keys.Length
        End Get
        Set(ByVal Value As Integer)
            ReDim Preserve keys(Value - 1)
            ReDim Preserve values(Value - 1)
        End Set
    End Property
    Public ReadOnly Property count() As Integer
        Get
            Return members
        End Get
    End Property

    Sub dumpp(ByRef fnumdump)
        Dim index As Integer

        'due to the append mechanism, persistence has to be sequential or a sort or a value.
        '  WE WILL assume ascending key order always for a rapid restart. This is safer too.

        WriteLine(fnumdump, issorted)
        WriteLine(fnumdump, members)
        For index = 1 To members
            WriteLine(fnumdump, keys(index - 1))
            WriteLine(fnumdump, values(index - 1))
        Next index
    End Sub
    Sub restr(ByRef fnumdump)


        Input(CInt(fnumdump), issorted)
        Input(CInt(fnumdump), members)
        ReDim keys(members - 1)
        ReDim values(members - 1)
        Dim index As Integer
        For index = 1 To members
            Input(CInt(fnumdump), keys(index - 1))
            Input(CInt(fnumdump), values(index - 1))

        Next index

    End Sub

    Public Function keyatindex(ByRef index As Integer) As String
        Return keys(index)
    End Function


    ''' <summary>
    ''' Only the key selects what is removed: every entry with it goes, one per search, until
    ''' BinarySearch finds none.
    ''' </summary>
    Public Sub remove(ByRef key As String, ByRef value As Integer)
        Dim index As Integer
        index = indexofkey(key)
        While index >= 0
            removekey(keys, index)
            removeint32(values, index, -1, 1)
            members -= 1
            index = indexofkey(key)
        End While


    End Sub

    Public Sub add(ByRef key As String, ByRef value As Integer)
        members += 1
        valuesorted = False
        Try
            keys(members - 1) = key
        Catch
            ReDim Preserve keys(members + 1000)
            ReDim Preserve values(members + 1000)

            keys(members - 1) = key
        Finally
            values(members - 1) = value
            issorted = False
        End Try

    End Sub

    Public Function getbyindex(ByRef index As Integer) As Integer
        Return values(index)
    End Function



    ''' <summary>
    ''' The two flags exclude each other. Setting true marks key order as lost, so the next key
    ''' lookup re-sorts by key. Setting false marks the keys as sorted.
    ''' </summary>
    Public Property isvaluesorted() As Boolean
        Get
            If issorted Then Return False
            If valuesorted Then Return True
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                issorted = False
                valuesorted = True
            Else
                issorted = True
                valuesorted = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' position indexes keys directly from 0, in ascending value order.
    ''' </summary>
    Public Function accessbyvalue(ByVal position As Integer) As String
        If Not isvaluesorted Then trimtovalue()
        'assume that members counts from 1
        Return keys(position)
    End Function

    Public Function indexofkey(ByRef key As String) As Integer
        If Not issorted Then trimtosize()
        indexofkey = Array.BinarySearch(keys, key)
        Return indexofkey
    End Function

    Public Sub listofvaluesforkey(ByRef key As String, ByRef valuelist() As Integer)
        Dim quitflag As Boolean
        Dim first, last, index As Integer
        If Not issorted Then trimtosize()
        index = indexofkey(key)
        If index < 0 Or index > members Then
            ReDim valuelist(0)
            Exit Sub
        End If
        last = index
        quitflag = True
        While index > 0 And quitflag
            If keys(index - 1) = key Then
                index -= 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        first = index

        quitflag = True
        While last < members - 1 And quitflag
            If keys(last + 1) = key Then
                last += 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        ReDim valuelist(last - first + 1)
        Dim ii As Integer
        For ii = 1 To last - first + 1
            valuelist(ii) = values(ii + first - 1)
        Next ii


    End Sub

    Public Sub trimtosize()
        ReDim Preserve keys(members - 1)
        ReDim Preserve values(members - 1)
        Array.Sort(keys, values)
        issorted = True
    End Sub

    Public Sub trimtovalue()
        ReDim Preserve keys(members - 1)
        ReDim Preserve values(members - 1)
        ' Sorts by value, carrying the keys along. The property set below clears issorted.
        Array.Sort(values, keys)
        isvaluesorted = True
    End Sub
    Public Sub getdupkeys(ByRef caller As Object, ByRef keyarray() As String, ByRef occarray() As Integer, _
                           Optional ByVal string1 As String = "", Optional ByVal string2 As String = "", _
                              Optional ByVal string3 As String = "")
        Dim thiskey As String
        Dim occurrences As Integer
        thiskey = ""
        ReDim keyarray(0)
        ReDim occarray(0)
        If Not issorted Then trimtosize()

        Dim i, ii As Integer
        ' Each key is counted against all later keys. The last key is only counted as a follower,
        ' never as the start of a count.
        For i = 0 To keys.GetUpperBound(0) - 1
            ' Progress is reported every 100 keys. With an upper bound of 999, i = 500 shows
            ' Int(500/999*100) = 50%.
            If Int(i / 100) * 100 = i Then logsstatusbarupd(string1, string2, string3 & (Int(i / keys.GetUpperBound(0) * 100)).ToString & "%")

            thiskey = keys(i)

            For ii = 0 To keyarray.GetUpperBound(0)
                ' A blank thiskey marks a key already reported so it is skipped. Blank keys are
                ' therefore never reported.
                If thiskey = keyarray(ii) Then thiskey = "" : Exit For
            Next
            If thiskey = "" Then Continue For
            occurrences = 1
            For ii = i + 1 To keys.GetUpperBound(0)
                If thiskey = keys(ii) Then occurrences += 1
            Next
            If occurrences > 1 Then
                ReDim Preserve keyarray(keyarray.GetUpperBound(0) + 1)
                ReDim Preserve occarray(occarray.GetUpperBound(0) + 1)
                keyarray(keyarray.GetUpperBound(0)) = thiskey
                occarray(occarray.GetUpperBound(0)) = occurrences
            End If

        Next
    End Sub
    Protected Sub dispose()
        keys = Nothing
        values = Nothing
    End Sub

End Class

Public Class myiisl
    ' A class to provide replacement for the c# dsn structure 2 IntList.
    ' Sequential int32 Key + int32 value type
    ' with BinarySearchf, indexof, and sorting capabilities using C#- like syntax.

    ' Similar to the VB array or collection, except that it allows a dsn approach to:
    ' indexofkey performing a binary search (requires Append and sorting),
    ' also removal by key (drop )
    ' also sorts on keys
    Private keys() As Integer
    Private values() As Integer 'In this build corresponds to the integer associated with teh Value
    Private issorted As Boolean
    Private members As Integer
    Sub initialise()

        issorted = False
        members = 0
    End Sub

    Public Property capacity() As Integer
        Get
            Return keys.Length
        End Get
        Set(ByVal Value As Integer)
            ReDim Preserve keys(Value - 1)
            ReDim Preserve values(Value - 1)
        End Set
    End Property
    Public ReadOnly Property count() As Integer
        Get
            Return members
        End Get
    End Property

    Public Sub add(ByRef key As Integer, ByRef value As Integer)
        members += 1
        Try
            keys(members - 1) = key
        Catch
            ReDim Preserve keys(members + 1000)
            ReDim Preserve values(members + 1000)

            keys(members - 1) = key
        Finally
            values(members - 1) = value
            issorted = False
        End Try

    End Sub

    Public Function getbyindex(ByRef index As Integer) As Integer
        Return values(index)
    End Function

    Public Function indexofkey(ByRef key As Integer) As Integer
        If Not issorted Then trimtosize()
        indexofkey = Array.BinarySearch(keys, key)
        Return indexofkey
    End Function

    Public Sub listofvaluesforkey(ByRef key As Integer, ByRef valuelist() As Integer)
        Dim quitflag As Boolean
        Dim first, last, index As Integer
        index = indexofkey(key)
        If index < 0 Or index > members Then
            ReDim valuelist(0)
            Exit Sub
        End If
        last = index
        quitflag = True
        While index > 0 And quitflag
            If keys(index - 1) = key Then
                index -= 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        first = index

        quitflag = True
        While last < members - 1 And quitflag
            If keys(last + 1) = key Then
                last += 1
                quitflag = True
            Else
                quitflag = False
            End If
        End While
        ReDim valuelist(last - first + 1)
        Dim ii As Integer
        For ii = 1 To last - first + 1
            valuelist(ii) = values(ii + first - 1)
        Next ii


    End Sub

    Public Sub trimtosize()
        ReDim Preserve keys(members - 1)
        ReDim Preserve values(members - 1)
        Array.Sort(keys, values)
        issorted = True
    End Sub

End Class

Public Class class_ini
    Const modnum As Integer = 10
    ' General read and write utilities associated with an INI file. See readme for form


    Private fnameopened As String = "No file opened yet" 'triggers an initial read
    Structure iniitem
        Dim varname As String
        Dim varvalue As String
    End Structure
    Structure inistringarrayitem
        Dim varname As String
        Dim varvalue() As String
    End Structure
    ''' <summary>
    ''' Both arrays are 1-based: slot 0 is unused, and numvars and numstringarrayvars give the upper
    ''' bounds.
    ''' </summary>
    Private items() As iniitem
    Private stringarrayitems() As inistringarrayitem
    Private numvars As Integer
    Private numstringarrayvars As Integer
    Private iniimageread As Boolean = False

    ReadOnly Property name() As String

        Get
            Return "INI handler " + fnameopened
        End Get

    End Property
    ''' <summary>
    ''' When a different file name arrives after a file was read, the current image is saved to the
    ''' old file and the new one is read on the next access. Before any read nothing is saved.
    ''' </summary>
    Private Sub checkfilenames(ByVal fnamecalled As String)
        'Once the calling program has been rewritten to use setvalue and getvalue then this should not arise
        ' Saves prior to program end, do not use in final version
        If fnameopened <> fnamecalled And iniimageread Then
            saveini(fnameopened)
            iniimageread = False
            fnameopened = fnamecalled
        End If
    End Sub


    Public Function getvalue(ByVal qvarname As String, ByVal fnameini As String) As String
        Dim varnamevalue As String
        Dim ii As Integer

        checkfilenames(fnameini) 'eliminate calling programs which are using global definitions
        If Not iniimageread Then readini(fnameini) 'set variables

        ' Returns Nothing for an absent name. If a name appears twice, the first match wins.
        If numvars = 0 Then Return Nothing
        For ii = 1 To numvars
            If items(ii).varname = qvarname Then
                varnamevalue = items(ii).varvalue 'ie returned value is the value of the variable if it exists.
                Return (varnamevalue)
            End If
        Next ii
        Return Nothing
    End Function
    Public Function setvalue(ByVal qvarname As String, ByRef qvarvalue As String, ByVal fnameini As String) As Boolean 'returns success/failure
        Dim ii As Integer
        Dim upgrade As Boolean
        checkfilenames(fnameini) 'eliminate calling programs which are using global definitions
        If Not iniimageread Then readini(fnameini) 'set variables
        upgrade = False
        For ii = 1 To numvars
            If items(ii).varname = qvarname Then
                items(ii).varvalue = qvarvalue
                upgrade = True
                Exit For
            End If
        Next ii
        If Not upgrade Then
            numvars += 1
            ReDim Preserve items(numvars)
            items(numvars).varvalue = qvarvalue
            items(numvars).varname = qvarname
        End If
        ' Every change rewrites the whole file.
        saveini(fnameini)
        Return True
    End Function
    Public Function getstringarrayvalues(ByVal qvarname As String, ByVal fnameini As String) As String()
        Dim ii As Integer

        checkfilenames(fnameini) 'eliminate calling programs which are using global definitions
        If Not iniimageread Then readini(fnameini) 'set variables

        If numstringarrayvars = 0 Then Return Nothing

        For ii = 1 To numstringarrayvars
            If stringarrayitems(ii).varname = qvarname Then
                Return (stringarrayitems(ii).varvalue)
            End If
        Next ii
        Return Nothing
    End Function
    Public Function setstringarrayvalues(ByVal qvarname As String, ByRef qvarvalue As String(), ByVal fnameini As String) As Boolean 'returns success/failure
        Dim ii As Integer
        Dim upgrade As Boolean
        checkfilenames(fnameini) 'eliminate calling programs which are using global definitions
        If Not iniimageread Then readini(fnameini) 'set variables
        upgrade = False
        For ii = 1 To numstringarrayvars
            If stringarrayitems(ii).varname = qvarname Then
                stringarrayitems(ii).varvalue = qvarvalue
                upgrade = True
                Exit For
            End If
        Next ii
        If Not upgrade Then
            ReDim Preserve stringarrayitems(numstringarrayvars + 1)

            numstringarrayvars += 1
            stringarrayitems(numstringarrayvars).varvalue = qvarvalue
            stringarrayitems(numstringarrayvars).varname = qvarname
        End If
        saveini(fnameini)
        Return True
    End Function
    Private Sub readini(ByVal fnameini As String)

        Dim ii, jj, numvalues As Integer

        ' If the file cannot be opened, the reads below fail, the Catch shows the message and both
        ' counts stay 0. A missing file thus yields an empty image, which the first setvalue
        ' writes out.
        Try
            FileOpen(fnumini, fnameini, OpenMode.Input)
        Catch
            numvars = 0
            numstringarrayvars = 0
            FileClose(fnumini)
            iniimageread = True
            fnameopened = fnameini
        End Try

        Try
            numvars = LineInput(fnumini)
            ReDim items(numvars)

            For ii = 1 To numvars
                items(ii).varname = (LineInput(fnumini))
                items(ii).varvalue = (LineInput(fnumini))
            Next ii
            numstringarrayvars = 0 'authomatic initialisation if string array variables do not exist
            ' Files without the string-array section end here, and the count then defaults to 0.
            Try
                numstringarrayvars = (LineInput(fnumini))
            Catch
                numstringarrayvars = 0
            End Try
            ReDim stringarrayitems(numstringarrayvars)

            For ii = 1 To numstringarrayvars
                stringarrayitems(ii).varname = (LineInput(fnumini))
                ' The stored number is the upper bound, so numvalues+1 lines follow; 2 means three
                ' values.
                numvalues = Val(LineInput(fnumini))
                ReDim stringarrayitems(ii).varvalue(numvalues)
                For jj = 0 To numvalues
                    stringarrayitems(ii).varvalue(jj) = LineInput(fnumini)
                Next jj
            Next ii
            Exit Sub
        Catch
            MsgBox(" Uw oude INI-bestand bevat fouten of bestaat niet. Het programma opent een nieuw: " + fnameini)

            numvars = 0
            numstringarrayvars = 0
            Exit Sub ' the actual variables do not yet exist and are first created by teh call to setvalue()
        Finally
            FileClose(fnumini)
            iniimageread = True
            fnameopened = fnameini
        End Try

    End Sub
    ''' <summary>
    ''' The layout must match readini: the count, name/value pairs, the string-array count, then for
    ''' each array its name, upper bound and values.
    ''' </summary>
    Public Sub saveini(ByVal fnameini As String)
        ' This routine saves the current image to the INI file.
        ' Note that FileOpen using Openmode.output Kills ony existing file with this NAME
        ' SaveIni is not called in this implementation unless called by GetValue
        ' The PrintLine avoids the addition of trailing spaces
        Dim ii, jj As Integer

        Try
            ' Output mode replaces any existing file of this name.
            FileOpen(fnumini, fnameini, OpenMode.Output)


            PrintLine(fnumini, numvars)
            For ii = 1 To numvars
                PrintLine(fnumini, items(ii).varname)
                PrintLine(fnumini, items(ii).varvalue)
            Next ii

            PrintLine(fnumini, numstringarrayvars)
            For ii = 1 To numstringarrayvars
                PrintLine(fnumini, stringarrayitems(ii).varname)
                PrintLine(fnumini, stringarrayitems(ii).varvalue.GetUpperBound(0))
                For jj = 0 To stringarrayitems(ii).varvalue.GetUpperBound(0)
                    PrintLine(fnumini, stringarrayitems(ii).varvalue(jj))
                Next jj
            Next ii
        Catch
            MsgBox(varinlitteral(taalfile.getvalue(("_Invalidindialect"), Nothing), fnameini))
        Finally
            FileClose(fnumini)
        End Try
    End Sub
End Class

Public Structure birtdata
    Dim bdate As Date
    Dim seqno As Integer
End Structure
