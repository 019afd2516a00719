Imports System.Windows.Forms
''' <summary>
''' Menu options 5, 6 and 7 write set 1 through screen_gedcom_out. Each test reads the sample,
''' picks a dialect's radio button and presses OK as a user does, then checks the written file.
''' </summary>
Public Class OutputTests
    ''' <summary>
    ''' Writes the sample (out_sample.ged unless named) in the dialect of the named radio button, in
    ''' UTF-8 when utf8 is set; returns the trimmed lines.
    ''' </summary>
    Private Function WriteOut(radio As String, Optional sample As String = "out_sample.ged", Optional utf8 As Boolean = False) As String()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile(sample)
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
                        Module1.ged_out.CheckBox2.Checked = utf8
                        Module1.ged_out.TextBox1.Text = outfile
                        f.BeginInvoke(New MethodInvoker(AddressOf Module1.ged_out.Button2.PerformClick))
                        Return True
                    End Function)
        Module1.ged_out = Nothing
        cDeclares.achtbits = False
        Assert.False(File.Exists(outfile & "temp2"))
        Return File.ReadAllLines(outfile).Select(Function(l) l.Trim()).ToArray()
    End Function

    ''' <summary>The lines of the level-0 record "0 id ...", up to the next level-0 line.</summary>
    Private Function Rec(lines As String(), id As String) As String()
        Dim start = Array.FindIndex(lines, Function(l) l.StartsWith("0 " & id & " "))
        Assert.True(start >= 0, id)
        Return lines.Skip(start).Take(1).Concat(lines.Skip(start + 1).TakeWhile(Function(l) Not l.StartsWith("0 "))).ToArray()
    End Function

    ''' <summary>
    ''' Reads the sample and writes it in the dialect through WriteSet1 with the stored settings, as
    ''' when no option set is chosen. Returns the trimmed lines.
    ''' </summary>
    Private Function WriteStored(dialect As String, sample As String) As String()
        Dim keep = cDeclares.optsetout
        cDeclares.optsetout = -1
        Try
            Module1.menu1.activeoption = 0
            ReadFile(sample)
            Module1.menu1.activeoption = 6
            fread.resolverefsfase1(1, False)
            Return WriteSet1(dialect, Path.Combine(workdir, "stored_" & sample)).Select(Function(l) l.Trim()).ToArray()
        Finally
            cDeclares.optsetout = keep
        End Try
    End Function

    <Fact>
    Public Sub GeneralWritesPersonsFamiliesNotesAndSources()
        Dim lines = WriteOut("radio_general")
        Dim jan = Rec(lines, "@I1@")
        Assert.Contains(jan, Function(l) l.StartsWith("1 NAME Jan") And l.EndsWith("/Jansen/"))
        Assert.Contains("2 DATE 01 Jan 1900", jan)
        Assert.Contains("2 SOUR Doopboek Amsterdam", jan)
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
        ' The second line of a residence's street address joins the first.
        Assert.Contains("2 ADDR Kerkstraat 5 bij de kerk", Rec(WriteOut("radio_Melvilin", "out_resi.ged"), "@I1@"))
        ' With the stored settings, media path option 2 cuts the folder off a media file and
        ' option 3 asks a folder to put in its place, both without the old folder's backslash.
        taalfile.setvalue("multimedpathname_ald_question", "In welke map staat *#bestand#*?")
        gedini.setvalue("chrrelioutprocopt_ald", "4", fnameini)
        Try
            For Each opt In {2, 3}
                gedini.setvalue("multimedpathprocopt_ald", opt.ToString, fnameini)
                lines = WriteStored("Melvilin", "out_resi.ged")
                Assert.Contains(If(opt = 2, "2 FILE grietje.jpg", "2 FILE materiaal\grietje.jpg"), Rec(lines, "@I2@"))
                ' Christening religion option 4 puts the religion as a note below the christening.
                Assert.Equal({"2 NOTE hervormd"}, After(Rec(lines, "@I2@"), "1 CHR", 1))
            Next
        Finally
            gedini.setvalue("multimedpathprocopt_ald", multimedpathprocopt_ald_def.ToString, fnameini)
            gedini.setvalue("chrrelioutprocopt_ald", chrrelioutprocopt_ald_def.ToString, fnameini)
        End Try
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
        ' A marriage note that ends in a pointer is copied below the marriage, not above it.
        Assert.Equal({"1 WIFE @I2@", "1 MARR", "2 NOTE", "2 CONT Zie ook @N1@", "2 NOTE Zie ook @N1@"}, Rec(WriteOut("radio_progen", "out_resi.ged"), "@F1@").Skip(2))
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
        ' A banns event becomes a family note that keeps its date and place, and names a
        ' cohabitation (type Partners) as such.
        Assert.Contains("2 NOTE Op 01 Mar 1990 te Delft: samenlevingscontract.", Rec(WriteOut("Radio_phpgedview", "out_partners.ged"), "@F1@"))
        ' A residence with nothing below it is written as it came instead of ending the program.
        Assert.Equal({"1 RESI", "1 FAMS @F1@"}, After(Rec(WriteOut("Radio_phpgedview", "out_bareresi.ged"), "@I1@"), "1 SEX M", 2))
        ' A licence without its own TYPE in a civil family stays a level-1 event of that family.
        Assert.Equal({"1 MARR", "2 DATE 03 Jun 1925", "2 TYPE civil", "1 MARL", "2 DATE 01 May 1925"}, Rec(WriteOut("Radio_phpgedview", "out_twomarr.ged"), "@F2@").Skip(3))
        ' So does it with the stored licence option 1, which keeps every licence as an event.
        gedini.setvalue("fammarloutprocopt_pgv", "1", fnameini)
        Try
            Assert.Equal({"1 MARL", "2 DATE 01 May 1925"}, Rec(WriteStored("PHP", "out_twomarr.ged"), "@F2@").Skip(6))
        Finally
            gedini.setvalue("fammarloutprocopt_pgv", fammarloutprocopt_pgv_def.ToString, fnameini)
            cDeclares.fammarloutprocopt_pgv = fammarloutprocopt_pgv_def
        End Try
        ' Completing the families gives a marriage with neither date nor place an unknown place,
        ' here and in Melvilin and KSTableau alike, and in Oedipus in its own words.
        cDeclares.procopt_completefams = 2
        Try
            For Each radio In {"Radio_phpgedview", "radio_Melvilin", "Radio_KSTableau"}
                Assert.Equal({"2 PLAC onbekende plaats", "2 TYPE Civil"}, After(Rec(WriteOut(radio, "out_famsnote.ged"), "@F3@"), "1 MARR", 2))
            Next
            Assert.Equal({"2 TYPE Civil", "2 PLAC datum en plaats onbekend"}, After(Rec(WriteOut("Radio_oedipus", "out_famsnote.ged"), "@F3@"), "1 MARR", 2))
            ' A family whose second marriage has no TYPE is written as it came instead of ending the program.
            For Each radio In {"Radio_phpgedview", "radio_Melvilin", "Radio_KSTableau"}
                Assert.Equal({"1 MARR", "2 PLAC Leiden"}, Rec(WriteOut(radio, "out_twomarr.ged"), "@F1@").Skip(7))
            Next
            ' A civil and a church marriage, neither with date or place, each get the unknown place.
            For Each radio In {"Radio_phpgedview", "radio_Melvilin", "Radio_KSTableau"}
                Assert.Equal({"1 MARR", "2 PLAC onbekende plaats", "2 TYPE civil", "1 MARR", "2 PLAC onbekende plaats", "2 TYPE Religious"},
                             Rec(WriteOut(radio, "out_ordi.ged"), "@F1@").Skip(3))
            Next
            Assert.Equal({"1 MARR", "2 TYPE civil", "2 PLAC datum en plaats onbekend", "1 MARR", "2 TYPE Religious", "2 PLAC datum en plaats onbekend"},
                         Rec(WriteOut("Radio_oedipus", "out_ordi.ged"), "@F1@").Skip(3))
        Finally
            cDeclares.procopt_completefams = procopt_completefams_def
        End Try
    End Sub

    <Fact>
    Public Sub OedipusKeepsTheSourceTextAndGivesEachMarriageItsType()
        Dim lines = WriteOut("Radio_oedipus")
        Assert.Contains("2 SOUR Doopboek Amsterdam", Rec(lines, "@I1@"))
        Assert.Equal({"1 MARR", "2 TYPE Civil", "2 DATE ABT 1950"}, Rec(lines, "@F2@").Skip(3))
        ' A residence with only a date gets an address line of its date, one with only a note its
        ' note alone; no blank line is left, so the bare baptism is dropped as at the end. A
        ' residence's source follows its address line, and its second street line follows the first.
        Assert.Equal({"1 NOTE Adres:  (1920)", "1 NOTE (woonplaats) Woonde bij zijn oom.", "1 NOTE Adres: Kerkstraat 5 bij de kerk Delft", "1 NOTE Bron woonplaats: Bevolkingsregister Delft", "1 FAMS @F1@", "1 DEAT"},
                     After(Rec(WriteOut("Radio_oedipus", "out_resi.ged"), "@I1@"), "2 DATE 02 Feb 1890", 6))
        ' A banns event becomes a family note that keeps its date and place, and names a
        ' cohabitation (type Partners) as such.
        Assert.Contains("2 NOTE Op 01 Mar 1990 te Delft: samenlevingscontract.", Rec(WriteOut("Radio_oedipus", "out_partners.ged"), "@F1@"))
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
        ' A period under a birth becomes its start as a lower bound; the note keeps the period.
        Assert.Equal({"2 DATE AFT 1926 TO 1928", "2 NOTE (Geboorte) oorspronkelijke datum: FROM 1926 TO 1928"}, After(Rec(lines, "@I4@"), "1 BIRT", 2))
        ' A date that stands in for an open BET is written with the GEDCOM month OCT, not OKT.
        lines = WriteOut("Radio_KSTableau", "out_ksdates.ged")
        Assert.Equal({"2 DATE ABT 1 OCT 1850"}, After(Rec(lines, "@I1@"), "1 BIRT", 1))
        ' An extra name goes into the name in parentheses: after a name without slashes, and into
        ' the name itself, not into a note of the name that comes before it.
        Assert.Equal({"Piet (Pietje)", "M"}, Rec(lines, "@I2@").Skip(1).Take(2).Select(Function(l) l.Substring(6).Trim()))
        Assert.Equal({"1 NAME Jan (Jantje)/Smit/", "2 NOTE (Kenmerk) roepnaam", "1 SEX M"}, Rec(lines, "@I3@").Skip(1).Take(3))
        ' A note of the person that follows a note of the name stays the person's.
        Assert.Equal({"2 NOTE (Kenmerk) roepnaam", "1 NOTE timmerman"}, Rec(lines, "@I4@").Skip(2).Take(2))
    End Sub

    ''' <summary>The lines that follow the first line of the record equal to line.</summary>
    Private Function After(record As String(), line As String, count As Integer) As String()
        Dim start = Array.IndexOf(record, line)
        Assert.True(start >= 0, line)
        Return record.Skip(start + 1).Take(count).ToArray()
    End Function

    <Fact>
    Public Sub NotesKeepTheirContinuationsAndSourcesTheirText()
        Dim hendrik = Rec(WriteOut("radio_general", "out_write.ged"), "@I1@")
        ' A shared note record and a note of the person itself, each of two lines.
        Assert.Equal({"2 CONT Zie ook het archief in Leeuwarden."}, After(hendrik, hendrik.First(Function(l) l.EndsWith("kwam uit Friesland.")), 1))
        Assert.Equal({"2 CONT aan de Kleine Houtstraat."}, After(hendrik, "1 NOTE Hendrik had een smederij", 1))
        ' The source record's text stands on the pointer's line, its citation below it.
        Assert.Equal({"2 PAGE akte 123"}, After(hendrik, "1 SOUR Burgerlijke stand Haarlem Gemeente Haarlem", 1))
        ' Stamboom de Luxe has no CONT: the continuation joins its note.
        hendrik = Rec(WriteOut("radio_SDL", "out_write.ged"), "@I1@")
        Assert.DoesNotContain(hendrik, Function(l) l.Contains("CONT"))
        Assert.Contains(hendrik, Function(l) l.EndsWith("kwam uit Friesland. Zie ook het archief in Leeuwarden."))
        Assert.Contains(hendrik, Function(l) l.EndsWith("Hendrik had een smederij aan de Kleine Houtstraat."))
    End Sub

    <Fact>
    Public Sub FamilySourcesKeepTheirPlaceInEachDialect()
        Dim lines = WriteOut("radio_Melvilin", "out_write.ged")
        Assert.Contains("1 SOUR @F1bron0@", Rec(lines, "@F1@"))
        Assert.Contains(Rec(lines, "@F1bron0@"), Function(l) l.StartsWith("1 TEXT") And l.Contains("Bevolkingsregister Utrecht"))
        Assert.Contains(Rec(WriteOut("radio_SDL", "out_write.ged"), "@F1@"), Function(l) l.StartsWith("1 NOTE") And l.EndsWith("Bevolkingsregister Utrecht"))
        lines = WriteOut("radio_progen", "out_write.ged")
        Assert.Equal({"2 NOTE Bron: titel: Bevolkingsregister Utrecht."}, After(Rec(lines, "@F1@"), "1 SOUR", 1))
        ' A person's source keeps its note below it after a note of the person.
        Assert.StartsWith("2 NOTE Bron: titel: Burgerlijke stand Haarlem Gemeente Haarlem", After(Rec(lines, "@I1@"), "1 SOUR", 1)(0))
        lines = WriteOut("Radio_KSTableau", "out_write.ged")
        Assert.Single(lines, Function(l) l = "0 @F1@ FAM")
        Assert.Contains("1 SOUR Bevolkingsregister Utrecht", Rec(lines, "@F1@"))
    End Sub

    <Fact>
    Public Sub SourcePagesGoIntoTheSourceNotes()
        Assert.Equal({"2 NOTE Bron: titel: Burgerlijke stand Haarlem Gemeente Haarlem, pagina: ak", "3 CONC te 123."}, After(Rec(WriteOut("radio_progen", "out_write.ged"), "@I1@"), "1 SOUR", 2))
        Assert.Contains("2 NOTE Bron: pagina: akte 123.", Rec(WriteOut("Radio_oedipus", "out_write.ged"), "@I1@"))
        ' Melvilin moves each citation into a source record of its own.
        Assert.Contains("1 NOTE pagina: akte 123,", Rec(WriteOut("radio_Melvilin", "out_write.ged"), "@I1bron0@"))
        ' Stamboom de Luxe folds the citation of a cremation or residence, page and all, into a note.
        Dim hendrik = Rec(WriteOut("radio_SDL", "out_cremsour.ged"), "@I1@")
        Assert.DoesNotContain(hendrik, Function(l) l.Contains("PAGE"))
        Assert.Equal(2, hendrik.Count(Function(l) l.StartsWith("1 NOTE") And l.Contains("Bevolkingsregister Haarlem Pagina: ")))
    End Sub

    <Fact>
    Public Sub EventAndFamilyNotesKeepTheirContinuationsBelowThem()
        Dim lines As String() = Nothing
        For Each radio In {"radio_Melvilin", "Radio_KSTableau"}
            lines = WriteOut(radio, "out_write.ged")
            Dim willem = Rec(lines, "@I3@")
            Assert.Equal({"3 CONT dat nu een museum is."}, After(willem, willem.First(Function(l) l.EndsWith("aan de Kleinzand,")), 1))
            Assert.Contains("1 NOTE Willem werd smid.", willem)
        Next
        ' KSTableau writes the family note under the marriage.
        Assert.Equal({"3 CONT de bruiloft was in Hotel De Wijnberg."}, After(Rec(lines, "@F1@"), "2 NOTE Getrouwd na een lange verloving;", 1))
    End Sub

    ' KSTableau labels the note of a baptism (CHR) and of a cremation as theirs, as Melvilin does,
    ' and writes the cremation's date on a line of its own.
    <Fact>
    Public Sub KSTableauLabelsBaptismAndCremationNotes()
        Dim willem = Rec(WriteOut("Radio_KSTableau", "out_write.ged"), "@I3@")
        Assert.Contains("2 NOTE (Doop) Gedoopt in de kerk.", willem)
        Assert.Contains("2 NOTE (Crematie) Gecremeerd op Westerveld.", willem)
        Assert.Equal({"2 DATE 08 Mar 1960", "2 PLAC Driehuis"}, After(willem, "1 CREM", 2))
    End Sub

    ' A note under a person's FAMS link is labelled with the other partner of that family, and its
    ' continuation follows it one level below it (Stamboom de Luxe joins it to the note). A family
    ' without another partner gives the note without a name.
    <Fact>
    Public Sub FamilyLinkNoteNamesThePartner()
        For Each radio In {"Radio_KSTableau", "radio_progen", "radio_SDL", "Radio_phpgedview", "Radio_oedipus"}
            Dim lines = WriteOut(radio, "out_famsnote.ged")
            Dim pieter = Rec(lines, "@I1@")
            Dim note = Array.FindIndex(pieter, Function(l) l.StartsWith("1 NOTE") And l.Contains("(Relatie met Trijntje de Boer"))
            If radio = "radio_SDL" Then
                Assert.EndsWith(") Eerste huwelijk; Trijntje stierf jong.", pieter(note))
            Else
                Assert.EndsWith(") Eerste huwelijk;", pieter(note))
                Assert.Equal("2 CONT Trijntje stierf jong.", pieter(note + 1))
            End If
            Assert.Contains(Rec(lines, "@I4@"), Function(l) l.StartsWith("1 NOTE") And l.Substring(6).Trim() = "Ongehuwd.")
        Next
    End Sub

    ' The FAMS lines are put in order of age, but one with a note below it keeps its place, so each
    ' note stays under its own family.
    <Fact>
    Public Sub FamilyLinkNotesStayUnderTheirOwnFamily()
        Dim pieter = Rec(WriteOut("radio_general", "out_famsnote.ged"), "@I1@")
        Assert.Equal({"2 NOTE Tweede huwelijk."}, After(pieter, "1 FAMS @F2@", 1))
        Assert.Equal({"2 NOTE Eerste huwelijk;", "3 CONT Trijntje stierf jong."}, After(pieter, "1 FAMS @F1@", 2))
    End Sub

    <Fact>
    Public Sub WitnessEventsCarryTheTypeTag()
        Dim lines = WriteOut("radio_general", "out_asso.ged")
        ' Reading a Melvilin file leaves the multimedia question to be asked at the next read.
        cDeclares.multimedtooutput = multimedtooutput_def
        Assert.Equal({"2 TYPE Getuige bij"}, After(Rec(lines, "@I2@"), "1 EVEN", 1))
        Assert.Equal({"2 TYPE Aanw. getuige"}, After(Rec(lines, "@I1@"), "1 EVEN", 1))
    End Sub

    <Fact>
    Public Sub ProgenWritesAnUntypedMarriageAsCivilAndOnlyTheGivenNames()
        Dim lines = WriteOut("radio_progen", "out_write.ged")
        Assert.Contains("1 MARR", Rec(lines, "@F1@"))
        Assert.Contains("2 GIVN Hendrik", Rec(lines, "@I1@"))
    End Sub

    ' Only a text that starts with "@" and holds a second one, and no "@@", is a pointer: notes with
    ' an e-mail address or an escaped "@@" are written in person and family alike.
    <Fact>
    Public Sub NotesWithAnAtSignAreWritten()
        Dim lines = WriteOut("radio_general", "out_at.ged")
        Assert.Contains("1 NOTE Schreef brieven via j.hoekstra@example.nl", Rec(lines, "@I1@"))
        Assert.Equal({"1 NOTE @@ Archief: info@tresoar.nl", "1 NOTE Mail via f@example.nl"}, Rec(lines, "@F1@").Where(Function(l) l.StartsWith("1 NOTE")))
    End Sub

    <Fact>
    Public Sub Utf8WriteLeavesNoTemporaryFile()
        ' WriteOut checks that no temp2 file is left.
        Assert.Equal("1 CHAR UTF8", WriteOut("radio_general", "out_write.ged", True).First(Function(l) l.StartsWith("1 CHAR")))
    End Sub
End Class
