''' <summary>
''' Operations for the tree node of one result variable of a solution: activating it shows that
''' variable as the contour. It has no menu.
''' </summary>
Friend Class FieldVariableOperations
    Implements IManagerNodeOperations

    Private ReadOnly FieldVariables As SolutionVariableCollection
    Private ReadOnly FieldVariableId As FieldVariableType
    Private ReadOnly Model As ModelData
    Private ReadOnly ForTree As FieldVariablesForTree

    Sub New(fieldVariables As SolutionVariableCollection, fieldVariableId As FieldVariableType, model As ModelData, forTree As FieldVariablesForTree)
        Me.FieldVariables = fieldVariables
        Me.FieldVariableId = fieldVariableId
        Me.Model = model
        Me.ForTree = forTree
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Return Nothing
    End Function

    ''' <summary>
    ''' Activates the model's field variables before recording this node's variable as the active
    ''' one. PostProActive then follows whether the model is a solution. The controlKey flag is not
    ''' used.
    ''' </summary>
    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateFieldVariables()
        ForTree.ActiveFieldVariableId = FieldVariableId
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    ''' <summary>
    ''' The expanded state is keyed by the variable id, so every node for the same id reads and
    ''' writes one shared entry.
    ''' </summary>
    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ForTree.NodeElemManagerNodeExpanded(FieldVariableId) = isExpanded
    End Sub

    ''' <summary>
    ''' Left empty, so renaming has no effect on this node.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    ''' <summary>
    ''' Returns an empty dictionary, not Nothing, so callers can enumerate it and find no
    ''' multi-select actions.
    ''' </summary>
    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
