<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmTempl
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Public WithEvents cmdClose As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Quad = New System.Windows.Forms.TabPage()
        Me.Button76 = New System.Windows.Forms.Button()
        Me.Button75 = New System.Windows.Forms.Button()
        Me.Hex = New System.Windows.Forms.TabPage()
        Me.Button59 = New System.Windows.Forms.Button()
        Me.Button58 = New System.Windows.Forms.Button()
        Me.Button57 = New System.Windows.Forms.Button()
        Me.Button56 = New System.Windows.Forms.Button()
        Me.Button55 = New System.Windows.Forms.Button()
        Me.Button54 = New System.Windows.Forms.Button()
        Me.Button53 = New System.Windows.Forms.Button()
        Me.Button52 = New System.Windows.Forms.Button()
        Me.Button51 = New System.Windows.Forms.Button()
        Me.Button50 = New System.Windows.Forms.Button()
        Me.Button49 = New System.Windows.Forms.Button()
        Me.Button48 = New System.Windows.Forms.Button()
        Me.Button47 = New System.Windows.Forms.Button()
        Me.Button46 = New System.Windows.Forms.Button()
        Me.Button45 = New System.Windows.Forms.Button()
        Me.Button44 = New System.Windows.Forms.Button()
        Me.Button43 = New System.Windows.Forms.Button()
        Me.Button42 = New System.Windows.Forms.Button()
        Me.Button41 = New System.Windows.Forms.Button()
        Me.Button40 = New System.Windows.Forms.Button()
        Me.Button39 = New System.Windows.Forms.Button()
        Me.Button38 = New System.Windows.Forms.Button()
        Me.Button37 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.Quad.SuspendLayout()
        Me.Hex.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(613, 219)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 24
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.Resources.templquad1
        Me.Button1.Location = New System.Drawing.Point(149, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(50, 50)
        Me.Button1.TabIndex = 1
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Image = My.Resources.Resources.templquad2
        Me.Button2.Location = New System.Drawing.Point(261, 6)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(50, 50)
        Me.Button2.TabIndex = 3
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Image = My.Resources.Resources.templquad3
        Me.Button3.Location = New System.Drawing.Point(149, 118)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(50, 50)
        Me.Button3.TabIndex = 6
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Image = My.Resources.Resources.templquad4
        Me.Button4.Location = New System.Drawing.Point(261, 118)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(50, 50)
        Me.Button4.TabIndex = 7
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Image = My.Resources.Resources.templquad5
        Me.Button5.Location = New System.Drawing.Point(205, 6)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(50, 50)
        Me.Button5.TabIndex = 2
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Image = My.Resources.Resources.templquad6
        Me.Button6.Location = New System.Drawing.Point(205, 62)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(50, 50)
        Me.Button6.TabIndex = 5
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Image = My.Resources.Resources.templquad7
        Me.Button7.Location = New System.Drawing.Point(149, 62)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(50, 50)
        Me.Button7.TabIndex = 4
        Me.Button7.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Quad)
        Me.TabControl1.Controls.Add(Me.Hex)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(674, 201)
        Me.TabControl1.TabIndex = 0
        '
        'Quad
        '
        Me.Quad.Controls.Add(Me.Button76)
        Me.Quad.Controls.Add(Me.Button75)
        Me.Quad.Controls.Add(Me.Button1)
        Me.Quad.Controls.Add(Me.Button7)
        Me.Quad.Controls.Add(Me.Button2)
        Me.Quad.Controls.Add(Me.Button6)
        Me.Quad.Controls.Add(Me.Button3)
        Me.Quad.Controls.Add(Me.Button5)
        Me.Quad.Controls.Add(Me.Button4)
        Me.Quad.Location = New System.Drawing.Point(4, 22)
        Me.Quad.Name = "Quad"
        Me.Quad.Padding = New System.Windows.Forms.Padding(3)
        Me.Quad.Size = New System.Drawing.Size(666, 175)
        Me.Quad.TabIndex = 0
        Me.Quad.Text = "Quad"
        Me.Quad.UseVisualStyleBackColor = True
        '
        'Button76
        '
        Me.Button76.Image = My.Resources.Resources.templquad76
        Me.Button76.Location = New System.Drawing.Point(464, 89)
        Me.Button76.Name = "Button76"
        Me.Button76.Size = New System.Drawing.Size(50, 50)
        Me.Button76.TabIndex = 9
        Me.Button76.UseVisualStyleBackColor = True
        Me.Button76.Visible = False
        '
        'Button75
        '
        Me.Button75.Image = My.Resources.Resources.templquad75
        Me.Button75.Location = New System.Drawing.Point(464, 33)
        Me.Button75.Name = "Button75"
        Me.Button75.Size = New System.Drawing.Size(50, 50)
        Me.Button75.TabIndex = 8
        Me.Button75.UseVisualStyleBackColor = True
        Me.Button75.Visible = False
        '
        'Hex
        '
        Me.Hex.Controls.Add(Me.Button59)
        Me.Hex.Controls.Add(Me.Button58)
        Me.Hex.Controls.Add(Me.Button57)
        Me.Hex.Controls.Add(Me.Button56)
        Me.Hex.Controls.Add(Me.Button55)
        Me.Hex.Controls.Add(Me.Button54)
        Me.Hex.Controls.Add(Me.Button53)
        Me.Hex.Controls.Add(Me.Button52)
        Me.Hex.Controls.Add(Me.Button51)
        Me.Hex.Controls.Add(Me.Button50)
        Me.Hex.Controls.Add(Me.Button49)
        Me.Hex.Controls.Add(Me.Button48)
        Me.Hex.Controls.Add(Me.Button47)
        Me.Hex.Controls.Add(Me.Button46)
        Me.Hex.Controls.Add(Me.Button45)
        Me.Hex.Controls.Add(Me.Button44)
        Me.Hex.Controls.Add(Me.Button43)
        Me.Hex.Controls.Add(Me.Button42)
        Me.Hex.Controls.Add(Me.Button41)
        Me.Hex.Controls.Add(Me.Button40)
        Me.Hex.Controls.Add(Me.Button39)
        Me.Hex.Controls.Add(Me.Button38)
        Me.Hex.Controls.Add(Me.Button37)
        Me.Hex.Location = New System.Drawing.Point(4, 22)
        Me.Hex.Name = "Hex"
        Me.Hex.Padding = New System.Windows.Forms.Padding(3)
        Me.Hex.Size = New System.Drawing.Size(666, 175)
        Me.Hex.TabIndex = 1
        Me.Hex.Text = "Hex"
        Me.Hex.UseVisualStyleBackColor = True
        '
        'Button59
        '
        Me.Button59.Image = My.Resources.Resources.templhex59
        Me.Button59.Location = New System.Drawing.Point(469, 63)
        Me.Button59.Name = "Button59"
        Me.Button59.Size = New System.Drawing.Size(50, 50)
        Me.Button59.TabIndex = 13
        Me.Button59.UseVisualStyleBackColor = True
        '
        'Button58
        '
        Me.Button58.Image = My.Resources.Resources.templhex58
        Me.Button58.Location = New System.Drawing.Point(497, 7)
        Me.Button58.Name = "Button58"
        Me.Button58.Size = New System.Drawing.Size(50, 50)
        Me.Button58.TabIndex = 6
        Me.Button58.UseVisualStyleBackColor = True
        '
        'Button57
        '
        Me.Button57.Image = My.Resources.Resources.templhex57
        Me.Button57.Location = New System.Drawing.Point(553, 7)
        Me.Button57.Name = "Button57"
        Me.Button57.Size = New System.Drawing.Size(50, 50)
        Me.Button57.TabIndex = 7
        Me.Button57.UseVisualStyleBackColor = True
        '
        'Button56
        '
        Me.Button56.Image = My.Resources.Resources.templhex56
        Me.Button56.Location = New System.Drawing.Point(609, 7)
        Me.Button56.Name = "Button56"
        Me.Button56.Size = New System.Drawing.Size(50, 50)
        Me.Button56.TabIndex = 8
        Me.Button56.UseVisualStyleBackColor = True
        '
        'Button55
        '
        Me.Button55.Image = My.Resources.Resources.templhex55
        Me.Button55.Location = New System.Drawing.Point(581, 63)
        Me.Button55.Name = "Button55"
        Me.Button55.Size = New System.Drawing.Size(50, 50)
        Me.Button55.TabIndex = 14
        Me.Button55.UseVisualStyleBackColor = True
        '
        'Button54
        '
        Me.Button54.Image = My.Resources.Resources.templhex54
        Me.Button54.Location = New System.Drawing.Point(553, 119)
        Me.Button54.Name = "Button54"
        Me.Button54.Size = New System.Drawing.Size(50, 50)
        Me.Button54.TabIndex = 23
        Me.Button54.UseVisualStyleBackColor = True
        '
        'Button53
        '
        Me.Button53.Image = My.Resources.Resources.templhex53
        Me.Button53.Location = New System.Drawing.Point(497, 119)
        Me.Button53.Name = "Button53"
        Me.Button53.Size = New System.Drawing.Size(50, 50)
        Me.Button53.TabIndex = 22
        Me.Button53.UseVisualStyleBackColor = True
        '
        'Button52
        '
        Me.Button52.Image = My.Resources.Resources.templhex52
        Me.Button52.Location = New System.Drawing.Point(441, 119)
        Me.Button52.Name = "Button52"
        Me.Button52.Size = New System.Drawing.Size(50, 50)
        Me.Button52.TabIndex = 21
        Me.Button52.UseVisualStyleBackColor = True
        '
        'Button51
        '
        Me.Button51.Image = My.Resources.Resources.templhex51
        Me.Button51.Location = New System.Drawing.Point(278, 7)
        Me.Button51.Name = "Button51"
        Me.Button51.Size = New System.Drawing.Size(50, 50)
        Me.Button51.TabIndex = 4
        Me.Button51.UseVisualStyleBackColor = True
        '
        'Button50
        '
        Me.Button50.Image = My.Resources.Resources.templhex50
        Me.Button50.Location = New System.Drawing.Point(390, 7)
        Me.Button50.Name = "Button50"
        Me.Button50.Size = New System.Drawing.Size(50, 50)
        Me.Button50.TabIndex = 5
        Me.Button50.UseVisualStyleBackColor = True
        '
        'Button49
        '
        Me.Button49.Image = My.Resources.Resources.templhex49
        Me.Button49.Location = New System.Drawing.Point(362, 63)
        Me.Button49.Name = "Button49"
        Me.Button49.Size = New System.Drawing.Size(50, 50)
        Me.Button49.TabIndex = 12
        Me.Button49.UseVisualStyleBackColor = True
        '
        'Button48
        '
        Me.Button48.Image = My.Resources.Resources.templhex48
        Me.Button48.Location = New System.Drawing.Point(334, 119)
        Me.Button48.Name = "Button48"
        Me.Button48.Size = New System.Drawing.Size(50, 50)
        Me.Button48.TabIndex = 20
        Me.Button48.UseVisualStyleBackColor = True
        '
        'Button47
        '
        Me.Button47.Image = My.Resources.Resources.templhex47
        Me.Button47.Location = New System.Drawing.Point(278, 119)
        Me.Button47.Name = "Button47"
        Me.Button47.Size = New System.Drawing.Size(50, 50)
        Me.Button47.TabIndex = 19
        Me.Button47.UseVisualStyleBackColor = True
        '
        'Button46
        '
        Me.Button46.Image = My.Resources.Resources.templhex46
        Me.Button46.Location = New System.Drawing.Point(222, 119)
        Me.Button46.Name = "Button46"
        Me.Button46.Size = New System.Drawing.Size(50, 50)
        Me.Button46.TabIndex = 18
        Me.Button46.UseVisualStyleBackColor = True
        '
        'Button45
        '
        Me.Button45.Image = My.Resources.Resources.templhex45
        Me.Button45.Location = New System.Drawing.Point(90, 63)
        Me.Button45.Name = "Button45"
        Me.Button45.Size = New System.Drawing.Size(50, 50)
        Me.Button45.TabIndex = 10
        Me.Button45.UseVisualStyleBackColor = True
        '
        'Button44
        '
        Me.Button44.Image = My.Resources.Resources.templhex44
        Me.Button44.Location = New System.Drawing.Point(34, 63)
        Me.Button44.Name = "Button44"
        Me.Button44.Size = New System.Drawing.Size(50, 50)
        Me.Button44.TabIndex = 9
        Me.Button44.UseVisualStyleBackColor = True
        '
        'Button43
        '
        Me.Button43.Image = My.Resources.Resources.templhex43
        Me.Button43.Location = New System.Drawing.Point(62, 7)
        Me.Button43.Name = "Button43"
        Me.Button43.Size = New System.Drawing.Size(50, 50)
        Me.Button43.TabIndex = 1
        Me.Button43.UseVisualStyleBackColor = True
        '
        'Button42
        '
        Me.Button42.Image = My.Resources.Resources.templhex42
        Me.Button42.Location = New System.Drawing.Point(118, 7)
        Me.Button42.Name = "Button42"
        Me.Button42.Size = New System.Drawing.Size(50, 50)
        Me.Button42.TabIndex = 2
        Me.Button42.UseVisualStyleBackColor = True
        '
        'Button41
        '
        Me.Button41.Image = My.Resources.Resources.templhex41
        Me.Button41.Location = New System.Drawing.Point(174, 7)
        Me.Button41.Name = "Button41"
        Me.Button41.Size = New System.Drawing.Size(50, 50)
        Me.Button41.TabIndex = 3
        Me.Button41.UseVisualStyleBackColor = True
        '
        'Button40
        '
        Me.Button40.Image = My.Resources.Resources.templhex40
        Me.Button40.Location = New System.Drawing.Point(146, 63)
        Me.Button40.Name = "Button40"
        Me.Button40.Size = New System.Drawing.Size(50, 50)
        Me.Button40.TabIndex = 11
        Me.Button40.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.Image = My.Resources.Resources.templhex39
        Me.Button39.Location = New System.Drawing.Point(118, 119)
        Me.Button39.Name = "Button39"
        Me.Button39.Size = New System.Drawing.Size(50, 50)
        Me.Button39.TabIndex = 17
        Me.Button39.UseVisualStyleBackColor = True
        '
        'Button38
        '
        Me.Button38.Image = My.Resources.Resources.templhex38
        Me.Button38.Location = New System.Drawing.Point(62, 119)
        Me.Button38.Name = "Button38"
        Me.Button38.Size = New System.Drawing.Size(50, 50)
        Me.Button38.TabIndex = 16
        Me.Button38.UseVisualStyleBackColor = True
        '
        'Button37
        '
        Me.Button37.Image = My.Resources.Resources.templhex37
        Me.Button37.Location = New System.Drawing.Point(6, 119)
        Me.Button37.Name = "Button37"
        Me.Button37.Size = New System.Drawing.Size(50, 50)
        Me.Button37.TabIndex = 15
        Me.Button37.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 224)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(283, 15)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Select an element then choose a template to apply"
        '
        'frmTempl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(696, 256)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdClose)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(202, 287)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTempl"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Select Template"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.Quad.ResumeLayout(False)
        Me.Hex.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Quad As System.Windows.Forms.TabPage
    Friend WithEvents Hex As System.Windows.Forms.TabPage
    Friend WithEvents Button45 As System.Windows.Forms.Button
    Friend WithEvents Button44 As System.Windows.Forms.Button
    Friend WithEvents Button43 As System.Windows.Forms.Button
    Friend WithEvents Button42 As System.Windows.Forms.Button
    Friend WithEvents Button41 As System.Windows.Forms.Button
    Friend WithEvents Button40 As System.Windows.Forms.Button
    Friend WithEvents Button39 As System.Windows.Forms.Button
    Friend WithEvents Button38 As System.Windows.Forms.Button
    Friend WithEvents Button37 As System.Windows.Forms.Button
    Friend WithEvents Button59 As System.Windows.Forms.Button
    Friend WithEvents Button58 As System.Windows.Forms.Button
    Friend WithEvents Button57 As System.Windows.Forms.Button
    Friend WithEvents Button56 As System.Windows.Forms.Button
    Friend WithEvents Button55 As System.Windows.Forms.Button
    Friend WithEvents Button54 As System.Windows.Forms.Button
    Friend WithEvents Button53 As System.Windows.Forms.Button
    Friend WithEvents Button52 As System.Windows.Forms.Button
    Friend WithEvents Button51 As System.Windows.Forms.Button
    Friend WithEvents Button50 As System.Windows.Forms.Button
    Friend WithEvents Button49 As System.Windows.Forms.Button
    Friend WithEvents Button48 As System.Windows.Forms.Button
    Friend WithEvents Button47 As System.Windows.Forms.Button
    Friend WithEvents Button46 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button75 As System.Windows.Forms.Button
    Friend WithEvents Button76 As System.Windows.Forms.Button
#End Region
End Class
