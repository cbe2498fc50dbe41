<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectElementsBy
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
        Me.cmdClose = New System.Windows.Forms.Button
        Me.TxtElementNumbers = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ChkLine2 = New System.Windows.Forms.CheckBox
        Me.ChkTri3 = New System.Windows.Forms.CheckBox
        Me.ChkQuad4 = New System.Windows.Forms.CheckBox
        Me.ChkTet4 = New System.Windows.Forms.CheckBox
        Me.ChkPyr5 = New System.Windows.Forms.CheckBox
        Me.ChkWedge6 = New System.Windows.Forms.CheckBox
        Me.ChkHex8 = New System.Windows.Forms.CheckBox
        Me.ChkHex20 = New System.Windows.Forms.CheckBox
        Me.ChkWedge15 = New System.Windows.Forms.CheckBox
        Me.ChkPyr13 = New System.Windows.Forms.CheckBox
        Me.ChkTet10 = New System.Windows.Forms.CheckBox
        Me.ChkQuad8 = New System.Windows.Forms.CheckBox
        Me.ChkTri6 = New System.Windows.Forms.CheckBox
        Me.ChkLine3 = New System.Windows.Forms.CheckBox
        Me.cmdApply = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(174, 271)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 101
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'TxtElementNumbers
        '
        Me.TxtElementNumbers.AcceptsReturn = True
        Me.TxtElementNumbers.BackColor = System.Drawing.SystemColors.Window
        Me.TxtElementNumbers.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtElementNumbers.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtElementNumbers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtElementNumbers.Location = New System.Drawing.Point(15, 27)
        Me.TxtElementNumbers.MaxLength = 0
        Me.TxtElementNumbers.Name = "TxtElementNumbers"
        Me.TxtElementNumbers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtElementNumbers.Size = New System.Drawing.Size(232, 21)
        Me.TxtElementNumbers.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 15)
        Me.Label1.TabIndex = 52
        Me.Label1.Text = "Element numbers. Eg. 1-5, 10"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 15)
        Me.Label2.TabIndex = 53
        Me.Label2.Text = "Shape"
        '
        'ChkLine2
        '
        Me.ChkLine2.AutoSize = True
        Me.ChkLine2.Location = New System.Drawing.Point(15, 82)
        Me.ChkLine2.Name = "ChkLine2"
        Me.ChkLine2.Size = New System.Drawing.Size(57, 19)
        Me.ChkLine2.TabIndex = 10
        Me.ChkLine2.Text = "Line2"
        Me.ChkLine2.UseVisualStyleBackColor = True
        '
        'ChkTri3
        '
        Me.ChkTri3.AutoSize = True
        Me.ChkTri3.Location = New System.Drawing.Point(15, 107)
        Me.ChkTri3.Name = "ChkTri3"
        Me.ChkTri3.Size = New System.Drawing.Size(47, 19)
        Me.ChkTri3.TabIndex = 12
        Me.ChkTri3.Text = "Tri3"
        Me.ChkTri3.UseVisualStyleBackColor = True
        '
        'ChkQuad4
        '
        Me.ChkQuad4.AutoSize = True
        Me.ChkQuad4.Location = New System.Drawing.Point(15, 132)
        Me.ChkQuad4.Name = "ChkQuad4"
        Me.ChkQuad4.Size = New System.Drawing.Size(63, 19)
        Me.ChkQuad4.TabIndex = 14
        Me.ChkQuad4.Text = "Quad4"
        Me.ChkQuad4.UseVisualStyleBackColor = True
        '
        'ChkTet4
        '
        Me.ChkTet4.AutoSize = True
        Me.ChkTet4.Location = New System.Drawing.Point(15, 157)
        Me.ChkTet4.Name = "ChkTet4"
        Me.ChkTet4.Size = New System.Drawing.Size(49, 19)
        Me.ChkTet4.TabIndex = 16
        Me.ChkTet4.Text = "Tet4"
        Me.ChkTet4.UseVisualStyleBackColor = True
        '
        'ChkPyr5
        '
        Me.ChkPyr5.AutoSize = True
        Me.ChkPyr5.Location = New System.Drawing.Point(15, 182)
        Me.ChkPyr5.Name = "ChkPyr5"
        Me.ChkPyr5.Size = New System.Drawing.Size(50, 19)
        Me.ChkPyr5.TabIndex = 17
        Me.ChkPyr5.Text = "Pyr5"
        Me.ChkPyr5.UseVisualStyleBackColor = True
        '
        'ChkWedge6
        '
        Me.ChkWedge6.AutoSize = True
        Me.ChkWedge6.Location = New System.Drawing.Point(15, 207)
        Me.ChkWedge6.Name = "ChkWedge6"
        Me.ChkWedge6.Size = New System.Drawing.Size(72, 19)
        Me.ChkWedge6.TabIndex = 20
        Me.ChkWedge6.Text = "Wedge6"
        Me.ChkWedge6.UseVisualStyleBackColor = True
        '
        'ChkHex8
        '
        Me.ChkHex8.AutoSize = True
        Me.ChkHex8.Location = New System.Drawing.Point(15, 232)
        Me.ChkHex8.Name = "ChkHex8"
        Me.ChkHex8.Size = New System.Drawing.Size(54, 19)
        Me.ChkHex8.TabIndex = 22
        Me.ChkHex8.Text = "Hex8"
        Me.ChkHex8.UseVisualStyleBackColor = True
        '
        'ChkHex20
        '
        Me.ChkHex20.AutoSize = True
        Me.ChkHex20.Location = New System.Drawing.Point(112, 232)
        Me.ChkHex20.Name = "ChkHex20"
        Me.ChkHex20.Size = New System.Drawing.Size(61, 19)
        Me.ChkHex20.TabIndex = 23
        Me.ChkHex20.Text = "Hex20"
        Me.ChkHex20.UseVisualStyleBackColor = True
        '
        'ChkWedge15
        '
        Me.ChkWedge15.AutoSize = True
        Me.ChkWedge15.Location = New System.Drawing.Point(112, 207)
        Me.ChkWedge15.Name = "ChkWedge15"
        Me.ChkWedge15.Size = New System.Drawing.Size(79, 19)
        Me.ChkWedge15.TabIndex = 21
        Me.ChkWedge15.Text = "Wedge15"
        Me.ChkWedge15.UseVisualStyleBackColor = True
        '
        'ChkPyr13
        '
        Me.ChkPyr13.AutoSize = True
        Me.ChkPyr13.Location = New System.Drawing.Point(112, 182)
        Me.ChkPyr13.Name = "ChkPyr13"
        Me.ChkPyr13.Size = New System.Drawing.Size(57, 19)
        Me.ChkPyr13.TabIndex = 19
        Me.ChkPyr13.Text = "Pyr13"
        Me.ChkPyr13.UseVisualStyleBackColor = True
        '
        'ChkTet10
        '
        Me.ChkTet10.AutoSize = True
        Me.ChkTet10.Location = New System.Drawing.Point(112, 157)
        Me.ChkTet10.Name = "ChkTet10"
        Me.ChkTet10.Size = New System.Drawing.Size(56, 19)
        Me.ChkTet10.TabIndex = 17
        Me.ChkTet10.Text = "Tet10"
        Me.ChkTet10.UseVisualStyleBackColor = True
        '
        'ChkQuad8
        '
        Me.ChkQuad8.AutoSize = True
        Me.ChkQuad8.Location = New System.Drawing.Point(112, 132)
        Me.ChkQuad8.Name = "ChkQuad8"
        Me.ChkQuad8.Size = New System.Drawing.Size(63, 19)
        Me.ChkQuad8.TabIndex = 15
        Me.ChkQuad8.Text = "Quad8"
        Me.ChkQuad8.UseVisualStyleBackColor = True
        '
        'ChkTri6
        '
        Me.ChkTri6.AutoSize = True
        Me.ChkTri6.Location = New System.Drawing.Point(112, 107)
        Me.ChkTri6.Name = "ChkTri6"
        Me.ChkTri6.Size = New System.Drawing.Size(47, 19)
        Me.ChkTri6.TabIndex = 13
        Me.ChkTri6.Text = "Tri6"
        Me.ChkTri6.UseVisualStyleBackColor = True
        '
        'ChkLine3
        '
        Me.ChkLine3.AutoSize = True
        Me.ChkLine3.Location = New System.Drawing.Point(112, 82)
        Me.ChkLine3.Name = "ChkLine3"
        Me.ChkLine3.Size = New System.Drawing.Size(57, 19)
        Me.ChkLine3.TabIndex = 11
        Me.ChkLine3.Text = "Line3"
        Me.ChkLine3.UseVisualStyleBackColor = True
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(95, 271)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 100
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'FrmSelectElementsBy
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(265, 313)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.ChkHex20)
        Me.Controls.Add(Me.ChkWedge15)
        Me.Controls.Add(Me.ChkPyr13)
        Me.Controls.Add(Me.ChkTet10)
        Me.Controls.Add(Me.ChkQuad8)
        Me.Controls.Add(Me.ChkTri6)
        Me.Controls.Add(Me.ChkLine3)
        Me.Controls.Add(Me.ChkHex8)
        Me.Controls.Add(Me.ChkWedge6)
        Me.Controls.Add(Me.ChkPyr5)
        Me.Controls.Add(Me.ChkTet4)
        Me.Controls.Add(Me.ChkQuad4)
        Me.Controls.Add(Me.ChkTri3)
        Me.Controls.Add(Me.ChkLine2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtElementNumbers)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSelectElementsBy"
        Me.Text = "Select Elements By"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents TxtElementNumbers As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ChkLine2 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTri3 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkQuad4 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTet4 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPyr5 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWedge6 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkHex8 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkHex20 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWedge15 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPyr13 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTet10 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkQuad8 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTri6 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkLine3 As System.Windows.Forms.CheckBox
    Public WithEvents cmdApply As System.Windows.Forms.Button
End Class
