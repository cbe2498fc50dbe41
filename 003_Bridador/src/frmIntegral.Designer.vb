<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmIntegral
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
        Me.cmdEvaluate = New System.Windows.Forms.Button()
        Me.cboFieldVariable = New System.Windows.Forms.ComboBox()
        Me.txtLocatorSolution = New System.Windows.Forms.TextBox()
        Me.chkComponentsAll = New System.Windows.Forms.CheckBox()
        Me.lstComponentsAndSelections = New System.Windows.Forms.ListView()
        Me.lblDomain = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblDivideByV = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.pnlMean = New System.Windows.Forms.Panel()
        Me.pnlVolumeIntegral = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlSum = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pnlSurfaceIntegral = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PnlSurfaceIntegralVector = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.PnlSurfaceMean = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.pnlMean.SuspendLayout()
        Me.pnlVolumeIntegral.SuspendLayout()
        Me.pnlSum.SuspendLayout()
        Me.pnlSurfaceIntegral.SuspendLayout()
        Me.PnlSurfaceIntegralVector.SuspendLayout()
        Me.PnlSurfaceMean.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(410, 257)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdEvaluate
        '
        Me.cmdEvaluate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEvaluate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEvaluate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEvaluate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEvaluate.Location = New System.Drawing.Point(252, 257)
        Me.cmdEvaluate.Name = "cmdEvaluate"
        Me.cmdEvaluate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEvaluate.Size = New System.Drawing.Size(73, 25)
        Me.cmdEvaluate.TabIndex = 5
        Me.cmdEvaluate.Text = "Evaluate"
        Me.cmdEvaluate.UseVisualStyleBackColor = False
        '
        'cboFieldVariable
        '
        Me.cboFieldVariable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFieldVariable.FormattingEnabled = True
        Me.cboFieldVariable.Location = New System.Drawing.Point(65, 27)
        Me.cboFieldVariable.Name = "cboFieldVariable"
        Me.cboFieldVariable.Size = New System.Drawing.Size(237, 23)
        Me.cboFieldVariable.TabIndex = 1
        '
        'txtLocatorSolution
        '
        Me.txtLocatorSolution.Location = New System.Drawing.Point(15, 259)
        Me.txtLocatorSolution.Name = "txtLocatorSolution"
        Me.txtLocatorSolution.ReadOnly = True
        Me.txtLocatorSolution.Size = New System.Drawing.Size(232, 21)
        Me.txtLocatorSolution.TabIndex = 4
        Me.txtLocatorSolution.Visible = False
        '
        'chkComponentsAll
        '
        Me.chkComponentsAll.AutoSize = True
        Me.chkComponentsAll.Location = New System.Drawing.Point(65, 75)
        Me.chkComponentsAll.Name = "chkComponentsAll"
        Me.chkComponentsAll.Size = New System.Drawing.Size(39, 19)
        Me.chkComponentsAll.TabIndex = 2
        Me.chkComponentsAll.Text = "All"
        Me.chkComponentsAll.UseVisualStyleBackColor = True
        '
        'lstComponentsAndSelections
        '
        Me.lstComponentsAndSelections.CheckBoxes = True
        Me.lstComponentsAndSelections.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstComponentsAndSelections.HideSelection = False
        Me.lstComponentsAndSelections.Location = New System.Drawing.Point(15, 94)
        Me.lstComponentsAndSelections.Name = "lstComponentsAndSelections"
        Me.lstComponentsAndSelections.Size = New System.Drawing.Size(468, 147)
        Me.lstComponentsAndSelections.TabIndex = 3
        Me.lstComponentsAndSelections.UseCompatibleStateImageBehavior = False
        Me.lstComponentsAndSelections.View = System.Windows.Forms.View.List
        '
        'lblDomain
        '
        Me.lblDomain.AutoSize = True
        Me.lblDomain.Location = New System.Drawing.Point(12, 76)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(16, 15)
        Me.lblDomain.TabIndex = 101
        Me.lblDomain.Text = "D"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(34, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 15)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "F(X,Y,Z) dV"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 36)
        Me.Label4.TabIndex = 103
        Me.Label4.Text = "∫"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 15)
        Me.Label5.TabIndex = 104
        Me.Label5.Text = "D"
        '
        'lblDivideByV
        '
        Me.lblDivideByV.AutoSize = True
        Me.lblDivideByV.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDivideByV.Location = New System.Drawing.Point(34, 30)
        Me.lblDivideByV.Name = "lblDivideByV"
        Me.lblDivideByV.Size = New System.Drawing.Size(43, 30)
        Me.lblDivideByV.TabIndex = 105
        Me.lblDivideByV.Text = "———" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V"
        Me.lblDivideByV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 15)
        Me.Label7.TabIndex = 107
        Me.Label7.Text = "F(X,Y,Z)"
        '
        'pnlMean
        '
        Me.pnlMean.Controls.Add(Me.Label5)
        Me.pnlMean.Controls.Add(Me.Label4)
        Me.pnlMean.Controls.Add(Me.Label3)
        Me.pnlMean.Controls.Add(Me.lblDivideByV)
        Me.pnlMean.Location = New System.Drawing.Point(363, 12)
        Me.pnlMean.Name = "pnlMean"
        Me.pnlMean.Size = New System.Drawing.Size(120, 70)
        Me.pnlMean.TabIndex = 108
        Me.pnlMean.Visible = False
        '
        'pnlVolumeIntegral
        '
        Me.pnlVolumeIntegral.Controls.Add(Me.Label8)
        Me.pnlVolumeIntegral.Controls.Add(Me.Label1)
        Me.pnlVolumeIntegral.Controls.Add(Me.Label2)
        Me.pnlVolumeIntegral.Location = New System.Drawing.Point(363, 12)
        Me.pnlVolumeIntegral.Name = "pnlVolumeIntegral"
        Me.pnlVolumeIntegral.Size = New System.Drawing.Size(120, 70)
        Me.pnlVolumeIntegral.TabIndex = 109
        Me.pnlVolumeIntegral.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 41)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(16, 15)
        Me.Label8.TabIndex = 104
        Me.Label8.Text = "D"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 36)
        Me.Label1.TabIndex = 103
        Me.Label1.Text = "∫"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(34, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 15)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "F(X,Y,Z) dV"
        '
        'pnlSum
        '
        Me.pnlSum.Controls.Add(Me.Label10)
        Me.pnlSum.Controls.Add(Me.Label9)
        Me.pnlSum.Location = New System.Drawing.Point(363, 12)
        Me.pnlSum.Name = "pnlSum"
        Me.pnlSum.Size = New System.Drawing.Size(120, 70)
        Me.pnlSum.TabIndex = 110
        Me.pnlSum.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(42, 18)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(47, 15)
        Me.Label10.TabIndex = 102
        Me.Label10.Text = "F(X,Y,Z)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(9, 5)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 36)
        Me.Label9.TabIndex = 103
        Me.Label9.Text = "∑"
        '
        'pnlSurfaceIntegral
        '
        Me.pnlSurfaceIntegral.Controls.Add(Me.Label6)
        Me.pnlSurfaceIntegral.Controls.Add(Me.Label11)
        Me.pnlSurfaceIntegral.Controls.Add(Me.Label12)
        Me.pnlSurfaceIntegral.Location = New System.Drawing.Point(363, 12)
        Me.pnlSurfaceIntegral.Name = "pnlSurfaceIntegral"
        Me.pnlSurfaceIntegral.Size = New System.Drawing.Size(120, 70)
        Me.pnlSurfaceIntegral.TabIndex = 111
        Me.pnlSurfaceIntegral.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 15)
        Me.Label6.TabIndex = 104
        Me.Label6.Text = "D"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(9, 5)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(22, 36)
        Me.Label11.TabIndex = 103
        Me.Label11.Text = "∫"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(34, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 15)
        Me.Label12.TabIndex = 102
        Me.Label12.Text = "F(X,Y,Z) dS"
        '
        'PnlSurfaceIntegralVector
        '
        Me.PnlSurfaceIntegralVector.Controls.Add(Me.Label13)
        Me.PnlSurfaceIntegralVector.Controls.Add(Me.Label14)
        Me.PnlSurfaceIntegralVector.Controls.Add(Me.Label15)
        Me.PnlSurfaceIntegralVector.Location = New System.Drawing.Point(363, 12)
        Me.PnlSurfaceIntegralVector.Name = "PnlSurfaceIntegralVector"
        Me.PnlSurfaceIntegralVector.Size = New System.Drawing.Size(120, 70)
        Me.PnlSurfaceIntegralVector.TabIndex = 112
        Me.PnlSurfaceIntegralVector.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 41)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(16, 15)
        Me.Label13.TabIndex = 104
        Me.Label13.Text = "D"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(9, 5)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(22, 36)
        Me.Label14.TabIndex = 103
        Me.Label14.Text = "∫"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(34, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(82, 15)
        Me.Label15.TabIndex = 102
        Me.Label15.Text = "F(X,Y,Z) · n̂ dS"
        '
        'CmdOK
        '
        Me.CmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOK.Location = New System.Drawing.Point(331, 257)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOK.Size = New System.Drawing.Size(73, 25)
        Me.CmdOK.TabIndex = 10
        Me.CmdOK.Text = "OK"
        Me.CmdOK.UseVisualStyleBackColor = False
        '
        'PnlSurfaceMean
        '
        Me.PnlSurfaceMean.Controls.Add(Me.Label16)
        Me.PnlSurfaceMean.Controls.Add(Me.Label17)
        Me.PnlSurfaceMean.Controls.Add(Me.Label18)
        Me.PnlSurfaceMean.Controls.Add(Me.Label19)
        Me.PnlSurfaceMean.Location = New System.Drawing.Point(363, 12)
        Me.PnlSurfaceMean.Name = "PnlSurfaceMean"
        Me.PnlSurfaceMean.Size = New System.Drawing.Size(120, 70)
        Me.PnlSurfaceMean.TabIndex = 113
        Me.PnlSurfaceMean.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 41)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(16, 15)
        Me.Label16.TabIndex = 104
        Me.Label16.Text = "D"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(9, 5)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(22, 36)
        Me.Label17.TabIndex = 103
        Me.Label17.Text = "∫"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(34, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(65, 15)
        Me.Label18.TabIndex = 102
        Me.Label18.Text = "F(X,Y,Z) dS"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(34, 30)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(43, 30)
        Me.Label19.TabIndex = 105
        Me.Label19.Text = "———" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "A"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmIntegral
        '
        Me.AcceptButton = Me.CmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(497, 300)
        Me.Controls.Add(Me.PnlSurfaceMean)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.chkComponentsAll)
        Me.Controls.Add(Me.lstComponentsAndSelections)
        Me.Controls.Add(Me.txtLocatorSolution)
        Me.Controls.Add(Me.cboFieldVariable)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdEvaluate)
        Me.Controls.Add(Me.PnlSurfaceIntegralVector)
        Me.Controls.Add(Me.pnlSurfaceIntegral)
        Me.Controls.Add(Me.pnlVolumeIntegral)
        Me.Controls.Add(Me.pnlSum)
        Me.Controls.Add(Me.pnlMean)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIntegral"
        Me.ShowInTaskbar = False
        Me.Text = "#"
        Me.pnlMean.ResumeLayout(False)
        Me.pnlMean.PerformLayout()
        Me.pnlVolumeIntegral.ResumeLayout(False)
        Me.pnlVolumeIntegral.PerformLayout()
        Me.pnlSum.ResumeLayout(False)
        Me.pnlSum.PerformLayout()
        Me.pnlSurfaceIntegral.ResumeLayout(False)
        Me.pnlSurfaceIntegral.PerformLayout()
        Me.PnlSurfaceIntegralVector.ResumeLayout(False)
        Me.PnlSurfaceIntegralVector.PerformLayout()
        Me.PnlSurfaceMean.ResumeLayout(False)
        Me.PnlSurfaceMean.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdClose As Button
    Public WithEvents cmdEvaluate As Button
    Friend WithEvents cboFieldVariable As ComboBox
    Friend WithEvents txtLocatorSolution As TextBox
    Friend WithEvents chkComponentsAll As CheckBox
    Friend WithEvents lstComponentsAndSelections As ListView
    Friend WithEvents lblDomain As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lblDivideByV As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents pnlMean As Panel
    Friend WithEvents pnlVolumeIntegral As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents pnlSum As Panel
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents pnlSurfaceIntegral As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents PnlSurfaceIntegralVector As Panel
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Public WithEvents CmdOK As Button
    Friend WithEvents PnlSurfaceMean As Panel
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
End Class
