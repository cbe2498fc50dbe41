' Provides the tree node behaviour for one mesh refinement on a CAD geometry. Activating it hands
' the geometry to the refinement, and the context menu edits, suppresses, unsuppresses or deletes
' it. The multi-select table offers the same changes with no undo snapshot or refresh. After a
' suppress or delete, an optional AfterChange callback runs in place of the default full view
' refresh.
Imports BridadorInterfaces

Friend Class MeshRefinementOperations
    Implements IManagerNodeOperations

    Private Refinement As IRefinement
    Private MeshParameters As MesherParameters
    ''' <summary>
    ''' Optional; when it is Nothing, changes end with CommonCode.WindowView.RefreshAll instead.
    ''' </summary>
    Private AfterChange As DelegateParameterlessSub
    Private Geometry As GeometryCad

    Sub New(refinement As IRefinement, geometry As GeometryCad, meshParameters As MesherParameters, Optional afterChange As DelegateParameterlessSub = Nothing)
        Me.Refinement = refinement
        Me.Geometry = geometry
        Me.MeshParameters = meshParameters
        Me.AfterChange = afterChange
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        CommonCode.Project.SetGeometryActive()
        Refinement.Activate(Geometry)
        frmMain.RemoveTextBoxOverlay()
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ' This is called straight after Edit is added, so Edit becomes the default item.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        ' The label reflects the state when the menu is built, while Suppress_Click re-reads
        ' Suppressed when clicked, so it toggles whatever the state is at that moment.
        If Refinement.Suppressed Then
            menu.Items.Add("Unsuppress", Nothing, AddressOf Suppress_Click)
        Else
            menu.Items.Add("Suppress", Nothing, AddressOf Suppress_Click)
        End If
        menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return menu
    End Function

    Private Sub Edit_Click(sender As Object, e As EventArgs)
        ' Editing is handed entirely to the refinement's own UI.
        Refinement.EditUI()
    End Sub

    Private Sub Suppress_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        If Refinement.Suppressed Then
            Me.UnsuppressRaw()
        Else
            Me.SuppressRaw()
        End If
        ' A supplied AfterChange callback replaces the full view refresh; without one, all views
        ' are refreshed.
        If Me.AfterChange Is Nothing Then
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        Else
            Me.AfterChange()
        End If
    End Sub

    Private Sub SuppressRaw()
        Refinement.Suppressed = True
    End Sub

    Private Sub UnsuppressRaw()
        Refinement.Suppressed = False
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Me.DeleteRaw()
        If Me.AfterChange Is Nothing Then
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        Else
            Me.AfterChange()
        End If
    End Sub

    Private Sub DeleteRaw()
        ' The refinement is removed through the mesher parameters passed in, not by the refinement
        ' itself.
        MeshParameters.DeleteRefinement(Refinement)
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Return
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Return
    End Sub

    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' All three entries are present whatever the current state; the delegates ignore their
        ' input and run neither an undo snapshot nor AfterChange.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub) From {
            {StandardMenuItem.Suppress, Sub(input As Object)
                                            Me.SuppressRaw()
                                        End Sub},
            {StandardMenuItem.Unsuppress, Sub(input As Object)
                                              Me.UnsuppressRaw()
                                          End Sub},
            {StandardMenuItem.Delete, Sub(input As Object)
                                          Me.DeleteRaw()
                                      End Sub}
            }
    End Function
End Class
