<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class updatekeuzes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Public WithEvents titel As System.Windows.Forms.Label
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents Splitter1 As System.Windows.Forms.Splitter
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContentsHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MnuIndexHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MnuSearchHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuAbout As System.Windows.Forms.MenuItem
    Public WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents C1FlexGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Dataset21 As gedcompare_7._3.dataset2
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(updatekeuzes))
        Me.titel = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuContentsHelp = New System.Windows.Forms.MenuItem
        Me.MnuIndexHelp = New System.Windows.Forms.MenuItem
        Me.MnuSearchHelp = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MnuAbout = New System.Windows.Forms.MenuItem
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.C1FlexGrid1 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Dataset21 = New gedcompare_7._3.dataset2
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dataset21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'titel
        '
        Me.titel.Dock = System.Windows.Forms.DockStyle.Top
        Me.titel.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.titel.ForeColor = System.Drawing.Color.Firebrick
        Me.titel.Location = New System.Drawing.Point(0, 0)
        Me.titel.Name = "titel"
        Me.titel.Size = New System.Drawing.Size(792, 54)
        Me.titel.TabIndex = 15
        Me.titel.Text = "Pas uw eerdere keuzes aan"
        Me.titel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 54)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(792, 110)
        Me.Panel1.TabIndex = 16
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(568, 64)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(192, 32)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "&Keuzelijst uitschakelen"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(304, 64)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(192, 32)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Wijzigingen &terugzetten"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(24, 64)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(192, 32)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "&Gegevens gebruiken"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(744, 72)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "U heeft gekozen voor het gebruiken van een set eerdere keuzes bij u verdere werkz" & _
            "aamheden. Als u dit niet eerder heeft gedaan, lees dan in de documentie van GEDC" & _
            "OMpare wat de effecten hiervan zijn, zodat u niet voor verassingen komt te staan" & _
            ".  Hieronder kunt u eventueel wijzigingen in de tabel aanbrengen."
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 164)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(792, 3)
        Me.Splitter1.TabIndex = 17
        Me.Splitter1.TabStop = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "H:\Documents and Settings\Gebruiker\Mijn documenten\Visual Studio Proje" & _
            "cts\Gedcompare7.3\gedcompare 7.3\help\GEDCOMpare7.chm"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem5, Me.MenuItem1})
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 0
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuExit})
        Me.MenuItem5.Text = "Bestand"
        '
        'MnuExit
        '
        Me.MnuExit.Index = 0
        Me.MnuExit.Text = "Afsluiten"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuContentsHelp, Me.MnuIndexHelp, Me.MnuSearchHelp, Me.MenuItem2, Me.MnuAbout})
        Me.MenuItem1.Text = "Help"
        '
        'mnuContentsHelp
        '
        Me.mnuContentsHelp.Index = 0
        Me.mnuContentsHelp.Text = "Inhoud"
        '
        'MnuIndexHelp
        '
        Me.MnuIndexHelp.Index = 1
        Me.MnuIndexHelp.Text = "Index"
        '
        'MnuSearchHelp
        '
        Me.MnuSearchHelp.Index = 2
        Me.MnuSearchHelp.Text = "Zoeken"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        '
        'MnuAbout
        '
        Me.MnuAbout.Index = 4
        Me.MnuAbout.Text = "Over GEDCOMpare"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.Splitter2)
        Me.Panel2.Controls.Add(Me.StatusBar1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.DockPadding.Left = 5
        Me.Panel2.DockPadding.Right = 5
        Me.Panel2.Location = New System.Drawing.Point(0, 167)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(792, 359)
        Me.Panel2.TabIndex = 18
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.C1FlexGrid1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(5, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(782, 334)
        Me.Panel3.TabIndex = 23
        '
        'C1FlexGrid1
        '
        Me.C1FlexGrid1.AllowAddNew = True
        Me.C1FlexGrid1.AllowDelete = True
        Me.C1FlexGrid1.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
        Me.C1FlexGrid1.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
        Me.C1FlexGrid1.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
        Me.C1FlexGrid1.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.MultiColumn
        Me.C1FlexGrid1.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.C1FlexGrid1.AutoSearchDelay = 3
        Me.C1FlexGrid1.BackColor = System.Drawing.SystemColors.Window
        Me.C1FlexGrid1.ColumnInfo = "10,1,0,0,0,95,Columns:0{Visible:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:2" & _
            "7;Name:""tag"";Caption:""tag"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:" & _
            "45;Name:""value1"";Caption:""value1"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:45" & _
            ";Name:""value2"";Caption:""value2"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{" & _
            "Width:73;Name:""eigen invoer"";Caption:""eigen invoer"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "5{Width:41;Name:""actie1"";" & _
            "Caption:""actie1"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "6{Width:41;Name:""actie2"";Caption:""act" & _
            "ie2"";DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "7{Width:41;Name:""actie3"";Caption:""actie3"";DataType:Sys" & _
            "tem.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "8{Width:98;Name:""gebruik bij merge"";Caption:""gebruik bij merge"";DataType:Syst" & _
            "em.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "9{Width:102;Name:""gebruik bij inlezen"";Caption:""gebruik bij inlezen" & _
            """;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.C1FlexGrid1.DataMember = "handmatige keuzes"
        Me.C1FlexGrid1.DataSource = Me.Dataset21
        Me.C1FlexGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGrid1.ExtendLastCol = True
        Me.C1FlexGrid1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1FlexGrid1.Location = New System.Drawing.Point(0, 0)
        Me.C1FlexGrid1.Name = "C1FlexGrid1"
        Me.C1FlexGrid1.Rows.Count = 6
        Me.C1FlexGrid1.Size = New System.Drawing.Size(782, 334)
        Me.C1FlexGrid1.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Border:Flat,2,Control,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlTex" & _
        "t;Border:Flat,1,Control,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Searc" & _
        "h{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:Contr" & _
        "olLight;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackCo" & _
        "lor:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColo" & _
        "r:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColo" & _
        "r:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9))
        Me.C1FlexGrid1.TabIndex = 3
        '
        'Dataset21
        '
        Me.Dataset21.DataSetName = "dataset2"
        Me.Dataset21.Locale = New System.Globalization.CultureInfo("nl-NL")
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter2.Location = New System.Drawing.Point(5, 334)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(782, 3)
        Me.Splitter2.TabIndex = 21
        Me.Splitter2.TabStop = False
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(5, 337)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(782, 22)
        Me.StatusBar1.TabIndex = 20
        Me.StatusBar1.Text = "StatusBar1"
        '
        'updatekeuzes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(792, 526)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.titel)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "Eerdere keuzes")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Find)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(800, 560)
        Me.Name = "updatekeuzes"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "updatekeuzes"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.C1FlexGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dataset21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
