Imports gedcompare_7._3.commonconstandstrucs
Imports System.IO
Imports gedcompare_7._3.subs_misc
Imports gedcompare_7._3.gedcomstuff
Imports gedcompare_7._3.languagestuff
Imports gedcompare_7._3.gedcomset
Imports gedcompare_7._3.gedcomsetmatchstrucs
Imports gedcompare_7._3.gedcomsetposstruc

Partial Public Structure gedcomset


    Partial Public Structure persrecords

        ''..... read when loading from file.....
        '''''''''''''''''''''''''
        'new 6 8 06 to help with final MERGE after matching of header info and version of file that may be being used

        '  the birth date minus 120 (so will either be the actual birthdate, the estimated birthdate, 120 years before death date or 
        ' death date minus 120 years (if only this date is known). So in an annual report, the enquired date should be the year
        ' minus 120 years for each person and this is the minimum year that the person should have been seen (had they lived that long).
        ' If they haven't been seen after this date, then they are either not alive or possibly not seen.

        Public Sub addparentsandchildern(ByVal dsn As Object)
            Dim famcctr As Integer
            Dim famcnum As Integer
            Dim famcchildctr As Integer
            Dim famcparctr As Integer
            Dim famcparnum As Integer
            Dim famsctr As Integer
            Dim famsnum As Integer
            Dim famschildctr As Integer
            Dim famsspousectr As Integer
            Dim famsspousenum As Integer

            'mark for filtering all the famc or children in a family if this individual self is marked, as well
            'as his parents and spouses
            ' if this one is to be filtered in, we need to be sure that all his childrens families and parents are so too
            With Me
                ' Each loop sets flags only to True and never clears them, so calling this again
                ' is harmless. It reaches one step out only: relatives of relatives are not marked
                ' here.
                For famcctr = 1 To .numrecords
                    ' A FAMC family is one where this person is a child, so marking its children
                    ' marks this person's siblings, this person included.
                    If .recs(famcctr).tag = gedtags.TFAMC Then
                        famcnum = gsets.dc(dsn).decodefamsnum(recs(famcctr).data, False)
                        If (famcnum > 0) Then
                            With gsets.dc(dsn).fams(famcnum) : .filtered = True
                                For famcchildctr = 1 To .chilcnt
                                    If (.chilid(famcchildctr) <> "") Then
                                        If gsets.dc(dsn).decodepersnum(.chilid(famcchildctr), False) > 0 Then
                                            gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.chilid(famcchildctr), False)).filtered = True
                                        End If
                                    End If
                                Next
                            End With
                        End If
                    End If
                Next famcctr
                'the parents
                For famcparctr = 1 To .numrecords
                    If .recs(famcparctr).tag = gedtags.TFAMC Then
                        famcparnum = gsets.dc(dsn).decodefamsnum(recs(famcparctr).data, False)
                        If (famcparnum > 0) Then
                            With gsets.dc(dsn).fams(famcparnum) : .filtered = True
                                If (.husbid <> "") Then
                                    If gsets.dc(dsn).decodepersnum(.husbid, False) > 0 Then
                                        gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.husbid, False)).filtered = True
                                    End If
                                End If
                                If .wifeid <> "" Then
                                    If gsets.dc(dsn).decodepersnum(.wifeid, False) > 0 Then
                                        gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.wifeid, False)).filtered = True
                                    End If
                                End If
                            End With
                        End If
                    End If
                Next famcparctr
                ' A FAMS family is one where this person is a spouse, so its children are this
                ' person's own children.
                For famsctr = 1 To .numrecords
                    If .recs(famsctr).tag = gedtags.TFAMS Then
                        famsnum = gsets.dc(dsn).decodefamsnum(recs(famsctr).data, False)
                        If (famsnum > 0) Then
                            With gsets.dc(dsn).fams(famsnum) : .filtered = True
                                For famschildctr = 1 To .chilcnt
                                    If .chilid(famschildctr) <> "" Then
                                        If gsets.dc(dsn).decodepersnum(.chilid(famschildctr), False) > 0 Then
                                            gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.chilid(famschildctr), False)).filtered = True
                                        End If
                                    End If
                                Next
                            End With
                        End If
                    End If
                Next famsctr
                ' the spouses
                For famsspousectr = 1 To .numrecords
                    If .recs(famsspousectr).tag = gedtags.TFAMS Then
                        famsspousenum = gsets.dc(dsn).decodefamsnum(recs(famsspousectr).data, False)
                        If (famsspousenum > 0) Then
                            With gsets.dc(dsn).fams(famsspousenum) : .filtered = True
                                If (.husbid <> "") Then
                                    If gsets.dc(dsn).decodepersnum(.husbid, False) > 0 Then
                                        gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.husbid, False)).filtered = True
                                    End If
                                End If
                                If .wifeid <> "" Then
                                    If gsets.dc(dsn).decodepersnum(.wifeid, False) > 0 Then
                                        gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(.wifeid, False)).filtered = True
                                    End If
                                End If
                            End With
                        End If
                    End If
                Next famsspousectr


            End With

        End Sub
        Public Sub makecopy(ByRef target As persrecords, ByVal dsn As Integer) 'ignores setting the positional record info
            With Me
                ' Any Clone on a field that is Nothing raises an error, and Resume Next skips only
                ' that assignment, so the target keeps whatever it already held in that field
                ' instead of getting Nothing.
                On Error Resume Next
                target.bestmatchid = .bestmatchid.Clone
                target.bestmatchvalue = .bestmatchvalue
                target.fatherid = .fatherid.Clone
                target.motherid = .motherid.Clone
                target.needscanningforredundancy = .needscanningforredundancy
                target.hasfamc = .hasfamc
                target.hasfams = .hasfams
                target.rin = .rin.Clone
                target.refn = .refn.Clone
                target.rfn = .rfn.Clone
                target.id = .id.Clone
                target.output_seq_num = .output_seq_num
                target.filtered = .filtered

                target.resolved = .resolved
                target.name = .name.Clone
                target.nick = .nick.Clone
                target.sex = .sex.Clone
                target.birtdate = .birtdate.Clone
                target.birtplac = .birtplac.Clone
                target.chrdate = .chrdate.Clone
                target.chrplac = .chrplac.Clone
                target.deatdate = .deatdate.Clone
                target.deatplac = .deatplac.Clone
                target.buridate = .buridate.Clone
                target.buriplac = .buriplac.Clone
                target.isdead = .isdead
                target.persagebeingcalculated = .persagebeingcalculated
                target.notsameas = .notsameas

                target.maybesameas = .maybesameas
                target.origid = .origid.Clone

                target.abirtdate = .abirtdate.Clone
                target.adeatdate = .adeatdate.Clone
                target.adeatplac = .adeatplac.Clone
                target.cbirtdate = .cbirtdate

                target.cdeatdate = .cdeatdate

                target.cabirtdate = .cabirtdate

                target.cadeatdate = .cadeatdate

                target.cchrdate = .cchrdate

                target.cburidate = .cburidate


                target.vnwimdex = .vnwimdex.Clone
                target.anwimdex = .anwimdex.Clone
                target.abirtplac = .abirtplac.Clone
                target.wabirtplac = .wabirtplac.Clone
                target.wadeatplac = .wadeatplac.Clone
                target.wbirtplac = .wbirtplac.Clone
                target.wburiplac = .wburiplac.Clone
                target.wchrplac = .wchrplac.Clone
                ' Array.Clone gives the target its own array, so resizing or replacing one
                ' person's records later does not resize the other's.
                target.recs = .recs.Clone
                target.calcminage = .calcminage
                target.wdeatplac = .wdeatplac.Clone
                target.marrdates = .marrdates.Clone
                ' Error trapping is switched back on before analyse, so failures inside analyse
                ' reach the caller instead of being skipped.
                On Error GoTo 0
                target.analyse(dsn)
            End With
        End Sub

        ''' <summary>
        ''' returns the first word of the persons name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property firstname As String
            Get
                With Me
                    ' if format is John/Smith
                    If Left(.name, 1) <> "/" Then
                        If Right(.name, 1) = "/" Then
                            ' IndexOf is 0-based, so it equals the number of characters before the
                            ' first slash: "John/Smith/" gives 4, and Left returns "John".
                            Return Left(.name, name.IndexOf("/")) ' handles John/ Smith for example, for given names only
                        Else
                            Return .name
                        End If

                    Else
                        Return ""
                    End If
                End With
            End Get
        End Property
        Public ReadOnly Property earliestmardate As Date

            Get
                With Me
                    ' Nothing as a Date is the default value, so an unset cabirtdate gives back
                    ' the default value rather than a date 13 years on.
                    If .cabirtdate = Nothing Then Return Nothing
                    Return DateAdd(DateInterval.Year, 13, .cabirtdate)
                End With
            End Get
        End Property

        ''' <summary>
        ''' returns an integer array of marriage dates for this person, in order and calculates it
        ''' if it is not already in persrecords structure
        ''' </summary>
        ''' <param name="dsn"></param>
        ''' <value>an integer array of marriage years or nothing if no marriages</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property marrperiod(ByVal dsn As Integer) As Integer()
            Get
                With Me
                    ' marrdates works as a cache: once it holds years it is returned as is, and
                    ' this record's FAMS links are not read again.
                    If marrdates Is Nothing Then
                        If .hasfams Then
                            For Each myrec As gedcomrec In .recs
                                If myrec.tag = gedtags.TFAMS AndAlso gsets.dc(dsn).decodefamsnum(myrec.data, False) > 0 Then
                                    For Each myrec2 As gedcomrec In gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(myrec.data, False)).recs
                                        With myrec2
                                            If .tag = gedtags.TDATE Then
                                                If marrdates Is Nothing Then
                                                    ReDim marrdates(0)
                                                Else
                                                    ReDim Preserve marrdates(marrdates.GetUpperBound(0) + 1)
                                                End If
                                                marrdates(marrdates.GetUpperBound(0)) = calcdate(.data).Year
                                            End If
                                        End With
                                    Next
                                End If
                            Next
                            ' Years sort ascending and duplicates are kept, so marriages found in
                            ' the order 1850, 1832 come back as {1832, 1850}.
                            If marrdates IsNot Nothing Then Array.Sort(marrdates)
                            ' If this person has FAMS links but no marriage date is found,
                            ' marrdates stays Nothing and the next call scans again.
                            Return marrdates
                        Else
                            Return Nothing 'no marriage period
                        End If

                    Else
                        Return marrdates
                    End If


                End With

            End Get
        End Property
        Public Property numrecords As Integer
            Get
                ' added 3 July 2007
                If Not (recs Is Nothing) Then
                    ' recs is 1-based: index 0 is never used for a record, so the upper bound is
                    ' the record count.
                    Return recs.GetUpperBound(0)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                Try
                    ' Cases are tested in order. A value between 0 and the current upper bound
                    ' drops the records above it.
                    Select Case value
                        Case Is > recs.GetUpperBound(0)
                            ReDim Preserve recs(value)
                        Case recs.GetUpperBound(0) 'existing size
                            'nothing
                        Case Is < 0
                            Throw New IndexOutOfRangeException
                        Case Else
                            ReDim Preserve recs(value)
                    End Select
                Catch ex1 As NullReferenceException
                    ReDim recs(value)
                Catch ex As Exception
                    ' Any other failure, including the IndexOutOfRangeException for a negative
                    ' value, reaches the caller as a plain Exception carrying only the message.
                    Throw New Exception(ex.Message)
                End Try

                'end added 3 July 2007

            End Set
        End Property

        ReadOnly Property expname(Optional ByVal addgedcomid As Boolean = False) As String
            Get
                Dim outstr As String
                If addgedcomid = True Then
                    ' With the id the text ends in two spaces, not "(", so the bracket is always
                    ' kept.
                    outstr = unslash(name) & " (" & id & "  "  ' ' two spaces
                Else
                    outstr = unslash(name) & " ("
                End If

                Dim ctr As Integer
                For ctr = 1 To numrecords
                    Select Case recs(ctr).tag
                        ' Titles, occupations and religion are added in record order, before any
                        ' birth or baptism part.
                        Case gedtags.TTITL, gedtags.TOCCU, gedtags.TRELI
                            outstr = outstr & recs(ctr).data & ", "
                    End Select
                Next

                ' Born: 

                Dim sixchars As String
                If Not birtdate Is Nothing Then
                    ' "0:00:00" is excluded along with blanks. The christening date is used only
                    ' when birtdate is Nothing, not when it is merely blank.
                    If ((birtdate.Trim <> "")) And ((birtdate.Trim <> "0:00:00")) Then
                        sixchars = Right(outstr, 1)
                        ' A separating comma is added only when the text does not already end in a
                        ' comma or the open bracket.
                        If sixchars = "," Or sixchars = "(" Then
                            outstr = outstr & cDeclares.taalfile.getvalue("_born") & ": " & birtdate
                        Else
                            outstr = outstr & "," & cDeclares.taalfile.getvalue("_born") & ": " & birtdate
                        End If


                        If birtplac Is Nothing Then

                        Else
                            If birtplac.Trim <> "" Then
                                outstr = outstr & " " & birtplac
                            End If
                        End If
                    End If

                Else
                    If Not chrdate Is Nothing Then
                        If chrdate.Trim <> "" Then
                            sixchars = Right(outstr, 1)
                            If sixchars = "," Or sixchars = "(" Then
                                outstr = outstr & cDeclares.taalfile.getvalue("_baptised") & ": " & chrdate
                            Else
                                outstr = outstr & "," & cDeclares.taalfile.getvalue("_baptised") & ": " & chrdate  ' new 11 8 06 
                            End If


                            If chrplac Is Nothing Then

                            Else
                                If chrplac.Trim <> "" Then
                                    outstr = outstr & " " & chrplac
                                End If
                            End If
                        End If
                    Else
                        ' no birtdate or chrdate, so nothing more required
                    End If
                End If

                If Not sex Is Nothing Then
                    ' A sex of "" or " " counts as unknown and adds nothing.
                    If sex <> "" And sex <> " " Then 'new 20130211
                        sixchars = Right(outstr, 1)
                        If sixchars = "," Or sixchars = "(" Then
                            outstr = outstr & sex
                        Else
                            outstr = outstr & "," & " " & sex  '  changed 20110214 added space before sex
                        End If
                    End If
                End If


                'remove last comma of trailing bracket and add end bracket
                sixchars = Right(outstr, 1)
                ' If nothing followed the bracket, removing the last two characters drops the
                ' space and bracket, so a bare name comes back with no brackets. A person with
                ' only sex "M" gives "name (M)".
                If sixchars = "(" Then
                    'remove last two characters of string
                    outstr = Left(outstr, Len(outstr) - 2)
                ElseIf sixchars = "," Then
                    ' replace the comma with a close bracket
                    outstr = Left(outstr, Len(outstr) - 1) & ")"
                Else
                    outstr = outstr & ")"
                End If


                Return outstr
            End Get

        End Property
        Public Sub recsadd(ByVal value As gedcomrec, Optional ByVal location As Integer = 0)
            If location = 0 Then
                If (Not (recs Is Nothing)) Then
                    ReDim Preserve recs(recs.GetUpperBound(0) + 1)
                Else
                    ' The first record goes to index 1, which leaves index 0 empty, in line with
                    ' the 1-based numbering used by numrecords.
                    ReDim recs(1)
                End If
                ' Only tag, level and data are copied into the slot.
                recs(recs.GetUpperBound(0)).tag = value.tag
                recs(recs.GetUpperBound(0)).level = value.level
                recs(recs.GetUpperBound(0)).data = value.data
            Else
                insertgedcomrec(recs, location, -1, 1)
                recs(location).tag = value.tag
                recs(location).level = value.level
                recs(location).data = value.data
            End If
        End Sub

        '''<summary>Provides the Record data associated with the name recnum passed in. If recnum
        ''' is less than zero, all records are returned as a string array, in order. If recnum is zero
        ''' the first record is returned.
        '''</summary>
        '''
        Public Property records(Optional ByVal recnum As Integer = 1) As Object
            Get
                Dim alldata() As String
                Dim outstr As String
                Dim ctr As Integer
                ' A recnum above the count throws. A negative recnum returns every line, with
                ' element 0 set to Nothing.
                Select Case recnum
                    Case Is > numrecords
                        Throw New IndexOutOfRangeException
                    Case Is < 0
                        If numrecords = 0 Then Return Nothing
                        ReDim alldata(numrecords)
                        alldata(0) = Nothing
                        For ctr = 1 To numrecords
                            ' Missing data is written back into recs as "", so reading all lines
                            ' also changes the stored records.
                            If recs(ctr).data Is Nothing Then recs(ctr).data = ""
                            With recs(ctr)
                                If .level = 0 Then
                                    ' Level-0 lines put data before the tag, in the form "0 @id@
                                    ' tag", while other levels put the tag first. Mid(...,2) drops
                                    ' the first character of the enum name, so TTITL is written as
                                    ' TITL.
                                    alldata(ctr) = recs(ctr).level.ToString() & " " & .data & " " & Mid(System.Enum.GetName(GetType(gedtags), .tag), 2)
                                Else
                                    alldata(ctr) = recs(ctr).level.ToString() & " " & Mid(System.Enum.GetName(GetType(gedtags), .tag), 2) & " " & .data
                                End If
                            End With
                        Next
                        Return alldata
                    Case Else
                        With recs(recnum)
                            If Not .data Is Nothing Then
                                If .level = 0 Then
                                    outstr = recs(recnum).level.ToString() & " " & .data & " " & Mid(System.Enum.GetName(GetType(gedtags), .tag), 2)
                                Else
                                    outstr = recs(recnum).level.ToString() & " " & Mid(System.Enum.GetName(GetType(gedtags), .tag), 2) & " " & .data
                                End If
                                Return outstr
                            Else
                                Return Nothing
                            End If
                        End With
                End Select
            End Get
            Set(ByVal Value As Object)
                'Set recnum record to value
                Dim cnt As Integer
                Select Case recnum
                    Case Is > numrecords
                        ' Only the slot just past the end can be added. Any index further out
                        ' throws instead of leaving gaps.
                        If recnum = numrecords + 1 Then
                            ReDim Preserve recs(numrecords + 1)
                            fillrec(Value, recs(recnum))
                        Else
                            Throw New IndexOutOfRangeException
                        End If
                    Case Is < 0
                        ' Value is read as 1-based like recs: its element 0 is ignored.
                        ReDim recs(Value.getupperbound(0))
                        numrecords = Value.getupperbound(0)
                        For cnt = 1 To Value.getupperbound(0)
                            fillrec(Value(cnt), recs(cnt))
                        Next
                    Case Else
                        fillrec(Value, recs(recnum))
                End Select
            End Set
        End Property
        '''<summary> returns true if person is dead, false if not.
        ''' Can also be set.
        ''' </summary> 
        Public Property dead As Boolean
            Get
                Return isdead
            End Get
            Set(ByVal Value As Boolean)
                ' This property and isdead hold the same value.
                isdead = Value
            End Set
        End Property
        '''<summary> returns true if any record of this person reads TYPE LIVING, false otherwise.</summary>
        Public ReadOnly Property typeliv() As Boolean
            Get
                With Me
                    Dim ctr As Integer

                    For ctr = 1 To Me.numrecords
                        ' Only a record whose whole data reads TYPE LIVING matches, in any letter
                        ' case.
                        If .recs(ctr).data IsNot Nothing AndAlso .recs(ctr).data.ToUpper = "TYPE LIVING" Then Return True
                    Next
                    Return False
                End With
            End Get
        End Property

        Public ReadOnly Property lastname As String
            Get
                With Me
                    ' With no slash both calls return -1, and with one slash both find the same
                    ' index, so either case yields "".
                    If .name.IndexOf("/") = .name.LastIndexOf("/") Then Return "" '(none or only one /)
                    If InStr(.name, "/") = 0 Then Return ""
                    ' This takes everything after the first slash except the last character of the
                    ' name, so it expects the name to end with the closing slash: "John /Smith/"
                    ' gives Mid(name, 7, 5) = "Smith".
                    Return Mid(.name, InStr(.name, "/") + 1, Len(.name) - InStr(.name, "/") - 1)
                End With
            End Get
        End Property
        ''' <summary>
        ''' returns the number of years this person has been dead
        ''' </summary>
        ''' <param name="dsn"></param>
        ''' <returns></returns>
        ''' <remarks>if this is less than zero, then both deatdate and buridate are missing or have no year.</remarks>
        Public ReadOnly Property yearsdead(ByVal dsn As Integer) As Integer
            Get
                Dim deldate As Date
                ' In VB, = treats a Nothing string as equal to "", so Nothing, "" and " " all
                ' count as missing here.
                If (deatdate = "" Or deatdate = " ") And (buridate = "" Or buridate = " ") Then
                    Return -1
                Else
                    ' The death date takes precedence and the burial date is used only without it.
                    If deatdate <> "" And deatdate <> " " Then
                        deldate = calcdate(deatdate)
                    Else
                        deldate = calcdate(buridate)
                    End If
                    If deldate.Year = 1 Then Return -1
                    ' Only calendar years are compared: a death in December checked in January of
                    ' the next year already counts as 1.
                    Return Now.Year - deldate.Year
                End If
            End Get
        End Property
        ''' <summary>Returns the age the person would be today, based upon the birth date or,
        ''' failing that, the christening date
        ''' </summary>
        ''' <value></value>
        ''' <returns>Age in 'years'</returns>
        ''' <remarks>If result is zero there was no birth or chr date associated with this person.</remarks>
        Public ReadOnly Property wouldbeage(ByVal dsn As Integer) As Integer
            Get
                Dim deldate As Date
                ' Birth takes precedence over christening, and Nothing, "" and " " all count as
                ' missing.
                If (birtdate = "" Or birtdate = " " Or birtdate Is Nothing) And (chrdate = "" Or chrdate = " " Or chrdate Is Nothing) Then
                    Return 0

                Else
                    If (birtdate <> "" And birtdate <> " " And Not birtdate Is Nothing) Then
                        deldate = calcdate(birtdate)
                    Else
                        deldate = calcdate(chrdate)
                    End If

                    ' Only calendar years are compared, and death is not taken into account.
                    ' Someone born in the current year also gives 0, the same result as having no
                    ' date.
                    Return Now.Year - deldate.Year
                End If
            End Get

        End Property

    End Structure ' persrecords
End Structure
