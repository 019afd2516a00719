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
End Class
