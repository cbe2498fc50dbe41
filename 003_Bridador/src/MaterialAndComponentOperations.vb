' Provides the context menus and tree-node behaviour for the manager tree's material, component
' and named-selection nodes. Each class implements IManagerNodeOperations and is bound to one
' model plus one collection or item, and the tree calls GetMenu, Activate, Rename,
' StoreExpandedState and MultiSelectContextMenu on it. Handlers that add, edit, rename or delete
' take an undo snapshot with SaveForUndo before changing anything. Most then redraw through
' WindowView.RefreshAll, but the new-selection handlers end with Model.NewSelectionLastStep
' instead. The *Raw methods make only the change itself, so multi-select actions can reuse them.
' ComponentOperations also keeps one shared model reference, which lets it mirror component-node
' selections as element selections and clear them again later.
Option Explicit On

Imports System.Runtime.InteropServices
Imports SlimDX.DirectSound
Imports SlimDX.Direct3D9
Imports SlimDX
Imports Bridador.CADGeometryNS
Imports Bridador.CADGeometriesNS
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

#Region "Manager nodes"

''' <summary>
''' Serves either the full materials node or, when OnlyUnused is set, a node that lists only
''' materials no component uses. The flag changes both the menu and the expanded-state call.
''' </summary>
Class MaterialCollectionOperations
    Implements IManagerNodeOperations
    Private Model As ModelData
    Private Materials As MaterialCollection
    Private _Project As ProjectClass
    Private OnlyUnused As Boolean

    Sub New(project As ProjectClass, model As ModelData, materials As MaterialCollection, onlyUnused As Boolean)
        Me.Model = model
        Me.Materials = materials
        Me._Project = project
        Me.OnlyUnused = onlyUnused
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu

        ' On the unused node, the only "Delete all" entry runs DeleteUnused_Click, so it removes
        ' just the unused materials and never the whole list.
        If OnlyUnused Then
            Dim Menu = frmMain.MakeContextMenu
            Menu.Items.Add("Delete all", My.Resources.DeleteIcon, AddressOf DeleteUnused_Click)
            Return Menu
        Else
            Dim Menu = frmMain.MakeContextMenu
            Menu.Items.Add("New material", Nothing, AddressOf NewMaterial_Click)
            Menu.Items.Add("Delete all", My.Resources.DeleteIcon, AddressOf DeleteAll_Click)
            Menu.Items.Add("Delete unused", Nothing, AddressOf DeleteUnused_Click)
            Return Menu
        End If
    End Function

    Private Sub NewMaterial_Click(sender As Object, e As EventArgs)
        ' The snapshot is saved before Add, so the creation, and its removal on cancel, are one
        ' undoable step.
        Project.SaveForUndo()
        Dim NewMat = Model.Materials.Add("")
        ' The new material is switched to DefaultUnitSystem before the editor opens, so editing
        ' starts in that unit system.
        NewMat.ChangeUnits(DefaultUnitSystem, False)
        Dim Result = NewMat.EditUI(False)
        ' EditUI returns False when the user cancels, and the just-added material is then deleted
        ' again.
        If Not Result Then
            Model.DeleteMaterial(NewMat)
        End If
        WindowView.RefreshAll(False, True)
        frmMain.ManagerSingleSelect(NewMat.LastTreeNode)
    End Sub

    Private Sub DeleteUnused_Click(sender As Object, e As EventArgs)
        _Project.SaveForUndo()
        ' For Each evaluates UnusedMaterials once, computed from Model.Components, before any
        ' material is deleted.
        For Each m In Materials.UnusedMaterials(Model.Components)
            Model.DeleteMaterial(m)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteAll_Click(sender As Object, e As EventArgs)
        _Project.SaveForUndo()
        For Each m In Materials.GetItems
            Model.DeleteMaterial(m)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' The global PostProActive flag is set from Model.IsSolution every time this node is
        ' activated.
        PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' Passes OnlyUnused along so the collection can tell which of its two nodes reported the
        ' state.
        Materials.StoreExpandedState(isExpanded, OnlyUnused)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class

