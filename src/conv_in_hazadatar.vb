''' <summary>
''' Converts a list of GEDCOM-style records in the HAZA input dialect into a second record list. It
''' reads recsin with index i and writes recsout with index j. conversion_in_hazadata walks the
''' input once: checkdubnumsign first pulls '#'-enclosed text into separate records, then the code
''' builds a path of tag names such as "INDI NAME TYPE" and dispatches on it to a handler. Each
''' handler gets i and j by reference, writes zero or more records from j onward and advances j past
''' them, and may move i forward to consume children or back one step so a rewritten record is
''' dispatched again. Shared option variables choose what each handler does; opts_hazadata_in fills
''' them from fixed values or from the ini file through getinidata, or leaves them at -1 so each
''' handler asks through getparameter on first use. Module fields carry the level path, the living
''' and death flags, the last dispatched index and the last photo level from one record to the next.
''' </summary>
Module conv_in_hazadatar
    Const modnum As Integer = 22

    ''' <summary>
    ''' Counts the NAME records of the current individual. The INDI case resets it to 0, and
    ''' proc_name treats every name after the first as an extra one.
    ''' </summary>
    Dim numnames As Integer = 0
    ''' <summary>
    ''' Option set chosen by opts_hazadata_in. The option loops in the handlers call getparameter
    ''' only when this is 3, which is how an option still at -1 gets its value interactively.
    ''' </summary>
    Dim optset_in As Integer
    ''' <summary>
    ''' Index into gsets.dc, set on each call of conversion_in_hazadata. Its fsname is passed to the
    ''' getparameter prompts.
    ''' </summary>
    Dim dsn As Integer
    ''' <summary>
    ''' Tag name for each depth of the record being dispatched, indexes 0 to 9. A record deeper than
    ''' 9 raises an index error, and the Catch in conversion_in_hazadata turns that into a program
    ''' stop.
    ''' </summary>
    Dim level(9) As String
    ''' <summary>
    ''' totallevel(n) joins level(0) up to level(n) with spaces. For example, 0 INDI, 1 BIRT, 2 TYPE
    ''' gives "INDI BIRT TYPE". Only the dispatch Select in conversion_in_hazadata reads it.
    ''' </summary>
    Dim totallevel(9) As String
    ''' <summary>
    ''' Level of record i, taken just before the path is rebuilt, and the index into level and
    ''' totallevel for that record.
    ''' </summary>
    Dim currentlevel As Integer
    ''' <summary>
    ''' Set by the "TYPE LIVING" path and read by procedure_deadoralive. Like deatfound, it is
    ''' cleared only when a conversion starts.
    ''' </summary>
    Dim livingfound As Boolean = False
    ''' <summary>
    ''' Set when an INDI DEAT record is met. Option 3 of procedure_deadoralive writes its own death
    ''' record only while this is False.
    ''' </summary>
    Dim deatfound As Boolean = False
    ''' <summary>
    ''' True while the records being walked belong to an INDI record. procedure_deadoralive acts
    ''' only then, so status records for an individual are written when the next HEAD, SUBM, INDI,
    ''' FAM or SOUR record begins.
    ''' </summary>
    Dim isindi As Boolean = False
    ''' <summary>
    ''' Input index, shared with the handlers through ByRef arguments. Handlers move it forward to
    ''' consume child records or step it back so a record is handled again.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Next free output slot. Handlers leave it one past the last record they wrote.
    ''' proc_typeliving, proc_witntype, proc_legitype, proc_famlivplac, proc_photonote and
    ''' proc_buritype read or rewrite the record at j - 1 or earlier.
    ''' </summary>
    Dim j As Integer
    ''' <summary>
    ''' Index of the last input record that went through dispatch. The main loop skips a record
    ''' whose index is not above it.
    ''' </summary>
    Dim actiondone As Integer
    ''' <summary>
    ''' Level of the last record passed to proc_photo beyond its skip option. The photo child
    ''' handlers place their output at levelphot + 1, so they depend on that call coming first. The
    ''' value persists across records until the next photo.
    ''' </summary>
    Dim levelphot As Integer

    ''' <summary>
    ''' Moves text enclosed in a pair of '#' signs out of recsin(i).data into note records, one pair
    ''' at a time, until no usable pair is left. It runs before the main loop updates currentlevel
    ''' and level for record i, so the NAME test below reads record i's own tag. Option 1 adds a
    ''' level+1 record with tag 201 and a level+2 note. Option 2 adds only a level+1 note. Option 3
    ''' or higher leaves the data as it is.
    ''' </summary>
    Sub checkdubnumsign(ByRef i As Integer, ByRef recsin() As gedcomrec)
        Dim quabeg As Integer
        Dim quaend As Integer

        ' Waits for the option to be set. When optset_in is 3, getparameter supplies it, and the
        ' loop is left only once the option is no longer -1. The same pattern opens most handlers
        ' below.
        Do While numsignsource_hzd = -1
            If optset_in = 3 Then
                getparameter("numsignsource_hzd", numsignsource_hzd, numsignsource_hzd_question, numsignsource_hzd_options, _
                    2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        If numsignsource_hzd < 3 Then
            Do While InStr(recsin(i).data, "#") > 0
                ' quabeg is the 1-based position of the first '#'. quaend is the position of the
                ' next '#', counted from the character after it. Example: "abc #src# def" gives
                ' quabeg 5 and quaend 4, so Mid(data, 6, 3) is "src" and the record keeps "abc "
                ' joined to " def".
                quabeg = InStr(recsin(i).data, "#")
                quaend = InStr(Mid$(recsin(i).data, quabeg + 1), "#")
                ' A quaend below 3 means the pair encloses at most one character, as in "##" or
                ' "#x#". Such a pair ends the whole loop, so any later pair stays in the data.
                ' With no second '#', quaend is 0 and the loop ends the same way.
                If quaend < 3 Then
                    Exit Do
                End If

                If numsignsource_hzd = 1 Then
                    ' After the two inserts at i + 1, the code treats i + 1 and i + 2 as the new
                    ' records, and record i's earlier children follow them.
                    insertgedcomrec(recsin, i + 1)
                    insertgedcomrec(recsin, i + 1)
                    recsin(i + 1).level = recsin(i).level + 1
                    recsin(i + 1).tag = 201
                    recsin(i + 2).level = recsin(i).level + 2
                    recsin(i + 2).tag = 168
                    recsin(i + 2).data = Mid(recsin(i).data, quabeg + 1, quaend - 1)
                    ' Cuts the pair and its text out of record i. quabeg + quaend is the closing
                    ' '#', so quabeg + quaend + 1 is the first character after it.
                    recsin(i).data = Left(recsin(i).data, quabeg - 1) + Mid(recsin(i).data, quabeg + quaend + 1)
                    ' When record i is itself tag 168, the new pair moves up one level so it sits
                    ' beside that record rather than under it. If the record is left with no text,
                    ' it is removed and i steps back. The actiondone test in the main loop then
                    ' keeps the previous record from being dispatched again.
                    If recsin(i).tag = 168 Then
                        recsin(i + 1).level = recsin(i).level
                        recsin(i + 2).level = recsin(i).level + 1
                        If recsin(i).data = "" Then
                            removegedcomrec(recsin, i)
                            i = i - 1
                        End If
                    End If
                    ' For tag 166, the two new records are copied into two slots appended at the
                    ' end of the array, as levels 1 and 2, and then removed from after i. i + 2 is
                    ' removed first so that i + 1 still names the right record. The main loop
                    ' reaches the copies last.
                    If recsin(i).tag = 166 Then
                        ReDim Preserve recsin(recsin.GetUpperBound(0) + 2)
                        recsin(recsin.GetUpperBound(0)) = recsin(i + 2)
                        recsin(recsin.GetUpperBound(0)).level = 2
                        recsin(recsin.GetUpperBound(0) - 1) = recsin(i + 1)
                        recsin(recsin.GetUpperBound(0) - 1).level = 1
                        removegedcomrec(recsin, i + 2)
                        removegedcomrec(recsin, i + 1)
                    End If
                ElseIf numsignsource_hzd = 2 Then
                    ' Option 2 writes a single tag-168 record one level below record i, holding
                    ' the enclosed text.
                    insertgedcomrec(recsin, i + 1)
                    recsin(i + 1).level = recsin(i).level + 1
                    recsin(i + 1).tag = 168
                    recsin(i + 1).data = Mid(recsin(i).data, quabeg + 1, quaend - 1)
                    recsin(i).data = Left(recsin(i).data, quabeg - 1) + Mid(recsin(i).data, quabeg + quaend + 1)
                    ' Tag 166 again sends the single record to a new last slot, at level 1,
                    ' instead of leaving it after i.
                    If recsin(i).tag = 166 Then
                        ReDim Preserve recsin(recsin.GetUpperBound(0) + 1)
                        recsin(recsin.GetUpperBound(0)) = recsin(i + 1)
                        recsin(recsin.GetUpperBound(0)).level = 1
                        removegedcomrec(recsin, i + 1)
                    End If
                End If
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Runs one conversion. It resets the per-run flags, requires a level-0 first record, and then,
    ''' for each input record, grows recsout, applies checkdubnumsign, rebuilds the tag path, and
    ''' either passes a living marker to proc_typeliving or dispatches on the path. Any exception is
    ''' logged and ends in stopprog(True).
    ''' </summary>
    Sub conversion_in_hazadata(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByVal byrefdsnum As Integer, ByVal dsnin As Integer)

        dsn = dsnin
        Try
            ' optsetin at -1 means no option set was chosen. getinidata then loads all option
            ' values before the walk begins.
            If optsetin = -1 Then
                getinidata()
            End If
            actiondone = 0
            ' The output starts with 1000 slots; the main loop adds more before the handlers, which
            ' write up to four slots ahead of j, can pass its end.
            ReDim recsout(1000)
            ' Output slots start with empty data, so a handler that sets only level and tag in a
            ' slot leaves "" there rather than Nothing.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next
            ' With no input the sub returns at once, leaving recsout at its blank slots without
            ' trimming it.
            If recsin Is Nothing Then
                Exit Sub
            End If
            ' The input must open with a level-0 record. Otherwise the record is shown in a
            ' message box, and Err.Raise sends control to the Catch below, which logs and stops
            ' the program.
            If recsin(1).level <> 0 Then
                Dim foutstring(6) As String

                foutstring(0) = taalfile.getvalue("_Generalerrormessage")
                foutstring(1) = vbCr
                foutstring(2) = recsin(1).level.ToString
                foutstring(3) = " "
                ' Mid(..., 2) drops the first character of the gedtags enum name to get the tag
                ' text. The level path below is built the same way.
                foutstring(4) = Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2)
                foutstring(5) = " "
                foutstring(6) = recsin(1).data
                MsgBox(String.Concat(foutstring))

                Err.Raise(4004)

            End If
            ' Both indices start at 1, so this loop never fills slot 0 of either array.
            ' proc_indinotecont reads recsin(0) as a template.
            i = 1
            j = 1
            deatfound = False
            livingfound = False
            isindi = False
            ' The bound is read again on every pass, so records inserted during the walk,
            ' including the ones checkdubnumsign appends at the end for tag 166, are all visited.
            Do While i <= recsin.GetUpperBound(0)
                growrecsout(recsout, j, 4)
                ' Nothing data becomes "" so that the InStr, ToUpper and comparison calls here and
                ' in the handlers always work on a string.
                If recsin(i).data Is Nothing Then
                    recsin(i).data = ""
                End If
                ' Runs before currentlevel and level are updated. It may insert records after i,
                ' delete record i, or step i back by one.
                checkdubnumsign(i, recsin)
                ' i is not above actiondone only after checkdubnumsign removed record i and
                ' stepped back. The test then stops the already handled record from being
                ' dispatched twice. Example: record 7 is dispatched and i becomes 8; if record 8
                ' is emptied and removed, i is set to 7, the test fails, and i returns to 8, which
                ' now holds whatever followed.
                If actiondone < i Then
                    currentlevel = recsin(i).level
                    ' A level-0 record restarts the path with its full name. A deeper record
                    ' replaces its own depth and extends the path held one level up, whichever
                    ' record last set that entry.
                    If currentlevel = 0 Then
                        level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                        totallevel(0) = level(0)
                    Else
                        level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                        ' For levels above 0, only the part of the name before the first space is
                        ' kept.
                        If level(currentlevel).IndexOf(" ") > 0 Then
                            level(currentlevel) = Left(level(currentlevel), level(currentlevel).IndexOf(" "))
                        End If
                        totallevel(currentlevel) = totallevel(currentlevel - 1) + " " + level(currentlevel)

                    End If
                    ' Three markers go to proc_typeliving instead of the path dispatch: data
                    ' LIVING at level 2 with tag 213, Y at level 2 with tag 60, and J at level 1
                    ' with tag 59. Only the data comparison ignores case.
                    If (recsin(i).data.ToUpper = "LIVING" And recsin(i).level = 2 And recsin(i).tag = 213) Or _
                        (recsin(i).data.ToUpper = "Y" And recsin(i).level = 2 And recsin(i).tag = 60) Or _
                            (recsin(i).data.ToUpper = "J" And recsin(i).level = 1 And recsin(i).tag = 59) Then
                        proc_typeliving(fsname, i, j, recsin, recsout)
                        ' Marking the record as done here makes the test below skip the Select for
                        ' it.
                        actiondone = i
                    End If
                    If actiondone < i Then
                        ' Cases are compared against the uppercased path, and the first matching
                        ' Case wins.
                        Select Case totallevel(currentlevel).ToUpper
                            Case "TYPE LIVING"
                                livingfound = True
                            ' Each top-level HEAD, SUBM, INDI, FAM or SOUR record first lets
                            ' procedure_deadoralive close the individual before it. It then clears
                            ' isindi and goes through recnochange.
                            Case "HEAD"
                                procedure_deadoralive(i, j, recsin, recsout, isindi)
                                isindi = False
                                recnochange(i, j, recsin, recsout)

                            Case "SUBM"
                                procedure_deadoralive(i, j, recsin, recsout, isindi)
                                isindi = False
                                recnochange(i, j, recsin, recsout)

                            Case "SUBM GEDC VERS"
                                recnochange(i, j, recsin, recsout)
                                While recsin(i).level > 2
                                    recnochange(i, j, recsin, recsout)

                                End While
                            Case "INDI"
                                ' numnames restarts for each individual. isindi is set only after
                                ' procedure_deadoralive has acted for the previous one, so that
                                ' call still sees the previous record's state.
                                numnames = 0
                                procedure_deadoralive(i, j, recsin, recsout, isindi)
                                recnochange(i, j, recsin, recsout)
                                isindi = True
                            Case "INDI ADDR"
                                proc_addr(fsname, i, j, recsin, recsout)

                            Case "INDI ADDR DATE"
                                proc_addrdate(fsname, i, j, recsin, recsout)

                            Case "INDI ADDR NOTE"
                                proc_addrnote(fsname, i, j, recsin, recsout)

                            Case "INDI BIRT TYPE"
                                proc_birttype(fsname, i, j, recsin, recsout)

                            Case "INDI BURI TYPE"
                                proc_buritype(fsname, i, j, recsin, recsout)

                            Case "INDI CHR WITN"
                                proc_witn(fsname, i, j, recsin, recsout)

                            Case "INDI CHR WITN TYPE"
                                proc_witntype(fsname, i, j, recsin, recsout)

                            ' Remembers the death so that option 3 of procedure_deadoralive does
                            ' not add a death record of its own.
                            Case "INDI DEAT"
                                deatfound = True
                                recnochange(i, j, recsin, recsout)

                            Case "INDI DEAT CAUS"
                                proc_deatcaus(fsname, i, j, recsin, recsout)

                            Case "INDI DEAT TYPE"
                                proc_deattype(fsname, i, j, recsin, recsout)

                            Case "INDI NAME"
                                proc_name(fsname, i, j, recsin, recsout)

                            Case "INDI NAME TYPE"
                                proc_nametype(fsname, i, j, recsin, recsout)

                            ' DPRT and CONF are each replaced by a level-1 tag-141 record with
                            ' empty data. DPRT's TYPE, DATE, PLAC and NOTE children go to
                            ' recnochange. CONF has no child cases here, so its children reach
                            ' Case Else.
                            Case "INDI DPRT"
                                recsout(j).level = 1
                                recsout(j).tag = 141
                                recsout(j).data = ""
                                j = j + 1

                            Case "INDI DPRT TYPE", _
                            "INDI DPRT DATE", _
                            "INDI DPRT PLAC", _
                            "INDI DPRT NOTE"
                                recnochange(i, j, recsin, recsout)

                            Case "INDI CONF"
                                recsout(j).level = 1
                                recsout(j).tag = 141
                                recsout(j).data = ""
                                j = j + 1

                            Case "INDI ADOP"
                                proc_adop(fsname, i, j, recsin, recsout)

                            Case "INDI CONL"
                                ' CONL and MILI both go through indi_mili, which consumes their
                                ' children itself.
                                indi_mili(i, j, recsin, recsout)

                            Case "INDI _FOUN"
                                proc_foun(fsname, i, j, recsin, recsout)

                            Case "INDI _FOUN DATE"
                                proc_foundate(fsname, i, j, recsin, recsout)

                            Case "INDI _FOUN NOTE"
                                proc_founnote(fsname, i, j, recsin, recsout)

                            Case "INDI _FOUN PLAC"
                                proc_founplace(fsname, i, j, recsin, recsout)

                            Case "INDI MILI"
                                indi_mili(i, j, recsin, recsout)

                            Case "INDI _ORIG"
                                proc_orig(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG TYPE"
                                proc_origtype(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG DATE"
                                proc_origdate(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG NOTE"
                                proc_orignote(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG SOUR"
                                proc_origsour(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG SOUR NOTE"
                                proc_origsournote(fsname, i, j, recsin, recsout)

                            Case "INDI _ORIG PLAC"
                                proc_origplace(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO"
                                proc_photo(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO dsCR"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO CLAS"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO DATE"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO REFN"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO NAME"
                                proc_photodscr(fsname, i, j, recsin, recsout)
                            Case "INDI RESI ZIP"
                                proc_resizip(fsname, i, j, recsin, recsout)


                            Case "INDI SOUR PHOTO"
                                proc_photo(fsname, i, j, recsin, recsout)

                            Case "INDI SOUR PHOTO dsCR"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "INDI SOUR PHOTO DATE"
                                proc_photodate(fsname, i, j, recsin, recsout)

                            Case "INDI SOUR PHOTO NAME"
                                proc_photoname(fsname, i, j, recsin, recsout)

                            Case "INDI SOUR PHOTO REFN"
                                proc_photorefn(fsname, i, j, recsin, recsout)

                            Case "INDI SOUR REPO SUBJ"
                                proc_repoclassubj(i, j, recsin, recsout)
                            Case "INDI SOUR REPO CLAS"
                                proc_repoclassubj(i, j, recsin, recsout)
                            Case "INDI SOUR ROLE"
                                proc_sourrole(fsname, i, j, recsin, recsout)
                            Case "INDI NOTE CONT"
                                proc_indinotecont(i, j, recsin, recsout)
                            Case "INDI FAMS QUAY"
                                proc_famsq(i, j, recsin, recsout)
                            Case "INDI FAMC QUAY"
                                proc_famcq(i, j, recsin, recsout)
                            Case "INDI FAMC ADOP"
                                proc_adop(fsname, i, j, recsin, recsout)
                            Case "INDI FAMC _LEGI"                                       ' Van vader
                                proc_legi(fsname, i, j, recsin, recsout)
                            Case "INDI _LEGI"                                       ' Van vader
                                proc_legi(fsname, i, j, recsin, recsout)
                            Case "INDI _LEGI TYPE"
                                proc_legitype(fsname, i, j, recsin, recsout)
                            ' WITN is retagged to 141 and i steps back. After actiondone = i and
                            ' the increment, the same record is dispatched again under the path
                            ' INDI followed by the name of tag 141.
                            Case "INDI WITN"
                                recsin(i).tag = 141
                                i = i - 1
                            Case "FAM"
                                procedure_deadoralive(i, j, recsin, recsout, isindi)
                                isindi = False
                                recnochange(i, j, recsin, recsout)
                            Case "FAM TYPE"
                                proc_famtype(fsname, i, j, recsin, recsout)
                            Case "FAM HUSB QUAY"
                                proc_husbq(i, j, recsin, recsout)
                            Case "FAM WIFE QUAY"
                                proc_wifeq(i, j, recsin, recsout)
                            Case "FAM CHIL _LEGI"       ' van moeder
                                proc_legi(fsname, i, j, recsin, recsout)
                            Case "FAM CHIL QUAY"
                                proc_chilq(i, j, recsin, recsout)
                            ' MARB, MARR and ORDI go to procmarbr, which moves any data of the
                            ' event into a child record.
                            Case "FAM MARB"
                                procmarbr(i, j, recsin, recsout)

                            Case "FAM MARR"
                                procmarbr(i, j, recsin, recsout)

                            ' The agency becomes note text for rectonote: the localized label, a
                            ' colon, a space and the record's data.
                            Case "FAM MARR AGNC"
                                rectonote(i, j, recsin, recsout, taalfile.getvalue("_betrokkeninstantie") + ": " + recsin(i).data, False)

                            Case "FAM MARR WITN"
                                proc_witn(fsname, i, j, recsin, recsout)

                            Case "FAM ORDI"
                                procmarbr(i, j, recsin, recsout)

                            Case "FAM ORDI AGNC"
                                rectonote(i, j, recsin, recsout, taalfile.getvalue("_betrokkeninstantie") + ": " + recsin(i).data, False)

                            Case "FAM ORDI WITN"
                                proc_witn(fsname, i, j, recsin, recsout)

                            Case "FAM WITN"
                                proc_witn(fsname, i, j, recsin, recsout)

                            Case "FAM WITN TYPE"
                                proc_witntype(fsname, i, j, recsin, recsout)

                            Case "FAM MARR WITN TYPE"
                                proc_witntype(fsname, i, j, recsin, recsout)

                            Case "FAM DIV AGNC"
                                proc_divagnc(fsname, i, j, recsin, recsout)

                            Case "FAM _STRT"
                                proc_famstrt(fsname, i, j, recsin, recsout)

                            Case "FAM _STRT DATE"
                                proc_famstrtdate(fsname, i, j, recsin, recsout)

                            Case "FAM _STRT NOTE"
                                proc_famstrtnote(i, j, recsin, recsout)

                            Case "FAM _END"
                                proc_famend(fsname, i, j, recsin, recsout)

                            Case "FAM _END DATE"
                                proc_famenddate(fsname, i, j, recsin, recsout)

                            Case "FAM _END NOTE"
                                proc_famendnote(i, j, recsin, recsout)

                            Case "FAM _LIV"
                                proc_famliv(fsname, i, j, recsin, recsout)

                            Case "FAM _LIV TYPE"
                                proc_famlivtype(fsname, i, j, recsin, recsout)

                            Case "FAM _LIV PLAC"
                                proc_famlivplac(fsname, i, j, recsin, recsout)

                            Case "FAM ORDI"
                                procordi(i, j, recsin, recsout)


                            Case "RESI ZIP"
                                proc_resizip(fsname, i, j, recsin, recsout)


                            Case "INDI PHOTO"
                                proc_photo(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO dsCR"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO CLAS"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO DATE"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO REFN"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "INDI PHOTO NAME"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "PHOTO"
                                proc_photo(fsname, i, j, recsin, recsout)

                            Case "PHOTO dsCR"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "PHOTO CLAS"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "PHOTO DATE"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "PHOTO REFN"
                                proc_photonote(fsname, i, j, recsin, recsout)

                            Case "PHOTO NAME"
                                proc_photodscr(fsname, i, j, recsin, recsout)
                            Case "PHOTO FILE"
                                recnochange(i, j, recsin, recsout)

                            Case "SOUR"
                                procedure_deadoralive(i, j, recsin, recsout, isindi)
                                isindi = False
                                recnochange(i, j, recsin, recsout)
                            Case "SOUR PHOTO"
                                proc_photo(fsname, i, j, recsin, recsout)

                            Case "SOUR PHOTO DSCR"
                                proc_photodscr(fsname, i, j, recsin, recsout)

                            Case "SOUR PHOTO DATE"
                                proc_photodate(fsname, i, j, recsin, recsout)

                            Case "SOUR PHOTO NAME"
                                proc_photoname(fsname, i, j, recsin, recsout)

                            Case "SOUR PHOTO REFN"
                                proc_photorefn(fsname, i, j, recsin, recsout)

                            Case "SOUR NOTE"
                                proc_sournote(i, j, recsin, recsout)

                            Case "SOUR REPO SUBJ"
                                proc_repoclassubj(i, j, recsin, recsout)
                            Case "SOUR REPO CLAS"
                                proc_repoclassubj(i, j, recsin, recsout)

                            ' Any path without a case of its own goes to recnochange. This
                            ' includes every level-0 tag not listed above.
                            Case Else
                                recnochange(i, j, recsin, recsout)
                        End Select
                        ' Stores the index i now holds, which a handler may have moved past
                        ' consumed children or back by one.
                        actiondone = i
                    End If
                End If
                i = i + 1
            Loop

            ' j is the next free slot, so setting the bound to j - 1 drops the unused tail. Slot 0
            ' stays in place.
            ReDim Preserve recsout(j - 1)

        Catch ex As Exception
            ' Every exception ends here, including the one raised for a bad first record. It is
            ' logged with its stack trace, an inner exception is logged as well, and
            ' stopprog(True) is called.
            logging.logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" + vbNewLine + ex.Message + ex.StackTrace, fnumlog, Nothing, True, True)
            If Not ex.InnerException Is Nothing Then
                logging.logsconsolelog(ex.InnerException.ToString + vbNewLine + Environment.StackTrace, fnumlog, Nothing, True, True)
            End If
            stopprog(True)

        End Try
    End Sub
    ''' <summary>
    ''' Retags record i to 164 and inserts after it a level-2 tag-213 child with data "RELI". It
    ''' then steps i back, so the main loop dispatches the retagged record and then the new child.
    ''' </summary>
    Private Sub procordi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsin(i).tag = 164
        insertgedcomrec(recsin, i + 1)
        recsin(i + 1).level = 2
        recsin(i + 1).tag = 213
        recsin(i + 1).data = "RELI"
        i = i - 1

    End Sub
    ''' <summary>
    ''' Copies the event record. When the event has data, that data moves into a level-2 tag-168
    ''' child behind a fixed Dutch label, and the event keeps empty data. Example: a MARR record
    ''' with data "Y" leaves as the event with "" plus a child reading the label and "Y", and j
    ''' advances by 2.
    ''' </summary>
    Private Sub procmarbr(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        If recsout(j).data <> "" Then
            recsout(j + 1).level = 2
            recsout(j + 1).tag = 168
            recsout(j + 1).data = ("Nadere aanduiding hierbij: " + recsout(j).data)
            recsout(j).data = ""
            j = j + 2
        Else
            j = j + 1
        End If
    End Sub
    ''' <summary>
    ''' Writes a photo or multimedia record as tag 172 and sets levelphot for the child handlers.
    ''' The shape of the record's data selects one of three layouts.
    ''' </summary>
    Private Sub proc_photo(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim dummy As Integer

        ' Unlike the other options, this one is asked once with If rather than in a loop, whatever
        ' optset_in holds.
        If multimedtooutput = -1 Then
            getparameter("multimedtooutput", multimedtooutput, multimedtooutput_question, multimedtooutput_options, 0, "*##*", "*##*")

        End If

        ' Option 2 drops the photo together with all its children. i advances while the next
        ' record is deeper, and the main loop's increment then lands on the next sibling. Example:
        ' photo 10 at level 1, records 11 and 12 at level 2, record 13 at level 1; i stops at 12
        ' and the walk continues at 13.
        If multimedtooutput = 2 Then
            dummy = recsin(i).level
            While i < recsin.GetUpperBound(0)
                If recsin(i + 1).level <= dummy Then
                    Exit While
                End If
                i = i + 1
            End While
            Exit Sub
        End If
        levelphot = recsin(i).level
        ' A level-0 record whose data starts with "@" is copied as tag 172. It then gets two
        ' level-1 records, tags 146 and 148, both holding that data.
        If (Left(recsin(i).data, 1) = "@") And (recsin(i).level = 0) Then
            'ophalen multimediarecord waar later een link naartoe zal worden gemaakt
            recsout(j) = recsin(i)
            recsout(j).tag = 172
            j = j + 1
            If levelphot = 0 Then       'multimediaverwijzing naar toplevel render in een source met een titel op hoger niveau
                recsout(j).level = 1
                recsout(j).tag = 146
                recsout(j).data = recsin(i).data
                recsout(j + 1).level = 1
                recsout(j + 1).tag = 148
                recsout(j + 1).data = recsout(j).data
                j = j + 2
            End If
        ElseIf Right(recsin(i).data, 1) = "@" Then
            recsout(j) = recsin(i)
            recsout(j).tag = 172
            j = j + 1
        Else
            ' Otherwise the copy is followed, when the data is not empty, by a tag-146 child one
            ' level below the photo carrying the same text.
            recsout(j) = recsin(i)
            recsout(j).tag = 172
            j = j + 1
            If recsin(i).data <> "" Then
                recsout(j).level = levelphot + 1
                recsout(j).tag = 146
                recsout(j).data = recsin(i).data
                j = j + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the text as a tag-211 record one level below the last photo. The input record's own
    ''' level is not used.
    ''' </summary>
    Private Sub proc_photodscr(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = levelphot + 1
        recsout(j).tag = 211
        recsout(j).data = recsin(i).data
        j = j + 1
    End Sub

    ''' <summary>
    ''' Gathers the CLAS, DATE and REFN children of a photo into one tag-168 record. It searches
    ''' back from j - 1 and stops at the first tag-172 or tag-168 record, or at slot 0.
    ''' </summary>
    Private Sub proc_photonote(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim quanumsourc As Integer

        quanumsourc = j - 1
        While recsout(quanumsourc).tag <> 172
            If recsout(quanumsourc).tag = 168 Then
                Exit While
            End If
            quanumsourc = quanumsourc - 1
            If quanumsourc = 0 Then
                Exit While
            End If
        End While
        ' Reaching the photo record or slot 0 means no such record exists yet, so a new one is
        ' started with the gedouttext(1) label and becomes the target. A tag-168 record met first
        ' is extended instead, whichever record it was written for.
        If recsout(quanumsourc).tag = 172 Or quanumsourc = 0 Then
            recsout(j).level = levelphot + 1
            recsout(j).tag = 168
            recsout(j).data = upfirst(gedouttext(1))
            j = j + 1
            quanumsourc = j - 1
        End If
        ' Input tags 113, 125 and 186 each add a space, their own label from gedouttext(2), (3) or
        ' (4), a space and the data. Other tags add nothing, but a newly started record is still
        ' written. Example: a CLAS child followed by a DATE child yields one record with both
        ' parts in that order.
        Select Case recsin(i).tag
            Case 113
                recsout(quanumsourc).data = recsout(quanumsourc).data + " " + gedouttext(2) + " " + recsin(i).data
            Case 125
                recsout(quanumsourc).data = recsout(quanumsourc).data + " " + gedouttext(3) + " " + recsin(i).data
            Case 186
                recsout(quanumsourc).data = recsout(quanumsourc).data + " " + gedouttext(4) + " " + recsin(i).data
        End Select

    End Sub
    ''' <summary>
    ''' Writes a tag-168 record one level below the last photo, labelled with gedouttext(3), the
    ''' label proc_photonote uses for tag 125.
    ''' </summary>
    Private Sub proc_photodate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = levelphot + 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(3)) + " " + recsin(i).data)
        j = j + 1
    End Sub
    ''' <summary>
    ''' Writes the name as a tag-146 record under the last photo, the same layout proc_photo uses
    ''' for inline photo text.
    ''' </summary>
    Private Sub proc_photoname(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = levelphot + 1
        recsout(j).tag = 146
        recsout(j).data = recsin(i).data
        j = j + 1
    End Sub
    ''' <summary>
    ''' Same layout as proc_photodate, but labelled with gedouttext(4).
    ''' </summary>
    Private Sub proc_photorefn(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = levelphot + 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(4)) + " " + recsin(i).data)
        j = j + 1
    End Sub
    ''' <summary>
    ''' _STRT DATE becomes a level-1 tag-168 record labelled with gedouttext(5). proc_famstrtnote
    ''' writes the same layout, so a start date and a start note differ only in their text.
    ''' </summary>
    Private Sub proc_famstrtdate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(5)) + " " + recsin(i).data)
        j = j + 1
    End Sub
    ''' <summary>
    ''' _END DATE and _END NOTE share gedouttext(6) in the same way that the _STRT pair shares
    ''' gedouttext(5).
    ''' </summary>
    Private Sub proc_famenddate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(6)) + " " + recsin(i).data)
        j = j + 1
    End Sub
    Private Sub proc_famendnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(6)) + " " + recsin(i).data)
        j = j + 1
    End Sub
    Private Sub proc_famstrtnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 168
        recsout(j).data = (upfirst(gedouttext(5)) + " " + recsin(i).data)
        j = j + 1
    End Sub

    Private Sub proc_famstrt(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


    End Sub

    Private Sub proc_famend(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


    End Sub
    ''' <summary>
    ''' Converts an address by addrprocopt_hzd. 1 goes to recnochange and 2 writes a level-1 note. 3
    ''' and 4 build a level-1 tag-192 record with level-2 children tagged 94, 112, 119 and 180. 5 or
    ''' any other value writes nothing.
    ''' </summary>
    Private Sub proc_addr(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        Dim Ressi_rp As String

        ' The prompt receives the address text itself as its last argument, where proc_addrdate
        ' passes "*##*".
        Do While addrprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("addrprocopt_hzd", addrprocopt_hzd, addrprocopt_hzd_question, _
                 addrprocopt_hzd_options, _
                    3, gsets.dc(dsn).fsname, recsin(i).data)
            End If
        Loop

        Select Case addrprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = (upfirst(gedouttext(7)) + " " + recsin(i).data)
                j = j + 1
            ' Option 3 puts the whole text in the 112, 119 and 180 children and sets no data on
            ' the 94 child. j then moves past all five slots.
            Case 3
                recsout(j).level = 1
                recsout(j).tag = 192
                recsout(j + 1).level = 2
                recsout(j + 1).tag = 94
                recsout(j + 3).level = 2
                recsout(j + 3).tag = 119
                recsout(j + 3).data = recsin(i).data
                recsout(j + 2).level = 2
                recsout(j + 2).tag = 112
                recsout(j + 2).data = recsin(i).data
                recsout(j + 4).level = 2
                recsout(j + 4).tag = 180
                recsout(j + 4).data = recsin(i).data
                j = j + 5
            Case 4
                recsout(j).level = 1
                recsout(j).tag = 192
                ' With no comma, InStr returns 0, Left gets a length of -1 and raises
                ' ArgumentException, and the Catch writes the option-3 layout instead. Example:
                ' "Street 1, Town" gives "Street 1" to the 94 child and "Town" to the other three.
                Try
                    recsout(j + 1).level = 2
                    ' The part before the first comma goes to the 94 child, the part after it to
                    ' the other three.
                    recsout(j + 1).data = Left(recsin(i).data, InStr(recsin(i).data, ",") - 1)
                    Ressi_rp = Mid(recsin(i).data, InStr(recsin(i).data, ",") + 1).Trim
                    recsout(j + 1).tag = 94
                    recsout(j + 3).level = 2
                    recsout(j + 3).tag = 119
                    recsout(j + 3).data = Ressi_rp
                    recsout(j + 2).level = 2
                    recsout(j + 2).tag = 112
                    recsout(j + 2).data = Ressi_rp
                    recsout(j + 4).level = 2
                    recsout(j + 4).tag = 180
                    recsout(j + 4).data = Ressi_rp
                    j = j + 5
                Catch
                    ' Level and tag of the tag-192 record were set before the Try, so only the
                    ' children are written here.
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 94
                    recsout(j + 3).level = 2
                    recsout(j + 3).tag = 119
                    recsout(j + 3).data = recsin(i).data
                    recsout(j + 2).level = 2
                    recsout(j + 2).tag = 112
                    recsout(j + 2).data = recsin(i).data
                    recsout(j + 4).level = 2
                    recsout(j + 4).tag = 180
                    recsout(j + 4).data = recsin(i).data
                    j = j + 5

                End Try
            Case 5
        End Select

    End Sub

    ''' <summary>
    ''' Follows the address option. Under option 2 the date becomes a level-2 tag-117 record reading
    ''' " (date)", with a leading space. Options 1, 3 and 4 go to recnochange, and 5 writes nothing.
    ''' </summary>
    Private Sub proc_addrdate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While addrprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("addrprocopt_hzd", addrprocopt_hzd, addrprocopt_hzd_question, _
                 addrprocopt_hzd_options, 3, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case addrprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 117
                recsout(j).data = " (" + recsin(i).data + ")"
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5
        End Select

    End Sub
    ''' <summary>
    ''' Options 1 to 4 all go to recnochange, and 5 or any other value writes nothing. It shares
    ''' addrprocopt_hzd with the other address handlers, so whichever of them runs first is the one
    ''' that prompts.
    ''' </summary>
    Private Sub proc_addrnote(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While addrprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("addrprocopt_hzd", addrprocopt_hzd, addrprocopt_hzd_question, _
                 addrprocopt_hzd_options, 3, gsets.dc(dsn).fsname, recsin(i).data)
            End If
        Loop

        Select Case addrprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recnochange(i, j, recsin, recsout)
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5
        End Select

    End Sub

    ''' <summary>
    ''' Joins a run of witness records into one text and writes it by witnprocopt_hzd. klasse
    ''' depends on the level-1 tag of the path: CHR, MARR, or WITN directly under FAM, each with its
    ''' own gedouttext entry. For any other path it stays Nothing.
    ''' </summary>
    Private Sub proc_witn(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim namewit As String
        Dim klasse As String
        Dim quawittel As Integer

        recsin(i).data = formatname(recsin(i).data)
        Select Case level(1)
            Case "CHR"
                klasse = gedouttext(8)
            Case "MARR"
                klasse = gedouttext(9)
            Case "WITN"
                Select Case level(0)
                    Case "FAM"
                        klasse = gedouttext(10)
                End Select
        End Select
        ' Following records with the same level and tag as record i are collected into namewit,
        ' joined by ", ", each formatted and unslashed. quawittel ends on the last of them.
        quawittel = i
        namewit = unslash(formatname(recsin(quawittel).data))
        While quawittel < recsin.GetUpperBound(0)
            If (recsin(quawittel + 1).level = recsin(quawittel).level) And _
                (recsin(quawittel + 1).tag = recsin(quawittel).tag) Then
                quawittel = quawittel + 1
                namewit = namewit + ", " + unslash(formatname(recsin(quawittel).data))
            Else
                Exit While
            End If
        End While
        ' The last ", " becomes " en ": the text before the last comma, then " en ", then
        ' everything after that comma. A single name has no comma and stays as it is.
        If namewit.LastIndexOf(",") > 0 Then
            namewit = Left(namewit, namewit.LastIndexOf(",")) + " en " + Mid(namewit, namewit.LastIndexOf(",") + 2)
        End If
        Do While witnprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("witnprocopt_hzd", witnprocopt_hzd, witnprocopt_hzd_question, witnprocopt_hzd_options, _
                    2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        ' Option 1 handles only record i and leaves the siblings to later passes. Options 2 and 3
        ' set i to quawittel, so the merged siblings are not dispatched again. Option 4 writes
        ' nothing.
        Select Case witnprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = recsin(i).level
                recsout(j).tag = 168
                ' The note text is gedouttext(11) passed through varinlitteral first with klasse
                ' and then with the joined names.
                recsout(j).data = varinlitteral(varinlitteral(gedouttext(11), klasse), namewit)
                j = j + 1
                i = quawittel
            Case 3
                ' The level-1 tag-141 record gets level-2 children with klasse in tag 213 and the
                ' names in tag 168. The output level is 1 whatever the input level was.
                recsout(j).level = 1
                recsout(j).tag = 141
                recsout(j + 1).level = 2
                recsout(j + 1).tag = 213
                recsout(j + 1).data = klasse
                recsout(j + 2).level = 2
                recsout(j + 2).tag = 168
                recsout(j + 2).data = namewit
                j = j + 3

                i = quawittel

            Case 4
        End Select
    End Sub
    ''' <summary>
    ''' Options 2 and 3 append "(type)", with no space, to the output record at j - 1. When the
    ''' witness came just before, that is the option-2 note or the option-3 tag-168 child. Option 1
    ''' goes to recnochange. No other case writes a record of its own.
    ''' </summary>
    Private Sub proc_witntype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While witnprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("witnprocopt_hzd", witnprocopt_hzd, witnprocopt_hzd_question, witnprocopt_hzd_options, _
                    2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case witnprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2, 3
                recsout(j - 1).data = recsout(j - 1).data + "(" + recsin(i).data + ")"
            Case 4
        End Select

    End Sub

    ''' <summary>
    ''' PATRONYM is the only known value. With patrprocopt_hzd 1 it becomes a note with the
    ''' gedouttext(12) label, and with other values it writes nothing. Any other type is logged as
    ''' not valid in the dialect, and its own text becomes the note.
    ''' </summary>
    Private Sub proc_nametype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Select Case recsin(i).data.ToUpper
            Case "PATRONYM"
                Do While patrprocopt_hzd = -1
                    If optset_in = 3 Then
                        getparameter("patrprocopt_hzd", patrprocopt_hzd, patrprocopt_hzd_question, patrprocopt_hzd_options, _
                                     1, gsets.dc(dsn).fsname, "*##*")
                    End If
                Loop

                If patrprocopt_hzd = 1 Then
                    rectonote(i, j, recsin, recsout, upfirst(gedouttext(12)), False)
                End If
            Case Else
                logging.logsconsolelog((varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "TYPE"), recsin(i).data)), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, recsin(i).data, False)
        End Select
    End Sub
    ''' <summary>
    ''' STILLBORN goes to recnochange, and ILLEGITIMATE becomes a note with the gedouttext(13)
    ''' label. Anything else is logged and turned into a note with its own text. The log text here
    ''' fills only the value into _Invalidindialect, without the HAZA and TYPE parts the other
    ''' handlers add.
    ''' </summary>
    Private Sub proc_birttype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Select Case recsin(i).data.ToUpper
            Case "STILLBORN"
                recnochange(i, j, recsin, recsout)
            Case "ILLEGITIMATE"
                rectonote(i, j, recsin, recsout, upfirst(gedouttext(13)), False)
            Case Else
                logging.logsconsolelog((varinlitteral(taalfile.getvalue("_Invalidindialect"), recsin(i).data)), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, recsin(i).data, False)
        End Select


    End Sub
    ''' <summary>
    ''' Maps eight causes, compared in upper case and spelled exactly as listed, to a level-2
    ''' tag-106 record with the localized text gedouttext(14) to (21). The input text is not kept
    ''' for these. Any other cause is logged and kept as a note.
    ''' </summary>
    Private Sub proc_deatcaus(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Select Case recsin(i).data.ToUpper
            Case "MURDERED"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = (upfirst(gedouttext(14)))
                j = j + 1
            Case "SUICIDE"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(15))
                j = j + 1
            Case "KILLED IN ACTION"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(16))
                j = j + 1
            Case "EXCILE"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(17))
                j = j + 1
            Case "PERISHED"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(18))
                j = j + 1
            Case "DROWNED"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(19))
                j = j + 1
            Case "MISSING"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(20))
                j = j + 1
            Case "EXECUTED"
                recsout(j).level = 2
                recsout(j).tag = 106
                recsout(j).data = upfirst(gedouttext(21))
                j = j + 1
            Case Else
                logging.logsconsolelog(varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "CAUS"), recsin(i).data), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, (recsin(i).data), False)
        End Select

    End Sub
    ''' <summary>
    ''' DIED YOUNG, DIED SINGLE and DECLARED DEAD become level-2 tag-168 records with
    ''' gedouttext(22), (23) and (24). REGISTRATION goes to recnochange. Other text is logged and
    ''' kept as a note.
    ''' </summary>
    Private Sub proc_deattype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        Select Case recsin(i).data.ToUpper
            Case "DIED YOUNG"

                recsout(j).level = 2
                recsout(j).tag = 168
                recsout(j).data = upfirst(gedouttext(22))
                j = j + 1
            Case "DIED SINGLE"
                recsout(j).level = 2
                recsout(j).tag = 168
                recsout(j).data = upfirst(gedouttext(23))
                j = j + 1
            Case "REGISTRATION"
                recnochange(i, j, recsin, recsout)
            Case "DECLARED DEAD"
                recsout(j).level = 2
                recsout(j).tag = 168
                recsout(j).data = upfirst(gedouttext(24))
                j = j + 1
            Case Else
                logging.logsconsolelog(varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "TYPE"), recsin(i).data), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, (recsin(i).data), False)
        End Select
    End Sub
    ''' <summary>
    ''' Writes a level-1 tag-164 record before looking at the type, so every FAM TYPE yields one,
    ''' and then adds records for the type. Each relation type is accepted in three spellings: with
    ''' hyphens, with spaces, or joined.
    ''' </summary>
    Private Sub proc_famtype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = 164
        j = j + 1
        Select Case recsin(i).data.ToUpper
            Case "MARRIAGE"
                recnochange(i, j, recsin, recsout)
            Case "LIVING-TOGETHER", "LIVING TOGETHER", "LIVINGTOGETHER"
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = upfirst(gedouttext(25))
                j = j + 1
            ' These four types write a level-1 tag-213 record with "Unknown", followed by a
            ' level-1 tag-168 record with their own gedouttext label. NON-MARITAL writes only the
            ' "Unknown" record, LIVING TOGETHER only the note, and MARRIAGE goes to recnochange
            ' after the tag-164 record.
            Case "EXTRA-MARITAL", "EXTRA MARITAL", "EXTRAMARITAL"
                recsout(j).level = 1
                recsout(j).tag = 213
                recsout(j).data = "Unknown"
                recsout(j + 1).level = 1
                recsout(j + 1).tag = 168
                recsout(j + 1).data = upfirst(gedouttext(26))
                j = j + 2
            Case "HOMOSEXUAL"
                recsout(j).level = 1
                recsout(j).tag = 213
                recsout(j).data = "Unknown"
                recsout(j + 1).level = 1
                recsout(j + 1).tag = 168
                recsout(j + 1).data = upfirst(gedouttext(27))
                j = j + 2
            Case "LIVING-APART-TOGETHER", "LIVING APART TOGETHER", "LIVINGAPARTTOGETHER"
                recsout(j).level = 1
                recsout(j).tag = 213
                recsout(j).data = "Unknown"
                recsout(j + 1).level = 1
                recsout(j + 1).tag = 168
                recsout(j + 1).data = upfirst(gedouttext(28))
                j = j + 2
            Case "INTENTIONALLY-UNMARRIED-MOTHER", "INTENTIONALLY UNMARRIED MOTHER", "INTENTIONALLYUNMARRIEDMOTHER"
                recsout(j).level = 1
                recsout(j).tag = 213
                recsout(j).data = "Unknown"
                recsout(j + 1).level = 1
                recsout(j + 1).tag = 168
                recsout(j + 1).data = upfirst(gedouttext(29))
                j = j + 2
            Case "NON-MARITAL", "NON MARITAL", "NONMARITAL"
                recsout(j).level = 1
                recsout(j).tag = 213
                recsout(j).data = "Unknown"
                j = j + 1
            ' An unknown type is logged and kept as a note, after the tag-164 record already
            ' written.
            Case Else
                logging.logsconsolelog(varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "TYPE"), recsin(i).data), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, (recsin(i).data), False)
        End Select

    End Sub
    ''' <summary>
    ''' CREMATION writes nothing new. It searches back from j - 1 for the nearest tag-104 output
    ''' record and retags it 121. The search has no lower bound, so without such a record the index
    ''' drops below 0 and the exception reaches the Catch in conversion_in_hazadata.
    ''' </summary>
    Private Sub proc_buritype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Dim quanumsourc As Integer

        Select Case recsin(i).data.ToUpper
            Case "CREMATION"
                quanumsourc = j - 1
                Do Until (recsout(quanumsourc).tag = 104)
                    quanumsourc = quanumsourc - 1
                Loop
                recsout(quanumsourc).tag = 121
            Case Else
                logging.logsconsolelog(varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "TYPE"), recsin(i).data), 0, Nothing, True, False)

                rectonote(i, j, recsin, recsout, (recsin(i).data), False)
        End Select

    End Sub

    ''' <summary>
    ''' Builds a personal name. It first merges a name split with '*' with the record below it, and
    ''' then handles every name after the first by procnameprocopt_hzd.
    ''' </summary>
    Private Sub proc_name(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        If InStr(recsin(i).data, "*") > 0 Then
            If i < recsin.GetUpperBound(0) Then
                If recsin(i + 1).level = recsin(i).level + 1 Then
                    If recsin(i + 1).tag = 168 Then
                        recsin(i + 1).level = 1
                        recsin(i + 1).tag = recsin(i).tag
                        recsin(i + 1).data = formatname(Left(recsin(i).data, InStr(recsin(i).data, "*") - 1) + " " + recsin(i + 1).data + Mid(recsin(i).data, InStr(recsin(i).data, "*") + 1))
                        i = i + 1
                    Else
                        ' When the next record is a child but not tag 168, a log line names the
                        ' record, and the '*' is simply removed before formatting.
                        logging.logsconsolelog(taalfile.getvalue("_Regelbevat*maarvolgendereglgeen2NOTE") + vbNewLine + recsin(i).ToString, fnumlog, Nothing, True, False)
                        recsin(i).data = formatname(Left(recsin(i).data, InStr(recsin(i).data, "*") - 1) + Mid(recsin(i).data, InStr(recsin(i).data, "*") + 1))
                    End If

                End If
            End If
        Else
            recsin(i).data = formatname(recsin(i).data)
        End If

        ' numnames counts from the INDI case, so the first NAME of each individual goes to
        ' recnochange and each later one follows the option.
        numnames = numnames + 1
        If numnames > 1 Then
            Do While procnameprocopt_hzd = -1
                If optset_in = 3 Then
                    getparameter("procnameprocopt_hzd", procnameprocopt_hzd, procnameprocopt_hzd_question, procnameprocopt_hzd_options, 1, _
                    gsets.dc(dsn).fsname, "*##*")
                End If
            Loop

            Select Case procnameprocopt_hzd
                ' Option 1 passes the record to recnochange, then retags the output at j - 1 as
                ' 167 and strips its slashes.
                Case 1
                    recnochange(i, j, recsin, recsout)
                    recsout(j - 1).tag = 167
                    recsout(j - 1).data = unslash(recsout(j - 1).data)
                Case 2
                    ' Option 2 writes a level-1 tag-141 record with empty data and one child. Only
                    ' the last assignments to recsout(j + 1) stay, so the child leaves as a
                    ' level-2 tag-168 record holding the formatted name. Other values write
                    ' nothing.
                    recsout(j).level = 1
                    recsout(j).tag = 141
                    recsout(j).data = ""
                    recsout(j + 1).level = 2
                    recsout(j + 1).data = taalfile.getvalue("_Ookbekendals")
                    recsout(j + 1).tag = 213
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 168
                    recsout(j + 1).data = recsin(i).data
                    recsout(j + 1).data = recsin(i).data
                    j = j + 2
                Case Else
            End Select
        Else
            recnochange(i, j, recsin, recsout)
        End If
    End Sub

    ''' <summary>
    ''' Option 1 passes the role to recnochange. 2 writes a level-2 note with the gedouttext(30)
    ''' label and the role. 3 writes a level-2 tag-141 record labelled gedouttext(31), with the role
    ''' in a level-3 tag-168 child. 4 writes nothing.
    ''' </summary>
    Private Sub proc_sourrole(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While sourroleprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("sourroleprocopt_hzd", sourroleprocopt_hzd, sourroleprocopt_hzd_question, _
                 sourroleprocopt_hzd_options, 1, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case sourroleprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 168
                recsout(j).data = (upfirst(gedouttext(30)) + " " + recsin(i).data)
                j = j + 1
            Case 3
                recsout(j).level = 2
                recsout(j).tag = 141
                recsout(j).data = upfirst(gedouttext(31))
                recsout(j + 1).level = 3
                recsout(j + 1).tag = 168
                recsout(j + 1).data = recsin(i).data
                j = j + 2
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' Option 1 passes the note to recnochange, and 2 writes it as a level-1 tag-209 record. Option
    ''' 3 decides per record through a Yes/No box showing up to 80 characters: Yes goes to
    ''' recnochange, No writes tag 209.
    ''' </summary>
    Private Sub proc_sournote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Dim foundstring As String()

        Do While sournoteprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("sournoteprocopt_hzd", sournoteprocopt_hzd, sournoteprocopt_hzd_question, _
                             sournoteprocopt_hzd_options, 3, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop
        Select Case sournoteprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 209                                        'Dit moet een source aantekening zijn 
                recsout(j).data = recsin(i).data                                    ' Als het niet anders kan dan een Opmerkingen Rec gebruiken
                j = j + 1
            Case 3
                ReDim foundstring(6)
                foundstring(0) = taalfile.getvalue("_textfound")             '"Er is tekst gevonden"
                foundstring(1) = vbCr
                foundstring(2) = vbCr
                foundstring(3) = Left(recsin(i).data, 80)
                foundstring(4) = vbCr
                foundstring(5) = vbCr
                foundstring(6) = taalfile.getvalue("_doxtext")
                ' Under option 3 the box holds up the conversion once for every SOUR NOTE record.
                If MsgBox(String.Concat(foundstring), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    recnochange(i, j, recsin, recsout)
                Else
                    recsout(j).level = 1
                    recsout(j).tag = 209
                    recsout(j).data = recsin(i).data
                    j = j + 1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Options 2 and 3 write a level-1 note stating the living status and today's date; a level-2
    ''' marker (1 EVEN, 2 TYPE LIVING) overwrites the record written before it, its event, and a
    ''' level-1 marker (1 _ALIV J) takes its own place. Options 4 and 5 drop that event, or only
    ''' the level-1 marker. "dd MMM yyyy" takes its month abbreviation from the current culture.
    ''' </summary>
    Private Sub proc_typeliving(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While typelivingprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("typelivingprocopt_hzd", typelivingprocopt_hzd, typelivingprocopt_hzd_question, typelivingprocopt_hzd_options, _
                             2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop
        Select Case typelivingprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2, 3
                ' Stepping j back makes the note overwrite the record written just before.
                ' Example: an event copied to slot 50 leaves j at 51; the level-2 marker sets j to
                ' 50, the note goes into slot 50, and j returns to 51.
                If recsin(i).level > 1 Then j = j - 1
                recsout(j).level = 1
                recsout(j).tag = 168
                ' Format(Now, ...) stamps the date of the conversion run, not a date taken from
                ' the input.
                recsout(j).data = upfirst(varinlitteral(gedouttext(32), Format(Now, "dd MMM yyyy")))
                j = j + 1
            Case 4, 5
                If recsin(i).level > 1 Then j = j - 1
        End Select
    End Sub

    ''' <summary>
    ''' Option 1 writes a note at the input level with the localized "Betrokken instantie:" text and
    ''' the agency. 2 writes the agency alone. Any other value copies the record. j advances by
    ''' exactly one in every case.
    ''' </summary>
    Private Sub proc_divagnc(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While agncprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("agncprocopt_hzd", agncprocopt_hzd, agncprocopt_hzd_question, agncprocopt_hzd_options, _
                    1, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        If agncprocopt_hzd = 1 Then
            recsout(j).level = recsin(i).level
            recsout(j).tag = 168
            recsout(j).data = taalfile.getvalue("Betrokken instantie:") + " " + recsin(i).data
        ElseIf agncprocopt_hzd = 2 Then
            recsout(j).level = recsin(i).level
            recsout(j).tag = 168
            recsout(j).data = recsin(i).data
        Else
            recsout(j) = recsin(i)

        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Adds the living or death status of the individual just finished; it is called when the next
    ''' top-level record starts. With isindi False it does nothing. It reads typelivingprocopt_hzd
    ''' without asking, so while that option is -1 no case matches and nothing is written.
    ''' </summary>
    Private Sub procedure_deadoralive(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef isindi As Boolean)
        If isindi = False Then
            Exit Sub
        End If

        Select Case typelivingprocopt_hzd
            ' Option 1 writes, only when the living marker was seen, a tag-141 record with a
            ' level-2 tag-213 child from gedouttext(34).
            Case 1
                If livingfound = True Then
                    recsout(j).level = 1
                    recsout(j).tag = 141
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 213
                    recsout(j + 1).data = gedouttext(34)
                    j = j + 2
                End If
            Case 2
                If livingfound = True Then
                    recsout(j).level = 1
                    recsout(j).tag = 168
                    recsout(j).data = upfirst(varinlitteral(gedouttext(32), Format(Now, "dd MMM yyyy")))
                    j = j + 1
                End If
            ' Option 3 also covers an individual with neither mark. With livingfound set, the
            ' individual gets the same dated note as in option 2. With no death found, a level-1
            ' tag-126 record is added, with a dated note from gedouttext(35) below it.
            Case 3
                If livingfound = True Then
                    recsout(j).level = 1
                    recsout(j).tag = 168
                    recsout(j).data = upfirst(varinlitteral(gedouttext(32), Format(Now, "dd MMM yyyy")))
                    j = j + 1
                ElseIf deatfound = False Then
                    recsout(j).level = 1
                    recsout(j).tag = 126
                    recsout(j + 1).level = 2
                    recsout(j + 1).tag = 168
                    recsout(j + 1).data = upfirst(varinlitteral(gedouttext(35), Format(Now, "dd MMM yyyy")))
                    j = j + 2
                End If
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' founprocopt_hzd 1 passes the record to recnochange, and 2 writes a level-1 note from
    ''' gedouttext(36) without the record's data. 3 writes a level-1 tag-141 record with a level-2
    ''' tag-213 child from gedouttext(37), and 4 writes nothing. The DATE, NOTE and PLAC handlers
    ''' below share this option.
    ''' </summary>
    Private Sub proc_foun(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While founprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("founprocopt_hzd", founprocopt_hzd, founprocopt_hzd_question, founprocopt_hzd_options, _
                             2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case founprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = upfirst(gedouttext(36))
                j = j + 1
            Case 3
                recsout(j).level = 1
                recsout(j).tag = 141
                recsout(j + 1).level = 2
                recsout(j + 1).tag = 213
                recsout(j + 1).data = gedouttext(37)
                j = j + 2
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' Under option 2 the date becomes a level-2 tag-119 record whose text is the gedouttext(38)
    ''' label passed with the date to varinlitteral. Options 1 and 3 go to recnochange.
    ''' </summary>
    Private Sub proc_foundate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While founprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("founprocopt_hzd", founprocopt_hzd, founprocopt_hzd_question, founprocopt_hzd_options, _
                             2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case founprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 119
                recsout(j).data = varinlitteral(upfirst(gedouttext(38)), recsin(i).data)
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' Same as proc_foundate, but with the gedouttext(39) label.
    ''' </summary>
    Private Sub proc_founnote(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While founprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("founprocopt_hzd", founprocopt_hzd, founprocopt_hzd_question, founprocopt_hzd_options, _
                             2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case founprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 119
                recsout(j).data = varinlitteral(upfirst(gedouttext(39)), recsin(i).data)
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same gedouttext(39) label as proc_founnote, so under option 2 a note and a place
    ''' differ only in their own text.
    ''' </summary>
    Private Sub proc_founplace(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While founprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("founprocopt_hzd", founprocopt_hzd, _
                    founprocopt_hzd_question, founprocopt_hzd_options, _
                    2, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case founprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 119
                recsout(j).data = varinlitteral(upfirst(gedouttext(39)), recsin(i).data)
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
        End Select
    End Sub

    ''' <summary>
    ''' Copies the record as it is; it serves both INDI ADOP and INDI FAMC ADOP.
    ''' </summary>
    Private Sub proc_adop(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j) = recsin(i)

        j = j + 1
    End Sub

    ''' <summary>
    ''' Writes a tag-168 record at the input level with the gedouttext(40) label, followed by "."
    ''' or, when there is data, by "(data).". No space comes before the parenthesis.
    ''' </summary>
    Private Sub proc_legi(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = recsin(i).level
        recsout(j).tag = 168
        recsout(j).data = upfirst(gedouttext(40))
        If recsin(i).data = "" Then
            recsout(j).data = recsout(j).data + "."
        Else
            recsout(j).data = recsout(j).data + "(" + recsin(i).data + ")."
        End If
        j = j + 1
    End Sub
    ''' <summary>
    ''' Appends " ( type)." to the output record at j - 1, which is normally the record proc_legi
    ''' just wrote and already ends with ".". Example: "label(X)." becomes "label(X). ( T).".
    ''' </summary>
    Private Sub proc_legitype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j - 1).data = recsout(j - 1).data + " ( " + recsin(i).data + ")."

    End Sub

    ''' <summary>
    ''' Writes the postal code as tag 181 at the input level; it serves both INDI RESI ZIP and RESI
    ''' ZIP.
    ''' </summary>
    Private Sub proc_resizip(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = recsin(i).level
        recsout(j).tag = 181
        recsout(j).data = recsin(i).data
        j = j + 1

    End Sub
    ''' <summary>
    ''' Writes SUBJ and CLAS under REPO the same way: tag 155 at the input level, with the same
    ''' data.
    ''' </summary>
    Private Sub proc_repoclassubj(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        recsout(j).level = recsin(i).level
        recsout(j).tag = 155
        recsout(j).data = recsin(i).data
        j = j + 1

    End Sub


    ''' <summary>
    ''' origprocopt_hzd 1 passes the record to recnochange, and 2 and 5 drop it. 3 writes a level-1
    ''' tag-141 record with a level-2 tag-213 child from gedouttext(41). 4 writes a level-1 tag-103
    ''' record without setting its data. The child handlers below share this option.
    ''' </summary>
    Private Sub proc_orig(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2

            Case 3
                recsout(j).level = 1
                recsout(j).tag = 141
                recsout(j + 1).level = 2
                recsout(j + 1).tag = 213
                recsout(j + 1).data = upfirst(gedouttext(41))
                j = j + 2
            Case 4
                recsout(j).level = 1
                recsout(j).tag = 103
                j = j + 1
            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Option 2 writes a level-1 tag-168 record of the form "(label) text" with the gedouttext(41)
    ''' label. Options 1, 3 and 4 go to recnochange, and 5 drops the record.
    ''' </summary>
    Private Sub proc_orignote(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = "(" + upfirst(gedouttext(41)) + ") " + recsin(i).data
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Option 3 calls rectonote with empty text, and option 4 hands the record to proc_birttype.
    ''' Under 4, the value used by option set 1 and by the ini default, an origin type is therefore
    ''' read as a birth type.
    ''' </summary>
    Private Sub proc_origtype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2

            Case 3
                rectonote(i, j, recsin, recsout, "", False)
            Case 4
                proc_birttype(fsname, i, j, recsin, recsout)

            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Same layout as proc_orignote, so under option 2 a source and a note come out in the same
    ''' form.
    ''' </summary>
    Private Sub proc_origsour(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = "(" + upfirst(gedouttext(41)) + ") " + recsin(i).data
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Option 2 writes the text unchanged as a level-2 tag-119 record. Options 1, 3 and 4 go to
    ''' recnochange.
    ''' </summary>
    Private Sub proc_origsournote(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 2
                recsout(j).tag = 119
                recsout(j).data = recsin(i).data
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5

        End Select
    End Sub


    ''' <summary>
    ''' Option 2 labels the note with the gedouttext(41) and gedouttext(3) texts joined with no
    ''' space between them.
    ''' </summary>
    Private Sub proc_origdate(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = "(" + upfirst(gedouttext(41)) + upfirst(gedouttext(3)) + ") " + recsin(i).data
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Like proc_origdate, but the second label is gedouttext(42).
    ''' </summary>
    Private Sub proc_origplace(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Do While origprocopt_hzd = -1
            If optset_in = 3 Then
                getparameter("origprocopt_hzd", origprocopt_hzd, origprocopt_hzd_question, origprocopt_hzd_options, _
                    4, gsets.dc(dsn).fsname, "*##*")
            End If
        Loop

        Select Case origprocopt_hzd
            Case 1
                recnochange(i, j, recsin, recsout)
            Case 2
                recsout(j).level = 1
                recsout(j).tag = 168
                recsout(j).data = "(" + upfirst(gedouttext(41)) + upfirst(gedouttext(42)) + ") " + recsin(i).data
                j = j + 1
            Case 3
                recnochange(i, j, recsin, recsout)
            Case 4
                recnochange(i, j, recsin, recsout)
            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' Writes nothing and leaves i and j unchanged, so the _LIV record itself has no output. Its
    ''' TYPE and PLAC children still reach their own cases.
    ''' </summary>
    Private Sub proc_famliv(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)


        Exit Sub

    End Sub
    ''' <summary>
    ''' Writes a copy of recsin(0), whatever that slot holds, with only the data replaced by this
    ''' record's text. Level, tag and the other fields come from slot 0, not from the CONT record.
    ''' </summary>
    Private Sub proc_indinotecont(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        'Voor deze procedure is een subrecord in het feit vereist voor de functionaliteit om hem te onderscheiden van
        ' een note op naam, getuigen
        recsout(j) = recsin(0)
        recsout(j).data = recsin(i).data
        j = j + 1
        Exit Sub

    End Sub


    ''' <summary>
    ''' Matches "_LIV" or "_liv" exactly, without uppercasing, and writes a level-1 tag-164 record
    ''' with a level-2 tag-213 child reading "living together". Any other text is logged and kept as
    ''' a note.
    ''' </summary>
    Private Sub proc_famlivtype(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Select Case recsin(i).data
            Case "_LIV", "_liv"
                recsout(j).level = 1
                recsout(j).tag = 164
                recsout(j + 1).level = 2
                recsout(j + 1).tag = 213
                recsout(j + 1).data = "living together"

                j = j + 2
            Case Else
                logging.logsconsolelog(varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_Invalidindialect"), "HAZA"), "TYPE"), recsin(i).data), 0, Nothing, True, False)
                rectonote(i, j, recsin, recsout, recsin(i).data, False)
        End Select
    End Sub

    ''' <summary>
    ''' Writes nothing and leaves i and j as they are, so a QUAY under FAMS is left out of the
    ''' output. proc_famcq, proc_husbq, proc_wifeq and proc_chilq do the same for their QUAY paths.
    ''' </summary>
    Private Sub proc_famsq(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Exit Sub

    End Sub

    Private Sub proc_famcq(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Exit Sub

    End Sub

    Private Sub proc_husbq(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Exit Sub

    End Sub

    Private Sub proc_wifeq(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Exit Sub

    End Sub

    Private Sub proc_chilq(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)

        Exit Sub

    End Sub


    ''' <summary>
    ''' Appends " te " and the place to the output record at j - 1, which after proc_famlivtype is
    ''' its tag-213 child. No record of its own is written.
    ''' </summary>
    Private Sub proc_famlivplac(ByRef fsname As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j - 1).data = (recsout(j - 1).data + " te " + recsin(i).data)
    End Sub

    ''' <summary>
    ''' Decides how the handler options get their values. Set 1 fixes all eleven in code, set 2
    ''' reads them through getinidata, and set 3 puts all eleven at -1 so each handler asks on first
    ''' use. The value getparameter returns becomes optset_in, and any other value leaves the
    ''' options as they were.
    ''' </summary>
    Sub opts_hazadata_in(ByRef dsn As Integer)

        optset_in = getparameter("optsetin", optsetin, "_welke set opties voor het invoer dialect moet worden gebruikt", _
                 optset_options, optsetout, " HAZA ", _
                        "*##*")
        ' The values of set 1 match the defaults getinidata uses for missing keys.
        Select Case optset_in
            Case 1
                typelivingprocopt_hzd = 2
                addrprocopt_hzd = 3
                witnprocopt_hzd = 2
                patrprocopt_hzd = 1
                sourroleprocopt_hzd = 1
                procnameprocopt_hzd = 1
                sournoteprocopt_hzd = 3
                agncprocopt_hzd = 1
                founprocopt_hzd = 2
                origprocopt_hzd = 4
                numsignsource_hzd = 2

            Case 2
                getinidata()


            Case 3
                typelivingprocopt_hzd = -1
                patrprocopt_hzd = -1
                addrprocopt_hzd = -1
                witnprocopt_hzd = -1
                sourroleprocopt_hzd = -1
                sournoteprocopt_hzd = -1
                procnameprocopt_hzd = -1
                agncprocopt_hzd = -1
                founprocopt_hzd = -1
                origprocopt_hzd = -1
                numsignsource_hzd = -1
        End Select

    End Sub
    ''' <summary>
    ''' Reads each option from the ini file under its own name. A missing key gets the same default
    ''' as option set 1. A present value goes through Val and then CInt: "3" gives 3, text that does
    ''' not begin with a number gives 0, and "2.7" rounds to 3.
    ''' </summary>
    Private Sub getinidata()
        Dim quadata As String

        quadata = gedini.getvalue("typelivingprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            typelivingprocopt_hzd = 2
        Else
            typelivingprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("addrprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            addrprocopt_hzd = 3
        Else
            addrprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("patrprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            patrprocopt_hzd = 1
        Else
            patrprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("witnprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            witnprocopt_hzd = 2
        Else
            witnprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("sourroleprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            sourroleprocopt_hzd = 1
        Else
            sourroleprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("procnameprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            procnameprocopt_hzd = 1
        Else
            procnameprocopt_hzd = CInt(Val(quadata))
        End If

        quadata = gedini.getvalue("sournoteprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            sournoteprocopt_hzd = 3
        Else
            sournoteprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("agncprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            agncprocopt_hzd = 1
        Else
            agncprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("founprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            founprocopt_hzd = 2
        Else
            founprocopt_hzd = CInt(Val(quadata))
        End If


        quadata = gedini.getvalue("origprocopt_hzd", fnameini)
        If quadata Is Nothing Then
            origprocopt_hzd = 4
        Else
            origprocopt_hzd = CInt(Val(quadata))
        End If

        quadata = gedini.getvalue("numsignsource_hzd", fnameini)
        If quadata Is Nothing Then
            numsignsource_hzd = 2
        Else
            numsignsource_hzd = CInt(Val(quadata))
        End If

    End Sub
    ''' <summary>
    ''' Replaces a MILI or CONL record with a "1 EVEN" record filled by fillrec; the record's own
    ''' data is not kept. It then passes each following record deeper than level 1 to recnochange,
    ''' moving i itself, up to the end of the input if no shallower record follows. These children
    ''' bypass checkdubnumsign, the level path and the dispatch.
    ''' </summary>
    Public Sub indi_mili(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        fillrec("1 EVEN", recsout(j))
        j = j + 1
        i = i + 1
        While i <= recsin.GetUpperBound(0)
            If recsin(i).level <= 1 Then
                Exit While
            End If
            recnochange(i, j, recsin, recsout)
            i = i + 1
        End While
        ' Leaves i on the last child, so the main loop's increment reaches the next record at
        ' level 1 or 0.
        i = i - 1
    End Sub
End Module
