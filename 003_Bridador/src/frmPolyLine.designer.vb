<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPolyLine
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents cmdAddAbsolute As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents cmdAddRelative As System.Windows.Forms.Button
	Public WithEvents txtZ As System.Windows.Forms.TextBox
	Public WithEvents txtY As System.Windows.Forms.TextBox
	Public WithEvents txtX As System.Windows.Forms.TextBox
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents txtdZ As System.Windows.Forms.TextBox
	Public WithEvents txtdY As System.Windows.Forms.TextBox
	Public WithEvents txtdX As System.Windows.Forms.TextBox
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents Label9 As System.Windows.Forms.Label
	Public WithEvents cmdCloseShape As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.cmdAddAbsolute = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.cmdAddRelative = New System.Windows.Forms.Button
		Me.txtZ = New System.Windows.Forms.TextBox
		Me.txtY = New System.Windows.Forms.TextBox
		Me.txtX = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.txtdZ = New System.Windows.Forms.TextBox
		Me.txtdY = New System.Windows.Forms.TextBox
		Me.txtdX = New System.Windows.Forms.TextBox
		Me.Label7 = New System.Windows.Forms.Label
		Me.Label8 = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.cmdCloseShape = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.SuspendLayout()
		Me.cmdAddAbsolute.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddAbsolute.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddAbsolute.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddAbsolute.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddAbsolute.Location = New System.Drawing.Point(283, 108)
		Me.cmdAddAbsolute.Name = "cmdAddAbsolute"
		Me.cmdAddAbsolute.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddAbsolute.Size = New System.Drawing.Size(73, 25)
		Me.cmdAddAbsolute.TabIndex = 3
		Me.cmdAddAbsolute.Text = "Add"
		Me.cmdAddAbsolute.UseVisualStyleBackColor = False
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(16, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(225, 15)
		Me.Label1.TabIndex = 8
		Me.Label1.Text = "Click new node locations with mouse or"
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(16, 38)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(142, 15)
		Me.Label2.TabIndex = 9
		Me.Label2.Text = "Next node's coordinates:"
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(18, 151)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(151, 15)
		Me.Label3.TabIndex = 10
		Me.Label3.Text = "Offset from previous node:"
		Me.cmdAddRelative.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddRelative.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddRelative.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddRelative.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddRelative.Location = New System.Drawing.Point(283, 221)
		Me.cmdAddRelative.Name = "cmdAddRelative"
		Me.cmdAddRelative.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddRelative.Size = New System.Drawing.Size(73, 25)
		Me.cmdAddRelative.TabIndex = 7
		Me.cmdAddRelative.Text = "Add"
		Me.cmdAddRelative.UseVisualStyleBackColor = False
		Me.txtZ.AcceptsReturn = True
		Me.txtZ.BackColor = System.Drawing.SystemColors.Window
		Me.txtZ.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtZ.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtZ.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtZ.Location = New System.Drawing.Point(45, 110)
		Me.txtZ.MaxLength = 0
		Me.txtZ.Name = "txtZ"
		Me.txtZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtZ.Size = New System.Drawing.Size(232, 21)
		Me.txtZ.TabIndex = 2
		Me.txtZ.Visible = False
		Me.txtY.AcceptsReturn = True
		Me.txtY.BackColor = System.Drawing.SystemColors.Window
		Me.txtY.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtY.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtY.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtY.Location = New System.Drawing.Point(45, 83)
		Me.txtY.MaxLength = 0
		Me.txtY.Name = "txtY"
		Me.txtY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtY.Size = New System.Drawing.Size(232, 21)
		Me.txtY.TabIndex = 1
		Me.txtY.Visible = False
		Me.txtX.AcceptsReturn = True
		Me.txtX.BackColor = System.Drawing.SystemColors.Window
		Me.txtX.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtX.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtX.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtX.Location = New System.Drawing.Point(45, 56)
		Me.txtX.MaxLength = 0
		Me.txtX.Name = "txtX"
		Me.txtX.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtX.Size = New System.Drawing.Size(232, 21)
		Me.txtX.TabIndex = 0
		Me.txtX.Visible = False
		Me.Label4.AutoSize = True
		Me.Label4.BackColor = System.Drawing.Color.Transparent
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(18, 113)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(14, 15)
		Me.Label4.TabIndex = 17
		Me.Label4.Text = "Z"
		Me.Label5.AutoSize = True
		Me.Label5.BackColor = System.Drawing.Color.Transparent
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(18, 86)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(14, 15)
		Me.Label5.TabIndex = 16
		Me.Label5.Text = "Y"
		Me.Label6.AutoSize = True
		Me.Label6.BackColor = System.Drawing.Color.Transparent
		Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label6.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label6.Location = New System.Drawing.Point(18, 59)
		Me.Label6.Name = "Label6"
		Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label6.Size = New System.Drawing.Size(14, 15)
		Me.Label6.TabIndex = 15
		Me.Label6.Text = "X"
		Me.txtdZ.AcceptsReturn = True
		Me.txtdZ.BackColor = System.Drawing.SystemColors.Window
		Me.txtdZ.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtdZ.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtdZ.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtdZ.Location = New System.Drawing.Point(45, 223)
		Me.txtdZ.MaxLength = 0
		Me.txtdZ.Name = "txtdZ"
		Me.txtdZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtdZ.Size = New System.Drawing.Size(232, 21)
		Me.txtdZ.TabIndex = 6
		Me.txtdZ.Visible = False
		Me.txtdY.AcceptsReturn = True
		Me.txtdY.BackColor = System.Drawing.SystemColors.Window
		Me.txtdY.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtdY.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtdY.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtdY.Location = New System.Drawing.Point(45, 196)
		Me.txtdY.MaxLength = 0
		Me.txtdY.Name = "txtdY"
		Me.txtdY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtdY.Size = New System.Drawing.Size(232, 21)
		Me.txtdY.TabIndex = 5
		Me.txtdY.Visible = False
		Me.txtdX.AcceptsReturn = True
		Me.txtdX.BackColor = System.Drawing.SystemColors.Window
		Me.txtdX.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtdX.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtdX.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtdX.Location = New System.Drawing.Point(45, 169)
		Me.txtdX.MaxLength = 0
		Me.txtdX.Name = "txtdX"
		Me.txtdX.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtdX.Size = New System.Drawing.Size(232, 21)
		Me.txtdX.TabIndex = 4
		Me.txtdX.Visible = False
		Me.Label7.AutoSize = True
		Me.Label7.BackColor = System.Drawing.Color.Transparent
		Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label7.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label7.Location = New System.Drawing.Point(18, 226)
		Me.Label7.Name = "Label7"
		Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label7.Size = New System.Drawing.Size(21, 15)
		Me.Label7.TabIndex = 23
		Me.Label7.Text = "ΔZ"
		Me.Label8.AutoSize = True
		Me.Label8.BackColor = System.Drawing.Color.Transparent
		Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label8.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label8.Location = New System.Drawing.Point(18, 199)
		Me.Label8.Name = "Label8"
		Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label8.Size = New System.Drawing.Size(21, 15)
		Me.Label8.TabIndex = 22
		Me.Label8.Text = "ΔY"
		Me.Label9.AutoSize = True
		Me.Label9.BackColor = System.Drawing.Color.Transparent
		Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label9.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label9.Location = New System.Drawing.Point(18, 172)
		Me.Label9.Name = "Label9"
		Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label9.Size = New System.Drawing.Size(21, 15)
		Me.Label9.TabIndex = 21
		Me.Label9.Text = "ΔX"
		Me.cmdCloseShape.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCloseShape.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCloseShape.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCloseShape.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCloseShape.Location = New System.Drawing.Point(45, 261)
		Me.cmdCloseShape.Name = "cmdCloseShape"
		Me.cmdCloseShape.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCloseShape.Size = New System.Drawing.Size(105, 25)
		Me.cmdCloseShape.TabIndex = 8
		Me.cmdCloseShape.Text = "Close shape"
		Me.cmdCloseShape.UseVisualStyleBackColor = False
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(283, 261)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(73, 25)
		Me.cmdClose.TabIndex = 9
		Me.cmdClose.Text = "Close"
		Me.cmdClose.UseVisualStyleBackColor = False
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(369, 298)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdCloseShape)
		Me.Controls.Add(Me.txtdZ)
		Me.Controls.Add(Me.txtdY)
		Me.Controls.Add(Me.txtdX)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.txtZ)
		Me.Controls.Add(Me.txtY)
		Me.Controls.Add(Me.txtX)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.cmdAddRelative)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.cmdAddAbsolute)
		Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPolyLine"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.Text = "Polyline"
		Me.TopMost = True
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
