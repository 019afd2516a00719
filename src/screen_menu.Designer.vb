Partial Class screen_menu
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContentsHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MnuIndexHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MnuSearchHelp As System.Windows.Forms.MenuItem

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton0 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Public WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Public WithEvents procopt_privfilter As System.Windows.Forms.CheckBox
    Public WithEvents procopt_enrich As System.Windows.Forms.CheckBox
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Public WithEvents titel As System.Windows.Forms.Label
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Public WithEvents eliminate As System.Windows.Forms.RadioButton
    Public WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Public WithEvents RadioButton9 As System.Windows.Forms.RadioButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Public WithEvents RadioButton10 As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(screen_menu))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.titel = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RadioButton10 = New System.Windows.Forms.RadioButton
        Me.RadioButton9 = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.eliminate = New System.Windows.Forms.RadioButton
        Me.RadioButton8 = New System.Windows.Forms.RadioButton
        Me.RadioButton7 = New System.Windows.Forms.RadioButton
        Me.RadioButton6 = New System.Windows.Forms.RadioButton
        Me.RadioButton0 = New System.Windows.Forms.RadioButton
        Me.RadioButton5 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.procopt_privfilter = New System.Windows.Forms.CheckBox
        Me.procopt_enrich = New System.Windows.Forms.CheckBox
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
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
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.titel)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(792, 526)
        Me.Panel1.TabIndex = 11
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(296, 448)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(168, 32)
        Me.Button3.TabIndex = 13
        Me.Button3.Text = "&Programma herstarten"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button2.Location = New System.Drawing.Point(584, 448)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(104, 32)
        Me.Button2.TabIndex = 12
        Me.Button2.Text = "Afsluiten"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button1.Location = New System.Drawing.Point(80, 448)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(128, 32)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "V&olgende"
        '
        'titel
        '
        Me.titel.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.titel.ForeColor = System.Drawing.Color.Firebrick
        Me.titel.Location = New System.Drawing.Point(32, 8)
        Me.titel.Name = "titel"
        Me.titel.Size = New System.Drawing.Size(720, 54)
        Me.titel.TabIndex = 9
        Me.titel.Text = "Selecteer de volgende actie"
        Me.titel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton10)
        Me.GroupBox1.Controls.Add(Me.RadioButton9)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.RadioButton7)
        Me.GroupBox1.Controls.Add(Me.RadioButton6)
        Me.GroupBox1.Controls.Add(Me.RadioButton0)
        Me.GroupBox1.Controls.Add(Me.RadioButton5)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.procopt_privfilter)
        Me.GroupBox1.Controls.Add(Me.procopt_enrich)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(32, 64)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(728, 368)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'RadioButton10
        '
        Me.RadioButton10.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton10, "Schrijf gedcom")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton10, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton10.Location = New System.Drawing.Point(16, 184)
        Me.RadioButton10.Name = "RadioButton10"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton10, True)
        Me.RadioButton10.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton10.TabIndex = 21
        Me.RadioButton10.Text = "&7 Splits een subset af van de huidige gegevens"
        '
        'RadioButton9
        '
        Me.RadioButton9.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton9, "Open rapport")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton9, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton9.Location = New System.Drawing.Point(16, 224)
        Me.RadioButton9.Name = "RadioButton9"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton9, True)
        Me.RadioButton9.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton9.TabIndex = 20
        Me.RadioButton9.Text = "&8 Open het rapportbestand"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.eliminate)
        Me.GroupBox2.Controls.Add(Me.RadioButton8)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GroupBox2.Location = New System.Drawing.Point(408, 32)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(312, 32)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Visible = False
        '
        'eliminate
        '
        Me.eliminate.Checked = True
        Me.eliminate.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.eliminate.ForeColor = System.Drawing.Color.Firebrick
        Me.HelpProvider1.SetHelpKeyword(Me.eliminate, "dubbelen elimineren")
        Me.HelpProvider1.SetHelpNavigator(Me.eliminate, System.Windows.Forms.HelpNavigator.Topic)
        Me.eliminate.Location = New System.Drawing.Point(160, 8)
        Me.eliminate.Name = "eliminate"
        Me.HelpProvider1.SetShowHelp(Me.eliminate, True)
        Me.eliminate.Size = New System.Drawing.Size(140, 16)
        Me.eliminate.TabIndex = 1
        Me.eliminate.TabStop = True
        Me.eliminate.Text = "Elimineren"
        '
        'RadioButton8
        '
        Me.RadioButton8.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton8.ForeColor = System.Drawing.Color.Firebrick
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton8, "dubbbelen lijst maken")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton8, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton8.Location = New System.Drawing.Point(48, 8)
        Me.RadioButton8.Name = "RadioButton8"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton8, True)
        Me.RadioButton8.Size = New System.Drawing.Size(128, 16)
        Me.RadioButton8.TabIndex = 0
        Me.RadioButton8.Text = "Lijst maken"
        '
        'RadioButton7
        '
        Me.RadioButton7.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton7, "Open log")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton7, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton7.Location = New System.Drawing.Point(16, 248)
        Me.RadioButton7.Name = "RadioButton7"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton7, True)
        Me.RadioButton7.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton7.TabIndex = 18
        Me.RadioButton7.Text = "&9 Open het logbestand"
        '
        'RadioButton6
        '
        Me.RadioButton6.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton6, "Schrijf gedcom")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton6, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton6.Location = New System.Drawing.Point(16, 160)
        Me.RadioButton6.Name = "RadioButton6"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton6, True)
        Me.RadioButton6.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton6.TabIndex = 17
        Me.RadioButton6.Text = "&6 Schrijf de ingelezen gegevens weg in een  GEDCOM dialect naar keuze"
        '
        'RadioButton0
        '
        Me.RadioButton0.Checked = True
        Me.RadioButton0.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton0, "inlezen")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton0, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton0.Location = New System.Drawing.Point(16, 16)
        Me.RadioButton0.Name = "RadioButton0"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton0, True)
        Me.RadioButton0.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton0.TabIndex = 16
        Me.RadioButton0.TabStop = True
        Me.RadioButton0.Text = "&0 Lees een bestand in  en  bekijk de overzichten met personen en relaties"
        '
        'RadioButton5
        '
        Me.RadioButton5.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton5, "Herstel gedcom")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton5, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton5.Location = New System.Drawing.Point(16, 136)
        Me.RadioButton5.Name = "RadioButton5"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton5, True)
        Me.RadioButton5.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton5.TabIndex = 15
        Me.RadioButton5.Text = "&5 Herstel het ingelezen bestand en schrijf de gegevens weg"
        '
        'RadioButton4
        '
        Me.RadioButton4.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton4, "Samenvoegen")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton4, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton4.Location = New System.Drawing.Point(16, 112)
        Me.RadioButton4.Name = "RadioButton4"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton4, True)
        Me.RadioButton4.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton4.TabIndex = 14
        Me.RadioButton4.Text = "&4 Voeg de gegevens die zijn ingelezen samen met een extra bestand"
        '
        'RadioButton3
        '
        Me.RadioButton3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton3, "vergelijk twee bestanden")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton3, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton3.Location = New System.Drawing.Point(16, 88)
        Me.RadioButton3.Name = "RadioButton3"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton3, True)
        Me.RadioButton3.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton3.TabIndex = 12
        Me.RadioButton3.Text = "&3 Vergelijk het ingelezen bestand met een ander bestand"
        '
        'RadioButton2
        '
        Me.RadioButton2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton2, "kopieën twee bestanden")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton2, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton2.Location = New System.Drawing.Point(16, 64)
        Me.RadioButton2.Name = "RadioButton2"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton2, True)
        Me.RadioButton2.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton2.TabIndex = 11
        Me.RadioButton2.Text = "&2 Zoek overlap tussen het ingelezen bestand en een ander bestand"
        '
        'RadioButton1
        '
        Me.RadioButton1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.RadioButton1, "dubbelen zoeken")
        Me.HelpProvider1.SetHelpNavigator(Me.RadioButton1, System.Windows.Forms.HelpNavigator.Topic)
        Me.RadioButton1.Location = New System.Drawing.Point(16, 40)
        Me.RadioButton1.Name = "RadioButton1"
        Me.HelpProvider1.SetShowHelp(Me.RadioButton1, True)
        Me.RadioButton1.Size = New System.Drawing.Size(592, 24)
        Me.RadioButton1.TabIndex = 10
        Me.RadioButton1.Text = "&1 Zoek dubbelen in het ingelezen bestand"
        '
        'procopt_privfilter
        '
        Me.procopt_privfilter.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.procopt_privfilter, "uitvoer filteren")
        Me.HelpProvider1.SetHelpNavigator(Me.procopt_privfilter, System.Windows.Forms.HelpNavigator.Topic)
        Me.procopt_privfilter.Location = New System.Drawing.Point(16, 320)
        Me.procopt_privfilter.Name = "procopt_privfilter"
        Me.HelpProvider1.SetShowHelp(Me.procopt_privfilter, True)
        Me.procopt_privfilter.Size = New System.Drawing.Size(632, 24)
        Me.procopt_privfilter.TabIndex = 8
        Me.procopt_privfilter.Text = "&Filter de uitvoer naar een GEDCOM bestand op privacy gevoelige data"
        '
        'procopt_enrich
        '
        Me.procopt_enrich.Enabled = False
        Me.procopt_enrich.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpKeyword(Me.procopt_enrich, "GD-Win")
        Me.HelpProvider1.SetHelpNavigator(Me.procopt_enrich, System.Windows.Forms.HelpNavigator.Topic)
        Me.procopt_enrich.Location = New System.Drawing.Point(16, 296)
        Me.procopt_enrich.Name = "procopt_enrich"
        Me.HelpProvider1.SetShowHelp(Me.procopt_enrich, True)
        Me.procopt_enrich.Size = New System.Drawing.Size(680, 24)
        Me.procopt_enrich.TabIndex = 7
        Me.procopt_enrich.Text = "&Voeg bij invoer uit GD-Win de gegevens uit de tabelbestanden toe aan de GEDCOM"
        '
        'StatusBar1
        '
        Me.StatusBar1.CausesValidation = False
        Me.StatusBar1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar1.Location = New System.Drawing.Point(0, 504)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(792, 22)
        Me.StatusBar1.TabIndex = 52
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "gedcompare7.chm"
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
        'screen_menu
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(792, 526)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.Panel1)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "menuscherm")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpString(Me, "")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(800, 560)
        Me.Name = "screen_menu"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Menuscherm"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
