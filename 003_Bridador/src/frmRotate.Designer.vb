<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRotate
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
        Me.grpAxis = New System.Windows.Forms.GroupBox()
        Me.optX = New System.Windows.Forms.RadioButton()
        Me.optY = New System.Windows.Forms.RadioButton()
        Me.optZ = New System.Windows.Forms.RadioButton()
        Me.lblCenter = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.lblAngle = New System.Windows.Forms.Label()
        Me.chkCopy = New System.Windows.Forms.CheckBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.grpAxis.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpAxis
        '
        Me.grpAxis.Controls.Add(Me.optX)
        Me.grpAxis.Controls.Add(Me.optY)
        Me.grpAxis.Controls.Add(Me.optZ)
        Me.grpAxis.Location = New System.Drawing.Point(12, 8)
        Me.grpAxis.Name = "grpAxis"
        Me.grpAxis.Size = New System.Drawing.Size(306, 48)
        Me.grpAxis.TabIndex = 0
        Me.grpAxis.Text = "Axis of rotation"
        '
        'optX
        '
        Me.optX.AutoSize = True
        Me.optX.Location = New System.Drawing.Point(10, 20)
        Me.optX.Name = "optX"
        Me.optX.TabIndex = 1
        Me.optX.Text = "X"
        '
        'optY
        '
        Me.optY.AutoSize = True
        Me.optY.Location = New System.Drawing.Point(80, 20)
        Me.optY.Name = "optY"
        Me.optY.TabIndex = 2
        Me.optY.Text = "Y"
        '
        'optZ
        '
        Me.optZ.Checked = True
        Me.optZ.AutoSize = True
        Me.optZ.Location = New System.Drawing.Point(150, 20)
        Me.optZ.Name = "optZ"
        Me.optZ.TabIndex = 3
        Me.optZ.Text = "Z"
        '
        'lblCenter
        '
        Me.lblCenter.AutoSize = True
        Me.lblCenter.Location = New System.Drawing.Point(12, 64)
        Me.lblCenter.Name = "lblCenter"
        Me.lblCenter.Text = "Center of rotation"
        '
        'lblX
        '
        Me.lblX.Visible = False
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(12, 84)
        Me.lblX.Name = "lblX"
        Me.lblX.Text = "X"
        '
        'lblY
        '
        Me.lblY.Visible = False
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(12, 112)
        Me.lblY.Name = "lblY"
        Me.lblY.Text = "Y"
        '
        'lblZ
        '
        Me.lblZ.Visible = False
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(12, 140)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Text = "Z"
        '
        'lblAngle
        '
        Me.lblAngle.Visible = False
        Me.lblAngle.AutoSize = True
        Me.lblAngle.Location = New System.Drawing.Point(12, 172)
        Me.lblAngle.Name = "lblAngle"
        Me.lblAngle.Text = "Angle"
        '
        'chkCopy
        '
        Me.chkCopy.Checked = True
        Me.chkCopy.AutoSize = True
        Me.chkCopy.Location = New System.Drawing.Point(12, 204)
        Me.chkCopy.Name = "chkCopy"
        Me.chkCopy.TabIndex = 4
        Me.chkCopy.Text = "Copy"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(164, 228)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 5
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(245, 228)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmRotate
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(330, 262)
        Me.Controls.Add(Me.grpAxis)
        Me.Controls.Add(Me.lblCenter)
        Me.Controls.Add(Me.lblX)
        Me.Controls.Add(Me.lblY)
        Me.Controls.Add(Me.lblZ)
        Me.Controls.Add(Me.lblAngle)
        Me.Controls.Add(Me.chkCopy)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmRotate"
        Me.ShowIcon = False
        Me.Text = "Rotate"
        Me.grpAxis.ResumeLayout(False)
        Me.grpAxis.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpAxis As System.Windows.Forms.GroupBox
    Friend WithEvents optX As System.Windows.Forms.RadioButton
    Friend WithEvents optY As System.Windows.Forms.RadioButton
    Friend WithEvents optZ As System.Windows.Forms.RadioButton
    Friend WithEvents lblCenter As System.Windows.Forms.Label
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents lblAngle As System.Windows.Forms.Label
    Friend WithEvents chkCopy As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
