Partial Class screen_filter
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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

    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents procopt_filterliving As System.Windows.Forms.CheckBox
    Public WithEvents procopt_yearsbeforeassumeddead As System.Windows.Forms.NumericUpDown
    Public WithEvents procopt_filterundead As System.Windows.Forms.CheckBox
    Public WithEvents procopt_filterborn As System.Windows.Forms.CheckBox
    Public WithEvents procopt_yearsafterbirthunseen As System.Windows.Forms.NumericUpDown
    Public WithEvents procopt_filterdead As System.Windows.Forms.CheckBox
    Public WithEvents procopt_yearsafterdeadunseen As System.Windows.Forms.NumericUpDown
    Public WithEvents procopt_filtermarrdate As System.Windows.Forms.CheckBox
    Public WithEvents procopt_yearsaftermarrunseen As System.Windows.Forms.NumericUpDown
    Public WithEvents procopt_filterlastname As System.Windows.Forms.CheckBox
    Public WithEvents lastnamefilter As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents filterlevel As System.Windows.Forms.ComboBox
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContentsHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MnuIndexHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MnuSearchHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.procopt_filterliving = New System.Windows.Forms.CheckBox()
        Me.procopt_yearsbeforeassumeddead = New System.Windows.Forms.NumericUpDown()
        Me.procopt_filterundead = New System.Windows.Forms.CheckBox()
        Me.procopt_filterborn = New System.Windows.Forms.CheckBox()
        Me.procopt_yearsafterbirthunseen = New System.Windows.Forms.NumericUpDown()
        Me.procopt_filterdead = New System.Windows.Forms.CheckBox()
        Me.procopt_yearsafterdeadunseen = New System.Windows.Forms.NumericUpDown()
        Me.procopt_filtermarrdate = New System.Windows.Forms.CheckBox()
        Me.procopt_yearsaftermarrunseen = New System.Windows.Forms.NumericUpDown()
        Me.procopt_filterlastname = New System.Windows.Forms.CheckBox()
        Me.lastnamefilter = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.filterlevel = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MnuExit = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuContentsHelp = New System.Windows.Forms.MenuItem()
        Me.MnuIndexHelp = New System.Windows.Forms.MenuItem()
        Me.MnuSearchHelp = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MnuAbout = New System.Windows.Forms.MenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        CType(Me.procopt_yearsbeforeassumeddead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.procopt_yearsafterbirthunseen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.procopt_yearsafterdeadunseen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.procopt_yearsaftermarrunseen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Firebrick
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(792, 54)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Privacy filter"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.procopt_filterliving.Checked = procopt_filterliving_def
        Me.procopt_filterliving.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filterliving.Location = New System.Drawing.Point(32, 72)
        Me.procopt_filterliving.Name = "procopt_filterliving"
        Me.procopt_filterliving.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filterliving.TabIndex = 1
        Me.procopt_filterliving.Text = "Filter levende personen die jonger zijn dan (jaar):"
        Me.procopt_yearsbeforeassumeddead.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_yearsbeforeassumeddead.Location = New System.Drawing.Point(600, 72)
        Me.procopt_yearsbeforeassumeddead.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.procopt_yearsbeforeassumeddead.Name = "procopt_yearsbeforeassumeddead"
        Me.procopt_yearsbeforeassumeddead.Size = New System.Drawing.Size(64, 22)
        Me.procopt_yearsbeforeassumeddead.TabIndex = 2
        Me.procopt_yearsbeforeassumeddead.Value = procopt_yearsbeforeassumeddead_def
        Me.procopt_filterundead.Checked = procopt_filterundead_def
        Me.procopt_filterundead.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filterundead.Location = New System.Drawing.Point(32, 104)
        Me.procopt_filterundead.Name = "procopt_filterundead"
        Me.procopt_filterundead.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filterundead.TabIndex = 3
        Me.procopt_filterundead.Text = "Filter alle personen van wie geen overlijden bekend is"
        Me.procopt_filterborn.Checked = procopt_filterborn_def
        Me.procopt_filterborn.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filterborn.Location = New System.Drawing.Point(32, 136)
        Me.procopt_filterborn.Name = "procopt_filterborn"
        Me.procopt_filterborn.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filterborn.TabIndex = 4
        Me.procopt_filterborn.Text = "Filter personen die minder dan zoveel jaar geleden zijn geboren:"
        Me.procopt_yearsafterbirthunseen.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_yearsafterbirthunseen.Location = New System.Drawing.Point(600, 136)
        Me.procopt_yearsafterbirthunseen.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.procopt_yearsafterbirthunseen.Name = "procopt_yearsafterbirthunseen"
        Me.procopt_yearsafterbirthunseen.Size = New System.Drawing.Size(64, 22)
        Me.procopt_yearsafterbirthunseen.TabIndex = 5
        Me.procopt_yearsafterbirthunseen.Value = procopt_yearsafterbirthunseen_def
        Me.procopt_filterdead.Checked = procopt_filterdead_def
        Me.procopt_filterdead.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filterdead.Location = New System.Drawing.Point(32, 168)
        Me.procopt_filterdead.Name = "procopt_filterdead"
        Me.procopt_filterdead.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filterdead.TabIndex = 6
        Me.procopt_filterdead.Text = "Filter personen die minder dan zoveel jaar geleden zijn overleden:"
        Me.procopt_yearsafterdeadunseen.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_yearsafterdeadunseen.Location = New System.Drawing.Point(600, 168)
        Me.procopt_yearsafterdeadunseen.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.procopt_yearsafterdeadunseen.Name = "procopt_yearsafterdeadunseen"
        Me.procopt_yearsafterdeadunseen.Size = New System.Drawing.Size(64, 22)
        Me.procopt_yearsafterdeadunseen.TabIndex = 7
        Me.procopt_yearsafterdeadunseen.Value = procopt_yearsafterdeadunseen_def
        Me.procopt_filtermarrdate.Checked = procopt_filtermarrdate_def
        Me.procopt_filtermarrdate.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filtermarrdate.Location = New System.Drawing.Point(32, 200)
        Me.procopt_filtermarrdate.Name = "procopt_filtermarrdate"
        Me.procopt_filtermarrdate.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filtermarrdate.TabIndex = 8
        Me.procopt_filtermarrdate.Text = "Filter relaties (met partners en kinderen) jonger dan (jaar):"
        Me.procopt_yearsaftermarrunseen.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_yearsaftermarrunseen.Location = New System.Drawing.Point(600, 200)
        Me.procopt_yearsaftermarrunseen.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.procopt_yearsaftermarrunseen.Name = "procopt_yearsaftermarrunseen"
        Me.procopt_yearsaftermarrunseen.Size = New System.Drawing.Size(64, 22)
        Me.procopt_yearsaftermarrunseen.TabIndex = 9
        Me.procopt_yearsaftermarrunseen.Value = procopt_yearsaftermarrunseen_def
        Me.procopt_filterlastname.Checked = procopt_filterlastname_def
        Me.procopt_filterlastname.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_filterlastname.Location = New System.Drawing.Point(32, 232)
        Me.procopt_filterlastname.Name = "procopt_filterlastname"
        Me.procopt_filterlastname.Size = New System.Drawing.Size(560, 24)
        Me.procopt_filterlastname.TabIndex = 10
        Me.procopt_filterlastname.Text = "Filter personen met deze achternamen (een per regel):"
        Me.lastnamefilter.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lastnamefilter.Location = New System.Drawing.Point(56, 264)
        Me.lastnamefilter.Multiline = True
        Me.lastnamefilter.Name = "lastnamefilter"
        Me.lastnamefilter.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lastnamefilter.Size = New System.Drawing.Size(300, 72)
        Me.lastnamefilter.TabIndex = 11
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 348)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(560, 20)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Van gefilterde personen wordt weggeschreven:"
        Me.filterlevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.filterlevel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filterlevel.Items.AddRange(New Object() {"1: alle gegevens, behalve wat niet is over te nemen", "2: naam, geslacht, relaties, notities en bronnen", "3: naam, geslacht, notities en bronnen", "4: naam, geslacht, notities en REFN", "5: als 4, met als naam 'Privacy Filter'", "6: niets, de persoon wordt weggelaten"})
        Me.filterlevel.Location = New System.Drawing.Point(56, 372)
        Me.filterlevel.Name = "filterlevel"
        Me.filterlevel.Size = New System.Drawing.Size(480, 22)
        Me.filterlevel.TabIndex = 13
        Me.filterlevel.SelectedIndex = filterlevel_def - 1
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Location = New System.Drawing.Point(32, 456)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(728, 48)
        Me.Panel1.TabIndex = 14
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(56, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(136, 32)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "&OK"
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem5, Me.MenuItem1})
        Me.MenuItem5.Index = 0
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuExit})
        Me.MenuItem5.Text = "Bestand"
        Me.MnuExit.Index = 0
        Me.MnuExit.Text = "Afsluiten"
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuContentsHelp, Me.MnuIndexHelp, Me.MnuSearchHelp, Me.MenuItem2, Me.MnuAbout})
        Me.MenuItem1.Text = "Help"
        Me.mnuContentsHelp.Index = 0
        Me.mnuContentsHelp.Text = "Inhoud"
        Me.MnuIndexHelp.Index = 1
        Me.MnuIndexHelp.Text = "Index"
        Me.MnuSearchHelp.Index = 2
        Me.MnuSearchHelp.Text = "Zoeken"
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        Me.MnuAbout.Index = 4
        Me.MnuAbout.Text = "Over GEDCOMpare"
        Me.HelpProvider1.HelpNamespace = "gedcompare7.chm"
        Me.AcceptButton = Me.Button1
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(792, 526)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.procopt_filterliving)
        Me.Controls.Add(Me.procopt_yearsbeforeassumeddead)
        Me.Controls.Add(Me.procopt_filterundead)
        Me.Controls.Add(Me.procopt_filterborn)
        Me.Controls.Add(Me.procopt_yearsafterbirthunseen)
        Me.Controls.Add(Me.procopt_filterdead)
        Me.Controls.Add(Me.procopt_yearsafterdeadunseen)
        Me.Controls.Add(Me.procopt_filtermarrdate)
        Me.Controls.Add(Me.procopt_yearsaftermarrunseen)
        Me.Controls.Add(Me.procopt_filterlastname)
        Me.Controls.Add(Me.lastnamefilter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.filterlevel)
        Me.Controls.Add(Me.Panel1)
        Me.HelpProvider1.SetHelpKeyword(Me, "Privacy filter")
        Me.Location = New System.Drawing.Point(1, 1)
        Me.Menu = Me.MainMenu1
        Me.Name = "screen_filter"
        Me.Text = "Privacy filter"
        CType(Me.procopt_yearsbeforeassumeddead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.procopt_yearsafterbirthunseen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.procopt_yearsafterdeadunseen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.procopt_yearsaftermarrunseen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