''' <summary>
''' One material node. Where its expanded state is kept is decided by the delegate passed in at
''' construction.
''' </summary>
Class MaterialOperations
    Implements IManagerNodeOperations
    Private Model As ModelData
    Private Materials As MaterialCollection
    Private Material As MaterialProperties
    Private StoreExpandedStateSub As DelegateBooleanSub

    Sub New(model As ModelData, materials As MaterialCollection, material As MaterialProperties, storeExpandedStatesub As DelegateBooleanSub)
        Me.Model = model
        Me.Materials = materials
        Me.Material = material
        Me.StoreExpandedStateSub = storeExpandedStatesub
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim Menu = frmMain.MakeContextMenu
        Menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ' This acts on the last item added, so it must come right after "Edit" to make Edit the
        ' default entry.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(Menu)
        Menu.Items.Add("Duplicate", Nothing, AddressOf Duplicate_Click)
        Menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        Return Menu
    End Function

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
    End Sub

    Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        Material.EditUI(False)
        WindowView.RefreshAll(False, True)
    End Sub

    Sub Duplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' Each non-null ply material is mapped to itself, so AddDuplicate receives the current ply
        ' materials as their own replacements. Plies are numbered from 1. A material used by
        ' several plies yields one key, and with zero plies the map is empty.
        Dim plyReplacements As New ObjectDictionary(Of MaterialProperties, MaterialProperties)
        For ply = 1 To Material.NumberOfPlies
            Dim plyMaterial = Material.PlyMaterial(ply)
            If plyMaterial IsNot Nothing Then
                plyReplacements(plyMaterial) = plyMaterial
            End If
        Next
        Dim NewMat = Materials.AddDuplicate(Material, plyReplacements)
        WindowView.RefreshAll(False, True)
        frmMain.ManagerSingleSelect(NewMat.LastTreeNode)
    End Sub

    Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        DeleteRaw()
        WindowView.RefreshAll(False, True)
    End Sub

    Sub DeleteRaw()
        Model.DeleteMaterial(Material)
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Rename()
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        ' InputBox returns an empty string on cancel, so cancelling and a blank name both leave
        ' the material untouched and save no undo step.
        Dim newName = InputBox("Name", "Rename Material", Material.Name)
        If Not String.IsNullOrEmpty(newName) Then
            Project.SaveForUndo()
            Material.Rename(newName, Materials)
            WindowView.RefreshAll(False, True)
        End If
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        StoreExpandedStateSub.Invoke(isExpanded)
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim Result As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        ' The action ignores its argument. Unlike Delete_Click, it does no SaveForUndo or
        ' RefreshAll.
        Result(StandardMenuItem.Delete) = Sub(_input) DeleteRaw()
        Return Result
    End Function

End Class

Class ComponentCollectionOperations
    Implements IManagerNodeOperations
    Private Model As ModelData
    Private Components As ComponentCollection
    Private _Project As ProjectClass

    Sub New(project As ProjectClass, model As ModelData, components As ComponentCollection)
        Me.Model = model
        Me.Components = components
        Me._Project = project
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim Menu = frmMain.MakeContextMenu
        ' Solution models get an empty menu; the editing entries exist only for the non-solution
        ' model.
        If Model.IsSolution Then
        Else
            ' Hands the click straight to the model's own handler, which receives the sender and
            ' event arguments.
            Menu.Items.Add("New component", Nothing, AddressOf Model.AddSelectedElementsToNewComponent_Click)
            Menu.Items.Add("Show all", Nothing, AddressOf ShowAll_Click)
            Menu.Items.Add("Delete all", My.Resources.DeleteIcon, AddressOf DeleteAll_Click)
            Menu.Items.Add("Delete empty", Nothing, AddressOf DeleteEmpty_Click)
        End If
        Return Menu
    End Function

    Private Sub ShowAll_Click(sender As Object, e As EventArgs)
        ' Visibility changes here skip SaveForUndo, so they are not recorded as undo steps.
        For Each c In Components.Items
            c.Visible = True
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteAll_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Model.ClearMesh()
        ' The upper bound is read once when the loop starts, so it runs once per component that
        ' existed, and each pass deletes index 0. With 3 components, DeleteComponent(0) is called
        ' three times.
        For c = 0 To Components.Count - 1
            Model.DeleteComponent(0)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteEmpty_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        ' The element lookup is built once before any deletion.
        Dim MeToE = New MaterialToElement(Model)
        ' Indices are visited from last to first, so a deletion can only affect indices already
        ' checked. With 4 components where 1 and 3 are empty, 3 is deleted, then 1.
        For c = Components.Count - 1 To 0 Step -1
            If MeToE.ElemIdsOfComponent(c).Count = 0 Then
                Model.DeleteComponent(c)
            End If
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Marks the model's components node as active, then sets the post-processing flag from
        ' IsSolution.
        Model.ActivateComponentsNode()
        PostProActive = Model.IsSolution
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' A solution model keeps this flag on the project; otherwise the component collection
        ' stores it.
        If Model.IsSolution Then
            _Project.SolutionComponentsNodeExpanded = isExpanded
        Else
            Components.StoreExpandedState(isExpanded)
        End If
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class

