''' <summary>
''' Draws three dark green lines through a given point, parallel to X, Y and Z, each spanning the
''' model's bounding box.
''' </summary>
Class CenterOfMassDisplayer
  Private ReadOnly Centroid As VectorDouble
  Private ReadOnly BoundingBox As AxisAlignedBoundingBox

  Public Sub New(ByVal com As VectorDouble, ByVal model As ModelData)
    Centroid = com
    BoundingBox = model.BoundingBox(True, False)
    Dim dia As Double = BoundingBox.DiagonalSize
    ' This must happen in the constructor: outside it, calling a method on a ReadOnly structure
    ' field would change only a copy. With diagonal 10, 2 is added on both sides of every axis.
    BoundingBox.UniformPad(dia * 0.2)
  End Sub

  Public Sub Render(ByRef displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device)
    Dim ThickLineVertices As New Generic.List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
    Dim linecolorInt As Integer = Drawing.Color.FromArgb(255, 48, 127, 44).ToArgb ' dark green
    ' Min and Max throw if the model's box is empty. Each line keeps two coordinates at the
    ' centroid and spans the padded box along the third.
    ElementFacesForRendering.ThickLine(New SlimDX.Vector3(BoundingBox.Min.X, Centroid.Y, Centroid.Z), New SlimDX.Vector3(BoundingBox.Max.X, Centroid.Y, Centroid.Z), ThickLineVertices, displayInfo, linecolorInt, linecolorInt, 3, 1)
    ElementFacesForRendering.ThickLine(New SlimDX.Vector3(Centroid.X, BoundingBox.Min.Y, Centroid.Z), New SlimDX.Vector3(Centroid.X, BoundingBox.Max.Y, Centroid.Z), ThickLineVertices, displayInfo, linecolorInt, linecolorInt, 3, 1)
    ElementFacesForRendering.ThickLine(New SlimDX.Vector3(Centroid.X, Centroid.Y, BoundingBox.Min.Z), New SlimDX.Vector3(Centroid.X, Centroid.Y, BoundingBox.Max.Z), ThickLineVertices, displayInfo, linecolorInt, linecolorInt, 3, 1)
    Dim Wrapper As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, ThickLineVertices.ToArray, True)
    Wrapper.Render(True)

  End Sub

End Class
