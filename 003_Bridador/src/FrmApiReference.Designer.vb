<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmApiReference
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
        Me.rtbReference = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'rtbReference
        '
        Me.rtbReference.ReadOnly = True
        Me.rtbReference.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbReference.Location = New System.Drawing.Point(0, 0)
        Me.rtbReference.Name = "rtbReference"
        Me.rtbReference.Size = New System.Drawing.Size(700, 600)
        Me.rtbReference.TabIndex = 0
        Me.rtbReference.Text = ""
        '
        'FrmApiReference
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(700, 600)
        Me.Controls.Add(Me.rtbReference)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "FrmApiReference"
        Me.ShowIcon = False
        Me.Text = "API reference"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtbReference As System.Windows.Forms.RichTextBox

End Class
