<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNodeCoordinates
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
        Me.lblCoordinateSystem = New System.Windows.Forms.Label()
        Me.txtCoordinateSystem = New System.Windows.Forms.TextBox()
        Me.lblX = New System.Windows.Forms.Label()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.lblY = New System.Windows.Forms.Label()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.txtZ = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblCoordinateSystem
        '
        Me.lblCoordinateSystem.AutoSize = True
        Me.lblCoordinateSystem.Location = New System.Drawing.Point(12, 15)
        Me.lblCoordinateSystem.Name = "lblCoordinateSystem"
        Me.lblCoordinateSystem.Text = "Coordinate system"
        '
        'txtCoordinateSystem
        '
        Me.txtCoordinateSystem.Location = New System.Drawing.Point(130, 12)
        Me.txtCoordinateSystem.Name = "txtCoordinateSystem"
        Me.txtCoordinateSystem.Size = New System.Drawing.Size(121, 21)
        Me.txtCoordinateSystem.TabIndex = 0
        Me.txtCoordinateSystem.Visible = False
        '
        'lblX
        '
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(12, 50)
        Me.lblX.Name = "lblX"
        Me.lblX.Text = "X"
        '
        'txtX
        '
        Me.txtX.Location = New System.Drawing.Point(60, 46)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(155, 21)
        Me.txtX.TabIndex = 1
        Me.txtX.Visible = False
        '
        'lblY
        '
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(12, 80)
        Me.lblY.Name = "lblY"
        Me.lblY.Text = "Y"
        '
        'txtY
        '
        Me.txtY.Location = New System.Drawing.Point(60, 76)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(155, 21)
        Me.txtY.TabIndex = 2
        Me.txtY.Visible = False
        '
        'lblZ
        '
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(12, 110)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Text = "Z"
        '
        'txtZ
        '
        Me.txtZ.Location = New System.Drawing.Point(60, 106)
        Me.txtZ.Name = "txtZ"
        Me.txtZ.Size = New System.Drawing.Size(155, 21)
        Me.txtZ.TabIndex = 3
        Me.txtZ.Visible = False
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(150, 146)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(229, 146)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'frmNodeCoordinates
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(314, 182)
        Me.Controls.Add(Me.lblCoordinateSystem)
        Me.Controls.Add(Me.txtCoordinateSystem)
        Me.Controls.Add(Me.lblX)
        Me.Controls.Add(Me.txtX)
        Me.Controls.Add(Me.lblY)
        Me.Controls.Add(Me.txtY)
        Me.Controls.Add(Me.lblZ)
        Me.Controls.Add(Me.txtZ)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNodeCoordinates"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Node coordinates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCoordinateSystem As System.Windows.Forms.Label
    Friend WithEvents txtCoordinateSystem As System.Windows.Forms.TextBox
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents txtZ As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
