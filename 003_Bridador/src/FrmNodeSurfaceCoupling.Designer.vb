<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmNodeSurfaceCoupling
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
        Me.lblNode = New System.Windows.Forms.Label()
        Me.cboNsNode = New System.Windows.Forms.ComboBox()
        Me.lblSurface = New System.Windows.Forms.Label()
        Me.cboNsSurface = New System.Windows.Forms.ComboBox()
        Me.grpType = New System.Windows.Forms.GroupBox()
        Me.OptRigidBody = New System.Windows.Forms.RadioButton()
        Me.OptRbe3 = New System.Windows.Forms.RadioButton()
        Me.OptKinematic = New System.Windows.Forms.RadioButton()
        Me.OptDistributing = New System.Windows.Forms.RadioButton()
        Me.ChkSurfaceRotDofs = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpType.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNode
        '
        Me.lblNode.AutoSize = True
        Me.lblNode.Location = New System.Drawing.Point(12, 15)
        Me.lblNode.Name = "lblNode"
        Me.lblNode.Text = "Node"
        '
        'cboNsNode
        '
        Me.cboNsNode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsNode.Location = New System.Drawing.Point(110, 12)
        Me.cboNsNode.Name = "cboNsNode"
        Me.cboNsNode.Size = New System.Drawing.Size(398, 23)
        Me.cboNsNode.TabIndex = 0
        '
        'lblSurface
        '
        Me.lblSurface.AutoSize = True
        Me.lblSurface.Location = New System.Drawing.Point(12, 44)
        Me.lblSurface.Name = "lblSurface"
        Me.lblSurface.Text = "Surface"
        '
        'cboNsSurface
        '
        Me.cboNsSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsSurface.Location = New System.Drawing.Point(110, 41)
        Me.cboNsSurface.Name = "cboNsSurface"
        Me.cboNsSurface.Size = New System.Drawing.Size(398, 23)
        Me.cboNsSurface.TabIndex = 1
        '
        'grpType
        '
        Me.grpType.Controls.Add(Me.OptRigidBody)
        Me.grpType.Controls.Add(Me.OptRbe3)
        Me.grpType.Controls.Add(Me.OptKinematic)
        Me.grpType.Controls.Add(Me.OptDistributing)
        Me.grpType.Location = New System.Drawing.Point(12, 72)
        Me.grpType.Name = "grpType"
        Me.grpType.Size = New System.Drawing.Size(496, 118)
        Me.grpType.TabIndex = 2
        Me.grpType.Text = "Coupling"
        '
        'OptRigidBody
        '
        Me.OptRigidBody.Checked = True
        Me.OptRigidBody.AutoSize = True
        Me.OptRigidBody.Location = New System.Drawing.Point(10, 20)
        Me.OptRigidBody.Name = "OptRigidBody"
        Me.OptRigidBody.TabIndex = 3
        Me.OptRigidBody.Text = "Rigid"
        '
        'OptRbe3
        '
        Me.OptRbe3.AutoSize = True
        Me.OptRbe3.Location = New System.Drawing.Point(10, 44)
        Me.OptRbe3.Name = "OptRbe3"
        Me.OptRbe3.TabIndex = 4
        Me.OptRbe3.Text = "Distributing"
        '
        'OptKinematic
        '
        Me.OptKinematic.AutoSize = True
        Me.OptKinematic.Location = New System.Drawing.Point(10, 68)
        Me.OptKinematic.Name = "OptKinematic"
        Me.OptKinematic.TabIndex = 5
        Me.OptKinematic.Text = "*COUPLING, *KINEMATIC (CCX)"
        '
        'OptDistributing
        '
        Me.OptDistributing.AutoSize = True
        Me.OptDistributing.Location = New System.Drawing.Point(10, 92)
        Me.OptDistributing.Name = "OptDistributing"
        Me.OptDistributing.TabIndex = 6
        Me.OptDistributing.Text = "*COUPLING, *DISTRIBUTING (CCX)"
        '
        'ChkSurfaceRotDofs
        '
        Me.ChkSurfaceRotDofs.AutoSize = True
        Me.ChkSurfaceRotDofs.Location = New System.Drawing.Point(12, 196)
        Me.ChkSurfaceRotDofs.Name = "ChkSurfaceRotDofs"
        Me.ChkSurfaceRotDofs.TabIndex = 7
        Me.ChkSurfaceRotDofs.Text = "Couple surface rotations"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(354, 216)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(435, 216)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'FrmNodeSurfaceCoupling
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(520, 250)
        Me.Controls.Add(Me.lblNode)
        Me.Controls.Add(Me.cboNsNode)
        Me.Controls.Add(Me.lblSurface)
        Me.Controls.Add(Me.cboNsSurface)
        Me.Controls.Add(Me.grpType)
        Me.Controls.Add(Me.ChkSurfaceRotDofs)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "FrmNodeSurfaceCoupling"
        Me.ShowIcon = False
        Me.Text = "Node-surface coupling"
        Me.grpType.ResumeLayout(False)
        Me.grpType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNode As System.Windows.Forms.Label
    Friend WithEvents cboNsNode As System.Windows.Forms.ComboBox
    Friend WithEvents lblSurface As System.Windows.Forms.Label
    Friend WithEvents cboNsSurface As System.Windows.Forms.ComboBox
    Friend WithEvents grpType As System.Windows.Forms.GroupBox
    Friend WithEvents OptRigidBody As System.Windows.Forms.RadioButton
    Friend WithEvents OptRbe3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptKinematic As System.Windows.Forms.RadioButton
    Friend WithEvents OptDistributing As System.Windows.Forms.RadioButton
    Friend WithEvents ChkSurfaceRotDofs As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
