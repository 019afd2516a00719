Imports System.Windows.Forms
''' <summary>
''' The screens' jobs: each screen is made and shown as the program does and its
''' buttons are pressed as a user does, mostly on scr_family.ged (three generations Bakker, the
''' living Lisa, the unrelated Kees Vos).
''' </summary>
Public Class ScreenTests
    Private Shared Sub ReadFamily(Optional file As String = "scr_family.ged")
        StartProgram()
        Module1.menu1.activeoption = 0
        cDeclares.sizenow = New Drawing.Size(800, 580)
        ReadFile(file)
    End Sub

    ''' <summary>
    ''' Shows form with dodialog; once it is up, activates it, runs work and presses button (which
    ''' closes it). Other dialogs go to answer. A failure of work is thrown after the form closed.
    ''' </summary>
    Private Shared Sub OnScreen(form As Form, work As Action, button As Button, Optional answer As Func(Of Form, Boolean) = Nothing)
        Dim failure As Exception = Nothing
        WithAnswers(Sub() dodialog(form), Function(f)
            If f IsNot form Then Return answer IsNot Nothing AndAlso answer(f)
            Later(f, Sub()
                Try
                    Activate(f) : work()
                Catch ex As Exception
                    failure = ex
                End Try
                button.PerformClick()
            End Sub)
            Return True
        End Function)
        ' Left to the finalizer at the end of the run, a form that owned a dialog fails in its
        ' layout and the run ends with an error.
        form.Dispose()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
    End Sub

    ''' <summary>Runs act once the dialog f is up.</summary>
    Private Shared Sub Later(f As Form, act As Action)
        f.BeginInvoke(New MethodInvoker(Sub() act()))
    End Sub

    ''' <summary>
    ''' Raises the Activated event of f as a window manager does (the tests run without one); the
    ''' screens do their set-up there.
    ''' </summary>
    Private Shared Sub Activate(f As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>The ids of the persons of set 1 whose filtered mark is set.</summary>
    Private Shared Function Marked() As String()
        Dim s = Module1.gsets.dc(1)
        Return Enumerable.Range(1, s.numpersons).Where(Function(i) s.pers(i).filtered).Select(Function(i) s.pers(i).id).ToArray()
    End Function

    Private Shared Function Ids(g As DataGridView, Optional col As String = "id") As String()
        Return g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(col).Value)).ToArray()
    End Function

    Private Shared Sub Choose(l As screen_perslist, id As String)
        l.DataGridView1.CurrentCell = l.DataGridView1.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("id").Value = id).Cells("naam")
    End Sub

    ''' <summary>
    ''' Answers the message box f with Yes or No once it is up; never Yes to stopprog's question
    ''' (its caption is the program's name), which would end the run.
    ''' </summary>
    Private Shared Function Answer(f As Form, yes As Boolean) As Boolean
        Dim text = If(yes AndAlso f.Text <> "GEDCOMpare 7.6", "Yes", "No")
        Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = text)
        If b Is Nothing Then Return False
        Later(f, AddressOf b.PerformClick)
        Return True
    End Function

    ''' <summary>Names a copy of scr_keuzes.GXL in the working folder as the choices file.</summary>
    Private Shared Function ChoicesFile(name As String) As String
        StartProgram()
        cDeclares.sizenow = New Drawing.Size(800, 580)
        Dim gxl = Path.Combine(workdir, name)
        File.Copy(DataFile("scr_keuzes.GXL"), gxl, True)
        cDeclares.filenamekeuzes = gxl
        Return gxl
    End Function

    ''' <summary>Types value in the cell col of row n of the grid as a user does.</summary>
    Private Shared Sub Edit(g As DataGridView, n As Integer, col As String, value As String)
        g.CurrentCell = g.Rows(n).Cells(col)
        g.BeginEdit(True)
        g.EditingControl.Text = value
        g.EndEdit()
    End Sub

    ' updatekeuzes (shown by Continue when a choices file is named) lists the rows of the .GXL
    ' file; a value edited in the grid is saved by "Gegevens gebruiken".
    <Fact>
    Public Sub UpdatekeuzesShowsAndSavesTheChoicesFile()
        Dim gxl = ChoicesFile("scr_keuzes.GXL")
        Dim shown As String() = Nothing
        Try
            Module1.keuzes = New updatekeuzes
            Dim grid As DataGridView = Module1.keuzes.C1FlexGrid1
            OnScreen(Module1.keuzes, Sub()
                shown = Ids(grid, "value1")
                grid.CurrentCell = grid.Rows(1).Cells("gebruik bij inlezen")
                grid.BeginEdit(True)
                grid.EditingControl.Text = "ja"
                ' The user's click on the button takes the focus from the grid.
                Module1.keuzes.Button1.Select()
            End Sub, Module1.keuzes.Button1)
        Finally
            cDeclares.filenamekeuzes = ""
        End Try
        Assert.Equal({"bakker", "Zwolle"}, shown)
        Dim ds As New dataset2
        ds.ReadXml(gxl)
        Assert.Equal({"ja", "ja"}, ds.handmatige_keuzes.Rows.Cast(Of Data.DataRow).Select(Function(r) r("gebruik bij inlezen")))
        ' "Wijzigingen terugzetten" drops what was changed in the grid: as the form closes,
        ' tagmetrules gets the tags of the file, not a tag typed there.
        Assert.Equal("_OCCU__PLAC_", ClosedTags(gxl, Sub(grid)
            grid.Focus()
            Edit(grid, 0, "tag", "DEAT")
            Module1.keuzes.Button2.Select()
        End Sub))
        ' Closed with the window's own button after a row was deleted (the Delete key), the form
        ' closes and lists the tags of the rows left.
        Assert.Equal("_PLAC_", ClosedTags(gxl, Sub(grid)
            grid.Focus()
            grid.CurrentCell = grid.Rows(0).Cells("tag")
            grid.Rows(0).Selected = True
            GetType(DataGridView).GetMethod("ProcessDeleteKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {Keys.Delete})
            Module1.keuzes.Close()
        End Sub))
    End Sub

    ''' <summary>
    ''' The tags updatekeuzes on the choices file gxl leaves in tagmetrules as it closes, after work
    ''' in its grid and then "Wijzigingen terugzetten".
    ''' </summary>
    Private Shared Function ClosedTags(gxl As String, work As Action(Of DataGridView)) As String
        cDeclares.filenamekeuzes = gxl : cDeclares.tagmetrules = ""
        Try
            Module1.keuzes = New updatekeuzes
            Dim grid As DataGridView = Module1.keuzes.C1FlexGrid1
            OnScreen(Module1.keuzes, Sub() work(grid), Module1.keuzes.Button2)
        Finally
            cDeclares.filenamekeuzes = ""
        End Try
        Return cDeclares.tagmetrules
    End Function

    ' A choices row marked "gebruik bij inlezen" is applied when the next file is read
    ' (execeerderekeuzes): Hendrik's occupation "backer" becomes "bakker".
    <Fact>
    Public Sub ChoicesFileIsAppliedOnTheNextRead()
        StartProgram()
        cDeclares.filenamekeuzes = DataFile("scr_keuzes.GXL")
        ' As screen_files loads a choices file named there.
        Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
        Module1.dups2.Dataset21.ReadXml(cDeclares.filenamekeuzes, Data.XmlReadMode.IgnoreSchema)
        Try
            ReadFamily()
        Finally
            cDeclares.filenamekeuzes = ""
            Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
        End Try
        Dim s = Module1.gsets.dc(1)
        Assert.Contains(s.pers(s.decodepersnum("@I3@", False)).recs, Function(r) r.tag = gedtags.TOCCU AndAlso r.data = "bakker")
    End Sub

    ' During an interactive merge getdupl_optsnew writes the two persons to displaydetails.html;
    ' screen_dispdiv shows that page and hands back the option chosen there.
    <Fact>
    Public Sub DispdivShowsTheTwoPersonsAndHandsBackTheChoice()
        ReadFamily()
        Dim keep = cDeclares.procopt_automatic_merge
        cDeclares.procopt_automatic_merge = 0
        Dim page As String = Nothing, ans As Integer
        Try
            WithAnswers(Sub() ans = getdupl_optsnew("Dubbel?", {"", "samenvoegen", "niet samenvoegen"}, "pduplopts", 0, Nothing, Nothing, "person", False, 3, 5, True, "pers", 1), Function(f)
                Dim d = TryCast(f, screen_dispdiv)
                If d Is Nothing Then Return False
                Later(f, Sub()
                    Activate(f)
                    If d.ieForHosting IsNot Nothing Then page = d.ieForHosting.Text
                    d.RadioButton2.Checked = True
                    d.Button2.PerformClick()
                End Sub)
                Return True
            End Function)
        Finally
            cDeclares.procopt_automatic_merge = keep
        End Try
        Assert.Equal(2, ans)
        Assert.Contains("Hendrik", page)
        Assert.Contains("Johan", page)
    End Sub

    ' getparameter asks its question with the options of the language file in screen_opts_conv,
    ' hands back the option checked there and stores it in gedcompare.ini; the next call starts
    ' with the stored option checked.
    <Fact>
    Public Sub GetparameterHandsBackAndStoresTheChosenOption()
        StartProgram()
        Dim shown As String = Nothing, checkedfirst As Boolean = True
        Dim answer = Function(f As Form)
            Dim o = TryCast(f, screen_opts_conv)
            If o Is Nothing Then Return False
            If shown Is Nothing Then shown = o.option2.Text : o.option2.Checked = True Else checkedfirst = o.option2.Checked
            Later(f, AddressOf o.Button2.PerformClick)
            Return True
        End Function
        Dim question As String = "", options() As String = Nothing, value As Integer = 0, ans As Integer
        WithAnswers(Sub() ans = getparameter("multimedtooutput", value, question, options, 1), answer)
        Assert.Equal(2, ans)
        Assert.StartsWith("&2: Nee", shown)
        Dim ini = File.ReadAllLines(Path.Combine(workdir, "gedcompare.ini"))
        Assert.Equal("2", ini(Array.IndexOf(ini, "multimedtooutput") + 1))
        value = 0
        WithAnswers(Sub() ans = getparameter("multimedtooutput", value, question, options, 1), answer)
        Assert.True(checkedfirst)
        Assert.Equal(2, ans)
    End Sub

    ' addvaluetouse asks in dupl2 which of two values to keep; the user keeps the one shown first
    ' ("mulder", passed second). The choice, to be used at later merges too, is saved as a
    ' "handmatige keuzes" row in the .GXL file, and the next conflict with the same values is
    ' settled by it without asking.
    <Fact>
    Public Sub Dupl2ChoiceIsSavedAndReused()
        ReadFamily()
        Dim gxl = Path.Combine(workdir, "scr_dupl2.GXL")
        File.WriteAllText(gxl, "<dataset2 />")
        cDeclares.filenamekeuzes = gxl
        Dim asked = 0
        Dim merged As gedcomset.persrecords = Nothing
        Dim answer = Function(f As Form)
            Dim d = TryCast(f, dupl2)
            If d Is Nothing Then Return False
            asked += 1
            d.ComboBox1.SelectedItem = "gebruiken" : d.ComboBox2.SelectedItem = "weggooien"
            d.RadioButton2.Checked = True
            Later(f, AddressOf d.Button1.PerformClick)
            Return True
        End Function
        Try
            For i = 1 To 2
                Dim ok As Boolean
                WithAnswers(Sub() ok = addvaluetouse(gedtags.TOCCU, "pers", 0, "@I3@", "@I5@", "molenaar", "mulder", Nothing, merged, 1), answer)
                Assert.True(ok)
            Next
        Finally
            cDeclares.filenamekeuzes = ""
        End Try
        Assert.Equal(1, asked)
        Assert.Equal({"mulder", "mulder"}, merged.recs.Where(Function(r) r.tag = gedtags.TOCCU).Select(Function(r) r.data))
        Dim ds As New dataset2
        ds.ReadXml(gxl)
        Dim row = ds.handmatige_keuzes.Rows(0)
        Assert.Equal({"OCCU", "mulder", "molenaar", "gebruiken", "weggooien", "ja"}, {row("tag"), row("value1"), row("value2"), row("actie1"), row("actie2"), row("gebruik bij merge")})
    End Sub

    ' getmultopt shows the items in Screen_multopt and returns the one picked.
    <Fact>
    Public Sub GetmultoptReturnsThePickedItem()
        StartProgram()
        Dim ans As Integer
        WithAnswers(Sub() ans = getmultopt("Welke?", {"", "een", "twee", "drie"}), Function(f)
            If f IsNot Module1.multopt Then Return False
            Activate(f)
            Module1.multopt.ListBox1.SelectedIndex = 2
            Later(f, AddressOf Module1.multopt.Button2.PerformClick)
            Return True
        End Function)
        Assert.Equal(2, ans)
    End Sub

    ' activatelanguage gives a screen's controls the texts of the language file; a key the file
    ' lacks is asked in screen_vertaal and the answer is saved to the file.
    <Fact>
    Public Sub ActivatelanguageTakesTextsFromTheFileAndAsksForAMissingOne()
        StartProgram()
        Dim keep = cDeclares.filenametaal
        Dim taal = Path.Combine(workdir, "lang.scr.ini")
        Dim lines = File.ReadAllLines(keep.Replace("\", "/")).ToList()
        lines(lines.IndexOf("screen_filter.label1") + 1) = "Privacyfilter instellen"
        lines.RemoveRange(lines.IndexOf("screen_filter.button1"), 2)
        lines(0) = (CInt(lines(0)) - 1).ToString
        File.WriteAllLines(taal, lines)
        cDeclares.filenametaal = taal
        Dim form As New screen_filter, asked As String = Nothing
        Try
            WithAnswers(Sub() activatelanguage(form, cDeclares.taalnaam), Function(f)
                If f IsNot Module1.vertaal Then Return False
                asked = Module1.vertaal.input.Text
                Later(f, Sub()
                    Activate(f)
                    Module1.vertaal.Output.Text = """&Akkoord"""
                    Module1.vertaal.Button2.PerformClick()
                End Sub)
                Return True
            End Function)
        Finally
            cDeclares.filenametaal = keep
        End Try
        Assert.Equal("Privacyfilter instellen", form.Label1.Text)
        Assert.Equal("""&OK""", asked)
        Assert.Equal("&Akkoord", form.Button1.Text)
        lines = File.ReadAllLines(taal).ToList()
        Assert.Equal("&Akkoord", lines(lines.IndexOf("screen_filter.button1") + 1))
    End Sub

    ' The person list shows the persons of set 1; search by first and last name selects the person.
    <Fact>
    Public Sub PersonListSearchFindsAPersonByName()
        ReadFamily()
        Dim l = New screen_perslist, rows As String() = Nothing, found As String = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            rows = Ids(l.DataGridView1)
            l.TextBox1.Text = "Hendrik" : l.TextBox2.Text = "Bakker"
            l.Button1.PerformClick()
            found = l.DataGridView1.CurrentRow.Cells("id").Value
        End Sub, l.Button7)
        Assert.Equal(7, rows.Length)
        Assert.Equal("@I3@", found)
    End Sub

    ' Details of the chosen person (screen_details) show the person's data.
    <Fact>
    Public Sub PersonDetailsShowThePersonsData()
        ReadFamily()
        Dim l = New screen_perslist, text As String = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            Choose(l, "@I3@")
            l.Button2.PerformClick()
        End Sub, l.Button7, Function(f)
            Dim d = TryCast(f, screen_details)
            If d Is Nothing Then Return False
            text = d.TextBox1.Text
            d.Button1.PerformClick()
            Return True
        End Function)
        Assert.Contains("NAME Hendrik/Bakker/", text)
        Assert.Contains("DATE 12 Mar 1850", text)
        Assert.Contains("FAMS  Verwijzing naar het eigen gezin", text)
    End Sub

    ' The family list, opened from the person list, shows the families with the partners' names;
    ' search by a partner's name selects the family.
    <Fact>
    Public Sub FamilyListShowsAndFindsTheFamilies()
        ReadFamily()
        Dim l = New screen_perslist, shown As New List(Of String), found As String = Nothing
        Module1.perslist = l
        OnScreen(l, Sub() l.Button4.PerformClick(), l.Button7, Function(f)
            Dim fl = TryCast(f, screen_famslist)
            If fl Is Nothing Then Return False
            For Each r As DataGridViewRow In fl.DataGridView1.Rows
                If Not r.IsNewRow Then shown.Add(r.Cells("id").Value & " " & r.Cells("man").Value & " + " & r.Cells("vrouw").Value)
            Next
            fl.TextBox1.Text = "Hendrik" : fl.TextBox2.Text = "Bakker"
            fl.Button1.PerformClick()
            found = fl.DataGridView1.CurrentRow.Cells("id").Value
            fl.Button3.PerformClick()
            Return True
        End Function)
        Assert.Equal({"@F1@ Gerrit Bakker + Grietje Smit", "@F2@ Hendrik Bakker + Anna Vos", "@F3@ Johan Bakker + "}, shown)
        Assert.Equal("@F2@", found)
    End Sub

    ' OK on screen_filter with its default settings marks the persons born less than 100 or dead
    ' less than 50 years ago: Lisa (1985) and Johan (died 1990), and Kees, whose only date is an
    ' unreadable death date. The person list of option 5 shows these marks and inverts them.
    <Fact>
    Public Sub PrivacyFilterMarksRecentPersonsAndTheListInvertsThem()
        ReadFamily()
        Module1.privacy = New screen_filter
        OnScreen(Module1.privacy, Sub()
        End Sub, Module1.privacy.Button1)
        Assert.Equal({"@I5@", "@I6@", "@I7@"}, Marked())
        Module1.menu1.activeoption = 5
        Dim l = New screen_perslist, shown As String() = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            shown = l.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) CBool(r.Cells("gemarkeerd").Value)).Select(Function(r) CStr(r.Cells("id").Value)).ToArray()
            l.Button6.PerformClick()
        End Sub, l.Button7)
        Assert.Equal({"@I5@", "@I6@", "@I7@"}, shown)
        Assert.Equal({"@I1@", "@I2@", "@I3@", "@I4@"}, Marked())
    End Sub

    ' With only the marriage criterion ticked, the families married less than 75 years ago are
    ' hidden with their partners and children, also where a partner has no death record (F1 2001,
    ' F3 1955); F2 (1920) is not.
    <Fact>
    Public Sub PrivacyFilterHidesRecentMarriagesWithALivingPartner()
        ReadFamily("flt_marr.ged")
        Dim p = New screen_filter
        Module1.privacy = p
        OnScreen(p, Sub()
            p.procopt_filterborn.Checked = False : p.procopt_filterdead.Checked = False
        End Sub, p.Button1)
        Assert.Equal({"@I1@", "@I2@", "@I3@", "@I6@", "@I7@"}, Marked())
    End Sub

    ' Verwijderen in the person list removes the chosen person once the user says yes; the persons
    ' after it are still found by their id.
    <Fact>
    Public Sub PersonListDeletesAPerson()
        ReadFamily()
        Dim l = New screen_perslist, rows As String() = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            Choose(l, "@I4@")
            l.Button3.PerformClick()
            rows = Ids(l.DataGridView1)
        End Sub, l.Button7, Function(f)
            Dim yes = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
            If yes Is Nothing Then Return False
            Later(f, AddressOf yes.PerformClick)
            Return True
        End Function)
        Assert.Equal({"@I1@", "@I2@", "@I3@", "@I5@", "@I6@", "@I7@"}, rows)
        ' gedcomset is a structure: a copy taken before the removal keeps the old persons.
        Dim s = Module1.gsets.dc(1)
        Assert.Equal(6, s.numpersons)
        Assert.Equal("@I5@", s.pers(s.decodepersnum("@I5@", False)).id)
    End Sub

    ' Option 7: marking Johan in the person list with "met voorouders" marks him with his parents,
    ' grandparents and child (addtosplit), not the unrelated Kees.
    <Fact>
    Public Sub Option7MarksAPersonWithAncestors()
        ReadFamily()
        Module1.menu1.activeoption = 7
        Dim l = New screen_perslist
        Module1.perslist = l
        OnScreen(l, Sub()
            Choose(l, "@I5@")
            l.CheckBox1.Checked = True
            l.Button5.PerformClick()
        End Sub, l.Button7)
        Assert.Equal({"@I1@", "@I2@", "@I3@", "@I4@", "@I5@", "@I6@"}, Marked())
    End Sub

    ' Afsluiten, the button or the Bestand menu's, asks whether to stop the program; after "No"
    ' the menu stays open.
    <Fact>
    Public Sub MenuAfsluitenNoKeepsTheMenuOpen()
        StartProgram()
        cDeclares.sizenow = New Drawing.Size(800, 580)
        Dim menu As New screen_menu, result As DialogResult = DialogResult.Abort, open As Boolean
        WithAnswers(Sub() dodialog(menu), Function(f)
            If f IsNot menu Then
                If Not Answer(f, False) Then f.Close()
                Return True
            End If
            Later(f, Sub()
                Activate(f)
                menu.Button2.PerformClick()
                menu.MnuExit.PerformClick()
                open = menu.Visible
                result = menu.DialogResult
                menu.Close()
            End Sub)
            Return True
        End Function)
        menu.Dispose()
        Assert.True(open)
        Assert.Equal(DialogResult.None, result)
    End Sub

    ' Deleting Hendrik in the person list also drops the lines of the families that point to him;
    ' the family list, searched by his name, finds no family and goes on. Deleting his family F2
    ' there drops Anna's FAMS and Johan's FAMC to it. A resolve then makes neither again.
    <Fact>
    Public Sub DeletingInTheListsDropsTheLinks()
        ReadFamily()
        Dim l = New screen_perslist, fl As screen_famslist = Nothing, shown As New List(Of String), failure As Exception = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            l.TextBox1.Text = "Hendrik" : l.TextBox2.Text = "Bakker"
            l.Button1.PerformClick()
            Choose(l, "@I3@")
            l.Button3.PerformClick()
            l.Button4.PerformClick()
        End Sub, l.Button7, Function(f)
            If TypeOf f IsNot screen_famslist Then Return Answer(f, True)
            fl = f
            Later(f, Sub()
                Try
                    For Each r As DataGridViewRow In fl.DataGridView1.Rows
                        If Not r.IsNewRow Then shown.Add(r.Cells("id").Value & " " & r.Cells("man").Value & " " & r.Cells("kinderen").Value)
                    Next
                    fl.TextBox1.Text = "Hendrik" : fl.TextBox2.Text = "Bakker"
                    fl.Button1.PerformClick()
                    fl.DataGridView1.CurrentCell = fl.DataGridView1.Rows(1).Cells("man")
                    fl.Button2.PerformClick()
                Catch ex As Exception
                    failure = ex
                End Try
                fl.Button3.PerformClick()
            End Sub)
            Return True
        End Function)
        ' The family list owned the message boxes; left to the finalizer it fails.
        fl.Dispose()
        Assert.Null(failure)
        Assert.Equal({"@F1@ Gerrit Bakker 0", "@F2@  1", "@F3@ Johan Bakker 1"}, shown)
        fread.resolverefsfase1(1, False)
        Dim s = Module1.gsets.dc(1)
        Assert.Equal({"@I1@", "@I2@", "@I4@", "@I5@", "@I6@", "@I7@"}, s.pers.Skip(1).Select(Function(p) p.id))
        Assert.Equal({"@F1@", "@F3@"}, s.fams.Skip(1).Select(Function(p) p.id))
        Assert.DoesNotContain(s.fams.Skip(1).SelectMany(Function(p) p.recs.Skip(1)), Function(r) r.data = "@I3@")
        Assert.DoesNotContain(s.pers.Skip(1).SelectMany(Function(p) p.recs.Skip(1)), Function(r) r.data = "@F2@")
    End Sub

    ' The date columns of both lists sort by date, also where the dates are written differently.
    <Fact>
    Public Sub ListsSortTheirDateColumnsByDate()
        ReadFamily("scr_sort.ged")
        Dim l = New screen_perslist, persons As String() = Nothing, families As String() = Nothing
        Module1.perslist = l
        OnScreen(l, Sub()
            l.DataGridView1.Sort(l.DataGridView1.Columns("geboren"), System.ComponentModel.ListSortDirection.Ascending)
            persons = Ids(l.DataGridView1)
            l.Button4.PerformClick()
        End Sub, l.Button7, Function(f)
            Dim fl = TryCast(f, screen_famslist)
            If fl Is Nothing Then Return False
            fl.DataGridView1.Sort(fl.DataGridView1.Columns("huwelijk"), System.ComponentModel.ListSortDirection.Ascending)
            families = Ids(fl.DataGridView1)
            fl.Button3.PerformClick()
            Return True
        End Function)
        Assert.Equal({"@I3@", "@I1@", "@I2@"}, persons)
        Assert.Equal({"@F2@", "@F1@"}, families)
    End Sub

    ' OK in screen_opts_conv, or its close box, with no option checked keeps the question open;
    ' the option then checked is handed back.
    <Fact>
    Public Sub OptionDialogWaitsForAnOption()
        StartProgram()
        Dim answer As Integer = 0, open As Boolean
        WithAnswers(Sub() getconvprocopt(answer, "Welke?", "een", "twee"), Function(f)
            Dim o = TryCast(f, screen_opts_conv)
            If o Is Nothing Then Return False
            Later(f, Sub()
                o.Button2.PerformClick()
                o.Close()
                open = o.Visible
                o.option2.Checked = True
                o.Button2.PerformClick()
            End Sub)
            Return True
        End Function)
        Assert.True(open)
        Assert.Equal(2, answer)
    End Sub

    ' What is changed in updatekeuzes is used by what follows: the read keeps Hendrik's occupation
    ' "backer" as the row for it is no longer used at reading, and a row added with some cells
    ' left empty settles a conflict at a merge without asking.
    <Fact>
    Public Sub ChoicesChangedInTheGridAreUsedByTheReadAndTheMerge()
        Dim gxl = ChoicesFile("scr_grid.GXL")
        ' As screen_files loads the choices file named there before it opens the grid.
        Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
        Module1.dups2.Dataset21.ReadXml(gxl, Data.XmlReadMode.IgnoreSchema)
        Dim ok As Boolean, merged As gedcomset.persrecords = Nothing, asked = 0
        Try
            Module1.keuzes = New updatekeuzes
            Dim grid As DataGridView = Module1.keuzes.C1FlexGrid1
            OnScreen(Module1.keuzes, Sub()
                grid.Focus()
                grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells("tag")
                Dim n = grid.CurrentCell.RowIndex
                For Each c In {({"tag", "OCCU"}), ({"value1", "mulder"}), ({"value2", "molenaar"}), ({"actie1", "gebruiken"}), ({"gebruik bij merge", "ja"})}
                    Edit(grid, n, c(0), c(1))
                Next
                Edit(grid, 0, "gebruik bij inlezen", "nee")
                Module1.keuzes.Button1.Select()
            End Sub, Module1.keuzes.Button1)
            ReadFamily()
            WithAnswers(Sub() ok = addvaluetouse(gedtags.TOCCU, "pers", 0, "@I3@", "@I5@", "molenaar", "mulder", Nothing, merged, 1), Function(f)
                asked += 1
                Return False
            End Function)
        Finally
            cDeclares.filenamekeuzes = ""
            Module1.dups2.Dataset21.handmatige_keuzes.Rows.Clear()
        End Try
        Dim s = Module1.gsets.dc(1)
        Assert.Contains(s.pers(s.decodepersnum("@I3@", False)).recs, Function(r) r.tag = gedtags.TOCCU AndAlso r.data = "backer")
        Assert.True(ok)
        Assert.Equal(0, asked)
        Assert.Equal({"mulder"}, merged.recs.Where(Function(r) r.tag = gedtags.TOCCU).Select(Function(r) r.data))
    End Sub

    ''' <summary>
    ''' Opens updatekeuzes on a copy of scr_keuzes.GXL, runs work on its grid, saves with "Gegevens
    ''' gebruiken" and returns the number of rows saved.
    ''' </summary>
    Private Shared Function SavedRows(name As String, work As Action(Of DataGridView)) As Integer
        Dim gxl = ChoicesFile(name)
        Try
            Module1.keuzes = New updatekeuzes
            Dim grid As DataGridView = Module1.keuzes.C1FlexGrid1
            OnScreen(Module1.keuzes, Sub() work(grid), Module1.keuzes.Button1)
        Finally
            cDeclares.filenamekeuzes = ""
        End Try
        Dim ds As New dataset2
        ds.ReadXml(gxl)
        Return ds.handmatige_keuzes.Rows.Count
    End Function

    ' A new-row line entered and left empty, also after typing and Escape, adds no row to the
    ' choices file that "Gegevens gebruiken" saves.
    <Fact>
    Public Sub EmptyGridRowsAreNotSaved()
        Assert.Equal(2, SavedRows("scr_empty.GXL", Sub(grid)
            grid.Focus()
            For i = 1 To 2
                grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells("tag")
                grid.BeginEdit(True)
                grid.EditingControl.Text = "XY"
                grid.CancelEdit()
            Next
        End Sub))
    End Sub

    ' An edit in the grid is kept when its window is activated again (after the About box, say),
    ' and is saved with only the rows of the file.
    <Fact>
    Public Sub ReactivatedGridKeepsItsEditsAndSavesOnlyItsRows()
        Assert.Equal(2, SavedRows("scr_reload.GXL", Sub(grid)
            grid.Focus()
            Edit(grid, 1, "value1", "Kampen")
            Activate(Module1.keuzes)
            Module1.keuzes.Button1.Focus()
        End Sub))
        Dim ds As New dataset2
        ds.ReadXml(Path.Combine(workdir, "scr_reload.GXL"))
        Assert.Equal("Kampen", ds.handmatige_keuzes.Rows(1)("value1"))
    End Sub

    ' Rows typed in turn into the new-row line are each saved, also after an Escape in that line,
    ' which under Mono takes the focus to the form's first button until the next click in the grid.
    <Fact>
    Public Sub RowsTypedInTurnAreEachSaved()
        Assert.Equal(4, SavedRows("scr_rows.GXL", Sub(grid)
            Dim click = Sub()
                            Dim r = grid.GetCellDisplayRectangle(0, grid.NewRowIndex, False)
                            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, r.X + 2, r.Y + 2, 0)})
                        End Sub
            For Each tag In {"BIRT", "DEAT"}
                click()
                Edit(grid, grid.CurrentCell.RowIndex, "tag", tag)
                Edit(grid, grid.CurrentCell.RowIndex, "value1", "x")
                click()
                grid.BeginEdit(True)
                grid.EditingControl.Text = "XY"
                grid.CancelEdit()
                Module1.keuzes.Button1.Focus()
            Next
        End Sub))
    End Sub
End Class
