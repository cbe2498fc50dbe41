<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnimate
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
        Me.Command2 = New System.Windows.Forms.Button()
        Me.txtCycleTime = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdPlayCont = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboZ = New System.Windows.Forms.ComboBox()
        Me.cboY = New System.Windows.Forms.ComboBox()
        Me.cboX = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFactor = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Command2
        '
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(240, 144)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(73, 25)
        Me.Command2.TabIndex = 8
        Me.Command2.Text = "Close"
        Me.Command2.UseVisualStyleBackColor = False
        '
        'txtCycleTime
        '
        Me.txtCycleTime.Location = New System.Drawing.Point(189, 3)
        Me.txtCycleTime.Name = "txtCycleTime"
        Me.txtCycleTime.Size = New System.Drawing.Size(124, 21)
        Me.txtCycleTime.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(101, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 15)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Cycle time (s)"
        '
        'cmdStop
        '
        Me.cmdStop.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStop.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStop.Location = New System.Drawing.Point(161, 144)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStop.Size = New System.Drawing.Size(73, 25)
        Me.cmdStop.TabIndex = 7
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'cmdPlayCont
        '
        Me.cmdPlayCont.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPlayCont.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPlayCont.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPlayCont.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPlayCont.Location = New System.Drawing.Point(82, 144)
        Me.cmdPlayCont.Name = "cmdPlayCont"
        Me.cmdPlayCont.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPlayCont.Size = New System.Drawing.Size(73, 25)
        Me.cmdPlayCont.TabIndex = 6
        Me.cmdPlayCont.Text = "Play"
        Me.cmdPlayCont.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(171, 15)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Field value for Z displacement"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(171, 15)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Field value for Y displacement"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(171, 15)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Field value for X displacement"
        '
        'cboZ
        '
        Me.cboZ.FormattingEnabled = True
        Me.cboZ.Location = New System.Drawing.Point(189, 88)
        Me.cboZ.Name = "cboZ"
        Me.cboZ.Size = New System.Drawing.Size(124, 23)
        Me.cboZ.TabIndex = 4
        '
        'cboY
        '
        Me.cboY.FormattingEnabled = True
        Me.cboY.Location = New System.Drawing.Point(189, 59)
        Me.cboY.Name = "cboY"
        Me.cboY.Size = New System.Drawing.Size(124, 23)
        Me.cboY.TabIndex = 3
        '
        'cboX
        '
        Me.cboX.FormattingEnabled = True
        Me.cboX.Location = New System.Drawing.Point(189, 30)
        Me.cboX.Name = "cboX"
        Me.cboX.Size = New System.Drawing.Size(124, 23)
        Me.cboX.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(69, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(110, 15)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Amplification factor"
        '
        'txtFactor
        '
        Me.txtFactor.Location = New System.Drawing.Point(189, 117)
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.Size = New System.Drawing.Size(124, 21)
        Me.txtFactor.TabIndex = 5
        '
        'frmAnimate
        '
        Me.AcceptButton = Me.cmdPlayCont
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command2
        Me.ClientSize = New System.Drawing.Size(329, 180)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboZ)
        Me.Controls.Add(Me.cboY)
        Me.Controls.Add(Me.cboX)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtFactor)
        Me.Controls.Add(Me.cmdPlayCont)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtCycleTime)
        Me.Controls.Add(Me.Command2)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAnimate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Animation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents Command2 As System.Windows.Forms.Button
    Friend WithEvents txtCycleTime As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cmdStop As System.Windows.Forms.Button
    Public WithEvents cmdPlayCont As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboZ As System.Windows.Forms.ComboBox
    Friend WithEvents cboY As System.Windows.Forms.ComboBox
    Friend WithEvents cboX As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFactor As System.Windows.Forms.TextBox
End Class
