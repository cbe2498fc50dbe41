<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeformed
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.txtFactor = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.cboX = New System.Windows.Forms.ComboBox()
		Me.cboY = New System.Windows.Forms.ComboBox()
		Me.cboZ = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.cmdAutomatic = New System.Windows.Forms.Button()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.rdoElementEdges = New System.Windows.Forms.RadioButton()
		Me.rdoModelEdges = New System.Windows.Forms.RadioButton()
		Me.ChkLocked = New System.Windows.Forms.CheckBox()
		Me.GroupBox1.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(329, 248)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
		Me.cmdCancel.TabIndex = 101
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(250, 248)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(73, 25)
		Me.cmdOK.TabIndex = 100
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'txtFactor
		'
		Me.txtFactor.Location = New System.Drawing.Point(218, 99)
		Me.txtFactor.Name = "txtFactor"
		Me.txtFactor.Size = New System.Drawing.Size(124, 21)
		Me.txtFactor.TabIndex = 3
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(12, 102)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(71, 15)
		Me.Label1.TabIndex = 15
		Me.Label1.Text = "Scale factor"
		'
		'cboX
		'
		Me.cboX.FormattingEnabled = True
		Me.cboX.Location = New System.Drawing.Point(218, 12)
		Me.cboX.Name = "cboX"
		Me.cboX.Size = New System.Drawing.Size(124, 23)
		Me.cboX.TabIndex = 0
		'
		'cboY
		'
		Me.cboY.FormattingEnabled = True
		Me.cboY.Location = New System.Drawing.Point(218, 41)
		Me.cboY.Name = "cboY"
		Me.cboY.Size = New System.Drawing.Size(124, 23)
		Me.cboY.TabIndex = 1
		'
		'cboZ
		'
		Me.cboZ.FormattingEnabled = True
		Me.cboZ.Location = New System.Drawing.Point(218, 70)
		Me.cboZ.Name = "cboZ"
		Me.cboZ.Size = New System.Drawing.Size(124, 23)
		Me.cboZ.TabIndex = 2
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(12, 15)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(185, 15)
		Me.Label2.TabIndex = 19
		Me.Label2.Text = "Field variable for X displacement"
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(12, 44)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(185, 15)
		Me.Label3.TabIndex = 20
		Me.Label3.Text = "Field variable for Y displacement"
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(12, 73)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(185, 15)
		Me.Label4.TabIndex = 21
		Me.Label4.Text = "Field variable for Z displacement"
		'
		'cmdAutomatic
		'
		Me.cmdAutomatic.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAutomatic.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAutomatic.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAutomatic.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAutomatic.Location = New System.Drawing.Point(269, 126)
		Me.cmdAutomatic.Name = "cmdAutomatic"
		Me.cmdAutomatic.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAutomatic.Size = New System.Drawing.Size(73, 25)
		Me.cmdAutomatic.TabIndex = 22
		Me.cmdAutomatic.Text = "Automatic"
		Me.cmdAutomatic.UseVisualStyleBackColor = False
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.rdoElementEdges)
		Me.GroupBox1.Controls.Add(Me.rdoModelEdges)
		Me.GroupBox1.Location = New System.Drawing.Point(12, 157)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(330, 72)
		Me.GroupBox1.TabIndex = 25
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Undeformed outline"
		'
		'rdoElementEdges
		'
		Me.rdoElementEdges.AutoSize = True
		Me.rdoElementEdges.Location = New System.Drawing.Point(6, 45)
		Me.rdoElementEdges.Name = "rdoElementEdges"
		Me.rdoElementEdges.Size = New System.Drawing.Size(109, 19)
		Me.rdoElementEdges.TabIndex = 24
		Me.rdoElementEdges.TabStop = True
		Me.rdoElementEdges.Text = "Element edges"
		Me.rdoElementEdges.UseVisualStyleBackColor = True
		'
		'rdoModelEdges
		'
		Me.rdoModelEdges.AutoSize = True
		Me.rdoModelEdges.Location = New System.Drawing.Point(6, 20)
		Me.rdoModelEdges.Name = "rdoModelEdges"
		Me.rdoModelEdges.Size = New System.Drawing.Size(96, 19)
		Me.rdoModelEdges.TabIndex = 23
		Me.rdoModelEdges.TabStop = True
		Me.rdoModelEdges.Text = "Model edges"
		Me.rdoModelEdges.UseVisualStyleBackColor = True
		'
		'ChkLocked
		'
		Me.ChkLocked.AutoSize = True
		Me.ChkLocked.Location = New System.Drawing.Point(348, 101)
		Me.ChkLocked.Name = "ChkLocked"
		Me.ChkLocked.Size = New System.Drawing.Size(52, 19)
		Me.ChkLocked.TabIndex = 4
		Me.ChkLocked.Text = "Lock"
		Me.ChkLocked.UseVisualStyleBackColor = True
		'
		'frmDeformed
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(414, 285)
		Me.Controls.Add(Me.ChkLocked)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.cmdAutomatic)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.cboZ)
		Me.Controls.Add(Me.cboY)
		Me.Controls.Add(Me.cboX)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.txtFactor)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmDeformed"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.Text = "Deformed View Settings"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents txtFactor As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cboX As System.Windows.Forms.ComboBox
	Friend WithEvents cboY As System.Windows.Forms.ComboBox
	Friend WithEvents cboZ As System.Windows.Forms.ComboBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents cmdAutomatic As System.Windows.Forms.Button
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents rdoElementEdges As System.Windows.Forms.RadioButton
	Friend WithEvents rdoModelEdges As System.Windows.Forms.RadioButton
	Friend WithEvents ChkLocked As System.Windows.Forms.CheckBox
End Class
