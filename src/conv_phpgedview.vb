''' <summary>
''' Converts a block of GEDCOM records, recsin, into the output form, recsout, by walking the input
''' once and dispatching on the tag path of each line, such as "FAM MARR TYPE". Lines whose path has
''' no special case are copied through recnochange. Selected paths go to helpers that rewrite them,
''' fold them into notes or drop them. Each helper takes the input cursor i and the output cursor j
''' by reference and leaves i on the last input line it consumed. While a family or individual is
''' open, module fields collect flags, the marriage type and buffered notes. proc_endfam or
''' proc_inidend spends that state when the next level-0 record starts or the input ends, adding
''' missing MARR, BIRT or DEAT events and placing the notes.
''' </summary>
Module conv_phpgedview
    Private Const modnum As Integer = 22
    ''' <summary>
    ''' Level of the input line being dispatched, used as the index into level and totallevel.
    ''' </summary>
    Private currentlevel As Integer
    ''' <summary>
    ''' Input cursor of the main loop; it is passed by reference to each helper, whose parameter of
    ''' the same name shadows this field.
    ''' </summary>
    Private i As Integer
    ''' <summary>
    ''' Next free slot in recsout; writing starts at 1, so j - 1 is the number of output records
    ''' produced so far.
    ''' </summary>
    Private j As Integer
    Private actiondone As Boolean
    ''' <summary>
    ''' Data set index given to conversion_out_phpgedview, used to reach gsets.dc(dsn) for RESI
    ''' pointers and by famspartnername.
    ''' </summary>
    Private dsn As Integer
    Private datanotetext As String
    Private indiid As String
    ''' <summary>
    ''' Count of entries in birtnotes; proc_inidend writes each entry under the BIRT event and then
    ''' resets the count to 0.
    ''' </summary>
    Private numbirtnotes As Integer = 0
    Private birtnotes(250) As String
    ''' <summary>
    ''' Count of entries in famnotes; reset to 0 by proc_endfam after the notes are placed.
    ''' </summary>
    Private numfamnotes As Integer = 0
    Private numdeatnotes As Integer = 0
    ''' <summary>
    ''' Level-2 NOTE records gathered while a family is open, from MARL, MARB and DIV PLAC handling;
    ''' proc_endfam writes them under the family's MARR. Entries start at index 1 and at most 250
    ''' fit.
    ''' </summary>
    Private famnotes(250) As gedcomrec
    Private deatnotes(250) As String
    ''' <summary>
    ''' Bare tag name seen at each GEDCOM level for the current line; levels above 9 do not fit.
    ''' </summary>
    Private level(9) As String
    ''' <summary>
    ''' Space-joined path of tag names from level 0 down to each level, used as the Select Case key
    ''' in the main loop.
    ''' </summary>
    Private totallevel(9) As String
    ''' <summary>
    ''' True while an individual record is open and still has to be closed by proc_inidend.
    ''' </summary>
    Private isindi As Boolean = False
    ''' <summary>
    ''' True while a family record is open and still has to be closed by proc_endfam.
    ''' </summary>
    Private isfam As Boolean = False
    ''' <summary>
    ''' Set when the open family has a MARR line, which decides how proc_endfam completes the
    ''' marriage.
    ''' </summary>
    Private marfound As Boolean = False
    ''' <summary>
    ''' Mapped TYPE value for the family's marriage, taken from FAM TYPE or MARR TYPE; empty means
    ''' none has been seen.
    ''' </summary>
    Private marrtype As String = ""
    Private birtfound As Boolean = False
    Private deatfound As Boolean = False
    ''' <summary>
    ''' Zero, or minus the recsout slot of a MARR line not yet followed by a MARR TYPE; proc_endfam
    ''' uses it to insert the missing TYPE line after that slot.
    ''' </summary>
    Private typset As Integer = 0

    ''' <summary>
    ''' Fills recsout from recsin and trims it to the records written. recsin is changed in place as
    ''' well: null data becomes an empty string, and FAM ORDI lines are rewritten before they are
    ''' dispatched.
    ''' </summary>
    Public Sub conversion_out_phpgedview(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, _
    ByRef seqnum As Integer, ByVal dsnin As Integer)
        Try
            ' The three marriage options are loaded from the ini file only while optsetout is
            ' still -1.
            If optsetout = -1 Then
                getinidata()
            End If
            dsn = dsnin
            ' The output buffer is fixed at 1000 records before conversion and cut down to j - 1
            ' at the end; writing begins at slot 1.
            ReDim recsout(1000)
            For i = 1 To UBound(recsout)
                recsout(i).data = ""
            Next

            ' A block that does not open with a level-0 line is only logged; conversion still goes
            ' on.
            If recsin(1).level <> 0 Then
                logsconsolelog("Een fout blok data aangeboeden aan de vertaal routine naar PHPgedview: eerste regel: " & _
                recsin(1).toprintline, fnumlog, , True, False)


            End If
            i = 1
            j = 1
            isfam = False
            isindi = False
            marfound = False
            birtfound = False
            deatfound = False
            Do While i <= UBound(recsin)
                ' Null data is turned into an empty string, so later comparisons, Like tests and
                ' Mid calls work on a string.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                currentlevel = recsin(i).level
                If currentlevel = 0 Then
                    ' Enum names carry one leading character before the tag, so Mid(..., 2) gives
                    ' the bare tag, e.g. TMARR gives MARR and T_EMAI gives _EMAI.
                    level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    ' The path is built from the parent's path, so 0 FAM, 1 MARR, 2 TYPE yields
                    ' "FAM MARR TYPE". This relies on the line at the level above having been seen
                    ' just before.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & (level(currentlevel))
                End If
                actiondone = False
                If i > UBound(recsin) Then Exit Do
                Select Case totallevel(currentlevel).ToUpper
                    ' The line is retagged MARR and a 2 TYPE "Religious" line is put at i + 1. i
                    ' is stepped back, so the loop's increment revisits the same slot, which is
                    ' then handled as FAM MARR, and the new line is handled as FAM MARR TYPE.
                    Case "FAM ORDI"
                        recsin(i).tag = gedtags.TMARR
                        insertgedcomrec(recsin, i + 1)
                        recsin(i + 1).level = 2
                        recsin(i + 1).tag = gedtags.TTYPE
                        recsin(i + 1).data = "Religious"

                        i = i - 1
                    ' A new level-0 record first completes the open individual or family.
                    Case "FAM"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = True
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    ' Header and submitter records are copied and leave no individual or family
                    ' open.
                    Case "HEAD", "SUBM"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        recnochange(i, j, recsin, recsout)
                    Case "INDI"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = True
                        ' Takes the text between the first two @ signs of the data, e.g. "@I12@"
                        ' gives "I12".
                        indiid = Mid(recsin(i).data, InStr(recsin(i).data, "@") + 1)
                        indiid = Left(indiid, InStr(indiid, "@") - 1)
                        recnochange(i, j, recsin, recsout)
                    Case "SOUR"
                        If isindi Then proc_inidend(i, j, recsin, recsout)
                        If isfam Then proc_endfam(i, j, recsin, recsout)
                        isfam = False
                        isindi = False
                        ' proc_sour consumes the whole source record and leaves i on its last
                        ' subrecord.
                        proc_sour(i, j, recsin, recsout)
                    Case "FAM DIV PLAC"
                        ' The divorce place is not written as a line; it becomes a family note
                        ' placed later by proc_endfam.
                        proc_divplac(i, j, recsin, recsout)
                    Case "FAM MARB"
                        ' MARB and MARL share one procedure, which consumes the event's whole
                        ' subtree whatever option is chosen.
                        proc_fammarb_pgv(i, j, recsin, recsout)
                    Case "FAM MARL"
                        proc_fammarl_pgv(i, j, recsin, recsout, False)
                    Case "FAM MARR"
                        marfound = True
                        ' Only the first MARR since the last MARR TYPE is remembered. Storing -j
                        ' marks its output slot, e.g. a MARR written at slot 37 stores -37.
                        If typset = 0 Then typset = -j
                        recnochange(i, j, recsin, recsout)
                    Case "FAM MARR TYPE"
                        ' proc_fammarrtype clears typset, because this MARR now has its TYPE.
                        proc_fammarrtype(i, j, recsin, recsout)
                    Case "FAM TYPE"
                        ' The FAM TYPE value is kept for the MARR TYPE; the line itself is not
                        ' copied.
                        proc_famtype(i, j, recsin, recsout)
                    Case "INDI BIRT"
                        ' Marks that the individual already has a BIRT, so proc_inidend adds no
                        ' empty one.
                        birtfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI DEAT"
                        ' Marks that the individual already has a DEAT, so proc_inidend adds no
                        ' empty one.
                        deatfound = True
                        recnochange(i, j, recsin, recsout)
                    Case "INDI FAMC NOTE", "INDI FAMC PEDI"
                        ' FAMC NOTE and FAMC PEDI lines become level-1 notes of the individual;
                        ' the FAMC line itself goes through Case Else.
                        proc_indifamcnotepedi(i, j, recsin, recsout)
                    Case "INDI FAMS NOTE"
                        proc_indifamsnote(i, j, recsin, recsout)
                    Case "INDI RESI"
                        ' proc_indiresi writes the whole RESI block, either from the line's
                        ' subrecords or from the record it points to.
                        proc_indiresi(i, j, recsin, recsout)
                    ' proc_indiresi leaves i on the RESI line, so its subrecords are dropped here.
                    Case "INDI RESI ADDR", "INDI RESI ADDR CITY", "INDI RESI ADDR CONT", "INDI RESI ADDR CTRY", "INDI RESI ADDR POST", "INDI RESI CITY", "INDI RESI CONT", "INDI RESI CTRY", "INDI RESI DATE", "INDI RESI NOTE", "INDI RESI NOTE CONT", "INDI RESI PHON", "INDI RESI PLAC", "INDI RESI ROLE", "INDI RESI SOUR", "INDI RESI POST"
                    Case "INDI ASSO", "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", _
                    "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", _
                    "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", _
                    "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", _
                    "FAM HUSB _QUAY", "FAM WIFE _QUAY", "FAM CHIL _QUAY"
                        ' These paths are handed to procmelvilinspecials together with their full
                        ' path string.
                        procmelvilinspecials(i, j, recsin, recsout, totallevel(currentlevel))


                    Case Else
                        recnochange(i, j, recsin, recsout)
                End Select
                ' Helpers leave i on the last line they consumed, so this step moves on to the
                ' first line not yet handled.
                i = i + 1
            Loop
            ' The last open individual or family is closed here, since no further level-0 line
            ' will come to trigger it.
            If isindi Then
                proc_inidend(i, j, recsin, recsout)
            End If
            If isfam Then proc_endfam(i, j, recsin, recsout)

            ' j is one past the last record written, so the array is cut to exactly the records
            ' produced.
            ReDim Preserve recsout(j - 1)
        Catch ex As Exception
            ' Any exception is logged with its message, its stack trace and the inner exception or
            ' current stack, then stopprog(True) is called.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & _
            ex.Message & ex.StackTrace, fnumlog, , True, True)
            If Not ex.InnerException Is Nothing Then
                logsconsolelog(ex.InnerException.ToString & vbCrLf & Environment.StackTrace, fnumlog, , True, True)
            Else
                logsconsolelog(vbCrLf & Environment.StackTrace, fnumlog, , True, True)
            End If
            stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the FAM TYPE value in marrtype for the MARR TYPE written later, mapped by its first
    ''' six upper-case characters. For example, "Living together" gives Partners and "Non married"
    ''' gives UNKNOWN. "EXTRA" matches only when the whole value is those five letters.
    ''' </summary>
    Private Sub proc_famtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        marrtype = recsin(i).data
        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select

    End Sub
    ''' <summary>
    ''' Closes a family. It adds or completes the MARR event, writes the buffered family notes under
    ''' it and resets the family state. When procopt_completefams is 2, it also fills a missing date
    ''' or place between a civil and a religious marriage.
    ''' </summary>
    Private Sub proc_endfam(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim k, x, y As Integer
        ' No MARR line was seen. What gets added depends on marrtype and, when that is empty, on
        ' nomarroutprocopt_pgv.
        If Not marfound Then
            Select Case marrtype
                Case ""
                    ' The option is asked for through getparameter only while it is still -1. A 0
                    ' read from the ini file matches no case below, so nothing is added.
                    If nomarroutprocopt_pgv = -1 Then
                        getparameter("nomarroutprocopt_pgv", nomarroutprocopt_pgv, nomarroutprocopt_pgv_question, nomarroutprocopt_pgv_options, 2, "*##*", "*##*")
                    End If
                    Select Case nomarroutprocopt_pgv
                        ' Option 1 adds a MARR with TYPE Unknown only when there are family notes
                        ' to carry; otherwise the family stays without a MARR.
                        Case 1
                            If numfamnotes > 0 Then
                                recsout(j).level = 1
                                recsout(j).tag = gedtags.TMARR
                                recsout(j + 1).level = 2
                                recsout(j + 1).tag = gedtags.TTYPE
                                recsout(j + 1).data = "Unknown"
                                j = j + 2
                                For x = 1 To numfamnotes
                                    recsout(j) = famnotes(x)
                                    j = j + 1
                                Next
                            End If
                        Case 2 'default to civil and a note
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = gedtags.TTYPE
                            recsout(j + 1).data = "Civil"
                            j = j + 2
                            If numfamnotes > 0 Then
                                For x = 1 To numfamnotes
                                    recsout(j) = famnotes(x)
                                    j = j + 1
                                Next
                            End If
                        Case 3
                            recsout(j).level = 1
                            recsout(j).tag = gedtags.TMARR
                            recsout(j + 1).level = 2
                            recsout(j + 1).tag = gedtags.TTYPE
                            recsout(j + 1).data = "Unknown"
                            j = j + 2
                            If numfamnotes > 0 Then
                                For x = 1 To numfamnotes
                                    recsout(j) = famnotes(x)
                                    j = j + 1
                                Next
                            End If
                    End Select

                ' marrtype can only come from FAM TYPE here, since a MARR TYPE implies a MARR
                ' line. A MARR with that TYPE is added, followed by the notes.
                Case Else
                    recsout(j).level = 1
                    recsout(j).tag = gedtags.TMARR
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = gedtags.TTYPE
                    recsout(j + 1).data = marrtype
                    j = j + 2
                    If numfamnotes > 0 Then
                        For x = 1 To numfamnotes
                            recsout(j) = famnotes(x)
                            j = j + 1
                        Next
                    End If
            End Select

        Else
            ' A MARR without a TYPE sits at slot -typset. A 2 TYPE line is inserted after it,
            ' holding Civil when no type is known, e.g. typset = -37 puts the TYPE at 38, and j
            ' grows by one.
            If marfound And typset < 0 Then
                k = -typset
                Do While k >= 1
                    ' The scan starts on the stored slot, which holds the 1 MARR line, so it
                    ' normally matches on the first pass.
                    If recsout(k).level = 0 Or (recsout(k).level = 1 And recsout(k).tag = gedtags.TMARR) Then
                        Select Case recsout(k).level
                            Case Is = 0
                                k = -typset
                                insertgedcomrec(recsout, k + 1)
                                recsout(k).level = 1
                                recsout(k).tag = gedtags.TMARR
                                j = j + 1
                            Case Is = "1"
                                k = -typset
                                insertgedcomrec(recsout, k + 1)

                                j = j + 1
                        End Select
                        If marrtype = "" Then
                            recsout(k + 1).level = 2
                            recsout(k + 1).tag = gedtags.TTYPE
                            recsout(k + 1).data = "Civil"
                        Else
                            recsout(k + 1).level = 2
                            recsout(k + 1).tag = gedtags.TTYPE
                            recsout(k + 1).data = marrtype

                        End If
                        Exit Do
                    End If
                    k = k + 1
                Loop
                ' The family notes are inserted starting at slot k + 1, directly below the MARR
                ' line, and j grows by their count.
                If numfamnotes > 0 Then
                    insertgedcomrec(recsout, k + 1, , numfamnotes)
                    k = k + 1
                    For x = 1 To numfamnotes
                        recsout(k) = famnotes(x)
                        k = k + 1
                    Next
                    j = j + numfamnotes
                End If
            Else
                ' The MARR already had its TYPE, so only the notes are needed. The last 1 MARR
                ' before j is found and the notes go right below it.
                k = j - 1
                Do While (recsout(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k).tag), 2)) <> "1 MARR"
                    k = k - 1
                Loop
                If numfamnotes > 0 Then
                    insertgedcomrec(recsout, k + 1, , numfamnotes)
                    k = k + 1
                    For x = 1 To numfamnotes
                        recsout(k) = famnotes(x)
                        k = k + 1
                    Next
                    j = j + numfamnotes
                End If
            End If
        End If
        ' The family state is cleared so the next family starts with no MARR, type or notes.
        typset = 0
        marfound = False
        isfam = False
        numfamnotes = 0
        marrtype = ""

        'end family data
        If procopt_completefams = 2 Then
            ' Hold TYPE, DATE and PLAC for up to two MARR events of the family, starting at index
            ' 1; tmptypl keeps each MARR's slot in recsout.
            Dim tmptyp(2), tmpdat(2), tmpplac(2) As String
            Dim tmptypnum As Integer = 0
            Dim tmptypl(2) As Integer
            ' Start from the last level-0 record before j, the head of the family being closed.
            For x = j - 1 To 1 Step -1
                ' Walks back to the level-0 line of the family just closed.
                If recsout(x).level = 0 Then Exit For
            Next
            ' x continues from that level-0 slot. For each MARR, its level-2 DATE, PLAC and TYPE
            ' are collected until the next level-1 line.
            For x = x To UBound(recsout)
                If recsout(x).tag = gedtags.TMARR Then
                    tmptypnum += 1
                    tmptypl(tmptypnum) = x
                    For y = x + 1 To UBound(recsout)
                        If recsout(y).level = 1 Then Exit For
                        If (recsout(y).level.ToString & " " _
                            & Mid(System.Enum.GetName(GetType(gedtags), recsout(y).tag), 2)) _
                            = "2 DATE" Then
                            tmpdat(tmptypnum) = recsout(y).data
                        End If
                        If (recsout(y).level.ToString & " " _
                            & Mid(System.Enum.GetName(GetType(gedtags), recsout(y).tag), 2)) _
                            = "2 PLAC" Then
                            tmpplac(tmptypnum) = recsout(y).data
                        End If
                        If (recsout(y).level.ToString & " " _
                            & Mid(System.Enum.GetName(GetType(gedtags), recsout(y).tag), 2)) _
                            = "2 TYPE" Then
                            tmptyp(tmptypnum) = recsout(y).data
                        End If

                    Next
                End If
            Next
            ' With two marriages, a religious one lacking both date and place borrows from a civil
            ' one. It gets the civil date as approximate plus note text 57, e.g. "12 MAY 1900"
            ' becomes "ABT 12 MAY 1900". Otherwise it gets the civil place plus note text 58. If
            ' the civil one has neither, both get place text 84.
            If tmptypnum = 2 Then
                For x = 1 To 2
                    If UCase(tmptyp(x)) = "RELIGIOUS" And tmpplac(x) Is Nothing And tmpdat(x) Is Nothing Then
                        y = 3 - x
                        If UCase(tmptyp(y)) = "CIVIL" Then
                            If Not tmpdat(y) Is Nothing Then
                                insertgedcomrec(recsout, tmptypl(x) + 1, , 2)
                                j = j + 2
                                ' A date that already contains ABT anywhere is used as it is.
                                If InStr(tmpdat(y), "ABT") = 0 Then tmpdat(y) = "ABT " & tmpdat(y)
                                recsout(tmptypl(x) + 1).level = 2
                                recsout(tmptypl(x) + 1).tag = gedtags.TDATE
                                recsout(tmptypl(x) + 1).data = tmpdat(y)
                                recsout(tmptypl(x) + 2).level = 2
                                recsout(tmptypl(x) + 2).tag = gedtags.TNOTE
                                recsout(tmptypl(x) + 2).data = gedouttext(57)

                            ElseIf Not tmpplac(y) Is Nothing Then
                                insertgedcomrec(recsout, tmptypl(x) + 1, , 2)
                                j = j + 2
                                recsout(tmptypl(x) + 1).level = 2
                                recsout(tmptypl(x) + 1).tag = gedtags.TPLAC
                                recsout(tmptypl(x) + 1).data = tmpplac(y)
                                recsout(tmptypl(x) + 2).level = 2
                                recsout(tmptypl(x) + 2).tag = gedtags.TNOTE
                                recsout(tmptypl(x) + 2).data = gedouttext(58)
                            Else
                                insertgedcomrec(recsout, tmptypl(y) + 1)
                                j = j + 1
                                recsout(tmptypl(y) + 1).level = 2
                                recsout(tmptypl(y) + 1).tag = gedtags.TPLAC
                                recsout(tmptypl(y) + 1).data = gedouttext(84)
                                ' The first insert moves a later marriage down by one.
                                If tmptypl(y) < tmptypl(x) Then tmptypl(x) += 1
                                insertgedcomrec(recsout, tmptypl(x) + 1)
                                recsout(tmptypl(x) + 1).level = 2
                                recsout(tmptypl(x) + 1).tag = gedtags.TPLAC
                                recsout(tmptypl(x) + 1).data = gedouttext(84)
                                j = j + 1
                            End If

                            ' Only one marriage is completed, so the second pass is skipped.
                            Exit For
                        End If
                    End If
                Next
            Else
                ' A single marriage with neither date nor place gets place text 84 so it is not
                ' left empty.
                If (tmptypnum = 1 AndAlso tmpdat(1) Is Nothing And tmpplac(1) Is Nothing) Then
                    insertgedcomrec(recsout, tmptypl(1) + 1)
                    j = j + 1
                    recsout(tmptypl(1) + 1).level = 2
                    recsout(tmptypl(1) + 1).tag = gedtags.TPLAC
                    recsout(tmptypl(1) + 1).data = gedouttext(84)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Closes an individual. It makes sure a BIRT and a DEAT event exist, places the buffered birth
    ''' and death notes under them and resets the individual state. It then drops a trailing CHR
    ''' line that has no substructure.
    ''' </summary>
    Private Sub proc_inidend(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim k, x As Integer
        ' No BIRT was written, so an empty 1 BIRT is put at j, followed by any buffered notes, and
        ' j moves past them.
        If Not birtfound Then
            recsout(j).level = 1
            recsout(j).tag = gedtags.TBIRT
            If numbirtnotes > 0 Then
                insertgedcomrec(recsout, j + 1, , UBound(birtnotes))
                For x = 1 To numbirtnotes
                    recsout(j + x).level = 2
                    recsout(j + x).tag = gedtags.TNOTE
                    ' Mid(..., 8) drops the first seven characters of each stored note.
                    recsout(j + x).data = Mid(birtnotes(x), 8)
                Next
            End If
            j = j + 1 + numbirtnotes
        Else
            ' A BIRT exists. The search goes back to the last 1 BIRT, then forward past its
            ' subrecords to the next level-1 line or to j, and the notes are inserted there.
            k = j - 1
            Do While (recsout(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k).tag), 2)) <> "1 BIRT"
                k = k - 1
            Loop
            k = k + 1
            Do Until recsout(k).level = 1 Or k = j
                k = k + 1
            Loop
            insertgedcomrec(recsout, k, , numbirtnotes)
            For x = 1 To numbirtnotes
                recsout(k + x - 1).level = 2
                recsout(k + x - 1).tag = gedtags.TNOTE
                recsout(k + x - 1).data = Mid(birtnotes(x), 8)
            Next
            j = j + numbirtnotes
        End If
        ' Death handling mirrors the birth handling above, using deatnotes and the last 1 DEAT
        ' line.
        If Not deatfound Then
            recsout(j).level = 1
            recsout(j).tag = gedtags.TDEAT
            If numdeatnotes > 0 Then
                insertgedcomrec(recsout, j + 1, , UBound(deatnotes))
                For x = 1 To numdeatnotes
                    recsout(j + x).level = 2
                    recsout(j + x).tag = gedtags.TNOTE
                    recsout(j + x).data = Mid(deatnotes(x), 8)
                Next
            End If
            j = j + 1 + numdeatnotes
        Else
            k = j - 1
            Do While (recsout(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsout(k).tag), 2)) <> "1 DEAT"
                k = k - 1
            Loop
            k = k + 1
            Do Until recsout(k).level = 1 Or k = j
                k = k + 1
            Loop
            insertgedcomrec(recsout, k, , numdeatnotes)
            For x = 1 To numdeatnotes
                recsout(k + x - 1).level = 2
                recsout(k + x - 1).tag = gedtags.TNOTE
                recsout(k + x - 1).data = Mid(deatnotes(x), 8)
            Next
            j = j + numdeatnotes
        End If


        birtfound = False
        deatfound = False
        numbirtnotes = 0
        numdeatnotes = 0
        'end individual data
        k = j - 1
        ' Scans back from the last written line to the nearest CHR line or the individual's
        ' level-0 line.
        Do Until recsout(k).level = 0 Or recsout(k).tag = gedtags.TCHR
            k = k - 1
        Loop
        ' A CHR-tagged record that ends the output, or is followed directly by another level-1
        ' record, has no substructure and is dropped.
        If Not recsout(k).level = "0" Then
            If k = j - 1 Then
                j = j - 1
            ElseIf recsout(k + 1).level = "1" Then
                removegedcomrec(recsout, k)
                j = j - 1
            End If
        End If
        isindi = False
    End Sub
    ''' <summary>
    ''' Handles a MARL line, or a MARB line when ismarb is True, under fammarloutprocopt_pgv or
    ''' fammarboutprocopt_pgv. The event is kept as MARL, turned into family notes, or dropped. On
    ''' return, i is on the last line of the event's subtree.
    ''' </summary>
    Private Sub proc_fammarl_pgv(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, _
    ByRef ismarb As Boolean)
        Dim marrnote As String
        Dim marrloutnote As String
        Dim n, k As Integer
        n = i
        Dim unkname As Boolean = False
        Dim isreligious As Boolean = False
        Dim isregistered As Boolean = False
        Dim ispartners As Boolean = False
        Dim iscivil As Boolean = False
        Dim haschur As Boolean = False
        Dim hasregis As Boolean = False

        'find out which notes we whant to write
        k = i - 1
        ' Walks back to the family's level-0 line, then forward through the whole family. It
        ' records whether MARL and MARB both occur and which TYPE values appear at any level.
        Do Until recsin(k).level = "0"
            k = k - 1
        Loop
        k = k + 1
        Do While k <= UBound(recsin)
            If recsin(k).level = 0 Then Exit Do
            If recsin(k).tag = gedtags.TMARL Then haschur = True
            If recsin(k).tag = gedtags.TMARB Then hasregis = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2) & " " & recsin(k).data).ToUpper = "TYPE REGISTERED" Then isregistered = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2) & " " & recsin(k).data).ToUpper = "TYPE RELIGIOUS" Then isreligious = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2) & " " & recsin(k).data).ToUpper = "TYPE PARTNERS" Then ispartners = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2) & " " & recsin(k).data).ToUpper = "TYPE CIVIL" Then iscivil = True
            If (Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2) & " " & recsin(k).data).ToUpper = "TYPE UNKNOWN" Then unkname = True

            k = k + 1
        Loop
        ' A family with none of the four recognised types counts as of unknown type.
        If Not isregistered And Not ispartners And Not isreligious And Not iscivil Then unkname = True
        ' Chooses the note texts for the two events. When both MARL and MARB are present, the MARB
        ' text differs from the MARL text; otherwise both use one text.
        If isreligious Or iscivil Then

            If haschur And hasregis Then
                marrnote = gedouttext(60)
                marrloutnote = gedouttext(61)
            Else
                marrnote = gedouttext(61)
                marrloutnote = gedouttext(61)
            End If

        ElseIf isregistered Then
            If haschur And hasregis Then
                marrnote = gedouttext(62)
                marrloutnote = gedouttext(63)
            Else
                marrnote = gedouttext(63)
                marrloutnote = gedouttext(63)
            End If
        ElseIf ispartners Then
            If haschur And hasregis Then
                marrnote = gedouttext(62)
                marrloutnote = gedouttext(64)
            Else
                marrnote = gedouttext(64)
                marrloutnote = gedouttext(64)
            End If
        ElseIf haschur And hasregis Then
            marrnote = gedouttext(60)
            marrloutnote = gedouttext(61)
        Else
            marrnote = gedouttext(61)
            marrloutnote = gedouttext(61)
        End If

        'choose procedure
        Dim notetext As String
        Dim varopt As Integer
        Dim tmptext, corr, plac, marrtypetxt, tmpsource, tmpdat, marrtext As String
        ' Option values are asked for only while still -1. Any value outside 1 to 4 runs no case
        ' below, and the subtree is simply skipped.
        If ismarb Then
            If fammarboutprocopt_pgv = -1 Then
                getparameter("fammarboutprocopt_pgv", fammarboutprocopt_pgv, fammarboutprocopt_pgv_question, fammarboutprocopt_pgv_options, fammarboutprocopt_pgv, "*##*", "*##*")
            End If
            varopt = fammarboutprocopt_pgv
            notetext = marrnote
        Else
            If fammarloutprocopt_pgv = -1 Then
                getparameter("fammarloutprocopt_pgv", fammarloutprocopt_pgv, fammarloutprocopt_pgv_question, fammarloutprocopt_pgv_options, fammarloutprocopt_pgv, "*##*", "*##*")
            End If
            varopt = fammarloutprocopt_pgv
            notetext = marrloutnote
        End If
        ' Collects the event's lines at level 2 and deeper. TYPE, SOUR, DATE and PLAC are kept by
        ' value; every other line's data is appended to tmptext after a carriage return.
        k = i + 1
        tmptext = ""
        marrtypetxt = ""
        plac = ""
        tmpsource = ""
        tmpdat = ""
        Do While k <= UBound(recsin)
            If recsin(k).level < 2 Then Exit Do
            If (recsin(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2)) = "2 TYPE" Then
                corr = (recsin(k).data).ToUpper
                Select Case corr
                    ' Civil and Religious are replaced by texts 65 and 66; other types are kept as
                    ' written.
                    Case "CIVIL"
                        marrtypetxt = gedouttext(65)
                    Case "RELIGIOUS"
                        marrtypetxt = gedouttext(66)
                    Case Else
                        marrtypetxt = recsin(k).data
                End Select
            ElseIf (recsin(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2)) = "2 SOUR" Then
                tmpsource = recsin(k).data
            ElseIf (recsin(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2)) = "2 DATE" Then
                tmpdat = recsin(k).data
            ElseIf (recsin(k).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(k).tag), 2)) = "2 PLAC" Then
                plac = recsin(k).data
            Else
                tmptext &= vbCr & recsin(k).data
            End If
            k = k + 1
        Loop
        ' A missing date is replaced by text 67 in the note.
        If tmpdat = "" Then tmpdat = gedouttext(67)
        ' Builds one sentence from templates 68 to 72: the date, the place if any, the note text,
        ' the type if any, a full stop, then the source.
        marrtext &= varinlitteral(gedouttext(68), tmpdat)
        If plac <> "" Then
            marrtext &= varinlitteral(gedouttext(69), plac)
        End If
        marrtext &= varinlitteral(gedouttext(70), notetext)
        If marrtypetxt <> "" Then
            marrtext &= varinlitteral(gedouttext(71), marrtypetxt)
        End If
        marrtext &= "."
        If tmpsource <> "" Then
            marrtext &= " " & upfirst(gedouttext(72)) & ": " & tmpsource & "."
        End If

        Select Case varopt
            ' Option 1 writes a bare 1 MARL, even for a MARB. NOTE children move into famnotes
            ' with the note text in brackets, MARB children are written as MARL tags, and all
            ' other children are copied.
            Case 1
                recsout(j).level = 1
                recsout(j).tag = gedtags.TMARL
                j = j + 1
                i = i + 1
                Do Until i > UBound(recsin)
                    If recsin(i).level < "2" Then Exit Do
                    If recsin(i).tag = gedtags.TNOTE Then
                        numfamnotes = numfamnotes + 1
                        famnotes(numfamnotes) = recsin(i)
                        famnotes(numfamnotes).data = "(" & notetext & ") " & recsin(i).data
                    Else
                        If recsin(i).tag = gedtags.TMARB Then
                            recsout(j).tag = gedtags.TMARL
                            j = j + 1
                        Else
                            recnochange(i, j, recsin, recsout)
                        End If
                    End If
                    i = i + 1
                Loop
            ' Option 2 stores the sentence as a family note, then one note per collected line.
            ' tmptext starts with a carriage return, so each pass strips it and cuts at the next
            ' one. For example, CR "a" CR "b" gives "(N) a" and then "b".
            Case 2 'output text to a note
                numfamnotes = numfamnotes + 1
                famnotes(numfamnotes).level = 2
                famnotes(numfamnotes).tag = gedtags.TNOTE
                famnotes(numfamnotes).data = marrtext
                Do Until Len(tmptext) <= 0
                    tmptext = Mid(tmptext, 2)
                    numfamnotes = numfamnotes + 1
                    If InStr(tmptext, vbCr) > 0 Then
                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = gedtags.TNOTE
                        famnotes(numfamnotes).data = "(" & notetext & ") " & Left(tmptext, InStr(tmptext, vbCr) - 1)
                        tmptext = Mid(tmptext, InStr(tmptext, vbCr))
                    Else
                        famnotes(numfamnotes).level = 2
                        famnotes(numfamnotes).tag = gedtags.TNOTE
                        famnotes(numfamnotes).data = tmptext
                        tmptext = ""
                    End If
                Loop
            ' Option 3 writes notes as option 2 does, and also prefixes the last line, when a type
            ' text was found or the family has no recognised type. Otherwise it acts as option 1.
            Case 3 'only output as note if marrload indicates marriage type
                If marrtypetxt <> "" Or (Not iscivil And Not isreligious And Not isregistered And Not ispartners) Then
                    numfamnotes = numfamnotes + 1
                    famnotes(numfamnotes).level = 2
                    famnotes(numfamnotes).tag = gedtags.TNOTE
                    famnotes(numfamnotes).data = marrtext
                    Do Until Len(tmptext) <= 0
                        tmptext = Mid(tmptext, 2)
                        numfamnotes = numfamnotes + 1
                        If InStr(tmptext, vbCr) > 0 Then
                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = gedtags.TNOTE
                            famnotes(numfamnotes).data = "(" & notetext & ") " & Left(tmptext, InStr(tmptext, vbCr) - 1)
                            tmptext = Mid(tmptext, InStr(tmptext, vbCr))
                        Else
                            famnotes(numfamnotes).level = 2
                            famnotes(numfamnotes).tag = gedtags.TNOTE
                            famnotes(numfamnotes).data = "(" & notetext & ") " & tmptext
                            tmptext = ""
                        End If
                    Loop
                Else
                    recsout(j).level = 1
                    recsout(j).tag = gedtags.TMARL
                    j = j + 1
                    i = i + 1
                    Do Until i > UBound(recsin)
                        If recsin(i).level < "2" Then Exit Do
                        If recsin(i).tag = gedtags.TNOTE Then
                            numfamnotes = numfamnotes + 1
                            famnotes(numfamnotes) = recsin(i)
                            famnotes(numfamnotes).data = "(" & notetext & ") " & recsin(i).data
                        Else
                            If recsin(i).tag = gedtags.TMARB Then
                                recsout(j).tag = gedtags.TMARL
                                j = j + 1
                            Else
                                recnochange(i, j, recsin, recsout)
                            End If
                        End If
                        i = i + 1
                    Loop
                End If
            ' Option 4 writes nothing and steps over every line of the event.
            Case 4 'no output
                i = i + 1

                Do Until i > UBound(recsin) OrElse recsin(i).level < "2"
                    i = i + 1
                Loop
        End Select
        ' Whatever the option, i is reset to the event line and moved to the last line deeper than
        ' it, so the main loop continues at the event's next sibling.
        i = n
        n = n + 1
        Do While n <= UBound(recsin)
            If recsin(n).level <= recsin(i).level Then Exit Do
            n = n + 1
        Loop
        i = n - 1
    End Sub
    Private Sub proc_fammarb_pgv(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        proc_fammarl_pgv(i, j, recsin, recsout, True)
    End Sub
    ''' <summary>
    ''' Writes a MARR TYPE with the same value mapping as proc_famtype and clears typset, since this
    ''' MARR now has its TYPE. marrtype keeps the mapped value for proc_endfam.
    ''' </summary>
    Private Sub proc_fammarrtype(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        typset = 0
        marrtype = recsin(i).data
        Select Case Left(marrtype.ToUpper, 6)
            Case "LIVING"
                marrtype = "Partners"
            Case "NON MA", "NON-MA", "NONMAR", "EXTRA", "EXTRA-", "EXTRAM"
                marrtype = "UNKNOWN"
        End Select
        recsout(j) = recsin(i)
        recsout(j).data = marrtype
        j = j + 1
    End Sub
    ''' <summary>
    ''' Rewrites a level-0 source record. Subrecords at any depth are gathered by tag: repeated TEXT
    ''' lines are joined without a separator, and for other tags the last value wins. The SOUR line
    ''' is copied, followed by TITL, ABBR, TEXT and PUBL at level 1, then the notes, then one note
    ''' built from MEDI, CALN, DATE, PLAC, REPO, EVEN and AGNC.
    ''' </summary>
    Private Sub proc_sour(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim k, x As Integer
        Dim abbr As String = ""
        Dim caln As String = ""
        Dim pubdat As String = ""
        Dim even As String = ""
        Dim agn As String = ""
        Dim medi As String = ""
        Dim numnotes As Integer
        Dim notes(150) As String
        Dim obje As String = ""
        Dim plac As String = ""
        Dim publ As String = ""
        Dim ref As String = ""
        Dim repo As String = ""
        Dim sour As String = ""
        Dim text As String = ""
        Dim title As String = ""
        k = i + 1
        Do Until k > UBound(recsin)
            If recsin(k).level <= recsin(i).level Then Exit Do
            Select Case recsin(k).tag
                Case Is = gedtags.TTEXT
                    text = text & recsin(k).data
                Case Is = gedtags.TDATE
                    pubdat = recsin(k).data
                Case Is = gedtags.TPLAC
                    plac = recsin(k).data
                Case Is = gedtags.TREFN
                    ref = recsin(k).data
                Case Is = gedtags.TREPO
                    repo = recsin(k).data
                Case Is = gedtags.TSOUR
                    sour = recsin(k).data
                Case Is = gedtags.TNOTE
                    numnotes = numnotes + 1
                    notes(numnotes) = recsin(k).data
                Case Is = gedtags.TCALN
                    caln = recsin(k).data
                Case Is = gedtags.TEVEN
                    even = recsin(k).data
                Case Is = gedtags.TOBJE
                    obje = recsin(k).data
                Case Is = gedtags.TAGNC
                    agn = recsin(k).data
                Case Is = gedtags.TMEDI
                    medi = recsin(k).data
                Case Is = gedtags.TTITL
                    title = recsin(k).data
                Case Is = gedtags.TPUBL
                    publ = recsin(k).data
                Case Is = gedtags.TABBR
                    abbr = recsin(k).data
            End Select
            k = k + 1
        Loop
        recsout(j) = recsin(i)
        j = j + 1
        If title <> "" Then recsout(j).level = 1 : recsout(j).tag = gedtags.TTITL : recsout(j).data = title : j = j + 1
        If abbr <> "" Then recsout(j).level = 1 : recsout(j).tag = gedtags.TABBR : recsout(j).data = abbr : j = j + 1
        If text <> "" Then recsout(j).level = 1 : recsout(j).tag = gedtags.TTEXT : recsout(j).data = text : j = j + 1
        If publ <> "" Then recsout(j).level = 1 : recsout(j).tag = gedtags.TPUBL : recsout(j).data = publ : j = j + 1
        If numnotes > 0 Then
            For x = 1 To numnotes
                ' Notes are placed one level below the SOUR line, which makes them level 1.
                recsout(j).level = recsin(i).level + 1 : recsout(j).tag = gedtags.TNOTE : recsout(j).data = notes(x) : j = j + 1
            Next
        End If
        ' The summary note starts from template 73, and each present value adds a phrase from
        ' templates 74 to 80.
        text = gedouttext(73)
        If medi <> "" Then
            text = text & varinlitteral(gedouttext(74), medi)
        End If
        If caln <> "" Then
            text = text & varinlitteral(gedouttext(75), caln)
        End If
        If pubdat <> "" Then
            text = text & varinlitteral(gedouttext(76), pubdat)
        End If
        If plac <> "" Then
            text = text & varinlitteral(gedouttext(77), plac)
        End If
        If repo <> "" Then
            text = text & varinlitteral(gedouttext(78), repo)
        End If
        If even <> "" Then
            text = text & varinlitteral(gedouttext(79), even)
        End If
        If agn <> "" Then
            text = text & varinlitteral(gedouttext(80), agn)
        End If
        ' The note is written only when some value was added. The Mid statement overwrites the
        ' last character with a full stop without changing the length.
        If text <> gedouttext(73) Then Mid(text, Len(text), 2) = ". " : recsout(j).level = recsin(i).level + 1 : recsout(j).tag = gedtags.TNOTE : recsout(j).data = text : j = j + 1
        ' i is left on the record's last subrecord, so the main loop resumes at the next record.
        i = k - 1
    End Sub

    ''' <summary>
    ''' Writes a 1 RESI block for an individual, from its subrecords or, when the data is an @...@
    ''' pointer, from the records gsets.dc(dsn).refsrecs returns for it. Values are remapped: SITE
    ''' to 3 CITY, ADDR or else PHON to 3 ADDR, _WWW to 3 CTRY, OBJE to 2 SUBJ, and AGNC to a note
    ''' with text 86. i stays on the RESI line.
    ''' </summary>
    Private Sub proc_indiresi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim k As Integer
        Dim chan As String = ""
        Dim plac As String = ""
        Dim notice As String = ""
        Dim addr As String = ""
        Dim email As String = ""
        Dim phon As String = ""
        Dim numnotes As Integer = 0
        Dim notes(250) As String
        Dim web As String = ""
        Dim reftyp As String = ""
        Dim resnr As String = ""
        Dim text As String = ""
        Dim refs(0) As gedcomrec
        ' The pattern matches data that starts and ends with an @ sign.
        If recsin(i).data Like "@*@" Then
            refs = gsets.dc(dsn).refsrecs(gsets.dc(dsn).decoderefsnum(recsin(i).data & " RESI", False), True, dialect_out)
        Else
            k = 0
            ' Copies the level-2 and deeper lines after the RESI line into refs from index 1;
            ' refs(0) stays empty.
            Do Until k + i >= UBound(recsin)
                k = k + 1
                If recsin(i + k).level < 2 Then Exit Do
                ReDim Preserve refs(k)
                refs(k) = recsin(i + k)

            Loop
        End If
        k = 1
        Do Until k > UBound(refs)
            If refs(k).level < 2 Then Exit Do
            Select Case refs(k).tag
                Case Is = gedtags.TSITE
                    chan = refs(k).data
                Case Is = gedtags.TADDR
                    plac = refs(k).data
                Case Is = gedtags.TPHON
                    phon = refs(k).data
                Case Is = gedtags.T_EMAI
                    email = refs(k).data
                Case Is = gedtags.TNOTE
                    numnotes = numnotes + 1
                    notes(numnotes) = refs(k).data
                    If k < UBound(refs) Then
                        ' A TYPE that follows a NOTE is relabelled as a NOTE at the note's level,
                        ' so the next pass stores it as another note rather than as the RESI type.
                        If refs(k + 1).tag = gedtags.TTYPE AndAlso refs(k + 1).level >= refs(k).level Then
                            refs(k + 1).level = refs(k).level
                            refs(k + 1).tag = refs(k).tag
                        End If
                    End If
                Case Is = gedtags.T_WWW
                    web = refs(k).data
                Case Is = gedtags.TOBJE
                    notice = refs(k).data
                Case Is = gedtags.TTYPE
                    reftyp = refs(k).data
                Case Is = gedtags.TAGNC
                    text = refs(k).data
            End Select
            k = k + 1
        Loop
        ' The RESI line is written without its data, so a pointer is not carried into the output.
        recsout(j).level = 1
        recsout(j).tag = gedtags.TRESI
        j = j + 1
        ' A 2 TYPE line is written whenever any address-like value exists, even when the type
        ' itself is empty.
        If reftyp <> "" Or chan <> "" Or plac <> "" Or phon <> "" Or email <> "" Or web <> "" Then
            recsout(j).level = 2
            recsout(j).tag = gedtags.TTYPE
            recsout(j).data = reftyp
            j = j + 1
        End If
        If chan <> "" Then
            recsout(j).level = 3
            recsout(j).tag = gedtags.TCITY
            recsout(j).data = chan
            j = j + 1
        End If
        If plac <> "" Then
            recsout(j).level = 3
            recsout(j).tag = gedtags.TADDR
            recsout(j).data = plac
            j = j + 1
        ElseIf phon <> "" Then
            recsout(j).level = 3
            recsout(j).tag = gedtags.TADDR
            recsout(j).data = phon
            j = j + 1
        End If
        If web <> "" Then
            recsout(j).level = 3
            recsout(j).tag = gedtags.TCTRY
            recsout(j).data = web
            j = j + 1
        End If
        If notice <> "" Then
            recsout(j).level = 2
            recsout(j).tag = gedtags.TSUBJ
            recsout(j).data = notice
            j = j + 1
        End If
        If numnotes > 0 Then
            For k = 1 To numnotes
                recsout(j).level = 2
                recsout(j).tag = gedtags.TNOTE
                recsout(j).data = "" & notes(k)
                j = j + 1
            Next
        End If
        If text <> "" Then
            recsout(j).level = 2
            recsout(j).tag = gedtags.TNOTE
            recsout(j).data = gedouttext(86) & ": " & text
            j = j + 1
        End If
    End Sub

    ''' <summary>
    ''' Turns a DIV PLAC into a family note from template 86 with the place filled in. The line
    ''' itself is not written; proc_endfam later places the note under the MARR.
    ''' </summary>
    Private Sub proc_divplac(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        numfamnotes = numfamnotes + 1
        famnotes(numfamnotes).level = 2
        famnotes(numfamnotes).tag = gedtags.TNOTE
        famnotes(numfamnotes).data = varinlitteral(upfirst(gedouttext(86)), recsin(i).data)
    End Sub
    ''' <summary>
    ''' Sets the built-in defaults for the three marriage options, the same values getinidata uses
    ''' for missing keys.
    ''' </summary>
    Public Sub opts_phpgedview_out()
        nomarroutprocopt_pgv = 2
        fammarloutprocopt_pgv = 3
        fammarboutprocopt_pgv = 2
    End Sub
    ''' <summary>
    ''' Reads the three options from the ini file, and missing keys get the defaults. Val turns
    ''' non-numeric text into 0, which matches no option case later on.
    ''' </summary>
    Private Sub getinidata()
        Dim tmpval As String
        tmpval = gedini.getvalue("nomarroutprocopt_pgv", fnameini)
        If tmpval Is Nothing Then nomarroutprocopt_pgv = 2 Else nomarroutprocopt_pgv = Val(tmpval)
        tmpval = gedini.getvalue("fammarloutprocopt_pgv", fnameini)
        If tmpval Is Nothing Then fammarloutprocopt_pgv = 3 Else fammarloutprocopt_pgv = Val(tmpval)
        tmpval = gedini.getvalue("fammarboutprocopt_pgv", fnameini)
        If tmpval Is Nothing Then fammarboutprocopt_pgv = 2 Else fammarboutprocopt_pgv = Val(tmpval)
    End Sub
    ''' <summary>
    ''' Writes the FAMC NOTE or PEDI value as a level-1 NOTE of the individual, prefixed by text 55
    ''' in brackets.
    ''' </summary>
    Private Sub proc_indifamcnotepedi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = "(" & gedouttext(55) & ") " & recsin(i).data
        j = j + 1
    End Sub

    ''' <summary>
    ''' Writes a FAMS NOTE as a level-1 NOTE of the individual. When famspartnername returns a name,
    ''' the note is prefixed by text 91 filled with that name.
    ''' </summary>
    Private Sub proc_indifamsnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim partnername As String = famspartnername(i, recsin, dsn, indiid)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = If(partnername = "", "", "(" & varinlitteral(upfirst(gedouttext(91)), partnername) & ") ") & recsin(i).data
        j = j + 1
        ' The note's continuation lines follow it one level below it.
        copycontinuations(i, j, recsin, recsout)
    End Sub
End Module
