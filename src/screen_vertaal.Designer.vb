Partial Class screen_vertaal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Public WithEvents Procopt_convged As System.Windows.Forms.CheckBox
    Public WithEvents Procopt_comp As System.Windows.Forms.CheckBox
    Public WithEvents procopt_dup2 As System.Windows.Forms.CheckBox
    Public WithEvents procopt_dupin1 As System.Windows.Forms.CheckBox
    Public WithEvents procopt_consist As System.Windows.Forms.CheckBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents Process1 As System.Diagnostics.Process
    Public WithEvents Process2 As System.Diagnostics.Process
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents taal As System.Windows.Forms.Label
    Public WithEvents input As System.Windows.Forms.Label
    Public WithEvents Output As System.Windows.Forms.RichTextBox
    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents meslog As System.Windows.Forms.RichTextBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(screen_vertaal))
        Me.Procopt_convged = New System.Windows.Forms.CheckBox
        Me.Procopt_comp = New System.Windows.Forms.CheckBox
        Me.procopt_dup2 = New System.Windows.Forms.CheckBox
        Me.procopt_dupin1 = New System.Windows.Forms.CheckBox
        Me.procopt_consist = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.meslog = New System.Windows.Forms.RichTextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.taal = New System.Windows.Forms.Label
        Me.input = New System.Windows.Forms.Label
        Me.Output = New System.Windows.Forms.RichTextBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuContentsHelp = New System.Windows.Forms.MenuItem
        Me.MnuIndexHelp = New System.Windows.Forms.MenuItem
        Me.MnuSearchHelp = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MnuAbout = New System.Windows.Forms.MenuItem
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Procopt_convged
        '
        Me.Procopt_convged.Enabled = False
        Me.Procopt_convged.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Procopt_convged.Location = New System.Drawing.Point(16, 160)
        Me.Procopt_convged.Name = "Procopt_convged"
        Me.Procopt_convged.Size = New System.Drawing.Size(624, 24)
        Me.Procopt_convged.TabIndex = 4
        Me.Procopt_convged.Text = "Convert to another GEDCOM dialect"
        '
        'Procopt_comp
        '
        Me.Procopt_comp.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Procopt_comp.Location = New System.Drawing.Point(16, 121)
        Me.Procopt_comp.Name = "Procopt_comp"
        Me.Procopt_comp.Size = New System.Drawing.Size(616, 32)
        Me.Procopt_comp.TabIndex = 3
        Me.Procopt_comp.Text = "Compare two files to check the outcome of a conversion or import operation."
        '
        'procopt_dup2
        '
        Me.procopt_dup2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_dup2.Location = New System.Drawing.Point(16, 86)
        Me.procopt_dup2.Name = "procopt_dup2"
        Me.procopt_dup2.Size = New System.Drawing.Size(608, 28)
        Me.procopt_dup2.TabIndex = 2
        Me.procopt_dup2.Text = "Search potential duplicates of persons in file1 already present in file 2"
        '
        'procopt_dupin1
        '
        Me.procopt_dupin1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_dupin1.Location = New System.Drawing.Point(16, 55)
        Me.procopt_dupin1.Name = "procopt_dupin1"
        Me.procopt_dupin1.Size = New System.Drawing.Size(624, 24)
        Me.procopt_dupin1.TabIndex = 1
        Me.procopt_dupin1.Text = "Search potential duplicates in an input file"
        '
        'procopt_consist
        '
        Me.procopt_consist.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.procopt_consist.Location = New System.Drawing.Point(16, 24)
        Me.procopt_consist.Name = "procopt_consist"
        Me.procopt_consist.Size = New System.Drawing.Size(608, 24)
        Me.procopt_consist.TabIndex = 0
        Me.procopt_consist.Text = "Internal consistency check input files"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Verdana", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Firebrick
        Me.Label4.Location = New System.Drawing.Point(40, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(720, 54)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Translate text"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.Enabled = False
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Button2.Location = New System.Drawing.Point(56, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(136, 32)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "&Next"
        '
        'meslog
        '
        Me.meslog.Enabled = False
        Me.meslog.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.meslog.Location = New System.Drawing.Point(32, 408)
        Me.meslog.Name = "meslog"
        Me.meslog.ReadOnly = True
        Me.meslog.Size = New System.Drawing.Size(728, 100)
        Me.meslog.TabIndex = 10
        Me.meslog.Text = "RichTextBox1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Location = New System.Drawing.Point(32, 344)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(728, 48)
        Me.Panel1.TabIndex = 11
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Button1.Location = New System.Drawing.Point(480, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(136, 32)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "&Exit"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(624, 32)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Enter the translation of the following text (surrounded by ""-signs to allow lead" & _
            "ing and trailing blanks). The translation should be in:"
        '
        'taal
        '
        Me.taal.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.taal.Location = New System.Drawing.Point(32, 136)
        Me.taal.Name = "taal"
        Me.taal.Size = New System.Drawing.Size(152, 32)
        Me.taal.TabIndex = 15
        Me.taal.Text = "Label2"
        '
        'input
        '
        Me.input.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.input.Location = New System.Drawing.Point(32, 192)
        Me.input.Name = "input"
        Me.input.Size = New System.Drawing.Size(736, 56)
        Me.input.TabIndex = 16
        Me.input.Text = "Label3"
        '
        'Output
        '
        Me.Output.DetectUrls = False
        Me.Output.Font = New System.Drawing.Font("Verdana", 10.0!)
        Me.Output.Location = New System.Drawing.Point(32, 264)
        Me.Output.Multiline = False
        Me.Output.Name = "Output"
        Me.Output.Size = New System.Drawing.Size(728, 72)
        Me.Output.TabIndex = 17
        Me.Output.Text = "RichTextBox1"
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
        'screen_vertaal
        '
        Me.AcceptButton = Me.Button2
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 526)
        Me.Controls.Add(Me.Output)
        Me.Controls.Add(Me.input)
        Me.Controls.Add(Me.taal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.meslog)
        Me.Controls.Add(Me.Label4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(800, 560)
        Me.Name = "screen_vertaal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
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
End Class
