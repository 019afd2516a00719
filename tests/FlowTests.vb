Imports System.Windows.Forms
''' <summary>
''' The jobs of the menu, each run as the start screen runs it on the flow_*.ged samples:
''' screen_files gets the names, then the routine its Continue button starts on its worker thread
''' runs here on the test's thread.
''' </summary>
Public Class FlowTests
    ''' <summary>
    ''' Fills screen_files for menu option opt as the start screen does and runs what Continue runs;
    ''' returns what the report got meanwhile.
    ''' </summary>
    Private Shared Function RunOption(opt As Integer, name1 As String, name2 As String, Optional answer As Func(Of Form, Boolean) = Nothing) As String
        StartProgram()
        Module1.menu1.activeoption = opt
        cDeclares.procopt_automatic_merge = -1
        ' The window size main sets before the first screen.
        cDeclares.sizenow = New Drawing.Size(800, 580)
        cDeclares.filename1 = DataFile(name1) : cDeclares.filename2 = If(name2 = "", "", DataFile(name2))
        Module1.files.file1.Text = cDeclares.filename1 : Module1.files.file2.Text = cDeclares.filename2
        Module1.files.logfile.Text = cDeclares.filenamelog : Module1.files.reportfile.Text = cDeclares.filenamerep
        cDeclares.commondsntoread = If(opt <= 1, 1, 2)
        Dim report = cDeclares.filenamerep.Replace("\", "/")
        Dim start = If(File.Exists(report), File.ReadAllText(report).Length, 0)
        WithAnswers(Sub()
                        Try
                            Module1.fread.proces_gedcom_in_stub()
                        Catch ex As Threading.ThreadAbortException
                            ' The routine ends the worker thread it is meant for.
                            Threading.Thread.ResetAbort()
                        End Try
                    End Sub, answer)
        Return File.ReadAllText(report).Substring(start)
    End Function

    ''' <summary>
    ''' Saves through screen_gedcom_out in the general dialect. OK is pressed from the message queue,
    ''' so the questions the writing asks are answered too.
    ''' </summary>
    Friend Shared Function SaveGeneral(f As Form) As Boolean
        Dim g = TryCast(f, screen_gedcom_out)
        If g Is Nothing Then Return False
        g.radio_general.Checked = True
        g.BeginInvoke(New MethodInvoker(AddressOf g.Button2.PerformClick))
        Return True
    End Function

    ''' <summary>
    ''' Answers the merge of options 1 and 4 as a user does: the merge mode with option mode, each pair
    ''' screen_dispdiv shows with "Samenvoegen", each conflict dupl2 shows by keeping the first value,
    ''' also at later merges; the result is saved. Each dialog's kind goes to asked.
    ''' </summary>
    Private Shared Function Merging(mode As Integer, asked As List(Of String)) As Func(Of Form, Boolean)
        Return Function(f As Form)
                   Dim o = TryCast(f, screen_opts_conv)
                   ' The ids of the saved file: sequential numbers.
                   If o IsNot Nothing AndAlso o.Problem.Text.Contains("identificaties") Then o.option3.Checked = True
                   If o IsNot Nothing AndAlso o.Problem.Text.Contains("dubbelen") Then
                       asked.Add("mode")
                       o.option1.Checked = mode = 1
                       o.option4.Checked = mode = 4
                       Return False
                   End If
                   Dim d = TryCast(f, screen_dispdiv)
                   If d IsNot Nothing Then
                       asked.Add("pair")
                       d.BeginInvoke(New MethodInvoker(Sub()
                                                           d.RadioButton1.Checked = True
                                                           d.Button2.PerformClick()
                                                       End Sub))
                       Return True
                   End If
                   Dim d2 = TryCast(f, dupl2)
                   If d2 IsNot Nothing Then
                       asked.Add("value")
                       d2.ComboBox1.SelectedItem = "gebruiken" : d2.ComboBox2.SelectedItem = "weggooien"
                       d2.RadioButton2.Checked = True
                       d2.BeginInvoke(New MethodInvoker(AddressOf d2.Button1.PerformClick))
                       Return True
                   End If
                   Return SaveGeneral(f)
               End Function
    End Function

    ''' <summary>
    ''' Reads the file name as option 0 does, then runs the start screen's menu loop as a user does:
    ''' pass n of the menu chooses option passes(n).opt, with the privacy box ticked when
    ''' passes(n).level is above 0; the privacy filter then hides the persons named Smit at that
    ''' level, option 7's person list gets the ids in mark ticked, and screen_gedcom_out writes
    ''' passes(n).out in the general dialect with the original ids. After the last pass the menu is
    ''' closed, which ends the loop. Returns the ids that were ticked when option 7's list opened.
    ''' </summary>
    Private Shared Function RunMenu(name As String, passes As (opt As Integer, level As Integer, out As String)(), Optional mark As String() = Nothing) As List(Of String)
        Dim n As Integer = 0, ticked As New List(Of String)
        StartProgram()
        Module1.menu1.activeoption = 0
        cDeclares.sizenow = New Drawing.Size(800, 580)
        ReadFile(name)
        ' The output keeps the original ids (the question is asked once a run).
        cDeclares.idtorin = 2
        Dim menuloop = GetType(screen_splash).GetMethod("Button1_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        WithAnswers(Sub() menuloop.Invoke(Module1.splash, {Nothing, EventArgs.Empty}),
            Function(f As Form)
                Dim m = TryCast(f, screen_menu)
                If m IsNot Nothing Then
                    ' What a window manager does: the menu sets itself up when activated.
                    GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m, {EventArgs.Empty})
                    If n = passes.Length Then
                        m.BeginInvoke(New MethodInvoker(AddressOf m.Close))
                        Return True
                    End If
                    ' A new files screen for each pass, so that it comes up here as a new dialog.
                    Module1.files = New screen_files
                    Dim opt = If(passes(n).opt = 7, m.RadioButton10, m.RadioButton6)
                    opt.Checked = True
                    m.procopt_privfilter.Checked = passes(n).level > 0
                    n += 1
                    m.BeginInvoke(New MethodInvoker(AddressOf m.Button1.PerformClick))
                    Return True
                End If
                Dim pf = TryCast(f, screen_filter)
                If pf IsNot Nothing Then
                    pf.procopt_filterborn.Checked = False : pf.procopt_filterdead.Checked = False : pf.procopt_filtermarrdate.Checked = False
                    pf.procopt_filterlastname.Checked = True : pf.lastnamefilter.Text = "Smit"
                    pf.filterlevel.SelectedIndex = passes(n - 1).level - 1
                    pf.BeginInvoke(New MethodInvoker(AddressOf pf.Button1.PerformClick))
                    Return True
                End If
                Dim pl = TryCast(f, screen_perslist)
                If pl IsNot Nothing Then
                    If Module1.menu1.activeoption = 7 Then
                        For Each r As DataGridViewRow In pl.DataGridView1.Rows
                            Dim row = CType(r.DataBoundItem, System.Data.DataRowView)
                            If CBool(row("gemarkeerd")) Then ticked.Add(CStr(row("id")))
                            ' What the grid passes on when the user ticks the box.
                            If mark.Contains(CStr(row("id"))) Then row("gemarkeerd") = True
                        Next
                    End If
                    pl.BeginInvoke(New MethodInvoker(AddressOf pl.Button7.PerformClick))
                    Return True
                End If
                Dim g = TryCast(f, screen_gedcom_out)
                If g IsNot Nothing Then
                    g.radio_general.Checked = True
                    g.TextBox1.Text = passes(n - 1).out
                    g.BeginInvoke(New MethodInvoker(AddressOf g.Button2.PerformClick))
                    Return True
                End If
                If f Is Module1.files Then
                    f.BeginInvoke(New MethodInvoker(AddressOf Module1.files.Button2.PerformClick))
                    Return True
                End If
                Return False
            End Function)
        Return ticked
    End Function

    ''' <summary>The lines of the record that starts with head in a written file, trimmed.</summary>
    Private Shared Function Block(lines As String(), head As String) As String()
        Return lines.Select(Function(l) l.Trim()).SkipWhile(Function(l) l <> head).TakeWhile(Function(l, i) i = 0 OrElse Not l.StartsWith("0 ")).ToArray()
    End Function

    ' Option 0: the file is read and its dangling child pointer repaired, which the log tells.
    <Fact>
    Public Sub Option0ReadsAndLogsRepair()
        StartProgram()
        Module1.gsets.dc(1) = New gedcomset(1)
        Dim log = cDeclares.filenamelog.Replace("\", "/")
        Dim start = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        RunOption(0, "flow_a.ged", "")
        Assert.Contains("onopgeloste verwijzing hersteld", File.ReadAllText(log).Substring(start))
        Assert.Equal(5, Module1.gsets.dc(1).numpersons)
    End Sub

    ' A file name that names no file is refused when screen_files comes up: Continue is disabled and
    ' the program's message shows. A new log file name is taken.
    <Fact>
    Public Sub WrongFileNameIsRefused()
        StartProgram()
        Module1.gsets.dc(1) = New gedcomset(1)
        Module1.menu1.activeoption = 0
        cDeclares.sizenow = New Drawing.Size(800, 580)
        cDeclares.filename1 = DataFile("flow_none.ged")
        ' A new screen as initobjects makes it, shown before any read changes its texts.
        Module1.files = New screen_files
        ' What its activation does under a window manager: messages go to its status bar.
        cDeclares.defaultlogscreen = Module1.files
        Module1.files.file1.Text = cDeclares.filename1 : Module1.files.file2.Text = ""
        Module1.files.logfile.Text = cDeclares.filenamelog : Module1.files.reportfile.Text = cDeclares.filenamerep
        Dim refused As Boolean, shown As String = "", taken As Boolean, keep = cDeclares.filenamelog
        WithAnswers(Sub() dodialog(Module1.files), Function(f As Form)
                                                         If f IsNot Module1.files Then Return False
                                                         ' The user leaves the name field.
                                                         Module1.files.file1.Select()
                                                         Module1.files.logfile.Select()
                                                         refused = Not Module1.files.Button2.Enabled
                                                         shown = Module1.files.StatusBar1.Text
                                                         ' With a right name and a log file that does not exist yet, the
                                                         ' screen activated again (as by a window manager) takes them.
                                                         Module1.files.file1.Text = DataFile("flow_a.ged")
                                                         Module1.files.logfile.Text = Path.Combine(workdir, "flow_new.log.htm")
                                                         GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Module1.files, {EventArgs.Empty})
                                                         taken = Module1.files.Button2.Enabled
                                                         Module1.files.finished()
                                                         Return True
                                                     End Function)
        cDeclares.filenamelog = keep
        Assert.True(refused)
        Assert.Contains("U dient een geldige naam voor bestand 1 op te geven", shown)
        Assert.True(taken)
    End Sub

    ' Option 1 with "Elimineren": the family that holds the duplicate as a second husband asks which
    ' partner stays, only the other one loses the link, and the intermediate result is saved through
    ' screen_gedcom_out as gdctussenres<date>.
    <Fact>
    Public Sub Option1EliminateKeepsChosenPartnerAndSaves()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("flow_c.ged")
        Module1.menu1.eliminate.Checked = True
        Try
            Dim merge = Merging(4, New List(Of String))
            RunOption(1, "flow_c.ged", "", Function(f As Form)
                                               Dim o = TryCast(f, screen_opts_conv)
                                               If o IsNot Nothing AndAlso o.Problem.Text.Contains("HUSB") Then o.option2.Checked = True
                                               Return merge(f)
                                           End Function)
        Finally
            Module1.menu1.eliminate.Checked = False
        End Try
        Dim f1 = Module1.gsets.dc(1).fams(Module1.gsets.dc(1).decodefamsnum("@F1@"))
        Assert.Equal({"@I1@"}, f1.recs.Where(Function(r) r.tag = gedtags.THUSB).Select(Function(r) r.data).ToArray())
        Assert.NotEmpty(Directory.GetFiles(workdir, "gdctussenres*.ged"))
    End Sub

    ' Option 1 with "Elimineren" asks the merge mode; asked for every pair, the user merges the two
    ' Jan Jansens in screen_dispdiv and keeps the first birth place in dupl2. The merged person keeps
    ' both marriages once, and the choice, saved in the .GXL file, settles the same conflict at the
    ' next merge without asking.
    <Fact>
    Public Sub Option1EliminateMergesAsAskedAndReusesTheChoice()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("flow_d.ged")
        Dim gxl = Path.Combine(workdir, "flow_d.GXL")
        File.WriteAllText(gxl, "<dataset2 />")
        cDeclares.filenamekeuzes = gxl
        Module1.menu1.eliminate.Checked = True
        Dim first As New List(Of String), second As New List(Of String)
        Try
            RunOption(1, "flow_d.ged", "", Merging(1, first))
            RunOption(1, "flow_d.ged", "", Merging(1, second))
        Finally
            Module1.menu1.eliminate.Checked = False
            cDeclares.filenamekeuzes = ""
        End Try
        Assert.Equal({"mode", "pair", "value"}, first.Distinct())
        Assert.Equal({"mode", "pair"}, second.Distinct())
        Dim s = Module1.gsets.dc(1)
        Assert.Equal(3, s.numpersons)
        Dim jan = s.pers(s.decodepersnum("@I1@", False)).recs
        Assert.Equal({"@F1@", "@F2@"}, jan.Where(Function(r) r.tag = gedtags.TFAMS).Select(Function(r) r.data))
        Assert.Contains(jan, Function(r) r.tag = gedtags.TPLAC AndAlso r.data = "Haarlem")
        Assert.Contains("<gebruik_x0020_bij_x0020_merge>ja", File.ReadAllText(gxl))
    End Sub

    ' Option 2: the report shows the person of the second file that is the same as one of the first.
    <Fact>
    Public Sub Option2ReportsOverlapWithSecondFile()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("flow_a.ged")
        Dim report = RunOption(2, "flow_a.ged", "flow_b.ged")
        Assert.Contains("Mogelijk overlap in personen", report)
        Assert.Contains("@P1@", report)
    End Sub

    ' Option 3: persons of the first file without a match and with their best match in the second.
    <Fact>
    Public Sub Option3ComparesBothFiles()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("flow_a.ged")
        Dim report = RunOption(3, "flow_a.ged", "flow_b.ged")
        Assert.Contains("heeft geen match in", report)
        Assert.Contains("beste match voor de persoon", report)
        Assert.Contains("@P1@", report)
    End Sub

    ' Option 4: the second file is merged into the first in merge mode 4 (no questions); set 1 then
    ' holds the persons of both, the three Jan Jansens and the two Maries merged. An earlier write
    ' that numbered the ids does not rename the copied families, so no link points to a missing one.
    <Fact>
    Public Sub Option4MergesSecondFileIntoFirst()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("flow_a.ged")
        cDeclares.idtorin = 3
        Dim merge = Merging(4, New List(Of String)), missing = False
        RunOption(4, "flow_a.ged", "flow_b.ged", Function(f As Form)
                                                     Dim o = TryCast(f, screen_opts_conv)
                                                     If o IsNot Nothing AndAlso o.Problem.Text.Contains("niet bestaat") Then missing = True
                                                     Return merge(f)
                                                 End Function)
        Assert.False(missing)
        Dim s = Module1.gsets.dc(1)
        Dim names = s.pers.Skip(1).Take(s.numpersons).Select(Function(p) p.name).ToArray()
        Assert.Equal(5, names.Length)
        Assert.Single(names, "Jan/Jansen/")
        Assert.Contains(s.pers.Skip(1), Function(p) p.id = "@f2*P3@")
    End Sub

    ' Options 5/6 with the privacy filter: at level 6 the hidden wife leaves her family, at level 5
    ' the masked wife keeps her family link as the family keeps her (and hides its marriage), and a
    ' later write without the box ticked writes everyone in full.
    <Fact>
    Public Sub PrivacyFilterHoldsForItsOwnWriteOnly()
        StartProgram()
        Dim o = Path.Combine(workdir, "flt_filter")
        RunMenu("flt_split.ged", {(6, 6, o & "6.ged"), (6, 5, o & "5.ged"), (6, 0, o & "0.ged")})
        Dim level6 = File.ReadAllText(o & "6.ged"), level5 = File.ReadAllLines(o & "5.ged"), none = File.ReadAllText(o & "0.ged")
        Assert.Contains("0 @F2@ FAM", level6)
        Assert.DoesNotContain("@I5@", level6)
        Assert.Contains("1 NAME Privacy/Filter/", Block(level5, "0 @I5@ INDI"))
        Assert.Contains("1 FAMS @F2@", Block(level5, "0 @I5@ INDI"))
        Assert.Contains("1 WIFE @I5@", Block(level5, "0 @F2@ FAM"))
        Assert.DoesNotContain(Block(level5, "0 @F2@ FAM"), Function(l) l.StartsWith("1 MARR"))
        Assert.DoesNotContain("Privacy", none)
        Assert.DoesNotContain("RESN", none)
    End Sub

    ' Level 6 hides both Smit parents, so their family is not written: their visible son keeps no
    ' FAMC to it, and his FAMS to the family his wife leaves stays.
    <Fact>
    Public Sub Level6LinksOnlyToTheFamiliesItWrites()
        StartProgram()
        Dim o = Path.Combine(workdir, "flt_famc6.ged")
        RunMenu("flt_famc.ged", {(6, 6, o)})
        Dim lines = File.ReadAllLines(o)
        Assert.DoesNotContain(lines, Function(l) l.Contains("@F1@"))
        Assert.Equal({"1 FAMS @F2@"}, Block(lines, "0 @I3@ INDI").Where(Function(l) l.StartsWith("1 FAM")))
        Assert.Equal({"0 @F2@ FAM", "1 HUSB @I3@"}, Block(lines, "0 @F2@ FAM"))
    End Sub

    ' Option 7 after a filtered write: the person list opens with nothing ticked. Each family with
    ' two or more of the ticked persons is written with its own lines and with those members only,
    ' linked both ways; no family of one and no added person. Set 1 is whole again afterwards.
    <Fact>
    Public Sub SplitKeepsTheFamiliesOfTheTickedPersons()
        StartProgram()
        Dim o = Path.Combine(workdir, "flt_split")
        Dim ticked = RunMenu("flt_split.ged", {(6, 5, o & "5.ged"), (7, 0, o & "7.ged")}, {"@I1@", "@I3@", "@I5@", "@I6@", "@I7@"})
        Assert.Empty(ticked)
        Dim split = File.ReadAllLines(o & "7.ged")
        Assert.Equal({"0 @F1@ FAM", "0 @F2@ FAM", "0 @I1@ INDI", "0 @I3@ INDI", "0 @I5@ INDI", "0 @I6@ INDI", "0 @I7@ INDI"}, split.Where(Function(l) l.StartsWith("0 @")).OrderBy(Function(l) l))
        Dim links = {"HUSB", "WIFE", "CHIL", "FAMS", "FAMC"}
        Dim linksof = Function(head As String) Block(split, head).Where(Function(l) links.Contains(l.Split(" "c)(1))).ToArray()
        Assert.Equal({"1 HUSB @I1@", "1 CHIL @I3@"}, linksof("0 @F1@ FAM"))
        Assert.Equal({"1 HUSB @I3@", "1 WIFE @I5@", "1 CHIL @I7@", "1 CHIL @I6@"}, linksof("0 @F2@ FAM"))
        Assert.Contains(Block(split, "0 @F2@ FAM"), Function(l) l.StartsWith("1 MARR"))
        Assert.Contains(Block(split, "0 @F2@ FAM"), Function(l) l.StartsWith("1 SOUR"))
        Assert.Equal({"1 FAMS @F1@"}, linksof("0 @I1@ INDI"))
        Assert.Equal({"1 FAMC @F1@", "1 FAMS @F2@"}, linksof("0 @I3@ INDI"))
        Assert.Equal({"1 FAMC @F2@"}, linksof("0 @I6@ INDI"))
        Dim f1 = Module1.gsets.dc(1).fams(Module1.gsets.dc(1).decodefamsnum("@F1@"))
        Assert.Contains(f1.recs, Function(r) r.tag = gedtags.TWIFE AndAlso r.data = "@I2@")
    End Sub

    ' Menu 9 opens the log in the desktop's viewer; where none is, the menu tells so and stays,
    ' without an unhandled error.
    <Fact>
    Public Sub MenuOpenLogKeepsMenu()
        StartProgram()
        Dim crashed As Boolean
        WithAnswers(Sub() dodialog(Module1.menu1), Function(f As Form)
                                                         If f IsNot Module1.menu1 Then Return False
                                                         f.BeginInvoke(New MethodInvoker(Sub()
                                                                                             Try
                                                                                                 Module1.menu1.RadioButton7.Checked = True
                                                                                             Catch ex As Exception
                                                                                                 crashed = True
                                                                                             End Try
                                                                                             Module1.menu1.RadioButton7.Checked = False
                                                                                             Module1.menu1.Close()
                                                                                         End Sub))
                                                         Return True
                                                     End Function)
        Assert.False(crashed)
    End Sub
End Class
