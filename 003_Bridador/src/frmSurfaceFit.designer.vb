<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSurfaceFit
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.optSphere = New System.Windows.Forms.RadioButton
        Me.optCylinder = New System.Windows.Forms.RadioButton
        Me.optCone = New System.Windows.Forms.RadioButton
        Me.txtCenterX = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtCenterY = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtCenterZ = New System.Windows.Forms.TextBox
        Me.lblRadiusAngle = New System.Windows.Forms.Label
        Me.txtRadiusAngle = New System.Windows.Forms.TextBox
        Me.optAxisX = New System.Windows.Forms.RadioButton
        Me.optAxisY = New System.Windows.Forms.RadioButton
        Me.optAxisZ = New System.Windows.Forms.RadioButton
        Me.optMoveZ = New System.Windows.Forms.RadioButton
        Me.optMoveRadial = New System.Windows.Forms.RadioButton
        Me.grpDirection = New System.Windows.Forms.GroupBox
        Me.grpAxis = New System.Windows.Forms.GroupBox
        Me.grpCenterVertex = New System.Windows.Forms.GroupBox
        Me.txtCrownRadius = New System.Windows.Forms.TextBox
        Me.lblCrownRadius = New System.Windows.Forms.Label
        Me.txtKnuckleRadius = New System.Windows.Forms.TextBox
        Me.lblKnuckleRadius = New System.Windows.Forms.Label
        Me.optTorispherical = New System.Windows.Forms.RadioButton
        Me.grpDirection.SuspendLayout()
        Me.grpAxis.SuspendLayout()
        Me.grpCenterVertex.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(343, 289)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 16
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
        Me.cmdOK.Location = New System.Drawing.Point(255, 289)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'optSphere
        '
        Me.optSphere.AutoSize = True
        Me.optSphere.Location = New System.Drawing.Point(12, 12)
        Me.optSphere.Name = "optSphere"
        Me.optSphere.Size = New System.Drawing.Size(65, 19)
        Me.optSphere.TabIndex = 0
        Me.optSphere.Text = "Sphere"
        Me.optSphere.UseVisualStyleBackColor = True
        '
        'optCylinder
        '
        Me.optCylinder.AutoSize = True
        Me.optCylinder.Checked = True
        Me.optCylinder.Location = New System.Drawing.Point(263, 12)
        Me.optCylinder.Name = "optCylinder"
        Me.optCylinder.Size = New System.Drawing.Size(70, 19)
        Me.optCylinder.TabIndex = 1
        Me.optCylinder.TabStop = True
        Me.optCylinder.Text = "Cylinder"
        Me.optCylinder.UseVisualStyleBackColor = True
        '
        'optCone
        '
        Me.optCone.AutoSize = True
        Me.optCone.Location = New System.Drawing.Point(361, 12)
        Me.optCone.Name = "optCone"
        Me.optCone.Size = New System.Drawing.Size(55, 19)
        Me.optCone.TabIndex = 2
        Me.optCone.Text = "Cone"
        Me.optCone.UseVisualStyleBackColor = True
        '
        'txtCenterX
        '
        Me.txtCenterX.Location = New System.Drawing.Point(139, 20)
        Me.txtCenterX.Name = "txtCenterX"
        Me.txtCenterX.Size = New System.Drawing.Size(232, 21)
        Me.txtCenterX.TabIndex = 4
        Me.txtCenterX.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 15)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "X"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 15)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Y"
        '
        'txtCenterY
        '
        Me.txtCenterY.Location = New System.Drawing.Point(139, 47)
        Me.txtCenterY.Name = "txtCenterY"
        Me.txtCenterY.Size = New System.Drawing.Size(232, 21)
        Me.txtCenterY.TabIndex = 5
        Me.txtCenterY.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 15)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Z"
        '
        'txtCenterZ
        '
        Me.txtCenterZ.Location = New System.Drawing.Point(139, 74)
        Me.txtCenterZ.Name = "txtCenterZ"
        Me.txtCenterZ.Size = New System.Drawing.Size(232, 21)
        Me.txtCenterZ.TabIndex = 6
        Me.txtCenterZ.Visible = False
        '
        'lblRadiusAngle
        '
        Me.lblRadiusAngle.AutoSize = True
        Me.lblRadiusAngle.Location = New System.Drawing.Point(12, 150)
        Me.lblRadiusAngle.Name = "lblRadiusAngle"
        Me.lblRadiusAngle.Size = New System.Drawing.Size(14, 15)
        Me.lblRadiusAngle.TabIndex = 22
        Me.lblRadiusAngle.Text = "#"
        '
        'txtRadiusAngle
        '
        Me.txtRadiusAngle.Location = New System.Drawing.Point(151, 147)
        Me.txtRadiusAngle.Name = "txtRadiusAngle"
        Me.txtRadiusAngle.Size = New System.Drawing.Size(232, 21)
        Me.txtRadiusAngle.TabIndex = 7
        Me.txtRadiusAngle.Visible = False
        '
        'optAxisX
        '
        Me.optAxisX.AutoSize = True
        Me.optAxisX.Location = New System.Drawing.Point(21, 20)
        Me.optAxisX.Name = "optAxisX"
        Me.optAxisX.Size = New System.Drawing.Size(32, 19)
        Me.optAxisX.TabIndex = 9
        Me.optAxisX.Text = "X"
        Me.optAxisX.UseVisualStyleBackColor = True
        '
        'optAxisY
        '
        Me.optAxisY.AutoSize = True
        Me.optAxisY.Location = New System.Drawing.Point(79, 20)
        Me.optAxisY.Name = "optAxisY"
        Me.optAxisY.Size = New System.Drawing.Size(32, 19)
        Me.optAxisY.TabIndex = 10
        Me.optAxisY.Text = "Y"
        Me.optAxisY.UseVisualStyleBackColor = True
        '
        'optAxisZ
        '
        Me.optAxisZ.AutoSize = True
        Me.optAxisZ.Checked = True
        Me.optAxisZ.Location = New System.Drawing.Point(139, 20)
        Me.optAxisZ.Name = "optAxisZ"
        Me.optAxisZ.Size = New System.Drawing.Size(32, 19)
        Me.optAxisZ.TabIndex = 11
        Me.optAxisZ.TabStop = True
        Me.optAxisZ.Text = "Z"
        Me.optAxisZ.UseVisualStyleBackColor = True
        '
        'optMoveZ
        '
        Me.optMoveZ.AutoSize = True
        Me.optMoveZ.Location = New System.Drawing.Point(34, 20)
        Me.optMoveZ.Name = "optMoveZ"
        Me.optMoveZ.Size = New System.Drawing.Size(32, 19)
        Me.optMoveZ.TabIndex = 13
        Me.optMoveZ.Text = "Z"
        Me.optMoveZ.UseVisualStyleBackColor = True
        '
        'optMoveRadial
        '
        Me.optMoveRadial.AutoSize = True
        Me.optMoveRadial.Checked = True
        Me.optMoveRadial.Location = New System.Drawing.Point(101, 20)
        Me.optMoveRadial.Name = "optMoveRadial"
        Me.optMoveRadial.Size = New System.Drawing.Size(61, 19)
        Me.optMoveRadial.TabIndex = 14
        Me.optMoveRadial.TabStop = True
        Me.optMoveRadial.Text = "Radial"
        Me.optMoveRadial.UseVisualStyleBackColor = True
        '
        'grpDirection
        '
        Me.grpDirection.Controls.Add(Me.optMoveRadial)
        Me.grpDirection.Controls.Add(Me.optMoveZ)
        Me.grpDirection.Location = New System.Drawing.Point(221, 228)
        Me.grpDirection.Name = "grpDirection"
        Me.grpDirection.Size = New System.Drawing.Size(195, 55)
        Me.grpDirection.TabIndex = 12
        Me.grpDirection.TabStop = False
        Me.grpDirection.Text = "Direction to move nodes"
        '
        'grpAxis
        '
        Me.grpAxis.Controls.Add(Me.optAxisZ)
        Me.grpAxis.Controls.Add(Me.optAxisY)
        Me.grpAxis.Controls.Add(Me.optAxisX)
        Me.grpAxis.Location = New System.Drawing.Point(12, 228)
        Me.grpAxis.Name = "grpAxis"
        Me.grpAxis.Size = New System.Drawing.Size(203, 55)
        Me.grpAxis.TabIndex = 8
        Me.grpAxis.TabStop = False
        Me.grpAxis.Text = "Axis"
        '
        'grpCenterVertex
        '
        Me.grpCenterVertex.Controls.Add(Me.txtCenterX)
        Me.grpCenterVertex.Controls.Add(Me.Label1)
        Me.grpCenterVertex.Controls.Add(Me.txtCenterY)
        Me.grpCenterVertex.Controls.Add(Me.Label3)
        Me.grpCenterVertex.Controls.Add(Me.txtCenterZ)
        Me.grpCenterVertex.Controls.Add(Me.Label4)
        Me.grpCenterVertex.Location = New System.Drawing.Point(12, 37)
        Me.grpCenterVertex.Name = "grpCenterVertex"
        Me.grpCenterVertex.Size = New System.Drawing.Size(404, 104)
        Me.grpCenterVertex.TabIndex = 3
        Me.grpCenterVertex.TabStop = False
        Me.grpCenterVertex.Text = "#"
        '
        'txtCrownRadius
        '
        Me.txtCrownRadius.Location = New System.Drawing.Point(151, 174)
        Me.txtCrownRadius.Name = "txtCrownRadius"
        Me.txtCrownRadius.Size = New System.Drawing.Size(232, 21)
        Me.txtCrownRadius.TabIndex = 23
        Me.txtCrownRadius.Visible = False
        '
        'lblCrownRadius
        '
        Me.lblCrownRadius.AutoSize = True
        Me.lblCrownRadius.Location = New System.Drawing.Point(12, 177)
        Me.lblCrownRadius.Name = "lblCrownRadius"
        Me.lblCrownRadius.Size = New System.Drawing.Size(81, 15)
        Me.lblCrownRadius.TabIndex = 24
        Me.lblCrownRadius.Text = "Crown radius"
        '
        'txtKnuckleRadius
        '
        Me.txtKnuckleRadius.Location = New System.Drawing.Point(151, 201)
        Me.txtKnuckleRadius.Name = "txtKnuckleRadius"
        Me.txtKnuckleRadius.Size = New System.Drawing.Size(232, 21)
        Me.txtKnuckleRadius.TabIndex = 25
        Me.txtKnuckleRadius.Visible = False
        '
        'lblKnuckleRadius
        '
        Me.lblKnuckleRadius.AutoSize = True
        Me.lblKnuckleRadius.Location = New System.Drawing.Point(12, 204)
        Me.lblKnuckleRadius.Name = "lblKnuckleRadius"
        Me.lblKnuckleRadius.Size = New System.Drawing.Size(89, 15)
        Me.lblKnuckleRadius.TabIndex = 26
        Me.lblKnuckleRadius.Text = "Knuckle radius"
        '
        'optTorispherical
        '
        Me.optTorispherical.AutoSize = True
        Me.optTorispherical.Location = New System.Drawing.Point(101, 12)
        Me.optTorispherical.Name = "optTorispherical"
        Me.optTorispherical.Size = New System.Drawing.Size(131, 19)
        Me.optTorispherical.TabIndex = 27
        Me.optTorispherical.Text = "Torispherical dome"
        Me.optTorispherical.UseVisualStyleBackColor = True
        '
        'frmSurfaceFit
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(430, 326)
        Me.Controls.Add(Me.optTorispherical)
        Me.Controls.Add(Me.txtKnuckleRadius)
        Me.Controls.Add(Me.lblKnuckleRadius)
        Me.Controls.Add(Me.grpDirection)
        Me.Controls.Add(Me.txtCrownRadius)
        Me.Controls.Add(Me.lblCrownRadius)
        Me.Controls.Add(Me.grpCenterVertex)
        Me.Controls.Add(Me.grpAxis)
        Me.Controls.Add(Me.txtRadiusAngle)
        Me.Controls.Add(Me.lblRadiusAngle)
        Me.Controls.Add(Me.optCone)
        Me.Controls.Add(Me.optCylinder)
        Me.Controls.Add(Me.optSphere)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSurfaceFit"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Fit To Curved Surface"
        Me.grpDirection.ResumeLayout(False)
        Me.grpDirection.PerformLayout()
        Me.grpAxis.ResumeLayout(False)
        Me.grpAxis.PerformLayout()
        Me.grpCenterVertex.ResumeLayout(False)
        Me.grpCenterVertex.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents optSphere As System.Windows.Forms.RadioButton
    Friend WithEvents optCylinder As System.Windows.Forms.RadioButton
    Friend WithEvents optCone As System.Windows.Forms.RadioButton
    Friend WithEvents txtCenterX As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCenterY As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCenterZ As System.Windows.Forms.TextBox
    Friend WithEvents lblRadiusAngle As System.Windows.Forms.Label
    Friend WithEvents txtRadiusAngle As System.Windows.Forms.TextBox
    Friend WithEvents optAxisZ As System.Windows.Forms.RadioButton
    Friend WithEvents optAxisY As System.Windows.Forms.RadioButton
    Friend WithEvents optAxisX As System.Windows.Forms.RadioButton
    Friend WithEvents optMoveZ As System.Windows.Forms.RadioButton
    Friend WithEvents optMoveRadial As System.Windows.Forms.RadioButton
    Friend WithEvents grpDirection As System.Windows.Forms.GroupBox
    Friend WithEvents grpAxis As System.Windows.Forms.GroupBox
    Friend WithEvents grpCenterVertex As System.Windows.Forms.GroupBox
    Friend WithEvents txtCrownRadius As System.Windows.Forms.TextBox
    Friend WithEvents lblCrownRadius As System.Windows.Forms.Label
    Friend WithEvents txtKnuckleRadius As System.Windows.Forms.TextBox
    Friend WithEvents lblKnuckleRadius As System.Windows.Forms.Label
    Friend WithEvents optTorispherical As System.Windows.Forms.RadioButton
End Class
