<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLengthUnit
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblboundingBoxX = New System.Windows.Forms.Label()
        Me.lblboundingBoxY = New System.Windows.Forms.Label()
        Me.lblboundingBoxZ = New System.Windows.Forms.Label()
        Me.txtUnitsLocation = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(270, 163)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(274, 47)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "What is the length unit for geometry in this file? This only affects the mesh nod" & _
    "e coordinates."
        '
        'lblboundingBoxX
        '
        Me.lblboundingBoxX.AutoSize = True
        Me.lblboundingBoxX.Location = New System.Drawing.Point(12, 113)
        Me.lblboundingBoxX.Name = "lblboundingBoxX"
        Me.lblboundingBoxX.Size = New System.Drawing.Size(14, 15)
        Me.lblboundingBoxX.TabIndex = 9
        Me.lblboundingBoxX.Text = "#"
        '
        'lblboundingBoxY
        '
        Me.lblboundingBoxY.AutoSize = True
        Me.lblboundingBoxY.Location = New System.Drawing.Point(12, 128)
        Me.lblboundingBoxY.Name = "lblboundingBoxY"
        Me.lblboundingBoxY.Size = New System.Drawing.Size(14, 15)
        Me.lblboundingBoxY.TabIndex = 10
        Me.lblboundingBoxY.Text = "#"
        '
        'lblboundingBoxZ
        '
        Me.lblboundingBoxZ.AutoSize = True
        Me.lblboundingBoxZ.Location = New System.Drawing.Point(12, 143)
        Me.lblboundingBoxZ.Name = "lblboundingBoxZ"
        Me.lblboundingBoxZ.Size = New System.Drawing.Size(14, 15)
        Me.lblboundingBoxZ.TabIndex = 11
        Me.lblboundingBoxZ.Text = "#"
        '
        'txtUnitsLocation
        '
        Me.txtUnitsLocation.Location = New System.Drawing.Point(131, 65)
        Me.txtUnitsLocation.Name = "txtUnitsLocation"
        Me.txtUnitsLocation.Size = New System.Drawing.Size(76, 21)
        Me.txtUnitsLocation.TabIndex = 15
        Me.txtUnitsLocation.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 15)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Bounding box size:"
        '
        'frmLengthUnit
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(355, 200)
        Me.Controls.Add(Me.txtUnitsLocation)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblboundingBoxZ)
        Me.Controls.Add(Me.lblboundingBoxY)
        Me.Controls.Add(Me.lblboundingBoxX)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLengthUnit"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Length Unit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblboundingBoxX As System.Windows.Forms.Label
    Friend WithEvents lblboundingBoxY As System.Windows.Forms.Label
    Friend WithEvents lblboundingBoxZ As System.Windows.Forms.Label
    Friend WithEvents txtUnitsLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
