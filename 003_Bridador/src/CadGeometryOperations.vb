''' <summary>
''' Provide geometry operations on CadGeometries
''' including refinements
''' </summary>
Friend Class CadGeometryOperations : Implements IManagerNodeOperations

    Dim CadGeometry As CadGeometryClass
    Dim Geometries As GeometryCollection
    Dim GeomId As Integer

    ''' <summary>
    ''' The id stored here is the key that Delete_Click later hands to the geometry collection.
    ''' </summary>
    Sub New(ByVal cadGeometry As CadGeometryClass, ByVal geometries As GeometryCollection, ByVal geomId As Integer)
        Me.CadGeometry = cadGeometry
        Me.Geometries = geometries
        Me.GeomId = geomId
    End Sub

    Public Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
    End Sub

    Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The undo snapshot is taken before the deletion, so undo can bring the geometry back.
        CommonCode.Project.SaveForUndo()
        Me.Geometries.Delete(Me.GeomId)
        CommonCode.WindowView.RefreshAll()
    End Sub


    Private Sub NewRefinement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Dim sphere As New RefinementSphere()
        ' The new sphere starts in the model's default unit system before the user edits it.
        sphere.ChangeUnits(CommonCode.Project.MDLModel.DefaultUnitSystem, False)

        Me.CadGeometry.AddRefinement(sphere)

        'edit or remove
        If sphere.EditUI() Then
            CommonCode.WindowView.RefreshAll()
        Else
            Me.CadGeometry.DeleteRefinement(sphere)
        End If
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Me.CadGeometry.StoreExpandedState(isExpanded)
    End Sub

End Class
