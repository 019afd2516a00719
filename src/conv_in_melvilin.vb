''' <summary>
''' Builds a new GEDCOM record array from an input array by walking the input once and rewriting
''' selected individual and family structures into EVEN, NOTE, CENS and MARR forms, passing all
''' other records to recnochange. The input cursor i and output cursor j are module fields handed
''' ByRef to every handler, so each handler moves j past what it writes and may move i onto the last
''' input record it consumed. Each record is routed by a path of tag names from level 0 down to its
''' own level, kept in totallevel. After the walk, empty trailing output slots are cut off.
''' </summary>
Module conv_in_melvilin
    Const modnum As Integer = 22
    Private currentlevel, i, j As Integer
    Private actiondone As Boolean
    Dim dsn As Integer
    '-------------------------------------------------------------------
    Dim numnames As Integer = 0
    ''' <summary>
    ''' Indexed by record level, so only levels 0 to 9 fit. totallevel(n) joins the tag names of the
    ''' current level-0 to level-n ancestors with spaces, e.g. "INDI BIRT _MELVILIN_TIME".
    ''' </summary>
    Dim level(9) As String
    Dim totallevel(9) As String
    Dim livingfound As Boolean = False
    Dim deatfound As Boolean = False
    Dim isindi As Boolean = False
    '-------------------------------------------------------------------

    Public Sub conversion_in_melvilin(ByVal fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal dsnin As Integer)
        Try
            dsn = dsnin
            ' Output starts with room for 1000 records from index 1; the main loop adds more before
            ' the handlers, which write up to two slots ahead of j, can pass its end.
            ReDim recsout(1000)

            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next i

            ' A first record deeper than level 0 would have no parent path to build on, so it
            ' stops the program with the offending record shown.
            If recsin(1).level <> 0 Then
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & recsin(1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(True)
            End If

            i = 1
            j = 1
            deatfound = False
            livingfound = False
            isindi = False
            While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 2)
                ' Handlers call string methods such as StartsWith on data, so a missing value is
                ' turned into an empty string first.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                If i > recsin.GetUpperBound(0) Then
                    Exit While
                End If
                currentlevel = recsin(i).level

                If currentlevel = 0 Then
                    ' Mid from position 2 drops the first character of the enum member name, so a
                    ' member such as TNOTE gives "NOTE".
                    level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    totallevel(0) = level(0)
                Else
                    level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                    If level(currentlevel).IndexOf(" ") > 0 Then
                        level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                    End If
                    ' A deeper record extends the path saved by the latest record one level up.
                    ' Because records arrive in tree order, that entry always belongs to its
                    ' parent.
                    totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                End If

                actiondone = False

                Select Case totallevel(currentlevel)
                    ' The predicate record itself is retagged as a level-2 NOTE and passed on. Its
                    ' value thus ends up as the note under the EVEN and TYPE pair written just
                    ' before it.
                    Case "INDI PRED"
                        fillrec("1 EVEN", recsout(j))
                        fillrec("2 TYPE Predikaat", recsout(j + 1))
                        j = j + 2
                        recsin(i).tag = gedtags.TNOTE
                        recsin(i).level = 2
                        recnochange(i, j, recsin, recsout)
                    Case "INDI SOCF"
                        fillrec("1 EVEN", recsout(j))
                        fillrec("2 TYPE Opleiding", recsout(j + 1))
                        j = j + 2
                        recsin(i).tag = gedtags.TNOTE
                        recsin(i).level = 2
                        recnochange(i, j, recsin, recsout)
                    Case "INDI BIRT _MELVILIN_TIME"
                        proc_birttime(i, j, recsin, recsout)
                    Case "INDI DEAT _MELVILIN_TIME"
                        proc_deattime(i, j, recsin, recsout)
                    Case "INDI _MELVILIN_TBS"
                        proc_tbs(i, j, recsin, recsout)
                    Case "INDI _MELVILIN_VRM"
                        proc_vrm(i, j, recsin, recsout)
                    Case "INDI EDUC", "INDI EDUC DATE", "INDI EDUC TYPE", "INDI EDUC SOUR", "INDI EDUC NOTE"
                        proc_indieduc(i, j, recsin, recsout)
                    Case "INDI EVEN", "INDI EVEN NOTE", "INDI EVEN SOUR", "INDI EVEN DATE", "INDI EVEN TYPE"
                        proc_indieven(i, j, recsin, recsout)
                    Case "INDI OBJE"
                        procindiobj(i, j, recsin, recsout)
                    Case "INDI PROP", "INDI PROP TYPE", "INDI PROP NOTE", "INDI PROP SOUR", "INDI PROP DATE"
                        proc_indiprop(i, j, recsin, recsout)
                    ' "RESI" matches a RESI record at level 0 as well as one under an individual.
                    Case "INDI RESI", "RESI"
                        procresi(i, j, recsin, recsout)
                    Case "INDI TITL", "INDI TITL DATE", "INDI TITL TYPE", "INDI TITL SOUR", "INDI TITL NOTE"
                        proc_indititl(i, j, recsin, recsout)
                    Case "FAM _MELVILIN_NOREL"
                        proc_norel(i, j, recsin, recsout)
                    Case "INDI ASSO"
                        proc_procasso(i, j, recsin, recsout)
                    Case Else
                        recnochange(i, j, recsin, recsout)

                End Select
                ' Handlers that consume children leave i on the last child, so this step lands on
                ' the next unprocessed record.
                i = i + 1
            End While

            ' Unused slots keep level 0 and tag 0. Scanning back from the end stops at the last
            ' filled record, and the array is shrunk to that size.
            j = recsout.GetUpperBound(0)
            While recsout(j).level = 0 And recsout(j).tag = 0
                j = j - 1
            End While
            ReDim Preserve recsout(j)
            '--------------------------------------------------------------

        Catch ex As System.Exception
            ' Any failure is logged with message and stack traces, including an inner exception if
            ' present, and then stops the program.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex.Message & ex.StackTrace, fnumlog, Nothing, True, True)
            If ex.InnerException IsNot Nothing Then
                logsconsolelog(ex.InnerException.ToString & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
            End If
            stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the record with a level-1 CENS and a level-2 NOTE holding fixed text 49; the input
    ''' value is not carried over.
    ''' </summary>
    Private Sub proc_tbs(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TCENS
        recsout(j + 1).level = 2
        recsout(j + 1).tag = gedtags.TNOTE
        recsout(j + 1).data = cDeclares.gedouttext(49)
        j = j + 2
    End Sub


    ''' <summary>
    ''' Same pattern as proc_tbs, but writes a level-1 MARR with fixed text 50 as its note.
    ''' </summary>
    Private Sub proc_vrm(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TMARR
        recsout(j + 1).level = 2
        recsout(j + 1).tag = gedtags.TNOTE
        recsout(j + 1).data = cDeclares.gedouttext(50)
        j = j + 2
    End Sub

    ''' <summary>
    ''' Writes one level-2 NOTE in place of the time record, merging its value into text 51 via
    ''' varinlitteral. proc_deattime does the same with text 52.
    ''' </summary>
    Private Sub proc_birttime(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = varinlitteral(cDeclares.gedouttext(51), recsin(i).data)
        j = j + 1
    End Sub

    Private Sub proc_deattime(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 2
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = varinlitteral(cDeclares.gedouttext(52), recsin(i).data)
        j = j + 1
    End Sub

    ''' <summary>
    ''' The no-relation marker becomes a single level-1 NOTE with fixed text 53.
    ''' </summary>
    Private Sub proc_norel(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = cDeclares.gedouttext(53)
        j = j + 1
    End Sub

    ''' <summary>
    ''' Emits an EVEN with an empty value, a TYPE with text 149 and a NOTE holding the PROP value,
    ''' then passes on every deeper record. The local currentlevel hides the module field of the
    ''' same name.
    ''' </summary>
    Sub proc_indiprop(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        '----------------------------------------------------------------------
        Dim datavalue As String
        Dim currentlevel As Integer = recsin(i).level

        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TEVEN
        recsout(j).data = ""
        datavalue = recsin(i).data
        j = j + 1

        recsout(j).level = recsin(i).level + 1
        recsout(j).tag = gedtags.TTYPE
        recsout(j).data = cDeclares.gedouttext(149)
        j = j + 1
        recsout(j).level = recsin(i).level + 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = datavalue
        j = j + 1

        ' Consumes only records deeper than the PROP. For example, PROP at level 1 followed by 2
        ' DATE, 2 SOUR and 1 BIRT advances i twice and stops on SOUR.
        While i + 1 <= recsin.GetUpperBound(0)
            If recsin(i + 1).level <= currentlevel Then
                Exit While
            End If
            i = i + 1
            recnochange(i, j, recsin, recsout)
        End While
        '----------------------------------------------------------------------
    End Sub

    Sub proc_indieven(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        '----------------------------------------------------------------------
        Dim datavalue As String
        Dim currentlevel As Integer = recsin(i).level

        ' A filled EVEN becomes an EVEN with an empty value, and its value moves to a NOTE one
        ' level down.
        If recsin(i).data = "" Then
            'lege events niet produceren
            recnochange(i, j, recsin, recsout)
        Else
            recsout(j).level = recsin(i).level
            recsout(j).tag = gedtags.TEVEN
            recsout(j).data = ""
            datavalue = recsin(i).data
            j = j + 1

            recsout(j).level = recsin(i).level + 1
            recsout(j).tag = gedtags.TNOTE
            recsout(j).data = datavalue
            j = j + 1
        End If


        ' Children are passed on whether or not the EVEN was rewritten, and i ends on the last
        ' child.
        While i + 1 <= recsin.GetUpperBound(0)
            If recsin(i + 1).level <= currentlevel Then
                Exit While
            End If
            i = i + 1
            recnochange(i, j, recsin, recsout)
        End While
        '----------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Same layout as proc_indiprop: EVEN, TYPE with text 150, NOTE with the EDUC value, then the
    ''' passed-on children.
    ''' </summary>
    Sub proc_indieduc(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        '----------------------------------------------------------------------
        Dim datavalue As String
        Dim currentlevel As Integer = recsin(i).level

        recsout(j).level = recsin(i).level
        recsout(j).tag = gedtags.TEVEN
        recsout(j).data = ""
        datavalue = recsin(i).data
        j = j + 1

        recsout(j).level = currentlevel + 1
        recsout(j).tag = gedtags.TTYPE
        recsout(j).data = cDeclares.gedouttext(150)
        j = j + 1
        recsout(j).level = currentlevel + 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = datavalue
        j = j + 1

        While i + 1 <= recsin.GetUpperBound(0)
            If recsin(i + 1).level <= currentlevel Then
                Exit While
            End If
            i = i + 1
            recnochange(i, j, recsin, recsout)
        End While
        '----------------------------------------------------------------------
    End Sub

    Sub procindiobj(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim currentlevel As Integer
        ' A value of -1 means the option has not been set yet, so getparameter is asked to fill it
        ' before it is tested.
        If multimedtooutput = -1 Then getparameter("multimedtooutput", multimedtooutput, multimedtooutput_question, multimedtooutput_options, 0, "*##*", "*##*")
        If multimedtooutput = 2 Then
            recnochange(i, j, recsin, recsout)
        Else
            currentlevel = recsin(i).level
            i = i + 1

            While i <= recsin.GetUpperBound(0)
                If recsin(i).level <= currentlevel Then

                    Exit While
                End If
                i = i + 1
            End While
            ' The loop stops on the first record at or above the OBJE level. Stepping back one
            ' lets the main loop's increment land on it. For example, with OBJE at 10, children at
            ' 11 and 12, and a sibling at 13, i ends at 12.
            i = i - 1

        End If
    End Sub

    Sub proc_indititl(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim currentlevel As Integer = recsin(i).level

        ' The TITL record is passed on first. Each child's value is then appended in parentheses
        ' to the record just written at j - 1, and the children are not written themselves. For
        ' example, a value "Dr" with one child "honoris causa" becomes "Dr (honoris causa)".
        recnochange(i, j, recsin, recsout)

        While i + 1 <= recsin.GetUpperBound(0)
            If recsin(i + 1).level <= currentlevel Then Exit While
            i = i + 1
            recsout(j - 1).data = recsout(j - 1).data & " (" & recsin(i).data & ")"
        End While
    End Sub

    Sub procresi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' A value wrapped in @ is a pointer. Only that record is handled here, and its children
        ' are left for the main loop.
        If recsin(i).data.StartsWith("@") And recsin(i).data.EndsWith("@") Then
            recnochange(i, j, recsin, recsout)
            Exit Sub
        End If
        Dim k As Integer = 1
        k = 1

        While i + k <= recsin.GetUpperBound(0)
            If recsin(i + k).level <= recsin(i).level Then
                Exit While
            End If
            If recsin(i + k).tag = gedtags.TPUBL Then
                ' removegedcomrec shrinks recsin, so k is reset to 0. After the increment, the
                ' scan restarts from the first child, since the records have shifted.
                removegedcomrec(recsin, i + k)
                'verwijderen een stap terugspringen
                k = 0
            End If
            k = k + 1
        End While
        recnochange(i, j, recsin, recsout)
        k = i + 1
        While k <= recsin.GetUpperBound(0)
            If recsin(k).level <= recsin(i).level Then
                Exit While
            End If
            recnochange(k, j, recsin, recsout)
            k = k + 1
        End While
        ' i ends on the last child passed on. The upper bound is reread each pass because the
        ' removals above shrink the array.
        i = k - 1
    End Sub


    ''' <summary>
    ''' The parameters are untyped and therefore late bound. totallevel is the path string of the
    ''' current record. For the _INQU paths it writes an EVEN, a TYPE and a NOTE naming what is
    ''' still to be researched; for the VAR variants, the note text is the value of the next input
    ''' record, which is consumed.
    ''' </summary>
    Sub procmelvilinspecials(ByRef i, ByRef j, ByRef recsin, ByRef recsout, ByRef totallevel)
        Dim interntekst As String

        Select Case totallevel
            Case "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT"
                j = j + 1
                fillrec("1 EVEN", recsout(j))
                j = j + 1
                fillrec("2 TYPE Nog uit te zoeken", recsout(j))
                j = j + 1
                Select Case totallevel
                    Case "INDI _INQUBIRT"
                        interntekst = "geboorte"
                    Case "INDI _INQURELA"
                        interntekst = "relatie"
                    Case "INDI _INQUCHIL"
                        interntekst = "kinderen"
                    Case "INDI _INQUDEAT"
                        interntekst = "overlijden"
                    Case "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3"
                        i = i + 1
                        interntekst = recsin(i).data
                End Select
                j = j + 1
                fillrec("2 NOTE " & interntekst, recsout(j))

            Case "FAM HUSB _QUAY", "FAM CHIL _QUAY"

        End Select
    End Sub

    ''' <summary>
    ''' Gathers the ASSO value and the QUAY, TYPE, RELA and NOTE records directly after it, and
    ''' stores them through gsets.dc(dsn).assoadd instead of writing output. The association
    ''' therefore does not appear in recsout, and j is unchanged. Fields not found stay ".".
    ''' </summary>
    Sub proc_procasso(ByRef i, ByRef j, ByRef recsin, ByRef recsout)
        Dim event_assoc As String
        Dim quay As String = "."
        Dim asso_type, asso_note, who_did_it, assoenp As String
        assoenp = "."
        asso_type = "."
        who_did_it = "."
        asso_note = "."
        '1\ASSO 1\ relasjonstype (reltype)
        '2\ type (hvem gjorde det)
        '2\ role of (Assos regel))
        '2\ Quay volgende nivaa
        '2\ Note
        event_assoc = recsin(i).data

        ' Stopping one short of the upper bound keeps i + 1 valid. Collection ends at the first
        ' following record whose tag is not among the four, whatever its level.
        While i < recsin.GetUpperBound(0)
            Select Case recsin(i + 1).tag
                Case gedtags.TQUAY
                    i = i + 1
                    quay = recsin(i).data
                Case gedtags.TTYPE
                    i = i + 1
                    asso_type = recsin(i).data
                Case gedtags.TRELA
                    i = i + 1
                    assoenp = recsin(i).data
                Case gedtags.TNOTE
                    i = i + 1
                    ' Keeps only the text after the last space. For example, "see @I5@" gives
                    ' "@I5@". With no space, LastIndexOf gives -1, so Mid starts at 1 and keeps
                    ' the whole value.
                    asso_note = Mid(recsin(i).data, recsin(i).data.ToString.LastIndexOf(" ") + 2)
                Case Else
                    Exit While
            End Select
        End While


        ' For a FAM type, the note goes in the second argument and the ASSO value in the fourth.
        ' Otherwise the ASSO value goes second and "." fourth. The first argument is always the
        ' value of the first input record.
        If asso_type.ToUpper = "FAM" Then
            gsets.dc(dsn).assoadd(recsin(1).data, asso_note, assoenp, event_assoc, quay)
        Else
            gsets.dc(dsn).assoadd(recsin(1).data, event_assoc, assoenp, ".", quay)
        End If
        '1\ ASSO type
        '2\ Quay
        '2\ Note
        '2\ RELA
    End Sub
End Module
