''' <summary>
''' Rewrites a list of GEDCOM-style lines into a new output list, using the reference and person
''' lookups of gsets.dc(dsn). conversion_out_SDLuxe walks recsin from index 1. It first replaces any
''' data ending in @ with the lines that reference points to. It then builds each line's tag path
''' from its level and decides, per path, whether the line goes to recnochange, is rewritten, is
''' left out, or becomes NOTE text. Notes nested under other lines go through proc_note, source
''' citations through proc_sour, and whole level 0 NOTE, OBJE, RESI and SOUR records through
''' proc_drop; level 1 note texts collect in the shared notetemp array and are appended to recsout
''' after the main pass, and recsout is then trimmed to the lines written. The cursors i and j, the
''' path arrays, dsn and indiid are module state shared with the helpers, which move i and j by
''' reference and must leave i on the last line they consumed.
''' </summary>
Module conv_uit_SDLuxe
    Dim numbirtnotes As Integer = 0 'aantal birtnote
    Dim birtnotes(250) As String
    Dim numfamnotes As Integer = 0 'aantal famnote
    Dim numdeatnotes As Integer = 0 'aantal deatnote
    Dim famnotes(250) As String
    Dim deatnotes(250) As String

    ''' <summary>
    ''' Level of the line being dispatched; it indexes level and totallevel, so a line deeper than 9
    ''' falls outside those arrays and the resulting exception goes to the outer handler.
    ''' </summary>
    Dim currentlevel As Integer
    ''' <summary>
    ''' Module-level cursor into recsin, shared with the helpers through ByRef; each helper must
    ''' leave it on the last line it used, because the main loop adds one after every dispatch.
    ''' </summary>
    Dim i As Integer 'aantal recs orgineel 
    ''' <summary>
    ''' Next free slot in recsout, starting at 1; helpers that write output advance it, and its
    ''' final value minus one is the length recsout is trimmed to.
    ''' </summary>
    Dim j As Integer 'aantal recs resultaat
    Dim actiondone As Boolean 'variable die aangeeft of er een regel gewijzigd is 
    Dim datanotetext As String
    ''' <summary>
    ''' Cross-reference of the current INDI record without its enclosing @ signs, set when a level 0
    ''' INDI line is dispatched and read later by proc_indifamsnote for the partner lookup.
    ''' </summary>
    Dim indiid As String
    Const modnum As Integer = 22

    ''' <summary>
    ''' level holds the bare tag at each depth and totallevel the space-joined path from level 0
    ''' down to that depth, so a line's path is always built from its parent's entry; entries left
    ''' from an earlier record are overwritten when that depth is reached again.
    ''' </summary>
    Dim level(9) As String
    Dim totallevel(9) As String
    ''' <summary>
    ''' Index into gsets.dc for the lookups, copied from dsnin at the start of each run and read by
    ''' the reference, person and partner lookups in the helpers.
    ''' </summary>
    Dim dsn As Integer
    Dim isindi As Boolean = False
    Dim isfam As Boolean = False
    Dim marfound As Boolean = False
    Dim marrtype As String = ""
    Dim birtfound As Boolean = False
    Dim deatfound As Boolean = False
    Dim typset As Integer = 0
    Public Sub conversion_out_SDLuxe(ByRef fsname As String, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec, ByRef seqnum As Integer, ByVal dsnin As Integer)
        Try
            ' Resets the shared note store to just its index 0, so notes collected by an earlier
            ' run are not appended to this one; notes gathered during the pass are stored from
            ' index 1 upward.
            ReDim notetemp(0) ' notes tijdelijke opslag
            dsn = dsnin
            ntcnt = 0

            ' Output has slots 0 to 1000 and is filled from index 1; no write in this module grows
            ' it, so a direct write past 1000 raises an exception: in the closing note loop that
            ' ends the copying quietly, elsewhere the outer handler logs it.
            ReDim recsout(1000)
            ' Slot 0 keeps a Nothing data field; only slots 1 and up start as empty strings.
            For i = 1 To recsout.GetUpperBound(0)
                recsout(i).data = ""
            Next
            ' A missing array, or one whose only slot is index 0, holds no lines, so the routine
            ' returns with the untrimmed 1001-slot recsout.
            If recsin Is Nothing Then Exit Sub
            If recsin.GetUpperBound(0) = 0 Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''
            'inlees gedaante uit input file
            ''''''''''''''''''''''''''''''''''''''''''''
            If Not recsin(1).level = 0 Then
                ' The first line must be a level 0 record; otherwise the message shows that line
                ' rebuilt as its level, its gedtags name with the first character cut off (TSOUR
                ' gives SOUR) and its data, and stopprog is called.
                MsgBox(taalfile.getvalue("_Generalerrormessage", Nothing) & vbCr & recsin(1).level.ToString & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(1).tag), 2) & " " & recsin(1).data)
                stopprog(False)
            End If

            ' Both cursors start at 1 because index 0 of recsin and recsout is not used for lines.
            i = 1
            j = 1
            ' The bound is read again on each pass, since reference expansion, the ORDI case and
            ' proc_drop insert or remove lines in recsin while it is being walked.
            While i <= recsin.GetUpperBound(0)
                '''''''''''''''''''''''''''''''''
                'check of @ exists
                '''''''''''''''''''''''''''''''''
                Dim hlp As Integer
                ' Starts at zero so that a line needing no reference lookup is dispatched below.
                hlp = 0
                ' A Nothing data field would make the Trim call below fail, so it is turned into
                ' an empty string first.
                If recsin(i).data Is Nothing Then recsin(i).data = ""
                ' Only lines below level 0 whose data ends in "@" are treated as references; the
                ' header-style tags and the family links listed next keep their data as is.
                If Right(recsin(i).data.Trim, 1) = "@" And recsin(i).level > 0 Then
                    Select Case recsin(i).tag  ' excludes first standard directives 
                        Case gedtags.TSOUR, gedtags.TMAP, gedtags.TFILE, gedtags.TFAMC, gedtags.TFAMS, gedtags.THUSB, gedtags.TWIFE, gedtags.TCHIL
                        Case Else
                            Dim lev As Integer, tmpstr As String
                            lev = recsin(i).level
                            ' The lookup key is the data, a space and the tag name: data @N3@ with
                            ' tag TNOTE gives the key @N3@ NOTE.
                            tmpstr = recsin(i).data & " " & Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                            With gsets.dc(dsn)
                                hlp = .decoderefsnum(tmpstr, False)
                                ' For OBJE lines a second lookup tries the key with PHOTO in
                                ' place of the tag name.
                                If hlp <= 0 And recsin(i).tag = gedtags.TOBJE Then ' then it is sdluxe type
                                    tmpstr = recsin(i).data & " PHOTO"
                                    hlp = .decoderefsnum(tmpstr, False)
                                End If
                                ' refs should only be returned in dialect_out mode, for current record
                                If hlp > 0 Then '@ found
                                    Dim refrecs() As gedcomrec = .refsrecs(hlp, False, dialect_out)
                                    ' Clearing the data keeps line i, with its tag and level, as
                                    ' the parent of the lines inserted after it; only the
                                    ' reference text is dropped.
                                    recsin(i).data = ""
                                    For n As Integer = 2 To refrecs.GetUpperBound(0)
                                        ' Inserting at i + n - 1 keeps the order of refrecs: n = 2
                                        ' goes to i + 1, n = 3 to i + 2, and so on, while refrecs
                                        ' index 1 is not copied.
                                        insertgedcomrec(recsin, i + n - 1, -1, 1)
                                        ' Levels are shifted by the level of the reference line,
                                        ' so a level 1 line of the referenced record under a
                                        ' reference at level 2 lands at level 3.
                                        recsin(i + n - 1).level = refrecs(n).level + lev
                                        recsin(i + n - 1).tag = refrecs(n).tag
                                        recsin(i + n - 1).data = refrecs(n).data
                                    Next

                                Else '@ not found but still an @ mentioned
                                    ' With no match the whole line is removed, so the line that
                                    ' followed it now sits at index i, and when hlp is zero that
                                    ' line is the one dispatched below.
                                    removegedcomrec(recsin, i)
                                End If
                            End With
                    End Select
                End If
                ' A negative lookup result skips the dispatch, and the increment at the bottom of
                ' the loop then moves past whatever line is at i.
                If hlp >= 0 Then
                    currentlevel = recsin(i).level
                    If currentlevel = 0 Then
                        ' A level 0 line starts a new path made of its bare tag name, for example
                        ' INDI from TINDI.
                        level(0) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                        totallevel(0) = level(0)
                    Else
                        level(currentlevel) = Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                        ' Paths grow from the parent's entry: 0 INDI, 1 BIRT, 2 DATE give INDI,
                        ' INDI BIRT and INDI BIRT DATE; a line more than one level below the
                        ' previous one reads a parent entry left by an earlier line.
                        totallevel(currentlevel) = totallevel(currentlevel - 1) & " " & level(currentlevel)
                    End If

                    actiondone = False ' true if a record is processed
                    ' The path is upper-cased before matching; branches with an empty body write
                    ' nothing, so lines that reach them are left out of recsout.
                    Select Case totallevel(currentlevel).ToUpper
                        Case "FAM"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM CHIL"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM CHIL NOTE"
                            ' Notes nested under other lines become NOTE text in proc_note; ntcnt
                            ' is passed as its note index and is overwritten there.
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM DIV"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM DIV CAUS"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM DIV DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM DIV NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM DIV PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM DIV SOUR"
                            ' proc_sour folds a SOUR line and all deeper lines after it into one
                            ' note kept in notetemp, and leaves i on the last line it used.
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM DIV SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM EVEN"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM EVEN DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM EVEN NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM EVEN PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM EVEN TYPE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM HUSB"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM HUSB NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM ORDI"
                            recsin(i).tag = gedtags.TMARR 'moved from Misc even in gedcom 5.5.1
                            insertgedcomrec(recsin, i + 1, -1, 1)
                            ' The inserted TYPE line is given level 2, one below an ORDI at level
                            ' 1.
                            recsin(i + 1).level = 2
                            recsin(i + 1).tag = gedtags.TTYPE
                            recsin(i + 1).data = "Religous"
                            ' With i stepped back, the increment at the bottom of the loop leaves
                            ' i unchanged. When ORDI sits at level 1, the retagged line is handled
                            ' again on the next pass as FAM MARR, then its new level 2 TYPE child,
                            ' both copied unchanged.
                            i -= 1
                        Case "FAM MARB"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARB DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARB NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM MARB PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARB SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARB SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARB TYPE", "FAM MARB WITN", "FAM MARB", "FAM MARB DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARL"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARL DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARL NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM MARL PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARL SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARL SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARL TYPE", "FAM MARL WITN", "FAM MARL", "FAM MARL DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARR"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARR DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARR NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM MARR PLAC", "FAM MARR RELI"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM MARR SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARR SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM MARR TYPE", "FAM MARR WITN", "FAM MARR", "FAM MARR DATE"
                            recnochange(i, j, recsin, recsout)
                        ' FAM WITN lines and the FAM SOUR and INDI SOUR sub-paths listed below
                        ' have empty branches and are left out; under a SOUR line proc_sour
                        ' normally consumes such lines before they reach this Select.
                        Case "FAM WITN"
                        Case "FAM MARL NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "FAM SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "FAM SOUR NOTE", "FAM SOUR TITL", "FAM SOUR REPO", "FAM SOUR REFN", "FAM SOUR ROLE", "FAM SOUR TEXT", "FAM SOUR PLAC", "FAM SOUR REPO NAME", "FAM SOUR REPO KIND", "FAM SOUR REPO CALN", "FAM SOUR REPO CALN ITEM"
                        Case "FAM TYPE", "FAM", "FAM WIFE"
                            recnochange(i, j, recsin, recsout)
                        Case "FAM WIFE NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "HEAD", "HEAD CHAR", "HEAD DATE", "HEAD GEDC", "HEAD GEDC FORM", "HEAD GEDC VERS"
                            recnochange(i, j, recsin, recsout)
                        Case "HEAD SOUR", "HEAD SOUR CORP", "HEAD SOUR CORP ADDR", "HEAD SOUR NAME", "HEAD SOUR VERS", "HEAD SUBM"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI"
                            ' Cuts the first and last character, so @I12@ gives I12; data shorter
                            ' than two characters makes Mid raise an exception, which the outer
                            ' handler catches.
                            indiid = Mid(recsin(i).data, 2, Len(recsin(i).data) - 2)
                            recnochange(i, j, recsin, recsout)
                        Case "INDI ADDR", "INDI ADDR TYPE", "INDI  ADDR NOTE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI ADOP", "INDI ADOP DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI ADOP NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI ADOP PLAC", "INDI ADOP DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI ADOP SOUR", "INDI ADOP SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI ADOP TYPE", "INDI ALIA", "INDI BIRT", "INDI BIRT DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BIRT NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI BIRT PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BIRT SOUR", "INDI BIRT SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI BIRT TIME", "INDI BIRT TYPE", "INDI BIRT WITN", "INDI BURI", "INDI BURI DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BURI NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI BURI PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BURI SOUR", "INDI BURI SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI CHR", "INDI CHR DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI CHR NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI CHR PLAC", "INDI CHR RELI"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI CHR SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI CHR WITN", "INDI BAPM", "INDI BAPM DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BAPM NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI BAPM PLAC", "INDI BAPM RELI"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI BAPM SOUR", "INDI BAPM SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI BAPM WITN", "INDI CREM", "INDI CREM DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI CREM NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI CREM PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI CREM SOUR", "INDI CREM SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI DEAT", "INDI DEAT CAUS", "INDI DEAT DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI DEAT NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI DEAT PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI DEAT SOUR", "INDI DEAT SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI DEAT TIME", "INDI DEAT TYPE", "INDI DEAT WITN", "INDI EVEN", "INDI EVEN DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI EVEN NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI EVEN PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI EVEN SOUR", "INDI EVEN SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI EVEN TYPE", "INDI FAMC", "INDI FAMC PEDI"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI FAMC NOTE", "INDI FAMC PEDI"
                            ' A note under FAMC is written straight to recsout by
                            ' proc_indifamcnotepedi rather than collected in notetemp.
                            proc_indifamcnotepedi(i, j, recsin, recsout)
                        Case "INDI FAMS"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI FAMS NOTE"
                            ' A note under FAMS is written straight to recsout, with the partner's
                            ' name found through the family line and the current indiid in front
                            ' of it.
                            proc_indifamsnote(i, j, recsin, recsout)
                        Case "INDI NAME", "INDI NAME NICK"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI NAME NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI OBJE", "INDI OBJE FILE", "INDI OBJE FORM"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI OBJE NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI OBJE TITL", "INDI OCCU", "INDI OCCU DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI OCCU NOTE", "INDI RELI NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI OCCU PLAC"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI OCCU SOUR", "INDI OCCU SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI REFN", "INDI RELI", "INDI RELI SOUR", "INDI RELI DATE", "INDI RESI", "INDI RESI ADDR", "INDI RESI ADDR CITY"
                            recnochange(i, j, recsin, recsout)

                        Case "INDI RESI ADDR CONT", "INDI RESI ADDR CTRY", "INDI RESI ADDR POST", "INDI RESI CITY"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI RESI CONT", "INDI RESI CTRY", "INDI RESI DATE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI RESI NOTE"
                            proc_note(totallevel(currentlevel), i, ntcnt, recsin, notetemp, recsout, j)
                        Case "INDI RESI PHON", "INDI RESI PLAC", "INDI RESI ROLE"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI RESI SOUR", "INDI RESI SOUR NOTE"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI RESI POST", "INDI RIN", "INDI SEX"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI SOUR"
                            proc_sour(totallevel(currentlevel), i, j, recsin, recsout)
                        Case "INDI SOUR NOTE", "INDI SOUR DATE", "INDI SOUR TITL", "INDI SOUR REPO", "INDI SOUR REFN", "INDI SOUR ROLE", "INDI SOUR TEXT", "INDI SOUR PLAC", "INDI SOUR REPO NAME", "INDI SOUR REPO KIND", "INDI SOUR REPO CALN", "INDI SOUR REPO CALN ITEM"
                        Case "NOTE", "NOTE NOTE"
                            ' Level 0 NOTE, OBJE, RESI and SOUR records and their sub-paths go to
                            ' proc_drop, which removes them from recsin instead of writing them to
                            ' recsout.
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "OBJE", "OBJE FILE", "OBJE FORM"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "OBJE NOTE"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "OBJE TITL"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "RESI", "RESI ADDR", "RESI CONT", "RESI CTRY", "RESI DATE", "RESI PHON"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "RESI PLAC", "RESI POST"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "RESI NOTE"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "SOUR", "SOUR DATE", "SOUR NOTE", "SOUR PLAC", "SOUR REFN", "SOUR REPO"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "SOUR REPO CALN", "SOUR REPO CALN ITEM", "SOUR REPO CALN PAGE", "SOUR REPO KIND", "SOUR REPO NAME"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "SOUR TEXT", "SOUR TEXT CONT", "SOUR TITL"
                            proc_drop(totallevel(currentlevel), i, ntcnt, recsin, notetemp)
                        Case "SUBM", "SUBM ADDR", "SUBM ADDR CONT", "SUBM ADDR PHON", "SUBM CHAR", "SUBM GEDC"
                            recnochange(i, j, recsin, recsout)
                        Case "SUBM GEDC VERS", "SUBM NAME", "SUBM SCHEMA", "TRLR", "FAM ABBR"
                            recnochange(i, j, recsin, recsout)
                        Case "INDI ASSO", "INDI _INQUBIRT", "INDI _INQURELA", "INDI _INQUCHIL", "INDI _INQUDEAT", "INDI _INQUVAR1", "INDI _INQUVAR2", "INDI _INQUVAR3", "INDI _INQUVAR1CAT", "INDI _INQUVAR2CAT", "INDI _INQUVAR3CAT", "INDI _HIDENOTE", "INDI _PRIVATE", "INDI _NOCHECK", "INDI _BOLD", "INDI _ITALIC", "INDI _UNDERLINE", "INDI _COLOR", "INDI _NOCOLOR", "INDI _REFERENCE", "FAM HUSB _QUAY", "FAM WIFE _QUAY", "FAM CHIL _QUAY"
                            ' These tags are handed to procmelvilinspecials together with their
                            ' full path and both cursors.
                            procmelvilinspecials(i, j, recsin, recsout, totallevel(currentlevel))
                        Case Else
                            ' Any path not listed, including continuation lines such as CONC under
                            ' a line that was passed on, goes to recnochange.
                            recnochange(i, j, recsin, recsout)
                    End Select
                End If

                ' Helpers leave i on the last line they consumed, so this single step reaches the
                ' first line not yet handled.
                i += 1
            End While
            Try
                For k As Integer = 1 To notetemp.GetUpperBound(0) ' some notes from sources will be copied as "level 1 notes
                    ' Collected notes are written after every line of the main pass, in the order
                    ' they were collected.
                    recsout(j) = notetemp(k)
                    ' When this note and the one before it both start with the first word of
                    ' gedouttext(145) and its space, that word is cut from this copy: with the
                    ' first space of that text at position 5, the first 5 characters are compared
                    ' and the copy keeps character 6 on. The test reads notetemp, so the previous
                    ' note's prefix still counts even after it was cut in recsout.
                    If k > 1 AndAlso (Left(notetemp(k).data, InStr(gedouttext(145), " ")) = Left(gedouttext(145), InStr(gedouttext(145), " ")) And Left(notetemp(k - 1).data, InStr(gedouttext(145), " ")) = Left(notetemp(k).data, InStr(gedouttext(145), " "))) Then
                        recsout(j).data = Mid(recsout(j).data, InStr(gedouttext(145), " ") + 1)
                    End If
                    j += 1
                Next
            Catch
                ' A failure while copying notes ends the note loop here; this statement leaves i
                ' unchanged, and the notes already written are kept by the trim below.
                i = i + 1 - 1
            End Try
            ' j is one past the last written slot: after 40 written lines j is 41 and recsout
            ' keeps indices 0 to 40.
            ReDim Preserve recsout(j - 1) 'cut off not filled part
        Catch ex As Exception
            ' A failure anywhere else, such as a write past slot 1000 or a path deeper than level
            ' 9, is logged with its message, both stack traces and any inner exception, and then
            ' stopprog(True) is called.
            logsconsolelog("Een fout weerhoudt het systeem ervan verder te gaan, gebruik de gegevens hieronder om de fout te melden" & vbCrLf & ex.Message & ex.StackTrace, fnumlog, Nothing, True, True)
            logsconsolelog(If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, "") & vbCrLf & Environment.StackTrace, fnumlog, Nothing, True, True)
            stopprog(True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a note into NOTE text: the second word of the path picks a label, the note's data and
    ''' its continuation lines are joined, and the result is either written in place (level 2) or
    ''' kept in the shared notetemp for the end of the run (level 1). The j parameter is overwritten
    ''' with the new notetemp index.
    ''' </summary>
    Private Sub proc_note(ByRef totlev As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByVal byrefnotetemp() As gedcomrec, ByRef recsout() As gedcomrec, ByRef jrecsout As Integer)
        Dim startnotelevel As String
        Dim ntcntstart As Integer
        If InStr(totlev, " ") > 0 Then
            ' Takes the second word of the path: INDI BIRT NOTE gives BIRT NOTE, which is cut at
            ' its first space to BIRT, while INDI NOTE gives NOTE with no cut.
            startnotelevel = Mid(totlev, InStr(totlev, " ") + 1)
            ntcntstart = InStr(startnotelevel, " ")
            If ntcntstart > 0 Then startnotelevel = Left(startnotelevel, ntcntstart - 1)
            ' The note gets a fresh slot one past the current top of notetemp: with notes in slots
            ' 1 to 3, the new one goes to 4.
            j = notetemp.GetUpperBound(0)
            j += 1
            ReDim Preserve notetemp(j)
            notetemp(j).tag = gedtags.TNOTE

            notetemp(j).level = 1

            Select Case startnotelevel
                Case "CHIL"
                    ' For a note under CHIL, the previous line is read as the CHIL line itself, so
                    ' this depends on the NOTE being the first line under CHIL; its data is
                    ' decoded to a person whose name, with slashes removed, and birth date are
                    ' passed through varinlitteral into gedouttext(112).
                    notetemp(j).data = varinlitteral(varinlitteral(upfirst(gedouttext(112)), unslash(gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(recsin(i - 1).data, False)).name)), gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(recsin(i - 1).data, False)).birtdate)
                Case "DIV"
                    ' The other event words get a gedouttext label passed through upfirst, in
                    ' parentheses after a leading space; MARB and MARL share one combined label.
                    notetemp(j).data = " (" & upfirst(gedouttext(107)) & ")"
                Case "EVEN"
                    ' A note under EVEN gets level 2 and no label, which sends it straight to
                    ' recsout below instead of leaving it in notetemp.
                    notetemp(j).level = 2
                    notetemp(j).data = " "
                Case "MARB"
                    notetemp(j).data = " (" & upfirst(gedouttext(60)) & "/" & upfirst(gedouttext(61)) & ")"
                Case "MARL"
                    notetemp(j).data = " (" & upfirst(gedouttext(60)) & "/" & upfirst(gedouttext(61)) & ")"
                Case "HUSB"
                    notetemp(j).data = " (" & upfirst(gedouttext(124)) & ")"
                Case "NOTE"
                    notetemp(j).data = " "
                Case "ADOP"
                    notetemp(j).data = " (" & upfirst(gedouttext(113)) & ")"
                Case "BIRT"
                    notetemp(j).data = " (" & upfirst(gedouttext(98)) & ")"
                Case "CHR", "BAPM"
                    notetemp(j).data = " (" & upfirst(gedouttext(97)) & ")"
                Case "BURI"
                    notetemp(j).data = " (" & upfirst(gedouttext(101)) & ")"
                Case "CREM"
                    notetemp(j).data = " (" & upfirst(gedouttext(100)) & ")"
                Case "DEAT"
                    notetemp(j).data = " (" & upfirst(gedouttext(99)) & ")"
                Case "SSHA"
                    notetemp(j).data = " (" & upfirst(gedouttext(141)) & ")"
                Case "SOUR"
                    notetemp(j).data = " (" & upfirst(gedouttext(55)) & ")"
                Case "NAME"
                    notetemp(j).data = " (" & upfirst(gedouttext(102)) & ")"
                Case "OBJE"
                    notetemp(j).data = " (" & upfirst(gedouttext(142)) & ")"
                Case "OCCU"
                    notetemp(j).data = " (" & upfirst(gedouttext(143)) & ")"
                Case "RESI"
                    notetemp(j).data = " (" & upfirst(gedouttext(87)) & ")"
                Case Else
                    ' Unlisted words start the text with a single space, as NOTE does.
                    notetemp(j).data = " "
            End Select
            ' The note line's own data follows the label.
            notetemp(j).data &= recsin(i).data
            'toevoeging ged file
            While i < recsin.GetUpperBound(0)
                Select Case recsin(i + 1).tag
                    Case gedtags.TCONC
                        i = i + 1
                        notetemp(j).data &= recsin(i).data
                    Case gedtags.TCOMA, gedtags.TCONT
                        ' SDLuxe files cannot contain CONTs: their text joins the note.
                        i = i + 1
                        notetemp(j).data &= " " & recsin(i).data
                    Case Else
                        GoTo ontsn
                End Select
            End While
ontsn:
            ' A level 2 note is written at the current output slot and its notetemp slot is
            ' removed again, so notetemp keeps only level 1 notes; a level 1 note stays and j
            ' moves past it.
            If notetemp(j).level = 2 Then
                recsout(jrecsout) = notetemp(j)
                jrecsout += 1
                ReDim Preserve notetemp(j - 1)
            Else
                j += 1
            End If

        Else
            ' Reached only for a path without a space: the line goes to recnochange and the
            ' following CONC and COMA lines are appended to notetemp(j), while a CONT or any other
            ' tag ends the loop.
            recnochange(i, j, recsin, recsout)
            While i < recsin.GetUpperBound(0)
                Select Case recsin(i + 1).tag
                    Case gedtags.TCONC
                        i = i + 1
                        notetemp(j).data &= recsin(i).data
                    Case gedtags.TCOMA
                        i = i + 1
                        notetemp(j).data &= " " & recsin(i).data
                    Case gedtags.TCONT
                        GoTo ontsn_einde 'SDLuxe files cannot contain CONTs, skip now
                    Case Else
                        GoTo ontsn_einde
                End Select
            End While
        End If
ontsn_einde:
        Return
    End Sub
    ''' <summary>
    ''' Collects a SOUR line and every deeper line after it into one record and adds it at the top
    ''' of notetemp, so the text is written with the notes after the main pass; nothing is written
    ''' to recsout, and i ends on the last line consumed.
    ''' </summary>
    Private Sub proc_sour(ByRef totlev As String, ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        Dim ntnum As Integer
        Dim lev As Integer
        Dim startnotelevel As String
        Dim isnote As Boolean
        Dim ntcntstart As Integer
        ' Because both flags start True, NOTE and TEXT data are appended directly, with no space
        ' and no label.
        isnote = True
        Dim istext As Boolean
        istext = True
        ' lev bounds the section: the walk stops before the first later line whose level is not
        ' deeper than this one.
        lev = recsin(i).level
        Dim notetemptmp As New gedcomrec
        While i <= recsin.GetUpperBound(0)
            ' Matching is on each line's bare tag, not its path, so a DATE nested under REPO gets
            ' the same label as one directly under SOUR.
            Select Case Mid(System.Enum.GetName(GetType(gedtags), recsin(i).tag), 2)
                Case "SOUR"
                    ' The header comes from the second word of the path, as in proc_note, with
                    ' gedouttext(144) put in front of each event label; header, level 1 and the
                    ' NOTE tag are set only when a SOUR line is met.
                    startnotelevel = Mid(totlev, InStr(totlev, " ") + 1)
                    ntcntstart = InStr(startnotelevel, " ")
                    If ntcntstart > 0 Then startnotelevel = Left(startnotelevel, ntcntstart - 1)
                    notetemptmp.level = 1
                    notetemptmp.tag = gedtags.TNOTE
                    Select Case startnotelevel
                        Case "CHIL"
                            ' For CHIL, the person index is the number after the last space of the
                            ' previous line's data: for data x 12, LastIndexOf gives 1 and Mid
                            ' from position 2 yields " 12", which Val reads as 12. Data without a
                            ' space makes Mid fail.
                            notetemptmp.data = varinlitteral(varinlitteral(upfirst(gedouttext(144) & " " & gedouttext(112)), unslash(gsets.dc(dsn).pers(CInt(Val(Mid(recsin(i - 1).data, recsin(i - 1).data.LastIndexOf(" ") + 1)))).name)), gsets.dc(dsn).pers(CInt(Val(Mid(recsin(i - 1).data, recsin(i - 1).data.LastIndexOf(" ") + 1)))).birtdate)
                        Case "DIV"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(107)) & ")"
                        Case "EVEN"
                            ' Under EVEN the record gets level 2 and no label, but unlike in
                            ' proc_note it still goes into notetemp and is written at the end with
                            ' the level 1 notes.
                            notetemptmp.level = 2
                            notetemptmp.data = " "
                        Case "MARB"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(60)) & "/" & upfirst(gedouttext(144) & " " & gedouttext(61)) & ")"
                        Case "MARL"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(60)) & "/" & upfirst(gedouttext(144) & " " & gedouttext(61)) & ")"
                        Case "HUSB"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(124)) & ")"
                        Case "NOTE"
                            notetemptmp.data = " "
                        Case "ADOP"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(113)) & ")"
                        Case "BIRT"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(98)) & ")"
                        Case "CHR", "BAPM"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(97)) & ")"
                        Case "BURI"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(101)) & ")"
                        Case "CREM"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(100)) & ")"
                        Case "DEAT"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(99)) & ")"
                        Case "SSHA"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(141)) & ")"
                        Case "SOUR"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(55)) & ")"
                        Case "NAME"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(102)) & ")"
                        Case "OBJE"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(142)) & ")"
                        Case "OCCU"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(143)) & ")"
                        Case "RESI"
                            notetemptmp.data = " (" & upfirst(gedouttext(144) & " " & gedouttext(87)) & ")"
                        Case Else
                            ' Any other word gets the gedouttext(72) label followed by a colon and
                            ' a space.
                            notetemptmp.data = upfirst(gedouttext(72) & ": ")
                    End Select
                    ' The SOUR line's own data follows the header after one more space.
                    notetemptmp.data &= " " & recsin(i).data
                Case "CONC"
                    ' CONC joins with no space and CONT with one, the same join rule as in
                    ' proc_note.
                    notetemptmp.data &= recsin(i).data
                Case "CONT"
                    notetemptmp.data &= " " & recsin(i).data
                Case "NOTE"
                    If Not isnote Then
                        notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(148), recsin(i).data))
                        isnote = True
                    Else
                        notetemptmp.data &= recsin(i).data
                    End If
                Case "TEXT"
                    If Not istext Then
                        notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(145), recsin(i).data))
                        istext = True
                    Else
                        notetemptmp.data &= recsin(i).data
                    End If
                Case "TITL"
                    ' Each remaining tag adds a space and its data filled into that tag's own
                    ' gedouttext label through varinlitteral; REFN data is added bare, and an
                    ' unlisted tag uses gedouttext(73).
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(81), recsin(i).data))
                Case "REFN"
                    notetemptmp.data &= " " & recsin(i).data
                Case "PLAC"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(77), recsin(i).data))
                Case "REPO"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(75), recsin(i).data))
                Case "NAME"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(74), recsin(i).data))
                Case "KIND"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(80), recsin(i).data))
                Case "CALN"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(79), recsin(i).data))
                Case "ITEM"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(146), recsin(i).data))
                Case "PAGE"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(147), recsin(i).data))
                Case "ROLE"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(31), recsin(i).data))
                Case "DATE"
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(76), recsin(i).data))
                Case Else
                    notetemptmp.data &= " " & upfirst(varinlitteral(gedouttext(73), recsin(i).data))
            End Select 'Level and tag
            ' After each line the cursor steps on, and if that passes the end or lands on a line
            ' no deeper than lev, it steps back so i rests on the last line used. Example: a SOUR
            ' at level 2, with PAGE and DATE at 3 and then a line at 2, ends with i on the DATE.
            i += 1
            If i > recsin.GetUpperBound(0) Then
                i -= 1
                Exit While
            End If
            If recsin(i).level <= lev Then
                i -= 1
                Exit While
            End If
        End While 'i

        ' The finished record goes one past the current top of notetemp.
        ntnum = notetemp.GetUpperBound(0)
        ntnum += 1
        ReDim Preserve notetemp(ntnum)
        notetemp(ntnum) = notetemptmp

    End Sub
    ''' <summary>
    ''' Removes the section's first line and every deeper line after it from recsin. Nothing is
    ''' written to recsout and j is not moved; i is left just before the line that follows the
    ''' section, so the main loop goes on with that line.
    ''' </summary>
    Private Sub proc_drop(ByRef totallevelcurrentlevel As String, ByRef i As Integer, ByVal byrefntcnt As Integer, ByRef recsin() As gedcomrec, ByVal byrefnotetemp() As gedcomrec)
        'This procedure drops all records in this section
        Dim huidlevel As Integer
        ' The first line's level bounds the section; each removal pulls the next line into
        ' position i, so the loop keeps testing and removing at the same index while lines are
        ' deeper.
        huidlevel = recsin(i).level
        removegedcomrec(recsin, i)
        While huidlevel < recsin(i).level
            ' When the deeper line at i is the last one in recsin, it is not removed; i is moved
            ' past it so the main loop's increment ends the walk.
            If recsin.GetUpperBound(0) = i Then
                i += 1
                Exit Sub
            End If
            removegedcomrec(recsin, i)
        End While
        ' Steps back one, so the main loop's increment lands on the line now at i, which is the
        ' first line after the section.
        i -= 1
    End Sub

    ''' <summary>
    ''' Writes the note line straight to recsout as a level 1 NOTE with the gedouttext(55) label in
    ''' parentheses. It does not look ahead, so CONC or CONT lines under the note reach the main
    ''' Select on their own and take its default branch.
    ''' </summary>
    Private Sub proc_indifamcnotepedi(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        recsout(j).data = " (" & upfirst(gedouttext(55)) & ") " & recsin(i).data
        j += 1
    End Sub

    Private Sub proc_indifamsnote(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        ' famspartnername gets the position of the note, the lookup index and the current indiid;
        ' an empty result leaves just a single space before the note text.
        Dim partnername As String = famspartnername(i, recsin, dsn, indiid)
        recsout(j).level = 1
        recsout(j).tag = gedtags.TNOTE
        ' With a name, the prefix is a space, the gedouttext(56) label filled with the name in
        ' parentheses, and another space.
        recsout(j).data = If(partnername = "", " ", " (" & varinlitteral(upfirst(gedouttext(56)), partnername) & ") ") & recsin(i).data
        ' SDLuxe files cannot contain CONTs: the note's continuation lines join it, as in proc_note.
        Do While i < recsin.GetUpperBound(0) AndAlso (recsin(i + 1).tag = gedtags.TCONT Or recsin(i + 1).tag = gedtags.TCONC)
            i += 1
            recsout(j).data &= If(recsin(i).tag = gedtags.TCONC, "", " ") & recsin(i).data
        Loop
        ' j moves past the one joined note, and i stays on the last continuation line consumed.
        j += 1
    End Sub

    ''' <summary>
    ''' Copies line i to slot j with one extra space before its data and advances j; i is not moved.
    ''' </summary>
    Sub recalign(ByRef i As Integer, ByRef j As Integer, ByRef recsin() As gedcomrec, ByRef recsout() As gedcomrec)
        recsout(j) = recsin(i)
        recsout(j).data = " " & recsin(i).data
        j = j + 1
    End Sub
End Module
