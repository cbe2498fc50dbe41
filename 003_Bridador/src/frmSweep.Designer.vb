<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSweep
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
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.CmdApply = New System.Windows.Forms.Button()
        Me.cmdProfile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdGuidePath = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.TxtProfile = New System.Windows.Forms.TextBox()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.TxtGuidePath = New System.Windows.Forms.TextBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdClose
        '
        Me.CmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.CmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdClose.Location = New System.Drawing.Point(445, 199)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdClose.Size = New System.Drawing.Size(73, 25)
        Me.CmdClose.TabIndex = 9
        Me.CmdClose.Text = "Close"
        Me.CmdClose.UseVisualStyleBackColor = False
        '
        'CmdApply
        '
        Me.CmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.CmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CmdApply.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdApply.Location = New System.Drawing.Point(357, 199)
        Me.CmdApply.Name = "CmdApply"
        Me.CmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdApply.Size = New System.Drawing.Size(73, 25)
        Me.CmdApply.TabIndex = 8
        Me.CmdApply.Text = "Apply"
        Me.CmdApply.UseVisualStyleBackColor = False
        '
        'cmdProfile
        '
        Me.cmdProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProfile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdProfile.Location = New System.Drawing.Point(251, 22)
        Me.cmdProfile.Name = "cmdProfile"
        Me.cmdProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProfile.Size = New System.Drawing.Size(106, 25)
        Me.cmdProfile.TabIndex = 10
        Me.cmdProfile.Text = "Use selection"
        Me.cmdProfile.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 15)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Profile"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 15)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Path"
        '
        'cmdPath
        '
        Me.cmdPath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPath.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPath.Location = New System.Drawing.Point(251, 78)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPath.Size = New System.Drawing.Size(106, 25)
        Me.cmdPath.TabIndex = 12
        Me.cmdPath.Text = "Use selection"
        Me.cmdPath.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 139)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(122, 15)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Guide path (optional)"
        '
        'cmdGuidePath
        '
        Me.cmdGuidePath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGuidePath.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGuidePath.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGuidePath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGuidePath.Location = New System.Drawing.Point(251, 134)
        Me.cmdGuidePath.Name = "cmdGuidePath"
        Me.cmdGuidePath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGuidePath.Size = New System.Drawing.Size(106, 25)
        Me.cmdGuidePath.TabIndex = 14
        Me.cmdGuidePath.Text = "Use selection"
        Me.cmdGuidePath.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.SweepGuidePath
        Me.PictureBox1.Location = New System.Drawing.Point(145, 121)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 19
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.SweepPath
        Me.PictureBox2.Location = New System.Drawing.Point(145, 65)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 20
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.SweepProfile
        Me.PictureBox3.Location = New System.Drawing.Point(145, 9)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 21
        Me.PictureBox3.TabStop = False
        '
        'TxtProfile
        '
        Me.TxtProfile.Location = New System.Drawing.Point(363, 24)
        Me.TxtProfile.Name = "TxtProfile"
        Me.TxtProfile.ReadOnly = True
        Me.TxtProfile.Size = New System.Drawing.Size(155, 21)
        Me.TxtProfile.TabIndex = 22
        Me.TxtProfile.TabStop = False
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(363, 80)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.ReadOnly = True
        Me.TxtPath.Size = New System.Drawing.Size(155, 21)
        Me.TxtPath.TabIndex = 23
        Me.TxtPath.TabStop = False
        '
        'TxtGuidePath
        '
        Me.TxtGuidePath.Location = New System.Drawing.Point(363, 136)
        Me.TxtGuidePath.Name = "TxtGuidePath"
        Me.TxtGuidePath.ReadOnly = True
        Me.TxtGuidePath.Size = New System.Drawing.Size(155, 21)
        Me.TxtGuidePath.TabIndex = 24
        Me.TxtGuidePath.TabStop = False
        '
        'frmSweep
        '
        Me.AcceptButton = Me.CmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(531, 236)
        Me.Controls.Add(Me.TxtGuidePath)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.TxtProfile)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdGuidePath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdProfile)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.CmdApply)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSweep"
        Me.ShowInTaskbar = False
        Me.Text = "Sweep"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents CmdClose As System.Windows.Forms.Button
    Public WithEvents CmdApply As System.Windows.Forms.Button
    Public WithEvents cmdProfile As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdPath As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents cmdGuidePath As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents TxtProfile As System.Windows.Forms.TextBox
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents TxtGuidePath As System.Windows.Forms.TextBox
End Class
