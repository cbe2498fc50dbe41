''' <summary>
''' Operations for the "CCX" tree node: its menu adds the items that customise the CCX input deck.
''' </summary>
Friend Class CcxOperations
    Implements IManagerNodeOperations

    Private ReadOnly Model As ModelData

    Sub New(model As ModelData)
        Me.Model = model
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        For Each name In {spCCXCustomModelDefinition.DefaultNameShared, spCCXCustomStepContents.DefaultNameShared,
                          spCCXModifyKeyword.DefaultNameShared, spCCXDontGenerateKeyword.DefaultNameShared,
                          spCCXDontGenerateStep.DefaultNameShared, spCCXNoExtraContactStep.DefaultNameShared,
                          spCCXCustomElementType.DefaultNameShared}
            menu.Items.Add(New ToolStripMenuItem(CommonUtilities.Capitalize(name), Nothing, AddressOf NewItem_Click) With {.Tag = name})
        Next
        Return menu
    End Function

    Private Sub NewItem_Click(sender As Object, e As EventArgs)
        Dim name = CStr(DirectCast(sender, ToolStripItem).Tag)
        Dim sp As ISelectionProperty = Nothing
        Select Case name
            Case spCCXCustomModelDefinition.DefaultNameShared : sp = New spCCXCustomModelDefinition(Model.Configurations)
            Case spCCXCustomStepContents.DefaultNameShared : sp = New spCCXCustomStepContents(Model.Configurations)
            Case spCCXModifyKeyword.DefaultNameShared : sp = New spCCXModifyKeyword(Model.Configurations)
            Case spCCXDontGenerateKeyword.DefaultNameShared : sp = New spCCXDontGenerateKeyword(Model.Configurations)
            Case spCCXDontGenerateStep.DefaultNameShared : sp = New spCCXDontGenerateStep(Model.Configurations)
            Case spCCXNoExtraContactStep.DefaultNameShared : sp = New spCCXNoExtraContactStep(Model.Configurations)
            Case spCCXCustomElementType.DefaultNameShared : sp = New spCCXCustomElementType(Nothing, Model.Configurations)
        End Select
        CommonCode.Project.SaveForUndo()
        Model.AddNewLoad(sp, False)
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        Model.ActivateLoadsNode()
        CommonCode.PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.SelectionProperties.ManagerNodeExpandedCCX = isExpanded
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
