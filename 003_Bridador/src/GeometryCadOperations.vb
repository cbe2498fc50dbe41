' Supplies the tree node behaviour for a single CAD geometry. Activation highlights the whole
' part, the context menu is built entirely by CadGeometryContextMenu.MakeMenu, and the
' multi-select table maps Show, Hide, Reload and Remove onto small Raw methods. Reload and Remove
' are offered only for geometry that is not part of an assembly.
Imports BridadorInterfaces

Friend Class GeometryCadOperations
    Implements IManagerNodeOperations

    Private ModelerModel As ModelData
    Private Geometries As GeometryCollection
    Private RootAssembly As GeometryAssembly
    Public CadGeometry As GeometryCad

    Sub New(cadGeometry As GeometryCad, ByVal geometries As GeometryCollection, modelerModel As ModelData, rootAssembly As GeometryAssembly)
        Me.ModelerModel = modelerModel
        Me.Geometries = geometries
        Me.RootAssembly = rootAssembly
        Me.CadGeometry = cadGeometry
    End Sub

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        CommonCode.Project.SetGeometryActive()
        frmMain.RemoveTextBoxOverlay()
        Geometries.UnHighlightAll()
        ' All highlights are cleared before this part is highlighted, so it ends up the only
        ' highlighted geometry.
        CadGeometry.HighlightWholePart()
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Return CadGeometryContextMenu.MakeMenu(CadGeometry, Geometries, ModelerModel, RootAssembly)
    End Function

    Public Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        CadGeometry.StoreExpandedState(isExpanded)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Return
    End Sub

    Private Sub ShowRaw()
        CadGeometry.Visible = True
    End Sub

    Private Sub HideRaw()
        CadGeometry.Visible = False
    End Sub

    Private Sub ReloadRaw()
        ' Reloading a standalone CAD geometry regenerates its triangulation, with
        ' InvalidateExploder passed in as a callback.
        CadGeometry.GenerateTriangulation(AddressOf Geometries.InvalidateExploder)
    End Sub

    Private Sub DeleteRaw()
        ' Removal goes through the collection by GeomId, together with the model, rather than
        ' through the geometry itself.
        Geometries.Delete(CadGeometry.GeomId, ModelerModel)
    End Sub

    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim ret As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        ' The delegates ignore their input and take neither an undo snapshot nor a view refresh.
        ret(StandardMenuItem.Show) = Sub(input As Object)
                                         Me.ShowRaw()
                                     End Sub
        ret(StandardMenuItem.Hide) = Sub(input As Object)
                                         Me.HideRaw()
                                     End Sub
        ' Geometry inside an assembly gets no Reload or Remove entry; only standalone geometry can
        ' be reloaded or removed from here.
        If Not CadGeometry.InAssembly Then
            ret(StandardMenuItem.Reload) = Sub(input As Object)
                                               Me.ReloadRaw()
                                           End Sub
            ret(StandardMenuItem.Remove) = Sub(input As Object)
                                               Me.DeleteRaw()
                                           End Sub
        End If
        Return ret
    End Function

End Class
