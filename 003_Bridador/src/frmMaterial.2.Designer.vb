Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TxtThermalExpansion.Location = New System.Drawing.Point(196, 68)
        Me.TxtThermalExpansion.Name = "TxtThermalExpansion"
        Me.TxtThermalExpansion.Size = New System.Drawing.Size(232, 21)
        Me.TxtThermalExpansion.TabIndex = 79
        Me.TxtThermalExpansion.Visible = False
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(6, 71)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(171, 15)
        Me.Label45.TabIndex = 213
        Me.Label45.Text = "Thermal expansion coefficient"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoissonRatio
        '
        Me.txtPoissonRatio.Location = New System.Drawing.Point(196, 41)
        Me.txtPoissonRatio.Name = "txtPoissonRatio"
        Me.txtPoissonRatio.Size = New System.Drawing.Size(232, 21)
        Me.txtPoissonRatio.TabIndex = 77
        Me.txtPoissonRatio.Visible = False
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(6, 44)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(89, 15)
        Me.Label38.TabIndex = 207
        Me.Label38.Text = "Poisson's ratio"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtYoungsModulus
        '
        Me.txtYoungsModulus.Location = New System.Drawing.Point(196, 14)
        Me.txtYoungsModulus.Name = "txtYoungsModulus"
        Me.txtYoungsModulus.Size = New System.Drawing.Size(232, 21)
        Me.txtYoungsModulus.TabIndex = 76
        Me.txtYoungsModulus.Visible = False
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(6, 17)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(102, 15)
        Me.Label37.TabIndex = 205
        Me.Label37.Text = "Young's modulus"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpComplianceMatrix
        '
        Me.grpComplianceMatrix.Controls.Add(Me.Label76)
        Me.grpComplianceMatrix.Controls.Add(Me.Label77)
        Me.grpComplianceMatrix.Controls.Add(Me.Label79)
        Me.grpComplianceMatrix.Controls.Add(Me.Label80)
        Me.grpComplianceMatrix.Controls.Add(Me.Label81)
        Me.grpComplianceMatrix.Controls.Add(Me.Label82)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS65)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS64)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS63)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS62)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS61)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS54)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS53)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS52)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS51)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS43)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS42)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS41)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS32)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS31)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS21)
        Me.grpComplianceMatrix.Controls.Add(Me.Label83)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS66)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS56)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS55)
        Me.grpComplianceMatrix.Controls.Add(Me.txtUnitLocationCompliance)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS34)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS35)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS36)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS33)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS46)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS45)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS24)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS25)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS26)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS23)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS22)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS44)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS14)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS15)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS16)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS13)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS12)
        Me.grpComplianceMatrix.Controls.Add(Me.txtS11)
        Me.grpComplianceMatrix.Location = New System.Drawing.Point(144, 6)
        Me.grpComplianceMatrix.Name = "grpComplianceMatrix"
        Me.grpComplianceMatrix.Size = New System.Drawing.Size(609, 325)
        Me.grpComplianceMatrix.TabIndex = 154
        Me.grpComplianceMatrix.TabStop = False
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Location = New System.Drawing.Point(539, 48)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(21, 15)
        Me.Label76.TabIndex = 365
        Me.Label76.Text = "12"
        '
        'Label77
        '
        Me.Label77.AutoSize = True
        Me.Label77.Location = New System.Drawing.Point(439, 48)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(21, 15)
        Me.Label77.TabIndex = 364
        Me.Label77.Text = "13"
        '
        'Label79
        '
        Me.Label79.AutoSize = True
        Me.Label79.Location = New System.Drawing.Point(341, 48)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(21, 15)
        Me.Label79.TabIndex = 363
        Me.Label79.Text = "23"
        '
        'Label80
        '
        Me.Label80.AutoSize = True
        Me.Label80.Location = New System.Drawing.Point(239, 48)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(21, 15)
        Me.Label80.TabIndex = 362
        Me.Label80.Text = "33"
        '
        'Label81
        '
        Me.Label81.AutoSize = True
        Me.Label81.Location = New System.Drawing.Point(139, 48)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(21, 15)
        Me.Label81.TabIndex = 361
        Me.Label81.Text = "22"
        '
        'Label82
        '
        Me.Label82.AutoSize = True
        Me.Label82.Location = New System.Drawing.Point(41, 48)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(20, 15)
        Me.Label82.TabIndex = 360
        Me.Label82.Text = "11"
        '
        'txtS65
        '
        Me.txtS65.Location = New System.Drawing.Point(406, 201)
        Me.txtS65.Name = "txtS65"
        Me.txtS65.ReadOnly = True
        Me.txtS65.Size = New System.Drawing.Size(94, 21)
        Me.txtS65.TabIndex = 359
        Me.txtS65.TabStop = False
        '
        'txtS64
        '
        Me.txtS64.Location = New System.Drawing.Point(306, 201)
        Me.txtS64.Name = "txtS64"
        Me.txtS64.ReadOnly = True
        Me.txtS64.Size = New System.Drawing.Size(94, 21)
        Me.txtS64.TabIndex = 358
        Me.txtS64.TabStop = False
        '
        'txtS63
        '
        Me.txtS63.Location = New System.Drawing.Point(206, 201)
        Me.txtS63.Name = "txtS63"
        Me.txtS63.ReadOnly = True
        Me.txtS63.Size = New System.Drawing.Size(94, 21)
        Me.txtS63.TabIndex = 357
        Me.txtS63.TabStop = False
        '
        'txtS62
        '
        Me.txtS62.Location = New System.Drawing.Point(106, 201)
        Me.txtS62.Name = "txtS62"
        Me.txtS62.ReadOnly = True
        Me.txtS62.Size = New System.Drawing.Size(94, 21)
        Me.txtS62.TabIndex = 356
        Me.txtS62.TabStop = False
        '
        'txtS61
        '
        Me.txtS61.Location = New System.Drawing.Point(6, 201)
        Me.txtS61.Name = "txtS61"
        Me.txtS61.ReadOnly = True
        Me.txtS61.Size = New System.Drawing.Size(94, 21)
        Me.txtS61.TabIndex = 355
        Me.txtS61.TabStop = False
        '
        'txtS54
        '
        Me.txtS54.Location = New System.Drawing.Point(306, 174)
        Me.txtS54.Name = "txtS54"
        Me.txtS54.ReadOnly = True
        Me.txtS54.Size = New System.Drawing.Size(94, 21)
        Me.txtS54.TabIndex = 354
        Me.txtS54.TabStop = False
        '
        'txtS53
        '
        Me.txtS53.Location = New System.Drawing.Point(206, 174)
        Me.txtS53.Name = "txtS53"
        Me.txtS53.ReadOnly = True
        Me.txtS53.Size = New System.Drawing.Size(94, 21)
        Me.txtS53.TabIndex = 353
        Me.txtS53.TabStop = False
        '
        'txtS52
        '
        Me.txtS52.Location = New System.Drawing.Point(106, 174)
        Me.txtS52.Name = "txtS52"
        Me.txtS52.ReadOnly = True
        Me.txtS52.Size = New System.Drawing.Size(94, 21)
        Me.txtS52.TabIndex = 352
        Me.txtS52.TabStop = False
        '
        'txtS51
        '
        Me.txtS51.Location = New System.Drawing.Point(6, 174)
        Me.txtS51.Name = "txtS51"
        Me.txtS51.ReadOnly = True
        Me.txtS51.Size = New System.Drawing.Size(94, 21)
        Me.txtS51.TabIndex = 351
        Me.txtS51.TabStop = False
        '
        'txtS43
        '
        Me.txtS43.Location = New System.Drawing.Point(206, 147)
        Me.txtS43.Name = "txtS43"
        Me.txtS43.ReadOnly = True
        Me.txtS43.Size = New System.Drawing.Size(94, 21)
        Me.txtS43.TabIndex = 350
        Me.txtS43.TabStop = False
        '
        'txtS42
        '
        Me.txtS42.Location = New System.Drawing.Point(106, 147)
        Me.txtS42.Name = "txtS42"
        Me.txtS42.ReadOnly = True
        Me.txtS42.Size = New System.Drawing.Size(94, 21)
        Me.txtS42.TabIndex = 349
        Me.txtS42.TabStop = False
        '
        'txtS41
        '
        Me.txtS41.Location = New System.Drawing.Point(6, 147)
        Me.txtS41.Name = "txtS41"
        Me.txtS41.ReadOnly = True
        Me.txtS41.Size = New System.Drawing.Size(94, 21)
        Me.txtS41.TabIndex = 348
        Me.txtS41.TabStop = False
        '
        'txtS32
        '
        Me.txtS32.Location = New System.Drawing.Point(106, 120)
        Me.txtS32.Name = "txtS32"
        Me.txtS32.ReadOnly = True
        Me.txtS32.Size = New System.Drawing.Size(94, 21)
        Me.txtS32.TabIndex = 347
        Me.txtS32.TabStop = False
        '
        'txtS31
        '
        Me.txtS31.Location = New System.Drawing.Point(6, 120)
        Me.txtS31.Name = "txtS31"
        Me.txtS31.ReadOnly = True
        Me.txtS31.Size = New System.Drawing.Size(94, 21)
        Me.txtS31.TabIndex = 346
        Me.txtS31.TabStop = False
        '
        'txtS21
        '
        Me.txtS21.Location = New System.Drawing.Point(6, 93)
        Me.txtS21.Name = "txtS21"
        Me.txtS21.ReadOnly = True
        Me.txtS21.Size = New System.Drawing.Size(94, 21)
        Me.txtS21.TabIndex = 345
        Me.txtS21.TabStop = False
        '
        'Label83
        '
        Me.Label83.AutoSize = True
        Me.Label83.Location = New System.Drawing.Point(3, 17)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(110, 15)
        Me.Label83.TabIndex = 344
        Me.Label83.Text = "Compliance matrix"
        Me.Label83.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtS66
        '
        Me.txtS66.Location = New System.Drawing.Point(506, 201)
        Me.txtS66.Name = "txtS66"
        Me.txtS66.Size = New System.Drawing.Size(94, 21)
        Me.txtS66.TabIndex = 354
        '
        'txtS56
        '
        Me.txtS56.Location = New System.Drawing.Point(506, 174)
        Me.txtS56.Name = "txtS56"
        Me.txtS56.Size = New System.Drawing.Size(94, 21)
        Me.txtS56.TabIndex = 348
        '
        'txtS55
        '
        Me.txtS55.Location = New System.Drawing.Point(406, 174)
        Me.txtS55.Name = "txtS55"
        Me.txtS55.Size = New System.Drawing.Size(94, 21)
        Me.txtS55.TabIndex = 347
        '
        'txtUnitLocationCompliance
        '
        Me.txtUnitLocationCompliance.Location = New System.Drawing.Point(528, 228)
        Me.txtUnitLocationCompliance.Name = "txtUnitLocationCompliance"
        Me.txtUnitLocationCompliance.Size = New System.Drawing.Size(72, 21)
        Me.txtUnitLocationCompliance.TabIndex = 337
        Me.txtUnitLocationCompliance.Visible = False
        '
        'txtS34
        '
        Me.txtS34.Location = New System.Drawing.Point(306, 120)
        Me.txtS34.Name = "txtS34"
        Me.txtS34.Size = New System.Drawing.Size(94, 21)
        Me.txtS34.TabIndex = 334
        '
        'txtS35
        '
        Me.txtS35.Location = New System.Drawing.Point(406, 120)
        Me.txtS35.Name = "txtS35"
        Me.txtS35.Size = New System.Drawing.Size(94, 21)
        Me.txtS35.TabIndex = 335
        '
        'txtS36
        '
        Me.txtS36.Location = New System.Drawing.Point(506, 120)
        Me.txtS36.Name = "txtS36"
        Me.txtS36.Size = New System.Drawing.Size(94, 21)
        Me.txtS36.TabIndex = 336
        '
        'txtS33
        '
        Me.txtS33.Location = New System.Drawing.Point(206, 120)
        Me.txtS33.Name = "txtS33"
        Me.txtS33.Size = New System.Drawing.Size(94, 21)
        Me.txtS33.TabIndex = 333
        '
        'txtS46
        '
        Me.txtS46.Location = New System.Drawing.Point(506, 147)
        Me.txtS46.Name = "txtS46"
        Me.txtS46.Size = New System.Drawing.Size(94, 21)
        Me.txtS46.TabIndex = 342
        '
        'txtS45
        '
        Me.txtS45.Location = New System.Drawing.Point(406, 147)
        Me.txtS45.Name = "txtS45"
        Me.txtS45.Size = New System.Drawing.Size(94, 21)
        Me.txtS45.TabIndex = 341
        '
        'txtS24
        '
        Me.txtS24.Location = New System.Drawing.Point(306, 93)
        Me.txtS24.Name = "txtS24"
        Me.txtS24.Size = New System.Drawing.Size(94, 21)
        Me.txtS24.TabIndex = 328
        '
        'txtS25
        '
        Me.txtS25.Location = New System.Drawing.Point(406, 93)
        Me.txtS25.Name = "txtS25"
        Me.txtS25.Size = New System.Drawing.Size(94, 21)
        Me.txtS25.TabIndex = 329
        '
        'txtS26
        '
        Me.txtS26.Location = New System.Drawing.Point(506, 93)
        Me.txtS26.Name = "txtS26"
        Me.txtS26.Size = New System.Drawing.Size(94, 21)
        Me.txtS26.TabIndex = 330
        '
        'txtS23
        '
        Me.txtS23.Location = New System.Drawing.Point(206, 93)
        Me.txtS23.Name = "txtS23"
        Me.txtS23.Size = New System.Drawing.Size(94, 21)
        Me.txtS23.TabIndex = 327
        '
        'txtS22
        '
        Me.txtS22.Location = New System.Drawing.Point(106, 93)
        Me.txtS22.Name = "txtS22"
        Me.txtS22.Size = New System.Drawing.Size(94, 21)
        Me.txtS22.TabIndex = 326
        '
        'txtS44
        '
        Me.txtS44.Location = New System.Drawing.Point(306, 147)
        Me.txtS44.Name = "txtS44"
        Me.txtS44.Size = New System.Drawing.Size(94, 21)
        Me.txtS44.TabIndex = 340
        '
        'txtS14
        '
        Me.txtS14.Location = New System.Drawing.Point(306, 66)
        Me.txtS14.Name = "txtS14"
        Me.txtS14.Size = New System.Drawing.Size(94, 21)
        Me.txtS14.TabIndex = 322
        '
        'txtS15
        '
        Me.txtS15.Location = New System.Drawing.Point(406, 66)
        Me.txtS15.Name = "txtS15"
        Me.txtS15.Size = New System.Drawing.Size(94, 21)
        Me.txtS15.TabIndex = 323
        '
        'txtS16
        '
        Me.txtS16.Location = New System.Drawing.Point(506, 66)
        Me.txtS16.Name = "txtS16"
        Me.txtS16.Size = New System.Drawing.Size(94, 21)
        Me.txtS16.TabIndex = 324
        '
        'txtS13
        '
        Me.txtS13.Location = New System.Drawing.Point(206, 66)
        Me.txtS13.Name = "txtS13"
        Me.txtS13.Size = New System.Drawing.Size(94, 21)
        Me.txtS13.TabIndex = 321
        '
        'txtS12
        '
        Me.txtS12.Location = New System.Drawing.Point(106, 66)
        Me.txtS12.Name = "txtS12"
        Me.txtS12.Size = New System.Drawing.Size(94, 21)
        Me.txtS12.TabIndex = 320
        '
        'txtS11
        '
        Me.txtS11.Location = New System.Drawing.Point(6, 66)
        Me.txtS11.Name = "txtS11"
        Me.txtS11.Size = New System.Drawing.Size(94, 21)
        Me.txtS11.TabIndex = 319
        '
        'grpOrthotropicSolid
        '
        Me.grpOrthotropicSolid.Controls.Add(Me.Label17)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label54)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label59)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label60)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label61)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label50)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusZXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label51)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusYZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label52)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusXYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label53)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label46)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label47)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label48)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label49)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label58)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio3Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label55)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio2Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label56)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio1Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label57)
        Me.grpOrthotropicSolid.Location = New System.Drawing.Point(144, 6)
        Me.grpOrthotropicSolid.Name = "grpOrthotropicSolid"
        Me.grpOrthotropicSolid.Size = New System.Drawing.Size(609, 325)
        Me.grpOrthotropicSolid.TabIndex = 12
        Me.grpOrthotropicSolid.TabStop = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 296)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(217, 15)
        Me.Label17.TabIndex = 259
        Me.Label17.Text = "123 = UVW except for composite plies."
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(309, 148)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(34, 15)
        Me.Label54.TabIndex = 258
        Me.Label54.Text = "1 (U)"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtThermalExpZOrth3D
        '
        Me.txtThermalExpZOrth3D.Location = New System.Drawing.Point(364, 199)
        Me.txtThermalExpZOrth3D.Name = "txtThermalExpZOrth3D"
        Me.txtThermalExpZOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalExpZOrth3D.TabIndex = 72
        Me.txtThermalExpZOrth3D.Visible = False
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(309, 202)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(36, 15)
        Me.Label59.TabIndex = 256
        Me.Label59.Text = "3 (W)"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtThermalExpYOrth3D
        '
        Me.txtThermalExpYOrth3D.Location = New System.Drawing.Point(364, 172)
        Me.txtThermalExpYOrth3D.Name = "txtThermalExpYOrth3D"
        Me.txtThermalExpYOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalExpYOrth3D.TabIndex = 70
        Me.txtThermalExpYOrth3D.Visible = False
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(309, 175)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(32, 15)
        Me.Label60.TabIndex = 254
        Me.Label60.Text = "2 (V)"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtThermalExpXOrth3D
        '
        Me.txtThermalExpXOrth3D.Location = New System.Drawing.Point(364, 145)
        Me.txtThermalExpXOrth3D.Name = "txtThermalExpXOrth3D"
        Me.txtThermalExpXOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalExpXOrth3D.TabIndex = 68
        Me.txtThermalExpXOrth3D.Visible = False
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(309, 124)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(171, 15)
        Me.Label61.TabIndex = 252
        Me.Label61.Text = "Thermal expansion coefficient"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(6, 148)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(48, 15)
        Me.Label50.TabIndex = 251
        Me.Label50.Text = "12 (UV)"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtShearModulusZXOrth3D
        '
        Me.txtShearModulusZXOrth3D.Location = New System.Drawing.Point(64, 199)
        Me.txtShearModulusZXOrth3D.Name = "txtShearModulusZXOrth3D"
        Me.txtShearModulusZXOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtShearModulusZXOrth3D.TabIndex = 71
        Me.txtShearModulusZXOrth3D.Visible = False
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(6, 202)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(52, 15)
        Me.Label51.TabIndex = 249
        Me.Label51.Text = "31 (WU)"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtShearModulusYZOrth3D
        '
        Me.txtShearModulusYZOrth3D.Location = New System.Drawing.Point(64, 172)
        Me.txtShearModulusYZOrth3D.Name = "txtShearModulusYZOrth3D"
        Me.txtShearModulusYZOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtShearModulusYZOrth3D.TabIndex = 69
        Me.txtShearModulusYZOrth3D.Visible = False
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(6, 175)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(50, 15)
        Me.Label52.TabIndex = 247
        Me.Label52.Text = "23 (VW)"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtShearModulusXYOrth3D
        '
        Me.txtShearModulusXYOrth3D.Location = New System.Drawing.Point(64, 145)
        Me.txtShearModulusXYOrth3D.Name = "txtShearModulusXYOrth3D"
        Me.txtShearModulusXYOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtShearModulusXYOrth3D.TabIndex = 67
        Me.txtShearModulusXYOrth3D.Visible = False
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(6, 124)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(92, 15)
        Me.Label53.TabIndex = 245
        Me.Label53.Text = "Shear modulus"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(6, 41)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(34, 15)
        Me.Label46.TabIndex = 244
        Me.Label46.Text = "1 (U)"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtYoungsModulusZOrth3D
        '
        Me.txtYoungsModulusZOrth3D.Location = New System.Drawing.Point(64, 92)
        Me.txtYoungsModulusZOrth3D.Name = "txtYoungsModulusZOrth3D"
        Me.txtYoungsModulusZOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtYoungsModulusZOrth3D.TabIndex = 65
        Me.txtYoungsModulusZOrth3D.Visible = False
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(6, 93)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(36, 15)
        Me.Label47.TabIndex = 242
        Me.Label47.Text = "3 (W)"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtYoungsModulusYOrth3D
        '
        Me.txtYoungsModulusYOrth3D.Location = New System.Drawing.Point(64, 65)
        Me.txtYoungsModulusYOrth3D.Name = "txtYoungsModulusYOrth3D"
        Me.txtYoungsModulusYOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtYoungsModulusYOrth3D.TabIndex = 63
        Me.txtYoungsModulusYOrth3D.Visible = False
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(6, 66)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(32, 15)
        Me.Label48.TabIndex = 240
        Me.Label48.Text = "2 (V)"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtYoungsModulusXOrth3D
        '
        Me.txtYoungsModulusXOrth3D.Location = New System.Drawing.Point(64, 38)
        Me.txtYoungsModulusXOrth3D.Name = "txtYoungsModulusXOrth3D"
        Me.txtYoungsModulusXOrth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtYoungsModulusXOrth3D.TabIndex = 61
        Me.txtYoungsModulusXOrth3D.Visible = False
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(6, 17)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(102, 15)
        Me.Label49.TabIndex = 238
        Me.Label49.Text = "Young's modulus"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(309, 41)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(48, 15)
        Me.Label58.TabIndex = 237
        Me.Label58.Text = "12 (UV)"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoissonRatio3Orth3D
        '
        Me.txtPoissonRatio3Orth3D.Location = New System.Drawing.Point(364, 92)
        Me.txtPoissonRatio3Orth3D.Name = "txtPoissonRatio3Orth3D"
        Me.txtPoissonRatio3Orth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtPoissonRatio3Orth3D.TabIndex = 66
        Me.txtPoissonRatio3Orth3D.Visible = False
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(309, 95)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(52, 15)
        Me.Label55.TabIndex = 235
        Me.Label55.Text = "31 (WU)"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoissonRatio2Orth3D
        '
        Me.txtPoissonRatio2Orth3D.Location = New System.Drawing.Point(364, 65)
        Me.txtPoissonRatio2Orth3D.Name = "txtPoissonRatio2Orth3D"
        Me.txtPoissonRatio2Orth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtPoissonRatio2Orth3D.TabIndex = 64
        Me.txtPoissonRatio2Orth3D.Visible = False
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(309, 68)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(50, 15)
        Me.Label56.TabIndex = 233
        Me.Label56.Text = "23 (VW)"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoissonRatio1Orth3D
        '
        Me.txtPoissonRatio1Orth3D.Location = New System.Drawing.Point(364, 38)
        Me.txtPoissonRatio1Orth3D.Name = "txtPoissonRatio1Orth3D"
        Me.txtPoissonRatio1Orth3D.Size = New System.Drawing.Size(232, 21)
        Me.txtPoissonRatio1Orth3D.TabIndex = 62
        Me.txtPoissonRatio1Orth3D.Visible = False
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(309, 17)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(89, 15)
        Me.Label57.TabIndex = 231
        Me.Label57.Text = "Poisson's ratio"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpAnisotropicSolid
        '
        Me.grpAnisotropicSolid.Controls.Add(Me.Label68)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label66)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label65)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label64)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label63)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label62)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D65)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D64)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D63)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D62)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D61)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D54)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D53)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D52)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D51)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D43)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D42)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D41)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D32)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D31)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D21)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label44)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D66)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D56)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D55)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtUnitLocationAniso3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D34)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D35)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D36)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D33)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D46)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D45)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D24)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D25)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D26)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D23)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D22)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D44)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D14)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D15)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D16)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D13)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D12)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtAniso3D11)
        Me.grpAnisotropicSolid.Location = New System.Drawing.Point(144, 6)
        Me.grpAnisotropicSolid.Name = "grpAnisotropicSolid"
        Me.grpAnisotropicSolid.Size = New System.Drawing.Size(609, 325)
        Me.grpAnisotropicSolid.TabIndex = 14
        Me.grpAnisotropicSolid.TabStop = False
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Location = New System.Drawing.Point(539, 48)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(21, 15)
        Me.Label68.TabIndex = 365
        Me.Label68.Text = "12"
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(439, 48)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(21, 15)
        Me.Label66.TabIndex = 364
        Me.Label66.Text = "13"
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(341, 48)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(21, 15)
        Me.Label65.TabIndex = 363
        Me.Label65.Text = "23"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New System.Drawing.Point(239, 48)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(21, 15)
        Me.Label64.TabIndex = 362
        Me.Label64.Text = "33"
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(139, 48)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(21, 15)
        Me.Label63.TabIndex = 361
        Me.Label63.Text = "22"
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New System.Drawing.Point(41, 48)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(20, 15)
        Me.Label62.TabIndex = 360
        Me.Label62.Text = "11"
        '
        'txtAniso3D65
        '
        Me.txtAniso3D65.Location = New System.Drawing.Point(406, 201)
        Me.txtAniso3D65.Name = "txtAniso3D65"
        Me.txtAniso3D65.ReadOnly = True
        Me.txtAniso3D65.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D65.TabIndex = 359
        Me.txtAniso3D65.TabStop = False
        '
        'txtAniso3D64
        '
        Me.txtAniso3D64.Location = New System.Drawing.Point(306, 201)
        Me.txtAniso3D64.Name = "txtAniso3D64"
        Me.txtAniso3D64.ReadOnly = True
        Me.txtAniso3D64.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D64.TabIndex = 358
        Me.txtAniso3D64.TabStop = False
        '
        'txtAniso3D63
        '
        Me.txtAniso3D63.Location = New System.Drawing.Point(206, 201)
        Me.txtAniso3D63.Name = "txtAniso3D63"
        Me.txtAniso3D63.ReadOnly = True
        Me.txtAniso3D63.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D63.TabIndex = 357
        Me.txtAniso3D63.TabStop = False
        '
        'txtAniso3D62
        '
        Me.txtAniso3D62.Location = New System.Drawing.Point(106, 201)
        Me.txtAniso3D62.Name = "txtAniso3D62"
        Me.txtAniso3D62.ReadOnly = True
        Me.txtAniso3D62.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D62.TabIndex = 356
        Me.txtAniso3D62.TabStop = False
        '
        'txtAniso3D61
        '
        Me.txtAniso3D61.Location = New System.Drawing.Point(6, 201)
        Me.txtAniso3D61.Name = "txtAniso3D61"
        Me.txtAniso3D61.ReadOnly = True
        Me.txtAniso3D61.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D61.TabIndex = 355
        Me.txtAniso3D61.TabStop = False
        '
        'txtAniso3D54
        '
        Me.txtAniso3D54.Location = New System.Drawing.Point(306, 174)
        Me.txtAniso3D54.Name = "txtAniso3D54"
        Me.txtAniso3D54.ReadOnly = True
        Me.txtAniso3D54.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D54.TabIndex = 354
        Me.txtAniso3D54.TabStop = False
        '
        'txtAniso3D53
        '
        Me.txtAniso3D53.Location = New System.Drawing.Point(206, 174)
        Me.txtAniso3D53.Name = "txtAniso3D53"
        Me.txtAniso3D53.ReadOnly = True
        Me.txtAniso3D53.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D53.TabIndex = 353
        Me.txtAniso3D53.TabStop = False
        '
        'txtAniso3D52
        '
        Me.txtAniso3D52.Location = New System.Drawing.Point(106, 174)
        Me.txtAniso3D52.Name = "txtAniso3D52"
        Me.txtAniso3D52.ReadOnly = True
        Me.txtAniso3D52.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D52.TabIndex = 352
        Me.txtAniso3D52.TabStop = False
        '
        'txtAniso3D51
        '
        Me.txtAniso3D51.Location = New System.Drawing.Point(6, 174)
        Me.txtAniso3D51.Name = "txtAniso3D51"
        Me.txtAniso3D51.ReadOnly = True
        Me.txtAniso3D51.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D51.TabIndex = 351
        Me.txtAniso3D51.TabStop = False
        '
        'txtAniso3D43
        '
        Me.txtAniso3D43.Location = New System.Drawing.Point(206, 147)
        Me.txtAniso3D43.Name = "txtAniso3D43"
        Me.txtAniso3D43.ReadOnly = True
        Me.txtAniso3D43.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D43.TabIndex = 350
        Me.txtAniso3D43.TabStop = False
        '
        'txtAniso3D42
        '
        Me.txtAniso3D42.Location = New System.Drawing.Point(106, 147)
        Me.txtAniso3D42.Name = "txtAniso3D42"
        Me.txtAniso3D42.ReadOnly = True
        Me.txtAniso3D42.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D42.TabIndex = 349
        Me.txtAniso3D42.TabStop = False
        '
        'txtAniso3D41
        '
        Me.txtAniso3D41.Location = New System.Drawing.Point(6, 147)
        Me.txtAniso3D41.Name = "txtAniso3D41"
        Me.txtAniso3D41.ReadOnly = True
        Me.txtAniso3D41.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D41.TabIndex = 348
        Me.txtAniso3D41.TabStop = False
        '
        'txtAniso3D32
        '
        Me.txtAniso3D32.Location = New System.Drawing.Point(106, 120)
        Me.txtAniso3D32.Name = "txtAniso3D32"
        Me.txtAniso3D32.ReadOnly = True
        Me.txtAniso3D32.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D32.TabIndex = 347
        Me.txtAniso3D32.TabStop = False
        '
        'txtAniso3D31
        '
        Me.txtAniso3D31.Location = New System.Drawing.Point(6, 120)
        Me.txtAniso3D31.Name = "txtAniso3D31"
        Me.txtAniso3D31.ReadOnly = True
        Me.txtAniso3D31.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D31.TabIndex = 346
        Me.txtAniso3D31.TabStop = False
        '
        'txtAniso3D21
        '
        Me.txtAniso3D21.Location = New System.Drawing.Point(6, 93)
        Me.txtAniso3D21.Name = "txtAniso3D21"
        Me.txtAniso3D21.ReadOnly = True
        Me.txtAniso3D21.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D21.TabIndex = 345
        Me.txtAniso3D21.TabStop = False
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(3, 17)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(136, 15)
        Me.Label44.TabIndex = 344
        Me.Label44.Text = "Material stiffness matrix"
        '
        'txtAniso3D66
        '
        Me.txtAniso3D66.Location = New System.Drawing.Point(506, 201)
        Me.txtAniso3D66.Name = "txtAniso3D66"
        Me.txtAniso3D66.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D66.TabIndex = 354
        '
        'txtAniso3D56
        '
        Me.txtAniso3D56.Location = New System.Drawing.Point(506, 174)
        Me.txtAniso3D56.Name = "txtAniso3D56"
        Me.txtAniso3D56.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D56.TabIndex = 348
        '
        'txtAniso3D55
        '
        Me.txtAniso3D55.Location = New System.Drawing.Point(406, 174)
        Me.txtAniso3D55.Name = "txtAniso3D55"
        Me.txtAniso3D55.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D55.TabIndex = 347
        '
        'txtUnitLocationAniso3D
        '
        Me.txtUnitLocationAniso3D.Location = New System.Drawing.Point(528, 228)
        Me.txtUnitLocationAniso3D.Name = "txtUnitLocationAniso3D"
        Me.txtUnitLocationAniso3D.Size = New System.Drawing.Size(72, 21)
        Me.txtUnitLocationAniso3D.TabIndex = 337
        Me.txtUnitLocationAniso3D.Visible = False
        '
        'txtAniso3D34
        '
        Me.txtAniso3D34.Location = New System.Drawing.Point(306, 120)
        Me.txtAniso3D34.Name = "txtAniso3D34"
        Me.txtAniso3D34.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D34.TabIndex = 334
        '
        'txtAniso3D35
        '
        Me.txtAniso3D35.Location = New System.Drawing.Point(406, 120)
        Me.txtAniso3D35.Name = "txtAniso3D35"
        Me.txtAniso3D35.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D35.TabIndex = 335
        '
        'txtAniso3D36
        '
        Me.txtAniso3D36.Location = New System.Drawing.Point(506, 120)
        Me.txtAniso3D36.Name = "txtAniso3D36"
        Me.txtAniso3D36.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D36.TabIndex = 336
        '
        'txtAniso3D33
        '
        Me.txtAniso3D33.Location = New System.Drawing.Point(206, 120)
        Me.txtAniso3D33.Name = "txtAniso3D33"
        Me.txtAniso3D33.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D33.TabIndex = 333
        '
        'txtAniso3D46
        '
        Me.txtAniso3D46.Location = New System.Drawing.Point(506, 147)
        Me.txtAniso3D46.Name = "txtAniso3D46"
        Me.txtAniso3D46.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D46.TabIndex = 342
        '
        'txtAniso3D45
        '
        Me.txtAniso3D45.Location = New System.Drawing.Point(406, 147)
        Me.txtAniso3D45.Name = "txtAniso3D45"
        Me.txtAniso3D45.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D45.TabIndex = 341
        '
        'txtAniso3D24
        '
        Me.txtAniso3D24.Location = New System.Drawing.Point(306, 93)
        Me.txtAniso3D24.Name = "txtAniso3D24"
        Me.txtAniso3D24.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D24.TabIndex = 328
        '
        'txtAniso3D25
        '
        Me.txtAniso3D25.Location = New System.Drawing.Point(406, 93)
        Me.txtAniso3D25.Name = "txtAniso3D25"
        Me.txtAniso3D25.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D25.TabIndex = 329
        '
        'txtAniso3D26
        '
        Me.txtAniso3D26.Location = New System.Drawing.Point(506, 93)
        Me.txtAniso3D26.Name = "txtAniso3D26"
        Me.txtAniso3D26.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D26.TabIndex = 330
        '
        'txtAniso3D23
        '
        Me.txtAniso3D23.Location = New System.Drawing.Point(206, 93)
        Me.txtAniso3D23.Name = "txtAniso3D23"
        Me.txtAniso3D23.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D23.TabIndex = 327
        '
        'txtAniso3D22
        '
        Me.txtAniso3D22.Location = New System.Drawing.Point(106, 93)
        Me.txtAniso3D22.Name = "txtAniso3D22"
        Me.txtAniso3D22.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D22.TabIndex = 326
        '
        'txtAniso3D44
        '
        Me.txtAniso3D44.Location = New System.Drawing.Point(306, 147)
        Me.txtAniso3D44.Name = "txtAniso3D44"
        Me.txtAniso3D44.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D44.TabIndex = 340
        '
        'txtAniso3D14
        '
        Me.txtAniso3D14.Location = New System.Drawing.Point(306, 66)
        Me.txtAniso3D14.Name = "txtAniso3D14"
        Me.txtAniso3D14.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D14.TabIndex = 322
        '
        'txtAniso3D15
        '
        Me.txtAniso3D15.Location = New System.Drawing.Point(406, 66)
        Me.txtAniso3D15.Name = "txtAniso3D15"
        Me.txtAniso3D15.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D15.TabIndex = 323
        '
        'txtAniso3D16
        '
        Me.txtAniso3D16.Location = New System.Drawing.Point(506, 66)
        Me.txtAniso3D16.Name = "txtAniso3D16"
        Me.txtAniso3D16.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D16.TabIndex = 324
        '
        'txtAniso3D13
        '
        Me.txtAniso3D13.Location = New System.Drawing.Point(206, 66)
        Me.txtAniso3D13.Name = "txtAniso3D13"
        Me.txtAniso3D13.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D13.TabIndex = 321
        '
        'txtAniso3D12
        '
        Me.txtAniso3D12.Location = New System.Drawing.Point(106, 66)
        Me.txtAniso3D12.Name = "txtAniso3D12"
        Me.txtAniso3D12.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D12.TabIndex = 320
        '
        'txtAniso3D11
        '
        Me.txtAniso3D11.Location = New System.Drawing.Point(6, 66)
        Me.txtAniso3D11.Name = "txtAniso3D11"
        Me.txtAniso3D11.Size = New System.Drawing.Size(94, 21)
        Me.txtAniso3D11.TabIndex = 319
        '
        'GrpSixDofSpring
        '
        Me.GrpSixDofSpring.Controls.Add(Me.Label129)
        Me.GrpSixDofSpring.Controls.Add(Me.Label128)
        Me.GrpSixDofSpring.Controls.Add(Me.Label127)
        Me.GrpSixDofSpring.Controls.Add(Me.Label124)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKRW)
        Me.GrpSixDofSpring.Controls.Add(Me.Label123)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKRV)
        Me.GrpSixDofSpring.Controls.Add(Me.Label122)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKRU)
        Me.GrpSixDofSpring.Controls.Add(Me.Label120)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKW)
        Me.GrpSixDofSpring.Controls.Add(Me.Label112)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKV)
        Me.GrpSixDofSpring.Controls.Add(Me.Label121)
        Me.GrpSixDofSpring.Controls.Add(Me.TxtKU)
        Me.GrpSixDofSpring.Location = New System.Drawing.Point(277, 6)
        Me.GrpSixDofSpring.Name = "GrpSixDofSpring"
        Me.GrpSixDofSpring.Size = New System.Drawing.Size(476, 325)
        Me.GrpSixDofSpring.TabIndex = 172
        Me.GrpSixDofSpring.TabStop = False
        '
        'Label129
        '
        Me.Label129.AutoSize = True
        Me.Label129.Location = New System.Drawing.Point(5, 181)
        Me.Label129.Name = "Label129"
        Me.Label129.Size = New System.Drawing.Size(89, 15)
        Me.Label129.TabIndex = 123
        Me.Label129.Text = "U, V, W = X, Y, Z"
        '
        'Label128
        '
        Me.Label128.AutoSize = True
        Me.Label128.Location = New System.Drawing.Point(5, 223)
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(207, 15)
        Me.Label128.TabIndex = 122
        Me.Label128.Text = "from offset forces to rotational DOFs."
        '
        'Label127
        '
        Me.Label127.AutoSize = True
        Me.Label127.Location = New System.Drawing.Point(5, 204)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(432, 15)
        Me.Label127.TabIndex = 121
        Me.Label127.Text = "Nodes should be coincident because the element does not transfer moments"
        '
        'Label124
        '
        Me.Label124.AutoSize = True
        Me.Label124.Location = New System.Drawing.Point(5, 152)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(161, 15)
        Me.Label124.TabIndex = 120
        Me.Label124.Text = "Rotational stiffness about W"
        Me.Label124.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKRW
        '
        Me.TxtKRW.Location = New System.Drawing.Point(196, 149)
        Me.TxtKRW.Name = "TxtKRW"
        Me.TxtKRW.Size = New System.Drawing.Size(232, 21)
        Me.TxtKRW.TabIndex = 75
        Me.TxtKRW.Visible = False
        '
        'Label123
        '
        Me.Label123.AutoSize = True
        Me.Label123.Location = New System.Drawing.Point(5, 125)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(157, 15)
        Me.Label123.TabIndex = 118
        Me.Label123.Text = "Rotational stiffness about V"
        Me.Label123.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKRV
        '
        Me.TxtKRV.Location = New System.Drawing.Point(196, 122)
        Me.TxtKRV.Name = "TxtKRV"
        Me.TxtKRV.Size = New System.Drawing.Size(232, 21)
        Me.TxtKRV.TabIndex = 74
        Me.TxtKRV.Visible = False
        '
        'Label122
        '
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(5, 98)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(159, 15)
        Me.Label122.TabIndex = 116
        Me.Label122.Text = "Rotational stiffness about U"
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKRU
        '
        Me.TxtKRU.Location = New System.Drawing.Point(196, 95)
        Me.TxtKRU.Name = "TxtKRU"
        Me.TxtKRU.Size = New System.Drawing.Size(232, 21)
        Me.TxtKRU.TabIndex = 73
        Me.TxtKRU.Visible = False
        '
        'Label120
        '
        Me.Label120.AutoSize = True
        Me.Label120.Location = New System.Drawing.Point(5, 71)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(69, 15)
        Me.Label120.TabIndex = 114
        Me.Label120.Text = "Stiffness W"
        Me.Label120.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKW
        '
        Me.TxtKW.Location = New System.Drawing.Point(196, 68)
        Me.TxtKW.Name = "TxtKW"
        Me.TxtKW.Size = New System.Drawing.Size(232, 21)
        Me.TxtKW.TabIndex = 72
        Me.TxtKW.Visible = False
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(5, 44)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(65, 15)
        Me.Label112.TabIndex = 112
        Me.Label112.Text = "Stiffness V"
        Me.Label112.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKV
        '
        Me.TxtKV.Location = New System.Drawing.Point(196, 41)
        Me.TxtKV.Name = "TxtKV"
        Me.TxtKV.Size = New System.Drawing.Size(232, 21)
        Me.TxtKV.TabIndex = 71
        Me.TxtKV.Visible = False
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(5, 17)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(67, 15)
        Me.Label121.TabIndex = 110
        Me.Label121.Text = "Stiffness U"
        Me.Label121.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtKU
        '
        Me.TxtKU.Location = New System.Drawing.Point(196, 14)
        Me.TxtKU.Name = "TxtKU"
        Me.TxtKU.Size = New System.Drawing.Size(232, 21)
        Me.TxtKU.TabIndex = 70
        Me.TxtKU.Visible = False
        '
        'GrpGap
        '
        Me.GrpGap.Controls.Add(Me.TxtGapGraphLocator)
        Me.GrpGap.Controls.Add(Me.LblGapForce)
        Me.GrpGap.Controls.Add(Me.TxtForceAtInfinity)
        Me.GrpGap.Controls.Add(Me.Label119)
        Me.GrpGap.Controls.Add(Me.TxtGapStiffness)
        Me.GrpGap.Controls.Add(Me.LblClearance)
        Me.GrpGap.Controls.Add(Me.TxtClearance)
        Me.GrpGap.Location = New System.Drawing.Point(277, 6)
        Me.GrpGap.Name = "GrpGap"
        Me.GrpGap.Size = New System.Drawing.Size(476, 325)
        Me.GrpGap.TabIndex = 170
        Me.GrpGap.TabStop = False
        '
        'TxtGapGraphLocator
        '
        Me.TxtGapGraphLocator.Location = New System.Drawing.Point(196, 94)
        Me.TxtGapGraphLocator.Name = "TxtGapGraphLocator"
        Me.TxtGapGraphLocator.Size = New System.Drawing.Size(232, 21)
        Me.TxtGapGraphLocator.TabIndex = 115
        Me.TxtGapGraphLocator.Visible = False
        '
        'LblGapForce
        '
        Me.LblGapForce.AutoSize = True
        Me.LblGapForce.Location = New System.Drawing.Point(6, 71)
        Me.LblGapForce.Name = "LblGapForce"
        Me.LblGapForce.Size = New System.Drawing.Size(106, 15)
        Me.LblGapForce.TabIndex = 114
        Me.LblGapForce.Text = "Force of open gap"
        Me.LblGapForce.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtForceAtInfinity
        '
        Me.TxtForceAtInfinity.Location = New System.Drawing.Point(196, 68)
        Me.TxtForceAtInfinity.Name = "TxtForceAtInfinity"
        Me.TxtForceAtInfinity.Size = New System.Drawing.Size(232, 21)
        Me.TxtForceAtInfinity.TabIndex = 113
        Me.TxtForceAtInfinity.Visible = False
        '
        'Label119
        '
        Me.Label119.AutoSize = True
        Me.Label119.Location = New System.Drawing.Point(5, 44)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(132, 15)
        Me.Label119.TabIndex = 112
        Me.Label119.Text = "Stiffness of closed gap"
        Me.Label119.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtGapStiffness
        '
        Me.TxtGapStiffness.Location = New System.Drawing.Point(196, 41)
        Me.TxtGapStiffness.Name = "TxtGapStiffness"
        Me.TxtGapStiffness.Size = New System.Drawing.Size(232, 21)
        Me.TxtGapStiffness.TabIndex = 111
        Me.TxtGapStiffness.Visible = False
        '
        'LblClearance
        '
        Me.LblClearance.AutoSize = True
        Me.LblClearance.Location = New System.Drawing.Point(5, 17)
        Me.LblClearance.Name = "LblClearance"
        Me.LblClearance.Size = New System.Drawing.Size(93, 15)
        Me.LblClearance.TabIndex = 110
        Me.LblClearance.Text = "Initial clearance"
        Me.LblClearance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtClearance
        '
        Me.TxtClearance.Location = New System.Drawing.Point(196, 14)
        Me.TxtClearance.Name = "TxtClearance"
        Me.TxtClearance.Size = New System.Drawing.Size(232, 21)
        Me.TxtClearance.TabIndex = 109
        Me.TxtClearance.Visible = False
        '
        'grpDamper
        '
        Me.grpDamper.Controls.Add(Me.lblDampingCoeff)
        Me.grpDamper.Controls.Add(Me.txtDampingCoeff)
        Me.grpDamper.Location = New System.Drawing.Point(277, 6)
        Me.grpDamper.Name = "grpDamper"
        Me.grpDamper.Size = New System.Drawing.Size(476, 325)
        Me.grpDamper.TabIndex = 169
        Me.grpDamper.TabStop = False
        '
        'lblDampingCoeff
        '
        Me.lblDampingCoeff.AutoSize = True
        Me.lblDampingCoeff.Location = New System.Drawing.Point(5, 17)
        Me.lblDampingCoeff.Name = "lblDampingCoeff"
        Me.lblDampingCoeff.Size = New System.Drawing.Size(161, 15)
        Me.lblDampingCoeff.TabIndex = 110
        Me.lblDampingCoeff.Text = "Viscous damping coefficient"
        Me.lblDampingCoeff.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDampingCoeff
        '
        Me.txtDampingCoeff.Location = New System.Drawing.Point(196, 14)
        Me.txtDampingCoeff.Name = "txtDampingCoeff"
        Me.txtDampingCoeff.Size = New System.Drawing.Size(232, 21)
        Me.txtDampingCoeff.TabIndex = 109
        Me.txtDampingCoeff.Visible = False
        '
        'grpSpring
        '
        Me.grpSpring.Controls.Add(Me.Label166)
        Me.grpSpring.Controls.Add(Me.txtSpringConstant)
        Me.grpSpring.Location = New System.Drawing.Point(277, 6)
        Me.grpSpring.Name = "grpSpring"
        Me.grpSpring.Size = New System.Drawing.Size(476, 325)
        Me.grpSpring.TabIndex = 150
        Me.grpSpring.TabStop = False
        '
        'Label166
        '
        Me.Label166.AutoSize = True
        Me.Label166.Location = New System.Drawing.Point(6, 17)
        Me.Label166.Name = "Label166"
        Me.Label166.Size = New System.Drawing.Size(93, 15)
        Me.Label166.TabIndex = 106
        Me.Label166.Text = "Spring constant"
        Me.Label166.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSpringConstant
        '
        Me.txtSpringConstant.Location = New System.Drawing.Point(196, 14)
        Me.txtSpringConstant.Name = "txtSpringConstant"
        Me.txtSpringConstant.Size = New System.Drawing.Size(232, 21)
        Me.txtSpringConstant.TabIndex = 74
        Me.txtSpringConstant.Visible = False
        '
        'grpNeoHooke
        '
        Me.grpNeoHooke.Controls.Add(Me.Label111)
        Me.grpNeoHooke.Controls.Add(Me.txtNeoHookeNu)
        Me.grpNeoHooke.Controls.Add(Me.txtThermalExpansionNeoHooke)
        Me.grpNeoHooke.Controls.Add(Me.Label104)
        Me.grpNeoHooke.Controls.Add(Me.PictureBox46)
        Me.grpNeoHooke.Controls.Add(Me.PictureBox47)
        Me.grpNeoHooke.Controls.Add(Me.txtNeoHookeD1)
        Me.grpNeoHooke.Controls.Add(Me.txtNeoHookeC10)
        Me.grpNeoHooke.Location = New System.Drawing.Point(277, 6)
        Me.grpNeoHooke.Name = "grpNeoHooke"
        Me.grpNeoHooke.Size = New System.Drawing.Size(476, 325)
        Me.grpNeoHooke.TabIndex = 165
        Me.grpNeoHooke.TabStop = False
        '
        'Label111
        '
        Me.Label111.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(6, 98)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(89, 15)
        Me.Label111.TabIndex = 372
        Me.Label111.Text = "Poisson's ratio"
        Me.Label111.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNeoHookeNu
        '
        Me.txtNeoHookeNu.Location = New System.Drawing.Point(196, 94)
        Me.txtNeoHookeNu.Name = "txtNeoHookeNu"
        Me.txtNeoHookeNu.ReadOnly = True
        Me.txtNeoHookeNu.Size = New System.Drawing.Size(155, 21)
        Me.txtNeoHookeNu.TabIndex = 363
        '
        'txtThermalExpansionNeoHooke
        '
        Me.txtThermalExpansionNeoHooke.Location = New System.Drawing.Point(196, 68)
        Me.txtThermalExpansionNeoHooke.Name = "txtThermalExpansionNeoHooke"
        Me.txtThermalExpansionNeoHooke.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalExpansionNeoHooke.TabIndex = 361
        Me.txtThermalExpansionNeoHooke.Visible = False
        '
        'Label104
        '
        Me.Label104.AutoSize = True
        Me.Label104.Location = New System.Drawing.Point(6, 71)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(171, 15)
        Me.Label104.TabIndex = 362
        Me.Label104.Text = "Thermal expansion coefficient"
        Me.Label104.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox46
        '
        Me.PictureBox46.Image = Global.Bridador.My.Resources.Resources.C10
        Me.PictureBox46.Location = New System.Drawing.Point(163, 19)
        Me.PictureBox46.Name = "PictureBox46"
        Me.PictureBox46.Size = New System.Drawing.Size(27, 15)
        Me.PictureBox46.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox46.TabIndex = 360
        Me.PictureBox46.TabStop = False
        '
        'PictureBox47
        '
        Me.PictureBox47.Image = Global.Bridador.My.Resources.Resources.D1
        Me.PictureBox47.Location = New System.Drawing.Point(169, 46)
        Me.PictureBox47.Name = "PictureBox47"
        Me.PictureBox47.Size = New System.Drawing.Size(21, 15)
        Me.PictureBox47.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox47.TabIndex = 357
        Me.PictureBox47.TabStop = False
        '
        'txtNeoHookeD1
        '
        Me.txtNeoHookeD1.Location = New System.Drawing.Point(196, 41)
        Me.txtNeoHookeD1.Name = "txtNeoHookeD1"
        Me.txtNeoHookeD1.Size = New System.Drawing.Size(232, 21)
        Me.txtNeoHookeD1.TabIndex = 67
        Me.txtNeoHookeD1.Visible = False
        '
        'txtNeoHookeC10
        '
        Me.txtNeoHookeC10.Location = New System.Drawing.Point(196, 14)
        Me.txtNeoHookeC10.Name = "txtNeoHookeC10"
        Me.txtNeoHookeC10.Size = New System.Drawing.Size(232, 21)
        Me.txtNeoHookeC10.TabIndex = 62
        Me.txtNeoHookeC10.Visible = False
        '
        'grpMooneyRivlin
        '
        Me.grpMooneyRivlin.Controls.Add(Me.Label118)
        Me.grpMooneyRivlin.Controls.Add(Me.txtMooneyRivlinNu)
        Me.grpMooneyRivlin.Controls.Add(Me.txtThermalExpansionMooneyRivlin)
        Me.grpMooneyRivlin.Controls.Add(Me.Label106)
        Me.grpMooneyRivlin.Controls.Add(Me.PictureBox52)
        Me.grpMooneyRivlin.Controls.Add(Me.PictureBox53)
        Me.grpMooneyRivlin.Controls.Add(Me.PictureBox56)
        Me.grpMooneyRivlin.Controls.Add(Me.txtMooneyRivlinD1)
        Me.grpMooneyRivlin.Controls.Add(Me.txtMooneyRivlinC01)
        Me.grpMooneyRivlin.Controls.Add(Me.txtMooneyRivlinC10)
        Me.grpMooneyRivlin.Location = New System.Drawing.Point(277, 6)
        Me.grpMooneyRivlin.Name = "grpMooneyRivlin"
        Me.grpMooneyRivlin.Size = New System.Drawing.Size(476, 325)
        Me.grpMooneyRivlin.TabIndex = 164
        Me.grpMooneyRivlin.TabStop = False
        '
        'Label118
        '
        Me.Label118.AutoSize = True
        Me.Label118.Location = New System.Drawing.Point(6, 124)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(89, 15)
        Me.Label118.TabIndex = 371
        Me.Label118.Text = "Poisson's ratio"
        Me.Label118.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMooneyRivlinNu
        '
        Me.txtMooneyRivlinNu.Location = New System.Drawing.Point(196, 121)
        Me.txtMooneyRivlinNu.Name = "txtMooneyRivlinNu"
        Me.txtMooneyRivlinNu.ReadOnly = True
        Me.txtMooneyRivlinNu.Size = New System.Drawing.Size(155, 21)
        Me.txtMooneyRivlinNu.TabIndex = 368
        '
        'txtThermalExpansionMooneyRivlin
        '
        Me.txtThermalExpansionMooneyRivlin.Location = New System.Drawing.Point(196, 94)
        Me.txtThermalExpansionMooneyRivlin.Name = "txtThermalExpansionMooneyRivlin"
        Me.txtThermalExpansionMooneyRivlin.Size = New System.Drawing.Size(232, 21)
        Me.txtThermalExpansionMooneyRivlin.TabIndex = 362
        Me.txtThermalExpansionMooneyRivlin.Visible = False
        '
        'Label106
        '
        Me.Label106.AutoSize = True
        Me.Label106.Location = New System.Drawing.Point(6, 97)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(171, 15)
        Me.Label106.TabIndex = 363
        Me.Label106.Text = "Thermal expansion coefficient"
        Me.Label106.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox52
        '
        Me.PictureBox52.Image = Global.Bridador.My.Resources.Resources.C01
        Me.PictureBox52.Location = New System.Drawing.Point(163, 46)
        Me.PictureBox52.Name = "PictureBox52"
        Me.PictureBox52.Size = New System.Drawing.Size(26, 15)
        Me.PictureBox52.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox52.TabIndex = 361
        Me.PictureBox52.TabStop = False
        '
        'PictureBox53
        '
        Me.PictureBox53.Image = Global.Bridador.My.Resources.Resources.C10
        Me.PictureBox53.Location = New System.Drawing.Point(163, 19)
        Me.PictureBox53.Name = "PictureBox53"
        Me.PictureBox53.Size = New System.Drawing.Size(27, 15)
        Me.PictureBox53.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox53.TabIndex = 360
        Me.PictureBox53.TabStop = False
        '
        'PictureBox56
        '
        Me.PictureBox56.Image = Global.Bridador.My.Resources.Resources.D1
        Me.PictureBox56.Location = New System.Drawing.Point(169, 72)
        Me.PictureBox56.Name = "PictureBox56"
    End Sub

End Class