''' <summary>
''' Holds both the component and the id it had at construction. ComponentId drives element
''' membership (AddElements, selection sync), while DeleteRaw looks the id up again by reference.
''' </summary>
Class ComponentOperations
    Implements IManagerNodeOperations
    Private Model As ModelData
    Private Component As Component
    Private ComponentId As Integer
    Private Components As ComponentCollection

    Sub New(model As ModelData, components As ComponentCollection, componentId As Integer, component As Component)
        Me.Model = model
        Me.Components = components
        Me.ComponentId = componentId
        Me.Component = component
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim Menu = frmMain.MakeContextMenu

        If Model.IsSolution Then
            ' For a solution model the menu offers only visibility entries.
            Menu.Items.Add(New ToolStripMenuItem(If(Component.Visible, "Hide", "Show"), Nothing, AddressOf Visible_Click))
            Menu.Items.Add("Show all", Nothing, AddressOf ShowAll_Click)
            Menu.Items.Add("Hide all but this", Nothing, AddressOf HideAllButThis_Click)
        Else
            Menu.Items.Add("Add elements", Nothing, AddressOf AddElements_Click)
            If Model.SelectedElements(False, False).Count = 0 Then
                ' "Add elements" is item 0; it is disabled when no elements are selected.
                Menu.Items(0).Enabled = False
            End If
            Menu.Items.Add(New ToolStripSeparator)
            Menu.Items.Add(New ToolStripMenuItem(If(Component.Visible, "Hide", "Show"), Nothing, AddressOf Visible_Click))
            Menu.Items.Add("Show all", Nothing, AddressOf ShowAll_Click)
            Menu.Items.Add("Hide all but this", Nothing, AddressOf HideAllButThis_Click)
            Menu.Items.Add("Color", Nothing, AddressOf SetColor_Click)
            Menu.Items.Add("Assign material", Nothing, AddressOf Material_Click)
            If Model.Materials.IsEmpty Then
                ' At this point "Assign material" is the last item, so Count - 1 addresses it. It
                ' is disabled when the model has no materials.
                Menu.Items(Menu.Items.Count - 1).Enabled = False
            End If
            Menu.Items.Add("Assign new material", Nothing, AddressOf NewMaterial_Click)
            ' The library submenu gets a callback that casts the picked object to
            ' MaterialProperties and assigns it through AssignMaterialRaw.
            Menu.Items.Add(frmMain.AssignMaterialFromLibrarySubMenu({Sub(newMaterial) AssignMaterialRaw(CType(newMaterial, MaterialProperties))}))
            Menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
            Menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        End If
        Return Menu
    End Function


    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
    End Sub

    ''' <summary>
    ''' Shared across all component nodes. It holds the model whose element selection was last
    ''' rebuilt from component nodes, or Nothing.
    ''' </summary>
    Private Shared SyncedModel As ModelData
    ''' <summary>
    ''' Selecting elements in the tree also selects the matching components.
    ''' Selecting components in the tree selects the matching elements.
    ''' For this function userDeselected is wrong
    ''' </summary>
    ''' <param name="selectedNodes">Significant nodes that have just been selected or deselected.</param>
    ''' <param name="userDeselected">True if going to none sign nodes was deliberate.</param>
    Shared Function SyncWithTreeSelection(selectedNodes As IEnumerable, userDeselected As Boolean) As Boolean

        'Check if all selected nodes are children of the same component collection and if so create list of ids.
        Dim selectedComponentOps As New List(Of ComponentOperations)
        ' Every item must be a TreeNode, because the loop casts each one. The first node that is
        ' not a ManagerCustomTreeNode carrying ComponentOperations sets the list to Nothing and
        ' stops the scan, so a mixed selection counts as not-components.
        For Each selectedNode As TreeNode In selectedNodes
            Dim node = TryCast(selectedNode, ManagerCustomTreeNode)
            Dim componentOps = If(node Is Nothing, Nothing, TryCast(node.OperationsObject, ComponentOperations))
            If componentOps Is Nothing Then
                selectedComponentOps = Nothing
                Exit For
            End If
            selectedComponentOps.Add(componentOps)
        Next
        ' Three outcomes. A mixed selection forgets SyncedModel and returns False. One or more
        ' component nodes rebuild the element selection and return True. An empty selection may
        ' clear the remembered model.
        If selectedComponentOps Is Nothing Then
            'Not the components node. Remove all component selections.
            SyncedModel = Nothing
            Return False
        ElseIf selectedComponentOps.Count > 0 Then
            'get a model
            Dim syncModel = selectedComponentOps(0).Model
            'Find the set of selected component ids
            Dim componentIds As New HashSet(Of Integer)
            ' The model comes from the first node only, while ids come from every node. The
            ' HashSet collapses duplicate ids.
            For Each componentOps In selectedComponentOps
                componentIds.Add(componentOps.ComponentId)
            Next
            'Clear current selection
            syncModel.NamedSelections.ClearCurrent()
            ' The current selection is emptied and switched to element type before elements are
            ' marked.
            syncModel.NamedSelections.CurrentType(syncModel) = SelectionType.Elements
            'Add all elements in the components
            For i = 1 To syncModel.NumElements
                ' Elements are numbered 1 to NumElements. With components 2 and 5 selected, an
                ' element whose ComponentId is 5 is marked, and one with ComponentId 3 is not.
                If componentIds.Contains(syncModel.Element(i).ComponentId) Then
                    syncModel.NamedSelections.CurrentSelectionHasElement(i) = True
                End If
            Next
            syncModel.ActivateComponentsNode()
            ' Remembering the model lets a later empty selection clear what was marked here.
            SyncedModel = syncModel
            Return True
        Else
            ' SyncedModel is reset before the test, so a second empty call in a row finds Nothing,
            ' returns False and clears nothing.
            Dim RetrievedModel = SyncedModel
            SyncedModel = Nothing
            If RetrievedModel IsNot Nothing AndAlso userDeselected Then
                'remove all selections and deactivate all nodes
                RetrievedModel.ClearSelection()
                Return True
            Else
                'remove all component selections and keep deactivated node activated
                Return False
            End If
        End If
    End Function

    Private Sub SetColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The undo snapshot is taken only after OK, so a cancelled colour dialog leaves no step.
        If frmMain.CommonDialog1Color.ShowDialog = DialogResult.OK Then
            Project.SaveForUndo()
            Dim newColor = frmMain.CommonDialog1Color.Color
            ColorRaw(newColor)
            WindowView.RefreshAll(False, True)
        End If
    End Sub

    Private Sub ColorRaw(ByVal newColor As Color)
        Component.SetColor(newColor)
        ' ColorRaw serves both the click handler and the multi-select Color action, so both set
        ' the component colour and then call CopyColorsToGeometries.
        Project.CopyColorsToGeometries()
    End Sub

    Private Sub AddElements_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        'Add elements to components, in the order they were selected
        For Each elem In Model.SelectedElements(False, False)
            ' Each selected element gets this node's ComponentId. Because an element holds a
            ' single ComponentId, one already in another component is reassigned.
            Model.SetElementComponent(elem, ComponentId)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub Material_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newMaterial As MaterialProperties = Nothing
        ' ChangeMaterialUI receives the current material and fills newMaterial. Only when it
        ' returns True is undo saved and the material assigned.
        If Component.ChangeMaterialUI(Model.Materials, Component.Material, newMaterial) Then
            Project.SaveForUndo()
            AssignMaterialRaw(newMaterial)
            WindowView.RefreshAll(False, True)
        End If
    End Sub

    Private Sub AssignMaterialRaw(newMaterial As MaterialProperties)
        Component.Material = newMaterial
    End Sub

    Private Sub NewMaterial_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim NewMat = Model.Materials.Add("")
        NewMat.ChangeUnits(DefaultUnitSystem, False)
        Dim origMaterial = Component.Material
        ' The component points to the new material while it is being edited. On cancel, the
        ' material is deleted and the original material is put back.
        Component.Material = NewMat
        Dim Result = NewMat.EditUI(False)
        If Not Result Then
            Model.DeleteMaterial(NewMat)
            Component.Material = origMaterial
        End If
        WindowView.RefreshAll(False, True)
        frmMain.ManagerSingleSelect(NewMat.LastTreeNode)
    End Sub

    Private Sub Visible_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toggles from the current visibility; no undo step is saved.
        If Component.Visible Then
            HideRaw()
        Else
            ShowRaw()
        End If
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub ShowRaw()
        Component.Visible = True
    End Sub

    Private Sub HideRaw()
        Component.Visible = False
    End Sub

    Private Sub ShowAll_Click(sender As Object, e As EventArgs)
        For Each c In Components.Items
            c.Visible = True
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub HideAllButThis_Click(sender As Object, e As EventArgs)
        For Each c In Components.Items
            ' Components are compared by reference. This component is set visible afterwards, so
            ' it ends visible even if it was hidden before.
            If c IsNot Component Then c.Visible = False
        Next
        Component.Visible = True
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        DeleteRaw()
        WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteRaw()
        Dim Id As Integer = -1
        ' The current id is found by matching the component object in IdsSorted; the last match is
        ' kept. Id stays -1 when no entry matches.
        For Each k In Components.IdsSorted
            If Components.Item(k) Is Component Then Id = k
        Next
        Model.DeleteComponent(Id)
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Rename()
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        ' Renaming applies only to non-solution models. For a solution model, F2 and the menu do
        ' nothing.
        If Not Model.IsSolution Then
            Dim newName = InputBox("Name", "Rename component", Component.Name)
            If Not String.IsNullOrEmpty(newName) Then
                Project.SaveForUndo()
                Components.Rename(Component, newName)
                WindowView.RefreshAll(False, True)
            End If
        End If
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Component.StoreExpandedState(isExpanded)
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim Result As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        ' Show and Hide are offered for every model; the rest only for non-solution models,
        ' matching GetMenu. Each action takes one Object: Color casts it to Color, material
        ' entries cast it to MaterialProperties. None of them saves undo or refreshes.
        Result(StandardMenuItem.Show) = Sub(_input) ShowRaw()
        Result(StandardMenuItem.Hide) = Sub(_input) HideRaw()
        If Not Model.IsSolution Then
            Result(StandardMenuItem.Color) = Sub(newColor) ColorRaw(CType(newColor, Color))
            Result(StandardMenuItem.AssignMaterial) = Sub(newMaterial) AssignMaterialRaw(CType(newMaterial, MaterialProperties))
            Result(StandardMenuItem.AssignMaterialFromLibrary) = Sub(newMaterial) AssignMaterialRaw(CType(newMaterial, MaterialProperties))
            Result(StandardMenuItem.Delete) = Sub(_input) DeleteRaw()
        End If
        Return Result
    End Function
End Class

#End Region


''' <summary>
''' The named-selections folder node: it creates node, face or element selections from the current
''' selection and deletes selections in bulk.
''' </summary>
Class NamedSelectionCollectionOperations
    Implements IManagerNodeOperations
    Private Model As ModelData
    Private NamedSelections As NamedSelectionCollection
    Private _Project As ProjectClass

    Sub New(project As ProjectClass, model As ModelData, namedSelections As NamedSelectionCollection)
        Me.Model = model
        Me.NamedSelections = namedSelections
        Me._Project = project
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim Menu = frmMain.MakeContextMenu
        Menu.Items.Add("New node selection", Nothing, AddressOf NewNodeSelection_Click)
        Menu.Items.Add("New face selection", Nothing, AddressOf NewFaceSelection_Click)
        Menu.Items.Add("New element selection", Nothing, AddressOf NewElementSelection_Click)
        Menu.Items.Add("Delete all", My.Resources.DeleteIcon, AddressOf DeleteAll_Click)
        Menu.Items.Add("Delete empty", Nothing, AddressOf DeleteEmpty_Click)
        Menu.Items.Add("Delete unused", Nothing, AddressOf DeleteUnused_Click)
        Return Menu
    End Function

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Activating this node first deactivates all other model nodes.
        Model.DeActivateAllNodes()
        PostProActive = Model.IsSolution
    End Sub

    Sub NewNodeSelection_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        ' The new selection gets a default name and is filled from the current selection by
        ' AddCurrentToSelection before NewSelectionLastStep finishes it. The two sibling handlers
        ' follow the same three steps.
        Dim newSel = NamedSelections.AddNodeSelection("Node Selection", False)
        NamedSelections.AddCurrentToSelection(newSel)
        Model.NewSelectionLastStep(newSel)
    End Sub

    Sub NewFaceSelection_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim newSel = NamedSelections.AddFaceSelection("Face Selection", False)
        NamedSelections.AddCurrentToSelection(newSel)
        Model.NewSelectionLastStep(newSel)
    End Sub

    Sub NewElementSelection_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim newSel = NamedSelections.AddElementSelection("Element Selection", False)
        NamedSelections.AddCurrentToSelection(newSel)
        Model.NewSelectionLastStep(newSel)
    End Sub

    Sub DeleteAll_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        ' Targets are collected first and deleted afterwards, so NamedSelections.Items is not
        ' changed while it is being enumerated. Hidden selections are never deleted.
        Dim sels As New List(Of INamedSelection)
        For Each s In NamedSelections.Items
            If Not s.Hidden Then
                sels.Add(s)
            End If
        Next
        For Each s In sels
            Model.DeleteNamedSelection(s)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Sub DeleteEmpty_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim sels As New List(Of INamedSelection)
        For Each s In NamedSelections.Items
            ' Only visible selections with Count 0 are chosen. A visible selection holding 3 items
            ' stays.
            If Not s.Hidden And s.Count = 0 Then
                sels.Add(s)
            End If
        Next
        For Each s In sels
            Model.DeleteNamedSelection(s)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Sub DeleteUnused_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        'Delete all selections not used by any selection property
        'Find all selection properties in findAll
        Dim sels As New List(Of INamedSelection)
        ' findAll gathers selection properties from both the model and its initial conditions, so
        ' a selection used by either one is kept.
        Dim findAll = Model.SelectionProperties.AllItems(Of ISelectionProperty)
        findAll.AddRange(Model.InitialConditions.SelectionProperties.AllItems(Of ISelectionProperty))
        'Go down all selections
        For Each s In NamedSelections.Items
            'Only unhidden ones
            If Not s.Hidden Then
                Dim found = False
                For Each prop In findAll
                    ' A selection counts as used as soon as any property lists it. If two
                    ' properties both reference selection "A", it is kept, while a selection
                    ' referenced by none is deleted.
                    If prop.NamedSelections.Contains(s) Then
                        found = True
                    End If
                Next
                If Not found Then
                    'Not used in a physical way
                    sels.Add(s)
                End If
            End If
        Next
        'Now delete all sels
        For Each s In sels
            Model.DeleteNamedSelection(s)
        Next
        WindowView.RefreshAll(False, True)
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        NamedSelections.StoreExpandedState(isExpanded)
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub)
    End Function
End Class
