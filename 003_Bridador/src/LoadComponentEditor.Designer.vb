<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LoadComponentEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.grpComponent = New System.Windows.Forms.GroupBox()
        Me.optFormula = New System.Windows.Forms.RadioButton()
        Me.optTimeList = New System.Windows.Forms.RadioButton()
        Me.rtbData = New System.Windows.Forms.RichTextBox()
        Me.lblTimeUnit = New System.Windows.Forms.Label()
        Me.lblPositionUnit = New System.Windows.Forms.Label()
        Me.grpComponent.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpComponent
        '
        Me.grpComponent.Controls.Add(Me.optFormula)
        Me.grpComponent.Controls.Add(Me.optTimeList)
        Me.grpComponent.Controls.Add(Me.rtbData)
        Me.grpComponent.Controls.Add(Me.lblTimeUnit)
        Me.grpComponent.Controls.Add(Me.lblPositionUnit)
        Me.grpComponent.Location = New System.Drawing.Point(0, 0)
        Me.grpComponent.Name = "grpComponent"
        Me.grpComponent.Size = New System.Drawing.Size(250, 150)
        Me.grpComponent.TabIndex = 0
        Me.grpComponent.TabStop = False
        '
        'optFormula
        '
        Me.optFormula.AutoSize = True
        Me.optFormula.Checked = True
        Me.optFormula.Location = New System.Drawing.Point(8, 18)
        Me.optFormula.Name = "optFormula"
        Me.optFormula.Size = New System.Drawing.Size(70, 19)
        Me.optFormula.TabIndex = 0
        Me.optFormula.TabStop = True
        Me.optFormula.Text = "Formula"
        '
        'optTimeList
        '
        Me.optTimeList.AutoSize = True
        Me.optTimeList.Location = New System.Drawing.Point(90, 18)
        Me.optTimeList.Name = "optTimeList"
        Me.optTimeList.Size = New System.Drawing.Size(75, 19)
        Me.optTimeList.TabIndex = 1
        Me.optTimeList.Text = "Time list"
        '
        'rtbData
        '
        Me.rtbData.DetectUrls = False
        Me.rtbData.Location = New System.Drawing.Point(8, 40)
        Me.rtbData.Name = "rtbData"
        Me.rtbData.Size = New System.Drawing.Size(140, 23)
        Me.rtbData.TabIndex = 2
        Me.rtbData.Text = ""
        '
        'lblTimeUnit
        '
        Me.lblTimeUnit.AutoSize = True
        Me.lblTimeUnit.Location = New System.Drawing.Point(8, 70)
        Me.lblTimeUnit.Name = "lblTimeUnit"
        Me.lblTimeUnit.Size = New System.Drawing.Size(60, 15)
        Me.lblTimeUnit.TabIndex = 3
        Me.lblTimeUnit.Text = "Time unit"
        '
        'lblPositionUnit
        '
        Me.lblPositionUnit.AutoSize = True
        Me.lblPositionUnit.Location = New System.Drawing.Point(8, 100)
        Me.lblPositionUnit.Name = "lblPositionUnit"
        Me.lblPositionUnit.Size = New System.Drawing.Size(76, 15)
        Me.lblPositionUnit.TabIndex = 4
        Me.lblPositionUnit.Text = "Position unit"
        '
        'LoadComponentEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.grpComponent)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LoadComponentEditor"
        Me.Size = New System.Drawing.Size(252, 152)
        Me.grpComponent.ResumeLayout(False)
        Me.grpComponent.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpComponent As System.Windows.Forms.GroupBox
    Friend WithEvents optFormula As System.Windows.Forms.RadioButton
    Friend WithEvents optTimeList As System.Windows.Forms.RadioButton
    Friend WithEvents rtbData As System.Windows.Forms.RichTextBox
    Friend WithEvents lblTimeUnit As System.Windows.Forms.Label
    Friend WithEvents lblPositionUnit As System.Windows.Forms.Label

End Class
