<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmElementOrientation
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
        Me.lblNS = New System.Windows.Forms.Label()
        Me.cboNS = New System.Windows.Forms.ComboBox()
        Me.grpWay = New System.Windows.Forms.GroupBox()
        Me.optU = New System.Windows.Forms.RadioButton()
        Me.optV = New System.Windows.Forms.RadioButton()
        Me.optUandV = New System.Windows.Forms.RadioButton()
        Me.grpU = New System.Windows.Forms.GroupBox()
        Me.grpV = New System.Windows.Forms.GroupBox()
        Me.lblPositionUnit = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpWay.SuspendLayout()
        Me.grpU.SuspendLayout()
        Me.grpV.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNS
        '
        Me.lblNS.AutoSize = True
        Me.lblNS.Location = New System.Drawing.Point(12, 15)
        Me.lblNS.Name = "lblNS"
        Me.lblNS.Text = "Elements"
        '
        'cboNS
        '
        Me.cboNS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNS.Location = New System.Drawing.Point(110, 12)
        Me.cboNS.Name = "cboNS"
        Me.cboNS.Size = New System.Drawing.Size(438, 23)
        Me.cboNS.TabIndex = 0
        '
        'grpWay
        '
        Me.grpWay.Controls.Add(Me.optU)
        Me.grpWay.Controls.Add(Me.optV)
        Me.grpWay.Controls.Add(Me.optUandV)
        Me.grpWay.Location = New System.Drawing.Point(12, 42)
        Me.grpWay.Name = "grpWay"
        Me.grpWay.Size = New System.Drawing.Size(536, 48)
        Me.grpWay.TabIndex = 1
        Me.grpWay.Text = "Define by"
        '
        'optU
        '
        Me.optU.Checked = True
        Me.optU.AutoSize = True
        Me.optU.Location = New System.Drawing.Point(10, 20)
        Me.optU.Name = "optU"
        Me.optU.TabIndex = 2
        Me.optU.Text = "U axis"
        '
        'optV
        '
        Me.optV.AutoSize = True
        Me.optV.Location = New System.Drawing.Point(140, 20)
        Me.optV.Name = "optV"
        Me.optV.TabIndex = 3
        Me.optV.Text = "V axis and angle"
        '
        'optUandV
        '
        Me.optUandV.AutoSize = True
        Me.optUandV.Location = New System.Drawing.Point(300, 20)
        Me.optUandV.Name = "optUandV"
        Me.optUandV.TabIndex = 4
        Me.optUandV.Text = "U and V axes"
        '
        'grpU
        '
        Me.grpU.Location = New System.Drawing.Point(12, 96)
        Me.grpU.Name = "grpU"
        Me.grpU.Size = New System.Drawing.Size(266, 200)
        Me.grpU.TabIndex = 5
        Me.grpU.Text = "U axis direction"
        '
        'grpV
        '
        Me.grpV.Location = New System.Drawing.Point(282, 96)
        Me.grpV.Name = "grpV"
        Me.grpV.Size = New System.Drawing.Size(266, 250)
        Me.grpV.TabIndex = 6
        Me.grpV.Text = "V axis direction"
        '
        'lblPositionUnit
        '
        Me.lblPositionUnit.AutoSize = True
        Me.lblPositionUnit.Location = New System.Drawing.Point(12, 330)
        Me.lblPositionUnit.Name = "lblPositionUnit"
        Me.lblPositionUnit.Text = "Position unit for x, y, z"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(394, 364)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(475, 364)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmElementOrientation
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(560, 400)
        Me.Controls.Add(Me.lblNS)
        Me.Controls.Add(Me.cboNS)
        Me.Controls.Add(Me.grpWay)
        Me.Controls.Add(Me.grpU)
        Me.Controls.Add(Me.grpV)
        Me.Controls.Add(Me.lblPositionUnit)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmElementOrientation"
        Me.ShowIcon = False
        Me.Text = "Element orientation"
        Me.grpWay.ResumeLayout(False)
        Me.grpWay.PerformLayout()
        Me.grpU.ResumeLayout(False)
        Me.grpU.PerformLayout()
        Me.grpV.ResumeLayout(False)
        Me.grpV.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNS As System.Windows.Forms.Label
    Friend WithEvents cboNS As System.Windows.Forms.ComboBox
    Friend WithEvents grpWay As System.Windows.Forms.GroupBox
    Friend WithEvents optU As System.Windows.Forms.RadioButton
    Friend WithEvents optV As System.Windows.Forms.RadioButton
    Friend WithEvents optUandV As System.Windows.Forms.RadioButton
    Friend WithEvents grpU As System.Windows.Forms.GroupBox
    Friend WithEvents grpV As System.Windows.Forms.GroupBox
    Friend WithEvents lblPositionUnit As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
