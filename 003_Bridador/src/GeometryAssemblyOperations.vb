' Handles the tree node for a geometry assembly: activating it leaves only this assembly's parts
' highlighted, and its context menu and multi-select table change visibility, generate the mesh,
' reload, repoint or remove the assembly. Each change sits in a Raw method that only alters the
' model. The click handlers wrap it with CommonCode.Project.SaveForUndo before and
' CommonCode.WindowView.RefreshAll after, while the multi-select delegates call the Raw methods
' bare. Reload, Change file and Remove are offered only for the root assembly, both in the
' single-node menu and in the multi-select table.
Imports BridadorInterfaces

' The operations on a GeometryAssembly node in the tree.
Friend Class GeometryAssemblyOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' The model, collection and root assembly are only passed on to mesh generation, reload and
    ''' delete calls; Assembly is the node this object acts on.
    ''' </summary>
    Private ModelerModel As ModelData
    Private Geometries As GeometryCollection
    Private RootAssembly As GeometryAssembly
    Private Assembly As GeometryAssembly

    Sub New(assembly As GeometryAssembly, ByVal geometries As GeometryCollection, modelerModel As ModelData, rootAssembly As GeometryAssembly)
        Me.ModelerModel = modelerModel
        Me.Geometries = geometries
        Me.RootAssembly = rootAssembly
        Me.Assembly = assembly
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        CommonCode.Project.SetGeometryActive()
        frmMain.RemoveTextBoxOverlay()
        ' Every highlight is cleared before this assembly's parts are highlighted, so it ends up
        ' the only highlighted geometry; swapping the two calls would wipe the new highlight.
        Geometries.UnHighlightAll()
        Assembly.HighlightAllParts()
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        ' The label reflects visibility at the moment the menu is built, while Visible_Click
        ' re-reads Assembly.Visible when clicked, so the entry always toggles the current state.
        menu.Items.Add(If(Assembly.Visible, "Hide", "Show"), Nothing, AddressOf Visible_Click)
        menu.Items.Add("Show all", Nothing, AddressOf ShowAll_Click)
        menu.Items.Add("Hide all but this", Nothing, AddressOf HideAllButThis_Click)
        ' Reload here, and Change file and Remove below, appear only for the root assembly,
        ' matching the check in MultiSelectContextMenu.
        If Assembly.IsRoot Then
            menu.Items.Add("Reload", Nothing, AddressOf Reload_Click)
        End If
        menu.Items.Add("Generate mesh", Nothing, AddressOf MeshAll_Click)
        If Assembly.IsRoot Then
            menu.Items.Add("Change file", Nothing, AddressOf ChangePath_Click)
            menu.Items.Add("Remove", My.Resources.DeleteIcon, AddressOf Delete_Click)
        End If
        Return menu
    End Function

    Private Sub Visible_Click(sender As Object, e As EventArgs)
        If Assembly.Visible Then
            Me.HideRaw()
        Else
            Me.ShowRaw()
        End If
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub ShowRaw()
        Assembly.Visible = True
    End Sub

    Private Sub HideRaw()
        Assembly.Visible = False
    End Sub

    Private Sub ShowAll_Click(sender As Object, e As EventArgs)
        Assembly.ShowAll()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub HideAllButThis_Click(sender As Object, e As EventArgs)
        ' The collection does the hiding itself, receiving Nothing as its first argument and this
        ' assembly as its second.
        Geometries.HideAllBut(Nothing, Assembly)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub MeshAll_Click(sender As Object, e As EventArgs)
        ' The undo snapshot is taken before meshing so that the pre-mesh state can be restored.
        CommonCode.Project.SaveForUndo()
        If Geometries.GenerateAssemblyMesh(ModelerModel, RootAssembly, Assembly) Then
            ' Post-processing is switched off only when mesh generation reports success; the view
            ' is refreshed either way.
            CommonCode.PostProActive = False
        End If
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub Reload_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Me.ReloadRaw()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub ReloadRaw()
        ' GetFreeGeomId is handed over so that reloaded geometry can draw ids from the collection,
        ' and InvalidateExploder is passed in as a callback; the last two arguments are left
        ' empty.
        Assembly.ReloadForced(AddressOf Geometries.GetFreeGeomId, ModelerModel, AddressOf Geometries.InvalidateExploder, Nothing, Nothing)
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Me.DeleteRaw()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub DeleteRaw()
        Geometries.DeleteAssembly(Assembly, ModelerModel)
    End Sub

    Private Sub ChangePath_Click(sender As Object, e As EventArgs)
        Dim fd As New OpenFileDialog
        ' STEP assemblies may only be repointed to STEP files; any other source uses the filter
        ' string from GeometryCad.FileOpenFilterString.
        If Assembly.Source = GeometryAssemblySource.Step Then
            fd.Filter = "STEP assembly (*.step, *.stp)|*.step;*.stp"
        Else
            fd.Filter = GeometryCad.FileOpenFilterString(False, True)
        End If
        fd.FilterIndex = 0
        Try
            ' The directory and the file are checked separately, so the dialog opens at the old
            ' folder, or preselects the old file, only when it still exists.
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Assembly.AbsolutePath)) Then
                fd.InitialDirectory = System.IO.Path.GetDirectoryName(Assembly.AbsolutePath)
            Else
                'The directory may have been renamed making the path invalid
                fd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If
            If System.IO.File.Exists(Assembly.AbsolutePath) Then
                fd.FileName = Assembly.AbsolutePath
            Else
                'The directory may have been renamed making the path invalid. The file may have been renamed and so not exist.
                fd.FileName = Nothing
            End If
        Catch ex As ArgumentException
            'This can happen e.g. if the root geometry name is null.
            fd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            ' In this fallback only the file-name part of the stored path is preset.
            fd.FileName = System.IO.Path.GetFileName(Assembly.AbsolutePath)
        End Try
        If fd.ShowDialog = DialogResult.OK Then
            ' The undo snapshot is taken only after OK, so cancelling leaves both the undo history
            ' and the path untouched.
            CommonCode.Project.SaveForUndo()
            Assembly.AbsolutePath = fd.FileName
            ' The new path is assigned before ReloadIfChanged is called, so the reload sees the
            ' chosen file.
            Assembly.ReloadIfChanged(AddressOf Geometries.GetFreeGeomId, ModelerModel, AddressOf Geometries.InvalidateExploder)
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Assembly.StoreExpandedState(isExpanded)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        ' Assembly nodes cannot be renamed from the tree; the call returns at once.
        Return
    End Sub


    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim ret As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        ' Each delegate ignores its input and calls only the Raw method, with no undo snapshot or
        ' view refresh of its own.
        ret(StandardMenuItem.Show) = Sub(input As Object)
                                         ShowRaw()
                                     End Sub
        ret(StandardMenuItem.Hide) = Sub(input As Object)
                                         HideRaw()
                                     End Sub

        If Assembly.IsRoot Then
            ret(StandardMenuItem.Reload) = Sub(input As Object)
                                               ReloadRaw()
                                           End Sub
            ret(StandardMenuItem.Remove) = Sub(input As Object)
                                               DeleteRaw()
                                           End Sub
        End If
        Return ret
    End Function
End Class
