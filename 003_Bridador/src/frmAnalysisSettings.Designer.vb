<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalysisSettings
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
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.txtShift = New System.Windows.Forms.TextBox()
        Me.txtNumModesCyclic = New System.Windows.Forms.TextBox()
        Me.TxtList = New System.Windows.Forms.TextBox()
        Me.TxtRegularFrom = New System.Windows.Forms.TextBox()
        Me.TxtRegularIncrement = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkTimeDependence = New System.Windows.Forms.CheckBox()
        Me.rdoCCX = New System.Windows.Forms.RadioButton()
        Me.rdoNative = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDynRespAlg = New System.Windows.Forms.Label()
        Me.chkModalResponse = New System.Windows.Forms.CheckBox()
        Me.lblFTOL = New System.Windows.Forms.Label()
        Me.txtConvergenceTolerance = New System.Windows.Forms.TextBox()
        Me.lstTypes = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtModes = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblShift = New System.Windows.Forms.Label()
        Me.grpTimeSettings = New System.Windows.Forms.GroupBox()
        Me.LblIncrement = New System.Windows.Forms.Label()
        Me.LblStart = New System.Windows.Forms.Label()
        Me.RdoList = New System.Windows.Forms.RadioButton()
        Me.RdoEveryN = New System.Windows.Forms.RadioButton()
        Me.RdoRegular = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblFrequency2 = New System.Windows.Forms.Label()
        Me.txtFrequency = New System.Windows.Forms.TextBox()
        Me.txtTimePeriod = New System.Windows.Forms.TextBox()
        Me.pnlMaxMinTime = New System.Windows.Forms.Panel()
        Me.chkAutoMax = New System.Windows.Forms.CheckBox()
        Me.txtTimeMin = New System.Windows.Forms.TextBox()
        Me.chkAutoMin = New System.Windows.Forms.CheckBox()
        Me.lblMinStep = New System.Windows.Forms.Label()
        Me.txtTimeMax = New System.Windows.Forms.TextBox()
        Me.lblMaxStep = New System.Windows.Forms.Label()
        Me.txtDRTimestep = New System.Windows.Forms.TextBox()
        Me.lblAutomaticIncrementation = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkAutomaticIncrementation = New System.Windows.Forms.CheckBox()
        Me.lblDRTimestep = New System.Windows.Forms.Label()
        Me.RdoRadioss = New System.Windows.Forms.RadioButton()
        Me.RdoNastran = New System.Windows.Forms.RadioButton()
        Me.RdoFemaster = New System.Windows.Forms.RadioButton()
        Me.RdoCodeAster = New System.Windows.Forms.RadioButton()
        Me.grpTimeSettings.SuspendLayout()
        Me.pnlMaxMinTime.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(644, 468)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 201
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
        Me.cmdOK.Location = New System.Drawing.Point(565, 468)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 200
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtShift
        '
        Me.txtShift.AcceptsReturn = True
        Me.txtShift.BackColor = System.Drawing.SystemColors.Window
        Me.txtShift.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtShift.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShift.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtShift.Location = New System.Drawing.Point(471, 362)
        Me.txtShift.MaxLength = 0
        Me.txtShift.Name = "txtShift"
        Me.txtShift.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtShift.Size = New System.Drawing.Size(155, 21)
        Me.txtShift.TabIndex = 191
        Me.txtShift.Text = "0"
        Me.ToolTip1.SetToolTip(Me.txtShift, "Greater than 0 and less than the smallest buckling factor")
        '
        'txtNumModesCyclic
        '
        Me.txtNumModesCyclic.Location = New System.Drawing.Point(632, 335)
        Me.txtNumModesCyclic.Name = "txtNumModesCyclic"
        Me.txtNumModesCyclic.ReadOnly = True
        Me.txtNumModesCyclic.Size = New System.Drawing.Size(85, 21)
        Me.txtNumModesCyclic.TabIndex = 187
        Me.ToolTip1.SetToolTip(Me.txtNumModesCyclic, "Number of modes with cyclic symmetry")
        '
        'TxtList
        '
        Me.TxtList.Location = New System.Drawing.Point(206, 263)
        Me.TxtList.Name = "TxtList"
        Me.TxtList.Size = New System.Drawing.Size(155, 21)
        Me.TxtList.TabIndex = 195
        Me.ToolTip1.SetToolTip(Me.TxtList, "Time values separated by commas")
        '
        'TxtRegularFrom
        '
        Me.TxtRegularFrom.Location = New System.Drawing.Point(206, 209)
        Me.TxtRegularFrom.Name = "TxtRegularFrom"
        Me.TxtRegularFrom.Size = New System.Drawing.Size(155, 21)
        Me.TxtRegularFrom.TabIndex = 192
        Me.TxtRegularFrom.Visible = False
        '
        'TxtRegularIncrement
        '
        Me.TxtRegularIncrement.Location = New System.Drawing.Point(206, 236)
        Me.TxtRegularIncrement.Name = "TxtRegularIncrement"
        Me.TxtRegularIncrement.Size = New System.Drawing.Size(155, 21)
        Me.TxtRegularIncrement.TabIndex = 194
        Me.TxtRegularIncrement.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(262, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(73, 15)
        Me.Label5.TabIndex = 185
        Me.Label5.Text = "Quasi-static"
        '
        'chkTimeDependence
        '
        Me.chkTimeDependence.AutoSize = True
        Me.chkTimeDependence.Location = New System.Drawing.Point(471, 15)
        Me.chkTimeDependence.Name = "chkTimeDependence"
        Me.chkTimeDependence.Size = New System.Drawing.Size(15, 14)
        Me.chkTimeDependence.TabIndex = 184
        Me.chkTimeDependence.UseVisualStyleBackColor = True
        '
        'rdoCCX
        '
        Me.rdoCCX.AutoSize = True
        Me.rdoCCX.Location = New System.Drawing.Point(80, 37)
        Me.rdoCCX.Name = "rdoCCX"
        Me.rdoCCX.Size = New System.Drawing.Size(50, 19)
        Me.rdoCCX.TabIndex = 11
        Me.rdoCCX.TabStop = True
        Me.rdoCCX.Text = "CCX"
        Me.rdoCCX.UseVisualStyleBackColor = True
        '
        'rdoNative
        '
        Me.rdoNative.AutoSize = True
        Me.rdoNative.Location = New System.Drawing.Point(80, 12)
        Me.rdoNative.Name = "rdoNative"
        Me.rdoNative.Size = New System.Drawing.Size(66, 19)
        Me.rdoNative.TabIndex = 10
        Me.rdoNative.TabStop = True
        Me.rdoNative.Text = "Internal"
        Me.rdoNative.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 15)
        Me.Label4.TabIndex = 172
        Me.Label4.Text = "Solver"
        '
        'lblDynRespAlg
        '
        Me.lblDynRespAlg.AutoSize = True
        Me.lblDynRespAlg.BackColor = System.Drawing.SystemColors.Control
        Me.lblDynRespAlg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDynRespAlg.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDynRespAlg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDynRespAlg.Location = New System.Drawing.Point(262, 421)
        Me.lblDynRespAlg.Name = "lblDynRespAlg"
        Me.lblDynRespAlg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDynRespAlg.Size = New System.Drawing.Size(166, 15)
        Me.lblDynRespAlg.TabIndex = 170
        Me.lblDynRespAlg.Text = "Dynamic response algorithm"
        '
        'chkModalResponse
        '
        Me.chkModalResponse.AutoSize = True
        Me.chkModalResponse.Location = New System.Drawing.Point(471, 420)
        Me.chkModalResponse.Name = "chkModalResponse"
        Me.chkModalResponse.Size = New System.Drawing.Size(135, 19)
        Me.chkModalResponse.TabIndex = 193
        Me.chkModalResponse.Text = "Mode superposition"
        Me.chkModalResponse.UseVisualStyleBackColor = True
        '
        'lblFTOL
        '
        Me.lblFTOL.AutoSize = True
        Me.lblFTOL.BackColor = System.Drawing.SystemColors.Control
        Me.lblFTOL.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFTOL.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFTOL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFTOL.Location = New System.Drawing.Point(262, 392)
        Me.lblFTOL.Name = "lblFTOL"
        Me.lblFTOL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFTOL.Size = New System.Drawing.Size(134, 15)
        Me.lblFTOL.TabIndex = 143
        Me.lblFTOL.Text = "Convergence tolerance"
        '
        'txtConvergenceTolerance
        '
        Me.txtConvergenceTolerance.AcceptsReturn = True
        Me.txtConvergenceTolerance.BackColor = System.Drawing.SystemColors.Window
        Me.txtConvergenceTolerance.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtConvergenceTolerance.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConvergenceTolerance.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtConvergenceTolerance.Location = New System.Drawing.Point(471, 389)
        Me.txtConvergenceTolerance.MaxLength = 0
        Me.txtConvergenceTolerance.Name = "txtConvergenceTolerance"
        Me.txtConvergenceTolerance.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtConvergenceTolerance.Size = New System.Drawing.Size(155, 21)
        Me.txtConvergenceTolerance.TabIndex = 192
        Me.txtConvergenceTolerance.Text = "0"
        '
        'lstTypes
        '
        Me.lstTypes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lstTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTypes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstTypes.HideSelection = False
        Me.lstTypes.Location = New System.Drawing.Point(12, 137)
        Me.lstTypes.MultiSelect = False
        Me.lstTypes.Name = "lstTypes"
        Me.lstTypes.Size = New System.Drawing.Size(244, 302)
        Me.lstTypes.TabIndex = 20
        Me.lstTypes.UseCompatibleStateImageBehavior = False
        Me.lstTypes.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 230
        '
        'txtModes
        '
        Me.txtModes.Location = New System.Drawing.Point(471, 335)
        Me.txtModes.Name = "txtModes"
        Me.txtModes.Size = New System.Drawing.Size(155, 21)
        Me.txtModes.TabIndex = 190
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(262, 338)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 15)
        Me.Label2.TabIndex = 160
        Me.Label2.Text = "Number of modes"
        '
        'lblShift
        '
        Me.lblShift.AutoSize = True
        Me.lblShift.BackColor = System.Drawing.SystemColors.Control
        Me.lblShift.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShift.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShift.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShift.Location = New System.Drawing.Point(262, 365)
        Me.lblShift.Name = "lblShift"
        Me.lblShift.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShift.Size = New System.Drawing.Size(61, 15)
        Me.lblShift.TabIndex = 152
        Me.lblShift.Text = "Shift point"
        '
        'grpTimeSettings
        '
        Me.grpTimeSettings.Controls.Add(Me.LblIncrement)
        Me.grpTimeSettings.Controls.Add(Me.LblStart)
        Me.grpTimeSettings.Controls.Add(Me.TxtRegularIncrement)
        Me.grpTimeSettings.Controls.Add(Me.TxtRegularFrom)
        Me.grpTimeSettings.Controls.Add(Me.RdoList)
        Me.grpTimeSettings.Controls.Add(Me.TxtList)
        Me.grpTimeSettings.Controls.Add(Me.RdoEveryN)
        Me.grpTimeSettings.Controls.Add(Me.RdoRegular)
        Me.grpTimeSettings.Controls.Add(Me.Label3)
        Me.grpTimeSettings.Controls.Add(Me.LblFrequency2)
        Me.grpTimeSettings.Controls.Add(Me.txtFrequency)
        Me.grpTimeSettings.Controls.Add(Me.txtTimePeriod)
        Me.grpTimeSettings.Controls.Add(Me.pnlMaxMinTime)
        Me.grpTimeSettings.Controls.Add(Me.txtDRTimestep)
        Me.grpTimeSettings.Controls.Add(Me.lblAutomaticIncrementation)
        Me.grpTimeSettings.Controls.Add(Me.Label1)
        Me.grpTimeSettings.Controls.Add(Me.chkAutomaticIncrementation)
        Me.grpTimeSettings.Controls.Add(Me.lblDRTimestep)
        Me.grpTimeSettings.Location = New System.Drawing.Point(265, 32)
        Me.grpTimeSettings.Name = "grpTimeSettings"
        Me.grpTimeSettings.Size = New System.Drawing.Size(452, 297)
        Me.grpTimeSettings.TabIndex = 186
        Me.grpTimeSettings.TabStop = False
        '
        'LblIncrement
        '
        Me.LblIncrement.AutoSize = True
        Me.LblIncrement.Location = New System.Drawing.Point(138, 239)
        Me.LblIncrement.Name = "LblIncrement"
        Me.LblIncrement.Size = New System.Drawing.Size(62, 15)
        Me.LblIncrement.TabIndex = 197
        Me.LblIncrement.Text = "Increment"
        '
        'LblStart
        '
        Me.LblStart.AutoSize = True
        Me.LblStart.Location = New System.Drawing.Point(168, 212)
        Me.LblStart.Name = "LblStart"
        Me.LblStart.Size = New System.Drawing.Size(32, 15)
        Me.LblStart.TabIndex = 196
        Me.LblStart.Text = "Start"
        '
        'RdoList
        '
        Me.RdoList.AutoSize = True
        Me.RdoList.Location = New System.Drawing.Point(11, 264)
        Me.RdoList.Name = "RdoList"
        Me.RdoList.Size = New System.Drawing.Size(122, 19)
        Me.RdoList.TabIndex = 191
        Me.RdoList.TabStop = True
        Me.RdoList.Text = "List of time points"
        Me.RdoList.UseVisualStyleBackColor = True
        '
        'RdoEveryN
        '
        Me.RdoEveryN.AutoSize = True
        Me.RdoEveryN.Location = New System.Drawing.Point(11, 183)
        Me.RdoEveryN.Name = "RdoEveryN"
        Me.RdoEveryN.Size = New System.Drawing.Size(54, 19)
        Me.RdoEveryN.TabIndex = 189
        Me.RdoEveryN.TabStop = True
        Me.RdoEveryN.Text = "Every"
        Me.RdoEveryN.UseVisualStyleBackColor = True
        '
        'RdoRegular
        '
        Me.RdoRegular.AutoSize = True
        Me.RdoRegular.Location = New System.Drawing.Point(11, 210)
        Me.RdoRegular.Name = "RdoRegular"
        Me.RdoRegular.Size = New System.Drawing.Size(133, 19)
        Me.RdoRegular.TabIndex = 190
        Me.RdoRegular.TabStop = True
        Me.RdoRegular.Text = "Regular time points"
        Me.RdoRegular.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 161)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(121, 15)
        Me.Label3.TabIndex = 188
        Me.Label3.Text = "Generate solution at:"
        '
        'LblFrequency2
        '
        Me.LblFrequency2.AutoSize = True
        Me.LblFrequency2.Location = New System.Drawing.Point(367, 186)
        Me.LblFrequency2.Name = "LblFrequency2"
        Me.LblFrequency2.Size = New System.Drawing.Size(65, 15)
        Me.LblFrequency2.TabIndex = 185
        Me.LblFrequency2.Text = "time steps"
        '
        'txtFrequency
        '
        Me.txtFrequency.Location = New System.Drawing.Point(206, 182)
        Me.txtFrequency.Name = "txtFrequency"
        Me.txtFrequency.Size = New System.Drawing.Size(155, 21)
        Me.txtFrequency.TabIndex = 10
        '
        'txtTimePeriod
        '
        Me.txtTimePeriod.AcceptsReturn = True
        Me.txtTimePeriod.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimePeriod.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTimePeriod.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTimePeriod.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimePeriod.Location = New System.Drawing.Point(206, 20)
        Me.txtTimePeriod.MaxLength = 0
        Me.txtTimePeriod.Name = "txtTimePeriod"
        Me.txtTimePeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTimePeriod.Size = New System.Drawing.Size(155, 21)
        Me.txtTimePeriod.TabIndex = 6
        Me.txtTimePeriod.Visible = False
        '
        'pnlMaxMinTime
        '
        Me.pnlMaxMinTime.Controls.Add(Me.chkAutoMax)
        Me.pnlMaxMinTime.Controls.Add(Me.txtTimeMin)
        Me.pnlMaxMinTime.Controls.Add(Me.chkAutoMin)
        Me.pnlMaxMinTime.Controls.Add(Me.lblMinStep)
        Me.pnlMaxMinTime.Controls.Add(Me.txtTimeMax)
        Me.pnlMaxMinTime.Controls.Add(Me.lblMaxStep)
        Me.pnlMaxMinTime.Location = New System.Drawing.Point(11, 99)
        Me.pnlMaxMinTime.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMaxMinTime.Name = "pnlMaxMinTime"
        Me.pnlMaxMinTime.Size = New System.Drawing.Size(438, 52)
        Me.pnlMaxMinTime.TabIndex = 182
        '
        'chkAutoMax
        '
        Me.chkAutoMax.AutoSize = True
        Me.chkAutoMax.Location = New System.Drawing.Point(124, 32)
        Me.chkAutoMax.Name = "chkAutoMax"
        Me.chkAutoMax.Size = New System.Drawing.Size(65, 19)
        Me.chkAutoMax.TabIndex = 181
        Me.chkAutoMax.Text = "Default"
        Me.chkAutoMax.UseVisualStyleBackColor = True
        '
        'txtTimeMin
        '
        Me.txtTimeMin.AcceptsReturn = True
        Me.txtTimeMin.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimeMin.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTimeMin.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTimeMin.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimeMin.Location = New System.Drawing.Point(195, 0)
        Me.txtTimeMin.MaxLength = 0
        Me.txtTimeMin.Name = "txtTimeMin"
        Me.txtTimeMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTimeMin.Size = New System.Drawing.Size(155, 21)
        Me.txtTimeMin.TabIndex = 176
        Me.txtTimeMin.Visible = False
        '
        'chkAutoMin
        '
        Me.chkAutoMin.AutoSize = True
        Me.chkAutoMin.Location = New System.Drawing.Point(124, 5)
        Me.chkAutoMin.Name = "chkAutoMin"
        Me.chkAutoMin.Size = New System.Drawing.Size(65, 19)
        Me.chkAutoMin.TabIndex = 180
        Me.chkAutoMin.Text = "Default"
        Me.chkAutoMin.UseVisualStyleBackColor = True
        '
        'lblMinStep
        '
        Me.lblMinStep.AutoSize = True
        Me.lblMinStep.BackColor = System.Drawing.SystemColors.Control
        Me.lblMinStep.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinStep.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinStep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMinStep.Location = New System.Drawing.Point(-3, 6)
        Me.lblMinStep.Name = "lblMinStep"
        Me.lblMinStep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMinStep.Size = New System.Drawing.Size(112, 15)
        Me.lblMinStep.TabIndex = 177
        Me.lblMinStep.Text = "Minimum time step"
        '
        'txtTimeMax
        '
        Me.txtTimeMax.AcceptsReturn = True
        Me.txtTimeMax.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimeMax.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTimeMax.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTimeMax.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTimeMax.Location = New System.Drawing.Point(195, 27)
        Me.txtTimeMax.MaxLength = 0
        Me.txtTimeMax.Name = "txtTimeMax"
        Me.txtTimeMax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTimeMax.Size = New System.Drawing.Size(155, 21)
        Me.txtTimeMax.TabIndex = 178
        Me.txtTimeMax.Visible = False
        '
        'lblMaxStep
        '
        Me.lblMaxStep.AutoSize = True
        Me.lblMaxStep.BackColor = System.Drawing.SystemColors.Control
        Me.lblMaxStep.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxStep.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxStep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxStep.Location = New System.Drawing.Point(-3, 33)
        Me.lblMaxStep.Name = "lblMaxStep"
        Me.lblMaxStep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxStep.Size = New System.Drawing.Size(114, 15)
        Me.lblMaxStep.TabIndex = 179
        Me.lblMaxStep.Text = "Maximum time step"
        '
        'txtDRTimestep
        '
        Me.txtDRTimestep.AcceptsReturn = True
        Me.txtDRTimestep.BackColor = System.Drawing.SystemColors.Window
        Me.txtDRTimestep.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDRTimestep.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDRTimestep.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDRTimestep.Location = New System.Drawing.Point(206, 47)
        Me.txtDRTimestep.MaxLength = 0
        Me.txtDRTimestep.Name = "txtDRTimestep"
        Me.txtDRTimestep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDRTimestep.Size = New System.Drawing.Size(155, 21)
        Me.txtDRTimestep.TabIndex = 7
        Me.txtDRTimestep.Visible = False
        '
        'lblAutomaticIncrementation
        '
        Me.lblAutomaticIncrementation.AutoSize = True
        Me.lblAutomaticIncrementation.BackColor = System.Drawing.SystemColors.Control
        Me.lblAutomaticIncrementation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAutomaticIncrementation.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAutomaticIncrementation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAutomaticIncrementation.Location = New System.Drawing.Point(8, 78)
        Me.lblAutomaticIncrementation.Name = "lblAutomaticIncrementation"
        Me.lblAutomaticIncrementation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAutomaticIncrementation.Size = New System.Drawing.Size(139, 15)
        Me.lblAutomaticIncrementation.TabIndex = 171
        Me.lblAutomaticIncrementation.Text = "Automatic time stepping"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 15)
        Me.Label1.TabIndex = 158
        Me.Label1.Text = "Time period"
        '
        'chkAutomaticIncrementation
        '
        Me.chkAutomaticIncrementation.AutoSize = True
        Me.chkAutomaticIncrementation.Location = New System.Drawing.Point(206, 80)
        Me.chkAutomaticIncrementation.Name = "chkAutomaticIncrementation"
        Me.chkAutomaticIncrementation.Size = New System.Drawing.Size(15, 14)
        Me.chkAutomaticIncrementation.TabIndex = 8
        Me.chkAutomaticIncrementation.UseVisualStyleBackColor = True
        '
        'lblDRTimestep
        '
        Me.lblDRTimestep.AutoSize = True
        Me.lblDRTimestep.BackColor = System.Drawing.SystemColors.Control
        Me.lblDRTimestep.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDRTimestep.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDRTimestep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDRTimestep.Location = New System.Drawing.Point(8, 51)
        Me.lblDRTimestep.Name = "lblDRTimestep"
        Me.lblDRTimestep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDRTimestep.Size = New System.Drawing.Size(62, 15)
        Me.lblDRTimestep.TabIndex = 132
        Me.lblDRTimestep.Text = "Time step"
        '
        'RdoRadioss
        '
        Me.RdoRadioss.AutoSize = True
        Me.RdoRadioss.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RdoRadioss.Location = New System.Drawing.Point(79, 112)
        Me.RdoRadioss.Name = "RdoRadioss"
        Me.RdoRadioss.Size = New System.Drawing.Size(102, 19)
        Me.RdoRadioss.TabIndex = 15
        Me.RdoRadioss.TabStop = True
        Me.RdoRadioss.Text = "OpenRadioss"
        Me.RdoRadioss.UseVisualStyleBackColor = True
        '
        'RdoNastran
        '
        Me.RdoNastran.AutoSize = True
        Me.RdoNastran.Location = New System.Drawing.Point(79, 87)
        Me.RdoNastran.Name = "RdoNastran"
        Me.RdoNastran.Size = New System.Drawing.Size(67, 19)
        Me.RdoNastran.TabIndex = 14
        Me.RdoNastran.TabStop = True
        Me.RdoNastran.Text = "Mystran"
        Me.RdoNastran.UseVisualStyleBackColor = True
        '
        'RdoFemaster
        '
        Me.RdoFemaster.AutoSize = True
        Me.RdoFemaster.Location = New System.Drawing.Point(179, 37)
        Me.RdoFemaster.Name = "RdoFemaster"
        Me.RdoFemaster.Size = New System.Drawing.Size(77, 19)
        Me.RdoFemaster.TabIndex = 12
        Me.RdoFemaster.TabStop = True
        Me.RdoFemaster.Text = "FEMaster"
        Me.RdoFemaster.UseVisualStyleBackColor = True
        '
        'RdoCodeAster
        '
        Me.RdoCodeAster.AutoSize = True
        Me.RdoCodeAster.Location = New System.Drawing.Point(80, 62)
        Me.RdoCodeAster.Name = "RdoCodeAster"
        Me.RdoCodeAster.Size = New System.Drawing.Size(90, 19)
        Me.RdoCodeAster.TabIndex = 13
        Me.RdoCodeAster.TabStop = True
        Me.RdoCodeAster.Text = "Code_aster"
        Me.RdoCodeAster.UseVisualStyleBackColor = True
        '
        'frmAnalysisSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(731, 504)
        Me.Controls.Add(Me.RdoCodeAster)
        Me.Controls.Add(Me.RdoFemaster)
        Me.Controls.Add(Me.RdoNastran)
        Me.Controls.Add(Me.RdoRadioss)
        Me.Controls.Add(Me.txtNumModesCyclic)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkTimeDependence)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.rdoCCX)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.rdoNative)
        Me.Controls.Add(Me.lstTypes)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.grpTimeSettings)
        Me.Controls.Add(Me.lblDynRespAlg)
        Me.Controls.Add(Me.lblShift)
        Me.Controls.Add(Me.chkModalResponse)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtModes)
        Me.Controls.Add(Me.lblFTOL)
        Me.Controls.Add(Me.txtShift)
        Me.Controls.Add(Me.txtConvergenceTolerance)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(10, 36)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAnalysisSettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Analysis Settings"
        Me.grpTimeSettings.ResumeLayout(False)
        Me.grpTimeSettings.PerformLayout()
        Me.pnlMaxMinTime.ResumeLayout(False)
        Me.pnlMaxMinTime.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtShift As System.Windows.Forms.TextBox
    Friend WithEvents lstTypes As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents txtConvergenceTolerance As System.Windows.Forms.TextBox
    Public WithEvents txtDRTimestep As System.Windows.Forms.TextBox
    Friend WithEvents txtModes As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblShift As System.Windows.Forms.Label
    Public WithEvents lblDRTimestep As System.Windows.Forms.Label
    Public WithEvents lblFTOL As System.Windows.Forms.Label
    Public WithEvents lblDynRespAlg As System.Windows.Forms.Label
    Friend WithEvents chkModalResponse As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutomaticIncrementation As System.Windows.Forms.CheckBox
    Public WithEvents lblAutomaticIncrementation As System.Windows.Forms.Label
    Friend WithEvents rdoCCX As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNative As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents txtTimePeriod As System.Windows.Forms.TextBox
    Public WithEvents txtTimeMax As System.Windows.Forms.TextBox
    Public WithEvents lblMaxStep As System.Windows.Forms.Label
    Public WithEvents txtTimeMin As System.Windows.Forms.TextBox
    Public WithEvents lblMinStep As System.Windows.Forms.Label
    Friend WithEvents chkAutoMax As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoMin As System.Windows.Forms.CheckBox
    Friend WithEvents pnlMaxMinTime As System.Windows.Forms.Panel
    Public WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkTimeDependence As System.Windows.Forms.CheckBox
    Friend WithEvents grpTimeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents LblFrequency2 As System.Windows.Forms.Label
    Friend WithEvents txtFrequency As System.Windows.Forms.TextBox
    Friend WithEvents txtNumModesCyclic As System.Windows.Forms.TextBox
    Friend WithEvents RdoList As System.Windows.Forms.RadioButton
    Friend WithEvents RdoRegular As System.Windows.Forms.RadioButton
    Friend WithEvents RdoEveryN As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtList As System.Windows.Forms.TextBox
    Friend WithEvents TxtRegularFrom As System.Windows.Forms.TextBox
    Friend WithEvents TxtRegularIncrement As System.Windows.Forms.TextBox
    Friend WithEvents RdoRadioss As RadioButton
    Friend WithEvents LblIncrement As Label
    Friend WithEvents LblStart As Label
    Friend WithEvents RdoNastran As RadioButton
    Friend WithEvents RdoFemaster As RadioButton
    Friend WithEvents RdoCodeAster As RadioButton
End Class
