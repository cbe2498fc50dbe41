<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReactionForces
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
        Me.txtForces = New System.Windows.Forms.TextBox()
        Me.rdo1 = New System.Windows.Forms.RadioButton()
        Me.rdo2 = New System.Windows.Forms.RadioButton()
        Me.rdo3 = New System.Windows.Forms.RadioButton()
        Me.rdo4 = New System.Windows.Forms.RadioButton()
        Me.rdo5 = New System.Windows.Forms.RadioButton()
        Me.rdo6 = New System.Windows.Forms.RadioButton()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.grpTextBoxSize = New System.Windows.Forms.GroupBox()
        Me.SuspendLayout()
        '
        'txtForces
        '
        Me.txtForces.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtForces.Location = New System.Drawing.Point(193, 12)
        Me.txtForces.Multiline = True
        Me.txtForces.Name = "txtForces"
        Me.txtForces.ReadOnly = True
        Me.txtForces.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtForces.Size = New System.Drawing.Size(288, 215)
        Me.txtForces.TabIndex = 0
        '
        'rdo1
        '
        Me.rdo1.AutoSize = True
        Me.rdo1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo1.Location = New System.Drawing.Point(15, 13)
        Me.rdo1.Name = "rdo1"
        Me.rdo1.Size = New System.Drawing.Size(62, 19)
        Me.rdo1.TabIndex = 1
        Me.rdo1.Text = "X force"
        Me.rdo1.UseVisualStyleBackColor = True
        '
        'rdo2
        '
        Me.rdo2.AutoSize = True
        Me.rdo2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo2.Location = New System.Drawing.Point(15, 39)
        Me.rdo2.Name = "rdo2"
        Me.rdo2.Size = New System.Drawing.Size(62, 19)
        Me.rdo2.TabIndex = 2
        Me.rdo2.Text = "Y force"
        Me.rdo2.UseVisualStyleBackColor = True
        '
        'rdo3
        '
        Me.rdo3.AutoSize = True
        Me.rdo3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo3.Location = New System.Drawing.Point(15, 66)
        Me.rdo3.Name = "rdo3"
        Me.rdo3.Size = New System.Drawing.Size(62, 19)
        Me.rdo3.TabIndex = 3
        Me.rdo3.Text = "Z force"
        Me.rdo3.UseVisualStyleBackColor = True
        '
        'rdo4
        '
        Me.rdo4.AutoSize = True
        Me.rdo4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo4.Location = New System.Drawing.Point(15, 92)
        Me.rdo4.Name = "rdo4"
        Me.rdo4.Size = New System.Drawing.Size(113, 19)
        Me.rdo4.TabIndex = 4
        Me.rdo4.Text = "Moment about X"
        Me.rdo4.UseVisualStyleBackColor = True
        '
        'rdo5
        '
        Me.rdo5.AutoSize = True
        Me.rdo5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo5.Location = New System.Drawing.Point(15, 119)
        Me.rdo5.Name = "rdo5"
        Me.rdo5.Size = New System.Drawing.Size(113, 19)
        Me.rdo5.TabIndex = 5
        Me.rdo5.Text = "Moment about Y"
        Me.rdo5.UseVisualStyleBackColor = True
        '
        'rdo6
        '
        Me.rdo6.AutoSize = True
        Me.rdo6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdo6.Location = New System.Drawing.Point(15, 146)
        Me.rdo6.Name = "rdo6"
        Me.rdo6.Size = New System.Drawing.Size(113, 19)
        Me.rdo6.TabIndex = 6
        Me.rdo6.Text = "Moment about Z"
        Me.rdo6.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.BtnOK.Location = New System.Drawing.Point(396, 260)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(85, 29)
        Me.BtnOK.TabIndex = 7
        Me.BtnOK.Text = "Close"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Location = New System.Drawing.Point(190, 230)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(14, 15)
        Me.lblTotal.TabIndex = 8
        Me.lblTotal.Text = "#"
        '
        'grpTextBoxSize
        '
        Me.grpTextBoxSize.Location = New System.Drawing.Point(178, 12)
        Me.grpTextBoxSize.Name = "grpTextBoxSize"
        Me.grpTextBoxSize.Size = New System.Drawing.Size(37, 215)
        Me.grpTextBoxSize.TabIndex = 9
        Me.grpTextBoxSize.TabStop = False
        Me.grpTextBoxSize.Text = "GroupBox1"
        Me.grpTextBoxSize.Visible = False
        '
        'frmReactionForces
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.BtnOK
        Me.ClientSize = New System.Drawing.Size(499, 301)
        Me.Controls.Add(Me.grpTextBoxSize)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.rdo6)
        Me.Controls.Add(Me.rdo5)
        Me.Controls.Add(Me.rdo4)
        Me.Controls.Add(Me.rdo3)
        Me.Controls.Add(Me.rdo2)
        Me.Controls.Add(Me.rdo1)
        Me.Controls.Add(Me.txtForces)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReactionForces"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Reaction Forces"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtForces As System.Windows.Forms.TextBox
    Friend WithEvents rdo1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo4 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo5 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo6 As System.Windows.Forms.RadioButton
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents grpTextBoxSize As System.Windows.Forms.GroupBox
End Class
