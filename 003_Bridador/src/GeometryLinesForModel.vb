''' <summary>
''' Adapts a GeometryLines object to IGeometry so imported lines can be drawn, picked, bounded and
''' meshed like other model geometry. The real work is passed on to the wrapped object.
''' </summary>
Friend Class GeometryLinesForModel

    Implements IGeometry

    ''' <summary>
    ''' Set only by the constructor. Almost every member uses it without a check, so passing Nothing
    ''' to New fails on first use.
    ''' </summary>
    Private Lines As GeometryLines

    Sub New(ByVal geometryObject As GeometryLines)
        Lines = geometryObject
    End Sub

    ''' <summary>
    ''' Returns the bounding points for this object. If includeInvisible is true, then all bound points are returned, including from things that are not visible (e.g. drilling tool bodies). If includeInvisible is false, it is critical that an empty list is not returned. It is OK not to return any items, though, but if there are visible entities and nothing is returned it would blow up the zoom extents. There is a second routine for that condition called EstimateBoundingPoints. The main reason other boundingPoints routine is needed at all is because it is more computationally expensive, though. No problem to just ignore that argument if you want all points all the time perhaps.
    ''' </summary>
    ''' <param name="includeInvisible">If true, then all bounding points are returned, including from things that are not visible (e.g. drilling tool bodies).</param>
    Public Function BoundingPoints(includeInvisible As Boolean) As IEnumerable(Of VectorDouble) Implements IGeometry.BoundingPoints
        ' includeInvisible is ignored, so both cases get the same full set of points.
        Return Lines.BoundingPoints()
    End Function

    ''' <summary>Change the unit system on this object</summary>
    ''' <param name="newSystem">The new unit system</param>
    ''' <param name="convertValues">True if the current values should be converted so that they represent the same physical quantity in a different unit system. False if the values should be left as they are and the unit they are in altered.</param>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        If Not convertValues AndAlso Lines.Count > 0 Then
            MsgBox("Cannot convert geometry units correctly")
        End If
    End Sub

    Public Function ContextMenu(model As ModelData, geometries As GeometryCollection) As ContextMenuStrip Implements IGeometry.ContextMenu
        ' No context menu is offered for these lines, so callers must accept Nothing.
        Return Nothing
    End Function

    Public Function DeepCopy(Optional newGeomId As Integer = -1) As IGeometry Implements IGeometry.DeepCopy
        Throw New Exception("E209235")
    End Function

    Public Sub DeselectAll() Implements IGeometry.DeselectAll
        Lines.DeselectAll()
    End Sub

    ''' <summary>
    ''' Always False, so this object never asks for the manager to be refreshed.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean Implements IGeometry.DoesItNeedToRefreshManager
        Return False
    End Function

    Public Sub EditUI_Click(sender As Object, e As EventArgs) Implements IGeometry.EditUI_Click

    End Sub

    Public Function GenerateMesh(ByVal model As ModelData, ByRef exitCode As Integer) As Boolean Implements IGeometry.GenerateMesh
        ' Set to 0 even when meshing fails, so callers must read the Boolean result to learn the
        ' outcome.
        exitCode = 0
        ' The mesh is built in a throwaway model and imported only on success, so a failed
        ' generation adds nothing to the target model.
        Dim tempModel = CommonCode.Project.CreateNewModel()
        Dim result = Lines.GenerateMesh(False, tempModel)
        If result Then
            model.ImportCad(tempModel, 0, Nothing)
        End If
        Return result
    End Function

    Public Function ManagerTreeNode(geometries As GeometryCollection, modelerModel As ModelData) As TreeNode Implements IGeometry.ManagerTreeNode
        Throw New Exception("E982352")
    End Function

    Public Function PickByPoint(displayInfo As ViewSettings, X As Single, Y As Single, ByRef distance As Single, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity Implements IGeometry.PickByPoint
        ' The triangle argument is not passed on, so it is never set here.
        Return Lines.PickByPoint(displayInfo, X, Y, distance)
    End Function

    Public Sub RenderGraphics(ByRef display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, detailFactor As Double?) Implements IGeometry.RenderGraphics

        ' One list per draw pass: line geometry, plain nodes, selected nodes and hovered nodes.
        Dim geometryVertexes As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim nodeVertexes As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim selectedNodeVertexes As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim mouseHoverVertexes As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

        ' Each entity adds its triangles to whichever of the four lists apply to its current
        ' state.
        For Each item In Lines.Entities()
            item.MakeTriangles(geometryVertexes, nodeVertexes, selectedNodeVertexes, mouseHoverVertexes, display, False)
        Next

        ' All four buffers are rebuilt from the entities on every call, so drawing cost grows with
        ' the number of entities each frame.
        Dim newGeometryBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, geometryVertexes.ToArray(), True)
        newGeometryBuffer.Render(True, False)

        Dim newNodeBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, nodeVertexes.ToArray(), True)
        newNodeBuffer.RenderWithTexture(SlimDXResources.GetInstance().Tex_PointDot, True, 0, -1, False)

        Dim newSelectedNodeBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, selectedNodeVertexes.ToArray(), True)
        newSelectedNodeBuffer.RenderWithTexture(SlimDXResources.GetInstance().Tex_SelectedNode, True, 0, -1, False)

        Dim newMouseHighlightNodeBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, mouseHoverVertexes.ToArray(), True)
        newMouseHighlightNodeBuffer.RenderWithTexture(SlimDXResources.GetInstance().Tex_NodeHighlight, True, 0, -1, False)

        ' Cleared only after all four passes have been issued.
        Lines.GraphicsDirty = False

    End Sub

    Public Sub StoreExpandedState(isExpanded As Boolean) Implements IGeometry.StoreExpandedState
    End Sub

    Public Sub UnHighlightAll() Implements IGeometry.UnHighlightAll
        Lines.UnHighlightAll()
    End Sub

    Public Overloads Sub UpdateUnitSystem(system As UnitSystem) Implements IGeometry.UpdateUnitSystem
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, geomId As Integer, referenceDirectory As String) Implements IGeometry.WriteLimlFile

    End Sub

    Public Function SelectedSurfaces() As System.Collections.Generic.List(Of ASurfaceId) Implements IGeometry.SelectedSurfaces

        ' A new empty list on each call, so callers may change it without affecting this object.
        Return New List(Of ASurfaceId)

    End Function

    Public Function Surfaces() As System.Collections.Generic.List(Of ASurfaceId) Implements IGeometry.Surfaces

        Return New List(Of ASurfaceId)

    End Function

    Public Property SurfaceSelected(surfaceId As ASurfaceId) As Boolean
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Private, so it can be reached only through an IGeometry reference.
    ''' </summary>
    Private Property Color As Drawing.Color = Drawing.Color.CornflowerBlue Implements IGeometry.Color

    Public Function NameForComponent() As String Implements IGeometry.NameForComponent
        Return "Geometry"
    End Function

End Class
