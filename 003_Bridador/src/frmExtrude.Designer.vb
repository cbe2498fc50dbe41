<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtrude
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
        Me.optXPos = New System.Windows.Forms.RadioButton()
        Me.optXNeg = New System.Windows.Forms.RadioButton()
        Me.optYPos = New System.Windows.Forms.RadioButton()
        Me.optYNeg = New System.Windows.Forms.RadioButton()
        Me.optZPos = New System.Windows.Forms.RadioButton()
        Me.optZNeg = New System.Windows.Forms.RadioButton()
        Me.lblDirection = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtThickness = New System.Windows.Forms.TextBox()
        Me.txtNumberOfElements = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.optNNeg = New System.Windows.Forms.RadioButton()
        Me.optNPos = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'optXPos
        '
        Me.optXPos.AutoSize = True
        Me.optXPos.Location = New System.Drawing.Point(111, 12)
        Me.optXPos.Name = "optXPos"
        Me.optXPos.Size = New System.Drawing.Size(39, 19)
        Me.optXPos.TabIndex = 0
        Me.optXPos.Text = "+X"
        Me.optXPos.UseVisualStyleBackColor = True
        '
        'optXNeg
        '
        Me.optXNeg.AutoSize = True
        Me.optXNeg.Location = New System.Drawing.Point(111, 39)
        Me.optXNeg.Name = "optXNeg"
        Me.optXNeg.Size = New System.Drawing.Size(36, 19)
        Me.optXNeg.TabIndex = 4
        Me.optXNeg.Text = "-X"
        Me.optXNeg.UseVisualStyleBackColor = True
        '
        'optYPos
        '
        Me.optYPos.AutoSize = True
        Me.optYPos.Location = New System.Drawing.Point(164, 12)
        Me.optYPos.Name = "optYPos"
        Me.optYPos.Size = New System.Drawing.Size(39, 19)
        Me.optYPos.TabIndex = 1
        Me.optYPos.Text = "+Y"
        Me.optYPos.UseVisualStyleBackColor = True
        '
        'optYNeg
        '
        Me.optYNeg.AutoSize = True
        Me.optYNeg.Location = New System.Drawing.Point(164, 39)
        Me.optYNeg.Name = "optYNeg"
        Me.optYNeg.Size = New System.Drawing.Size(36, 19)
        Me.optYNeg.TabIndex = 5
        Me.optYNeg.Text = "-Y"
        Me.optYNeg.UseVisualStyleBackColor = True
        '
        'optZPos
        '
        Me.optZPos.AutoSize = True
        Me.optZPos.Location = New System.Drawing.Point(217, 12)
        Me.optZPos.Name = "optZPos"
        Me.optZPos.Size = New System.Drawing.Size(39, 19)
        Me.optZPos.TabIndex = 2
        Me.optZPos.Text = "+Z"
        Me.optZPos.UseVisualStyleBackColor = True
        '
        'optZNeg
        '
        Me.optZNeg.AutoSize = True
        Me.optZNeg.Location = New System.Drawing.Point(217, 39)
        Me.optZNeg.Name = "optZNeg"
        Me.optZNeg.Size = New System.Drawing.Size(36, 19)
        Me.optZNeg.TabIndex = 6
        Me.optZNeg.Text = "-Z"
        Me.optZNeg.UseVisualStyleBackColor = True
        '
        'lblDirection
        '
        Me.lblDirection.AutoSize = True
        Me.lblDirection.Location = New System.Drawing.Point(12, 27)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Size = New System.Drawing.Size(56, 15)
        Me.lblDirection.TabIndex = 6
        Me.lblDirection.Text = "Direction"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Thickness"
        '
        'txtThickness
        '
        Me.txtThickness.Location = New System.Drawing.Point(111, 66)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(232, 21)
        Me.txtThickness.TabIndex = 8
        Me.txtThickness.Visible = False
        '
        'txtNumberOfElements
        '
        Me.txtNumberOfElements.Location = New System.Drawing.Point(111, 93)
        Me.txtNumberOfElements.Name = "txtNumberOfElements"
        Me.txtNumberOfElements.Size = New System.Drawing.Size(232, 21)
        Me.txtNumberOfElements.TabIndex = 9
        Me.txtNumberOfElements.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 15)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Subdivisions"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(270, 132)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(182, 132)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 10
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'optNNeg
        '
        Me.optNNeg.AutoSize = True
        Me.optNNeg.Location = New System.Drawing.Point(270, 39)
        Me.optNNeg.Name = "optNNeg"
        Me.optNNeg.Size = New System.Drawing.Size(70, 19)
        Me.optNNeg.TabIndex = 7
        Me.optNNeg.Text = "-Normal"
        Me.optNNeg.UseVisualStyleBackColor = True
        '
        'optNPos
        '
        Me.optNPos.AutoSize = True
        Me.optNPos.Checked = True
        Me.optNPos.Location = New System.Drawing.Point(270, 12)
        Me.optNPos.Name = "optNPos"
        Me.optNPos.Size = New System.Drawing.Size(73, 19)
        Me.optNPos.TabIndex = 3
        Me.optNPos.TabStop = True
        Me.optNPos.Text = "+Normal"
        Me.optNPos.UseVisualStyleBackColor = True
        '
        'frmExtrude
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(361, 180)
        Me.Controls.Add(Me.optNNeg)
        Me.Controls.Add(Me.optNPos)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtNumberOfElements)
        Me.Controls.Add(Me.txtThickness)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDirection)
        Me.Controls.Add(Me.optZNeg)
        Me.Controls.Add(Me.optZPos)
        Me.Controls.Add(Me.optYNeg)
        Me.Controls.Add(Me.optYPos)
        Me.Controls.Add(Me.optXNeg)
        Me.Controls.Add(Me.optXPos)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExtrude"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Extrude"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents optXPos As System.Windows.Forms.RadioButton
    Friend WithEvents optXNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optYPos As System.Windows.Forms.RadioButton
    Friend WithEvents optYNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optZPos As System.Windows.Forms.RadioButton
    Friend WithEvents optZNeg As System.Windows.Forms.RadioButton
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtThickness As System.Windows.Forms.TextBox
    Friend WithEvents txtNumberOfElements As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents optNNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optNPos As System.Windows.Forms.RadioButton
End Class
