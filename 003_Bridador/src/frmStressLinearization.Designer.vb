<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmStressLinearization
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
        Me.lblFirst = New System.Windows.Forms.Label()
        Me.lblX1 = New System.Windows.Forms.Label()
        Me.lblY1 = New System.Windows.Forms.Label()
        Me.lblZ1 = New System.Windows.Forms.Label()
        Me.lblLast = New System.Windows.Forms.Label()
        Me.lblX2 = New System.Windows.Forms.Label()
        Me.lblY2 = New System.Windows.Forms.Label()
        Me.lblZ2 = New System.Windows.Forms.Label()
        Me.chkLocalY = New System.Windows.Forms.CheckBox()
        Me.txtLocalYX = New System.Windows.Forms.TextBox()
        Me.txtLocalYY = New System.Windows.Forms.TextBox()
        Me.txtLocalYZ = New System.Windows.Forms.TextBox()
        Me.chkIgnoreTBending = New System.Windows.Forms.CheckBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.pnlVariables = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFirst
        '
        Me.lblFirst.AutoSize = True
        Me.lblFirst.Location = New System.Drawing.Point(12, 12)
        Me.lblFirst.Name = "lblFirst"
        Me.lblFirst.Text = "First point"
        '
        'lblX1
        '
        Me.lblX1.Visible = False
        Me.lblX1.AutoSize = True
        Me.lblX1.Location = New System.Drawing.Point(12, 32)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.Text = "X"
        '
        'lblY1
        '
        Me.lblY1.Visible = False
        Me.lblY1.AutoSize = True
        Me.lblY1.Location = New System.Drawing.Point(12, 60)
        Me.lblY1.Name = "lblY1"
        Me.lblY1.Text = "Y"
        '
        'lblZ1
        '
        Me.lblZ1.Visible = False
        Me.lblZ1.AutoSize = True
        Me.lblZ1.Location = New System.Drawing.Point(12, 88)
        Me.lblZ1.Name = "lblZ1"
        Me.lblZ1.Text = "Z"
        '
        'lblLast
        '
        Me.lblLast.AutoSize = True
        Me.lblLast.Location = New System.Drawing.Point(300, 12)
        Me.lblLast.Name = "lblLast"
        Me.lblLast.Text = "Last point"
        '
        'lblX2
        '
        Me.lblX2.Visible = False
        Me.lblX2.AutoSize = True
        Me.lblX2.Location = New System.Drawing.Point(300, 32)
        Me.lblX2.Name = "lblX2"
        Me.lblX2.Text = "X"
        '
        'lblY2
        '
        Me.lblY2.Visible = False
        Me.lblY2.AutoSize = True
        Me.lblY2.Location = New System.Drawing.Point(300, 60)
        Me.lblY2.Name = "lblY2"
        Me.lblY2.Text = "Y"
        '
        'lblZ2
        '
        Me.lblZ2.Visible = False
        Me.lblZ2.AutoSize = True
        Me.lblZ2.Location = New System.Drawing.Point(300, 88)
        Me.lblZ2.Name = "lblZ2"
        Me.lblZ2.Text = "Z"
        '
        'chkLocalY
        '
        Me.chkLocalY.AutoSize = True
        Me.chkLocalY.Location = New System.Drawing.Point(12, 124)
        Me.chkLocalY.Name = "chkLocalY"
        Me.chkLocalY.TabIndex = 0
        Me.chkLocalY.Text = "Local y axis direction"
        '
        'txtLocalYX
        '
        Me.txtLocalYX.Location = New System.Drawing.Point(200, 122)
        Me.txtLocalYX.Name = "txtLocalYX"
        Me.txtLocalYX.Size = New System.Drawing.Size(70, 21)
        Me.txtLocalYX.TabIndex = 1
        Me.txtLocalYX.Text = "0"
        '
        'txtLocalYY
        '
        Me.txtLocalYY.Location = New System.Drawing.Point(276, 122)
        Me.txtLocalYY.Name = "txtLocalYY"
        Me.txtLocalYY.Size = New System.Drawing.Size(70, 21)
        Me.txtLocalYY.TabIndex = 2
        Me.txtLocalYY.Text = "1"
        '
        'txtLocalYZ
        '
        Me.txtLocalYZ.Location = New System.Drawing.Point(352, 122)
        Me.txtLocalYZ.Name = "txtLocalYZ"
        Me.txtLocalYZ.Size = New System.Drawing.Size(70, 21)
        Me.txtLocalYZ.TabIndex = 3
        Me.txtLocalYZ.Text = "0"
        '
        'chkIgnoreTBending
        '
        Me.chkIgnoreTBending.AutoSize = True
        Me.chkIgnoreTBending.Location = New System.Drawing.Point(12, 152)
        Me.chkIgnoreTBending.Name = "chkIgnoreTBending"
        Me.chkIgnoreTBending.TabIndex = 4
        Me.chkIgnoreTBending.Text = "Ignore through-thickness bending"
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Location = New System.Drawing.Point(12, 184)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Text = "Stress unit"
        '
        'pnlVariables
        '
        Me.pnlVariables.AutoScroll = True
        Me.pnlVariables.Location = New System.Drawing.Point(12, 212)
        Me.pnlVariables.Name = "pnlVariables"
        Me.pnlVariables.Size = New System.Drawing.Size(576, 300)
        Me.pnlVariables.TabIndex = 5
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(434, 524)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(515, 524)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmStressLinearization
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(600, 560)
        Me.Controls.Add(Me.lblFirst)
        Me.Controls.Add(Me.lblX1)
        Me.Controls.Add(Me.lblY1)
        Me.Controls.Add(Me.lblZ1)
        Me.Controls.Add(Me.lblLast)
        Me.Controls.Add(Me.lblX2)
        Me.Controls.Add(Me.lblY2)
        Me.Controls.Add(Me.lblZ2)
        Me.Controls.Add(Me.chkLocalY)
        Me.Controls.Add(Me.txtLocalYX)
        Me.Controls.Add(Me.txtLocalYY)
        Me.Controls.Add(Me.txtLocalYZ)
        Me.Controls.Add(Me.chkIgnoreTBending)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.pnlVariables)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmStressLinearization"
        Me.ShowIcon = False
        Me.Text = "Stress linearization"
        Me.pnlVariables.ResumeLayout(False)
        Me.pnlVariables.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFirst As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents lblZ1 As System.Windows.Forms.Label
    Friend WithEvents lblLast As System.Windows.Forms.Label
    Friend WithEvents lblX2 As System.Windows.Forms.Label
    Friend WithEvents lblY2 As System.Windows.Forms.Label
    Friend WithEvents lblZ2 As System.Windows.Forms.Label
    Friend WithEvents chkLocalY As System.Windows.Forms.CheckBox
    Friend WithEvents txtLocalYX As System.Windows.Forms.TextBox
    Friend WithEvents txtLocalYY As System.Windows.Forms.TextBox
    Friend WithEvents txtLocalYZ As System.Windows.Forms.TextBox
    Friend WithEvents chkIgnoreTBending As System.Windows.Forms.CheckBox
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents pnlVariables As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
