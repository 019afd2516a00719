Imports System.Windows.Forms
''' <summary>
''' Reading converts a file from the dialect named in its header (1 SOUR, else 1 DEST): each
''' dialect's sample is read as menu option 5 reads it and written back in the general dialect.
''' </summary>
Public Class InputTests
    ''' <summary>
    ''' Reads the sample as option 5 does, then writes set 1 in the general dialect as the OK of
    ''' screen_gedcom_out does. Returns the written lines, trimmed.
    ''' </summary>
    Private Function ReadAndWrite(name As String, Optional answer As Func(Of Form, Boolean) = Nothing) As String()
        StartProgram()
        Module1.menu1.activeoption = 5
        Dim answers As Func(Of Form, Boolean) = Function(f) CommonAnswers(f) OrElse (answer IsNot Nothing AndAlso answer(f))
        ReadFile(name, 1, answers)
        fread.resolverefsfase1(1, False)
        Return WriteSet1("General", Path.Combine(workdir, Path.GetFileName(name) & ".out.ged"), answers).Select(Function(l) l.Trim()).ToArray()
    End Function

    ''' <summary>Picks option n of a screen_opts_conv dialog and leaves the OK to WithAnswers.</summary>
    Private Shared Function Pick(f As Form, n As Integer) As Boolean
        DirectCast(f.Controls.Find("option" & n, True)(0), RadioButton).Checked = True
        Return False
    End Function

    ''' <summary>The questions every read asks: no common note, a blank between CONC parts, no hidden references.</summary>
    Private Shared Function CommonAnswers(f As Form) As Boolean
        Dim c = TryCast(f, screen_opts_conv)
        If c Is Nothing Then Return False
        For Each q In {"gemeenschappelijke", "voortgezette regels", "verborgen verwijzingen"}
            If c.Problem.Text.Contains(q) Then Pick(f, 1)
        Next
        ' The ids of the written file: sequential numbers.
        If c.Problem.Text.Contains("identificaties") Then Pick(f, 3)
        Return False
    End Function

    ''' <summary>Asserts that the lines hold these lines one after another.</summary>
    Private Shared Sub AssertRun(lines As String(), ParamArray run As String())
        For k = 0 To lines.Length - run.Length
            If run.Select(Function(r, n) lines(k + n) = r).All(Function(b) b) Then Return
        Next
        Assert.True(False, "Not found in order: " & String.Join(" | ", run) & vbLf & String.Join(vbLf, lines))
    End Sub

    ''' <summary>A copy of the sample with the given record added at its end. Returns the copy's path.</summary>
    Private Shared Function WithRecord(name As String, record As IEnumerable(Of String)) As String
        Dim copy = Path.Combine(workdir, "long_" & Path.GetFileName(name))
        File.WriteAllLines(copy, File.ReadAllLines(DataFile(name)).TakeWhile(Function(l) l <> "0 TRLR").Concat(record).Concat({"0 TRLR"}))
        Return copy
    End Function

    ' The schema stands last in the header, where FTW puts it; the person after it is read too.
    <Fact>
    Public Sub FtwEventsSchemaAndAddress()
        Dim lines = ReadAndWrite("in_ftw.ged")
        Assert.Contains("1 NAME Jan/Smit/", lines)
        Assert.Contains("2 DATE ABT 1850", lines)
        AssertRun(lines, "1 EVEN", "2 TYPE Emigratie", "2 DATE 1880", "2 PLAC Rotterdam")
        AssertRun(lines, "1 EVEN", "2 TYPE LDS Nummer", "2 NOTE 12AB-34")
        AssertRun(lines, "1 EVEN", "2 TYPE Militaire dienst", "2 NOTE Soldaat")
        AssertRun(lines, "1 EVEN", "2 TYPE medische gegevens", "2 NOTE Astma")
        Assert.Contains("1 REFN 1234ABCD", lines)
        AssertRun(lines, "1 RESI", "2 ADDR", "3 CONT Dorpsstraat 1, Urk")
        AssertRun(lines, "1 DIV Y", "2 DATE 1890")
        ' A marriage whose type is no divorce keeps its type: a religious one is a church marriage.
        AssertRun(lines, "1 MARB", "2 DATE 05 May 1875")
        AssertRun(lines, "1 CHIL @I3@", "2 PEDI Adopted")
        ' A family event that is no divorce keeps its own EVEN line above its details.
        AssertRun(lines, "1 EVEN", "2 TYPE verloving", "2 DATE 1874")
        ' A picture under a source citation moves to the person's end, above its own details.
        AssertRun(lines, "1 OBJE", "2 FORM jpg", "2 FILE akte.jpg")
        ' Nothing of it stays at the old place, and a picture at a record's end or one level higher moves whole.
        AssertRun(lines, "2 SOUR Doopboek Urk", "1 EVEN")
        AssertRun(lines, "2 SOUR Akte", "1 OBJE", "2 FILE dood.jpg")
        AssertRun(lines, "1 BURI", "1 OBJE", "2 FILE graf.jpg")
        ' A marriage typed as a divorce gives its details to the divorce, one level below it.
        lines = ReadAndWrite(WithRecord("in_ftw.ged", {"0 @F4@ FAM", "1 HUSB @I3@", "1 MARR", "2 TYPE Divorced", "2 DATE 1910", "2 PLAC Urk"}))
        AssertRun(lines, "1 DIV Y", "2 DATE 1910", "2 PLAC Urk")
        ' A family whose last line is an event with nothing below it.
        lines = ReadAndWrite(WithRecord("in_ftw.ged", {"0 @F2@ FAM", "1 HUSB @I3@", "1 EVEN"}))
        AssertRun(lines, "1 EVEN", "0 TRLR")
        ' A family whose last line is a child's tie to the mother.
        lines = ReadAndWrite(WithRecord("in_ftw.ged", {"0 @F3@ FAM", "1 WIFE @I2@", "1 CHIL @I3@", "2 _FREL Natural", "2 _MREL Adopted"}))
        AssertRun(lines, "2 PEDI (M) Adopted", "0 TRLR")
        ' Each address becomes three lines, so this person's converted record passes 1000 lines.
        lines = ReadAndWrite(WithRecord("in_ftw.ged", {"0 @I9@ INDI", "1 NAME Klaas /Lang/"}.Concat(Enumerable.Range(1, 400).Select(Function(n) "1 ADDR Dorpsweg " & n))))
        Assert.Equal(400, lines.Count(Function(l) l.StartsWith("3 CONT Dorpsweg ")))
    End Sub

    <Fact>
    Public Sub FtwSchemaAlsoOnALaterRead()
        ReadAndWrite("in_own.ged")
        Dim lines = ReadAndWrite("in_ftw.ged")
        AssertRun(lines, "1 EVEN", "2 TYPE Militaire dienst", "2 NOTE Soldaat")
    End Sub

    <Fact>
    Public Sub LegacyLinesCleared()
        Dim lines = ReadAndWrite("in_legacy.ged")
        Assert.Contains("1 REFN 5C2A01", lines)
        Assert.DoesNotContain(lines, Function(l) l.Contains("LONG") OrElse l.Contains("MAP") OrElse l.Contains("LATI"))
    End Sub

    <Fact>
    Public Sub MelvilinSpecials()
        Dim lines = ReadAndWrite("in_melvilin.ged")
        AssertRun(lines, "1 EVEN", "2 TYPE Predikaat", "2 NOTE jonkheer")
        AssertRun(lines, "2 DATE 02 Feb 1800", "2 NOTE tijdstip van geboorte: 10.30")
        AssertRun(lines, "2 DATE 04 Apr 1870", "2 NOTE tijdstip van overlijden: 23.15")
        AssertRun(lines, "1 CENS", "2 NOTE volkstelling")
        AssertRun(lines, "1 EVEN", "2 TYPE opleiding", "2 NOTE rechten", "2 DATE 1820")
        AssertRun(lines, "1 EVEN", "2 TYPE bezit", "2 NOTE huis", "1 EVEN", "2 TYPE Opleiding", "2 NOTE notaris")
        AssertRun(lines, "1 EVEN", "2 NOTE burgemeester", "2 DATE 1840")
        Assert.Contains("1 TITL baron (1850)", lines)
        AssertRun(lines, "1 MARR", "2 NOTE vermoedelijke relatie")
        Assert.Contains("1 NOTE geen relatie", lines)
        ' Each event with a value becomes two lines, so this person's converted record passes 1000 lines.
        lines = ReadAndWrite(WithRecord("in_melvilin.ged", {"0 @I9@ INDI", "1 NAME Klaas /Lang/"}.Concat(Enumerable.Range(1, 600).Select(Function(n) "1 EVEN ambt " & n))))
        Assert.Equal(600, lines.Count(Function(l) l.StartsWith("2 NOTE ambt ")))
    End Sub

    <Fact>
    Public Sub HazaDataOptionsAskedOneByOne()
        Dim asked As New List(Of String)
        Dim answers As Func(Of Form, Boolean) =
            Function(f)
                Dim c = TryCast(f, screen_opts_conv)
                If c Is Nothing Then Return False
                asked.Add(c.Problem.Text)
                For Each q In {"set opties|3", "#-tekens|1", "patroniem|1", "extra namen|1", "getuigen|2", "het adres|4", "levend/overleden|2", "vondelingen|3", "rol bij een bron|2", "betrokken instantie|1"}
                    If c.Problem.Text.Contains(q.Split("|"c)(0)) Then Return Pick(f, CInt(q.Split("|"c)(1)))
                Next
                Return False
            End Function
        ' Multimedia option 1 takes pictures over.
        cDeclares.multimedtooutput = 1
        Dim lines = ReadAndWrite("in_haza.ged", answers)
        Assert.Equal(10, asked.Where(Function(q) Not q.Contains("gemeenschappelijke") AndAlso Not q.Contains("voortgezette") AndAlso Not q.Contains("verborgen") AndAlso Not q.Contains("identificaties")).Count())
        AssertRun(lines, "1 NAME Jan Pietersz/Haas/", "2 NOTE Patroniem", "1 NICK Johannes Haas")
        ' Text between # signs becomes a source note under its own line, and under a name one at the person's end.
        AssertRun(lines, "1 OCCU bakker", "2 SOUR", "3 NOTE volgens akte")
        AssertRun(lines, "1 NAME Trijn/Vos/", "1 SEX F")
        AssertRun(lines, "1 FAMS @F1@", "1 SOUR", "2 NOTE ook Catharina")
        Assert.Contains(lines, Function(l) l.EndsWith("NOTE volgens akte"))
        AssertRun(lines, "2 DATE 01 May 1901", "2 NOTE Onwettig")
        AssertRun(lines, "1 CHR", "2 NOTE getuigen bij de doop: Piet Haas en  Klaas Haas")
        Assert.Contains("2 CAUS Verdronken", lines)
        AssertRun(lines, "1 RESI", "2 ADDR Kerkstraat 5", "2 CITY Haarlem")
        AssertRun(lines, "1 EVEN", "2 TYPE vondeling", "2 DATE 1901")
        AssertRun(lines, "2 NOTE Rol dopeling", "2 OBJE", "3 FILE akte.jpg")
        Assert.EndsWith("NOTE Datum 1901", lines(Array.IndexOf(lines, "3 FILE akte.jpg") + 1))
        Assert.Contains(lines, Function(l) l.StartsWith("1 NOTE In leven volgens gegevens van"))
        Assert.Contains("2 NOTE Nadere aanduiding hierbij: kerk", lines)
        AssertRun(lines, "1 DIV", "2 NOTE Betrokken instantie: Rechtbank Haarlem")
        ' Option 2 leaves a picture out with its details.
        cDeclares.multimedtooutput = 2
        lines = ReadAndWrite("in_haza.ged", answers)
        cDeclares.multimedtooutput = multimedtooutput_def
        AssertRun(lines, "2 NOTE Rol dopeling", "1 FAMS @F1@")
    End Sub

    ' A header with just HAZA is converted too; with the fixed option set, text between # signs
    ' becomes a note one level below its line, and 1 _ALIV J a note after the line before it.
    <Fact>
    Public Sub HazaHeaderWithFixedOptions()
        Dim fixedset As Func(Of Form, Boolean) = Function(f) TypeOf f Is screen_opts_conv AndAlso DirectCast(f, screen_opts_conv).Problem.Text.Contains("set opties") AndAlso Pick(f, 1)
        Dim lines = ReadAndWrite("in_haza_head.ged", fixedset)
        AssertRun(lines, "2 PLAC Haarlem", "3 NOTE volgens doopboek")
        Assert.StartsWith("1 NOTE In leven volgens gegevens van", lines(Array.IndexOf(lines, "1 SEX F") + 1))
        ' Each address becomes five lines, so this person's converted record passes 1000 lines.
        lines = ReadAndWrite(WithRecord("in_haza_head.ged", {"0 @I9@ INDI", "1 NAME Klaas /Lang/"}.Concat(Enumerable.Range(1, 200).Select(Function(n) "1 ADDR Kerkstraat " & n & ", Haarlem"))), fixedset)
        Assert.Equal(200, lines.Count(Function(l) l.StartsWith("2 PLAC Kerkstraat ")))
    End Sub

    <Fact>
    Public Sub ProgenTags()
        Dim lines = ReadAndWrite("in_progen.ged")
        AssertRun(lines, "1 NICK Henk", "1 NAME Hendrik/Mulder/")
        AssertRun(lines, "1 RFN 17", "1 RFN A12")
        Assert.Contains("2 WITN Jan Mulder", lines)
        AssertRun(lines, "1 CREM", "2 DATE 1950")
        Assert.Contains("1 NOTE boer", lines)
        Assert.Contains("1 NOTE Woonadres: markt 3", lines)
        AssertRun(lines, "1 NAME Geertje/Kok/", "1 SEX F")
        Assert.Contains("1 NOTE kenmerk: 5", lines)
        AssertRun(lines, "1 MARR", "2 DATE 04 Apr 1905", "2 TYPE Civil")
        Assert.Contains("2 NOTE Godsdienst: NH", lines)
        AssertRun(lines, "1 EVEN", "2 TYPE Living together")
        ' A family whose long note is followed by a marriage, which gets a TYPE line too.
        lines = ReadAndWrite(WithRecord("in_progen.ged", {"0 @F9@ FAM", "1 HUSB @I1@"}.Concat(Enumerable.Range(1, 997).Select(Function(n) If(n = 1, "1 NOTE Kroniek", "2 CONT regel " & n))).Concat({"1 MARR"})))
        AssertRun(lines, "1 MARR", "2 TYPE Civil", "0 TRLR")
    End Sub

    <Fact>
    Public Sub SdlNoteBlanks()
        Dim lines = ReadAndWrite("in_sdl.ged")
        Assert.Contains("1 NOTE Boer in Drenthe en Groningen", lines)
    End Sub

    <Fact>
    Public Sub ReunionFactsNamesAndNotes()
        Dim lines = ReadAndWrite("in_reunion.ged")
        AssertRun(lines, "1 EVEN", "2 TYPE Titel achter de naam", "2 NOTE jr.", "1 NAME Thomas/van den Berg/")
        AssertRun(lines, "1 EVEN", "2 TYPE Beroep", "2 NOTE smid", "1 EVEN", "2 TYPE medische gegevens", "2 NOTE jicht")
        AssertRun(lines, "1 RESI", "2 ADDR", "3 CONT Molenweg 2, Assen")
        AssertRun(lines, "1 EVEN", "2 TYPE schilderes")
        Assert.Contains(lines, Function(l) l.EndsWith("NOTE tweede regel  blz 4"))
        AssertRun(lines, "1 MARR", "2 DATE 03 Mar 1990", "2 TYPE Civil")
        AssertRun(lines, "1 DIV", "2 DATE 1995")
        AssertRun(lines, "1 CHIL @I3@", "2 PEDI (F) adopted")
        AssertRun(lines, "1 RESI Assen", "2 NOTE Assen", "2 DATE 1990")
        ' A family whose last line is a child's tie to the mother.
        lines = ReadAndWrite(WithRecord("in_reunion.ged", {"0 @F3@ FAM", "1 WIFE @I2@", "1 CHIL @I3@", "2 _FREL natural", "2 _MREL adopted"}))
        AssertRun(lines, "2 PEDI (M) adopted", "0 TRLR")
        ' A note of 1200 lines, and a person whose addresses of three lines each take it past 1000 lines.
        lines = ReadAndWrite(WithRecord("in_reunion.ged", {"0 @I9@ INDI", "1 NAME Klaas /Lang/", "1 NOTE @N9@"}.Concat(Enumerable.Range(1, 400).Select(Function(n) "1 ADDR Veldweg " & n)).
            Concat({"0 @N9@ NOTE Kroniek"}).Concat(Enumerable.Range(1, 1200).Select(Function(n) "1 CONT regel " & n))))
        Assert.Contains(lines, Function(l) l.EndsWith(" regel 1200"))
        Assert.Equal(400, lines.Count(Function(l) l.StartsWith("3 CONT Veldweg ")))
    End Sub

    ' The menu opens with option 0 preselected; its box for the GD-Win tables is ticked there, and
    ' the read takes it as screen_files does. The file's path is as the file dialog gives it.
    <Fact>
    Public Sub GdwinWithTables()
        StartProgram()
        Module1.gsets.dc(1) = New gedcomset(1)
        Dim enabled As Boolean
        WithAnswers(Sub() dodialog(Module1.menu1), Function(f)
            If f IsNot Module1.menu1 Then Return False
            f.BeginInvoke(New MethodInvoker(Sub()
                GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                enabled = Module1.menu1.procopt_enrich.Enabled
                Module1.menu1.procopt_enrich.Checked = True
                f.Close()
            End Sub))
            Return True
        End Function)
        Assert.True(enabled)
        cDeclares.procopt_enrich = Module1.menu1.procopt_enrich.Checked
        Dim lines = ReadAndWrite("in_gdwin/in_gdwin.ged")
        cDeclares.procopt_enrich = False
        AssertRun(lines, "1 ALIA Gert", "1 NAME Gerrit/Post/")
        AssertRun(lines, "1 BIRT", "2 SOUR geboorteakte nr. 101")
        Assert.Contains("2 WITN Jan /Post/", lines)
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("1 CHAN") OrElse l.StartsWith("3 TIME"))
        AssertRun(lines, "1 RESI", "2 ADDR", "3 CONT Dorpsweg 4", "3 CITY Zwolle", "3 POST 8011 AB", "2 NOTE boerderij")
        Assert.Contains("2 DATE FROM 1870 TO 1880", lines)
        AssertRun(lines, "1 DEAT Y", "2 SOUR overlijdensakte nr. 55")
        Assert.Contains(lines, Function(l) l.EndsWith("TITL Doopboek Zwolle"))
        AssertRun(lines, "1 MARR", "2 DATE 02 May 1875", "2 TYPE Civil", "2 SOUR huwelijksakte nr. 45")
        Assert.Contains("2 NOTE Godsdienst: NH", lines)
        AssertRun(lines, "1 MARR", "2 DATE 20 Apr 1880", "2 PLAC Zwolle", "1 MARB", "2 DATE 01 Apr 1880")
        Assert.Equal(3, lines.Count(Function(l) l.EndsWith(" FAM")))
        ' A family whose spouses the table lists in the other order is still the same family: a copy
        ' of the tables with the two spouse numbers of marriage 0 swapped.
        Dim rev = Path.Combine(workdir, "in_gdwin_rev")
        Directory.CreateDirectory(rev)
        For Each f In Directory.GetFiles(DataFile("in_gdwin"))
            File.Copy(f, Path.Combine(rev, Path.GetFileName(f)), True)
        Next
        Dim huwel = Path.Combine(rev, "huweltab.txt")
        File.WriteAllText(huwel, File.ReadAllText(huwel).Replace(vbTab & "1" & vbTab & "0" & vbTab, vbTab & "0" & vbTab & "1" & vbTab))
        cDeclares.procopt_enrich = True
        lines = ReadAndWrite(Path.Combine(rev, "in_gdwin.ged"))
        cDeclares.procopt_enrich = False
        Assert.Equal(3, lines.Count(Function(l) l.EndsWith(" FAM")))
        ' A family whose long note is followed by a marriage, which gets a TYPE line too.
        lines = ReadAndWrite(WithRecord("in_gdwin/in_gdwin.ged", {"0 @F9@ FAM", "1 HUSB @I3@", "1 WIFE @I4@"}.Concat(Enumerable.Range(1, 996).Select(Function(n) If(n = 1, "1 NOTE Kroniek", "2 CONT regel " & n))).Concat({"1 MARR"})))
        AssertRun(lines, "1 MARR", "2 TYPE Civil", "0 TRLR")
    End Sub

    <Fact>
    Public Sub FamyxKeepsItsTags()
        Dim lines = ReadAndWrite("in_famyx.ged")
        Assert.Contains("1 _TITL2 ir.", lines)
        Assert.Contains("2 _CHUR Grote Kerk", lines)
    End Sub

    <Fact>
    Public Sub OwnDialectWithoutDestStays()
        ReadAndWrite("in_own.ged")
        Assert.Equal("GEDCOMPARE", Module1.gsets.dc(1).dialect)
    End Sub
End Class
