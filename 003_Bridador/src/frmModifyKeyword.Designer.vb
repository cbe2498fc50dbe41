<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmModifyKeyword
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstKeywords = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RdoOmit = New System.Windows.Forms.RadioButton()
        Me.RdoSetParameter = New System.Windows.Forms.RadioButton()
        Me.LblParameterName = New System.Windows.Forms.Label()
        Me.TxtParameterName = New System.Windows.Forms.TextBox()
        Me.LblValue = New System.Windows.Forms.Label()
        Me.TxtValue = New System.Windows.Forms.TextBox()
        Me.RdoOmitParameter = New System.Windows.Forms.RadioButton()
        Me.LblParameterNameRemove = New System.Windows.Forms.Label()
        Me.TxtParameterNameRemove = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "When this keyword would be generated ..."
        '
        'lstKeywords
        '
        Me.lstKeywords.FormattingEnabled = True
        Me.lstKeywords.Location = New System.Drawing.Point(12, 32)
        Me.lstKeywords.Name = "lstKeywords"
        Me.lstKeywords.Size = New System.Drawing.Size(250, 300)
        Me.lstKeywords.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(276, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "... do this"
        '
        'RdoOmit
        '
        Me.RdoOmit.AutoSize = True
        Me.RdoOmit.Checked = True
        Me.RdoOmit.Location = New System.Drawing.Point(279, 36)
        Me.RdoOmit.Name = "RdoOmit"
        Me.RdoOmit.TabIndex = 1
        Me.RdoOmit.TabStop = True
        Me.RdoOmit.Text = "Omit keyword block"
        '
        'RdoSetParameter
        '
        Me.RdoSetParameter.AutoSize = True
        Me.RdoSetParameter.Location = New System.Drawing.Point(279, 66)
        Me.RdoSetParameter.Name = "RdoSetParameter"
        Me.RdoSetParameter.TabIndex = 2
        Me.RdoSetParameter.Text = "Set parameter"
        '
        'LblParameterName
        '
        Me.LblParameterName.AutoSize = True
        Me.LblParameterName.Location = New System.Drawing.Point(298, 94)
        Me.LblParameterName.Name = "LblParameterName"
        Me.LblParameterName.Text = "Name"
        '
        'TxtParameterName
        '
        Me.TxtParameterName.Enabled = False
        Me.TxtParameterName.Location = New System.Drawing.Point(350, 90)
        Me.TxtParameterName.Name = "TxtParameterName"
        Me.TxtParameterName.Size = New System.Drawing.Size(150, 21)
        Me.TxtParameterName.TabIndex = 3
        '
        'LblValue
        '
        Me.LblValue.AutoSize = True
        Me.LblValue.Location = New System.Drawing.Point(298, 122)
        Me.LblValue.Name = "LblValue"
        Me.LblValue.Text = "Value"
        '
        'TxtValue
        '
        Me.TxtValue.Enabled = False
        Me.TxtValue.Location = New System.Drawing.Point(350, 118)
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(150, 21)
        Me.TxtValue.TabIndex = 4
        '
        'RdoOmitParameter
        '
        Me.RdoOmitParameter.AutoSize = True
        Me.RdoOmitParameter.Location = New System.Drawing.Point(279, 152)
        Me.RdoOmitParameter.Name = "RdoOmitParameter"
        Me.RdoOmitParameter.TabIndex = 5
        Me.RdoOmitParameter.Text = "Omit parameter"
        '
        'LblParameterNameRemove
        '
        Me.LblParameterNameRemove.AutoSize = True
        Me.LblParameterNameRemove.Location = New System.Drawing.Point(298, 180)
        Me.LblParameterNameRemove.Name = "LblParameterNameRemove"
        Me.LblParameterNameRemove.Text = "Name"
        '
        'TxtParameterNameRemove
        '
        Me.TxtParameterNameRemove.Enabled = False
        Me.TxtParameterNameRemove.Location = New System.Drawing.Point(350, 176)
        Me.TxtParameterNameRemove.Name = "TxtParameterNameRemove"
        Me.TxtParameterNameRemove.Size = New System.Drawing.Size(150, 21)
        Me.TxtParameterNameRemove.TabIndex = 6
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(348, 307)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(427, 307)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        '
        'frmModifyKeyword
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(514, 344)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstKeywords)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RdoOmit)
        Me.Controls.Add(Me.RdoSetParameter)
        Me.Controls.Add(Me.LblParameterName)
        Me.Controls.Add(Me.TxtParameterName)
        Me.Controls.Add(Me.LblValue)
        Me.Controls.Add(Me.TxtValue)
        Me.Controls.Add(Me.RdoOmitParameter)
        Me.Controls.Add(Me.LblParameterNameRemove)
        Me.Controls.Add(Me.TxtParameterNameRemove)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmModifyKeyword"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Modify keyword"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstKeywords As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RdoOmit As System.Windows.Forms.RadioButton
    Friend WithEvents RdoSetParameter As System.Windows.Forms.RadioButton
    Friend WithEvents LblParameterName As System.Windows.Forms.Label
    Friend WithEvents TxtParameterName As System.Windows.Forms.TextBox
    Friend WithEvents LblValue As System.Windows.Forms.Label
    Friend WithEvents TxtValue As System.Windows.Forms.TextBox
    Friend WithEvents RdoOmitParameter As System.Windows.Forms.RadioButton
    Friend WithEvents LblParameterNameRemove As System.Windows.Forms.Label
    Friend WithEvents TxtParameterNameRemove As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
