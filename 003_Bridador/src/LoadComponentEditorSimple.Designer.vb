<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LoadComponentEditorSimple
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.rtbData = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(40, 15)
        Me.lblTitle.TabIndex = 0
        '
        'rtbData
        '
        Me.rtbData.DetectUrls = False
        Me.rtbData.Location = New System.Drawing.Point(0, 0)
        Me.rtbData.Multiline = False
        Me.rtbData.Name = "rtbData"
        Me.rtbData.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbData.Size = New System.Drawing.Size(155, 23)
        Me.rtbData.TabIndex = 1
        Me.rtbData.Text = ""
        '
        'LoadComponentEditorSimple
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.rtbData)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LoadComponentEditorSimple"
        Me.Size = New System.Drawing.Size(250, 25)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents rtbData As System.Windows.Forms.RichTextBox

End Class
