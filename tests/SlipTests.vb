Imports System.Windows.Forms
''' <summary>
''' Slips in the core: each test reads a small file through the program's own code and
''' checks the step that went wrong.
''' </summary>
Public Class SlipTests
    ' Reading repairs the shared records: of two records with one id the second gets "a" in its
    ' pointer, and a pointer in a shared record or a family that leads nowhere is dropped, while the
    ' lines after it stay.
    <Fact>
    Public Sub ReadRenamesDuplicateRefIdAndDropsDanglingPointer()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("slip_refs.ged")
        Dim s = Module1.gsets.dc(1)
        Dim n = s.decoderefsnum("@N1a@ NOTE", True)
        Assert.True(n > 0)
        Assert.Equal("@N1a@", s.refs(n).recs(1).data)
        Dim r = s.refs(s.decoderefsnum("@R1@ REPO"))
        Assert.DoesNotContain(r.recs.Skip(1), Function(x) x.tag = gedtags.TOBJE)
        Assert.Contains(r.recs, Function(x) x.tag = gedtags.TNOTE AndAlso x.data = "Gemeentearchief")
        Dim f = s.fams(s.decodefamsnum("@F1@", False))
        Assert.DoesNotContain(f.recs.Skip(1), Function(x) x.tag = gedtags.TNOTE)
        Assert.Contains(f.recs, Function(x) x.tag = gedtags.TMARR)
    End Sub

    ' Two husbands in one family, repaired on reading (option 5): the duplicate question is asked,
    ' and once it drops one husband the choice of the partner who stays is not asked as well. A
    ' person who names one parent family twice loses only the repeat and keeps his other one.
    <Fact>
    Public Sub RepairAsksOnceAboutTwoHusbands()
        StartProgram()
        Module1.menu1.activeoption = 5
        cDeclares.procopt_automatic_merge = -1
        Dim asked As New List(Of String)
        ReadFile("slip_twohusb.ged", 1, Function(f As Form)
                                             Dim d = TryCast(f, screen_dispdiv)
                                             If d IsNot Nothing Then
                                                 asked.Add("dubbel")
                                                 d.RadioButton2.Checked = True
                                                 d.Button2.PerformClick()
                                                 Return True
                                             End If
                                             Dim o = TryCast(f, screen_opts_conv)
                                             If o IsNot Nothing AndAlso o.Problem.Text.Contains("HUSB") Then
                                                 asked.Add("partner")
                                                 o.option2.Checked = True
                                             End If
                                             Return False
                                         End Function)
        Assert.Equal({"dubbel"}, asked)
        ReadFile("slip_twofamc.ged")
        Dim s = Module1.gsets.dc(1)
        Assert.Equal({"@F2@", "@F1@"}, s.pers(s.decodepersnum("@I3@", False)).recs.Where(Function(r) r.tag = gedtags.TFAMC).Select(Function(r) r.data))
    End Sub

    ' Merging a second file (option 4) copies each file into set 0 and then merges duplicate ids:
    ' an association's relation and certainty are no ids and keep their values, and the merge mode
    ' is given back after the duplicate persons. A shared note copied from the first file is found
    ' by its new id before and after the second file's notes are added.
    <Fact>
    Public Sub MergeCopyKeepsAssociationValuesAndMergeMode()
        StartProgram()
        Module1.menu1.activeoption = 4
        cDeclares.procopt_automatic_merge = -1
        ' A MELVILIN read leaves the multimedia option on "ask"; later reads of other tests expect it set.
        Dim multimedia = cDeclares.multimedtooutput
        ReadFile("slip_asso.ged")
        cDeclares.multimedtooutput = multimedia
        ReadFile("r16_note.ged", 2)
        Module1.gsets.dc(0) = New gedcomset(0)
        Module1.gsets.dc(0).adddata(1)
        Assert.True(Module1.gsets.dc(0).decoderefsnum("@f1*N1@ NOTE") > 0)
        Module1.gsets.dc(0).adddata(2)
        Module1.gsets.dc(0).dubpersid()
        Dim row = Module1.gsets.dc(0).dataset33.asstable.Rows(0)
        Assert.Equal("civil", row("rela"))
        Assert.Equal("2", row("quay"))
        Assert.Equal(-1, CInt(cDeclares.procopt_automatic_merge))
        Dim s = Module1.gsets.dc(0)
        Assert.Equal("Getuige bij het huwelijk", s.refs(s.decoderefsnum("@f1*N1@ NOTE")).recs(2).data)
        Assert.Equal("@f2*N2@", s.refs(s.decoderefsnum("@f2*N2@ NOTE")).recs(1).data)
    End Sub

    ' Joining two families as checkduplrels asks it, in merge mode 4 (no questions): a level-1 line
    ' that only the first family has is taken over and the join comes to an end.
    <Fact>
    Public Sub FamilyJoinTakesOverLineOnlyFirstHas()
        StartProgram()
        Module1.menu1.activeoption = 0
        ' Reads the file and joins its two families in merge mode 4; tells whether the join ended.
        Dim joinInMode4 = Function(name As String) As Boolean
                              cDeclares.procopt_automatic_merge = -1
                              ReadFile(name)
                              cDeclares.procopt_automatic_merge = 4
                              Dim ended = Threading.Tasks.Task.Run(Function() askjoin("", "fams", "@F1@", "@F2@", 1, False, False)).Wait(10000)
                              cDeclares.procopt_automatic_merge = -1
                              Return ended
                          End Function
        ' The lines of the joined family below its head, as "level TAG data".
        Dim joinedLines = Function() Module1.gsets.dc(1).fams(1).recs.Skip(1).Select(Function(r) r.level & " " & Mid([Enum].GetName(GetType(gedtags), r.tag), 2) & " " & r.data).ToArray()
        Assert.True(joinInMode4("slip_famjoin.ged"))
        Assert.Contains(Module1.gsets.dc(1).fams(1).recs, Function(r) r.level = 1 AndAlso r.tag = gedtags.TDATE AndAlso r.data = "1924")
        ' Both families have a level-1 date: the first one is paired with the second family's first
        ' date, not with its name, and the merged family keeps a date line with the merged value, and
        ' no empty line that turns into a church ordinance. The second family's other date stays, and
        ' so does the first family's line after its date.
        Assert.True(joinInMode4("slip_famdates.ged"))
        Dim merged = joinedLines()
        Assert.DoesNotContain("1 ORDI ", merged)
        Assert.Contains("1 DATE ABT 1924", merged)
        Assert.DoesNotContain("1 DATE 1924", merged)
        Assert.Contains("1 NAME Jansen-Pietersen", merged)
        Assert.Contains("1 DATE EST 1924", merged)
        Assert.Contains("1 REFN 17", merged)
        ' Asked in merge mode 1 about two differing family dates, the user keeps the first value
        ' shown: it stays the family's own date, not a date line under the family's child.
        ReadFile("slip_famconf.ged")
        cDeclares.procopt_automatic_merge = 1
        Try
            WithAnswers(Sub() askjoin("", "fams", "@F1@", "@F2@", 1, False, False),
                        Function(f As Form)
                            Dim d2 = TryCast(f, dupl2)
                            If d2 Is Nothing Then Return False
                            d2.ComboBox1.SelectedItem = "gebruiken" : d2.ComboBox2.SelectedItem = "weggooien"
                            d2.BeginInvoke(New MethodInvoker(AddressOf d2.Button1.PerformClick))
                            Return True
                        End Function)
        Finally
            cDeclares.procopt_automatic_merge = -1
        End Try
        merged = joinedLines()
        Assert.Contains("1 DATE 1930", merged)
        Assert.DoesNotContain(merged, Function(l) l.StartsWith("2 DATE"))
    End Sub

    ' Duplicates in one file without eliminating (option 1): the report lists the two families with
    ' the same partners, and leaves out two persons whose first name is a forbidden one ("NN"), and
    ' two families whose wife, born 1850, would have married at 74 (their children have no birth
    ' date).
    <Fact>
    Public Sub OneFileReportListsDuplicateFamilies()
        StartProgram()
        Module1.menu1.activeoption = 1
        Module1.menu1.eliminate.Checked = False
        cDeclares.procopt_automatic_merge = -1
        ReadFile("slip_dupfams.ged")
        Dim report = cDeclares.filenamerep.Replace("\", "/")
        Dim start = File.ReadAllText(report).Length
        WithAnswers(Sub() cDeclares.ds.handlescreen())
        Dim added = File.ReadAllText(report).Substring(start)
        Assert.Contains("dezelfde relatie kunnen betreffen", added)
        Assert.Contains("@F2@", added)
        Assert.DoesNotContain("@I6@", added)
        Assert.DoesNotContain("@F4@", added)
    End Sub

    ' Splitting off a subset (option 7), as the person list does it: after the child is deleted there,
    ' marking its father with all descendants passes over the child that no longer exists.
    <Fact>
    Public Sub SplitMarkSkipsDeletedChild()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("family.ged")
        Module1.gsets.dc(1).removepersrec(3)
        Module1.gsets.dc(1).persids = Nothing
        Module1.gsets.dc(1).pers(1).addtosplit(False, True, 1)
        Assert.True(Module1.gsets.dc(1).pers(2).filtered)
    End Sub

    ' Answers option 1's "Elimineren": merge mode 4, and the result saved in the general dialect.
    Private Shared Function EliminateInMode4(f As Form) As Boolean
        Dim o = TryCast(f, screen_opts_conv)
        If o IsNot Nothing AndAlso o.Problem.Text.Contains("dubbelen") Then o.option4.Checked = True
        ' The ids of the saved file: sequential numbers.
        If o IsNot Nothing AndAlso o.Problem.Text.Contains("identificaties") Then o.option3.Checked = True
        Return FlowTests.SaveGeneral(f)
    End Function

    ' Option 1 with "Elimineren", merge mode 4: two duplicate families that hold the same child are
    ' joined once (cleaning the child does not start that join again), and the merged Klaas, linked
    ' to two parent families, has them joined. No record makes askjoin report an unknown type (in
    ' modes 1-3 a message box).
    <Fact>
    Public Sub EliminateJoinsTheParentFamiliesOfOnePerson()
        StartProgram()
        Module1.menu1.activeoption = 1
        cDeclares.procopt_automatic_merge = -1
        ReadFile("r16_famc.ged")
        Dim log = cDeclares.filenamelog.Replace("\", "/")
        Dim start = File.ReadAllText(log).Length
        Module1.menu1.eliminate.Checked = True
        Try
            WithAnswers(Sub() cDeclares.ds.handlescreen(), AddressOf EliminateInMode4)
        Finally
            Module1.menu1.eliminate.Checked = False
            cDeclares.procopt_automatic_merge = -1
        End Try
        Assert.DoesNotContain("niet herkend type in askjoin", File.ReadAllText(log).Substring(start))
        Dim s = Module1.gsets.dc(1)
        Dim famc = Function(id As String) s.pers(s.decodepersnum(id, False)).recs.Where(Function(r) r.tag = gedtags.TFAMC).Select(Function(r) r.data)
        Assert.Single({"@F1@", "@F2@"}, Function(id) s.decodefamsnum(id, False) > 0)
        Assert.Single(famc("@I3@"))
        Assert.Equal({"@F3@"}, famc("@I5@"))
        Assert.True(s.decodefamsnum("@F4@", False) < 0)
    End Sub

    ' Option 1 "Lijst maken", then "Elimineren" in merge mode 4, then "Lijst maken" again: the second
    ' list runs, though the first one paired a family that was merged away since, and the partners
    ' of the joined family hold its FAMS once.
    <Fact>
    Public Sub ListAfterEliminateRunsAndPartnersHoldOneFams()
        StartProgram()
        Module1.menu1.activeoption = 1
        cDeclares.procopt_automatic_merge = -1
        ReadFile("slip_dupfams.ged")
        Module1.menu1.eliminate.Checked = False
        Try
            WithAnswers(Sub() cDeclares.ds.handlescreen())
            Module1.menu1.eliminate.Checked = True
            WithAnswers(Sub() cDeclares.ds.handlescreen(), AddressOf EliminateInMode4)
            Module1.menu1.eliminate.Checked = False
            ' What handlescreen runs for a list, here without its catch that ends the program.
            WithAnswers(Sub() subs_misc.dodupin1a(1, cDeclares.commonequls, cDeclares.commonskips, False, 0))
        Finally
            Module1.menu1.eliminate.Checked = False
            cDeclares.procopt_automatic_merge = -1
        End Try
        Dim s = Module1.gsets.dc(1)
        Assert.Single(s.pers(s.decodepersnum("@I3@", False)).recs, Function(r) r.tag = gedtags.TFAMS)
    End Sub
End Class
