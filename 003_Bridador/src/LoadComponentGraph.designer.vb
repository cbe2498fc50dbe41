<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadComponentGraph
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
        Me.components = New System.ComponentModel.Container()
        Me.graphGraph = New ZedGraph.ZedGraphControl()
        Me.PicZoomMinus = New System.Windows.Forms.PictureBox()
        Me.PicZoomPlus = New System.Windows.Forms.PictureBox()
        CType(Me.PicZoomMinus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicZoomPlus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'graphGraph
        '
        Me.graphGraph.Dock = System.Windows.Forms.DockStyle.Top
        Me.graphGraph.IsEnableHPan = False
        Me.graphGraph.IsEnableHZoom = False
        Me.graphGraph.IsEnableVPan = False
        Me.graphGraph.IsEnableVZoom = False
        Me.graphGraph.IsEnableWheelZoom = False
        Me.graphGraph.Location = New System.Drawing.Point(0, 0)
        Me.graphGraph.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.graphGraph.Name = "graphGraph"
        Me.graphGraph.PanButtons = System.Windows.Forms.MouseButtons.Right
        Me.graphGraph.PanModifierKeys = System.Windows.Forms.Keys.None
        Me.graphGraph.ScrollGrace = 0R
        Me.graphGraph.ScrollMaxX = 0R
        Me.graphGraph.ScrollMaxY = 0R
        Me.graphGraph.ScrollMaxY2 = 0R
        Me.graphGraph.ScrollMinX = 0R
        Me.graphGraph.ScrollMinY = 0R
        Me.graphGraph.ScrollMinY2 = 0R
        Me.graphGraph.Size = New System.Drawing.Size(228, 147)
        Me.graphGraph.TabIndex = 4
        '
        'PicZoomMinus
        '
        Me.PicZoomMinus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PicZoomMinus.Image = My.Resources.Resources.zoomMinus
        Me.PicZoomMinus.InitialImage = Nothing
        Me.PicZoomMinus.Location = New System.Drawing.Point(187, 155)
        Me.PicZoomMinus.Name = "PicZoomMinus"
        Me.PicZoomMinus.Size = New System.Drawing.Size(16, 16)
        Me.PicZoomMinus.TabIndex = 6
        Me.PicZoomMinus.TabStop = False
        '
        'PicZoomPlus
        '
        Me.PicZoomPlus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PicZoomPlus.Image = My.Resources.Resources.zoomPlus
        Me.PicZoomPlus.InitialImage = Nothing
        Me.PicZoomPlus.Location = New System.Drawing.Point(209, 155)
        Me.PicZoomPlus.Name = "PicZoomPlus"
        Me.PicZoomPlus.Size = New System.Drawing.Size(16, 16)
        Me.PicZoomPlus.TabIndex = 7
        Me.PicZoomPlus.TabStop = False
        '
        'LoadComponentGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.PicZoomPlus)
        Me.Controls.Add(Me.PicZoomMinus)
        Me.Controls.Add(Me.graphGraph)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LoadComponentGraph"
        Me.Size = New System.Drawing.Size(228, 246)
        CType(Me.PicZoomMinus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicZoomPlus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents graphGraph As ZedGraph.ZedGraphControl

    Friend WithEvents PicZoomMinus As PictureBox
    Friend WithEvents PicZoomPlus As PictureBox
End Class
