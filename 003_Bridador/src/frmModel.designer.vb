Partial Friend Class frmModel
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModel))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
		Me.New_Renamed = New System.Windows.Forms.ToolStripMenuItem
		Me.Open = New System.Windows.Forms.ToolStripMenuItem
		Me.Laden = New System.Windows.Forms.ToolStripMenuItem
		Me.Speichern = New System.Windows.Forms.ToolStripMenuItem
		Me.Saveas = New System.Windows.Forms.ToolStripMenuItem
		Me.Strich14 = New System.Windows.Forms.ToolStripSeparator
		Me.PrinSetup = New System.Windows.Forms.ToolStripMenuItem
		Me.PrintView = New System.Windows.Forms.ToolStripMenuItem
		Me.Strich13 = New System.Windows.Forms.ToolStripSeparator
		Me.Exit_Renamed = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSeparator = New System.Windows.Forms.ToolStripSeparator
		Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.Undo = New System.Windows.Forms.ToolStripMenuItem
		Me.Redo = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
		Me.ClipCopy = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem
		Me.DeleteElementsAndRetainNodesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuSelectNodesByNumber = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSelectElementsByNumber = New System.Windows.Forms.ToolStripMenuItem
		Me.InvertSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuSelectRectangle = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSelectCircle = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSelectNodes = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSelectFaces = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSelectElements = New System.Windows.Forms.ToolStripMenuItem
		Me.View = New System.Windows.Forms.ToolStripMenuItem
		Me.XYOrientationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.IsometricToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.Fit = New System.Windows.Forms.ToolStripMenuItem
		Me.ZoomWind = New System.Windows.Forms.ToolStripMenuItem
		Me.PanMouse = New System.Windows.Forms.ToolStripMenuItem
		Me.RotateMouse = New System.Windows.Forms.ToolStripMenuItem
		Me.OpenCracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuGeometry = New System.Windows.Forms.ToolStripMenuItem
		Me.NewPointToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.NewLineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.NewAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuMeshTools = New System.Windows.Forms.ToolStripMenuItem
		Me.CreateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.AddSingleNode = New System.Windows.Forms.ToolStripMenuItem
		Me.AddSingle = New System.Windows.Forms.ToolStripMenuItem
		Me.EquationBasedCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.QuickQuadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.QuickHexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
		Me.CircularPlateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.OctagonalPlateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SquarePlateWithCircularHoleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SemiellipsoidalShellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.TorisphericalShellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SphericalShellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.Strich28 = New System.Windows.Forms.ToolStripSeparator
		Me.Tools = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuTapeMeasure = New System.Windows.Forms.ToolStripMenuItem
		Me.SurfaceAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.VolumeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuMean = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuVolumeIntegral = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuStressLinearization = New System.Windows.Forms.ToolStripMenuItem
		Me.SolveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ColorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ShowOriginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuMouseoverHighlight = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLabs = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuToggleSortingInOutlineTree = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuChangeUnits = New System.Windows.Forms.ToolStripMenuItem
		Me.DefaultUnitSystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.MillimeterGramSecondToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.IncPoundforceSecondRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.InchPoundmassSecondToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.FootPoundforceSecondToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFindNonmanifoldShells = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuOutputLaminateLayerStresses = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuOutputShellShearStress = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuOutputStrain = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuAcousticModalResponse = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuShowGeometryNamedSelections = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLineGeometry = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuModeWeightingFactors = New System.Windows.Forms.ToolStripMenuItem
		Me.Help = New System.Windows.Forms.ToolStripMenuItem
		Me.OnlineManual = New System.Windows.Forms.ToolStripMenuItem
		Me.BeginnersGuideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuHomepage = New System.Windows.Forms.ToolStripMenuItem
		Me.ProductActivationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.Aboutbx = New System.Windows.Forms.ToolStripMenuItem
		Me.toolbarModeler = New System.Windows.Forms.ToolStrip
		Me.BtnNode = New System.Windows.Forms.ToolStripButton
		Me.BtnAddElement = New System.Windows.Forms.ToolStripButton
		Me.btnQuickQuad = New System.Windows.Forms.ToolStripButton
		Me.btnQuickHex = New System.Windows.Forms.ToolStripButton
		Me.BtnDelete = New System.Windows.Forms.ToolStripButton
		Me.BtnNodeProperties = New System.Windows.Forms.ToolStripButton
		Me.BtnEditElements = New System.Windows.Forms.ToolStripButton
		Me._Toolbar3_Button15 = New System.Windows.Forms.ToolStripSeparator
		Me.BtnCopyMove = New System.Windows.Forms.ToolStripButton
		Me.BtnCopyRotate = New System.Windows.Forms.ToolStripButton
		Me.BtnExtrude = New System.Windows.Forms.ToolStripButton
		Me.BtnRevolve = New System.Windows.Forms.ToolStripButton
		Me.btnSweep = New System.Windows.Forms.ToolStripButton
		Me.BtnMerge = New System.Windows.Forms.ToolStripButton
		Me.BtnBetween = New System.Windows.Forms.ToolStripButton
		Me.BtnChange = New System.Windows.Forms.ToolStripButton
		Me.BtnRefine = New System.Windows.Forms.ToolStripButton
		Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
		Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog
		Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
		Me.Status = New System.Windows.Forms.ToolStripStatusLabel
		Me.lblMouseCoordinates = New System.Windows.Forms.ToolStripStatusLabel
		Me.BtnNew = New System.Windows.Forms.ToolStripButton
		Me.BtnOpen = New System.Windows.Forms.ToolStripButton
		Me.BtnSave = New System.Windows.Forms.ToolStripButton
		Me.BtnUndo = New System.Windows.Forms.ToolStripButton
		Me.BtnRedo = New System.Windows.Forms.ToolStripButton
		Me.BtnSaveAndSolve = New System.Windows.Forms.ToolStripButton
		Me._Toolbar1_Button7 = New System.Windows.Forms.ToolStripSeparator
		Me.BtnView3D = New System.Windows.Forms.ToolStripButton
		Me.BtnXY_View = New System.Windows.Forms.ToolStripButton
		Me.BtnFit = New System.Windows.Forms.ToolStripButton
		Me.BtnZoom = New System.Windows.Forms.ToolStripButton
		Me.BtnRotate = New System.Windows.Forms.ToolStripButton
		Me._Toolbar1_Button15 = New System.Windows.Forms.ToolStripSeparator
		Me.BtnShowElementNumbers = New System.Windows.Forms.ToolStripButton
		Me.BtnHiddenLine = New System.Windows.Forms.ToolStripButton
		Me.BtnWireFrame = New System.Windows.Forms.ToolStripButton
		Me.Toolbar1 = New System.Windows.Forms.ToolStrip
		Me.btnTapeMeasure = New System.Windows.Forms.ToolStripButton
		Me.btnShowLoads = New System.Windows.Forms.ToolStripButton
		Me.btnElementAxes = New System.Windows.Forms.ToolStripButton
		Me.btnThickShells = New System.Windows.Forms.ToolStripButton
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
		Me.tvManager = New System.Windows.Forms.TreeView
		Me.spltGraphicAndTime = New System.Windows.Forms.SplitContainer
		Me.pnlRender = New System.Windows.Forms.Panel
		Me.txtDefaultUnits = New System.Windows.Forms.TextBox
		Me.cmdExitOpenCracks = New System.Windows.Forms.Button
		Me.toolQuickAccess = New System.Windows.Forms.ToolStrip
		Me.btnSelectNodes = New System.Windows.Forms.ToolStripButton
		Me.btnSelectFaces = New System.Windows.Forms.ToolStripButton
		Me.btnSelectElements = New System.Windows.Forms.ToolStripButton
		Me.txtMovingInfo = New System.Windows.Forms.TextBox
		Me.cmdPlayPause = New System.Windows.Forms.Button
		Me.mnuTimeBarPlayButton = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.mnuAnimationDuration = New System.Windows.Forms.ToolStripMenuItem
		Me.SaveVideoToFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.cmdPlayMenu = New System.Windows.Forms.Button
		Me.cmdTimeCursor = New System.Windows.Forms.Button
		Me.graphTime = New ZedGraph.ZedGraphControl
		Me.toolbarPost = New System.Windows.Forms.ToolStrip
		Me.UndeflectedButton = New System.Windows.Forms.ToolStripButton
		Me.DeflectedButton = New System.Windows.Forms.ToolStripButton
		Me.btnDefUnDef = New System.Windows.Forms.ToolStripButton
		Me.btnVectorArrows = New System.Windows.Forms.ToolStripButton
		Me.btnAnimate = New System.Windows.Forms.ToolStripSplitButton
		Me.CycleTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSaveVideoToFile = New System.Windows.Forms.ToolStripMenuItem
		Me.btnStopAnimation = New System.Windows.Forms.ToolStripButton
		Me.btnTable = New System.Windows.Forms.ToolStripButton
		Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel
		Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel
		Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel
		Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel
		Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel
		Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
		Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
		Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
		Me.tmrAnimation = New System.Windows.Forms.Timer(Me.components)
		Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
		Me.mnuRayleighDampingInMaterialProperties = New System.Windows.Forms.ToolStripMenuItem
		Me.MainMenu1.SuspendLayout()
		Me.toolbarModeler.SuspendLayout()
		Me.StatusStrip1.SuspendLayout()
		Me.Toolbar1.SuspendLayout()
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		Me.spltGraphicAndTime.Panel1.SuspendLayout()
		Me.spltGraphicAndTime.Panel2.SuspendLayout()
		Me.spltGraphicAndTime.SuspendLayout()
		Me.pnlRender.SuspendLayout()
		Me.toolQuickAccess.SuspendLayout()
		Me.mnuTimeBarPlayButton.SuspendLayout()
		Me.toolbarPost.SuspendLayout()
		Me.FlowLayoutPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'MainMenu1
		'
		Me.MainMenu1.BackColor = System.Drawing.SystemColors.Control
		Me.MainMenu1.Dock = System.Windows.Forms.DockStyle.None
		Me.FlowLayoutPanel1.SetFlowBreak(Me.MainMenu1, True)
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.EditToolStripMenuItem, Me.View, Me.mnuGeometry, Me.mnuMeshTools, Me.Tools, Me.Help})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(460, 24)
		Me.MainMenu1.TabIndex = 10
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.New_Renamed, Me.Open, Me.Laden, Me.Speichern, Me.Saveas, Me.Strich14, Me.PrinSetup, Me.PrintView, Me.Strich13, Me.Exit_Renamed, Me.mnuSeparator})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(37, 20)
		Me.mnuFile.Text = "&File"
		'
		'New_Renamed
		'
		Me.New_Renamed.Name = "New_Renamed"
		Me.New_Renamed.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
		Me.New_Renamed.Size = New System.Drawing.Size(170, 22)
		Me.New_Renamed.Text = "&New"
		'
		'Open
		'
		Me.Open.Name = "Open"
		Me.Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
		Me.Open.Size = New System.Drawing.Size(170, 22)
		Me.Open.Text = "&Open..."
		'
		'Laden
		'
		Me.Laden.Name = "Laden"
		Me.Laden.Size = New System.Drawing.Size(170, 22)
		Me.Laden.Text = "Load into model..."
		'
		'Speichern
		'
		Me.Speichern.Name = "Speichern"
		Me.Speichern.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
		Me.Speichern.Size = New System.Drawing.Size(170, 22)
		Me.Speichern.Text = "&Save"
		'
		'Saveas
		'
		Me.Saveas.Name = "Saveas"
		Me.Saveas.Size = New System.Drawing.Size(170, 22)
		Me.Saveas.Text = "Save &as..."
		'
		'Strich14
		'
		Me.Strich14.Name = "Strich14"
		Me.Strich14.Size = New System.Drawing.Size(167, 6)
		'
		'PrinSetup
		'
		Me.PrinSetup.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PrinSetup.Name = "PrinSetup"
		Me.PrinSetup.Size = New System.Drawing.Size(170, 22)
		Me.PrinSetup.Text = "Page &setup..."
		'
		'PrintView
		'
		Me.PrintView.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PrintView.Name = "PrintView"
		Me.PrintView.Size = New System.Drawing.Size(170, 22)
		Me.PrintView.Text = "P&rint ..."
		'
		'Strich13
		'
		Me.Strich13.Name = "Strich13"
		Me.Strich13.Size = New System.Drawing.Size(167, 6)
		'
		'Exit_Renamed
		'
		Me.Exit_Renamed.Name = "Exit_Renamed"
		Me.Exit_Renamed.Size = New System.Drawing.Size(170, 22)
		Me.Exit_Renamed.Text = "E&xit"
		'
		'mnuSeparator
		'
		Me.mnuSeparator.Name = "mnuSeparator"
		Me.mnuSeparator.Size = New System.Drawing.Size(167, 6)
		'
		'EditToolStripMenuItem
		'
		Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Undo, Me.Redo, Me.ToolStripSeparator1, Me.ClipCopy, Me.mnuDelete, Me.DeleteElementsAndRetainNodesToolStripMenuItem, Me.ToolStripSeparator5, Me.mnuSelectNodesByNumber, Me.mnuSelectElementsByNumber, Me.InvertSelectionToolStripMenuItem, Me.SelectAllToolStripMenuItem, Me.ToolStripSeparator7, Me.mnuSelectRectangle, Me.mnuSelectCircle, Me.mnuSelectNodes, Me.mnuSelectFaces, Me.mnuSelectElements})
		Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
		Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
		Me.EditToolStripMenuItem.Text = "&Edit"
		'
		'Undo
		'
		Me.Undo.Image = My.Resources.Resources.undo
		Me.Undo.ImageTransparentColor = System.Drawing.Color.Silver
		Me.Undo.Name = "Undo"
		Me.Undo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
		Me.Undo.Size = New System.Drawing.Size(300, 22)
		Me.Undo.Text = "&Undo"
		'
		'Redo
		'
		Me.Redo.Image = My.Resources.Resources.redo
		Me.Redo.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.Redo.Name = "Redo"
		Me.Redo.Size = New System.Drawing.Size(300, 22)
		Me.Redo.Text = "Redo"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(297, 6)
		'
		'ClipCopy
		'
		Me.ClipCopy.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ClipCopy.Name = "ClipCopy"
		Me.ClipCopy.Size = New System.Drawing.Size(300, 22)
		Me.ClipCopy.Text = "&Copy image"
		'
		'mnuDelete
		'
		Me.mnuDelete.Image = My.Resources.Resources.DeleteIcon
		Me.mnuDelete.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.mnuDelete.Name = "mnuDelete"
		Me.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
		Me.mnuDelete.Size = New System.Drawing.Size(300, 22)
		Me.mnuDelete.Text = "&Delete"
		'
		'DeleteElementsAndRetainNodesToolStripMenuItem
		'
		Me.DeleteElementsAndRetainNodesToolStripMenuItem.Name = "DeleteElementsAndRetainNodesToolStripMenuItem"
		Me.DeleteElementsAndRetainNodesToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Delete), System.Windows.Forms.Keys)
		Me.DeleteElementsAndRetainNodesToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
		Me.DeleteElementsAndRetainNodesToolStripMenuItem.Text = "Delete elements and retain nodes"
		'
		'ToolStripSeparator5
		'
		Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
		Me.ToolStripSeparator5.Size = New System.Drawing.Size(297, 6)
		'
		'mnuSelectNodesByNumber
		'
		Me.mnuSelectNodesByNumber.Name = "mnuSelectNodesByNumber"
		Me.mnuSelectNodesByNumber.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectNodesByNumber.Text = "Select nodes by number..."
		'
		'mnuSelectElementsByNumber
		'
		Me.mnuSelectElementsByNumber.Name = "mnuSelectElementsByNumber"
		Me.mnuSelectElementsByNumber.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectElementsByNumber.Text = "Select elements by number..."
		'
		'InvertSelectionToolStripMenuItem
		'
		Me.InvertSelectionToolStripMenuItem.Name = "InvertSelectionToolStripMenuItem"
		Me.InvertSelectionToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
		Me.InvertSelectionToolStripMenuItem.Text = "Invert selection"
		'
		'SelectAllToolStripMenuItem
		'
		Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
		Me.SelectAllToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
		Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
		Me.SelectAllToolStripMenuItem.Text = "Select all"
		'
		'ToolStripSeparator7
		'
		Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
		Me.ToolStripSeparator7.Size = New System.Drawing.Size(297, 6)
		'
		'mnuSelectRectangle
		'
		Me.mnuSelectRectangle.Checked = True
		Me.mnuSelectRectangle.CheckState = System.Windows.Forms.CheckState.Checked
		Me.mnuSelectRectangle.Name = "mnuSelectRectangle"
		Me.mnuSelectRectangle.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectRectangle.Text = "Rectangle selection"
		'
		'mnuSelectCircle
		'
		Me.mnuSelectCircle.Name = "mnuSelectCircle"
		Me.mnuSelectCircle.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectCircle.Text = "Circle selection"
		'
		'mnuSelectNodes
		'
		Me.mnuSelectNodes.Image = My.Resources.Resources.selectNodes
		Me.mnuSelectNodes.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.mnuSelectNodes.Name = "mnuSelectNodes"
		Me.mnuSelectNodes.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectNodes.Text = "Select nodes"
		'
		'mnuSelectFaces
		'
		Me.mnuSelectFaces.Image = My.Resources.Resources.selectFaces
		Me.mnuSelectFaces.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.mnuSelectFaces.Name = "mnuSelectFaces"
		Me.mnuSelectFaces.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectFaces.Text = "Select faces"
		'
		'mnuSelectElements
		'
		Me.mnuSelectElements.Image = My.Resources.Resources.selectElements
		Me.mnuSelectElements.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.mnuSelectElements.Name = "mnuSelectElements"
		Me.mnuSelectElements.Size = New System.Drawing.Size(300, 22)
		Me.mnuSelectElements.Text = "Select elements"
		'
		'View
		'
		Me.View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XYOrientationToolStripMenuItem, Me.IsometricToolStripMenuItem, Me.Fit, Me.ZoomWind, Me.PanMouse, Me.RotateMouse, Me.OpenCracksToolStripMenuItem})
		Me.View.Name = "View"
		Me.View.Size = New System.Drawing.Size(44, 20)
		Me.View.Text = "&View"
		'
		'XYOrientationToolStripMenuItem
		'
		Me.XYOrientationToolStripMenuItem.Image = My.Resources.Resources.front_view
		Me.XYOrientationToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.XYOrientationToolStripMenuItem.Name = "XYOrientationToolStripMenuItem"
		Me.XYOrientationToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.XYOrientationToolStripMenuItem.Text = "X-Y orientation"
		'
		'IsometricToolStripMenuItem
		'
		Me.IsometricToolStripMenuItem.Image = My.Resources.Resources.test
		Me.IsometricToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.IsometricToolStripMenuItem.Name = "IsometricToolStripMenuItem"
		Me.IsometricToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.IsometricToolStripMenuItem.Text = "Isometric orientation"
		'
		'Fit
		'
		Me.Fit.Image = My.Resources.Resources.fit_all
		Me.Fit.ImageTransparentColor = System.Drawing.Color.Silver
		Me.Fit.Name = "Fit"
		Me.Fit.Size = New System.Drawing.Size(184, 22)
		Me.Fit.Text = "&Fit to window"
		'
		'ZoomWind
		'
		Me.ZoomWind.Image = My.Resources.Resources.zoom
		Me.ZoomWind.Name = "ZoomWind"
		Me.ZoomWind.Size = New System.Drawing.Size(184, 22)
		Me.ZoomWind.Text = "Mouse zoom"
		'
		'PanMouse
		'
		Me.PanMouse.Name = "PanMouse"
		Me.PanMouse.Size = New System.Drawing.Size(184, 22)
		Me.PanMouse.Text = "Mouse pan"
		'
		'RotateMouse
		'
		Me.RotateMouse.Image = My.Resources.Resources.rotate
		Me.RotateMouse.ImageTransparentColor = System.Drawing.Color.Silver
		Me.RotateMouse.Name = "RotateMouse"
		Me.RotateMouse.Size = New System.Drawing.Size(184, 22)
		Me.RotateMouse.Text = "Mouse rotate"
		'
		'OpenCracksToolStripMenuItem
		'
		Me.OpenCracksToolStripMenuItem.Name = "OpenCracksToolStripMenuItem"
		Me.OpenCracksToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.OpenCracksToolStripMenuItem.Text = "Open cracks"
		'
		'mnuGeometry
		'
		Me.mnuGeometry.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewPointToolStripMenuItem, Me.NewLineToolStripMenuItem, Me.NewAreaToolStripMenuItem})
		Me.mnuGeometry.Name = "mnuGeometry"
		Me.mnuGeometry.Size = New System.Drawing.Size(71, 20)
		Me.mnuGeometry.Text = "&Geometry"
		'
		'NewPointToolStripMenuItem
		'
		Me.NewPointToolStripMenuItem.Name = "NewPointToolStripMenuItem"
		Me.NewPointToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
		Me.NewPointToolStripMenuItem.Text = "New point"
		'
		'NewLineToolStripMenuItem
		'
		Me.NewLineToolStripMenuItem.Name = "NewLineToolStripMenuItem"
		Me.NewLineToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
		Me.NewLineToolStripMenuItem.Text = "New line"
		'
		'NewAreaToolStripMenuItem
		'
		Me.NewAreaToolStripMenuItem.Name = "NewAreaToolStripMenuItem"
		Me.NewAreaToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
		Me.NewAreaToolStripMenuItem.Text = "New area"
		'
		'mnuMeshTools
		'
		Me.mnuMeshTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateToolStripMenuItem, Me.Strich28})
		Me.mnuMeshTools.Name = "mnuMeshTools"
		Me.mnuMeshTools.Size = New System.Drawing.Size(77, 20)
		Me.mnuMeshTools.Text = "&Mesh tools"
		'
		'CreateToolStripMenuItem
		'
		Me.CreateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSingleNode, Me.AddSingle, Me.EquationBasedCurveToolStripMenuItem, Me.QuickQuadToolStripMenuItem, Me.QuickHexToolStripMenuItem, Me.ToolStripSeparator2, Me.CircularPlateToolStripMenuItem, Me.OctagonalPlateToolStripMenuItem, Me.SquarePlateWithCircularHoleToolStripMenuItem, Me.SquarePlateWithOctagonalHoleToolStripMenuItem, Me.SemiellipsoidalShellToolStripMenuItem, Me.TorisphericalShellToolStripMenuItem, Me.SphericalShellToolStripMenuItem})
		Me.CreateToolStripMenuItem.Name = "CreateToolStripMenuItem"
		Me.CreateToolStripMenuItem.Size = New System.Drawing.Size(108, 22)
		Me.CreateToolStripMenuItem.Text = "Create"
		'
		'AddSingleNode
		'
		Me.AddSingleNode.Image = My.Resources.Resources.NewNode
		Me.AddSingleNode.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.AddSingleNode.Name = "AddSingleNode"
		Me.AddSingleNode.Size = New System.Drawing.Size(247, 22)
		Me.AddSingleNode.Text = "Node..."
		'
		'AddSingle
		'
		Me.AddSingle.Image = My.Resources.Resources.RECTANGL
		Me.AddSingle.ImageTransparentColor = System.Drawing.Color.Silver
		Me.AddSingle.Name = "AddSingle"
		Me.AddSingle.Size = New System.Drawing.Size(247, 22)
		Me.AddSingle.Text = "Element..."
		'
		'EquationBasedCurveToolStripMenuItem
		'
		Me.EquationBasedCurveToolStripMenuItem.Image = My.Resources.Resources.CurveGen
		Me.EquationBasedCurveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.EquationBasedCurveToolStripMenuItem.Name = "EquationBasedCurveToolStripMenuItem"
		Me.EquationBasedCurveToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.EquationBasedCurveToolStripMenuItem.Text = "Curve generator..."
		'
		'QuickQuadToolStripMenuItem
		'
		Me.QuickQuadToolStripMenuItem.Image = My.Resources.Resources.quickquad
		Me.QuickQuadToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
		Me.QuickQuadToolStripMenuItem.Name = "QuickQuadToolStripMenuItem"
		Me.QuickQuadToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.QuickQuadToolStripMenuItem.Text = "Quick square"
		'
		'QuickHexToolStripMenuItem
		'
		Me.QuickHexToolStripMenuItem.Image = My.Resources.Resources.quickhex
		Me.QuickHexToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
		Me.QuickHexToolStripMenuItem.Name = "QuickHexToolStripMenuItem"
		Me.QuickHexToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.QuickHexToolStripMenuItem.Text = "Quick cube"
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(244, 6)
		'
		'CircularPlateToolStripMenuItem
		'
		Me.CircularPlateToolStripMenuItem.Image = My.Resources.Resources.CircPlate
		Me.CircularPlateToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.CircularPlateToolStripMenuItem.Name = "CircularPlateToolStripMenuItem"
		Me.CircularPlateToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.CircularPlateToolStripMenuItem.Text = "Circular plate"
		'
		'OctagonalPlateToolStripMenuItem
		'
		Me.OctagonalPlateToolStripMenuItem.Image = My.Resources.Resources.Octagon
		Me.OctagonalPlateToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.OctagonalPlateToolStripMenuItem.Name = "OctagonalPlateToolStripMenuItem"
		Me.OctagonalPlateToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.OctagonalPlateToolStripMenuItem.Text = "Octagonal plate"
		'
		'SquarePlateWithCircularHoleToolStripMenuItem
		'
		Me.SquarePlateWithCircularHoleToolStripMenuItem.Image = My.Resources.Resources.SquareWithCircHole
		Me.SquarePlateWithCircularHoleToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.SquarePlateWithCircularHoleToolStripMenuItem.Name = "SquarePlateWithCircularHoleToolStripMenuItem"
		Me.SquarePlateWithCircularHoleToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.SquarePlateWithCircularHoleToolStripMenuItem.Text = "Square plate with circular hole"
		'
		'SquarePlateWithOctagonalHoleToolStripMenuItem
		'
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem.Image = My.Resources.Resources.SquareWithOctaHole
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem.Name = "SquarePlateWithOctagonalHoleToolStripMenuItem"
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.SquarePlateWithOctagonalHoleToolStripMenuItem.Text = "Square plate with octagonal hole"
		'
		'SemiellipsoidalShellToolStripMenuItem
		'
		Me.SemiellipsoidalShellToolStripMenuItem.Image = My.Resources.Resources.Semielypse
		Me.SemiellipsoidalShellToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.SemiellipsoidalShellToolStripMenuItem.Name = "SemiellipsoidalShellToolStripMenuItem"
		Me.SemiellipsoidalShellToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.SemiellipsoidalShellToolStripMenuItem.Text = "Semi-ellipsoidal shell..."
		'
		'TorisphericalShellToolStripMenuItem
		'
		Me.TorisphericalShellToolStripMenuItem.Image = My.Resources.Resources.Torisphere
		Me.TorisphericalShellToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.TorisphericalShellToolStripMenuItem.Name = "TorisphericalShellToolStripMenuItem"
		Me.TorisphericalShellToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.TorisphericalShellToolStripMenuItem.Text = "Torispherical shell..."
		'
		'SphericalShellToolStripMenuItem
		'
		Me.SphericalShellToolStripMenuItem.Image = My.Resources.Resources.Sphere
		Me.SphericalShellToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Silver
		Me.SphericalShellToolStripMenuItem.Name = "SphericalShellToolStripMenuItem"
		Me.SphericalShellToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.SphericalShellToolStripMenuItem.Text = "Spherical shell..."
		'
		'Strich28
		'
		Me.Strich28.Name = "Strich28"
		Me.Strich28.Size = New System.Drawing.Size(105, 6)
		'
		'Tools
		'
		Me.Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTapeMeasure, Me.SurfaceAreaToolStripMenuItem, Me.VolumeToolStripMenuItem, Me.mnuMean, Me.mnuVolumeIntegral, Me.mnuStressLinearization, Me.SolveToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.mnuLabs})
		Me.Tools.Name = "Tools"
		Me.Tools.Size = New System.Drawing.Size(48, 20)
		Me.Tools.Text = "&Tools"
		'
		'mnuTapeMeasure
		'
		Me.mnuTapeMeasure.Image = My.Resources.Resources.TapeMeasureBright16x16
		Me.mnuTapeMeasure.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.mnuTapeMeasure.Name = "mnuTapeMeasure"
		Me.mnuTapeMeasure.Size = New System.Drawing.Size(171, 22)
		Me.mnuTapeMeasure.Text = "Tape measure"
		'
		'SurfaceAreaToolStripMenuItem
		'
		Me.SurfaceAreaToolStripMenuItem.Name = "SurfaceAreaToolStripMenuItem"
		Me.SurfaceAreaToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.SurfaceAreaToolStripMenuItem.Text = "Surface area"
		'
		'VolumeToolStripMenuItem
		'
		Me.VolumeToolStripMenuItem.Name = "VolumeToolStripMenuItem"
		Me.VolumeToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.VolumeToolStripMenuItem.Text = "Volume"
		'
		'mnuMean
		'
		Me.mnuMean.Name = "mnuMean"
		Me.mnuMean.Size = New System.Drawing.Size(171, 22)
		Me.mnuMean.Text = "Mean"
		'
		'mnuVolumeIntegral
		'
		Me.mnuVolumeIntegral.Name = "mnuVolumeIntegral"
		Me.mnuVolumeIntegral.Size = New System.Drawing.Size(171, 22)
		Me.mnuVolumeIntegral.Text = "Volume integral"
		'
		'mnuStressLinearization
		'
		Me.mnuStressLinearization.Name = "mnuStressLinearization"
		Me.mnuStressLinearization.Size = New System.Drawing.Size(171, 22)
		Me.mnuStressLinearization.Text = "Stress linearization"
		'
		'SolveToolStripMenuItem
		'
		Me.SolveToolStripMenuItem.Image = My.Resources.Resources.EqualsIcon
		Me.SolveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.SolveToolStripMenuItem.Name = "SolveToolStripMenuItem"
		Me.SolveToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.SolveToolStripMenuItem.Text = "Sol&ve"
		'
		'OptionsToolStripMenuItem
		'
		Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ColorsToolStripMenuItem, Me.ShowOriginToolStripMenuItem, Me.mnuMouseoverHighlight})
		Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
		Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.OptionsToolStripMenuItem.Text = "Options"
		'
		'ColorsToolStripMenuItem
		'
		Me.ColorsToolStripMenuItem.Name = "ColorsToolStripMenuItem"
		Me.ColorsToolStripMenuItem.Size = New System.Drawing.Size(238, 22)
		Me.ColorsToolStripMenuItem.Text = "Colors"
		'
		'ShowOriginToolStripMenuItem
		'
		Me.ShowOriginToolStripMenuItem.Name = "ShowOriginToolStripMenuItem"
		Me.ShowOriginToolStripMenuItem.Size = New System.Drawing.Size(238, 22)
		Me.ShowOriginToolStripMenuItem.Text = "Show origin"
		'
		'mnuMouseoverHighlight
		'
		Me.mnuMouseoverHighlight.Name = "mnuMouseoverHighlight"
		Me.mnuMouseoverHighlight.Size = New System.Drawing.Size(238, 22)
		Me.mnuMouseoverHighlight.Text = "Highlight nodes on mouseover"
		'
		'mnuLabs
		'
		Me.mnuLabs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToggleSortingInOutlineTree, Me.mnuChangeUnits, Me.DefaultUnitSystemToolStripMenuItem, Me.mnuFindNonmanifoldShells, Me.mnuOutputLaminateLayerStresses, Me.mnuOutputShellShearStress, Me.mnuOutputStrain, Me.mnuAcousticModalResponse, Me.mnuShowGeometryNamedSelections, Me.mnuLineGeometry, Me.mnuModeWeightingFactors, Me.mnuRayleighDampingInMaterialProperties})
		Me.mnuLabs.Name = "mnuLabs"
		Me.mnuLabs.Size = New System.Drawing.Size(171, 22)
		Me.mnuLabs.Text = "Labs"
		'
		'mnuToggleSortingInOutlineTree
		'
		Me.mnuToggleSortingInOutlineTree.Name = "mnuToggleSortingInOutlineTree"
		Me.mnuToggleSortingInOutlineTree.Size = New System.Drawing.Size(375, 22)
		Me.mnuToggleSortingInOutlineTree.Text = "Sorting in outline tree"
		'
		'mnuChangeUnits
		'
		Me.mnuChangeUnits.Name = "mnuChangeUnits"
		Me.mnuChangeUnits.Size = New System.Drawing.Size(375, 22)
		Me.mnuChangeUnits.Text = "Change units"
		'
		'DefaultUnitSystemToolStripMenuItem
		'
		Me.DefaultUnitSystemToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SIToolStripMenuItem, Me.MillimeterGramSecondToolStripMenuItem, Me.IncPoundforceSecondRToolStripMenuItem, Me.InchPoundmassSecondToolStripMenuItem, Me.FootPoundforceSecondToolStripMenuItem})
		Me.DefaultUnitSystemToolStripMenuItem.Name = "DefaultUnitSystemToolStripMenuItem"
		Me.DefaultUnitSystemToolStripMenuItem.Size = New System.Drawing.Size(375, 22)
		Me.DefaultUnitSystemToolStripMenuItem.Text = "Default unit system"
		'
		'SIToolStripMenuItem
		'
		Me.SIToolStripMenuItem.Name = "SIToolStripMenuItem"
		Me.SIToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
		Me.SIToolStripMenuItem.Text = "SI (meter, kilogram, second)"
		'
		'MillimeterGramSecondToolStripMenuItem
		'
		Me.MillimeterGramSecondToolStripMenuItem.Name = "MillimeterGramSecondToolStripMenuItem"
		Me.MillimeterGramSecondToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
		Me.MillimeterGramSecondToolStripMenuItem.Text = "MMGS (millimeter, gram, second)"
		'
		'IncPoundforceSecondRToolStripMenuItem
		'
		Me.IncPoundforceSecondRToolStripMenuItem.Name = "IncPoundforceSecondRToolStripMenuItem"
		Me.IncPoundforceSecondRToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
		Me.IncPoundforceSecondRToolStripMenuItem.Text = "IPS (inch, pound-force, second)"
		'
		'InchPoundmassSecondToolStripMenuItem
		'
		Me.InchPoundmassSecondToolStripMenuItem.Name = "InchPoundmassSecondToolStripMenuItem"
		Me.InchPoundmassSecondToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
		Me.InchPoundmassSecondToolStripMenuItem.Text = "Inch, pound-mass, second"
		'
		'FootPoundforceSecondToolStripMenuItem
		'
		Me.FootPoundforceSecondToolStripMenuItem.Name = "FootPoundforceSecondToolStripMenuItem"
		Me.FootPoundforceSecondToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
		Me.FootPoundforceSecondToolStripMenuItem.Text = "FPS (foot, pound-force, second)"
		'
		'mnuFindNonmanifoldShells
		'
		Me.mnuFindNonmanifoldShells.Name = "mnuFindNonmanifoldShells"
		Me.mnuFindNonmanifoldShells.Size = New System.Drawing.Size(375, 22)
		Me.mnuFindNonmanifoldShells.Text = "Find non-manifold shells"
		'
		'mnuOutputLaminateLayerStresses
		'
		Me.mnuOutputLaminateLayerStresses.Name = "mnuOutputLaminateLayerStresses"
		Me.mnuOutputLaminateLayerStresses.Size = New System.Drawing.Size(375, 22)
		Me.mnuOutputLaminateLayerStresses.Text = "Output laminate layer stress"
		'
		'mnuOutputShellShearStress
		'
		Me.mnuOutputShellShearStress.Name = "mnuOutputShellShearStress"
		Me.mnuOutputShellShearStress.Size = New System.Drawing.Size(375, 22)
		Me.mnuOutputShellShearStress.Text = "Output shell shear stress"
		'
		'mnuOutputStrain
		'
		Me.mnuOutputStrain.Name = "mnuOutputStrain"
		Me.mnuOutputStrain.Size = New System.Drawing.Size(375, 22)
		Me.mnuOutputStrain.Text = "Output strain and strain energy density on solid elements"
		'
		'mnuAcousticModalResponse
		'
		Me.mnuAcousticModalResponse.Name = "mnuAcousticModalResponse"
		Me.mnuAcousticModalResponse.Size = New System.Drawing.Size(375, 22)
		Me.mnuAcousticModalResponse.Text = "Acoustic modal response"
		'
		'mnuShowGeometryNamedSelections
		'
		Me.mnuShowGeometryNamedSelections.Name = "mnuShowGeometryNamedSelections"
		Me.mnuShowGeometryNamedSelections.Size = New System.Drawing.Size(375, 22)
		Me.mnuShowGeometryNamedSelections.Text = "Show geometry named selections"
		'
		'mnuLineGeometry
		'
		Me.mnuLineGeometry.Name = "mnuLineGeometry"
		Me.mnuLineGeometry.Size = New System.Drawing.Size(375, 22)
		Me.mnuLineGeometry.Text = "Geometry modeler"
		'
		'mnuModeWeightingFactors
		'
		Me.mnuModeWeightingFactors.Name = "mnuModeWeightingFactors"
		Me.mnuModeWeightingFactors.Size = New System.Drawing.Size(375, 22)
		Me.mnuModeWeightingFactors.Text = "Write mode weighting factors to file"
		'
		'Help
		'
		Me.Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineManual, Me.BeginnersGuideToolStripMenuItem, Me.mnuHomepage, Me.ProductActivationToolStripMenuItem, Me.Aboutbx})
		Me.Help.Name = "Help"
		Me.Help.Size = New System.Drawing.Size(44, 20)
		Me.Help.Text = "&Help"
		'
		'OnlineManual
		'
		Me.OnlineManual.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OnlineManual.Name = "OnlineManual"
		Me.OnlineManual.Size = New System.Drawing.Size(171, 22)
		Me.OnlineManual.Text = "Manual"
		'
		'BeginnersGuideToolStripMenuItem
		'
		Me.BeginnersGuideToolStripMenuItem.Name = "BeginnersGuideToolStripMenuItem"
		Me.BeginnersGuideToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.BeginnersGuideToolStripMenuItem.Text = "Tutorials"
		'
		'mnuHomepage
		'
		Me.mnuHomepage.Name = "mnuHomepage"
		Me.mnuHomepage.Size = New System.Drawing.Size(171, 22)
		Me.mnuHomepage.Text = "Bridador website"
		'
		'ProductActivationToolStripMenuItem
		'
		Me.ProductActivationToolStripMenuItem.Name = "ProductActivationToolStripMenuItem"
		Me.ProductActivationToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
		Me.ProductActivationToolStripMenuItem.Text = "Product activation"
		'
		'Aboutbx
		'
		Me.Aboutbx.Name = "Aboutbx"
		Me.Aboutbx.Size = New System.Drawing.Size(171, 22)
		Me.Aboutbx.Text = "&About"
		'
		'toolbarModeler
		'
		Me.toolbarModeler.Dock = System.Windows.Forms.DockStyle.None
		Me.toolbarModeler.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.toolbarModeler.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnNode, Me.BtnAddElement, Me.btnQuickQuad, Me.btnQuickHex, Me.BtnDelete, Me.BtnNodeProperties, Me.BtnEditElements, Me._Toolbar3_Button15, Me.BtnCopyMove, Me.BtnCopyRotate, Me.BtnExtrude, Me.BtnRevolve, Me.btnSweep, Me.BtnMerge, Me.BtnBetween, Me.BtnChange, Me.BtnRefine})
		Me.toolbarModeler.Location = New System.Drawing.Point(0, 50)
		Me.toolbarModeler.Name = "toolbarModeler"
		Me.toolbarModeler.Size = New System.Drawing.Size(377, 25)
		Me.toolbarModeler.TabIndex = 3
		'
		'BtnNode
		'
		Me.BtnNode.Image = My.Resources.Resources.NewNode
		Me.BtnNode.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnNode.Name = "BtnNode"
		Me.BtnNode.Size = New System.Drawing.Size(23, 22)
		Me.BtnNode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnNode.ToolTipText = "New node"
		'
		'BtnAddElement
		'
		Me.BtnAddElement.Image = CType(resources.GetObject("BtnAddElement.Image"), System.Drawing.Image)
		Me.BtnAddElement.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnAddElement.Name = "BtnAddElement"
		Me.BtnAddElement.Size = New System.Drawing.Size(23, 22)
		Me.BtnAddElement.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnAddElement.ToolTipText = "New element"
		'
		'btnQuickQuad
		'
		Me.btnQuickQuad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnQuickQuad.Image = My.Resources.Resources.quickquad
		Me.btnQuickQuad.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnQuickQuad.Name = "btnQuickQuad"
		Me.btnQuickQuad.Size = New System.Drawing.Size(23, 22)
		Me.btnQuickQuad.Text = "ToolStripButton1"
		Me.btnQuickQuad.ToolTipText = "Quick square"
		'
		'btnQuickHex
		'
		Me.btnQuickHex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnQuickHex.Image = My.Resources.Resources.quickhex
		Me.btnQuickHex.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnQuickHex.Name = "btnQuickHex"
		Me.btnQuickHex.Size = New System.Drawing.Size(23, 22)
		Me.btnQuickHex.Text = "ToolStripButton2"
		Me.btnQuickHex.ToolTipText = "Quick cube"
		'
		'BtnDelete
		'
		Me.BtnDelete.Image = My.Resources.Resources.DeleteIcon
		Me.BtnDelete.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnDelete.Name = "BtnDelete"
		Me.BtnDelete.Size = New System.Drawing.Size(23, 22)
		Me.BtnDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnDelete.ToolTipText = "Delete nodes / elements"
		'
		'BtnNodeProperties
		'
		Me.BtnNodeProperties.Image = My.Resources.Resources.node_properties
		Me.BtnNodeProperties.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnNodeProperties.Name = "BtnNodeProperties"
		Me.BtnNodeProperties.Size = New System.Drawing.Size(23, 22)
		Me.BtnNodeProperties.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnNodeProperties.ToolTipText = "Node coordinates"
		'
		'BtnEditElements
		'
		Me.BtnEditElements.Image = My.Resources.Resources.element_properties
		Me.BtnEditElements.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnEditElements.Name = "BtnEditElements"
		Me.BtnEditElements.Size = New System.Drawing.Size(23, 22)
		Me.BtnEditElements.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnEditElements.ToolTipText = "Element properties"
		'
		'_Toolbar3_Button15
		'
		Me._Toolbar3_Button15.Name = "_Toolbar3_Button15"
		Me._Toolbar3_Button15.Size = New System.Drawing.Size(6, 25)
		'
		'BtnCopyMove
		'
		Me.BtnCopyMove.Image = CType(resources.GetObject("BtnCopyMove.Image"), System.Drawing.Image)
		Me.BtnCopyMove.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnCopyMove.Name = "BtnCopyMove"
		Me.BtnCopyMove.Size = New System.Drawing.Size(23, 22)
		Me.BtnCopyMove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnCopyMove.ToolTipText = "Move/copy"
		'
		'BtnCopyRotate
		'
		Me.BtnCopyRotate.Image = CType(resources.GetObject("BtnCopyRotate.Image"), System.Drawing.Image)
		Me.BtnCopyRotate.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnCopyRotate.Name = "BtnCopyRotate"
		Me.BtnCopyRotate.Size = New System.Drawing.Size(23, 22)
		Me.BtnCopyRotate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnCopyRotate.ToolTipText = "Rotate/copy"
		'
		'BtnExtrude
		'
		Me.BtnExtrude.Image = CType(resources.GetObject("BtnExtrude.Image"), System.Drawing.Image)
		Me.BtnExtrude.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnExtrude.Name = "BtnExtrude"
		Me.BtnExtrude.Size = New System.Drawing.Size(23, 22)
		Me.BtnExtrude.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnExtrude.ToolTipText = "Extrude"
		'
		'BtnRevolve
		'
		Me.BtnRevolve.Image = CType(resources.GetObject("BtnRevolve.Image"), System.Drawing.Image)
		Me.BtnRevolve.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnRevolve.Name = "BtnRevolve"
		Me.BtnRevolve.Size = New System.Drawing.Size(23, 22)
		Me.BtnRevolve.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnRevolve.ToolTipText = "Revolve"
		'
		'btnSweep
		'
		Me.btnSweep.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnSweep.Image = My.Resources.Resources.SweepIcon
		Me.btnSweep.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.btnSweep.Name = "btnSweep"
		Me.btnSweep.Size = New System.Drawing.Size(23, 22)
		Me.btnSweep.Text = "Sweep"
		'
		'BtnMerge
		'
		Me.BtnMerge.Image = My.Resources.Resources.nodes_merge
		Me.BtnMerge.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.BtnMerge.Name = "BtnMerge"
		Me.BtnMerge.Size = New System.Drawing.Size(23, 22)
		Me.BtnMerge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnMerge.ToolTipText = "Merge nodes"
		'
		'BtnBetween
		'
		Me.BtnBetween.Image = My.Resources.Resources.nodes_between
		Me.BtnBetween.Name = "BtnBetween"
		Me.BtnBetween.Size = New System.Drawing.Size(23, 22)
		Me.BtnBetween.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnBetween.ToolTipText = "Insert node between"
		'
		'BtnChange
		'
		Me.BtnChange.Image = My.Resources.Resources.ChangeType
		Me.BtnChange.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnChange.Name = "BtnChange"
		Me.BtnChange.Size = New System.Drawing.Size(23, 22)
		Me.BtnChange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnChange.ToolTipText = "Change element shape"
		'
		'BtnRefine
		'
		Me.BtnRefine.Image = My.Resources.Resources.Refine
		Me.BtnRefine.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnRefine.Name = "BtnRefine"
		Me.BtnRefine.Size = New System.Drawing.Size(23, 22)
		Me.BtnRefine.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnRefine.ToolTipText = "Refine"
		'
		'StatusStrip1
		'
		Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status, Me.lblMouseCoordinates})
		Me.StatusStrip1.Location = New System.Drawing.Point(0, 527)
		Me.StatusStrip1.Name = "StatusStrip1"
		Me.StatusStrip1.Size = New System.Drawing.Size(949, 22)
		Me.StatusStrip1.TabIndex = 0
		'
		'Status
		'
		Me.Status.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.Status.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Status.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.Status.Name = "Status"
		Me.Status.Size = New System.Drawing.Size(21, 17)
		Me.Status.Text = "##"
		Me.Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblMouseCoordinates
		'
		Me.lblMouseCoordinates.Name = "lblMouseCoordinates"
		Me.lblMouseCoordinates.Size = New System.Drawing.Size(913, 17)
		Me.lblMouseCoordinates.Spring = True
		Me.lblMouseCoordinates.Text = "#"
		Me.lblMouseCoordinates.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'BtnNew
		'
		Me.BtnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.BtnNew.Image = CType(resources.GetObject("BtnNew.Image"), System.Drawing.Image)
		Me.BtnNew.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.BtnNew.Name = "BtnNew"
		Me.BtnNew.Size = New System.Drawing.Size(23, 22)
		Me.BtnNew.Text = "&New"
		'
		'BtnOpen
		'
		Me.BtnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.BtnOpen.Image = CType(resources.GetObject("BtnOpen.Image"), System.Drawing.Image)
		Me.BtnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.BtnOpen.Name = "BtnOpen"
		Me.BtnOpen.Size = New System.Drawing.Size(23, 22)
		Me.BtnOpen.Text = "&Open"
		'
		'BtnSave
		'
		Me.BtnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.BtnSave.Image = CType(resources.GetObject("BtnSave.Image"), System.Drawing.Image)
		Me.BtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.BtnSave.Name = "BtnSave"
		Me.BtnSave.Size = New System.Drawing.Size(23, 22)
		Me.BtnSave.Text = "&Save"
		'
		'BtnUndo
		'
		Me.BtnUndo.Image = CType(resources.GetObject("BtnUndo.Image"), System.Drawing.Image)
		Me.BtnUndo.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnUndo.Name = "BtnUndo"
		Me.BtnUndo.Size = New System.Drawing.Size(23, 22)
		Me.BtnUndo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnUndo.ToolTipText = "Undo"
		'
		'BtnRedo
		'
		Me.BtnRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.BtnRedo.Image = CType(resources.GetObject("BtnRedo.Image"), System.Drawing.Image)
		Me.BtnRedo.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.BtnRedo.Name = "BtnRedo"
		Me.BtnRedo.Size = New System.Drawing.Size(23, 22)
		Me.BtnRedo.ToolTipText = "Redo"
		'
		'BtnSaveAndSolve
		'
		Me.BtnSaveAndSolve.Image = My.Resources.Resources.EqualsIcon
		Me.BtnSaveAndSolve.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnSaveAndSolve.Name = "BtnSaveAndSolve"
		Me.BtnSaveAndSolve.Size = New System.Drawing.Size(23, 22)
		Me.BtnSaveAndSolve.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnSaveAndSolve.ToolTipText = "Solve"
		'
		'_Toolbar1_Button7
		'
		Me._Toolbar1_Button7.Name = "_Toolbar1_Button7"
		Me._Toolbar1_Button7.Size = New System.Drawing.Size(6, 25)
		'
		'BtnView3D
		'
		Me.BtnView3D.Image = CType(resources.GetObject("BtnView3D.Image"), System.Drawing.Image)
		Me.BtnView3D.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnView3D.Name = "BtnView3D"
		Me.BtnView3D.Size = New System.Drawing.Size(23, 22)
		Me.BtnView3D.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnView3D.ToolTipText = "Isometric view"
		'
		'BtnXY_View
		'
		Me.BtnXY_View.Image = My.Resources.Resources.front_view
		Me.BtnXY_View.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.BtnXY_View.Name = "BtnXY_View"
		Me.BtnXY_View.Size = New System.Drawing.Size(23, 22)
		Me.BtnXY_View.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnXY_View.ToolTipText = "XY view"
		'
		'BtnFit
		'
		Me.BtnFit.Image = CType(resources.GetObject("BtnFit.Image"), System.Drawing.Image)
		Me.BtnFit.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnFit.Name = "BtnFit"
		Me.BtnFit.Size = New System.Drawing.Size(23, 22)
		Me.BtnFit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnFit.ToolTipText = "Fit to screen"
		'
		'BtnZoom
		'
		Me.BtnZoom.Image = My.Resources.Resources.zoom
		Me.BtnZoom.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnZoom.Name = "BtnZoom"
		Me.BtnZoom.Size = New System.Drawing.Size(23, 22)
		Me.BtnZoom.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnZoom.ToolTipText = "Zoom"
		'
		'BtnRotate
		'
		Me.BtnRotate.Image = CType(resources.GetObject("BtnRotate.Image"), System.Drawing.Image)
		Me.BtnRotate.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnRotate.Name = "BtnRotate"
		Me.BtnRotate.Size = New System.Drawing.Size(23, 22)
		Me.BtnRotate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnRotate.ToolTipText = "Rotate"
		'
		'_Toolbar1_Button15
		'
		Me._Toolbar1_Button15.Name = "_Toolbar1_Button15"
		Me._Toolbar1_Button15.Size = New System.Drawing.Size(6, 25)
		'
		'BtnShowElementNumbers
		'
		Me.BtnShowElementNumbers.Image = My.Resources.Resources.Element_numbers
		Me.BtnShowElementNumbers.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnShowElementNumbers.Name = "BtnShowElementNumbers"
		Me.BtnShowElementNumbers.Size = New System.Drawing.Size(23, 22)
		Me.BtnShowElementNumbers.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnShowElementNumbers.ToolTipText = "Show node and element numbers"
		'
		'BtnHiddenLine
		'
		Me.BtnHiddenLine.Image = CType(resources.GetObject("BtnHiddenLine.Image"), System.Drawing.Image)
		Me.BtnHiddenLine.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnHiddenLine.Name = "BtnHiddenLine"
		Me.BtnHiddenLine.Size = New System.Drawing.Size(23, 22)
		Me.BtnHiddenLine.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnHiddenLine.ToolTipText = "Show element surfaces"
		'
		'BtnWireFrame
		'
		Me.BtnWireFrame.Image = CType(resources.GetObject("BtnWireFrame.Image"), System.Drawing.Image)
		Me.BtnWireFrame.ImageTransparentColor = System.Drawing.Color.Silver
		Me.BtnWireFrame.Name = "BtnWireFrame"
		Me.BtnWireFrame.Size = New System.Drawing.Size(23, 22)
		Me.BtnWireFrame.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.BtnWireFrame.ToolTipText = "Show element edges"
		'
		'Toolbar1
		'
		Me.Toolbar1.BackColor = System.Drawing.SystemColors.Control
		Me.Toolbar1.Dock = System.Windows.Forms.DockStyle.None
		Me.FlowLayoutPanel1.SetFlowBreak(Me.Toolbar1, True)
		Me.Toolbar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.Toolbar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnNew, Me.BtnOpen, Me.BtnSave, Me.BtnUndo, Me.BtnRedo, Me.BtnSaveAndSolve, Me._Toolbar1_Button7, Me.BtnView3D, Me.BtnXY_View, Me.BtnFit, Me.BtnZoom, Me.BtnRotate, Me.btnTapeMeasure, Me._Toolbar1_Button15, Me.btnShowLoads, Me.BtnShowElementNumbers, Me.btnElementAxes, Me.btnThickShells, Me.BtnHiddenLine, Me.BtnWireFrame})
		Me.Toolbar1.Location = New System.Drawing.Point(0, 25)
		Me.Toolbar1.Name = "Toolbar1"
		Me.Toolbar1.Size = New System.Drawing.Size(429, 25)
		Me.Toolbar1.TabIndex = 2
		'
		'btnTapeMeasure
		'
		Me.btnTapeMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnTapeMeasure.Image = My.Resources.Resources.TapeMeasureBright16x16
		Me.btnTapeMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnTapeMeasure.Name = "btnTapeMeasure"
		Me.btnTapeMeasure.Size = New System.Drawing.Size(23, 22)
		Me.btnTapeMeasure.ToolTipText = "Tape measure"
		'
		'btnShowLoads
		'
		Me.btnShowLoads.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnShowLoads.Image = My.Resources.Resources.LoadsVisibility
		Me.btnShowLoads.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnShowLoads.Name = "btnShowLoads"
		Me.btnShowLoads.Size = New System.Drawing.Size(23, 22)
		Me.btnShowLoads.ToolTipText = "Show loads and constraints"
		'
		'btnElementAxes
		'
		Me.btnElementAxes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnElementAxes.Image = My.Resources.Resources.element_axes
		Me.btnElementAxes.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnElementAxes.Name = "btnElementAxes"
		Me.btnElementAxes.Size = New System.Drawing.Size(23, 22)
		Me.btnElementAxes.ToolTipText = "Show element axes"
		'
		'btnThickShells
		'
		Me.btnThickShells.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnThickShells.Image = My.Resources.Resources.ThickShells
		Me.btnThickShells.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnThickShells.Name = "btnThickShells"
		Me.btnThickShells.Size = New System.Drawing.Size(23, 22)
		Me.btnThickShells.ToolTipText = "Show thickness"
		'
		'SplitContainer1
		'
		Me.SplitContainer1.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
		Me.SplitContainer1.Location = New System.Drawing.Point(0, 75)
		Me.SplitContainer1.Name = "SplitContainer1"
		'
		'SplitContainer1.Panel1
		'
		Me.SplitContainer1.Panel1.Controls.Add(Me.tvManager)
		'
		'SplitContainer1.Panel2
		'
		Me.SplitContainer1.Panel2.Controls.Add(Me.spltGraphicAndTime)
		Me.SplitContainer1.Size = New System.Drawing.Size(949, 452)
		Me.SplitContainer1.SplitterDistance = 240
		Me.SplitContainer1.TabIndex = 19
		'
		'tvManager
		'
		Me.tvManager.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.tvManager.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tvManager.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvManager.HideSelection = False
		Me.tvManager.Location = New System.Drawing.Point(0, 0)
		Me.tvManager.Name = "tvManager"
		Me.tvManager.Size = New System.Drawing.Size(236, 448)
		Me.tvManager.TabIndex = 0
		'
		'spltGraphicAndTime
		'
		Me.spltGraphicAndTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.spltGraphicAndTime.Dock = System.Windows.Forms.DockStyle.Fill
		Me.spltGraphicAndTime.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
		Me.spltGraphicAndTime.Location = New System.Drawing.Point(0, 0)
		Me.spltGraphicAndTime.Name = "spltGraphicAndTime"
		Me.spltGraphicAndTime.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'spltGraphicAndTime.Panel1
		'
		Me.spltGraphicAndTime.Panel1.Controls.Add(Me.pnlRender)
		'
		'spltGraphicAndTime.Panel2
		'
		Me.spltGraphicAndTime.Panel2.Controls.Add(Me.cmdPlayPause)
		Me.spltGraphicAndTime.Panel2.Controls.Add(Me.cmdPlayMenu)
		Me.spltGraphicAndTime.Panel2.Controls.Add(Me.cmdTimeCursor)
		Me.spltGraphicAndTime.Panel2.Controls.Add(Me.graphTime)
		Me.spltGraphicAndTime.Panel2MinSize = 50
		Me.spltGraphicAndTime.Size = New System.Drawing.Size(705, 452)
		Me.spltGraphicAndTime.SplitterDistance = 369
		Me.spltGraphicAndTime.TabIndex = 18
		'
		'pnlRender
		'
		Me.pnlRender.BackColor = System.Drawing.Color.White
		Me.pnlRender.Controls.Add(Me.txtDefaultUnits)
		Me.pnlRender.Controls.Add(Me.cmdExitOpenCracks)
		Me.pnlRender.Controls.Add(Me.toolQuickAccess)
		Me.pnlRender.Controls.Add(Me.txtMovingInfo)
		Me.pnlRender.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlRender.Location = New System.Drawing.Point(0, 0)
		Me.pnlRender.Name = "pnlRender"
		Me.pnlRender.Size = New System.Drawing.Size(701, 365)
		Me.pnlRender.TabIndex = 17
		'
		'txtDefaultUnits
		'
		Me.txtDefaultUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtDefaultUnits.Location = New System.Drawing.Point(509, 48)
		Me.txtDefaultUnits.Multiline = True
		Me.txtDefaultUnits.Name = "txtDefaultUnits"
		Me.txtDefaultUnits.Size = New System.Drawing.Size(189, 213)
		Me.txtDefaultUnits.TabIndex = 20
		Me.txtDefaultUnits.Visible = False
		'
		'cmdExitOpenCracks
		'
		Me.cmdExitOpenCracks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdExitOpenCracks.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExitOpenCracks.Location = New System.Drawing.Point(509, 4)
		Me.cmdExitOpenCracks.Name = "cmdExitOpenCracks"
		Me.cmdExitOpenCracks.Size = New System.Drawing.Size(189, 25)
		Me.cmdExitOpenCracks.TabIndex = 19
		Me.cmdExitOpenCracks.Text = "Exit open cracks mode"
		Me.cmdExitOpenCracks.UseVisualStyleBackColor = True
		Me.cmdExitOpenCracks.Visible = False
		'
		'toolQuickAccess
		'
		Me.toolQuickAccess.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.toolQuickAccess.BackColor = System.Drawing.Color.Gainsboro
		Me.toolQuickAccess.Dock = System.Windows.Forms.DockStyle.None
		Me.toolQuickAccess.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.toolQuickAccess.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSelectNodes, Me.btnSelectFaces, Me.btnSelectElements})
		Me.toolQuickAccess.Location = New System.Drawing.Point(314, 0)
		Me.toolQuickAccess.Name = "toolQuickAccess"
		Me.toolQuickAccess.Size = New System.Drawing.Size(72, 25)
		Me.toolQuickAccess.TabIndex = 18
		Me.toolQuickAccess.Text = "ToolStrip1"
		'
		'btnSelectNodes
		'
		Me.btnSelectNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnSelectNodes.Image = My.Resources.Resources.selectNodes
		Me.btnSelectNodes.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnSelectNodes.Name = "btnSelectNodes"
		Me.btnSelectNodes.Size = New System.Drawing.Size(23, 22)
		Me.btnSelectNodes.ToolTipText = "Select nodes"
		'
		'btnSelectFaces
		'
		Me.btnSelectFaces.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnSelectFaces.Image = My.Resources.Resources.selectFaces
		Me.btnSelectFaces.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnSelectFaces.Name = "btnSelectFaces"
		Me.btnSelectFaces.Size = New System.Drawing.Size(23, 22)
		Me.btnSelectFaces.ToolTipText = "Select faces"
		'
		'btnSelectElements
		'
		Me.btnSelectElements.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnSelectElements.Image = My.Resources.Resources.selectElements
		Me.btnSelectElements.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnSelectElements.Name = "btnSelectElements"
		Me.btnSelectElements.Size = New System.Drawing.Size(23, 22)
		Me.btnSelectElements.ToolTipText = "Select elements"
		'
		'txtMovingInfo
		'
		Me.txtMovingInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtMovingInfo.Location = New System.Drawing.Point(57, 108)
		Me.txtMovingInfo.Multiline = True
		Me.txtMovingInfo.Name = "txtMovingInfo"
		Me.txtMovingInfo.ReadOnly = True
		Me.txtMovingInfo.Size = New System.Drawing.Size(271, 104)
		Me.txtMovingInfo.TabIndex = 17
		Me.txtMovingInfo.Visible = False
		'
		'cmdPlayPause
		'
		Me.cmdPlayPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdPlayPause.BackgroundImage = My.Resources.Resources.playpausebutton
		Me.cmdPlayPause.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.cmdPlayPause.ContextMenuStrip = Me.mnuTimeBarPlayButton
		Me.cmdPlayPause.Location = New System.Drawing.Point(3, 52)
		Me.cmdPlayPause.Margin = New System.Windows.Forms.Padding(0)
		Me.cmdPlayPause.Name = "cmdPlayPause"
		Me.cmdPlayPause.Size = New System.Drawing.Size(23, 20)
		Me.cmdPlayPause.TabIndex = 1
		Me.cmdPlayPause.UseVisualStyleBackColor = True
		'
		'mnuTimeBarPlayButton
		'
		Me.mnuTimeBarPlayButton.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAnimationDuration, Me.SaveVideoToFileToolStripMenuItem})
		Me.mnuTimeBarPlayButton.Name = "mnuTimeBarPlayButton"
		Me.mnuTimeBarPlayButton.Size = New System.Drawing.Size(164, 48)
		'
		'mnuAnimationDuration
		'
		Me.mnuAnimationDuration.Name = "mnuAnimationDuration"
		Me.mnuAnimationDuration.Size = New System.Drawing.Size(163, 22)
		Me.mnuAnimationDuration.Text = "Cycle time"
		'
		'SaveVideoToFileToolStripMenuItem
		'
		Me.SaveVideoToFileToolStripMenuItem.Name = "SaveVideoToFileToolStripMenuItem"
		Me.SaveVideoToFileToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
		Me.SaveVideoToFileToolStripMenuItem.Text = "Save video to file"
		'
		'cmdPlayMenu
		'
		Me.cmdPlayMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdPlayMenu.BackgroundImage = My.Resources.Resources.downarrowbutton
		Me.cmdPlayMenu.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.cmdPlayMenu.ContextMenuStrip = Me.mnuTimeBarPlayButton
		Me.cmdPlayMenu.Location = New System.Drawing.Point(25, 52)
		Me.cmdPlayMenu.Margin = New System.Windows.Forms.Padding(0)
		Me.cmdPlayMenu.Name = "cmdPlayMenu"
		Me.cmdPlayMenu.Size = New System.Drawing.Size(16, 20)
		Me.cmdPlayMenu.TabIndex = 4
		Me.cmdPlayMenu.UseVisualStyleBackColor = True
		'
		'cmdTimeCursor
		'
		Me.cmdTimeCursor.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdTimeCursor.Location = New System.Drawing.Point(151, 55)
		Me.cmdTimeCursor.Name = "cmdTimeCursor"
		Me.cmdTimeCursor.Size = New System.Drawing.Size(20, 17)
		Me.cmdTimeCursor.TabIndex = 3
		Me.cmdTimeCursor.UseVisualStyleBackColor = True
		'
		'graphTime
		'
		Me.graphTime.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.graphTime.IsEnableHPan = False
		Me.graphTime.IsEnableHZoom = False
		Me.graphTime.IsEnableVPan = False
		Me.graphTime.IsEnableVZoom = False
		Me.graphTime.IsEnableWheelZoom = False
		Me.graphTime.IsShowPointValues = True
		Me.graphTime.Location = New System.Drawing.Point(18, 3)
		Me.graphTime.Name = "graphTime"
		Me.graphTime.PanButtons = System.Windows.Forms.MouseButtons.Right
		Me.graphTime.PanModifierKeys = System.Windows.Forms.Keys.None
		Me.graphTime.ScrollGrace = 0
		Me.graphTime.ScrollMaxX = 0
		Me.graphTime.ScrollMaxY = 0
		Me.graphTime.ScrollMaxY2 = 0
		Me.graphTime.ScrollMinX = 0
		Me.graphTime.ScrollMinY = 0
		Me.graphTime.ScrollMinY2 = 0
		Me.graphTime.Size = New System.Drawing.Size(673, 69)
		Me.graphTime.TabIndex = 2
		'
		'toolbarPost
		'
		Me.toolbarPost.Dock = System.Windows.Forms.DockStyle.None
		Me.toolbarPost.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.toolbarPost.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndeflectedButton, Me.DeflectedButton, Me.btnDefUnDef, Me.btnVectorArrows, Me.btnAnimate, Me.btnStopAnimation, Me.btnTable})
		Me.toolbarPost.Location = New System.Drawing.Point(377, 50)
		Me.toolbarPost.Name = "toolbarPost"
		Me.toolbarPost.Size = New System.Drawing.Size(150, 25)
		Me.toolbarPost.TabIndex = 11
		'
		'UndeflectedButton
		'
		Me.UndeflectedButton.Image = My.Resources.Resources.Undef
		Me.UndeflectedButton.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.UndeflectedButton.Name = "UndeflectedButton"
		Me.UndeflectedButton.Size = New System.Drawing.Size(23, 22)
		Me.UndeflectedButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.UndeflectedButton.ToolTipText = "View undeformed"
		'
		'DeflectedButton
		'
		Me.DeflectedButton.Image = My.Resources.Resources.Def
		Me.DeflectedButton.ImageTransparentColor = System.Drawing.Color.Fuchsia
		Me.DeflectedButton.Name = "DeflectedButton"
		Me.DeflectedButton.Size = New System.Drawing.Size(23, 22)
		Me.DeflectedButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.DeflectedButton.ToolTipText = "View deformed"
		'
		'btnDefUnDef
		'
		Me.btnDefUnDef.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnDefUnDef.Image = My.Resources.Resources.DefUnDef
		Me.btnDefUnDef.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnDefUnDef.Name = "btnDefUnDef"
		Me.btnDefUnDef.Size = New System.Drawing.Size(23, 22)
		Me.btnDefUnDef.ToolTipText = "Undeformed mesh on/off"
		'
		'btnVectorArrows
		'
		Me.btnVectorArrows.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnVectorArrows.Image = My.Resources.Resources.vector_arrows
		Me.btnVectorArrows.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnVectorArrows.Name = "btnVectorArrows"
		Me.btnVectorArrows.Size = New System.Drawing.Size(23, 22)
		Me.btnVectorArrows.ToolTipText = "Show arrows when vector magnitude is selected"
		'
		'btnAnimate
		'
		Me.btnAnimate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnAnimate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CycleTimeToolStripMenuItem, Me.mnuSaveVideoToFile})
		Me.btnAnimate.Image = My.Resources.Resources.animation2
		Me.btnAnimate.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnAnimate.Name = "btnAnimate"
		Me.btnAnimate.Size = New System.Drawing.Size(32, 22)
		Me.btnAnimate.Text = "Animate"
		'
		'CycleTimeToolStripMenuItem
		'
		Me.CycleTimeToolStripMenuItem.Name = "CycleTimeToolStripMenuItem"
		Me.CycleTimeToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
		Me.CycleTimeToolStripMenuItem.Text = "Cycle time"
		'
		'mnuSaveVideoToFile
		'
		Me.mnuSaveVideoToFile.Name = "mnuSaveVideoToFile"
		Me.mnuSaveVideoToFile.Size = New System.Drawing.Size(163, 22)
		Me.mnuSaveVideoToFile.Text = "Save video to file"
		'
		'btnStopAnimation
		'
		Me.btnStopAnimation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.btnStopAnimation.Image = CType(resources.GetObject("btnStopAnimation.Image"), System.Drawing.Image)
		Me.btnStopAnimation.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.btnStopAnimation.Name = "btnStopAnimation"
		Me.btnStopAnimation.Size = New System.Drawing.Size(92, 22)
		Me.btnStopAnimation.Text = "Stop animation"
		Me.btnStopAnimation.Visible = False
		'
		'btnTable
		'
		Me.btnTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.btnTable.Image = My.Resources.Resources.TableResults
		Me.btnTable.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.btnTable.Name = "btnTable"
		Me.btnTable.Size = New System.Drawing.Size(23, 22)
		Me.btnTable.Text = "New table"
		'
		'BottomToolStripPanel
		'
		Me.BottomToolStripPanel.Location = New System.Drawing.Point(0, 0)
		Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
		Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
		Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
		Me.BottomToolStripPanel.Size = New System.Drawing.Size(0, 0)
		'
		'TopToolStripPanel
		'
		Me.TopToolStripPanel.Location = New System.Drawing.Point(0, 0)
		Me.TopToolStripPanel.Name = "TopToolStripPanel"
		Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
		Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
		Me.TopToolStripPanel.Size = New System.Drawing.Size(0, 0)
		'
		'RightToolStripPanel
		'
		Me.RightToolStripPanel.Location = New System.Drawing.Point(0, 0)
		Me.RightToolStripPanel.Name = "RightToolStripPanel"
		Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
		Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
		Me.RightToolStripPanel.Size = New System.Drawing.Size(0, 0)
		'
		'LeftToolStripPanel
		'
		Me.LeftToolStripPanel.Location = New System.Drawing.Point(0, 0)
		Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
		Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
		Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
		Me.LeftToolStripPanel.Size = New System.Drawing.Size(0, 0)
		'
		'ContentPanel
		'
		Me.ContentPanel.Size = New System.Drawing.Size(566, 361)
		'
		'PrintDialog1
		'
		Me.PrintDialog1.UseEXDialog = True
		'
		'tmrAnimation
		'
		Me.tmrAnimation.Interval = 30
		'
		'FlowLayoutPanel1
		'
		Me.FlowLayoutPanel1.AutoSize = True
		Me.FlowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control
		Me.FlowLayoutPanel1.Controls.Add(Me.MainMenu1)
		Me.FlowLayoutPanel1.Controls.Add(Me.Toolbar1)
		Me.FlowLayoutPanel1.Controls.Add(Me.toolbarModeler)
		Me.FlowLayoutPanel1.Controls.Add(Me.toolbarPost)
		Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
		Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
		Me.FlowLayoutPanel1.Size = New System.Drawing.Size(949, 75)
		Me.FlowLayoutPanel1.TabIndex = 1
		'
		'mnuRayleighDampingInMaterialProperties
		'
		Me.mnuRayleighDampingInMaterialProperties.Name = "mnuRayleighDampingInMaterialProperties"
		Me.mnuRayleighDampingInMaterialProperties.Size = New System.Drawing.Size(375, 22)
		Me.mnuRayleighDampingInMaterialProperties.Text = "Rayleigh damping in material properties"
		'
		'frmModel
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(949, 549)
		Me.Controls.Add(Me.SplitContainer1)
		Me.Controls.Add(Me.FlowLayoutPanel1)
		Me.Controls.Add(Me.StatusStrip1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(168, 250)
		Me.Name = "frmModel"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Bridador"
		Me.ToolTip1.SetToolTip(Me, "Table")
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.toolbarModeler.ResumeLayout(False)
		Me.toolbarModeler.PerformLayout()
		Me.StatusStrip1.ResumeLayout(False)
		Me.StatusStrip1.PerformLayout()
		Me.Toolbar1.ResumeLayout(False)
		Me.Toolbar1.PerformLayout()
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		Me.SplitContainer1.ResumeLayout(False)
		Me.spltGraphicAndTime.Panel1.ResumeLayout(False)
		Me.spltGraphicAndTime.Panel2.ResumeLayout(False)
		Me.spltGraphicAndTime.ResumeLayout(False)
		Me.pnlRender.ResumeLayout(False)
		Me.pnlRender.PerformLayout()
		Me.toolQuickAccess.ResumeLayout(False)
		Me.toolQuickAccess.PerformLayout()
		Me.mnuTimeBarPlayButton.ResumeLayout(False)
		Me.toolbarPost.ResumeLayout(False)
		Me.toolbarPost.PerformLayout()
		Me.FlowLayoutPanel1.ResumeLayout(False)
		Me.FlowLayoutPanel1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
