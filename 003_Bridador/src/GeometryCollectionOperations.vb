' Provides the tree node behaviour for the top-level geometry collection. Its context menu imports
' CAD files, shows all geometry and meshes every geometry, while activation only switches the
' project to geometry mode. Each imported file is opened as a separate project and merged into the
' current one. No multi-select actions are offered.
Imports BridadorInterfaces

' The operations on a GeometryCollection node in the tree.
Friend Class GeometryCollectionOperations
    Implements IManagerNodeOperations

    Private Geometries As GeometryCollection
    Private ModelerModel As ModelData

    Sub New(ByVal geometries As GeometryCollection, modelerModel As ModelData)
        Me.Geometries = geometries
        Me.ModelerModel = modelerModel
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        CommonCode.Project.SetGeometryActive()
        ' Unlike the assembly and CAD nodes, activation here changes no highlighting.
        frmMain.RemoveTextBoxOverlay()
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        Dim mnuImport As String = "Import CAD file"
        menu.Items.Add(mnuImport, Nothing, AddressOf Import_Click)
        menu.Items.Add("Show all", Nothing, AddressOf ShowAll_Click)
        menu.Items.Add("Generate all meshes", Nothing, AddressOf MeshAll_Click)
        Return menu
    End Function

    Private Sub MeshAll_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Geometries.GenerateAllMeshes(ModelerModel)
        ' Post-processing is switched off after meshing regardless of what GenerateAllMeshes did.
        CommonCode.PostProActive = False
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub ShowAll_Click(sender As Object, e As EventArgs)
        Geometries.ShowAll()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub Import_Click(sender As Object, e As EventArgs)
        frmMain.OpenDialog.Filter = GeometryCad.FileOpenFilterString(True, True)
        frmMain.OpenDialog.FilterIndex = 0
        ' The shared main-form dialog is reconfigured on every use, here to allow several files at
        ' once.
        frmMain.OpenDialog.Multiselect = True
        If (frmMain.OpenDialog.ShowDialog <> DialogResult.Cancel) Then
            ' A single undo snapshot, taken before any merge, covers the whole batch of imported
            ' files.
            CommonCode.Project.SaveForUndo()
            Activate(False)
            For Each file In frmMain.OpenDialog.FileNames
                ' Each file is opened as its own project, merged in and then disposed by Using; a
                ' file that yields Nothing is skipped and the loop moves on to the next.
                Using corresponding = CommonCode.OpenAFile(file, False, False, Nothing, False, True)
                    If corresponding IsNot Nothing Then
                        CommonCode.Project.MergeFrom(corresponding)
                    End If
                End Using
            Next
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Geometries.StoreExpandedState(isExpanded)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Return
    End Sub


    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' The empty table gives this node no entries when several tree nodes are selected.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
