<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmInterpolate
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
        Me.lblPoint = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.lblVariable = New System.Windows.Forms.Label()
        Me.TxtResult = New System.Windows.Forms.TextBox()
        Me.cmdEvaluate = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblPoint
        '
        Me.lblPoint.AutoSize = True
        Me.lblPoint.Location = New System.Drawing.Point(12, 12)
        Me.lblPoint.Name = "lblPoint"
        Me.lblPoint.Text = "Point"
        '
        'lblX
        '
        Me.lblX.Visible = False
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(12, 32)
        Me.lblX.Name = "lblX"
        Me.lblX.Text = "X"
        '
        'lblY
        '
        Me.lblY.Visible = False
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(12, 60)
        Me.lblY.Name = "lblY"
        Me.lblY.Text = "Y"
        '
        'lblZ
        '
        Me.lblZ.Visible = False
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(12, 88)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Text = "Z"
        '
        'lblVariable
        '
        Me.lblVariable.Location = New System.Drawing.Point(12, 124)
        Me.lblVariable.Name = "lblVariable"
        Me.lblVariable.Size = New System.Drawing.Size(306, 18)
        '
        'TxtResult
        '
        Me.TxtResult.ReadOnly = True
        Me.TxtResult.Location = New System.Drawing.Point(12, 146)
        Me.TxtResult.Name = "TxtResult"
        Me.TxtResult.Size = New System.Drawing.Size(306, 21)
        Me.TxtResult.TabIndex = 0
        Me.TxtResult.Text = ""
        '
        'cmdEvaluate
        '
        Me.cmdEvaluate.Location = New System.Drawing.Point(164, 206)
        Me.cmdEvaluate.Name = "cmdEvaluate"
        Me.cmdEvaluate.Size = New System.Drawing.Size(73, 25)
        Me.cmdEvaluate.TabIndex = 1
        Me.cmdEvaluate.Text = "Evaluate"
        Me.cmdEvaluate.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(245, 206)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'FrmInterpolate
        '
        Me.AcceptButton = Me.cmdEvaluate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(330, 240)
        Me.Controls.Add(Me.lblPoint)
        Me.Controls.Add(Me.lblX)
        Me.Controls.Add(Me.lblY)
        Me.Controls.Add(Me.lblZ)
        Me.Controls.Add(Me.lblVariable)
        Me.Controls.Add(Me.TxtResult)
        Me.Controls.Add(Me.cmdEvaluate)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "FrmInterpolate"
        Me.ShowIcon = False
        Me.Text = "Interpolate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPoint As System.Windows.Forms.Label
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents lblVariable As System.Windows.Forms.Label
    Friend WithEvents TxtResult As System.Windows.Forms.TextBox
    Friend WithEvents cmdEvaluate As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
