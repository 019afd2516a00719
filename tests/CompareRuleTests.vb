Imports System.Windows.Forms
''' <summary>The rules the duplicate search and the file comparison rest on: calcdiv, calcmatch, brosys.</summary>
Public Class CompareRuleTests
    ' Records as "level tag data"; element 0 stays unused, as in the program's record arrays.
    Private Shared Function R(ParamArray lines() As String) As commonconstandstrucs.gedcomrec()
        Dim a(lines.Length) As commonconstandstrucs.gedcomrec
        For k As Integer = 0 To lines.Length - 1
            Dim p() As String = lines(k).Split(New Char() {" "c}, 3)
            a(k + 1).level = CByte(p(0))
            a(k + 1).tag = [Enum].Parse(GetType(commonconstandstrucs.gedtags), "T" & p(1))
            a(k + 1).data = If(p.Length > 2, p(2), "")
        Next
        Return a
    End Function

    <Fact>
    Public Sub CalcdivKeepsOnlyTheDifferingBlocks()
        StartProgram()
        Dim a = R("0 INDI @I1@", "1 NAME Jan /Smit/", "1 BIRT", "2 DATE 1 JAN 1900", "2 PLAC Leiden", "1 OCCU bakker")
        Dim b = R("0 INDI @I2@", "1 NAME Jan /Smit/", "1 BIRT", "2 DATE 1 JAN 1900", "2 PLAC Delft")
        subs_misc.calcdiv(a, b)
        Assert.Equal(4, a.GetUpperBound(0))
        Assert.Equal(3, b.GetUpperBound(0))
        Assert.Equal("Delft", b(3).data)
        a = R("0 INDI @I1@", "1 NAME Jan /Smit/", "1 SEX M")
        b = R("0 INDI @I2@", "1 SEX M", "1 NAME Jan /Smit/")
        subs_misc.calcdiv(a, b)
        Assert.Equal(0, a.GetUpperBound(0))
        Assert.Equal(0, b.GetUpperBound(0))
    End Sub

    ' With the duplicate search's flags set, parent links are not compared and count as no
    ' difference; "nofilter" compares them.
    <Fact>
    Public Sub CalcdivLeavesOutParentLinksUnlessNofilter()
        StartProgram()
        For t As Integer = 1 To 13 : cDeclares.commonskips(t) = t >= 6 : Next
        Dim a = R("0 INDI @I1@", "1 FAMC @F1@", "1 SEX M")
        Dim b = R("0 INDI @I2@", "1 FAMC @F2@", "1 SEX M")
        subs_misc.calcdiv(a, b)
        Assert.Equal(0, a.GetUpperBound(0))
        Assert.Equal(0, b.GetUpperBound(0))
        a = R("0 INDI @I1@", "1 FAMC @F1@", "1 SEX M")
        b = R("0 INDI @I2@", "1 FAMC @F2@", "1 SEX M")
        subs_misc.calcdiv(a, b, "nofilter")
        Assert.Equal("@F1@", a(1).data)
        Assert.Equal(1, a.GetUpperBound(0))
    End Sub

    <Fact>
    Public Sub BrothersAreNoDuplicatesButACopyIs()
        StartProgram()
        Module1.menu1.activeoption = 0
        cDeclares.perc_equalvalue = 75
        ReadFile("cmp_brothers.ged")
        Dim s = Module1.gsets.dc(1)
        Dim jan = s.decodepersnum("@I3@", False), klaas = s.decodepersnum("@I4@", False), piet = s.decodepersnum("@I1@", False)
        s.pers(jan).fatherid = "@I1@" : s.pers(jan).motherid = "@I2@"
        s.pers(klaas).fatherid = "@I1@" : s.pers(klaas).motherid = "@I2@"
        Dim brother = s.decodepersnum("@I5@", False)
        s.pers(brother).fatherid = "@I1@" : s.pers(brother).motherid = "@I2@"
        Assert.True(subs_misc.brosys(1, jan, klaas, 1))
        Assert.False(subs_misc.brosys(1, jan, piet, 1))
        Assert.Equal(100, subs_misc.calcmatch(jan, jan, 1, 1))
        Assert.True(subs_misc.calcmatch(jan, klaas, 1, 1) < cDeclares.perc_equalvalue)
        ' The candidates getmatches keeps for Jan: his brother of the same name, listed before the
        ' copy of Jan, is passed over and the copy stays.
        Dim bmv1() As Integer = Nothing, bmv2() As Integer = Nothing
        subs_misc.getmatches(1, 1, bmv1, bmv2, True, 1)
        Assert.True(s.pers(jan).maybesameas.contains("@I6@"), s.pers(jan).maybesameas.values)
    End Sub

    ' rangesoverlap: a year with a qualifier is that year, not its January, so it overlaps a day
    ' later in the year; the overlap of a day and its year is the day, written as formatdate
    ' reads it whatever the machine's date format.
    <Fact>
    Public Sub RangesoverlapReadsQualifiedYearAndGivesTheDay()
        StartProgram()
        Dim overlap As String = ""
        Assert.True(subs_misc.rangesoverlap("ABT 1848", "22 APR 1848", overlap))
        Assert.True(subs_misc.rangesoverlap("5 MAY 1882", "EST 1882", overlap))
        Assert.True(subs_misc.rangesoverlap("12 JAN 1920", "1920", overlap))
        Assert.Equal("12 JAN 1920", overlap.Trim().ToUpper())
        ' An approximate date is widened by its own qualifier, not by the other date's: ten days
        ' apart, an exact date and an approximate one overlap, in either order and at either end.
        Assert.True(subs_misc.rangesoverlap("10 JAN 1850", "ABT 20 JAN 1850", overlap))
        Assert.True(subs_misc.rangesoverlap("ABT 20 JAN 1850", "10 JAN 1850", overlap))
        Assert.True(subs_misc.rangesoverlap("25 DEC 1850", "ABT 20 DEC 1850", overlap))
        Assert.True(subs_misc.rangesoverlap("BETWEEN 1849 AND ABT 20 DEC 1850", "25 DEC 1850", overlap))
        ' An approximate year reaches two years back and forth, an approximate month six months, not
        ' 15 days.
        Assert.True(subs_misc.rangesoverlap("ABT 1850", "1849", overlap))
        Assert.True(subs_misc.rangesoverlap("1 JUN 1848", "EST 1850", overlap))
        Assert.True(subs_misc.rangesoverlap("ABT MAR 1850", "15 OCT 1849", overlap))
        Assert.False(subs_misc.rangesoverlap("ABT MAR 1850", "15 JUL 1849", overlap))
        Assert.True(subs_misc.rangesoverlap("ABT 1850", "1851", overlap))
        Assert.True(subs_misc.rangesoverlap("1 JUN 1852", "EST 1850", overlap))
        Assert.True(subs_misc.rangesoverlap("ABT MAR 1850", "15 JUN 1850", overlap))
        Assert.False(subs_misc.rangesoverlap("ABT 1850", "1853", overlap))
    End Sub

    ' formatdate writes the month in English whatever the machine's locale: under a Dutch one
    ' "3 MAR 1850" stays a day, not a range.
    <Fact>
    Public Sub FormatdateKeepsTheDayUnderADutchLocale()
        StartProgram()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("nl-NL")
        Try
            Assert.Equal("03 Mar 1850", subs_misc.formatdate("3 MAR 1850"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' A numeric date that decides only its year takes the day's place from the last full date, and
    ' the year's old place when the year now stands there: day first from the start, then year
    ' first. formatdate runs in a new application domain, so no earlier test sets those places.
    <Fact>
    Public Sub NumericDatesAreReadDayOrYearFirst()
        Dim domain = AppDomain.CreateDomain("fresh", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            domain.DoCallBack(AddressOf FormatDates)
            Assert.Equal("02 Apr 1880|02 Apr 1880|12 Mar 1880", domain.GetData("dates"))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared Sub FormatDates()
        Dim dates = {"02-04-1880", "1880-04-02", "1880 MAR 12"}.Select(Function(d) subs_misc.formatdate(d))
        AppDomain.CurrentDomain.SetData("dates", String.Join("|", dates))
    End Sub

    ' Repairing a family with two husbands and one wife (option 5): once the two are no duplicates,
    ' the question which partner stays counts the husbands.
    <Fact>
    Public Sub PartnerQuestionCountsTheHusbands()
        StartProgram()
        Module1.menu1.activeoption = 5
        cDeclares.procopt_automatic_merge = -1
        Dim question As String = ""
        ReadFile("slip_twohusb.ged", 1, Function(f As Form)
                                             Dim d = TryCast(f, screen_dispdiv)
                                             If d IsNot Nothing Then
                                                 d.RadioButton4.Checked = True
                                                 d.Button2.PerformClick()
                                                 Return True
                                             End If
                                             Dim o = TryCast(f, screen_opts_conv)
                                             If o IsNot Nothing AndAlso o.Problem.Text.Contains("HUSB") Then
                                                 question = o.Problem.Text
                                                 o.option2.Checked = True
                                             End If
                                             Return False
                                         End Function)
        Assert.Contains("heeft 2 personen in de rol HUSB", question)
    End Sub
End Class
