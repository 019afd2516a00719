Imports System.IO
Imports System.Text
Imports gedcompare_7._3.commonconstandstrucs
Imports gedcompare_7._3.cprogsettings
Imports gedcompare_7._3.subs_misc
Imports gedcompare_7._3.fileio

Partial Public Structure gedcomset
    '' stuff to do with this specific gedcom file
#Region "set specific gedcom data "

#End Region
#Region "routines to find and build families"

    ''' <summary>
    ''' Builds one match key from the fields selected in equals(1..14). A "" return means a required
    ''' field is missing, and the caller then skips the person. Fields are appended in a fixed
    ''' order, so two keys only match when they were built with the same equals().
    ''' </summary>
    Function getsearchstring(ByRef seqnum As Integer, ByRef equals() As Boolean) As String
        ''used for both persons and families

        Dim s As String
        Dim persnum As Integer
        persnum = seqnum
        getsearchstring = "" '' if anything is wrond data for the field used in this seach then return "" so will be skipped
        s = ""
        If equals(1) Then
            If pers(persnum).name Is Nothing Then Return ""
            If pers(persnum).name.Trim = "" Then Return ""
            If pers(persnum).name.Trim <> "" Then s = s + pers(persnum).vnwimdex + pers(persnum).anwimdex
        End If
        If equals(2) Then '' geslacht is not null or ""
            If pers(persnum).sex Is Nothing Then pers(persnum).sex = ""
            If pers(persnum).sex.Trim <> "" Then
                s = s + pers(persnum).sex
            Else
                s = s + "U"
            End If
        End If
        Dim birtused As Boolean = False
        Dim chrused As Boolean = False
        ' An empty birth date sets birtused, which makes the christening-date block below
        ' required. That block must come after this one for the fallback to work.
        If equals(3) Then '' birtdate is not null or "" 
            If pers(persnum).birtdate Is Nothing Then pers(persnum).birtdate = ""
            If pers(persnum).birtdate.Trim <> "" Then
                s = s + pers(persnum).cbirtdate.ToShortDateString ''wo rede
            Else
                birtused = True
            End If
        End If
        If equals(5) Or birtused Then '' chrdate is not null or ""
            If pers(persnum).chrdate Is Nothing Then Return ""
            If pers(persnum).chrdate Is "" Then Return ""
            If pers(persnum).chrdate.Trim <> "" Then
                s = s + pers(persnum).cchrdate.ToShortDateString ''wo rede
            Else
                Return ""
            End If
        End If
        ' An empty birtplac returns "" straight away, so the christening-place fallback through
        ' chrused is reached only for a place made of whitespace.
        If equals(4) Then '' birtplac is not null or "" - do not use walternateplaces here, gives too many poor matches
            If pers(persnum).birtplac Is Nothing Then Return ""
            If pers(persnum).birtplac = "" Then Return ""
            If pers(persnum).birtplac.Trim <> "" Then
                s = s + pers(persnum).wbirtplac
            Else
                chrused = True
            End If
        End If
        If equals(6) Or chrused Then '' chrplac is not null or ""
            If pers(persnum).chrplac Is Nothing Then Return ""
            If pers(persnum).chrplac Is "" Then Return ""
            If pers(persnum).chrplac.Trim <> "" Then
                s = s + pers(persnum).wchrplac
            Else
                Return ""
            End If
        End If
        If equals(7) Then '' deatdate is not null or ""
            If pers(persnum).deatdate Is Nothing Then Return ""
            If pers(persnum).deatdate Is "" Then Return ""
            If pers(persnum).deatdate.Trim <> "" Then
                s = s + pers(persnum).cdeatdate.ToShortDateString ''wo rede
            Else
                ' A whitespace-only death date falls back to the burial date. The same happens for
                ' the death place below with the burial place.
                If pers(persnum).buridate.Trim <> "" Then ''minder zekerheid
                    s = s + pers(persnum).cburidate.ToShortDateString ''wo rede
                Else
                    Return ""
                End If
            End If
        End If
        If equals(8) Then '' deatplac is not null or "" - do not use walternateplaces here, gives too many poor matches
            If pers(persnum).deatplac Is Nothing Then Return ""
            If pers(persnum).deatplac = "" Then Return ""
            If pers(persnum).deatplac.Trim <> "" Then
                s = s + pers(persnum).wdeatplac
            Else
                If pers(persnum).buriplac.Trim <> "" Then ''minder zekerheid
                    s = s + pers(persnum).wburiplac
                Else
                    Return ""
                End If
            End If
        End If
        If equals(10) Then '' abirtplac is not null or ""
            If pers(persnum).abirtplac Is Nothing Then pers(persnum).abirtplac = ""
            If pers(persnum).abirtplac.Trim <> "" Then
                s = s + pers(persnum).abirtplac.Trim
            Else
                Return ""
            End If
        End If
        If equals(9) Then '' abirtdate is not null or "" , "12:00:00 AM"
            If pers(persnum).abirtdate = "12:00:00 AM" Then Return ""
            s = s + pers(persnum).cabirtdate.ToShortDateString ''wo rede
        End If

        If equals(12) Then  ''aanvullende data & not null or ""   aanvullende data kunnen zijn wijk, flat,beterf stadion etc
            If pers(persnum).wadeatplac Is Nothing Then pers(persnum).wadeatplac = ""
            If pers(persnum).wadeatplac.Trim <> "" Then
                s = s + pers(persnum).wadeatplac.Trim
            Else
                Return ""
            End If
        End If
        If equals(14) Then  ''  id number stored in gedcom file doel = uniek persoonsnummer  & not null or ""
            If pers(persnum).rin = "" Then
                Return "" ''only ensure that if no id is in this record, it will not be put in recids
            Else
                s = s + pers(persnum).rin
            End If
        End If
        ' equals(13) throws away everything built so far and restarts the key from the full name.
        If equals(13) Then s = pers(persnum).name
        ' Each parent adds "||" followed by its name index, or just "||" when the id does not
        ' resolve. The key then has the form name||father||mother.
        If equals(13) Or cDeclares.procopt_automatic_merge > 3 Then
            '' toevoegen altijd vader en moeder
            If pers(persnum).fatherid IsNot Nothing Then
                If Me.decodepersnum(pers(persnum).fatherid) > 0 Then
                    s = s + "||" + pers(Me.decodepersnum(pers(persnum).fatherid)).vnwimdex _
                    + pers(Me.decodepersnum(pers(persnum).fatherid)).anwimdex
                Else
                    s = s + "||"
                End If
            End If
            If pers(persnum).motherid IsNot Nothing Then
                If Me.decodepersnum(pers(persnum).motherid) > 0 Then
                    s = s + "||" + pers(Me.decodepersnum(pers(persnum).motherid)).vnwimdex _
                    + pers(Me.decodepersnum(pers(persnum).motherid)).anwimdex
                Else
                    s = s + "||"
                End If
            End If
        End If
        ' Only when both parent ids are present and neither resolves does the key reduce to name +
        ' "||||". Such a key carries no parent data, so it is dropped.
        If equals(13) Then If s = pers(persnum).name + "||||" Then Return ""
        Return s.Trim
    End Function

    ''' <summary>
    ''' The list is rebuilt from scratch on each call, with its capacity set from numpersons first.
    ''' Keys are uppercased, so matching ignores case.
    ''' </summary>
    Sub persbuildsearchsl(ByRef equals() As Boolean, ByRef toscreen As Object)

        Dim persnum, numpers As Integer
        Dim searchcrit, s As String
        Dim progstep1 As Integer = 1000
        Dim lastnow As Date
        numpers = numpersons
        lastnow = Now
        Me.perssl_search = New mysssl
        perssl_search.capacity = Me.numpersons  '' number of records to be read in
        For persnum = 1 To numpers

            searchcrit = "" : s = ""
            ' Persons whose id decodes to 0 or less, meaning not found, deleted or without recs,
            ' get no key.
            If decodepersnum(pers(persnum).id) > 0 Then s = getsearchstring(persnum, equals) '' equals may be change position
            If s <> "" Then '' If s <> "" then bruikbare data op dit record 
                Me.perssl_search.add(s.ToUpper, pers(persnum).id)
            End If
        Next
        Me.perssl_search.trimtosize()

    End Sub

#End Region

    ''' <summary>
    ''' Each couple with both partners resolved is keyed as husband surname index + wife surname
    ''' index, so couples sharing both surnames collide on the same key.
    ''' </summary>
    Sub buildsrelationsnamesfreqlist()

        Dim famsindex, numfams As Integer
        Dim searchcrit, previouscrit, s As String
        Dim count As Integer

        ' Reset to -1 so that the next call to nextrelationsnamesfreqlistitem starts again from
        ' the end of the new list.
        relationsnamesfreqlistlastused = -1
        ''first get en get a famslsearch
        famsl_search.initialise() '' this is the relationsshipnaams/aliases
        numfams = numrelations
        For famsindex = 1 To numfams
            If fams(famsindex).husbid <> "" And fams(famsindex).wifeid <> "" Then '' husb and wife known

                If (Me.decodepersnum(fams(famsindex).husbid) > 0 And Me.decodepersnum(fams(famsindex).wifeid) > 0) Then
                    s = pers(Me.decodepersnum(fams(famsindex).husbid)).anwimdex _
                 + pers(Me.decodepersnum(fams(famsindex).wifeid)).anwimdex
                    famsl_search.add(s, fams(famsindex).id)
                End If
            End If
        Next
        famsl_search.trimtosize()

        relationsnamesfreqlist.initialise()

        ''loop thur sl, count if famids same, if > 0 then set as potential match
        previouscrit = "" : count = 0
        ' Counts runs of equal adjacent keys. With keys "AB","AB","CD", reaching "CD" stores "AB"
        ' with count 2. Keys that occur only once are never stored.
        For famsindex = 1 To Me.famsl_search.count ''famsindex can be returned negative which indicates a not found, but closest key
            searchcrit = Me.famsl_search.keys(famsindex - 1)
            If searchcrit = previouscrit Then
                count = count + 1
            Else '' else change processed for prev, then set counts for new
                If previouscrit <> "" Then '' then check prev for freq
                    If count > 1 Then relationsnamesfreqlist.add(previouscrit, count)
                End If
                count = 1 : previouscrit = searchcrit
            End If
            relationsnamesfreqlist.trimtovalue()
        Next
        If previouscrit <> "" And count > 1 Then relationsnamesfreqlist.add(previouscrit, count)
        relationsnamesfreqlist.trimtovalue()
    End Sub

#Region "relation freqlist search routines"

    ''' <summary>
    ''' Each call returns the next frequency-list item, walking from the last item towards the
    ''' first. When the list is exhausted it returns Nothing with count = 0 and lastitem = 0.
    ''' </summary>
    Function nextrelationsnamesfreqlistitem(ByRef count As Integer, ByRef lastitem As Integer) As String()

        Dim itemstart, itemend, itemindex As Integer
        Dim item As Object
        Dim relation As String()
        Dim rel As String = ""

        ''get an item from the list in order
        If relationsnamesfreqlistlastused = -1 Then
            relationsnamesfreqlistlastused = Me.relationsnamesfreqlist.count
        End If
        lastitem = relationsnamesfreqlistlastused - 1
        ''relationsnamesfreqlistlastused is one more THEN LOOP GOES
        relationsnamesfreqlistlastused = relationsnamesfreqlistlastused - 1
        Do Until rel <> ""
            If lastitem >= 0 Then
                rel = Me.relationsnamesfreqlist.keyatindex(lastitem)
                count = Me.relationsnamesfreqlist.getbyindex(lastitem)
            Else
                rel = ""
                count = 0
                lastitem = 0
                Return Nothing
            End If
        Loop
        '' ie found a record so find the size of the group
        item = Me.famsl_search.indexofkey(rel)
        ' Steps back from the found index to the first entry with the same key. This relies on
        ' equal keys sitting next to each other in famsl_search.
        itemstart = item - 1 '' search key  is sorted dups
        If itemstart >= 0 Then   '' search for start of group by rel
            Do Until Me.famsl_search.keyatindex(itemstart) <> rel
                itemstart = itemstart - 1
                If itemstart = -1 Then Exit Do  '' exit if found top of list
            Loop
        End If
        itemstart = itemstart + 1
        '' search for end of group by rel
        itemend = item + 1 ''search key exact match is sorted dups
        If itemend < Me.famsl_search.count Then '' not at bottom of list
            Do Until Me.famsl_search.keyatindex(itemend) <> rel
                itemend = itemend + 1
                If itemend >= Me.famsl_search.count Then Exit Do '' exit if found bottom of list
            Loop
        End If
        itemend = itemend - 1

        ' The result is 1-based: element 0 stays empty and elements 1..n hold the ids of the
        ' group's families.
        ReDim relation(itemend - itemstart + 1)
        For itemindex = itemstart To itemend
            relation(itemindex - itemstart + 1) = Me.famsl_search.getbyindex(itemindex)
        Next
        Return relation

    End Function

#End Region

    ''' <summary>
    ''' Returns Nothing only when persid does not resolve. A person whose sex is not exactly "M" or
    ''' "F" gets an array holding only the empty element 0.
    ''' </summary>
    Function getrelationsfromsearch(ByVal persid As String, Optional ByVal nochange As Boolean = False) As String()

        ''param persid is persid of a person in Me.pers() table, any new links are added
        ''returns a all the relations a pers is in

        Dim famnums() As Integer
        Dim famnumsusedi, loopnum As Integer
        ' This local array shadows the fams() field, so the family table is reached through
        ' Me.fams.
        Dim fams As String()
        Dim persnum As Integer

        ''add indexes for this spouse to him/herself, therefore the gedcom file will be altered
        persnum = Me.decodepersnum(persid)
        If persnum <= 0 Then Return Nothing
        Dim searchcrit As String = pers(persnum).vnwimdex + pers(persnum).anwimdex
        ReDim fams(0)
        famnums = Nothing
        If pers(persnum).sex = "M" Then famnums = Me.decodefamsnumsforhusbid(searchcrit, nochange)
        If pers(persnum).sex = "F" Then famnums = Me.decodefamsnumsforwifeid(searchcrit, nochange)
        If Not famnums Is Nothing Then
            For famnumsusedi = 1 To famnums.GetUpperBound(0)
                For loopnum = 1 To fams.GetUpperBound(0)
                    If fams(loopnum) = Me.fams(famnums(famnumsusedi)).id Then Exit For
                Next
                ' Each family id is added only once even when several lookups return it, which
                ' keeps the returned list free of duplicates.
                If loopnum > fams.GetUpperBound(0) Then '' then not found, ie new, not already done
                    ReDim Preserve fams(fams.GetUpperBound(0) + 1)
                    fams(fams.GetUpperBound(0)) = Me.fams(famnums(famnumsusedi)).id
                End If
            Next
        End If
        Return fams

    End Function

    Sub getpersondatarecsnew(ByRef persnum As Integer, ByRef recsout() As gedcomrec, ByVal noexpandfam As Boolean, _
    ByVal expandnotesourandmore As Boolean, ByVal shownummers As Boolean)
        '' returns pers recs contents for persnum, ie what a search would find in a gedcom file
        '' use this routine if only want to use recs, ie throughout progs, however, varable getting neted here so could use in a string
        '' build part of a person for display from the recs of a single person  and the extra data for families
        '' if we reall worked this needs to have translated records, terminated at familly records and so needs to intercept and 
        '' translate record searchs for names

        ''method-------------------
        ''======================
        ''if no recs for seqnum then return ""  ' done before called, here in case
        ''if not family tags then 
        ''copy record to retval
        ''if a file,  then 
        ''copy gedcom file to retval

        Dim reccopy() As gedcomrec
        Dim recs() As gedcomrec
        Dim famrecs() As gedcomrec
        Dim reccopylen As Integer
        Dim bridfam As Integer ' birdent
        Dim p As Integer
        Dim startrecbeforefams As Boolean
        Dim startrecbeforechilfams As Boolean
        Dim famindex, expectednumrecs As Integer
        ''changed to increase speed. because using a variable to record end of reccopy, so change to redim after and trim rather than continual redim preserv
        ReDim reccopy(4000)
        Dim usedi As Integer
        Try
            expectednumrecs = Me.pers(persnum).recs.Length
        Catch
            expectednumrecs = expectednumrecs * expectednumrecs '' error := nothing so make some space
        End Try
        recs = Me(persnum, False)

        reccopylen = 0
        ' Record 1 is copied only when shownummers is set; otherwise copying starts at record 2.
        usedi = 2
        If shownummers Then usedi = 1 ''if doing processing, dont need to any show() stuff
        Do Until usedi > recs.GetUpperBound(0)
            Dim whofrom As String
            Dim pos2 As Integer, pos3 As Integer, lastlevel As Integer
            Select Case recs(usedi).tag
                Case gedtags.TFAMC
                    startrecbeforefams = False
                    bridfam = decodefamsnum(recs(usedi).data, False)
                    If bridfam >= 0 Then
                        reccopylen = reccopylen + 1
                        If reccopylen > reccopy.GetUpperBound(0) Then
                            ReDim Preserve reccopy(reccopylen + 100)
                        End If

                        reccopy(reccopylen).level = 1
                        reccopy(reccopylen).tag = gedtags.TFAMC
                        ' With noexpandfam only the raw family id is written and expansion stops.
                        ' With shownummers the raw id is kept, then the expansion below still
                        ' runs.
                        If noexpandfam Or shownummers Then  '' if noexpan then dont need anu gf data so write gfams tagrec and quit
                            reccopy(reccopylen).data = recs(usedi).data
                            If noexpandfam Then GoTo nextusedi3
                        End If

                        If usedi < recs.GetUpperBound(0) Then
                            ' In VB And binds tighter than Or. This reads as a level-2 note not
                            ' starting with "@", or a level-2 PEDI, or a level-2 source. Unlike
                            ' the FAMS branch, the matched record is not removed from recs, so
                            ' the next pass of the loop still handles it.
                            If recs(usedi + 1).level = 2 And recs(usedi + 1).tag = gedtags.TNOTE _
                                And Left(recs(usedi + 1).data, 1) <> "@" _
                                Or (recs(usedi + 1).level = 2 And recs(usedi + 1).tag = gedtags.TPEDI _
                                Or recs(usedi + 1).level = 2 And recs(usedi + 1).tag = gedtags.TSOUR) Then 'xrefremove
                                reccopylen = reccopylen + 1
                                If reccopylen > reccopy.GetUpperBound(0) Then
                                    ReDim Preserve reccopy(reccopylen + 100)
                                End If
                                reccopy(reccopylen).level = recs(usedi + 1).level + System.Convert.ToByte(1)
                                reccopy(reccopylen).tag = gedtags.TFAMC
                                ' Mid(...,2) drops the first character of the enum name, and the
                                ' result is used as a text prefix for the note data.
                                reccopy(reccopylen).data = Mid([Enum].GetName(GetType(gedtags), recs(usedi + 1).tag), 2) + " " + recs(usedi + 1).data
                                startrecbeforefams = True
                            End If
                        End If
                        If fams(bridfam).husbid IsNot Nothing Then
                            If Not (fams(bridfam).husbid = "" Or Me.decodepersnum(fams(bridfam).husbid) < 0) Then
                                reccopylen = reccopylen + 1
                                If reccopylen > reccopy.GetUpperBound(0) Then
                                    ReDim Preserve reccopy(reccopylen + 100)
                                End If

                                reccopy(reccopylen).level = recs(usedi).level + System.Convert.ToByte(1)
                                reccopy(reccopylen).tag = recs(usedi).tag
                                reccopy(reccopylen).data = "Vader: " + pers(Me.decodepersnum(fams(bridfam).husbid)).expname(False)
                            End If
                        End If
                        If fams(bridfam).wifeid IsNot Nothing Then
                            If Not (fams(bridfam).wifeid = "" Or Me.decodepersnum(fams(bridfam).wifeid) < 0) Then
                                reccopylen = reccopylen + 1
                                If reccopylen > reccopy.GetUpperBound(0) Then
                                    ReDim Preserve reccopy(reccopylen + 100)
                                End If

                                reccopy(reccopylen).level = recs(usedi).level + System.Convert.ToByte(1)
                                reccopy(reccopylen).tag = recs(usedi).tag
                                reccopy(reccopylen).data = "Moeder: " + pers(Me.decodepersnum(fams(bridfam).wifeid)).expname(False)
                            End If
                        End If
                        ' chilid is read from index 1. The person themselves and any child whose
                        ' id does not resolve to 1 or more are left out of the sibling list.
                        For p = 1 To fams(bridfam).chilid.GetUpperBound(0)
                            If Me.decodepersnum(fams(bridfam).chilid(p)) >= 1 _
                            And Me.decodepersnum(fams(bridfam).chilid(p)) <> persnum Then
                                Select Case pers(Me.decodepersnum(fams(bridfam).chilid(p))).sex
                                    Case "M", "m"
                                        whofrom = "Broer: "
                                    Case "F", "f"
                                        whofrom = "Zus: "
                                    Case Else
                                        whofrom = "Broer/Zus: "
                                End Select
                                reccopylen = reccopylen + 1
                                If reccopylen > reccopy.GetUpperBound(0) Then
                                    ReDim Preserve reccopy(reccopylen + 100)
                                End If
                                reccopy(reccopylen).level = recs(usedi).level + System.Convert.ToByte(1)
                                reccopy(reccopylen).tag = recs(usedi).tag
                                reccopy(reccopylen).data = whofrom
                                reccopy(reccopylen).data = reccopy(reccopylen).data _
                                     + pers(Me.decodepersnum(fams(bridfam).chilid(p))).expname(False)
                            End If
                        Next
                    End If
                Case gedtags.TFAMS '' relshipss of kids 144

                    startrecbeforechilfams = False
                    bridfam = Me.decodefamsnum(recs(usedi).data, False)
                    If bridfam >= 0 Then
                        reccopylen = reccopylen + 1
                        If reccopylen > reccopy.GetUpperBound(0) Then ReDim Preserve reccopy(reccopylen + 100)
                        reccopy(reccopylen).level = 1
                        reccopy(reccopylen).tag = gedtags.TFAMS  ''144tag relation with child af
                        If noexpandfam Or shownummers Then  '' if noexpan then dont need any gf data so write gfams tagrec and quit
                            reccopy(reccopylen).data = recs(usedi).data
                            If noexpandfam Then GoTo nextusedi3
                        End If

                        If usedi < recs.GetUpperBound(0) Then
                            ' And binds tighter than Or here too: a level-3 note not starting with
                            ' "@", or a level-3 PEDI.
                            If recs(usedi + 1).level = 3 And recs(usedi + 1).tag = gedtags.TNOTE _
                                 And Left(recs(usedi + 1).data, 1) <> "@" _
                               Or recs(usedi + 1).level = 3 And recs(usedi + 1).tag = gedtags.TPEDI Then 'xrefremove
                                reccopylen = reccopylen + 1
                                If reccopylen > reccopy.GetUpperBound(0) Then
                                    ReDim Preserve reccopy(reccopylen + 100)
                                End If
                                reccopy(reccopylen) = recs(usedi + 1)
                                ' The record is removed once it has been copied, so the outer loop
                                ' does not output it a second time.
                                removegedcomrec(recs, usedi + 1)
                            End If
                        End If
                        ' The family's own records are taken from getfamrecs. Husband, wife and
                        ' child lines are then relabelled with names, and every level is pushed
                        ' down by one.
                        Call getfamrecs(bridfam, famrecs, False, shownummers, Not expandnotesourandmore)
                        lastlevel = 0
                        For p = 1 To famrecs.GetUpperBound(0)
                            reccopylen = reccopylen + 1 'increment last rec of output
                            If reccopylen > reccopy.GetUpperBound(0) Then ReDim Preserve reccopy(reccopylen + 100)
                            reccopy(reccopylen).tag = famrecs(p).tag
                            reccopy(reccopylen).data = famrecs(p).data
                            Select Case reccopy(reccopylen).tag
                                Case gedtags.THUSB
                                    pos2 = Me.decodepersnum(fams(bridfam).husbid)
                                    If pos2 >= 1 Then reccopy(reccopylen).data = _
                                    "Mannelijke partner: " _
                                    + pers(pos2).expname(False)
                                Case gedtags.TWIFE
                                    pos2 = Me.decodepersnum(fams(bridfam).wifeid)
                                    If pos2 >= 1 Then reccopy(reccopylen).data = _
                                    "Vrouwelijke partner: " _
                                    + pers(pos2).expname(False)
                                Case gedtags.TCHIL
                                    pos2 = Me.decodepersnum(reccopy(reccopylen).data)
                                    If pos2 >= 1 Then
                                        Select Case pers(pos2).sex
                                            Case "M", "m"
                                                whofrom = "Zoon: "
                                            Case "F", "f"
                                                whofrom = "Dochter: "
                                            Case Else
                                                whofrom = "Kind van onbekend geslacht: "
                                        End Select
                                        pos3 = Me.decodepersnum(famrecs(p).data)
                                        If pos3 > 0 Then
                                            reccopy(reccopylen).data = whofrom + pers(pos3).expname(False)
                                        Else
                                            reccopy(reccopylen).data = reccopy(reccopylen).data + " " + famrecs(p).data '' should be name enclosed in /
                                        End If
                                    End If

                            End Select
                            ' The level is set after the Select so that each relabelled record
                            ' keeps famrecs' level plus one.
                            reccopy(reccopylen).level = famrecs(p).level + System.Convert.ToByte(1)
                        Next
                    End If

                Case gedtags.TNOTE

                    If Not recs(usedi).data Is Nothing Then
                        ' Only data of the form "@...@" is treated as a reference, and only when
                        ' expandnotesourandmore is set. When the reference does not resolve, or
                        ' the referenced record has fewer than two records, nothing is written for
                        ' this note.
                        If recs(usedi).data.StartsWith("@") And recs(usedi).data.EndsWith("@") And expandnotesourandmore Then  '' ie data is note id
                            Dim noteid As String = recs(usedi).data
                            Dim notetag As String = Mid([Enum].GetName(GetType(gedtags), recs(usedi).tag), 2)
                            Dim persnoter As Integer = Me.decoderefsnum(noteid + " " + notetag, False)
                            If persnoter > 0 Then 'ie if a note record then we have an id @720@ as data
                                ''value was residing in data field of recs(usedi).data, ie note
                                Dim notesrecs() As gedcomrec
                                notesrecs = Me.refsrecsfilled(persnoter, False, "")
                                If notesrecs.GetUpperBound(0) >= 2 Then
                                    Dim morelevels As Integer = recs(usedi).level
                                    recs(usedi).data = ""
                                    reccopylen = reccopylen + 1
                                    reccopy(reccopylen) = recs(usedi)
                                    Dim conccount As Integer = 0
                                    ' The referenced record's second line becomes this note's
                                    ' text. Later continuation lines are joined onto it, with a
                                    ' space between them when concnoblank = 1. Sources and other
                                    ' lines become separate records at the note's own level.
                                    reccopy(reccopylen).data = notesrecs(2).data
                                    For p = 3 To notesrecs.GetUpperBound(0)
                                        Select Case notesrecs(p).tag
                                            Case gedtags.TSOUR
                                                reccopylen = reccopylen + 1
                                                reccopy(reccopylen) = notesrecs(p)
                                                reccopy(reccopylen).level = morelevels
                                            Case gedtags.TCONC ''+1 + = for concats as these dont increment level number
                                                If concnoblank = 1 Then
                                                    reccopy(reccopylen).data = reccopy(reccopylen).data + " " + notesrecs(p).data
                                                Else
                                                    reccopy(reccopylen).data = reccopy(reccopylen).data + notesrecs(p).data
                                                End If
                                            Case Else
                                                reccopylen = reccopylen + 1
                                                reccopy(reccopylen) = notesrecs(p)
                                                reccopy(reccopylen).level = morelevels
                                        End Select
                                    Next
                                End If
                            End If
                        Else
                            reccopylen = reccopylen + 1
                            reccopy(reccopylen) = recs(usedi)
                        End If
                    Else
                        reccopylen = reccopylen + 1
                        reccopy(reccopylen) = recs(usedi)
                    End If

                ''case dname
                Case gedtags.T_NAME ''permits ok
                    reccopylen = reccopylen + 1
                    reccopy(reccopylen) = recs(usedi)

                Case Else '' should catch all other single lnes tats plus tats that permit multi lines(Inline. no new rec)
                    If Not recs(usedi).data Is Nothing Then
                        ' A reference needs another "@" after position 2, so "@1@" is copied
                        ' unchanged while "@S12@" is expanded.
                        If Left(recs(usedi).data, 1) = "@" _
                        And recs(usedi).data.LastIndexOf("@") > 2 _
                        And expandnotesourandmore Then '' ie data is note id

                            ' The id is cut after the last "@", so "@S12@ p.4" is looked up as
                            ' "@S12@" and the trailing text is not used.
                            Dim noteorsourid As String = Left(recs(usedi).data, recs(usedi).data.LastIndexOf("@") + 1) ''could be @720 extra stuff, so chech lastindexof
                            Dim noteorsourtag As String = Mid([Enum].GetName(GetType(gedtags), recs(usedi).tag), 2)
                            Dim persnoter As Integer = Me.decoderefsnum(noteorsourid + " " + noteorsourtag, False)
                            If persnoter > 0 Then 'ie if a note record then we have an id @720@ as data
                                ''value was residing in data field of recs(usedi).data, ie note
                                Dim notesrecs() As gedcomrec
                                notesrecs = Me.refsrecsfilled(persnoter, False, "")
                                If notesrecs.GetUpperBound(0) >= 2 Then ''if occurs put in to a box list
                                    recs(usedi).data = ""
                                    reccopylen = reccopylen + 1
                                    reccopy(reccopylen) = recs(usedi)
                                    Dim morelevels As Integer = recs(usedi).level
                                    Dim addlevels As Integer = 0   ''** need to reset to 0 ofr each use
                                    ' Unlike the NOTE branch, this loop starts at record 2, so
                                    ' that line becomes its own record. Levels are added to
                                    ' morelevels here rather than replaced by it.
                                    For p = 2 To notesrecs.GetUpperBound(0)

                                        '' maybe add some checking as data may be on other half of a line split and so
                                        '' if previous is a note or other then need to add cont rec

                                        Select Case notesrecs(p).tag

                                            Case gedtags.TSOUR 'editing
                                                If notesrecs(p - 1).tag = gedtags.TDATE Or notesrecs(p - 1).tag = gedtags.TRIN Then
                                                    reccopylen = reccopylen + 1
                                                    reccopy(reccopylen) = notesrecs(p)
                                                    reccopy(reccopylen).level = reccopy(reccopylen).level + morelevels
                                                Else ''provide a cont = continutaion
                                                    reccopylen = reccopylen + 1
                                                    reccopy(reccopylen) = notesrecs(p)
                                                    reccopy(reccopylen).level = reccopy(reccopylen).level + morelevels

                                                End If

                                            ' Continuation lines are joined onto the most recently
                                            ' written output record, not onto a new one.
                                            Case gedtags.TCONC
                                                If concnoblank = 1 Then
                                                    reccopy(reccopylen).data = reccopy(reccopylen).data + " " + notesrecs(p).data
                                                Else
                                                    reccopy(reccopylen).data = reccopy(reccopylen).data + notesrecs(p).data
                                                End If

                                            Case Else

                                                reccopylen = reccopylen + 1
                                                reccopy(reccopylen) = notesrecs(p)
                                                reccopy(reccopylen).level = reccopy(reccopylen).level + morelevels
                                        End Select
                                    Next
                                End If  '' found iced data potential long end
                            End If  '' this is end of what we expect, a non note or source record
                        Else
                            reccopylen = reccopylen + 1
                            reccopy(reccopylen) = recs(usedi)
                        End If
                    Else
                        reccopylen = reccopylen + 1
                        reccopy(reccopylen) = recs(usedi)
                    End If
            End Select
nextusedi3:
            usedi = usedi + 1

        Loop
        ReDim Preserve reccopy(reccopylen)
        For usedi = 1 To reccopylen
            ' Every output record gets non-Nothing data, so callers can use string operations
            ' without checking for Nothing.
            If reccopy(usedi).data Is Nothing Then reccopy(usedi).data = ""
        Next
        ' Records with tag 0 are dropped from a clone of the trimmed buffer before it is returned.
        recsout = remtag0(reccopy.Clone)
    End Sub

    Function remtag0(ByRef recsin() As gedcomrec) As gedcomrec()
        '' this shoud be a fix for a problem in sorting getting some records with tag set to 0
        ''only does once, problem requires multiple runs. Currently cannot work out cuase and there is a remtag0 inproperty set
        '' so will develop program know in props to use this and the rem tag0 morw in gedcomset.now
        Dim p As Integer
        p = 1
        ' After a removal p stays, so the record moved into position p is checked next. Index 0
        ' is never checked.
        Do While p <= recsin.GetUpperBound(0)
            If recsin(p).tag = 0 Then
                removegedcomrec(recsin, p)
            Else
                p = p + 1
            End If
        Loop
        Return recsin
    End Function

#Region "routines to change main tables"

    Sub removepersidfromlist(ByVal fid As String)
        Dim pos As Integer
        If fid Is Nothing Then Exit Sub
        If fid = "" Then Exit Sub
        If persids Is Nothing Then Exit Sub
        ' An upper bound of 0 means only the entry at index 0 exists, so there is nothing to
        ' remove.
        If persids.GetUpperBound(0) = 0 Then Exit Sub
        pos = Array.IndexOf(persids, fid)
        If pos >= 0 Then
            ' The same position is removed from both arrays so the persid-to-position pairing
            ' stays intact.
            removeline(persids, pos, -1, 1)
            removelong(pnummers, pos, -1, 1)
        End If
    End Sub

    Sub removefromfamslist(ByVal fid As String)
        Dim pos As Integer
        If fid Is Nothing Then Exit Sub
        If fid = "" Then Exit Sub
        If famsids Is Nothing Then Exit Sub
        If famsids.GetUpperBound(0) = 0 Then Exit Sub
        pos = Array.IndexOf(famsids, fid)
        If pos >= 0 Then
            ' The same position is removed from both arrays to keep famsids and fnummers paired.
            removeline(famsids, pos, -1, 1)
            removelong(fnummers, pos, -1, 1)
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Returns the position in pers() for an id matched against origid. Nothing or "" gives
    ''' -1000000 and no persons gives -1. An id that is not found gives the negative value from
    ''' Array.BinarySearch. A found person with no recs gives Not i, so position 5 returns -6. An id
    ''' ending in "#" gives -i. Callers therefore treat only values above 0 as usable.
    ''' </summary>
    Function decodepersnum(ByVal input As String, Optional ByVal forcerebuild As Boolean = False) As Integer
        ''returns 0 if cannot find else seq num of record
        Dim retval As Integer
        Dim i As Integer

        If input Is Nothing Then Return -1000000 '' do not call this routine if no id, the  vb6 code as done first
        If input Is "" Then Return -1000000

        If forcerebuild Then persids = New String(0) {}
        If numpersons = 0 Then Return -1 ''not sure what to do if error, but if continue and set retval = 0 will continueually try read in
        If pnummers Is Nothing Then pnummers = New Long(0) {}
        If persids Is Nothing Then persids = New String(0) {} '' decodepermum can be called for user file edits, in which case no persids filled expect fr other funcs
        ' persids and pnummers are paired by position, so a size mismatch forces a full rebuild.
        ' Otherwise the index is built once, and changes to pers() after that are not seen until
        ' forcerebuild is passed or the arrays are cleared.
        If persids.GetUpperBound(0) <> pnummers.GetUpperBound(0) Then persids = New String(0) {}
        If persids.Length = 1 Or pnummers.Length = 1 Then ''ie !t set or rebuilding here due to temp problem, getting data
            '' fist set up persids(persnum) array for binary search
            ReDim pnummers(pers.GetUpperBound(0))
            ReDim persids(pers.GetUpperBound(0))
            persids(0) = "@@"
            For i = 1 To pers.GetUpperBound(0)
                persids(i) = pers(i).origid
                pnummers(i) = i
            Next
            '' makes pnummers() have the same sort sequence as persids() but holds pnunmes as persnum seq numbtrs - 
            ''so know where you have come from
            Array.Sort(persids, pnummers) '' two arrays sort together on persid(pers)
        End If
        i = Array.BinarySearch(persids, input)
        ' Index 0 is excluded, so a match at the first sorted slot falls through and returns 0.
        If i > 0 Then
            i = pnummers(i) '' pnummers provides number in pers() of the i'st persid, ie gets the pointer
            If pers(i).recs Is Nothing Then
                Return Not i  '' node in list so exists in gedcom but not available, usually means tidy gedcom now to get new recs
            Else
                ' The deleted flag is read from id, while the search above matched on origid.
                If Right(pers(i).id, 1) = "#" Then Return -i ' If input(I)deleted flag on then mark by returning negtive value
            End If
        End If
        retval = i
        Return retval
    End Function

End Structure
