Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
