<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCADmesher
    Inherits System.Windows.Forms.Form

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grpMesher = New System.Windows.Forms.GroupBox()
        Me.optNetgen = New System.Windows.Forms.RadioButton()
        Me.optNetgen6 = New System.Windows.Forms.RadioButton()
        Me.optGmsh = New System.Windows.Forms.RadioButton()
        Me.lblMaxSize = New System.Windows.Forms.Label()
        Me.txtMaxSizeLocator = New System.Windows.Forms.TextBox()
        Me.lblMinSize = New System.Windows.Forms.Label()
        Me.txtMinSizeLocator = New System.Windows.Forms.TextBox()
        Me.lblGrading = New System.Windows.Forms.Label()
        Me.txtGrading = New System.Windows.Forms.TextBox()
        Me.chkSecondOrder = New System.Windows.Forms.CheckBox()
        Me.chkVolumeMesh = New System.Windows.Forms.CheckBox()
        Me.chkQuadDominated = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpMesher.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMesher
        '
        Me.grpMesher.Controls.Add(Me.optNetgen)
        Me.grpMesher.Controls.Add(Me.optNetgen6)
        Me.grpMesher.Controls.Add(Me.optGmsh)
        Me.grpMesher.Location = New System.Drawing.Point(12, 8)
        Me.grpMesher.Name = "grpMesher"
        Me.grpMesher.Size = New System.Drawing.Size(340, 48)
        Me.grpMesher.TabIndex = 0
        Me.grpMesher.TabStop = False
        Me.grpMesher.Text = "Mesher"
        '
        'optNetgen
        '
        Me.optNetgen.AutoSize = True
        Me.optNetgen.Checked = True
        Me.optNetgen.Location = New System.Drawing.Point(10, 20)
        Me.optNetgen.Name = "optNetgen"
        Me.optNetgen.TabIndex = 0
        Me.optNetgen.TabStop = True
        Me.optNetgen.Text = "Netgen"
        '
        'optNetgen6
        '
        Me.optNetgen6.AutoSize = True
        Me.optNetgen6.Location = New System.Drawing.Point(110, 20)
        Me.optNetgen6.Name = "optNetgen6"
        Me.optNetgen6.TabIndex = 1
        Me.optNetgen6.Text = "Netgen 6"
        '
        'optGmsh
        '
        Me.optGmsh.AutoSize = True
        Me.optGmsh.Location = New System.Drawing.Point(220, 20)
        Me.optGmsh.Name = "optGmsh"
        Me.optGmsh.TabIndex = 2
        Me.optGmsh.Text = "Gmsh"
        '
        'lblMaxSize
        '
        Me.lblMaxSize.AutoSize = True
        Me.lblMaxSize.Location = New System.Drawing.Point(12, 70)
        Me.lblMaxSize.Name = "lblMaxSize"
        Me.lblMaxSize.Text = "Maximum element size"
        '
        'txtMaxSizeLocator
        '
        Me.txtMaxSizeLocator.Location = New System.Drawing.Point(160, 66)
        Me.txtMaxSizeLocator.Name = "txtMaxSizeLocator"
        Me.txtMaxSizeLocator.Size = New System.Drawing.Size(155, 21)
        Me.txtMaxSizeLocator.TabIndex = 1
        Me.txtMaxSizeLocator.Visible = False
        '
        'lblMinSize
        '
        Me.lblMinSize.AutoSize = True
        Me.lblMinSize.Location = New System.Drawing.Point(12, 100)
        Me.lblMinSize.Name = "lblMinSize"
        Me.lblMinSize.Text = "Minimum element size"
        '
        'txtMinSizeLocator
        '
        Me.txtMinSizeLocator.Location = New System.Drawing.Point(160, 96)
        Me.txtMinSizeLocator.Name = "txtMinSizeLocator"
        Me.txtMinSizeLocator.Size = New System.Drawing.Size(155, 21)
        Me.txtMinSizeLocator.TabIndex = 2
        Me.txtMinSizeLocator.Visible = False
        '
        'lblGrading
        '
        Me.lblGrading.AutoSize = True
        Me.lblGrading.Location = New System.Drawing.Point(12, 130)
        Me.lblGrading.Name = "lblGrading"
        Me.lblGrading.Text = "Grading (0 to 1)"
        '
        'txtGrading
        '
        Me.txtGrading.Location = New System.Drawing.Point(160, 126)
        Me.txtGrading.Name = "txtGrading"
        Me.txtGrading.Size = New System.Drawing.Size(80, 21)
        Me.txtGrading.TabIndex = 3
        '
        'chkSecondOrder
        '
        Me.chkSecondOrder.AutoSize = True
        Me.chkSecondOrder.Location = New System.Drawing.Point(12, 158)
        Me.chkSecondOrder.Name = "chkSecondOrder"
        Me.chkSecondOrder.TabIndex = 4
        Me.chkSecondOrder.Text = "Second order elements"
        '
        'chkVolumeMesh
        '
        Me.chkVolumeMesh.AutoSize = True
        Me.chkVolumeMesh.Location = New System.Drawing.Point(12, 182)
        Me.chkVolumeMesh.Name = "chkVolumeMesh"
        Me.chkVolumeMesh.TabIndex = 5
        Me.chkVolumeMesh.Text = "Volume mesh"
        '
        'chkQuadDominated
        '
        Me.chkQuadDominated.AutoSize = True
        Me.chkQuadDominated.Location = New System.Drawing.Point(12, 206)
        Me.chkQuadDominated.Name = "chkQuadDominated"
        Me.chkQuadDominated.TabIndex = 6
        Me.chkQuadDominated.Text = "Quad dominated surface mesh"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(196, 236)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(279, 236)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        '
        'frmCADmesher
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(364, 272)
        Me.Controls.Add(Me.grpMesher)
        Me.Controls.Add(Me.lblMaxSize)
        Me.Controls.Add(Me.txtMaxSizeLocator)
        Me.Controls.Add(Me.lblMinSize)
        Me.Controls.Add(Me.txtMinSizeLocator)
        Me.Controls.Add(Me.lblGrading)
        Me.Controls.Add(Me.txtGrading)
        Me.Controls.Add(Me.chkSecondOrder)
        Me.Controls.Add(Me.chkVolumeMesh)
        Me.Controls.Add(Me.chkQuadDominated)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCADmesher"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Meshing parameters"
        Me.grpMesher.ResumeLayout(False)
        Me.grpMesher.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpMesher As System.Windows.Forms.GroupBox
    Friend WithEvents optNetgen As System.Windows.Forms.RadioButton
    Friend WithEvents optNetgen6 As System.Windows.Forms.RadioButton
    Friend WithEvents optGmsh As System.Windows.Forms.RadioButton
    Friend WithEvents lblMaxSize As System.Windows.Forms.Label
    Friend WithEvents txtMaxSizeLocator As System.Windows.Forms.TextBox
    Friend WithEvents lblMinSize As System.Windows.Forms.Label
    Friend WithEvents txtMinSizeLocator As System.Windows.Forms.TextBox
    Friend WithEvents lblGrading As System.Windows.Forms.Label
    Friend WithEvents txtGrading As System.Windows.Forms.TextBox
    Friend WithEvents chkSecondOrder As System.Windows.Forms.CheckBox
    Friend WithEvents chkVolumeMesh As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuadDominated As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
