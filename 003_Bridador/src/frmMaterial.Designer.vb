Partial Class frmMaterial
    Inherits System.Windows.Forms.Form


    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtIa.Text = "Text1"
        Me.txtIa.Visible = False
        Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox3.Image = My.Resources.Resources.I
        Me.PictureBox3.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 183
        Me.PictureBox3.TabStop = False
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(275, 90)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(33, 22)
        Me.Label12.TabIndex = 176
        Me.Label12.Text = "d"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(275, 42)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(33, 22)
        Me.Label14.TabIndex = 174
        Me.Label14.Text = "b"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label15.BackColor = System.Drawing.SystemColors.Control
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(275, 18)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(33, 22)
        Me.Label15.TabIndex = 173
        Me.Label15.Text = "a"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label13.BackColor = System.Drawing.SystemColors.Control
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(275, 66)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(33, 22)
        Me.Label13.TabIndex = 175
        Me.Label13.Text = "c"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.grpT.Controls.Add(Me.txtTd)
        Me.grpT.Controls.Add(Me.txtTc)
        Me.grpT.Controls.Add(Me.txtTb)
        Me.grpT.Controls.Add(Me.txtTa)
        Me.grpT.Controls.Add(Me.PictureBox1)
        Me.grpT.Controls.Add(Me.Label2)
        Me.grpT.Controls.Add(Me.Label3)
        Me.grpT.Controls.Add(Me.Label4)
        Me.grpT.Controls.Add(Me.Label5)
        Me.grpT.Location = New System.Drawing.Point(144, 6)
        Me.grpT.Name = "grpT"
        Me.grpT.Size = New System.Drawing.Size(609, 325)
        Me.grpT.TabIndex = 16
        Me.grpT.TabStop = False
        'txtTd
        Me.txtTd.AcceptsReturn = True
        Me.txtTd.BackColor = System.Drawing.SystemColors.Window
        Me.txtTd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTd.Location = New System.Drawing.Point(329, 87)
        Me.txtTd.MaxLength = 0
        Me.txtTd.Name = "txtTd"
        Me.txtTd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTd.Size = New System.Drawing.Size(232, 21)
        Me.txtTd.TabIndex = 20
        Me.txtTd.Text = "Text4"
        Me.txtTd.Visible = False
        'txtTc
        Me.txtTc.AcceptsReturn = True
        Me.txtTc.BackColor = System.Drawing.SystemColors.Window
        Me.txtTc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTc.Location = New System.Drawing.Point(329, 63)
        Me.txtTc.MaxLength = 0
        Me.txtTc.Name = "txtTc"
        Me.txtTc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTc.Size = New System.Drawing.Size(232, 21)
        Me.txtTc.TabIndex = 19
        Me.txtTc.Text = "Text3"
        Me.txtTc.Visible = False
        'txtTb
        Me.txtTb.AcceptsReturn = True
        Me.txtTb.BackColor = System.Drawing.SystemColors.Window
        Me.txtTb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTb.Location = New System.Drawing.Point(329, 39)
        Me.txtTb.MaxLength = 0
        Me.txtTb.Name = "txtTb"
        Me.txtTb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTb.Size = New System.Drawing.Size(232, 21)
        Me.txtTb.TabIndex = 18
        Me.txtTb.Text = "Text2"
        Me.txtTb.Visible = False
        'txtTa
        Me.txtTa.AcceptsReturn = True
        Me.txtTa.BackColor = System.Drawing.SystemColors.Window
        Me.txtTa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTa.Location = New System.Drawing.Point(329, 15)
        Me.txtTa.MaxLength = 0
        Me.txtTa.Name = "txtTa"
        Me.txtTa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTa.Size = New System.Drawing.Size(232, 21)
        Me.txtTa.TabIndex = 17
        Me.txtTa.Text = "Text1"
        Me.txtTa.Visible = False
        'PictureBox1
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox1.Image = My.Resources.Resources.T
        Me.PictureBox1.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 183
        Me.PictureBox1.TabStop = False
        'Label2
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(275, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(33, 22)
        Me.Label2.TabIndex = 176
        Me.Label2.Text = "d"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label3
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(275, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(33, 22)
        Me.Label3.TabIndex = 175
        Me.Label3.Text = "c"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label4
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(275, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(33, 22)
        Me.Label4.TabIndex = 174
        Me.Label4.Text = "b"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label5
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(275, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(33, 22)
        Me.Label5.TabIndex = 173
        Me.Label5.Text = "a"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        'grpRectTube
        Me.grpRectTube.Controls.Add(Me.txtRectThickness)
        Me.grpRectTube.Controls.Add(Me.txtRectTubeb)
        Me.grpRectTube.Controls.Add(Me.txtRectTubea)
        Me.grpRectTube.Controls.Add(Me.PictureBox5)
        Me.grpRectTube.Controls.Add(Me.Label23)
        Me.grpRectTube.Controls.Add(Me.Label24)
        Me.grpRectTube.Controls.Add(Me.Label25)
        Me.grpRectTube.Location = New System.Drawing.Point(144, 6)
        Me.grpRectTube.Name = "grpRectTube"
        Me.grpRectTube.Size = New System.Drawing.Size(609, 325)
        Me.grpRectTube.TabIndex = 20
        Me.grpRectTube.TabStop = False
        'txtRectThickness
        Me.txtRectThickness.AcceptsReturn = True
        Me.txtRectThickness.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectThickness.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectThickness.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectThickness.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectThickness.Location = New System.Drawing.Point(329, 63)
        Me.txtRectThickness.MaxLength = 0
        Me.txtRectThickness.Name = "txtRectThickness"
        Me.txtRectThickness.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectThickness.Size = New System.Drawing.Size(113, 21)
        Me.txtRectThickness.TabIndex = 27
        Me.txtRectThickness.Text = "Text3"
        Me.txtRectThickness.Visible = False
        'txtRectTubeb
        Me.txtRectTubeb.AcceptsReturn = True
        Me.txtRectTubeb.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectTubeb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectTubeb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectTubeb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectTubeb.Location = New System.Drawing.Point(329, 39)
        Me.txtRectTubeb.MaxLength = 0
        Me.txtRectTubeb.Name = "txtRectTubeb"
        Me.txtRectTubeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectTubeb.Size = New System.Drawing.Size(113, 21)
        Me.txtRectTubeb.TabIndex = 26
        Me.txtRectTubeb.Text = "Text2"
        Me.txtRectTubeb.Visible = False
        'txtRectTubea
        Me.txtRectTubea.AcceptsReturn = True
        Me.txtRectTubea.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectTubea.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectTubea.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectTubea.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectTubea.Location = New System.Drawing.Point(329, 15)
        Me.txtRectTubea.MaxLength = 0
        Me.txtRectTubea.Name = "txtRectTubea"
        Me.txtRectTubea.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectTubea.Size = New System.Drawing.Size(113, 21)
        Me.txtRectTubea.TabIndex = 25
        Me.txtRectTubea.Text = "Text1"
        Me.txtRectTubea.Visible = False
        'PictureBox5
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox5.Image = My.Resources.Resources.RectTube
        Me.PictureBox5.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 183
        Me.PictureBox5.TabStop = False
        'Label23
        Me.Label23.BackColor = System.Drawing.SystemColors.Control
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(275, 66)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(33, 22)
        Me.Label23.TabIndex = 175
        Me.Label23.Text = "c"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label24
        Me.Label24.BackColor = System.Drawing.SystemColors.Control
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label24.Location = New System.Drawing.Point(275, 42)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(33, 22)
        Me.Label24.TabIndex = 174
        Me.Label24.Text = "b"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label25
        Me.Label25.BackColor = System.Drawing.SystemColors.Control
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label25.Location = New System.Drawing.Point(275, 18)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(33, 22)
        Me.Label25.TabIndex = 173
        Me.Label25.Text = "a"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopRight
        'grpC
        Me.grpC.Controls.Add(Me.txtCd)
        Me.grpC.Controls.Add(Me.lbld)
        Me.grpC.Controls.Add(Me.txtCc)
        Me.grpC.Controls.Add(Me.txtCb)
        Me.grpC.Controls.Add(Me.txtCa)
        Me.grpC.Controls.Add(Me.Picture2)
        Me.grpC.Controls.Add(Me.lblc)
        Me.grpC.Controls.Add(Me.lblb)
        Me.grpC.Controls.Add(Me.lbla)
        Me.grpC.Location = New System.Drawing.Point(144, 6)
        Me.grpC.Name = "grpC"
        Me.grpC.Size = New System.Drawing.Size(609, 325)
        Me.grpC.TabIndex = 15
        Me.grpC.TabStop = False
        'txtCd
        Me.txtCd.AcceptsReturn = True
        Me.txtCd.BackColor = System.Drawing.SystemColors.Window
        Me.txtCd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCd.Location = New System.Drawing.Point(329, 87)
        Me.txtCd.MaxLength = 0
        Me.txtCd.Name = "txtCd"
        Me.txtCd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCd.Size = New System.Drawing.Size(113, 21)
        Me.txtCd.TabIndex = 31
        Me.txtCd.Visible = False
        'lbld
        Me.lbld.BackColor = System.Drawing.SystemColors.Control
        Me.lbld.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbld.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbld.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbld.Location = New System.Drawing.Point(276, 90)
        Me.lbld.Name = "lbld"
        Me.lbld.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbld.Size = New System.Drawing.Size(33, 22)
        Me.lbld.TabIndex = 184
        Me.lbld.Text = "d"
        Me.lbld.TextAlign = System.Drawing.ContentAlignment.TopRight
        'txtCc
        Me.txtCc.AcceptsReturn = True
        Me.txtCc.BackColor = System.Drawing.SystemColors.Window
        Me.txtCc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCc.Location = New System.Drawing.Point(329, 63)
        Me.txtCc.MaxLength = 0
        Me.txtCc.Name = "txtCc"
        Me.txtCc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCc.Size = New System.Drawing.Size(113, 21)
        Me.txtCc.TabIndex = 30
        Me.txtCc.Visible = False
        'txtCb
        Me.txtCb.AcceptsReturn = True
        Me.txtCb.BackColor = System.Drawing.SystemColors.Window
        Me.txtCb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCb.Location = New System.Drawing.Point(329, 39)
        Me.txtCb.MaxLength = 0
        Me.txtCb.Name = "txtCb"
        Me.txtCb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCb.Size = New System.Drawing.Size(113, 21)
        Me.txtCb.TabIndex = 29
        Me.txtCb.Visible = False
        'txtCa
        Me.txtCa.AcceptsReturn = True
        Me.txtCa.BackColor = System.Drawing.SystemColors.Window
        Me.txtCa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCa.Location = New System.Drawing.Point(329, 15)
        Me.txtCa.MaxLength = 0
        Me.txtCa.Name = "txtCa"
        Me.txtCa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCa.Size = New System.Drawing.Size(113, 21)
        Me.txtCa.TabIndex = 28
        Me.txtCa.Visible = False
        'Picture2
        Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture2.Image = My.Resources.Resources.C
        Me.Picture2.Location = New System.Drawing.Point(6, 15)
        Me.Picture2.Name = "Picture2"
        Me.Picture2.Size = New System.Drawing.Size(126, 126)
        Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Picture2.TabIndex = 183
        Me.Picture2.TabStop = False
        'lblc
        Me.lblc.BackColor = System.Drawing.SystemColors.Control
        Me.lblc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblc.Location = New System.Drawing.Point(275, 66)
        Me.lblc.Name = "lblc"
        Me.lblc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblc.Size = New System.Drawing.Size(33, 22)
        Me.lblc.TabIndex = 175
        Me.lblc.Text = "c"
        Me.lblc.TextAlign = System.Drawing.ContentAlignment.TopRight
        'lblb
        Me.lblb.BackColor = System.Drawing.SystemColors.Control
        Me.lblb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblb.Location = New System.Drawing.Point(275, 42)
        Me.lblb.Name = "lblb"
        Me.lblb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblb.Size = New System.Drawing.Size(33, 22)
        Me.lblb.TabIndex = 174
        Me.lblb.Text = "b"
        Me.lblb.TextAlign = System.Drawing.ContentAlignment.TopRight
        'lbla
        Me.lbla.BackColor = System.Drawing.SystemColors.Control
        Me.lbla.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbla.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbla.Location = New System.Drawing.Point(275, 18)
        Me.lbla.Name = "lbla"
        Me.lbla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbla.Size = New System.Drawing.Size(33, 22)
        Me.lbla.TabIndex = 173
        Me.lbla.Text = "a"
        Me.lbla.TextAlign = System.Drawing.ContentAlignment.TopRight
        'GrpComposite
        Me.GrpComposite.Controls.Add(Me.CmdCompositeRowDown)
        Me.GrpComposite.Controls.Add(Me.CmdCompositeRowUp)
        Me.GrpComposite.Controls.Add(Me.DgvComposite)
        Me.GrpComposite.Location = New System.Drawing.Point(144, 6)
        Me.GrpComposite.Name = "GrpComposite"
        Me.GrpComposite.Size = New System.Drawing.Size(609, 325)
        Me.GrpComposite.TabIndex = 172
        Me.GrpComposite.TabStop = False
        'CmdCompositeRowDown
        Me.CmdCompositeRowDown.Location = New System.Drawing.Point(37, 293)
        Me.CmdCompositeRowDown.Name = "CmdCompositeRowDown"
        Me.CmdCompositeRowDown.Size = New System.Drawing.Size(25, 25)
        Me.CmdCompositeRowDown.TabIndex = 52
        Me.CmdCompositeRowDown.Text = "˅"
        Me.CmdCompositeRowDown.UseVisualStyleBackColor = True
        'CmdCompositeRowUp
        Me.CmdCompositeRowUp.Location = New System.Drawing.Point(6, 293)
        Me.CmdCompositeRowUp.Name = "CmdCompositeRowUp"
        Me.CmdCompositeRowUp.Size = New System.Drawing.Size(25, 25)
        Me.CmdCompositeRowUp.TabIndex = 51
        Me.CmdCompositeRowUp.Text = "˄"
        Me.CmdCompositeRowUp.UseVisualStyleBackColor = True
        'DgvComposite
        Me.DgvComposite.AllowUserToResizeColumns = False
        Me.DgvComposite.AllowUserToResizeRows = False
        Me.DgvComposite.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DgvComposite.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DgvComposite.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvComposite.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPly, Me.ColMaterial, Me.ColThickness, Me.ColAngle})
        Me.DgvComposite.Location = New System.Drawing.Point(6, 14)
        Me.DgvComposite.Name = "DgvComposite"
        Me.DgvComposite.RowHeadersVisible = False
        Me.DgvComposite.RowHeadersWidth = 50
        Me.DgvComposite.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvComposite.Size = New System.Drawing.Size(597, 273)
        Me.DgvComposite.TabIndex = 50
        'ColPly
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        Me.ColPly.DefaultCellStyle = DataGridViewCellStyle1
        Me.ColPly.FillWeight = 55.0!
        Me.ColPly.HeaderText = "Ply"
        Me.ColPly.Name = "ColPly"
        Me.ColPly.ReadOnly = True
        Me.ColPly.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        'ColMaterial
        Me.ColMaterial.FillWeight = 135.0!
        Me.ColMaterial.HeaderText = "Material"
        Me.ColMaterial.Name = "ColMaterial"
        'ColThickness
        Me.ColThickness.HeaderText = "Thickness"
        Me.ColThickness.Name = "ColThickness"
        Me.ColThickness.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        'ColAngle
        Me.ColAngle.HeaderText = "Angle"
        Me.ColAngle.Name = "ColAngle"
        Me.ColAngle.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        'grpUniformCircularTube
        Me.grpUniformCircularTube.Controls.Add(Me.txtCircularTubeID)
        Me.grpUniformCircularTube.Controls.Add(Me.txtCircularTubeOD)
        Me.grpUniformCircularTube.Controls.Add(Me.PictureBox7)
        Me.grpUniformCircularTube.Controls.Add(Me.Label34)
        Me.grpUniformCircularTube.Controls.Add(Me.Label35)
        Me.grpUniformCircularTube.Location = New System.Drawing.Point(144, 6)
        Me.grpUniformCircularTube.Name = "grpUniformCircularTube"
        Me.grpUniformCircularTube.Size = New System.Drawing.Size(609, 325)
        Me.grpUniformCircularTube.TabIndex = 22
        Me.grpUniformCircularTube.TabStop = False
        'txtCircularTubeID
        Me.txtCircularTubeID.AcceptsReturn = True
        Me.txtCircularTubeID.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularTubeID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularTubeID.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularTubeID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularTubeID.Location = New System.Drawing.Point(329, 39)
        Me.txtCircularTubeID.MaxLength = 0
        Me.txtCircularTubeID.Name = "txtCircularTubeID"
        Me.txtCircularTubeID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularTubeID.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularTubeID.TabIndex = 33
        Me.txtCircularTubeID.Text = "Text2"
        Me.txtCircularTubeID.Visible = False
        'txtCircularTubeOD
        Me.txtCircularTubeOD.AcceptsReturn = True
        Me.txtCircularTubeOD.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularTubeOD.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularTubeOD.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularTubeOD.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularTubeOD.Location = New System.Drawing.Point(329, 15)
        Me.txtCircularTubeOD.MaxLength = 0
        Me.txtCircularTubeOD.Name = "txtCircularTubeOD"
        Me.txtCircularTubeOD.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularTubeOD.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularTubeOD.TabIndex = 32
        Me.txtCircularTubeOD.Text = "Text1"
        Me.txtCircularTubeOD.Visible = False
        'PictureBox7
        Me.PictureBox7.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox7.Image = My.Resources.Resources.CircularTube
        Me.PictureBox7.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox7.TabIndex = 183
        Me.PictureBox7.TabStop = False
        'Label34
        Me.Label34.BackColor = System.Drawing.SystemColors.Control
        Me.Label34.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label34.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label34.Location = New System.Drawing.Point(275, 42)
        Me.Label34.Name = "Label34"
        Me.Label34.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label34.Size = New System.Drawing.Size(33, 22)
        Me.Label34.TabIndex = 174
        Me.Label34.Text = "ID"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label35
        Me.Label35.BackColor = System.Drawing.SystemColors.Control
        Me.Label35.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label35.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label35.Location = New System.Drawing.Point(275, 18)
        Me.Label35.Name = "Label35"
        Me.Label35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label35.Size = New System.Drawing.Size(33, 22)
        Me.Label35.TabIndex = 173
        Me.Label35.Text = "OD"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.TopRight
        'grpCircularBar
        Me.grpCircularBar.Controls.Add(Me.txtCircularBara)
        Me.grpCircularBar.Controls.Add(Me.PictureBox6)
        Me.grpCircularBar.Controls.Add(Me.Label30)
        Me.grpCircularBar.Location = New System.Drawing.Point(144, 6)
        Me.grpCircularBar.Name = "grpCircularBar"
        Me.grpCircularBar.Size = New System.Drawing.Size(609, 325)
        Me.grpCircularBar.TabIndex = 21
        Me.grpCircularBar.TabStop = False
        'txtCircularBara
        Me.txtCircularBara.AcceptsReturn = True
        Me.txtCircularBara.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularBara.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularBara.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularBara.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularBara.Location = New System.Drawing.Point(329, 15)
        Me.txtCircularBara.MaxLength = 0
        Me.txtCircularBara.Name = "txtCircularBara"
        Me.txtCircularBara.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularBara.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularBara.TabIndex = 34
        Me.txtCircularBara.Text = "Text1"
        Me.txtCircularBara.Visible = False
        'PictureBox6
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox6.Image = My.Resources.Resources.Circular
        Me.PictureBox6.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 183
        Me.PictureBox6.TabStop = False
        'Label30
        Me.Label30.BackColor = System.Drawing.SystemColors.Control
        Me.Label30.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label30.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label30.Location = New System.Drawing.Point(209, 18)
        Me.Label30.Name = "Label30"
        Me.Label30.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label30.Size = New System.Drawing.Size(99, 22)
        Me.Label30.TabIndex = 173
        Me.Label30.Text = "Diameter"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.TopRight
        'grpPlate
        Me.grpPlate.Controls.Add(Me.chkPlainStrain)
        Me.grpPlate.Controls.Add(Me.txtThickness)
        Me.grpPlate.Controls.Add(Me.lblThickness)
        Me.grpPlate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpPlate.Location = New System.Drawing.Point(277, 6)
        Me.grpPlate.Name = "grpPlate"
        Me.grpPlate.Size = New System.Drawing.Size(476, 325)
        Me.grpPlate.TabIndex = 13
        Me.grpPlate.TabStop = False
        'chkPlainStrain
        Me.chkPlainStrain.AutoSize = True
        Me.chkPlainStrain.Location = New System.Drawing.Point(196, 40)
        Me.chkPlainStrain.Name = "chkPlainStrain"
        Me.chkPlainStrain.Size = New System.Drawing.Size(92, 19)
        Me.chkPlainStrain.TabIndex = 49
        Me.chkPlainStrain.Text = "Plane strain"
        Me.chkPlainStrain.UseVisualStyleBackColor = True
        'txtThickness
        Me.txtThickness.Location = New System.Drawing.Point(196, 14)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(180, 21)
        Me.txtThickness.TabIndex = 48
        Me.txtThickness.Visible = False
        'lblThickness
        Me.lblThickness.AutoSize = True
        Me.lblThickness.Location = New System.Drawing.Point(10, 18)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(64, 15)
        Me.lblThickness.TabIndex = 203
        Me.lblThickness.Text = "Thickness"
        Me.lblThickness.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'grpL
        Me.grpL.Controls.Add(Me.ChkLAxisAligned)
        Me.grpL.Controls.Add(Me.txtTheta)
        Me.grpL.Controls.Add(Me.Label165)
        Me.grpL.Controls.Add(Me.txtLc)
        Me.grpL.Controls.Add(Me.txtLb)
        Me.grpL.Controls.Add(Me.txtLa)
        Me.grpL.Controls.Add(Me.PictureBox2)
        Me.grpL.Controls.Add(Me.Label8)
        Me.grpL.Controls.Add(Me.Label9)
        Me.grpL.Controls.Add(Me.Label10)
        Me.grpL.Location = New System.Drawing.Point(144, 6)
        Me.grpL.Name = "grpL"
        Me.grpL.Size = New System.Drawing.Size(609, 325)
        Me.grpL.TabIndex = 17
        Me.grpL.TabStop = False
        'ChkLAxisAligned
        Me.ChkLAxisAligned.AutoSize = True
        Me.ChkLAxisAligned.Location = New System.Drawing.Point(146, 91)
        Me.ChkLAxisAligned.Name = "ChkLAxisAligned"
        Me.ChkLAxisAligned.Size = New System.Drawing.Size(93, 19)
        Me.ChkLAxisAligned.TabIndex = 24
        Me.ChkLAxisAligned.Text = "Axis-aligned"
        Me.ChkLAxisAligned.UseVisualStyleBackColor = True
        'txtTheta
        Me.txtTheta.AcceptsReturn = True
        Me.txtTheta.BackColor = System.Drawing.SystemColors.Control
        Me.txtTheta.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTheta.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTheta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheta.Location = New System.Drawing.Point(329, 89)
        Me.txtTheta.MaxLength = 0
        Me.txtTheta.Name = "txtTheta"
        Me.txtTheta.ReadOnly = True
        Me.txtTheta.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTheta.Size = New System.Drawing.Size(155, 21)
        Me.txtTheta.TabIndex = 25
        'Label165
        Me.Label165.BackColor = System.Drawing.SystemColors.Control
        Me.Label165.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label165.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label165.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label165.Location = New System.Drawing.Point(276, 92)
        Me.Label165.Name = "Label165"
        Me.Label165.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label165.Size = New System.Drawing.Size(33, 22)
        Me.Label165.TabIndex = 184
        Me.Label165.Text = "θ"
        Me.Label165.TextAlign = System.Drawing.ContentAlignment.TopRight
        'txtLc
        Me.txtLc.AcceptsReturn = True
        Me.txtLc.BackColor = System.Drawing.SystemColors.Window
        Me.txtLc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLc.Location = New System.Drawing.Point(329, 63)
        Me.txtLc.MaxLength = 0
        Me.txtLc.Name = "txtLc"
        Me.txtLc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLc.Size = New System.Drawing.Size(113, 21)
        Me.txtLc.TabIndex = 23
        Me.txtLc.Text = "Text3"
        Me.txtLc.Visible = False
        'txtLb
        Me.txtLb.AcceptsReturn = True
        Me.txtLb.BackColor = System.Drawing.SystemColors.Window
        Me.txtLb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLb.Location = New System.Drawing.Point(329, 39)
        Me.txtLb.MaxLength = 0
        Me.txtLb.Name = "txtLb"
        Me.txtLb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLb.Size = New System.Drawing.Size(113, 21)
        Me.txtLb.TabIndex = 22
        Me.txtLb.Text = "Text2"
        Me.txtLb.Visible = False
        'txtLa
        Me.txtLa.AcceptsReturn = True
        Me.txtLa.BackColor = System.Drawing.SystemColors.Window
        Me.txtLa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLa.Location = New System.Drawing.Point(329, 15)
        Me.txtLa.MaxLength = 0
        Me.txtLa.Name = "txtLa"
        Me.txtLa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLa.Size = New System.Drawing.Size(113, 21)
        Me.txtLa.TabIndex = 21
        Me.txtLa.Text = "Text1"
        Me.txtLa.Visible = False
        'PictureBox2
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox2.Image = My.Resources.Resources.L
        Me.PictureBox2.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 183
        Me.PictureBox2.TabStop = False
        'Label8
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(275, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(33, 22)
        Me.Label8.TabIndex = 175
        Me.Label8.Text = "c"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label9
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(275, 42)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(33, 22)
        Me.Label9.TabIndex = 174
        Me.Label9.Text = "b"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label10
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(275, 18)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(33, 22)
        Me.Label10.TabIndex = 173
        Me.Label10.Text = "a"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        'grpRectBar
        Me.grpRectBar.Controls.Add(Me.txtRectBarb)
        Me.grpRectBar.Controls.Add(Me.txtRectBara)
        Me.grpRectBar.Controls.Add(Me.PictureBox4)
        Me.grpRectBar.Controls.Add(Me.Label19)
        Me.grpRectBar.Controls.Add(Me.Label20)
        Me.grpRectBar.Location = New System.Drawing.Point(144, 6)
        Me.grpRectBar.Name = "grpRectBar"
        Me.grpRectBar.Size = New System.Drawing.Size(609, 325)
        Me.grpRectBar.TabIndex = 19
        Me.grpRectBar.TabStop = False
        'txtRectBarb
        Me.txtRectBarb.AcceptsReturn = True
        Me.txtRectBarb.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectBarb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectBarb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectBarb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectBarb.Location = New System.Drawing.Point(329, 39)
        Me.txtRectBarb.MaxLength = 0
        Me.txtRectBarb.Name = "txtRectBarb"
        Me.txtRectBarb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectBarb.Size = New System.Drawing.Size(113, 21)
        Me.txtRectBarb.TabIndex = 36
        Me.txtRectBarb.Text = "Text2"
        Me.txtRectBarb.Visible = False
        'txtRectBara
        Me.txtRectBara.AcceptsReturn = True
        Me.txtRectBara.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectBara.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectBara.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectBara.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectBara.Location = New System.Drawing.Point(329, 15)
        Me.txtRectBara.MaxLength = 0
        Me.txtRectBara.Name = "txtRectBara"
        Me.txtRectBara.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectBara.Size = New System.Drawing.Size(113, 21)
        Me.txtRectBara.TabIndex = 35
        Me.txtRectBara.Text = "Text1"
        Me.txtRectBara.Visible = False
        'PictureBox4
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox4.Image = My.Resources.Resources.Rect
        Me.PictureBox4.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 183
        Me.PictureBox4.TabStop = False
        'Label19
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(275, 42)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(33, 22)
        Me.Label19.TabIndex = 174
        Me.Label19.Text = "b"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        'Label20
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(275, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(33, 22)
        Me.Label20.TabIndex = 173
        Me.Label20.Text = "a"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopRight
        'PnlSectionProperties
        Me.PnlSectionProperties.BackColor = System.Drawing.SystemColors.Control
        Me.PnlSectionProperties.Controls.Add(Me.TxtShearCenterWOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label139)
        Me.PnlSectionProperties.Controls.Add(Me.TxtShearCenterVOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label138)
        Me.PnlSectionProperties.Controls.Add(Me.txtAreaOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label67)
        Me.PnlSectionProperties.Controls.Add(Me.txtTorsionConstantOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label100)
        Me.PnlSectionProperties.Controls.Add(Me.txtIzzOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label101)
        Me.PnlSectionProperties.Controls.Add(Me.txtIyyOutput)
        Me.PnlSectionProperties.Controls.Add(Me.Label102)
        Me.PnlSectionProperties.Location = New System.Drawing.Point(283, 120)
        Me.PnlSectionProperties.Name = "PnlSectionProperties"
        Me.PnlSectionProperties.Size = New System.Drawing.Size(432, 147)
        Me.PnlSectionProperties.TabIndex = 148
        'TxtShearCenterWOutput
        Me.TxtShearCenterWOutput.Location = New System.Drawing.Point(190, 121)
        Me.TxtShearCenterWOutput.Name = "TxtShearCenterWOutput"
        Me.TxtShearCenterWOutput.Size = New System.Drawing.Size(87, 21)
        Me.TxtShearCenterWOutput.TabIndex = 220
        Me.TxtShearCenterWOutput.Visible = False
        'Label139
        Me.Label139.AutoSize = True
        Me.Label139.Location = New System.Drawing.Point(5, 124)
        Me.Label139.Name = "Label139"
        Me.Label139.Size = New System.Drawing.Size(91, 15)
        Me.Label139.TabIndex = 221
        Me.Label139.Text = "Shear center W"
        Me.Label139.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TxtShearCenterVOutput
        Me.TxtShearCenterVOutput.Location = New System.Drawing.Point(190, 97)
        Me.TxtShearCenterVOutput.Name = "TxtShearCenterVOutput"
        Me.TxtShearCenterVOutput.Size = New System.Drawing.Size(87, 21)
        Me.TxtShearCenterVOutput.TabIndex = 218
        Me.TxtShearCenterVOutput.Visible = False
        'Label138
        Me.Label138.AutoSize = True
        Me.Label138.Location = New System.Drawing.Point(5, 100)
        Me.Label138.Name = "Label138"
        Me.Label138.Size = New System.Drawing.Size(87, 15)
        Me.Label138.TabIndex = 219
        Me.Label138.Text = "Shear center V"
        Me.Label138.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtAreaOutput
        Me.txtAreaOutput.Location = New System.Drawing.Point(190, 73)
        Me.txtAreaOutput.Name = "txtAreaOutput"
        Me.txtAreaOutput.Size = New System.Drawing.Size(87, 21)
        Me.txtAreaOutput.TabIndex = 213
        Me.txtAreaOutput.Visible = False
        'Label67
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(5, 76)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(122, 15)
        Me.Label67.TabIndex = 217
        Me.Label67.Text = "Cross sectional area"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtTorsionConstantOutput
        Me.txtTorsionConstantOutput.Location = New System.Drawing.Point(190, 49)
        Me.txtTorsionConstantOutput.Name = "txtTorsionConstantOutput"
        Me.txtTorsionConstantOutput.Size = New System.Drawing.Size(88, 21)
        Me.txtTorsionConstantOutput.TabIndex = 212
        Me.txtTorsionConstantOutput.Visible = False
        'Label100
        Me.Label100.AutoSize = True
        Me.Label100.Location = New System.Drawing.Point(6, 52)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(98, 15)
        Me.Label100.TabIndex = 216
        Me.Label100.Text = "Torsion constant"
        Me.Label100.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtIzzOutput
        Me.txtIzzOutput.Location = New System.Drawing.Point(190, 25)
        Me.txtIzzOutput.Name = "txtIzzOutput"
        Me.txtIzzOutput.Size = New System.Drawing.Size(88, 21)
        Me.txtIzzOutput.TabIndex = 211
        Me.txtIzzOutput.Visible = False
        'Label101
        Me.Label101.AutoSize = True
        Me.Label101.Location = New System.Drawing.Point(6, 28)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(166, 15)
        Me.Label101.TabIndex = 215
        Me.Label101.Text = "2nd moment of area about W"
        Me.Label101.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtIyyOutput
        Me.txtIyyOutput.Location = New System.Drawing.Point(190, 1)
        Me.txtIyyOutput.Name = "txtIyyOutput"
        Me.txtIyyOutput.Size = New System.Drawing.Size(88, 21)
        Me.txtIyyOutput.TabIndex = 210
        Me.txtIyyOutput.Visible = False
        'Label102
        Me.Label102.AutoSize = True
        Me.Label102.Location = New System.Drawing.Point(6, 4)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(162, 15)
        Me.Label102.TabIndex = 214
        Me.Label102.Text = "2nd moment of area about V"
        Me.Label102.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPageMechanical
        Me.TabPageMechanical.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageMechanical.Controls.Add(Me.RdoSixDofSpring)
        Me.TabPageMechanical.Controls.Add(Me.RdoGap)
        Me.TabPageMechanical.Controls.Add(Me.rdoDamper)
        Me.TabPageMechanical.Controls.Add(Me.rdoSpringOnly)
        Me.TabPageMechanical.Controls.Add(Me.rdoTensionOnly)
        Me.TabPageMechanical.Controls.Add(Me.rdoNeoHooke)
        Me.TabPageMechanical.Controls.Add(Me.rdoComplianceMatrix)
        Me.TabPageMechanical.Controls.Add(Me.rdoMechNone)
        Me.TabPageMechanical.Controls.Add(Me.rdoAnisotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.rdoOrthotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.rdoIsotropic)
        Me.TabPageMechanical.Controls.Add(Me.rdoMooneyRivlin)
        Me.TabPageMechanical.Controls.Add(Me.grpMeTensionOnly)
        Me.TabPageMechanical.Controls.Add(Me.grpMeIsotropic)
        Me.TabPageMechanical.Controls.Add(Me.grpComplianceMatrix)
        Me.TabPageMechanical.Controls.Add(Me.grpOrthotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.grpAnisotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.GrpSixDofSpring)
        Me.TabPageMechanical.Controls.Add(Me.GrpGap)
        Me.TabPageMechanical.Controls.Add(Me.grpDamper)
        Me.TabPageMechanical.Controls.Add(Me.grpSpring)
        Me.TabPageMechanical.Controls.Add(Me.grpNeoHooke)
        Me.TabPageMechanical.Controls.Add(Me.grpMooneyRivlin)
        Me.TabPageMechanical.Location = New System.Drawing.Point(4, 24)
        Me.TabPageMechanical.Name = "TabPageMechanical"
        Me.TabPageMechanical.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMechanical.Size = New System.Drawing.Size(759, 338)
        Me.TabPageMechanical.TabIndex = 1
        Me.TabPageMechanical.Text = "Mechanical"
        'RdoSixDofSpring
        Me.RdoSixDofSpring.AutoSize = True
        Me.RdoSixDofSpring.Location = New System.Drawing.Point(6, 156)
        Me.RdoSixDofSpring.Name = "RdoSixDofSpring"
        Me.RdoSixDofSpring.Size = New System.Drawing.Size(98, 19)
        Me.RdoSixDofSpring.TabIndex = 57
        Me.RdoSixDofSpring.Text = "6 DOF spring"
        Me.RdoSixDofSpring.UseVisualStyleBackColor = True
        'RdoGap
        Me.RdoGap.AutoSize = True
        Me.RdoGap.Location = New System.Drawing.Point(6, 231)
        Me.RdoGap.Name = "RdoGap"
        Me.RdoGap.Size = New System.Drawing.Size(48, 19)
        Me.RdoGap.TabIndex = 60
        Me.RdoGap.Text = "Gap"
        Me.RdoGap.UseVisualStyleBackColor = True
        'rdoDamper
        Me.rdoDamper.AutoSize = True
        Me.rdoDamper.Location = New System.Drawing.Point(6, 181)
        Me.rdoDamper.Name = "rdoDamper"
        Me.rdoDamper.Size = New System.Drawing.Size(70, 19)
        Me.rdoDamper.TabIndex = 58
        Me.rdoDamper.Text = "Damper"
        Me.rdoDamper.UseVisualStyleBackColor = True
        'rdoSpringOnly
        Me.rdoSpringOnly.AutoSize = True
        Me.rdoSpringOnly.Location = New System.Drawing.Point(6, 131)
        Me.rdoSpringOnly.Name = "rdoSpringOnly"
        Me.rdoSpringOnly.Size = New System.Drawing.Size(61, 19)
        Me.rdoSpringOnly.TabIndex = 56
        Me.rdoSpringOnly.Text = "Spring"
        Me.rdoSpringOnly.UseVisualStyleBackColor = True
        'rdoTensionOnly
        Me.rdoTensionOnly.AutoSize = True
        Me.rdoTensionOnly.Location = New System.Drawing.Point(6, 206)
        Me.rdoTensionOnly.Name = "rdoTensionOnly"
        Me.rdoTensionOnly.Size = New System.Drawing.Size(94, 19)
        Me.rdoTensionOnly.TabIndex = 59
        Me.rdoTensionOnly.Text = "Tension only"
        Me.rdoTensionOnly.UseVisualStyleBackColor = True
        'rdoNeoHooke
        Me.rdoNeoHooke.AutoSize = True
        Me.rdoNeoHooke.Location = New System.Drawing.Point(6, 256)
        Me.rdoNeoHooke.Name = "rdoNeoHooke"
        Me.rdoNeoHooke.Size = New System.Drawing.Size(87, 19)
        Me.rdoNeoHooke.TabIndex = 61
        Me.rdoNeoHooke.Text = "Neo Hooke"
        Me.rdoNeoHooke.UseVisualStyleBackColor = True
        'rdoComplianceMatrix
        Me.rdoComplianceMatrix.AutoSize = True
        Me.rdoComplianceMatrix.Location = New System.Drawing.Point(6, 106)
        Me.rdoComplianceMatrix.Name = "rdoComplianceMatrix"
        Me.rdoComplianceMatrix.Size = New System.Drawing.Size(128, 19)
        Me.rdoComplianceMatrix.TabIndex = 55
        Me.rdoComplianceMatrix.Text = "Compliance matrix"
        Me.rdoComplianceMatrix.UseVisualStyleBackColor = True
        'rdoMechNone
        Me.rdoMechNone.AutoSize = True
        Me.rdoMechNone.Checked = True
        Me.rdoMechNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoMechNone.Name = "rdoMechNone"
        Me.rdoMechNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoMechNone.TabIndex = 50
        Me.rdoMechNone.TabStop = True
        Me.rdoMechNone.Text = "None"
        Me.rdoMechNone.UseVisualStyleBackColor = True
        'rdoAnisotropicSolid
        Me.rdoAnisotropicSolid.AutoSize = True
        Me.rdoAnisotropicSolid.Location = New System.Drawing.Point(6, 81)
        Me.rdoAnisotropicSolid.Name = "rdoAnisotropicSolid"
        Me.rdoAnisotropicSolid.Size = New System.Drawing.Size(109, 19)
        Me.rdoAnisotropicSolid.TabIndex = 54
        Me.rdoAnisotropicSolid.Text = "Stiffness matrix"
        Me.rdoAnisotropicSolid.UseVisualStyleBackColor = True
        'rdoOrthotropicSolid
        Me.rdoOrthotropicSolid.AutoSize = True
        Me.rdoOrthotropicSolid.Location = New System.Drawing.Point(6, 56)
        Me.rdoOrthotropicSolid.Name = "rdoOrthotropicSolid"
        Me.rdoOrthotropicSolid.Size = New System.Drawing.Size(85, 19)
        Me.rdoOrthotropicSolid.TabIndex = 52
        Me.rdoOrthotropicSolid.Text = "Orthotropic"
        Me.rdoOrthotropicSolid.UseVisualStyleBackColor = True
        'rdoIsotropic
        Me.rdoIsotropic.AutoSize = True
        Me.rdoIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoIsotropic.Name = "rdoIsotropic"
        Me.rdoIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoIsotropic.TabIndex = 51
        Me.rdoIsotropic.Text = "Isotropic"
        Me.rdoIsotropic.UseVisualStyleBackColor = True
        'rdoMooneyRivlin
        Me.rdoMooneyRivlin.AutoSize = True
        Me.rdoMooneyRivlin.Location = New System.Drawing.Point(6, 281)
        Me.rdoMooneyRivlin.Name = "rdoMooneyRivlin"
        Me.rdoMooneyRivlin.Size = New System.Drawing.Size(101, 19)
        Me.rdoMooneyRivlin.TabIndex = 62
        Me.rdoMooneyRivlin.Text = "Mooney-Rivlin"
        Me.rdoMooneyRivlin.UseVisualStyleBackColor = True
        'grpMeTensionOnly
        Me.grpMeTensionOnly.Controls.Add(Me.TxtCompressiveTensileModulusRatio)
        Me.grpMeTensionOnly.Controls.Add(Me.Label135)
        Me.grpMeTensionOnly.Controls.Add(Me.txtYoungsModulusTensionOnly)
        Me.grpMeTensionOnly.Controls.Add(Me.Label108)
        Me.grpMeTensionOnly.Location = New System.Drawing.Point(202, 6)
        Me.grpMeTensionOnly.Name = "grpMeTensionOnly"
        Me.grpMeTensionOnly.Size = New System.Drawing.Size(551, 325)
        Me.grpMeTensionOnly.TabIndex = 166
        Me.grpMeTensionOnly.TabStop = False
        'TxtCompressiveTensileModulusRatio
        Me.TxtCompressiveTensileModulusRatio.Location = New System.Drawing.Point(271, 41)
        Me.TxtCompressiveTensileModulusRatio.Name = "TxtCompressiveTensileModulusRatio"
        Me.TxtCompressiveTensileModulusRatio.Size = New System.Drawing.Size(232, 21)
        Me.TxtCompressiveTensileModulusRatio.TabIndex = 41
        Me.TxtCompressiveTensileModulusRatio.Visible = False
        'Label135
        Me.Label135.AutoSize = True
        Me.Label135.Location = New System.Drawing.Point(6, 44)
        Me.Label135.Name = "Label135"
        Me.Label135.Size = New System.Drawing.Size(215, 15)
        Me.Label135.TabIndex = 207
        Me.Label135.Text = "Compressive-to-tensile modulus ratio"
        Me.Label135.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtYoungsModulusTensionOnly
        Me.txtYoungsModulusTensionOnly.Location = New System.Drawing.Point(271, 14)
        Me.txtYoungsModulusTensionOnly.Name = "txtYoungsModulusTensionOnly"
        Me.txtYoungsModulusTensionOnly.Size = New System.Drawing.Size(232, 21)
        Me.txtYoungsModulusTensionOnly.TabIndex = 40
        Me.txtYoungsModulusTensionOnly.Visible = False
        'Label108
        Me.Label108.AutoSize = True
        Me.Label108.Location = New System.Drawing.Point(6, 17)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(102, 15)
        Me.Label108.TabIndex = 205
        Me.Label108.Text = "Young's modulus"
        Me.Label108.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'grpMeIsotropic
        Me.grpMeIsotropic.Controls.Add(Me.txtSpeedOfSound)
        Me.grpMeIsotropic.Controls.Add(Me.Label11)
        Me.grpMeIsotropic.Controls.Add(Me.TxtThermalExpansion)
        Me.grpMeIsotropic.Controls.Add(Me.Label45)
        Me.grpMeIsotropic.Controls.Add(Me.txtPoissonRatio)
        Me.grpMeIsotropic.Controls.Add(Me.Label38)
        Me.grpMeIsotropic.Controls.Add(Me.txtYoungsModulus)
        Me.grpMeIsotropic.Controls.Add(Me.Label37)
        Me.grpMeIsotropic.Location = New System.Drawing.Point(277, 6)
        Me.grpMeIsotropic.Name = "grpMeIsotropic"
        Me.grpMeIsotropic.Size = New System.Drawing.Size(476, 325)
        Me.grpMeIsotropic.TabIndex = 11
        Me.grpMeIsotropic.TabStop = False
        'txtSpeedOfSound
        Me.txtSpeedOfSound.Location = New System.Drawing.Point(196, 95)
        Me.txtSpeedOfSound.Name = "txtSpeedOfSound"
        Me.txtSpeedOfSound.Size = New System.Drawing.Size(232, 21)
        Me.txtSpeedOfSound.TabIndex = 80
        Me.txtSpeedOfSound.Visible = False
        'Label11
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 98)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 15)
        Me.Label11.TabIndex = 215
        Me.Label11.Text = "Speed of sound"
    End Sub

End Class
