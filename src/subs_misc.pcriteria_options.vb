' Decides whether two family records, or two person records, in the loaded datasets may describe
' the same people, and asks the user to choose options through shared dialog forms. meetpcriteria
' and meetp2criteria compare two families by their husbands and wives, passing each person pair to
' meetlcriteria or to calcsoundexequal. daterangesnotconflict scores two persons by their dates
' and uses notwimnull to skip empty values. The dialog helpers fill the global forms multopt and
' conv_opt and show them through dodialog. They log the question with the reply, then read the
' answer from the list selection or from the global conv_procopt after the dialog returns.
Option Strict Off
Option Explicit On

Partial Module subs_misc
	''' <summary>
	''' Returns one of three values: 1 when either index is not positive and nothing is compared, 0
	''' when the families cannot be the same, and -1 when at least one spouse pair passes
	''' meetlcriteria. A pair is rejected early when either record has no recs, either id ends in
	''' "#", or either family lists the other in its notsameas values.
	''' </summary>
	Function meetpcriteria(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer) As Integer
		Dim indi As Integer
		Dim indj As Integer
		Dim samehusb As Boolean
		Dim samewife As Boolean
		Dim idh As Integer
		Dim idw As Integer
		Dim jdh As Integer
		Dim jdw As Integer
		Dim doorgaan As Boolean
		Dim zbr As Integer
		Dim dsn1 As Integer
		
		
		dsn1 = dsn
		
		If Not (i > 0 And j > 0) Then
			meetpcriteria = 1
			Exit Function
		End If
		
		If gsets.dc(dsn1).fams(i).recs Is Nothing Or gsets.dc(dsn1).fams(j).recs Is Nothing Then
			meetpcriteria = 0
			Exit Function
		End If
		
		If Right(gsets.dc(dsn1).fams(i).id, 1) = "#" Or Right(gsets.dc(dsn1).fams(j).id, 1) = "#" Then
			meetpcriteria = 0
			Exit Function
		End If
		'husband i
		idh = -1
		'wife i
		idw = -1
		'husband j
		jdh = -2
		'wife j
		jdw = -2
		
		' The spouse slots start negative (-1 for family i, -2 for family j), so a spouse with an
		' empty id never passes the > 0 tests below.
		zbr = i
		' The other family's id loses any trailing '*', '@' and '?' and gets a single '@' appended
		' before the substring search. For example, "@F12@*" is searched for as "@F12@".
		If InStr(gsets.dc(dsn1).fams(zbr).notsameas.values, gsets.dc(dsn).fams(j).id.TrimEnd(Chr(42), "@", Chr(63)) & "@") > 0 Then
			meetpcriteria = 0
			Exit Function
		End If
		If gsets.dc(dsn1).fams(zbr).husbid <> "" Then
			idh = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).husbid, False)
		End If
		If gsets.dc(dsn1).fams(zbr).wifeid <> "" Then
			idw = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).wifeid, False)
		End If
		' Rejects only when both spouses are missing, so one decoded spouse is enough to go on. A
		' decoded value of 0 passes this test but later fails the > 0 test.
		If idh < 0 And idw < 0 Then
			meetpcriteria = 0
			Exit Function
		End If
		
		zbr = j
		If InStr(gsets.dc(dsn1).fams(zbr).notsameas.values, gsets.dc(dsn).fams(i).id.TrimEnd(Chr(42), "@", Chr(63)) & "@") > 0 Then
			meetpcriteria = 0
			Exit Function
		End If
		If gsets.dc(dsn1).fams(zbr).husbid <> "" Then
			jdh = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).husbid, False)
		End If
		If gsets.dc(dsn1).fams(zbr).wifeid <> "" Then
			jdw = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).wifeid, False)
		End If
		If jdh < 0 And jdw < 0 Then
			meetpcriteria = 0
			Exit Function
		End If
		
		' A spouse pair counts only when both numbers are positive and meetlcriteria accepts them.
		' Either matching pair is enough, so two families with the same husband match even when
		' their wives differ or are missing.
		samewife = True
		If idw > 0 And jdw > 0 Then
			If Not (meetlcriteria(dsn, idw, jdw, dsn, False)) Then
				samewife = False
			End If
		Else
			samewife = False
		End If
		samehusb = True
		If idh > 0 And jdh > 0 Then
			If Not (meetlcriteria(dsn, idh, jdh, dsn, False)) Then
				samehusb = False
			End If
		Else
			samehusb = False
		End If
		
		If Not (samewife Or samehusb) Then
			meetpcriteria = 0
			Exit Function
		End If
		
		meetpcriteria = -1
		
	End Function
	
	''' <summary>
	''' Stricter Boolean variant. Both families must have a decoded husband and wife, and both the
	''' wives and the husbands must pass calcsoundexequal. A non-positive index returns True rather
	''' than a rejection.
	''' </summary>
	Function meetp2criteria(ByVal dsn As Integer, ByVal i As Integer, ByVal j As Integer) As Boolean
		Dim indi As Integer
		Dim indj As Integer
		
		Dim idh As Integer
		Dim idw As Integer
		Dim jdh As Integer
		Dim jdw As Integer
		
		Dim zbr As Integer
		Dim dsn1 As Integer
		
		dsn1 = dsn
		
		If Not (i > 0 And j > 0) Then
			meetp2criteria = True
			Exit Function
		End If
		
		If gsets.dc(dsn1).fams(i).recs Is Nothing Or gsets.dc(dsn1).fams(j).recs Is Nothing Then
			meetp2criteria = False
			Exit Function
		End If
		
		If Right(gsets.dc(dsn1).fams(i).id, 1) = "#" Or Right(gsets.dc(dsn1).fams(j).id, 1) = "#" Then
			meetp2criteria = False
			Exit Function
		End If
		'husband i
		idh = -1
		'wife i
		idw = -1
		'husband j
		jdh = -2
		'wife j
		jdw = -2
		
		zbr = i
		' Unlike meetpcriteria, the id is only trimmed of trailing '#', and no '@' is appended
		' before the search.
		If InStr(gsets.dc(dsn1).fams(zbr).notsameas.values, gsets.dc(dsn).fams(j).id.TrimEnd(Chr(35))) > 0 Then
			meetp2criteria = False
			Exit Function
		End If
		If gsets.dc(dsn1).fams(zbr).husbid <> "" Then
			idh = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).husbid, False)
		End If
		If gsets.dc(dsn1).fams(zbr).wifeid <> "" Then
			idw = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).wifeid, False)
		End If
		' Uses Or where meetpcriteria uses And, so a missing husband or a missing wife on either
		' side already rejects the pair.
		If idh < 0 Or idw < 0 Then
			meetp2criteria = False
			Exit Function
		End If
		
		zbr = j
		If InStr(gsets.dc(dsn1).fams(zbr).notsameas.values, gsets.dc(dsn).fams(i).id.TrimEnd(Chr(35))) > 0 Then
			meetp2criteria = False
			Exit Function
		End If
		If gsets.dc(dsn1).fams(zbr).husbid <> "" Then
			jdh = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).husbid, False)
		End If
		If gsets.dc(dsn1).fams(zbr).wifeid <> "" Then
			jdw = gsets.dc(dsn).decodepersnum(gsets.dc(dsn1).fams(zbr).wifeid, False)
		End If
		If jdh < 0 Or jdw < 0 Then
			meetp2criteria = False
			Exit Function
		End If
		
		' Wives are compared first. Both comparisons must succeed, so one differing spouse rejects
		' the pair.
		If Not (calcsoundexequal(dsn, idw, dsn, jdw)) Then
			meetp2criteria = False
			Exit Function
		End If
		
		If Not (calcsoundexequal(dsn, idh, dsn, jdh)) Then
			meetp2criteria = False
			Exit Function
		End If
		
		meetp2criteria = True
		
	End Function
	
	''' <summary>
	''' True only when both the vnwimdex and the anwimdex fields are equal for the two persons, who
	''' may sit in different datasets; no other field is compared.
	''' </summary>
	Function calcsoundexequal(ByVal dsn1 As Integer, ByVal pers1 As Integer, ByVal dsn2 As Integer, ByVal pers2 As Integer) As Boolean
		
		
		If gsets.dc(dsn1).pers(pers1).vnwimdex = gsets.dc(dsn2).pers(pers2).vnwimdex And gsets.dc(dsn1).pers(pers1).anwimdex = gsets.dc(dsn2).pers(pers2).anwimdex Then
			calcsoundexequal = True
		Else
			calcsoundexequal = False
		End If
	End Function
	
	
	''' <summary>
	''' Returns -1 as soon as any date pair conflicts. Otherwise it returns the number of date kinds
	''' present on both persons that overlapped, plus one when procopt_automatic_merge is -1 or 1.
	''' Example: overlapping birth and death dates, no christening dates, automatic merge 1. Birth
	''' gives 1, the alternate birth is skipped because the count is no longer 0, death gives 2, and
	''' the result is 3.
	''' </summary>
	Function daterangesnotconflict(ByVal dsn1 As Integer, ByVal i As Integer, ByVal j As Integer, ByVal dsn2 As Integer, Optional ByVal modus As String = "") As Integer
		Dim zbr As Integer
		Dim date4 As String
		Dim min As String
		Dim max As String
		Dim pers1 As gedcomset.persrecords = gsets.dc(dsn1).pers(i)
		Dim pers2 As gedcomset.persrecords = gsets.dc(dsn2).pers(j)
		
		zbr = 0
		' These checks compare years against marrdates and read only its element 0 and its last
		' element. The other person's earliestmardate year may not be after the first entry, and
		' their cdeatdate year may not be before the last. Example: marrdates {1850, 1862} with a
		' death year of 1860 returns -1.
		If IsNothing(pers1.marrdates) = False Then
			If notwimnull(pers2.birtdate) Then
				If pers2.earliestmardate.Year > pers1.marrdates(0) Then daterangesnotconflict = -1 : Exit Function
			End If
			If notwimnull(pers2.deatdate) Then
				If pers2.cdeatdate.Year < pers1.marrdates(pers1.marrdates.GetUpperBound(0)) Then daterangesnotconflict = -1 : Exit Function
			End If
		End If
		If IsNothing(pers2.marrdates) = False Then
			If notwimnull(pers1.birtdate) Then
				If pers1.earliestmardate.Year > pers2.marrdates(0) Then daterangesnotconflict = -1 : Exit Function
			End If
			If notwimnull(pers1.deatdate) Then
				If pers1.cdeatdate.Year < pers2.marrdates(pers2.marrdates.GetUpperBound(0)) Then daterangesnotconflict = -1 : Exit Function
			End If
		End If
		' Each kind of date counts only when both persons have it. rangesoverlap decides the
		' overlap, and a single miss returns -1 at once.
		If notwimnull(pers1.birtdate) And notwimnull(pers2.birtdate) Then
			If Not rangesoverlap(pers1.birtdate, pers2.birtdate, date4) Then daterangesnotconflict = -1 : Exit Function
			zbr = zbr + 1
		End If
		If notwimnull(pers1.chrdate) And notwimnull(pers2.chrdate) Then
			If Not rangesoverlap(pers1.chrdate, pers2.chrdate, date4) Then daterangesnotconflict = -1 : Exit Function
			zbr = zbr + 1
		End If
		' abirtdate is compared only when neither birth nor christening dates were compared, so it
		' never adds to a count those already raised.
		If zbr = 0 Then
			If notwimnull(pers1.abirtdate) And notwimnull(pers2.abirtdate) Then
				If Not rangesoverlap(pers1.abirtdate, pers2.abirtdate, date4) Then daterangesnotconflict = -1 : Exit Function
				zbr = zbr + 1
			End If
		End If
		If notwimnull(pers1.deatdate) And notwimnull(pers2.deatdate) Then
			If Not rangesoverlap(pers1.deatdate, pers2.deatdate, date4) Then daterangesnotconflict = -1 : Exit Function
			zbr = zbr + 1
		End If
		If notwimnull(pers1.buridate) And notwimnull(pers2.buridate) Then
			If Not rangesoverlap(pers1.buridate, pers2.buridate, date4) Then daterangesnotconflict = -1 : Exit Function
			zbr = zbr + 1
		End If
		'if autom_merge=-1 then meteen steeds beter
		If procopt_automatic_merge = -1 Then
			' In either automatic-merge mode the score rises by one, so a pair with no shared
			' dates scores 1 instead of 0.
			daterangesnotconflict = zbr + 1
			Exit Function
		End If
		If procopt_automatic_merge = 1 Then
			daterangesnotconflict = zbr + 1
			Exit Function
		End If
		' Without automatic merge, 0 means no conflict was found but also that nothing was
		' compared.
		daterangesnotconflict = zbr
		
	End Function
	
	''' <summary>
	''' False for DBNull, Nothing, an empty string and a Date equal to the default date. Any other
	''' value, of any other type, counts as present.
	''' </summary>
	Function notwimnull(ByVal item As Object) As Boolean
		
		
		If item Is DBNull.Value Then
			notwimnull = False
			Exit Function
		End If
		If item Is Nothing Then
			notwimnull = False
			Exit Function
		End If
		' With Option Strict Off the comparisons below are late bound, so the type test picks
		' which empty value applies.
		If item.GetType Is GetType(String) Then
			If item = "" Then
				notwimnull = False
				Exit Function
			End If
		ElseIf item.GetType Is GetType(Date) Then
			' The literal #12:00:00 AM# has no date part, so it equals midnight of 1/1/0001, the
			' default Date. A real date that falls at midnight still counts as present.
			If item = #12:00:00 AM# Then
				notwimnull = False
				Exit Function
				
			End If
		End If
		
		notwimnull = True
	End Function


	''' <summary>
	''' removeblanks runs before the sizes are read, so the label shows the upper bounds of the pers
	''' and fams arrays after blanks are removed. Refresh repaints the label at once while the
	''' caller keeps working.
	''' </summary>
	Sub dispstatus(ByVal dsn As Object)
		gsets.dc(dsn).removeblanks()
		files.Label6.Text = "Resterend personen " & gsets.dc(dsn).pers.GetUpperBound(0).ToString & "   relaties " & gsets.dc(dsn).fams.GetUpperBound(0).ToString
		files.Label6.Refresh()
		
	End Sub

	Sub dochangeall(ByVal dsn As Integer, ByVal Label As String, ByVal text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal optie1 As String, ByVal optie2 As String, ByVal optie3 As String)
		Dim tagnr As Integer

		' Label names a gedtags member without its "T" prefix. Enum.Parse throws ArgumentException
		' when no such member exists, before any record is changed.
		tagnr = CInt([Enum].Parse(GetType(commonconstandstrucs.gedtags), "T" & Label))
		' The same change call runs on every person, then every family, then every ref record of
		' the dataset.
		For Each persrec As gedcomset.persrecords In gsets.dc(dsn).pers
			persrec.change(dsn, tagnr, text1, Text2, Text3, optie1, optie2, optie3)
		Next
		For Each famrec As gedcomset.famrecords In gsets.dc(dsn).fams
			famrec.change(dsn, tagnr, text1, Text2, Text3, optie1, optie2, optie3)
		Next
		For Each refrec As gedcomset.refrecords In gsets.dc(dsn).refs
			refrec.change(dsn, tagnr, text1, Text2, Text3, optie1, optie2, optie3)
		Next
	End Sub

	''' <summary>
	''' Returns the chosen list index: 0 for the NONE entry, n for items(n), and -1 when nothing is
	''' selected. items(0) is never shown, so list indexes line up with the array.
	''' </summary>
	Function getmultopt(ByRef quest As String, ByRef items() As String, Optional ByRef zeroval As String = "==== NONE ====") As Integer
		Dim itemnr As Integer
		Dim logtext As String

		' Language text is applied to the shared form only once, and the flag lives on the form
		' instance.
		If Not multopt.languageactivated Then
			multopt.languageactivated = True
			activatelanguage(multopt, taalnaam)
		End If
		multopt.ListBox1.Items.Clear()
		multopt.ListBox1.Items.Add("==== NONE ====")
		For itemnr = 1 To items.GetUpperBound(0)
			multopt.ListBox1.Items.Add(items(itemnr))
		Next
		multopt.Problem.Text = quest
		multopt.Label4.Text = taalfile.getvalue("_conflictopt", Nothing)
		logtext = quest
		logtext = logtext & "<br>==== NONE ===="
		For itemnr = 1 To items.GetUpperBound(0)
			logtext = logtext & "<br>" & items(itemnr)
		Next
		multopt.ShowInTaskbar = True
		dodialog(multopt)
		' The log records the question, every choice and the raw selected index.
		logsconsolelog(logtext & "<br>Reply: " & multopt.ListBox1.SelectedIndex.ToString, 0, Nothing, False, False)
		getmultopt = multopt.ListBox1.SelectedIndex
	End Function

	''' <summary>
	''' Shows up to seven choices on a newly created conv_opt form and pre-checks the one numbered
	''' valuetoset. After the dialog it writes the answer from conv_procopt back into valuetoset.
	''' Choices 3 to 7 are hidden and disabled when their text is empty, and a valuetoset outside 1
	''' to 7 leaves every choice unchecked.
	''' </summary>
	Sub getconvprocopt(ByRef valuetoset As Integer, ByRef problem As String, ByRef opt1 As String, ByRef opt2 As String, Optional ByRef opt3 As String = "", Optional ByRef opt4 As String = "", Optional ByRef opt5 As String = "", Optional ByRef opt6 As String = "", Optional ByRef opt7 As String = "")
		conv_opt = New screen_opts_conv
		Dim ctrlnr As Object

		If Not conv_opt.languageactivated Then
			conv_opt.languageactivated = True
			activatelanguage(conv_opt, taalnaam)
		End If
		conv_opt.Problem.Text = problem
		conv_opt.option1.Text = "&1: " & opt1
		If valuetoset = 1 Then
			conv_opt.option1.Checked = True
		Else
			conv_opt.option1.Checked = False
		End If
		conv_opt.option2.Text = "&2: " & opt2
		If valuetoset = 2 Then
			conv_opt.option2.Checked = True
		Else
			conv_opt.option2.Checked = False
		End If
		If opt3 = "" Then
			conv_opt.option3.Visible = False
			conv_opt.option3.Enabled = False
		Else
			conv_opt.option3.Visible = True
			conv_opt.option3.Enabled = True
			conv_opt.option3.Text = "&3: " & opt3
			conv_opt.option3.Checked = False
			If valuetoset = 3 Then
				conv_opt.option3.Checked = True
			Else
				conv_opt.option3.Checked = False
			End If
		End If
		If opt4 = "" Then
			conv_opt.option4.Visible = False
			conv_opt.option4.Enabled = False
		Else
			conv_opt.option4.Visible = True
			conv_opt.option4.Enabled = True
			conv_opt.option4.Text = "&4: " & opt4
			conv_opt.option4.Checked = False
			If valuetoset = 4 Then
				conv_opt.option4.Checked = True
			Else
				conv_opt.option4.Checked = False
			End If
		End If
		If opt5 = "" Then
			conv_opt.option5.Visible = False
			conv_opt.option5.Enabled = False
		Else
			conv_opt.option5.Visible = True
			conv_opt.option5.Enabled = True
			conv_opt.option5.Text = "&5: " & opt5
			conv_opt.option5.Checked = False
			If valuetoset = 5 Then
				conv_opt.option5.Checked = True
			Else
				conv_opt.option5.Checked = False
			End If
		End If
		If opt6 = "" Then
			conv_opt.option6.Visible = False
			conv_opt.option6.Enabled = False
		Else
			conv_opt.option6.Visible = True
			conv_opt.option6.Enabled = True
			conv_opt.option6.Text = "&6: " & opt6
			conv_opt.option6.Checked = False
			If valuetoset = 6 Then
				conv_opt.option6.Checked = True
			Else
				conv_opt.option6.Checked = False
			End If
		End If
		If opt7 = "" Then
			conv_opt.Option7.Visible = False
			conv_opt.Option7.Enabled = False
		Else
			conv_opt.Option7.Visible = True
			conv_opt.Option7.Enabled = True
			conv_opt.Option7.Text = "&7: " & opt7
			conv_opt.Option7.Checked = False
			If valuetoset = 7 Then
				conv_opt.Option7.Checked = True
			Else
				conv_opt.Option7.Checked = False
			End If
		End If
		' Looks for the control whose text is "Applid" and relabels it. When the loop ends without
		' Exit For, the counter equals Controls.Count, and the bound test keeps the indexed access
		' in range.
		For ctrlnr = 0 To conv_opt.Controls.Count - 1
			If conv_opt.Controls(CInt(ctrlnr)).Text = "Applid" Then Exit For
		Next
		If ctrlnr <= conv_opt.Controls.Count - 1 AndAlso conv_opt.Controls(CInt(ctrlnr)).Text = "Applid" Then
			conv_opt.Controls(CInt(ctrlnr)).Text = taalfile.getvalue("_Setopt", Nothing)
		End If
		dodialog(conv_opt)
		logsconsolelog(problem & "<br>" & "1 " & opt1 & "<br>" & "2 " & opt2 & "<br>" & "3 " & opt3 & "<br>" & "4 " & opt4 & "<br>" & "5 " & opt5 & "<br>" & "6 " & opt6 & "<BR>" & "7 " & opt7 & "<BR>" & "Reply: " & conv_procopt.ToString, 0, Nothing, False, False)
		valuetoset = conv_procopt
		' Closing the form and setting conv_opt to Nothing makes getconsistopt, which reuses
		' conv_opt when it exists, build a new form next time.
		conv_opt.Close()
		conv_opt = Nothing
	End Sub

	''' <summary>
	''' Works like getconvprocopt, but the choice texts come from options, which getarraylanvalue
	''' replaces with translated texts from optionscollectionnaam. Because options is ByRef, the
	''' caller's array is replaced too. Returns conv_procopt after the dialog.
	''' </summary>
	Function getconsistopt(ByRef ques As String, ByRef options() As String, ByRef optionscollectionnaam As String, ByRef defans As Integer) As Integer
		Dim ctrlnr As Integer
		Dim optnr As Integer
		Dim logtext As String
		Dim oldcolor As Color
		' An existing form is reused and is not closed at the end, so its state carries into the
		' next call.
		If conv_opt Is Nothing Then conv_opt = New screen_opts_conv

		If Not conv_opt.languageactivated Then
			conv_opt.languageactivated = True
			activatelanguage(conv_opt, taalnaam)
		End If
		conv_opt.Problem.Text = ques
		options = getarraylanvalue(options, optionscollectionnaam, filenametaal)
		conv_opt.option1.Text = "&1: " & options(1)
		If defans = 1 Then
			conv_opt.option1.Checked = True
		Else
			conv_opt.option1.Checked = False
		End If
		conv_opt.option2.Text = "&2: " & options(2)
		If defans = 2 Then
			conv_opt.option2.Checked = True
		Else
			conv_opt.option2.Checked = False
		End If
		' Choice n is shown only when options has an index n, and options(0) is never displayed.
		' Example: an upper bound of 4 shows choices 1 to 4 and hides 5 to 7.
		If options.GetUpperBound(0) < 3 Then
			conv_opt.option3.Visible = False
			conv_opt.option3.Enabled = False
		Else
			conv_opt.option3.Visible = True
			conv_opt.option3.Enabled = True
			conv_opt.option3.Text = "&3: " & options(3)
			conv_opt.option3.Checked = False
			If defans = 3 Then
				conv_opt.option3.Checked = True
			Else
				conv_opt.option3.Checked = False
			End If
		End If
		If options.GetUpperBound(0) < 4 Then
			conv_opt.option4.Visible = False
			conv_opt.option4.Enabled = False
		Else
			conv_opt.option4.Visible = True
			conv_opt.option4.Enabled = True
			conv_opt.option4.Text = "&4: " & options(4)
			conv_opt.option4.Checked = False
			If defans = 4 Then
				conv_opt.option4.Checked = True
			Else
				conv_opt.option4.Checked = False
			End If
		End If
		If options.GetUpperBound(0) < 5 Then
			conv_opt.option5.Visible = False
			conv_opt.option5.Enabled = False
		Else
			conv_opt.option5.Visible = True
			conv_opt.option5.Enabled = True
			conv_opt.option5.Text = "&5: " & options(5)
			conv_opt.option5.Checked = False
			If defans = 5 Then
				conv_opt.option5.Checked = True
			Else
				conv_opt.option5.Checked = False
			End If
		End If
		If options.GetUpperBound(0) < 6 Then
			conv_opt.option6.Visible = False
			conv_opt.option6.Enabled = False
		Else
			conv_opt.option6.Visible = True
			conv_opt.option6.Enabled = True
			conv_opt.option6.Text = "&6: " & options(6)
			conv_opt.option6.Checked = False
			If defans = 6 Then
				conv_opt.option6.Checked = True
			Else
				conv_opt.option6.Checked = False
			End If
		End If
		If options.GetUpperBound(0) < 7 Then
			conv_opt.Option7.Visible = False
			conv_opt.Option7.Enabled = False
		Else
			conv_opt.Option7.Visible = True
			conv_opt.Option7.Enabled = True
			conv_opt.Option7.Text = "&7: " & options(7)
			conv_opt.Option7.Checked = False
			If defans = 7 Then
				conv_opt.Option7.Checked = True
			Else
				conv_opt.Option7.Checked = False
			End If
		End If
		For ctrlnr = 0 To conv_opt.Controls.Count - 1
			If conv_opt.Controls(ctrlnr).Text = "Applid" Then Exit For
		Next
		If ctrlnr <= conv_opt.Controls.Count - 1 AndAlso conv_opt.Controls(ctrlnr).Text = "Applid" Then
			conv_opt.Controls(ctrlnr).Text = taalfile.getvalue("_Inputerror", Nothing)
		End If
		' The yellow background marks an input-error question. It is restored after the dialog
		' because the form stays in use.
		oldcolor = conv_opt.BackColor
		conv_opt.BackColor = Color.Yellow
		logtext = ques
		For optnr = 1 To options.GetUpperBound(0)
			logtext = logtext & "<br>" & optnr.ToString & ": " & options(optnr)
		Next
		conv_opt.ShowInTaskbar = True
		dodialog(conv_opt)
		conv_opt.BackColor = oldcolor
		' Puts the "Applid" text back so the search above finds this control again when the form
		' is reused. When no such control was found, ctrlnr equals Controls.Count and nothing is
		' written.
		If ctrlnr <= conv_opt.Controls.Count - 1 Then
			conv_opt.Controls(ctrlnr).Text = "Applid"
		End If
		logsconsolelog(logtext & "<br>" & "Reply: " & conv_procopt.ToString, 0, Nothing, False, False)
		getconsistopt = conv_procopt
	End Function

End Module
