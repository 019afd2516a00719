''' <summary>
''' Turns a list of genealogy records, indexed from 1, into a reshaped output list. The reshaping is
''' driven mostly by the path of tag names from the enclosing level-0 record down to each record.
''' ftwresolveschema expands tag-221 records through a data set's schema table and can inline
''' records that a following pointer refers to. conversion_in_FTW drives the main walk with
''' module-level counters i (input) and j (output). It passes both counters ByRef to its helper
''' subs, so every helper must leave i on the last input record it consumed and j just past the last
''' output slot it filled. Divorce details are gathered in a side list and flushed under a "1 DIV Y"
''' record when the next level-0 record starts, and once more at the end.
''' </summary>
Module conv_in_FTW
    Private Const modnum As Integer = 22
    Private numnames As Integer = 0
    ''' <summary>
    ''' Tag name for each depth 0 to 9, kept from earlier records so a deeper record can build on
    ''' its parent's entry.
    ''' </summary>
    Private level(9) As String
    ''' <summary>
    ''' Space-joined path of tag names down to each depth, for example "FAM MARR TYPE"; the main
    ''' Select Case dispatches on it.
    ''' </summary>
    Private totallevel(9) As String
    Private currentlevel As Integer
    Private i As Integer
    Private j As Integer
    Private livingfound As Boolean = False
    Private deatfound As Boolean = False
    Private isindi As Boolean = False
    ''' <summary>
    ''' Set when a record has already been handled or is to be dropped, so the Select Case dispatch
    ''' is skipped for it.
    ''' </summary>
    Private actiondone As Boolean
    ''' <summary>
    ''' Data set index used by ftwresolveschema for its schema lookups; conversion_in_FTW has a
    ''' parameter of the same name that hides it.
    ''' </summary>
    Private dsn As Integer


    ''' <summary>
    ''' Expands each tag-221 record using the schema records of data set dsnin. A matching template
    ''' becomes a three-record note, and an unmatched one is kept as tag 168. All other records are
    ''' copied as they are. Both arrays start at index 1, and the output starts with room for 1000
    ''' records and grows as they are added.
    ''' </summary>
    Function ftwresolveschema(ByVal dsnin As Integer, ByVal input() As gedcomrec) As gedcomrec()

        dsn = dsnin
        Dim res(1000) As gedcomrec
        Dim j As Integer
        Dim k As Integer
        Dim i As Integer
        Dim tstr As String
        Dim lvl1 As String
        j = 1
        For i = 1 To input.GetUpperBound(0)
            ' Asks for headroom of 2 beyond j before each record, which matches the writes at j,
            ' j+1 and j+2 below.
            growrecsout(res, j, 2)
            If input(i).level = 0 Then
                ' Drops the first character of the level-0 tag's enum name and adds a space. The
                ' result is kept until the next level-0 record, so every tag-221 record under it
                ' is looked up with its top-level record type as prefix.
                lvl1 = Mid(System.Enum.GetName(GetType(gedtags), input(i).tag), 2) & " "
            End If
            Select Case input(i).tag
                Case 221 'sob
                    Try
                        ' Takes the data's first word, for example "Birth" from "Birth 12 May".
                        ' With no space InStr gives 0, so Left gets -1 and throws, and the Catch
                        ' uses the whole data instead.
                        tstr = lvl1 & Left(input(i).data, InStr(input(i).data, " ") - 1)
                    Catch
                        tstr = lvl1 & input(i).data
                    End Try
                    'find tstr in schemarecs
                    Dim p As Integer = dsn
                    ' The Catch below is empty, so any exception in the lookup or expansion leaves
                    ' the current record out of the result.
                    Try
                        ' Linear search. On a match Exit For keeps k at that index; otherwise the
                        ' loop ends with k one past the upper bound, which is what the test below
                        ' checks for.
                        For k = 1 To gsets.dc(p).ftwschemarecs.GetUpperBound(0)
                            If (gsets.dc(p).ftwschemarecs(k).combinedlevels = tstr) Then
                                Exit For
                            End If
                        Next
                        If k > gsets.dc(p).ftwschemarecs.GetUpperBound(0) Then
                            res(j) = input(i)
                            res(j).tag = 168
                            j += 1
                            Continue For
                        End If
                        'hier komt de conversie

                        res(j).level = 1
                        res(j).tag = 141
                        res(j).data = ""

                        res(j + 1).level = 2
                        res(j + 1).tag = 213
                        res(j + 1).data = gsets.dc(p).ftwschemarecs(k).notetext

                        res(j + 2).level = 2
                        res(j + 2).tag = 168
                        ' For "Birth 12 May" the third record gets "12 May". With no space its
                        ' data is left unset.
                        If (InStr(input(i).data, " ") > 0) Then
                            res(j + 2).data = Mid(input(i).data, InStr(input(i).data, " ") + 1)
                        End If
                        j += 3
                        If (i < input.GetUpperBound(0)) Then
                            ' A following record with tag 117, 119 or 168 whose data starts with
                            ' "@" is a pointer; the records it refers to are copied in place of
                            ' it.
                            If (input(i + 1).tag = 117 Or input(i + 1).tag = 119 Or input(i + 1).tag = 168) And Left(input(i + 1).data, 1) = "@" Then
                                Dim m As Object
                                Dim lvl As Integer
                                Dim n As Integer
                                ' The reference is looked up by the pointer data plus a space and
                                ' the pointer's tag name, with its first character dropped as
                                ' above.
                                m = gsets.dc(p).decoderefsnum(input(i + 1).data & " " & Mid(System.Enum.GetName(GetType(gedtags), input(i + 1).tag), 2), False)
                                lvl = input(i + 1).level
                                gsets.dc(p).refs(m).reffed = True
                                For n = 1 To gsets.dc(p).refs(m).numrecords
                                    growrecsout(res, j, 0)
                                    ' The first copied record loses its data, and every copy is
                                    ' lowered by the pointer's level, so a referenced 0/1 pair
                                    ' under a level-2 pointer becomes 2/3.
                                    res(j) = gsets.dc(p).refs(m).recs(n)
                                    If n = 1 Then
                                        res(j).data = ""
                                    End If
                                    res(j).level += lvl
                                    j += 1
                                Next
                                ' Moves past the pointer record, which was consumed here; the For
                                ' loop then continues after it.
                                i += 1
                            End If
                        End If
                    Catch

                    End Try
                Case Else
                    res(j) = input(i)
                    j += 1
            End Select
        Next
        ' Cuts off the unused headroom; index 0 is never filled.
        ReDim Preserve res(j - 1)
        ftwresolveschema = res
    End Function


    ''' <summary>
    ''' Makes one pass over recsin and writes recsout through fillrec, recnochange and the helper
    ''' subs. Some tags are renamed, dropped or merged first, and deeper tag-172 subtrees are
    ''' appended to the end of recsin to be processed again. Finally, records with tag 0 are
    ''' removed. Any exception is logged and stops the program.
    ''' </summary>
    Sub conversion_in_FTW(ByVal fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal dsn As Integer)
        Dim sobtempary() As gedcomrec
        Dim tempary() As gedcomrec
        Try
            ' Holds divorce details until the next level-0 record. Index 0 is unused, so an upper
            ' bound of 0 means the list is empty.
            ReDim sobtempary(0) 'tijdelijke array for sources and objects
            ' The output starts with 1000 slots; the main loop adds more before the handlers, which
            ' write up to three slots ahead of j, can pass its end.
            ReDim recsout(1000)
            ReDim tempary(0) 'tijdelijke array for chnages in evn
            ' Gives every starting slot an empty data string, so records written only by level and
            ' tag don't carry Nothing.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next
            ' The input must start with a level-0 record at index 1. Otherwise a message shows the
            ' record and the program stops. An input with no index 1 throws, and the outer Catch
            ' handles it.
            If (recsin(1).level <> 0) Then
                Dim clvl As String
                clvl = taalfile.getvalue("_Generalerrormessage", Nothing)
                MsgBox(clvl & vbCr & recsin(1).level & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(True)
            End If

            ' These are the module-level counters, so the ByRef helpers move the same i and j that
            ' this loop uses.
            i = 1
            j = 1

            deatfound = False
            livingfound = False
            isindi = False
            Do While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 4)
                actiondone = False
                If recsin(i).data Is Nothing Then
                    ' Normalised here because later steps call ToLower and InStr on the data of
                    ' this record and of the next one.
                    recsin(i).data = ""
                End If
                If i > recsin.GetUpperBound(0) Then Exit Do
                currentlevel = recsin(i).level
                If (currentlevel = 0) Then
                    ' Divorce details collected under the previous top-level record are written
                    ' before the new one starts, so they end up as that record's last children.
                    If (sobtempary.GetUpperBound(0) > 0) Then
                        Dim tk As Integer
                        For tk = 1 To sobtempary.GetUpperBound(0)
                            recsout(j) = sobtempary(tk)
                            j += 1
                        Next
                        ReDim sobtempary(0)
                    End If
                    level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    If (level(currentlevel).IndexOf(" ") > 0) Then
                        level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    End If
                    ' For INDI at 0, BIRT at 1 and DATE at 2 this gives "INDI BIRT DATE". A record
                    ' more than one level below its predecessor picks up a stale parent entry.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                End If
                ' These renames come after the path was built, so the Select Case still matches
                ' the old tag name while the output gets the new tag.
                If recsin(i).tag = 67 Then
                    recsin(i).tag = 125
                End If
                If recsin(i).tag = 52 Then
                    recsin(i).tag = 112
                End If
                If recsin(i).tag = 45 Then
                    recsin(i).tag = 168
                End If
                ' These four tags are not written, but their children are still visited one by
                ' one, with the dropped tag's name in their path.
                If (recsin(i).tag = 83) Then actiondone = True
                If (recsin(i).tag = 84) Then actiondone = True
                If (recsin(i).tag = 90) Then actiondone = True
                If (recsin(i).tag = 79) Then actiondone = True
                ' Each deeper child's tag name, a space and its data are appended to this record's
                ' data with no separator, and the child is removed. The loop bound is re-read each
                ' time because the array shrinks.
                If recsin(i).tag = 190 Then
                    Dim hlvl As Integer
                    hlvl = recsin(i).level
                    Do While i < recsin.GetUpperBound(0)
                        If recsin(i + 1).level <= hlvl Then Exit Do
                        recsin(i).data &= Mid(System.Enum.GetName(GetType(gedtags), recsin(i + 1).tag), 2) & " " & recsin(i + 1).data
                        removegedcomrec(recsin, (i) + 1)
                    Loop
                End If
                ' Copies this record and the ones after it, stopping once the next record is at
                ' this record's level or less. Each copy is raised by level - 1, so a level-3
                ' record becomes 1 and its level-4 child becomes 2. The copies are appended to the
                ' end of recsin and processed again after everything else; the originals are not
                ' written.
                If (recsin(i).tag = 172 And recsin(i).level > 1) Then
                    ' For a level-3 record hlvl is 2, so the copies start at level 1.
                    Dim hlvl As Integer = recsin(i).level - 1
                    Dim l As Integer
                    Do While i <= recsin.GetUpperBound(0)
                        ReDim Preserve tempary(tempary.GetUpperBound(0) + 1)
                        tempary(tempary.GetUpperBound(0)) = recsin(i)
                        tempary(tempary.GetUpperBound(0)).level -= hlvl
                        If i = recsin.GetUpperBound(0) OrElse recsin(i + 1).level <= hlvl + 1 Then Exit Do
                        i += 1
                    Loop
                    ' The loop's bound is re-read, so the appended copies are visited after all
                    ' other records. Their top record is now level 1, which fails the level > 1
                    ' test, so it is not copied again.
                    ReDim Preserve recsin(recsin.GetUpperBound(0) + tempary.GetUpperBound(0))
                    For l = tempary.GetUpperBound(0) To 1 Step -1
                        recsin(recsin.GetUpperBound(0) - tempary.GetUpperBound(0) + l) = tempary(l) 'add the record again
                    Next
                    ReDim tempary(0)
                    ' i stays on the last copied record, so the i += 1 at the end of the loop
                    ' moves past the whole subtree.
                    actiondone = True
                End If
                If (actiondone = False) Then
                    Select Case totallevel(currentlevel)
                        ' Becomes a generic event whose note holds the number. Children up to the
                        ' next record at level 1 or less are copied with their own levels.
                        Case "INDI AFN"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE LDS Nummer", recsout(j + 1))
                            fillrec("2 NOTE " & recsin(i).data, recsout(j + 2))
                            j += 3
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        ' This and the similar cases below write a generic event with a fixed TYPE
                        ' text and copy the children. The record's own data is not written.
                        Case "INDI BAPL"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE LDS doop", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI ENDL"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE LDS aanname", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI IMMI"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE Immigratie", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI EMIG"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE Emigratie", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI FCOM"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE 1ste communie", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI SLGC"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE LSD child sealing", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        ' Writes nothing here; the children are still visited in later iterations.
                        Case "INDI RESN"

                        Case "INDI CENS"
                            fillrec("1 EVEN", recsout(j))
                            fillrec("2 TYPE volkstelling", recsout(j + 1))
                            j += 2
                            Do While i < recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                recnochange(i, j, recsin, recsout)
                            Loop
                        Case "INDI ADDR", "INDI ADDR CONT", "INDI ADDR PHON"
                            ' procindiaddr removes the deeper records from recsin, so a CONT or
                            ' PHON path reaches this case only when no ADDR record came before it.
                            procindiaddr(i, j, recsin, recsout)
                        Case "INDI EDUC", "INDI EDUC DATE", "INDI EDUC TYPE", "INDI EDUC SOUR", "INDI EDUC NOTE"
                            conv_in_melvilin.proc_indieduc(i, j, recsin, recsout)
                        Case "INDI _MDCL"
                            ' procmedical writes a fixed three-record note at levels 1, 2 and 2
                            ' and moves j on by 3.
                            procmedical(i, j, recsin, recsout)
                        Case "INDI EVEN PLAC"
                            procmedical(i, j, recsin, recsout)
                            recsout(j).tag = 168
                        Case "FAM CHIL _MREL"
                            procmfrel(i, j, recsin, recsout)
                        Case "FAM CHIL _FREL"
                            procmfrel(i, j, recsin, recsout)
                        Case "FAM DIVF"
                            ' recnochange leaves j just past the record it wrote, so j - 1 is the
                            ' copy being retagged.
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = 129
                        Case "INDI _UID", "FAM _UID"
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = 186
                        Case "_EVENT_DEFN", "_EVENT_DEFN TYPE", "_EVENT_DEFN TITL", "_EVENT_DEFN TITL ABBR", "_EVENT_DEFN ABBR", "_EVENT_DEFN _SEN1", "_EVENT_DEFN _SEN2", "_EVENT_DEFN _SEN3", "_EVENT_DEFN _SEN4", "_EVENT_DEFN _SEN5", "_EVENT_DEFN _SEN6", "_EVENT_DEFN _SEN7", "_EVENT_DEFN _SEN8", "_EVENT_DEFN _DATE_TYPE", "_EVENT_DEFN _PLAC_TYPE", "_EVENT_DEFN _DESC_FLAG", "_EVENT_DEFN _CONF_FLAG"
                            'delete eventdefn records
                        Case "INDI NAME GIVN", "INDI NAME SURN", "ADDR _NAME", "ADDR MAP ", "ADDR MAP LATI", "ADDR MAP LONG"

                        Case "SOUR _MEDI"
                            recnochange(i, j, recsin, recsout)
                            recsout(j - 1).tag = 168
                        Case "FAM EVEN"
                            ' The divorce test reads the next record's data, when there is one, and
                            ' looks for "scheid" or "divor", ignoring case.
                            If i < recsin.GetUpperBound(0) AndAlso ((InStr(recsin(i + 1).data.ToLower, "scheid") > 0) Or (InStr(recsin(i + 1).data.ToLower, "divor") > 0)) Then
                                ' The "1 DIV Y" header is created only once for each batch waiting
                                ' to be flushed.
                                If (sobtempary.GetUpperBound(0) = 0) Then
                                    ReDim sobtempary(1)
                                    fillrec("1 DIV Y", sobtempary(1))
                                End If
                                ' The event record itself is not written. Its children, up to the
                                ' next record at level 1 or less, are moved into the divorce
                                ' batch.
                                Do While (i + 1) <= recsin.GetUpperBound(0)
                                    If (recsin(i + 1).level <= 1) Then Exit Do
                                    i += 1
                                    Dim g As Integer
                                    ' A record with the same level, data and tag as one already in
                                    ' the batch is skipped, so two matching DATE records give one
                                    ' entry.
                                    For g = 1 To sobtempary.GetUpperBound(0)
                                        If sobtempary(g).level = recsin(i).level And _
                                            sobtempary(g).data = recsin(i).data And sobtempary(g).tag = recsin(i).tag Then Exit For
                                    Next
                                    If g > sobtempary.GetUpperBound(0) Then
                                        ReDim Preserve sobtempary(sobtempary.GetUpperBound(0) + 1)
                                        sobtempary(sobtempary.GetUpperBound(0)) = recsin(i)
                                    End If
                                Loop
                            Else
                                recnochange(i, j, recsin, recsout)
                            End If
                        Case "FAM MARR TYPE"
                            If ((InStr(recsin(i).data.ToLower, "scheid") > 0) Or (InStr(recsin(i).data.ToLower, "divor") > 0)) Then
                                ' hlvl is one less than the TYPE level. Every record up to the
                                ' next record at level hlvl or less is taken and stored so that
                                ' the TYPE's siblings sit at level 2 under "1 DIV Y"; with TYPE at
                                ' level 2 a level-2 DATE stays level 2. The shift is written into
                                ' recsin too.
                                Dim hlvl As Integer = recsin(i).level - 1
                                ' The MARR record itself was already written on an earlier pass.
                                ' Only its TYPE and the siblings after it move into the divorce
                                ' batch.
                                If (sobtempary.GetUpperBound(0) = 0) Then
                                    ReDim sobtempary(1)
                                    fillrec("1 DIV Y", sobtempary(1))
                                End If
                                Do While (i + 1) <= recsin.GetUpperBound(0)
                                    If (recsin(i + 1).level <= hlvl) Then Exit Do
                                    i += 1
                                    recsin(i).level -= hlvl - 1
                                    Dim g As Integer
                                    For g = 1 To sobtempary.GetUpperBound(0)
                                        If sobtempary(g).level = recsin(i).level And _
                                            sobtempary(g).data = recsin(i).data And sobtempary(g).tag = recsin(i).tag Then Exit For
                                    Next
                                    If g > sobtempary.GetUpperBound(0) Then
                                        ReDim Preserve sobtempary(sobtempary.GetUpperBound(0) + 1)
                                        sobtempary(sobtempary.GetUpperBound(0)) = recsin(i)
                                    End If
                                Loop
                            Else
                                recnochange(i, j, recsin, recsout)
                            End If
                        Case "FAM DIV"
                            If (sobtempary.GetUpperBound(0) = 0) Then
                                ReDim sobtempary(1)
                                fillrec("1 DIV Y", sobtempary(1))
                            End If
                            ' The DIV record itself is not written; only its children are added to
                            ' the batch, after the same duplicate check.
                            Do While (i + 1) <= recsin.GetUpperBound(0)
                                If (recsin(i + 1).level <= 1) Then Exit Do
                                i += 1
                                Dim g As Integer
                                For g = 1 To sobtempary.GetUpperBound(0)
                                    If sobtempary(g).level = recsin(i).level And _
                                        sobtempary(g).data = recsin(i).data And sobtempary(g).tag = recsin(i).tag Then Exit For
                                Next
                                If g > sobtempary.GetUpperBound(0) Then
                                    ReDim Preserve sobtempary(sobtempary.GetUpperBound(0) + 1)
                                    sobtempary(sobtempary.GetUpperBound(0)) = recsin(i)
                                End If
                            Loop
                        Case Else
                            recnochange(i, j, recsin, recsout)
                    End Select
                End If
                ' Each handler leaves i on the last record it used, so this step moves to the
                ' first record not yet handled.
                i += 1
            Loop
            ' Flushes divorce details for the last top-level record, which has no following
            ' level-0 record to trigger the flush.
            If (sobtempary.GetUpperBound(0) > 0) Then
                Dim tk As Integer
                For tk = 1 To sobtempary.GetUpperBound(0)
                    recsout(j) = sobtempary(tk)
                    j += 1
                Next
            End If
            ReDim Preserve recsout(j - 1)
            j = recsout.GetUpperBound(0)
            ' Runs backwards so that each removal shifts only records that have already been
            ' checked.
            Do While j >= 1
                If recsout(j).tag = 0 Then
                    removegedcomrec(recsout, j)
                End If
                j -= 1
            Loop
        Catch ex As Exception
            logsconsolelog("Een fout weerhoudt het systeemervan verder te gaan, gebruik de gegevens op het volgende scherm om de fout te melden", fnumlog, Nothing, True, True)
            logsconsolelog(ex.ToString, fnumlog, Nothing, True, True)
            stopprog(True)
        End Try
    End Sub
    ''' <summary>
    ''' "natural" writes nothing. When the next record has the same data, ignoring case, the pair
    ''' collapses into one tag-177 record with the next record's level and data. Otherwise, also when
    ''' this is the last record, only this record is written, prefixed "(M) " for tag 78 and "(F) "
    ''' for any other tag. For example, Adopted twice gives one "Adopted".
    ''' </summary>
    Private Sub procmfrel(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' The data is never Nothing here because the main loop normalises it before dispatching.
        Select Case recsin(i).data.ToLower()
            Case "natural"

            Case Else
                If i < recsin.GetUpperBound(0) AndAlso recsin(i + 1).data.ToLower = recsin(i).data.ToLower Then
                    ' Uses up the second record, so the main loop's i += 1 moves past both.
                    i = i + 1
                    recsout(j).level = recsin(i).level
                    recsout(j).tag = 177
                    recsout(j).data = recsin(i).data
                    j = j + 1
                Else
                    recsout(j).level = recsin(i).level
                    recsout(j).tag = 177
                    If recsin(i).tag = 78 Then
                        recsout(j).data = "(M) " & recsin(i).data
                    Else
                        recsout(j).data = "(F) " & recsin(i).data
                    End If
                    j = j + 1
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Writes three nested records starting at this record's level. The third holds the address,
    ''' each deeper sub-record's data folded in, and those sub-records are removed from recsin. For
    ''' example, "Main St 1" with child "Springfield" gives "Main St 1, Springfield".
    ''' </summary>
    Sub procindiaddr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = recsin(i).level
        recsout(j).tag = 192
        recsout(j).data = ""
        recsout(j + 1).level = recsin(i).level + 1
        recsout(j + 1).tag = 94
        recsout(j + 1).data = ""
        recsout(j + 2).level = recsin(i).level + 2
        recsout(j + 2).tag = 119
        recsout(j + 2).data = recsin(i).data
        Do While (i + 1) <= recsin.GetUpperBound(0)
            ' Removing the absorbed records keeps i + 1 as the next unread record. The loop ends
            ' at the first record at or above this record's level.
            If recsin(i + 1).level <= recsin(i).level Then Exit Do
            recsout(j + 2).data &= ", " & recsin(i + 1).data
            Call removegedcomrec(recsin, i + 1)
        Loop
        j = j + 3
    End Sub
    ''' <summary>
    ''' Writes the same three-record shape as a matched schema template. The fixed text comes from
    ''' gedouttext(151) and the third record holds this record's data. The levels are always 1, 2
    ''' and 2, whatever the source level, and the children are left for the main loop to visit.
    ''' </summary>
    Sub procmedical(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 141
        recsout(j).data = ""
        recsout(j + 1).level = 2
        recsout(j + 1).tag = 213
        recsout(j + 1).data = gedouttext(151)
        recsout(j + 2).level = 2
        recsout(j + 2).tag = 168
        recsout(j + 2).data = recsin(i).data
        j = j + 3
    End Sub

End Module
