Public Class ReadTests
    <Fact>
    Public Sub Option0ReadsPersonsAndFamilies()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("family.ged")
        Dim s = Module1.gsets.dc(1)
        Assert.Equal(3, s.numpersons)
        Assert.Equal(1, s.numrelations)
    End Sub

    ' A NOTE record with its text on the 0-line and CONT or CONC lines below it keeps its text, and
    ' the persons keep their pointers to it, also when it is the last record before TRLR.
    <Fact>
    Public Sub NoteRecordWithTextOnItsZeroLineIsRead()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("r16_note.ged")
        Dim s = Module1.gsets.dc(1)
        For Each n In {"1", "2"}
            Assert.Contains(s.pers(s.decodepersnum("@I" & n & "@", False)).recs, Function(r) r.tag = gedtags.TNOTE AndAlso r.data = "@N" & n & "@")
        Next
        Dim n1 = s.refs(s.decoderefsnum("@N1@ NOTE", True)).recs
        Assert.Equal({"Gerrit was schipper", "op de trekschuit."}, {n1(2).data, n1(3).data})
        Dim n2 = s.refs(s.decoderefsnum("@N2@ NOTE", True)).recs
        Assert.StartsWith("Trijntje kwam uit Sneek", n2(2).data)
        Assert.EndsWith("en trouwde in Leeuwarden.", n2(2).data)
    End Sub

    ' A NOTE record whose text on its 0-line holds an "@" (an e-mail address) keeps its text, and
    ' the person keeps the pointer to it.
    <Fact>
    Public Sub NoteRecordWithAnAtInItsTextIsRead()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("r23_atnote.ged")
        Dim s = Module1.gsets.dc(1)
        Assert.Contains(s.pers(1).recs, Function(r) r.tag = gedtags.TNOTE AndAlso r.data = "@N1@")
        Dim n1 = s.refs(s.decoderefsnum("@N1@ NOTE", True)).recs
        Assert.Equal({"Foto's van p.visser@upcmail.nl in 2019,", "met de trouwakte."}, {n1(2).data, n1(3).data})
    End Sub

    ' Plain lines keep what they hold: a name without slashes keeps its text, brackets around the
    ' slashes stay with the surname, a Dutch month gives its own month, and a MARS line does not
    ' cost the family its last line.
    <Fact>
    Public Sub PlainLinesKeepTheirText()
        StartProgram()
        Module1.menu1.activeoption = 0
        ReadFile("rd_plain.ged")
        Dim s = Module1.gsets.dc(1)
        Dim jan = s.pers(s.decodepersnum("@I1@", False))
        Assert.Contains(jan.recs, Function(r) r.tag = gedtags.TNAME AndAlso r.data.Trim = "Jan")
        Assert.Equal("Marie/(Pietersen)/", s.pers(s.decodepersnum("@I2@", False)).name)
        Assert.Equal(New Date(1900, 3, 5), jan.cbirtdate)
        Assert.Contains(s.fams(1).recs, Function(r) r.tag = gedtags.TNOTE AndAlso r.data = "Slotregel")
    End Sub

    ' A shared note of more than 1000 lines is read and written whole.
    <Fact>
    Public Sub LongNoteRecordIsReadAndWritten()
        StartProgram()
        Module1.menu1.activeoption = 0
        Dim name = Path.Combine(workdir, "rd_longnote.ged")
        File.WriteAllLines(name, File.ReadAllLines(DataFile("family.ged")).TakeWhile(Function(l) l <> "0 TRLR").
            Concat({"0 @I4@ INDI", "1 NOTE @N1@", "0 @N1@ NOTE Lang"}).Concat(Enumerable.Range(1, 1200).Select(Function(n) "1 CONT regel " & n)).Concat({"0 TRLR"}))
        ReadFile(name)
        Dim s = Module1.gsets.dc(1)
        Assert.Equal(1202, s.refs(s.decoderefsnum("@N1@ NOTE", True)).recs.GetUpperBound(0))
        cDeclares.idtorin = 2
        Dim lines = WriteSet1("General", Path.Combine(workdir, "rd_longnote.out.ged"))
        Assert.Equal(1200, lines.Count(Function(l) l.Trim.StartsWith("2 CONT") AndAlso l.Contains("regel ")))
    End Sub
End Class
