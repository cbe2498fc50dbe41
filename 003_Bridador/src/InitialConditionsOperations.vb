''' <summary>
''' Operations for the "Initial Conditions" tree node: its menu adds an initial temperature,
''' velocity or displacement, each offered only where the analysis type and solver use it.
''' </summary>
Friend Class InitialConditionsOperations
    Implements IManagerNodeOperations

    Private ReadOnly _Project As ProjectClass
    Private ReadOnly Model As ModelData
    Private ReadOnly InitialConditions As InitialConditionsCollection

    Sub New(project As ProjectClass, model As ModelData, initialConditions As InitialConditionsCollection)
        _Project = project
        Me.Model = model
        Me.InitialConditions = initialConditions
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        ' All four items are always added; those whose ValidityAnalysisType is False for the
        ' model's analysis type and solver stay in the menu but are disabled.
        AddItem(menu, spTemperature.DefaultNameShared, spTemperature.ValidityAnalysisType(Model.AnalysisType, Model.Solver, True))
        AddItem(menu, spNodeTemperature.DefaultNameShared, spNodeTemperature.ValidityAnalysisType(Model.AnalysisType, Model.Solver, True))
        AddItem(menu, spVelocity.DefaultNameShared, spVelocity.ValidityAnalysisType(Model.AnalysisType, Model.Solver, True))
        AddItem(menu, spDisplacement.DefaultNameShared, spDisplacement.ValidityAnalysisType(Model.AnalysisType, Model.Solver, True))
        Return menu
    End Function

    Private Sub AddItem(menu As ContextMenuStrip, name As String, valid As Boolean)
        ' The Tag keeps the name exactly as DefaultNameShared gives it, so NewItem_Click can match
        ' it, while only the shown text is capitalized.
        Dim item As New ToolStripMenuItem(CommonUtilities.Capitalize(name), Nothing, AddressOf NewItem_Click) With {.Tag = name, .Enabled = valid}
        If Not valid Then item.ToolTipText = "Not available with this analysis type and solver"
        menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Like a new load, the item is added first and removed again if its dialog is cancelled.
    ''' </summary>
    Private Sub NewItem_Click(sender As Object, e As EventArgs)
        Dim name = CStr(DirectCast(sender, ToolStripItem).Tag)
        Dim newItem As ISelectionProperty = Nothing
        Select Case name
            Case spTemperature.DefaultNameShared : newItem = New spTemperature(Nothing, 0.0, Model.Configurations)
            ' A new node temperature starts from the nodes that are selected at the time of the
            ' click.
            Case spNodeTemperature.DefaultNameShared : newItem = New spNodeTemperature(Model.Configurations, Model.SelectedNodes(False, True))
            Case spVelocity.DefaultNameShared : newItem = New spVelocity(Nothing, Model.Configurations)
            Case spDisplacement.DefaultNameShared : newItem = New spDisplacement(Nothing, Model.Configurations)
        End Select
        ' A Tag matching none of the four names creates nothing, so this returns before the undo
        ' snapshot is taken.
        If newItem Is Nothing Then Return
        ' The snapshot is taken before the add, so an undo returns to the state without the new
        ' item.
        _Project.SaveForUndo()
        newItem.ChangeUnits(CommonCode.DefaultUnitSystem, False)
        ' When Add returns False, no dialog is shown. The view is still refreshed below and the
        ' item's tree node is selected.
        If InitialConditions.SelectionProperties.Add(newItem) Then
            ' The dialog works on the already added item; a cancelled dialog (False) removes it
            ' again through Delete with the named selections.
            If Not newItem.EditUI(False, Model.NamedSelections, Model.NumNodes, Model.Solver, Model.AnalysisType, True) Then
                InitialConditions.SelectionProperties.Delete(newItem, Model.NamedSelections)
            End If
        End If
        CommonCode.WindowView.RefreshAll(False)
        frmMain.ManagerSingleSelect(newItem.LastTreeNode)
    End Sub

    ''' <summary>
    ''' Shows the initial conditions instead of the loads.
    ''' </summary>
    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' The node is activated in the model first, then the initial condition items, so the view
        ' shows them in place of the loads.
        Model.ActivateInitialConditionsNode()
        InitialConditions.SelectionProperties.Activate(Nothing, Model.NamedSelections, Model.NumNodes)
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        InitialConditions.StoreExpandedState(isExpanded)
    End Sub

    ''' <summary>
    ''' Renaming does nothing for this node.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' The node has no multi-select menu entries.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
