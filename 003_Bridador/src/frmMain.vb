' Declares the controls and working state of a Windows Forms window for building, solving and
' viewing a mesh model: menus, toolbars, a status strip with a progress bar, nested split panes
' around a tree view, a render panel and a time graph, and printing and colour dialogs. Each
' control is a Friend WithEvents field, so event procedures bind to it through Handles clauses.
' The Variables region adds plain fields for mesher settings, four external solver runners,
' display options and mouse input. Every field starts at its type default (Nothing, False or 0)
' until something assigns it.
Imports System.Drawing.Printing 'To print, as well

Imports System.ComponentModel 'For BackgroundWorker

Imports SlimDX
Imports mecwayf

Imports mecwayg.Xfer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new object to a WithEvents field detaches Handles-bound procedures from the old
    ''' object and attaches them to the new one, so replacing a control instance keeps its event
    ''' wiring.
    ''' </summary>
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    ''' <summary>
    ''' The menu bar and the four toolbars use the MenuStripDontEat and ToolStripDontEat types
    ''' rather than the stock MenuStrip and ToolStrip, so anything that depends on their behaviour
    ''' has to be checked against those types.
    ''' </summary>
    Friend WithEvents MainMenu1 As MenuStripDontEat
    Friend WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteElementsAndRetainNodes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSelectNodesByNumber As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInvertSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSelectRectangle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectCircle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectNodes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectFaces As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectElements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuIsometric As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFitToScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenCracks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMeshTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuElement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCurveGenerator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuickQuad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuickHex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTapeMeasure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSurfaceArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVolume As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHomepage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProductActivation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Toolbar1 As ToolStripDontEat
    Friend WithEvents BtnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSolveSingle As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuToolBarSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnFitToScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnTapeMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuToolBarSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnShowLoads As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnElementAxes As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnThickShells As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHiddenLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnWireFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarModeler As ToolStripDontEat
    Friend WithEvents BtnNode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnElement As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnQuickQuad As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnQuickHex As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnNodeProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnEditElements As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuToolBarSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnCopyMove As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnCopyRotate As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExtrude As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRevolve As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSweep As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMerge As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnInsertBetween As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnChangeShape As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefineX2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarPost As ToolStripDontEat
    ''' <summary>
    ''' A ToolStripSplitButton raises ButtonClick for its main face and shows its DropDownItems from
    ''' the arrow, so the animate action and its cycle-time and video menu entries are reached
    ''' separately.
    ''' </summary>
    Friend WithEvents btnAnimate As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents CycleTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveVideoToFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnStopAnimation As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnTable As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMouseCoordinates As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' tvManager is the TreeView from the CodersLab.Windows.Controls namespace, not
    ''' System.Windows.Forms.TreeView, so its selection members may differ from the standard
    ''' control.
    ''' </summary>
    Friend WithEvents tvManager As CodersLab.Windows.Controls.TreeView
    Friend WithEvents tvManagerImages As System.Windows.Forms.ImageList
    Friend WithEvents spltGraphicAndTime As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlRender As System.Windows.Forms.Panel
    Friend WithEvents cmdExitOpenCracks As System.Windows.Forms.Button
    Friend WithEvents toolBarSelectionMode As ToolStripDontEat
    Friend WithEvents btnSelectNodes As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectFaces As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectElements As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdPlayPause As System.Windows.Forms.Button
    Friend WithEvents cmdPlayMenu As System.Windows.Forms.Button
    Friend WithEvents cmdTimeCursor As System.Windows.Forms.Button
    ''' <summary>
    ''' graphTime is a ZedGraph chart control; its curves and axes are reached through its
    ''' GraphPane.
    ''' </summary>
    Friend WithEvents graphTime As ZedGraph.ZedGraphControl
    ''' <summary>
    ''' PrintDocument1 raises PrintPage once per page during printing, and PageSetupDialog1 and
    ''' PrintDialog1 below work on page and printer settings.
    ''' </summary>
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents CommonDialog1Color As System.Windows.Forms.ColorDialog
    Friend WithEvents mnuTimeBarPlayButton As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAnimationDuration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveVideoToFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly. A slow handler delays other UI messages while it runs.
    ''' </summary>
    Friend WithEvents tmrAnimation As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnModelEdges As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUnrefine As System.Windows.Forms.ToolStripButton
    Friend WithEvents splitOutlineAndProgress As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdSolverCancel As System.Windows.Forms.Button
    Friend WithEvents lblSolverStatus As System.Windows.Forms.Label
    Friend WithEvents cmdOutputMessages As System.Windows.Forms.Button
    Friend WithEvents CautionTheseOptionsAreExperimentalAndMayBeUnreliableOrRemovedFromFutureVersionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuXY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuYX As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuYZ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZX As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuXZ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepaerator6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The node and element number button is a split button whose drop-down holds the node-only,
    ''' element-only and both-numbers entries.
    ''' </summary>
    Friend WithEvents btnNodeElementNumbers As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuShowNodeNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowElementNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowBothNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectNodesByFormulaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnViewXY As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewYX As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewZY As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewYZ As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewZX As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewXZ As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewIsometric As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' In a BackgroundWorker, DoWork runs on a thread-pool thread and must not touch controls.
    ''' ProgressChanged and RunWorkerCompleted are raised through the synchronization context that
    ''' was current when RunWorkerAsync was called.
    ''' </summary>
    Friend WithEvents bgwFormPreloader As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblSolverSize As System.Windows.Forms.Label
    Friend WithEvents btnDeformedView As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDeformedViewOptions As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUndeformedOutline As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuSelectPaint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolBarSelectMethod As ToolStripDontEat
    Friend WithEvents btnRectangleSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCircleSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPaintSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents InitialDisplacementsForModeSuperpositionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnEdgeDetectingSelection As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuEdgeDetectingSelection As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each TabPage in tabConfigurations is a separate configuration. The mnuConfigurationTab
    ''' context menu offers rename, new and delete for them.
    ''' </summary>
    Friend WithEvents tabConfigurations As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents mnuConfigurationTab As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRenameConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewConfigurationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuIgnoreUnvUnits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMass As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolution As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShowLoadsAndConstraints As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowNodeAndElementNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FEMasterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RotateElementNodesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Mnu2DBeamAndTrussElements As ToolStripMenuItem
    Friend WithEvents ExtraCCXBeamFeaturesToolStripMenuItem As ToolStripMenuItem

