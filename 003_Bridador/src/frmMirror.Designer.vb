<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMirror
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
        Me.grpPlane = New System.Windows.Forms.GroupBox()
        Me.optX = New System.Windows.Forms.RadioButton()
        Me.optY = New System.Windows.Forms.RadioButton()
        Me.optZ = New System.Windows.Forms.RadioButton()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.chkCopy = New System.Windows.Forms.CheckBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.grpPlane.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpPlane
        '
        Me.grpPlane.Controls.Add(Me.optX)
        Me.grpPlane.Controls.Add(Me.optY)
        Me.grpPlane.Controls.Add(Me.optZ)
        Me.grpPlane.Location = New System.Drawing.Point(12, 8)
        Me.grpPlane.Name = "grpPlane"
        Me.grpPlane.Size = New System.Drawing.Size(306, 48)
        Me.grpPlane.TabIndex = 0
        Me.grpPlane.Text = "Mirror plane normal"
        '
        'optX
        '
        Me.optX.Checked = True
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
        Me.optZ.AutoSize = True
        Me.optZ.Location = New System.Drawing.Point(150, 20)
        Me.optZ.Name = "optZ"
        Me.optZ.TabIndex = 3
        Me.optZ.Text = "Z"
        '
        'lblPosition
        '
        Me.lblPosition.Visible = False
        Me.lblPosition.AutoSize = True
        Me.lblPosition.Location = New System.Drawing.Point(12, 70)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Text = "Position"
        '
        'chkCopy
        '
        Me.chkCopy.Checked = True
        Me.chkCopy.AutoSize = True
        Me.chkCopy.Location = New System.Drawing.Point(12, 132)
        Me.chkCopy.Name = "chkCopy"
        Me.chkCopy.TabIndex = 4
        Me.chkCopy.Text = "Copy"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(164, 156)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 5
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(245, 156)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmMirror
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(330, 190)
        Me.Controls.Add(Me.grpPlane)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.chkCopy)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmMirror"
        Me.ShowIcon = False
        Me.Text = "Mirror"
        Me.grpPlane.ResumeLayout(False)
        Me.grpPlane.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpPlane As System.Windows.Forms.GroupBox
    Friend WithEvents optX As System.Windows.Forms.RadioButton
    Friend WithEvents optY As System.Windows.Forms.RadioButton
    Friend WithEvents optZ As System.Windows.Forms.RadioButton
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents chkCopy As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
