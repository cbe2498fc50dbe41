' Covers two tree nodes of an analysis model. ModelOperations ties the model node to
' post-processing: activating it turns post-processing on exactly when the model is a solution,
' and only a solution gets a context menu. AnalysisSettingsOperations opens the analysis settings
' form and adds one of six selection properties to the model. Each entry is enabled only when that
' property is valid for the model's analysis type and solver. The chosen property's name travels
' from GetMenu to NewItem_Click in the menu item's Tag.
Imports BridadorInterfaces

' The operations on a model tree node (Model).
Friend Class ModelOperations
    Implements IManagerNodeOperations

    Private Model As ModelData

    Sub New(model As ModelData)
        Me.Model = model
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        ' Models that are not solutions return Nothing, so they get no menu.
        If Model.IsSolution Then
            Dim menu = frmMain.MakeContextMenu()
            frmMain.PopulateSolutionMenu(menu.Items)
            Return menu
        Else
            Return Nothing
        End If
    End Function

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Selecting a solution model switches post-processing on, and selecting any other model
        ' switches it off.
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.StoreExpandedState(isExpanded)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Return
    End Sub


    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class

' The operations on an AnalysisSettings node in the tree.
Friend Class AnalysisSettingsOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private _Project As ProjectClass

    Sub New(ByVal model As ModelData, ByVal project As ProjectClass)
        Me._Project = project
        Me.Model = model
    End Sub

    Sub Activate(ByVal controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' The same rule as for the model node applies: post-processing is on only when this model
        ' is a solution.
        CommonCode.PostProActive = Model.IsSolution
        Return
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Analysis settings", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        ' This list fixes the order of the six entries; the same names are matched below to pick
        ' the icon and enabled state, and in NewItem_Click to pick the class to create.
        For Each item In New String() {spComment.DefaultNameShared, spSaveOnSolve.DefaultNameShared, spExportStiffnessMatrix.DefaultNameShared, spExportMassMatrix.DefaultNameShared, spExportLoadVector.DefaultNameShared, spExportDofOrdering.DefaultNameShared}
            Dim im As Image = Nothing
            Select Case item
                Case spComment.DefaultNameShared
                    im = My.Resources.comment
                Case spSaveOnSolve.DefaultNameShared
                    im = My.Resources.saveaftersolve
                ' All four export entries share one icon.
                Case Else
                    im = My.Resources.exportonsolve
            End Select
            Dim subMenu = New ToolStripMenuItem(CommonUtilities.Capitalize(item), im, AddressOf NewItem_Click)
            Select Case item
                Case spComment.DefaultNameShared
                    ' A comment can always be added; every other entry is enabled only when its
                    ' class accepts the model's analysis type and solver.
                    subMenu.Enabled = True
                Case spSaveOnSolve.DefaultNameShared
                    subMenu.Enabled = spSaveOnSolve.ValidityAnalysisTypeShared(Model.AnalysisType, Model.Solver)
                Case spExportStiffnessMatrix.DefaultNameShared
                    subMenu.Enabled = spExportStiffnessMatrix.ValidityAnalysisTypeShared(Model.AnalysisType, Model.Solver)
                Case spExportMassMatrix.DefaultNameShared
                    subMenu.Enabled = spExportMassMatrix.ValidityAnalysisTypeShared(Model.AnalysisType, Model.Solver)
                Case spExportLoadVector.DefaultNameShared
                    subMenu.Enabled = spExportLoadVector.ValidityAnalysisTypeShared(Model.AnalysisType, Model.Solver)
                Case spExportDofOrdering.DefaultNameShared
                    subMenu.Enabled = spExportDofOrdering.ValidityAnalysisTypeShared(Model.AnalysisType, Model.Solver)
            End Select
            menu.Items.Add(subMenu)
            ' The Tag holds the raw name, not the capitalised label, so NewItem_Click can compare
            ' it with DefaultNameShared.
            subMenu.Tag = item
        Next
        Return menu
    End Function

    Sub NewItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim spName As String = CStr(DirectCast(sender, ToolStripItem).Tag)
        ' The snapshot is taken before the property is created, so undo removes it.
        CommonCode.Project.SaveForUndo()
        Dim sp As ISelectionProperty = Nothing
        Select Case spName
            Case spComment.DefaultNameShared
                sp = New spComment(Model.Configurations)
            Case spSaveOnSolve.DefaultNameShared
                sp = New spSaveOnSolve(Model.Configurations)
            Case spExportStiffnessMatrix.DefaultNameShared
                sp = New spExportStiffnessMatrix(Model.Configurations)
            Case spExportMassMatrix.DefaultNameShared
                sp = New spExportMassMatrix(Model.Configurations)
            Case spExportLoadVector.DefaultNameShared
                sp = New spExportLoadVector(Model.Configurations)
            Case spExportDofOrdering.DefaultNameShared
                sp = New spExportDofOrdering(Model.Configurations)
        End Select
        ' Each new property is built on the model's configurations and then added through
        ' AddNewLoad with False as its second argument.
        Model.AddNewLoad(sp, False)
    End Sub

    Private Sub Edit_Click(ByVal sender As Object, ByVal e As EventArgs)
        _Project.SaveForUndo()
        ' Values are loaded into the form before it is shown so it displays the current settings;
        ' the undo snapshot above lets the whole edit be undone.
        frmAnalysisSettings.LoadValues()
        CommonCode.UIState.ShowForm(frmAnalysisSettings, True, Nothing)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Return
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Return
    End Sub

    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function

End Class
