''' <summary>
''' The manual-choice dialog of addvaluetouse: two conflicting values of one tag, an own input and
''' per value what to do with it. OK keeps the choice as a "handmatige keuzes" row and sets merged.
''' </summary>
Public Class dupl2
    Public Dataset21 As dataset2
    Public dsn As Integer, taglevel1 As Integer, taglevel2 As Integer
    Public item2 As Object, eigeninvoer As String = "", Selectstring As String = ""
    Public merged As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Dataset21 = New dataset2
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The row is found again as addvaluetouse looks it up: the subtag (the main tag when there
        ' is none) and the two values as the text boxes show them. RadioButton2 makes the choice
        ' apply without asking at later merges.
        Dim rij As DataRow
        Dim gevonden() As DataRow = Nothing
        If Selectstring <> "" Then gevonden = Dataset21.handmatige_keuzes.Select(Selectstring)
        If gevonden Is Nothing OrElse gevonden.Length = 0 Then
            rij = Dataset21.handmatige_keuzes.NewRow
            rij("gebruik bij inlezen") = "nee"
            Dataset21.handmatige_keuzes.Rows.Add(rij)
        Else
            rij = gevonden(0)
        End If
        rij("tag") = If(taglevel2 = 0, Label1.Text, Label3.Text)
        rij("value1") = TextBox1.Text
        rij("value2") = TextBox2.Text
        rij("eigen invoer") = TextBox3.Text
        rij("actie1") = ComboBox1.Text
        rij("actie2") = ComboBox2.Text
        rij("actie3") = ComboBox3.Text
        rij("gebruik bij merge") = If(RadioButton2.Checked, "ja", "nee")
        If InStr(tagmetrules, "_" + rij("tag") + "_") <= 0 Then tagmetrules += "_" + rij("tag") + "_"
        If filenamekeuzes <> "" Then Dataset21.WriteXml(filenamekeuzes, XmlWriteMode.IgnoreSchema)
        eigeninvoer = TextBox3.Text
        merged = True
        Me.Close()
    End Sub

End Class
