' Settles conflicting values while duplicate GEDCOM persons or families are merged, and removes
' flagged record blocks. addvaluetouse finds out which of two values, or a typed value, to keep.
' It takes that choice from a matching saved choice in the choices XML or asks through the dupl2
' dialog. It then adds the kept value as a record to the merged person or family, and puts the
' values marked for a note into one extra record at position 0. removebyblock deletes every
' level-1 record whose scan mark is 99 when all its sub-records are also marked 99, and keeps the
' record and mark arrays aligned.
Imports gedcompare_7._3.commonconstandstrucs

Partial Friend Module subs_misc


    ''' <summary>
    ''' Returns False when automatic mode 4 skips the question or the dialog ends without
    ''' dups2.merged set; otherwise returns True after adding records to hulppers when fampers is
    ''' "pers", or to hulpfams. fampers is compared case-insensitively.
    ''' </summary>
    Function addvaluetouse(ByVal hoofditem As Int32, ByVal fampers As String, ByVal subitem As Int32, _
                           ByVal id1 As String, ByVal id2 As String, ByVal item1 As Object, ByVal item2 As Object, _
                           ByRef hulpfams As gedcomset.famrecords, ByRef hulppers As gedcomset.persrecords, ByVal dsn As Integer, _
                           Optional ByVal pos As Integer = 0) As Boolean


        ' A fresh dialog is built on each call. Saved choices are read into its Dataset21 only
        ' when a choices file name is set, so the lookup below finds nothing without one.
        dups2 = New dupl2

        If filenamekeuzes <> "" Then dups2.Dataset21.ReadXml(filenamekeuzes)
        Dim merged As Boolean = True
        Dim eigenworded

        Dim selekt As DataRow()
        Dim hulp As gedcomrec
        Dim header As String

        Dim manualmerged As Integer = 0
        Dim actie1, actie2, actie3 As String
        Dim eigeninvoer2 As String
        Dim form3 As Form



        If fampers.ToLower = "fams" Then
            header = "Bij het samenvoegen van de relaties tussen " + vbCrLf + vbCrLf +
              gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(id1)).expid(dsn) + vbCrLf +
              "en " + vbCrLf +
              gsets.dc(dsn).fams(gsets.dc(dsn).decodefamsnum(id2)).expid(dsn) + vbCrLf + " " + vbCrLf + "is niet " +
              "duidelijk welke keuze moet worden gemaakt. Geef daarom hieronder op welke waarde u wilt gebruiken"
        ElseIf fampers.ToLower = "pers" Then
            header = "Bij het samenvoegen van de personen " + vbCrLf + vbCrLf +
                gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(id1)).expname + vbCrLf +
                "en " + vbCrLf +
                gsets.dc(dsn).pers(gsets.dc(dsn).decodepersnum(id2)).expname + vbCrLf + " " + vbCrLf + "is niet " +
                "duidelijk welke keuze moet worden gemaakt. Geef daarom hieronder op welke waarde u wilt gebruiken"

        Else
            ' For any other fampers value only this message is shown; header stays Nothing and the
            ' code carries on.
            MsgBox("foute aanroep" + vbCrLf + Environment.StackTrace)
        End If

        dups2.dsn = dsn
        dups2.taglevel1 = hoofditem
        dups2.taglevel2 = subitem
        dups2.Header.Text = header
        dups2.TextBox1.Text = item1.ToString
        dups2.TextBox1.Enabled = False
        dups2.TextBox2.Enabled = False

        dups2.TextBox2.Text = item2.ToString
        dups2.TextBox3.Text = ""

        dups2.item2 = item2

        dups2.eigeninvoer = ""
        ' Mid from position 2 drops the first character of the gedtags enum name, giving the tag
        ' text used for the labels and the saved-choice search.
        Dim zoektag1 As String = Mid(System.Enum.GetName(GetType(gedtags), dups2.taglevel1), 2)
        Dim zoektag2 As String = Mid(System.Enum.GetName(GetType(gedtags), dups2.taglevel2), 2)
        Dim zoekhulp As String
        ' When the subitem is the _weggooien member, the second label is blanked and saved choices
        ' are searched under the main tag instead.
        If zoektag2 = "_weggooien" Then
            zoektag2 = " "
            zoekhulp = zoektag1
        Else
            zoekhulp = zoektag2
        End If
        dups2.Label1.Text = zoektag1
        dups2.Label3.Text = zoektag2

        dups2.Text = "GEDCOMpare 7.6" + taalfile.getvalue("_manualsel")

        dups2.Refresh()

        dups2.ComboBox1.Items.Clear()
        dups2.ComboBox1.Items.Add("gebruiken")
        dups2.ComboBox1.Items.Add("weggooien")
        dups2.ComboBox1.Items.Add("notitie maken")
        ' By default both values are only noted and the own-input field has no action, so an
        ' unchanged dialog keeps no value.
        dups2.ComboBox1.SelectedItem = "notitie maken"
        dups2.ComboBox2.Items.Clear()
        dups2.ComboBox2.Items.Add("gebruiken")
        dups2.ComboBox2.Items.Add("weggooien")
        dups2.ComboBox2.Items.Add("notitie maken")
        dups2.ComboBox2.SelectedItem = "notitie maken"
        dups2.ComboBox3.Items.Clear()
        dups2.ComboBox3.Items.Add(" ")
        dups2.ComboBox3.Items.Add("gebruiken")
        dups2.ComboBox3.Items.Add("notitie maken")
        dups2.ComboBox3.SelectedItem = " "
        Dim t1 As String = dups2.TextBox1.Text.Clone
        Dim t2 As String = dups2.TextBox2.Text.Clone
        Dim tx As String
        ' Order the two values so the larger string comes first. The key for saved choices is then
        ' the same whichever duplicate is passed as id1, and both text boxes and the two values
        ' are swapped to match, so the action beside a text box applies to the value it shows.
        If t1 < t2 Then
            tx = t2
            t2 = t1
            t1 = tx
            dups2.TextBox1.Text = t1.Clone
            dups2.TextBox2.Text = t2.Clone
            tx = item1 : item1 = item2 : item2 = tx
        End If
        dubsinquote(t1)
        dubsinquote(t2)

        eigenworded = False

        ' Saved choices are consulted only for tags listed in tagmetrules. The underscores on both
        ' sides keep one tag name from matching inside a longer one.
        If InStr(tagmetrules, "_" + zoekhulp + "_") > 0 Then

            dups2.Selectstring = "tag='" + zoekhulp + "' and  value1='" + t1 + "' and value2='" + t2 + "'"

            ' The filter uses the ordered copies after dubsinquote, and only the first matching
            ' row is used.
            selekt = dups2.Dataset21.handmatige_keuzes.Select(dups2.Selectstring)
            If selekt.Length > 0 Then

                dups2.TextBox3.Text = selekt(0).Item("eigen invoer")
                dups2.ComboBox1.SelectedItem = selekt(0).Item("actie1")
                dups2.ComboBox2.SelectedItem = selekt(0).Item("actie2")
                dups2.ComboBox3.SelectedItem = selekt(0).Item("actie3")
                ' Only a row marked "ja" skips the dialog; any other saved row just pre-fills the
                ' dialog's fields.
                If selekt(0).Item("gebruik bij merge") = "ja" Then
                    dups2.merged = True
                    eigenworded = True
                End If
            End If

        End If


        If Not eigenworded Then

            If procopt_automatic_merge = 4 Then
                Return False
            End If
            dups2.RadioButton2.Visible = True
            form3 = dups2
            dodialog(form3)
            ' The result is read from the form handed back by dodialog.
            dups2 = DirectCast(form3, dupl2)
        End If
        If Not dups2.merged Then Return False

        actie1 = dups2.ComboBox1.SelectedItem
        actie2 = dups2.ComboBox2.SelectedItem
        actie3 = dups2.ComboBox3.SelectedItem

        eigeninvoer2 = dups2.TextBox3.Text
        ' A subitem of 0 means the value belongs to the main tag itself at level 1; otherwise it
        ' is a level-2 line under it. CByte throws an OverflowException for a tag outside 0–255.
        hulp.level = 2
        If subitem = 0 Then
            hulp.level = 1
            hulp.tag = CByte(hoofditem)
        Else
            hulp.tag = CByte(subitem)
        End If



        ' Only the first action set to "gebruiken" is applied, checked in the order value 1, value
        ' 2, own input, and own input counts only when it is not empty. For example, actie1
        ' "weggooien" with actie2 "gebruiken" adds item2 alone.
        If actie1 = "gebruiken" Then
            hulp.data = item1
            If fampers.ToLower = "pers" Then
                hulppers.recsadd(hulp, pos)
                pos += 1

            Else
                hulpfams.recsadd(hulp, pos)
                pos += 1
            End If
            manualmerged += 1

        ElseIf actie2 = "gebruiken" Then
            hulp.data = item2
            If fampers.ToLower = "pers" Then
                hulppers.recsadd(hulp, pos)
                pos += 1
            Else
                hulpfams.recsadd(hulp, pos)
                pos += 1
            End If
            manualmerged += 1

        ElseIf actie3 <> Nothing AndAlso actie3 = "gebruiken" AndAlso eigeninvoer2 <> "" Then
            hulp.data = dups2.TextBox3.Text
            If fampers.ToLower = "pers" Then
                hulppers.recsadd(hulp, pos)
                pos += 1
            Else
                hulpfams.recsadd(hulp, pos)
                pos += 1
            End If
            manualmerged += 1

        End If

        ' Starts the Dutch note text that lists the options left out of the merge, naming the main
        ' tag and, when present, the subitem tag.
        hulp.data = "De volgende optie(s) voor het item " + Mid(System.Enum.GetName(GetType(gedtags), hoofditem), 2)
        If subitem <> 0 Then hulp.data = hulp.data + ", " + Mid(System.Enum.GetName(GetType(gedtags), subitem), 2)
        hulp.data = hulp.data + " is/zijn niet gebruikt bij het samenvoegen van meerdere exemplaren: "
        hulp.tag = 168

        ' A choice whose action cell was left empty in the grid has no action for that value.
        If Not actie1 Is Nothing AndAlso actie1.ToLower = "notitie maken" Then
            hulp.data = hulp.data + ("""" + item1 + """")
        End If
        If Not actie2 Is Nothing AndAlso actie2.ToLower = "notitie maken" Then
            hulp.data = hulp.data + (", """ + item2 + """")
        End If
        If Not actie3 Is Nothing AndAlso actie3.ToLower = "notitie maken" AndAlso eigeninvoer2 <> "" Then
            hulp.data = hulp.data + ". " + """" + eigeninvoer2 + """"

        End If

        ' If no option was marked for a note, the text still ends with ": " and no record is
        ' added. Otherwise the note goes in at position 0, ahead of the value added at pos.
        If Not hulp.data.EndsWith(": ") Then

            If fampers.ToLower = "pers" Then
                hulppers.recsadd(hulp, 0)
            Else
                hulpfams.recsadd(hulp, 0)
            End If
            manualmerged += 1

        End If
        If Not merged Then
            MsgBox("nomerge")
        End If

        Return merged

    End Function

    ''' <summary>
    ''' Removes each block made of a level-1 record and its deeper records when every mark in
    ''' scanresult for that block is 99. Records at or after index 1 are checked.
    ''' </summary>
    Sub removebyblock(ByRef recsarray() As gedcomrec, ByRef scanresult() As Int32)

        Dim a As Int32


        ' The For bound is fixed when the loop starts, but the arrays shrink as blocks are
        ' removed, so the guard on the next line stops indexing past the new end.
        For a = 1 To recsarray.GetUpperBound(0)
            If a > recsarray.GetUpperBound(0) Then Exit For
            If recsarray(a).level = 1 And scanresult(a) = 99 Then

                Dim b As Int32
                Dim OK As Boolean = True
                b = a + 1
                ' b ends on the first record after the block, which is either the next level-1
                ' record or one past the end of the array.
                While b <= recsarray.GetUpperBound(0) AndAlso recsarray(b).level > 1
                    If scanresult(b) <> 99 Then
                        OK = False
                        Exit While
                    End If
                    b += 1
                End While
                If OK Then
                    ' The loop runs b − a times, each time removing at index a. For example, with
                    ' a level-1 record at 3, sub-records at 4 and 5 and the next level-1 record at
                    ' 6, it runs for b = 6, 5, 4 and removes three records.
                    For b = b To a + 1 Step -1
                        removegedcomrec(recsarray, a)
                        removeint32(scanresult, a, -1, 1)
                    Next
                    ' Restarts the scan at index 1 after the Next, because the removals have
                    ' shifted every later index.
                    a = 0
                End If
            End If

        Next

    End Sub
End Module
