Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Drawing.Printing
Imports System.Threading
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmModel
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Fields in this region are written by the Windows Forms designer together with
    ''' InitializeComponent. Add or rename controls through the designer so the two stay in step.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Public and declared without WithEvents, so other forms can reach these dialogs but no
    ''' Handles clause can bind to their events.
    ''' </summary>
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    Friend WithEvents mnuMouseoverHighlight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtDefaultUnits As System.Windows.Forms.TextBox
    Friend WithEvents lblMouseCoordinates As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuLabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFindNonmanifoldShells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToggleSortingInOutlineTree As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChangeUnits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOutputLaminateLayerStresses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultUnitSystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SIToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MillimeterGramSecondToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IncPoundforceSecondRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InchPoundmassSecondToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FootPoundforceSecondToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAcousticModalResponse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOutputShellShearStress As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOutputStrain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnTable As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuShowGeometryNamedSelections As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnStopAnimation As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' A split button raises ButtonClick for its main part and opens its drop-down from the arrow,
    ''' so starting the animation and choosing its options come through different events.
    ''' </summary>
    Friend WithEvents btnAnimate As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents CycleTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineGeometry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveVideoToFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveVideoToFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGeometry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewPointToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewLineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStressLinearization As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVolumeIntegral As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMean As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuModeWeightingFactors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSweep As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuRayleighDampingInMaterialProperties As System.Windows.Forms.ToolStripMenuItem
#End Region


    ''' <summary>
    ''' One constant gives clicks and drags a single shared threshold. With 5, a few units of hand
    ''' jitter while the button is held still count as a click, not a drag. The press point to
    ''' measure from is kept in ClickMouseX and ClickMouseY.
    ''' </summary>
    Const MoveTol As Short = 5     'Tolerance for mouse moves before drags start.

    ''' <summary>
    ''' Image holds GDI+ resources and is IDisposable, so whoever replaces this field is responsible
    ''' for disposing the previous image.
    ''' </summary>
    Private Print_Image As Image

    Public DefaultShape As ShapeType

    'Public variables for communication betweeen forms

    'For postprocessing:

    ''' <summary>
    ''' Set it before changing the tree's selection from code and clear it afterwards, so only a
    ''' user's own selection runs a command.
    ''' </summary>
    Private PreventTreeNodeActivation As Boolean    'Stops node selection changed event from triggering command.
    Private PreviousHiddenLine As Boolean      'Stores whether we were in hiddenline or wireframe before a post processing time point.
    Private PreviousThickShells As Boolean      'Stores what range of thicknesses was being shown.


    ''' <summary>
    ''' Two separate parameter sets, so settings chosen for a 3D remesh are not picked up by a 2D
    ''' remesh, and the reverse.
    ''' </summary>
    Private Remesh3dParameters As MesherParameters
    Private Remesh2dParameters As MesherParameters

    Private GraphicsUnitChooser As UnitChooserControl

    'Click and drag variables
    Private ClickMouseX, ClickMouseY As Single  'Where the left mouse button was clicked
    Private ClickEntity As IGeomEntity   'What geometry entity we clicked on
    Private ClickNodeId As Integer 'What node we clicked on
    Private ClickFaceId As AFace 'What face we clicked on
    Private ClickItemScreen As SlimDX.Vector3        'Where on the screen that was, so it can be compared with the dragged loads
    Private ClickTriadPoint As Integer      'Which of the 3 nodes we clicked on
    ''' <summary>
    ''' Captured at the press, so pressing or releasing Shift partway through a drag does not change
    ''' how that gesture is treated.
    ''' </summary>
    Private ClickShiftPressed As Boolean        'Whether shift was being pressed when the mouse was first clicked.

    Private DragHappening As Boolean        'Is the mouse button held down and moved more than a pixel
    ''' <summary>
    ''' Lets the first move after a press be told apart from later moves, which have a previous
    ''' position in DragPreviousX and DragPreviousY to measure against.
    ''' </summary>
    Private DragFirstMove As Boolean        'Whether this is the first move since the mouse button was pressed down.
    ''' <summary>
    ''' Unlike ClickMouseX and ClickMouseY, which keep the press point, these follow the cursor so
    ''' each move can be measured from the one before.
    ''' </summary>
    Private DragPreviousX As Single 'position of the drag location in the last mouse move
    Private DragPreviousY As Single 'position of the drag location in the last mouse move

End Class
