<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCurvedSubdivide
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNx = New System.Windows.Forms.TextBox()
        Me.txtNy = New System.Windows.Forms.TextBox()
        Me.txtNz = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.optEx = New System.Windows.Forms.RadioButton()
        Me.optLx = New System.Windows.Forms.RadioButton()
        Me.optIx = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optIy = New System.Windows.Forms.RadioButton()
        Me.optLy = New System.Windows.Forms.RadioButton()
        Me.optEy = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.optIz = New System.Windows.Forms.RadioButton()
        Me.optLz = New System.Windows.Forms.RadioButton()
        Me.optEz = New System.Windows.Forms.RadioButton()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(172, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Elements to subdivide can be:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 142)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Number of subdivisions"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(169, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 15)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "R"
        '
        'txtNx
        '
        Me.txtNx.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNx.Location = New System.Drawing.Point(158, 137)
        Me.txtNx.Name = "txtNx"
        Me.txtNx.Size = New System.Drawing.Size(40, 21)
        Me.txtNx.TabIndex = 1
        Me.txtNx.Text = "2"
        '
        'txtNy
        '
        Me.txtNy.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNy.Location = New System.Drawing.Point(204, 137)
        Me.txtNy.Name = "txtNy"
        Me.txtNy.Size = New System.Drawing.Size(40, 21)
        Me.txtNy.TabIndex = 2
        Me.txtNy.Text = "2"
        '
        'txtNz
        '
        Me.txtNz.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNz.Location = New System.Drawing.Point(250, 137)
        Me.txtNz.Name = "txtNz"
        Me.txtNz.Size = New System.Drawing.Size(40, 21)
        Me.txtNz.TabIndex = 3
        Me.txtNz.Text = "2"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(215, 116)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 15)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "S"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(262, 116)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 15)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "T"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 116)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 15)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Internal element axes"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(12, 166)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 15)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Equidistant"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(12, 185)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(143, 15)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Geometrically increasing"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(12, 204)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(147, 15)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Geometrically decreasing"
        '
        'optEx
        '
        Me.optEx.AutoSize = True
        Me.optEx.Checked = True
        Me.optEx.Location = New System.Drawing.Point(9, 7)
        Me.optEx.Name = "optEx"
        Me.optEx.Size = New System.Drawing.Size(14, 13)
        Me.optEx.TabIndex = 0
        Me.optEx.TabStop = True
        Me.optEx.UseVisualStyleBackColor = True
        '
        'optLx
        '
        Me.optLx.AutoSize = True
        Me.optLx.Location = New System.Drawing.Point(9, 26)
        Me.optLx.Name = "optLx"
        Me.optLx.Size = New System.Drawing.Size(14, 13)
        Me.optLx.TabIndex = 1
        Me.optLx.UseVisualStyleBackColor = True
        '
        'optIx
        '
        Me.optIx.AutoSize = True
        Me.optIx.Location = New System.Drawing.Point(9, 45)
        Me.optIx.Name = "optIx"
        Me.optIx.Size = New System.Drawing.Size(14, 13)
        Me.optIx.TabIndex = 14
        Me.optIx.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optLx)
        Me.Panel1.Controls.Add(Me.optIx)
        Me.Panel1.Controls.Add(Me.optEx)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(158, 159)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(40, 70)
        Me.Panel1.TabIndex = 4
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optIy)
        Me.Panel2.Controls.Add(Me.optLy)
        Me.Panel2.Controls.Add(Me.optEy)
        Me.Panel2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(204, 159)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(40, 70)
        Me.Panel2.TabIndex = 5
        '
        'optIy
        '
        Me.optIy.AutoSize = True
        Me.optIy.Location = New System.Drawing.Point(9, 45)
        Me.optIy.Name = "optIy"
        Me.optIy.Size = New System.Drawing.Size(14, 13)
        Me.optIy.TabIndex = 2
        Me.optIy.UseVisualStyleBackColor = True
        '
        'optLy
        '
        Me.optLy.AutoSize = True
        Me.optLy.Location = New System.Drawing.Point(9, 26)
        Me.optLy.Name = "optLy"
        Me.optLy.Size = New System.Drawing.Size(14, 13)
        Me.optLy.TabIndex = 1
        Me.optLy.UseVisualStyleBackColor = True
        '
        'optEy
        '
        Me.optEy.AutoSize = True
        Me.optEy.Checked = True
        Me.optEy.Location = New System.Drawing.Point(9, 7)
        Me.optEy.Name = "optEy"
        Me.optEy.Size = New System.Drawing.Size(14, 13)
        Me.optEy.TabIndex = 0
        Me.optEy.TabStop = True
        Me.optEy.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.optIz)
        Me.Panel3.Controls.Add(Me.optLz)
        Me.Panel3.Controls.Add(Me.optEz)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(250, 159)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(40, 70)
        Me.Panel3.TabIndex = 6
        '
        'optIz
        '
        Me.optIz.AutoSize = True
        Me.optIz.Location = New System.Drawing.Point(10, 45)
        Me.optIz.Name = "optIz"
        Me.optIz.Size = New System.Drawing.Size(14, 13)
        Me.optIz.TabIndex = 2
        Me.optIz.UseVisualStyleBackColor = True
        '
        'optLz
        '
        Me.optLz.AutoSize = True
        Me.optLz.Location = New System.Drawing.Point(10, 26)
        Me.optLz.Name = "optLz"
        Me.optLz.Size = New System.Drawing.Size(14, 13)
        Me.optLz.TabIndex = 1
        Me.optLz.UseVisualStyleBackColor = True
        '
        'optEz
        '
        Me.optEz.AutoSize = True
        Me.optEz.Checked = True
        Me.optEz.Location = New System.Drawing.Point(10, 7)
        Me.optEz.Name = "optEz"
        Me.optEz.Size = New System.Drawing.Size(14, 13)
        Me.optEz.TabIndex = 0
        Me.optEz.TabStop = True
        Me.optEz.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button2.Location = New System.Drawing.Point(138, 246)
        Me.Button2.Name = "Button2"
        Me.Button2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button2.Size = New System.Drawing.Size(73, 25)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Apply"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button1.Location = New System.Drawing.Point(217, 246)
        Me.Button1.Name = "Button1"
        Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button1.Size = New System.Drawing.Size(73, 25)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 33)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(166, 15)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Line2 and Line3 - Only use R"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(12, 50)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(188, 15)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Quad4 and Quad8 - Use R and S"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(12, 67)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(194, 15)
        Me.Label13.TabIndex = 24
        Me.Label13.Text = "Wedge6 and Wege15 - Only use T"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(12, 84)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(190, 15)
        Me.Label14.TabIndex = 25
        Me.Label14.Text = "Hex8 and Hex20 - Use R, S and T"
        '
        'frmCurvedSubdivide
        '
        Me.AcceptButton = Me.Button2
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(308, 287)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtNz)
        Me.Controls.Add(Me.txtNy)
        Me.Controls.Add(Me.txtNx)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCurvedSubdivide"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Subdivide"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNx As System.Windows.Forms.TextBox
    Friend WithEvents txtNy As System.Windows.Forms.TextBox
    Friend WithEvents txtNz As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents optEx As System.Windows.Forms.RadioButton
    Friend WithEvents optLx As System.Windows.Forms.RadioButton
    Friend WithEvents optIx As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optIy As System.Windows.Forms.RadioButton
    Friend WithEvents optLy As System.Windows.Forms.RadioButton
    Friend WithEvents optEy As System.Windows.Forms.RadioButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents optIz As System.Windows.Forms.RadioButton
    Friend WithEvents optLz As System.Windows.Forms.RadioButton
    Friend WithEvents optEz As System.Windows.Forms.RadioButton
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
End Class
