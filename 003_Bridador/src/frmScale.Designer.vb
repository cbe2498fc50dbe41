<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmScale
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
        Me.lblCenter = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.lblFactor = New System.Windows.Forms.Label()
        Me.chkCopy = New System.Windows.Forms.CheckBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblCenter
        '
        Me.lblCenter.AutoSize = True
        Me.lblCenter.Location = New System.Drawing.Point(12, 12)
        Me.lblCenter.Name = "lblCenter"
        Me.lblCenter.Text = "Center of scaling"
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
        'lblFactor
        '
        Me.lblFactor.Visible = False
        Me.lblFactor.AutoSize = True
        Me.lblFactor.Location = New System.Drawing.Point(12, 124)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Text = "Factor"
        '
        'chkCopy
        '
        Me.chkCopy.AutoSize = True
        Me.chkCopy.Location = New System.Drawing.Point(12, 180)
        Me.chkCopy.Name = "chkCopy"
        Me.chkCopy.TabIndex = 0
        Me.chkCopy.Text = "Copy"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(164, 206)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(245, 206)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmScale
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(330, 240)
        Me.Controls.Add(Me.lblCenter)
        Me.Controls.Add(Me.lblX)
        Me.Controls.Add(Me.lblY)
        Me.Controls.Add(Me.lblZ)
        Me.Controls.Add(Me.lblFactor)
        Me.Controls.Add(Me.chkCopy)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmScale"
        Me.ShowIcon = False
        Me.Text = "Scale"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCenter As System.Windows.Forms.Label
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents chkCopy As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
