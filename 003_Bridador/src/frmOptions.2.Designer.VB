Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdAboveRangeColor = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.optRainbow = New System.Windows.Forms.RadioButton()
        Me.lblResolution = New System.Windows.Forms.Label()
        Me.trkResolution = New System.Windows.Forms.TrackBar()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.optTemperature = New System.Windows.Forms.RadioButton()
        Me.optRedBlue = New System.Windows.Forms.RadioButton()
        Me.optGreyScale = New System.Windows.Forms.RadioButton()
        Me.lblNumColors = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog()
        Me.tabOptionGroups = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.ChkTimeLineVertical = New System.Windows.Forms.CheckBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.NumMaxTimelineGraphs = New System.Windows.Forms.NumericUpDown()
        Me.ChkExpandNodeClusters = New System.Windows.Forms.CheckBox()
        Me.CboGraphicsSymbolSize = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ChkHiddenModelEdges = New System.Windows.Forms.CheckBox()
        Me.ChkGeometryCache = New System.Windows.Forms.CheckBox()
        Me.ChkMaterialsBranch = New System.Windows.Forms.CheckBox()
        Me.ChkSelectButtons = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TrkNavigationDetail = New System.Windows.Forms.TrackBar()
        Me.chkLabs = New System.Windows.Forms.CheckBox()
        Me.grpViewOrientation = New System.Windows.Forms.GroupBox()
        Me.picZtop = New System.Windows.Forms.PictureBox()
        Me.picYtop = New System.Windows.Forms.PictureBox()
        Me.optZTop = New System.Windows.Forms.RadioButton()
        Me.optYTop = New System.Windows.Forms.RadioButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.numModelEdgesThickness = New System.Windows.Forms.NumericUpDown()
        Me.chkShowOrigin = New System.Windows.Forms.CheckBox()
        Me.CmdMeshColor = New System.Windows.Forms.Button()
        Me.CmdBackColor = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmdUndeformedColor = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmdBackColorPostpro = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabViewControl = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.OptShiftRightNone = New System.Windows.Forms.RadioButton()
        Me.OptShiftRightZoom = New System.Windows.Forms.RadioButton()
        Me.OptShiftRightRotate = New System.Windows.Forms.RadioButton()
        Me.OptShiftRightPan = New System.Windows.Forms.RadioButton()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.OptShiftMiddleNone = New System.Windows.Forms.RadioButton()
        Me.OptShiftMiddleZoom = New System.Windows.Forms.RadioButton()
        Me.OptShiftMiddleRotate = New System.Windows.Forms.RadioButton()
        Me.OptShiftMiddlePan = New System.Windows.Forms.RadioButton()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.OptAltRightNone = New System.Windows.Forms.RadioButton()
        Me.OptAltRightZoom = New System.Windows.Forms.RadioButton()
        Me.OptAltRightRotate = New System.Windows.Forms.RadioButton()
        Me.OptAltRightPan = New System.Windows.Forms.RadioButton()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.OptAltMiddleNone = New System.Windows.Forms.RadioButton()
        Me.OptAltMiddleZoom = New System.Windows.Forms.RadioButton()
        Me.OptAltMiddleRotate = New System.Windows.Forms.RadioButton()
        Me.OptAltMiddlePan = New System.Windows.Forms.RadioButton()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.OptAltLeftNone = New System.Windows.Forms.RadioButton()
        Me.OptAltLeftZoom = New System.Windows.Forms.RadioButton()
        Me.OptAltLeftRotate = New System.Windows.Forms.RadioButton()
        Me.OptAltLeftPan = New System.Windows.Forms.RadioButton()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.OptWheelNone = New System.Windows.Forms.RadioButton()
        Me.OptWheelZoom = New System.Windows.Forms.RadioButton()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.OptRightNone = New System.Windows.Forms.RadioButton()
        Me.OptRightZoom = New System.Windows.Forms.RadioButton()
        Me.OptRightRotate = New System.Windows.Forms.RadioButton()
        Me.OptRightPan = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.OptMiddleNone = New System.Windows.Forms.RadioButton()
        Me.OptMiddleZoom = New System.Windows.Forms.RadioButton()
        Me.OptMiddleRotate = New System.Windows.Forms.RadioButton()
        Me.OptMiddlePan = New System.Windows.Forms.RadioButton()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.RdoMouseWheelZoomDown = New System.Windows.Forms.RadioButton()
        Me.RdoMouseWheelZoomUp = New System.Windows.Forms.RadioButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Chk3dxEnable = New System.Windows.Forms.CheckBox()
        Me.tabContourPlot = New System.Windows.Forms.TabPage()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.LblMinBeamResolution = New System.Windows.Forms.Label()
        Me.TrkMinBeamResolution = New System.Windows.Forms.TrackBar()
        Me.OptCenterBanded = New System.Windows.Forms.RadioButton()
        Me.txtFoSMax = New System.Windows.Forms.TextBox()
        Me.LblFoSMax = New System.Windows.Forms.Label()
        Me.lblSlow = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cmdNoValueColor = New System.Windows.Forms.Button()
        Me.cmdBelowRangeColor = New System.Windows.Forms.Button()
        Me.picDiscrete = New System.Windows.Forms.PictureBox()
        Me.picContinuous = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.OptTurbo = New System.Windows.Forms.RadioButton()
        Me.OptPlasma = New System.Windows.Forms.RadioButton()
        Me.OptInferno = New System.Windows.Forms.RadioButton()
        Me.OptMagma = New System.Windows.Forms.RadioButton()
        Me.OptViridis = New System.Windows.Forms.RadioButton()
        Me.cmdEditCustom = New System.Windows.Forms.Button()
        Me.optCustom = New System.Windows.Forms.RadioButton()
        Me.optSmooth = New System.Windows.Forms.RadioButton()
        Me.optDiscrete = New System.Windows.Forms.RadioButton()
        Me.tabDefaultModel = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdBrowserDefaultModel = New System.Windows.Forms.Button()
        Me.txtDefaultModel = New System.Windows.Forms.TextBox()
        Me.LblDefaultsInfo = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.BtnDefaultMeshingParameters = New System.Windows.Forms.Button()
        Me.tabCalculix = New System.Windows.Forms.TabPage()
        Me.TxtFemasterSolverPath = New System.Windows.Forms.TextBox()
        Me.CmdFemasterBrowseSolver = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.LblCcxInfo = New System.Windows.Forms.Label()
        Me.optSameFolder = New System.Windows.Forms.RadioButton()
        Me.optAutoFolder = New System.Windows.Forms.RadioButton()
        Me.LinkCcx = New System.Windows.Forms.LinkLabel()
        Me.lblEditor = New System.Windows.Forms.Label()
        Me.txtCcxSolverPath = New System.Windows.Forms.TextBox()
        Me.cmdCcxBrowseEditor = New System.Windows.Forms.Button()
        Me.cmdCcxBrowseSolver = New System.Windows.Forms.Button()
        Me.txtCcxEditorPath = New System.Windows.Forms.TextBox()
        Me.lblSolver = New System.Windows.Forms.Label()
        Me.TabCodeAster = New System.Windows.Forms.TabPage()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.LinkCodeAster = New System.Windows.Forms.LinkLabel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.CmdCodeAsterBrowseEditor = New System.Windows.Forms.Button()
        Me.TxtCommEditor = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.OptCodeAsterSameFolder = New System.Windows.Forms.RadioButton()
        Me.OptCodeAsterAutoFolder = New System.Windows.Forms.RadioButton()
        Me.TxtCodeAsterSolverPath = New System.Windows.Forms.TextBox()
        Me.CmdCodeAsterBrowseSolver = New System.Windows.Forms.Button()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.TabMystran = New System.Windows.Forms.TabPage()
        Me.LblMystranInfo = New System.Windows.Forms.Label()
        Me.LinkMystran = New System.Windows.Forms.LinkLabel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CmdNastranBrowseEditor = New System.Windows.Forms.Button()
        Me.TxtBdfEditorPath = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.OptNastranSameFolder = New System.Windows.Forms.RadioButton()
        Me.OptNastranAutoFolder = New System.Windows.Forms.RadioButton()
        Me.TxtNastranSolverPath = New System.Windows.Forms.TextBox()
        Me.CmdNastranBrowseSolver = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TabRadioss = New System.Windows.Forms.TabPage()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CmdRadBrowseEditor = New System.Windows.Forms.Button()
        Me.TxtRadEditorPath = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LblRadiossInfo = New System.Windows.Forms.Label()
        Me.LinkRadioss = New System.Windows.Forms.LinkLabel()
        Me.LblRadiossEnvVars = New System.Windows.Forms.Label()
        Me.TxtRadiossEnvVars = New System.Windows.Forms.TextBox()
        Me.NumRadiossThreads = New System.Windows.Forms.NumericUpDown()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TxtRadiossEnginePath = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.OptRadiossSameFolder = New System.Windows.Forms.RadioButton()
        Me.TxtRadiossStarterPath = New System.Windows.Forms.TextBox()
        Me.OptRadiossAutoFolder = New System.Windows.Forms.RadioButton()
        Me.tabGmsh = New System.Windows.Forms.TabPage()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.LblGmshInfo = New System.Windows.Forms.Label()
        Me.cmdGmshBrowseProgram = New System.Windows.Forms.Button()
        Me.txtGmshPath = New System.Windows.Forms.TextBox()
        Me.LinkGmsh = New System.Windows.Forms.LinkLabel()
        Me.TabRenvonix = New System.Windows.Forms.TabPage()
        Me.CmdClearDllPath = New System.Windows.Forms.Button()
        Me.CmdLinkRenvonix = New System.Windows.Forms.Button()
        Me.LblRenvonixInfo = New System.Windows.Forms.Label()
        Me.LinkRenvonix = New System.Windows.Forms.LinkLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.trkResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOptionGroups.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        CType(Me.NumMaxTimelineGraphs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrkNavigationDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpViewOrientation.SuspendLayout()
        CType(Me.picZtop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picYtop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numModelEdgesThickness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabViewControl.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.tabContourPlot.SuspendLayout()
        CType(Me.TrkMinBeamResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDiscrete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picContinuous, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tabDefaultModel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabCalculix.SuspendLayout()
        Me.TabCodeAster.SuspendLayout()
        Me.TabMystran.SuspendLayout()
        Me.TabRadioss.SuspendLayout()
        CType(Me.NumRadiossThreads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabGmsh.SuspendLayout()
        Me.TabRenvonix.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAboveRangeColor
        '
        Me.cmdAboveRangeColor.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAboveRangeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAboveRangeColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAboveRangeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAboveRangeColor.Location = New System.Drawing.Point(426, 181)
        Me.cmdAboveRangeColor.Name = "cmdAboveRangeColor"
        Me.cmdAboveRangeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAboveRangeColor.Size = New System.Drawing.Size(25, 25)
        Me.cmdAboveRangeColor.TabIndex = 54
        Me.cmdAboveRangeColor.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(275, 186)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(105, 15)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Above range color"
        '
        'optRainbow
        '
        Me.optRainbow.BackColor = System.Drawing.SystemColors.Control
        Me.optRainbow.Cursor = System.Windows.Forms.Cursors.Default
        Me.optRainbow.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRainbow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optRainbow.Location = New System.Drawing.Point(6, 20)
        Me.optRainbow.Name = "optRainbow"
        Me.optRainbow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optRainbow.Size = New System.Drawing.Size(101, 22)
        Me.optRainbow.TabIndex = 42
        Me.optRainbow.TabStop = True
        Me.optRainbow.Text = "Rainbow"
        Me.optRainbow.UseVisualStyleBackColor = False
        '
        'lblResolution
        '
        Me.lblResolution.BackColor = System.Drawing.Color.Transparent
        Me.lblResolution.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblResolution.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResolution.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblResolution.Location = New System.Drawing.Point(13, 100)
        Me.lblResolution.Name = "lblResolution"
        Me.lblResolution.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblResolution.Size = New System.Drawing.Size(92, 22)
        Me.lblResolution.TabIndex = 25
        Me.lblResolution.Text = "Resolution"
        '
        'trkResolution
        '
        Me.trkResolution.AutoSize = False
        Me.trkResolution.LargeChange = 1
        Me.trkResolution.Location = New System.Drawing.Point(6, 125)
        Me.trkResolution.Maximum = 4
        Me.trkResolution.Name = "trkResolution"
        Me.trkResolution.Size = New System.Drawing.Size(176, 35)
        Me.trkResolution.TabIndex = 29
        '
        'TrackBar1
        '
        Me.TrackBar1.AutoSize = False
        Me.TrackBar1.Location = New System.Drawing.Point(6, 240)
        Me.TrackBar1.Maximum = 20
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(176, 35)
        Me.TrackBar1.TabIndex = 31
        Me.TrackBar1.Value = 1
        '
        'optTemperature
        '
        Me.optTemperature.BackColor = System.Drawing.SystemColors.Control
        Me.optTemperature.Cursor = System.Windows.Forms.Cursors.Default
        Me.optTemperature.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optTemperature.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optTemperature.Location = New System.Drawing.Point(6, 48)
        Me.optTemperature.Name = "optTemperature"
        Me.optTemperature.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optTemperature.Size = New System.Drawing.Size(101, 22)
        Me.optTemperature.TabIndex = 43
        Me.optTemperature.TabStop = True
        Me.optTemperature.Text = "Temperature"
        Me.optTemperature.UseVisualStyleBackColor = False
        '
        'optRedBlue
        '
        Me.optRedBlue.BackColor = System.Drawing.SystemColors.Control
        Me.optRedBlue.Cursor = System.Windows.Forms.Cursors.Default
        Me.optRedBlue.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRedBlue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optRedBlue.Location = New System.Drawing.Point(6, 76)
        Me.optRedBlue.Name = "optRedBlue"
        Me.optRedBlue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optRedBlue.Size = New System.Drawing.Size(98, 22)
        Me.optRedBlue.TabIndex = 44
        Me.optRedBlue.TabStop = True
        Me.optRedBlue.Text = "Red-blue"
        Me.optRedBlue.UseVisualStyleBackColor = False
        '
        'optGreyScale
        '
        Me.optGreyScale.BackColor = System.Drawing.SystemColors.Control
        Me.optGreyScale.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGreyScale.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGreyScale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGreyScale.Location = New System.Drawing.Point(6, 104)
        Me.optGreyScale.Name = "optGreyScale"
        Me.optGreyScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGreyScale.Size = New System.Drawing.Size(98, 22)
        Me.optGreyScale.TabIndex = 45
        Me.optGreyScale.TabStop = True
        Me.optGreyScale.Text = "Greyscale"
        Me.optGreyScale.UseVisualStyleBackColor = False
        '
        'lblNumColors
        '
        Me.lblNumColors.AutoSize = True
        Me.lblNumColors.BackColor = System.Drawing.Color.Transparent
        Me.lblNumColors.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumColors.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumColors.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNumColors.Location = New System.Drawing.Point(156, 217)
        Me.lblNumColors.Name = "lblNumColors"
        Me.lblNumColors.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNumColors.Size = New System.Drawing.Size(21, 15)
        Me.lblNumColors.TabIndex = 15
        Me.lblNumColors.Text = "##"
        Me.lblNumColors.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(13, 217)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(123, 22)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Number of colors"
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(506, 424)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.CmdCancel.TabIndex = 101
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(418, 424)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 100
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'tabOptionGroups
        '
        Me.tabOptionGroups.Controls.Add(Me.tabGeneral)
        Me.tabOptionGroups.Controls.Add(Me.TabViewControl)
        Me.tabOptionGroups.Controls.Add(Me.tabContourPlot)
        Me.tabOptionGroups.Controls.Add(Me.tabDefaultModel)
        Me.tabOptionGroups.Controls.Add(Me.tabCalculix)
        Me.tabOptionGroups.Controls.Add(Me.TabCodeAster)
        Me.tabOptionGroups.Controls.Add(Me.TabMystran)
        Me.tabOptionGroups.Controls.Add(Me.TabRadioss)
        Me.tabOptionGroups.Controls.Add(Me.tabGmsh)
        Me.tabOptionGroups.Controls.Add(Me.TabRenvonix)
        Me.tabOptionGroups.Location = New System.Drawing.Point(12, 12)
        Me.tabOptionGroups.Multiline = True
        Me.tabOptionGroups.Name = "tabOptionGroups"
        Me.tabOptionGroups.SelectedIndex = 0
        Me.tabOptionGroups.Size = New System.Drawing.Size(571, 406)
        Me.tabOptionGroups.TabIndex = 20
        '
        'tabGeneral
        '
        Me.tabGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tabGeneral.Controls.Add(Me.ChkTimeLineVertical)
        Me.tabGeneral.Controls.Add(Me.Label38)
        Me.tabGeneral.Controls.Add(Me.NumMaxTimelineGraphs)
        Me.tabGeneral.Controls.Add(Me.ChkExpandNodeClusters)
        Me.tabGeneral.Controls.Add(Me.CboGraphicsSymbolSize)
        Me.tabGeneral.Controls.Add(Me.Label25)
        Me.tabGeneral.Controls.Add(Me.Label2)
        Me.tabGeneral.Controls.Add(Me.ChkHiddenModelEdges)
        Me.tabGeneral.Controls.Add(Me.ChkGeometryCache)
        Me.tabGeneral.Controls.Add(Me.ChkMaterialsBranch)
        Me.tabGeneral.Controls.Add(Me.ChkSelectButtons)
        Me.tabGeneral.Controls.Add(Me.Label12)
        Me.tabGeneral.Controls.Add(Me.Label10)
        Me.tabGeneral.Controls.Add(Me.Label11)
        Me.tabGeneral.Controls.Add(Me.TrkNavigationDetail)
        Me.tabGeneral.Controls.Add(Me.chkLabs)
        Me.tabGeneral.Controls.Add(Me.grpViewOrientation)
        Me.tabGeneral.Controls.Add(Me.Label15)
        Me.tabGeneral.Controls.Add(Me.numModelEdgesThickness)
        Me.tabGeneral.Controls.Add(Me.chkShowOrigin)
        Me.tabGeneral.Controls.Add(Me.CmdMeshColor)
        Me.tabGeneral.Controls.Add(Me.CmdBackColor)
        Me.tabGeneral.Controls.Add(Me.Label6)
        Me.tabGeneral.Controls.Add(Me.CmdUndeformedColor)
        Me.tabGeneral.Controls.Add(Me.Label5)
        Me.tabGeneral.Controls.Add(Me.CmdBackColorPostpro)
        Me.tabGeneral.Controls.Add(Me.Label4)
        Me.tabGeneral.Controls.Add(Me.Label3)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 44)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGeneral.Size = New System.Drawing.Size(563, 358)
        Me.tabGeneral.TabIndex = 3
        Me.tabGeneral.Text = "General"
        '
        'ChkTimeLineVertical
        '
        Me.ChkTimeLineVertical.AutoSize = True
        Me.ChkTimeLineVertical.Location = New System.Drawing.Point(273, 263)
        Me.ChkTimeLineVertical.Name = "ChkTimeLineVertical"
        Me.ChkTimeLineVertical.Size = New System.Drawing.Size(176, 19)
        Me.ChkTimeLineVertical.TabIndex = 47
        Me.ChkTimeLineVertical.Text = "Timeline on right hand side"
        Me.ChkTimeLineVertical.UseVisualStyleBackColor = True
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(6, 314)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(149, 15)
        Me.Label38.TabIndex = 64
        Me.Label38.Text = "Maximum timeline graphs"
        '
        'NumMaxTimelineGraphs
        '
        Me.NumMaxTimelineGraphs.Location = New System.Drawing.Point(180, 312)
        Me.NumMaxTimelineGraphs.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumMaxTimelineGraphs.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumMaxTimelineGraphs.Name = "NumMaxTimelineGraphs"
        Me.NumMaxTimelineGraphs.Size = New System.Drawing.Size(43, 21)
        Me.NumMaxTimelineGraphs.TabIndex = 37
        Me.NumMaxTimelineGraphs.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ChkExpandNodeClusters
        '
        Me.ChkExpandNodeClusters.AutoSize = True
        Me.ChkExpandNodeClusters.Location = New System.Drawing.Point(273, 238)
        Me.ChkExpandNodeClusters.Name = "ChkExpandNodeClusters"
        Me.ChkExpandNodeClusters.Size = New System.Drawing.Size(227, 19)
        Me.ChkExpandNodeClusters.TabIndex = 46
        Me.ChkExpandNodeClusters.Text = "Expand node clusters on mouseover"
        Me.ChkExpandNodeClusters.UseVisualStyleBackColor = True
        '
        'CboGraphicsSymbolSize
        '
        Me.CboGraphicsSymbolSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboGraphicsSymbolSize.FormattingEnabled = True
        Me.CboGraphicsSymbolSize.Location = New System.Drawing.Point(137, 279)
        Me.CboGraphicsSymbolSize.Name = "CboGraphicsSymbolSize"
        Me.CboGraphicsSymbolSize.Size = New System.Drawing.Size(86, 23)
        Me.CboGraphicsSymbolSize.TabIndex = 36
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(6, 282)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(125, 15)
        Me.Label25.TabIndex = 62
        Me.Label25.Text = "Graphics symbol size"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 164)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 15)
        Me.Label2.TabIndex = 60
        Me.Label2.Text = "Show hidden model edges"
        '
        'ChkHiddenModelEdges
        '
        Me.ChkHiddenModelEdges.AutoSize = True
        Me.ChkHiddenModelEdges.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkHiddenModelEdges.Location = New System.Drawing.Point(204, 165)
        Me.ChkHiddenModelEdges.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ChkHiddenModelEdges.Name = "ChkHiddenModelEdges"
        Me.ChkHiddenModelEdges.Size = New System.Drawing.Size(15, 14)
        Me.ChkHiddenModelEdges.TabIndex = 34
        Me.ChkHiddenModelEdges.UseVisualStyleBackColor = True
        '
        'ChkGeometryCache
        '
        Me.ChkGeometryCache.AutoSize = True
        Me.ChkGeometryCache.Location = New System.Drawing.Point(273, 213)
        Me.ChkGeometryCache.Name = "ChkGeometryCache"
        Me.ChkGeometryCache.Size = New System.Drawing.Size(177, 19)
        Me.ChkGeometryCache.TabIndex = 45
        Me.ChkGeometryCache.Text = "Cache geometry in LIML file"
        Me.ToolTip1.SetToolTip(Me.ChkGeometryCache, "Faster file opening but larger size.")
        Me.ChkGeometryCache.UseVisualStyleBackColor = True
        '
        'ChkMaterialsBranch
        '
        Me.ChkMaterialsBranch.AutoSize = True
        Me.ChkMaterialsBranch.Location = New System.Drawing.Point(273, 188)
        Me.ChkMaterialsBranch.Name = "ChkMaterialsBranch"
        Me.ChkMaterialsBranch.Size = New System.Drawing.Size(194, 19)
        Me.ChkMaterialsBranch.TabIndex = 44
        Me.ChkMaterialsBranch.Text = "Materials branch in outline tree"
        Me.ChkMaterialsBranch.UseVisualStyleBackColor = True
        '
        'ChkSelectButtons
        '
        Me.ChkSelectButtons.AutoSize = True
        Me.ChkSelectButtons.Location = New System.Drawing.Point(490, 163)
        Me.ChkSelectButtons.Name = "ChkSelectButtons"
        Me.ChkSelectButtons.Size = New System.Drawing.Size(213, 19)
        Me.ChkSelectButtons.TabIndex = 43
        Me.ChkSelectButtons.Text = "Selection buttons in graphics area"
        Me.ChkSelectButtons.UseVisualStyleBackColor = True
        Me.ChkSelectButtons.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(155, 254)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(64, 15)
        Me.Label12.TabIndex = 57
        Me.Label12.Text = "Full (slow)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 253)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(61, 15)
        Me.Label10.TabIndex = 56
        Me.Label10.Text = "Low (fast)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(6, 194)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(187, 15)
        Me.Label11.TabIndex = 53
        Me.Label11.Text = "Graphics detail during navigation"
        '
        'TrkNavigationDetail
        '
        Me.TrkNavigationDetail.LargeChange = 1
        Me.TrkNavigationDetail.Location = New System.Drawing.Point(6, 222)
        Me.TrkNavigationDetail.Maximum = 4
        Me.TrkNavigationDetail.Name = "TrkNavigationDetail"
        Me.TrkNavigationDetail.Size = New System.Drawing.Size(217, 45)
        Me.TrkNavigationDetail.TabIndex = 35
        '
        'chkLabs
        '
        Me.chkLabs.AutoSize = True
        Me.chkLabs.Location = New System.Drawing.Point(273, 163)
        Me.chkLabs.Name = "chkLabs"
        Me.chkLabs.Size = New System.Drawing.Size(54, 19)
        Me.chkLabs.TabIndex = 42
        Me.chkLabs.Text = "Labs"
        Me.chkLabs.UseVisualStyleBackColor = True
        '
        'grpViewOrientation
        '
        Me.grpViewOrientation.Controls.Add(Me.picZtop)
        Me.grpViewOrientation.Controls.Add(Me.picYtop)
        Me.grpViewOrientation.Controls.Add(Me.optZTop)
        Me.grpViewOrientation.Controls.Add(Me.optYTop)
        Me.grpViewOrientation.Location = New System.Drawing.Point(273, 11)
        Me.grpViewOrientation.Name = "grpViewOrientation"
        Me.grpViewOrientation.Size = New System.Drawing.Size(237, 121)
        Me.grpViewOrientation.TabIndex = 37
        Me.grpViewOrientation.TabStop = False
        Me.grpViewOrientation.Text = "View orientation"
        '
        'picZtop
        '
        Me.picZtop.BackColor = System.Drawing.Color.Transparent
        Me.picZtop.Image = My.Resources.Resources.AxesZtop
        Me.picZtop.Location = New System.Drawing.Point(136, 20)
        Me.picZtop.Name = "picZtop"
        Me.picZtop.Size = New System.Drawing.Size(76, 76)
        Me.picZtop.TabIndex = 3
        Me.picZtop.TabStop = False
        '
        'picYtop
        '
        Me.picYtop.Image = My.Resources.Resources.AxesYtop
        Me.picYtop.Location = New System.Drawing.Point(28, 20)
        Me.picYtop.Name = "picYtop"
        Me.picYtop.Size = New System.Drawing.Size(76, 76)
        Me.picYtop.TabIndex = 2
        Me.picYtop.TabStop = False
        '
        'optZTop
        '
        Me.optZTop.AutoSize = True
        Me.optZTop.Location = New System.Drawing.Point(140, 96)
        Me.optZTop.Name = "optZTop"
        Me.optZTop.Size = New System.Drawing.Size(72, 19)
        Me.optZTop.TabIndex = 39
        Me.optZTop.TabStop = True
        Me.optZTop.Text = "+Z is top"
        Me.optZTop.UseVisualStyleBackColor = True
        '
        'optYTop
        '
        Me.optYTop.AutoSize = True
        Me.optYTop.Location = New System.Drawing.Point(32, 96)
        Me.optYTop.Name = "optYTop"
        Me.optYTop.Size = New System.Drawing.Size(72, 19)
        Me.optYTop.TabIndex = 38
        Me.optYTop.TabStop = True
        Me.optYTop.Text = "+Y is top"
        Me.optYTop.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 134)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(134, 15)
        Me.Label15.TabIndex = 36
        Me.Label15.Text = "Model edges thickness"
        '
        'numModelEdgesThickness
        '
        Me.numModelEdgesThickness.Location = New System.Drawing.Point(180, 132)
        Me.numModelEdgesThickness.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numModelEdgesThickness.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numModelEdgesThickness.Name = "numModelEdgesThickness"
        Me.numModelEdgesThickness.Size = New System.Drawing.Size(43, 21)
        Me.numModelEdgesThickness.TabIndex = 33
        Me.numModelEdgesThickness.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkShowOrigin
        '
        Me.chkShowOrigin.AutoSize = True
        Me.chkShowOrigin.Location = New System.Drawing.Point(273, 138)
        Me.chkShowOrigin.Name = "chkShowOrigin"
        Me.chkShowOrigin.Size = New System.Drawing.Size(91, 19)
        Me.chkShowOrigin.TabIndex = 41
        Me.chkShowOrigin.Text = "Show origin"
        Me.chkShowOrigin.UseVisualStyleBackColor = True
        '
        'CmdMeshColor
        '
        Me.CmdMeshColor.BackColor = System.Drawing.SystemColors.Control
        Me.CmdMeshColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdMeshColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdMeshColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdMeshColor.Location = New System.Drawing.Point(198, 94)
        Me.CmdMeshColor.Name = "CmdMeshColor"
        Me.CmdMeshColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdMeshColor.Size = New System.Drawing.Size(25, 20)
        Me.CmdMeshColor.TabIndex = 32
        Me.CmdMeshColor.UseVisualStyleBackColor = False
        '
        'CmdBackColor
        '
        Me.CmdBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.CmdBackColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdBackColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBackColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdBackColor.Location = New System.Drawing.Point(198, 13)
        Me.CmdBackColor.Name = "CmdBackColor"
        Me.CmdBackColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdBackColor.Size = New System.Drawing.Size(25, 20)
        Me.CmdBackColor.TabIndex = 25
        Me.CmdBackColor.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 97)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 15)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Mesh color"
        '
        'CmdUndeformedColor
        '
        Me.CmdUndeformedColor.BackColor = System.Drawing.SystemColors.Control
        Me.CmdUndeformedColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdUndeformedColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdUndeformedColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdUndeformedColor.Location = New System.Drawing.Point(198, 67)
        Me.CmdUndeformedColor.Name = "CmdUndeformedColor"
        Me.CmdUndeformedColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdUndeformedColor.Size = New System.Drawing.Size(25, 20)
        Me.CmdUndeformedColor.TabIndex = 28
        Me.CmdUndeformedColor.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(141, 15)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Undeformed mesh color"
        '
        'CmdBackColorPostpro
        '
        Me.CmdBackColorPostpro.BackColor = System.Drawing.SystemColors.Control
        Me.CmdBackColorPostpro.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdBackColorPostpro.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBackColorPostpro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdBackColorPostpro.Location = New System.Drawing.Point(198, 40)
        Me.CmdBackColorPostpro.Name = "CmdBackColorPostpro"
        Me.CmdBackColorPostpro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdBackColorPostpro.Size = New System.Drawing.Size(25, 20)
        Me.CmdBackColorPostpro.TabIndex = 26
        Me.CmdBackColorPostpro.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(163, 15)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Background color of solution"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(165, 15)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Background color of modeler"
        '
        'TabViewControl
        '
        Me.TabViewControl.BackColor = System.Drawing.SystemColors.Control
        Me.TabViewControl.Controls.Add(Me.Panel2)
        Me.TabViewControl.Controls.Add(Me.Panel9)
        Me.TabViewControl.Controls.Add(Me.Panel8)
        Me.TabViewControl.Controls.Add(Me.Panel7)
        Me.TabViewControl.Controls.Add(Me.Panel6)
        Me.TabViewControl.Controls.Add(Me.Panel5)
        Me.TabViewControl.Controls.Add(Me.Panel4)
        Me.TabViewControl.Controls.Add(Me.Panel3)
        Me.TabViewControl.Controls.Add(Me.Label34)
        Me.TabViewControl.Controls.Add(Me.Label33)
        Me.TabViewControl.Controls.Add(Me.Label32)
        Me.TabViewControl.Controls.Add(Me.Label31)
        Me.TabViewControl.Controls.Add(Me.Label30)
        Me.TabViewControl.Controls.Add(Me.Label29)
        Me.TabViewControl.Controls.Add(Me.Label28)
        Me.TabViewControl.Controls.Add(Me.Label14)
        Me.TabViewControl.Controls.Add(Me.RdoMouseWheelZoomDown)
        Me.TabViewControl.Controls.Add(Me.RdoMouseWheelZoomUp)
        Me.TabViewControl.Controls.Add(Me.Label13)
        Me.TabViewControl.Controls.Add(Me.Chk3dxEnable)
        Me.TabViewControl.Location = New System.Drawing.Point(4, 44)
        Me.TabViewControl.Name = "TabViewControl"
        Me.TabViewControl.Padding = New System.Windows.Forms.Padding(3)
        Me.TabViewControl.Size = New System.Drawing.Size(563, 358)
        Me.TabViewControl.TabIndex = 6
        Me.TabViewControl.Text = "View control"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.OptShiftRightNone)
        Me.Panel2.Controls.Add(Me.OptShiftRightZoom)
        Me.Panel2.Controls.Add(Me.OptShiftRightRotate)
        Me.Panel2.Controls.Add(Me.OptShiftRightPan)
        Me.Panel2.Location = New System.Drawing.Point(132, 217)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(277, 19)
        Me.Panel2.TabIndex = 90
        '
        'OptShiftRightNone
        '
        Me.OptShiftRightNone.AutoSize = True
        Me.OptShiftRightNone.Location = New System.Drawing.Point(210, 0)
        Me.OptShiftRightNone.Name = "OptShiftRightNone"
        Me.OptShiftRightNone.Size = New System.Drawing.Size(55, 19)
        Me.OptShiftRightNone.TabIndex = 3
        Me.OptShiftRightNone.TabStop = True
        Me.OptShiftRightNone.Text = "None"
        Me.OptShiftRightNone.UseVisualStyleBackColor = True
        '
        'OptShiftRightZoom
        '
        Me.OptShiftRightZoom.AutoSize = True
        Me.OptShiftRightZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptShiftRightZoom.Name = "OptShiftRightZoom"
        Me.OptShiftRightZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptShiftRightZoom.TabIndex = 2
        Me.OptShiftRightZoom.TabStop = True
        Me.OptShiftRightZoom.Text = "Zoom"
        Me.OptShiftRightZoom.UseVisualStyleBackColor = True
        '
        'OptShiftRightRotate
        '
        Me.OptShiftRightRotate.AutoSize = True
        Me.OptShiftRightRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptShiftRightRotate.Name = "OptShiftRightRotate"
        Me.OptShiftRightRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptShiftRightRotate.TabIndex = 1
        Me.OptShiftRightRotate.TabStop = True
        Me.OptShiftRightRotate.Text = "Rotate"
        Me.OptShiftRightRotate.UseVisualStyleBackColor = True
        '
        'OptShiftRightPan
        '
        Me.OptShiftRightPan.AutoSize = True
        Me.OptShiftRightPan.Location = New System.Drawing.Point(0, 0)
        Me.OptShiftRightPan.Name = "OptShiftRightPan"
        Me.OptShiftRightPan.Size = New System.Drawing.Size(47, 19)
        Me.OptShiftRightPan.TabIndex = 0
        Me.OptShiftRightPan.TabStop = True
        Me.OptShiftRightPan.Text = "Pan"
        Me.OptShiftRightPan.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.OptShiftMiddleNone)
        Me.Panel9.Controls.Add(Me.OptShiftMiddleZoom)
        Me.Panel9.Controls.Add(Me.OptShiftMiddleRotate)
        Me.Panel9.Controls.Add(Me.OptShiftMiddlePan)
        Me.Panel9.Location = New System.Drawing.Point(132, 192)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(277, 19)
        Me.Panel9.TabIndex = 89
        '
        'OptShiftMiddleNone
        '
        Me.OptShiftMiddleNone.AutoSize = True
        Me.OptShiftMiddleNone.Location = New System.Drawing.Point(210, 0)
        Me.OptShiftMiddleNone.Name = "OptShiftMiddleNone"
        Me.OptShiftMiddleNone.Size = New System.Drawing.Size(55, 19)
        Me.OptShiftMiddleNone.TabIndex = 3
        Me.OptShiftMiddleNone.TabStop = True
        Me.OptShiftMiddleNone.Text = "None"
        Me.OptShiftMiddleNone.UseVisualStyleBackColor = True
        '
        'OptShiftMiddleZoom
        '
        Me.OptShiftMiddleZoom.AutoSize = True
        Me.OptShiftMiddleZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptShiftMiddleZoom.Name = "OptShiftMiddleZoom"
        Me.OptShiftMiddleZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptShiftMiddleZoom.TabIndex = 2
        Me.OptShiftMiddleZoom.TabStop = True
        Me.OptShiftMiddleZoom.Text = "Zoom"
        Me.OptShiftMiddleZoom.UseVisualStyleBackColor = True
        '
        'OptShiftMiddleRotate
        '
        Me.OptShiftMiddleRotate.AutoSize = True
        Me.OptShiftMiddleRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptShiftMiddleRotate.Name = "OptShiftMiddleRotate"
        Me.OptShiftMiddleRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptShiftMiddleRotate.TabIndex = 1
        Me.OptShiftMiddleRotate.TabStop = True
        Me.OptShiftMiddleRotate.Text = "Rotate"
        Me.OptShiftMiddleRotate.UseVisualStyleBackColor = True
        '
        'OptShiftMiddlePan
        '
        Me.OptShiftMiddlePan.AutoSize = True
        Me.OptShiftMiddlePan.Location = New System.Drawing.Point(0, 0)
        Me.OptShiftMiddlePan.Name = "OptShiftMiddlePan"
        Me.OptShiftMiddlePan.Size = New System.Drawing.Size(47, 19)
        Me.OptShiftMiddlePan.TabIndex = 0
        Me.OptShiftMiddlePan.TabStop = True
        Me.OptShiftMiddlePan.Text = "Pan"
        Me.OptShiftMiddlePan.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.OptAltRightNone)
        Me.Panel8.Controls.Add(Me.OptAltRightZoom)
        Me.Panel8.Controls.Add(Me.OptAltRightRotate)
        Me.Panel8.Controls.Add(Me.OptAltRightPan)
        Me.Panel8.Location = New System.Drawing.Point(132, 167)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(277, 19)
        Me.Panel8.TabIndex = 88
        '
        'OptAltRightNone
        '
        Me.OptAltRightNone.AutoSize = True
        Me.OptAltRightNone.Location = New System.Drawing.Point(210, 0)
        Me.OptAltRightNone.Name = "OptAltRightNone"
        Me.OptAltRightNone.Size = New System.Drawing.Size(55, 19)
        Me.OptAltRightNone.TabIndex = 3
        Me.OptAltRightNone.TabStop = True
        Me.OptAltRightNone.Text = "None"
        Me.OptAltRightNone.UseVisualStyleBackColor = True
        '
        'OptAltRightZoom
        '
        Me.OptAltRightZoom.AutoSize = True
        Me.OptAltRightZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptAltRightZoom.Name = "OptAltRightZoom"
        Me.OptAltRightZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptAltRightZoom.TabIndex = 2
        Me.OptAltRightZoom.TabStop = True
        Me.OptAltRightZoom.Text = "Zoom"
        Me.OptAltRightZoom.UseVisualStyleBackColor = True
        '
        'OptAltRightRotate
        '
        Me.OptAltRightRotate.AutoSize = True
        Me.OptAltRightRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptAltRightRotate.Name = "OptAltRightRotate"
        Me.OptAltRightRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptAltRightRotate.TabIndex = 1
        Me.OptAltRightRotate.TabStop = True
        Me.OptAltRightRotate.Text = "Rotate"
        Me.OptAltRightRotate.UseVisualStyleBackColor = True
        '
        'OptAltRightPan
        '
        Me.OptAltRightPan.AutoSize = True
        Me.OptAltRightPan.Location = New System.Drawing.Point(0, 0)
        Me.OptAltRightPan.Name = "OptAltRightPan"
        Me.OptAltRightPan.Size = New System.Drawing.Size(47, 19)
        Me.OptAltRightPan.TabIndex = 0
        Me.OptAltRightPan.TabStop = True
        Me.OptAltRightPan.Text = "Pan"
        Me.OptAltRightPan.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.OptAltMiddleNone)
        Me.Panel7.Controls.Add(Me.OptAltMiddleZoom)
        Me.Panel7.Controls.Add(Me.OptAltMiddleRotate)
        Me.Panel7.Controls.Add(Me.OptAltMiddlePan)
        Me.Panel7.Location = New System.Drawing.Point(132, 142)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(277, 19)
        Me.Panel7.TabIndex = 87
        '
        'OptAltMiddleNone
        '
        Me.OptAltMiddleNone.AutoSize = True
        Me.OptAltMiddleNone.Location = New System.Drawing.Point(210, 0)
        Me.OptAltMiddleNone.Name = "OptAltMiddleNone"
        Me.OptAltMiddleNone.Size = New System.Drawing.Size(55, 19)
        Me.OptAltMiddleNone.TabIndex = 3
        Me.OptAltMiddleNone.TabStop = True
        Me.OptAltMiddleNone.Text = "None"
        Me.OptAltMiddleNone.UseVisualStyleBackColor = True
        '
        'OptAltMiddleZoom
        '
        Me.OptAltMiddleZoom.AutoSize = True
        Me.OptAltMiddleZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptAltMiddleZoom.Name = "OptAltMiddleZoom"
        Me.OptAltMiddleZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptAltMiddleZoom.TabIndex = 2
        Me.OptAltMiddleZoom.TabStop = True
        Me.OptAltMiddleZoom.Text = "Zoom"
        Me.OptAltMiddleZoom.UseVisualStyleBackColor = True
        '
        'OptAltMiddleRotate
        '
        Me.OptAltMiddleRotate.AutoSize = True
        Me.OptAltMiddleRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptAltMiddleRotate.Name = "OptAltMiddleRotate"
        Me.OptAltMiddleRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptAltMiddleRotate.TabIndex = 1
        Me.OptAltMiddleRotate.TabStop = True
        Me.OptAltMiddleRotate.Text = "Rotate"
        Me.OptAltMiddleRotate.UseVisualStyleBackColor = True
        '
        'OptAltMiddlePan
        '
        Me.OptAltMiddlePan.AutoSize = True
        Me.OptAltMiddlePan.Location = New System.Drawing.Point(0, 0)
        Me.OptAltMiddlePan.Name = "OptAltMiddlePan"
        Me.OptAltMiddlePan.Size = New System.Drawing.Size(47, 19)
        Me.OptAltMiddlePan.TabIndex = 0
        Me.OptAltMiddlePan.TabStop = True
        Me.OptAltMiddlePan.Text = "Pan"
        Me.OptAltMiddlePan.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.OptAltLeftNone)
        Me.Panel6.Controls.Add(Me.OptAltLeftZoom)
        Me.Panel6.Controls.Add(Me.OptAltLeftRotate)
        Me.Panel6.Controls.Add(Me.OptAltLeftPan)
        Me.Panel6.Location = New System.Drawing.Point(132, 117)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(277, 19)
        Me.Panel6.TabIndex = 86
        '
        'OptAltLeftNone
        '
        Me.OptAltLeftNone.AutoSize = True
        Me.OptAltLeftNone.Location = New System.Drawing.Point(210, 0)
        Me.OptAltLeftNone.Name = "OptAltLeftNone"
        Me.OptAltLeftNone.Size = New System.Drawing.Size(55, 19)
        Me.OptAltLeftNone.TabIndex = 3
        Me.OptAltLeftNone.TabStop = True
        Me.OptAltLeftNone.Text = "None"
        Me.OptAltLeftNone.UseVisualStyleBackColor = True
        '
        'OptAltLeftZoom
        '
        Me.OptAltLeftZoom.AutoSize = True
        Me.OptAltLeftZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptAltLeftZoom.Name = "OptAltLeftZoom"
        Me.OptAltLeftZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptAltLeftZoom.TabIndex = 2
        Me.OptAltLeftZoom.TabStop = True
        Me.OptAltLeftZoom.Text = "Zoom"
        Me.OptAltLeftZoom.UseVisualStyleBackColor = True
        '
        'OptAltLeftRotate
        '
        Me.OptAltLeftRotate.AutoSize = True
        Me.OptAltLeftRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptAltLeftRotate.Name = "OptAltLeftRotate"
        Me.OptAltLeftRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptAltLeftRotate.TabIndex = 1
        Me.OptAltLeftRotate.TabStop = True
        Me.OptAltLeftRotate.Text = "Rotate"
        Me.OptAltLeftRotate.UseVisualStyleBackColor = True
        '
        'OptAltLeftPan
        '
        Me.OptAltLeftPan.AutoSize = True
        Me.OptAltLeftPan.Location = New System.Drawing.Point(0, 0)
        Me.OptAltLeftPan.Name = "OptAltLeftPan"
        Me.OptAltLeftPan.Size = New System.Drawing.Size(47, 19)
        Me.OptAltLeftPan.TabIndex = 0
        Me.OptAltLeftPan.TabStop = True
        Me.OptAltLeftPan.Text = "Pan"
        Me.OptAltLeftPan.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.OptWheelNone)
        Me.Panel5.Controls.Add(Me.OptWheelZoom)
        Me.Panel5.Location = New System.Drawing.Point(132, 92)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(277, 19)
        Me.Panel5.TabIndex = 85
        '
        'OptWheelNone
        '
        Me.OptWheelNone.AutoSize = True
        Me.OptWheelNone.Location = New System.Drawing.Point(210, 0)
        Me.OptWheelNone.Name = "OptWheelNone"
        Me.OptWheelNone.Size = New System.Drawing.Size(55, 19)
        Me.OptWheelNone.TabIndex = 3
        Me.OptWheelNone.TabStop = True
        Me.OptWheelNone.Text = "None"
        Me.OptWheelNone.UseVisualStyleBackColor = True
        '
        'OptWheelZoom
        '
        Me.OptWheelZoom.AutoSize = True
        Me.OptWheelZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptWheelZoom.Name = "OptWheelZoom"
        Me.OptWheelZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptWheelZoom.TabIndex = 2
        Me.OptWheelZoom.TabStop = True
        Me.OptWheelZoom.Text = "Zoom"
        Me.OptWheelZoom.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.OptRightNone)
        Me.Panel4.Controls.Add(Me.OptRightZoom)
        Me.Panel4.Controls.Add(Me.OptRightRotate)
        Me.Panel4.Controls.Add(Me.OptRightPan)
        Me.Panel4.Location = New System.Drawing.Point(132, 67)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(277, 19)
        Me.Panel4.TabIndex = 84
        '
        'OptRightNone
        '
        Me.OptRightNone.AutoSize = True
        Me.OptRightNone.Location = New System.Drawing.Point(210, 0)
        Me.OptRightNone.Name = "OptRightNone"
        Me.OptRightNone.Size = New System.Drawing.Size(55, 19)
        Me.OptRightNone.TabIndex = 3
        Me.OptRightNone.TabStop = True
        Me.OptRightNone.Text = "None"
        Me.OptRightNone.UseVisualStyleBackColor = True
        '
        'OptRightZoom
        '
        Me.OptRightZoom.AutoSize = True
        Me.OptRightZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptRightZoom.Name = "OptRightZoom"
        Me.OptRightZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptRightZoom.TabIndex = 2
        Me.OptRightZoom.TabStop = True
        Me.OptRightZoom.Text = "Zoom"
        Me.OptRightZoom.UseVisualStyleBackColor = True
        '
        'OptRightRotate
        '
        Me.OptRightRotate.AutoSize = True
        Me.OptRightRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptRightRotate.Name = "OptRightRotate"
        Me.OptRightRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptRightRotate.TabIndex = 1
        Me.OptRightRotate.TabStop = True
        Me.OptRightRotate.Text = "Rotate"
        Me.OptRightRotate.UseVisualStyleBackColor = True
        '
        'OptRightPan
        '
        Me.OptRightPan.AutoSize = True
        Me.OptRightPan.Location = New System.Drawing.Point(0, 0)
        Me.OptRightPan.Name = "OptRightPan"
        Me.OptRightPan.Size = New System.Drawing.Size(47, 19)
        Me.OptRightPan.TabIndex = 0
        Me.OptRightPan.TabStop = True
        Me.OptRightPan.Text = "Pan"
        Me.OptRightPan.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.OptMiddleNone)
        Me.Panel3.Controls.Add(Me.OptMiddleZoom)
        Me.Panel3.Controls.Add(Me.OptMiddleRotate)
        Me.Panel3.Controls.Add(Me.OptMiddlePan)
        Me.Panel3.Location = New System.Drawing.Point(132, 42)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(277, 19)
        Me.Panel3.TabIndex = 83
        '
        'OptMiddleNone
        '
        Me.OptMiddleNone.AutoSize = True
        Me.OptMiddleNone.Location = New System.Drawing.Point(210, 0)
        Me.OptMiddleNone.Name = "OptMiddleNone"
        Me.OptMiddleNone.Size = New System.Drawing.Size(55, 19)
        Me.OptMiddleNone.TabIndex = 3
        Me.OptMiddleNone.TabStop = True
        Me.OptMiddleNone.Text = "None"
        Me.OptMiddleNone.UseVisualStyleBackColor = True
        '
        'OptMiddleZoom
        '
        Me.OptMiddleZoom.AutoSize = True
        Me.OptMiddleZoom.Location = New System.Drawing.Point(140, 0)
        Me.OptMiddleZoom.Name = "OptMiddleZoom"
        Me.OptMiddleZoom.Size = New System.Drawing.Size(57, 19)
        Me.OptMiddleZoom.TabIndex = 2
        Me.OptMiddleZoom.TabStop = True
        Me.OptMiddleZoom.Text = "Zoom"
        Me.OptMiddleZoom.UseVisualStyleBackColor = True
        '
        'OptMiddleRotate
        '
        Me.OptMiddleRotate.AutoSize = True
        Me.OptMiddleRotate.Location = New System.Drawing.Point(70, 0)
        Me.OptMiddleRotate.Name = "OptMiddleRotate"
        Me.OptMiddleRotate.Size = New System.Drawing.Size(61, 19)
        Me.OptMiddleRotate.TabIndex = 1
        Me.OptMiddleRotate.TabStop = True
        Me.OptMiddleRotate.Text = "Rotate"
        Me.OptMiddleRotate.UseVisualStyleBackColor = True
        '
        'OptMiddlePan
        '
        Me.OptMiddlePan.AutoSize = True
        Me.OptMiddlePan.Location = New System.Drawing.Point(0, 0)
        Me.OptMiddlePan.Name = "OptMiddlePan"
        Me.OptMiddlePan.Size = New System.Drawing.Size(47, 19)
        Me.OptMiddlePan.TabIndex = 0
        Me.OptMiddlePan.TabStop = True
        Me.OptMiddlePan.Text = "Pan"
        Me.OptMiddlePan.UseVisualStyleBackColor = True
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(6, 219)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(62, 15)
        Me.Label34.TabIndex = 82
        Me.Label34.Text = "Shift+right"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(6, 194)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(76, 15)
        Me.Label33.TabIndex = 81
        Me.Label33.Text = "Shift+middle"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(6, 169)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(51, 15)
        Me.Label32.TabIndex = 80
        Me.Label32.Text = "Alt+right"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(6, 144)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(65, 15)
        Me.Label31.TabIndex = 79
        Me.Label31.Text = "Alt+middle"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(6, 119)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(43, 15)
        Me.Label30.TabIndex = 78
        Me.Label30.Text = "Alt+left"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(6, 94)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(42, 15)
        Me.Label29.TabIndex = 77
        Me.Label29.Text = "Wheel"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 69)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(36, 15)
        Me.Label28.TabIndex = 76
        Me.Label28.Text = "Right"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 44)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(43, 15)
        Me.Label14.TabIndex = 75
        Me.Label14.Text = "Middle"
        '
        'RdoMouseWheelZoomDown
        '
        Me.RdoMouseWheelZoomDown.AutoSize = True
        Me.RdoMouseWheelZoomDown.Location = New System.Drawing.Point(202, 14)
        Me.RdoMouseWheelZoomDown.Name = "RdoMouseWheelZoomDown"
        Me.RdoMouseWheelZoomDown.Size = New System.Drawing.Size(57, 19)
        Me.RdoMouseWheelZoomDown.TabIndex = 74
        Me.RdoMouseWheelZoomDown.TabStop = True
        Me.RdoMouseWheelZoomDown.Text = "Down"
        Me.RdoMouseWheelZoomDown.UseVisualStyleBackColor = True
        '
        'RdoMouseWheelZoomUp
        '
        Me.RdoMouseWheelZoomUp.AutoSize = True
        Me.RdoMouseWheelZoomUp.Location = New System.Drawing.Point(132, 14)
        Me.RdoMouseWheelZoomUp.Name = "RdoMouseWheelZoomUp"
        Me.RdoMouseWheelZoomUp.Size = New System.Drawing.Size(41, 19)
        Me.RdoMouseWheelZoomUp.TabIndex = 73
        Me.RdoMouseWheelZoomUp.TabStop = True
        Me.RdoMouseWheelZoomUp.Text = "Up"
        Me.RdoMouseWheelZoomUp.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(102, 15)
        Me.Label13.TabIndex = 61
        Me.Label13.Text = "Zoom in direction"
        '
        'Chk3dxEnable
        '
        Me.Chk3dxEnable.AutoSize = True
        Me.Chk3dxEnable.Location = New System.Drawing.Point(9, 256)
        Me.Chk3dxEnable.Name = "Chk3dxEnable"
        Me.Chk3dxEnable.Size = New System.Drawing.Size(289, 19)
        Me.Chk3dxEnable.TabIndex = 91
        Me.Chk3dxEnable.Text = "Enable 3Dconnexion controller (requires restart)"
        Me.Chk3dxEnable.UseVisualStyleBackColor = True
        '
        'tabContourPlot
        '
        Me.tabContourPlot.BackColor = System.Drawing.SystemColors.Control
        Me.tabContourPlot.Controls.Add(Me.Label36)
        Me.tabContourPlot.Controls.Add(Me.LblMinBeamResolution)
        Me.tabContourPlot.Controls.Add(Me.TrkMinBeamResolution)
        Me.tabContourPlot.Controls.Add(Me.OptCenterBanded)
        Me.tabContourPlot.Controls.Add(Me.txtFoSMax)
        Me.tabContourPlot.Controls.Add(Me.LblFoSMax)
        Me.tabContourPlot.Controls.Add(Me.lblSlow)
        Me.tabContourPlot.Controls.Add(Me.Label23)
        Me.tabContourPlot.Controls.Add(Me.Label22)
        Me.tabContourPlot.Controls.Add(Me.cmdNoValueColor)
        Me.tabContourPlot.Controls.Add(Me.cmdBelowRangeColor)
        Me.tabContourPlot.Controls.Add(Me.picDiscrete)
        Me.tabContourPlot.Controls.Add(Me.picContinuous)
        Me.tabContourPlot.Controls.Add(Me.GroupBox1)
        Me.tabContourPlot.Controls.Add(Me.optSmooth)
        Me.tabContourPlot.Controls.Add(Me.optDiscrete)
        Me.tabContourPlot.Controls.Add(Me.cmdAboveRangeColor)
        Me.tabContourPlot.Controls.Add(Me.Label7)
        Me.tabContourPlot.Controls.Add(Me.lblResolution)
        Me.tabContourPlot.Controls.Add(Me.Label1)
        Me.tabContourPlot.Controls.Add(Me.lblNumColors)
        Me.tabContourPlot.Controls.Add(Me.trkResolution)
        Me.tabContourPlot.Controls.Add(Me.TrackBar1)
        Me.tabContourPlot.Location = New System.Drawing.Point(4, 44)
        Me.tabContourPlot.Name = "tabContourPlot"
        Me.tabContourPlot.Padding = New System.Windows.Forms.Padding(3)
        Me.tabContourPlot.Size = New System.Drawing.Size(563, 358)
        Me.tabContourPlot.TabIndex = 0
        Me.tabContourPlot.Text = "Contour plot"
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.Color.Transparent
        Me.Label36.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label36.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label36.Location = New System.Drawing.Point(13, 158)
        Me.Label36.Name = "Label36"
        Me.Label36.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label36.Size = New System.Drawing.Size(123, 22)
        Me.Label36.TabIndex = 49
        Me.Label36.Text = "Min. beam resolution"
        '
        'LblMinBeamResolution
        '
        Me.LblMinBeamResolution.AutoSize = True
        Me.LblMinBeamResolution.BackColor = System.Drawing.Color.Transparent
        Me.LblMinBeamResolution.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMinBeamResolution.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMinBeamResolution.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMinBeamResolution.Location = New System.Drawing.Point(156, 158)
        Me.LblMinBeamResolution.Name = "LblMinBeamResolution"
        Me.LblMinBeamResolution.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMinBeamResolution.Size = New System.Drawing.Size(21, 15)
        Me.LblMinBeamResolution.TabIndex = 50
        Me.LblMinBeamResolution.Text = "##"
        Me.LblMinBeamResolution.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TrkMinBeamResolution
        '
        Me.TrkMinBeamResolution.AutoSize = False
        Me.TrkMinBeamResolution.LargeChange = 1
        Me.TrkMinBeamResolution.Location = New System.Drawing.Point(6, 181)
        Me.TrkMinBeamResolution.Maximum = 4
        Me.TrkMinBeamResolution.Name = "TrkMinBeamResolution"
        Me.TrkMinBeamResolution.Size = New System.Drawing.Size(176, 35)
        Me.TrkMinBeamResolution.TabIndex = 30
        Me.TrkMinBeamResolution.Value = 1
        '
        'OptCenterBanded
        '
        Me.OptCenterBanded.AutoSize = True
        Me.OptCenterBanded.Location = New System.Drawing.Point(16, 16)
        Me.OptCenterBanded.Name = "OptCenterBanded"
        Me.OptCenterBanded.Size = New System.Drawing.Size(68, 19)
        Me.OptCenterBanded.TabIndex = 27
        Me.OptCenterBanded.Text = "Banded"
        Me.OptCenterBanded.UseVisualStyleBackColor = True
        '
        'txtFoSMax
        '
        Me.txtFoSMax.Location = New System.Drawing.Point(16, 296)
        Me.txtFoSMax.Name = "txtFoSMax"
        Me.txtFoSMax.Size = New System.Drawing.Size(157, 21)
        Me.txtFoSMax.TabIndex = 32
        '
        'LblFoSMax
        '
        Me.LblFoSMax.AutoSize = True
        Me.LblFoSMax.Location = New System.Drawing.Point(13, 278)
        Me.LblFoSMax.Name = "LblFoSMax"
        Me.LblFoSMax.Size = New System.Drawing.Size(180, 15)
        Me.LblFoSMax.TabIndex = 44
        Me.LblFoSMax.Text = "Factor of safety scale maximum"
        '
        'lblSlow
        '
        Me.lblSlow.BackColor = System.Drawing.Color.Transparent
        Me.lblSlow.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSlow.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSlow.ForeColor = System.Drawing.Color.Red
        Me.lblSlow.Location = New System.Drawing.Point(126, 100)
        Me.lblSlow.Name = "lblSlow"
        Me.lblSlow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSlow.Size = New System.Drawing.Size(51, 22)
        Me.lblSlow.TabIndex = 43
        Me.lblSlow.Text = "Slow"
        Me.lblSlow.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblSlow.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(275, 248)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(85, 15)
        Me.Label23.TabIndex = 47
        Me.Label23.Text = "No value color"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(275, 217)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(106, 15)
        Me.Label22.TabIndex = 45
        Me.Label22.Text = "Below range color"
        '
        'cmdNoValueColor
        '
        Me.cmdNoValueColor.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNoValueColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNoValueColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNoValueColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNoValueColor.Location = New System.Drawing.Point(426, 243)
        Me.cmdNoValueColor.Name = "cmdNoValueColor"
        Me.cmdNoValueColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNoValueColor.Size = New System.Drawing.Size(25, 25)
        Me.cmdNoValueColor.TabIndex = 56
        Me.cmdNoValueColor.UseVisualStyleBackColor = False
        '
        'cmdBelowRangeColor
        '
        Me.cmdBelowRangeColor.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBelowRangeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBelowRangeColor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBelowRangeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBelowRangeColor.Location = New System.Drawing.Point(426, 212)
        Me.cmdBelowRangeColor.Name = "cmdBelowRangeColor"
        Me.cmdBelowRangeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBelowRangeColor.Size = New System.Drawing.Size(25, 25)
        Me.cmdBelowRangeColor.TabIndex = 55
        Me.cmdBelowRangeColor.UseVisualStyleBackColor = False
        '
        'picDiscrete
        '
        Me.picDiscrete.Image = My.Resources.Resources.ContourTextured
        Me.picDiscrete.Location = New System.Drawing.Point(111, 15)
        Me.picDiscrete.Name = "picDiscrete"
        Me.picDiscrete.Size = New System.Drawing.Size(66, 20)
        Me.picDiscrete.TabIndex = 33
        Me.picDiscrete.TabStop = False
        '
        'picContinuous
        '
        Me.picContinuous.Image = My.Resources.Resources.ContourGradient
        Me.picContinuous.Location = New System.Drawing.Point(111, 65)
        Me.picContinuous.Name = "picContinuous"
        Me.picContinuous.Size = New System.Drawing.Size(66, 20)
        Me.picContinuous.TabIndex = 32
        Me.picContinuous.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.OptTurbo)
        Me.GroupBox1.Controls.Add(Me.OptPlasma)
        Me.GroupBox1.Controls.Add(Me.OptInferno)
        Me.GroupBox1.Controls.Add(Me.OptMagma)
        Me.GroupBox1.Controls.Add(Me.OptViridis)
        Me.GroupBox1.Controls.Add(Me.cmdEditCustom)
        Me.GroupBox1.Controls.Add(Me.optCustom)
        Me.GroupBox1.Controls.Add(Me.optRainbow)
        Me.GroupBox1.Controls.Add(Me.optTemperature)
        Me.GroupBox1.Controls.Add(Me.optRedBlue)
        Me.GroupBox1.Controls.Add(Me.optGreyScale)
        Me.GroupBox1.Location = New System.Drawing.Point(251, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(259, 164)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        '
        'OptTurbo
        '
        Me.OptTurbo.BackColor = System.Drawing.SystemColors.Control
        Me.OptTurbo.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptTurbo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptTurbo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptTurbo.Location = New System.Drawing.Point(155, 130)
        Me.OptTurbo.Name = "OptTurbo"
        Me.OptTurbo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptTurbo.Size = New System.Drawing.Size(82, 22)
        Me.OptTurbo.TabIndex = 52
        Me.OptTurbo.TabStop = True
        Me.OptTurbo.Text = "Turbo"
        Me.OptTurbo.UseVisualStyleBackColor = False
        '
        'OptPlasma
        '
        Me.OptPlasma.BackColor = System.Drawing.SystemColors.Control
        Me.OptPlasma.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptPlasma.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptPlasma.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptPlasma.Location = New System.Drawing.Point(155, 76)
        Me.OptPlasma.Name = "OptPlasma"
        Me.OptPlasma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptPlasma.Size = New System.Drawing.Size(82, 22)
        Me.OptPlasma.TabIndex = 50
        Me.OptPlasma.TabStop = True
        Me.OptPlasma.Text = "Plasma"
        Me.OptPlasma.UseVisualStyleBackColor = False
        '
        'OptInferno
        '
        Me.OptInferno.BackColor = System.Drawing.SystemColors.Control
        Me.OptInferno.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptInferno.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptInferno.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptInferno.Location = New System.Drawing.Point(155, 48)
        Me.OptInferno.Name = "OptInferno"
        Me.OptInferno.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptInferno.Size = New System.Drawing.Size(82, 22)
        Me.OptInferno.TabIndex = 49
        Me.OptInferno.TabStop = True
        Me.OptInferno.Text = "Inferno"
        Me.OptInferno.UseVisualStyleBackColor = False
        '
        'OptMagma
        '
        Me.OptMagma.BackColor = System.Drawing.SystemColors.Control
        Me.OptMagma.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptMagma.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptMagma.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptMagma.Location = New System.Drawing.Point(155, 20)
        Me.OptMagma.Name = "OptMagma"
        Me.OptMagma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptMagma.Size = New System.Drawing.Size(82, 22)
        Me.OptMagma.TabIndex = 48
        Me.OptMagma.TabStop = True
        Me.OptMagma.Text = "Magma"
        Me.OptMagma.UseVisualStyleBackColor = False
        '
        'OptViridis
        '
        Me.OptViridis.BackColor = System.Drawing.SystemColors.Control
        Me.OptViridis.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptViridis.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptViridis.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptViridis.Location = New System.Drawing.Point(155, 104)
        Me.OptViridis.Name = "OptViridis"
        Me.OptViridis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptViridis.Size = New System.Drawing.Size(82, 22)
        Me.OptViridis.TabIndex = 51
        Me.OptViridis.TabStop = True
        Me.OptViridis.Text = "Viridis"
        Me.OptViridis.UseVisualStyleBackColor = False
        '
        'cmdEditCustom
        '
        Me.cmdEditCustom.Location = New System.Drawing.Point(82, 129)
        Me.cmdEditCustom.Name = "cmdEditCustom"
        Me.cmdEditCustom.Size = New System.Drawing.Size(25, 25)
        Me.cmdEditCustom.TabIndex = 47
        Me.cmdEditCustom.Text = "..."
        Me.cmdEditCustom.UseVisualStyleBackColor = True
        '
        'optCustom
        '
        Me.optCustom.AutoSize = True
        Me.optCustom.Location = New System.Drawing.Point(6, 132)
        Me.optCustom.Name = "optCustom"
        Me.optCustom.Size = New System.Drawing.Size(69, 19)
        Me.optCustom.TabIndex = 46
        Me.optCustom.TabStop = True
        Me.optCustom.Text = "Custom"
        Me.optCustom.UseVisualStyleBackColor = True
        '
        'optSmooth
        '
        Me.optSmooth.AutoSize = True
        Me.optSmooth.Location = New System.Drawing.Point(16, 66)
        Me.optSmooth.Name = "optSmooth"
        Me.optSmooth.Size = New System.Drawing.Size(72, 19)
        Me.optSmooth.TabIndex = 29
        Me.optSmooth.Text = "Gradient"
        Me.optSmooth.UseVisualStyleBackColor = True
        '
        'optDiscrete
        '
        Me.optDiscrete.AutoSize = True
        Me.optDiscrete.Checked = True
        Me.optDiscrete.Location = New System.Drawing.Point(16, 41)
        Me.optDiscrete.Name = "optDiscrete"
        Me.optDiscrete.Size = New System.Drawing.Size(175, 19)
        Me.optDiscrete.TabIndex = 28
        Me.optDiscrete.TabStop = True
        Me.optDiscrete.Text = "Banded including extremes"
        Me.optDiscrete.UseVisualStyleBackColor = True
        '
        'tabDefaultModel
        '
        Me.tabDefaultModel.BackColor = System.Drawing.SystemColors.Control
        Me.tabDefaultModel.Controls.Add(Me.GroupBox2)
        Me.tabDefaultModel.Controls.Add(Me.BtnDefaultMeshingParameters)
        Me.tabDefaultModel.Location = New System.Drawing.Point(4, 44)
        Me.tabDefaultModel.Name = "tabDefaultModel"
        Me.tabDefaultModel.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDefaultModel.Size = New System.Drawing.Size(563, 358)
        Me.tabDefaultModel.TabIndex = 5
        Me.tabDefaultModel.Text = "Defaults"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdBrowserDefaultModel)
        Me.GroupBox2.Controls.Add(Me.txtDefaultModel)
        Me.GroupBox2.Controls.Add(Me.LblDefaultsInfo)
        Me.GroupBox2.Controls.Add(Me.Label26)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(551, 112)
        Me.GroupBox2.TabIndex = 61
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Default model"
        '
        'cmdBrowserDefaultModel
        '
        Me.cmdBrowserDefaultModel.Location = New System.Drawing.Point(470, 69)
        Me.cmdBrowserDefaultModel.Name = "cmdBrowserDefaultModel"
        Me.cmdBrowserDefaultModel.Size = New System.Drawing.Size(75, 23)
        Me.cmdBrowserDefaultModel.TabIndex = 59
        Me.cmdBrowserDefaultModel.Text = "Browse ..."
        Me.cmdBrowserDefaultModel.UseVisualStyleBackColor = True
        '
        'txtDefaultModel
        '
        Me.txtDefaultModel.Location = New System.Drawing.Point(119, 70)
        Me.txtDefaultModel.Name = "txtDefaultModel"
        Me.txtDefaultModel.Size = New System.Drawing.Size(345, 21)
        Me.txtDefaultModel.TabIndex = 58
        '
        'LblDefaultsInfo
        '
        Me.LblDefaultsInfo.Location = New System.Drawing.Point(6, 17)
        Me.LblDefaultsInfo.MaximumSize = New System.Drawing.Size(450, 0)
        Me.LblDefaultsInfo.Name = "LblDefaultsInfo"
        Me.LblDefaultsInfo.Size = New System.Drawing.Size(450, 0)
        Me.LblDefaultsInfo.TabIndex = 56
        Me.LblDefaultsInfo.Text = "The default model is opened automatically when you start a new model. You can put" & _
    " commonly used materials or other contents in it. Leave it blank for none."
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(6, 73)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(49, 15)
        Me.Label26.TabIndex = 57
        Me.Label26.Text = ".liml file"
        '
        'BtnDefaultMeshingParameters
        '
        Me.BtnDefaultMeshingParameters.BackColor = System.Drawing.SystemColors.Control
        Me.BtnDefaultMeshingParameters.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnDefaultMeshingParameters.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDefaultMeshingParameters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnDefaultMeshingParameters.Location = New System.Drawing.Point(337, 124)
        Me.BtnDefaultMeshingParameters.Name = "BtnDefaultMeshingParameters"
        Me.BtnDefaultMeshingParameters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnDefaultMeshingParameters.Size = New System.Drawing.Size(220, 25)
        Me.BtnDefaultMeshingParameters.TabIndex = 60
        Me.BtnDefaultMeshingParameters.Text = "Default meshing parameters ..."
        Me.BtnDefaultMeshingParameters.UseVisualStyleBackColor = False
        '
        'tabCalculix
        '
        Me.tabCalculix.BackColor = System.Drawing.SystemColors.Control
        Me.tabCalculix.Controls.Add(Me.TxtFemasterSolverPath)
        Me.tabCalculix.Controls.Add(Me.CmdFemasterBrowseSolver)
        Me.tabCalculix.Controls.Add(Me.Label21)
        Me.tabCalculix.Controls.Add(Me.Label19)
        Me.tabCalculix.Controls.Add(Me.LblCcxInfo)
        Me.tabCalculix.Controls.Add(Me.optSameFolder)
        Me.tabCalculix.Controls.Add(Me.optAutoFolder)
        Me.tabCalculix.Controls.Add(Me.LinkCcx)
        Me.tabCalculix.Controls.Add(Me.lblEditor)
        Me.tabCalculix.Controls.Add(Me.txtCcxSolverPath)
        Me.tabCalculix.Controls.Add(Me.cmdCcxBrowseEditor)
        Me.tabCalculix.Controls.Add(Me.cmdCcxBrowseSolver)
        Me.tabCalculix.Controls.Add(Me.txtCcxEditorPath)
        Me.tabCalculix.Controls.Add(Me.lblSolver)
        Me.tabCalculix.Location = New System.Drawing.Point(4, 44)
        Me.tabCalculix.Name = "tabCalculix"
        Me.tabCalculix.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCalculix.Size = New System.Drawing.Size(563, 358)
        Me.tabCalculix.TabIndex = 1
        Me.tabCalculix.Text = "CalculiX"
        '
        'TxtFemasterSolverPath
        '
        Me.TxtFemasterSolverPath.Location = New System.Drawing.Point(125, 157)
        Me.TxtFemasterSolverPath.Name = "TxtFemasterSolverPath"
        Me.TxtFemasterSolverPath.Size = New System.Drawing.Size(351, 21)
        Me.TxtFemasterSolverPath.TabIndex = 15
        Me.TxtFemasterSolverPath.Visible = False
        '
        'CmdFemasterBrowseSolver
        '
        Me.CmdFemasterBrowseSolver.Location = New System.Drawing.Point(482, 156)
        Me.CmdFemasterBrowseSolver.Name = "CmdFemasterBrowseSolver"
        Me.CmdFemasterBrowseSolver.Size = New System.Drawing.Size(75, 23)
        Me.CmdFemasterBrowseSolver.TabIndex = 16
        Me.CmdFemasterBrowseSolver.Text = "Browse ..."
        Me.CmdFemasterBrowseSolver.UseVisualStyleBackColor = True
        Me.CmdFemasterBrowseSolver.Visible = False
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(3, 160)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(95, 15)
        Me.Label21.TabIndex = 14
        Me.Label21.Text = "FEMaster solver"
        Me.Label21.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(3, 134)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(101, 15)
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "Working directory"
        '
        'LblCcxInfo
        '
        Me.LblCcxInfo.Location = New System.Drawing.Point(3, 6)
        Me.LblCcxInfo.Name = "LblCcxInfo"
        Me.LblCcxInfo.Size = New System.Drawing.Size(376, 38)
        Me.LblCcxInfo.TabIndex = 5
        Me.LblCcxInfo.Text = "CalculiX is an open source FEA solver which you can use instead of Bridador's inter" & _
    "nal solver."
        '
        'optSameFolder
        '
        Me.optSameFolder.AutoSize = True
        Me.optSameFolder.Location = New System.Drawing.Point(282, 132)
        Me.optSameFolder.Name = "optSameFolder"
        Me.optSameFolder.Size = New System.Drawing.Size(140, 19)
        Me.optSameFolder.TabIndex = 13
        Me.optSameFolder.TabStop = True
        Me.optSameFolder.Text = "Same as the .liml file"
        Me.optSameFolder.UseVisualStyleBackColor = True
        '
        'optAutoFolder
        '
        Me.optAutoFolder.AutoSize = True
        Me.optAutoFolder.Location = New System.Drawing.Point(125, 132)
        Me.optAutoFolder.Name = "optAutoFolder"
        Me.optAutoFolder.Size = New System.Drawing.Size(151, 19)
        Me.optAutoFolder.TabIndex = 12
        Me.optAutoFolder.TabStop = True
        Me.optAutoFolder.Text = "Managed automatically"
        Me.optAutoFolder.UseVisualStyleBackColor = True
        '
        'LinkCcx
        '
        Me.LinkCcx.AutoSize = True
        Me.LinkCcx.Location = New System.Drawing.Point(457, 6)
        Me.LinkCcx.Name = "LinkCcx"
        Me.LinkCcx.Size = New System.Drawing.Size(100, 15)
        Me.LinkCcx.TabIndex = 6
        Me.LinkCcx.TabStop = True
        Me.LinkCcx.Text = "https://calculix.de"
        '
        'lblEditor
        '
        Me.lblEditor.AutoSize = True
        Me.lblEditor.Location = New System.Drawing.Point(3, 108)
        Me.lblEditor.Name = "lblEditor"
        Me.lblEditor.Size = New System.Drawing.Size(77, 15)
        Me.lblEditor.TabIndex = 4
        Me.lblEditor.Text = "Inp file editor"
        '
        'txtCcxSolverPath
        '
        Me.txtCcxSolverPath.Location = New System.Drawing.Point(125, 76)
        Me.txtCcxSolverPath.Name = "txtCcxSolverPath"
        Me.txtCcxSolverPath.Size = New System.Drawing.Size(351, 21)
        Me.txtCcxSolverPath.TabIndex = 8
        '
        'cmdCcxBrowseEditor
        '
        Me.cmdCcxBrowseEditor.Location = New System.Drawing.Point(482, 104)
        Me.cmdCcxBrowseEditor.Name = "cmdCcxBrowseEditor"
        Me.cmdCcxBrowseEditor.Size = New System.Drawing.Size(75, 23)
        Me.cmdCcxBrowseEditor.TabIndex = 11
        Me.cmdCcxBrowseEditor.Text = "Browse ..."
        Me.cmdCcxBrowseEditor.UseVisualStyleBackColor = True
        '
        'cmdCcxBrowseSolver
        '
        Me.cmdCcxBrowseSolver.Location = New System.Drawing.Point(482, 75)
        Me.cmdCcxBrowseSolver.Name = "cmdCcxBrowseSolver"
        Me.cmdCcxBrowseSolver.Size = New System.Drawing.Size(75, 23)
        Me.cmdCcxBrowseSolver.TabIndex = 9
        Me.cmdCcxBrowseSolver.Text = "Browse ..."
        Me.cmdCcxBrowseSolver.UseVisualStyleBackColor = True
        '
        'txtCcxEditorPath
        '
        Me.txtCcxEditorPath.Location = New System.Drawing.Point(125, 105)
        Me.txtCcxEditorPath.Name = "txtCcxEditorPath"
        Me.txtCcxEditorPath.Size = New System.Drawing.Size(351, 21)
        Me.txtCcxEditorPath.TabIndex = 10
        '
        'lblSolver
        '
        Me.lblSolver.AutoSize = True
        Me.lblSolver.Location = New System.Drawing.Point(3, 79)
        Me.lblSolver.Name = "lblSolver"
        Me.lblSolver.Size = New System.Drawing.Size(41, 15)
        Me.lblSolver.TabIndex = 1
        Me.lblSolver.Text = "Solver"
        '
        'TabCodeAster
        '
        Me.TabCodeAster.BackColor = System.Drawing.SystemColors.Control
        Me.TabCodeAster.Controls.Add(Me.Label43)
        Me.TabCodeAster.Controls.Add(Me.Label39)
        Me.TabCodeAster.Controls.Add(Me.LinkCodeAster)
        Me.TabCodeAster.Controls.Add(Me.Label40)
        Me.TabCodeAster.Controls.Add(Me.CmdCodeAsterBrowseEditor)
        Me.TabCodeAster.Controls.Add(Me.TxtCommEditor)
        Me.TabCodeAster.Controls.Add(Me.Label41)
        Me.TabCodeAster.Controls.Add(Me.OptCodeAsterSameFolder)
        Me.TabCodeAster.Controls.Add(Me.OptCodeAsterAutoFolder)
        Me.TabCodeAster.Controls.Add(Me.TxtCodeAsterSolverPath)
        Me.TabCodeAster.Controls.Add(Me.CmdCodeAsterBrowseSolver)
        Me.TabCodeAster.Controls.Add(Me.Label42)
        Me.TabCodeAster.Location = New System.Drawing.Point(4, 44)
        Me.TabCodeAster.Name = "TabCodeAster"
        Me.TabCodeAster.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCodeAster.Size = New System.Drawing.Size(563, 358)
        Me.TabCodeAster.TabIndex = 10
        Me.TabCodeAster.Text = "Code_aster"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(122, 58)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(169, 15)
        Me.Label43.TabIndex = 41
        Me.Label43.Text = "Version 17.4.0 recommended"
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(3, 6)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(376, 38)
        Me.Label39.TabIndex = 39
        Me.Label39.Text = "Code_aster is an open source FEA solver which you can use instead of Bridador's inte" & _
    "rnal solver."
        '
        'LinkCodeAster
        '
        Me.LinkCodeAster.AutoSize = True
        Me.LinkCodeAster.Location = New System.Drawing.Point(435, 6)
        Me.LinkCodeAster.Name = "LinkCodeAster"
        Me.LinkCodeAster.Size = New System.Drawing.Size(122, 15)
        Me.LinkCodeAster.TabIndex = 40
        Me.LinkCodeAster.TabStop = True
        Me.LinkCodeAster.Text = "https://code-aster.org"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(3, 108)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(98, 15)
        Me.Label40.TabIndex = 36
        Me.Label40.Text = "Comm file editor"
        '
        'CmdCodeAsterBrowseEditor
        '
        Me.CmdCodeAsterBrowseEditor.Location = New System.Drawing.Point(482, 104)
        Me.CmdCodeAsterBrowseEditor.Name = "CmdCodeAsterBrowseEditor"
        Me.CmdCodeAsterBrowseEditor.Size = New System.Drawing.Size(75, 23)
        Me.CmdCodeAsterBrowseEditor.TabIndex = 38
        Me.CmdCodeAsterBrowseEditor.Text = "Browse ..."
        Me.CmdCodeAsterBrowseEditor.UseVisualStyleBackColor = True
        '
        'TxtCommEditor
        '
        Me.TxtCommEditor.Location = New System.Drawing.Point(125, 105)
        Me.TxtCommEditor.Name = "TxtCommEditor"
        Me.TxtCommEditor.Size = New System.Drawing.Size(351, 21)
        Me.TxtCommEditor.TabIndex = 37
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(3, 134)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(101, 15)
        Me.Label41.TabIndex = 33
        Me.Label41.Text = "Working directory"
        '
        'OptCodeAsterSameFolder
        '
        Me.OptCodeAsterSameFolder.AutoSize = True
        Me.OptCodeAsterSameFolder.Location = New System.Drawing.Point(282, 132)
        Me.OptCodeAsterSameFolder.Name = "OptCodeAsterSameFolder"
        Me.OptCodeAsterSameFolder.Size = New System.Drawing.Size(140, 19)
        Me.OptCodeAsterSameFolder.TabIndex = 35
        Me.OptCodeAsterSameFolder.TabStop = True
        Me.OptCodeAsterSameFolder.Text = "Same as the .liml file"
        Me.OptCodeAsterSameFolder.UseVisualStyleBackColor = True
        '
        'OptCodeAsterAutoFolder
        '
        Me.OptCodeAsterAutoFolder.AutoSize = True
        Me.OptCodeAsterAutoFolder.Location = New System.Drawing.Point(125, 132)
        Me.OptCodeAsterAutoFolder.Name = "OptCodeAsterAutoFolder"
        Me.OptCodeAsterAutoFolder.Size = New System.Drawing.Size(151, 19)
        Me.OptCodeAsterAutoFolder.TabIndex = 34
        Me.OptCodeAsterAutoFolder.TabStop = True
        Me.OptCodeAsterAutoFolder.Text = "Managed automatically"
        Me.OptCodeAsterAutoFolder.UseVisualStyleBackColor = True
        '
        'TxtCodeAsterSolverPath
        '
        Me.TxtCodeAsterSolverPath.Location = New System.Drawing.Point(125, 76)
        Me.TxtCodeAsterSolverPath.Name = "TxtCodeAsterSolverPath"
        Me.TxtCodeAsterSolverPath.Size = New System.Drawing.Size(351, 21)
        Me.TxtCodeAsterSolverPath.TabIndex = 31
        '
        'CmdCodeAsterBrowseSolver
        '
        Me.CmdCodeAsterBrowseSolver.Location = New System.Drawing.Point(482, 75)
        Me.CmdCodeAsterBrowseSolver.Name = "CmdCodeAsterBrowseSolver"
        Me.CmdCodeAsterBrowseSolver.Size = New System.Drawing.Size(75, 23)
        Me.CmdCodeAsterBrowseSolver.TabIndex = 32
        Me.CmdCodeAsterBrowseSolver.Text = "Browse ..."
        Me.CmdCodeAsterBrowseSolver.UseVisualStyleBackColor = True
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(3, 79)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(41, 15)
        Me.Label42.TabIndex = 30
        Me.Label42.Text = "Solver"
        '
        'TabMystran
        '
        Me.TabMystran.BackColor = System.Drawing.SystemColors.Control
        Me.TabMystran.Controls.Add(Me.LblMystranInfo)
        Me.TabMystran.Controls.Add(Me.LinkMystran)
        Me.TabMystran.Controls.Add(Me.Label16)
        Me.TabMystran.Controls.Add(Me.CmdNastranBrowseEditor)
        Me.TabMystran.Controls.Add(Me.TxtBdfEditorPath)
        Me.TabMystran.Controls.Add(Me.Label9)
        Me.TabMystran.Controls.Add(Me.OptNastranSameFolder)
        Me.TabMystran.Controls.Add(Me.OptNastranAutoFolder)
        Me.TabMystran.Controls.Add(Me.TxtNastranSolverPath)
        Me.TabMystran.Controls.Add(Me.CmdNastranBrowseSolver)
        Me.TabMystran.Controls.Add(Me.Label20)
        Me.TabMystran.Location = New System.Drawing.Point(4, 44)
        Me.TabMystran.Name = "TabMystran"
        Me.TabMystran.Size = New System.Drawing.Size(563, 358)
        Me.TabMystran.TabIndex = 9
        Me.TabMystran.Text = "Mystran"
        '
        'LblMystranInfo
        '
        Me.LblMystranInfo.Location = New System.Drawing.Point(3, 6)
        Me.LblMystranInfo.Name = "LblMystranInfo"
        Me.LblMystranInfo.Size = New System.Drawing.Size(376, 38)
        Me.LblMystranInfo.TabIndex = 28
        Me.LblMystranInfo.Text = "Mystran is an open source FEA solver which you can use instead of Bridador's interna" & _
    "l solver."
        '
        'LinkMystran
        '
        Me.LinkMystran.AutoSize = True
        Me.LinkMystran.Location = New System.Drawing.Point(414, 6)
        Me.LinkMystran.Name = "LinkMystran"
        Me.LinkMystran.Size = New System.Drawing.Size(143, 15)
        Me.LinkMystran.TabIndex = 29
        Me.LinkMystran.TabStop = True
        Me.LinkMystran.Text = "https://www.mystran.com"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(3, 108)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(78, 15)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "Bdf file editor"
        '
        'CmdNastranBrowseEditor
        '
        Me.CmdNastranBrowseEditor.Location = New System.Drawing.Point(482, 104)
        Me.CmdNastranBrowseEditor.Name = "CmdNastranBrowseEditor"
        Me.CmdNastranBrowseEditor.Size = New System.Drawing.Size(75, 23)
        Me.CmdNastranBrowseEditor.TabIndex = 27
        Me.CmdNastranBrowseEditor.Text = "Browse ..."
        Me.CmdNastranBrowseEditor.UseVisualStyleBackColor = True
        '
        'TxtBdfEditorPath
        '
        Me.TxtBdfEditorPath.Location = New System.Drawing.Point(125, 105)
        Me.TxtBdfEditorPath.Name = "TxtBdfEditorPath"
        Me.TxtBdfEditorPath.Size = New System.Drawing.Size(351, 21)
        Me.TxtBdfEditorPath.TabIndex = 26
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 134)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 15)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Working directory"
        '
        'OptNastranSameFolder
        '
        Me.OptNastranSameFolder.AutoSize = True
        Me.OptNastranSameFolder.Location = New System.Drawing.Point(282, 132)
        Me.OptNastranSameFolder.Name = "OptNastranSameFolder"
        Me.OptNastranSameFolder.Size = New System.Drawing.Size(140, 19)
        Me.OptNastranSameFolder.TabIndex = 24
        Me.OptNastranSameFolder.TabStop = True
        Me.OptNastranSameFolder.Text = "Same as the .liml file"
        Me.OptNastranSameFolder.UseVisualStyleBackColor = True
        '
        'OptNastranAutoFolder
        '
        Me.OptNastranAutoFolder.AutoSize = True
        Me.OptNastranAutoFolder.Location = New System.Drawing.Point(125, 132)
        Me.OptNastranAutoFolder.Name = "OptNastranAutoFolder"
        Me.OptNastranAutoFolder.Size = New System.Drawing.Size(151, 19)
        Me.OptNastranAutoFolder.TabIndex = 23
        Me.OptNastranAutoFolder.TabStop = True
        Me.OptNastranAutoFolder.Text = "Managed automatically"
        Me.OptNastranAutoFolder.UseVisualStyleBackColor = True
        '
        'TxtNastranSolverPath
        '
        Me.TxtNastranSolverPath.Location = New System.Drawing.Point(125, 76)
        Me.TxtNastranSolverPath.Name = "TxtNastranSolverPath"
        Me.TxtNastranSolverPath.Size = New System.Drawing.Size(351, 21)
        Me.TxtNastranSolverPath.TabIndex = 18
        '
        'CmdNastranBrowseSolver
        '
        Me.CmdNastranBrowseSolver.Location = New System.Drawing.Point(482, 75)
        Me.CmdNastranBrowseSolver.Name = "CmdNastranBrowseSolver"
        Me.CmdNastranBrowseSolver.Size = New System.Drawing.Size(75, 23)
        Me.CmdNastranBrowseSolver.TabIndex = 19
        Me.CmdNastranBrowseSolver.Text = "Browse ..."
        Me.CmdNastranBrowseSolver.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(3, 79)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(41, 15)
        Me.Label20.TabIndex = 14
        Me.Label20.Text = "Solver"
        '
        'TabRadioss
        '
        Me.TabRadioss.BackColor = System.Drawing.SystemColors.Control
        Me.TabRadioss.Controls.Add(Me.Label17)
        Me.TabRadioss.Controls.Add(Me.Label8)
        Me.TabRadioss.Controls.Add(Me.CmdRadBrowseEditor)
        Me.TabRadioss.Controls.Add(Me.TxtRadEditorPath)
        Me.TabRadioss.Controls.Add(Me.Button1)
        Me.TabRadioss.Controls.Add(Me.LblRadiossInfo)
        Me.TabRadioss.Controls.Add(Me.LinkRadioss)
        Me.TabRadioss.Controls.Add(Me.LblRadiossEnvVars)
        Me.TabRadioss.Controls.Add(Me.TxtRadiossEnvVars)
        Me.TabRadioss.Controls.Add(Me.NumRadiossThreads)
        Me.TabRadioss.Controls.Add(Me.Label37)
        Me.TabRadioss.Controls.Add(Me.Label27)
        Me.TabRadioss.Controls.Add(Me.TxtRadiossEnginePath)
        Me.TabRadioss.Controls.Add(Me.Label18)
        Me.TabRadioss.Controls.Add(Me.Label35)
        Me.TabRadioss.Controls.Add(Me.OptRadiossSameFolder)
        Me.TabRadioss.Controls.Add(Me.TxtRadiossStarterPath)
        Me.TabRadioss.Controls.Add(Me.OptRadiossAutoFolder)
        Me.TabRadioss.Location = New System.Drawing.Point(4, 44)
        Me.TabRadioss.Name = "TabRadioss"
        Me.TabRadioss.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRadioss.Size = New System.Drawing.Size(563, 358)
        Me.TabRadioss.TabIndex = 7
        Me.TabRadioss.Text = "OpenRadioss"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(351, 50)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(171, 15)
        Me.Label17.TabIndex = 27
        Me.Label17.Text = "Use stable release 20260120"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(3, 228)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 15)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Rad file editor"
        '
        'CmdRadBrowseEditor
        '
        Me.CmdRadBrowseEditor.Location = New System.Drawing.Point(482, 224)
        Me.CmdRadBrowseEditor.Name = "CmdRadBrowseEditor"
        Me.CmdRadBrowseEditor.Size = New System.Drawing.Size(75, 23)
        Me.CmdRadBrowseEditor.TabIndex = 25
        Me.CmdRadBrowseEditor.Text = "Browse ..."
        Me.CmdRadBrowseEditor.UseVisualStyleBackColor = True
        '
        'TxtRadEditorPath
        '
        Me.TxtRadEditorPath.Location = New System.Drawing.Point(125, 225)
        Me.TxtRadEditorPath.Name = "TxtRadEditorPath"
        Me.TxtRadEditorPath.Size = New System.Drawing.Size(351, 21)
        Me.TxtRadEditorPath.TabIndex = 24
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button1.Location = New System.Drawing.Point(125, 45)
        Me.Button1.Name = "Button1"
        Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button1.Size = New System.Drawing.Size(220, 25)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Find OpenRadioss root directory ..."
        Me.Button1.UseVisualStyleBackColor = False
        '
        'LblRadiossInfo
        '
        Me.LblRadiossInfo.Location = New System.Drawing.Point(3, 6)
        Me.LblRadiossInfo.Name = "LblRadiossInfo"
        Me.LblRadiossInfo.Size = New System.Drawing.Size(376, 38)
        Me.LblRadiossInfo.TabIndex = 5
        Me.LblRadiossInfo.Text = "OpenRadioss is an open source FEA solver which you can use instead of Bridador's int" & _
    "ernal solver."
        '
        'LinkRadioss
        '
        Me.LinkRadioss.AutoSize = True
        Me.LinkRadioss.Location = New System.Drawing.Point(424, 6)
        Me.LinkRadioss.Name = "LinkRadioss"
        Me.LinkRadioss.Size = New System.Drawing.Size(133, 15)
        Me.LinkRadioss.TabIndex = 6
        Me.LinkRadioss.TabStop = True
        Me.LinkRadioss.Text = "https://opencourant.org"
        '
        'LblRadiossEnvVars
        '
        Me.LblRadiossEnvVars.Location = New System.Drawing.Point(3, 135)
        Me.LblRadiossEnvVars.Name = "LblRadiossEnvVars"
        Me.LblRadiossEnvVars.Size = New System.Drawing.Size(116, 49)
        Me.LblRadiossEnvVars.TabIndex = 20
        Me.LblRadiossEnvVars.Text = "Environment variables"
        '
        'TxtRadiossEnvVars
        '
        Me.TxtRadiossEnvVars.Location = New System.Drawing.Point(125, 132)
        Me.TxtRadiossEnvVars.Multiline = True
        Me.TxtRadiossEnvVars.Name = "TxtRadiossEnvVars"
        Me.TxtRadiossEnvVars.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtRadiossEnvVars.Size = New System.Drawing.Size(432, 87)
        Me.TxtRadiossEnvVars.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.TxtRadiossEnvVars, "Format: Variable=Value. One variable per line.")
        Me.TxtRadiossEnvVars.WordWrap = False
        '
        'NumRadiossThreads
        '
        Me.NumRadiossThreads.Location = New System.Drawing.Point(125, 277)
        Me.NumRadiossThreads.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumRadiossThreads.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumRadiossThreads.Name = "NumRadiossThreads"
        Me.NumRadiossThreads.Size = New System.Drawing.Size(43, 21)
        Me.NumRadiossThreads.TabIndex = 22
        Me.NumRadiossThreads.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(3, 279)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(110, 15)
        Me.Label37.TabIndex = 16
        Me.Label37.Text = "Number of threads"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(3, 108)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(46, 15)
        Me.Label27.TabIndex = 11
        Me.Label27.Text = "Engine"
        '
        'TxtRadiossEnginePath
        '
        Me.TxtRadiossEnginePath.Location = New System.Drawing.Point(125, 105)
        Me.TxtRadiossEnginePath.Name = "TxtRadiossEnginePath"
        Me.TxtRadiossEnginePath.Size = New System.Drawing.Size(432, 21)
        Me.TxtRadiossEnginePath.TabIndex = 12
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 254)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(101, 15)
        Me.Label18.TabIndex = 10
        Me.Label18.Text = "Working directory"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(3, 79)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(43, 15)
        Me.Label35.TabIndex = 1
        Me.Label35.Text = "Starter"
        '
        'OptRadiossSameFolder
        '
        Me.OptRadiossSameFolder.AutoSize = True
        Me.OptRadiossSameFolder.Location = New System.Drawing.Point(282, 252)
        Me.OptRadiossSameFolder.Name = "OptRadiossSameFolder"
        Me.OptRadiossSameFolder.Size = New System.Drawing.Size(140, 19)
        Me.OptRadiossSameFolder.TabIndex = 21
        Me.OptRadiossSameFolder.TabStop = True
        Me.OptRadiossSameFolder.Text = "Same as the .liml file"
        Me.OptRadiossSameFolder.UseVisualStyleBackColor = True
        '
        'TxtRadiossStarterPath
        '
        Me.TxtRadiossStarterPath.Location = New System.Drawing.Point(125, 76)
        Me.TxtRadiossStarterPath.Name = "TxtRadiossStarterPath"
        Me.TxtRadiossStarterPath.Size = New System.Drawing.Size(432, 21)
        Me.TxtRadiossStarterPath.TabIndex = 10
        '
        'OptRadiossAutoFolder
        '
        Me.OptRadiossAutoFolder.AutoSize = True
        Me.OptRadiossAutoFolder.Location = New System.Drawing.Point(125, 252)
        Me.OptRadiossAutoFolder.Name = "OptRadiossAutoFolder"
        Me.OptRadiossAutoFolder.Size = New System.Drawing.Size(151, 19)
        Me.OptRadiossAutoFolder.TabIndex = 20
        Me.OptRadiossAutoFolder.TabStop = True
        Me.OptRadiossAutoFolder.Text = "Managed automatically"
        Me.OptRadiossAutoFolder.UseVisualStyleBackColor = True
        '
        'tabGmsh
        '
        Me.tabGmsh.BackColor = System.Drawing.SystemColors.Control
        Me.tabGmsh.Controls.Add(Me.Label24)
        Me.tabGmsh.Controls.Add(Me.LblGmshInfo)
        Me.tabGmsh.Controls.Add(Me.cmdGmshBrowseProgram)
        Me.tabGmsh.Controls.Add(Me.txtGmshPath)
        Me.tabGmsh.Controls.Add(Me.LinkGmsh)
        Me.tabGmsh.Location = New System.Drawing.Point(4, 44)
        Me.tabGmsh.Name = "tabGmsh"
        Me.tabGmsh.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGmsh.Size = New System.Drawing.Size(563, 358)
        Me.tabGmsh.TabIndex = 4
        Me.tabGmsh.Text = "Gmsh"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(6, 79)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(61, 15)
        Me.Label24.TabIndex = 1
        Me.Label24.Text = "gmsh.exe"
        '
        'LblGmshInfo
        '
        Me.LblGmshInfo.Location = New System.Drawing.Point(3, 6)
        Me.LblGmshInfo.Name = "LblGmshInfo"
        Me.LblGmshInfo.Size = New System.Drawing.Size(376, 38)
        Me.LblGmshInfo.TabIndex = 5
        Me.LblGmshInfo.Text = "Gmsh is an open source mesher which you can use instead of the one included with M" & _
    "ecway."
        '
        'cmdGmshBrowseProgram
        '
        Me.cmdGmshBrowseProgram.Location = New System.Drawing.Point(482, 75)
        Me.cmdGmshBrowseProgram.Name = "cmdGmshBrowseProgram"
        Me.cmdGmshBrowseProgram.Size = New System.Drawing.Size(75, 23)
        Me.cmdGmshBrowseProgram.TabIndex = 3
        Me.cmdGmshBrowseProgram.Text = "Browse ..."
        Me.cmdGmshBrowseProgram.UseVisualStyleBackColor = True
        '
        'txtGmshPath
        '
        Me.txtGmshPath.Location = New System.Drawing.Point(125, 76)
        Me.txtGmshPath.Name = "txtGmshPath"
        Me.txtGmshPath.Size = New System.Drawing.Size(351, 21)
        Me.txtGmshPath.TabIndex = 2
        '
        'LinkGmsh
        '
        Me.LinkGmsh.AutoSize = True
        Me.LinkGmsh.Location = New System.Drawing.Point(459, 6)
        Me.LinkGmsh.Name = "LinkGmsh"
        Me.LinkGmsh.Size = New System.Drawing.Size(98, 15)
        Me.LinkGmsh.TabIndex = 6
        Me.LinkGmsh.TabStop = True
        Me.LinkGmsh.Text = "https://gmsh.info"
        '
        'TabRenvonix
        '
        Me.TabRenvonix.BackColor = System.Drawing.SystemColors.Control
        Me.TabRenvonix.Controls.Add(Me.CmdClearDllPath)
        Me.TabRenvonix.Controls.Add(Me.CmdLinkRenvonix)
        Me.TabRenvonix.Controls.Add(Me.LblRenvonixInfo)
        Me.TabRenvonix.Controls.Add(Me.LinkRenvonix)
        Me.TabRenvonix.Location = New System.Drawing.Point(4, 44)
        Me.TabRenvonix.Name = "TabRenvonix"
        Me.TabRenvonix.Size = New System.Drawing.Size(563, 358)
        Me.TabRenvonix.TabIndex = 8
        Me.TabRenvonix.Text = "Renvonix"
        '
        'CmdClearDllPath
        '
        Me.CmdClearDllPath.Location = New System.Drawing.Point(125, 76)
        Me.CmdClearDllPath.Name = "CmdClearDllPath"
        Me.CmdClearDllPath.Size = New System.Drawing.Size(220, 29)
        Me.CmdClearDllPath.TabIndex = 13
        Me.CmdClearDllPath.Text = "Clear path (debug)"
        Me.CmdClearDllPath.UseVisualStyleBackColor = True
        Me.CmdClearDllPath.Visible = False
        '
        'CmdLinkRenvonix
        '
        Me.CmdLinkRenvonix.BackColor = System.Drawing.SystemColors.Control
        Me.CmdLinkRenvonix.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdLinkRenvonix.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdLinkRenvonix.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdLinkRenvonix.Location = New System.Drawing.Point(125, 45)
        Me.CmdLinkRenvonix.Name = "CmdLinkRenvonix"
        Me.CmdLinkRenvonix.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdLinkRenvonix.Size = New System.Drawing.Size(220, 25)
        Me.CmdLinkRenvonix.TabIndex = 12
        Me.CmdLinkRenvonix.Text = "Link to Renvonix Design or Atom3D ..."
        Me.CmdLinkRenvonix.UseVisualStyleBackColor = False
        '
        'LblRenvonixInfo
        '
        Me.LblRenvonixInfo.Location = New System.Drawing.Point(3, 6)
        Me.LblRenvonixInfo.Name = "LblRenvonixInfo"
        Me.LblRenvonixInfo.Size = New System.Drawing.Size(376, 38)
        Me.LblRenvonixInfo.TabIndex = 7
        Me.LblRenvonixInfo.Text = "Renvonix Design and Renvonix Atom3D are CAD applications which Bridador can use to open " & _
    "their files."
        '
        'LinkRenvonix
        '
        Me.LinkRenvonix.AutoSize = True
        Me.LinkRenvonix.Location = New System.Drawing.Point(430, 6)
        Me.LinkRenvonix.Name = "LinkRenvonix"
        Me.LinkRenvonix.Size = New System.Drawing.Size(130, 15)
        Me.LinkRenvonix.TabIndex = 8
        Me.LinkRenvonix.TabStop = True
        Me.LinkRenvonix.Text = "https://www.renvonix.com"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(595, 461)
        Me.Controls.Add(Me.tabOptionGroups)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Options"
        CType(Me.trkResolution, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOptionGroups.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        CType(Me.NumMaxTimelineGraphs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrkNavigationDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpViewOrientation.ResumeLayout(False)
        Me.grpViewOrientation.PerformLayout()
        CType(Me.picZtop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picYtop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numModelEdgesThickness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabViewControl.ResumeLayout(False)
        Me.TabViewControl.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.tabContourPlot.ResumeLayout(False)
        Me.tabContourPlot.PerformLayout()
        CType(Me.TrkMinBeamResolution, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDiscrete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picContinuous, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabDefaultModel.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tabCalculix.ResumeLayout(False)
        Me.tabCalculix.PerformLayout()
        Me.TabCodeAster.ResumeLayout(False)
        Me.TabCodeAster.PerformLayout()
        Me.TabMystran.ResumeLayout(False)
        Me.TabMystran.PerformLayout()
        Me.TabRadioss.ResumeLayout(False)
        Me.TabRadioss.PerformLayout()
        CType(Me.NumRadiossThreads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabGmsh.ResumeLayout(False)
        Me.tabGmsh.PerformLayout()
        Me.TabRenvonix.ResumeLayout(False)
        Me.TabRenvonix.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
