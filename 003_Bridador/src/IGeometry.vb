Imports System.Xml

''' <summary>
''' The contract each kind of geometry in a model meets, so the viewer and model can draw, pick,
''' bound, mesh and save any of them the same way.
''' </summary>
Friend Interface IGeometry

    Function DeepCopy(Optional newGeomId As Integer = -1) As IGeometry

    Function ManagerTreeNode(geometries As GeometryCollection, ByVal modelerModel As ModelData) As TreeNode

    Function DoesItNeedToRefreshManager() As Boolean

    ''' <summary>
    ''' display is passed ByRef, so an implementation may replace the caller's ViewSettings
    ''' reference. detailFactor may be Nothing.
    ''' </summary>
    Sub RenderGraphics(ByRef display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal detailFactor As Double?)

    Function SelectedSurfaces() As List(Of ASurfaceId)

    Function Surfaces() As List(Of ASurfaceId)

    Property Color() As Drawing.Color

    ''' <summary>
    ''' distance and triangle are ByRef so an implementation can return extra pick results through
    ''' them.
    ''' </summary>
    Function PickByPoint(displayInfo As ViewSettings, X As Single, Y As Single, ByRef distance As Single, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity

    Sub DeselectAll()

    Sub UnHighlightAll()

    ''' <summary>Generate the mesh for this type of other object</summary>
    ''' <returns>True, if successful. Otherwise, false.</returns>
    Function GenerateMesh(ByVal model As ModelData, ByRef exitCode As Integer) As Boolean

    ''' <summary>Returns the bounding points for this object. If includeInvisible is true, then all bound points are returned, including from things that are not visible (e.g. drilling tool bodies). If includeInvisible is false, it is critical that an empty list is not returned. It is OK not to return any items, though, but if there are visible entities and nothing is returned it would blow up the zoom extents. There is a second routine for that condition called EstimateBoundingPoints. The main reason other boundingPoints routine is needed at all is because it is more computationally expensive, though. No problem to just ignore that argument if you want all points all the time perhaps.
    ''' </summary>
    Function BoundingPoints(includeInvisible As Boolean) As IEnumerable(Of VectorDouble)

    Function ContextMenu(model As ModelData, geometries As GeometryCollection) As ContextMenuStrip

    Sub EditUI_Click(sender As Object, e As EventArgs)

    Sub WriteLimlFile(ByRef Writer As XmlWriter, geomId As Integer, referenceDirectory As String)

    Sub StoreExpandedState(isExpanded As Boolean)

    Sub UpdateUnitSystem(system As UnitSystem)

    Function NameForComponent() As String

End Interface
