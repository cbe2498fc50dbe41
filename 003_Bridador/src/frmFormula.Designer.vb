<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFormula
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblFormula = New System.Windows.Forms.Label()
        Me.rtbFormula = New System.Windows.Forms.RichTextBox()
        Me.lblVariables = New System.Windows.Forms.Label()
        Me.lstVariables = New System.Windows.Forms.ListBox()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.pnlUnits = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlUnits.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFormula
        '
        Me.lblFormula.AutoSize = True
        Me.lblFormula.Location = New System.Drawing.Point(12, 12)
        Me.lblFormula.Name = "lblFormula"
        Me.lblFormula.Text = "Formula"
        '
        'rtbFormula
        '
        Me.rtbFormula.Location = New System.Drawing.Point(12, 32)
        Me.rtbFormula.Name = "rtbFormula"
        Me.rtbFormula.Size = New System.Drawing.Size(536, 60)
        Me.rtbFormula.TabIndex = 0
        Me.rtbFormula.Text = ""
        '
        'lblVariables
        '
        Me.lblVariables.AutoSize = True
        Me.lblVariables.Location = New System.Drawing.Point(12, 102)
        Me.lblVariables.Name = "lblVariables"
        Me.lblVariables.Text = "Variables (double-click to insert)"
        '
        'lstVariables
        '
        Me.lstVariables.Location = New System.Drawing.Point(12, 122)
        Me.lstVariables.Name = "lstVariables"
        Me.lstVariables.Size = New System.Drawing.Size(260, 210)
        Me.lstVariables.TabIndex = 1
        '
        'lblUnits
        '
        Me.lblUnits.AutoSize = True
        Me.lblUnits.Location = New System.Drawing.Point(282, 102)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Text = "Units of the variables"
        '
        'pnlUnits
        '
        Me.pnlUnits.AutoScroll = True
        Me.pnlUnits.Location = New System.Drawing.Point(282, 122)
        Me.pnlUnits.Name = "pnlUnits"
        Me.pnlUnits.Size = New System.Drawing.Size(266, 210)
        Me.pnlUnits.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(394, 344)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(475, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmFormula
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(560, 380)
        Me.Controls.Add(Me.lblFormula)
        Me.Controls.Add(Me.rtbFormula)
        Me.Controls.Add(Me.lblVariables)
        Me.Controls.Add(Me.lstVariables)
        Me.Controls.Add(Me.lblUnits)
        Me.Controls.Add(Me.pnlUnits)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmFormula"
        Me.ShowIcon = False
        Me.Text = "Formula"
        Me.pnlUnits.ResumeLayout(False)
        Me.pnlUnits.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFormula As System.Windows.Forms.Label
    Friend WithEvents rtbFormula As System.Windows.Forms.RichTextBox
    Friend WithEvents lblVariables As System.Windows.Forms.Label
    Friend WithEvents lstVariables As System.Windows.Forms.ListBox
    Friend WithEvents lblUnits As System.Windows.Forms.Label
    Friend WithEvents pnlUnits As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
