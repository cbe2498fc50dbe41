<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMeshGenerator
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
        Me.lblParam1 = New System.Windows.Forms.Label()
        Me.txtParam1Locator = New System.Windows.Forms.TextBox()
        Me.txtParam2Locator = New System.Windows.Forms.TextBox()
        Me.lblParam2 = New System.Windows.Forms.Label()
        Me.lstShapes = New System.Windows.Forms.ListBox()
        Me.numSubDivU = New System.Windows.Forms.NumericUpDown()
        Me.numSubDivV = New System.Windows.Forms.NumericUpDown()
        Me.chkQuadrant1 = New System.Windows.Forms.CheckBox()
        Me.chkQuadrant2 = New System.Windows.Forms.CheckBox()
        Me.chkQuadrant3 = New System.Windows.Forms.CheckBox()
        Me.chkQuadrant4 = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkQuadraticElements = New System.Windows.Forms.CheckBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        CType(Me.numSubDivU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSubDivV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblParam1
        '
        Me.lblParam1.AutoSize = True
        Me.lblParam1.Location = New System.Drawing.Point(9, 115)
        Me.lblParam1.Name = "lblParam1"
        Me.lblParam1.Size = New System.Drawing.Size(75, 15)
        Me.lblParam1.TabIndex = 15
        Me.lblParam1.Text = "Outer radius"
        '
        'txtParam1Locator
        '
        Me.txtParam1Locator.AcceptsReturn = True
        Me.txtParam1Locator.BackColor = System.Drawing.SystemColors.Window
        Me.txtParam1Locator.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtParam1Locator.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtParam1Locator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtParam1Locator.Location = New System.Drawing.Point(101, 112)
        Me.txtParam1Locator.MaxLength = 0
        Me.txtParam1Locator.Name = "txtParam1Locator"
        Me.txtParam1Locator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtParam1Locator.Size = New System.Drawing.Size(155, 21)
        Me.txtParam1Locator.TabIndex = 6
        Me.txtParam1Locator.Visible = False
        '
        'txtParam2Locator
        '
        Me.txtParam2Locator.AcceptsReturn = True
        Me.txtParam2Locator.BackColor = System.Drawing.SystemColors.Window
        Me.txtParam2Locator.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtParam2Locator.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtParam2Locator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtParam2Locator.Location = New System.Drawing.Point(101, 139)
        Me.txtParam2Locator.MaxLength = 0
        Me.txtParam2Locator.Name = "txtParam2Locator"
        Me.txtParam2Locator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtParam2Locator.Size = New System.Drawing.Size(155, 21)
        Me.txtParam2Locator.TabIndex = 7
        Me.txtParam2Locator.Visible = False
        '
        'lblParam2
        '
        Me.lblParam2.AutoSize = True
        Me.lblParam2.Location = New System.Drawing.Point(9, 142)
        Me.lblParam2.Name = "lblParam2"
        Me.lblParam2.Size = New System.Drawing.Size(73, 15)
        Me.lblParam2.TabIndex = 17
        Me.lblParam2.Text = "Inner radius"
        '
        'lstShapes
        '
        Me.lstShapes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstShapes.FormattingEnabled = True
        Me.lstShapes.ItemHeight = 15
        Me.lstShapes.Items.AddRange(New Object() {"Circle", "Concentric circle", "Octagon", "Square with circular hole", "Square with octagonal hole"})
        Me.lstShapes.Location = New System.Drawing.Point(12, 12)
        Me.lstShapes.Name = "lstShapes"
        Me.lstShapes.Size = New System.Drawing.Size(244, 94)
        Me.lstShapes.TabIndex = 1
        '
        'numSubDivU
        '
        Me.numSubDivU.Location = New System.Drawing.Point(191, 20)
        Me.numSubDivU.Maximum = New Decimal(New Integer() {64, 0, 0, 0})
        Me.numSubDivU.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numSubDivU.Name = "numSubDivU"
        Me.numSubDivU.Size = New System.Drawing.Size(47, 21)
        Me.numSubDivU.TabIndex = 8
        Me.numSubDivU.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'numSubDivV
        '
        Me.numSubDivV.Location = New System.Drawing.Point(191, 47)
        Me.numSubDivV.Maximum = New Decimal(New Integer() {64, 0, 0, 0})
        Me.numSubDivV.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numSubDivV.Name = "numSubDivV"
        Me.numSubDivV.Size = New System.Drawing.Size(47, 21)
        Me.numSubDivV.TabIndex = 9
        Me.numSubDivV.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'chkQuadrant1
        '
        Me.chkQuadrant1.AutoSize = True
        Me.chkQuadrant1.Checked = True
        Me.chkQuadrant1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQuadrant1.Location = New System.Drawing.Point(310, 54)
        Me.chkQuadrant1.Name = "chkQuadrant1"
        Me.chkQuadrant1.Size = New System.Drawing.Size(15, 14)
        Me.chkQuadrant1.TabIndex = 3
        Me.chkQuadrant1.UseVisualStyleBackColor = True
        '
        'chkQuadrant2
        '
        Me.chkQuadrant2.AutoSize = True
        Me.chkQuadrant2.Checked = True
        Me.chkQuadrant2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQuadrant2.Location = New System.Drawing.Point(289, 54)
        Me.chkQuadrant2.Name = "chkQuadrant2"
        Me.chkQuadrant2.Size = New System.Drawing.Size(15, 14)
        Me.chkQuadrant2.TabIndex = 2
        Me.chkQuadrant2.UseVisualStyleBackColor = True
        '
        'chkQuadrant3
        '
        Me.chkQuadrant3.AutoSize = True
        Me.chkQuadrant3.Checked = True
        Me.chkQuadrant3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQuadrant3.Location = New System.Drawing.Point(289, 74)
        Me.chkQuadrant3.Name = "chkQuadrant3"
        Me.chkQuadrant3.Size = New System.Drawing.Size(15, 14)
        Me.chkQuadrant3.TabIndex = 4
        Me.chkQuadrant3.UseVisualStyleBackColor = True
        '
        'chkQuadrant4
        '
        Me.chkQuadrant4.AutoSize = True
        Me.chkQuadrant4.Checked = True
        Me.chkQuadrant4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQuadrant4.Location = New System.Drawing.Point(310, 74)
        Me.chkQuadrant4.Name = "chkQuadrant4"
        Me.chkQuadrant4.Size = New System.Drawing.Size(15, 14)
        Me.chkQuadrant4.TabIndex = 5
        Me.chkQuadrant4.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 15)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Radial"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 15)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Circumferential"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(276, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 15)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Quadrants"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.numSubDivU)
        Me.GroupBox1.Controls.Add(Me.numSubDivV)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 166)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(244, 77)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mesh density"
        '
        'chkQuadraticElements
        '
        Me.chkQuadraticElements.AutoSize = True
        Me.chkQuadraticElements.Checked = True
        Me.chkQuadraticElements.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQuadraticElements.Location = New System.Drawing.Point(12, 249)
        Me.chkQuadraticElements.Name = "chkQuadraticElements"
        Me.chkQuadraticElements.Size = New System.Drawing.Size(253, 19)
        Me.chkQuadraticElements.TabIndex = 10
        Me.chkQuadraticElements.Text = "Quadratic elements (with midside nodes)"
        Me.chkQuadraticElements.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(264, 290)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 31
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(177, 290)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 30
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'frmMeshGenerator
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(349, 331)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.chkQuadraticElements)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkQuadrant4)
        Me.Controls.Add(Me.chkQuadrant3)
        Me.Controls.Add(Me.chkQuadrant2)
        Me.Controls.Add(Me.chkQuadrant1)
        Me.Controls.Add(Me.lstShapes)
        Me.Controls.Add(Me.txtParam2Locator)
        Me.Controls.Add(Me.lblParam2)
        Me.Controls.Add(Me.txtParam1Locator)
        Me.Controls.Add(Me.lblParam1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMeshGenerator"
        Me.ShowInTaskbar = False
        Me.Text = "Plate Mesh"
        CType(Me.numSubDivU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSubDivV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblParam1 As System.Windows.Forms.Label
    Public WithEvents txtParam1Locator As System.Windows.Forms.TextBox
    Public WithEvents txtParam2Locator As System.Windows.Forms.TextBox
    Friend WithEvents lblParam2 As System.Windows.Forms.Label
    Friend WithEvents lstShapes As System.Windows.Forms.ListBox
    Friend WithEvents numSubDivU As System.Windows.Forms.NumericUpDown
    Friend WithEvents numSubDivV As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkQuadrant1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuadrant2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuadrant3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuadrant4 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkQuadraticElements As System.Windows.Forms.CheckBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdApply As System.Windows.Forms.Button
End Class
