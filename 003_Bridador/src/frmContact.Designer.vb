<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmContact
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
        Me.lblMaster = New System.Windows.Forms.Label()
        Me.cboNsMaster = New System.Windows.Forms.ComboBox()
        Me.lblSlave = New System.Windows.Forms.Label()
        Me.cboNsSlave = New System.Windows.Forms.ComboBox()
        Me.grpType = New System.Windows.Forms.GroupBox()
        Me.OptBonded = New System.Windows.Forms.RadioButton()
        Me.OptTied = New System.Windows.Forms.RadioButton()
        Me.OptElastic = New System.Windows.Forms.RadioButton()
        Me.OptUnilateral = New System.Windows.Forms.RadioButton()
        Me.ChkSelfContact = New System.Windows.Forms.CheckBox()
        Me.grpTolerance = New System.Windows.Forms.GroupBox()
        Me.OptAutomaticTolerance = New System.Windows.Forms.RadioButton()
        Me.OptInfiniteTolerance = New System.Windows.Forms.RadioButton()
        Me.OptUserTolerance = New System.Windows.Forms.RadioButton()
        Me.grpStiffness = New System.Windows.Forms.GroupBox()
        Me.OptAutomaticStiffness = New System.Windows.Forms.RadioButton()
        Me.OptUserStiffness = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpType.SuspendLayout()
        Me.grpTolerance.SuspendLayout()
        Me.grpStiffness.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMaster
        '
        Me.lblMaster.AutoSize = True
        Me.lblMaster.Location = New System.Drawing.Point(12, 15)
        Me.lblMaster.Name = "lblMaster"
        Me.lblMaster.Text = "Master"
        '
        'cboNsMaster
        '
        Me.cboNsMaster.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsMaster.Location = New System.Drawing.Point(110, 12)
        Me.cboNsMaster.Name = "cboNsMaster"
        Me.cboNsMaster.Size = New System.Drawing.Size(438, 23)
        Me.cboNsMaster.TabIndex = 0
        '
        'lblSlave
        '
        Me.lblSlave.AutoSize = True
        Me.lblSlave.Location = New System.Drawing.Point(12, 44)
        Me.lblSlave.Name = "lblSlave"
        Me.lblSlave.Text = "Slave"
        '
        'cboNsSlave
        '
        Me.cboNsSlave.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsSlave.Location = New System.Drawing.Point(110, 41)
        Me.cboNsSlave.Name = "cboNsSlave"
        Me.cboNsSlave.Size = New System.Drawing.Size(438, 23)
        Me.cboNsSlave.TabIndex = 1
        '
        'grpType
        '
        Me.grpType.Controls.Add(Me.OptBonded)
        Me.grpType.Controls.Add(Me.OptTied)
        Me.grpType.Controls.Add(Me.OptElastic)
        Me.grpType.Controls.Add(Me.OptUnilateral)
        Me.grpType.Location = New System.Drawing.Point(12, 72)
        Me.grpType.Name = "grpType"
        Me.grpType.Size = New System.Drawing.Size(536, 72)
        Me.grpType.TabIndex = 2
        Me.grpType.Text = "Contact type"
        '
        'OptBonded
        '
        Me.OptBonded.Checked = True
        Me.OptBonded.AutoSize = True
        Me.OptBonded.Location = New System.Drawing.Point(10, 20)
        Me.OptBonded.Name = "OptBonded"
        Me.OptBonded.TabIndex = 3
        Me.OptBonded.Text = "Bonded"
        '
        'OptTied
        '
        Me.OptTied.AutoSize = True
        Me.OptTied.Location = New System.Drawing.Point(140, 20)
        Me.OptTied.Name = "OptTied"
        Me.OptTied.TabIndex = 4
        Me.OptTied.Text = "Bonded (tie)"
        '
        'OptElastic
        '
        Me.OptElastic.AutoSize = True
        Me.OptElastic.Location = New System.Drawing.Point(10, 44)
        Me.OptElastic.Name = "OptElastic"
        Me.OptElastic.TabIndex = 5
        Me.OptElastic.Text = "Bonded elastic"
        '
        'OptUnilateral
        '
        Me.OptUnilateral.AutoSize = True
        Me.OptUnilateral.Location = New System.Drawing.Point(140, 44)
        Me.OptUnilateral.Name = "OptUnilateral"
        Me.OptUnilateral.TabIndex = 6
        Me.OptUnilateral.Text = "Unilateral elastic (separating)"
        '
        'ChkSelfContact
        '
        Me.ChkSelfContact.AutoSize = True
        Me.ChkSelfContact.Location = New System.Drawing.Point(12, 150)
        Me.ChkSelfContact.Name = "ChkSelfContact"
        Me.ChkSelfContact.TabIndex = 7
        Me.ChkSelfContact.Text = "Self contact (master and slave may be the same)"
        '
        'grpTolerance
        '
        Me.grpTolerance.Controls.Add(Me.OptAutomaticTolerance)
        Me.grpTolerance.Controls.Add(Me.OptInfiniteTolerance)
        Me.grpTolerance.Controls.Add(Me.OptUserTolerance)
        Me.grpTolerance.Location = New System.Drawing.Point(12, 174)
        Me.grpTolerance.Name = "grpTolerance"
        Me.grpTolerance.Size = New System.Drawing.Size(536, 80)
        Me.grpTolerance.TabIndex = 8
        Me.grpTolerance.Text = "Position tolerance"
        '
        'OptAutomaticTolerance
        '
        Me.OptAutomaticTolerance.Checked = True
        Me.OptAutomaticTolerance.AutoSize = True
        Me.OptAutomaticTolerance.Location = New System.Drawing.Point(10, 20)
        Me.OptAutomaticTolerance.Name = "OptAutomaticTolerance"
        Me.OptAutomaticTolerance.TabIndex = 9
        Me.OptAutomaticTolerance.Text = "Automatic"
        '
        'OptInfiniteTolerance
        '
        Me.OptInfiniteTolerance.AutoSize = True
        Me.OptInfiniteTolerance.Location = New System.Drawing.Point(140, 20)
        Me.OptInfiniteTolerance.Name = "OptInfiniteTolerance"
        Me.OptInfiniteTolerance.TabIndex = 10
        Me.OptInfiniteTolerance.Text = "Infinite"
        '
        'OptUserTolerance
        '
        Me.OptUserTolerance.AutoSize = True
        Me.OptUserTolerance.Location = New System.Drawing.Point(270, 20)
        Me.OptUserTolerance.Name = "OptUserTolerance"
        Me.OptUserTolerance.TabIndex = 11
        Me.OptUserTolerance.Text = "User defined"
        '
        'grpStiffness
        '
        Me.grpStiffness.Controls.Add(Me.OptAutomaticStiffness)
        Me.grpStiffness.Controls.Add(Me.OptUserStiffness)
        Me.grpStiffness.Location = New System.Drawing.Point(12, 260)
        Me.grpStiffness.Name = "grpStiffness"
        Me.grpStiffness.Size = New System.Drawing.Size(536, 120)
        Me.grpStiffness.TabIndex = 12
        Me.grpStiffness.Text = "Stiffness"
        '
        'OptAutomaticStiffness
        '
        Me.OptAutomaticStiffness.Checked = True
        Me.OptAutomaticStiffness.AutoSize = True
        Me.OptAutomaticStiffness.Location = New System.Drawing.Point(10, 20)
        Me.OptAutomaticStiffness.Name = "OptAutomaticStiffness"
        Me.OptAutomaticStiffness.TabIndex = 13
        Me.OptAutomaticStiffness.Text = "Automatic"
        '
        'OptUserStiffness
        '
        Me.OptUserStiffness.AutoSize = True
        Me.OptUserStiffness.Location = New System.Drawing.Point(270, 20)
        Me.OptUserStiffness.Name = "OptUserStiffness"
        Me.OptUserStiffness.TabIndex = 14
        Me.OptUserStiffness.Text = "User defined"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(394, 464)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(475, 464)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmContact
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(560, 500)
        Me.Controls.Add(Me.lblMaster)
        Me.Controls.Add(Me.cboNsMaster)
        Me.Controls.Add(Me.lblSlave)
        Me.Controls.Add(Me.cboNsSlave)
        Me.Controls.Add(Me.grpType)
        Me.Controls.Add(Me.ChkSelfContact)
        Me.Controls.Add(Me.grpTolerance)
        Me.Controls.Add(Me.grpStiffness)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmContact"
        Me.ShowIcon = False
        Me.Text = "Contact"
        Me.grpType.ResumeLayout(False)
        Me.grpType.PerformLayout()
        Me.grpTolerance.ResumeLayout(False)
        Me.grpTolerance.PerformLayout()
        Me.grpStiffness.ResumeLayout(False)
        Me.grpStiffness.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMaster As System.Windows.Forms.Label
    Friend WithEvents cboNsMaster As System.Windows.Forms.ComboBox
    Friend WithEvents lblSlave As System.Windows.Forms.Label
    Friend WithEvents cboNsSlave As System.Windows.Forms.ComboBox
    Friend WithEvents grpType As System.Windows.Forms.GroupBox
    Friend WithEvents OptBonded As System.Windows.Forms.RadioButton
    Friend WithEvents OptTied As System.Windows.Forms.RadioButton
    Friend WithEvents OptElastic As System.Windows.Forms.RadioButton
    Friend WithEvents OptUnilateral As System.Windows.Forms.RadioButton
    Friend WithEvents ChkSelfContact As System.Windows.Forms.CheckBox
    Friend WithEvents grpTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents OptAutomaticTolerance As System.Windows.Forms.RadioButton
    Friend WithEvents OptInfiniteTolerance As System.Windows.Forms.RadioButton
    Friend WithEvents OptUserTolerance As System.Windows.Forms.RadioButton
    Friend WithEvents grpStiffness As System.Windows.Forms.GroupBox
    Friend WithEvents OptAutomaticStiffness As System.Windows.Forms.RadioButton
    Friend WithEvents OptUserStiffness As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
