''' <summary>
''' Builds the right-click menu for one CAD geometry node, with every handler closing over the
''' geometry, its collection, the model and the root assembly passed in here. Each handler that
''' changes the model first calls Project.SaveForUndo and then redraws all views with
''' WindowView.RefreshAll. Items are enabled or chosen when the menu is built: surface-based
''' commands need at least one selected surface, and parts inside an assembly get an assembly-wide
''' reload and cannot change file or be removed. Changing the file reuses the plain reload path so
''' the new file is triangulated straight away.
''' </summary>
Friend Class CadGeometryContextMenu
    Public Shared Function MakeMenu(cadGeometry As GeometryCad, geometries As GeometryCollection, modelerModel As ModelData, rootAssembly As GeometryAssembly) As ContextMenuStrip
        Dim result As ContextMenuStrip = frmMain.MakeContextMenu

        result.Items.Add("Meshing parameters",
                         Nothing,
                         AddressOf cadGeometry.EditUI_Click)
        ' Marks whichever item was added last as the default, so this call must stay directly
        ' after the "Meshing parameters" item is added.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(result)

        result.Items.Add("Copy meshing parameters to...",
                         Nothing,
                         Sub(sender, e) CopyParameters_Click(modelerModel, geometries, cadGeometry))

        result.Items.Add(New ToolStripSeparator)
        result.Items.Add("Add surfaces to new named selection",
                         My.Resources.FaceSelection,
                         AddressOf geometries.NewFaceSelection_Click)
        ' Items(Count - 1) always refers to the item added just before, so this line and the next
        ' must stay directly after that Add.
        result.Items(result.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
        ' Making a named selection needs selected surfaces, so the item is greyed out when the
        ' selection is empty.
        result.Items(result.Items.Count - 1).Enabled = cadGeometry.SelectedSurfaces.Count > 0
        Dim loadsConstraintsMenuItem As New ToolStripMenuItem("Loads && constraints")
        result.Items.Add(loadsConstraintsMenuItem)
        loadsConstraintsMenuItem.DropDownItems.AddRange(modelerModel.LoadsAndConstraintsMenu(False, Nothing, True, Nothing))
        ' The loads and constraints submenu was the last item added, so this line enables or
        ' disables it, again based on whether any surface is selected.
        result.Items(result.Items.Count - 1).Enabled = cadGeometry.SelectedSurfaces.Count > 0
        result.Items.Add(Capitalize(RefinementSurface.DisplayName),
                         Nothing,
                         AddressOf cadGeometry.NewRefinementSurface_Click)
        result.Items(result.Items.Count - 1).Enabled = cadGeometry.SelectedSurfaces.Count > 0

        result.Items.Add(New ToolStripSeparator)
        ' The sphere is created from a zero vector and two zero arguments, with no input from the
        ' user.
        result.Items.Add(Capitalize(RefinementSphere.DisplayName),
                         Nothing,
                         Sub(sender, e) cadGeometry.NewRefinement(New VectorDouble(0, 0, 0), 0, 0))

        ' The label is fixed when the menu is built, so it shows the opposite of the visibility at
        ' that moment; clicking the item flips the flag.
        result.Items.Add(If(cadGeometry.Visible, "Hide", "Show"),
                         Nothing,
                         Sub(sender, e) Visible_Click(cadGeometry))
        result.Items.Add("Hide all but this",
                         Nothing,
                         Sub(sender, e) HideAllButThis_Click(cadGeometry, geometries))

        ' A part inside an assembly is reloaded by forcing a reload of the whole root assembly. A
        ' standalone part only regenerates its own triangulation.
        If cadGeometry.InAssembly Then
            result.Items.Add("Reload assembly",
                             Nothing,
                             Sub(sender, e) ReloadAssembly_Click(geometries, modelerModel, rootAssembly))
        Else
            result.Items.Add("Reload",
                             Nothing,
                             Sub(sender, e) Reload_Click(AddressOf geometries.InvalidateExploder, cadGeometry))
        End If

        result.Items.Add("Generate mesh",
                                     Nothing,
                                     Sub(sender, e) Mesh_Click(modelerModel, geometries, rootAssembly, cadGeometry))
        result.Items.Add("Change file",
                         Nothing,
                         Sub(sender, e) ChangePath_Click(AddressOf geometries.InvalidateExploder, cadGeometry))
        ' Changing the file of an assembly member is not offered; that member comes from the
        ' assembly.
        result.Items(result.Items.Count - 1).Enabled = Not cadGeometry.InAssembly
        result.Items.Add("Remove",
                             My.Resources.DeleteIcon,
                             Sub(sender, e) Delete_Click(cadGeometry, geometries, modelerModel))
        ' Remove is likewise disabled for assembly members, so only standalone geometries can be
        ' deleted from here.
        result.Items(result.Items.Count - 1).Enabled = Not cadGeometry.InAssembly
        Return result
    End Function

    Private Shared Sub Delete_Click(cadGeometry As GeometryCad, geometries As GeometryCollection, modelerModel As ModelData)
        Project.SaveForUndo()
        ' The geometry is removed from the collection by its GeomId, after the undo snapshot has
        ' been taken.
        geometries.Delete(cadGeometry.GeomId, modelerModel)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
    Private Shared Sub Mesh_Click(modelerModel As ModelData, geometries As GeometryCollection, rootAssembly As GeometryAssembly, cadGeometry As GeometryCad)
        Project.SaveForUndo()
        ' PostProActive is cleared only when GeneratePartMesh returns True; if it returns False
        ' the flag is left as it was.
        If geometries.GeneratePartMesh(modelerModel, rootAssembly, cadGeometry) Then PostProActive = False
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
    Private Shared Sub CopyParameters_Click(modelerModel As ModelData, geometries As GeometryCollection, cadGeometry As GeometryCad)
        Dim dlgParameters = New FrmCopyMeshingParametersTo
        ' The dialog tree uses the main tree's image list, so the copied nodes show the same icons
        ' as in the main tree.
        dlgParameters.TvGeometries.ImageList = DirectCast(frmMain.tvManager, TreeView).ImageList
        dlgParameters.TvGeometries.Nodes.AddRange(geometries.ChildTreeNodes(modelerModel).ToArray)
        dlgParameters.DeEmphasiseNonGeometryNodes()
        ' An undo snapshot is taken and parameters are copied only when the dialog returns OK. A
        ' cancel leaves everything unchanged.
        If UIState.ShowForm(dlgParameters, True, Nothing) = DialogResult.OK Then
            Project.SaveForUndo()
            CopyParametersTo(cadGeometry, dlgParameters.CheckedGeometryNodes)
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub
    ''' <summary>
    ''' Overwrites each target's MeshParameters with those of the source. An empty target list
    ''' changes nothing.
    ''' </summary>
    Public Shared Sub CopyParametersTo(source As GeometryCad, targets As List(Of ManagerCustomTreeNode))
        For Each target In targets
            target.MeshParameters.CopyFrom(source.MeshParameters)
        Next
    End Sub
    Private Shared Sub Visible_Click(cadGeometry As GeometryCad)
        cadGeometry.Visible = Not cadGeometry.Visible
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
    Private Shared Sub HideAllButThis_Click(cadGeometry As GeometryCad, geometries As GeometryCollection)
        geometries.HideAllBut(cadGeometry, Nothing)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
    Private Shared Sub ChangePath_Click(invalidateExploder As DelegateParameterlessSub, cadGeometry As GeometryCad)
        Dim fileDialog = New OpenFileDialog() With
        {
            .Filter = GeometryCad.FileOpenFilterString(True, False),
            .FilterIndex = 0
            }
        ' The path calls can throw ArgumentException for a malformed AbsolutePath. In that case
        ' the dialog opens in the Personal folder with only the file name filled in.
        Try
            ' If the geometry's folder no longer exists, the dialog starts in the user's Personal
            ' folder instead.
            If IO.Directory.Exists(IO.Path.GetDirectoryName(cadGeometry.AbsolutePath)) Then
                fileDialog.InitialDirectory = IO.Path.GetDirectoryName(cadGeometry.AbsolutePath)
            Else
                fileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If
            ' The current file is preselected only when it still exists; otherwise the file name
            ' box starts empty.
            If IO.File.Exists(cadGeometry.AbsolutePath) Then
                fileDialog.FileName = cadGeometry.AbsolutePath
            Else
                fileDialog.FileName = Nothing
            End If
        Catch ex As ArgumentException
            fileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            fileDialog.FileName = IO.Path.GetFileName(cadGeometry.AbsolutePath)
        End Try
        If fileDialog.ShowDialog = DialogResult.OK Then
            Project.SaveForUndo()
            cadGeometry.AbsolutePath = fileDialog.FileName
            ' After the new path is stored, the reload handler triangulates the geometry from the
            ' new file.
            Reload_Click(invalidateExploder, cadGeometry)
        End If
    End Sub
    Private Shared Sub Reload_Click(invalidateExploder As DelegateParameterlessSub, cadGeometry As GeometryCad)
        Project.SaveForUndo()
        ' Rebuilds the triangulation from the geometry's file, handing on the collection's
        ' InvalidateExploder delegate.
        cadGeometry.GenerateTriangulation(invalidateExploder)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
    Private Shared Sub ReloadAssembly_Click(geometries As GeometryCollection, modelerModel As ModelData, rootAssembly As GeometryAssembly)
        Project.SaveForUndo()
        ' The collection's GetFreeGeomId is passed in so that geometries created by the reload get
        ' IDs the collection does not already use.
        rootAssembly.ReloadForced(AddressOf geometries.GetFreeGeomId, modelerModel, AddressOf geometries.InvalidateExploder, Nothing, Nothing)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
End Class
