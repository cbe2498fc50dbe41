<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomInputBox
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.txt1 = New System.Windows.Forms.TextBox()
        Me.txt0 = New System.Windows.Forms.TextBox()
        Me.lbl0 = New System.Windows.Forms.Label()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.txt2 = New System.Windows.Forms.TextBox()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.txt3 = New System.Windows.Forms.TextBox()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.txt4 = New System.Windows.Forms.TextBox()
        Me.lbl5 = New System.Windows.Forms.Label()
        Me.txt5 = New System.Windows.Forms.TextBox()
        Me.lbl6 = New System.Windows.Forms.Label()
        Me.txt6 = New System.Windows.Forms.TextBox()
        Me.lbl7 = New System.Windows.Forms.Label()
        Me.txt7 = New System.Windows.Forms.TextBox()
        Me.lbl8 = New System.Windows.Forms.Label()
        Me.txt8 = New System.Windows.Forms.TextBox()
        Me.lbl9 = New System.Windows.Forms.Label()
        Me.txt9 = New System.Windows.Forms.TextBox()
        Me.lbl10 = New System.Windows.Forms.Label()
        Me.txt10 = New System.Windows.Forms.TextBox()
        Me.pic1 = New System.Windows.Forms.PictureBox()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(471, 280)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = false
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(550, 280)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = false
        '
        'txt1
        '
        Me.txt1.Location = New System.Drawing.Point(185, 39)
        Me.txt1.Name = "txt1"
        Me.txt1.Size = New System.Drawing.Size(232, 21)
        Me.txt1.TabIndex = 1
        Me.txt1.Visible = false
        '
        'txt0
        '
        Me.txt0.Location = New System.Drawing.Point(185, 12)
        Me.txt0.Name = "txt0"
        Me.txt0.Size = New System.Drawing.Size(232, 21)
        Me.txt0.TabIndex = 0
        Me.txt0.Visible = false
        '
        'lbl0
        '
        Me.lbl0.Location = New System.Drawing.Point(-25, 15)
        Me.lbl0.Name = "lbl0"
        Me.lbl0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl0.Size = New System.Drawing.Size(204, 15)
        Me.lbl0.TabIndex = 22
        Me.lbl0.Text = "#"
        Me.lbl0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl1
        '
        Me.lbl1.Location = New System.Drawing.Point(-25, 42)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl1.Size = New System.Drawing.Size(204, 15)
        Me.lbl1.TabIndex = 24
        Me.lbl1.Text = "#"
        Me.lbl1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl2
        '
        Me.lbl2.Location = New System.Drawing.Point(-25, 69)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl2.Size = New System.Drawing.Size(204, 15)
        Me.lbl2.TabIndex = 26
        Me.lbl2.Text = "#"
        Me.lbl2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt2
        '
        Me.txt2.Location = New System.Drawing.Point(185, 67)
        Me.txt2.Name = "txt2"
        Me.txt2.Size = New System.Drawing.Size(232, 21)
        Me.txt2.TabIndex = 2
        Me.txt2.Visible = false
        '
        'lbl3
        '
        Me.lbl3.Location = New System.Drawing.Point(-25, 96)
        Me.lbl3.Name = "lbl3"
        Me.lbl3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl3.Size = New System.Drawing.Size(204, 15)
        Me.lbl3.TabIndex = 28
        Me.lbl3.Text = "#"
        Me.lbl3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt3
        '
        Me.txt3.Location = New System.Drawing.Point(185, 93)
        Me.txt3.Name = "txt3"
        Me.txt3.Size = New System.Drawing.Size(232, 21)
        Me.txt3.TabIndex = 3
        Me.txt3.Visible = false
        '
        'lbl4
        '
        Me.lbl4.Location = New System.Drawing.Point(-25, 123)
        Me.lbl4.Name = "lbl4"
        Me.lbl4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl4.Size = New System.Drawing.Size(204, 15)
        Me.lbl4.TabIndex = 30
        Me.lbl4.Text = "#"
        Me.lbl4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt4
        '
        Me.txt4.Location = New System.Drawing.Point(185, 120)
        Me.txt4.Name = "txt4"
        Me.txt4.Size = New System.Drawing.Size(232, 21)
        Me.txt4.TabIndex = 4
        Me.txt4.Visible = false
        '
        'lbl5
        '
        Me.lbl5.Location = New System.Drawing.Point(-25, 150)
        Me.lbl5.Name = "lbl5"
        Me.lbl5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl5.Size = New System.Drawing.Size(204, 15)
        Me.lbl5.TabIndex = 32
        Me.lbl5.Text = "#"
        Me.lbl5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt5
        '
        Me.txt5.Location = New System.Drawing.Point(185, 147)
        Me.txt5.Name = "txt5"
        Me.txt5.Size = New System.Drawing.Size(232, 21)
        Me.txt5.TabIndex = 5
        Me.txt5.Visible = false
        '
        'lbl6
        '
        Me.lbl6.Location = New System.Drawing.Point(-25, 177)
        Me.lbl6.Name = "lbl6"
        Me.lbl6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl6.Size = New System.Drawing.Size(204, 15)
        Me.lbl6.TabIndex = 34
        Me.lbl6.Text = "#"
        Me.lbl6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt6
        '
        Me.txt6.Location = New System.Drawing.Point(185, 174)
        Me.txt6.Name = "txt6"
        Me.txt6.Size = New System.Drawing.Size(232, 21)
        Me.txt6.TabIndex = 6
        Me.txt6.Visible = false
        '
        'lbl7
        '
        Me.lbl7.Location = New System.Drawing.Point(-25, 204)
        Me.lbl7.Name = "lbl7"
        Me.lbl7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl7.Size = New System.Drawing.Size(204, 15)
        Me.lbl7.TabIndex = 36
        Me.lbl7.Text = "#"
        Me.lbl7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt7
        '
        Me.txt7.Location = New System.Drawing.Point(185, 201)
        Me.txt7.Name = "txt7"
        Me.txt7.Size = New System.Drawing.Size(232, 21)
        Me.txt7.TabIndex = 7
        Me.txt7.Visible = false
        '
        'lbl8
        '
        Me.lbl8.Location = New System.Drawing.Point(-25, 231)
        Me.lbl8.Name = "lbl8"
        Me.lbl8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl8.Size = New System.Drawing.Size(204, 15)
        Me.lbl8.TabIndex = 38
        Me.lbl8.Text = "#"
        Me.lbl8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt8
        '
        Me.txt8.Location = New System.Drawing.Point(185, 228)
        Me.txt8.Name = "txt8"
        Me.txt8.Size = New System.Drawing.Size(232, 21)
        Me.txt8.TabIndex = 8
        Me.txt8.Visible = false
        '
        'lbl9
        '
        Me.lbl9.Location = New System.Drawing.Point(-25, 258)
        Me.lbl9.Name = "lbl9"
        Me.lbl9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl9.Size = New System.Drawing.Size(204, 15)
        Me.lbl9.TabIndex = 40
        Me.lbl9.Text = "#"
        Me.lbl9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt9
        '
        Me.txt9.Location = New System.Drawing.Point(185, 255)
        Me.txt9.Name = "txt9"
        Me.txt9.Size = New System.Drawing.Size(232, 21)
        Me.txt9.TabIndex = 9
        Me.txt9.Visible = false
        '
        'lbl10
        '
        Me.lbl10.Location = New System.Drawing.Point(-25, 285)
        Me.lbl10.Name = "lbl10"
        Me.lbl10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl10.Size = New System.Drawing.Size(204, 15)
        Me.lbl10.TabIndex = 42
        Me.lbl10.Text = "#"
        Me.lbl10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt10
        '
        Me.txt10.Location = New System.Drawing.Point(185, 282)
        Me.txt10.Name = "txt10"
        Me.txt10.Size = New System.Drawing.Size(232, 21)
        Me.txt10.TabIndex = 10
        Me.txt10.Visible = false
        '
        'pic1
        '
        Me.pic1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pic1.Location = New System.Drawing.Point(423, 12)
        Me.pic1.Name = "pic1"
        Me.pic1.Size = New System.Drawing.Size(200, 200)
        Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic1.TabIndex = 43
        Me.pic1.TabStop = false
        '
        'frmCustomInputBox
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(635, 317)
        Me.Controls.Add(Me.pic1)
        Me.Controls.Add(Me.lbl10)
        Me.Controls.Add(Me.txt10)
        Me.Controls.Add(Me.lbl9)
        Me.Controls.Add(Me.txt9)
        Me.Controls.Add(Me.lbl8)
        Me.Controls.Add(Me.txt8)
        Me.Controls.Add(Me.lbl7)
        Me.Controls.Add(Me.txt7)
        Me.Controls.Add(Me.lbl6)
        Me.Controls.Add(Me.txt6)
        Me.Controls.Add(Me.lbl5)
        Me.Controls.Add(Me.txt5)
        Me.Controls.Add(Me.lbl4)
        Me.Controls.Add(Me.txt4)
        Me.Controls.Add(Me.lbl3)
        Me.Controls.Add(Me.txt3)
        Me.Controls.Add(Me.lbl2)
        Me.Controls.Add(Me.txt2)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.txt0)
        Me.Controls.Add(Me.lbl0)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmCustomInputBox"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "frmCustomInputBox"
        CType(Me.pic1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents txt1 As System.Windows.Forms.TextBox
    Friend WithEvents txt0 As System.Windows.Forms.TextBox
    Friend WithEvents lbl0 As System.Windows.Forms.Label
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lbl2 As System.Windows.Forms.Label
    Friend WithEvents txt2 As System.Windows.Forms.TextBox
    Friend WithEvents lbl3 As System.Windows.Forms.Label
    Friend WithEvents txt3 As System.Windows.Forms.TextBox
    Friend WithEvents lbl4 As System.Windows.Forms.Label
    Friend WithEvents txt4 As System.Windows.Forms.TextBox
    Friend WithEvents lbl5 As System.Windows.Forms.Label
    Friend WithEvents txt5 As System.Windows.Forms.TextBox
    Friend WithEvents lbl6 As System.Windows.Forms.Label
    Friend WithEvents txt6 As System.Windows.Forms.TextBox
    Friend WithEvents lbl7 As System.Windows.Forms.Label
    Friend WithEvents txt7 As System.Windows.Forms.TextBox
    Friend WithEvents lbl8 As System.Windows.Forms.Label
    Friend WithEvents txt8 As System.Windows.Forms.TextBox
    Friend WithEvents lbl9 As System.Windows.Forms.Label
    Friend WithEvents txt9 As System.Windows.Forms.TextBox
    Friend WithEvents lbl10 As System.Windows.Forms.Label
    Friend WithEvents txt10 As System.Windows.Forms.TextBox
    Friend WithEvents pic1 As System.Windows.Forms.PictureBox
#End Region 
End Class
