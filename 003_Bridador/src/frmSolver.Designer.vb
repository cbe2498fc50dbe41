<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolver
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
        Me.txtMonitor = New System.Windows.Forms.TextBox
        Me.BackgroundSolver = New System.ComponentModel.BackgroundWorker
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.graphConvergence = New ZedGraph.ZedGraphControl
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.lblFullHeight = New System.Windows.Forms.Label
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtMonitor
        '
        Me.txtMonitor.AcceptsReturn = True
        Me.txtMonitor.BackColor = System.Drawing.Color.Cyan
        Me.txtMonitor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMonitor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMonitor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMonitor.ForeColor = System.Drawing.Color.Black
        Me.txtMonitor.Location = New System.Drawing.Point(0, 0)
        Me.txtMonitor.Multiline = True
        Me.txtMonitor.Name = "txtMonitor"
        Me.txtMonitor.ReadOnly = True
        Me.txtMonitor.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMonitor.Size = New System.Drawing.Size(412, 190)
        Me.txtMonitor.TabIndex = 28
        Me.txtMonitor.WordWrap = False
        '
        'BackgroundSolver
        '
        Me.BackgroundSolver.WorkerReportsProgress = True
        Me.BackgroundSolver.WorkerSupportsCancellation = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtMonitor)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.graphConvergence)
        Me.SplitContainer1.Size = New System.Drawing.Size(416, 399)
        Me.SplitContainer1.SplitterDistance = 194
        Me.SplitContainer1.TabIndex = 29
        '
        'graphConvergence
        '
        Me.graphConvergence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.graphConvergence.IsEnableHPan = False
        Me.graphConvergence.IsEnableHZoom = False
        Me.graphConvergence.IsEnableVPan = False
        Me.graphConvergence.IsEnableVZoom = False
        Me.graphConvergence.IsEnableWheelZoom = False
        Me.graphConvergence.IsShowPointValues = True
        Me.graphConvergence.Location = New System.Drawing.Point(0, 0)
        Me.graphConvergence.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.graphConvergence.Name = "graphConvergence"
        Me.graphConvergence.PanButtons = System.Windows.Forms.MouseButtons.Right
        Me.graphConvergence.PanModifierKeys = System.Windows.Forms.Keys.None
        Me.graphConvergence.ScrollGrace = 0
        Me.graphConvergence.ScrollMaxX = 0
        Me.graphConvergence.ScrollMaxY = 0
        Me.graphConvergence.ScrollMaxY2 = 0
        Me.graphConvergence.ScrollMinX = 0
        Me.graphConvergence.ScrollMinY = 0
        Me.graphConvergence.ScrollMinY2 = 0
        Me.graphConvergence.Size = New System.Drawing.Size(412, 197)
        Me.graphConvergence.TabIndex = 3
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(329, 405)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 31
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'tmrRefresh
        '
        Me.tmrRefresh.Enabled = True
        Me.tmrRefresh.Interval = 200
        '
        'lblFullHeight
        '
        Me.lblFullHeight.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFullHeight.Location = New System.Drawing.Point(51, 405)
        Me.lblFullHeight.Name = "lblFullHeight"
        Me.lblFullHeight.Size = New System.Drawing.Size(20, 480)
        Me.lblFullHeight.TabIndex = 32
        Me.lblFullHeight.Text = "#"
        Me.lblFullHeight.Visible = False
        '
        'frmSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(416, 441)
        Me.Controls.Add(Me.lblFullHeight)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(289, 225)
        Me.Name = "frmSolver"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Solver"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtMonitor As System.Windows.Forms.TextBox
    Friend WithEvents BackgroundSolver As System.ComponentModel.BackgroundWorker
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents graphConvergence As ZedGraph.ZedGraphControl
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tmrRefresh As System.Windows.Forms.Timer
    Friend WithEvents lblFullHeight As System.Windows.Forms.Label
End Class
