Partial Class screen_opts_conv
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
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Problem As System.Windows.Forms.RichTextBox
    Public WithEvents option1 As System.Windows.Forms.RadioButton
    Public WithEvents option2 As System.Windows.Forms.RadioButton
    Public WithEvents option3 As System.Windows.Forms.RadioButton
    Public WithEvents option4 As System.Windows.Forms.RadioButton
    Public WithEvents option5 As System.Windows.Forms.RadioButton
    Public WithEvents option6 As System.Windows.Forms.RadioButton
    Public WithEvents Option7 As System.Windows.Forms.RadioButton
    Public WithEvents Button2 As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label4 = New System.Windows.Forms.Label
        Me.Problem = New System.Windows.Forms.RichTextBox
        Me.option1 = New System.Windows.Forms.RadioButton
        Me.option2 = New System.Windows.Forms.RadioButton
        Me.option3 = New System.Windows.Forms.RadioButton
        Me.option4 = New System.Windows.Forms.RadioButton
        Me.option5 = New System.Windows.Forms.RadioButton
        Me.option6 = New System.Windows.Forms.RadioButton
        Me.Option7 = New System.Windows.Forms.RadioButton
        Me.Button2 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Verdana", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Firebrick
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(600, 48)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Applid"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Problem
        '
        Me.Problem.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Problem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Problem.Location = New System.Drawing.Point(12, 56)
        Me.Problem.Name = "Problem"
        Me.Problem.ReadOnly = True
        Me.Problem.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.Problem.Size = New System.Drawing.Size(576, 96)
        Me.Problem.TabIndex = 1
        Me.Problem.Text = ""
        '
        'option1
        '
        Me.option1.Location = New System.Drawing.Point(12, 160)
        Me.option1.Name = "option1"
        Me.option1.Size = New System.Drawing.Size(576, 24)
        Me.option1.TabIndex = 2
        '
        'option2
        '
        Me.option2.Location = New System.Drawing.Point(12, 188)
        Me.option2.Name = "option2"
        Me.option2.Size = New System.Drawing.Size(576, 24)
        Me.option2.TabIndex = 3
        '
        'option3
        '
        Me.option3.Location = New System.Drawing.Point(12, 216)
        Me.option3.Name = "option3"
        Me.option3.Size = New System.Drawing.Size(576, 24)
        Me.option3.TabIndex = 4
        '
        'option4
        '
        Me.option4.Location = New System.Drawing.Point(12, 244)
        Me.option4.Name = "option4"
        Me.option4.Size = New System.Drawing.Size(576, 24)
        Me.option4.TabIndex = 5
        '
        'option5
        '
        Me.option5.Location = New System.Drawing.Point(12, 272)
        Me.option5.Name = "option5"
        Me.option5.Size = New System.Drawing.Size(576, 24)
        Me.option5.TabIndex = 6
        '
        'option6
        '
        Me.option6.Location = New System.Drawing.Point(12, 300)
        Me.option6.Name = "option6"
        Me.option6.Size = New System.Drawing.Size(576, 24)
        Me.option6.TabIndex = 7
        '
        'Option7
        '
        Me.Option7.Location = New System.Drawing.Point(12, 328)
        Me.Option7.Name = "Option7"
        Me.Option7.Size = New System.Drawing.Size(576, 24)
        Me.Option7.TabIndex = 8
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(12, 360)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(136, 32)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "&OK"
        '
        'screen_opts_conv
        '
        Me.AcceptButton = Me.Button2
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(600, 404)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Problem)
        Me.Controls.Add(Me.option1)
        Me.Controls.Add(Me.option2)
        Me.Controls.Add(Me.option3)
        Me.Controls.Add(Me.option4)
        Me.Controls.Add(Me.option5)
        Me.Controls.Add(Me.option6)
        Me.Controls.Add(Me.Option7)
        Me.Controls.Add(Me.Button2)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.Name = "screen_opts_conv"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = version
        Me.ResumeLayout(False)

    End Sub

End Class
