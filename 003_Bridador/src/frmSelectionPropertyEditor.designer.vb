<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectionPropertyEditor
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnlCheckboxes = New System.Windows.Forms.Panel()
        Me.chk3 = New System.Windows.Forms.CheckBox()
        Me.chk2 = New System.Windows.Forms.CheckBox()
        Me.chk1 = New System.Windows.Forms.CheckBox()
        Me.rdoSubType3 = New System.Windows.Forms.RadioButton()
        Me.rdoSubType2 = New System.Windows.Forms.RadioButton()
        Me.rdoSubType1 = New System.Windows.Forms.RadioButton()
        Me.cboNS = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlTimeOptions = New System.Windows.Forms.Panel()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.txtStart = New System.Windows.Forms.TextBox()
        Me.chkUseInterval = New System.Windows.Forms.CheckBox()
        Me.txtEnd = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.picPicture = New System.Windows.Forms.PictureBox()
        Me.Chk4 = New System.Windows.Forms.CheckBox()
        Me.Chk5 = New System.Windows.Forms.CheckBox()
        Me.Chk6 = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.pnlCheckboxes.SuspendLayout()
        Me.pnlTimeOptions.SuspendLayout()
        CType(Me.picPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(734, 13)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 51
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(655, 13)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 50
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.cmdOK)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 299)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(819, 50)
        Me.Panel1.TabIndex = 37
        '
        'pnlCheckboxes
        '
        Me.pnlCheckboxes.Controls.Add(Me.Chk6)
        Me.pnlCheckboxes.Controls.Add(Me.Chk5)
        Me.pnlCheckboxes.Controls.Add(Me.Chk4)
        Me.pnlCheckboxes.Controls.Add(Me.chk3)
        Me.pnlCheckboxes.Controls.Add(Me.chk2)
        Me.pnlCheckboxes.Controls.Add(Me.chk1)
        Me.pnlCheckboxes.Location = New System.Drawing.Point(15, 39)
        Me.pnlCheckboxes.Name = "pnlCheckboxes"
        Me.pnlCheckboxes.Size = New System.Drawing.Size(318, 142)
        Me.pnlCheckboxes.TabIndex = 52
        Me.pnlCheckboxes.Visible = False
        '
        'chk3
        '
        Me.chk3.AutoSize = True
        Me.chk3.Location = New System.Drawing.Point(0, 50)
        Me.chk3.Name = "chk3"
        Me.chk3.Size = New System.Drawing.Size(40, 19)
        Me.chk3.TabIndex = 6
        Me.chk3.Text = "#3"
        Me.chk3.UseVisualStyleBackColor = True
        '
        'chk2
        '
        Me.chk2.AutoSize = True
        Me.chk2.Location = New System.Drawing.Point(0, 25)
        Me.chk2.Name = "chk2"
        Me.chk2.Size = New System.Drawing.Size(40, 19)
        Me.chk2.TabIndex = 5
        Me.chk2.Text = "#2"
        Me.chk2.UseVisualStyleBackColor = True
        '
        'chk1
        '
        Me.chk1.AutoSize = True
        Me.chk1.Location = New System.Drawing.Point(0, 0)
        Me.chk1.Name = "chk1"
        Me.chk1.Size = New System.Drawing.Size(40, 19)
        Me.chk1.TabIndex = 4
        Me.chk1.Text = "#1"
        Me.chk1.UseVisualStyleBackColor = True
        '
        'rdoSubType3
        '
        Me.rdoSubType3.AutoSize = True
        Me.rdoSubType3.Location = New System.Drawing.Point(223, 97)
        Me.rdoSubType3.Name = "rdoSubType3"
        Me.rdoSubType3.Size = New System.Drawing.Size(39, 19)
        Me.rdoSubType3.TabIndex = 49
        Me.rdoSubType3.TabStop = True
        Me.rdoSubType3.Text = "#3"
        Me.rdoSubType3.UseVisualStyleBackColor = True
        Me.rdoSubType3.Visible = False
        '
        'rdoSubType2
        '
        Me.rdoSubType2.AutoSize = True
        Me.rdoSubType2.Location = New System.Drawing.Point(123, 97)
        Me.rdoSubType2.Name = "rdoSubType2"
        Me.rdoSubType2.Size = New System.Drawing.Size(39, 19)
        Me.rdoSubType2.TabIndex = 48
        Me.rdoSubType2.TabStop = True
        Me.rdoSubType2.Text = "#2"
        Me.rdoSubType2.UseVisualStyleBackColor = True
        Me.rdoSubType2.Visible = False
        '
        'rdoSubType1
        '
        Me.rdoSubType1.AutoSize = True
        Me.rdoSubType1.Location = New System.Drawing.Point(18, 97)
        Me.rdoSubType1.Name = "rdoSubType1"
        Me.rdoSubType1.Size = New System.Drawing.Size(39, 19)
        Me.rdoSubType1.TabIndex = 47
        Me.rdoSubType1.TabStop = True
        Me.rdoSubType1.Text = "#1"
        Me.rdoSubType1.UseVisualStyleBackColor = True
        Me.rdoSubType1.Visible = False
        '
        'cboNS
        '
        Me.cboNS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNS.FormattingEnabled = True
        Me.cboNS.Location = New System.Drawing.Point(99, 12)
        Me.cboNS.Name = "cboNS"
        Me.cboNS.Size = New System.Drawing.Size(237, 23)
        Me.cboNS.TabIndex = 46
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 15)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Apply to"
        '
        'pnlTimeOptions
        '
        Me.pnlTimeOptions.Controls.Add(Me.lblEnd)
        Me.pnlTimeOptions.Controls.Add(Me.lblStart)
        Me.pnlTimeOptions.Controls.Add(Me.txtStart)
        Me.pnlTimeOptions.Controls.Add(Me.chkUseInterval)
        Me.pnlTimeOptions.Controls.Add(Me.txtEnd)
        Me.pnlTimeOptions.Location = New System.Drawing.Point(18, 39)
        Me.pnlTimeOptions.Name = "pnlTimeOptions"
        Me.pnlTimeOptions.Size = New System.Drawing.Size(476, 52)
        Me.pnlTimeOptions.TabIndex = 51
        Me.pnlTimeOptions.Visible = False
        '
        'lblEnd
        '
        Me.lblEnd.AutoSize = True
        Me.lblEnd.BackColor = System.Drawing.SystemColors.Control
        Me.lblEnd.Location = New System.Drawing.Point(146, 31)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(56, 15)
        Me.lblEnd.TabIndex = 31
        Me.lblEnd.Text = "End time"
        Me.lblEnd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.BackColor = System.Drawing.SystemColors.Control
        Me.lblStart.Location = New System.Drawing.Point(146, 4)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(59, 15)
        Me.lblStart.TabIndex = 30
        Me.lblStart.Text = "Start time"
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStart
        '
        Me.txtStart.Location = New System.Drawing.Point(229, 1)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(232, 21)
        Me.txtStart.TabIndex = 2
        Me.txtStart.Visible = False
        '
        'chkUseInterval
        '
        Me.chkUseInterval.AutoSize = True
        Me.chkUseInterval.Location = New System.Drawing.Point(0, 3)
        Me.chkUseInterval.Name = "chkUseInterval"
        Me.chkUseInterval.Size = New System.Drawing.Size(132, 19)
        Me.chkUseInterval.TabIndex = 1
        Me.chkUseInterval.Text = "Apply within interval"
        Me.chkUseInterval.UseVisualStyleBackColor = True
        '
        'txtEnd
        '
        Me.txtEnd.Location = New System.Drawing.Point(229, 28)
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.Size = New System.Drawing.Size(232, 21)
        Me.txtEnd.TabIndex = 3
        Me.txtEnd.Visible = False
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(18, 99)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(14, 15)
        Me.lblComment.TabIndex = 53
        Me.lblComment.Text = "#"
        Me.lblComment.Visible = False
        '
        'picPicture
        '
        Me.picPicture.Location = New System.Drawing.Point(342, 12)
        Me.picPicture.Name = "picPicture"
        Me.picPicture.Size = New System.Drawing.Size(124, 93)
        Me.picPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPicture.TabIndex = 54
        Me.picPicture.TabStop = False
        Me.picPicture.Visible = False
        '
        'Chk4
        '
        Me.Chk4.AutoSize = True
        Me.Chk4.Location = New System.Drawing.Point(0, 75)
        Me.Chk4.Name = "Chk4"
        Me.Chk4.Size = New System.Drawing.Size(40, 19)
        Me.Chk4.TabIndex = 7
        Me.Chk4.Text = "#4"
        Me.Chk4.UseVisualStyleBackColor = True
        '
        'Chk5
        '
        Me.Chk5.AutoSize = True
        Me.Chk5.Location = New System.Drawing.Point(0, 100)
        Me.Chk5.Name = "Chk5"
        Me.Chk5.Size = New System.Drawing.Size(40, 19)
        Me.Chk5.TabIndex = 8
        Me.Chk5.Text = "#5"
        Me.Chk5.UseVisualStyleBackColor = True
        '
        'Chk6
        '
        Me.Chk6.AutoSize = True
        Me.Chk6.Location = New System.Drawing.Point(0, 125)
        Me.Chk6.Name = "Chk6"
        Me.Chk6.Size = New System.Drawing.Size(40, 19)
        Me.Chk6.TabIndex = 9
        Me.Chk6.Text = "#6"
        Me.Chk6.UseVisualStyleBackColor = True
        '
        'frmSelectionPropertyEditor
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(819, 349)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.rdoSubType3)
        Me.Controls.Add(Me.rdoSubType2)
        Me.Controls.Add(Me.rdoSubType1)
        Me.Controls.Add(Me.cboNS)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.picPicture)
        Me.Controls.Add(Me.pnlTimeOptions)
        Me.Controls.Add(Me.pnlCheckboxes)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1100, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(16, 155)
        Me.Name = "frmSelectionPropertyEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Panel1.ResumeLayout(False)
        Me.pnlCheckboxes.ResumeLayout(False)
        Me.pnlCheckboxes.PerformLayout()
        Me.pnlTimeOptions.ResumeLayout(False)
        Me.pnlTimeOptions.PerformLayout()
        CType(Me.picPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlCheckboxes As System.Windows.Forms.Panel
    Friend WithEvents chk3 As System.Windows.Forms.CheckBox
    Friend WithEvents chk2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk1 As System.Windows.Forms.CheckBox
    Friend WithEvents rdoSubType3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSubType2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSubType1 As System.Windows.Forms.RadioButton
    Friend WithEvents cboNS As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlTimeOptions As System.Windows.Forms.Panel
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents chkUseInterval As System.Windows.Forms.CheckBox
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As Label
    Friend WithEvents picPicture As PictureBox
    Friend WithEvents Chk6 As CheckBox
    Friend WithEvents Chk5 As CheckBox
    Friend WithEvents Chk4 As CheckBox
End Class
