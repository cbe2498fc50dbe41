Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Me.PictureBox56.Size = New System.Drawing.Size(21, 15)
        Me.PictureBox56.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox56.TabIndex = 357
        Me.PictureBox56.TabStop = False
        '
        'txtMooneyRivlinD1
        '
        Me.txtMooneyRivlinD1.Location = New System.Drawing.Point(196, 67)
        Me.txtMooneyRivlinD1.Name = "txtMooneyRivlinD1"
        Me.txtMooneyRivlinD1.Size = New System.Drawing.Size(232, 21)
        Me.txtMooneyRivlinD1.TabIndex = 67
        Me.txtMooneyRivlinD1.Visible = False
        '
        'txtMooneyRivlinC01
        '
        Me.txtMooneyRivlinC01.Location = New System.Drawing.Point(196, 41)
        Me.txtMooneyRivlinC01.Name = "txtMooneyRivlinC01"
        Me.txtMooneyRivlinC01.Size = New System.Drawing.Size(232, 21)
        Me.txtMooneyRivlinC01.TabIndex = 64
        Me.txtMooneyRivlinC01.Visible = False
        '
        'txtMooneyRivlinC10
        '
        Me.txtMooneyRivlinC10.Location = New System.Drawing.Point(196, 14)
        Me.txtMooneyRivlinC10.Name = "txtMooneyRivlinC10"
        Me.txtMooneyRivlinC10.Size = New System.Drawing.Size(232, 21)
        Me.txtMooneyRivlinC10.TabIndex = 62
        Me.txtMooneyRivlinC10.Visible = False
        '
        'TabPageDensity
        '
        Me.TabPageDensity.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageDensity.Controls.Add(Me.LblMass2)
        Me.TabPageDensity.Controls.Add(Me.LblMass1)
        Me.TabPageDensity.Controls.Add(Me.GrpDensityMass)
        Me.TabPageDensity.Controls.Add(Me.RdoMass)
        Me.TabPageDensity.Controls.Add(Me.rdoDensitySimple)
        Me.TabPageDensity.Controls.Add(Me.rdoDensityNone)
        Me.TabPageDensity.Controls.Add(Me.grpDensitySimple)
        Me.TabPageDensity.Location = New System.Drawing.Point(4, 24)
        Me.TabPageDensity.Name = "TabPageDensity"
        Me.TabPageDensity.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDensity.Size = New System.Drawing.Size(759, 338)
        Me.TabPageDensity.TabIndex = 8
        Me.TabPageDensity.Text = "Density"
        '
        'LblMass2
        '
        Me.LblMass2.AutoSize = True
        Me.LblMass2.Location = New System.Drawing.Point(67, 75)
        Me.LblMass2.Name = "LblMass2"
        Me.LblMass2.Size = New System.Drawing.Size(108, 15)
        Me.LblMass2.TabIndex = 285
        Me.LblMass2.Text = "and 6 DOF spring)"
        '
        'LblMass1
        '
        Me.LblMass1.AutoSize = True
        Me.LblMass1.Location = New System.Drawing.Point(67, 58)
        Me.LblMass1.Name = "LblMass1"
        Me.LblMass1.Size = New System.Drawing.Size(194, 15)
        Me.LblMass1.TabIndex = 284
        Me.LblMass1.Text = "(for OpenRadioss spring, damper,"
        '
        'GrpDensityMass
        '
        Me.GrpDensityMass.BackColor = System.Drawing.SystemColors.Control
        Me.GrpDensityMass.Controls.Add(Me.Label126)
        Me.GrpDensityMass.Controls.Add(Me.TxtRotationalInertia)
        Me.GrpDensityMass.Controls.Add(Me.Label125)
        Me.GrpDensityMass.Controls.Add(Me.TxtMass)
        Me.GrpDensityMass.Controls.Add(Me.Label117)
        Me.GrpDensityMass.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrpDensityMass.Location = New System.Drawing.Point(277, 6)
        Me.GrpDensityMass.Name = "GrpDensityMass"
        Me.GrpDensityMass.Padding = New System.Windows.Forms.Padding(0)
        Me.GrpDensityMass.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GrpDensityMass.Size = New System.Drawing.Size(476, 90)
        Me.GrpDensityMass.TabIndex = 166
        Me.GrpDensityMass.TabStop = False
        '
        'Label126
        '
        Me.Label126.AutoSize = True
        Me.Label126.Location = New System.Drawing.Point(6, 62)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(105, 15)
        Me.Label126.TabIndex = 283
        Me.Label126.Text = "(for 6 DOF spring)"
        '
        'TxtRotationalInertia
        '
        Me.TxtRotationalInertia.Location = New System.Drawing.Point(196, 41)
        Me.TxtRotationalInertia.Name = "TxtRotationalInertia"
        Me.TxtRotationalInertia.Size = New System.Drawing.Size(232, 21)
        Me.TxtRotationalInertia.TabIndex = 111
        Me.TxtRotationalInertia.Visible = False
        '
        'Label125
        '
        Me.Label125.AutoSize = True
        Me.Label125.Location = New System.Drawing.Point(6, 44)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(100, 15)
        Me.Label125.TabIndex = 282
        Me.Label125.Text = "Rotational inertia"
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtMass
        '
        Me.TxtMass.Location = New System.Drawing.Point(196, 14)
        Me.TxtMass.Name = "TxtMass"
        Me.TxtMass.Size = New System.Drawing.Size(232, 21)
        Me.TxtMass.TabIndex = 110
        Me.TxtMass.Visible = False
        '
        'Label117
        '
        Me.Label117.AutoSize = True
        Me.Label117.Location = New System.Drawing.Point(6, 17)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(37, 15)
        Me.Label117.TabIndex = 280
        Me.Label117.Text = "Mass"
        Me.Label117.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RdoMass
        '
        Me.RdoMass.AutoSize = True
        Me.RdoMass.Location = New System.Drawing.Point(6, 56)
        Me.RdoMass.Name = "RdoMass"
        Me.RdoMass.Size = New System.Drawing.Size(55, 19)
        Me.RdoMass.TabIndex = 102
        Me.RdoMass.Text = "Mass"
        Me.RdoMass.UseVisualStyleBackColor = True
        '
        'rdoDensitySimple
        '
        Me.rdoDensitySimple.AutoSize = True
        Me.rdoDensitySimple.Location = New System.Drawing.Point(6, 31)
        Me.rdoDensitySimple.Name = "rdoDensitySimple"
        Me.rdoDensitySimple.Size = New System.Drawing.Size(66, 19)
        Me.rdoDensitySimple.TabIndex = 101
        Me.rdoDensitySimple.Text = "Density"
        Me.rdoDensitySimple.UseVisualStyleBackColor = True
        '
        'rdoDensityNone
        '
        Me.rdoDensityNone.AutoSize = True
        Me.rdoDensityNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoDensityNone.Name = "rdoDensityNone"
        Me.rdoDensityNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoDensityNone.TabIndex = 100
        Me.rdoDensityNone.Text = "None"
        Me.rdoDensityNone.UseVisualStyleBackColor = True
        '
        'grpDensitySimple
        '
        Me.grpDensitySimple.BackColor = System.Drawing.SystemColors.Control
        Me.grpDensitySimple.Controls.Add(Me.txtDensitySimple)
        Me.grpDensitySimple.Controls.Add(Me.Label43)
        Me.grpDensitySimple.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDensitySimple.Location = New System.Drawing.Point(277, 6)
        Me.grpDensitySimple.Name = "grpDensitySimple"
        Me.grpDensitySimple.Padding = New System.Windows.Forms.Padding(0)
        Me.grpDensitySimple.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpDensitySimple.Size = New System.Drawing.Size(476, 48)
        Me.grpDensitySimple.TabIndex = 162
        Me.grpDensitySimple.TabStop = False
        '
        'txtDensitySimple
        '
        Me.txtDensitySimple.Location = New System.Drawing.Point(196, 14)
        Me.txtDensitySimple.Name = "txtDensitySimple"
        Me.txtDensitySimple.Size = New System.Drawing.Size(232, 21)
        Me.txtDensitySimple.TabIndex = 110
        Me.txtDensitySimple.Visible = False
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(6, 17)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(48, 15)
        Me.Label43.TabIndex = 280
        Me.Label43.Text = "Density"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPagePlastic
        '
        Me.TabPagePlastic.BackColor = System.Drawing.SystemColors.Control
        Me.TabPagePlastic.Controls.Add(Me.RdoPlasticKinematicCurve)
        Me.TabPagePlastic.Controls.Add(Me.RdoPlasticIsotropicCurve)
        Me.TabPagePlastic.Controls.Add(Me.rdoPlasticRambergOsgood)
        Me.TabPagePlastic.Controls.Add(Me.rdoPlasticBilinearKinematic)
        Me.TabPagePlastic.Controls.Add(Me.rdoPlasticBilinearIsotropic)
        Me.TabPagePlastic.Controls.Add(Me.rdoPlasticNone)
        Me.TabPagePlastic.Controls.Add(Me.GrpPlasticHardeningCurve)
        Me.TabPagePlastic.Controls.Add(Me.grpBilinearIsotropic)
        Me.TabPagePlastic.Controls.Add(Me.grpRambergOsgood)
        Me.TabPagePlastic.Controls.Add(Me.grpBilinearKinematic)
        Me.TabPagePlastic.Location = New System.Drawing.Point(4, 24)
        Me.TabPagePlastic.Name = "TabPagePlastic"
        Me.TabPagePlastic.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPagePlastic.Size = New System.Drawing.Size(759, 338)
        Me.TabPagePlastic.TabIndex = 7
        Me.TabPagePlastic.Text = "Plastic"
        '
        'RdoPlasticKinematicCurve
        '
        Me.RdoPlasticKinematicCurve.AutoSize = True
        Me.RdoPlasticKinematicCurve.Location = New System.Drawing.Point(6, 106)
        Me.RdoPlasticKinematicCurve.Name = "RdoPlasticKinematicCurve"
        Me.RdoPlasticKinematicCurve.Size = New System.Drawing.Size(171, 19)
        Me.RdoPlasticKinematicCurve.TabIndex = 163
        Me.RdoPlasticKinematicCurve.Text = "Kinematic hardening curve"
        Me.RdoPlasticKinematicCurve.UseVisualStyleBackColor = True
        '
        'RdoPlasticIsotropicCurve
        '
        Me.RdoPlasticIsotropicCurve.AutoSize = True
        Me.RdoPlasticIsotropicCurve.Location = New System.Drawing.Point(6, 81)
        Me.RdoPlasticIsotropicCurve.Name = "RdoPlasticIsotropicCurve"
        Me.RdoPlasticIsotropicCurve.Size = New System.Drawing.Size(163, 19)
        Me.RdoPlasticIsotropicCurve.TabIndex = 162
        Me.RdoPlasticIsotropicCurve.Text = "Isotropic hardening curve"
        Me.RdoPlasticIsotropicCurve.UseVisualStyleBackColor = True
        '
        'rdoPlasticRambergOsgood
        '
        Me.rdoPlasticRambergOsgood.AutoSize = True
        Me.rdoPlasticRambergOsgood.Location = New System.Drawing.Point(6, 131)
        Me.rdoPlasticRambergOsgood.Name = "rdoPlasticRambergOsgood"
        Me.rdoPlasticRambergOsgood.Size = New System.Drawing.Size(125, 19)
        Me.rdoPlasticRambergOsgood.TabIndex = 164
        Me.rdoPlasticRambergOsgood.Text = "Ramberg-Osgood"
        Me.rdoPlasticRambergOsgood.UseVisualStyleBackColor = True
        '
        'rdoPlasticBilinearKinematic
        '
        Me.rdoPlasticBilinearKinematic.AutoSize = True
        Me.rdoPlasticBilinearKinematic.Location = New System.Drawing.Point(6, 56)
        Me.rdoPlasticBilinearKinematic.Name = "rdoPlasticBilinearKinematic"
        Me.rdoPlasticBilinearKinematic.Size = New System.Drawing.Size(182, 19)
        Me.rdoPlasticBilinearKinematic.TabIndex = 161
        Me.rdoPlasticBilinearKinematic.Text = "Bilinear kinematic hardening"
        Me.rdoPlasticBilinearKinematic.UseVisualStyleBackColor = True
        '
        'rdoPlasticBilinearIsotropic
        '
        Me.rdoPlasticBilinearIsotropic.AutoSize = True
        Me.rdoPlasticBilinearIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoPlasticBilinearIsotropic.Name = "rdoPlasticBilinearIsotropic"
        Me.rdoPlasticBilinearIsotropic.Size = New System.Drawing.Size(176, 19)
        Me.rdoPlasticBilinearIsotropic.TabIndex = 160
        Me.rdoPlasticBilinearIsotropic.Text = "Bilinear isotropic hardening"
        Me.rdoPlasticBilinearIsotropic.UseVisualStyleBackColor = True
        '
        'rdoPlasticNone
        '
        Me.rdoPlasticNone.AutoSize = True
        Me.rdoPlasticNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoPlasticNone.Name = "rdoPlasticNone"
        Me.rdoPlasticNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoPlasticNone.TabIndex = 159
        Me.rdoPlasticNone.Text = "None"
        Me.rdoPlasticNone.UseVisualStyleBackColor = True
        '
        'GrpPlasticHardeningCurve
        '
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.Label114)
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.TxtPlasticYoungsModulus)
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.Label105)
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.Label107)
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.Label113)
        Me.GrpPlasticHardeningCurve.Controls.Add(Me.GroupBox6)
        Me.GrpPlasticHardeningCurve.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GrpPlasticHardeningCurve.Location = New System.Drawing.Point(277, 6)
        Me.GrpPlasticHardeningCurve.Name = "GrpPlasticHardeningCurve"
        Me.GrpPlasticHardeningCurve.Size = New System.Drawing.Size(476, 325)
        Me.GrpPlasticHardeningCurve.TabIndex = 166
        Me.GrpPlasticHardeningCurve.TabStop = False
        '
        'Label114
        '
        Me.Label114.AutoSize = True
        Me.Label114.Location = New System.Drawing.Point(6, 38)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(281, 15)
        Me.Label114.TabIndex = 287
        Me.Label114.Text = "The first two points define the linear elastic region."
        '
        'TxtPlasticYoungsModulus
        '
        Me.TxtPlasticYoungsModulus.Location = New System.Drawing.Point(196, 294)
        Me.TxtPlasticYoungsModulus.Name = "TxtPlasticYoungsModulus"
        Me.TxtPlasticYoungsModulus.Size = New System.Drawing.Size(232, 21)
        Me.TxtPlasticYoungsModulus.TabIndex = 285
        Me.TxtPlasticYoungsModulus.Visible = False
        '
        'Label105
        '
        Me.Label105.AutoSize = True
        Me.Label105.Location = New System.Drawing.Point(6, 297)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(102, 15)
        Me.Label105.TabIndex = 286
        Me.Label105.Text = "Young's modulus"
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label107
        '
        Me.Label107.AutoSize = True
        Me.Label107.Location = New System.Drawing.Point(6, 68)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(171, 15)
        Me.Label107.TabIndex = 1
        Me.Label107.Text = "Logarithmic strain, true stress"
        '
        'Label113
        '
        Me.Label113.AutoSize = True
        Me.Label113.Location = New System.Drawing.Point(6, 17)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(202, 15)
        Me.Label113.TabIndex = 0
        Me.Label113.Text = "Enter each data point on a new line."
        '
        'GroupBox6
        '
        Me.GroupBox6.Location = New System.Drawing.Point(9, 89)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(429, 165)
        Me.GroupBox6.TabIndex = 95
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "GroupBox6"
        Me.GroupBox6.Visible = False
        '
        'grpBilinearIsotropic
        '
        Me.grpBilinearIsotropic.Controls.Add(Me.Label92)
        Me.grpBilinearIsotropic.Controls.Add(Me.txtTangentModulusIsotropic)
        Me.grpBilinearIsotropic.Controls.Add(Me.txtYieldStrengthIsotropic)
        Me.grpBilinearIsotropic.Controls.Add(Me.Label97)
        Me.grpBilinearIsotropic.Location = New System.Drawing.Point(277, 6)
        Me.grpBilinearIsotropic.Name = "grpBilinearIsotropic"
        Me.grpBilinearIsotropic.Size = New System.Drawing.Size(476, 325)
        Me.grpBilinearIsotropic.TabIndex = 161
        Me.grpBilinearIsotropic.TabStop = False
        '
        'Label92
        '
        Me.Label92.AutoSize = True
        Me.Label92.Location = New System.Drawing.Point(6, 43)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(103, 15)
        Me.Label92.TabIndex = 286
        Me.Label92.Text = "Tangent modulus"
        Me.Label92.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTangentModulusIsotropic
        '
        Me.txtTangentModulusIsotropic.Location = New System.Drawing.Point(196, 41)
        Me.txtTangentModulusIsotropic.Name = "txtTangentModulusIsotropic"
        Me.txtTangentModulusIsotropic.Size = New System.Drawing.Size(232, 21)
        Me.txtTangentModulusIsotropic.TabIndex = 285
        Me.txtTangentModulusIsotropic.Visible = False
        '
        'txtYieldStrengthIsotropic
        '
        Me.txtYieldStrengthIsotropic.Location = New System.Drawing.Point(196, 14)
        Me.txtYieldStrengthIsotropic.Name = "txtYieldStrengthIsotropic"
        Me.txtYieldStrengthIsotropic.Size = New System.Drawing.Size(232, 21)
        Me.txtYieldStrengthIsotropic.TabIndex = 57
        Me.txtYieldStrengthIsotropic.Visible = False
        '
        'Label97
        '
        Me.Label97.AutoSize = True
        Me.Label97.Location = New System.Drawing.Point(6, 17)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(82, 15)
        Me.Label97.TabIndex = 284
        Me.Label97.Text = "Yield strength"
        Me.Label97.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpRambergOsgood
        '
        Me.grpRambergOsgood.Controls.Add(Me.Label116)
        Me.grpRambergOsgood.Controls.Add(Me.Label115)
        Me.grpRambergOsgood.Controls.Add(Me.Label99)
        Me.grpRambergOsgood.Controls.Add(Me.Label98)
        Me.grpRambergOsgood.Controls.Add(Me.PictureBox20)
        Me.grpRambergOsgood.Controls.Add(Me.PictureBox19)
        Me.grpRambergOsgood.Controls.Add(Me.PictureBox18)
        Me.grpRambergOsgood.Controls.Add(Me.PictureBox17)
        Me.grpRambergOsgood.Controls.Add(Me.txtRambergAlpha)
        Me.grpRambergOsgood.Controls.Add(Me.Label95)
        Me.grpRambergOsgood.Controls.Add(Me.txtRambergn)
        Me.grpRambergOsgood.Controls.Add(Me.txtRambergYieldStrength)
        Me.grpRambergOsgood.Controls.Add(Me.Label96)
        Me.grpRambergOsgood.Location = New System.Drawing.Point(277, 6)
        Me.grpRambergOsgood.Name = "grpRambergOsgood"
        Me.grpRambergOsgood.Size = New System.Drawing.Size(476, 325)
        Me.grpRambergOsgood.TabIndex = 165
        Me.grpRambergOsgood.TabStop = False
        '
        'Label116
        '
        Me.Label116.AutoSize = True
        Me.Label116.Location = New System.Drawing.Point(193, 194)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(89, 15)
        Me.Label116.TabIndex = 317
        Me.Label116.Text = "σ is true stress"
        '
        'Label115
        '
        Me.Label115.AutoSize = True
        Me.Label115.Location = New System.Drawing.Point(193, 179)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(123, 15)
        Me.Label115.TabIndex = 316
        Me.Label115.Text = "ϵ is logarithmic strain"
        '
        'Label99
        '
        Me.Label99.AutoSize = True
        Me.Label99.Location = New System.Drawing.Point(6, 101)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(214, 15)
        Me.Label99.TabIndex = 315
        Me.Label99.Text = "Use with isotropic linear elasticity only"
        Me.Label99.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label98
        '
        Me.Label98.AutoSize = True
        Me.Label98.Location = New System.Drawing.Point(6, 147)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(164, 15)
        Me.Label98.TabIndex = 314
        Me.Label98.Text = "1D stress-strain relationship"
        Me.Label98.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox20
        '
        Me.PictureBox20.Image = My.Resources.Resources.RambergOsgoodEquation
        Me.PictureBox20.Location = New System.Drawing.Point(196, 128)
        Me.PictureBox20.Name = "PictureBox20"
        Me.PictureBox20.Size = New System.Drawing.Size(180, 48)
        Me.PictureBox20.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox20.TabIndex = 313
        Me.PictureBox20.TabStop = False
        '
        'PictureBox19
        '
        Me.PictureBox19.Image = My.Resources.Resources.alpha
        Me.PictureBox19.Location = New System.Drawing.Point(180, 76)
        Me.PictureBox19.Name = "PictureBox19"
        Me.PictureBox19.Size = New System.Drawing.Size(10, 7)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox19.TabIndex = 312
        Me.PictureBox19.TabStop = False
        '
        'PictureBox18
        '
        Me.PictureBox18.Image = My.Resources.Resources.n
        Me.PictureBox18.Location = New System.Drawing.Point(180, 49)
        Me.PictureBox18.Name = "PictureBox18"
        Me.PictureBox18.Size = New System.Drawing.Size(10, 7)
        Me.PictureBox18.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox18.TabIndex = 311
        Me.PictureBox18.TabStop = False
        '
        'PictureBox17
        '
        Me.PictureBox17.Image = My.Resources.Resources.Sigma0
        Me.PictureBox17.Location = New System.Drawing.Point(175, 22)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(15, 9)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox17.TabIndex = 310
        Me.PictureBox17.TabStop = False
        '
        'txtRambergAlpha
        '
        Me.txtRambergAlpha.Location = New System.Drawing.Point(196, 68)
        Me.txtRambergAlpha.Name = "txtRambergAlpha"
        Me.txtRambergAlpha.Size = New System.Drawing.Size(232, 21)
        Me.txtRambergAlpha.TabIndex = 287
        Me.txtRambergAlpha.Visible = False
        '
        'Label95
        '
        Me.Label95.AutoSize = True
        Me.Label95.Location = New System.Drawing.Point(6, 44)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(58, 15)
        Me.Label95.TabIndex = 286
        Me.Label95.Text = "Exponent"
        Me.Label95.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRambergn
        '
        Me.txtRambergn.Location = New System.Drawing.Point(196, 41)
        Me.txtRambergn.Name = "txtRambergn"
        Me.txtRambergn.Size = New System.Drawing.Size(232, 21)
        Me.txtRambergn.TabIndex = 285
        Me.txtRambergn.Visible = False
        '
        'txtRambergYieldStrength
        '
        Me.txtRambergYieldStrength.Location = New System.Drawing.Point(196, 14)
        Me.txtRambergYieldStrength.Name = "txtRambergYieldStrength"
        Me.txtRambergYieldStrength.Size = New System.Drawing.Size(232, 21)
        Me.txtRambergYieldStrength.TabIndex = 57
        Me.txtRambergYieldStrength.Visible = False
        '
        'Label96
        '
        Me.Label96.AutoSize = True
        Me.Label96.Location = New System.Drawing.Point(6, 17)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(82, 15)
        Me.Label96.TabIndex = 284
        Me.Label96.Text = "Yield strength"
        Me.Label96.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpBilinearKinematic
        '
        Me.grpBilinearKinematic.Controls.Add(Me.Label93)
        Me.grpBilinearKinematic.Controls.Add(Me.txtTangentModulusKinematic)
        Me.grpBilinearKinematic.Controls.Add(Me.txtYieldStrengthKinematic)
        Me.grpBilinearKinematic.Controls.Add(Me.Label94)
        Me.grpBilinearKinematic.Location = New System.Drawing.Point(277, 6)
        Me.grpBilinearKinematic.Name = "grpBilinearKinematic"
        Me.grpBilinearKinematic.Size = New System.Drawing.Size(476, 325)
        Me.grpBilinearKinematic.TabIndex = 163
        Me.grpBilinearKinematic.TabStop = False
        '
        'Label93
        '
        Me.Label93.AutoSize = True
        Me.Label93.Location = New System.Drawing.Point(6, 43)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(103, 15)
        Me.Label93.TabIndex = 286
        Me.Label93.Text = "Tangent modulus"
        Me.Label93.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTangentModulusKinematic
        '
        Me.txtTangentModulusKinematic.Location = New System.Drawing.Point(196, 41)
        Me.txtTangentModulusKinematic.Name = "txtTangentModulusKinematic"
        Me.txtTangentModulusKinematic.Size = New System.Drawing.Size(232, 21)
        Me.txtTangentModulusKinematic.TabIndex = 285
        Me.txtTangentModulusKinematic.Visible = False
        '
        'txtYieldStrengthKinematic
        '
        Me.txtYieldStrengthKinematic.Location = New System.Drawing.Point(196, 14)
        Me.txtYieldStrengthKinematic.Name = "txtYieldStrengthKinematic"
        Me.txtYieldStrengthKinematic.Size = New System.Drawing.Size(232, 21)
        Me.txtYieldStrengthKinematic.TabIndex = 57
        Me.txtYieldStrengthKinematic.Visible = False
        '
        'Label94
        '
        Me.Label94.AutoSize = True
        Me.Label94.Location = New System.Drawing.Point(6, 17)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(82, 15)
        Me.Label94.TabIndex = 284
        Me.Label94.Text = "Yield strength"
        Me.Label94.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageThermal
        '
        Me.TabPageThermal.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageThermal.Controls.Add(Me.rdoThOrthotropicLocal)
        Me.TabPageThermal.Controls.Add(Me.rdoThermNone)
        Me.TabPageThermal.Controls.Add(Me.rdoThTempDep)
        Me.TabPageThermal.Controls.Add(Me.rdoThIsotropic)
        Me.TabPageThermal.Controls.Add(Me.grpThIsotropic)
        Me.TabPageThermal.Controls.Add(Me.grpThOrthotropicLocal)
        Me.TabPageThermal.Controls.Add(Me.grpThTempDep)
        Me.TabPageThermal.Location = New System.Drawing.Point(4, 24)
        Me.TabPageThermal.Name = "TabPageThermal"
        Me.TabPageThermal.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageThermal.Size = New System.Drawing.Size(759, 338)
        Me.TabPageThermal.TabIndex = 2
        Me.TabPageThermal.Text = "Thermal"
        '
        'rdoThOrthotropicLocal
        '
        Me.rdoThOrthotropicLocal.AutoSize = True
        Me.rdoThOrthotropicLocal.Location = New System.Drawing.Point(6, 56)
        Me.rdoThOrthotropicLocal.Name = "rdoThOrthotropicLocal"
        Me.rdoThOrthotropicLocal.Size = New System.Drawing.Size(85, 19)
        Me.rdoThOrthotropicLocal.TabIndex = 91
        Me.rdoThOrthotropicLocal.Text = "Orthotropic"
        Me.rdoThOrthotropicLocal.UseVisualStyleBackColor = True
        '
        'rdoThermNone
        '
        Me.rdoThermNone.AutoSize = True
        Me.rdoThermNone.Checked = True
        Me.rdoThermNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoThermNone.Name = "rdoThermNone"
        Me.rdoThermNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoThermNone.TabIndex = 89
        Me.rdoThermNone.TabStop = True
        Me.rdoThermNone.Text = "None"
        Me.rdoThermNone.UseVisualStyleBackColor = True
        '
        'rdoThTempDep
        '
        Me.rdoThTempDep.AutoSize = True
        Me.rdoThTempDep.Location = New System.Drawing.Point(6, 81)
        Me.rdoThTempDep.Name = "rdoThTempDep"
        Me.rdoThTempDep.Size = New System.Drawing.Size(157, 19)
        Me.rdoThTempDep.TabIndex = 92
        Me.rdoThTempDep.Text = "Temperature dependent"
        Me.rdoThTempDep.UseVisualStyleBackColor = True
        '
        'rdoThIsotropic
        '
        Me.rdoThIsotropic.AutoSize = True
        Me.rdoThIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoThIsotropic.Name = "rdoThIsotropic"
        Me.rdoThIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoThIsotropic.TabIndex = 90
        Me.rdoThIsotropic.Text = "Isotropic"
        Me.rdoThIsotropic.UseVisualStyleBackColor = True
        '
        'grpThIsotropic
        '
        Me.grpThIsotropic.Controls.Add(Me.txtSpecificHeatIso)
        Me.grpThIsotropic.Controls.Add(Me.Label110)
        Me.grpThIsotropic.Controls.Add(Me.txtThermalCond)
        Me.grpThIsotropic.Controls.Add(Me.Label109)
        Me.grpThIsotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThIsotropic.Location = New System.Drawing.Point(277, 6)
        Me.grpThIsotropic.Name = "grpThIsotropic"
        Me.grpThIsotropic.Size = New System.Drawing.Size(476, 325)
        Me.grpThIsotropic.TabIndex = 14
        Me.grpThIsotropic.TabStop = False
        '
        'txtSpecificHeatIso
        '
        Me.txtSpecificHeatIso.Location = New System.Drawing.Point(196, 41)
        Me.txtSpecificHeatIso.Name = "txtSpecificHeatIso"
        Me.txtSpecificHeatIso.Size = New System.Drawing.Size(232, 21)
        Me.txtSpecificHeatIso.TabIndex = 96
        Me.txtSpecificHeatIso.Visible = False
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(6, 44)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(99, 15)
        Me.Label110.TabIndex = 205
        Me.Label110.Text = "Specific heat (cₚ)"
        Me.Label110.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCond
        '
        Me.txtThermalCond.Location = New System.Drawing.Point(196, 14)
        Me.txtThermalCond.Name = "txtThermalCond"
        Me.txtThermalCond.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalCond.TabIndex = 95
        Me.txtThermalCond.Visible = False
        '
        'Label109
        '
        Me.Label109.AutoSize = True
        Me.Label109.Location = New System.Drawing.Point(6, 17)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(118, 15)
        Me.Label109.TabIndex = 203
        Me.Label109.Text = "Thermal conductivity"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpThOrthotropicLocal
        '
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondW)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondW)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtSpecificHeatOrth)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblSpecificHeatLocal)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondV)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondV)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondU)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondU)
        Me.grpThOrthotropicLocal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThOrthotropicLocal.Location = New System.Drawing.Point(277, 6)
        Me.grpThOrthotropicLocal.Name = "grpThOrthotropicLocal"
        Me.grpThOrthotropicLocal.Size = New System.Drawing.Size(476, 325)
        Me.grpThOrthotropicLocal.TabIndex = 151
        Me.grpThOrthotropicLocal.TabStop = False
        '
        'txtThermalCondW
        '
        Me.txtThermalCondW.Location = New System.Drawing.Point(196, 68)
        Me.txtThermalCondW.Name = "txtThermalCondW"
        Me.txtThermalCondW.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalCondW.TabIndex = 99
        Me.txtThermalCondW.Visible = False
        '
        'lblThermalCondW
        '
        Me.lblThermalCondW.AutoSize = True
        Me.lblThermalCondW.Location = New System.Drawing.Point(6, 71)
        Me.lblThermalCondW.Name = "lblThermalCondW"
        Me.lblThermalCondW.Size = New System.Drawing.Size(132, 15)
        Me.lblThermalCondW.TabIndex = 211
        Me.lblThermalCondW.Text = "Thermal conductivity W"
        Me.lblThermalCondW.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSpecificHeatOrth
        '
        Me.txtSpecificHeatOrth.Location = New System.Drawing.Point(196, 95)
        Me.txtSpecificHeatOrth.Name = "txtSpecificHeatOrth"
        Me.txtSpecificHeatOrth.Size = New System.Drawing.Size(232, 21)
        Me.txtSpecificHeatOrth.TabIndex = 100
        Me.txtSpecificHeatOrth.Visible = False
        '
        'lblSpecificHeatLocal
        '
        Me.lblSpecificHeatLocal.AutoSize = True
        Me.lblSpecificHeatLocal.Location = New System.Drawing.Point(6, 98)
        Me.lblSpecificHeatLocal.Name = "lblSpecificHeatLocal"
        Me.lblSpecificHeatLocal.Size = New System.Drawing.Size(77, 15)
        Me.lblSpecificHeatLocal.TabIndex = 209
        Me.lblSpecificHeatLocal.Text = "Specific heat"
        Me.lblSpecificHeatLocal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCondV
        '
        Me.txtThermalCondV.Location = New System.Drawing.Point(196, 41)
        Me.txtThermalCondV.Name = "txtThermalCondV"
        Me.txtThermalCondV.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalCondV.TabIndex = 98
        Me.txtThermalCondV.Visible = False
        '
        'lblThermalCondV
        '
        Me.lblThermalCondV.AutoSize = True
        Me.lblThermalCondV.Location = New System.Drawing.Point(6, 44)
        Me.lblThermalCondV.Name = "lblThermalCondV"
        Me.lblThermalCondV.Size = New System.Drawing.Size(128, 15)
        Me.lblThermalCondV.TabIndex = 205
        Me.lblThermalCondV.Text = "Thermal conductivity V"
        Me.lblThermalCondV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCondU
        '
        Me.txtThermalCondU.Location = New System.Drawing.Point(196, 14)
        Me.txtThermalCondU.Name = "txtThermalCondU"
        Me.txtThermalCondU.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalCondU.TabIndex = 97
        Me.txtThermalCondU.Visible = False
        '
        'lblThermalCondU
        '
        Me.lblThermalCondU.AutoSize = True
        Me.lblThermalCondU.Location = New System.Drawing.Point(6, 17)
        Me.lblThermalCondU.Name = "lblThermalCondU"
        Me.lblThermalCondU.Size = New System.Drawing.Size(130, 15)
        Me.lblThermalCondU.TabIndex = 203
        Me.lblThermalCondU.Text = "Thermal conductivity U"
        Me.lblThermalCondU.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpThTempDep
        '
        Me.grpThTempDep.Controls.Add(Me.lblTempDepCp)
        Me.grpThTempDep.Controls.Add(Me.Label152)
        Me.grpThTempDep.Controls.Add(Me.Label133)
        Me.grpThTempDep.Controls.Add(Me.GroupBox1)
        Me.grpThTempDep.Controls.Add(Me.GroupBox2)
        Me.grpThTempDep.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThTempDep.Location = New System.Drawing.Point(277, 6)
        Me.grpThTempDep.Name = "grpThTempDep"
        Me.grpThTempDep.Size = New System.Drawing.Size(476, 325)
        Me.grpThTempDep.TabIndex = 17
        Me.grpThTempDep.TabStop = False
        '
        'lblTempDepCp
        '
        Me.lblTempDepCp.AutoSize = True
        Me.lblTempDepCp.Location = New System.Drawing.Point(6, 185)
        Me.lblTempDepCp.Name = "lblTempDepCp"
        Me.lblTempDepCp.Size = New System.Drawing.Size(153, 15)
        Me.lblTempDepCp.TabIndex = 2
        Me.lblTempDepCp.Text = "Temperature, Specific heat"
        '
        'Label152
        '
        Me.Label152.AutoSize = True
        Me.Label152.Location = New System.Drawing.Point(6, 44)
        Me.Label152.Name = "Label152"
        Me.Label152.Size = New System.Drawing.Size(194, 15)
        Me.Label152.TabIndex = 1
        Me.Label152.Text = "Temperature, Thermal conductivity"
        '
        'Label133
        '
        Me.Label133.AutoSize = True
        Me.Label133.Location = New System.Drawing.Point(6, 17)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(199, 15)
        Me.Label133.TabIndex = 0
        Me.Label133.Text = "Enter each data point on a new line"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 62)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(429, 116)
        Me.GroupBox1.TabIndex = 95
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        Me.GroupBox1.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(9, 203)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(429, 116)
        Me.GroupBox2.TabIndex = 96
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        Me.GroupBox2.Visible = False
        '
        'TabPageEM
        '
        Me.TabPageEM.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageEM.Controls.Add(Me.rdoEMPermittivityMatrix)
        Me.TabPageEM.Controls.Add(Me.rdoEMTempDependent)
        Me.TabPageEM.Controls.Add(Me.rdoEMNone)
        Me.TabPageEM.Controls.Add(Me.rdoEMResistor)
        Me.TabPageEM.Controls.Add(Me.rdoEMOrthotropic)
        Me.TabPageEM.Controls.Add(Me.rdoEMIsotropic)
        Me.TabPageEM.Controls.Add(Me.grpEMPermittivityType)
        Me.TabPageEM.Controls.Add(Me.grpEMTempDependent)
        Me.TabPageEM.Controls.Add(Me.grpEMIsotropic)
        Me.TabPageEM.Controls.Add(Me.grpEMPermittivityMatrix)
        Me.TabPageEM.Controls.Add(Me.grpEMOrthotropic)
        Me.TabPageEM.Controls.Add(Me.grpEMResistor)
        Me.TabPageEM.Location = New System.Drawing.Point(4, 24)
        Me.TabPageEM.Name = "TabPageEM"
        Me.TabPageEM.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEM.Size = New System.Drawing.Size(759, 338)
        Me.TabPageEM.TabIndex = 4
        Me.TabPageEM.Text = "Electric"
        '
        'rdoEMPermittivityMatrix
        '
        Me.rdoEMPermittivityMatrix.AutoSize = True
        Me.rdoEMPermittivityMatrix.Location = New System.Drawing.Point(6, 81)
        Me.rdoEMPermittivityMatrix.Name = "rdoEMPermittivityMatrix"
        Me.rdoEMPermittivityMatrix.Size = New System.Drawing.Size(119, 19)
        Me.rdoEMPermittivityMatrix.TabIndex = 111
        Me.rdoEMPermittivityMatrix.Text = "Permittivity matrix"
        Me.rdoEMPermittivityMatrix.UseVisualStyleBackColor = True
        '
        'rdoEMTempDependent
        '
        Me.rdoEMTempDependent.AutoSize = True
        Me.rdoEMTempDependent.Location = New System.Drawing.Point(6, 106)
        Me.rdoEMTempDependent.Name = "rdoEMTempDependent"
        Me.rdoEMTempDependent.Size = New System.Drawing.Size(157, 19)
        Me.rdoEMTempDependent.TabIndex = 113
        Me.rdoEMTempDependent.Text = "Temperature dependent"
        Me.rdoEMTempDependent.UseVisualStyleBackColor = True
        '
        'rdoEMNone
        '
        Me.rdoEMNone.AutoSize = True
        Me.rdoEMNone.Checked = True
        Me.rdoEMNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoEMNone.Name = "rdoEMNone"
        Me.rdoEMNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoEMNone.TabIndex = 108
        Me.rdoEMNone.TabStop = True
        Me.rdoEMNone.Text = "None"
        Me.rdoEMNone.UseVisualStyleBackColor = True
        '
        'rdoEMResistor
        '
        Me.rdoEMResistor.AutoSize = True
        Me.rdoEMResistor.Location = New System.Drawing.Point(6, 131)
        Me.rdoEMResistor.Name = "rdoEMResistor"
        Me.rdoEMResistor.Size = New System.Drawing.Size(72, 19)
        Me.rdoEMResistor.TabIndex = 115
        Me.rdoEMResistor.Text = "Resistor"
        Me.rdoEMResistor.UseVisualStyleBackColor = True
        '
        'rdoEMOrthotropic
        '
        Me.rdoEMOrthotropic.AutoSize = True
        Me.rdoEMOrthotropic.Location = New System.Drawing.Point(6, 56)
        Me.rdoEMOrthotropic.Name = "rdoEMOrthotropic"
        Me.rdoEMOrthotropic.Size = New System.Drawing.Size(85, 19)
        Me.rdoEMOrthotropic.TabIndex = 110
        Me.rdoEMOrthotropic.Text = "Orthotropic"
        Me.rdoEMOrthotropic.UseVisualStyleBackColor = True
        '
        'rdoEMIsotropic
        '
        Me.rdoEMIsotropic.AutoSize = True
        Me.rdoEMIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoEMIsotropic.Name = "rdoEMIsotropic"
        Me.rdoEMIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoEMIsotropic.TabIndex = 109
        Me.rdoEMIsotropic.Text = "Isotropic"
        Me.rdoEMIsotropic.UseVisualStyleBackColor = True
        '
        'grpEMPermittivityType
        '
        Me.grpEMPermittivityType.BackColor = System.Drawing.SystemColors.Control
        Me.grpEMPermittivityType.Controls.Add(Me.PictureBox16)
        Me.grpEMPermittivityType.Controls.Add(Me.PictureBox15)
        Me.grpEMPermittivityType.Controls.Add(Me.Label85)
        Me.grpEMPermittivityType.Controls.Add(Me.rdoEMConstantStrain)
        Me.grpEMPermittivityType.Controls.Add(Me.rdoEMConstantStress)
        Me.grpEMPermittivityType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpEMPermittivityType.Location = New System.Drawing.Point(277, 266)
        Me.grpEMPermittivityType.Name = "grpEMPermittivityType"
        Me.grpEMPermittivityType.Padding = New System.Windows.Forms.Padding(0)
        Me.grpEMPermittivityType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpEMPermittivityType.Size = New System.Drawing.Size(476, 65)
        Me.grpEMPermittivityType.TabIndex = 147
        Me.grpEMPermittivityType.TabStop = False
        '
        'PictureBox16
        '
        Me.PictureBox16.Image = My.Resources.Resources.EpsilonT
        Me.PictureBox16.Location = New System.Drawing.Point(369, 39)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(18, 14)
        Me.PictureBox16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox16.TabIndex = 313
        Me.PictureBox16.TabStop = False
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = My.Resources.Resources.EpsilonS
        Me.PictureBox15.Location = New System.Drawing.Point(370, 14)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(17, 14)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox15.TabIndex = 312
        Me.PictureBox15.TabStop = False
        '
        'Label85
        '
        Me.Label85.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label85.Location = New System.Drawing.Point(3, 19)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(187, 39)
        Me.Label85.TabIndex = 151
        Me.Label85.Text = "For piezoelectric material, permittivity is measured at:"
        '
        'rdoEMConstantStrain
        '
        Me.rdoEMConstantStrain.AutoSize = True
        Me.rdoEMConstantStrain.Location = New System.Drawing.Point(196, 14)
        Me.rdoEMConstantStrain.Name = "rdoEMConstantStrain"
        Me.rdoEMConstantStrain.Size = New System.Drawing.Size(168, 19)
        Me.rdoEMConstantStrain.TabIndex = 240
        Me.rdoEMConstantStrain.TabStop = True
        Me.rdoEMConstantStrain.Text = "Constant strain (clamped)"
        Me.rdoEMConstantStrain.UseVisualStyleBackColor = True
        '
        'rdoEMConstantStress
        '
        Me.rdoEMConstantStress.AutoSize = True
        Me.rdoEMConstantStress.Location = New System.Drawing.Point(196, 39)
        Me.rdoEMConstantStress.Name = "rdoEMConstantStress"
        Me.rdoEMConstantStress.Size = New System.Drawing.Size(113, 19)
        Me.rdoEMConstantStress.TabIndex = 241
        Me.rdoEMConstantStress.TabStop = True
        Me.rdoEMConstantStress.Text = "Constant stress"
        Me.rdoEMConstantStress.UseVisualStyleBackColor = True
        '
        'grpEMTempDependent
        '
        Me.grpEMTempDependent.Controls.Add(Me.Label1)
        Me.grpEMTempDependent.Controls.Add(Me.Label6)
        Me.grpEMTempDependent.Controls.Add(Me.GroupBox4)
        Me.grpEMTempDependent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMTempDependent.Location = New System.Drawing.Point(277, 6)
        Me.grpEMTempDependent.Name = "grpEMTempDependent"
        Me.grpEMTempDependent.Size = New System.Drawing.Size(476, 325)
        Me.grpEMTempDependent.TabIndex = 112
        Me.grpEMTempDependent.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(148, 15)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Temperature, Conductivity"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(199, 15)
        Me.Label6.TabIndex = 96
        Me.Label6.Text = "Enter each data point on a new line"
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(9, 62)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(461, 116)
        Me.GroupBox4.TabIndex = 98
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "GroupBox4"
        Me.GroupBox4.Visible = False
        '
        'grpEMIsotropic
        '
        Me.grpEMIsotropic.Controls.Add(Me.Label75)
        Me.grpEMIsotropic.Controls.Add(Me.txtConductivity)
        Me.grpEMIsotropic.Controls.Add(Me.Label36)
        Me.grpEMIsotropic.Controls.Add(Me.txtPermittivity)
        Me.grpEMIsotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMIsotropic.Location = New System.Drawing.Point(277, 6)
        Me.grpEMIsotropic.Name = "grpEMIsotropic"
        Me.grpEMIsotropic.Size = New System.Drawing.Size(476, 259)
        Me.grpEMIsotropic.TabIndex = 18
        Me.grpEMIsotropic.TabStop = False
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.Location = New System.Drawing.Point(6, 44)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(111, 15)
        Me.Label75.TabIndex = 210
        Me.Label75.Text = "Relative permittivity"
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtConductivity
        '
        Me.txtConductivity.Location = New System.Drawing.Point(196, 14)
        Me.txtConductivity.Name = "txtConductivity"
        Me.txtConductivity.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivity.TabIndex = 122
        Me.txtConductivity.Visible = False
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(6, 17)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(72, 15)
        Me.Label36.TabIndex = 207
        Me.Label36.Text = "Conductivity"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPermittivity
        '
        Me.txtPermittivity.Location = New System.Drawing.Point(196, 41)
        Me.txtPermittivity.Name = "txtPermittivity"
        Me.txtPermittivity.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivity.TabIndex = 123
        Me.txtPermittivity.Visible = False
        '
        'grpEMPermittivityMatrix
        '
        Me.grpEMPermittivityMatrix.Controls.Add(Me.Label84)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity33)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity32)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity31)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity23)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity22)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity21)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity13)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity12)
        Me.grpEMPermittivityMatrix.Controls.Add(Me.txtPermittivity11)
        Me.grpEMPermittivityMatrix.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMPermittivityMatrix.Location = New System.Drawing.Point(277, 6)
        Me.grpEMPermittivityMatrix.Name = "grpEMPermittivityMatrix"
        Me.grpEMPermittivityMatrix.Size = New System.Drawing.Size(476, 259)
        Me.grpEMPermittivityMatrix.TabIndex = 114
        Me.grpEMPermittivityMatrix.TabStop = False
        '
        'Label84
        '
        Me.Label84.AutoSize = True
        Me.Label84.Location = New System.Drawing.Point(3, 17)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(111, 15)
        Me.Label84.TabIndex = 240
        Me.Label84.Text = "Relative permittivity"
        Me.Label84.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPermittivity33
        '
        Me.txtPermittivity33.Location = New System.Drawing.Point(318, 95)
        Me.txtPermittivity33.Name = "txtPermittivity33"
        Me.txtPermittivity33.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity33.TabIndex = 239
        '
        'txtPermittivity32
        '
        Me.txtPermittivity32.Location = New System.Drawing.Point(162, 94)
        Me.txtPermittivity32.Name = "txtPermittivity32"
        Me.txtPermittivity32.ReadOnly = True
        Me.txtPermittivity32.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity32.TabIndex = 238
        Me.txtPermittivity32.TabStop = False
        '
        'txtPermittivity31
        '
        Me.txtPermittivity31.Location = New System.Drawing.Point(6, 94)
        Me.txtPermittivity31.Name = "txtPermittivity31"
        Me.txtPermittivity31.ReadOnly = True
        Me.txtPermittivity31.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity31.TabIndex = 237
        Me.txtPermittivity31.TabStop = False
        '
        'txtPermittivity23
        '
        Me.txtPermittivity23.Location = New System.Drawing.Point(318, 68)
        Me.txtPermittivity23.Name = "txtPermittivity23"
        Me.txtPermittivity23.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity23.TabIndex = 236
        '
        'txtPermittivity22
        '
        Me.txtPermittivity22.Location = New System.Drawing.Point(162, 67)
        Me.txtPermittivity22.Name = "txtPermittivity22"
        Me.txtPermittivity22.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity22.TabIndex = 235
        '
        'txtPermittivity21
        '
        Me.txtPermittivity21.Location = New System.Drawing.Point(6, 67)
        Me.txtPermittivity21.Name = "txtPermittivity21"
        Me.txtPermittivity21.ReadOnly = True
        Me.txtPermittivity21.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity21.TabIndex = 234
        Me.txtPermittivity21.TabStop = False
        '
        'txtPermittivity13
        '
        Me.txtPermittivity13.Location = New System.Drawing.Point(318, 41)
        Me.txtPermittivity13.Name = "txtPermittivity13"
        Me.txtPermittivity13.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity13.TabIndex = 233
        '
        'txtPermittivity12
        '
        Me.txtPermittivity12.Location = New System.Drawing.Point(162, 40)
        Me.txtPermittivity12.Name = "txtPermittivity12"
        Me.txtPermittivity12.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity12.TabIndex = 232
        '
        'txtPermittivity11
        '
        Me.txtPermittivity11.Location = New System.Drawing.Point(6, 40)
        Me.txtPermittivity11.Name = "txtPermittivity11"
        Me.txtPermittivity11.Size = New System.Drawing.Size(150, 21)
        Me.txtPermittivity11.TabIndex = 231
        '
        'grpEMOrthotropic
        '
        Me.grpEMOrthotropic.Controls.Add(Me.Label18)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityZ)
        Me.grpEMOrthotropic.Controls.Add(Me.Label177)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityY)
        Me.grpEMOrthotropic.Controls.Add(Me.Label176)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityX)
        Me.grpEMOrthotropic.Controls.Add(Me.Label175)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityZ)
        Me.grpEMOrthotropic.Controls.Add(Me.Label130)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityY)
        Me.grpEMOrthotropic.Controls.Add(Me.Label131)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityX)
        Me.grpEMOrthotropic.Controls.Add(Me.Label132)
        Me.grpEMOrthotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMOrthotropic.Location = New System.Drawing.Point(277, 6)
        Me.grpEMOrthotropic.Name = "grpEMOrthotropic"
        Me.grpEMOrthotropic.Size = New System.Drawing.Size(476, 259)
        Me.grpEMOrthotropic.TabIndex = 19
        Me.grpEMOrthotropic.TabStop = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 98)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(0, 15)
        Me.Label18.TabIndex = 222
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtConductivityZ
        '
        Me.txtConductivityZ.Location = New System.Drawing.Point(196, 68)
        Me.txtConductivityZ.Name = "txtConductivityZ"
        Me.txtConductivityZ.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityZ.TabIndex = 114
        Me.txtConductivityZ.Visible = False
        '
        'Label177
        '
        Me.Label177.AutoSize = True
        Me.Label177.Location = New System.Drawing.Point(6, 71)
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(86, 15)
        Me.Label177.TabIndex = 215
        Me.Label177.Text = "Conductivity W"
        Me.Label177.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtConductivityY
        '
        Me.txtConductivityY.Location = New System.Drawing.Point(196, 41)
        Me.txtConductivityY.Name = "txtConductivityY"
        Me.txtConductivityY.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityY.TabIndex = 113
        Me.txtConductivityY.Visible = False
        '
        'Label176
        '
        Me.Label176.AutoSize = True
        Me.Label176.Location = New System.Drawing.Point(6, 44)
        Me.Label176.Name = "Label176"
        Me.Label176.Size = New System.Drawing.Size(82, 15)
        Me.Label176.TabIndex = 213
        Me.Label176.Text = "Conductivity V"
        Me.Label176.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtConductivityX
        '
        Me.txtConductivityX.Location = New System.Drawing.Point(196, 14)
        Me.txtConductivityX.Name = "txtConductivityX"
        Me.txtConductivityX.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityX.TabIndex = 112
        Me.txtConductivityX.Visible = False
        '
        'Label175
        '
        Me.Label175.AutoSize = True
        Me.Label175.Location = New System.Drawing.Point(6, 17)
        Me.Label175.Name = "Label175"
        Me.Label175.Size = New System.Drawing.Size(84, 15)
        Me.Label175.TabIndex = 211
        Me.Label175.Text = "Conductivity U"
        Me.Label175.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPermittivityZ
        '
        Me.txtPermittivityZ.Location = New System.Drawing.Point(196, 149)
        Me.txtPermittivityZ.Name = "txtPermittivityZ"
        Me.txtPermittivityZ.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityZ.TabIndex = 117
        Me.txtPermittivityZ.Visible = False
        '
        'Label130
        '
        Me.Label130.AutoSize = True
        Me.Label130.Location = New System.Drawing.Point(6, 152)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(125, 15)
        Me.Label130.TabIndex = 207
        Me.Label130.Text = "Relative permittivity W"
        Me.Label130.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPermittivityY
        '
        Me.txtPermittivityY.Location = New System.Drawing.Point(196, 122)
        Me.txtPermittivityY.Name = "txtPermittivityY"
        Me.txtPermittivityY.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityY.TabIndex = 116
        Me.txtPermittivityY.Visible = False
        '
        'Label131
        '
        Me.Label131.AutoSize = True
        Me.Label131.Location = New System.Drawing.Point(6, 125)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(121, 15)
        Me.Label131.TabIndex = 205
        Me.Label131.Text = "Relative permittivity V"
        Me.Label131.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPermittivityX
        '
        Me.txtPermittivityX.Location = New System.Drawing.Point(196, 95)
        Me.txtPermittivityX.Name = "txtPermittivityX"
        Me.txtPermittivityX.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityX.TabIndex = 115
        Me.txtPermittivityX.Visible = False
        '
        'Label132
        '
        Me.Label132.AutoSize = True
        Me.Label132.Location = New System.Drawing.Point(6, 98)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(123, 15)
        Me.Label132.TabIndex = 203
        Me.Label132.Text = "Relative permittivity U"
        Me.Label132.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpEMResistor
        '
        Me.grpEMResistor.Controls.Add(Me.txtResistance)
        Me.grpEMResistor.Controls.Add(Me.Label164)
        Me.grpEMResistor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMResistor.Location = New System.Drawing.Point(277, 6)
        Me.grpEMResistor.Name = "grpEMResistor"
        Me.grpEMResistor.Size = New System.Drawing.Size(476, 325)
        Me.grpEMResistor.TabIndex = 22
        Me.grpEMResistor.TabStop = False
        '
        'txtResistance
        '
        Me.txtResistance.Location = New System.Drawing.Point(196, 14)
        Me.txtResistance.Name = "txtResistance"
        Me.txtResistance.Size = New System.Drawing.Size(180, 21)
        Me.txtResistance.TabIndex = 121
        Me.txtResistance.Visible = False
        '
        'Label164
        '
        Me.Label164.AutoSize = True
        Me.Label164.Location = New System.Drawing.Point(6, 17)
        Me.Label164.Name = "Label164"
        Me.Label164.Size = New System.Drawing.Size(70, 15)
        Me.Label164.TabIndex = 205
        Me.Label164.Text = "Resistance"
        Me.Label164.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPageFailure
        '
        Me.TabPageFailure.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageFailure.Controls.Add(Me.rdoFaTsaiWu)
        Me.TabPageFailure.Controls.Add(Me.rdoFaVonMises)
        Me.TabPageFailure.Controls.Add(Me.rdoFaNone)
        Me.TabPageFailure.Controls.Add(Me.grpFaVonMises)
        Me.TabPageFailure.Controls.Add(Me.grpFaTsaiWu)
        Me.TabPageFailure.Location = New System.Drawing.Point(4, 24)
        Me.TabPageFailure.Name = "TabPageFailure"
        Me.TabPageFailure.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageFailure.Size = New System.Drawing.Size(759, 338)
        Me.TabPageFailure.TabIndex = 5
        Me.TabPageFailure.Text = "Failure criteria"
        '
        'rdoFaTsaiWu
        '
        Me.rdoFaTsaiWu.AutoSize = True
        Me.rdoFaTsaiWu.Location = New System.Drawing.Point(6, 56)
        Me.rdoFaTsaiWu.Name = "rdoFaTsaiWu"
        Me.rdoFaTsaiWu.Size = New System.Drawing.Size(70, 19)
        Me.rdoFaTsaiWu.TabIndex = 155
        Me.rdoFaTsaiWu.Text = "Tsai-Wu"
        Me.rdoFaTsaiWu.UseVisualStyleBackColor = True
        '
        'rdoFaVonMises
        '
        Me.rdoFaVonMises.AutoSize = True
        Me.rdoFaVonMises.Location = New System.Drawing.Point(6, 31)
        Me.rdoFaVonMises.Name = "rdoFaVonMises"
        Me.rdoFaVonMises.Size = New System.Drawing.Size(81, 19)
        Me.rdoFaVonMises.TabIndex = 104
        Me.rdoFaVonMises.Text = "Von Mises"
        Me.rdoFaVonMises.UseVisualStyleBackColor = True
        '
        'rdoFaNone
        '
        Me.rdoFaNone.AutoSize = True
        Me.rdoFaNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoFaNone.Name = "rdoFaNone"
        Me.rdoFaNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoFaNone.TabIndex = 103
        Me.rdoFaNone.Text = "None"
        Me.rdoFaNone.UseVisualStyleBackColor = True
        '
        'grpFaVonMises
        '
        Me.grpFaVonMises.Controls.Add(Me.txtTensileYieldStress)
        Me.grpFaVonMises.Controls.Add(Me.Label7)
        Me.grpFaVonMises.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFaVonMises.Location = New System.Drawing.Point(277, 6)
        Me.grpFaVonMises.Name = "grpFaVonMises"
        Me.grpFaVonMises.Size = New System.Drawing.Size(476, 325)
        Me.grpFaVonMises.TabIndex = 153
        Me.grpFaVonMises.TabStop = False
        '
        'txtTensileYieldStress
        '
        Me.txtTensileYieldStress.Location = New System.Drawing.Point(196, 14)
        Me.txtTensileYieldStress.Name = "txtTensileYieldStress"
        Me.txtTensileYieldStress.Size = New System.Drawing.Size(180, 21)
        Me.txtTensileYieldStress.TabIndex = 104
        Me.txtTensileYieldStress.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(139, 15)
        Me.Label7.TabIndex = 207
        Me.Label7.Text = "Uniaxial tensile strength"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpFaTsaiWu
        '
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox14)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox13)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox12)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox11)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox10)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox9)
        Me.grpFaTsaiWu.Controls.Add(Me.PictureBox8)
        Me.grpFaTsaiWu.Controls.Add(Me.Label41)
        Me.grpFaTsaiWu.Controls.Add(Me.Label40)
        Me.grpFaTsaiWu.Controls.Add(Me.Label39)
        Me.grpFaTsaiWu.Controls.Add(Me.Label31)
        Me.grpFaTsaiWu.Controls.Add(Me.Label26)
        Me.grpFaTsaiWu.Controls.Add(Me.Label22)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuFStar12)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuX12)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuXC2)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuXT2)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuXC1)
        Me.grpFaTsaiWu.Controls.Add(Me.txtTsaiWuXT1)
        Me.grpFaTsaiWu.Controls.Add(Me.Label21)
        Me.grpFaTsaiWu.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFaTsaiWu.Location = New System.Drawing.Point(144, 6)
        Me.grpFaTsaiWu.Name = "grpFaTsaiWu"
        Me.grpFaTsaiWu.Size = New System.Drawing.Size(609, 325)
        Me.grpFaTsaiWu.TabIndex = 156
        Me.grpFaTsaiWu.TabStop = False
        '
        'PictureBox14
        '
        Me.PictureBox14.Image = My.Resources.Resources.TsaiWuFstar12
        Me.PictureBox14.Location = New System.Drawing.Point(306, 155)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(24, 16)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    End Sub

End Class
