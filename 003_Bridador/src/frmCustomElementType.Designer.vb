<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCustomElementType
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
        Me.grpShape = New System.Windows.Forms.GroupBox()
        Me.optLine2 = New System.Windows.Forms.RadioButton()
        Me.optLine3 = New System.Windows.Forms.RadioButton()
        Me.optTri3 = New System.Windows.Forms.RadioButton()
        Me.optTri6 = New System.Windows.Forms.RadioButton()
        Me.optQuad4 = New System.Windows.Forms.RadioButton()
        Me.optQuad8 = New System.Windows.Forms.RadioButton()
        Me.optTet4 = New System.Windows.Forms.RadioButton()
        Me.optTet10 = New System.Windows.Forms.RadioButton()
        Me.optPyr5 = New System.Windows.Forms.RadioButton()
        Me.optPyr13 = New System.Windows.Forms.RadioButton()
        Me.optWedge6 = New System.Windows.Forms.RadioButton()
        Me.optWedge15 = New System.Windows.Forms.RadioButton()
        Me.optHex8 = New System.Windows.Forms.RadioButton()
        Me.optHex20 = New System.Windows.Forms.RadioButton()
        Me.lblTypeName = New System.Windows.Forms.Label()
        Me.txtTypeName = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpShape.SuspendLayout()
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
        Me.cboNS.Size = New System.Drawing.Size(298, 23)
        Me.cboNS.TabIndex = 0
        '
        'grpShape
        '
        Me.grpShape.Controls.Add(Me.optLine2)
        Me.grpShape.Controls.Add(Me.optLine3)
        Me.grpShape.Controls.Add(Me.optTri3)
        Me.grpShape.Controls.Add(Me.optTri6)
        Me.grpShape.Controls.Add(Me.optQuad4)
        Me.grpShape.Controls.Add(Me.optQuad8)
        Me.grpShape.Controls.Add(Me.optTet4)
        Me.grpShape.Controls.Add(Me.optTet10)
        Me.grpShape.Controls.Add(Me.optPyr5)
        Me.grpShape.Controls.Add(Me.optPyr13)
        Me.grpShape.Controls.Add(Me.optWedge6)
        Me.grpShape.Controls.Add(Me.optWedge15)
        Me.grpShape.Controls.Add(Me.optHex8)
        Me.grpShape.Controls.Add(Me.optHex20)
        Me.grpShape.Location = New System.Drawing.Point(12, 44)
        Me.grpShape.Name = "grpShape"
        Me.grpShape.Size = New System.Drawing.Size(396, 150)
        Me.grpShape.TabIndex = 1
        Me.grpShape.Text = "For elements of this shape"
        '
        'optLine2
        '
        Me.optLine2.Checked = True
        Me.optLine2.AutoSize = True
        Me.optLine2.Location = New System.Drawing.Point(10, 20)
        Me.optLine2.Name = "optLine2"
        Me.optLine2.TabIndex = 2
        Me.optLine2.Text = "Line2"
        '
        'optLine3
        '
        Me.optLine3.AutoSize = True
        Me.optLine3.Location = New System.Drawing.Point(10, 44)
        Me.optLine3.Name = "optLine3"
        Me.optLine3.TabIndex = 3
        Me.optLine3.Text = "Line3"
        '
        'optTri3
        '
        Me.optTri3.AutoSize = True
        Me.optTri3.Location = New System.Drawing.Point(100, 20)
        Me.optTri3.Name = "optTri3"
        Me.optTri3.TabIndex = 4
        Me.optTri3.Text = "Tri3"
        '
        'optTri6
        '
        Me.optTri6.AutoSize = True
        Me.optTri6.Location = New System.Drawing.Point(100, 44)
        Me.optTri6.Name = "optTri6"
        Me.optTri6.TabIndex = 5
        Me.optTri6.Text = "Tri6"
        '
        'optQuad4
        '
        Me.optQuad4.AutoSize = True
        Me.optQuad4.Location = New System.Drawing.Point(100, 68)
        Me.optQuad4.Name = "optQuad4"
        Me.optQuad4.TabIndex = 6
        Me.optQuad4.Text = "Quad4"
        '
        'optQuad8
        '
        Me.optQuad8.AutoSize = True
        Me.optQuad8.Location = New System.Drawing.Point(100, 92)
        Me.optQuad8.Name = "optQuad8"
        Me.optQuad8.TabIndex = 7
        Me.optQuad8.Text = "Quad8"
        '
        'optTet4
        '
        Me.optTet4.AutoSize = True
        Me.optTet4.Location = New System.Drawing.Point(190, 20)
        Me.optTet4.Name = "optTet4"
        Me.optTet4.TabIndex = 8
        Me.optTet4.Text = "Tet4"
        '
        'optTet10
        '
        Me.optTet10.AutoSize = True
        Me.optTet10.Location = New System.Drawing.Point(190, 44)
        Me.optTet10.Name = "optTet10"
        Me.optTet10.TabIndex = 9
        Me.optTet10.Text = "Tet10"
        '
        'optPyr5
        '
        Me.optPyr5.AutoSize = True
        Me.optPyr5.Location = New System.Drawing.Point(190, 68)
        Me.optPyr5.Name = "optPyr5"
        Me.optPyr5.TabIndex = 10
        Me.optPyr5.Text = "Pyr5"
        '
        'optPyr13
        '
        Me.optPyr13.AutoSize = True
        Me.optPyr13.Location = New System.Drawing.Point(190, 92)
        Me.optPyr13.Name = "optPyr13"
        Me.optPyr13.TabIndex = 11
        Me.optPyr13.Text = "Pyr13"
        '
        'optWedge6
        '
        Me.optWedge6.AutoSize = True
        Me.optWedge6.Location = New System.Drawing.Point(280, 20)
        Me.optWedge6.Name = "optWedge6"
        Me.optWedge6.TabIndex = 12
        Me.optWedge6.Text = "Wedge6"
        '
        'optWedge15
        '
        Me.optWedge15.AutoSize = True
        Me.optWedge15.Location = New System.Drawing.Point(280, 44)
        Me.optWedge15.Name = "optWedge15"
        Me.optWedge15.TabIndex = 13
        Me.optWedge15.Text = "Wedge15"
        '
        'optHex8
        '
        Me.optHex8.AutoSize = True
        Me.optHex8.Location = New System.Drawing.Point(280, 68)
        Me.optHex8.Name = "optHex8"
        Me.optHex8.TabIndex = 14
        Me.optHex8.Text = "Hex8"
        '
        'optHex20
        '
        Me.optHex20.AutoSize = True
        Me.optHex20.Location = New System.Drawing.Point(280, 92)
        Me.optHex20.Name = "optHex20"
        Me.optHex20.TabIndex = 15
        Me.optHex20.Text = "Hex20"
        '
        'lblTypeName
        '
        Me.lblTypeName.AutoSize = True
        Me.lblTypeName.Location = New System.Drawing.Point(12, 210)
        Me.lblTypeName.Name = "lblTypeName"
        Me.lblTypeName.Text = "CCX element type"
        '
        'txtTypeName
        '
        Me.txtTypeName.Location = New System.Drawing.Point(130, 206)
        Me.txtTypeName.Name = "txtTypeName"
        Me.txtTypeName.Size = New System.Drawing.Size(150, 21)
        Me.txtTypeName.TabIndex = 16
        Me.txtTypeName.Text = ""
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(254, 264)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(335, 264)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmCustomElementType
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(420, 300)
        Me.Controls.Add(Me.lblNS)
        Me.Controls.Add(Me.cboNS)
        Me.Controls.Add(Me.grpShape)
        Me.Controls.Add(Me.lblTypeName)
        Me.Controls.Add(Me.txtTypeName)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "frmCustomElementType"
        Me.ShowIcon = False
        Me.Text = "Custom element type"
        Me.grpShape.ResumeLayout(False)
        Me.grpShape.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNS As System.Windows.Forms.Label
    Friend WithEvents cboNS As System.Windows.Forms.ComboBox
    Friend WithEvents grpShape As System.Windows.Forms.GroupBox
    Friend WithEvents optLine2 As System.Windows.Forms.RadioButton
    Friend WithEvents optLine3 As System.Windows.Forms.RadioButton
    Friend WithEvents optTri3 As System.Windows.Forms.RadioButton
    Friend WithEvents optTri6 As System.Windows.Forms.RadioButton
    Friend WithEvents optQuad4 As System.Windows.Forms.RadioButton
    Friend WithEvents optQuad8 As System.Windows.Forms.RadioButton
    Friend WithEvents optTet4 As System.Windows.Forms.RadioButton
    Friend WithEvents optTet10 As System.Windows.Forms.RadioButton
    Friend WithEvents optPyr5 As System.Windows.Forms.RadioButton
    Friend WithEvents optPyr13 As System.Windows.Forms.RadioButton
    Friend WithEvents optWedge6 As System.Windows.Forms.RadioButton
    Friend WithEvents optWedge15 As System.Windows.Forms.RadioButton
    Friend WithEvents optHex8 As System.Windows.Forms.RadioButton
    Friend WithEvents optHex20 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTypeName As System.Windows.Forms.Label
    Friend WithEvents txtTypeName As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
