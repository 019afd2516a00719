' Holds one GEDCOM record block as an array of parsed lines. Lines are indexed from 1 and slot 0
' is left unused, so numrecords is simply the array's upper bound. The default records property
' turns lines back into GEDCOM text, or takes text or parsed records; fillrec parses text input,
' and a negative index means the whole block at once. change rewrites data fields that match one
' of two alternative values for a given tag. analyse derives the block id from its first line and
' reformats dates when called under gedcom_in. Two small structures at the end describe an FTW
' schema entry and an opened source file.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Partial Public Structure gedcomset
    Partial Public Structure refrecords
        Public id As String
        Public origid As String
        Public recs() As commonconstandstrucs.gedcomrec
        ''' <summary>
        ''' Returns the upper bound of recs, which is also the line count because slot 0 is unused;
        ''' with no array the getter falls through and returns 0.
        ''' </summary>
        Public Property numrecords() As Integer
            Get
                If Not (recs Is Nothing) Then
                    Return recs.GetUpperBound(0)
                End If
            End Get
            Set(ByVal Value As Integer)
                ' Setting the count resizes recs and keeps its contents: a larger value grows it,
                ' an equal one does nothing, a smaller non-negative one truncates, and a negative
                ' one throws. Example: with upper bound 5, setting 8 adds empty slots 6 to 8, and
                ' setting 3 drops slots 4 and 5.
                Try '### enlarging
                    Select Case value
                        Case Is > recs.GetUpperBound(0)
                            ReDim Preserve recs(Value)
                            Exit Property
                        Case Is = recs.GetUpperBound(0)
                            Exit Property
                        Case Is < 0
                            Throw New IndexOutOfRangeException
                        Case Else
                            ReDim Preserve recs(Value)
                    End Select
                Catch e As NullReferenceException
                    ReDim recs(Value)
                Catch e As Exception
                    Throw New Exception(e.Message)
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Appends after the current last slot; recs must already exist, because GetUpperBound on
        ''' Nothing throws.
        ''' </summary>
        Public Sub recsadd(ByVal value As commonconstandstrucs.gedcomrec)
            ReDim Preserve recs(recs.GetUpperBound(0) + 1)
            recs(recs.GetUpperBound(0)) = value
        End Sub
        ''' <summary>
        ''' An index of 0 or more reads or writes one line, and an index one past the end appends. A
        ''' negative index reads or writes the whole block as an array whose element 0 is ignored.
        ''' </summary>
        Default Public Property records(ByVal recnum As Integer) As Object
            Get
                Dim i As Integer
                Dim k As String()
                Select Case recnum
                    Case Is > numrecords
                        Throw New IndexOutOfRangeException
                    Case Is < 0
                        If numrecords = 0 Then Return Nothing
                        ReDim k(numrecords)
                        k(0) = Nothing
                        For i = 1 To numrecords
                            ' Lines with no data stay Nothing in the returned array, so positions
                            ' still match recs.
                            If recs(i).data Is Nothing Then Continue For
                            Dim h As Integer = i
                            If recs(h).level = 0 Then
                                ' Level-0 lines put the data before the tag, as GEDCOM puts the
                                ' cross-reference id before the record type. Mid$ from position 2
                                ' drops the first letter of the enum name, so TDATE prints as
                                ' DATE.
                                k(i) = (recs(h).level.ToString + " " + recs(h).data + " " + Mid$([Enum].GetName(GetType(commonconstandstrucs.gedtags), recs(h).tag), 2))
                            Else
                                ' Deeper lines print level, tag, then data; level 2 with TDATE and
                                ' data "1 JAN 1900" gives "2 DATE 1 JAN 1900".
                                k(i) = (recs(h).level.ToString + " " + Mid$([Enum].GetName(GetType(commonconstandstrucs.gedtags), recs(h).tag), 2) + " " + recs(h).data)
                            End If
                        Next
                        Return k
                    Case Else
                        Dim h As Integer = recnum
                        ' This branch also covers index 0, so the unused slot 0 can be read as
                        ' well.
                        If recs(recnum).data Is Nothing Then Return Nothing
                        If recs(h).level = 0 Then
                            Return (recs(h).level.ToString + " " + recs(h).data + " " + Mid$([Enum].GetName(GetType(commonconstandstrucs.gedtags), recs(h).tag), 2))
                        Else
                            Return (recs(h).level.ToString + " " + Mid$([Enum].GetName(GetType(commonconstandstrucs.gedtags), recs(h).tag), 2) + " " + recs(h).data)
                        End If
                End Select
            End Get
            Set(ByVal Value As Object)
                Dim k As Integer
                Dim i As Integer
                Dim l As String
                Select Case recnum
                    Case Is > numrecords
                        ' Appending works even on an empty block because the numrecords setter
                        ' creates the array; with no recs, records(1) = text gives recs(0..1) and
                        ' parses the text into recs(1).
                        If recnum = numrecords + 1 Then
                            numrecords = numrecords + 1
                            ReDim Preserve recs(numrecords)
                            ' The runtime type name picks the path: a String is parsed by fillrec
                            ' into the slot, and anything else is cast to gedcomrec.
                            If value.GetType.ToString = "System.String" Then
                                l = CType(value, String)
                                fillrec(l, recs(recnum))
                                value = l
                            Else
                                recs(recnum) = CType(value, commonconstandstrucs.gedcomrec)
                            End If
                        Else
                            Throw New IndexOutOfRangeException
                        End If
                    ' A negative index replaces the whole block: recs is resized to the incoming
                    ' array's bound and filled from index 1, so element 0 of the input is never
                    ' copied. Option Strict Off lets these late-bound calls on Object compile.
                    Case Is < 0
                        With Me
                            ReDim Preserve .recs(value.getupperbound(0))
                            .numrecords = value.getupperbound(0)
                        End With
                        If value.GetType.ToString = "System.String[]" Then
                            For i = 1 To CType(value, Object).getupperbound(0)
                                l = CType(value(i), String)
                                fillrec(l, recs(i))
                                value(i) = l
                            Next
                        Else
                            For k = 1 To value.getupperbound(0)
                                recs(k) = CType(value(k), commonconstandstrucs.gedcomrec)
                            Next
                        End If
                    Case Else
                        If value.GetType.ToString = "System.String" Then
                            l = CType(value, String)
                            fillrec(l, recs(recnum))
                            value = l
                        Else
                            recs(recnum) = CType(value, commonconstandstrucs.gedcomrec)
                        End If
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Looks at every line whose tag is Labelint. Data equal to text1 or Text2 is swapped to
        ''' the other value when the matching option is "gebruiken", and otherwise to Text3 when
        ''' optie3 is "gebruiken". Example: text1 "A", Text2 "B", optie2 "gebruiken" turns data "A"
        ''' into "B". Data "B" with optie1 empty and optie3 "gebruiken" becomes Text3. Only
        ''' whole-string matches count.
        ''' </summary>
        Public Sub change(ByVal dsn As Integer, ByVal Labelint As Integer, ByVal text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal optie1 As String, ByVal optie2 As String, ByVal optie3 As String)
            Dim i As Integer
            Dim tekst As String
            If recs Is Nothing Then Exit Sub
            For i = 1 To numrecords
                If recs(i).tag = Labelint Then
                    tekst = recs(i).data
                    If tekst = text1 Then
                        If optie2 = "gebruiken" Then
                            recs(i).data = Text2
                        Else
                            ' optie3 may be Nothing, meaning there is no third choice.
                            If Not optie3 Is Nothing Then
                                If optie3 = "gebruiken" Then recs(i).data = Text3
                            End If
                        End If
                    ElseIf tekst = Text2 Then
                        If optie1 = "gebruiken" Then
                            recs(i).data = text1
                        Else
                            If Not optie3 Is Nothing Then
                                If optie3 = "gebruiken" Then recs(i).data = Text3
                            End If
                        End If
                    End If
                End If
            Next i
        End Sub
        Public Sub analyse(ByVal dsn As Integer)
            Dim i As Integer
            ' recs(1) must exist. For a first line with data "@I1@" and tag INDI, the id becomes
            ' "@I1@ INDI".
            id = recs(1).data + " " + Mid$([Enum].GetName(GetType(commonconstandstrucs.gedtags), recs(1).tag), 2)
            origid = id
            For i = 1 To recs.GetUpperBound(0)
                Select Case recs(i).tag
                    Case commonconstandstrucs.gedtags.TDATE
                        ' Dates are only reformatted when the call stack contains
                        ' gedcom_in. The block id goes to formatdate as context text.
                        If Environment.StackTrace.ToLower.IndexOf("gedcom_in") > 0 Then
                            recs(i).data = formatdate(recs(i).data, True, "Blok dat start met " + id)
                        End If
                End Select
            Next
        End Sub
    End Structure
    ''' <summary>
    ''' Pairs combined level text with a note text.
    ''' </summary>
    Public Structure ftwschema
        Public combinedlevels As String
        Public notetext As String
    End Structure
    ''' <summary>
    ''' Describes one opened input file: its names, encoding details and VB file channel.
    ''' </summary>
    Private structure sourcefile
        Dim name As String
        Dim type As Integer 'encodingsnummer (zie commondeclarations
        Dim dialect As String
        Dim destination As String
        Dim channel As Integer 'filenumber assigned in vb at opening of file
        Dim shortname As String
        Dim encoding As String 'oorspronkelijke encoding als die niet veranderd is
    End Structure

End Structure
