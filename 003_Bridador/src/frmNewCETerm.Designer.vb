<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNewCETerm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents txtCoefficient As System.Windows.Forms.TextBox
    Friend WithEvents lblCoefficient As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.txtCoefficient = New System.Windows.Forms.TextBox()
        Me.lblCoefficient = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNode = New System.Windows.Forms.TextBox()
        Me.optUx = New System.Windows.Forms.RadioButton()
        Me.optUy = New System.Windows.Forms.RadioButton()
        Me.optUz = New System.Windows.Forms.RadioButton()
        Me.optRz = New System.Windows.Forms.RadioButton()
        Me.optRy = New System.Windows.Forms.RadioButton()
        Me.optRx = New System.Windows.Forms.RadioButton()
        Me.optV = New System.Windows.Forms.RadioButton()
        Me.optT = New System.Windows.Forms.RadioButton()
        Me.optP = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(452, 204)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 14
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
        Me.cmdOK.Location = New System.Drawing.Point(364, 204)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtCoefficient
        '
        Me.txtCoefficient.AcceptsReturn = True
        Me.txtCoefficient.BackColor = System.Drawing.SystemColors.Window
        Me.txtCoefficient.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCoefficient.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCoefficient.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCoefficient.Location = New System.Drawing.Point(104, 15)
        Me.txtCoefficient.MaxLength = 0
        Me.txtCoefficient.Name = "txtCoefficient"
        Me.txtCoefficient.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCoefficient.Size = New System.Drawing.Size(155, 21)
        Me.txtCoefficient.TabIndex = 0
        Me.txtCoefficient.Visible = False
        '
        'lblCoefficient
        '
        Me.lblCoefficient.AutoSize = True
        Me.lblCoefficient.Location = New System.Drawing.Point(12, 18)
        Me.lblCoefficient.Name = "lblCoefficient"
        Me.lblCoefficient.Size = New System.Drawing.Size(65, 15)
        Me.lblCoefficient.TabIndex = 13
        Me.lblCoefficient.Text = "Coefficient"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 15)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "DOF"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 170)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 15)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Node"
        '
        'txtNode
        '
        Me.txtNode.AcceptsReturn = True
        Me.txtNode.BackColor = System.Drawing.SystemColors.Window
        Me.txtNode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNode.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNode.Location = New System.Drawing.Point(104, 167)
        Me.txtNode.MaxLength = 0
        Me.txtNode.Name = "txtNode"
        Me.txtNode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNode.Size = New System.Drawing.Size(155, 21)
        Me.txtNode.TabIndex = 12
        '
        'optUx
        '
        Me.optUx.AutoSize = True
        Me.optUx.Checked = True
        Me.optUx.Location = New System.Drawing.Point(104, 42)
        Me.optUx.Name = "optUx"
        Me.optUx.Size = New System.Drawing.Size(125, 19)
        Me.optUx.TabIndex = 1
        Me.optUx.TabStop = True
        Me.optUx.Text = "Displacement in X"
        Me.optUx.UseVisualStyleBackColor = True
        '
        'optUy
        '
        Me.optUy.AutoSize = True
        Me.optUy.Location = New System.Drawing.Point(104, 67)
        Me.optUy.Name = "optUy"
        Me.optUy.Size = New System.Drawing.Size(125, 19)
        Me.optUy.TabIndex = 2
        Me.optUy.Text = "Displacement in Y"
        Me.optUy.UseVisualStyleBackColor = True
        '
        'optUz
        '
        Me.optUz.AutoSize = True
        Me.optUz.Location = New System.Drawing.Point(104, 92)
        Me.optUz.Name = "optUz"
        Me.optUz.Size = New System.Drawing.Size(125, 19)
        Me.optUz.TabIndex = 3
        Me.optUz.TabStop = True
        Me.optUz.Text = "Displacement in Z"
        Me.optUz.UseVisualStyleBackColor = True
        '
        'optRz
        '
        Me.optRz.AutoSize = True
        Me.optRz.Location = New System.Drawing.Point(253, 92)
        Me.optRz.Name = "optRz"
        Me.optRz.Size = New System.Drawing.Size(115, 19)
        Me.optRz.TabIndex = 6
        Me.optRz.TabStop = True
        Me.optRz.Text = "Rotation about Z"
        Me.optRz.UseVisualStyleBackColor = True
        '
        'optRy
        '
        Me.optRy.AutoSize = True
        Me.optRy.Location = New System.Drawing.Point(253, 67)
        Me.optRy.Name = "optRy"
        Me.optRy.Size = New System.Drawing.Size(115, 19)
        Me.optRy.TabIndex = 5
        Me.optRy.TabStop = True
        Me.optRy.Text = "Rotation about Y"
        Me.optRy.UseVisualStyleBackColor = True
        '
        'optRx
        '
        Me.optRx.AutoSize = True
        Me.optRx.Location = New System.Drawing.Point(253, 42)
        Me.optRx.Name = "optRx"
        Me.optRx.Size = New System.Drawing.Size(115, 19)
        Me.optRx.TabIndex = 4
        Me.optRx.TabStop = True
        Me.optRx.Text = "Rotation about X"
        Me.optRx.UseVisualStyleBackColor = True
        '
        'optV
        '
        Me.optV.AutoSize = True
        Me.optV.Location = New System.Drawing.Point(391, 67)
        Me.optV.Name = "optV"
        Me.optV.Size = New System.Drawing.Size(115, 19)
        Me.optV.TabIndex = 8
        Me.optV.TabStop = True
        Me.optV.Text = "Electric potential"
        Me.optV.UseVisualStyleBackColor = True
        '
        'optT
        '
        Me.optT.AutoSize = True
        Me.optT.Location = New System.Drawing.Point(391, 42)
        Me.optT.Name = "optT"
        Me.optT.Size = New System.Drawing.Size(95, 19)
        Me.optT.TabIndex = 7
        Me.optT.TabStop = True
        Me.optT.Text = "Temperature"
        Me.optT.UseVisualStyleBackColor = True
        '
        'optP
        '
        Me.optP.AutoSize = True
        Me.optP.Location = New System.Drawing.Point(391, 92)
        Me.optP.Name = "optP"
        Me.optP.Size = New System.Drawing.Size(76, 19)
        Me.optP.TabIndex = 10
        Me.optP.TabStop = True
        Me.optP.Text = "Pressure"
        Me.optP.UseVisualStyleBackColor = True
        '
        'frmNewCETerm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(539, 239)
        Me.Controls.Add(Me.optP)
        Me.Controls.Add(Me.optV)
        Me.Controls.Add(Me.optT)
        Me.Controls.Add(Me.optRz)
        Me.Controls.Add(Me.optRy)
        Me.Controls.Add(Me.optRx)
        Me.Controls.Add(Me.optUz)
        Me.Controls.Add(Me.optUy)
        Me.Controls.Add(Me.optUx)
        Me.Controls.Add(Me.txtNode)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblCoefficient)
        Me.Controls.Add(Me.txtCoefficient)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewCETerm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "New Term"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtNode As System.Windows.Forms.TextBox
    Friend WithEvents optUx As System.Windows.Forms.RadioButton
    Friend WithEvents optUy As System.Windows.Forms.RadioButton
    Friend WithEvents optUz As System.Windows.Forms.RadioButton
    Friend WithEvents optRz As System.Windows.Forms.RadioButton
    Friend WithEvents optRy As System.Windows.Forms.RadioButton
    Friend WithEvents optRx As System.Windows.Forms.RadioButton
    Friend WithEvents optV As System.Windows.Forms.RadioButton
    Friend WithEvents optT As System.Windows.Forms.RadioButton
    Friend WithEvents optP As System.Windows.Forms.RadioButton
#End Region
End Class
