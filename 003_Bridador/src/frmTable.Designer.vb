<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTable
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblSteps = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lstTable = New System.Windows.Forms.ListView()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.rdoNodeValues = New System.Windows.Forms.RadioButton()
        Me.rdoElemValues = New System.Windows.Forms.RadioButton()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.chkCoords = New System.Windows.Forms.CheckBox()
        Me.chkMaterials = New System.Windows.Forms.CheckBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.lstComponentsAndSelections = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstModes = New System.Windows.Forms.ListView()
        Me.txtTimeTo = New System.Windows.Forms.TextBox()
        Me.txtTimeFrom = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlTimes = New System.Windows.Forms.Panel()
        Me.chkFieldVariablesAll = New System.Windows.Forms.CheckBox()
        Me.chkComponentsAll = New System.Windows.Forms.CheckBox()
        Me.chkStepsAll = New System.Windows.Forms.CheckBox()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.pnlFieldVariables = New System.Windows.Forms.Panel()
        Me.txtUnitsLocation = New System.Windows.Forms.TextBox()
        Me.chkUserLocale = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkCsvTips = New System.Windows.Forms.LinkLabel()
        Me.RdoGlobalValues = New System.Windows.Forms.RadioButton()
        Me.ChkModesAll = New System.Windows.Forms.CheckBox()
        Me.LblModes = New System.Windows.Forms.Label()
        Me.pnlTimes.SuspendLayout()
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
        Me.cmdCancel.Location = New System.Drawing.Point(661, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'lblSteps
        '
        Me.lblSteps.AutoSize = True
        Me.lblSteps.Location = New System.Drawing.Point(71, 9)
        Me.lblSteps.Name = "lblSteps"
        Me.lblSteps.Size = New System.Drawing.Size(35, 15)
        Me.lblSteps.TabIndex = 14
        Me.lblSteps.Text = "Time"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(480, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 15)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Field variables"
        '
        'lstTable
        '
        Me.lstTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTable.FullRowSelect = True
        Me.lstTable.GridLines = True
        Me.lstTable.HideSelection = False
        Me.lstTable.Location = New System.Drawing.Point(12, 211)
        Me.lstTable.Name = "lstTable"
        Me.lstTable.Size = New System.Drawing.Size(724, 114)
        Me.lstTable.TabIndex = 12
        Me.lstTable.UseCompatibleStateImageBehavior = False
        Me.lstTable.View = System.Windows.Forms.View.Details
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(661, 180)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(75, 25)
        Me.cmdUpdate.TabIndex = 10
        Me.cmdUpdate.Text = "Update"
        Me.cmdUpdate.UseVisualStyleBackColor = False
        '
        'rdoNodeValues
        '
        Me.rdoNodeValues.AutoSize = True
        Me.rdoNodeValues.Checked = True
        Me.rdoNodeValues.Location = New System.Drawing.Point(328, 183)
        Me.rdoNodeValues.Name = "rdoNodeValues"
        Me.rdoNodeValues.Size = New System.Drawing.Size(94, 19)
        Me.rdoNodeValues.TabIndex = 10
        Me.rdoNodeValues.TabStop = True
        Me.rdoNodeValues.Text = "Node values"
        Me.rdoNodeValues.UseVisualStyleBackColor = True
        '
        'rdoElemValues
        '
        Me.rdoElemValues.AutoSize = True
        Me.rdoElemValues.Location = New System.Drawing.Point(427, 184)
        Me.rdoElemValues.Name = "rdoElemValues"
        Me.rdoElemValues.Size = New System.Drawing.Size(110, 19)
        Me.rdoElemValues.TabIndex = 11
        Me.rdoElemValues.Text = "Element values"
        Me.rdoElemValues.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCopy.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCopy.Location = New System.Drawing.Point(434, 344)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCopy.Size = New System.Drawing.Size(140, 25)
        Me.cmdCopy.TabIndex = 14
        Me.cmdCopy.Text = "Copy to clipboard"
        Me.cmdCopy.UseVisualStyleBackColor = False
        '
        'chkCoords
        '
        Me.chkCoords.AutoSize = True
        Me.chkCoords.Checked = True
        Me.chkCoords.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCoords.Location = New System.Drawing.Point(15, 184)
        Me.chkCoords.Name = "chkCoords"
        Me.chkCoords.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCoords.Size = New System.Drawing.Size(124, 19)
        Me.chkCoords.TabIndex = 8
        Me.chkCoords.Text = "Node coordinates"
        Me.chkCoords.UseVisualStyleBackColor = True
        '
        'chkMaterials
        '
        Me.chkMaterials.AutoSize = True
        Me.chkMaterials.Checked = True
        Me.chkMaterials.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMaterials.Location = New System.Drawing.Point(246, 184)
        Me.chkMaterials.Name = "chkMaterials"
        Me.chkMaterials.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMaterials.Size = New System.Drawing.Size(76, 19)
        Me.chkMaterials.TabIndex = 9
        Me.chkMaterials.Text = "Materials"
        Me.chkMaterials.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(580, 344)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 15
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'lstComponentsAndSelections
        '
        Me.lstComponentsAndSelections.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstComponentsAndSelections.CheckBoxes = True
        Me.lstComponentsAndSelections.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstComponentsAndSelections.HideSelection = False
        Me.lstComponentsAndSelections.Location = New System.Drawing.Point(180, 27)
        Me.lstComponentsAndSelections.Name = "lstComponentsAndSelections"
        Me.lstComponentsAndSelections.Size = New System.Drawing.Size(233, 147)
        Me.lstComponentsAndSelections.TabIndex = 5
        Me.lstComponentsAndSelections.UseCompatibleStateImageBehavior = False
        Me.lstComponentsAndSelections.View = System.Windows.Forms.View.List
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(235, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 15)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Nodes or elements"
        '
        'lstModes
        '
        Me.lstModes.CheckBoxes = True
        Me.lstModes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstModes.HideSelection = False
        Me.lstModes.Location = New System.Drawing.Point(15, 117)
        Me.lstModes.Name = "lstModes"
        Me.lstModes.Size = New System.Drawing.Size(159, 57)
        Me.lstModes.TabIndex = 1
        Me.lstModes.UseCompatibleStateImageBehavior = False
        Me.lstModes.View = System.Windows.Forms.View.SmallIcon
        '
        'txtTimeTo
        '
        Me.txtTimeTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeTo.Location = New System.Drawing.Point(61, 30)
        Me.txtTimeTo.Name = "txtTimeTo"
        Me.txtTimeTo.Size = New System.Drawing.Size(107, 21)
        Me.txtTimeTo.TabIndex = 3
        '
        'txtTimeFrom
        '
        Me.txtTimeFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeFrom.Location = New System.Drawing.Point(61, 3)
        Me.txtTimeFrom.Name = "txtTimeFrom"
        Me.txtTimeFrom.Size = New System.Drawing.Size(107, 21)
        Me.txtTimeFrom.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 15)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "From"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(20, 15)
        Me.Label4.TabIndex = 103
        Me.Label4.Text = "To"
        '
        'pnlTimes
        '
        Me.pnlTimes.Controls.Add(Me.txtTimeTo)
        Me.pnlTimes.Controls.Add(Me.Label4)
        Me.pnlTimes.Controls.Add(Me.txtTimeFrom)
        Me.pnlTimes.Controls.Add(Me.Label2)
        Me.pnlTimes.Location = New System.Drawing.Point(3, 27)
        Me.pnlTimes.Name = "pnlTimes"
        Me.pnlTimes.Size = New System.Drawing.Size(171, 59)
        Me.pnlTimes.TabIndex = 1
        '
        'chkFieldVariablesAll
        '
        Me.chkFieldVariablesAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFieldVariablesAll.AutoSize = True
        Me.chkFieldVariablesAll.Location = New System.Drawing.Point(419, 8)
        Me.chkFieldVariablesAll.Name = "chkFieldVariablesAll"
        Me.chkFieldVariablesAll.Size = New System.Drawing.Size(39, 19)
        Me.chkFieldVariablesAll.TabIndex = 6
        Me.chkFieldVariablesAll.Text = "All"
        Me.chkFieldVariablesAll.UseVisualStyleBackColor = True
        '
        'chkComponentsAll
        '
        Me.chkComponentsAll.AutoSize = True
        Me.chkComponentsAll.Location = New System.Drawing.Point(180, 8)
        Me.chkComponentsAll.Name = "chkComponentsAll"
        Me.chkComponentsAll.Size = New System.Drawing.Size(39, 19)
        Me.chkComponentsAll.TabIndex = 4
        Me.chkComponentsAll.Text = "All"
        Me.chkComponentsAll.UseVisualStyleBackColor = True
        '
        'chkStepsAll
        '
        Me.chkStepsAll.AutoSize = True
        Me.chkStepsAll.Location = New System.Drawing.Point(15, 8)
        Me.chkStepsAll.Name = "chkStepsAll"
        Me.chkStepsAll.Size = New System.Drawing.Size(39, 19)
        Me.chkStepsAll.TabIndex = 0
        Me.chkStepsAll.Text = "All"
        Me.chkStepsAll.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = True
        Me.lblProgress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProgress.Location = New System.Drawing.Point(16, 235)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(16, 17)
        Me.lblProgress.TabIndex = 108
        Me.lblProgress.Text = "#"
        Me.lblProgress.Visible = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 328)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(157, 15)
        Me.Label5.TabIndex = 109
        Me.Label5.Text = "Write to csv file after solving"
        '
        'txtFileName
        '
        Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileName.Location = New System.Drawing.Point(12, 346)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(253, 21)
        Me.txtFileName.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.txtFileName, "May include <f> for model filename, <c> for configuration name, <t> for table name" & _
        ".")
        '
        'pnlFieldVariables
        '
        Me.pnlFieldVariables.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFieldVariables.AutoScroll = True
        Me.pnlFieldVariables.BackColor = System.Drawing.SystemColors.Window
        Me.pnlFieldVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFieldVariables.Location = New System.Drawing.Point(419, 27)
        Me.pnlFieldVariables.Name = "pnlFieldVariables"
        Me.pnlFieldVariables.Size = New System.Drawing.Size(317, 147)
        Me.pnlFieldVariables.TabIndex = 7
        '
        'txtUnitsLocation
        '
        Me.txtUnitsLocation.Location = New System.Drawing.Point(156, 182)
        Me.txtUnitsLocation.Name = "txtUnitsLocation"
        Me.txtUnitsLocation.Size = New System.Drawing.Size(84, 21)
        Me.txtUnitsLocation.TabIndex = 110
        Me.txtUnitsLocation.Visible = False
        '
        'chkUserLocale
        '
        Me.chkUserLocale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUserLocale.AutoSize = True
        Me.chkUserLocale.Location = New System.Drawing.Point(271, 348)
        Me.chkUserLocale.Name = "chkUserLocale"
        Me.chkUserLocale.Size = New System.Drawing.Size(116, 19)
        Me.chkUserLocale.TabIndex = 111
        Me.chkUserLocale.Text = "Localized format"
        Me.chkUserLocale.UseVisualStyleBackColor = True
        '
        'LinkCsvTips
        '
        Me.LinkCsvTips.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkCsvTips.AutoSize = True
        Me.LinkCsvTips.Location = New System.Drawing.Point(172, 329)
        Me.LinkCsvTips.Name = "LinkCsvTips"
        Me.LinkCsvTips.Size = New System.Drawing.Size(69, 15)
        Me.LinkCsvTips.TabIndex = 112
        Me.LinkCsvTips.TabStop = True
        Me.LinkCsvTips.Text = "More info ..."
        '
        'RdoGlobalValues
        '
        Me.RdoGlobalValues.AutoSize = True
        Me.RdoGlobalValues.Location = New System.Drawing.Point(543, 184)
        Me.RdoGlobalValues.Name = "RdoGlobalValues"
        Me.RdoGlobalValues.Size = New System.Drawing.Size(100, 19)
        Me.RdoGlobalValues.TabIndex = 113
        Me.RdoGlobalValues.Text = "Global values"
        Me.RdoGlobalValues.UseVisualStyleBackColor = True
        '
        'ChkModesAll
        '
        Me.ChkModesAll.AutoSize = True
        Me.ChkModesAll.Location = New System.Drawing.Point(15, 92)
        Me.ChkModesAll.Name = "ChkModesAll"
        Me.ChkModesAll.Size = New System.Drawing.Size(39, 19)
        Me.ChkModesAll.TabIndex = 114
        Me.ChkModesAll.Text = "All"
        Me.ChkModesAll.UseVisualStyleBackColor = True
        '
        'LblModes
        '
        Me.LblModes.AutoSize = True
        Me.LblModes.Location = New System.Drawing.Point(71, 93)
        Me.LblModes.Name = "LblModes"
        Me.LblModes.Size = New System.Drawing.Size(44, 15)
        Me.LblModes.TabIndex = 115
        Me.LblModes.Text = "Modes"
        '
        'frmTable
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(748, 381)
        Me.Controls.Add(Me.ChkModesAll)
        Me.Controls.Add(Me.LblModes)
        Me.Controls.Add(Me.RdoGlobalValues)
        Me.Controls.Add(Me.chkUserLocale)
        Me.Controls.Add(Me.txtUnitsLocation)
        Me.Controls.Add(Me.pnlFieldVariables)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.chkStepsAll)
        Me.Controls.Add(Me.chkComponentsAll)
        Me.Controls.Add(Me.chkFieldVariablesAll)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstComponentsAndSelections)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkMaterials)
        Me.Controls.Add(Me.chkCoords)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.rdoElemValues)
        Me.Controls.Add(Me.rdoNodeValues)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.lstTable)
        Me.Controls.Add(Me.lblSteps)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LinkCsvTips)
        Me.Controls.Add(Me.pnlTimes)
        Me.Controls.Add(Me.lstModes)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(764, 310)
        Me.Name = "frmTable"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Table"
        Me.pnlTimes.ResumeLayout(False)
        Me.pnlTimes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSteps As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstTable As System.Windows.Forms.ListView
    Public WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents rdoNodeValues As System.Windows.Forms.RadioButton
    Friend WithEvents rdoElemValues As System.Windows.Forms.RadioButton
    Public WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents chkCoords As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaterials As System.Windows.Forms.CheckBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lstComponentsAndSelections As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstModes As System.Windows.Forms.ListView
    Friend WithEvents txtTimeTo As System.Windows.Forms.TextBox
    Friend WithEvents txtTimeFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlTimes As System.Windows.Forms.Panel
    Friend WithEvents chkFieldVariablesAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkComponentsAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkStepsAll As System.Windows.Forms.CheckBox
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents pnlFieldVariables As System.Windows.Forms.Panel
    Friend WithEvents txtUnitsLocation As System.Windows.Forms.TextBox
    Friend WithEvents chkUserLocale As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkCsvTips As System.Windows.Forms.LinkLabel
    Friend WithEvents RdoGlobalValues As System.Windows.Forms.RadioButton
    Friend WithEvents ChkModesAll As System.Windows.Forms.CheckBox
    Friend WithEvents LblModes As System.Windows.Forms.Label

End Class
