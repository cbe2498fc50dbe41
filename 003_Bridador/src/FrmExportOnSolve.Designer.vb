<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmExportOnSolve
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
        Me.lblPath = New System.Windows.Forms.Label()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lblPlaceholder = New System.Windows.Forms.Label()
        Me.LblFormat = New System.Windows.Forms.Label()
        Me.rdoSparse = New System.Windows.Forms.RadioButton()
        Me.rdoDense = New System.Windows.Forms.RadioButton()
        Me.chkUserLocale = New System.Windows.Forms.CheckBox()
        Me.LblUnits = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(12, 15)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Text = "File"
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(60, 12)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(330, 21)
        Me.TxtPath.TabIndex = 0
        Me.TxtPath.Text = ""
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(396, 10)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(72, 25)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "Browse..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'lblPlaceholder
        '
        Me.lblPlaceholder.Location = New System.Drawing.Point(60, 38)
        Me.lblPlaceholder.Name = "lblPlaceholder"
        Me.lblPlaceholder.Size = New System.Drawing.Size(400, 15)
        Me.lblPlaceholder.Text = "<f> stands for the model's file name without its extension."
        '
        'LblFormat
        '
        Me.LblFormat.AutoSize = True
        Me.LblFormat.Location = New System.Drawing.Point(12, 66)
        Me.LblFormat.Name = "LblFormat"
        Me.LblFormat.Text = "Format"
        '
        'rdoSparse
        '
        Me.rdoSparse.Checked = True
        Me.rdoSparse.AutoSize = True
        Me.rdoSparse.Location = New System.Drawing.Point(80, 64)
        Me.rdoSparse.Name = "rdoSparse"
        Me.rdoSparse.TabIndex = 2
        Me.rdoSparse.Text = "Sparse"
        '
        'rdoDense
        '
        Me.rdoDense.AutoSize = True
        Me.rdoDense.Location = New System.Drawing.Point(170, 64)
        Me.rdoDense.Name = "rdoDense"
        Me.rdoDense.TabIndex = 3
        Me.rdoDense.Text = "Dense"
        '
        'chkUserLocale
        '
        Me.chkUserLocale.AutoSize = True
        Me.chkUserLocale.Location = New System.Drawing.Point(12, 94)
        Me.chkUserLocale.Name = "chkUserLocale"
        Me.chkUserLocale.TabIndex = 4
        Me.chkUserLocale.Text = "Use the number format of this computer (CSV)"
        '
        'LblUnits
        '
        Me.LblUnits.Location = New System.Drawing.Point(12, 122)
        Me.LblUnits.Name = "LblUnits"
        Me.LblUnits.Size = New System.Drawing.Size(456, 15)
        Me.LblUnits.Text = "Values are written in the model's unit system."
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(314, 164)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(395, 164)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'FrmExportOnSolve
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(480, 200)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.lblPlaceholder)
        Me.Controls.Add(Me.LblFormat)
        Me.Controls.Add(Me.rdoSparse)
        Me.Controls.Add(Me.rdoDense)
        Me.Controls.Add(Me.chkUserLocale)
        Me.Controls.Add(Me.LblUnits)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Name = "FrmExportOnSolve"
        Me.ShowIcon = False
        Me.Text = "Export on solve"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblPlaceholder As System.Windows.Forms.Label
    Friend WithEvents LblFormat As System.Windows.Forms.Label
    Friend WithEvents rdoSparse As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDense As System.Windows.Forms.RadioButton
    Friend WithEvents chkUserLocale As System.Windows.Forms.CheckBox
    Friend WithEvents LblUnits As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
