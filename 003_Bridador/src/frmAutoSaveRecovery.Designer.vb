<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAutoSaveRecovery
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
        Me.LblExplanation = New System.Windows.Forms.Label()
        Me.TxtFileList = New System.Windows.Forms.TextBox()
        Me.CmdOpenFolders = New System.Windows.Forms.Button()
        Me.CmdDelete = New System.Windows.Forms.Button()
        Me.CmdKeep = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblExplanation
        '
        Me.LblExplanation.AutoSize = True
        Me.LblExplanation.Location = New System.Drawing.Point(12, 12)
        Me.LblExplanation.Name = "LblExplanation"
        Me.LblExplanation.Size = New System.Drawing.Size(300, 15)
        Me.LblExplanation.TabIndex = 0
        '
        'TxtFileList
        '
        Me.TxtFileList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtFileList.Location = New System.Drawing.Point(12, 36)
        Me.TxtFileList.Multiline = True
        Me.TxtFileList.Name = "TxtFileList"
        Me.TxtFileList.ReadOnly = True
        Me.TxtFileList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtFileList.Size = New System.Drawing.Size(560, 150)
        Me.TxtFileList.TabIndex = 1
        Me.TxtFileList.WordWrap = False
        '
        'CmdOpenFolders
        '
        Me.CmdOpenFolders.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOpenFolders.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.CmdOpenFolders.Location = New System.Drawing.Point(252, 196)
        Me.CmdOpenFolders.Name = "CmdOpenFolders"
        Me.CmdOpenFolders.Size = New System.Drawing.Size(100, 25)
        Me.CmdOpenFolders.TabIndex = 2
        Me.CmdOpenFolders.Text = "Open folders"
        '
        'CmdDelete
        '
        Me.CmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdDelete.DialogResult = System.Windows.Forms.DialogResult.No
        Me.CmdDelete.Location = New System.Drawing.Point(362, 196)
        Me.CmdDelete.Name = "CmdDelete"
        Me.CmdDelete.Size = New System.Drawing.Size(100, 25)
        Me.CmdDelete.TabIndex = 3
        Me.CmdDelete.Text = "Delete them"
        '
        'CmdKeep
        '
        Me.CmdKeep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdKeep.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdKeep.Location = New System.Drawing.Point(472, 196)
        Me.CmdKeep.Name = "CmdKeep"
        Me.CmdKeep.Size = New System.Drawing.Size(100, 25)
        Me.CmdKeep.TabIndex = 4
        Me.CmdKeep.Text = "Keep them"
        '
        'frmAutoSaveRecovery
        '
        Me.AcceptButton = Me.CmdOpenFolders
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CmdKeep
        Me.ClientSize = New System.Drawing.Size(584, 231)
        Me.Controls.Add(Me.LblExplanation)
        Me.Controls.Add(Me.TxtFileList)
        Me.Controls.Add(Me.CmdOpenFolders)
        Me.Controls.Add(Me.CmdDelete)
        Me.Controls.Add(Me.CmdKeep)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimizeBox = False
        Me.Name = "frmAutoSaveRecovery"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Autosave recovery"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblExplanation As System.Windows.Forms.Label
    Friend WithEvents TxtFileList As System.Windows.Forms.TextBox
    Friend WithEvents CmdOpenFolders As System.Windows.Forms.Button
    Friend WithEvents CmdDelete As System.Windows.Forms.Button
    Friend WithEvents CmdKeep As System.Windows.Forms.Button

End Class
