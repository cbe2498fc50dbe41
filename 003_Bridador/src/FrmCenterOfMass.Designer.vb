<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCenterOfMass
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
        Me.LblX = New System.Windows.Forms.Label()
        Me.TxtX = New System.Windows.Forms.TextBox()
        Me.LblY = New System.Windows.Forms.Label()
        Me.TxtY = New System.Windows.Forms.TextBox()
        Me.LblZ = New System.Windows.Forms.Label()
        Me.TxtZ = New System.Windows.Forms.TextBox()
        Me.LblDetails = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblX
        '
        Me.LblX.AutoSize = True
        Me.LblX.Location = New System.Drawing.Point(12, 15)
        Me.LblX.Name = "LblX"
        Me.LblX.Text = "X"
        '
        'TxtX
        '
        Me.TxtX.Location = New System.Drawing.Point(40, 12)
        Me.TxtX.Name = "TxtX"
        Me.TxtX.ReadOnly = True
        Me.TxtX.Size = New System.Drawing.Size(180, 21)
        Me.TxtX.TabIndex = 0
        '
        'LblY
        '
        Me.LblY.AutoSize = True
        Me.LblY.Location = New System.Drawing.Point(12, 45)
        Me.LblY.Name = "LblY"
        Me.LblY.Text = "Y"
        '
        'TxtY
        '
        Me.TxtY.Location = New System.Drawing.Point(40, 42)
        Me.TxtY.Name = "TxtY"
        Me.TxtY.ReadOnly = True
        Me.TxtY.Size = New System.Drawing.Size(180, 21)
        Me.TxtY.TabIndex = 1
        '
        'LblZ
        '
        Me.LblZ.AutoSize = True
        Me.LblZ.Location = New System.Drawing.Point(12, 75)
        Me.LblZ.Name = "LblZ"
        Me.LblZ.Text = "Z"
        '
        'TxtZ
        '
        Me.TxtZ.Location = New System.Drawing.Point(40, 72)
        Me.TxtZ.Name = "TxtZ"
        Me.TxtZ.ReadOnly = True
        Me.TxtZ.Size = New System.Drawing.Size(180, 21)
        Me.TxtZ.TabIndex = 2
        '
        'LblDetails
        '
        Me.LblDetails.Location = New System.Drawing.Point(12, 104)
        Me.LblDetails.Name = "LblDetails"
        Me.LblDetails.Size = New System.Drawing.Size(290, 48)
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(229, 158)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        '
        'FrmCenterOfMass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(314, 194)
        Me.Controls.Add(Me.LblX)
        Me.Controls.Add(Me.TxtX)
        Me.Controls.Add(Me.LblY)
        Me.Controls.Add(Me.TxtY)
        Me.Controls.Add(Me.LblZ)
        Me.Controls.Add(Me.TxtZ)
        Me.Controls.Add(Me.LblDetails)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmCenterOfMass"
        Me.ShowInTaskbar = False
        Me.Text = "Center of mass"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblX As System.Windows.Forms.Label
    Friend WithEvents TxtX As System.Windows.Forms.TextBox
    Friend WithEvents LblY As System.Windows.Forms.Label
    Friend WithEvents TxtY As System.Windows.Forms.TextBox
    Friend WithEvents LblZ As System.Windows.Forms.Label
    Friend WithEvents TxtZ As System.Windows.Forms.TextBox
    Friend WithEvents LblDetails As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
