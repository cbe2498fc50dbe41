<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextBoxOverlay
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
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
		Me.txtContent = New System.Windows.Forms.TextBox()
		Me.TxtBottom = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		'txtContent
		'
		Me.txtContent.Dock = System.Windows.Forms.DockStyle.Top
		Me.txtContent.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtContent.Location = New System.Drawing.Point(0, 0)
		Me.txtContent.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.txtContent.Multiline = True
		Me.txtContent.Name = "txtContent"
		Me.txtContent.ReadOnly = True
		Me.txtContent.Size = New System.Drawing.Size(153, 50)
		Me.txtContent.TabIndex = 0
		Me.txtContent.WordWrap = False
		'
		'TxtBottom
		'
		Me.TxtBottom.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TxtBottom.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TxtBottom.Location = New System.Drawing.Point(0, 50)
		Me.TxtBottom.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TxtBottom.Multiline = True
		Me.TxtBottom.Name = "TxtBottom"
		Me.TxtBottom.ReadOnly = True
		Me.TxtBottom.Size = New System.Drawing.Size(153, 48)
		Me.TxtBottom.TabIndex = 1
		Me.TxtBottom.WordWrap = False
		'
		'TextBoxOverlay
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Controls.Add(Me.TxtBottom)
		Me.Controls.Add(Me.txtContent)
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Name = "TextBoxOverlay"
		Me.Size = New System.Drawing.Size(153, 98)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtContent As System.Windows.Forms.TextBox
	Friend WithEvents TxtBottom As System.Windows.Forms.TextBox
End Class
