' Shows numbered-choice dialogs and removes repeated GEDCOM records. getdupl_optsnew and
' getparameter both fill a fresh radio-button form from a 1-based options array, mark the default,
' show it through dodialog, and log the question, the options and the chosen number through
' logsconsolelog; getparameter also reads and stores the answer in the ini file. activatelanguage
' and activategedcomlan load form captions and output texts from the language file.
' opschonenpersoon drops repeated FAMC links of a person, possibly asking to join two families,
' and then calls verwijderdubbelerecords. That routine runs ontdubbellevel for each level from 10
' down to 0 to merge or remove repeated sub-record trees.
Partial Module subs_misc
    ''' <summary>
    ''' Returns a choice number for a pair of records: numa and numb index gsets.dc(dsn).pers when
    ''' type2 is "pers", otherwise gsets.dc(dsn).fams. procopt_automatic_merge can return a fixed
    ''' number at once; otherwise the dialog is shown until the form leaves a positive optionset,
    ''' which is returned. options(0) is ignored, and options(1) and options(2) are always read, so
    ''' the array needs an upper bound of at least 2.
    ''' </summary>
    Public Function getdupl_optsnew(ByRef ques As String, ByRef options() As String, ByRef optionscollectionnaam As String, ByRef defans As Integer, ByRef div1() As gedcomrec, ByRef div2() As gedcomrec, ByRef type As String, ByVal fileout As Boolean, ByVal numa As Integer, ByVal numb As Integer, ByVal mustask As Boolean, ByVal type2 As String, ByVal dsn As Integer) As Integer
        Dim options0 As Integer, tabtext As String
        Dim preamble, preamble2, optionslijst As String
        Dim ans As Integer
        Dim ii As Integer
        Dim hulp As reportitems()
        Dim hulp1 As reportitems()
        Dim itemlijn As reportitems(), tabtekst2 As reportitems()
        Dim hh1 As Integer
        Dim kleur As Color
        Dim ws As String

        optionslijst = ques
        ' A new form on every call, so visibility and checks from an earlier question do not carry
        ' over; the reference is released before returning.
        dupl_opts = New screen_dispdiv
        ' Setting 4 answers 1 without showing or logging anything.
        If procopt_automatic_merge = 4 Then
            Return 1
        End If
        ' For settings 3 and -1, limitedcontent decides. If its result, lowercased, is not "fout",
        ' the call returns 11. If it is "fout", the call returns 100 unless mustask is True, in
        ' which case the dialog is still shown.
        If procopt_automatic_merge = 3 Or procopt_automatic_merge = -1 Then
            'geen dubbele personen in rapport?
            If limitedcontent(div1, div2, numa, numb).ToLower = "fout" Then
                If mustask = False Then
                    Return 100
                End If
            Else
                Return 11
            End If
        End If

        ' options0 is the highest option index; each button becomes visible once the array reaches
        ' its slot. Slots 5 and 6 use RadioButton7 and RadioButton8. Example: options(0..3) gives
        ' options0 = 3, so buttons 1 to 3 are shown and the rest keep their designer state.
        options0 = options.GetUpperBound(0)
        If options0 >= 1 Then
            dupl_opts.RadioButton1.Visible = True
        End If
        If options0 >= 2 Then
            dupl_opts.RadioButton2.Visible = True
        End If
        If options0 >= 3 Then
            dupl_opts.RadioButton3.Visible = True
        End If
        If options0 >= 4 Then
            dupl_opts.RadioButton4.Visible = True
        End If
        If options0 >= 5 Then
            dupl_opts.RadioButton7.Visible = True
        End If
        If options0 >= 6 Then
            dupl_opts.RadioButton8.Visible = True
        End If
        ' Clearing all six first leaves at most the defans button checked; a defans outside 1..6,
        ' or one naming an empty slot, leaves none checked.
        dupl_opts.RadioButton1.Checked = False
        dupl_opts.RadioButton2.Checked = False
        dupl_opts.RadioButton3.Checked = False
        dupl_opts.RadioButton4.Checked = False
        dupl_opts.RadioButton7.Checked = False
        dupl_opts.RadioButton8.Checked = False

        If dupl_opts.languageactivated = False Then
            dupl_opts.languageactivated = True
            Call activatelanguage(dupl_opts, taalnaam)
        End If
        ' The question is the form header; ques also starts the text that is logged at the end.
        dupl_opts.header.Text = ques
        ' The "&" makes the digit the button's keyboard mnemonic in Windows Forms.
        dupl_opts.RadioButton1.Text = "&1: " & options(1)
        If defans = 1 Then
            dupl_opts.RadioButton1.Checked = True
        Else
            dupl_opts.RadioButton1.Checked = False
        End If

        dupl_opts.RadioButton2.Text = "&2: " & options(2)
        If defans = 2 Then
            dupl_opts.RadioButton2.Checked = True
        Else
            dupl_opts.RadioButton2.Checked = False
        End If

        ' Slots 3 to 6 are also checked for content: an empty string hides and disables the button
        ' even though the block above made it visible. Example: with options(3) = "" and
        ' options(4) = "x", button 3 is hidden and button 4 reads "&4: x".
        If options.GetUpperBound(0) > 2 Then
            If options(3) <> "" Then
                dupl_opts.RadioButton3.Visible = True
                dupl_opts.RadioButton3.Enabled = True
                dupl_opts.RadioButton3.Text = "&3: " & options(3)
                If defans = 3 Then
                    dupl_opts.RadioButton3.Checked = True
                Else
                    dupl_opts.RadioButton3.Checked = False
                End If
            Else
                dupl_opts.RadioButton3.Visible = False
                dupl_opts.RadioButton3.Enabled = False
                dupl_opts.RadioButton3.Checked = False
            End If
        End If
        If options.GetUpperBound(0) > 3 Then
            If options(4) <> "" Then
                dupl_opts.RadioButton4.Visible = True
                dupl_opts.RadioButton4.Enabled = True
                dupl_opts.RadioButton4.Text = "&4: " & options(4)
                If defans = 4 Then
                    dupl_opts.RadioButton4.Checked = True
                Else
                    dupl_opts.RadioButton4.Checked = False
                End If
            Else
                dupl_opts.RadioButton4.Visible = False
                dupl_opts.RadioButton4.Enabled = False
                dupl_opts.RadioButton4.Checked = False
            End If
        End If
        ' Slot 5 is labelled "&5" but lives on RadioButton7; slot 6 uses RadioButton8.
        If options.GetUpperBound(0) > 4 Then
            If options(5) <> "" Then
                dupl_opts.RadioButton7.Visible = True
                dupl_opts.RadioButton7.Enabled = True
                dupl_opts.RadioButton7.Text = "&5: " & options(5)
                If defans = 5 Then
                    dupl_opts.RadioButton7.Checked = True
                Else
                    dupl_opts.RadioButton7.Checked = False
                End If
            Else
                dupl_opts.RadioButton7.Visible = False
                dupl_opts.RadioButton7.Enabled = False
                dupl_opts.RadioButton7.Checked = False
            End If
        End If
        If options.GetUpperBound(0) > 5 Then
            If options(6) <> "" Then
                dupl_opts.RadioButton8.Visible = True
                dupl_opts.RadioButton8.Enabled = True
                dupl_opts.RadioButton8.Text = "&6: " & options(6)
                If defans = 6 Then
                    dupl_opts.RadioButton8.Checked = True
                Else
                    dupl_opts.RadioButton8.Checked = False
                End If
            Else
                dupl_opts.RadioButton8.Visible = False
                dupl_opts.RadioButton8.Enabled = False
                dupl_opts.RadioButton8.Checked = False
            End If
        End If
        ' The language keys are chosen by type: "person", then "fams" or "famsp", and any other
        ' value uses the _Refs keys.
        If type = "person" Then
            preamble = taalfile.getvalue("_Persdesc", Nothing)
            preamble2 = taalfile.getvalue("_Persdiv", Nothing)
        ElseIf type = "fams" Or type = "famsp" Then
            preamble = taalfile.getvalue("_Famsdesc", Nothing)
            preamble2 = taalfile.getvalue("_Famsdiv", Nothing)
        Else
            preamble = taalfile.getvalue("_Refsdesc", Nothing)
            preamble2 = taalfile.getvalue("_Refsdiv", Nothing)
        End If
        ' Starting at -1 forces at least one pass. The dialog is rebuilt and shown again as long
        ' as optionset is still zero or below after dodialog returns.
        dupl_opts.optionset = -1
        While dupl_opts.optionset <= 0
            ' Each pass rewrites tempfile under file number 98 as a complete HTML page. Its body
            ' is the side-by-side table that writeitemtablehtmllong builds from the itemmise lists
            ' of the two records.
            FileOpen(98, tempfile, OpenMode.Output)
            PrintLine(98, "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.01 Transitional//EN"" ""http://www.w3.org/TR/html401/loose.dtd"">")
            PrintLine(98, "<html>")
            PrintLine(98, "<head>")
            PrintLine(98, "<meta http-equiv=""Content-Style-Type"" content=""text/css"" >")
            PrintLine(98, "<title>GEDCOMpare rapport</title>")
            PrintLine(98, "<style type=""text/css""><!--  body{" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "} --></style>")
            PrintLine(98, "<style type=""text/css""><!--  table{" & vbTab & "border: thin solid;" & vbTab & "padding: 0px;" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 5 px;}  --></style>")
            PrintLine(98, "<style type=""text/css""><!--  table.noframe{" & vbTab & "border: none;" & vbTab & "padding: 0px;" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "cellspacing: 0 px;}  --></style>")
            PrintLine(98, "<style type=""text/css""><!--  td{" & vbTab & "border: thin solid;" & vbTab & "padding: 5px;" & vbTab & "font-size: 8pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;} --></style>")
            PrintLine(98, "<style type=""text/css""><!--  td.noframe{" & vbTab & "border: none;" & vbTab & "padding: 5px;" & vbTab & "font-size:8pt;" & vbTab & "font-family: verdana;" & vbTab & "spacing: 5 px;} --></style>")
            PrintLine(98, "<style type=""text/css""><!--  div.newpage { page-break-before: always }  --></style>")
            PrintLine(98, "</head>")
            PrintLine(98, "<body>")
            If type2 = "pers" Then
                hulp = gsets.dc(dsn).pers(numa).itemmise(dsn)
                hulp1 = gsets.dc(dsn).pers(numb).itemmise(dsn)
                PrintLine(98, gedcomset.writeitemtablehtmllong(hulp, hulp1, Nothing))
            Else
                hulp = gsets.dc(dsn).fams(numa).itemmise(dsn)
                hulp1 = gsets.dc(dsn).fams(numb).itemmise(dsn)
                PrintLine(98, gedcomset.writeitemtablehtmllong(hulp, hulp1, Nothing))
            End If
            PrintLine(98, "</body>")
            PrintLine(98, "</html>")
            FileClose(98)
            kleur = dupl_opts.BackColor
            ' Looks for the control whose text is the placeholder "Applid". If none matches, ii
            ' ends equal to Controls.Count and both guards below skip it.
            For ii = 0 To dupl_opts.Controls.Count - 1
                If dupl_opts.Controls(ii).Text = "Applid" Then Exit For
            Next
            If ii <= dupl_opts.Controls.Count - 1 Then
                If dupl_opts.Controls(ii).Text = "Applid" Then
                    ' The placeholder is replaced by the _Potdupl language text only for the time
                    ' the dialog is shown.
                    dupl_opts.Controls(ii).Text = taalfile.getvalue("_Potdupl", Nothing)
                End If
            End If

            ' Adds each option as an HTML line for the log. Example: options(1) = "a" adds "<br>1:
            ' a". The same comparison table as in the temp file follows.
            For hh1 = 1 To options.GetUpperBound(0)
                optionslijst = optionslijst & "<br>" & hh1.ToString & ": " & options(hh1)
            Next

            ' As above, type2 "pers" reads persons and any other value reads families.
            If type2 = "pers" Then
                itemlijn = gsets.dc(dsn).pers(numa).itemmise(dsn)
                tabtekst2 = gsets.dc(dsn).pers(numb).itemmise(dsn)
                optionslijst = optionslijst & gedcomset.writeitemtablehtmllong(itemlijn, tabtekst2, Nothing)
            Else
                itemlijn = gsets.dc(dsn).fams(numa).itemmise(dsn)
                tabtekst2 = gsets.dc(dsn).fams(numb).itemmise(dsn)
                optionslijst = optionslijst & gedcomset.writeitemtablehtmllong(itemlijn, tabtekst2, Nothing)
            End If
            dupl_opts.ShowInTaskbar = True
            ' dodialog shows the form. The answer is read afterwards from dupl_opts.optionset, not
            ' from a return value.
            Call dodialog(dupl_opts)
            tabtext = ""
            ws = ""
            ' Putting "Applid" back lets the search above find the same control on the next pass.
            If ii <= dupl_opts.Controls.Count - 1 Then
                dupl_opts.Controls(ii).Text = "Applid"
            End If
        End While
        ' The loop has ended, so ans is positive here.
        ans = dupl_opts.optionset
        Call logsconsolelog(optionslijst & "<BR>Gekozen optie: " & ans.ToString, 0, Nothing, False, False)
        dupl_opts = Nothing
        Return ans
    End Function
    ''' <summary>
    ''' Resolves an integer setting through a dialog and returns it. A caller value of zero or below
    ''' is first replaced by the ini value stored under valuetosetname, or by defaultval. The dialog
    ''' preselects that value, the answer is taken from conv_procopt, written back to the ini file
    ''' when it differs, and logged. var1 and var2 keep "*##*" when not given, and then nothing is
    ''' substituted.
    ''' </summary>
    Public Function getparameter(ByRef valuetosetname As String, ByRef valuetoset As Integer, ByRef valuetoset_question As String, ByRef valuetoset_options() As String, ByRef defaultval As Object, Optional ByRef var1 As String = "*##*", Optional ByRef var2 As String = "*##*") As Integer

        Dim valuetoset_ini, valuetoset_question_text As String
        Dim i As Integer
        ' Example: valuetoset = 0 with ini text "3" gives 3. Ini text "" or "abc" has Val 0, so
        ' CInt(Val(defaultval)) is used instead. A positive caller value skips the ini read, and
        ' valuetoset_ini stays Nothing.
        If valuetoset <= 0 Then
            valuetoset_ini = gedini.getvalue(valuetosetname, fnameini)
            If Val(valuetoset_ini) = 0 Then
                valuetoset = CInt(Val(defaultval))
            Else
                valuetoset = CInt(Val(valuetoset_ini))
            End If
        End If

        ' The question and, below, the option texts are looked up in the language file under
        ' valuetosetname plus "_question" and "_options".
        valuetoset_question_text = getlanvalue(valuetoset_question, valuetosetname & "_question", filenametaal)
        ' var2 is inserted only when var1 was given; varinlitteral is applied once for each value,
        ' in order.
        If var1 <> "*##*" Then
            valuetoset_question_text = varinlitteral(valuetoset_question_text, var1)
            If var2 <> "*##*" Then
                valuetoset_question_text = varinlitteral(valuetoset_question_text, var2)
            End If
        End If
        conv_opt = New screen_opts_conv
        conv_opt.Problem.Text = valuetoset_question_text

        ' Because the array is ByRef, the caller's array is replaced by the language-file version.
        ' Indexes 1 and 2 are always read, so it needs an upper bound of at least 2.
        valuetoset_options = getarraylanvalue(valuetoset_options, valuetosetname & "_options", filenametaal)
        conv_opt.option1.Text = "&1: " & valuetoset_options(1)
        If valuetoset = 1 Then
            conv_opt.option1.Checked = True
        Else
            conv_opt.option1.Checked = False
        End If
        conv_opt.option2.Text = "&2: " & valuetoset_options(2)
        If valuetoset = 2 Then
            conv_opt.option2.Checked = True
        Else
            conv_opt.option2.Checked = False
        End If
        ' Slots 3 to 7 are shown only when the array reaches them; here an empty text still gets a
        ' visible button. Example: an upper bound of 4 shows options 1 to 4 and hides 5 to 7.
        If valuetoset_options.GetUpperBound(0) < 3 Then
            conv_opt.option3.Visible = False
            conv_opt.option3.Enabled = False
        Else
            conv_opt.option3.Visible = True
            conv_opt.option3.Enabled = True
            conv_opt.option3.Text = "&3: " & valuetoset_options(3)
            conv_opt.option3.Checked = False
            If valuetoset = 3 Then
                conv_opt.option3.Checked = True
            Else
                conv_opt.option3.Checked = False
            End If
        End If
        If valuetoset_options.GetUpperBound(0) < 4 Then
            conv_opt.option4.Visible = False
            conv_opt.option4.Enabled = False
        Else
            conv_opt.option4.Visible = True
            conv_opt.option4.Enabled = True
            conv_opt.option4.Text = "&4: " & valuetoset_options(4)
            conv_opt.option4.Checked = False
            If valuetoset = 4 Then
                conv_opt.option4.Checked = True
            Else
                conv_opt.option4.Checked = False
            End If
        End If
        If valuetoset_options.GetUpperBound(0) < 5 Then
            conv_opt.option5.Visible = False
            conv_opt.option5.Enabled = False
        Else
            conv_opt.option5.Visible = True
            conv_opt.option5.Enabled = True
            conv_opt.option5.Text = "&5: " & valuetoset_options(5)
            conv_opt.option5.Checked = False
            If valuetoset = 5 Then
                conv_opt.option5.Checked = True
            Else
                conv_opt.option5.Checked = False
            End If
        End If
        If valuetoset_options.GetUpperBound(0) < 6 Then
            conv_opt.option6.Visible = False
            conv_opt.option6.Enabled = False
        Else
            conv_opt.option6.Visible = True
            conv_opt.option6.Enabled = True
            conv_opt.option6.Text = "&6: " & valuetoset_options(6)
            conv_opt.option6.Checked = False
            If valuetoset = 6 Then
                conv_opt.option6.Checked = True
            Else
                conv_opt.option6.Checked = False
            End If
        End If
        If valuetoset_options.GetUpperBound(0) < 7 Then
            conv_opt.Option7.Visible = False
            conv_opt.Option7.Enabled = False
        Else
            conv_opt.Option7.Visible = True
            conv_opt.Option7.Enabled = True
            conv_opt.Option7.Text = "&7: " & valuetoset_options(7)
            conv_opt.Option7.Checked = False
            If valuetoset = 7 Then
                conv_opt.Option7.Checked = True
            Else
                conv_opt.Option7.Checked = False
            End If
        End If
        Dim optionslijst As Object = conv_opt.Problem.Text
        For i = 1 To valuetoset_options.GetUpperBound(0)
            optionslijst = optionslijst & "<br>" & i.ToString & ": " & valuetoset_options(i)
        Next
        conv_opt.ShowInTaskbar = True
        Call dodialog(conv_opt)
        ' The answer comes from the shared conv_procopt after the dialog closes; there is no retry
        ' loop here, unlike getdupl_optsnew.
        valuetoset = conv_procopt
        ' The comparison is on text. When the caller passed a positive value, valuetoset_ini is
        ' Nothing, which Visual Basic compares as "", so for example "3" <> Nothing holds and the
        ' setting is written.
        If valuetoset.ToString <> valuetoset_ini Then
            gedini.setvalue(valuetosetname, valuetoset.ToString, fnameini)
        End If
        ' Logged to file number fnumlog; getdupl_optsnew logs with 0.
        Call logsconsolelog(optionslijst & "<br>Gekozen optie: " & valuetoset.ToString, fnumlog, Nothing, False, False)
        conv_opt = Nothing
        Return valuetoset
    End Function
    Public Sub activatelanguage(ByRef targetscreen As Form, ByRef taalnaam As String)
        ' The captions of the labels, buttons and group boxes on the form, also those inside panels
        ' and group boxes, come from the language file under "<form name>.<control name>".
        Dim ctls As New List(Of Control)
        ' ctls works as a queue walked by index. Children added inside the loop raise ctls.Count
        ' and are reached later, so controls at any depth are visited. The language key always
        ' uses the top form's name, not the parent container's.
        ctls.Add(targetscreen)
        Dim i As Integer = 0
        Do While i < ctls.Count
            For Each ctl As Control In ctls(i).Controls
                ctls.Add(ctl)
                If TypeOf ctl Is Label Or TypeOf ctl Is ButtonBase Or TypeOf ctl Is GroupBox Then getlanvalue(ctl, targetscreen.Name & "." & ctl.Name, filenametaal)
            Next
            i += 1
        Loop
    End Sub
    Public Sub activategedcomlan(ByRef taalnaam As String)
        ' The texts written into GEDCOM output.
        gedouttext = getarraylanvalue(gedouttext, "_gedouttext", filenametaal)
        lm = getarraylanvalue(lm, "lmlitterals", filenametaal)
    End Sub
    ''' <summary>
    ''' Calls displaystatus late-bound on the active form. When there is no active form, or it has
    ''' no such member, the exception is swallowed and nothing happens.
    ''' </summary>
    Public Sub updatescreen()
        Try
            Dim frm As Object = Form.ActiveForm
            frm.displaystatus()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Removes repeated parent links and records of a person. With vragen, two parent links to
    ''' different families ask whether the families are one; a family merge cleans its members
    ''' without it, so no join runs into that merge.
    ''' </summary>
    Public Sub opschonenpersoon(ByRef hulppers As persrecords, ByVal dsn As Integer, Optional ByVal vragen As Boolean = True)
        ' oudepaarherhaal drives the repeat. Each removal or join sets it, leaves the scan and
        ' starts again from the first record, because the record indices have shifted.
        Dim oudepaarherhaal As Boolean, i As Integer, col As Integer
        Dim k As Integer, famsnum As Integer, bresult As Boolean
        oudepaarherhaal = True
        While oudepaarherhaal = True
            oudepaarherhaal = False
            ' i stops one short of numrecords so that k always has at least one later record to
            ' compare.
            For i = 1 To hulppers.numrecords - 1
                If hulppers.recs(i).tag = gedtags.TFAMC Then
                    ' Only FAMC records whose value decodes to a family number above zero are
                    ' compared with later records.
                    famsnum = gsets.dc(dsn).decodefamsnum(hulppers.recs(i).data)
                    If famsnum > 0 Then
                        For k = i + 1 To hulppers.numrecords
                            ' An exact repeat of the same FAMC value is removed without asking.
                            ' A second FAMC to another family asks whether both families are one.
                            If hulppers.recs(i).data = hulppers.recs(k).data Then
                                Call removegedcomrec(hulppers.recs, k)
                                oudepaarherhaal = True
                                Exit For
                            ElseIf vragen AndAlso hulppers.recs(k).tag = gedtags.TFAMC Then
                                ' askjoin gets the question text, the person's name and both FAMC
                                ' values. A True result means the families were joined, so this
                                ' person's records are cleaned and scanned again.
                                bresult = askjoin(taalfile.getvalue("zelfdeouders", Nothing) & hulppers.expname(False) & ": " & hulppers.recs(i).data & vbLf & hulppers.recs(k).data & " ?", _
                                                  "fams", hulppers.recs(i).data, hulppers.recs(k).data, dsn, True, True)
                                ' A join relinks this person: the repeated links are merged (with
                                ' their sub-records) and the pass starts again.
                                If bresult Then verwijderdubbelerecords(hulppers.recs) : oudepaarherhaal = True : Exit For

                            End If
                        Next
                        ' Leaves the record scan so the While loop restarts it with the changed
                        ' records.
                        If oudepaarherhaal = True Then Exit For
                    End If
                End If
            Next
        End While
        ' A final pass over all levels also removes repeats that are not FAMC links.
        Call verwijderdubbelerecords(hulppers.recs)
    End Sub
    ''' <summary>
    ''' Returns at once for Nothing or an array holding only slot 0. Levels run from 10 down to 0,
    ''' so deeper sub-records are merged before their parents are compared; records deeper than
    ''' level 10 are never compared as heads.
    ''' </summary>
    Public Sub verwijderdubbelerecords(ByRef item() As gedcomrec)
        Dim ii As Integer
        If item Is Nothing = True Then Exit Sub
        If item.GetUpperBound(0) = 0 Then Exit Sub

        For ii = 10 To 0 Step -1
            Call ontdubbellevel(item, ii)
            ' Stops early once all records from index 1 up have been removed.
            If item.GetUpperBound(0) = 0 Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Each record at the given level is compared with the later records of the same parent block
    ''' whose toprintline is the same. Both subtrees are copied out, shifted to start at level 1,
    ''' and passed to calcdiv. If the later copy comes back empty it is removed; otherwise, if the
    ''' first comes back empty, the first is removed.
    ''' </summary>
    Public Sub ontdubbellevel(ByRef item() As gedcomrec, ByVal level As Integer)
        Dim i As Integer, bb As Integer, j As Integer
        Dim k As Integer, div1() As gedcomrec, div2() As gedcomrec
        Dim i2 As Short
        i = 1
        Do While i <= item.GetUpperBound(0)
            ' div1 collects the record and every following record deeper than level, that is, its
            ' whole subtree. Example at level 1: levels 1, 2, 2, 3, 1 collect the first four.
            If item(i).level = level Then
                ReDim div1(1)
                bb = i
                div1(1) = item(bb)
                bb += 1
                While bb <= item.GetUpperBound(0)
                    If item(bb).level < level + 1 Then
                        Exit While
                    Else
                        ReDim Preserve div1(div1.GetUpperBound(0) + 1)
                        div1(div1.GetUpperBound(0)) = item(bb)
                    End If
                    bb += 1
                End While
                ' The scan starts after the subtree and stops at the first record above level,
                ' where the parent's block ends.
                For j = bb To item.GetUpperBound(0)
                    If item(j).level < level Then
                        Exit For
                    ElseIf item(i).toprintline = item(j).toprintline Then
                        ' div2 collects the matching record's subtree the same way div1 did.
                        ReDim div2(1)
                        k = j
                        div2(1) = item(k)
                        k += 1
                        While k <= item.GetUpperBound(0)
                            If item(k).level < level + 1 Then
                                Exit While
                            Else
                                ReDim Preserve div2(div2.GetUpperBound(0) + 1)
                                div2(div2.GetUpperBound(0)) = item(k)
                            End If
                            k += 1
                        End While
                        For i2 = 1 To div1.GetUpperBound(0)
                            ' Subtracting level - 1 makes each head level 1. Example: at level 3,
                            ' levels 3 and 4 become 1 and 2; at level 0 the subtraction of -1 adds
                            ' 1, so 0 becomes 1.
                            div1(i2).level -= level - 1
                        Next i2
                        For i2 = 1 To div2.GetUpperBound(0)
                            div2(i2).level -= level - 1
                        Next i2
                        ' calcdiv works on the two subtree copies; only their upper bounds are
                        ' used afterwards, to decide which original to remove.
                        Call calcdiv(div1, div2, "")
                        If div2.GetUpperBound(0) = 0 Then
                            ' removegedcomrec shifts later records down, so j stays in place while
                            ' the removed record's subtree is deleted at the same index until a
                            ' record at level or above appears.
                            Call removegedcomrec(item, j)
                            While j <= item.GetUpperBound(0)
                                If item(j).level < level + 1 Then
                                    Exit While
                                Else
                                    Call removegedcomrec(item, j)
                                End If
                            End While
                            ' Setting i to 0 and leaving the sibling scan restarts the outer scan
                            ' from index 1, because the removal shifted indices already checked.
                            i = 0
                            Exit For
                        ElseIf div1.GetUpperBound(0) = 0 Then
                            ' Here the first subtree goes instead, removed at index i in the same
                            ' way, and the outer scan restarts.
                            Call removegedcomrec(item, i)
                            While i <= item.GetUpperBound(0)
                                If item(i).level < level + 1 Then
                                    Exit While
                                Else
                                    Call removegedcomrec(item, i)
                                End If
                            End While
                            i = 0
                            Exit For
                        End If
                    End If
                Next
            End If
            ' After a removal i is 0, so this step resumes the scan at index 1.
            i += 1
        Loop
    End Sub
End Module
