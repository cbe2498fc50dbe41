Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        IsInitializing = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        IsInitializing = False
        TabEnterHandlers = New List(Of EventHandler)
    End Sub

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu1 = New MenuStripDontEat()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Toolbar1 = New ToolStripDontEat()
        Me.ToolBarSelectMethod = New ToolStripDontEat()
        Me.toolbarModeler = New ToolStripDontEat()
        Me.toolbarPost = New ToolStripDontEat()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblMouseCoordinates = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.CuttingPlaneScrollBar = New ToolStripScrollBar()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabConfigurations = New System.Windows.Forms.TabControl()
        Me.mnuConfigurationTab = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.PnlDpiBugBodgeRight = New System.Windows.Forms.Panel()
        Me.PnlDpiBugBodgeBottom = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.splitOutlineAndProgress = New System.Windows.Forms.SplitContainer()
        Me.tvManager = New CodersLab.Windows.Controls.TreeView()
        Me.tvManagerImages = New System.Windows.Forms.ImageList(Me.components)
        Me.lblSolverStatus = New System.Windows.Forms.Label()
        Me.cmdSolverCancel = New System.Windows.Forms.Button()
        Me.cmdOutputMessages = New System.Windows.Forms.Button()
        Me.lblSolverSize = New System.Windows.Forms.Label()
        Me.spltGraphicAndTime = New System.Windows.Forms.SplitContainer()
        Me.pnlRender = New System.Windows.Forms.Panel()
        Me.toolBarSelectionMode = New ToolStripDontEat()
        Me.cmdExitOpenCracks = New System.Windows.Forms.Button()
        Me.CmdCloseMaxMin = New System.Windows.Forms.Button()
        Me.LblEdgeAngle = New System.Windows.Forms.Label()
        Me.TrkEdgeAngle = New System.Windows.Forms.TrackBar()
        Me.TrkExplode = New System.Windows.Forms.TrackBar()
        Me.TableLayoutPanelDpiBugBodgeTimeline = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdPlayPause = New System.Windows.Forms.Button()
        Me.cmdPlayMenu = New System.Windows.Forms.Button()
        Me.PnlDpiBugBodgeTimeline = New System.Windows.Forms.Panel()
        Me.cmdTimeCursor = New System.Windows.Forms.Button()
        Me.graphTime = New ZedGraph.ZedGraphControl()
        Me.mnuTimeBarPlayButton = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog()
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.tmrAnimation = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.bgwFormPreloader = New System.ComponentModel.BackgroundWorker()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuImportFromLibrary = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIgnoreUnvUnits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPageSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteElementsAndRetainNodes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSelectNodesByNumber = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNodesByFormulaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectElementsByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInvertSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSelectRectangle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectCircle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectPaint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdgeDetectingSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectNodes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectFaces = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectElements = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuXY = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuYX = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZY = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuYZ = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZX = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuXZ = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIsometric = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepaerator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFitToScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPerspective = New System.Windows.Forms.ToolStripMenuItem()
        Me.SavedViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowLoadsAndConstraints = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowNodeAndElementNumbers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowNodeNumbersMainMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementNumbersMainMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowBothNumbersMainMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementAxes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementThickness = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementSurfaces = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementEdges = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowModelEdges = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOpenCracks = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuExplodedView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMeshTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCreate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuElement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCurveGenerator = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuQuickQuad = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuQuickHex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolution = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTapeMeasure = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSurfaceArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVolume = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMass = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuCenterOfMass = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectDuplicateElementsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuScripts = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScriptEndSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLabs = New System.Windows.Forms.ToolStripMenuItem()
        Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FEMasterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GalnelinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreservefrdNodeNumberingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Mnu2DBeamAndTrussElements = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtraCCXBeamFeaturesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RotateElementNodesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSplitStepAssembly = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuManualSpanish = New System.Windows.Forms.ToolStripMenuItem()
        Me.APIReferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHomepage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProductActivation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnNew = New System.Windows.Forms.ToolStripButton()
        Me.BtnOpen = New System.Windows.Forms.ToolStripButton()
        Me.BtnSave = New System.Windows.Forms.ToolStripButton()
        Me.BtnUndo = New System.Windows.Forms.ToolStripButton()
        Me.BtnRedo = New System.Windows.Forms.ToolStripButton()
        Me.btnSolveSingle = New System.Windows.Forms.ToolStripButton()
        Me.mnuToolBarSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnFitToScreen = New System.Windows.Forms.ToolStripButton()
        Me.btnTapeMeasure = New System.Windows.Forms.ToolStripButton()
        Me.mnuToolBarSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnShowLoads = New System.Windows.Forms.ToolStripButton()
        Me.btnNodeElementNumbers = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuShowNodeNumbers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowElementNumbers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowBothNumbers = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnElementAxes = New System.Windows.Forms.ToolStripButton()
        Me.btnThickShells = New System.Windows.Forms.ToolStripButton()
        Me.btnHiddenLine = New System.Windows.Forms.ToolStripButton()
        Me.btnWireFrame = New System.Windows.Forms.ToolStripButton()
        Me.btnModelEdges = New System.Windows.Forms.ToolStripButton()
        Me.btnViewXY = New System.Windows.Forms.ToolStripButton()
        Me.btnViewYX = New System.Windows.Forms.ToolStripButton()
        Me.btnViewZY = New System.Windows.Forms.ToolStripButton()
        Me.btnViewYZ = New System.Windows.Forms.ToolStripButton()
        Me.btnViewZX = New System.Windows.Forms.ToolStripButton()
        Me.btnViewXZ = New System.Windows.Forms.ToolStripButton()
        Me.btnViewIsometric = New System.Windows.Forms.ToolStripButton()
        Me.BtnExplodedView = New System.Windows.Forms.ToolStripButton()
        Me.btnRectangleSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnCircleSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnPaintSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnEdgeDetectingSelection = New System.Windows.Forms.ToolStripButton()
        Me.BtnSelectNodes2 = New System.Windows.Forms.ToolStripButton()
        Me.BtnSelectFaces2 = New System.Windows.Forms.ToolStripButton()
        Me.BtnSelectElements2 = New System.Windows.Forms.ToolStripButton()
        Me.BtnNode = New System.Windows.Forms.ToolStripButton()
        Me.btnElement = New System.Windows.Forms.ToolStripButton()
        Me.btnQuickQuad = New System.Windows.Forms.ToolStripButton()
        Me.btnQuickHex = New System.Windows.Forms.ToolStripButton()
        Me.BtnDelete = New System.Windows.Forms.ToolStripButton()
        Me.BtnNodeProperties = New System.Windows.Forms.ToolStripButton()
        Me.BtnEditElements = New System.Windows.Forms.ToolStripButton()
        Me.mnuToolBarSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnCopyMove = New System.Windows.Forms.ToolStripButton()
        Me.BtnCopyRotate = New System.Windows.Forms.ToolStripButton()
        Me.BtnMirror = New System.Windows.Forms.ToolStripButton()
        Me.BtnScale = New System.Windows.Forms.ToolStripButton()
        Me.BtnProjectOntoSurface = New System.Windows.Forms.ToolStripButton()
        Me.btnExtrude = New System.Windows.Forms.ToolStripButton()
        Me.btnRevolve = New System.Windows.Forms.ToolStripButton()
        Me.btnSweep = New System.Windows.Forms.ToolStripButton()
        Me.btnMerge = New System.Windows.Forms.ToolStripButton()
        Me.btnInsertBetween = New System.Windows.Forms.ToolStripButton()
        Me.btnChangeShape = New System.Windows.Forms.ToolStripButton()
        Me.btnRefineX2 = New System.Windows.Forms.ToolStripButton()
        Me.btnUnrefine = New System.Windows.Forms.ToolStripButton()
        Me.btnDeformedView = New System.Windows.Forms.ToolStripButton()
        Me.btnDeformedViewOptions = New System.Windows.Forms.ToolStripButton()
        Me.btnUndeformedOutline = New System.Windows.Forms.ToolStripButton()
        Me.btnAnimate = New System.Windows.Forms.ToolStripSplitButton()
        Me.CycleTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveVideoToFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnStopAnimation = New System.Windows.Forms.ToolStripButton()
        Me.btnTable = New System.Windows.Forms.ToolStripButton()
        Me.btnSelectNodes = New System.Windows.Forms.ToolStripButton()
        Me.btnSelectFaces = New System.Windows.Forms.ToolStripButton()
        Me.btnSelectElements = New System.Windows.Forms.ToolStripButton()
        Me.mnuAnimationDuration = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveVideoToFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewConfigurationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRenameConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Toolbar1.SuspendLayout()
        Me.ToolBarSelectMethod.SuspendLayout()
        Me.toolbarModeler.SuspendLayout()
        Me.toolbarPost.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabConfigurations.SuspendLayout()
        Me.mnuConfigurationTab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.splitOutlineAndProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitOutlineAndProgress.Panel1.SuspendLayout()
        Me.splitOutlineAndProgress.Panel2.SuspendLayout()
        Me.splitOutlineAndProgress.SuspendLayout()
        CType(Me.spltGraphicAndTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltGraphicAndTime.Panel1.SuspendLayout()
        Me.spltGraphicAndTime.Panel2.SuspendLayout()
        Me.spltGraphicAndTime.SuspendLayout()
        Me.pnlRender.SuspendLayout()
        Me.toolBarSelectionMode.SuspendLayout()
        CType(Me.TrkEdgeAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrkExplode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelDpiBugBodgeTimeline.SuspendLayout()
        Me.PnlDpiBugBodgeTimeline.SuspendLayout()
        Me.mnuTimeBarPlayButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuMeshTools, Me.mnuCreate, Me.mnuSolution, Me.mnuTools, Me.mnuLabs, Me.mnuHelp})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(1008, 24)
        Me.MainMenu1.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuOpen, Me.mnuImport, Me.MnuImportFromLibrary, Me.mnuIgnoreUnvUnits, Me.mnuSave, Me.mnuSaveAs, Me.mnuSeparator1, Me.mnuPageSetup, Me.mnuPrint, Me.mnuSeparator2, Me.mnuExit, Me.mnuSeparator3})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuNew
        '
        Me.mnuNew.Image = My.Resources.Resources.FilePagePicture
        Me.mnuNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuNew.Size = New System.Drawing.Size(255, 22)
        Me.mnuNew.Text = "&New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Image = My.Resources.Resources.Folder
        Me.mnuOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOpen.Size = New System.Drawing.Size(255, 22)
        Me.mnuOpen.Text = "&Open..."
        '
        'mnuImport
        '
        Me.mnuImport.Name = "mnuImport"
        Me.mnuImport.Size = New System.Drawing.Size(255, 22)
        Me.mnuImport.Text = "&Import..."
        '
        'MnuImportFromLibrary
        '
        Me.MnuImportFromLibrary.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2})
        Me.MnuImportFromLibrary.Name = "MnuImportFromLibrary"
        Me.MnuImportFromLibrary.Size = New System.Drawing.Size(255, 22)
        Me.MnuImportFromLibrary.Text = "Import from library"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(255, 22)
        Me.ToolStripMenuItem2.Text = ""
        '
        'mnuIgnoreUnvUnits
        '
        Me.mnuIgnoreUnvUnits.Name = "mnuIgnoreUnvUnits"
        Me.mnuIgnoreUnvUnits.Size = New System.Drawing.Size(255, 22)
        Me.mnuIgnoreUnvUnits.Text = "Ignore UNV units"
        '
        'mnuSave
        '
        Me.mnuSave.Image = My.Resources.Resources.floppy_disk
        Me.mnuSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSave.Size = New System.Drawing.Size(255, 22)
        Me.mnuSave.Text = "&Save"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Size = New System.Drawing.Size(255, 22)
        Me.mnuSaveAs.Text = "Save &as..."
        '
        'mnuSeparator1
        '
        Me.mnuSeparator1.Name = "mnuSeparator1"
        Me.mnuSeparator1.Size = New System.Drawing.Size(255, 6)
        '
        'mnuPageSetup
        '
        Me.mnuPageSetup.Name = "mnuPageSetup"
        Me.mnuPageSetup.Size = New System.Drawing.Size(255, 22)
        Me.mnuPageSetup.Text = "Page &setup..."
        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuPrint.Size = New System.Drawing.Size(255, 22)
        Me.mnuPrint.Text = "&Print..."
        '
        'mnuSeparator2
        '
        Me.mnuSeparator2.Name = "mnuSeparator2"
        Me.mnuSeparator2.Size = New System.Drawing.Size(255, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(255, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuSeparator3
        '
        Me.mnuSeparator3.Name = "mnuSeparator3"
        Me.mnuSeparator3.Size = New System.Drawing.Size(255, 6)
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.mnuSeparator4, Me.mnuCopy, Me.mnuDelete, Me.mnuDeleteElementsAndRetainNodes, Me.mnuSeparator5, Me.mnuSelectNodesByNumber, Me.SelectNodesByFormulaToolStripMenuItem, Me.SelectElementsByToolStripMenuItem, Me.mnuInvertSelection, Me.mnuSelectAll, Me.mnuSeparator6, Me.mnuSelectRectangle, Me.mnuSelectCircle, Me.mnuSelectPaint, Me.mnuEdgeDetectingSelection, Me.mnuSelectNodes, Me.mnuSelectFaces, Me.mnuSelectElements})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Image = My.Resources.Resources.undo
        Me.mnuUndo.ImageTransparentColor = System.Drawing.Color.Silver
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuUndo.Size = New System.Drawing.Size(255, 22)
        Me.mnuUndo.Text = "&Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Image = My.Resources.Resources.redo
        Me.mnuRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuRedo.Size = New System.Drawing.Size(255, 22)
        Me.mnuRedo.Text = "&Redo"
        '
        'mnuSeparator4
        '
        Me.mnuSeparator4.Name = "mnuSeparator4"
        Me.mnuSeparator4.Size = New System.Drawing.Size(255, 6)
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(255, 22)
        Me.mnuCopy.Text = "&Copy image"
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = My.Resources.Resources.DeleteIcon
        Me.mnuDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.mnuDelete.Size = New System.Drawing.Size(255, 22)
        Me.mnuDelete.Text = "&Delete"
        '
        'mnuDeleteElementsAndRetainNodes
        '
        Me.mnuDeleteElementsAndRetainNodes.Name = "mnuDeleteElementsAndRetainNodes"
        Me.mnuDeleteElementsAndRetainNodes.Size = New System.Drawing.Size(255, 22)
        Me.mnuDeleteElementsAndRetainNodes.Text = "Delete elements and retain nodes"
        '
        'mnuSeparator5
        '
        Me.mnuSeparator5.Name = "mnuSeparator5"
        Me.mnuSeparator5.Size = New System.Drawing.Size(255, 6)
        '
        'mnuSelectNodesByNumber
        '
        Me.mnuSelectNodesByNumber.Name = "mnuSelectNodesByNumber"
        Me.mnuSelectNodesByNumber.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectNodesByNumber.Text = "Select nodes by &number..."
        '
        'SelectNodesByFormulaToolStripMenuItem
        '
        Me.SelectNodesByFormulaToolStripMenuItem.Name = "SelectNodesByFormulaToolStripMenuItem"
        Me.SelectNodesByFormulaToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SelectNodesByFormulaToolStripMenuItem.Text = "Select nodes by formula..."
        '
        'SelectElementsByToolStripMenuItem
        '
        Me.SelectElementsByToolStripMenuItem.Name = "SelectElementsByToolStripMenuItem"
        Me.SelectElementsByToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SelectElementsByToolStripMenuItem.Text = "Select elements by..."
        '
        'mnuInvertSelection
        '
        Me.mnuInvertSelection.Name = "mnuInvertSelection"
        Me.mnuInvertSelection.Size = New System.Drawing.Size(255, 22)
        Me.mnuInvertSelection.Text = "&Invert selection"
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectAll.Text = "Select &all"
        '
        'mnuSeparator6
        '
        Me.mnuSeparator6.Name = "mnuSeparator6"
        Me.mnuSeparator6.Size = New System.Drawing.Size(255, 6)
        '
        'mnuSelectRectangle
        '
        Me.mnuSelectRectangle.Image = My.Resources.Resources.SelectRectangle
        Me.mnuSelectRectangle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectRectangle.Name = "mnuSelectRectangle"
        Me.mnuSelectRectangle.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectRectangle.Text = "Rectangle selection"
        '
        'mnuSelectCircle
        '
        Me.mnuSelectCircle.Image = My.Resources.Resources.SelectCircle
        Me.mnuSelectCircle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectCircle.Name = "mnuSelectCircle"
        Me.mnuSelectCircle.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectCircle.Text = "Circle selection"
        '
        'mnuSelectPaint
        '
        Me.mnuSelectPaint.Image = My.Resources.Resources.SelectPaint
        Me.mnuSelectPaint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectPaint.Name = "mnuSelectPaint"
        Me.mnuSelectPaint.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectPaint.Text = "Paint selection"
        '
        'mnuEdgeDetectingSelection
        '
        Me.mnuEdgeDetectingSelection.Image = My.Resources.Resources.SelectToEdges
        Me.mnuEdgeDetectingSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuEdgeDetectingSelection.Name = "mnuEdgeDetectingSelection"
        Me.mnuEdgeDetectingSelection.Size = New System.Drawing.Size(255, 22)
        Me.mnuEdgeDetectingSelection.Text = "Edge detecting selection"
        '
        'mnuSelectNodes
        '
        Me.mnuSelectNodes.Image = My.Resources.Resources.selectNodes
        Me.mnuSelectNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectNodes.Name = "mnuSelectNodes"
        Me.mnuSelectNodes.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectNodes.Text = "Select &nodes"
        '
        'mnuSelectFaces
        '
        Me.mnuSelectFaces.Image = My.Resources.Resources.selectFaces
        Me.mnuSelectFaces.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectFaces.Name = "mnuSelectFaces"
        Me.mnuSelectFaces.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectFaces.Text = "Select &faces"
        '
        'mnuSelectElements
        '
        Me.mnuSelectElements.Image = My.Resources.Resources.selectElements
        Me.mnuSelectElements.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSelectElements.Name = "mnuSelectElements"
        Me.mnuSelectElements.Size = New System.Drawing.Size(255, 22)
        Me.mnuSelectElements.Text = "Select &elements"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuXY, Me.mnuYX, Me.mnuZY, Me.mnuYZ, Me.mnuZX, Me.mnuXZ, Me.mnuIsometric, Me.mnuSepaerator6, Me.mnuFitToScreen, Me.MnuPerspective, Me.SavedViewToolStripMenuItem, Me.mnuNewConfiguration, Me.ToolStripSeparator1, Me.mnuShowLoadsAndConstraints, Me.mnuShowNodeAndElementNumbers, Me.mnuShowElementAxes, Me.mnuShowElementThickness, Me.mnuShowElementSurfaces, Me.mnuShowElementEdges, Me.mnuShowModelEdges, Me.ToolStripSeparator2, Me.mnuOpenCracks, Me.MnuExplodedView})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(44, 20)
        Me.mnuView.Text = "&View"
        '
        'mnuXY
        '
        Me.mnuXY.Name = "mnuXY"
        Me.mnuXY.Size = New System.Drawing.Size(255, 22)
        Me.mnuXY.Text = "XY "
        '
        'mnuYX
        '
        Me.mnuYX.Name = "mnuYX"
        Me.mnuYX.Size = New System.Drawing.Size(255, 22)
        Me.mnuYX.Text = "YX "
        '
        'mnuZY
        '
        Me.mnuZY.Name = "mnuZY"
        Me.mnuZY.Size = New System.Drawing.Size(255, 22)
        Me.mnuZY.Text = "ZY "
        '
        'mnuYZ
        '
        Me.mnuYZ.Name = "mnuYZ"
        Me.mnuYZ.Size = New System.Drawing.Size(255, 22)
        Me.mnuYZ.Text = "YZ "
        '
        'mnuZX
        '
        Me.mnuZX.Name = "mnuZX"
        Me.mnuZX.Size = New System.Drawing.Size(255, 22)
        Me.mnuZX.Text = "ZX "
        '
        'mnuXZ
        '
        Me.mnuXZ.Name = "mnuXZ"
        Me.mnuXZ.Size = New System.Drawing.Size(255, 22)
        Me.mnuXZ.Text = "XZ "
        '
        'mnuIsometric
        '
        Me.mnuIsometric.Image = My.Resources.Resources.view3d
        Me.mnuIsometric.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuIsometric.Name = "mnuIsometric"
        Me.mnuIsometric.Size = New System.Drawing.Size(255, 22)
        Me.mnuIsometric.Text = "&Isometric"
        '
        'mnuSepaerator6
        '
        Me.mnuSepaerator6.Name = "mnuSepaerator6"
        Me.mnuSepaerator6.Size = New System.Drawing.Size(255, 6)
        '
        'mnuFitToScreen
        '
        Me.mnuFitToScreen.Image = My.Resources.Resources.ZoomFit
        Me.mnuFitToScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuFitToScreen.Name = "mnuFitToScreen"
        Me.mnuFitToScreen.Size = New System.Drawing.Size(255, 22)
        Me.mnuFitToScreen.Text = "&Fit to screen"
        '
        'MnuPerspective
        '
        Me.MnuPerspective.Name = "MnuPerspective"
        Me.MnuPerspective.Size = New System.Drawing.Size(255, 22)
        Me.MnuPerspective.Text = "Perspective"
        '
        'SavedViewToolStripMenuItem
        '
        Me.SavedViewToolStripMenuItem.Name = "SavedViewToolStripMenuItem"
        Me.SavedViewToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SavedViewToolStripMenuItem.Text = "Saved view"
        '
        'mnuNewConfiguration
        '
        Me.mnuNewConfiguration.Name = "mnuNewConfiguration"
        Me.mnuNewConfiguration.Size = New System.Drawing.Size(255, 22)
        Me.mnuNewConfiguration.Text = "New configuration"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(255, 6)
        '
        'mnuShowLoadsAndConstraints
        '
        Me.mnuShowLoadsAndConstraints.Image = My.Resources.Resources.LoadsVisibility
        Me.mnuShowLoadsAndConstraints.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowLoadsAndConstraints.Name = "mnuShowLoadsAndConstraints"
        Me.mnuShowLoadsAndConstraints.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowLoadsAndConstraints.Text = "Show loads and constraints"
        '
        'mnuShowNodeAndElementNumbers
        '
        Me.mnuShowNodeAndElementNumbers.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowNodeNumbersMainMenu, Me.mnuShowElementNumbersMainMenu, Me.mnuShowBothNumbersMainMenu})
        Me.mnuShowNodeAndElementNumbers.Image = My.Resources.Resources.NodeAndElementNumbers
        Me.mnuShowNodeAndElementNumbers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowNodeAndElementNumbers.Name = "mnuShowNodeAndElementNumbers"
        Me.mnuShowNodeAndElementNumbers.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowNodeAndElementNumbers.Text = "Show node and element numbers"
        '
        'mnuShowNodeNumbersMainMenu
        '
        Me.mnuShowNodeNumbersMainMenu.Image = My.Resources.Resources.NodeNumbers
        Me.mnuShowNodeNumbersMainMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowNodeNumbersMainMenu.Name = "mnuShowNodeNumbersMainMenu"
        Me.mnuShowNodeNumbersMainMenu.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowNodeNumbersMainMenu.Text = "Show node numbers"
        '
        'mnuShowElementNumbersMainMenu
        '
        Me.mnuShowElementNumbersMainMenu.Image = My.Resources.Resources.Element_numbers
        Me.mnuShowElementNumbersMainMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementNumbersMainMenu.Name = "mnuShowElementNumbersMainMenu"
        Me.mnuShowElementNumbersMainMenu.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementNumbersMainMenu.Text = "Show element numbers"
        '
        'mnuShowBothNumbersMainMenu
        '
        Me.mnuShowBothNumbersMainMenu.Image = My.Resources.Resources.NodeAndElementNumbers
        Me.mnuShowBothNumbersMainMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowBothNumbersMainMenu.Name = "mnuShowBothNumbersMainMenu"
        Me.mnuShowBothNumbersMainMenu.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowBothNumbersMainMenu.Text = "Show node and element numbers"
        '
        'mnuShowElementAxes
        '
        Me.mnuShowElementAxes.Image = My.Resources.Resources.element_axes
        Me.mnuShowElementAxes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementAxes.Name = "mnuShowElementAxes"
        Me.mnuShowElementAxes.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementAxes.Text = "Show element axes"
        '
        'mnuShowElementThickness
        '
        Me.mnuShowElementThickness.Image = My.Resources.Resources.ThickShells
        Me.mnuShowElementThickness.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementThickness.Name = "mnuShowElementThickness"
        Me.mnuShowElementThickness.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementThickness.Text = "Show thickness"
        '
        'mnuShowElementSurfaces
        '
        Me.mnuShowElementSurfaces.Image = My.Resources.Resources.ShowSurfaces
        Me.mnuShowElementSurfaces.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementSurfaces.Name = "mnuShowElementSurfaces"
        Me.mnuShowElementSurfaces.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementSurfaces.Text = "Show element surfaces"
        '
        'mnuShowElementEdges
        '
        Me.mnuShowElementEdges.Image = My.Resources.Resources.Wireframe
        Me.mnuShowElementEdges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementEdges.Name = "mnuShowElementEdges"
        Me.mnuShowElementEdges.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementEdges.Text = "Show element edges"
        '
        'mnuShowModelEdges
        '
        Me.mnuShowModelEdges.Image = My.Resources.Resources.ModelEdges
        Me.mnuShowModelEdges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowModelEdges.Name = "mnuShowModelEdges"
        Me.mnuShowModelEdges.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowModelEdges.Text = "Show model edges"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(255, 6)
        '
        'mnuOpenCracks
        '
        Me.mnuOpenCracks.Name = "mnuOpenCracks"
        Me.mnuOpenCracks.Size = New System.Drawing.Size(255, 22)
        Me.mnuOpenCracks.Text = "Open cracks"
        '
        'MnuExplodedView
        '
        Me.MnuExplodedView.Image = My.Resources.Resources.ExplodedView
        Me.MnuExplodedView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MnuExplodedView.Name = "MnuExplodedView"
        Me.MnuExplodedView.Size = New System.Drawing.Size(255, 22)
        Me.MnuExplodedView.Text = "Exploded view"
        '
        'mnuMeshTools
        '
        Me.mnuMeshTools.Name = "mnuMeshTools"
        Me.mnuMeshTools.Size = New System.Drawing.Size(77, 20)
        Me.mnuMeshTools.Text = "&Mesh tools"
        '
        'mnuCreate
        '
        Me.mnuCreate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNode, Me.mnuElement, Me.mnuCurveGenerator, Me.PlateToolStripMenuItem, Me.mnuSeparator7, Me.mnuQuickQuad, Me.mnuQuickHex})
        Me.mnuCreate.Name = "mnuCreate"
        Me.mnuCreate.Size = New System.Drawing.Size(53, 20)
        Me.mnuCreate.Text = "&Create"
        '
        'mnuNode
        '
        Me.mnuNode.Image = My.Resources.Resources.NewNode
        Me.mnuNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuNode.Name = "mnuNode"
        Me.mnuNode.Size = New System.Drawing.Size(255, 22)
        Me.mnuNode.Text = "&Node..."
        '
        'mnuElement
        '
        Me.mnuElement.Image = My.Resources.Resources.NewElement
        Me.mnuElement.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuElement.Name = "mnuElement"
        Me.mnuElement.Size = New System.Drawing.Size(255, 22)
        Me.mnuElement.Text = "&Element..."
        '
        'mnuCurveGenerator
        '
        Me.mnuCurveGenerator.Image = My.Resources.Resources.CurveGen
        Me.mnuCurveGenerator.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuCurveGenerator.Name = "mnuCurveGenerator"
        Me.mnuCurveGenerator.Size = New System.Drawing.Size(255, 22)
        Me.mnuCurveGenerator.Text = "&Curve generator..."
        '
        'PlateToolStripMenuItem
        '
        Me.PlateToolStripMenuItem.Name = "PlateToolStripMenuItem"
        Me.PlateToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.PlateToolStripMenuItem.Text = "&Plate..."
        '
        'mnuSeparator7
        '
        Me.mnuSeparator7.Name = "mnuSeparator7"
        Me.mnuSeparator7.Size = New System.Drawing.Size(255, 6)
        '
        'mnuQuickQuad
        '
        Me.mnuQuickQuad.Image = My.Resources.Resources.quickquad
        Me.mnuQuickQuad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuQuickQuad.Name = "mnuQuickQuad"
        Me.mnuQuickQuad.Size = New System.Drawing.Size(255, 22)
        Me.mnuQuickQuad.Text = "Quick &quad"
        '
        'mnuQuickHex
        '
        Me.mnuQuickHex.Image = My.Resources.Resources.quickhex
        Me.mnuQuickHex.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuQuickHex.Name = "mnuQuickHex"
        Me.mnuQuickHex.Size = New System.Drawing.Size(255, 22)
        Me.mnuQuickHex.Text = "Quick &hex"
        '
        'mnuSolution
        '
        Me.mnuSolution.Name = "mnuSolution"
        Me.mnuSolution.Size = New System.Drawing.Size(63, 20)
        Me.mnuSolution.Text = "&Solution"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTapeMeasure, Me.mnuSurfaceArea, Me.mnuVolume, Me.mnuMass, Me.MnuCenterOfMass, Me.SelectDuplicateElementsToolStripMenuItem, Me.ToolStripSeparator3, Me.MnuScripts, Me.ScriptEndSeparator, Me.OptionsToolStripMenuItem})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(46, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuTapeMeasure
        '
        Me.mnuTapeMeasure.Image = My.Resources.Resources.TapeMeasureBright16x16
        Me.mnuTapeMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuTapeMeasure.Name = "mnuTapeMeasure"
        Me.mnuTapeMeasure.Size = New System.Drawing.Size(255, 22)
        Me.mnuTapeMeasure.Text = "&Tape measure"
        '
        'mnuSurfaceArea
        '
        Me.mnuSurfaceArea.Image = My.Resources.Resources.integralsurface
        Me.mnuSurfaceArea.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSurfaceArea.Name = "mnuSurfaceArea"
        Me.mnuSurfaceArea.Size = New System.Drawing.Size(255, 22)
        Me.mnuSurfaceArea.Text = "Surface &area"
        '
        'mnuVolume
        '
        Me.mnuVolume.Image = My.Resources.Resources.integralvolume
        Me.mnuVolume.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuVolume.Name = "mnuVolume"
        Me.mnuVolume.Size = New System.Drawing.Size(255, 22)
        Me.mnuVolume.Text = "&Volume"
        '
        'mnuMass
        '
        Me.mnuMass.Image = My.Resources.Resources.mass
        Me.mnuMass.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuMass.Name = "mnuMass"
        Me.mnuMass.Size = New System.Drawing.Size(255, 22)
        Me.mnuMass.Text = "&Mass"
        '
        'MnuCenterOfMass
        '
        Me.MnuCenterOfMass.Name = "MnuCenterOfMass"
        Me.MnuCenterOfMass.Size = New System.Drawing.Size(255, 22)
        Me.MnuCenterOfMass.Text = "Center of mass"
        '
        'SelectDuplicateElementsToolStripMenuItem
        '
        Me.SelectDuplicateElementsToolStripMenuItem.Name = "SelectDuplicateElementsToolStripMenuItem"
        Me.SelectDuplicateElementsToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SelectDuplicateElementsToolStripMenuItem.Text = "Select duplicate elements"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(255, 6)
        '
        'MnuScripts
        '
        Me.MnuScripts.Image = My.Resources.Resources.python_logo
        Me.MnuScripts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MnuScripts.Name = "MnuScripts"
        Me.MnuScripts.Size = New System.Drawing.Size(255, 22)
        Me.MnuScripts.Text = "&Scripts..."
        '
        'ScriptEndSeparator
        '
        Me.ScriptEndSeparator.Name = "ScriptEndSeparator"
        Me.ScriptEndSeparator.Size = New System.Drawing.Size(255, 6)
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Image = My.Resources.Resources.GearOutline16x16
        Me.OptionsToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.OptionsToolStripMenuItem.Text = "&Options..."
        '
        'mnuLabs
        '
        Me.mnuLabs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem, Me.FEMasterToolStripMenuItem, Me.GalnelinToolStripMenuItem, Me.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem, Me.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem, Me.PreservefrdNodeNumberingToolStripMenuItem, Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem, Me.Mnu2DBeamAndTrussElements, Me.ExtraCCXBeamFeaturesToolStripMenuItem, Me.RotateElementNodesToolStripMenuItem, Me.MnuSplitStepAssembly})
        Me.mnuLabs.Name = "mnuLabs"
        Me.mnuLabs.Size = New System.Drawing.Size(43, 20)
        Me.mnuLabs.Text = "&Labs"
        Me.mnuLabs.Visible = False
        '
        'CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem
        '
        Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem.Name = "CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem"
        Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem.Text = "Caution: these options are experimental and may be unreliable or removed from future versions"
        Me.CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem.Enabled = False
        '
        'FEMasterToolStripMenuItem
        '
        Me.FEMasterToolStripMenuItem.Name = "FEMasterToolStripMenuItem"
        Me.FEMasterToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.FEMasterToolStripMenuItem.Text = "FEMaster"
        '
        'GalnelinToolStripMenuItem
        '
        Me.GalnelinToolStripMenuItem.Name = "GalnelinToolStripMenuItem"
        Me.GalnelinToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.GalnelinToolStripMenuItem.Text = "Galnelin"
        '
        'COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem
        '
        Me.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem.Name = "COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem"
        Me.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem.Text = "COUPLING options in node-surface coupling"
        '
        'ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem
        '
        Me.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem.Name = "ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem"
        Me.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem.Text = "Complex displacement animation for cyclic symmetry (CCX)"
        '
        'PreservefrdNodeNumberingToolStripMenuItem
        '
        Me.PreservefrdNodeNumberingToolStripMenuItem.Name = "PreservefrdNodeNumberingToolStripMenuItem"
        Me.PreservefrdNodeNumberingToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.PreservefrdNodeNumberingToolStripMenuItem.Text = "Preserve .frd node numbering"
        '
        'InitialDisplacementsForModeSuperpositionToolStripMenuItem
        '
        Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem.Name = "InitialDisplacementsForModeSuperpositionToolStripMenuItem"
        Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem.Text = "Initial displacements for mode superposition"
        '
        'Mnu2DBeamAndTrussElements
        '
        Me.Mnu2DBeamAndTrussElements.Name = "Mnu2DBeamAndTrussElements"
        Me.Mnu2DBeamAndTrussElements.Size = New System.Drawing.Size(255, 22)
        Me.Mnu2DBeamAndTrussElements.Text = "2D beam and truss elements"
        '
        'ExtraCCXBeamFeaturesToolStripMenuItem
        '
        Me.ExtraCCXBeamFeaturesToolStripMenuItem.Name = "ExtraCCXBeamFeaturesToolStripMenuItem"
        Me.ExtraCCXBeamFeaturesToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.ExtraCCXBeamFeaturesToolStripMenuItem.Text = "Extra CCX beam features"
        '
        'RotateElementNodesToolStripMenuItem
        '
        Me.RotateElementNodesToolStripMenuItem.Name = "RotateElementNodesToolStripMenuItem"
        Me.RotateElementNodesToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.RotateElementNodesToolStripMenuItem.Text = "Rotate element nodes"
        '
        'MnuSplitStepAssembly
        '
        Me.MnuSplitStepAssembly.Name = "MnuSplitStepAssembly"
        Me.MnuSplitStepAssembly.Size = New System.Drawing.Size(255, 22)
        Me.MnuSplitStepAssembly.Text = "Split STEP assembly..."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuManual, Me.MnuManualSpanish, Me.APIReferenceToolStripMenuItem, Me.mnuHomepage, Me.mnuProductActivation, Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuManual
        '
        Me.mnuManual.Name = "mnuManual"
        Me.mnuManual.Size = New System.Drawing.Size(255, 22)
        Me.mnuManual.Text = "&Manual"
        '
        'MnuManualSpanish
        '
        Me.MnuManualSpanish.Name = "MnuManualSpanish"
        Me.MnuManualSpanish.Size = New System.Drawing.Size(255, 22)
        Me.MnuManualSpanish.Text = "Manual (Spanish)"
        '
        'APIReferenceToolStripMenuItem
        '
        Me.APIReferenceToolStripMenuItem.Name = "APIReferenceToolStripMenuItem"
        Me.APIReferenceToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.APIReferenceToolStripMenuItem.Text = "API reference"
        '
        'mnuHomepage
        '
        Me.mnuHomepage.Name = "mnuHomepage"
        Me.mnuHomepage.Size = New System.Drawing.Size(255, 22)
        Me.mnuHomepage.Text = "&Homepage"
        '
        'mnuProductActivation
        '
        Me.mnuProductActivation.Name = "mnuProductActivation"
        Me.mnuProductActivation.Size = New System.Drawing.Size(255, 22)
        Me.mnuProductActivation.Text = "Product &activation..."
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(255, 22)
        Me.mnuAbout.Text = "&About"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.Toolbar1)
        Me.FlowLayoutPanel1.Controls.Add(Me.ToolBarSelectMethod)
        Me.FlowLayoutPanel1.Controls.Add(Me.toolbarModeler)
        Me.FlowLayoutPanel1.Controls.Add(Me.toolbarPost)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 24)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(1008, 50)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'Toolbar1
        '
        Me.Toolbar1.Dock = System.Windows.Forms.DockStyle.None
        Me.Toolbar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnNew, Me.BtnOpen, Me.BtnSave, Me.BtnUndo, Me.BtnRedo, Me.btnSolveSingle, Me.mnuToolBarSeparator1, Me.btnFitToScreen, Me.btnTapeMeasure, Me.mnuToolBarSeparator2, Me.btnShowLoads, Me.btnNodeElementNumbers, Me.btnElementAxes, Me.btnThickShells, Me.btnHiddenLine, Me.btnWireFrame, Me.btnModelEdges, Me.btnViewXY, Me.btnViewYX, Me.btnViewZY, Me.btnViewYZ, Me.btnViewZX, Me.btnViewXZ, Me.btnViewIsometric, Me.BtnExplodedView})
        Me.Toolbar1.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar1.Name = "Toolbar1"
        Me.Toolbar1.Size = New System.Drawing.Size(560, 25)
        Me.Toolbar1.TabIndex = 0
        '
        'BtnNew
        '
        Me.BtnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnNew.Image = My.Resources.Resources.FilePagePicture
        Me.BtnNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Size = New System.Drawing.Size(23, 22)
        Me.BtnNew.Text = "New"
        '
        'BtnOpen
        '
        Me.BtnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnOpen.Image = My.Resources.Resources.Folder
        Me.BtnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnOpen.Name = "BtnOpen"
        Me.BtnOpen.Size = New System.Drawing.Size(23, 22)
        Me.BtnOpen.Text = "Open"
        '
        'BtnSave
        '
        Me.BtnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSave.Image = My.Resources.Resources.floppy_disk
        Me.BtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(23, 22)
        Me.BtnSave.Text = "Save"
        '
        'BtnUndo
        '
        Me.BtnUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnUndo.Image = My.Resources.Resources.undo
        Me.BtnUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnUndo.Name = "BtnUndo"
        Me.BtnUndo.Size = New System.Drawing.Size(23, 22)
        Me.BtnUndo.Text = "Undo"
        '
        'BtnRedo
        '
        Me.BtnRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnRedo.Image = My.Resources.Resources.redo
        Me.BtnRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnRedo.Name = "BtnRedo"
        Me.BtnRedo.Size = New System.Drawing.Size(23, 22)
        Me.BtnRedo.Text = "Redo"
        '
        'btnSolveSingle
        '
        Me.btnSolveSingle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSolveSingle.Image = My.Resources.Resources.EqualsIcon
        Me.btnSolveSingle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSolveSingle.Name = "btnSolveSingle"
        Me.btnSolveSingle.Size = New System.Drawing.Size(23, 22)
        Me.btnSolveSingle.Text = "Solve"
        '
        'mnuToolBarSeparator1
        '
        Me.mnuToolBarSeparator1.Name = "mnuToolBarSeparator1"
        Me.mnuToolBarSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnFitToScreen
        '
        Me.btnFitToScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFitToScreen.Image = My.Resources.Resources.ZoomFit
        Me.btnFitToScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFitToScreen.Name = "btnFitToScreen"
        Me.btnFitToScreen.Size = New System.Drawing.Size(23, 22)
        Me.btnFitToScreen.Text = "Fit to screen"
        '
        'btnTapeMeasure
        '
        Me.btnTapeMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTapeMeasure.Image = My.Resources.Resources.TapeMeasureBright16x16
        Me.btnTapeMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTapeMeasure.Name = "btnTapeMeasure"
        Me.btnTapeMeasure.Size = New System.Drawing.Size(23, 22)
        Me.btnTapeMeasure.Text = "Tape measure"
        '
        'mnuToolBarSeparator2
        '
        Me.mnuToolBarSeparator2.Name = "mnuToolBarSeparator2"
        Me.mnuToolBarSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnShowLoads
        '
        Me.btnShowLoads.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowLoads.Image = My.Resources.Resources.LoadsVisibility
        Me.btnShowLoads.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowLoads.Name = "btnShowLoads"
        Me.btnShowLoads.Size = New System.Drawing.Size(23, 22)
        Me.btnShowLoads.Text = "Show loads and constraints"
        '
        'btnNodeElementNumbers
        '
        Me.btnNodeElementNumbers.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowNodeNumbers, Me.mnuShowElementNumbers, Me.mnuShowBothNumbers})
        Me.btnNodeElementNumbers.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNodeElementNumbers.Image = My.Resources.Resources.NodeAndElementNumbers
        Me.btnNodeElementNumbers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNodeElementNumbers.Name = "btnNodeElementNumbers"
        Me.btnNodeElementNumbers.Size = New System.Drawing.Size(32, 22)
        Me.btnNodeElementNumbers.Text = "Show node and element numbers"
        '
        'mnuShowNodeNumbers
        '
        Me.mnuShowNodeNumbers.Image = My.Resources.Resources.NodeNumbers
        Me.mnuShowNodeNumbers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowNodeNumbers.Name = "mnuShowNodeNumbers"
        Me.mnuShowNodeNumbers.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowNodeNumbers.Text = "Show node numbers"
        '
        'mnuShowElementNumbers
        '
        Me.mnuShowElementNumbers.Image = My.Resources.Resources.Element_numbers
        Me.mnuShowElementNumbers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowElementNumbers.Name = "mnuShowElementNumbers"
        Me.mnuShowElementNumbers.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowElementNumbers.Text = "Show element numbers"
        '
        'mnuShowBothNumbers
        '
        Me.mnuShowBothNumbers.Image = My.Resources.Resources.NodeAndElementNumbers
        Me.mnuShowBothNumbers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuShowBothNumbers.Name = "mnuShowBothNumbers"
        Me.mnuShowBothNumbers.Size = New System.Drawing.Size(255, 22)
        Me.mnuShowBothNumbers.Text = "Show node and element numbers"
        '
        'btnElementAxes
        '
        Me.btnElementAxes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnElementAxes.Image = My.Resources.Resources.element_axes
        Me.btnElementAxes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnElementAxes.Name = "btnElementAxes"
        Me.btnElementAxes.Size = New System.Drawing.Size(23, 22)
        Me.btnElementAxes.Text = "Show element axes"
        '
        'btnThickShells
        '
        Me.btnThickShells.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnThickShells.Image = My.Resources.Resources.ThickShells
        Me.btnThickShells.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnThickShells.Name = "btnThickShells"
        Me.btnThickShells.Size = New System.Drawing.Size(23, 22)
        Me.btnThickShells.Text = "Show thickness"
        '
        'btnHiddenLine
        '
        Me.btnHiddenLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHiddenLine.Image = My.Resources.Resources.ShowSurfaces
        Me.btnHiddenLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHiddenLine.Name = "btnHiddenLine"
        Me.btnHiddenLine.Size = New System.Drawing.Size(23, 22)
        Me.btnHiddenLine.Text = "Show element surfaces"
        '
        'btnWireFrame
        '
        Me.btnWireFrame.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnWireFrame.Image = My.Resources.Resources.Wireframe
        Me.btnWireFrame.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnWireFrame.Name = "btnWireFrame"
        Me.btnWireFrame.Size = New System.Drawing.Size(23, 22)
        Me.btnWireFrame.Text = "Show element edges"
        '
        'btnModelEdges
        '
        Me.btnModelEdges.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnModelEdges.Image = My.Resources.Resources.ModelEdges
        Me.btnModelEdges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnModelEdges.Name = "btnModelEdges"
        Me.btnModelEdges.Size = New System.Drawing.Size(23, 22)
        Me.btnModelEdges.Text = "Show model edges"
        '
        'btnViewXY
        '
        Me.btnViewXY.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewXY.Name = "btnViewXY"
        Me.btnViewXY.Size = New System.Drawing.Size(23, 22)
        Me.btnViewXY.Text = "XY"
        '
        'btnViewYX
        '
        Me.btnViewYX.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewYX.Name = "btnViewYX"
        Me.btnViewYX.Size = New System.Drawing.Size(23, 22)
        Me.btnViewYX.Text = "YX"
        '
        'btnViewZY
        '
        Me.btnViewZY.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewZY.Name = "btnViewZY"
        Me.btnViewZY.Size = New System.Drawing.Size(23, 22)
        Me.btnViewZY.Text = "ZY"
        '
        'btnViewYZ
        '
        Me.btnViewYZ.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewYZ.Name = "btnViewYZ"
        Me.btnViewYZ.Size = New System.Drawing.Size(23, 22)
        Me.btnViewYZ.Text = "YZ"
        '
        'btnViewZX
        '
        Me.btnViewZX.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewZX.Name = "btnViewZX"
        Me.btnViewZX.Size = New System.Drawing.Size(23, 22)
        Me.btnViewZX.Text = "ZX"
        '
        'btnViewXZ
        '
        Me.btnViewXZ.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewXZ.Name = "btnViewXZ"
        Me.btnViewXZ.Size = New System.Drawing.Size(23, 22)
        Me.btnViewXZ.Text = "XZ"
        '
        'btnViewIsometric
        '
        Me.btnViewIsometric.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewIsometric.Image = My.Resources.Resources.view3d
        Me.btnViewIsometric.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewIsometric.Name = "btnViewIsometric"
        Me.btnViewIsometric.Size = New System.Drawing.Size(23, 22)
        Me.btnViewIsometric.Text = "Isometric"
        '
        'BtnExplodedView
        '
        Me.BtnExplodedView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnExplodedView.Image = My.Resources.Resources.ExplodedView
        Me.BtnExplodedView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnExplodedView.Name = "BtnExplodedView"
        Me.BtnExplodedView.Size = New System.Drawing.Size(23, 22)
        Me.BtnExplodedView.Text = "Exploded view"
        '
        'ToolBarSelectMethod
        '
        Me.ToolBarSelectMethod.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBarSelectMethod.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBarSelectMethod.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRectangleSelect, Me.btnCircleSelect, Me.btnPaintSelect, Me.btnEdgeDetectingSelection, Me.BtnSelectNodes2, Me.BtnSelectFaces2, Me.BtnSelectElements2})
        Me.ToolBarSelectMethod.Location = New System.Drawing.Point(560, 0)
        Me.ToolBarSelectMethod.Name = "ToolBarSelectMethod"
        Me.ToolBarSelectMethod.Size = New System.Drawing.Size(172, 25)
        Me.ToolBarSelectMethod.TabIndex = 1
        '
        'btnRectangleSelect
        '
        Me.btnRectangleSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRectangleSelect.Image = My.Resources.Resources.SelectRectangle
        Me.btnRectangleSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRectangleSelect.Name = "btnRectangleSelect"
        Me.btnRectangleSelect.Size = New System.Drawing.Size(23, 22)
        Me.btnRectangleSelect.Text = "Rectangle selection"
        '
        'btnCircleSelect
        '
        Me.btnCircleSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCircleSelect.Image = My.Resources.Resources.SelectCircle
        Me.btnCircleSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCircleSelect.Name = "btnCircleSelect"
        Me.btnCircleSelect.Size = New System.Drawing.Size(23, 22)
        Me.btnCircleSelect.Text = "Circle selection"
        '
        'btnPaintSelect
        '
        Me.btnPaintSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPaintSelect.Image = My.Resources.Resources.SelectPaint
        Me.btnPaintSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPaintSelect.Name = "btnPaintSelect"
        Me.btnPaintSelect.Size = New System.Drawing.Size(23, 22)
        Me.btnPaintSelect.Text = "Paint selection"
        '
        'btnEdgeDetectingSelection
        '
        Me.btnEdgeDetectingSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEdgeDetectingSelection.Image = My.Resources.Resources.SelectToEdges
        Me.btnEdgeDetectingSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEdgeDetectingSelection.Name = "btnEdgeDetectingSelection"
        Me.btnEdgeDetectingSelection.Size = New System.Drawing.Size(23, 22)
        Me.btnEdgeDetectingSelection.Text = "Edge detecting selection"
        '
        'BtnSelectNodes2
        '
        Me.BtnSelectNodes2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSelectNodes2.Image = My.Resources.Resources.selectNodes
        Me.BtnSelectNodes2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelectNodes2.Name = "BtnSelectNodes2"
        Me.BtnSelectNodes2.Size = New System.Drawing.Size(23, 22)
        Me.BtnSelectNodes2.Text = "Select nodes"
        '
        'BtnSelectFaces2
        '
        Me.BtnSelectFaces2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSelectFaces2.Image = My.Resources.Resources.selectFaces
        Me.BtnSelectFaces2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelectFaces2.Name = "BtnSelectFaces2"
        Me.BtnSelectFaces2.Size = New System.Drawing.Size(23, 22)
        Me.BtnSelectFaces2.Text = "Select faces"
        '
        'BtnSelectElements2
        '
        Me.BtnSelectElements2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSelectElements2.Image = My.Resources.Resources.selectElements
        Me.BtnSelectElements2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelectElements2.Name = "BtnSelectElements2"
        Me.BtnSelectElements2.Size = New System.Drawing.Size(23, 22)
        Me.BtnSelectElements2.Text = "Select elements"
        '
        'toolbarModeler
        '
        Me.toolbarModeler.Dock = System.Windows.Forms.DockStyle.None
        Me.toolbarModeler.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbarModeler.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnNode, Me.btnElement, Me.btnQuickQuad, Me.btnQuickHex, Me.BtnDelete, Me.BtnNodeProperties, Me.BtnEditElements, Me.mnuToolBarSeparator3, Me.BtnCopyMove, Me.BtnCopyRotate, Me.BtnMirror, Me.BtnScale, Me.BtnProjectOntoSurface, Me.btnExtrude, Me.btnRevolve, Me.btnSweep, Me.btnMerge, Me.btnInsertBetween, Me.btnChangeShape, Me.btnRefineX2, Me.btnUnrefine})
        Me.toolbarModeler.Location = New System.Drawing.Point(0, 25)
        Me.toolbarModeler.Name = "toolbarModeler"
        Me.toolbarModeler.Size = New System.Drawing.Size(480, 25)
        Me.toolbarModeler.TabIndex = 2
        '
        'BtnNode
        '
        Me.BtnNode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnNode.Image = My.Resources.Resources.NewNode
        Me.BtnNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnNode.Name = "BtnNode"
        Me.BtnNode.Size = New System.Drawing.Size(23, 22)
        Me.BtnNode.Text = "New node"
        '
        'btnElement
        '
        Me.btnElement.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnElement.Image = My.Resources.Resources.NewElement
        Me.btnElement.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnElement.Name = "btnElement"
        Me.btnElement.Size = New System.Drawing.Size(23, 22)
        Me.btnElement.Text = "New element"
        '
        'btnQuickQuad
        '
        Me.btnQuickQuad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnQuickQuad.Image = My.Resources.Resources.quickquad
        Me.btnQuickQuad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnQuickQuad.Name = "btnQuickQuad"
        Me.btnQuickQuad.Size = New System.Drawing.Size(23, 22)
        Me.btnQuickQuad.Text = "Quick quad"
        '
        'btnQuickHex
        '
        Me.btnQuickHex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnQuickHex.Image = My.Resources.Resources.quickhex
        Me.btnQuickHex.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnQuickHex.Name = "btnQuickHex"
        Me.btnQuickHex.Size = New System.Drawing.Size(23, 22)
        Me.btnQuickHex.Text = "Quick hex"
        '
        'BtnDelete
        '
        Me.BtnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnDelete.Image = My.Resources.Resources.DeleteIcon
        Me.BtnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(23, 22)
        Me.BtnDelete.Text = "Delete"
        '
        'BtnNodeProperties
        '
        Me.BtnNodeProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnNodeProperties.Image = My.Resources.Resources.node_properties
        Me.BtnNodeProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnNodeProperties.Name = "BtnNodeProperties"
        Me.BtnNodeProperties.Size = New System.Drawing.Size(23, 22)
        Me.BtnNodeProperties.Text = "Node coordinates"
        '
        'BtnEditElements
        '
        Me.BtnEditElements.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnEditElements.Image = My.Resources.Resources.element_properties
        Me.BtnEditElements.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnEditElements.Name = "BtnEditElements"
        Me.BtnEditElements.Size = New System.Drawing.Size(23, 22)
        Me.BtnEditElements.Text = "Element properties"
        '
        'mnuToolBarSeparator3
        '
        Me.mnuToolBarSeparator3.Name = "mnuToolBarSeparator3"
        Me.mnuToolBarSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'BtnCopyMove
        '
        Me.BtnCopyMove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnCopyMove.Image = My.Resources.Resources.Copy_and_move
        Me.BtnCopyMove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCopyMove.Name = "BtnCopyMove"
        Me.BtnCopyMove.Size = New System.Drawing.Size(23, 22)
        Me.BtnCopyMove.Text = "Move/copy"
        '
        'BtnCopyRotate
        '
        Me.BtnCopyRotate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnCopyRotate.Image = My.Resources.Resources.Copy_and_rotate
        Me.BtnCopyRotate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCopyRotate.Name = "BtnCopyRotate"
        Me.BtnCopyRotate.Size = New System.Drawing.Size(23, 22)
        Me.BtnCopyRotate.Text = "Rotate/copy"
        '
        'BtnMirror
        '
        Me.BtnMirror.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnMirror.Image = My.Resources.Resources.mirror
        Me.BtnMirror.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnMirror.Name = "BtnMirror"
        Me.BtnMirror.Size = New System.Drawing.Size(23, 22)
        Me.BtnMirror.Text = "Mirror/copy"
        '
        'BtnScale
        '
        Me.BtnScale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnScale.Image = My.Resources.Resources.scale
        Me.BtnScale.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnScale.Name = "BtnScale"
        Me.BtnScale.Size = New System.Drawing.Size(23, 22)
        Me.BtnScale.Text = "Scale/copy"
        '
        'BtnProjectOntoSurface
        '
        Me.BtnProjectOntoSurface.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnProjectOntoSurface.Image = My.Resources.Resources.project_onto_surface
        Me.BtnProjectOntoSurface.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnProjectOntoSurface.Name = "BtnProjectOntoSurface"
        Me.BtnProjectOntoSurface.Size = New System.Drawing.Size(23, 22)
        Me.BtnProjectOntoSurface.Text = "Project onto surface"
        '
        'btnExtrude
        '
        Me.btnExtrude.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExtrude.Image = My.Resources.Resources.extrude
        Me.btnExtrude.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExtrude.Name = "btnExtrude"
        Me.btnExtrude.Size = New System.Drawing.Size(23, 22)
        Me.btnExtrude.Text = "Extrude"
        '
        'btnRevolve
        '
        Me.btnRevolve.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRevolve.Image = My.Resources.Resources.Revolve
        Me.btnRevolve.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRevolve.Name = "btnRevolve"
        Me.btnRevolve.Size = New System.Drawing.Size(23, 22)
        Me.btnRevolve.Text = "Revolve"
        '
        'btnSweep
        '
        Me.btnSweep.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSweep.Image = My.Resources.Resources.SweepIcon
        Me.btnSweep.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSweep.Name = "btnSweep"
        Me.btnSweep.Size = New System.Drawing.Size(23, 22)
        Me.btnSweep.Text = "Sweep"
        '
        'btnMerge
        '
        Me.btnMerge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMerge.Image = My.Resources.Resources.nodes_merge
        Me.btnMerge.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMerge.Name = "btnMerge"
        Me.btnMerge.Size = New System.Drawing.Size(23, 22)
        Me.btnMerge.Text = "Merge nearby nodes"
        '
        'btnInsertBetween
        '
        Me.btnInsertBetween.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInsertBetween.Image = My.Resources.Resources.nodes_between
        Me.btnInsertBetween.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInsertBetween.Name = "btnInsertBetween"
        Me.btnInsertBetween.Size = New System.Drawing.Size(23, 22)
        Me.btnInsertBetween.Text = "Insert node between"
        '
        'btnChangeShape
        '
        Me.btnChangeShape.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnChangeShape.Image = My.Resources.Resources.ChangeType
        Me.btnChangeShape.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnChangeShape.Name = "btnChangeShape"
        Me.btnChangeShape.Size = New System.Drawing.Size(23, 22)
        Me.btnChangeShape.Text = "Change element shape"
        '
        'btnRefineX2
        '
        Me.btnRefineX2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefineX2.Image = My.Resources.Resources.Refine
        Me.btnRefineX2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefineX2.Name = "btnRefineX2"
        Me.btnRefineX2.Size = New System.Drawing.Size(23, 22)
        Me.btnRefineX2.Text = "Refine x2"
        '
        'btnUnrefine
        '
        Me.btnUnrefine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUnrefine.Image = My.Resources.Resources.unrefine
        Me.btnUnrefine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUnrefine.Name = "btnUnrefine"
        Me.btnUnrefine.Size = New System.Drawing.Size(23, 22)
        Me.btnUnrefine.Text = "Unrefine x2"
        '
        'toolbarPost
        '
        Me.toolbarPost.Dock = System.Windows.Forms.DockStyle.None
        Me.toolbarPost.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbarPost.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDeformedView, Me.btnDeformedViewOptions, Me.btnUndeformedOutline, Me.btnAnimate, Me.btnStopAnimation, Me.btnTable})
        Me.toolbarPost.Location = New System.Drawing.Point(480, 25)
        Me.toolbarPost.Name = "toolbarPost"
        Me.toolbarPost.Size = New System.Drawing.Size(160, 25)
        Me.toolbarPost.TabIndex = 3
        '
        'btnDeformedView
        '
        Me.btnDeformedView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeformedView.Image = My.Resources.Resources.DeformedView
        Me.btnDeformedView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeformedView.Name = "btnDeformedView"
        Me.btnDeformedView.Size = New System.Drawing.Size(23, 22)
        Me.btnDeformedView.Text = "Deformed view"
        '
        'btnDeformedViewOptions
        '
        Me.btnDeformedViewOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeformedViewOptions.Image = My.Resources.Resources.DeformedSettings
        Me.btnDeformedViewOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeformedViewOptions.Name = "btnDeformedViewOptions"
        Me.btnDeformedViewOptions.Size = New System.Drawing.Size(23, 22)
        Me.btnDeformedViewOptions.Text = "Deformed view settings"
        '
        'btnUndeformedOutline
        '
        Me.btnUndeformedOutline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUndeformedOutline.Image = My.Resources.Resources.DefUnDef
        Me.btnUndeformedOutline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUndeformedOutline.Name = "btnUndeformedOutline"
        Me.btnUndeformedOutline.Size = New System.Drawing.Size(23, 22)
        Me.btnUndeformedOutline.Text = "Undeformed shape"
        '
        'btnAnimate
        '
        Me.btnAnimate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CycleTimeToolStripMenuItem, Me.mnuSaveVideoToFile})
        Me.btnAnimate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAnimate.Image = My.Resources.Resources.animation2
        Me.btnAnimate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAnimate.Name = "btnAnimate"
        Me.btnAnimate.Size = New System.Drawing.Size(32, 22)
        Me.btnAnimate.Text = "Animate"
        '
        'CycleTimeToolStripMenuItem
        '
        Me.CycleTimeToolStripMenuItem.Name = "CycleTimeToolStripMenuItem"
        Me.CycleTimeToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.CycleTimeToolStripMenuItem.Text = "Cycle time..."
        '
        'mnuSaveVideoToFile
        '
        Me.mnuSaveVideoToFile.Name = "mnuSaveVideoToFile"
        Me.mnuSaveVideoToFile.Size = New System.Drawing.Size(255, 22)
        Me.mnuSaveVideoToFile.Text = "Save video to file..."
        '
        'btnStopAnimation
        '
        Me.btnStopAnimation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStopAnimation.Image = My.Resources.Resources.playpausebutton
        Me.btnStopAnimation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStopAnimation.Name = "btnStopAnimation"
        Me.btnStopAnimation.Size = New System.Drawing.Size(23, 22)
        Me.btnStopAnimation.Text = "Stop animation"
        Me.btnStopAnimation.Visible = False
        '
        'btnTable
        '
        Me.btnTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTable.Image = My.Resources.Resources.TableResults
        Me.btnTable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTable.Name = "btnTable"
        Me.btnTable.Size = New System.Drawing.Size(23, 22)
        Me.btnTable.Text = "Table"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status, Me.lblMouseCoordinates, Me.ProgressBar, Me.CuttingPlaneScrollBar})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 707)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1008, 22)
        Me.StatusStrip1.TabIndex = 3
        '
        'Status
        '
        Me.Status.Name = "Status"
        Me.Status.Size = New System.Drawing.Size(600, 17)
        Me.Status.Spring = True
        Me.Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMouseCoordinates
        '
        Me.lblMouseCoordinates.Name = "lblMouseCoordinates"
        Me.lblMouseCoordinates.Size = New System.Drawing.Size(150, 17)
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(100, 16)
        Me.ProgressBar.Visible = False
        '
        'CuttingPlaneScrollBar
        '
        Me.CuttingPlaneScrollBar.Name = "CuttingPlaneScrollBar"
        Me.CuttingPlaneScrollBar.Size = New System.Drawing.Size(150, 17)
        Me.CuttingPlaneScrollBar.ToolTipText = "Cutting plane"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tabConfigurations, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PnlDpiBugBodgeRight, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PnlDpiBugBodgeBottom, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 74)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1008, 633)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'tabConfigurations
        '
        Me.tabConfigurations.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tabConfigurations.ContextMenuStrip = Me.mnuConfigurationTab
        Me.tabConfigurations.Controls.Add(Me.TabPage1)
        Me.tabConfigurations.Controls.Add(Me.TabPage2)
        Me.tabConfigurations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabConfigurations.Location = New System.Drawing.Point(0, 0)
        Me.tabConfigurations.Margin = New System.Windows.Forms.Padding(0)
        Me.tabConfigurations.Name = "tabConfigurations"
        Me.tabConfigurations.SelectedIndex = 0
        Me.tabConfigurations.Size = New System.Drawing.Size(1008, 633)
        Me.tabConfigurations.TabIndex = 0
        '
        'mnuConfigurationTab
        '
        Me.mnuConfigurationTab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewConfigurationToolStripMenuItem1, Me.mnuRenameConfiguration, Me.DeleteToolStripMenuItem})
        Me.mnuConfigurationTab.Name = "mnuConfigurationTab"
        Me.mnuConfigurationTab.Size = New System.Drawing.Size(181, 70)
        '
        'NewConfigurationToolStripMenuItem1
        '
        Me.NewConfigurationToolStripMenuItem1.Name = "NewConfigurationToolStripMenuItem1"
        Me.NewConfigurationToolStripMenuItem1.Size = New System.Drawing.Size(255, 22)
        Me.NewConfigurationToolStripMenuItem1.Text = "New configuration"
        '
        'mnuRenameConfiguration
        '
        Me.mnuRenameConfiguration.Name = "mnuRenameConfiguration"
        Me.mnuRenameConfiguration.Size = New System.Drawing.Size(255, 22)
        Me.mnuRenameConfiguration.Text = "Rename"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Image = My.Resources.Resources.DeleteIcon
        Me.DeleteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.SplitContainer1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(1000, 607)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Configuration"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(1000, 607)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Configuration 2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'PnlDpiBugBodgeRight
        '
        Me.PnlDpiBugBodgeRight.Location = New System.Drawing.Point(1008, 0)
        Me.PnlDpiBugBodgeRight.Margin = New System.Windows.Forms.Padding(0)
        Me.PnlDpiBugBodgeRight.Name = "PnlDpiBugBodgeRight"
        Me.PnlDpiBugBodgeRight.Size = New System.Drawing.Size(0, 633)
        Me.PnlDpiBugBodgeRight.TabIndex = 1
        '
        'PnlDpiBugBodgeBottom
        '
        Me.PnlDpiBugBodgeBottom.Location = New System.Drawing.Point(0, 633)
        Me.PnlDpiBugBodgeBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.PnlDpiBugBodgeBottom.Name = "PnlDpiBugBodgeBottom"
        Me.PnlDpiBugBodgeBottom.Size = New System.Drawing.Size(1008, 0)
        Me.PnlDpiBugBodgeBottom.TabIndex = 2
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.splitOutlineAndProgress)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.spltGraphicAndTime)
        Me.SplitContainer1.Size = New System.Drawing.Size(1000, 607)
        Me.SplitContainer1.SplitterDistance = 240
        Me.SplitContainer1.TabIndex = 0
        '
        'splitOutlineAndProgress
        '
        Me.splitOutlineAndProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitOutlineAndProgress.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splitOutlineAndProgress.Location = New System.Drawing.Point(0, 0)
        Me.splitOutlineAndProgress.Name = "splitOutlineAndProgress"
        Me.splitOutlineAndProgress.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitOutlineAndProgress.Panel1
        '
        Me.splitOutlineAndProgress.Panel1.Controls.Add(Me.tvManager)
        '
        'splitOutlineAndProgress.Panel2
        '
        Me.splitOutlineAndProgress.Panel2.Controls.Add(Me.lblSolverStatus)
        Me.splitOutlineAndProgress.Panel2.Controls.Add(Me.cmdSolverCancel)
        Me.splitOutlineAndProgress.Panel2.Controls.Add(Me.cmdOutputMessages)
        Me.splitOutlineAndProgress.Panel2.Controls.Add(Me.lblSolverSize)
        Me.splitOutlineAndProgress.Size = New System.Drawing.Size(240, 607)
        Me.splitOutlineAndProgress.SplitterDistance = 503
        Me.splitOutlineAndProgress.TabIndex = 0
        '
        'tvManager
        '
        Me.tvManager.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvManager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvManager.HideSelection = False
        Me.tvManager.ImageList = Me.tvManagerImages
        Me.tvManager.Location = New System.Drawing.Point(0, 0)
        Me.tvManager.Name = "tvManager"
        Me.tvManager.Size = New System.Drawing.Size(240, 503)
        Me.tvManager.TabIndex = 0
        '
        'tvManagerImages
        '
        Me.tvManagerImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.tvManagerImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.tvManagerImages.TransparentColor = System.Drawing.Color.Transparent
        Me.tvManagerImages.Images.AddRange(ManagerTreeImages(Me.tvManagerImages.ImageSize))
        '
        'lblSolverStatus
        '
        Me.lblSolverStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolverStatus.Location = New System.Drawing.Point(3, 3)
        Me.lblSolverStatus.Name = "lblSolverStatus"
        Me.lblSolverStatus.Size = New System.Drawing.Size(234, 62)
        Me.lblSolverStatus.TabIndex = 0
        Me.lblSolverStatus.Text = "Solving"
        '
        'cmdSolverCancel
        '
        Me.cmdSolverCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSolverCancel.Location = New System.Drawing.Point(3, 70)
        Me.cmdSolverCancel.Name = "cmdSolverCancel"
        Me.cmdSolverCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdSolverCancel.TabIndex = 1
        Me.cmdSolverCancel.Text = "Cancel"
        Me.cmdSolverCancel.UseVisualStyleBackColor = True
        '
        'cmdOutputMessages
        '
        Me.cmdOutputMessages.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOutputMessages.Location = New System.Drawing.Point(84, 70)
        Me.cmdOutputMessages.Name = "cmdOutputMessages"
        Me.cmdOutputMessages.Size = New System.Drawing.Size(120, 25)
        Me.cmdOutputMessages.TabIndex = 2
        Me.cmdOutputMessages.Text = "Output messages"
        Me.cmdOutputMessages.UseVisualStyleBackColor = True
        '
        'lblSolverSize
        '
        Me.lblSolverSize.Location = New System.Drawing.Point(0, 0)
        Me.lblSolverSize.Name = "lblSolverSize"
        Me.lblSolverSize.Size = New System.Drawing.Size(100, 100)
        Me.lblSolverSize.TabIndex = 3
        Me.lblSolverSize.Visible = False
        '
        'spltGraphicAndTime
        '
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
        Me.spltGraphicAndTime.Panel2.Controls.Add(Me.TableLayoutPanelDpiBugBodgeTimeline)
        Me.spltGraphicAndTime.Size = New System.Drawing.Size(756, 607)
        Me.spltGraphicAndTime.SplitterDistance = 503
        Me.spltGraphicAndTime.TabIndex = 0
        '
        'pnlRender
        '
        Me.pnlRender.BackColor = System.Drawing.Color.White
        Me.pnlRender.Controls.Add(Me.toolBarSelectionMode)
        Me.pnlRender.Controls.Add(Me.cmdExitOpenCracks)
        Me.pnlRender.Controls.Add(Me.CmdCloseMaxMin)
        Me.pnlRender.Controls.Add(Me.LblEdgeAngle)
        Me.pnlRender.Controls.Add(Me.TrkEdgeAngle)
        Me.pnlRender.Controls.Add(Me.TrkExplode)
        Me.pnlRender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRender.Location = New System.Drawing.Point(0, 0)
        Me.pnlRender.Name = "pnlRender"
        Me.pnlRender.Size = New System.Drawing.Size(756, 503)
        Me.pnlRender.TabIndex = 0
        '
        'toolBarSelectionMode
        '
        Me.toolBarSelectionMode.Dock = System.Windows.Forms.DockStyle.None
        Me.toolBarSelectionMode.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolBarSelectionMode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSelectNodes, Me.btnSelectFaces, Me.btnSelectElements})
        Me.toolBarSelectionMode.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolBarSelectionMode.Location = New System.Drawing.Point(0, 40)
        Me.toolBarSelectionMode.Name = "toolBarSelectionMode"
        Me.toolBarSelectionMode.Size = New System.Drawing.Size(24, 72)
        Me.toolBarSelectionMode.TabIndex = 0
        Me.toolBarSelectionMode.Visible = False
        '
        'btnSelectNodes
        '
        Me.btnSelectNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectNodes.Image = My.Resources.Resources.selectNodes
        Me.btnSelectNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelectNodes.Name = "btnSelectNodes"
        Me.btnSelectNodes.Size = New System.Drawing.Size(23, 22)
        Me.btnSelectNodes.Text = "Select nodes"
        '
        'btnSelectFaces
        '
        Me.btnSelectFaces.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectFaces.Image = My.Resources.Resources.selectFaces
        Me.btnSelectFaces.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelectFaces.Name = "btnSelectFaces"
        Me.btnSelectFaces.Size = New System.Drawing.Size(23, 22)
        Me.btnSelectFaces.Text = "Select faces"
        '
        'btnSelectElements
        '
        Me.btnSelectElements.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectElements.Image = My.Resources.Resources.selectElements
        Me.btnSelectElements.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelectElements.Name = "btnSelectElements"
        Me.btnSelectElements.Size = New System.Drawing.Size(23, 22)
        Me.btnSelectElements.Text = "Select elements"
        '
        'cmdExitOpenCracks
        '
        Me.cmdExitOpenCracks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExitOpenCracks.Location = New System.Drawing.Point(563, 4)
        Me.cmdExitOpenCracks.Name = "cmdExitOpenCracks"
        Me.cmdExitOpenCracks.Size = New System.Drawing.Size(189, 25)
        Me.cmdExitOpenCracks.TabIndex = 1
        Me.cmdExitOpenCracks.Text = "Exit open cracks"
        Me.cmdExitOpenCracks.UseVisualStyleBackColor = True
        Me.cmdExitOpenCracks.Visible = False
        '
        'CmdCloseMaxMin
        '
        Me.CmdCloseMaxMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCloseMaxMin.Location = New System.Drawing.Point(563, 35)
        Me.CmdCloseMaxMin.Name = "CmdCloseMaxMin"
        Me.CmdCloseMaxMin.Size = New System.Drawing.Size(189, 25)
        Me.CmdCloseMaxMin.TabIndex = 2
        Me.CmdCloseMaxMin.Text = "Clear max/min labels"
        Me.CmdCloseMaxMin.UseVisualStyleBackColor = True
        Me.CmdCloseMaxMin.Visible = False
        '
        'LblEdgeAngle
        '
        Me.LblEdgeAngle.AutoSize = True
        Me.LblEdgeAngle.Location = New System.Drawing.Point(110, 8)
        Me.LblEdgeAngle.Name = "LblEdgeAngle"
        Me.LblEdgeAngle.Size = New System.Drawing.Size(100, 13)
        Me.LblEdgeAngle.TabIndex = 3
        Me.LblEdgeAngle.Text = "Edge threshold"
        Me.LblEdgeAngle.Visible = False
        '
        'TrkEdgeAngle
        '
        Me.TrkEdgeAngle.AutoSize = False
        Me.TrkEdgeAngle.LargeChange = 10
        Me.TrkEdgeAngle.Location = New System.Drawing.Point(4, 4)
        Me.TrkEdgeAngle.Maximum = 90
        Me.TrkEdgeAngle.Minimum = 1
        Me.TrkEdgeAngle.Name = "TrkEdgeAngle"
        Me.TrkEdgeAngle.Size = New System.Drawing.Size(100, 30)
        Me.TrkEdgeAngle.TabIndex = 4
        Me.TrkEdgeAngle.TickFrequency = 10
        Me.TrkEdgeAngle.Value = 20
        Me.TrkEdgeAngle.Visible = False
        '
        'TrkExplode
        '
        Me.TrkExplode.AutoSize = False
        Me.TrkExplode.Location = New System.Drawing.Point(4, 40)
        Me.TrkExplode.Maximum = 100
        Me.TrkExplode.Name = "TrkExplode"
        Me.TrkExplode.Size = New System.Drawing.Size(150, 30)
        Me.TrkExplode.TabIndex = 5
        Me.TrkExplode.TickFrequency = 10
        Me.TrkExplode.Visible = False
        '
        'TableLayoutPanelDpiBugBodgeTimeline
        '
        Me.TableLayoutPanelDpiBugBodgeTimeline.ColumnCount = 2
        Me.TableLayoutPanelDpiBugBodgeTimeline.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanelDpiBugBodgeTimeline.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelDpiBugBodgeTimeline.Controls.Add(Me.cmdPlayPause, 0, 0)
        Me.TableLayoutPanelDpiBugBodgeTimeline.Controls.Add(Me.cmdPlayMenu, 0, 1)
        Me.TableLayoutPanelDpiBugBodgeTimeline.Controls.Add(Me.PnlDpiBugBodgeTimeline, 1, 0)
        Me.TableLayoutPanelDpiBugBodgeTimeline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelDpiBugBodgeTimeline.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelDpiBugBodgeTimeline.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelDpiBugBodgeTimeline.Name = "TableLayoutPanelDpiBugBodgeTimeline"
        Me.TableLayoutPanelDpiBugBodgeTimeline.RowCount = 2
        Me.TableLayoutPanelDpiBugBodgeTimeline.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelDpiBugBodgeTimeline.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelDpiBugBodgeTimeline.Size = New System.Drawing.Size(756, 100)
        Me.TableLayoutPanelDpiBugBodgeTimeline.TabIndex = 0
        Me.TableLayoutPanelDpiBugBodgeTimeline.SetRowSpan(Me.PnlDpiBugBodgeTimeline, 2)
        '
        'cmdPlayPause
        '
        Me.cmdPlayPause.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdPlayPause.Image = My.Resources.Resources.playpausebutton
        Me.cmdPlayPause.Location = New System.Drawing.Point(0, 0)
        Me.cmdPlayPause.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdPlayPause.Name = "cmdPlayPause"
        Me.cmdPlayPause.Size = New System.Drawing.Size(30, 50)
        Me.cmdPlayPause.TabIndex = 0
        Me.cmdPlayPause.UseVisualStyleBackColor = True
        '
        'cmdPlayMenu
        '
        Me.cmdPlayMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdPlayMenu.Image = My.Resources.Resources.downarrowbutton
        Me.cmdPlayMenu.Location = New System.Drawing.Point(0, 50)
        Me.cmdPlayMenu.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdPlayMenu.Name = "cmdPlayMenu"
        Me.cmdPlayMenu.Size = New System.Drawing.Size(30, 50)
        Me.cmdPlayMenu.TabIndex = 1
        Me.cmdPlayMenu.UseVisualStyleBackColor = True
        '
        'PnlDpiBugBodgeTimeline
        '
        Me.PnlDpiBugBodgeTimeline.Controls.Add(Me.cmdTimeCursor)
        Me.PnlDpiBugBodgeTimeline.Controls.Add(Me.graphTime)
        Me.PnlDpiBugBodgeTimeline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlDpiBugBodgeTimeline.Location = New System.Drawing.Point(30, 0)
        Me.PnlDpiBugBodgeTimeline.Margin = New System.Windows.Forms.Padding(0)
        Me.PnlDpiBugBodgeTimeline.Name = "PnlDpiBugBodgeTimeline"
        Me.PnlDpiBugBodgeTimeline.Size = New System.Drawing.Size(726, 100)
        Me.PnlDpiBugBodgeTimeline.TabIndex = 2
        '
        'cmdTimeCursor
        '
        Me.cmdTimeCursor.BackColor = System.Drawing.Color.Red
        Me.cmdTimeCursor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTimeCursor.Location = New System.Drawing.Point(40, 0)
        Me.cmdTimeCursor.Name = "cmdTimeCursor"
        Me.cmdTimeCursor.Size = New System.Drawing.Size(5, 100)
        Me.cmdTimeCursor.TabIndex = 0
        Me.cmdTimeCursor.UseVisualStyleBackColor = False
        '
        'graphTime
        '
        Me.graphTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.graphTime.Location = New System.Drawing.Point(0, 0)
        Me.graphTime.Name = "graphTime"
        Me.graphTime.ScrollGrace = 0R
        Me.graphTime.ScrollMaxX = 0R
        Me.graphTime.ScrollMaxY = 0R
        Me.graphTime.ScrollMaxY2 = 0R
        Me.graphTime.ScrollMinX = 0R
        Me.graphTime.ScrollMinY = 0R
        Me.graphTime.ScrollMinY2 = 0R
        Me.graphTime.Size = New System.Drawing.Size(726, 100)
        Me.graphTime.TabIndex = 1
        '
        'mnuTimeBarPlayButton
        '
        Me.mnuTimeBarPlayButton.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAnimationDuration, Me.SaveVideoToFileToolStripMenuItem})
        Me.mnuTimeBarPlayButton.Name = "mnuTimeBarPlayButton"
        Me.mnuTimeBarPlayButton.Size = New System.Drawing.Size(181, 48)
        '
        'mnuAnimationDuration
        '
        Me.mnuAnimationDuration.Name = "mnuAnimationDuration"
        Me.mnuAnimationDuration.Size = New System.Drawing.Size(255, 22)
        Me.mnuAnimationDuration.Text = "Animation duration..."
        '
        'SaveVideoToFileToolStripMenuItem
        '
        Me.SaveVideoToFileToolStripMenuItem.Name = "SaveVideoToFileToolStripMenuItem"
        Me.SaveVideoToFileToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SaveVideoToFileToolStripMenuItem.Text = "Save video to file..."
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'tmrAnimation
        '
        Me.tmrAnimation.Interval = 33
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainMenu1)
        Me.MainMenuStrip = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "Bridador"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.Toolbar1.ResumeLayout(False)
        Me.Toolbar1.PerformLayout()
        Me.ToolBarSelectMethod.ResumeLayout(False)
        Me.ToolBarSelectMethod.PerformLayout()
        Me.toolbarModeler.ResumeLayout(False)
        Me.toolbarModeler.PerformLayout()
        Me.toolbarPost.ResumeLayout(False)
        Me.toolbarPost.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.mnuConfigurationTab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.toolBarSelectionMode.ResumeLayout(False)
        Me.toolBarSelectionMode.PerformLayout()
        CType(Me.TrkEdgeAngle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrkExplode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRender.ResumeLayout(False)
        Me.pnlRender.PerformLayout()
        Me.PnlDpiBugBodgeTimeline.ResumeLayout(False)
        Me.TableLayoutPanelDpiBugBodgeTimeline.ResumeLayout(False)
        Me.mnuTimeBarPlayButton.ResumeLayout(False)
        Me.spltGraphicAndTime.Panel1.ResumeLayout(False)
        Me.spltGraphicAndTime.Panel2.ResumeLayout(False)
        CType(Me.spltGraphicAndTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltGraphicAndTime.ResumeLayout(False)
        Me.splitOutlineAndProgress.Panel1.ResumeLayout(False)
        Me.splitOutlineAndProgress.Panel2.ResumeLayout(False)
        CType(Me.splitOutlineAndProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitOutlineAndProgress.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.tabConfigurations.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

        '
        'Event handlers that carry no Handles clause
        '
        AddHandler Me.Load, AddressOf Me.frmMain_Load
        AddHandler Me.FormClosing, AddressOf Me.frmMain_FormClosing
        AddHandler Me.mnuNew.Click, AddressOf Me.mnuNew_Click
        AddHandler Me.BtnNew.Click, AddressOf Me.mnuNew_Click
        AddHandler Me.mnuOpen.Click, AddressOf Me.mnuOpen_Click
        AddHandler Me.BtnOpen.Click, AddressOf Me.mnuOpen_Click
        AddHandler Me.mnuImport.Click, AddressOf Me.mnuOpen_Click
        AddHandler Me.mnuIgnoreUnvUnits.Click, AddressOf Me.mnuIgnoreUnvUnits_Click
        AddHandler Me.mnuSave.Click, AddressOf Me.mnuSave_Click
        AddHandler Me.BtnSave.Click, AddressOf Me.mnuSave_Click
        AddHandler Me.mnuSaveAs.Click, AddressOf Me.mnuSaveAs_Click
        AddHandler Me.mnuPageSetup.Click, AddressOf Me.mnuPageSetup_Click
        AddHandler Me.mnuPrint.Click, AddressOf Me.mnuPrint_Click
        AddHandler Me.mnuExit.Click, AddressOf Me.mnuExit_Click
        AddHandler Me.mnuUndo.Click, AddressOf Me.mnuUndo_Click
        AddHandler Me.BtnUndo.Click, AddressOf Me.mnuUndo_Click
        AddHandler Me.mnuRedo.Click, AddressOf Me.mnuRedo_Click
        AddHandler Me.BtnRedo.Click, AddressOf Me.mnuRedo_Click
        AddHandler Me.mnuCopy.Click, AddressOf Me.mnuCopy_Click
        AddHandler Me.mnuDelete.Click, AddressOf Me.mnuDelete_Click
        AddHandler Me.BtnDelete.Click, AddressOf Me.mnuDelete_Click
        AddHandler Me.mnuDeleteElementsAndRetainNodes.Click, AddressOf Me.mnuDeleteElementsAndRetainNodes_Click
        AddHandler Me.mnuSelectNodesByNumber.Click, AddressOf Me.mnuSelectNodesByNumber_Click
        AddHandler Me.SelectNodesByFormulaToolStripMenuItem.Click, AddressOf Me.SelectNodesByFormulaToolStripMenuItem_Click
        AddHandler Me.mnuInvertSelection.Click, AddressOf Me.mnuInvertSelection_Click
        AddHandler Me.mnuSelectAll.Click, AddressOf Me.mnuSelectAll_Click
        AddHandler Me.mnuSelectRectangle.Click, AddressOf Me.mnuSelectRectangle_Click
        AddHandler Me.btnRectangleSelect.Click, AddressOf Me.mnuSelectRectangle_Click
        AddHandler Me.mnuSelectCircle.Click, AddressOf Me.mnuSelectCircle_Click
        AddHandler Me.btnCircleSelect.Click, AddressOf Me.mnuSelectCircle_Click
        AddHandler Me.mnuSelectPaint.Click, AddressOf Me.mnuSelectPaint_Click
        AddHandler Me.btnPaintSelect.Click, AddressOf Me.mnuSelectPaint_Click
        AddHandler Me.mnuEdgeDetectingSelection.Click, AddressOf Me.btnSelectToEdges_Click
        AddHandler Me.btnEdgeDetectingSelection.Click, AddressOf Me.btnSelectToEdges_Click
        AddHandler Me.mnuSelectNodes.Click, AddressOf Me.btnSelectNodes_Click
        AddHandler Me.btnSelectNodes.Click, AddressOf Me.btnSelectNodes_Click
        AddHandler Me.mnuSelectFaces.Click, AddressOf Me.btnSelectFaces_Click
        AddHandler Me.btnSelectFaces.Click, AddressOf Me.btnSelectFaces_Click
        AddHandler Me.mnuSelectElements.Click, AddressOf Me.btnSelectElements_Click
        AddHandler Me.btnSelectElements.Click, AddressOf Me.btnSelectElements_Click
        AddHandler Me.mnuXY.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewXY.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuYX.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewYX.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuZY.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewZY.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuYZ.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewYZ.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuZX.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewZX.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuXZ.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.btnViewXZ.Click, AddressOf Me.mnuXY_Click
        AddHandler Me.mnuIsometric.Click, AddressOf Me.mnuIsometric_Click
        AddHandler Me.btnViewIsometric.Click, AddressOf Me.mnuIsometric_Click
        AddHandler Me.mnuFitToScreen.Click, AddressOf Me.mnuFitToScreen_Click
        AddHandler Me.btnFitToScreen.Click, AddressOf Me.btnFitToScreen_Click
        AddHandler Me.mnuNewConfiguration.Click, AddressOf Me.NewConfigurationToolStripMenuItem1_Click
        AddHandler Me.mnuShowLoadsAndConstraints.Click, AddressOf Me.btnShowLoads_Click
        AddHandler Me.btnShowLoads.Click, AddressOf Me.btnShowLoads_Click
        AddHandler Me.btnNodeElementNumbers.ButtonClick, AddressOf Me.btnNodeElementNumbers_ButtonClick
        AddHandler Me.mnuShowNodeNumbers.Click, AddressOf Me.mnuShowNodeNumbers_Click
        AddHandler Me.mnuShowElementNumbers.Click, AddressOf Me.mnuShowElementNumbers_Click
        AddHandler Me.mnuShowBothNumbers.Click, AddressOf Me.mnuShowBothNumbers_Click
        AddHandler Me.btnElementAxes.Click, AddressOf Me.GeneralButton1_Click
        AddHandler Me.btnThickShells.Click, AddressOf Me.btnThickShells_Click
        AddHandler Me.btnHiddenLine.Click, AddressOf Me.GeneralButton2_Click
        AddHandler Me.btnWireFrame.Click, AddressOf Me.GeneralButton3_Click
        AddHandler Me.btnModelEdges.Click, AddressOf Me.GeneralButton4_Click
        AddHandler Me.mnuOpenCracks.Click, AddressOf Me.mnuOpenCracks_Click
        AddHandler Me.mnuNode.Click, AddressOf Me.mnuNode_Click
        AddHandler Me.BtnNode.Click, AddressOf Me.mnuNode_Click
        AddHandler Me.mnuElement.Click, AddressOf Me.mnuElement_Click
        AddHandler Me.btnElement.Click, AddressOf Me.mnuElement_Click
        AddHandler Me.mnuCurveGenerator.Click, AddressOf Me.mnuCurveGenerator_Click
        AddHandler Me.PlateToolStripMenuItem.Click, AddressOf Me.PlateToolStripMenuItem_Click
        AddHandler Me.mnuQuickQuad.Click, AddressOf Me.mnuQuickQuad_Click
        AddHandler Me.btnQuickQuad.Click, AddressOf Me.btnQuickQuad_Click
        AddHandler Me.mnuQuickHex.Click, AddressOf Me.mnuQuickHex_Click
        AddHandler Me.btnQuickHex.Click, AddressOf Me.btnQuickHex_Click
        AddHandler Me.BtnNodeProperties.Click, AddressOf Me.BtnNodeProperties_Click
        AddHandler Me.BtnEditElements.Click, AddressOf Me.BtnEditElements_Click
        AddHandler Me.BtnCopyMove.Click, AddressOf Me.mnuMoveCopy_Click
        AddHandler Me.BtnCopyRotate.Click, AddressOf Me.mnuRotateCopy_Click
        AddHandler Me.btnExtrude.Click, AddressOf Me.mnuExtrude_Click
        AddHandler Me.btnRevolve.Click, AddressOf Me.mnuRevolve_Click
        AddHandler Me.btnSweep.Click, AddressOf Me.mnuSweep_Click
        AddHandler Me.btnMerge.Click, AddressOf Me.mnuMerge_Click
        AddHandler Me.btnInsertBetween.Click, AddressOf Me.mnuInsertBetween_Click
        AddHandler Me.btnChangeShape.Click, AddressOf Me.mnuChangeShape_Click
        AddHandler Me.btnRefineX2.Click, AddressOf Me.mnuRefineX2_Click
        AddHandler Me.btnUnrefine.Click, AddressOf Me.mnuUnrefineX2_Click
        AddHandler Me.mnuSolution.Click, AddressOf Me.mnuSolution_Click
        AddHandler Me.btnSolveSingle.Click, AddressOf Me.mnuSolve_Click
        AddHandler Me.mnuTapeMeasure.Click, AddressOf Me.mnuTapeMeasure_Click
        AddHandler Me.btnTapeMeasure.Click, AddressOf Me.mnuTapeMeasure_Click
        AddHandler Me.mnuSurfaceArea.Click, AddressOf Me.mnuSurfaceArea_Click
        AddHandler Me.mnuVolume.Click, AddressOf Me.mnuVolume_Click
        AddHandler Me.mnuMass.Click, AddressOf Me.mnuMass_Click
        AddHandler Me.OptionsToolStripMenuItem.Click, AddressOf Me.OptionsToolStripMenuItem_Click
        AddHandler Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem.Click, AddressOf Me.InitialDisplacementsForModeSuperpositionToolStripMenuItem_Click
        AddHandler Me.mnuManual.Click, AddressOf Me.mnuManual_Click
        AddHandler Me.mnuHomepage.Click, AddressOf Me.mnuHomepage_Click
        AddHandler Me.mnuProductActivation.Click, AddressOf Me.mnuProductActivation_Click
        AddHandler Me.mnuAbout.Click, AddressOf Me.mnuAbout_Click
        AddHandler Me.btnDeformedView.Click, AddressOf Me.btnDeformedView_Click
        AddHandler Me.btnDeformedViewOptions.Click, AddressOf Me.btnDeformedViewOptions_Click
        AddHandler Me.btnUndeformedOutline.Click, AddressOf Me.btnUndeformedOutline_Click
        AddHandler Me.btnAnimate.ButtonClick, AddressOf Me.btnAnimate_Click
        AddHandler Me.btnStopAnimation.Click, AddressOf Me.btnAnimate_Click
        AddHandler Me.CycleTimeToolStripMenuItem.Click, AddressOf Me.CycleTimeToolStripMenuItem_Click
        AddHandler Me.mnuSaveVideoToFile.Click, AddressOf Me.mnuSaveVideoToFile_Click
        AddHandler Me.btnTable.Click, AddressOf Me.btnTable_Click
        AddHandler Me.mnuAnimationDuration.Click, AddressOf Me.mnuAnimationDuration_Click
        AddHandler Me.SaveVideoToFileToolStripMenuItem.Click, AddressOf Me.SaveVideoToFileToolStripMenuItem_Click
        AddHandler Me.mnuConfigurationTab.Opening, AddressOf Me.mnuConfigurationTab_Opening
        AddHandler Me.NewConfigurationToolStripMenuItem1.Click, AddressOf Me.NewConfigurationToolStripMenuItem1_Click
        AddHandler Me.mnuRenameConfiguration.Click, AddressOf Me.mnuRenameConfiguration_Click
        AddHandler Me.DeleteToolStripMenuItem.Click, AddressOf Me.DeleteToolStripMenuItem_Click
        AddHandler Me.CuttingPlaneScrollBar.Scroll, AddressOf Me.CuttingPlaneScrollBar_Scroll
        AddHandler Me.tvManager.KeyDown, AddressOf Me.tvManager_KeyDown
        AddHandler Me.tvManager.KeyPress, AddressOf Me.tvManager_KeyPress
        AddHandler Me.tvManager.MouseClick, AddressOf Me.tvManager_MouseClick
        AddHandler Me.tvManager.DoubleClick, AddressOf Me.tvManager_DoubleClick
        AddHandler Me.tvManager.SelectionsChanged, AddressOf Me.tvManager_SelectionsChanged
        AddHandler Me.tvManager.AfterExpand, AddressOf Me.tvManagerExpandCollapse
        AddHandler Me.tvManager.AfterCollapse, AddressOf Me.tvManagerExpandCollapse
        AddHandler Me.tvManager.BeforeExpand, AddressOf Me.tvManager_BeforeExpandCollapse
        AddHandler Me.tvManager.BeforeCollapse, AddressOf Me.tvManager_BeforeExpandCollapse
        AddHandler Me.pnlRender.Layout, AddressOf Me.pnlRender_Layout
        AddHandler Me.pnlRender.MouseDown, AddressOf Me.pnlRender_MouseDown
        AddHandler Me.pnlRender.MouseMove, AddressOf Me.pnlRender_MouseMove
        AddHandler Me.pnlRender.MouseUp, AddressOf Me.pnlRender_MouseUp
        AddHandler Me.pnlRender.MouseWheel, AddressOf Me.pnlRender_MouseWheel
        AddHandler Me.pnlRender.Paint, AddressOf Me.pnlRender_Paint
        AddHandler Me.pnlRender.PreviewKeyDown, AddressOf Me.pnlRender_PreviewKeyDown
        AddHandler Me.pnlRender.KeyDown, AddressOf Me.pnlRender_KeyDown
        AddHandler Me.cmdExitOpenCracks.Click, AddressOf Me.cmdExitOpenCracks_Click
        AddHandler Me.cmdPlayPause.Click, AddressOf Me.cmdPlayPause_Click
        AddHandler Me.cmdPlayMenu.Click, AddressOf Me.cmdPlayMenu_Click
        AddHandler Me.cmdTimeCursor.PreviewKeyDown, AddressOf Me.cmdTimeCursor_PreviewKeyDown
        AddHandler Me.cmdTimeCursor.KeyDown, AddressOf Me.cmdTimeCursor_KeyDown
        AddHandler Me.cmdTimeCursor.MouseMove, AddressOf Me.cmdTimeCursor_MouseMove
        AddHandler Me.graphTime.ContextMenuBuilder, AddressOf Me.graphTime_ContextMenuBuilder
        AddHandler Me.cmdSolverCancel.Click, AddressOf Me.cmdSolverCancel_Click
        AddHandler Me.cmdOutputMessages.Click, AddressOf Me.cmdOutputMessages_Click
        AddHandler Me.PrintDocument1.PrintPage, AddressOf Me.PrintDocument1_PrintPage
        AddHandler Me.tmrAnimation.Tick, AddressOf Me.tmrAnimation_Tick
    End Sub


    Friend WithEvents mnuShowNodeNumbersMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementNumbersMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowBothNumbersMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementAxes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementThickness As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementSurfaces As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowModelEdges As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementEdges As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnMirror As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnScale As System.Windows.Forms.ToolStripButton
    Friend WithEvents MnuImportFromLibrary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPerspective As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuCenterOfMass As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScripts As ToolStripMenuItem
    Friend WithEvents ScriptEndSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents APIReferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PnlDpiBugBodgeBottom As Panel
    Friend WithEvents PnlDpiBugBodgeRight As Panel
    Friend WithEvents TableLayoutPanelDpiBugBodgeTimeline As TableLayoutPanel
    Friend WithEvents PnlDpiBugBodgeTimeline As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents SelectDuplicateElementsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CmdCloseMaxMin As System.Windows.Forms.Button
    Friend WithEvents BtnProjectOntoSurface As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSelectNodes2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSelectFaces2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSelectElements2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents COUPLINGOptionsInNodesurfaceCouplingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuManualSpanish As ToolStripMenuItem
    Friend WithEvents SelectElementsByToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ComplexDisplacementAnimationForCyclicSymmetryCCXToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PreservefrdNodeNumberingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents SavedViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrkEdgeAngle As System.Windows.Forms.TrackBar
    Friend WithEvents LblEdgeAngle As System.Windows.Forms.Label
    Friend WithEvents MnuSplitStepAssembly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuExplodedView As ToolStripMenuItem
    Friend WithEvents TrkExplode As TrackBar
    Friend WithEvents BtnExplodedView As ToolStripButton
    Friend WithEvents GalnelinToolStripMenuItem As ToolStripMenuItem
End Class
