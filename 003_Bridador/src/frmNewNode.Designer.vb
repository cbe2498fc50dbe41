<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewNode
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdAdd As System.Windows.Forms.Button
	Public WithEvents txtY As System.Windows.Forms.TextBox
	Public WithEvents txtX As System.Windows.Forms.TextBox
	Public WithEvents lblY As System.Windows.Forms.Label
	Public WithEvents lblX As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewNode))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdAdd = New System.Windows.Forms.Button
		Me.txtY = New System.Windows.Forms.TextBox
		Me.txtX = New System.Windows.Forms.TextBox
		Me.lblY = New System.Windows.Forms.Label
		Me.lblX = New System.Windows.Forms.Label
		Me.lblZ = New System.Windows.Forms.Label
		Me.txtZ = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.txtCoordinateSystem = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmdClose, "cmdClose")
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'cmdAdd
		'
		Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmdAdd, "cmdAdd")
		Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.UseVisualStyleBackColor = False
		'
		'txtY
		'
		Me.txtY.AcceptsReturn = True
		Me.txtY.BackColor = System.Drawing.SystemColors.Window
		Me.txtY.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtY, "txtY")
		Me.txtY.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtY.Name = "txtY"
		'
		'txtX
		'
		Me.txtX.AcceptsReturn = True
		Me.txtX.BackColor = System.Drawing.SystemColors.Window
		Me.txtX.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtX, "txtX")
		Me.txtX.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtX.Name = "txtX"
		'
		'lblY
		'
		resources.ApplyResources(Me.lblY, "lblY")
		Me.lblY.BackColor = System.Drawing.Color.Transparent
		Me.lblY.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblY.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblY.Name = "lblY"
		'
		'lblX
		'
		resources.ApplyResources(Me.lblX, "lblX")
		Me.lblX.BackColor = System.Drawing.Color.Transparent
		Me.lblX.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX.Name = "lblX"
		'
		'lblZ
		'
		resources.ApplyResources(Me.lblZ, "lblZ")
		Me.lblZ.BackColor = System.Drawing.Color.Transparent
		Me.lblZ.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblZ.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblZ.Name = "lblZ"
		'
		'txtZ
		'
		Me.txtZ.AcceptsReturn = True
		Me.txtZ.BackColor = System.Drawing.SystemColors.Window
		Me.txtZ.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtZ, "txtZ")
		Me.txtZ.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtZ.Name = "txtZ"
		'
		'Label4
		'
		resources.ApplyResources(Me.Label4, "Label4")
		Me.Label4.Name = "Label4"
		'
		'txtCoordinateSystem
		'
		resources.ApplyResources(Me.txtCoordinateSystem, "txtCoordinateSystem")
		Me.txtCoordinateSystem.Name = "txtCoordinateSystem"
		'
		'Label1
		'
		resources.ApplyResources(Me.Label1, "Label1")
		Me.Label1.BackColor = System.Drawing.Color.Transparent
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Name = "Label1"
		'
		'frmNewNode
		'
		Me.AcceptButton = Me.cmdAdd
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.Controls.Add(Me.txtX)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.lblX)
		Me.Controls.Add(Me.lblY)
		Me.Controls.Add(Me.txtCoordinateSystem)
		Me.Controls.Add(Me.txtY)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.lblZ)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.txtZ)
		Me.Controls.Add(Me.cmdAdd)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNewNode"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents lblZ As System.Windows.Forms.Label
	Public WithEvents txtZ As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents txtCoordinateSystem As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
#End Region 
End Class
