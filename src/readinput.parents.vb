' Cleans up parent links in the dataset gsets.dc(dsn). checkduphw removes repeated partner
' references inside each family, then asks the user to merge or choose between several partners of
' the same role. multipleparents removes a person's repeated child-of-family references and offers
' to merge competing natural parent families. buildnopartssl indexes families that have no
' partners by their sorted child list. The first two edit record lists in place through
' removegedcomrec and repeat a family or person while a pass keeps removing records;
' procopt_automatic_merge and the lo flag change or suppress their prompts.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Public Class readinput
	
	
	''' <summary>
	''' For each family, strips repeated partner references, offers pairwise merges of partners in
	''' one role through askjoin, and otherwise lets the user keep one partner per role and unlinks
	''' the rest on both sides. Sets changed whenever a selection prompt is shown.
	''' </summary>
	Public Sub checkduphw(ByVal dsn As Integer, ByRef changed As Boolean)
		With gsets.dc(dsn)
			Dim j As Integer
			' A first full pass of verwijderdubbelerecords over every family; the loop below calls
			' it again per family before inspecting partners.
			For j = 1 To .numrelations
				verwijderdubbelerecords(.fams(j).recs)
			Next 
			
			
			Dim changedf As Boolean
			Dim maxi As Integer
			Dim i As Integer
			Dim v, junk, rests, tests, levels, c As Integer
			Dim huschilid(), wichilid() As String
			Dim sl() As String
			Dim yn As Boolean
			Dim noma As String
			Dim kz As Integer
			Dim cont As String
			Dim choice, choicew As Integer
			For j = 1 To .numrelations
				verwijderdubbelerecords(.fams(j).recs)
				
				' changedf makes the same family be re-examined until a pass removes or merges
				' nothing.
				changedf = True
				While changedf
					
					changedf = False
					
					tests = CInt(100 * j / .numrelations)
					' The status bar is refreshed only on every 50th family to keep progress
					' output cheap.
					levels = j Mod 50
					If levels = 0 Then
						logging.logsstatusbarupd(taalfile.getvalue("_checking", Nothing) & " " & .fsname, " ", "dupl relations:  " & CStr(tests) & "% " & .fams(j).records(1))
					End If
					
					' check wife
					
					huschilid = New String() {""}
					wichilid = New String() {""}
					maxi = 0 : c = 0
					
					For i = 1 To .fams(j).numrecords
						' Only tag-152 records that resolve to an existing person are counted;
						' huschilid keeps their distinct data values from index 1 (index 0 stays
						' empty).
						If .fams(j).recs(i).tag = 152 And .decodepersnum(.fams(j).recs(i).data, False) > 0 Then
							
							' if 2 reference are to the same child remove the older
							
							yn = False
							For v = 1 To maxi
								' When a value is seen again, the later record is removed and i is
								' stepped back so the record that shifted into slot i is examined
								' next.
								If .fams(j).recs(i).data = huschilid(v) Then
									removegedcomrec(.fams(j).recs, i)
									i = i - 1
									yn = True
									Exit For
								End If
							Next 
							If Not yn Then
								maxi = maxi + 1
								ReDim Preserve huschilid(maxi)
								huschilid(maxi) = .fams(j).recs(i).data
							End If
						End If
					Next 
					' Same collection for tag-216 records into wichilid, with c as their count.
					For i = 1 To .fams(j).numrecords
						If .fams(j).recs(i).tag = 216 And .decodepersnum(.fams(j).recs(i).data, False) > 0 Then
							
							' if 2 reference are to the same child remove the older
							yn = False
							For v = 1 To c
								If .fams(j).recs(i).data = wichilid(v) Then
									removegedcomrec(.fams(j).recs, i)
									i = i - 1
									yn = True
									Exit For
								End If
							Next 
							If Not yn Then
								c = c + 1
								ReDim Preserve wichilid(c)
								wichilid(c) = .fams(j).recs(i).data
							End If
						End If
					Next 
					
					' With two or more tag-152 partners, every pair is offered to askjoin; the
					' other role's names, joined by "/", give the context.
					If maxi > 1 And Not changedf Then
						For rests = 1 To maxi - 1
							For v = rests + 1 To maxi
								
								yn = False
								noma = ""
								If c = 0 Then
									noma = "vrouwelijke partner niet vermeld"
								Else
									For kz = 1 To c
										If kz > 1 Then
											noma = noma & "/"
										End If
										noma = noma & .pers(.decodepersnum(wichilid(kz), False)).expname(False)
									Next 
								End If
								' A failing askjoin is swallowed, so that pair is simply skipped.
								Try
									yn = askjoin("De volgende echtgenoten zijn in één relatie gevonden als partner van " & noma & _
										". Geef aan wat te doen.", _
										"person", .pers(.decodepersnum(huschilid(rests), False)).id, .pers(.decodepersnum(huschilid(v), False)).id, dsn, False, VB.IIf(procopt_automatic_merge = 4, False, True))
									
									If yn Then
										changedf = True
									End If
								Catch
								End Try
								
							Next 
							' After any successful merge the remaining pairs are abandoned,
							' because the while loop re-reads the family from scratch.
							If changedf Then
								Exit For
							End If
						Next 
					End If
					
					' With procopt_automatic_merge = 4, the selection prompts and the whole
					' tag-216 stage below are skipped.
					If Not changedf And (Not procopt_automatic_merge = 4) Then
						If maxi > 1 Then
							
							' fill combo rolbase + 0 or 1 persol
							ReDim sl(maxi)
							' Slot 0 of sl is the "none" option, so the names in sl line up with
							' the huschilid indices 1..maxi.
							sl(0) = "==== NONE ===="
							For v = 1 To maxi
								sl(v) = .pers(.decodepersnum(huschilid(v), False)).expname(False)
							Next 
							
							cont = varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_dubrole", Nothing), .fams(j).id), maxi.ToString), "HUSB") & vbCr & taalfile.getvalue("_selpartner", Nothing)
							logsconsolelog(cont, 0, Nothing, False, False)
							changed = True
							' Only 2 to 5 partners produce a prompt; for more, choice keeps
							' whatever the previous prompt left (0 the first time).
							Select Case maxi
								Case 2
									getconvprocopt(choice, cont, sl(0), sl(1), sl(2), "", "", "", "")
								Case 3
									getconvprocopt(choice, cont, sl(0), sl(1), sl(2), sl(3), "", "", "")
								Case 4
									getconvprocopt(choice, cont, sl(0), sl(1), sl(2), sl(3), sl(4), "", "")
								Case 5
									getconvprocopt(choice, cont, sl(0), sl(1), sl(2), sl(3), sl(4), sl(5), "")
							End Select
							' After the decrement, choice is compared with huschilid indices; e.g.
							' a returned 2 keeps huschilid(1) and unlinks all other tag-152
							' partners.
							choice = choice - 1
							updatescreen()
							
							changed = True
							
							
							' remove v non chosen links
							For i = 1 To maxi
								
								' rests only advances past records that stay, so removals do not
								' skip the record that shifts into place.
								rests = 1
								While rests <= .fams(j).numrecords
									If Not .fams(j).recs(rests).tag = 152 Then
										rests = rests + 1
									ElseIf i = choice Or .fams(j).recs(rests).data <> huschilid(i) Then
										rests = rests + 1
									Else
										' remove reference to family in person record
										junk = .decodepersnum(.fams(j).recs(rests).data, False)
										For levels = 1 To .pers(junk).numrecords
											' Removes the person's level-1 tag-144 back-link whose
											' data equals this family's origid, so person and
											' family stay consistent.
											If .pers(junk).recs(levels).level = 1 And .pers(junk).recs(levels).tag = 144 And .pers(junk).recs(levels).data = .fams(j).origid Then
												logsconsolelog(varinlitteral(varinlitteral(lm(21), .pers(junk).expname(False)), sl(choice)), 0, Nothing, False, False)
												removegedcomrec(.pers(junk).recs, levels)
												changedf = True
											End If
										Next 
										' Decrementing and then incrementing leaves rests
										' unchanged, so the shifted record at this index is tested
										' next.
										removegedcomrec(.fams(j).recs, rests)
										rests = rests - 1
										rests = rests + 1
									End If
								End While
							Next 
						End If
						
						
						' check husb
						
						If c > 1 Then
							' Pairwise merge offers for tag-216 partners; this stage runs even
							' when the tag-152 selection above has already removed records.
							For rests = 1 To c - 1
								For v = rests + 1 To c
									
									yn = False
									noma = ""
									If maxi = 0 Then
										noma = "mannelijke partner niet vermeld"
									Else
										For kz = 1 To maxi
											If kz > 1 Then
												noma = noma & "/"
											End If
											noma = noma & .pers(.decodepersnum(huschilid(kz), False)).expname(False)
										Next 
									End If
									Try
										yn = askjoin("De volgende echtgenotes zijn in één relatie gevonden als partner van " & noma & _
											". Geef aan wat te doen.", "person", .pers(.decodepersnum(wichilid(rests), False)).id, .pers(.decodepersnum(wichilid(v), False)).id, dsn, False, VB.IIf(procopt_automatic_merge = 4, False, True))
										If yn Then
											changedf = True
										End If
										
									Catch
									End Try
								Next 
								If changedf Then
									Exit For
								End If
							Next 
						End If
						
						' The tag-216 selection runs only if nothing has changed yet in this pass
						' and there are at least two such partners.
						If Not changedf And (Not procopt_automatic_merge = 4) AndAlso c > 1 Then
							
							' fill combo rolbase + 0 or 1 persol
							ReDim sl(c)
							sl(0) = "==== NONE ===="
							For v = 1 To c
								sl(v) = .pers(.decodepersnum(wichilid(v), False)).expname(False)
							Next 
							
							cont = varinlitteral(varinlitteral(varinlitteral(taalfile.getvalue("_dubrole", Nothing), .fams(j).id), c.ToString), "WIFE") & vbCr & taalfile.getvalue("_selpartner", Nothing)
							logsconsolelog(cont, 0, Nothing, False, False)
							
							Select Case c
								Case 2
									getconvprocopt(choicew, cont, sl(0), sl(1), sl(2), "", "", "", "")
								Case 3
									getconvprocopt(choicew, cont, sl(0), sl(1), sl(2), sl(3), "", "", "")
								Case 4
									getconvprocopt(choicew, cont, sl(0), sl(1), sl(2), sl(3), sl(4), "", "")
								Case 5
									getconvprocopt(choicew, cont, sl(0), sl(1), sl(2), sl(3), sl(4), sl(5), "")
							End Select
							updatescreen()
							
							' The same index alignment as for choice: a returned value k keeps
							' wichilid(k - 1).
							choicew = choicew - 1
							changed = True
							
							changed = True
							
							
							' remove v non chosen links
							For i = 1 To c
								
								rests = 1
								While rests <= .fams(j).numrecords
									If Not .fams(j).recs(rests).tag = 216 Then
										rests = rests + 1
									ElseIf i = choicew Or .fams(j).recs(rests).data <> wichilid(i) Then
										rests = rests + 1
									Else
										' remove reference to family in person record
										junk = .decodepersnum(.fams(j).recs(rests).data, False)
										For levels = 1 To .pers(junk).numrecords
											If .pers(junk).recs(levels).level = 1 And .pers(junk).recs(levels).tag = 144 And .pers(junk).recs(levels).data = .fams(j).origid Then
												logsconsolelog(varinlitteral(varinlitteral(lm(21), .pers(junk).expname(False)), sl(choicew)), 0, Nothing, False, False)
												removegedcomrec(.pers(junk).recs, levels)
												changedf = True
											End If
										Next 
										removegedcomrec(.fams(j).recs, rests)
										' Unlike the tag-152 side, any removed family record marks
										' the pass as changed, even when the person had no
										' matching back-link.
										changedf = True
										rests = rests - 1
										rests = rests + 1
									End If
								End While
							Next 
						End If
					End If
				End While
			Next 
		End With
	End Sub
	
	''' <summary>
	''' For every person with child-of-family links, removes repeated links, gathers parent names
	''' for links not marked as adoptive, and offers pairwise merges of the parent families. It
	''' finally sets motherid and fatherid when exactly one family remains. lo suppresses progress
	''' output and the merge prompts.
	''' </summary>
	Public Sub multipleparents(ByVal dsn As Integer, ByRef changed As Boolean, Optional ByVal lo As Boolean = False)
		With gsets.dc(dsn)
			Dim t As Integer
			' Runs resolverefsfase1 first, so decodefamsnum and decodepersnum work on resolved
			' references.
			resolverefsfase1(dsn, t)
			Dim i As Integer
			Dim levela As Integer
			Dim levelv As Integer
			Dim yn As Boolean
			Dim husch1 As Integer
			Dim zach1 As Boolean
			Dim curln As Integer
			Dim c1, c2 As Integer
			Dim nocfams() As String
			Dim husarr(), wisarr() As String
			Dim zach As Boolean
			Dim tests As Integer
			Dim levels As Integer
			Dim jj As Boolean
			Dim levelj As Object
			Dim levelk, zukeky As Integer
			
			
			' The working arrays are reused across all persons; curln and husch1 mark how much of
			' them is valid for the current person.
			ReDim husarr(modnum - 1)
			ReDim wisarr(modnum - 1)
			ReDim nocfams(modnum - 1)
			
			
			For i = 1 To .numpersons
				
				
				If .pers(i).hasfamc Then
					
					curln = 0
					zach = True
					While zach
						zach = False
						' curln restarts on each pass, so entries left from an earlier person or
						' pass are ignored.
						curln = 0
						
						If Not lo Then
							
							tests = CInt(100 * i / .numpersons)
							levels = i Mod 100
							If levels = 0 Then
								logging.logsstatusbarupd(taalfile.getvalue("_checking", Nothing) & " " & .fsname, "", "test 4: " & " " & CStr(tests) & "%")
							End If
						End If
						
						husch1 = 0
						
						' The scan runs backward so that removing recs(levela) leaves the
						' unvisited lower indices in place; the last occurrence of each family is
						' kept and earlier duplicates are dropped.
						For levela = .pers(i).numrecords To 1 Step -1
							
							' looking for families where this person is a child
							If .pers(i).recs(levela).tag = 143 And .decodefamsnum(.pers(i).recs(levela).data, False) > 0 Then
								
								yn = False
								For c1 = curln To 1 Step -1
									If .pers(i).recs(levela).data = nocfams(c1) Then
										yn = True
										removegedcomrec(.pers(i).recs, levela)
										zach = True
										Exit For
									End If
								Next 
								If Not yn Then
									curln = curln + 1
									ReDim Preserve nocfams(curln)
									nocfams(curln) = .pers(i).recs(levela).data
								End If
							End If
						Next 
						
						
						husch1 = 0
						' Parent names are gathered only when more than one distinct family
						' remains.
						If curln > 1 Then ' in some situations there are records with same family, removed by earlier test
							
							For levela = .pers(i).numrecords To 1 Step -1
								If .pers(i).recs(levela).tag = 143 Then
									
									zach1 = True
									' Finds the first following record at the same or a higher
									' level, or one whose text contains "ADOP".
									For levelv = levela + 1 To .pers(i).numrecords
										If .pers(i).recs(levelv).level <= .pers(i).recs(levela).level Or InStr(.pers(i).records(levelv).toupper, "ADOP") > 0 Then
											Exit For
										End If
									Next 
									jj = False
									' If that record lies inside the list and mentions ADOP or
									' PEDI, the link counts as non-natural and is left out.
									If levelv <= .pers(i).numrecords Then
										If InStr(.pers(i).records(levelv).toupper, "ADOP") > 0 Then
											jj = True
										End If
										If InStr(.pers(i).records(levelv).toupper, " PEDI ") > 0 Then
											jj = True
										End If
									End If
									' als geen andere parent, kijk of dubbel
									If Not jj Then
										levelj = .decodefamsnum(.pers(i).recs(levela).data, False)
										If levelj > 0 Then
											' Looks in the family for the tag-109 record pointing
											' back to this person, then scans the records below it
											' until the next record at level 1 or lower.
											For levelk = .fams(levelj).numrecords To 1 Step -1 ' vanachter
												
												' vind ouders
												If .fams(levelj).recs(levelk).tag = 109 And .decodepersnum(.fams(levelj).recs(levelk).data, False) = i Then
													' zoek naar adoptie-act in de rest van de fams
													For zukeky = levelk + 1 To .fams(levelj).numrecords - 1 ' verder achterna
														If .fams(levelj).recs(zukeky).level <= 1 Then
															Exit For ' geen adoptie gevonden
														End If
														
														
														Select Case .fams(levelj).recs(zukeky).tag
															
															Case 213
																If InStr(.fams(levelj).recs(zukeky).data.ToUpper, "ADOP") > 0 Then
																	zach1 = False
																	Exit For
																End If
																
															' A tag-78, 71 or 177 record whose data is anything
															' but "natural", or a tag-213 record mentioning
															' ADOP, makes this link non-natural.
															Case 78, 71, 177
																If .fams(levelj).recs(zukeky).data.ToLower <> "natural" Then
																	zach1 = False
																	Exit For
																End If
														End Select
													Next 
												End If
												If Not zach1 Then
													Exit For
												End If
											Next 
										End If
										' Natural links store their husband and wife names at
										' matching indices of husarr and wisarr, with the _unkpers
										' text when an id is empty or does not resolve.
										If zach1 Then
											husch1 = husch1 + 1
											ReDim Preserve husarr(husch1)
											ReDim Preserve wisarr(husch1)
											c2 = gsets.dc(dsn).decodefamsnum(.pers(i).recs(levela).data, False) ' hier voor info richting cotrole 4
											If c2 >= 0 Then
												If .fams(c2).husbid IsNot Nothing Then
													If Not .fams(c2).husbid = "" Then
														If .decodepersnum(.fams(c2).husbid, False) >= 1 Then
															husarr(husch1) = .pers(.decodepersnum(.fams(c2).husbid, False)).expname(False)
														Else
															husarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
														End If
													Else
														husarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
													End If
												Else
													husarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
												End If
												If .fams(c2).wifeid IsNot Nothing Then
													If Not .fams(c2).wifeid = "" Then
														If .decodepersnum(.fams(c2).wifeid, False) >= 1 Then
															wisarr(husch1) = .pers(.decodepersnum(.fams(c2).wifeid, False)).expname(False)
														Else
															wisarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
														End If
													Else
														wisarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
													End If
												Else
													wisarr(husch1) = taalfile.getvalue("_unkpers", Nothing)
												End If
											End If
										End If
									End If
								End If
							Next 
						End If
					End While
					
					
					' Merge offers run only after a pass that removed nothing; with lo set, jj
					' stays False and no prompt is shown.
					If (curln > 1) And (Not zach) Then
						For c1 = 1 To curln - 1
							For c2 = c1 + 1 To curln
								
								If .decodefamsnum(nocfams(c1), False) > 0 And .decodefamsnum(nocfams(c2), False) > 0 Then
									jj = False
									
									If Not lo Then
										
										jj = askjoin("De volgende ouderparen zijn gevonden voor " & .pers(i).expname(False) & _
											". Geef aan wat te doen.", "parents", nocfams(c1), nocfams(c2), dsn, True, VB.IIf(procopt_automatic_merge = 4, False, True), i)
									End If
									If jj Then
										zach = True
									End If
									' stopproces aborts the whole routine immediately, not only
									' the current person.
									If stopproces Then Exit Sub
								End If
							Next 
							
							If zach Then
								Exit For
							End If
						Next 
					ElseIf curln > 0 Then
						' With exactly one parent family left, that family's partners become the
						' person's mother and father.
						.pers(i).motherid = .fams(.decodefamsnum(nocfams(1), False)).wifeid
						.pers(i).fatherid = .fams(.decodefamsnum(nocfams(1), False)).husbid
					Else
						' With no resolvable family left, both parent ids are cleared; with
						' several families they are left untouched.
						.pers(i).motherid = ""
						.pers(i).fatherid = ""
					End If
				End If
			Next 
		End With
	End Sub
	
	''' <summary>
	''' Rebuilds nopartssl from scratch, adding one entry per family that has neither husbid nor
	''' wifeid and has at least one tag-109 record. Each key is built from that family's child ids.
	''' </summary>
	Public Sub buildnopartssl(ByVal dsn As Integer)
		With gsets.dc(dsn)
			.nopartssl = New mysssl
			
			Dim i, j As Integer
			
			For i = .numrelations To 1 Step -1
				If .fams(i).husbid = "" And .fams(i).wifeid = "" Then
					.fams(i).chilcnt = 0
					For j = 1 To .fams(i).numrecords
						If .fams(i).recs(j).tag = 109 Then
							.fams(i).chilcnt = .fams(i).chilcnt + 1
							' chilcnt and chilid are recomputed from the records; chilid must
							' already be at least chilcnt + 1 long.
							.fams(i).chilid(.fams(i).chilcnt) = .fams(i).recs(j).data
						End If
					Next 
					If .fams(i).chilcnt > 0 Then
						Dim chai() As String
						' Arrays are reference types, so chai is the family's own chilid array,
						' and the sort below reorders chilid itself.
						chai = .fams(i).chilid
						Dim k, split As Integer, tmps As String
						' Selection-style sort into descending string order over slots 1 to the
						' array's upper bound, which may extend beyond chilcnt.
						For j = 1 To chai.GetUpperBound(0) - 1
							
							For k = j + 1 To chai.GetUpperBound(0)
								If chai(k) > chai(j) Then
									tmps = chai(k)
									chai(k) = chai(j)
									chai(j) = tmps
								End If
							Next k
						Next j
						
						Dim chilids As String
						chilids = ""
						For split = 1 To chai.GetUpperBound(0)
							' For children "I1" and "I3", the key becomes " chil I3 chil I1"
							' whatever their record order, so families with the same child set
							' produce the same key.
							chilids = chilids & " chil " & chai(split)
						Next split
						.nopartssl.add(chilids, .fams(i).id)
					End If
				End If
			Next i
		End With
	End Sub
	
End Class
