Partial Module subs_misc

    ''' <summary>
    ''' Removes from a and b the level-1 blocks (the level-1 line with its deeper lines) that the
    ''' other list also holds, so each keeps only its differences: an upper bound of 0 afterwards
    ''' means nothing differed. Level-0 lines are always removed; element 0 is not used. With mode ""
    ''' the blocks of a kind flagged in commonskips are not compared: they are left out of both
    ''' lists, as no difference; with "nofilter" every block is compared.
    ''' </summary>
    Public Sub calcdiv(ByRef a() As gedcomrec, ByRef b() As gedcomrec, Optional ByVal mode As String = "")
        Dim scana(a.GetUpperBound(0)) As Int32
        Dim scanb(b.GetUpperBound(0)) As Int32
        Dim i, j, k, na, nb As Integer
        For j = 1 To b.GetUpperBound(0)
            If b(j).level = 1 AndAlso notcompared(b(j).tag, mode) Then markblock(b, scanb, j)
        Next
        For i = 1 To a.GetUpperBound(0)
            If a(i).level = 1 Then
                na = markblock(a, scana, i, notcompared(a(i).tag, mode))
                ' Each block of b is paired at most once, so a block held twice in a and once
                ' in b leaves one copy in a.
                For j = 1 To b.GetUpperBound(0)
                    If scana(i) <> 99 And b(j).level = 1 And scanb(j) <> 99 Then
                        nb = markblock(b, scanb, j, False)
                        k = 0
                        While k < na AndAlso na = nb AndAlso a(i + k).level = b(j + k).level _
                            AndAlso a(i + k).tag = b(j + k).tag AndAlso a(i + k).data = b(j + k).data
                            k += 1
                        End While
                        If k = na And na = nb Then
                            markblock(a, scana, i)
                            markblock(b, scanb, j)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        removebyblock(a, scana)
        removebyblock(b, scanb)
        For i = a.GetUpperBound(0) To 1 Step -1
            If a(i).level = 0 Then removegedcomrec(a, i)
        Next
        For j = b.GetUpperBound(0) To 1 Step -1
            If b(j).level = 0 Then removegedcomrec(b, j)
        Next
    End Sub

    ''' <summary>
    ''' The length of the block that starts at level-1 line i; with mark, its lines get 99 in scan,
    ''' the mark removebyblock removes.
    ''' </summary>
    Private Function markblock(recs() As gedcomrec, scan() As Int32, i As Integer, Optional mark As Boolean = True) As Integer
        markblock = 1
        While i + markblock <= recs.GetUpperBound(0) AndAlso recs(i + markblock).level > 1
            markblock += 1
        End While
        If mark Then
            For k As Integer = i To i + markblock - 1
                scan(k) = 99
            Next
        End If
    End Function

    ''' <summary>
    ''' True when calcdiv leaves a level-1 tag out. The flags as dodupin1a names them
    ''' (subs_misc.vb:98-101): 9 parents, 10 husband or wife used as parent, 11 double families,
    ''' 12 double children.
    ''' </summary>
    Private Function notcompared(tag As Byte, mode As String) As Boolean
        If mode = "nofilter" Then Return False
        Select Case tag
            Case gedtags.TFAMC : Return commonskips(9)
            Case gedtags.THUSB, gedtags.TWIFE : Return commonskips(10)
            Case gedtags.TFAMS : Return commonskips(11)
            Case gedtags.TCHIL : Return commonskips(12)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The percentage (0-100) of the relevant data of person i in dsn1 and person j in dsn2 that
    ''' agree. Relevant are the search criteria getpotentials finds candidates with: 1 name, 2
    ''' sex, 3 birth (or christening) date, 4 birth place, 7 death date, 8 death place and 13 name
    ''' with the parents' names; each is compared as getsearchstring keys it, and only when both
    ''' persons have it.
    ''' </summary>
    Public Function calcmatch(ByVal i As Integer, ByVal j As Integer, ByVal dsn1 As Integer, ByVal dsn2 As Integer) As Integer
        Dim s1, s2 As String
        Dim compared As Integer = 0
        Dim equal As Integer = 0
        For Each crit As Integer In New Integer() {1, 2, 3, 4, 7, 8, 13}
            Dim eq(20) As Boolean
            eq(crit) = True
            s1 = gsets.dc(dsn1).getsearchstring(i, eq)
            s2 = gsets.dc(dsn2).getsearchstring(j, eq)
            If s1 <> "" And s2 <> "" Then
                compared += 1
                If s1.ToUpper = s2.ToUpper Then equal += 1
            End If
        Next
        ' Sex always gives a key ("U" when unknown), so compared is at least 1.
        Return 100 * equal \ compared
    End Function

    ''' <summary>
    ''' True when persons i and j of one set are brothers or sisters: the same father and the
    ''' same mother (fatherid and motherid, set from the FAMC family by multipleparents), with at
    ''' least one of them known. Ids of two different sets say nothing about each other, so
    ''' persons from different sets are never brothers or sisters here.
    ''' </summary>
    Public Function brosys(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer, ByVal dsn2 As Integer) As Boolean
        If dsn <> dsn2 Then Return False
        With gsets.dc(dsn)
            If .pers(i).fatherid = "" And .pers(i).motherid = "" Then Return False
            Return .pers(i).fatherid = .pers(j).fatherid And .pers(i).motherid = .pers(j).motherid
        End With
    End Function
End Module
