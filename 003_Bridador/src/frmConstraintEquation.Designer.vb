<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConstraintEquation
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
        Me.rtbEquation = New System.Windows.Forms.RichTextBox()
        Me.lstTerms = New System.Windows.Forms.ListBox()
        Me.cmdAddTerm = New System.Windows.Forms.Button()
        Me.cmdRemoveTerm = New System.Windows.Forms.Button()
        Me.lblConstant = New System.Windows.Forms.Label()
        Me.txtConstant = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rtbEquation
        '
        Me.rtbEquation.ReadOnly = True
        Me.rtbEquation.Location = New System.Drawing.Point(12, 12)
        Me.rtbEquation.Name = "rtbEquation"
        Me.rtbEquation.Size = New System.Drawing.Size(496, 60)
        Me.rtbEquation.TabIndex = 0
        Me.rtbEquation.Text = ""
        '
        'lstTerms
        '
        Me.lstTerms.Location = New System.Drawing.Point(12, 80)
        Me.lstTerms.Name = "lstTerms"
        Me.lstTerms.Size = New System.Drawing.Size(380, 150)
        Me.lstTerms.TabIndex = 1
        '
        'cmdAddTerm
        '
        Me.cmdAddTerm.Location = New System.Drawing.Point(400, 80)
        Me.cmdAddTerm.Name = "cmdAddTerm"
        Me.cmdAddTerm.Size = New System.Drawing.Size(108, 25)
        Me.cmdAddTerm.TabIndex = 2
        Me.cmdAddTerm.Text = "Add term..."
        Me.cmdAddTerm.UseVisualStyleBackColor = True
        '
        'cmdRemoveTerm
        '
        Me.cmdRemoveTerm.Location = New System.Drawing.Point(400, 110)
        Me.cmdRemoveTerm.Name = "cmdRemoveTerm"
        Me.cmdRemoveTerm.Size = New System.Drawing.Size(108, 25)
        Me.cmdRemoveTerm.TabIndex = 3
        Me.cmdRemoveTerm.Text = "Remove term"
        Me.cmdRemoveTerm.UseVisualStyleBackColor = True
        '
        'lblConstant
        '
        Me.lblConstant.AutoSize = True
        Me.lblConstant.Location = New System.Drawing.Point(12, 244)
        Me.lblConstant.Name = "lblConstant"
        Me.lblConstant.Text = "Constant"
        '
        'txtConstant
        '
        Me.txtConstant.Location = New System.Drawing.Point(110, 240)
        Me.txtConstant.Name = "txtConstant"
        Me.txtConstant.Size = New System.Drawing.Size(120, 21)
        Me.txtConstant.TabIndex = 4
        Me.txtConstant.Text = ""
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(354, 284)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(435, 284)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmConstraintEquation
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(520, 320)
        Me.Controls.Add(Me.rtbEquation)
        Me.Controls.Add(Me.lstTerms)
        Me.Controls.Add(Me.cmdAddTerm)
        Me.Controls.Add(Me.cmdRemoveTerm)
        Me.Controls.Add(Me.lblConstant)
        Me.Controls.Add(Me.txtConstant)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmConstraintEquation"
        Me.ShowIcon = False
        Me.Text = "Constraint equation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtbEquation As System.Windows.Forms.RichTextBox
    Friend WithEvents lstTerms As System.Windows.Forms.ListBox
    Friend WithEvents cmdAddTerm As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveTerm As System.Windows.Forms.Button
    Friend WithEvents lblConstant As System.Windows.Forms.Label
    Friend WithEvents txtConstant As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
