''' <summary>
''' Operations for the "OpenRadioss" tree node: its menu adds the items that customise the
''' OpenRadioss starter and engine input.
''' </summary>
Friend Class RadiossOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' The model whose loads receive the new items; its Configurations are handed to each new item,
    ''' and its node state drives Activate.
    ''' </summary>
    Private ReadOnly Model As ModelData

    Sub New(model As ModelData)
        Me.Model = model
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        ' Each entry's Tag holds the item type's DefaultNameShared, so NewItem_Click can match the
        ' clicked entry back to its type; the caption is only the capitalised form of that name.
        For Each name In {spRadiossCustomModelDefinition.DefaultNameShared, spRadiossCustomEngineInput.DefaultNameShared,
                          spRadiossModifyStarterKeyword.DefaultNameShared}
            menu.Items.Add(New ToolStripMenuItem(CommonUtilities.Capitalize(name), Nothing, AddressOf NewItem_Click) With {.Tag = name})
        Next
        Return menu
    End Function

    Private Sub NewItem_Click(sender As Object, e As EventArgs)
        Dim name = CStr(DirectCast(sender, ToolStripItem).Tag)
        Dim sp As ISelectionProperty = Nothing
        ' Each case builds its item type with the model's configurations.
        Select Case name
            Case spRadiossCustomModelDefinition.DefaultNameShared : sp = New spRadiossCustomModelDefinition(Model.Configurations)
            Case spRadiossCustomEngineInput.DefaultNameShared : sp = New spRadiossCustomEngineInput(Model.Configurations)
            Case spRadiossModifyStarterKeyword.DefaultNameShared : sp = New spRadiossModifyStarterKeyword(Model.Configurations)
        End Select
        ' The undo snapshot is taken before AddNewLoad, so undoing returns the model to its state
        ' without the new item.
        CommonCode.Project.SaveForUndo()
        Model.AddNewLoad(sp, False)
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateLoadsNode()
        ' Post-processing mode follows whether this model is a solution.
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.SelectionProperties.ManagerNodeExpandedRadioss = isExpanded
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
