' Declares the menu and toolbar items of a model window and releases its designer components on
' disposal. The constructor runs InitializeComponent and then builds a horizontal scroll bar item
' by hand. It appends that item to Toolbar1 and sets its range for a cutting plane. IsInitializing
' stays True from field initialization until the constructor has finished configuring that scroll
' bar.
Imports System.Math
Imports System.ComponentModel
Imports SlimDX
Imports System.EventArgs
Imports ZedGraph
Imports System.Threading.Thread

Partial Class frmModel
    Inherits System.Windows.Forms.Form


#Region "Vom Designer eingefügt"

    ''' <summary>
    ''' The menu items and toolbar buttons are declared WithEvents, so Handles clauses in this class
    ''' can bind directly to their events.
    ''' </summary>
    Public WithEvents New_Renamed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Open As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Laden As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Speichern As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Saveas As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Strich14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents PrinSetup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PrintView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Strich13 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Exit_Renamed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Fit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents View As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Strich28 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuMeshTools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Tools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents BtnNode As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnMerge As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnBetween As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnCopyMove As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnCopyRotate As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnDelete As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnNodeProperties As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar3_Button15 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents BtnAddElement As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnRefine As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnExtrude As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnRevolve As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnChange As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnEditElements As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' This item is not set up with the designer items; the constructor creates and configures it
    ''' after InitializeComponent has run.
    ''' </summary>
    Public WithEvents ClippingPlaneScrollBar As ToolStripScrollBar
    Public WithEvents toolbarModeler As System.Windows.Forms.ToolStrip

    ''' <summary>
    ''' The components container is disposed only when Disposing is True, meaning Dispose was called
    ''' explicitly rather than by the finalizer. The base class then releases the form's own
    ''' resources.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' Code in the class can read this flag to tell whether the form is still being built.
    ''' </summary>
    Private IsInitializing As Boolean = True

    ''' <summary>
    ''' Created together with the form, so it is never Nothing. Its entries are kept ordered by key.
    ''' </summary>
    Public ListOfFieldValues As New SortedList()

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()

        'Die MIcrosoft Win Form Designer-Unterstützung erfordert diesen Aufruf.

        Call InitializeComponent()
        Me.ClippingPlaneScrollBar = New ToolStripScrollBar()
        ' The item is added at the end of Toolbar1's item list, so it appears after the items
        ' placed there by the designer.
        Me.Toolbar1.Items.AddRange(New ToolStripItem() {Me.ClippingPlaneScrollBar})

        Me.ClippingPlaneScrollBar.AutoSize = True
        Me.ClippingPlaneScrollBar.Name = "ClippingPlaneScrollBar"
        Me.ClippingPlaneScrollBar.Size = New System.Drawing.Size(100, 0)

        ' With a range of 0 to 100, a small step of 1 moves the bar one hundredth of its range,
        ' and a large step of 10 moves it one tenth.
        Me.ClippingPlaneScrollBar.HScrollBarControl.Minimum = 0
        Me.ClippingPlaneScrollBar.HScrollBarControl.Maximum = 100
        Me.ClippingPlaneScrollBar.HScrollBarControl.SmallChange = 1
        Me.ClippingPlaneScrollBar.HScrollBarControl.LargeChange = 10
        Me.ClippingPlaneScrollBar.ToolTipText = "Cutting Plane"

        ' The flag is cleared only after the scroll bar's range and steps are set, so any change
        ' raised while they are being assigned still sees True.
        IsInitializing = False


    End Sub

#End Region

End Class
