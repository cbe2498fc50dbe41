<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportv78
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
        Me.rdoIPSR = New System.Windows.Forms.RadioButton
        Me.rdoSI = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.rdoMMGS = New System.Windows.Forms.RadioButton
        Me.rdoFpsr = New System.Windows.Forms.RadioButton
        Me.pnlKelvinCelsius = New System.Windows.Forms.Panel
        Me.optC = New System.Windows.Forms.RadioButton
        Me.optK = New System.Windows.Forms.RadioButton
        Me.pnlRankineFahrenheit = New System.Windows.Forms.Panel
        Me.optF = New System.Windows.Forms.RadioButton
        Me.optR = New System.Windows.Forms.RadioButton
        Me.rdoIpsMass = New System.Windows.Forms.RadioButton
        Me.lblExplain = New System.Windows.Forms.Label
        Me.rdoMmNs = New System.Windows.Forms.RadioButton
        Me.pnlKelvinCelsius.SuspendLayout()
        Me.pnlRankineFahrenheit.SuspendLayout()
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
        Me.cmdOK.Location = New System.Drawing.Point(311, 257)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 5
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
        Me.cmdCancel.Location = New System.Drawing.Point(390, 257)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'rdoIPSR
        '
        Me.rdoIPSR.AutoSize = True
        Me.rdoIPSR.Location = New System.Drawing.Point(12, 129)
        Me.rdoIPSR.Name = "rdoIPSR"
        Me.rdoIPSR.Size = New System.Drawing.Size(197, 19)
        Me.rdoIPSR.TabIndex = 8
        Me.rdoIPSR.TabStop = True
        Me.rdoIPSR.Text = "IPS (inch, pound-force, second)"
        Me.rdoIPSR.UseVisualStyleBackColor = True
        '
        'rdoSI
        '
        Me.rdoSI.AutoSize = True
        Me.rdoSI.Checked = True
        Me.rdoSI.Location = New System.Drawing.Point(12, 54)
        Me.rdoSI.Name = "rdoSI"
        Me.rdoSI.Size = New System.Drawing.Size(228, 19)
        Me.rdoSI.TabIndex = 7
        Me.rdoSI.TabStop = True
        Me.rdoSI.Text = "SI (meter, kilogram, second, ampere)"
        Me.rdoSI.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(451, 42)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "This file does not contain unit information. Choose the unit system that it uses."
        '
        'rdoMMGS
        '
        Me.rdoMMGS.AutoSize = True
        Me.rdoMMGS.Location = New System.Drawing.Point(12, 104)
        Me.rdoMMGS.Name = "rdoMMGS"
        Me.rdoMMGS.Size = New System.Drawing.Size(265, 19)
        Me.rdoMMGS.TabIndex = 10
        Me.rdoMMGS.TabStop = True
        Me.rdoMMGS.Text = "mm-g-s (millimeter, gram, second, ampere)"
        Me.rdoMMGS.UseVisualStyleBackColor = True
        '
        'rdoFpsr
        '
        Me.rdoFpsr.AutoSize = True
        Me.rdoFpsr.Location = New System.Drawing.Point(12, 179)
        Me.rdoFpsr.Name = "rdoFpsr"
        Me.rdoFpsr.Size = New System.Drawing.Size(198, 19)
        Me.rdoFpsr.TabIndex = 11
        Me.rdoFpsr.TabStop = True
        Me.rdoFpsr.Text = "FPS (foot, pound-force, second)"
        Me.rdoFpsr.UseVisualStyleBackColor = True
        '
        'pnlKelvinCelsius
        '
        Me.pnlKelvinCelsius.Controls.Add(Me.optC)
        Me.pnlKelvinCelsius.Controls.Add(Me.optK)
        Me.pnlKelvinCelsius.Location = New System.Drawing.Point(336, 79)
        Me.pnlKelvinCelsius.Name = "pnlKelvinCelsius"
        Me.pnlKelvinCelsius.Size = New System.Drawing.Size(128, 34)
        Me.pnlKelvinCelsius.TabIndex = 12
        '
        'optC
        '
        Me.optC.AutoSize = True
        Me.optC.Location = New System.Drawing.Point(55, 0)
        Me.optC.Name = "optC"
        Me.optC.Size = New System.Drawing.Size(39, 19)
        Me.optC.TabIndex = 1
        Me.optC.Text = "°C"
        Me.optC.UseVisualStyleBackColor = True
        '
        'optK
        '
        Me.optK.AutoSize = True
        Me.optK.Checked = True
        Me.optK.Location = New System.Drawing.Point(0, 0)
        Me.optK.Name = "optK"
        Me.optK.Size = New System.Drawing.Size(33, 19)
        Me.optK.TabIndex = 0
        Me.optK.TabStop = True
        Me.optK.Text = "K"
        Me.optK.UseVisualStyleBackColor = True
        '
        'pnlRankineFahrenheit
        '
        Me.pnlRankineFahrenheit.Controls.Add(Me.optF)
        Me.pnlRankineFahrenheit.Controls.Add(Me.optR)
        Me.pnlRankineFahrenheit.Location = New System.Drawing.Point(336, 154)
        Me.pnlRankineFahrenheit.Name = "pnlRankineFahrenheit"
        Me.pnlRankineFahrenheit.Size = New System.Drawing.Size(127, 33)
        Me.pnlRankineFahrenheit.TabIndex = 13
        '
        'optF
        '
        Me.optF.AutoSize = True
        Me.optF.Location = New System.Drawing.Point(54, 0)
        Me.optF.Name = "optF"
        Me.optF.Size = New System.Drawing.Size(37, 19)
        Me.optF.TabIndex = 3
        Me.optF.Text = "°F"
        Me.optF.UseVisualStyleBackColor = True
        '
        'optR
        '
        Me.optR.AutoSize = True
        Me.optR.Checked = True
        Me.optR.Location = New System.Drawing.Point(0, 0)
        Me.optR.Name = "optR"
        Me.optR.Size = New System.Drawing.Size(39, 19)
        Me.optR.TabIndex = 2
        Me.optR.TabStop = True
        Me.optR.Text = "°R"
        Me.optR.UseVisualStyleBackColor = True
        '
        'rdoIpsMass
        '
        Me.rdoIpsMass.AutoSize = True
        Me.rdoIpsMass.Location = New System.Drawing.Point(12, 154)
        Me.rdoIpsMass.Name = "rdoIpsMass"
        Me.rdoIpsMass.Size = New System.Drawing.Size(218, 19)
        Me.rdoIpsMass.TabIndex = 14
        Me.rdoIpsMass.TabStop = True
        Me.rdoIpsMass.Text = "in-lb-s (inch, pound-mass, second)"
        Me.rdoIpsMass.UseVisualStyleBackColor = True
        '
        'lblExplain
        '
        Me.lblExplain.Location = New System.Drawing.Point(9, 214)
        Me.lblExplain.Name = "lblExplain"
        Me.lblExplain.Size = New System.Drawing.Size(296, 77)
        Me.lblExplain.TabIndex = 15
        Me.lblExplain.Text = "Some unit systems are disabled because they do not contain units for all the quan" & _
            "tities that are present in this model. These are typically electric or magnetic " & _
            "quantities."
        '
        'rdoMmNs
        '
        Me.rdoMmNs.AutoSize = True
        Me.rdoMmNs.Location = New System.Drawing.Point(12, 79)
        Me.rdoMmNs.Name = "rdoMmNs"
        Me.rdoMmNs.Size = New System.Drawing.Size(229, 19)
        Me.rdoMmNs.TabIndex = 16
        Me.rdoMmNs.TabStop = True
        Me.rdoMmNs.Text = "mm-N-s (millimeter, newton, second)"
        Me.rdoMmNs.UseVisualStyleBackColor = True
        '
        'frmImportv78
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(475, 294)
        Me.Controls.Add(Me.rdoMmNs)
        Me.Controls.Add(Me.lblExplain)
        Me.Controls.Add(Me.rdoIpsMass)
        Me.Controls.Add(Me.pnlRankineFahrenheit)
        Me.Controls.Add(Me.pnlKelvinCelsius)
        Me.Controls.Add(Me.rdoFpsr)
        Me.Controls.Add(Me.rdoMMGS)
        Me.Controls.Add(Me.rdoIPSR)
        Me.Controls.Add(Me.rdoSI)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportv78"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Open LISA Liml File"
        Me.pnlKelvinCelsius.ResumeLayout(False)
        Me.pnlKelvinCelsius.PerformLayout()
        Me.pnlRankineFahrenheit.ResumeLayout(False)
        Me.pnlRankineFahrenheit.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rdoIPSR As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSI As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoMMGS As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFpsr As System.Windows.Forms.RadioButton
    Friend WithEvents pnlKelvinCelsius As System.Windows.Forms.Panel
    Friend WithEvents optC As System.Windows.Forms.RadioButton
    Friend WithEvents optK As System.Windows.Forms.RadioButton
    Friend WithEvents pnlRankineFahrenheit As System.Windows.Forms.Panel
    Friend WithEvents optF As System.Windows.Forms.RadioButton
    Friend WithEvents optR As System.Windows.Forms.RadioButton
    Friend WithEvents rdoIpsMass As System.Windows.Forms.RadioButton
    Friend WithEvents lblExplain As System.Windows.Forms.Label
    Friend WithEvents rdoMmNs As System.Windows.Forms.RadioButton
End Class
