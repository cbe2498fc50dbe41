<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectNodesFormula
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
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdApply = New System.Windows.Forms.Button()
        Me.rtbLhs1 = New System.Windows.Forms.RichTextBox()
        Me.picFormulaHelp = New System.Windows.Forms.PictureBox()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.lblRestOfEquation = New System.Windows.Forms.Label()
        Me.RtbRhs1 = New System.Windows.Forms.RichTextBox()
        CType(Me.picFormulaHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(355, 102)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.CmdCancel.TabIndex = 11
        Me.CmdCancel.Text = "Close"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'CmdApply
        '
        Me.CmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.CmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdApply.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdApply.Location = New System.Drawing.Point(267, 102)
        Me.CmdApply.Name = "CmdApply"
        Me.CmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdApply.Size = New System.Drawing.Size(73, 25)
        Me.CmdApply.TabIndex = 10
        Me.CmdApply.Text = "Apply"
        Me.CmdApply.UseVisualStyleBackColor = False
        '
        'rtbLhs1
        '
        Me.rtbLhs1.AcceptsTab = True
        Me.rtbLhs1.Location = New System.Drawing.Point(12, 12)
        Me.rtbLhs1.Multiline = False
        Me.rtbLhs1.Name = "rtbLhs1"
        Me.rtbLhs1.Size = New System.Drawing.Size(195, 25)
        Me.rtbLhs1.TabIndex = 1
        Me.rtbLhs1.Text = ""
        Me.rtbLhs1.WordWrap = False
        '
        'picFormulaHelp
        '
        Me.picFormulaHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picFormulaHelp.Image = My.Resources.Resources.FormulaHelpIcon32x16
        Me.picFormulaHelp.Location = New System.Drawing.Point(12, 44)
        Me.picFormulaHelp.Name = "picFormulaHelp"
        Me.picFormulaHelp.Size = New System.Drawing.Size(24, 12)
        Me.picFormulaHelp.TabIndex = 31
        Me.picFormulaHelp.TabStop = False
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = True
        Me.lblPosition.Location = New System.Drawing.Point(9, 64)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(78, 15)
        Me.lblPosition.TabIndex = 32
        Me.lblPosition.Text = "Position, x,y,z"
        '
        'lblRestOfEquation
        '
        Me.lblRestOfEquation.AutoSize = True
        Me.lblRestOfEquation.Location = New System.Drawing.Point(213, 15)
        Me.lblRestOfEquation.Name = "lblRestOfEquation"
        Me.lblRestOfEquation.Size = New System.Drawing.Size(14, 15)
        Me.lblRestOfEquation.TabIndex = 33
        Me.lblRestOfEquation.Text = "<"
        '
        'RtbRhs1
        '
        Me.RtbRhs1.AcceptsTab = True
        Me.RtbRhs1.Location = New System.Drawing.Point(233, 12)
        Me.RtbRhs1.Multiline = False
        Me.RtbRhs1.Name = "RtbRhs1"
        Me.RtbRhs1.Size = New System.Drawing.Size(195, 25)
        Me.RtbRhs1.TabIndex = 2
        Me.RtbRhs1.Text = ""
        Me.RtbRhs1.WordWrap = False
        '
        'frmSelectNodesFormula
        '
        Me.AcceptButton = Me.CmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(442, 139)
        Me.Controls.Add(Me.RtbRhs1)
        Me.Controls.Add(Me.lblRestOfEquation)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.picFormulaHelp)
        Me.Controls.Add(Me.rtbLhs1)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdApply)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectNodesFormula"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = " Select Nodes By Formula"
        CType(Me.picFormulaHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents CmdApply As System.Windows.Forms.Button
    Friend WithEvents rtbLhs1 As System.Windows.Forms.RichTextBox
    Friend WithEvents picFormulaHelp As System.Windows.Forms.PictureBox
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblRestOfEquation As System.Windows.Forms.Label
    Friend WithEvents RtbRhs1 As System.Windows.Forms.RichTextBox
End Class
