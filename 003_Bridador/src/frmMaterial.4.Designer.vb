Partial Class frmMaterial
	Inherits System.Windows.Forms.Form
	
	#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart5()
		PictureBox14.TabIndex = 314
		PictureBox14.TabStop = False
		PictureBox13.Image = Global.Bridador.My.Resources.Resources.TsaiWuX12
		PictureBox13.Location = New System.Drawing.Point(306, 131)
		PictureBox13.Name = "PictureBox13"
		PictureBox13.Size = New System.Drawing.Size(27, 13)
		PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox13.TabIndex = 313
		PictureBox13.TabStop = False
		PictureBox12.Image = Global.Bridador.My.Resources.Resources.TsaiWuXC2
		PictureBox12.Location = New System.Drawing.Point(306, 99)
		PictureBox12.Name = "PictureBox12"
		PictureBox12.Size = New System.Drawing.Size(25, 18)
		PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox12.TabIndex = 312
		PictureBox12.TabStop = False
		PictureBox11.Image = Global.Bridador.My.Resources.Resources.TsaiWuXT2
		PictureBox11.Location = New System.Drawing.Point(306, 72)
		PictureBox11.Name = "PictureBox11"
		PictureBox11.Size = New System.Drawing.Size(25, 18)
		PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox11.TabIndex = 311
		PictureBox11.TabStop = False
		PictureBox10.Image = Global.Bridador.My.Resources.Resources.TsaiWuXC1
		PictureBox10.Location = New System.Drawing.Point(306, 44)
		PictureBox10.Name = "PictureBox10"
		PictureBox10.Size = New System.Drawing.Size(25, 18)
		PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox10.TabIndex = 310
		PictureBox10.TabStop = False
		PictureBox9.Image = Global.Bridador.My.Resources.Resources.TsaiWuXT1
		PictureBox9.Location = New System.Drawing.Point(306, 17)
		PictureBox9.Name = "PictureBox9"
		PictureBox9.Size = New System.Drawing.Size(25, 18)
		PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox9.TabIndex = 309
		PictureBox9.TabStop = False
		PictureBox8.Image = Global.Bridador.My.Resources.Resources.TsaiWuEquations
		PictureBox8.Location = New System.Drawing.Point(9, 227)
		PictureBox8.Name = "PictureBox8"
		PictureBox8.Size = New System.Drawing.Size(467, 85)
		PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		PictureBox8.TabIndex = 308
		PictureBox8.TabStop = False
		Label41.Location = New System.Drawing.Point(6, 184)
		Label41.Name = "Label41"
		Label41.Size = New System.Drawing.Size(565, 40)
		Label41.TabIndex = 307
		Label41.Text = "For isotropic and orthotropic materials, the 1 and 2 directions are the U and V d" & "irections respectively."
		Label40.AutoSize = True
		Label40.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Label40.Location = New System.Drawing.Point(6, 153)
		Label40.Name = "Label40"
		Label40.Size = New System.Drawing.Size(122, 15)
		Label40.TabIndex = 306
		Label40.Text = "Interaction coefficient"
		Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Label39.AutoSize = True
		Label39.Location = New System.Drawing.Point(6, 126)
		Label39.Name = "Label39"
		Label39.Size = New System.Drawing.Size(88, 15)
		Label39.TabIndex = 305
		Label39.Text = "Shear strength"
		Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Label31.AutoSize = True
		Label31.Location = New System.Drawing.Point(6, 99)
		Label31.Name = "Label31"
		Label31.Size = New System.Drawing.Size(246, 15)
		Label31.TabIndex = 304
		Label31.Text = "Uniaxial compressive strength in 2 direction"
		Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Label26.AutoSize = True
		Label26.Location = New System.Drawing.Point(6, 72)
		Label26.Name = "Label26"
		Label26.Size = New System.Drawing.Size(212, 15)
		Label26.TabIndex = 303
		Label26.Text = "Uniaxial tensile strength in 2 direction"
		Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Label22.AutoSize = True
		Label22.Location = New System.Drawing.Point(6, 44)
		Label22.Name = "Label22"
		Label22.Size = New System.Drawing.Size(246, 15)
		Label22.TabIndex = 302
		Label22.Text = "Uniaxial compressive strength in 1 direction"
		Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		txtTsaiWuFStar12.Location = New System.Drawing.Point(339, 150)
		txtTsaiWuFStar12.Name = "txtTsaiWuFStar12"
		txtTsaiWuFStar12.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuFStar12.TabIndex = 301
		txtTsaiWuFStar12.Visible = False
		txtTsaiWuX12.Location = New System.Drawing.Point(339, 123)
		txtTsaiWuX12.Name = "txtTsaiWuX12"
		txtTsaiWuX12.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuX12.TabIndex = 300
		txtTsaiWuX12.Visible = False
		txtTsaiWuXC2.Location = New System.Drawing.Point(339, 96)
		txtTsaiWuXC2.Name = "txtTsaiWuXC2"
		txtTsaiWuXC2.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuXC2.TabIndex = 299
		txtTsaiWuXC2.Visible = False
		txtTsaiWuXT2.Location = New System.Drawing.Point(339, 69)
		txtTsaiWuXT2.Name = "txtTsaiWuXT2"
		txtTsaiWuXT2.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuXT2.TabIndex = 295
		txtTsaiWuXT2.Visible = False
		txtTsaiWuXC1.Location = New System.Drawing.Point(339, 41)
		txtTsaiWuXC1.Name = "txtTsaiWuXC1"
		txtTsaiWuXC1.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuXC1.TabIndex = 294
		txtTsaiWuXC1.Visible = False
		txtTsaiWuXT1.Location = New System.Drawing.Point(339, 14)
		txtTsaiWuXT1.Name = "txtTsaiWuXT1"
		txtTsaiWuXT1.Size = New System.Drawing.Size(232, 21)
		txtTsaiWuXT1.TabIndex = 293
		txtTsaiWuXT1.Visible = False
		Label21.AutoSize = True
		Label21.Location = New System.Drawing.Point(6, 17)
		Label21.Name = "Label21"
		Label21.Size = New System.Drawing.Size(212, 15)
		Label21.TabIndex = 207
		Label21.Text = "Uniaxial tensile strength in 1 direction"
		Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		TabPagePiezo.BackColor = System.Drawing.SystemColors.Control
		TabPagePiezo.Controls.Add(rdoPzDMatrix)
		TabPagePiezo.Controls.Add(rdoPzEmatrix)
		TabPagePiezo.Controls.Add(rdoPzNone)
		TabPagePiezo.Controls.Add(grpPzDMatrix)
		TabPagePiezo.Controls.Add(grpPzEmatrix)
		TabPagePiezo.Location = New System.Drawing.Point(4, 24)
		TabPagePiezo.Name = "TabPagePiezo"
		TabPagePiezo.Padding = New System.Windows.Forms.Padding(3)
		TabPagePiezo.Size = New System.Drawing.Size(759, 338)
		TabPagePiezo.TabIndex = 6
		TabPagePiezo.Text = "Piezoelectric"
		rdoPzDMatrix.AutoSize = True
		rdoPzDMatrix.Location = New System.Drawing.Point(6, 56)
		rdoPzDMatrix.Name = "rdoPzDMatrix"
		rdoPzDMatrix.Size = New System.Drawing.Size(110, 19)
		rdoPzDMatrix.TabIndex = 158
		rdoPzDMatrix.Text = "strain matrix (d)"
		rdoPzDMatrix.UseVisualStyleBackColor = True
		rdoPzEmatrix.AutoSize = True
		rdoPzEmatrix.Location = New System.Drawing.Point(6, 31)
		rdoPzEmatrix.Name = "rdoPzEmatrix"
		rdoPzEmatrix.Size = New System.Drawing.Size(114, 19)
		rdoPzEmatrix.TabIndex = 106
		rdoPzEmatrix.Text = "stress matrix (e)"
		rdoPzEmatrix.UseVisualStyleBackColor = True
		rdoPzNone.AutoSize = True
		rdoPzNone.Location = New System.Drawing.Point(6, 6)
		rdoPzNone.Name = "rdoPzNone"
		rdoPzNone.Size = New System.Drawing.Size(55, 19)
		rdoPzNone.TabIndex = 105
		rdoPzNone.Text = "None"
		rdoPzNone.UseVisualStyleBackColor = True
		grpPzDMatrix.Controls.Add(Label103)
		grpPzDMatrix.Controls.Add(Label90)
		grpPzDMatrix.Controls.Add(Label42)
		grpPzDMatrix.Controls.Add(Label78)
		grpPzDMatrix.Controls.Add(Label86)
		grpPzDMatrix.Controls.Add(Label87)
		grpPzDMatrix.Controls.Add(Label88)
		grpPzDMatrix.Controls.Add(Label89)
		grpPzDMatrix.Controls.Add(txtdUnitLocation)
		grpPzDMatrix.Controls.Add(txtd323)
		grpPzDMatrix.Controls.Add(txtd313)
		grpPzDMatrix.Controls.Add(txtd312)
		grpPzDMatrix.Controls.Add(txtd333)
		grpPzDMatrix.Controls.Add(txtd322)
		grpPzDMatrix.Controls.Add(txtd311)
		grpPzDMatrix.Controls.Add(txtd223)
		grpPzDMatrix.Controls.Add(txtd213)
		grpPzDMatrix.Controls.Add(txtd212)
		grpPzDMatrix.Controls.Add(txtd233)
		grpPzDMatrix.Controls.Add(txtd222)
		grpPzDMatrix.Controls.Add(txtd211)
		grpPzDMatrix.Controls.Add(txtd123)
		grpPzDMatrix.Controls.Add(txtd113)
		grpPzDMatrix.Controls.Add(txtd112)
		grpPzDMatrix.Controls.Add(txtd133)
		grpPzDMatrix.Controls.Add(txtd122)
		grpPzDMatrix.Controls.Add(txtd111)
		grpPzDMatrix.FlatStyle = System.Windows.Forms.FlatStyle.System
		grpPzDMatrix.Location = New System.Drawing.Point(144, 6)
		grpPzDMatrix.Name = "grpPzDMatrix"
		grpPzDMatrix.Size = New System.Drawing.Size(609, 325)
		grpPzDMatrix.TabIndex = 159
		grpPzDMatrix.TabStop = False
		Label103.AutoSize = True
		Label103.Location = New System.Drawing.Point(421, 150)
		Label103.Name = "Label103"
		Label103.Size = New System.Drawing.Size(62, 15)
		Label103.TabIndex = 373
		Label103.Text = "m/V = C/N"
		Label90.AutoSize = True
		Label90.Location = New System.Drawing.Point(3, 17)
		Label90.Name = "Label90"
		Label90.Size = New System.Drawing.Size(270, 15)
		Label90.TabIndex = 372
		Label90.Text = "Piezoelectric strain matrix (d) (charge constants)"
		Label42.AutoSize = True
		Label42.Location = New System.Drawing.Point(539, 48)
		Label42.Name = "Label42"
		Label42.Size = New System.Drawing.Size(21, 15)
		Label42.TabIndex = 371
		Label42.Text = "12"
		Label78.AutoSize = True
		Label78.Location = New System.Drawing.Point(439, 48)
		Label78.Name = "Label78"
		Label78.Size = New System.Drawing.Size(21, 15)
		Label78.TabIndex = 370
		Label78.Text = "13"
		Label86.AutoSize = True
		Label86.Location = New System.Drawing.Point(341, 48)
		Label86.Name = "Label86"
		Label86.Size = New System.Drawing.Size(21, 15)
		Label86.TabIndex = 369
		Label86.Text = "23"
		Label87.AutoSize = True
		Label87.Location = New System.Drawing.Point(239, 48)
		Label87.Name = "Label87"
		Label87.Size = New System.Drawing.Size(21, 15)
		Label87.TabIndex = 368
		Label87.Text = "33"
		Label88.AutoSize = True
		Label88.Location = New System.Drawing.Point(139, 48)
		Label88.Name = "Label88"
		Label88.Size = New System.Drawing.Size(21, 15)
		Label88.TabIndex = 367
		Label88.Text = "22"
		Label89.AutoSize = True
		Label89.Location = New System.Drawing.Point(41, 48)
		Label89.Name = "Label89"
		Label89.Size = New System.Drawing.Size(20, 15)
		Label89.TabIndex = 366
		Label89.Text = "11"
		txtdUnitLocation.Location = New System.Drawing.Point(528, 147)
		txtdUnitLocation.Name = "txtdUnitLocation"
		txtdUnitLocation.Size = New System.Drawing.Size(72, 21)
		txtdUnitLocation.TabIndex = 318
		txtdUnitLocation.Visible = False
		txtd323.Location = New System.Drawing.Point(306, 120)
		txtd323.Name = "txtd323"
		txtd323.Size = New System.Drawing.Size(94, 21)
		txtd323.TabIndex = 315
		ToolTip1.SetToolTip(txtd323, "d_34")
		txtd313.Location = New System.Drawing.Point(406, 120)
		txtd313.Name = "txtd313"
		txtd313.Size = New System.Drawing.Size(94, 21)
		txtd313.TabIndex = 316
		ToolTip1.SetToolTip(txtd313, "d_35")
		txtd312.Location = New System.Drawing.Point(506, 120)
		txtd312.Name = "txtd312"
		txtd312.Size = New System.Drawing.Size(94, 21)
		txtd312.TabIndex = 317
		ToolTip1.SetToolTip(txtd312, "d_36")
		txtd333.Location = New System.Drawing.Point(206, 120)
		txtd333.Name = "txtd333"
		txtd333.Size = New System.Drawing.Size(94, 21)
		txtd333.TabIndex = 314
		ToolTip1.SetToolTip(txtd333, "d_33")
		txtd322.Location = New System.Drawing.Point(106, 120)
		txtd322.Name = "txtd322"
		txtd322.Size = New System.Drawing.Size(94, 21)
		txtd322.TabIndex = 313
		ToolTip1.SetToolTip(txtd322, "d_32")
		txtd311.Location = New System.Drawing.Point(6, 120)
		txtd311.Name = "txtd311"
		txtd311.Size = New System.Drawing.Size(94, 21)
		txtd311.TabIndex = 312
		ToolTip1.SetToolTip(txtd311, "d_31")
		txtd223.Location = New System.Drawing.Point(306, 93)
		txtd223.Name = "txtd223"
		txtd223.Size = New System.Drawing.Size(94, 21)
		txtd223.TabIndex = 309
		ToolTip1.SetToolTip(txtd223, "d_24")
		txtd213.Location = New System.Drawing.Point(406, 93)
		txtd213.Name = "txtd213"
		txtd213.Size = New System.Drawing.Size(94, 21)
		txtd213.TabIndex = 310
		ToolTip1.SetToolTip(txtd213, "d_25")
		txtd212.Location = New System.Drawing.Point(506, 93)
		txtd212.Name = "txtd212"
		txtd212.Size = New System.Drawing.Size(94, 21)
		txtd212.TabIndex = 311
		ToolTip1.SetToolTip(txtd212, "d_26")
		txtd233.Location = New System.Drawing.Point(206, 93)
		txtd233.Name = "txtd233"
		txtd233.Size = New System.Drawing.Size(94, 21)
		txtd233.TabIndex = 308
		ToolTip1.SetToolTip(txtd233, "d_23")
		txtd222.Location = New System.Drawing.Point(106, 93)
		txtd222.Name = "txtd222"
		txtd222.Size = New System.Drawing.Size(94, 21)
		txtd222.TabIndex = 307
		ToolTip1.SetToolTip(txtd222, "d_22")
		txtd211.Location = New System.Drawing.Point(6, 93)
		txtd211.Name = "txtd211"
		txtd211.Size = New System.Drawing.Size(94, 21)
		txtd211.TabIndex = 306
		ToolTip1.SetToolTip(txtd211, "d_21")
		txtd123.Location = New System.Drawing.Point(306, 66)
		txtd123.Name = "txtd123"
		txtd123.Size = New System.Drawing.Size(94, 21)
		txtd123.TabIndex = 303
		ToolTip1.SetToolTip(txtd123, "d_14")
		txtd113.Location = New System.Drawing.Point(406, 66)
		txtd113.Name = "txtd113"
		txtd113.Size = New System.Drawing.Size(94, 21)
		txtd113.TabIndex = 304
		ToolTip1.SetToolTip(txtd113, "d_15")
		txtd112.Location = New System.Drawing.Point(506, 66)
		txtd112.Name = "txtd112"
		txtd112.Size = New System.Drawing.Size(94, 21)
		txtd112.TabIndex = 305
		ToolTip1.SetToolTip(txtd112, "d_16")
		txtd133.Location = New System.Drawing.Point(206, 66)
		txtd133.Name = "txtd133"
		txtd133.Size = New System.Drawing.Size(94, 21)
		txtd133.TabIndex = 302
		ToolTip1.SetToolTip(txtd133, "d_13")
		txtd122.Location = New System.Drawing.Point(106, 66)
		txtd122.Name = "txtd122"
		txtd122.Size = New System.Drawing.Size(94, 21)
		txtd122.TabIndex = 301
		ToolTip1.SetToolTip(txtd122, "d_12")
		txtd111.Location = New System.Drawing.Point(6, 66)
		txtd111.Name = "txtd111"
		txtd111.Size = New System.Drawing.Size(94, 21)
		txtd111.TabIndex = 300
		ToolTip1.SetToolTip(txtd111, "d_11")
		grpPzEmatrix.Controls.Add(Label91)
		grpPzEmatrix.Controls.Add(Label69)
		grpPzEmatrix.Controls.Add(Label70)
		grpPzEmatrix.Controls.Add(Label71)
		grpPzEmatrix.Controls.Add(Label72)
		grpPzEmatrix.Controls.Add(Label73)
		grpPzEmatrix.Controls.Add(Label74)
		grpPzEmatrix.Controls.Add(txteUnitLocation)
		grpPzEmatrix.Controls.Add(txte323)
		grpPzEmatrix.Controls.Add(txte313)
		grpPzEmatrix.Controls.Add(txte312)
		grpPzEmatrix.Controls.Add(txte333)
		grpPzEmatrix.Controls.Add(txte322)
		grpPzEmatrix.Controls.Add(txte311)
		grpPzEmatrix.Controls.Add(txte223)
		grpPzEmatrix.Controls.Add(txte213)
		grpPzEmatrix.Controls.Add(txte212)
		grpPzEmatrix.Controls.Add(txte233)
		grpPzEmatrix.Controls.Add(txte222)
		grpPzEmatrix.Controls.Add(txte211)
		grpPzEmatrix.Controls.Add(txte123)
		grpPzEmatrix.Controls.Add(txte113)
		grpPzEmatrix.Controls.Add(txte112)
		grpPzEmatrix.Controls.Add(txte133)
		grpPzEmatrix.Controls.Add(txte122)
		grpPzEmatrix.Controls.Add(txte111)
		grpPzEmatrix.FlatStyle = System.Windows.Forms.FlatStyle.System
		grpPzEmatrix.Location = New System.Drawing.Point(144, 6)
		grpPzEmatrix.Name = "grpPzEmatrix"
		grpPzEmatrix.Size = New System.Drawing.Size(609, 325)
		grpPzEmatrix.TabIndex = 157
		grpPzEmatrix.TabStop = False
		Label91.AutoSize = True
		Label91.Location = New System.Drawing.Point(3, 17)
		Label91.Name = "Label91"
		Label91.Size = New System.Drawing.Size(168, 15)
		Label91.TabIndex = 372
		Label91.Text = "Piezoelectric stress matrix (e)"
		Label69.AutoSize = True
		Label69.Location = New System.Drawing.Point(539, 48)
		Label69.Name = "Label69"
		Label69.Size = New System.Drawing.Size(21, 15)
		Label69.TabIndex = 371
		Label69.Text = "12"
		Label70.AutoSize = True
		Label70.Location = New System.Drawing.Point(439, 48)
		Label70.Name = "Label70"
		Label70.Size = New System.Drawing.Size(21, 15)
		Label70.TabIndex = 370
		Label70.Text = "13"
		Label71.AutoSize = True
		Label71.Location = New System.Drawing.Point(341, 48)
		Label71.Name = "Label71"
		Label71.Size = New System.Drawing.Size(21, 15)
		Label71.TabIndex = 369
		Label71.Text = "23"
		Label72.AutoSize = True
		Label72.Location = New System.Drawing.Point(239, 48)
		Label72.Name = "Label72"
		Label72.Size = New System.Drawing.Size(21, 15)
		Label72.TabIndex = 368
		Label72.Text = "33"
		Label73.AutoSize = True
		Label73.Location = New System.Drawing.Point(139, 48)
		Label73.Name = "Label73"
		Label73.Size = New System.Drawing.Size(21, 15)
		Label73.TabIndex = 367
		Label73.Text = "22"
		Label74.AutoSize = True
		Label74.Location = New System.Drawing.Point(41, 48)
		Label74.Name = "Label74"
		Label74.Size = New System.Drawing.Size(20, 15)
		Label74.TabIndex = 366
		Label74.Text = "11"
		txteUnitLocation.Location = New System.Drawing.Point(528, 147)
		txteUnitLocation.Name = "txteUnitLocation"
		txteUnitLocation.Size = New System.Drawing.Size(72, 21)
		txteUnitLocation.TabIndex = 318
		txteUnitLocation.Visible = False
		txte323.Location = New System.Drawing.Point(306, 120)
		txte323.Name = "txte323"
		txte323.Size = New System.Drawing.Size(94, 21)
		txte323.TabIndex = 315
		ToolTip1.SetToolTip(txte323, "e_34")
		txte313.Location = New System.Drawing.Point(406, 120)
		txte313.Name = "txte313"
		txte313.Size = New System.Drawing.Size(94, 21)
		txte313.TabIndex = 316
		ToolTip1.SetToolTip(txte313, "e_35")
		txte312.Location = New System.Drawing.Point(506, 120)
		txte312.Name = "txte312"
		txte312.Size = New System.Drawing.Size(94, 21)
		txte312.TabIndex = 317
		ToolTip1.SetToolTip(txte312, "e_36")
		txte333.Location = New System.Drawing.Point(206, 120)
		txte333.Name = "txte333"
		txte333.Size = New System.Drawing.Size(94, 21)
		txte333.TabIndex = 314
		ToolTip1.SetToolTip(txte333, "e_33")
		txte322.Location = New System.Drawing.Point(106, 120)
		txte322.Name = "txte322"
		txte322.Size = New System.Drawing.Size(94, 21)
		txte322.TabIndex = 313
		ToolTip1.SetToolTip(txte322, "e_32")
		txte311.Location = New System.Drawing.Point(6, 120)
		txte311.Name = "txte311"
		txte311.Size = New System.Drawing.Size(94, 21)
		txte311.TabIndex = 312
		ToolTip1.SetToolTip(txte311, "e_31")
		txte223.Location = New System.Drawing.Point(306, 93)
		txte223.Name = "txte223"
		txte223.Size = New System.Drawing.Size(94, 21)
		txte223.TabIndex = 309
		ToolTip1.SetToolTip(txte223, "e_24")
		txte213.Location = New System.Drawing.Point(406, 93)
		txte213.Name = "txte213"
		txte213.Size = New System.Drawing.Size(94, 21)
		txte213.TabIndex = 310
		ToolTip1.SetToolTip(txte213, "e_25")
		txte212.Location = New System.Drawing.Point(506, 93)
		txte212.Name = "txte212"
		txte212.Size = New System.Drawing.Size(94, 21)
		txte212.TabIndex = 311
		ToolTip1.SetToolTip(txte212, "e_26")
		txte233.Location = New System.Drawing.Point(206, 93)
		txte233.Name = "txte233"
		txte233.Size = New System.Drawing.Size(94, 21)
		txte233.TabIndex = 308
		ToolTip1.SetToolTip(txte233, "e_23")
		txte222.Location = New System.Drawing.Point(106, 93)
		txte222.Name = "txte222"
		txte222.Size = New System.Drawing.Size(94, 21)
		txte222.TabIndex = 307
		ToolTip1.SetToolTip(txte222, "e_22")
		txte211.Location = New System.Drawing.Point(6, 93)
		txte211.Name = "txte211"
		txte211.Size = New System.Drawing.Size(94, 21)
		txte211.TabIndex = 306
		ToolTip1.SetToolTip(txte211, "e_21")
		txte123.Location = New System.Drawing.Point(306, 66)
		txte123.Name = "txte123"
		txte123.Size = New System.Drawing.Size(94, 21)
		txte123.TabIndex = 303
		ToolTip1.SetToolTip(txte123, "e_14")
		txte113.Location = New System.Drawing.Point(406, 66)
		txte113.Name = "txte113"
		txte113.Size = New System.Drawing.Size(94, 21)
		txte113.TabIndex = 304
		ToolTip1.SetToolTip(txte113, "e_15")
		txte112.Location = New System.Drawing.Point(506, 66)
		txte112.Name = "txte112"
		txte112.Size = New System.Drawing.Size(94, 21)
		txte112.TabIndex = 305
		ToolTip1.SetToolTip(txte112, "e_16")
		txte133.Location = New System.Drawing.Point(206, 66)
		txte133.Name = "txte133"
		txte133.Size = New System.Drawing.Size(94, 21)
		txte133.TabIndex = 302
		ToolTip1.SetToolTip(txte133, "e_13")
		txte122.Location = New System.Drawing.Point(106, 66)
		txte122.Name = "txte122"
		txte122.Size = New System.Drawing.Size(94, 21)
		txte122.TabIndex = 301
		ToolTip1.SetToolTip(txte122, "e_12")
		txte111.Location = New System.Drawing.Point(6, 66)
		txte111.Name = "txte111"
		txte111.Size = New System.Drawing.Size(94, 21)
		txte111.TabIndex = 300
		ToolTip1.SetToolTip(txte111, "e_11")
		TabCcx.BackColor = System.Drawing.SystemColors.Control
		TabCcx.Controls.Add(GrpCcxCustom)
		TabCcx.Controls.Add(RdoCcxCustom)
		TabCcx.Controls.Add(RdoCcxNone)
		TabCcx.Location = New System.Drawing.Point(4, 24)
		TabCcx.Name = "TabCcx"
		TabCcx.Padding = New System.Windows.Forms.Padding(3)
		TabCcx.Size = New System.Drawing.Size(759, 338)
		TabCcx.TabIndex = 9
		TabCcx.Text = "CCX"
		GrpCcxCustom.Controls.Add(TxtMaterialKeyword)
		GrpCcxCustom.Controls.Add(LblCcxUnits)
		GrpCcxCustom.Controls.Add(TxtCcxCustomText)
		GrpCcxCustom.Location = New System.Drawing.Point(81, 6)
		GrpCcxCustom.Name = "GrpCcxCustom"
		GrpCcxCustom.Size = New System.Drawing.Size(672, 325)
		GrpCcxCustom.TabIndex = 153
		GrpCcxCustom.TabStop = False
		TxtMaterialKeyword.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtMaterialKeyword.Location = New System.Drawing.Point(6, 15)
		TxtMaterialKeyword.Name = "TxtMaterialKeyword"
		TxtMaterialKeyword.ReadOnly = True
		TxtMaterialKeyword.Size = New System.Drawing.Size(660, 20)
		TxtMaterialKeyword.TabIndex = 110
		TxtMaterialKeyword.TabStop = False
		ToolTip1.SetToolTip(TxtMaterialKeyword, "Material name may be changed to resolve conflicts")
		LblCcxUnits.AutoSize = True
		LblCcxUnits.Location = New System.Drawing.Point(3, 298)
		LblCcxUnits.Name = "LblCcxUnits"
		LblCcxUnits.Size = New System.Drawing.Size(170, 15)
		LblCcxUnits.TabIndex = 12
		LblCcxUnits.Text = "Use the m,kg,s,K unit system."
		ToolTip1.SetToolTip(LblCcxUnits, "m	Length" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "kg	Mass" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "s	Time" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "K	Temperature unless redefined with *PHYSICAL CONSTANTS" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "N	Force" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Pa	Pressure" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "N.m	Moment" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "kg/m³	Density" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "m/s	Vel" & _
	"ocity" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "m/s²	Acceleration" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "W	Power")
		TxtCcxCustomText.AcceptsReturn = True
		TxtCcxCustomText.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtCcxCustomText.Location = New System.Drawing.Point(6, 42)
		TxtCcxCustomText.Multiline = True
		TxtCcxCustomText.Name = "TxtCcxCustomText"
		TxtCcxCustomText.Size = New System.Drawing.Size(660, 245)
		TxtCcxCustomText.TabIndex = 111
		ToolTip1.SetToolTip(TxtCcxCustomText, "Material definition containing material property cards.")
		RdoCcxCustom.AutoSize = True
		RdoCcxCustom.Location = New System.Drawing.Point(6, 31)
		RdoCcxCustom.Name = "RdoCcxCustom"
		RdoCcxCustom.Size = New System.Drawing.Size(69, 19)
		RdoCcxCustom.TabIndex = 101
		RdoCcxCustom.TabStop = True
		RdoCcxCustom.Text = "Custom"
		RdoCcxCustom.UseVisualStyleBackColor = True
		RdoCcxNone.AutoSize = True
		RdoCcxNone.Location = New System.Drawing.Point(6, 6)
		RdoCcxNone.Name = "RdoCcxNone"
		RdoCcxNone.Size = New System.Drawing.Size(55, 19)
		RdoCcxNone.TabIndex = 100
		RdoCcxNone.TabStop = True
		RdoCcxNone.Text = "None"
		RdoCcxNone.UseVisualStyleBackColor = True
		TabRadioss.BackColor = System.Drawing.SystemColors.Control
		TabRadioss.Controls.Add(RdoRadiossCustom)
		TabRadioss.Controls.Add(RdoRadiossNone)
		TabRadioss.Controls.Add(GrpRadiossCustom)
		TabRadioss.Location = New System.Drawing.Point(4, 24)
		TabRadioss.Name = "TabRadioss"
		TabRadioss.Padding = New System.Windows.Forms.Padding(3)
		TabRadioss.Size = New System.Drawing.Size(759, 338)
		TabRadioss.TabIndex = 10
		TabRadioss.Text = "OpenRadioss"
		RdoRadiossCustom.AutoSize = True
		RdoRadiossCustom.Location = New System.Drawing.Point(6, 31)
		RdoRadiossCustom.Name = "RdoRadiossCustom"
		RdoRadiossCustom.Size = New System.Drawing.Size(69, 19)
		RdoRadiossCustom.TabIndex = 101
		RdoRadiossCustom.TabStop = True
		RdoRadiossCustom.Text = "Custom"
		RdoRadiossCustom.UseVisualStyleBackColor = True
		RdoRadiossNone.AutoSize = True
		RdoRadiossNone.Location = New System.Drawing.Point(6, 6)
		RdoRadiossNone.Name = "RdoRadiossNone"
		RdoRadiossNone.Size = New System.Drawing.Size(55, 19)
		RdoRadiossNone.TabIndex = 100
		RdoRadiossNone.TabStop = True
		RdoRadiossNone.Text = "None"
		RdoRadiossNone.UseVisualStyleBackColor = True
		GrpRadiossCustom.Controls.Add(TxtFieldGuide)
		GrpRadiossCustom.Controls.Add(TxtMatTitle)
		GrpRadiossCustom.Controls.Add(TxtUnitId)
		GrpRadiossCustom.Controls.Add(TxtMatId)
		GrpRadiossCustom.Controls.Add(TxtLawName)
		GrpRadiossCustom.Controls.Add(TextBox1)
		GrpRadiossCustom.Controls.Add(LblRadiossUnits)
		GrpRadiossCustom.Controls.Add(TxtRadiossFieldContents)
		GrpRadiossCustom.Location = New System.Drawing.Point(81, 6)
		GrpRadiossCustom.Name = "GrpRadiossCustom"
		GrpRadiossCustom.Size = New System.Drawing.Size(672, 325)
		GrpRadiossCustom.TabIndex = 154
		GrpRadiossCustom.TabStop = False
		TxtFieldGuide.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		TxtFieldGuide.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtFieldGuide.Location = New System.Drawing.Point(6, 274)
		TxtFieldGuide.Multiline = True
		TxtFieldGuide.Name = "TxtFieldGuide"
		TxtFieldGuide.ReadOnly = True
		TxtFieldGuide.Size = New System.Drawing.Size(660, 21)
		TxtFieldGuide.TabIndex = 116
		TxtMatTitle.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtMatTitle.Location = New System.Drawing.Point(6, 42)
		TxtMatTitle.Name = "TxtMatTitle"
		TxtMatTitle.ReadOnly = True
		TxtMatTitle.Size = New System.Drawing.Size(660, 20)
		TxtMatTitle.TabIndex = 114
		TxtMatTitle.TabStop = False
		ToolTip1.SetToolTip(TxtMatTitle, "mat_title. May be changed to resolve conflicts")
		TxtUnitId.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtUnitId.Location = New System.Drawing.Point(320, 15)
		TxtUnitId.Name = "TxtUnitId"
		TxtUnitId.Size = New System.Drawing.Size(56, 20)
		TxtUnitId.TabIndex = 113
		ToolTip1.SetToolTip(TxtUnitId, "unit_ID (optional)")
		TxtMatId.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtMatId.Location = New System.Drawing.Point(258, 15)
		TxtMatId.Name = "TxtMatId"
		TxtMatId.ReadOnly = True
		TxtMatId.Size = New System.Drawing.Size(56, 20)
		TxtMatId.TabIndex = 112
		TxtMatId.TabStop = False
		TxtMatId.Text = "/#"
		ToolTip1.SetToolTip(TxtMatId, "mat_ID. May be changed when generating input file.")
		TxtLawName.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtLawName.Location = New System.Drawing.Point(68, 15)
		TxtLawName.Name = "TxtLawName"
		TxtLawName.Size = New System.Drawing.Size(184, 20)
		TxtLawName.TabIndex = 111
		ToolTip1.SetToolTip(TxtLawName, "Law name")
		TextBox1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TextBox1.Location = New System.Drawing.Point(6, 15)
		TextBox1.Name = "TextBox1"
		TextBox1.ReadOnly = True
		TextBox1.Size = New System.Drawing.Size(56, 20)
		TextBox1.TabIndex = 110
		TextBox1.TabStop = False
		TextBox1.Text = "/MAT/"
		LblRadiossUnits.AutoSize = True
		LblRadiossUnits.Location = New System.Drawing.Point(3, 298)
		LblRadiossUnits.Name = "LblRadiossUnits"
		LblRadiossUnits.Size = New System.Drawing.Size(443, 15)
		LblRadiossUnits.TabIndex = 12
		LblRadiossUnits.Text = "Use the m,kg,s,K unit system unless a local unit system is defined with /unit_ID." & _ 
	""
		ToolTip1.SetToolTip(LblRadiossUnits, "m	Length" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "kg	Mass" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "s	Time" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "K	Temperature unless redefined with *PHYSICAL CONSTANTS" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "N	Force" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Pa	Pressure" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "N.m	Moment" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "kg/m³	Density" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "m/s	Vel" & _ 
	"ocity" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "m/s²	Acceleration" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "W	Power")
		TxtRadiossFieldContents.AcceptsReturn = True
		TxtRadiossFieldContents.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TxtRadiossFieldContents.Location = New System.Drawing.Point(6, 67)
		TxtRadiossFieldContents.Multiline = True
		TxtRadiossFieldContents.Name = "TxtRadiossFieldContents"
		TxtRadiossFieldContents.Size = New System.Drawing.Size(660, 202)
		TxtRadiossFieldContents.TabIndex = 115
		ToolTip1.SetToolTip(TxtRadiossFieldContents, "Field contents")
		cmdClose.BackColor = System.Drawing.SystemColors.Control
		cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
		cmdClose.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		cmdClose.Location = New System.Drawing.Point(623, 384)
		cmdClose.Name = "cmdClose"
		cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		cmdClose.Size = New System.Drawing.Size(73, 25)
		cmdClose.TabIndex = 125
		cmdClose.Text = "OK"
		cmdClose.UseVisualStyleBackColor = False
		cmdCancel.BackColor = System.Drawing.SystemColors.Control
		cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		cmdCancel.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		cmdCancel.Location = New System.Drawing.Point(702, 384)
		cmdCancel.Name = "cmdCancel"
		cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		cmdCancel.Size = New System.Drawing.Size(73, 25)
		cmdCancel.TabIndex = 126
		cmdCancel.Text = "Cancel"
		cmdCancel.UseVisualStyleBackColor = False
		ToolTip1.AutoPopDelay = 5000
		ToolTip1.InitialDelay = 100
		ToolTip1.ReshowDelay = 100
		ToolTip1.ShowAlways = True
		CmdSaveToLibrary.AccessibleRole = System.Windows.Forms.AccessibleRole.None
		CmdSaveToLibrary.BackColor = System.Drawing.SystemColors.Control
		CmdSaveToLibrary.Cursor = System.Windows.Forms.Cursors.Default
		CmdSaveToLibrary.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		CmdSaveToLibrary.ForeColor = System.Drawing.SystemColors.ControlText
		CmdSaveToLibrary.Location = New System.Drawing.Point(12, 384)
		CmdSaveToLibrary.Name = "CmdSaveToLibrary"
		CmdSaveToLibrary.RightToLeft = System.Windows.Forms.RightToLeft.No
		CmdSaveToLibrary.Size = New System.Drawing.Size(122, 25)
		CmdSaveToLibrary.TabIndex = 127
		CmdSaveToLibrary.Text = "Save to library..."
		CmdSaveToLibrary.UseVisualStyleBackColor = False
		Me.AcceptButton = Me.cmdClose
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(791, 422)
		Me.Controls.Add(Me.CmdSaveToLibrary)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.Tab1)
		Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMaterial"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Materials"
		Me.Tab1.ResumeLayout(False)
		Me.TabPageGeometric.ResumeLayout(False)
		Me.TabPageGeometric.PerformLayout()
		Me.PnlStressRecovery.ResumeLayout(False)
		Me.PnlStressRecovery.PerformLayout()
		Me.grpUniformGeneralSection.ResumeLayout(False)
		Me.grpUniformGeneralSection.PerformLayout()
		CType(Me.picGeneralSection, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpI.ResumeLayout(False)
		Me.grpI.PerformLayout()
		CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpT.ResumeLayout(False)
		Me.grpT.PerformLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpRectTube.ResumeLayout(False)
		Me.grpRectTube.PerformLayout()
		CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpC.ResumeLayout(False)
		Me.grpC.PerformLayout()
		CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
		Me.GrpComposite.ResumeLayout(False)
		CType(Me.DgvComposite, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpUniformCircularTube.ResumeLayout(False)
		Me.grpUniformCircularTube.PerformLayout()
		CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpCircularBar.ResumeLayout(False)
		Me.grpCircularBar.PerformLayout()
		CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpPlate.ResumeLayout(False)
		Me.grpPlate.PerformLayout()
		Me.grpL.ResumeLayout(False)
		Me.grpL.PerformLayout()
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpRectBar.ResumeLayout(False)
		Me.grpRectBar.PerformLayout()
		CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PnlSectionProperties.ResumeLayout(False)
		Me.PnlSectionProperties.PerformLayout()
		Me.TabPageMechanical.ResumeLayout(False)
		Me.TabPageMechanical.PerformLayout()
		Me.grpMeTensionOnly.ResumeLayout(False)
		Me.grpMeTensionOnly.PerformLayout()
		Me.grpMeIsotropic.ResumeLayout(False)
		Me.grpMeIsotropic.PerformLayout()
		Me.grpComplianceMatrix.ResumeLayout(False)
		Me.grpComplianceMatrix.PerformLayout()
		Me.grpOrthotropicSolid.ResumeLayout(False)
		Me.grpOrthotropicSolid.PerformLayout()
		Me.grpAnisotropicSolid.ResumeLayout(False)
		Me.grpAnisotropicSolid.PerformLayout()
		Me.GrpSixDofSpring.ResumeLayout(False)
		Me.GrpSixDofSpring.PerformLayout()
		Me.GrpGap.ResumeLayout(False)
		Me.GrpGap.PerformLayout()
		Me.grpDamper.ResumeLayout(False)
		Me.grpDamper.PerformLayout()
		Me.grpSpring.ResumeLayout(False)
		Me.grpSpring.PerformLayout()
		Me.grpNeoHooke.ResumeLayout(False)
		Me.grpNeoHooke.PerformLayout()
		CType(Me.PictureBox46, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox47, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpMooneyRivlin.ResumeLayout(False)
		Me.grpMooneyRivlin.PerformLayout()
		CType(Me.PictureBox52, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox53, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox56, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TabPageDensity.ResumeLayout(False)
		Me.TabPageDensity.PerformLayout()
		Me.GrpDensityMass.ResumeLayout(False)
		Me.GrpDensityMass.PerformLayout()
		Me.grpDensitySimple.ResumeLayout(False)
		Me.grpDensitySimple.PerformLayout()
		Me.TabPagePlastic.ResumeLayout(False)
		Me.TabPagePlastic.PerformLayout()
		Me.GrpPlasticHardeningCurve.ResumeLayout(False)
		Me.GrpPlasticHardeningCurve.PerformLayout()
		Me.grpBilinearIsotropic.ResumeLayout(False)
		Me.grpBilinearIsotropic.PerformLayout()
		Me.grpRambergOsgood.ResumeLayout(False)
		Me.grpRambergOsgood.PerformLayout()
		CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpBilinearKinematic.ResumeLayout(False)
		Me.grpBilinearKinematic.PerformLayout()
		Me.TabPageThermal.ResumeLayout(False)
		Me.TabPageThermal.PerformLayout()
		Me.grpThIsotropic.ResumeLayout(False)
		Me.grpThIsotropic.PerformLayout()
		Me.grpThOrthotropicLocal.ResumeLayout(False)
		Me.grpThOrthotropicLocal.PerformLayout()
		Me.grpThTempDep.ResumeLayout(False)
		Me.grpThTempDep.PerformLayout()
		Me.TabPageEM.ResumeLayout(False)
		Me.TabPageEM.PerformLayout()
		Me.grpEMPermittivityType.ResumeLayout(False)
		Me.grpEMPermittivityType.PerformLayout()
		CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpEMTempDependent.ResumeLayout(False)
		Me.grpEMTempDependent.PerformLayout()
		Me.grpEMIsotropic.ResumeLayout(False)
		Me.grpEMIsotropic.PerformLayout()
		Me.grpEMPermittivityMatrix.ResumeLayout(False)
		Me.grpEMPermittivityMatrix.PerformLayout()
		Me.grpEMOrthotropic.ResumeLayout(False)
		Me.grpEMOrthotropic.PerformLayout()
		Me.grpEMResistor.ResumeLayout(False)
		Me.grpEMResistor.PerformLayout()
		Me.TabPageFailure.ResumeLayout(False)
		Me.TabPageFailure.PerformLayout()
		Me.grpFaVonMises.ResumeLayout(False)
		Me.grpFaVonMises.PerformLayout()
		Me.grpFaTsaiWu.ResumeLayout(False)
		Me.grpFaTsaiWu.PerformLayout()
		CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TabPagePiezo.ResumeLayout(False)
		Me.TabPagePiezo.PerformLayout()
		Me.grpPzDMatrix.ResumeLayout(False)
		Me.grpPzDMatrix.PerformLayout()
		Me.grpPzEmatrix.ResumeLayout(False)
		Me.grpPzEmatrix.PerformLayout()
		Me.TabCcx.ResumeLayout(False)
		Me.TabCcx.PerformLayout()
		Me.GrpCcxCustom.ResumeLayout(False)
		Me.GrpCcxCustom.PerformLayout()
		Me.TabRadioss.ResumeLayout(False)
		Me.TabRadioss.PerformLayout()
		Me.GrpRadiossCustom.ResumeLayout(False)
		Me.GrpRadiossCustom.PerformLayout()
		Me.ResumeLayout(False)
	End Sub
	#End Region 
End Class
