<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExternalSolver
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
        Me.components = New System.ComponentModel.Container()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtErrors = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdInputFile = New System.Windows.Forms.Button()
        Me.cmdHide = New System.Windows.Forms.Button()
        Me.cmdCancelSolve = New System.Windows.Forms.Button()
        Me.cmdLoadSolution = New System.Windows.Forms.Button()
        Me.graphConvergence = New ZedGraph.ZedGraphControl()
        Me.TmrGraphRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.LblConvergence = New System.Windows.Forms.Label()
        Me.CmdSelectElements = New System.Windows.Forms.Button()
        Me.CmdSelectNodes = New System.Windows.Forms.Button()
        Me.txtElapsedTime = New System.Windows.Forms.TextBox()
        Me.TmrElapsedTime = New System.Windows.Forms.Timer(Me.components)
        Me.CmdOpenWorkingDir = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtOutput
        '
        Me.txtOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtOutput.BackColor = System.Drawing.SystemColors.Window
        Me.txtOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutput.Location = New System.Drawing.Point(12, 179)
        Me.txtOutput.MaxLength = 0
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOutput.Size = New System.Drawing.Size(742, 254)
        Me.txtOutput.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 161)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Solver output"
        '
        'txtErrors
        '
        Me.txtErrors.BackColor = System.Drawing.SystemColors.Window
        Me.txtErrors.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.txtErrors.Location = New System.Drawing.Point(12, 27)
        Me.txtErrors.MaxLength = 0
        Me.txtErrors.Multiline = True
        Me.txtErrors.Name = "txtErrors"
        Me.txtErrors.ReadOnly = True
        Me.txtErrors.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtErrors.Size = New System.Drawing.Size(742, 100)
        Me.txtErrors.TabIndex = 3
        Me.txtErrors.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Errors"
        '
        'cmdInputFile
        '
        Me.cmdInputFile.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdInputFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInputFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInputFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInputFile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInputFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInputFile.Location = New System.Drawing.Point(732, 439)
        Me.cmdInputFile.Name = "cmdInputFile"
        Me.cmdInputFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInputFile.Size = New System.Drawing.Size(75, 25)
        Me.cmdInputFile.TabIndex = 12
        Me.cmdInputFile.Text = "Input file"
        Me.cmdInputFile.UseVisualStyleBackColor = False
        '
        'cmdHide
        '
        Me.cmdHide.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdHide.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHide.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHide.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHide.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdHide.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHide.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHide.Location = New System.Drawing.Point(894, 439)
        Me.cmdHide.Name = "cmdHide"
        Me.cmdHide.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHide.Size = New System.Drawing.Size(75, 25)
        Me.cmdHide.TabIndex = 14
        Me.cmdHide.Text = "Hide"
        Me.cmdHide.UseVisualStyleBackColor = False
        '
        'cmdCancelSolve
        '
        Me.cmdCancelSolve.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdCancelSolve.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancelSolve.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancelSolve.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancelSolve.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancelSolve.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancelSolve.Location = New System.Drawing.Point(813, 439)
        Me.cmdCancelSolve.Name = "cmdCancelSolve"
        Me.cmdCancelSolve.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancelSolve.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancelSolve.TabIndex = 13
        Me.cmdCancelSolve.Text = "Cancel"
        Me.cmdCancelSolve.UseVisualStyleBackColor = False
        '
        'cmdLoadSolution
        '
        Me.cmdLoadSolution.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdLoadSolution.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLoadSolution.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLoadSolution.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLoadSolution.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoadSolution.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLoadSolution.Location = New System.Drawing.Point(559, 439)
        Me.cmdLoadSolution.Name = "cmdLoadSolution"
        Me.cmdLoadSolution.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLoadSolution.Size = New System.Drawing.Size(167, 25)
        Me.cmdLoadSolution.TabIndex = 11
        Me.cmdLoadSolution.Text = "Load partial solution"
        Me.cmdLoadSolution.UseVisualStyleBackColor = False
        '
        'graphConvergence
        '
        Me.graphConvergence.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphConvergence.IsEnableHPan = False
        Me.graphConvergence.IsEnableHZoom = False
        Me.graphConvergence.IsEnableVPan = False
        Me.graphConvergence.IsEnableVZoom = False
        Me.graphConvergence.IsEnableWheelZoom = False
        Me.graphConvergence.IsShowPointValues = True
        Me.graphConvergence.Location = New System.Drawing.Point(760, 27)
        Me.graphConvergence.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.graphConvergence.Name = "graphConvergence"
        Me.graphConvergence.PanButtons = System.Windows.Forms.MouseButtons.Right
        Me.graphConvergence.PanModifierKeys = System.Windows.Forms.Keys.None
        Me.graphConvergence.ScrollGrace = 0R
        Me.graphConvergence.ScrollMaxX = 0R
        Me.graphConvergence.ScrollMaxY = 0R
        Me.graphConvergence.ScrollMaxY2 = 0R
        Me.graphConvergence.ScrollMinX = 0R
        Me.graphConvergence.ScrollMinY = 0R
        Me.graphConvergence.ScrollMinY2 = 0R
        Me.graphConvergence.Size = New System.Drawing.Size(207, 406)
        Me.graphConvergence.TabIndex = 7
        '
        'TmrGraphRefresh
        '
        Me.TmrGraphRefresh.Enabled = True
        Me.TmrGraphRefresh.Interval = 2000
        '
        'LblConvergence
        '
        Me.LblConvergence.AutoSize = True
        Me.LblConvergence.Location = New System.Drawing.Point(757, 9)
        Me.LblConvergence.Name = "LblConvergence"
        Me.LblConvergence.Size = New System.Drawing.Size(80, 15)
        Me.LblConvergence.TabIndex = 10
        Me.LblConvergence.Text = "Convergence"
        '
        'CmdSelectElements
        '
        Me.CmdSelectElements.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.CmdSelectElements.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSelectElements.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSelectElements.Enabled = False
        Me.CmdSelectElements.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectElements.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSelectElements.Location = New System.Drawing.Point(629, 133)
        Me.CmdSelectElements.Name = "CmdSelectElements"
        Me.CmdSelectElements.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSelectElements.Size = New System.Drawing.Size(125, 25)
        Me.CmdSelectElements.TabIndex = 5
        Me.CmdSelectElements.Text = "Select elements"
        Me.CmdSelectElements.UseVisualStyleBackColor = False
        '
        'CmdSelectNodes
        '
        Me.CmdSelectNodes.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.CmdSelectNodes.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSelectNodes.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSelectNodes.Enabled = False
        Me.CmdSelectNodes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectNodes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSelectNodes.Location = New System.Drawing.Point(498, 133)
        Me.CmdSelectNodes.Name = "CmdSelectNodes"
        Me.CmdSelectNodes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSelectNodes.Size = New System.Drawing.Size(125, 25)
        Me.CmdSelectNodes.TabIndex = 4
        Me.CmdSelectNodes.Text = "Select nodes"
        Me.CmdSelectNodes.UseVisualStyleBackColor = False
        '
        'txtElapsedTime
        '
        Me.txtElapsedTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtElapsedTime.Location = New System.Drawing.Point(12, 441)
        Me.txtElapsedTime.Name = "txtElapsedTime"
        Me.txtElapsedTime.ReadOnly = True
        Me.txtElapsedTime.Size = New System.Drawing.Size(80, 21)
        Me.txtElapsedTime.TabIndex = 13
        Me.txtElapsedTime.TabStop = False
        '
        'TmrElapsedTime
        '
        Me.TmrElapsedTime.Enabled = True
        Me.TmrElapsedTime.Interval = 1000
        '
        'CmdOpenWorkingDir
        '
        Me.CmdOpenWorkingDir.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.CmdOpenWorkingDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOpenWorkingDir.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOpenWorkingDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOpenWorkingDir.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOpenWorkingDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOpenWorkingDir.Location = New System.Drawing.Point(386, 439)
        Me.CmdOpenWorkingDir.Name = "CmdOpenWorkingDir"
        Me.CmdOpenWorkingDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOpenWorkingDir.Size = New System.Drawing.Size(167, 25)
        Me.CmdOpenWorkingDir.TabIndex = 10
        Me.CmdOpenWorkingDir.Text = "Open working directory"
        Me.CmdOpenWorkingDir.UseVisualStyleBackColor = False
        '
        'FrmExternalSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdHide
        Me.ClientSize = New System.Drawing.Size(979, 476)
        Me.Controls.Add(Me.CmdOpenWorkingDir)
        Me.Controls.Add(Me.txtElapsedTime)
        Me.Controls.Add(Me.CmdSelectNodes)
        Me.Controls.Add(Me.CmdSelectElements)
        Me.Controls.Add(Me.LblConvergence)
        Me.Controls.Add(Me.graphConvergence)
        Me.Controls.Add(Me.cmdLoadSolution)
        Me.Controls.Add(Me.cmdCancelSolve)
        Me.Controls.Add(Me.cmdHide)
        Me.Controls.Add(Me.cmdInputFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtErrors)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtOutput)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.MinimumSize = New System.Drawing.Size(782, 300)
        Me.Name = "FrmExternalSolver"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "#"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtErrors As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdInputFile As System.Windows.Forms.Button
    Public WithEvents cmdHide As System.Windows.Forms.Button
    Public WithEvents cmdCancelSolve As System.Windows.Forms.Button
    Public WithEvents cmdLoadSolution As System.Windows.Forms.Button
    Friend WithEvents graphConvergence As ZedGraph.ZedGraphControl
    Friend WithEvents TmrGraphRefresh As System.Windows.Forms.Timer
    Friend WithEvents LblConvergence As System.Windows.Forms.Label
    Public WithEvents CmdSelectElements As System.Windows.Forms.Button
    Public WithEvents CmdSelectNodes As System.Windows.Forms.Button
    Friend WithEvents txtElapsedTime As System.Windows.Forms.TextBox
    Friend WithEvents TmrElapsedTime As System.Windows.Forms.Timer
    Public WithEvents CmdOpenWorkingDir As System.Windows.Forms.Button
End Class
