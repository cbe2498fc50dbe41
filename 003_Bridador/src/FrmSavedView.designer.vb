<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSavedView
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
        Me.components = New System.ComponentModel.Container
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.TxtAxisX = New System.Windows.Forms.TextBox
        Me.TxtAxisY = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.TxtAngle = New System.Windows.Forms.TextBox
        Me.TxtAxisZ = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtPanH = New System.Windows.Forms.TextBox
        Me.TxtPanV = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.TxtZoom = New System.Windows.Forms.TextBox
        Me.GrpRotate = New System.Windows.Forms.GroupBox
        Me.GrpZoom = New System.Windows.Forms.GroupBox
        Me.GrpPan = New System.Windows.Forms.GroupBox
        Me.ChkShowLoadsAndConstraints = New System.Windows.Forms.CheckBox
        Me.ChkShowLoadsAndConstraintsEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowNodeNumbersEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowNodeNumbers = New System.Windows.Forms.CheckBox
        Me.ChkShowElementNumbersEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowElementNumbers = New System.Windows.Forms.CheckBox
        Me.ChkShowElementAxesEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowElementAxes = New System.Windows.Forms.CheckBox
        Me.ChkShowThicknessEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowThickness = New System.Windows.Forms.CheckBox
        Me.ChkShowElementSurfaces = New System.Windows.Forms.CheckBox
        Me.ChkShowElementSurfacesEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowModelEdgesEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowModelEdges = New System.Windows.Forms.CheckBox
        Me.ChkShowElementEdgesEnable = New System.Windows.Forms.CheckBox
        Me.ChkShowElementEdges = New System.Windows.Forms.CheckBox
        Me.ChkDeformedViewEnable = New System.Windows.Forms.CheckBox
        Me.ChkDeformedView = New System.Windows.Forms.CheckBox
        Me.ChkUndeformedShapeEnable = New System.Windows.Forms.CheckBox
        Me.ChkUndeformedShape = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LblHideComponents = New System.Windows.Forms.Label
        Me.ChkHideComponentsEnable = New System.Windows.Forms.CheckBox
        Me.TxtHideComponents = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GrpRotate.SuspendLayout()
        Me.GrpZoom.SuspendLayout()
        Me.GrpPan.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(348, 399)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 202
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
        Me.cmdOK.Location = New System.Drawing.Point(269, 399)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 201
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'TxtAxisX
        '
        Me.TxtAxisX.Location = New System.Drawing.Point(121, 20)
        Me.TxtAxisX.Name = "TxtAxisX"
        Me.TxtAxisX.Size = New System.Drawing.Size(155, 21)
        Me.TxtAxisX.TabIndex = 1
        '
        'TxtAxisY
        '
        Me.TxtAxisY.Location = New System.Drawing.Point(121, 47)
        Me.TxtAxisY.Name = "TxtAxisY"
        Me.TxtAxisY.Size = New System.Drawing.Size(155, 21)
        Me.TxtAxisY.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 15)
        Me.Label7.TabIndex = 264
        Me.Label7.Text = "Axis Y"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 77)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 15)
        Me.Label8.TabIndex = 265
        Me.Label8.Text = "Axis Z"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 23)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 15)
        Me.Label9.TabIndex = 263
        Me.Label9.Text = "Axis X"
        '
        'TxtAngle
        '
        Me.TxtAngle.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtAngle.Location = New System.Drawing.Point(121, 101)
        Me.TxtAngle.Name = "TxtAngle"
        Me.TxtAngle.Size = New System.Drawing.Size(232, 21)
        Me.TxtAngle.TabIndex = 4
        Me.TxtAngle.Visible = False
        '
        'TxtAxisZ
        '
        Me.TxtAxisZ.Location = New System.Drawing.Point(121, 74)
        Me.TxtAxisZ.Name = "TxtAxisZ"
        Me.TxtAxisZ.Size = New System.Drawing.Size(155, 21)
        Me.TxtAxisZ.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 15)
        Me.Label1.TabIndex = 266
        Me.Label1.Text = "Angle"
        '
        'TxtPanH
        '
        Me.TxtPanH.Location = New System.Drawing.Point(121, 20)
        Me.TxtPanH.Name = "TxtPanH"
        Me.TxtPanH.Size = New System.Drawing.Size(232, 21)
        Me.TxtPanH.TabIndex = 6
        Me.TxtPanH.Visible = False
        '
        'TxtPanV
        '
        Me.TxtPanV.Location = New System.Drawing.Point(121, 47)
        Me.TxtPanV.Name = "TxtPanV"
        Me.TxtPanV.Size = New System.Drawing.Size(232, 21)
        Me.TxtPanV.TabIndex = 7
        Me.TxtPanV.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 15)
        Me.Label2.TabIndex = 270
        Me.Label2.Text = "Up"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 15)
        Me.Label3.TabIndex = 269
        Me.Label3.Text = "Right"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(91, 15)
        Me.Label10.TabIndex = 275
        Me.Label10.Text = "Viewport height"
        '
        'TxtZoom
        '
        Me.TxtZoom.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtZoom.Location = New System.Drawing.Point(121, 20)
        Me.TxtZoom.Name = "TxtZoom"
        Me.TxtZoom.Size = New System.Drawing.Size(232, 21)
        Me.TxtZoom.TabIndex = 5
        Me.TxtZoom.Visible = False
        '
        'GrpRotate
        '
        Me.GrpRotate.Controls.Add(Me.TxtAxisZ)
        Me.GrpRotate.Controls.Add(Me.TxtAngle)
        Me.GrpRotate.Controls.Add(Me.Label9)
        Me.GrpRotate.Controls.Add(Me.Label8)
        Me.GrpRotate.Controls.Add(Me.Label7)
        Me.GrpRotate.Controls.Add(Me.TxtAxisY)
        Me.GrpRotate.Controls.Add(Me.TxtAxisX)
        Me.GrpRotate.Controls.Add(Me.Label1)
        Me.GrpRotate.Location = New System.Drawing.Point(33, 12)
        Me.GrpRotate.Name = "GrpRotate"
        Me.GrpRotate.Size = New System.Drawing.Size(366, 137)
        Me.GrpRotate.TabIndex = 0
        Me.GrpRotate.TabStop = False
        Me.GrpRotate.Text = "Rotate"
        '
        'GrpZoom
        '
        Me.GrpZoom.Controls.Add(Me.Label10)
        Me.GrpZoom.Controls.Add(Me.TxtZoom)
        Me.GrpZoom.Location = New System.Drawing.Point(33, 155)
        Me.GrpZoom.Name = "GrpZoom"
        Me.GrpZoom.Size = New System.Drawing.Size(366, 55)
        Me.GrpZoom.TabIndex = 0
        Me.GrpZoom.TabStop = False
        Me.GrpZoom.Text = "Zoom"
        '
        'GrpPan
        '
        Me.GrpPan.Controls.Add(Me.Label3)
        Me.GrpPan.Controls.Add(Me.Label2)
        Me.GrpPan.Controls.Add(Me.TxtPanV)
        Me.GrpPan.Controls.Add(Me.TxtPanH)
        Me.GrpPan.Location = New System.Drawing.Point(33, 216)
        Me.GrpPan.Name = "GrpPan"
        Me.GrpPan.Size = New System.Drawing.Size(366, 82)
        Me.GrpPan.TabIndex = 0
        Me.GrpPan.TabStop = False
        Me.GrpPan.Text = "Pan"
        '
        'ChkShowLoadsAndConstraints
        '
        Me.ChkShowLoadsAndConstraints.BackColor = System.Drawing.SystemColors.Control
        Me.ChkShowLoadsAndConstraints.Image = My.Resources.Resources.LoadsVisibility
        Me.ChkShowLoadsAndConstraints.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowLoadsAndConstraints.Location = New System.Drawing.Point(33, 310)
        Me.ChkShowLoadsAndConstraints.Name = "ChkShowLoadsAndConstraints"
        Me.ChkShowLoadsAndConstraints.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowLoadsAndConstraints.TabIndex = 55
        Me.ChkShowLoadsAndConstraints.Text = "Show loads and constraints"
        Me.ChkShowLoadsAndConstraints.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowLoadsAndConstraints.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowLoadsAndConstraints.UseVisualStyleBackColor = False
        '
        'ChkShowLoadsAndConstraintsEnable
        '
        Me.ChkShowLoadsAndConstraintsEnable.AutoSize = True
        Me.ChkShowLoadsAndConstraintsEnable.Location = New System.Drawing.Point(12, 316)
        Me.ChkShowLoadsAndConstraintsEnable.Name = "ChkShowLoadsAndConstraintsEnable"
        Me.ChkShowLoadsAndConstraintsEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowLoadsAndConstraintsEnable.TabIndex = 284
        Me.ChkShowLoadsAndConstraintsEnable.UseVisualStyleBackColor = True
        '
        'ChkShowNodeNumbersEnable
        '
        Me.ChkShowNodeNumbersEnable.AutoSize = True
        Me.ChkShowNodeNumbersEnable.Location = New System.Drawing.Point(12, 343)
        Me.ChkShowNodeNumbersEnable.Name = "ChkShowNodeNumbersEnable"
        Me.ChkShowNodeNumbersEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowNodeNumbersEnable.TabIndex = 286
        Me.ChkShowNodeNumbersEnable.UseVisualStyleBackColor = True
        '
        'ChkShowNodeNumbers
        '
        Me.ChkShowNodeNumbers.BackColor = System.Drawing.SystemColors.Control
        Me.ChkShowNodeNumbers.Image = My.Resources.Resources.NodeNumbers
        Me.ChkShowNodeNumbers.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowNodeNumbers.Location = New System.Drawing.Point(33, 337)
        Me.ChkShowNodeNumbers.Name = "ChkShowNodeNumbers"
        Me.ChkShowNodeNumbers.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowNodeNumbers.TabIndex = 285
        Me.ChkShowNodeNumbers.Text = "Show node numbers"
        Me.ChkShowNodeNumbers.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowNodeNumbers.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowNodeNumbers.UseVisualStyleBackColor = False
        '
        'ChkShowElementNumbersEnable
        '
        Me.ChkShowElementNumbersEnable.AutoSize = True
        Me.ChkShowElementNumbersEnable.Location = New System.Drawing.Point(12, 370)
        Me.ChkShowElementNumbersEnable.Name = "ChkShowElementNumbersEnable"
        Me.ChkShowElementNumbersEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowElementNumbersEnable.TabIndex = 288
        Me.ChkShowElementNumbersEnable.UseVisualStyleBackColor = True
        '
        'ChkShowElementNumbers
        '
        Me.ChkShowElementNumbers.Image = My.Resources.Resources.Element_numbers
        Me.ChkShowElementNumbers.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowElementNumbers.Location = New System.Drawing.Point(33, 364)
        Me.ChkShowElementNumbers.Name = "ChkShowElementNumbers"
        Me.ChkShowElementNumbers.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowElementNumbers.TabIndex = 287
        Me.ChkShowElementNumbers.Text = "Show element numbers"
        Me.ChkShowElementNumbers.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowElementNumbers.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowElementNumbers.UseVisualStyleBackColor = True
        '
        'ChkShowElementAxesEnable
        '
        Me.ChkShowElementAxesEnable.AutoSize = True
        Me.ChkShowElementAxesEnable.Location = New System.Drawing.Point(12, 397)
        Me.ChkShowElementAxesEnable.Name = "ChkShowElementAxesEnable"
        Me.ChkShowElementAxesEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowElementAxesEnable.TabIndex = 290
        Me.ChkShowElementAxesEnable.UseVisualStyleBackColor = True
        '
        'ChkShowElementAxes
        '
        Me.ChkShowElementAxes.Image = My.Resources.Resources.element_axes
        Me.ChkShowElementAxes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowElementAxes.Location = New System.Drawing.Point(33, 391)
        Me.ChkShowElementAxes.Name = "ChkShowElementAxes"
        Me.ChkShowElementAxes.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowElementAxes.TabIndex = 289
        Me.ChkShowElementAxes.Text = "Show element axes"
        Me.ChkShowElementAxes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowElementAxes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowElementAxes.UseVisualStyleBackColor = True
        '
        'ChkShowThicknessEnable
        '
        Me.ChkShowThicknessEnable.AutoSize = True
        Me.ChkShowThicknessEnable.Location = New System.Drawing.Point(12, 424)
        Me.ChkShowThicknessEnable.Name = "ChkShowThicknessEnable"
        Me.ChkShowThicknessEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowThicknessEnable.TabIndex = 292
        Me.ChkShowThicknessEnable.UseVisualStyleBackColor = True
        '
        'ChkShowThickness
        '
        Me.ChkShowThickness.Image = My.Resources.Resources.ThickShells
        Me.ChkShowThickness.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowThickness.Location = New System.Drawing.Point(33, 418)
        Me.ChkShowThickness.Name = "ChkShowThickness"
        Me.ChkShowThickness.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowThickness.TabIndex = 291
        Me.ChkShowThickness.Text = "Show thickness"
        Me.ChkShowThickness.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowThickness.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowThickness.UseVisualStyleBackColor = True
        '
        'ChkShowElementSurfaces
        '
        Me.ChkShowElementSurfaces.Image = My.Resources.Resources.ShowSurfaces
        Me.ChkShowElementSurfaces.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowElementSurfaces.Location = New System.Drawing.Point(33, 445)
        Me.ChkShowElementSurfaces.Name = "ChkShowElementSurfaces"
        Me.ChkShowElementSurfaces.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowElementSurfaces.TabIndex = 293
        Me.ChkShowElementSurfaces.Text = "Show element surfaces"
        Me.ChkShowElementSurfaces.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowElementSurfaces.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowElementSurfaces.UseVisualStyleBackColor = True
        '
        'ChkShowElementSurfacesEnable
        '
        Me.ChkShowElementSurfacesEnable.AutoSize = True
        Me.ChkShowElementSurfacesEnable.Location = New System.Drawing.Point(12, 451)
        Me.ChkShowElementSurfacesEnable.Name = "ChkShowElementSurfacesEnable"
        Me.ChkShowElementSurfacesEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowElementSurfacesEnable.TabIndex = 294
        Me.ChkShowElementSurfacesEnable.UseVisualStyleBackColor = True
        '
        'ChkShowModelEdgesEnable
        '
        Me.ChkShowModelEdgesEnable.AutoSize = True
        Me.ChkShowModelEdgesEnable.Location = New System.Drawing.Point(12, 478)
        Me.ChkShowModelEdgesEnable.Name = "ChkShowModelEdgesEnable"
        Me.ChkShowModelEdgesEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowModelEdgesEnable.TabIndex = 296
        Me.ChkShowModelEdgesEnable.UseVisualStyleBackColor = True
        '
        'ChkShowModelEdges
        '
        Me.ChkShowModelEdges.Image = My.Resources.Resources.ModelEdges
        Me.ChkShowModelEdges.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowModelEdges.Location = New System.Drawing.Point(33, 472)
        Me.ChkShowModelEdges.Name = "ChkShowModelEdges"
        Me.ChkShowModelEdges.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowModelEdges.TabIndex = 295
        Me.ChkShowModelEdges.Text = "Show model edges"
        Me.ChkShowModelEdges.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowModelEdges.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowModelEdges.UseVisualStyleBackColor = True
        '
        'ChkShowElementEdgesEnable
        '
        Me.ChkShowElementEdgesEnable.AutoSize = True
        Me.ChkShowElementEdgesEnable.Location = New System.Drawing.Point(12, 505)
        Me.ChkShowElementEdgesEnable.Name = "ChkShowElementEdgesEnable"
        Me.ChkShowElementEdgesEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkShowElementEdgesEnable.TabIndex = 298
        Me.ChkShowElementEdgesEnable.UseVisualStyleBackColor = True
        '
        'ChkShowElementEdges
        '
        Me.ChkShowElementEdges.Image = My.Resources.Resources.Wireframe
        Me.ChkShowElementEdges.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkShowElementEdges.Location = New System.Drawing.Point(33, 499)
        Me.ChkShowElementEdges.Name = "ChkShowElementEdges"
        Me.ChkShowElementEdges.Size = New System.Drawing.Size(200, 26)
        Me.ChkShowElementEdges.TabIndex = 297
        Me.ChkShowElementEdges.Text = "Show element edges"
        Me.ChkShowElementEdges.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkShowElementEdges.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkShowElementEdges.UseVisualStyleBackColor = True
        '
        'ChkDeformedViewEnable
        '
        Me.ChkDeformedViewEnable.AutoSize = True
        Me.ChkDeformedViewEnable.Location = New System.Drawing.Point(12, 532)
        Me.ChkDeformedViewEnable.Name = "ChkDeformedViewEnable"
        Me.ChkDeformedViewEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkDeformedViewEnable.TabIndex = 300
        Me.ChkDeformedViewEnable.UseVisualStyleBackColor = True
        '
        'ChkDeformedView
        '
        Me.ChkDeformedView.Image = My.Resources.Resources.DeformedView
        Me.ChkDeformedView.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkDeformedView.Location = New System.Drawing.Point(33, 526)
        Me.ChkDeformedView.Name = "ChkDeformedView"
        Me.ChkDeformedView.Size = New System.Drawing.Size(200, 26)
        Me.ChkDeformedView.TabIndex = 299
        Me.ChkDeformedView.Text = "Deformed view"
        Me.ChkDeformedView.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkDeformedView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkDeformedView.UseVisualStyleBackColor = True
        '
        'ChkUndeformedShapeEnable
        '
        Me.ChkUndeformedShapeEnable.AutoSize = True
        Me.ChkUndeformedShapeEnable.Location = New System.Drawing.Point(12, 559)
        Me.ChkUndeformedShapeEnable.Name = "ChkUndeformedShapeEnable"
        Me.ChkUndeformedShapeEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkUndeformedShapeEnable.TabIndex = 302
        Me.ChkUndeformedShapeEnable.UseVisualStyleBackColor = True
        '
        'ChkUndeformedShape
        '
        Me.ChkUndeformedShape.Image = My.Resources.Resources.DefUnDef
        Me.ChkUndeformedShape.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChkUndeformedShape.Location = New System.Drawing.Point(33, 553)
        Me.ChkUndeformedShape.Name = "ChkUndeformedShape"
        Me.ChkUndeformedShape.Size = New System.Drawing.Size(200, 26)
        Me.ChkUndeformedShape.TabIndex = 301
        Me.ChkUndeformedShape.Text = "Undeformed shape"
        Me.ChkUndeformedShape.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkUndeformedShape.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChkUndeformedShape.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.LblHideComponents)
        Me.Panel1.Controls.Add(Me.ChkHideComponentsEnable)
        Me.Panel1.Controls.Add(Me.TxtHideComponents)
        Me.Panel1.Controls.Add(Me.GrpRotate)
        Me.Panel1.Controls.Add(Me.ChkUndeformedShapeEnable)
        Me.Panel1.Controls.Add(Me.GrpZoom)
        Me.Panel1.Controls.Add(Me.ChkUndeformedShape)
        Me.Panel1.Controls.Add(Me.GrpPan)
        Me.Panel1.Controls.Add(Me.ChkDeformedViewEnable)
        Me.Panel1.Controls.Add(Me.ChkShowLoadsAndConstraints)
        Me.Panel1.Controls.Add(Me.ChkDeformedView)
        Me.Panel1.Controls.Add(Me.ChkShowLoadsAndConstraintsEnable)
        Me.Panel1.Controls.Add(Me.ChkShowElementEdgesEnable)
        Me.Panel1.Controls.Add(Me.ChkShowNodeNumbers)
        Me.Panel1.Controls.Add(Me.ChkShowElementEdges)
        Me.Panel1.Controls.Add(Me.ChkShowNodeNumbersEnable)
        Me.Panel1.Controls.Add(Me.ChkShowModelEdgesEnable)
        Me.Panel1.Controls.Add(Me.ChkShowElementNumbers)
        Me.Panel1.Controls.Add(Me.ChkShowModelEdges)
        Me.Panel1.Controls.Add(Me.ChkShowElementNumbersEnable)
        Me.Panel1.Controls.Add(Me.ChkShowElementSurfacesEnable)
        Me.Panel1.Controls.Add(Me.ChkShowElementAxes)
        Me.Panel1.Controls.Add(Me.ChkShowElementSurfaces)
        Me.Panel1.Controls.Add(Me.ChkShowElementAxesEnable)
        Me.Panel1.Controls.Add(Me.ChkShowThicknessEnable)
        Me.Panel1.Controls.Add(Me.ChkShowThickness)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(433, 393)
        Me.Panel1.TabIndex = 0
        '
        'LblHideComponents
        '
        Me.LblHideComponents.AutoSize = True
        Me.LblHideComponents.Location = New System.Drawing.Point(33, 584)
        Me.LblHideComponents.Name = "LblHideComponents"
        Me.LblHideComponents.Size = New System.Drawing.Size(105, 15)
        Me.LblHideComponents.TabIndex = 305
        Me.LblHideComponents.Text = "Hide components"
        '
        'ChkHideComponentsEnable
        '
        Me.ChkHideComponentsEnable.AutoSize = True
        Me.ChkHideComponentsEnable.Location = New System.Drawing.Point(12, 585)
        Me.ChkHideComponentsEnable.Name = "ChkHideComponentsEnable"
        Me.ChkHideComponentsEnable.Size = New System.Drawing.Size(15, 14)
        Me.ChkHideComponentsEnable.TabIndex = 100
        Me.ChkHideComponentsEnable.UseVisualStyleBackColor = True
        '
        'TxtHideComponents
        '
        Me.TxtHideComponents.AcceptsReturn = True
        Me.TxtHideComponents.Location = New System.Drawing.Point(33, 608)
        Me.TxtHideComponents.Multiline = True
        Me.TxtHideComponents.Name = "TxtHideComponents"
        Me.TxtHideComponents.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtHideComponents.Size = New System.Drawing.Size(353, 117)
        Me.TxtHideComponents.TabIndex = 101
        '
        'FrmSavedView
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(433, 434)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSavedView"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "View"
        Me.GrpRotate.ResumeLayout(False)
        Me.GrpRotate.PerformLayout()
        Me.GrpZoom.ResumeLayout(False)
        Me.GrpZoom.PerformLayout()
        Me.GrpPan.ResumeLayout(False)
        Me.GrpPan.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents TxtAxisX As System.Windows.Forms.TextBox
    Friend WithEvents TxtAxisY As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtAngle As System.Windows.Forms.TextBox
    Friend WithEvents TxtAxisZ As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtPanH As System.Windows.Forms.TextBox
    Friend WithEvents TxtPanV As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtZoom As System.Windows.Forms.TextBox
    Friend WithEvents GrpRotate As System.Windows.Forms.GroupBox
    Friend WithEvents GrpZoom As System.Windows.Forms.GroupBox
    Friend WithEvents GrpPan As System.Windows.Forms.GroupBox
    Friend WithEvents ChkShowLoadsAndConstraints As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowLoadsAndConstraintsEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowNodeNumbersEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowNodeNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementNumbersEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementAxesEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementAxes As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowThicknessEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowThickness As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementSurfaces As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementSurfacesEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowModelEdgesEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowModelEdges As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementEdgesEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkShowElementEdges As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDeformedViewEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDeformedView As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUndeformedShapeEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUndeformedShape As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkHideComponentsEnable As System.Windows.Forms.CheckBox
    Friend WithEvents TxtHideComponents As System.Windows.Forms.TextBox
    Friend WithEvents LblHideComponents As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
