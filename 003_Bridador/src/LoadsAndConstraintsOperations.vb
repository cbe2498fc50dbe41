''' <summary>
''' Operations for the "Loads &amp; Constraints" tree node: its menu adds a new load or constraint
''' to the current selection.
''' </summary>
Friend Class LoadsAndConstraintsOperations
    Implements IManagerNodeOperations

    Private ReadOnly _Project As ProjectClass
    Private ReadOnly Model As ModelData

    Sub New(project As ProjectClass, model As ModelData)
        _Project = project
        Me.Model = model
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.AddRange(Model.LoadsAndConstraintsMenu(True))
        Return menu
    End Function

    ''' <summary>
    ''' Shows the loads rather than the initial conditions, with no load highlighted.
    ''' </summary>
    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateLoadsNode()
        Model.SelectionProperties.Activate(Nothing, Model.NamedSelections, Model.NumNodes)
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.SelectionProperties.ManagerNodeExpanded = isExpanded
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
