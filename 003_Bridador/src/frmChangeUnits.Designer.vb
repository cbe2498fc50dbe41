<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeUnits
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
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grpUnitSystem = New System.Windows.Forms.GroupBox
        Me.rdoFpsr = New System.Windows.Forms.RadioButton
        Me.rdoMMGS = New System.Windows.Forms.RadioButton
        Me.rdoIPSR = New System.Windows.Forms.RadioButton
        Me.rdoSI = New System.Windows.Forms.RadioButton
        Me.rdoConvertValues = New System.Windows.Forms.RadioButton
        Me.rdoKeepValues = New System.Windows.Forms.RadioButton
        Me.rdoIpsMass = New System.Windows.Forms.RadioButton
        Me.grpUnitSystem.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(293, 289)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(372, 289)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'grpUnitSystem
        '
        Me.grpUnitSystem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpUnitSystem.Controls.Add(Me.rdoIpsMass)
        Me.grpUnitSystem.Controls.Add(Me.rdoFpsr)
        Me.grpUnitSystem.Controls.Add(Me.rdoMMGS)
        Me.grpUnitSystem.Controls.Add(Me.rdoIPSR)
        Me.grpUnitSystem.Controls.Add(Me.rdoSI)
        Me.grpUnitSystem.Location = New System.Drawing.Point(12, 12)
        Me.grpUnitSystem.Name = "grpUnitSystem"
        Me.grpUnitSystem.Size = New System.Drawing.Size(433, 154)
        Me.grpUnitSystem.TabIndex = 5
        Me.grpUnitSystem.TabStop = False
        Me.grpUnitSystem.Text = "New unit system"
        '
        'rdoFpsr
        '
        Me.rdoFpsr.AutoSize = True
        Me.rdoFpsr.Location = New System.Drawing.Point(6, 120)
        Me.rdoFpsr.Name = "rdoFpsr"
        Me.rdoFpsr.Size = New System.Drawing.Size(292, 19)
        Me.rdoFpsr.TabIndex = 3
        Me.rdoFpsr.TabStop = True
        Me.rdoFpsr.Text = "FPS (foot, pound-force, second, degree Rankine)"
        Me.rdoFpsr.UseVisualStyleBackColor = True
        '
        'rdoMMGS
        '
        Me.rdoMMGS.AutoSize = True
        Me.rdoMMGS.Location = New System.Drawing.Point(6, 45)
        Me.rdoMMGS.Name = "rdoMMGS"
        Me.rdoMMGS.Size = New System.Drawing.Size(293, 19)
        Me.rdoMMGS.TabIndex = 2
        Me.rdoMMGS.TabStop = True
        Me.rdoMMGS.Text = "MMGS (millimeter, gram, second, kelvin, ampere)"
        Me.rdoMMGS.UseVisualStyleBackColor = True
        '
        'rdoIPSR
        '
        Me.rdoIPSR.AutoSize = True
        Me.rdoIPSR.Location = New System.Drawing.Point(6, 70)
        Me.rdoIPSR.Name = "rdoIPSR"
        Me.rdoIPSR.Size = New System.Drawing.Size(291, 19)
        Me.rdoIPSR.TabIndex = 1
        Me.rdoIPSR.TabStop = True
        Me.rdoIPSR.Text = "IPS (inch, pound-force, second, degree Rankine)"
        Me.rdoIPSR.UseVisualStyleBackColor = True
        '
        'rdoSI
        '
        Me.rdoSI.AutoSize = True
        Me.rdoSI.Checked = True
        Me.rdoSI.Location = New System.Drawing.Point(6, 20)
        Me.rdoSI.Name = "rdoSI"
        Me.rdoSI.Size = New System.Drawing.Size(265, 19)
        Me.rdoSI.TabIndex = 0
        Me.rdoSI.TabStop = True
        Me.rdoSI.Text = "SI (meter, kilogram, second, kelvin, ampere)"
        Me.rdoSI.UseVisualStyleBackColor = True
        '
        'rdoConvertValues
        '
        Me.rdoConvertValues.AutoSize = True
        Me.rdoConvertValues.Checked = True
        Me.rdoConvertValues.Location = New System.Drawing.Point(18, 172)
        Me.rdoConvertValues.Name = "rdoConvertValues"
        Me.rdoConvertValues.Size = New System.Drawing.Size(116, 19)
        Me.rdoConvertValues.TabIndex = 6
        Me.rdoConvertValues.TabStop = True
        Me.rdoConvertValues.Text = "Convert values #"
        Me.rdoConvertValues.UseVisualStyleBackColor = True
        '
        'rdoKeepValues
        '
        Me.rdoKeepValues.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rdoKeepValues.Location = New System.Drawing.Point(18, 197)
        Me.rdoKeepValues.Name = "rdoKeepValues"
        Me.rdoKeepValues.Size = New System.Drawing.Size(427, 55)
        Me.rdoKeepValues.TabIndex = 7
        Me.rdoKeepValues.Text = "Keep values #"
        Me.rdoKeepValues.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rdoKeepValues.UseVisualStyleBackColor = True
        '
        'rdoIpsMass
        '
        Me.rdoIpsMass.AutoSize = True
        Me.rdoIpsMass.Location = New System.Drawing.Point(6, 95)
        Me.rdoIpsMass.Name = "rdoIpsMass"
        Me.rdoIpsMass.Size = New System.Drawing.Size(266, 19)
        Me.rdoIpsMass.TabIndex = 4
        Me.rdoIpsMass.TabStop = True
        Me.rdoIpsMass.Text = "Inch, pound-mass, second, degree Rankine"
        Me.rdoIpsMass.UseVisualStyleBackColor = True
        '
        'frmChangeUnits
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(457, 326)
        Me.Controls.Add(Me.rdoKeepValues)
        Me.Controls.Add(Me.rdoConvertValues)
        Me.Controls.Add(Me.grpUnitSystem)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChangeUnits"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Change Units"
        Me.grpUnitSystem.ResumeLayout(False)
        Me.grpUnitSystem.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grpUnitSystem As System.Windows.Forms.GroupBox
    Friend WithEvents rdoConvertValues As System.Windows.Forms.RadioButton
    Friend WithEvents rdoKeepValues As System.Windows.Forms.RadioButton
    Friend WithEvents rdoIPSR As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSI As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMMGS As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFpsr As System.Windows.Forms.RadioButton
    Friend WithEvents rdoIpsMass As System.Windows.Forms.RadioButton
End Class
