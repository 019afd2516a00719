' Repairs a GEDCOM dataset picked by index from gsets.dc, working on the shared data in place.
' loopcheck calls loopage for each person and, when the loopitems list comes back filled, asks the
' user which child link to cut. It removes that link from both the family and the child, then
' rescans until no cut is made. dubrefsid renames reference blocks whose ids collide. hiddenrefs
' adds pointer records to persons and families whose record text names a reference id but has no
' pointer to it.
Imports System.Data.SqlClient

Partial Public Class readinput
    ''' <summary>
    ''' Index into cDeclares.lm, used as the message template when a removed loop link is logged.
    ''' </summary>
    Const modnum As Integer = 16

    ''' <summary>
    ''' Sets changed to True when at least one link is removed, so the caller knows to run the check
    ''' again; it is never set back to False here.
    ''' </summary>
    Public Sub loopcheck(ByVal dsn As Integer, ByRef changed As Boolean)
        Dim looploop As Boolean
        Dim g As Integer
        Dim ii As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim dum As Long
        Dim answ As String
        Dim us() As String
        Dim udef As String
        Dim um As String
        Dim ui As Integer
        Dim lage As Integer
        Dim h As Integer
        Dim numup As Integer
        Dim i2 As Integer
        Dim lines() As String
        Dim indents() As Integer
        ReDim lines(0)
        ReDim indents(0)
        looploop = True
        ' Each pass scans every person from the start. A removal sets looploop and leaves the
        ' person loop, so the next pass runs with fresh per-person state and can find any loop
        ' still left.
        Do While looploop = True
            looploop = False
            With gsets.dc(dsn)
                ' Both per-person fields are reset before each pass, so values worked out before a
                ' link was removed are not reused.
                For i2 = 1 To .numpersons
                    .pers(i2).persagebeingcalculated = False
                    .pers(i2).calcminage = -2
                Next
                For ii = 1 To .numpersons
                    ' Status is updated on every 100th person. For ii = 300 out of 1200 persons,
                    ' the bar shows Int(300 / 1200 * 100) = 25%.
                    If Int(ii / 100) * 100 = ii Then
                        logging.logsstatusbarupd(cDeclares.taalfile.getvalue("_checking") + " " + .fsname, " ", "looptest: " + Int(ii / .numpersons * 100).ToString + "%")
                    End If
                    ' The returned value in j is not used further in this method; the check below
                    ' reads the loopitems list after this call.
                    j = .loopage(ii, False, 1000) 'maximum age a person can be when being a parent
                    Dim pno As Integer
                    Dim loopitemnames() As String

                    'code below for cjecking
                    If loopitems.GetUpperBound(0) > 0 Then
                        With gsets.dc(dsn)
                            logging.logsconsolelog(subs_misc.varinlitteral(cDeclares.taalfile.getvalue("_loopfound"), .fsname))

                            ' Entries 1 to upper bound minus 1 become the choices. Slot 0 of
                            ' loopitemnames stays unused, so a chosen number maps straight onto a
                            ' cDeclares.loopitems index.
                            ReDim loopitemnames(cDeclares.loopitems.GetUpperBound(0) - 1)
                            For k = 1 To cDeclares.loopitems.GetUpperBound(0) - 1
                                logging.logsconsolelog(cDeclares.loopitems(k).text)
                                loopitemnames(k) = cDeclares.loopitems(k).text
                            Next
                            udef = "==== NONE ===="
                            ' Any result of 0 or less leaves the data unchanged, and the scan goes
                            ' on to the next person.
                            ui = subs_misc.getmultopt(subs_misc.varinlitteral(cDeclares.taalfile.getvalue("_loopfound"), .fsname), loopitemnames, udef)
                            updatescreen()
                            'will return -1 if user presses cancel (-1 is not a valid selection)
                            If ui > 0 Then
                                pno = ui

                                logging.logsconsolelog(subs_misc.varinlitteral(cDeclares.lm(modnum), cDeclares.loopitems(pno).text))

                                'remove the record...the next loopcheck after apply will find the next loop (if any left)
                                subs_misc.removegedcomrec(.fams(cDeclares.loopitems(pno).famnum).recs, cDeclares.loopitems(pno).chilrecnum)
                                subs_misc.removegedcomrec(.pers(cDeclares.loopitems(pno).chilnum).recs, cDeclares.loopitems(pno).famcrecnum)
                                changed = True 'signal that something was changed so re-run the loopcheck with the next dsn
                                looploop = True
                                'also update in internal structure
                                For k = 1 To .fams(cDeclares.loopitems(pno).famnum).chilcnt
                                    ' Keeps the family's chilid list in step with the removed
                                    ' record by dropping the entry whose decoded person number is
                                    ' the cut child.
                                    If .decodepersnum(.fams(cDeclares.loopitems(pno).famnum).chilid(k), False) = cDeclares.loopitems(pno).chilnum Then
                                        subs_misc.removestring(.fams(cDeclares.loopitems(pno).famnum).chilid, k)
                                    End If
                                Next
                                ' This leaves the person loop, not just the child loop, so control
                                ' falls through to the outer Do, which starts a fresh pass.
                                Exit For
                            End If
                        End With
                    End If
                Next
            End With
        Loop
    End Sub

    Public Sub dubrefsid(ByVal dsn As Integer)
        'attach an 'a' to the id if duplicate.
        Dim idloop As Boolean
        Dim i As Integer
        Dim k As Integer
        With gsets.dc(dsn)
            idloop = True
            Do While idloop
                idloop = False
                ' refsids is the key array for the sort. Array.Sort(keys, items) reorders refs
                ' along with it, so equal ids end up next to each other. Slot 0 has a Nothing key,
                ' which the default comparer puts before every string, so it stays at index 0.
                ReDim .refsids(.numrefblocks)
                For i = 1 To .numrefblocks
                    .refsids(i) = .refs(i).id
                Next
                Array.Sort(.refsids, .refs)
                For i = 1 To .numrefblocks - 1
                    k = i + 1
                    If .refs(i).id = .refs(k).id Then
                        ' The pointer ends in "@", so "@S12@" becomes "@S12a@" and the id "@S12a@ SOUR".
                        .refs(k).recs(1).data = Left(.refs(k).recs(1).data, Len(.refs(k).recs(1).data) - 1) + "a@"
                        ' The id keeps its text from the first space on, so only the pointer part
                        ' changes.
                        .refs(k).id = .refs(k).recs(1).data & Mid(.refs(k).id, InStr(.refs(k).id, " "))
                        .refs(k).origid = .refs(k).id
                        idloop = True 'just to be completly save that no double or more refs will be left
                    End If
                Next
            Loop
            ' The key array is only needed for sorting and is released here.
            Erase .refsids
        End With
    End Sub

    ''' <summary>
    ''' For each reference block, looks for persons and families that have no pointer to it yet but
    ''' whose record data names its id as a separate word. Each one found gets a level-1 pointer
    ''' record with the block's tag appended.
    ''' </summary>
    Public Sub hiddenrefs(ByVal dsn As Integer)
        Dim i As Integer
        Dim k As Integer
        Dim m As Integer
        Dim refrec As String 'compare rec
        Dim refid As String
        Dim reftagnum As Byte 'compare tag
        Dim l As Integer
        Dim foundinlines As Boolean
        Dim foundit As Boolean
        Dim cmpstring10 As String

        Dim j As Integer
        Dim p As Integer
        Dim idnum As Integer

        Dim foundinlines2 As Boolean
        Dim foundit2 As Boolean
        Dim cmpstring102 As String
        With gsets.dc(dsn)
            For i = 1 To .numrefblocks
                ' This is the percentage shown in the status bar, which is refreshed on the first
                ' block and on every 20th.
                idnum = CInt((100 * i) / .numrefblocks)
                j = i Mod 20
                If j = 0 Or i = 1 Then
                    logging.logsstatusbarupd(cDeclares.taalfile.getvalue("afewmin") + .fsname, " ", subs_misc.varinlitteral(cDeclares.taalfile.getvalue("hiddenref"), idnum.ToString))
                End If
                ' Takes the text between the first two '@' signs, so the id '@S12@ SOUR' gives
                ' refid 'S12'.
                refid = Mid(.refs(i).id, InStr(.refs(i).id, "@") + 1)
                refid = Left(refid, InStr(refid, "@") - 1)
                refrec = refid
                ' LastIndexOf is zero-based and Mid is one-based, so +2 starts just past the last
                ' space. 'SOUR' becomes the enum name 'TSOUR', and Parse throws if gedtags has no
                ' such member.
                reftagnum = System.Enum.Parse(GetType(commonconstandstrucs.gedtags), "T" + Mid(.refs(i).id, (.refs(i).id.LastIndexOf(" ") + 2)))
                'check first if refid is containded in change/creat's date
                For j = 1 To .refs(i).numrecords
                    ' When a tag-186 record's data occurs inside refid, that data replaces refid
                    ' as the text searched for; otherwise refid itself is searched.
                    If .refs(i).recs(j).tag = 186 AndAlso InStr(refrec, .refs(i).recs(j).data) > 0 Then
                        refrec = .refs(i).recs(j).data
                        Exit For
                    End If
                Next
                ' A person who already has a record with this tag and pointer is skipped, so
                ' running the method again adds nothing for them.
                For p = 1 To .numpersons
                    foundinlines = False
                    If foundinlines = False Then
                        For j = 1 To .pers(p).numrecords
                            If .pers(p).recs(j).tag = reftagnum AndAlso .pers(p).recs(j).data = "@" + refid + "@" Then
                                foundinlines = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Only whole-word hits count. That means refrec alone, at the end after a
                    ' space, at the start before a space or comma, or inside after a space, '(' or
                    ' '[' and before a space, comma or closing bracket. With refrec 'S12', 'see
                    ' S12, p. 4' matches but 'S123' does not.
                    If foundinlines = False Then
                        For j = 1 To .pers(p).numrecords
                            cmpstring10 = .pers(p).recs(j).data
                            foundit = False
                            If cmpstring10 = refrec Then
                                foundit = True
                            ElseIf Right(cmpstring10, Len(refrec) + 1) = " " + refrec Then
                                foundit = True
                            ElseIf Left(cmpstring10, Len(refrec) + 1) = refrec + " " Then
                                foundit = True
                            ElseIf Left(cmpstring10, Len(refrec) + 1) = refrec + "," Then
                                foundit = True
                            ElseIf InStr(cmpstring10, " " + refrec + " ") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, " " + refrec + ",") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "(" + refrec + ",") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "(" + refrec + " ") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "[" + refrec + ",") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "[" + refrec + " ") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "(" + refrec + ")") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, "[" + refrec + "]") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, " " + refrec + ")") > 0 Then
                                foundit = True
                            ElseIf InStr(cmpstring10, " " + refrec + "]") > 0 Then
                                foundit = True
                            End If
                            ' The For bound was fixed when the loop started, so appended records
                            ' are not scanned again. Since the loop does not exit, every matching
                            ' record adds its own pointer. Writes go into recs past numrecords
                            ' without resizing, so the array must already have spare slots.
                            If foundit Then
                                .pers(p).numrecords += 1
                                .pers(p).recs(.pers(p).numrecords).level = 1
                                .pers(p).recs(.pers(p).numrecords).tag = reftagnum
                                .pers(p).recs(.pers(p).numrecords).data = "@" + refid + "@"
                                logging.logsconsolelog(subs_misc.varinlitteral(subs_misc.varinlitteral(cDeclares.taalfile.getvalue("_addrectopers"), .pers(p).recs(.pers(p).numrecords).toprintline), .pers(p).id))
                            End If
                        Next
                    End If
                Next
                ' Families go through the same two steps: first a check for an existing pointer,
                ' then the text search.
                For k = 1 To .numrelations
                    foundinlines2 = False
                    If foundinlines2 = False Then
                        For j = 1 To .fams(k).numrecords
                            If .fams(k).recs(j).tag = reftagnum AndAlso .fams(k).recs(j).data = "@" + refid + "@" Then
                                foundinlines2 = True
                                Exit For
                            End If
                        Next
                    End If
                    If foundinlines2 = False Then
                        For j = 1 To .fams(k).numrecords
                            cmpstring102 = .fams(k).recs(j).data
                            foundit2 = False
                            If cmpstring102 = refrec Then
                                foundit2 = True
                            ElseIf Right(cmpstring102, Len(refrec) + 1) = " " + refrec Then
                                foundit2 = True
                            ElseIf Left(cmpstring102, Len(refrec) + 1) = refrec + " " Then
                                foundit2 = True
                            ElseIf Left(cmpstring102, Len(refrec) + 1) = refrec + "," Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, " " + refrec + " ") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, " " + refrec + ",") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "(" + refrec + ",") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "(" + refrec + " ") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "[" + refrec + ",") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "[" + refrec + " ") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "(" + refrec + ")") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, "[" + refrec + "]") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, " " + refrec + ")") > 0 Then
                                foundit2 = True
                            ElseIf InStr(cmpstring102, " " + refrec + "]") > 0 Then
                                foundit2 = True
                            End If
                            If foundit2 Then
                                .fams(k).numrecords += 1
                                .fams(k).recs(.fams(k).numrecords).level = 1
                                .fams(k).recs(.fams(k).numrecords).tag = reftagnum
                                .fams(k).recs(.fams(k).numrecords).data = "@" + refid + "@"
                                logging.logsconsolelog(subs_misc.varinlitteral(subs_misc.varinlitteral(cDeclares.taalfile.getvalue("_addrectofams"), .fams(k).recs(.fams(k).numrecords).toprintline), .fams(k).id))
                                ' Unlike the person scan, this stops at the first added record, so
                                ' a family gains at most one pointer per block.
                                Exit For
                            End If
                        Next
                    End If
                Next
            Next
        End With
    End Sub

End Class
