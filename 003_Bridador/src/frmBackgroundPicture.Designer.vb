<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackgroundPicture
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.grpPlane = New System.Windows.Forms.GroupBox()
        Me.optY = New System.Windows.Forms.RadioButton()
        Me.optX = New System.Windows.Forms.RadioButton()
        Me.optZ = New System.Windows.Forms.RadioButton()
        Me.grpSize = New System.Windows.Forms.GroupBox()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.optPixel = New System.Windows.Forms.RadioButton()
        Me.optHeight = New System.Windows.Forms.RadioButton()
        Me.optWidth = New System.Windows.Forms.RadioButton()
        Me.txtHOffset = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtVOffset = New System.Windows.Forms.TextBox()
        Me.grpPosition = New System.Windows.Forms.GroupBox()
        Me.grpPlane.SuspendLayout()
        Me.grpSize.SuspendLayout()
        Me.grpPosition.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(305, 314)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(226, 314)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'grpPlane
        '
        Me.grpPlane.Controls.Add(Me.optY)
        Me.grpPlane.Controls.Add(Me.optX)
        Me.grpPlane.Controls.Add(Me.optZ)
        Me.grpPlane.Location = New System.Drawing.Point(12, 12)
        Me.grpPlane.Name = "grpPlane"
        Me.grpPlane.Size = New System.Drawing.Size(168, 107)
        Me.grpPlane.TabIndex = 14
        Me.grpPlane.TabStop = False
        Me.grpPlane.Text = "Orientation"
        '
        'optY
        '
        Me.optY.AutoSize = True
        Me.optY.Location = New System.Drawing.Point(6, 74)
        Me.optY.Name = "optY"
        Me.optY.Size = New System.Drawing.Size(133, 19)
        Me.optY.TabIndex = 2
        Me.optY.TabStop = True
        Me.optY.Text = "ZX plane (Y normal)"
        Me.optY.UseVisualStyleBackColor = True
        '
        'optX
        '
        Me.optX.AutoSize = True
        Me.optX.Location = New System.Drawing.Point(6, 47)
        Me.optX.Name = "optX"
        Me.optX.Size = New System.Drawing.Size(133, 19)
        Me.optX.TabIndex = 1
        Me.optX.TabStop = True
        Me.optX.Text = "YZ plane (X normal)"
        Me.optX.UseVisualStyleBackColor = True
        '
        'optZ
        '
        Me.optZ.AutoSize = True
        Me.optZ.Location = New System.Drawing.Point(6, 20)
        Me.optZ.Name = "optZ"
        Me.optZ.Size = New System.Drawing.Size(133, 19)
        Me.optZ.TabIndex = 0
        Me.optZ.TabStop = True
        Me.optZ.Text = "XY plane (Z normal)"
        Me.optZ.UseVisualStyleBackColor = True
        '
        'grpSize
        '
        Me.grpSize.Controls.Add(Me.txtSize)
        Me.grpSize.Controls.Add(Me.optPixel)
        Me.grpSize.Controls.Add(Me.optHeight)
        Me.grpSize.Controls.Add(Me.optWidth)
        Me.grpSize.Location = New System.Drawing.Point(12, 125)
        Me.grpSize.Name = "grpSize"
        Me.grpSize.Size = New System.Drawing.Size(366, 98)
        Me.grpSize.TabIndex = 15
        Me.grpSize.TabStop = False
        Me.grpSize.Text = "Size"
        '
        'txtSize
        '
        Me.txtSize.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSize.Location = New System.Drawing.Point(125, 20)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(232, 21)
        Me.txtSize.TabIndex = 14
        Me.txtSize.Visible = False
        '
        'optPixel
        '
        Me.optPixel.AutoSize = True
        Me.optPixel.Location = New System.Drawing.Point(6, 70)
        Me.optPixel.Name = "optPixel"
        Me.optPixel.Size = New System.Drawing.Size(51, 19)
        Me.optPixel.TabIndex = 5
        Me.optPixel.TabStop = True
        Me.optPixel.Text = "Pixel"
        Me.optPixel.UseVisualStyleBackColor = True
        '
        'optHeight
        '
        Me.optHeight.AutoSize = True
        Me.optHeight.Location = New System.Drawing.Point(6, 45)
        Me.optHeight.Name = "optHeight"
        Me.optHeight.Size = New System.Drawing.Size(61, 19)
        Me.optHeight.TabIndex = 4
        Me.optHeight.TabStop = True
        Me.optHeight.Text = "Height"
        Me.optHeight.UseVisualStyleBackColor = True
        '
        'optWidth
        '
        Me.optWidth.AutoSize = True
        Me.optWidth.Location = New System.Drawing.Point(6, 20)
        Me.optWidth.Name = "optWidth"
        Me.optWidth.Size = New System.Drawing.Size(56, 19)
        Me.optWidth.TabIndex = 3
        Me.optWidth.TabStop = True
        Me.optWidth.Text = "Width"
        Me.optWidth.UseVisualStyleBackColor = True
        '
        'txtHOffset
        '
        Me.txtHOffset.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHOffset.Location = New System.Drawing.Point(125, 19)
        Me.txtHOffset.Name = "txtHOffset"
        Me.txtHOffset.Size = New System.Drawing.Size(232, 21)
        Me.txtHOffset.TabIndex = 16
        Me.txtHOffset.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 15)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Horizontal offset"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 15)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Vertical offset"
        '
        'txtVOffset
        '
        Me.txtVOffset.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVOffset.Location = New System.Drawing.Point(125, 46)
        Me.txtVOffset.Name = "txtVOffset"
        Me.txtVOffset.Size = New System.Drawing.Size(232, 21)
        Me.txtVOffset.TabIndex = 18
        Me.txtVOffset.Visible = False
        '
        'grpPosition
        '
        Me.grpPosition.Controls.Add(Me.Label1)
        Me.grpPosition.Controls.Add(Me.Label2)
        Me.grpPosition.Controls.Add(Me.txtHOffset)
        Me.grpPosition.Controls.Add(Me.txtVOffset)
        Me.grpPosition.Location = New System.Drawing.Point(12, 229)
        Me.grpPosition.Name = "grpPosition"
        Me.grpPosition.Size = New System.Drawing.Size(366, 79)
        Me.grpPosition.TabIndex = 20
        Me.grpPosition.TabStop = False
        Me.grpPosition.Text = "Position"
        '
        'frmBackgroundPicture
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 353)
        Me.Controls.Add(Me.grpPosition)
        Me.Controls.Add(Me.grpSize)
        Me.Controls.Add(Me.grpPlane)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBackgroundPicture"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Background Image"
        Me.grpPlane.ResumeLayout(False)
        Me.grpPlane.PerformLayout()
        Me.grpSize.ResumeLayout(False)
        Me.grpSize.PerformLayout()
        Me.grpPosition.ResumeLayout(False)
        Me.grpPosition.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents grpPlane As System.Windows.Forms.GroupBox
    Friend WithEvents optY As System.Windows.Forms.RadioButton
    Friend WithEvents optX As System.Windows.Forms.RadioButton
    Friend WithEvents optZ As System.Windows.Forms.RadioButton
    Friend WithEvents grpSize As System.Windows.Forms.GroupBox
    Friend WithEvents optPixel As System.Windows.Forms.RadioButton
    Friend WithEvents optHeight As System.Windows.Forms.RadioButton
    Friend WithEvents optWidth As System.Windows.Forms.RadioButton
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents txtHOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtVOffset As System.Windows.Forms.TextBox
    Friend WithEvents grpPosition As System.Windows.Forms.GroupBox
End Class
