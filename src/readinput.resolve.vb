' Checks and repairs the cross-references of parsed GEDCOM family and reference blocks held in
' gsets.dc(dsn). famresolve walks a family's lines, trims each "@...@" pointer, records it in
' persreffedto or refreffedto, and passes HUSB, WIFE and CHIL lines to resolveperchb.
' resolveperchb creates a missing person and adds the person's FAMS or FAMC back link. refresolve
' handles the pointers of reference blocks, and both walks use resolverefs to drop lines whose
' target does not exist. resolvefamcs works from a person's FAMC or FAMS line toward the family,
' adding missing family lines or removing the person's line.
Imports System.Diagnostics.FileVersionInfo
Imports System.Windows.Forms
Imports System.Reflection.Assembly

Partial Public Class readinput

    Public Sub famresolve(ByVal dsn As Integer, ByRef famsno As Integer)
        'famsno is based on fams[0] being first fams-element

        Dim linenum, reclevel, refnum, l, i As Integer
        Dim testval, teststring As String
        Dim tag As Byte
        Dim husbok, wifeok As Boolean
        Dim numofchil As Integer
        Dim childid As String
        Dim numoflinesoffam As Integer

        With gsets.dc(dsn)
            ' Or evaluates both tests; a trailing "#" on the id makes the block skipped just like
            ' an empty one.
            If .fams(famsno).numrecords = 0 Or Microsoft.VisualBasic.Right(.fams(famsno).id, 1) = "#" Then 'ensure empty files to be ignored
                Exit Sub
            End If

            ' Paired with restore_dub_at_sign after the loop; the two enclose every edit made to
            ' the lines.
            change_dub_at_sign(.fams(famsno).recs, .fams(famsno).numrecords)

            If InStr(.fams(famsno).id, " ") > 0 Then
                .fams(famsno).id = Left(.fams(famsno).id, InStr(.fams(famsno).id, " ") - 1)
            End If

            .fams(famsno).recs(1).data = .fams(famsno).id
            ' The For bound is fixed at entry, but removegedcomrec can shorten the block, so the
            ' next check stops the walk once linenum passes the current count.
            For linenum = 2 To .fams(famsno).numrecords
                If linenum > .fams(famsno).numrecords Then Exit For
                ' Cuts a value that starts with "@" just after its last "@", e.g. "@I12@ x"
                ' becomes "@I12@".
                If Left(.fams(famsno).recs(linenum).data, 1) = "@" Then
                    .fams(famsno).recs(linenum).data = Left(.fams(famsno).recs(linenum).data, (.fams(famsno).recs(linenum).data.LastIndexOf("@") + 1))
                End If
                Select Case .fams(famsno).recs(linenum).tag
                    Case gedtags.TCHIL
                        ' Applied to every CHIL line even if it does not start with "@"; with no
                        ' "@" at all LastIndexOf gives -1 and the data becomes empty.
                        .fams(famsno).recs(linenum).data = Left(.fams(famsno).recs(linenum).data, (.fams(famsno).recs(linenum).data.LastIndexOf("@") + 1))
                        persreffedto.add(.fams(famsno).recs(linenum).data & " CHIL " & .fams(famsno).recs(1).data, (100 * famsno + linenum))

                        ' Makes sure the person exists and has a FAMC line for this family.
                        resolveperchb(dsn, famsno, .fams(famsno).recs(linenum))

                    Case gedtags.TWIFE
                        .fams(famsno).recs(linenum).data = Left(.fams(famsno).recs(linenum).data, (.fams(famsno).recs(linenum).data.LastIndexOf("@") + 1))
                        persreffedto.add(.fams(famsno).recs(linenum).data & " WIFE " & .fams(famsno).recs(1).data, (100 * famsno + linenum))

                        ' For WIFE and HUSB lines resolveperchb looks for a FAMS line instead of
                        ' FAMC.
                        resolveperchb(dsn, famsno, .fams(famsno).recs(linenum))

                    Case gedtags.THUSB
                        .fams(famsno).recs(linenum).data = Left(.fams(famsno).recs(linenum).data, (.fams(famsno).recs(linenum).data.LastIndexOf("@") + 1))
                        persreffedto.add(.fams(famsno).recs(linenum).data & " HUSB " & .fams(famsno).recs(1).data, (100 * famsno + linenum))
                        resolveperchb(dsn, famsno, .fams(famsno).recs(linenum))

                    Case Else
                        If InStr(.fams(famsno).recs(linenum).data, "@") > 0 Then 'is it a dub @-mistake need to check for closing @
                            If InStr(Mid(.fams(famsno).recs(linenum).data, InStr(.fams(famsno).recs(linenum).data, "@") + 1), "@") > 0 Then 'yes dub @-mistake resolve it
                                .fams(famsno).recs(linenum).data = Left(.fams(famsno).recs(linenum).data, (.fams(famsno).recs(linenum).data.LastIndexOf("@") + 1))
                                refreffedto.add(.fams(famsno).recs(linenum).data & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), .fams(famsno).recs(linenum).tag), 2), (100 * famsno + 1))

                                refnum = resolverefs(dsn, .fams(famsno).recs(linenum))
                                If refnum <= 0 Then 'non existing reference
                                    removegedcomrec(.fams(famsno).recs, linenum)
                                    ' Steps back so the line that moved up into this slot is
                                    ' checked on the next pass.
                                    linenum -= 1
                                End If

                            End If

                        End If
                End Select

            Next
            ' Undoes change_dub_at_sign over the block as it stands after any removals.
            restore_dub_at_sign(.fams(famsno).recs, .fams(famsno).numrecords)
        End With
    End Sub

    ''' <summary>
    ''' Resolves one reference block in the same way famresolve handles its other pointers, but
    ''' without cutting values. Nothing happens when the dataset has no reference blocks or this
    ''' block has no record array.
    ''' </summary>
    Public Sub refresolve(ByVal dsn As Integer, ByRef refsno As Integer)

        Dim linenum, refnum, i As Integer
        Dim tag As Byte
        Dim testval, teststring As String
        Dim multicorr As Boolean

        With gsets.dc(dsn)
            If .numrefblocks > 0 Then
                If .refs(refsno).recs IsNot Nothing AndAlso .refs(refsno).recs.GetUpperBound(0) >= 0 Then
                    change_dub_at_sign(.refs(refsno).recs, .refs(refsno).numrecords)

                    ' Rebuilds the block id from its first line as value, space, tag name without
                    ' its first letter, e.g. "@X1@" with tag TCHIL would give "@X1@ CHIL". This is
                    ' the same key form that resolverefs looks up.
                    .refs(refsno).id = .refs(refsno).recs(1).data & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), .refs(refsno).recs(1).tag), 2)
                    For linenum = 2 To .refs(refsno).numrecords
                        If linenum > .refs(refsno).numrecords Then Exit For

                        If InStr(.refs(refsno).recs(linenum).data, "@") > 0 Then 'is it a dub @-mistake need to check for closing @
                            If InStr(Mid(.refs(refsno).recs(linenum).data, InStr(.refs(refsno).recs(linenum).data, "@") + 1), "@") > 0 Then 'yes dub @-mistake resolve it

                                ' The location is 100 * refsno + 1, e.g. block 12 gives 1201.
                                refreffedto.add(.refs(refsno).recs(linenum).data & " " & Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), .refs(refsno).recs(linenum).tag), 2), (100 * refsno + 1))

                                refnum = resolverefs(dsn, .refs(refsno).recs(linenum))
                                If refnum <= 0 Then ' non existing reference
                                    removegedcomrec(.refs(refsno).recs, linenum)
                                    ' Steps back so the shifted-up line is not skipped.
                                    linenum -= 1
                                End If

                            End If

                        End If
                    Next

                    restore_dub_at_sign(.refs(refsno).recs, .refs(refsno).numrecords)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Looks up a pointer line among the reference blocks by the key "data TAG", where TAG is the
    ''' enum name without its first letter. It returns what decoderefsnum gives, and callers treat
    ''' zero or less as a missing target.
    ''' </summary>
    Public Function resolverefs(ByVal dsn As Integer, ByRef line As commonconstandstrucs.gedcomrec) As Integer
        Dim iref As Integer
        Dim teststring As String
        Dim tag As String
        tag = Mid(System.Enum.GetName(GetType(commonconstandstrucs.gedtags), line.tag), 2)

        With gsets.dc(dsn)
            teststring = line.data & " "
            teststring += tag
            iref = .decoderefsnum(teststring, False)
        End With

        Return iref
    End Function

    ''' <summary>
    ''' Checks one FAMC or FAMS line of person persnum against the family it points to and repairs
    ''' either side. It may remove that line from the person and return early.
    ''' </summary>
    Public Sub resolvefamcs(ByVal dsn As Integer, ByRef persnum As Integer, ByRef line As commonconstandstrucs.gedcomrec)
        Dim linenum, numofrec, famnum As Integer
        Dim foundhusbinfams, foundwifeinfams, inchi As Boolean
        Dim teststring As String
        Dim newfamsno, linetomove, numrec, linenum2 As Integer
        Dim newrec As commonconstandstrucs.gedcomrec
        Dim numofchil, husbnum, wifenum As Integer

        With gsets.dc(dsn)
            famnum = .decodefamsnum(line.data, False)
            If famnum < 1 Then ' reference in "leading"-field references to non-existing fam
                ' -1 means no choice yet, so getparameter is asked for one. A value of 2 creates a
                ' placeholder family; any other value drops the line from the person.
                If newfams = -1 Then 'ask
                    getparameter("newfams", newfams, newfams_question, newfams_options, 1, "*##*", "*##*")
                End If

                If newfams = 2 Then
                    famnum = famextra(dsn, "Unresolved reference in input", line.data)
                    logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_recmissingreepaired", Nothing) & " 0 " & line.data & " FAM", fnumlog, Nothing, True, False)
                Else ' just remove it from pers
                    ' Finds the person's line by comparing printed forms; linetomove holds the
                    ' first match.
                    For linenum = 1 To .pers(persnum).recs.GetUpperBound(0)
                        If .pers(persnum).recs(linenum).toprintline = line.toprintline Then
                            linetomove = linenum
                            Exit For
                        End If
                    Next
                    removegedcomrec(.pers(persnum).recs, linetomove)
                    Exit Sub
                End If
            End If
            foundhusbinfams = False 'haven't found correct recs
            foundwifeinfams = False
            inchi = False
            ' Decoded again; on any path that gets here the family was either found before or made
            ' by famextra.
            famnum = .decodefamsnum(line.data, False)
            ' Scans the family for lines whose value is this person's id and notes whether they
            ' carry HUSB, WIFE or CHIL.
            For linenum = 1 To .fams(famnum).numrecords ' check records of fam
                If .fams(famnum).recs(linenum).data = .pers(persnum).id Then  'found id of parent or offspring
                    If .fams(famnum).recs(linenum).tag = gedtags.THUSB Then 'husband record
                        foundhusbinfams = True 'found husband rec
                    End If
                    If .fams(famnum).recs(linenum).tag = gedtags.TWIFE Then
                        foundwifeinfams = True 'found wife rec
                    End If
                    If .fams(famnum).recs(linenum).tag = gedtags.TCHIL Then ' inconsistency noted  ' see below
                        inchi = True
                    End If
                End If
            Next 'records of fam
            Select Case line.tag
                Case gedtags.TFAMC
                    ' A FAMC with no matching CHIL line gets a CHIL line added through chilextra,
                    ' and the repair is logged.
                    If inchi = False Then
                        'restore rec
                        chilextra(dsn, "Missing back reference.", famnum, persnum, True, True, True)
                        logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_recmissingrepaired", Nothing) & "'1 CHIL " & gsets.dc(dsn).pers(persnum).id & "' " & taalfile.getvalue("_forrelation", Nothing) & gsets.dc(dsn).fams(famnum).id, 0, "consist", True, False)
                        numofchil = gsets.dc(dsn).fams(famnum).chilcnt
                    End If 'family decode

                Case gedtags.TFAMS
                    ' Only "M" and "F" are handled; any other sex leaves a FAMS line as it is.
                    Select Case gsets.dc(dsn).pers(persnum).sex
                        Case "M" 'husbands allright
                            ' For a man the expected family line is HUSB. If he appears neither as
                            ' HUSB nor as WIFE, HUSBextra decides. On False his FAMS line is
                            ' removed from his own records and the sub ends.
                            If foundhusbinfams = False Then 'couldnt have expected HUSB-record
                                If foundwifeinfams = False Then
                                    If HUSBextra(dsn, taalfile.getvalue("_unresolved", Nothing), famnum, persnum.ToString, True, True, True) Then ' either repaired or marked ok
                                        logsconsolelog(gsets.dc(dsn).fsname & ": " & taalfile.getvalue("_recmissingrepaired", Nothing) & "'1 HUSB " & gsets.dc(dsn).pers(persnum).id & "' " & taalfile.getvalue("_unresolved", Nothing) & gsets.dc(dsn).fams(famnum).id, 0, "consist", True, False)
                                    Else 'removed
                                        For linenum = 1 To .pers(persnum).recs.GetUpperBound(0)
                                            If .pers(persnum).recs(linenum).toprintline = line.toprintline Then
                                                linetomove = linenum
                                                Exit For
                                            End If
                                        Next
                                        removegedcomrec(.pers(persnum).recs, linetomove)
                                        Exit Sub
                                    End If

                                Else 'read HUSB_rec
                                    ' Reached when the man is listed as WIFE. If the family also
                                    ' has a husband id that decodes, maybegay runs once for the
                                    ' family, because the flag is then set to 1. With no husband
                                    ' id, only a wrong-role message is logged.
                                    If .fams(famnum).husbid <> "" Then
                                        husbnum = .decodepersnum(.fams(famnum).husbid, False)
                                        If husbnum > 0 And .fams(famnum).maybegay = 0 Then
                                            maybegay(dsn, famnum, persnum, husbnum)
                                            .fams(famnum).maybegay = 1
                                        End If
                                    Else
                                        logsconsolelog(.fsname & " " & _
                                        varinlitteral(varinlitteral(taalfile.getvalue("_malewrongrole", Nothing), .pers(persnum).id), .fams(famnum).id), 0, "consist", True, False)

                                    End If 'husbid = blank
                                End If
                            End If 'foundhusbinfams
                        Case "F"
                            'wifes may be stepsisters in "leading" family
                            If foundwifeinfams = False Then 'should've had WIFE-record
                                If foundhusbinfams = False Then
                                    If WIFEextra(dsn, taalfile.getvalue("_unresolved", Nothing), famnum, persnum.ToString, True, True, True) Then ' either repaired or marked ok
                                        logsconsolelog(gsets.dc(dsn).fsname & ": " & taalfile.getvalue("_recmissingrepaired", Nothing) & "'1 WIFE " & gsets.dc(dsn).pers(persnum).id & "' " & taalfile.getvalue("_unresolved", Nothing) & gsets.dc(dsn).fams(famnum).id, 0, "consist", True, False)
                                    Else 'removed
                                        For linenum = 1 To .pers(persnum).recs.GetUpperBound(0)
                                            If .pers(persnum).recs(linenum).toprintline = line.toprintline Then
                                                linetomove = linenum
                                                Exit For
                                            End If
                                        Next
                                        removegedcomrec(.pers(persnum).recs, linetomove)
                                        Exit Sub
                                    End If

                                Else
                                    If .fams(famnum).wifeid <> "" Then
                                        wifenum = .decodepersnum(.fams(famnum).wifeid, False)
                                        If wifenum > 0 And .fams(famnum).maybegay = 0 Then
                                            maybegay(dsn, famnum, persnum, wifenum)
                                            .fams(famnum).maybegay = 1
                                        End If
                                    Else
                                        logsconsolelog(.fsname & " " & _
                                            varinlitteral(varinlitteral(taalfile.getvalue("_wifewrongrole", Nothing), .pers(persnum).id), .fams(famnum).id), 0, "consist", True, False)
                                    End If 'wifeid <> ""
                                End If
                            End If
                    End Select
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Checks that the person named by a HUSB, WIFE or CHIL line of family famsnum exists and links
    ''' back to that family. A missing person is created, and a missing back link is added to the
    ''' person.
    ''' </summary>
    Public Sub resolveperchb(ByVal dsn As Integer, ByRef famsnum As Integer, ByRef line As commonconstandstrucs.gedcomrec)

        Dim personnum, famsecnum, persnum, famsecnum2, famstati, famsecstati, persstati As Integer
        Dim foundright, issamelines As Boolean
        Dim testfam, teststring, fnum, txtstring(), fieldtext As String
        Dim reclevel As Integer
        Dim pers2, pers3 As commonconstandstrucs.gedcomrec
        Dim i, j, persnum2 As Integer


        With gsets.dc(dsn)

            line.data = Left(line.data, (line.data.LastIndexOf("@") + 1)) 'reinstating
            Try
                personnum = .decodepersnum(line.data, False)
                ' A negative index is turned into an exception so it takes the same repair path as
                ' a decode that throws.
                If personnum < 0 Then Throw New Exception

            Catch
                ' Creates the person with sex "U", clears persids to a single element, logs the
                ' repair and then decodes the pointer again.
                indiextra(dsn, taalfile.getvalue("_unresoved", Nothing), line.data, "U", "", False)
                ReDim .persids(0)
                logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_unresolvedrepaired", Nothing) & " 0 " & line.data & " INDI", 0, "consist", True, False)

                personnum = .decodepersnum(line.data, False)
            End Try

            Select Case line.tag
                Case gedtags.TCHIL
                    issamelines = False

                    'check consistency of pers-- family with CHIL-record
                    For j = 1 To .pers(personnum).numrecords
                        ' The back link is matched against the family's current id, while the
                        ' added line is built from origid.
                        If .pers(personnum).recs(j).tag = gedtags.TFAMC And .pers(personnum).recs(j).data = .fams(famsnum).id Then
                            issamelines = True
                            Exit For
                        End If
                    Next
                    If issamelines = False Then
                        ' Builds the text of a level-1 FAMC line and parses it with fillrec into a
                        ' record that is appended to the person.
                        fieldtext = "1 FAMC " & .fams(famsnum).origid
                        fillrec(fieldtext, pers2)
                        .pers(personnum).recsadd(pers2, 0)

                        logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_unresolvedrepaired", Nothing) & ": '1 FAMC " & gsets.dc(dsn).fams(famsnum).id & "' " & taalfile.getvalue("_forpersid", Nothing) & .pers(personnum).id, 0, "consist", True, False)
                    End If


                Case gedtags.THUSB, gedtags.TWIFE
                    issamelines = False
                    'check consistency of pers-- family with HUSB/WIFE-record
                    For j = 1 To .pers(personnum).numrecords
                        ' Same test as for CHIL, but a spouse needs a FAMS line naming this
                        ' family.
                        If .pers(personnum).recs(j).tag = gedtags.TFAMS And .pers(personnum).recs(j).data = .fams(famsnum).id Then
                            issamelines = True
                            Exit For
                        End If
                    Next
                    If issamelines = False Then
                        ' Builds a FAMS line from origid and adds it the same way; the log message
                        ' shows the new line's printed form.
                        fieldtext = "1 FAMS " & .fams(famsnum).origid
                        fillrec(fieldtext, pers3)
                        .pers(personnum).recsadd(pers3, 0)
                        logsconsolelog(gsets.dc(dsn).fsname & taalfile.getvalue("_unresolvedrepaired", Nothing) & " '" & pers3.toprintline.Trim & _
                         "' " & taalfile.getvalue("_forpersid", Nothing) & .pers(personnum).id, 0, "consist", True, False)
                    End If

            End Select 'personrecline
        End With 'dc(dsn)

    End Sub

    Public Sub consistcheck(ByVal dsn As Integer, ByRef filenum As Integer, ByVal check As Boolean, ByVal useshort As Boolean, ByRef changed As Boolean)
    End Sub

End Class
