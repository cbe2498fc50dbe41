<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmElementProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents ImageTORUS12 As System.Windows.Forms.PictureBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmElementProperties))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkTruss = New System.Windows.Forms.CheckBox()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.ImageTORUS12 = New System.Windows.Forms.PictureBox()
        Me.txtAngPrinc = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNodes = New System.Windows.Forms.TextBox()
        Me.lblElementNumbers = New System.Windows.Forms.Label()
        Me.txtElements = New System.Windows.Forms.TextBox()
        Me.txtShape = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtOrientationUX = New System.Windows.Forms.TextBox()
        Me.txtOrientationUY = New System.Windows.Forms.TextBox()
        Me.txtOrientationUZ = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.optOrientationDefault = New System.Windows.Forms.RadioButton()
        Me.optOrientationVectorU = New System.Windows.Forms.RadioButton()
        Me.grpOrientation = New System.Windows.Forms.GroupBox()
        Me.optUandV = New System.Windows.Forms.RadioButton()
        Me.pnlVectorV = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtOrientationVX = New System.Windows.Forms.TextBox()
        Me.txtOrientationVY = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtOrientationVZ = New System.Windows.Forms.TextBox()
        Me.optOrientationVectorV = New System.Windows.Forms.RadioButton()
        Me.pnlVectorU = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cboComponent = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtShellOffset = New System.Windows.Forms.TextBox()
        Me.lblShellOffset = New System.Windows.Forms.Label()
        Me.LblShellOffsetDeprecated = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.ImageTORUS12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOrientation.SuspendLayout()
        Me.pnlVectorV.SuspendLayout()
        Me.pnlVectorU.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(466, 317)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'chkTruss
        '
        Me.chkTruss.AutoSize = True
        Me.chkTruss.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTruss.Location = New System.Drawing.Point(12, 295)
        Me.chkTruss.Name = "chkTruss"
        Me.chkTruss.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTruss.Size = New System.Drawing.Size(58, 19)
        Me.chkTruss.TabIndex = 14
        Me.chkTruss.Text = "Truss"
        Me.chkTruss.UseVisualStyleBackColor = True
        '
        'Command1
        '
        Me.Command1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command1.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(545, 317)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 16
        Me.Command1.Text = "Cancel"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'ImageTORUS12
        '
        Me.ImageTORUS12.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageTORUS12.Image = CType(resources.GetObject("ImageTORUS12.Image"), System.Drawing.Image)
        Me.ImageTORUS12.Location = New System.Drawing.Point(113, 853)
        Me.ImageTORUS12.Name = "ImageTORUS12"
        Me.ImageTORUS12.Size = New System.Drawing.Size(178, 119)
        Me.ImageTORUS12.TabIndex = 106
        Me.ImageTORUS12.TabStop = False
        Me.ImageTORUS12.Visible = False
        '
        'txtAngPrinc
        '
        Me.txtAngPrinc.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAngPrinc.Location = New System.Drawing.Point(23, 115)
        Me.txtAngPrinc.Name = "txtAngPrinc"
        Me.txtAngPrinc.Size = New System.Drawing.Size(232, 21)
        Me.txtAngPrinc.TabIndex = 13
        Me.txtAngPrinc.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 15)
        Me.Label3.TabIndex = 225
        Me.Label3.Text = "Nodes"
        '
        'txtNodes
        '
        Me.txtNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNodes.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNodes.Location = New System.Drawing.Point(101, 39)
        Me.txtNodes.Name = "txtNodes"
        Me.txtNodes.Size = New System.Drawing.Size(517, 21)
        Me.txtNodes.TabIndex = 0
        '
        'lblElementNumbers
        '
        Me.lblElementNumbers.AutoSize = True
        Me.lblElementNumbers.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElementNumbers.Location = New System.Drawing.Point(9, 15)
        Me.lblElementNumbers.Name = "lblElementNumbers"
        Me.lblElementNumbers.Size = New System.Drawing.Size(68, 15)
        Me.lblElementNumbers.TabIndex = 227
        Me.lblElementNumbers.Text = "Element(s)"
        '
        'txtElements
        '
        Me.txtElements.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtElements.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElements.Location = New System.Drawing.Point(101, 12)
        Me.txtElements.Name = "txtElements"
        Me.txtElements.ReadOnly = True
        Me.txtElements.Size = New System.Drawing.Size(517, 21)
        Me.txtElements.TabIndex = 228
        '
        'txtShape
        '
        Me.txtShape.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShape.Location = New System.Drawing.Point(101, 66)
        Me.txtShape.Name = "txtShape"
        Me.txtShape.ReadOnly = True
        Me.txtShape.Size = New System.Drawing.Size(81, 21)
        Me.txtShape.TabIndex = 1
        Me.txtShape.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 15)
        Me.Label4.TabIndex = 229
        Me.Label4.Text = "Shape"
        '
        'txtOrientationUX
        '
        Me.txtOrientationUX.Location = New System.Drawing.Point(23, 18)
        Me.txtOrientationUX.Name = "txtOrientationUX"
        Me.txtOrientationUX.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationUX.TabIndex = 7
        '
        'txtOrientationUY
        '
        Me.txtOrientationUY.Location = New System.Drawing.Point(23, 45)
        Me.txtOrientationUY.Name = "txtOrientationUY"
        Me.txtOrientationUY.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationUY.TabIndex = 8
        '
        'txtOrientationUZ
        '
        Me.txtOrientationUZ.Location = New System.Drawing.Point(23, 72)
        Me.txtOrientationUZ.Name = "txtOrientationUZ"
        Me.txtOrientationUZ.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationUZ.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 15)
        Me.Label1.TabIndex = 256
        Me.Label1.Text = "X"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 15)
        Me.Label2.TabIndex = 257
        Me.Label2.Text = "Y"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 75)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 15)
        Me.Label5.TabIndex = 258
        Me.Label5.Text = "Z"
        '
        'optOrientationDefault
        '
        Me.optOrientationDefault.AutoSize = True
        Me.optOrientationDefault.Location = New System.Drawing.Point(6, 20)
        Me.optOrientationDefault.Name = "optOrientationDefault"
        Me.optOrientationDefault.Size = New System.Drawing.Size(101, 19)
        Me.optOrientationDefault.TabIndex = 3
        Me.optOrientationDefault.TabStop = True
        Me.optOrientationDefault.Text = "Default / none"
        Me.optOrientationDefault.UseVisualStyleBackColor = True
        '
        'optOrientationVectorU
        '
        Me.optOrientationVectorU.AutoSize = True
        Me.optOrientationVectorU.Location = New System.Drawing.Point(6, 45)
        Me.optOrientationVectorU.Name = "optOrientationVectorU"
        Me.optOrientationVectorU.Size = New System.Drawing.Size(59, 19)
        Me.optOrientationVectorU.TabIndex = 4
        Me.optOrientationVectorU.TabStop = True
        Me.optOrientationVectorU.Text = "U axis"
        Me.optOrientationVectorU.UseVisualStyleBackColor = True
        '
        'grpOrientation
        '
        Me.grpOrientation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOrientation.Controls.Add(Me.optUandV)
        Me.grpOrientation.Controls.Add(Me.pnlVectorV)
        Me.grpOrientation.Controls.Add(Me.optOrientationVectorV)
        Me.grpOrientation.Controls.Add(Me.pnlVectorU)
        Me.grpOrientation.Controls.Add(Me.optOrientationDefault)
        Me.grpOrientation.Controls.Add(Me.optOrientationVectorU)
        Me.grpOrientation.Location = New System.Drawing.Point(12, 95)
        Me.grpOrientation.Name = "grpOrientation"
        Me.grpOrientation.Size = New System.Drawing.Size(606, 192)
        Me.grpOrientation.TabIndex = 2
        Me.grpOrientation.TabStop = False
        Me.grpOrientation.Text = "Orientation"
        '
        'optUandV
        '
        Me.optUandV.AutoSize = True
        Me.optUandV.Location = New System.Drawing.Point(6, 95)
        Me.optUandV.Name = "optUandV"
        Me.optUandV.Size = New System.Drawing.Size(97, 19)
        Me.optUandV.TabIndex = 6
        Me.optUandV.TabStop = True
        Me.optUandV.Text = "U and V axes"
        Me.optUandV.UseVisualStyleBackColor = True
        '
        'pnlVectorV
        '
        Me.pnlVectorV.Controls.Add(Me.Label12)
        Me.pnlVectorV.Controls.Add(Me.Label10)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVX)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVY)
        Me.pnlVectorV.Controls.Add(Me.Label7)
        Me.pnlVectorV.Controls.Add(Me.Label8)
        Me.pnlVectorV.Controls.Add(Me.Label9)
        Me.pnlVectorV.Controls.Add(Me.txtAngPrinc)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVZ)
        Me.pnlVectorV.Location = New System.Drawing.Point(335, 20)
        Me.pnlVectorV.Name = "pnlVectorV"
        Me.pnlVectorV.Size = New System.Drawing.Size(265, 154)
        Me.pnlVectorV.TabIndex = 278
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 15)
        Me.Label12.TabIndex = 260
        Me.Label12.Text = "Direction of V axis"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(5, 97)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(92, 15)
        Me.Label10.TabIndex = 259
        Me.Label10.Text = "Rotate by angle"
        '
        'txtOrientationVX
        '
        Me.txtOrientationVX.Location = New System.Drawing.Point(23, 19)
        Me.txtOrientationVX.Name = "txtOrientationVX"
        Me.txtOrientationVX.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationVX.TabIndex = 10
        '
        'txtOrientationVY
        '
        Me.txtOrientationVY.Location = New System.Drawing.Point(23, 46)
        Me.txtOrientationVY.Name = "txtOrientationVY"
        Me.txtOrientationVY.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationVY.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 49)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 15)
        Me.Label7.TabIndex = 257
        Me.Label7.Text = "Y"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(3, 76)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 15)
        Me.Label8.TabIndex = 258
        Me.Label8.Text = "Z"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 15)
        Me.Label9.TabIndex = 256
        Me.Label9.Text = "X"
        '
        'txtOrientationVZ
        '
        Me.txtOrientationVZ.Location = New System.Drawing.Point(23, 73)
        Me.txtOrientationVZ.Name = "txtOrientationVZ"
        Me.txtOrientationVZ.Size = New System.Drawing.Size(155, 21)
        Me.txtOrientationVZ.TabIndex = 12
        '
        'optOrientationVectorV
        '
        Me.optOrientationVectorV.AutoSize = True
        Me.optOrientationVectorV.Location = New System.Drawing.Point(6, 70)
        Me.optOrientationVectorV.Name = "optOrientationVectorV"
        Me.optOrientationVectorV.Size = New System.Drawing.Size(57, 19)
        Me.optOrientationVectorV.TabIndex = 5
        Me.optOrientationVectorV.TabStop = True
        Me.optOrientationVectorV.Text = "V axis"
        Me.optOrientationVectorV.UseVisualStyleBackColor = True
        '
        'pnlVectorU
        '
        Me.pnlVectorU.Controls.Add(Me.Label11)
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUX)
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUY)
        Me.pnlVectorU.Controls.Add(Me.Label2)
        Me.pnlVectorU.Controls.Add(Me.Label5)
        Me.pnlVectorU.Controls.Add(Me.Label1)
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUZ)
        Me.pnlVectorU.Location = New System.Drawing.Point(145, 20)
        Me.pnlVectorU.Name = "pnlVectorU"
        Me.pnlVectorU.Size = New System.Drawing.Size(184, 104)
        Me.pnlVectorU.TabIndex = 276
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(106, 15)
        Me.Label11.TabIndex = 259
        Me.Label11.Text = "Direction of U axis"
        '
        'cboComponent
        '
        Me.cboComponent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboComponent.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboComponent.FormattingEnabled = True
        Me.cboComponent.Location = New System.Drawing.Point(267, 66)
        Me.cboComponent.Name = "cboComponent"
        Me.cboComponent.Size = New System.Drawing.Size(351, 23)
        Me.cboComponent.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(189, 69)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 15)
        Me.Label6.TabIndex = 277
        Me.Label6.Text = "Component"
        '
        'txtShellOffset
        '
        Me.txtShellOffset.Location = New System.Drawing.Point(180, 293)
        Me.txtShellOffset.Name = "txtShellOffset"
        Me.txtShellOffset.Size = New System.Drawing.Size(154, 21)
        Me.txtShellOffset.TabIndex = 278
        Me.txtShellOffset.Visible = False
        '
        'lblShellOffset
        '
        Me.lblShellOffset.AutoSize = True
        Me.lblShellOffset.Location = New System.Drawing.Point(98, 296)
        Me.lblShellOffset.Name = "lblShellOffset"
        Me.lblShellOffset.Size = New System.Drawing.Size(68, 15)
        Me.lblShellOffset.TabIndex = 279
        Me.lblShellOffset.Text = "Shell offset"
        '
        'LblShellOffsetDeprecated
        '
        Me.LblShellOffsetDeprecated.AutoSize = True
        Me.LblShellOffsetDeprecated.Location = New System.Drawing.Point(98, 317)
        Me.LblShellOffsetDeprecated.Name = "LblShellOffsetDeprecated"
        Me.LblShellOffsetDeprecated.Size = New System.Drawing.Size(77, 15)
        Me.LblShellOffsetDeprecated.TabIndex = 280
        Me.LblShellOffsetDeprecated.Text = "(deprecated)"
        Me.ToolTip1.SetToolTip(Me.LblShellOffsetDeprecated, "Replaced by Element offset in Loads & Constraints.")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 0
        Me.ToolTip1.ReshowDelay = 100
        '
        'frmElementProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command1
        Me.ClientSize = New System.Drawing.Size(630, 358)
        Me.Controls.Add(Me.LblShellOffsetDeprecated)
        Me.Controls.Add(Me.txtShellOffset)
        Me.Controls.Add(Me.lblShellOffset)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.grpOrientation)
        Me.Controls.Add(Me.txtShape)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtElements)
        Me.Controls.Add(Me.lblElementNumbers)
        Me.Controls.Add(Me.txtNodes)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkTruss)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.ImageTORUS12)
        Me.Controls.Add(Me.cboComponent)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 33)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmElementProperties"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Element Properties"
        CType(Me.ImageTORUS12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOrientation.ResumeLayout(False)
        Me.grpOrientation.PerformLayout()
        Me.pnlVectorV.ResumeLayout(False)
        Me.pnlVectorV.PerformLayout()
        Me.pnlVectorU.ResumeLayout(False)
        Me.pnlVectorU.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkTruss As System.Windows.Forms.CheckBox
    Friend WithEvents txtAngPrinc As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNodes As System.Windows.Forms.TextBox
    Friend WithEvents lblElementNumbers As System.Windows.Forms.Label
    Friend WithEvents txtElements As System.Windows.Forms.TextBox
    Friend WithEvents txtShape As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOrientationUX As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationUY As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationUZ As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents optOrientationDefault As System.Windows.Forms.RadioButton
    Friend WithEvents optOrientationVectorU As System.Windows.Forms.RadioButton
    Friend WithEvents grpOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents pnlVectorU As System.Windows.Forms.Panel
    Friend WithEvents cboComponent As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnlVectorV As System.Windows.Forms.Panel
    Friend WithEvents txtOrientationVX As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationVY As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtOrientationVZ As System.Windows.Forms.TextBox
    Friend WithEvents optOrientationVectorV As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtShellOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblShellOffset As System.Windows.Forms.Label
    Friend WithEvents optUandV As System.Windows.Forms.RadioButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As Label
    Friend WithEvents LblShellOffsetDeprecated As Label
    Friend WithEvents ToolTip1 As ToolTip
End Class
