<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRefineCustom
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblR = New System.Windows.Forms.Label()
        Me.txtR = New System.Windows.Forms.TextBox()
        Me.lblS = New System.Windows.Forms.Label()
        Me.txtS = New System.Windows.Forms.TextBox()
        Me.lblT = New System.Windows.Forms.Label()
        Me.txtT = New System.Windows.Forms.TextBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 10)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(236, 30)
        Me.lblInfo.Text = "Divisions of each selected element along its local directions"
        '
        'lblR
        '
        Me.lblR.AutoSize = True
        Me.lblR.Location = New System.Drawing.Point(12, 48)
        Me.lblR.Name = "lblR"
        Me.lblR.Text = "r"
        '
        'txtR
        '
        Me.txtR.Location = New System.Drawing.Point(40, 45)
        Me.txtR.Name = "txtR"
        Me.txtR.Size = New System.Drawing.Size(60, 21)
        Me.txtR.TabIndex = 0
        Me.txtR.Text = "2"
        '
        'lblS
        '
        Me.lblS.AutoSize = True
        Me.lblS.Location = New System.Drawing.Point(12, 76)
        Me.lblS.Name = "lblS"
        Me.lblS.Text = "s"
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(40, 73)
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(60, 21)
        Me.txtS.TabIndex = 1
        Me.txtS.Text = "2"
        '
        'lblT
        '
        Me.lblT.AutoSize = True
        Me.lblT.Location = New System.Drawing.Point(12, 104)
        Me.lblT.Name = "lblT"
        Me.lblT.Text = "t"
        '
        'txtT
        '
        Me.txtT.Location = New System.Drawing.Point(40, 101)
        Me.txtT.Name = "txtT"
        Me.txtT.Size = New System.Drawing.Size(60, 21)
        Me.txtT.TabIndex = 2
        Me.txtT.Text = "2"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(94, 136)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(73, 25)
        Me.cmdApply.TabIndex = 3
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(175, 136)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmRefineCustom
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(260, 170)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblR)
        Me.Controls.Add(Me.txtR)
        Me.Controls.Add(Me.lblS)
        Me.Controls.Add(Me.txtS)
        Me.Controls.Add(Me.lblT)
        Me.Controls.Add(Me.txtT)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmRefineCustom"
        Me.ShowIcon = False
        Me.Text = "Refine custom"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblR As System.Windows.Forms.Label
    Friend WithEvents txtR As System.Windows.Forms.TextBox
    Friend WithEvents lblS As System.Windows.Forms.Label
    Friend WithEvents txtS As System.Windows.Forms.TextBox
    Friend WithEvents lblT As System.Windows.Forms.Label
    Friend WithEvents txtT As System.Windows.Forms.TextBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button

End Class
