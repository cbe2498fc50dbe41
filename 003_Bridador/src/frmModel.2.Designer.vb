Partial Class frmModel
    Inherits System.Windows.Forms.Form

    Public WithEvents Help As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents OnlineManual As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHomepage As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Aboutbx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnSave As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnRedo As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnSaveAndSolve As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button7 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents BtnView3D As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnXY_View As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnFit As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnZoom As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnRotate As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button15 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents BtnShowElementNumbers As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnHiddenLine As System.Windows.Forms.ToolStripButton
    Public WithEvents BtnWireFrame As System.Windows.Forms.ToolStripButton
    Public WithEvents Toolbar1 As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Public WithEvents toolbarPost As System.Windows.Forms.ToolStrip
    Public WithEvents UndeflectedButton As System.Windows.Forms.ToolStripButton
    Public WithEvents DeflectedButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDefUnDef As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVectorArrows As System.Windows.Forms.ToolStripButton
    Friend WithEvents XYOrientationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IsometricToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenCracksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnTapeMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents tvManager As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlRender As System.Windows.Forms.Panel
    Friend WithEvents txtMovingInfo As System.Windows.Forms.TextBox
    Friend WithEvents spltGraphicAndTime As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdPlayPause As System.Windows.Forms.Button
    Friend WithEvents tmrAnimation As System.Windows.Forms.Timer
    Friend WithEvents mnuTimeBarPlayButton As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAnimationDuration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnElementAxes As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolQuickAccess As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSelectNodes As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectFaces As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectElements As System.Windows.Forms.ToolStripButton
    'Editing cut and paste
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

    'clipboard functions
    Public WithEvents ClipCopy As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem

End Class