#Region "Variables"
    ''' <summary>
    ''' Being Const, MoveTol is fixed at compile time and has no storage of its own. As a Short it
    ''' widens implicitly when compared with the Single mouse coordinates below.
    ''' </summary>
    Private Const MoveTol As Short = 5

    ''' <summary>
    ''' Public, so other code can read or set IsInitializing; it is False until assigned.
    ''' </summary>
    Public IsInitializing As Boolean

    Private Print_Image As System.Drawing.Image 'Image to print

    ''' <summary>
    ''' The fields of the class are shared by all of its members, so DefaultShape and
    ''' DefaultComponentName keep their values between calls until reassigned.
    ''' </summary>
    Public DefaultShape As ShapeType 'The shape that newly created items would be.
    Public DefaultComponentName As String 'What component name newly created shapes would be assigned to.

    ''' <summary>
    ''' PreviousHiddenLine and PreviousThickShells are separate Booleans, so two earlier display
    ''' settings can be kept at once.
    ''' </summary>
    Private PreviousHiddenLine As Boolean
    Private PreviousThickShells As Boolean
    ''' <summary>
    ''' The 3D and 2D mesher settings live in separate public fields, and so do the two frmCADmesher
    ''' forms below, so each dimension keeps its own parameter and form instance.
    ''' </summary>
    Public Automesh3dParameters As MesherParameters
    Public Automesh2dParameters As MesherParameters
    Private Automesh2dForm As frmCADmesher
    Private Automesh3dForm As frmCADmesher

    Private GraphicsUnitChooser As UnitChooserControl

    ''' <summary>
    ''' The leading underscore marks a backing-style private field; it stays Nothing until a
    ''' DoubleTrackBar is assigned.
    ''' </summary>
    Private _ColorKeyRangeAdjuster As DoubleTrackBar

    ''' <summary>
    ''' Each of the four external solvers has its own runner field of its own type, so two runners
    ''' can exist at once and each must be checked for Nothing on its own.
    ''' </summary>
    Private CcxSolverObject As CcxSolverRunner
    Private RadiossSolverObject As RadiossSolverRunner
    Private NastranSolverObject As NastranSolverRunner
    Private CodeAsterSolverObject As CodeAsterSolverRunner
    ''' <summary>
    ''' A single ExternalSolverCancelled flag serves all four runners rather than one per solver.
    ''' </summary>
    Private ExternalSolverCancelled As Boolean
    Private OverlaidTextBox As TextBoxOverlay
    Private DefaultShowNodeElementNumber As Integer
    ''' <summary>
    ''' ManualDisplayScaleFactor is a public Single, so it holds about seven significant digits and
    ''' is 0 until set.
    ''' </summary>
    Public ManualDisplayScaleFactor As Single
    Private MaxAndMinForSliders As MaxAndMinClass 'Used to hold cut-off values for time and magnitude
    ''' <summary>
    ''' DoingSlowThread is typed SlowThreadTask and public, so other classes can read or change it.
    ''' </summary>
    Public DoingSlowThread As SlowThreadTask
    Private CoMForm As FrmCenterOfMass
    Private SpaceMouse As _3dConnexionMouse

    ''' <summary>
    ''' TabEnterHandlers is Nothing until a List is created, so adding to it first needs a New
    ''' List(Of EventHandler).
    ''' </summary>
    Public TabEnterHandlers As List(Of EventHandler)
    Public StoredSolverMessagesForm As FrmExternalSolver

    ''' <summary>
    ''' MouseButtonPressed and CurrentMouseButton are MouseButtons flag values, so a single value
    ''' can hold more than one button (for example Left Or Right) and should be tested with And
    ''' rather than =.
    ''' </summary>
    Private MouseButtonPressed As System.Windows.Forms.MouseButtons
    Private CurrentMouseLocation As System.Drawing.Point
    Private CurrentMouseButton As System.Windows.Forms.MouseButtons
    ''' <summary>
    ''' The press position is stored as Single X and Y, while the matching model-space point in
    ''' ClickMouseModelCoords is a VectorDouble, so model coordinates keep double precision.
    ''' </summary>
    Private ClickMouseX As Single
    Private ClickMouseY As Single
    Private ClickMouseModelCoords As VectorDouble
    Private ClickEntity As IGeomEntity
    Private ClickNodeId As Integer
    ''' <summary>
    ''' The face under a click is held as a LazyEvaluator of a nullable AFace. This means AFace is a
    ''' structure, and an empty Nullable can mean no face was hit.
    ''' </summary>
    Private ClickFaceIdLazy As LazyEvaluator(Of AFace?)
    ''' <summary>
    ''' ClickItemScreen is a SlimDX Vector3 with Single components, while ClickItemModel is a
    ''' VectorDouble, so screen and model positions of the clicked item use different precisions.
    ''' </summary>
    Private ClickItemScreen As Vector3
    Private ClickItemModel As VectorDouble
    Private ClickTriadPoint As Integer
    ''' <summary>
    ''' Keeping the Shift state from the moment of the click lets later steps use it even if the key
    ''' is released before the mouse button.
    ''' </summary>
    Private ClickShiftPressed As Boolean
    ''' <summary>
    ''' DragHappening and DragFirstMove are separate flags, so the first move of a drag can be told
    ''' apart from later moves.
    ''' </summary>
    Private DragHappening As Boolean
    Private DragFirstMove As Boolean
    ''' <summary>
    ''' DragPreviousX and DragPreviousY use Single, the same type as ClickMouseX and ClickMouseY, so
    ''' the two pairs can be subtracted without conversion.
    ''' </summary>
    Private DragPreviousX As Single
    Private DragPreviousY As Single
    ''' <summary>
    ''' DragTime is a System.Diagnostics.Stopwatch, whose Elapsed and ElapsedMilliseconds give time
    ''' since Start, and DragDistances and DragTimes are two MovingMean objects kept side by side.
    ''' </summary>
    Private DragTime As Stopwatch
    Private DragDistances As MovingMean
    Private DragTimes As MovingMean
    ''' <summary>
    ''' ClickedThingWasSelected is False until assigned, like every Boolean field here.
    ''' </summary>
    Private ClickedThingWasSelected As Boolean
    ''' <summary>
    ''' SnappedToNodeId is an Integer and is 0 until set, so any id check needs to keep in mind that
    ''' 0 is also the default.
    ''' </summary>
    Private SnappedToNodeId As Integer
#End Region

End Class
