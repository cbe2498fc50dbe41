''' <summary>
''' Operations for the "Mystran" tree node: its menu adds the items that customise the Nastran
''' input deck.
''' </summary>
Friend Class NastranOperations
    Implements IManagerNodeOperations

    Private ReadOnly Model As ModelData

    Sub New(model As ModelData)
        Me.Model = model
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        ' One item is made for each of the three kinds. Its Tag holds the kind's default name, so
        ' a single handler serves them all, and the text shows the capitalized name.
        For Each name In {spNastranCustomCaseControl.DefaultNameShared, spNastranCustomBulkData.DefaultNameShared,
                          spNastranModifyBulkDataEntry.DefaultNameShared}
            menu.Items.Add(New ToolStripMenuItem(CommonUtilities.Capitalize(name), Nothing, AddressOf NewItem_Click) With {.Tag = name})
        Next
        Return menu
    End Function

    Private Sub NewItem_Click(sender As Object, e As EventArgs)
        ' The name read back from the Tag chooses which property to build, each one on the model's
        ' configurations. The undo save comes before the add, so Undo removes the new item.
        Dim name = CStr(DirectCast(sender, ToolStripItem).Tag)
        Dim sp As ISelectionProperty = Nothing
        Select Case name
            Case spNastranCustomCaseControl.DefaultNameShared : sp = New spNastranCustomCaseControl(Model.Configurations)
            Case spNastranCustomBulkData.DefaultNameShared : sp = New spNastranCustomBulkData(Model.Configurations)
            Case spNastranModifyBulkDataEntry.DefaultNameShared : sp = New spNastranModifyBulkDataEntry(Model.Configurations)
        End Select
        CommonCode.Project.SaveForUndo()
        Model.AddNewLoad(sp, False)
    End Sub

    ''' <summary>
    ''' The Ctrl key is ignored. Post-processing turns on only when the model is a solution.
    ''' </summary>
    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateLoadsNode()
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.SelectionProperties.ManagerNodeExpandedNastran = isExpanded
    End Sub

    ''' <summary>
    ''' This node cannot be renamed, so Rename does nothing.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' No entries are offered when several nodes are selected.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
