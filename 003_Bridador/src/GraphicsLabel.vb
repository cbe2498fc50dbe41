''' <summary>
''' Draws one text label at the right edge of the 3D view, stacked vertically by its sequence
''' number. When the label is tied to a node, it also draws a small circle at that node and a line
''' from the label to it. Top gives the vertical slot position, which GraphicsLabelCollection also
''' uses to place its close button.
''' </summary>
Class GraphicsLabel
    Private Text As String
    Private NodeID As Integer
    Sub New(ByVal labelText As String, labelNodeId As Integer)
        Me.Text = labelText
        Me.NodeID = labelNodeId
    End Sub
    Public Shared Function Top(ByVal sequenceNumber As Integer, displayInfo As ViewSettings) As Integer
        ' Slots start below the TrkEdgeAngle control and are 32 units apart: sequence 0 sits 32
        ' below the control's scaled bottom, and sequence 1 sits at 64.
        Return frmMain.TrkEdgeAngle.Bottom / displayInfo.CommonScaleFactor + (sequenceNumber + 1) * 2 * 16
    End Function
    Public Sub Render(displayInfo As Bridador.ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, sequenceNumber As Integer, model As ModelData)
        ' The text is right-aligned by allowing 9 pixels per character plus one extra; 5
        ' characters on an 800-wide view start at 800 - 54 = 746.
        Dim screenPos = New VectorDouble(CommonCode.GraphicsWidth - 9 * (Text.Length + 1), Top(sequenceNumber, displayInfo), 0)
        'Create version of position coordinates that are aligned with click coordinates
        Dim typographicalPos As VectorDouble
        ' This shifts the origin to the centre of the view with y pointing up; for example, x 746
        ' on an 800-wide view becomes 346.
        typographicalPos.X = screenPos.X - CommonCode.GraphicsWidth / 2
        typographicalPos.Y = CommonCode.GraphicsHeight / 2 - screenPos.Y
        MakeText(displayInfo, slimDXDevice, typographicalPos).RenderHudDeferred(SlimDXResources.GetInstance().Texture_Font, False)
        ' Node ids above zero get the marker, while zero or less draws the text only.
        If NodeID > 0 Then
            Dim position = model.NodeCoordinatesDisplay(NodeID).ToVector3
            Dim markers As New List(Of SlimDXCommon.VertexPositionColor2)
            CommonCode.VertexBufferCircles(displayInfo, Nothing, slimDXDevice, Nothing, {position}, 7, Color.Black.ToArgb).Render(True)
            Dim lineVertex As SlimDXCommon.VertexPositionColor2
            ' The line starts 10 left of and 8 below the label's screen position, scaled and
            ' unprojected into the scene, and ends at the node.
            lineVertex.Position = displayInfo.UnProjectPoint(screenPos.Plus(New VectorDouble(-10, 8, 0)).Times(displayInfo.CommonScaleFactor).ToVector3) : lineVertex.Color = Color.Black.ToArgb : markers.Add(lineVertex)
            lineVertex.Position = position : markers.Add(lineVertex)
            Dim markerVertexBuffer = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, markers.ToArray, False)
            markerVertexBuffer.Render(True)
        End If
    End Sub

    Private Function MakeText(ByRef Display As Bridador.ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, position As VectorDouble) As VertexBufferWrapper
        ' The vertex array has a fixed size, and empty text leaves it unfilled.
        Dim screenText(479) As SlimDXCommon.VertexPositionNormalColorTexture2
        If Text <> "" Then SlimDXCommon.MakeScreenText(Text, position.X, position.Y, screenText, 0)
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, screenText, True)
    End Function
End Class
