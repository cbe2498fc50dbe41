<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmForcedConvection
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
        Me.cboNsSlave = New System.Windows.Forms.ComboBox()
        Me.LblSlave = New System.Windows.Forms.Label()
        Me.cboNsMaster = New System.Windows.Forms.ComboBox()
        Me.LblMaster = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlTied = New System.Windows.Forms.Panel()
        Me.picPicture = New System.Windows.Forms.PictureBox()
        CType(Me.picPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cboNsSlave
        '
        Me.cboNsSlave.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsSlave.FormattingEnabled = True
        Me.cboNsSlave.Location = New System.Drawing.Point(162, 35)
        Me.cboNsSlave.Name = "cboNsSlave"
        Me.cboNsSlave.Size = New System.Drawing.Size(237, 23)
        Me.cboNsSlave.TabIndex = 2
        '
        'LblSlave
        '
        Me.LblSlave.AutoSize = True
        Me.LblSlave.Location = New System.Drawing.Point(12, 38)
        Me.LblSlave.Name = "LblSlave"
        Me.LblSlave.Size = New System.Drawing.Size(135, 15)
        Me.LblSlave.TabIndex = 46
        Me.LblSlave.Text = "Fluid network elements"
        '
        'cboNsMaster
        '
        Me.cboNsMaster.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsMaster.FormattingEnabled = True
        Me.cboNsMaster.Location = New System.Drawing.Point(162, 6)
        Me.cboNsMaster.Name = "cboNsMaster"
        Me.cboNsMaster.Size = New System.Drawing.Size(237, 23)
        Me.cboNsMaster.TabIndex = 1
        '
        'LblMaster
        '
        Me.LblMaster.AutoSize = True
        Me.LblMaster.Location = New System.Drawing.Point(12, 9)
        Me.LblMaster.Name = "LblMaster"
        Me.LblMaster.Size = New System.Drawing.Size(41, 15)
        Me.LblMaster.TabIndex = 45
        Me.LblMaster.Text = "Faces"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(406, 202)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 100
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(485, 202)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 101
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'pnlTied
        '
        Me.pnlTied.Location = New System.Drawing.Point(12, 71)
        Me.pnlTied.Name = "pnlTied"
        Me.pnlTied.Size = New System.Drawing.Size(263, 21)
        Me.pnlTied.TabIndex = 102
        Me.pnlTied.Visible = False
        '
        'picPicture
        '
        Me.picPicture.Location = New System.Drawing.Point(436, 6)
        Me.picPicture.Margin = New System.Windows.Forms.Padding(0)
        Me.picPicture.Name = "picPicture"
        Me.picPicture.Size = New System.Drawing.Size(124, 93)
        Me.picPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPicture.TabIndex = 103
        Me.picPicture.TabStop = False
        Me.picPicture.Visible = False
        '
        'FrmForcedConvection
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(570, 239)
        Me.Controls.Add(Me.picPicture)
        Me.Controls.Add(Me.pnlTied)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cboNsSlave)
        Me.Controls.Add(Me.LblSlave)
        Me.Controls.Add(Me.cboNsMaster)
        Me.Controls.Add(Me.LblMaster)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmForcedConvection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Forced Convection"
        CType(Me.picPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboNsSlave As System.Windows.Forms.ComboBox
    Friend WithEvents LblSlave As System.Windows.Forms.Label
    Friend WithEvents cboNsMaster As System.Windows.Forms.ComboBox
    Friend WithEvents LblMaster As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents pnlTied As System.Windows.Forms.Panel
    Friend WithEvents picPicture As System.Windows.Forms.PictureBox
End Class
