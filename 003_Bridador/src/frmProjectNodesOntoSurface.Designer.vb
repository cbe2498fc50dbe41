<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProjectNodesOntoSurface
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.CmdNodes = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdSurface = New System.Windows.Forms.Button()
        Me.LblNodesStatus = New System.Windows.Forms.Label()
        Me.LblSurfaceStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(441, 92)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(353, 92)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'CmdNodes
        '
        Me.CmdNodes.BackColor = System.Drawing.SystemColors.Control
        Me.CmdNodes.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdNodes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdNodes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdNodes.Location = New System.Drawing.Point(247, 22)
        Me.CmdNodes.Name = "CmdNodes"
        Me.CmdNodes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdNodes.Size = New System.Drawing.Size(73, 25)
        Me.CmdNodes.TabIndex = 10
        Me.CmdNodes.Text = "Accept"
        Me.CmdNodes.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(187, 15)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Select the source nodes or faces"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 15)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Select the target faces"
        '
        'CmdSurface
        '
        Me.CmdSurface.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSurface.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSurface.Location = New System.Drawing.Point(247, 53)
        Me.CmdSurface.Name = "CmdSurface"
        Me.CmdSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSurface.Size = New System.Drawing.Size(73, 25)
        Me.CmdSurface.TabIndex = 12
        Me.CmdSurface.Text = "Accept"
        Me.CmdSurface.UseVisualStyleBackColor = False
        '
        'LblNodesStatus
        '
        Me.LblNodesStatus.AutoSize = True
        Me.LblNodesStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblNodesStatus.Location = New System.Drawing.Point(326, 27)
        Me.LblNodesStatus.Name = "LblNodesStatus"
        Me.LblNodesStatus.Size = New System.Drawing.Size(14, 15)
        Me.LblNodesStatus.TabIndex = 16
        Me.LblNodesStatus.Text = "#"
        '
        'LblSurfaceStatus
        '
        Me.LblSurfaceStatus.AutoSize = True
        Me.LblSurfaceStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblSurfaceStatus.Location = New System.Drawing.Point(326, 58)
        Me.LblSurfaceStatus.Name = "LblSurfaceStatus"
        Me.LblSurfaceStatus.Size = New System.Drawing.Size(14, 15)
        Me.LblSurfaceStatus.TabIndex = 17
        Me.LblSurfaceStatus.Text = "#"
        '
        'frmProjectNodesOntoSurface
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(530, 133)
        Me.Controls.Add(Me.LblSurfaceStatus)
        Me.Controls.Add(Me.LblNodesStatus)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdSurface)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmdNodes)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProjectNodesOntoSurface"
        Me.ShowInTaskbar = False
        Me.Text = "Project Onto Surface"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents CmdNodes As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents CmdSurface As System.Windows.Forms.Button
    Friend WithEvents LblNodesStatus As System.Windows.Forms.Label
    Friend WithEvents LblSurfaceStatus As System.Windows.Forms.Label
End Class
