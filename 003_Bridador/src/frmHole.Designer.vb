<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHole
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.grpAxis = New System.Windows.Forms.GroupBox()
        Me.optX = New System.Windows.Forms.RadioButton()
        Me.optY = New System.Windows.Forms.RadioButton()
        Me.optZ = New System.Windows.Forms.RadioButton()
        Me.lblRadius = New System.Windows.Forms.Label()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.grpAxis.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 10)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(300, 30)
        Me.lblInfo.Text = "Select the node at the center of the hole."
        '
        'grpAxis
        '
        Me.grpAxis.Controls.Add(Me.optX)
        Me.grpAxis.Controls.Add(Me.optY)
        Me.grpAxis.Controls.Add(Me.optZ)
        Me.grpAxis.Location = New System.Drawing.Point(12, 42)
        Me.grpAxis.Name = "grpAxis"
        Me.grpAxis.Size = New System.Drawing.Size(306, 48)
        Me.grpAxis.TabIndex = 0
        Me.grpAxis.Text = "Axis of the hole"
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
        'lblRadius
        '
        Me.lblRadius.Visible = False
        Me.lblRadius.AutoSize = True
        Me.lblRadius.Location = New System.Drawing.Point(12, 100)
        Me.lblRadius.Name = "lblRadius"
        Me.lblRadius.Text = "Radius"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(164, 136)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 4
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(245, 136)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmHole
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(330, 170)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.grpAxis)
        Me.Controls.Add(Me.lblRadius)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmHole"
        Me.ShowIcon = False
        Me.Text = "Hole"
        Me.grpAxis.ResumeLayout(False)
        Me.grpAxis.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents grpAxis As System.Windows.Forms.GroupBox
    Friend WithEvents optX As System.Windows.Forms.RadioButton
    Friend WithEvents optY As System.Windows.Forms.RadioButton
    Friend WithEvents optZ As System.Windows.Forms.RadioButton
    Friend WithEvents lblRadius As System.Windows.Forms.Label
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
