Imports System.Windows.Forms
''' <summary>
''' Menu options 5, 6 and 7 write set 1 through screen_gedcom_out. Each test reads the sample,
''' picks a dialect's radio button and presses OK as a user does, then checks the written file.
''' </summary>
Public Class OutputTests
    ''' <summary>Writes out_sample.ged in the dialect of the named radio button; returns the trimmed lines.</summary>
    Private Function WriteOut(radio As String) As String()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("out_sample.ged")
        Module1.menu1.activeoption = 6
        cDeclares.idtorin = 2
        ' The dialects that ask for a set of options get the fixed standard set.
        cDeclares.optsetout = 1
        fread.resolverefsfase1(1, False)
        Dim outfile = Path.Combine(workdir, "out_" & radio & ".ged")
        File.Delete(outfile)
        Module1.ged_out = New screen_gedcom_out
        WithAnswers(Sub() dodialog(Module1.ged_out),
                    Function(f)
                        If f IsNot Module1.ged_out Then Return False
                        CType(Module1.ged_out.GroupBox1.Controls(radio), RadioButton).Checked = True
                        Module1.ged_out.TextBox1.Text = outfile
                        f.BeginInvoke(New MethodInvoker(AddressOf Module1.ged_out.Button2.PerformClick))
                        Return True
                    End Function)
        Module1.ged_out = Nothing
        Assert.False(File.Exists(outfile & "temp2"))
        Return File.ReadAllLines(outfile).Select(Function(l) l.Trim()).ToArray()
    End Function

    ''' <summary>The lines of the level-0 record "0 id ...", up to the next level-0 line.</summary>
    Private Function Rec(lines As String(), id As String) As String()
        Dim start = Array.FindIndex(lines, Function(l) l.StartsWith("0 " & id & " "))
        Assert.True(start >= 0, id)
        Return lines.Skip(start).Take(1).Concat(lines.Skip(start + 1).TakeWhile(Function(l) Not l.StartsWith("0 "))).ToArray()
    End Function

    <Fact>
    Public Sub GeneralWritesPersonsFamiliesNotesAndSources()
        Dim lines = WriteOut("radio_general")
        Dim jan = Rec(lines, "@I1@")
        Assert.Contains(jan, Function(l) l.StartsWith("1 NAME Jan") And l.EndsWith("/Jansen/"))
        Assert.Contains("2 DATE 01 Jan 1900", jan)
        Assert.Contains("3 SOUR Doopboek Amsterdam", jan)
        Assert.Contains("1 NOTE Jan was bakker", jan)
        Assert.Single(jan, Function(l) l = "1 OCCU bakker")
        Dim f1 = Rec(lines, "@F1@")
        Assert.Equal({"1 HUSB @I1@", "1 WIFE @I2@", "1 CHIL @I3@"}, f1.Where(Function(l) l.Contains(" @I")))
        Assert.Contains("2 NOTE Getrouwd in de kerk", f1)
        ' The converters see the ORDI of F3 as the religious marriage it is rewritten to.
        Assert.Equal({"0 @F3@ FAM", "1 MARR", "2 TYPE Religious", "2 PLAC Leiden", "1 CHIL @I4@"}, Rec(lines, "@F3@"))
        Assert.Equal("0 TRLR", lines.Last())
    End Sub

    <Fact>
    Public Sub MelvilinGivesTheFamilyEventToBothSpousesAndMovesTheSource()
        Dim lines = WriteOut("radio_Melvilin")
        For Each id In {"@I1@", "@I2@"}
            Dim spouse = Rec(lines, id)
            Assert.Equal("2 TYPE verloving", spouse(Array.IndexOf(spouse, "1 EVEN") + 1))
        Next
        Assert.Contains("2 SOUR @I1bron0@", Rec(lines, "@I1@"))
        Assert.Contains(Rec(lines, "@I1bron0@"), Function(l) l.StartsWith("1 TEXT") And l.EndsWith("Doopboek Amsterdam"))
        Assert.Equal({"1 MARR", "2 TYPE Religious"}, Rec(lines, "@F3@").Skip(1).Take(2))
    End Sub

    <Fact>
    Public Sub ProgenWritesDayMonthYearDatesAndTheSourceTitle()
        Dim lines = WriteOut("radio_progen")
        Dim jan = Rec(lines, "@I1@")
        Assert.Contains("2 DATE 01-01-1900", jan)
        Assert.Contains("3 NOTE Bron: titel: Doopboek Amsterdam.", jan)
        Assert.Contains("1 SEX V", Rec(lines, "@I2@"))
        Dim f2 = Rec(lines, "@F2@")
        Assert.Contains("2 DATE 01-01-1950", f2)
        Assert.Contains("2 CONT Omstreeks 01-01-1950", f2)
    End Sub

    <Fact>
    Public Sub SdlKeepsTheFamilyLinks()
        Dim lines = WriteOut("radio_SDL")
        Dim jan = Rec(lines, "@I1@")
        Assert.Contains("1 FAMS @F1@", jan)
        Assert.Contains(jan, Function(l) l.StartsWith("1 NOTE") And l.EndsWith("Doopboek Amsterdam"))
        Assert.Contains("1 FAMC @F1@", Rec(lines, "@I3@"))
        Assert.Equal({"1 HUSB @I1@", "1 WIFE @I2@", "1 CHIL @I3@"}, Rec(lines, "@F1@").Where(Function(l) l.Contains(" @I")))
    End Sub

    <Fact>
    Public Sub PhpGedViewGivesEachMarriageItsType()
        Dim lines = WriteOut("Radio_phpgedview")
        Assert.Single(Rec(lines, "@I1@"), Function(l) l = "1 BIRT")
        Assert.Equal({"1 MARR", "2 TYPE Civil", "2 DATE 12 May 1924"}, Rec(lines, "@F1@").Skip(3).Take(3))
        Assert.Equal({"0 @F2@ FAM", "1 HUSB @I3@", "1 WIFE @I4@", "1 MARR", "2 TYPE Civil", "2 DATE ABT 1950"}, Rec(lines, "@F2@"))
    End Sub

    <Fact>
    Public Sub OedipusKeepsTheSourceTextAndGivesEachMarriageItsType()
        Dim lines = WriteOut("Radio_oedipus")
        Assert.Contains("3 SOUR Doopboek Amsterdam", Rec(lines, "@I1@"))
        Assert.Equal({"1 MARR", "2 TYPE Civil", "2 DATE ABT 1950"}, Rec(lines, "@F2@").Skip(3))
    End Sub

    <Fact>
    Public Sub KSTableauWritesEventsAndMarriagesOnce()
        Dim lines = WriteOut("Radio_KSTableau")
        Dim jan = Rec(lines, "@I1@")
        Assert.Single(jan, Function(l) l = "1 BIRT")
        Assert.Contains("2 DATE 05 Mar 1970", jan)
        Dim f1 = Rec(lines, "@F1@")
        Assert.Contains("2 TYPE Civil", f1)
        Assert.Contains("2 NOTE Getrouwd in de kerk", f1)
        Assert.Single(Rec(lines, "@F2@"), Function(l) l = "1 MARR")
        Assert.Single(Rec(lines, "@F3@"), Function(l) l = "2 TYPE Religious")
    End Sub
End Class
