<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmElementList
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents cmdEdit As System.Windows.Forms.Button
    Public WithEvents Command1 As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.LstElements = New System.Windows.Forms.ListView()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.TabGroup = New System.Windows.Forms.TabControl()
        Me.TabNodeList = New System.Windows.Forms.TabPage()
        Me.LstNodes = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabElementList = New System.Windows.Forms.TabPage()
        Me.TabGroup.SuspendLayout()
        Me.TabNodeList.SuspendLayout()
        Me.TabElementList.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEdit.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEdit.Location = New System.Drawing.Point(537, 332)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEdit.Size = New System.Drawing.Size(73, 25)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit"
        Me.cmdEdit.UseVisualStyleBackColor = False
        '
        'Command1
        '
        Me.Command1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command1.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(616, 332)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 3
        Me.Command1.Text = "Close"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'LstElements
        '
        Me.LstElements.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LstElements.FullRowSelect = True
        Me.LstElements.GridLines = True
        Me.LstElements.Location = New System.Drawing.Point(6, 6)
        Me.LstElements.Name = "LstElements"
        Me.LstElements.Size = New System.Drawing.Size(657, 274)
        Me.LstElements.TabIndex = 4
        Me.LstElements.UseCompatibleStateImageBehavior = False
        Me.LstElements.View = System.Windows.Forms.View.Details
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelete.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDelete.Location = New System.Drawing.Point(458, 332)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
        Me.cmdDelete.TabIndex = 1
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'TabGroup
        '
        Me.TabGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabGroup.Controls.Add(Me.TabNodeList)
        Me.TabGroup.Controls.Add(Me.TabElementList)
        Me.TabGroup.Location = New System.Drawing.Point(12, 12)
        Me.TabGroup.Name = "TabGroup"
        Me.TabGroup.SelectedIndex = 0
        Me.TabGroup.Size = New System.Drawing.Size(677, 314)
        Me.TabGroup.TabIndex = 0
        '
        'TabNodeList
        '
        Me.TabNodeList.Controls.Add(Me.LstNodes)
        Me.TabNodeList.Location = New System.Drawing.Point(4, 24)
        Me.TabNodeList.Name = "TabNodeList"
        Me.TabNodeList.Padding = New System.Windows.Forms.Padding(3)
        Me.TabNodeList.Size = New System.Drawing.Size(669, 286)
        Me.TabNodeList.TabIndex = 0
        Me.TabNodeList.Text = "Nodes"
        Me.TabNodeList.UseVisualStyleBackColor = True
        '
        'LstNodes
        '
        Me.LstNodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LstNodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.LstNodes.FullRowSelect = True
        Me.LstNodes.HideSelection = False
        Me.LstNodes.Location = New System.Drawing.Point(6, 6)
        Me.LstNodes.Name = "LstNodes"
        Me.LstNodes.Size = New System.Drawing.Size(657, 249)
        Me.LstNodes.TabIndex = 5
        Me.LstNodes.UseCompatibleStateImageBehavior = False
        Me.LstNodes.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Node ID"
        Me.ColumnHeader1.Width = 70
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "X"
        Me.ColumnHeader2.Width = 160
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Y"
        Me.ColumnHeader3.Width = 160
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Z"
        Me.ColumnHeader4.Width = 160
        '
        'TabElementList
        '
        Me.TabElementList.Controls.Add(Me.LstElements)
        Me.TabElementList.Location = New System.Drawing.Point(4, 24)
        Me.TabElementList.Name = "TabElementList"
        Me.TabElementList.Padding = New System.Windows.Forms.Padding(3)
        Me.TabElementList.Size = New System.Drawing.Size(669, 286)
        Me.TabElementList.TabIndex = 1
        Me.TabElementList.Text = "Elements"
        Me.TabElementList.UseVisualStyleBackColor = True
        '
        'frmElementList
        '
        Me.AcceptButton = Me.cmdEdit
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command1
        Me.ClientSize = New System.Drawing.Size(704, 368)
        Me.Controls.Add(Me.TabGroup)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.Command1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(321, 206)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmElementList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.[Show]
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Element List"
        Me.TabGroup.ResumeLayout(False)
        Me.TabNodeList.ResumeLayout(False)
        Me.TabElementList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstElements As System.Windows.Forms.ListView
    Public WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents TabGroup As System.Windows.Forms.TabControl
    Friend WithEvents TabNodeList As System.Windows.Forms.TabPage
    Friend WithEvents TabElementList As System.Windows.Forms.TabPage
    Friend WithEvents LstNodes As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
#End Region
End Class
