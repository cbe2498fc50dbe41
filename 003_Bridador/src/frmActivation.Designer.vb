<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmActivation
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
        Me.cmdActivate = New System.Windows.Forms.Button()
        Me.cmdDeactivate = New System.Windows.Forms.Button()
        Me.lblActivate = New System.Windows.Forms.Label()
        Me.lblDeactivate = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.txtUnlocked = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'cmdActivate
        '
        Me.cmdActivate.Location = New System.Drawing.Point(12, 132)
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.Size = New System.Drawing.Size(126, 25)
        Me.cmdActivate.TabIndex = 0
        Me.cmdActivate.Text = "Activate"
        Me.cmdActivate.UseVisualStyleBackColor = True
        '
        'cmdDeactivate
        '
        Me.cmdDeactivate.Location = New System.Drawing.Point(12, 196)
        Me.cmdDeactivate.Name = "cmdDeactivate"
        Me.cmdDeactivate.Size = New System.Drawing.Size(126, 25)
        Me.cmdDeactivate.TabIndex = 1
        Me.cmdDeactivate.Text = "Deactivate"
        Me.cmdDeactivate.UseVisualStyleBackColor = True
        '
        'lblActivate
        '
        Me.lblActivate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblActivate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActivate.Location = New System.Drawing.Point(147, 124)
        Me.lblActivate.Name = "lblActivate"
        Me.lblActivate.Size = New System.Drawing.Size(383, 41)
        Me.lblActivate.TabIndex = 2
        Me.lblActivate.Text = "If you have a product key then activate it to use it on this computer."
        Me.lblActivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeactivate
        '
        Me.lblDeactivate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeactivate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeactivate.Location = New System.Drawing.Point(144, 180)
        Me.lblDeactivate.Name = "lblDeactivate"
        Me.lblDeactivate.Size = New System.Drawing.Size(386, 56)
        Me.lblDeactivate.TabIndex = 3
        Me.lblDeactivate.Text = "If you transfer Bridador to another computer, deactivate it here before activating " & _
            "it on the other computer."
        Me.lblDeactivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(455, 247)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 25)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'txtUnlocked
        '
        Me.txtUnlocked.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUnlocked.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUnlocked.Location = New System.Drawing.Point(12, 12)
        Me.txtUnlocked.Multiline = True
        Me.txtUnlocked.Name = "txtUnlocked"
        Me.txtUnlocked.ReadOnly = True
        Me.txtUnlocked.Size = New System.Drawing.Size(518, 103)
        Me.txtUnlocked.TabIndex = 13
        Me.txtUnlocked.TabStop = False
        Me.txtUnlocked.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmActivation
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(542, 284)
        Me.Controls.Add(Me.txtUnlocked)
        Me.Controls.Add(Me.lblDeactivate)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblActivate)
        Me.Controls.Add(Me.cmdDeactivate)
        Me.Controls.Add(Me.cmdActivate)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmActivation"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Product Activation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdActivate As System.Windows.Forms.Button
    Friend WithEvents cmdDeactivate As System.Windows.Forms.Button
    Friend WithEvents lblActivate As System.Windows.Forms.Label
    Friend WithEvents lblDeactivate As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtUnlocked As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
