' Shows a shared multiple-choice form with a problem text and numbered options, then logs the
' question with the reply and returns the value left in conv_procopt. A second routine decides
' whether two record arrays conflict. It collects place, date, type, name, nickname and sex values
' found under selected level-1 tags of each array. It then compares each pair that is filled on
' both sides and stops at the first mismatch. Differing names, places and types pass only when
' checkrule finds a matching row marked "ja" for [gebruik bij merge] in dups2's handmatige_keuzes
' table, and dates must satisfy rangesoverlap.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module subs_misc
	''' <summary>
	''' Shows the shared multopt form as a dialog with text as its problem. When optionsset is False
	''' it first rebuilds the list from options. Element 0 of options is never used: options(1)
	''' becomes list entry 1, after the fixed "=== NONE ===" entry at position 0. The result is
	''' whatever conv_procopt holds once dodialog returns, and optionsset and options are only read.
	''' </summary>
	Function getmultoptvalue(ByRef optionsset As Boolean, ByRef text As String, ByRef options() As String) As Object
		Dim dh2 As String
        Dim i, i2, i3 As Integer
        ' Translates the form only once: the languageactivated flag is set just before
        ' activatelanguage is called. Nothing happens while pastinit is not True, so a call during
        ' startup leaves the form untranslated and tries again on the next call.
        If Module1.multopt.languageactivated = False And pastinit = True Then
            Module1.multopt.languageactivated = True
            activatelanguage(multopt, taalnaam)
        End If
        Module1.multopt.Problem.Text = text
        multopt.Problem.Visible = True

        ' Looks for the control whose caption is the placeholder "Applid". If none matches, the
        ' loop ends with i equal to Controls.Count, and the later i <= Count - 1 guards then skip
        ' the relabelling.
        For i = 0 To multopt.Controls.Count - 1
            If multopt.Controls(i).Text = "Applid" Then
                Exit For
            End If
        Next
        ' With optionsset True the list keeps its earlier items, so the caller must already have
        ' filled it to match options. The log text below is built from options in both cases.
        If optionsset = False Then
            Module1.multopt.ListBox1.Items.Clear()
            Module1.multopt.ListBox1.Items.Add("=== NONE ===")
            For i3 = 1 To options.GetUpperBound(0)
                Module1.multopt.ListBox1.Items.Add(options(i3))
            Next
        End If
        ' The translated "_Conflictopt" caption replaces the placeholder only while the dialog is
        ' open. It is set back to "Applid" afterwards so the next call can find the same control
        ' again.
        If i <= multopt.Controls.Count - 1 Then
            If multopt.Controls(i).Text = "Applid" Then
                multopt.Controls(i).Text = taalfile.getvalue("_Conflictopt", Nothing)
            End If
        End If
        ' Builds the log entry alongside the list, numbering each option the same as its list
        ' position. Example: options with upper bound 2 holding "a" and "b" gives text<br>=== NONE
        ' ===<br>1: a<br>2: b. After the dialog, "<br>Reply: " and the reply are appended.
        dh2 = text
        ' The yellow background lasts only for this dialog; the saved colour bc is put back right
        ' after dodialog returns.
        Dim bc As System.Drawing.Color = Module1.multopt.BackColor
        Module1.multopt.BackColor = Color.Yellow
        dh2 = dh2 & "<br>" & "=== NONE ==="
        For i2 = 1 To options.GetUpperBound(0)
            dh2 = dh2 & "<br>" & i2.ToString & ": " & options(i2)
        Next
        Module1.multopt.ShowInTaskbar = True
        ' conv_procopt is read only after this call, so whatever handles the dialog has to set it
        ' before dodialog returns, or the previous value is logged and returned.
        dodialog(Module1.multopt)
        Module1.multopt.BackColor = bc
        If i <= multopt.Controls.Count - 1 Then
            multopt.Controls(i).Text = "Applid"
        End If
        logsconsolelog(dh2 & "<br>" & "Reply: " & conv_procopt.ToString, 0, Nothing, False, False)
        Return conv_procopt
	End Function


    ''' <summary>
    ''' Returns "goed" when the two record arrays show no conflict, and "fout" or "Fout" at the
    ''' first conflict found. Element 0 of each array is never read, and an array with fewer than
    ''' two elements makes the result "goed" at once. numa and numb index the person list of
    ''' Gsets.Dc(commondsn) and are used only for the name, nickname and sex values.
    ''' </summary>
    Function limitedcontent(ByVal div1() As gedcomrec, ByVal div2() As gedcomrec, ByVal numa As Integer, ByVal numb As Integer) As String
        If div1.Length < 2 Or div2.Length < 2 Then Return "goed"
        Dim partdate1, partdate2 As String
        Dim notinrange1, inaccurate1, notinrange2, inaccurate2 As String
        Dim numberofplaces1, numberofplaces2 As Integer
        Dim residenceplace1, residenceplace2 As String
        Dim residencetype1, residencetype2 As String
        Dim residencedate1, residencedate2 As String
        Dim birthplace1, birthplace2 As String
        Dim birthdate1, birthdate2 As String
        Dim birthtype1, birthtype2 As String
        Dim deathplace1, deathplace2 As String
        Dim deathdate1, deathdate2 As String
        Dim deathtype1, deathtype2 As String
        Dim cremationplace1, cremationplace2 As String
        Dim cremationtype1, cremationtype2 As String
        Dim cremationdate1, cremationdate2 As String
        Dim burialplace1, burialplace2 As String
        Dim burialtype1, burialtype2 As String
        Dim burialdate1, burialdate2 As String
        Dim baptismplace1, baptismtype1, baptismplace2, baptismtype2 As String
        Dim baptismdate1, baptismdate2 As String
        Dim partext1, partext2 As String
        Dim marriagedate1, marriageplace1, marriagetype1 As String
        Dim marriagetype2, marriagedate2, marriageplace2 As String
        Dim i, i2 As Integer
        Dim j, j2, j3 As Integer
        Dim tfmarr1, tfmarr2, artyear, numberofsourc1 As Integer
        Dim numberofsourc2, noofnotes1, noofnotes2, lasti As Integer
        Dim rec1 As gedcomrec
        Dim t2 As String
        ' Every collected value starts empty. The checks at the end compare a field only when both
        ' sides are non-empty, so a field missing on either side can never cause a rejection.
        marriagetype1 = ""
        marriagedate1 = ""
        cremationtype1 = ""
        cremationdate1 = ""
        burialtype1 = ""
        burialdate1 = ""
        baptismtype1 = ""
        baptismdate1 = ""
        deathtype1 = ""
        deathdate1 = ""
        birthtype1 = ""
        birthdate1 = ""
        deathplace1 = ""
        deathdate1 = ""
        baptismplace1 = ""
        baptismdate1 = ""
        birthplace1 = ""
        birthdate1 = ""
        residencedate1 = ""
        residencetype1 = ""
        residenceplace1 = ""
        partdate1 = ""
        partext1 = ""
        notinrange1 = ""
        inaccurate1 = ""
        cremationplace1 = ""
        burialplace1 = ""
        marriageplace1 = ""
        marriagetype2 = ""
        marriagedate2 = ""
        cremationtype2 = ""
        cremationdate2 = ""
        burialtype2 = ""
        burialdate2 = ""
        baptismtype2 = ""
        baptismdate2 = ""
        deathtype2 = ""
        deathdate2 = ""
        birthtype2 = ""
        birthdate2 = ""
        deathplace2 = ""
        deathdate2 = ""
        baptismplace2 = ""
        baptismdate2 = ""
        birthplace2 = ""
        birthdate2 = ""
        residencedate2 = ""
        residencetype2 = ""
        residenceplace2 = ""
        partdate2 = ""
        partext2 = ""
        notinrange2 = ""
        inaccurate2 = ""
        cremationplace2 = ""
        burialplace2 = ""
        marriageplace2 = ""
        noofnotes1 = 0
        noofnotes2 = 0
        numberofsourc1 = 0
        numberofsourc2 = 0
        artyear = 0
        Dim sex1, sex2 As String
        sex1 = ""
        sex2 = ""

        Dim rng1, rng2 As Boolean
        rng1 = False
        rng2 = False
        tfmarr1 = 0
        tfmarr2 = 0
        lasti = 0
        numberofplaces1 = 0
        Dim name1, Nick1, name2, Nick2 As String
        name1 = ""
        Nick1 = ""
        name2 = ""
        Nick2 = ""

        Dim tax As gedcomrec
        If div1.Length = 0 Or div2.Length = 0 Then
            Return "goed"
        End If
        ' Walks the level-1 records of div1. Each recognised tag starts an inner scan of the
        ' records after it, and that scan ends at the next level-1 record or, in some branches, at
        ' any level below 2. A later matching subrecord overwrites an earlier one, and a repeated
        ' level-1 tag overwrites the values from its first occurrence, so the last value seen
        ' wins.
        For i = 1 To div1.GetUpperBound(0)
            tax = div1(i)
            If tax.level = 1 Then
                Select Case tax.tag
                    Case 144
                        ' This branch takes tag 180, 125 and 213 subrecords at any nesting depth,
                        ' not only direct level-2 children. It stops only at a level-1 record, so
                        ' a level-0 record does not end the scan.
                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level = 1) Then Exit For
                            Select Case div1(i2).tag
                                Case 180
                                    marriageplace1 = div1(i2).data
                                Case 125
                                    marriagedate1 = div1(i2).data
                                Case 213
                                    marriagetype1 = div1(i2).data
                            End Select
                        Next
                    Case 164
                        ' This scan and the next two end at any level below 2, including level 0.
                        ' Within that range they accept subrecords at every deeper level.
                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level < 2) Then Exit For
                            Select Case div1(i2).tag
                                Case 180
                                    cremationplace1 = div1(i2).data
                                Case 125
                                    cremationdate1 = div1(i2).data
                                Case 213
                                    cremationtype1 = div1(i2).data
                            End Select
                        Next
                    Case 174
                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level < 2) Then Exit For
                            Select Case div1(i2).tag
                                Case 180
                                    burialplace1 = div1(i2).data
                                Case 125
                                    burialdate1 = div1(i2).data
                                Case 213
                                    burialtype1 = div1(i2).data
                            End Select
                        Next
                    Case 129
                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level < 2) Then Exit For
                            Select Case div1(i2).tag
                                Case 180
                                    baptismplace1 = div1(i2).data
                                Case 125
                                    baptismdate1 = div1(i2).data
                                Case 213
                                    baptismtype1 = div1(i2).data
                            End Select
                        Next
                    ' This branch and the following ones read only direct level-2 children, so
                    ' matching subrecords nested deeper are ignored. They take places (tag 180)
                    ' and dates (tag 125) but no type.
                    Case 104, 121
                        numberofplaces1 = numberofplaces1 + 1
                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level = 1) Then Exit For
                            If div1(i2).level = 2 Then
                                Select Case div1(i2).tag
                                    Case 180
                                        partext1 = div1(i2).data
                                    Case 125
                                        partdate1 = div1(i2).data
                                End Select
                            End If
                        Next

                    Case 110, 101
                        tfmarr1 = tfmarr1 + 1

                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level = 1) Then Exit For
                            If div1(i2).level = 2 Then
                                Select Case div1(i2).tag
                                    Case 180
                                        residenceplace1 = div1(i2).data
                                    Case 125
                                        residencedate1 = div1(i2).data
                                End Select
                            End If
                        Next
                    Case 103
                        artyear = artyear + 1

                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If (div1(i2).level = 1) Then Exit For
                            If div1(i2).level = 2 Then
                                Select Case div1(i2).tag
                                    Case 180
                                        birthplace1 = div1(i2).data
                                    Case 125
                                        birthdate1 = div1(i2).data
                                End Select
                            End If
                        Next
                    Case 126
                        noofnotes1 = noofnotes1 + 1

                        For i2 = i + 1 To div1.GetUpperBound(0)
                            If div1(i2).level = 1 Then Exit For
                            If div1(i2).level = 2 Then
                                Select Case div1(i2).tag
                                    Case 180
                                        deathplace1 = div1(i2).data
                                    Case 125
                                        deathdate1 = div1(i2).data
                                End Select
                            End If
                        Next
                    ' The record's own data is not used here. The presence of this tag makes the
                    ' value come from person entry numa in Gsets.Dc(commondsn).
                    Case 166

                        name1 = Gsets.Dc(commondsn).pers(numa).name
                    Case 167
                        Nick1 = Gsets.Dc(commondsn).pers(numa).Nick
                    Case 198
                        sex1 = Gsets.Dc(commondsn).pers(numa).sex
                End Select
            End If
        Next
        ' Repeats the same collection for div2, filling the variables ending in 2 and reading
        ' name, nickname and sex from person entry numb.
        For i = 1 To div2.GetUpperBound(0)
            tax = div2(i)
            If tax.level = 1 Then
                Select Case tax.tag
                    Case 144
                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level = 1) Then Exit For
                            Select Case div2(i2).tag
                                Case 180
                                    marriageplace2 = div2(i2).data
                                Case 125
                                    marriagedate2 = div2(i2).data
                                Case 213
                                    marriagetype2 = div2(i2).data
                            End Select
                        Next
                    Case 164
                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level < 2) Then Exit For
                            Select Case div2(i2).tag
                                Case 180
                                    cremationplace2 = div2(i2).data
                                Case 125
                                    cremationdate2 = div2(i2).data
                                Case 213
                                    cremationtype2 = div2(i2).data
                            End Select
                        Next
                    Case 174
                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level < 2) Then Exit For
                            Select Case div2(i2).tag
                                Case 180
                                    burialplace2 = div2(i2).data
                                Case 125
                                    burialdate2 = div2(i2).data
                                Case 213
                                    burialtype2 = div2(i2).data
                            End Select
                        Next
                    Case 129
                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level < 2) Then Exit For
                            Select Case div2(i2).tag
                                Case 180
                                    baptismplace2 = div2(i2).data
                                Case 125
                                    baptismdate2 = div2(i2).data
                                Case 213
                                    baptismtype2 = div2(i2).data
                            End Select
                        Next
                    Case 104, 121
                        numberofplaces1 = numberofplaces1 + 1
                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level = 1) Then Exit For
                            If div2(i2).level = 2 Then
                                Select Case div2(i2).tag
                                    Case 180
                                        partext2 = div2(i2).data
                                    Case 125
                                        partdate2 = div2(i2).data
                                End Select
                            End If
                        Next

                    Case 110, 101
                        tfmarr1 = tfmarr1 + 1

                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level = 1) Then Exit For
                            If div2(i2).level = 2 Then
                                Select Case div2(i2).tag
                                    Case 180
                                        residenceplace2 = div2(i2).data
                                    Case 125
                                        residencedate2 = div2(i2).data
                                End Select
                            End If
                        Next
                    Case 103
                        artyear = artyear + 1

                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level = 1) Then Exit For
                            If div2(i2).level = 2 Then
                                Select Case div2(i2).tag
                                    Case 180
                                        birthplace2 = div2(i2).data
                                    Case 125
                                        birthdate2 = div2(i2).data
                                End Select
                            End If
                        Next
                    Case 126
                        noofnotes1 = noofnotes1 + 1

                        For i2 = i + 1 To div2.GetUpperBound(0)
                            If (div2(i2).level = 1) Then Exit For
                            If div2(i2).level = 2 Then
                                Select Case div2(i2).tag
                                    Case 180
                                        deathplace2 = div2(i2).data
                                    Case 125
                                        deathdate2 = div2(i2).data
                                End Select
                            End If
                        Next
                    Case 166
                        name2 = Gsets.Dc(commondsn).pers(numb).name
                    Case 167
                        Nick2 = Gsets.Dc(commondsn).pers(numb).Nick
                    Case 198
                        sex2 = Gsets.Dc(commondsn).pers(numb).sex
                End Select
            End If
        Next
        ' Checks run in a fixed order and the first failure returns. Nicknames must match exactly,
        ' with no table lookup.
        If Not Nick1 = "" And Not Nick2 = "" Then
            If Not Nick2 = Nick1 Then Return "fout"
        End If
        ' Names that differ pass only if checkrule finds a NAME row for the pair. Identical names
        ' skip the lookup.
        If Not name1 = "" And Not name2 = "" Then
            If Not name2 = name1 Then
                If Not checkrule("NAME", name1, name2) Then Return "fout"

            End If
        End If

        ' Sexes conflict only when they differ and neither side is "U". For example, "M" against
        ' "U" passes, while "M" against "F" returns "fout".
        If Not sex1 = "" And Not sex2 = "" Then
            If sex1 <> sex2 And Not (sex1 = "U" Or sex2 = "U") Then Return "fout"
        End If
        ' Places and types are not compared directly: even identical values pass only if checkrule
        ' finds a row for that pair. These failures return "Fout" with a capital F, while the
        ' other checks return "fout", so "goed" is the only fixed spelling a caller can test for.
        If Not baptismplace1 = "" And Not baptismplace2 = "" Then
            If Not checkrule("PLAC", baptismplace1, baptismplace2) Then Return "Fout"
        End If
        If Not residenceplace1 = "" And Not residenceplace2 = "" Then
            If Not checkrule("PLAC", residenceplace1, residenceplace2) Then Return "Fout"
        End If
        If Not marriageplace1 = "" And Not marriageplace2 = "" Then
            If Not checkrule("PLAC", marriageplace1, marriageplace2) Then Return "Fout"
        End If
        If Not cremationplace1 = "" And Not cremationplace2 = "" Then
            If Not checkrule("PLAC", cremationplace1, cremationplace2) Then Return "Fout"
        End If
        If Not birthplace1 = "" And Not birthplace2 = "" Then
            If Not checkrule("PLAC", birthplace1, birthplace2) Then Return "Fout"
        End If
        If Not burialplace1 = "" And Not burialplace2 = "" Then
            If Not checkrule("PLAC", burialplace1, burialplace2) Then Return "Fout"
        End If
        If Not partext1 = "" And Not partext2 = "" Then
            If Not checkrule("PLAC", partext1, partext2) Then Return "Fout"
        End If
        If Not deathplace1 = "" And Not deathplace2 = "" Then
            If Not checkrule("PLAC", deathplace1, deathplace2) Then Return "Fout"
        End If
        If Not baptismtype1 = "" And Not baptismtype2 = "" Then
            If Not checkrule("TYPE", baptismtype1, baptismtype2) Then Return "Fout"
        End If
        If Not marriagetype1 = "" And Not marriagetype2 = "" Then
            If Not checkrule("TYPE", marriagetype1, marriagetype2) Then Return "Fout"
        End If
        If Not cremationtype1 = "" And Not cremationtype2 = "" Then
            If Not checkrule("TYPE", cremationtype1, cremationtype2) Then Return "Fout"
        End If
        If Not burialtype1 = "" And Not burialtype2 = "" Then
            If Not checkrule("TYPE", burialtype1, burialtype2) Then Return "Fout"
        End If

        ' Dates are compared through rangesoverlap rather than as text. t2 is handed to every call
        ' and not read afterwards.
        If Not marriagedate1 = "" And Not marriagedate2 = "" Then
            If Not rangesoverlap(marriagedate1, marriagedate2, t2) Then Return "fout"
        End If
        If Not deathdate1 = "" And Not deathdate2 = "" Then
            If Not rangesoverlap(deathdate1, deathdate2, t2) Then Return "fout"
        End If
        If Not birthdate1 = "" And Not birthdate2 = "" Then
            If Not rangesoverlap(birthdate1, birthdate2, t2) Then Return "fout"
        End If
        If Not residencedate1 = "" And Not residencedate2 = "" Then
            If Not rangesoverlap(residencedate1, residencedate2, t2) Then Return "fout"
        End If
        If Not baptismdate1 = "" And Not baptismdate2 = "" Then
            If Not rangesoverlap(baptismdate1, baptismdate2, t2) Then Return "fout"
        End If
        If Not cremationdate1 = "" And Not cremationdate2 = "" Then
            If Not rangesoverlap(cremationdate1, cremationdate2, t2) Then Return "fout"
        End If
        If Not burialdate1 = "" And Not burialdate2 = "" Then
            If Not rangesoverlap(burialdate1, burialdate2, t2) Then Return "fout"
        End If
        If Not partdate1 = "" And Not partdate2 = "" Then
            If Not rangesoverlap(partdate1, partdate2, t2) Then Return "fout"
        End If
        Return "goed"

    End Function
    ''' <summary>
    ''' Tells whether the handmatige_keuzes table in dups2.Dataset21 holds a row with this tag and
    ''' value pair and with [gebruik bij merge] equal to 'ja'. Any number of matching rows gives
    ''' True, and none gives False.
    ''' </summary>
    Function checkrule(ByVal tag As String, ByVal value11 As String, ByVal value22 As String) As Boolean
        Dim value1 As String = value11.Clone
        Dim value2 As String = value22.Clone
        ' Both values go through dubsinquote before being placed inside the single-quoted literals
        ' of the filter below. The ordering swap also works on these processed strings.
        dubsinquote(value1)
        dubsinquote(value2)
        Dim temp As String
        ' Puts the greater string in value1 so the lookup does not depend on argument order.
        ' checkrule(t, "A", "B") and checkrule(t, "B", "A") both query value1='B' and value2='A',
        ' so stored rows match only when kept in that order.
        If value1 < value2 Then
            temp = value2
            value2 = value1
            value1 = temp
        End If
        Dim ff(0) As DataRow
        Dim ex As String
        ' DataTable.Select filter expression. The square brackets are needed because the column
        ' name contains spaces.
        ex = "tag='" & tag & "' and value1='" & value1 & "' and  value2= '" & value2 & "' and [gebruik bij merge]='ja'"
        ff = dups2.Dataset21.handmatige_keuzes.Select(ex)
        If ff.Length > 0 Then
            Return True
        Else
            Return False
        End If

    End Function



End Module
