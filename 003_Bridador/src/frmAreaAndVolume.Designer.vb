<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAreaAndVolume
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
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.txtLocator = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblDescriptionDeformed = New System.Windows.Forms.Label()
        Me.txtLocatorDeformed = New System.Windows.Forms.TextBox()
        Me.lblNA = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(325, 124)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'txtLocator
        '
        Me.txtLocator.Location = New System.Drawing.Point(12, 32)
        Me.txtLocator.Name = "txtLocator"
        Me.txtLocator.Size = New System.Drawing.Size(232, 21)
        Me.txtLocator.TabIndex = 5
        Me.txtLocator.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(12, 9)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(14, 15)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "#"
        '
        'lblDescriptionDeformed
        '
        Me.lblDescriptionDeformed.AutoSize = True
        Me.lblDescriptionDeformed.Location = New System.Drawing.Point(12, 65)
        Me.lblDescriptionDeformed.Name = "lblDescriptionDeformed"
        Me.lblDescriptionDeformed.Size = New System.Drawing.Size(14, 15)
        Me.lblDescriptionDeformed.TabIndex = 8
        Me.lblDescriptionDeformed.Text = "#"
        '
        'txtLocatorDeformed
        '
        Me.txtLocatorDeformed.Location = New System.Drawing.Point(12, 87)
        Me.txtLocatorDeformed.Name = "txtLocatorDeformed"
        Me.txtLocatorDeformed.Size = New System.Drawing.Size(232, 21)
        Me.txtLocatorDeformed.TabIndex = 7
        Me.txtLocatorDeformed.Visible = False
        '
        'lblNA
        '
        Me.lblNA.AutoSize = True
        Me.lblNA.Location = New System.Drawing.Point(12, 90)
        Me.lblNA.Name = "lblNA"
        Me.lblNA.Size = New System.Drawing.Size(26, 15)
        Me.lblNA.TabIndex = 9
        Me.lblNA.Text = "N/A"
        Me.lblNA.Visible = False
        '
        'frmAreaAndVolume
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(410, 161)
        Me.Controls.Add(Me.lblNA)
        Me.Controls.Add(Me.lblDescriptionDeformed)
        Me.Controls.Add(Me.txtLocatorDeformed)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtLocator)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAreaAndVolume"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtLocator As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblDescriptionDeformed As System.Windows.Forms.Label
    Friend WithEvents txtLocatorDeformed As System.Windows.Forms.TextBox
    Friend WithEvents lblNA As System.Windows.Forms.Label
End Class
