''' <summary>
''' Operations for the tree node of one load, constraint, directive or group. The menu edits,
''' suppresses, deletes and renames the item, changes its selection, moves it into a group, and
''' for a group adds new items inside it.
''' </summary>
Friend Class SelectionPropertyOperations
    Implements IManagerNodeOperations

    Private ReadOnly Container As SelectionPropertyCollection
    Private ReadOnly SelectionProperty As ISelectionProperty
    Private ReadOnly AllowTimeDependence As Boolean
    Private ReadOnly NamedSelections As NamedSelectionCollection
    ''' <summary>
    ''' Supplies the node count, solver and analysis type to editing and activation, and is passed
    ''' to the group "New" menu and the move-to-group submenu.
    ''' </summary>
    Private ReadOnly Model As ModelData

    ''' <summary>
    ''' Without a model the project's modeler model is used.
    ''' </summary>
    Sub New(container As SelectionPropertyCollection, selectionProperty As ISelectionProperty, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, Optional model As ModelData = Nothing)
        Me.Container = container
        Me.SelectionProperty = selectionProperty
        Me.AllowTimeDependence = allowTimeDependence
        Me.NamedSelections = namedSelections
        Me.Model = If(model, CommonCode.Project.ModelerModel)
    End Sub

    ''' <summary>
    ''' Nothing when the item is not a SelectionPropertyBase0; then no suppress entries are offered
    ''' and SuppressRaw does nothing.
    ''' </summary>
    Private ReadOnly Property Suppressible As SelectionPropertyBase0
        Get
            Return TryCast(SelectionProperty, SelectionPropertyBase0)
        End Get
    End Property

    ''' <summary>
    ''' Groups exist only among the loads and constraints, so only items there can move into one.
    ''' </summary>
    Private ReadOnly Property CanBeGrouped As Boolean
        Get
            ' All three must hold: the container is not the initial conditions, the item is not
            ' itself a group, and its tree location is LoadsAndConstraints.
            Return Not Container.ContainsInitialConditions AndAlso TypeOf SelectionProperty IsNot spGroup AndAlso
                SelectionPropertyCollection.TreeLocation(SelectionProperty) = SelectionPropertyCollection.SelectionPropertyTreeLocation.LoadsAndConstraints
        End Get
    End Property

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ' Marks Edit, the entry just added, as the menu's default.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)

        If TypeOf SelectionProperty Is spGroup Then
            Dim newItems As New ToolStripMenuItem("New")
            ' For a group, the New submenu is the loads and constraints menu, built with this
            ' group's Name as its last argument.
            newItems.DropDownItems.AddRange(Model.LoadsAndConstraintsMenu(False, Nothing, False, SelectionProperty.Name))
            menu.Items.Add(newItems)
        End If

        If SelectionProperty.SelectionModifiable Then
            ' The entries are captioned with the item's own plural word, e.g. "Add selected "
            ' followed by it.
            Dim things = SelectionProperty.TypeWordPlural
            menu.Items.Add("Add selected " & things, Nothing, AddressOf AddSelected_Click)
            menu.Items.Add("Remove selected " & things, Nothing, AddressOf RemoveSelected_Click)
        End If

        ' Graph is offered only when time dependence is allowed and at least one component depends
        ' on time.
        If AllowTimeDependence AndAlso DependsOnTime() Then
            menu.Items.Add("Graph", Nothing, AddressOf Graph_Click)
        End If

        If Suppressible IsNot Nothing Then
            menu.Items.Add(New ToolStripSeparator)
            ' The caption reflects the item's own suppressed state read with allConfigurations
            ' False, and clicking toggles that state.
            Dim suppressed = Suppressible.SuppressedSelf(False)
            menu.Items.Add(If(suppressed, ManagerCustomTreeNode.UnsuppressInConfMenuText, ManagerCustomTreeNode.SuppressInConfMenuText), Nothing, AddressOf Suppress_Click)
            ' The entries that set one state in every configuration appear only when the project
            ' has more than one configuration.
            If CommonCode.Project.Configurations.Configurations.Count > 1 Then
                menu.Items.Add(ManagerCustomTreeNode.SuppressInAllConfMenuTest, Nothing, Sub(sender, e) SuppressAll_Click(True))
                menu.Items.Add(ManagerCustomTreeNode.UnsuppressInAllConfMenuTest, Nothing, Sub(sender, e) SuppressAll_Click(False))
            End If
        End If

        If CanBeGrouped Then
            ' The submenu is given a single delegate; it receives the chosen group name as an
            ' Object, which CStr turns back into a string.
            menu.Items.Add(frmMain.MoveToGroupSubMenu(New List(Of DelegateObjectSub) From {Sub(groupName) MoveToGroupRaw(CStr(groupName))}, Model))
        End If

        menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        Return menu
    End Function

    Private Function DependsOnTime() As Boolean
        ' Every labelled component is checked, skipping Nothing entries; the first time-dependent
        ' one gives True, and no labels or none time-dependent give False.
        Dim components = SelectionProperty.ComponentsByName
        For Each label In components.Labels
            Dim component = components(label)
            If component IsNot Nothing AndAlso component.DependsOnTime Then Return True
        Next
        Return False
    End Function

    Private Sub Edit_Click(sender As Object, e As EventArgs)
        ' The snapshot is saved before the dialog, even if it is cancelled; the window is redrawn
        ' only when EditUI returns True.
        CommonCode.Project.SaveForUndo()
        If SelectionProperty.EditUI(AllowTimeDependence, NamedSelections, Model.NumNodes, Model.Solver, Model.AnalysisType, Container.ContainsInitialConditions) Then
            CommonCode.WindowView.RefreshAll(False, True)
        End If
    End Sub

    Private Sub AddSelected_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The item's selection gains the currently picked entities; RemoveSelected below is its
        ' mirror.
        SelectionProperty.AddCurrentToSelection(NamedSelections)
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub RemoveSelected_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        SelectionProperty.RemoveCurrentFromSelection(NamedSelections)
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub Graph_Click(sender As Object, e As EventArgs)
        ' Showing a graph changes nothing, so there is no undo snapshot or redraw.
        SelectionProperty.ShowGraph()
    End Sub

    Private Sub Suppress_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Reads the state with allConfigurations False and writes its opposite the same way, so
        ' only that state flips.
        SuppressRaw(Not Suppressible.SuppressedSelf(False), False)
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub SuppressAll_Click(suppress As Boolean)
        CommonCode.Project.SaveForUndo()
        ' Sets the given value in all configurations rather than toggling, so items that differ
        ' between configurations end up the same.
        SuppressRaw(suppress, True)
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub SuppressRaw(suppress As Boolean, allConfigurations As Boolean)
        ' Guarded because the multi-select actions call this directly.
        If Suppressible IsNot Nothing Then Suppressible.SuppressedSelf(allConfigurations) = suppress
    End Sub

    ''' <summary>
    ''' "None" takes the item out of its group.
    ''' </summary>
    Private Sub MoveToGroupRaw(groupName As String)
        SelectionProperty.GroupName = If(groupName = "None", Nothing, groupName)
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        DeleteRaw()
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteRaw()
        ' NamedSelections goes to the container along with the item being deleted.
        Container.Delete(SelectionProperty, NamedSelections)
    End Sub

    Private Sub Rename_Click(sender As Object, e As EventArgs)
        Rename()
    End Sub

    ''' <summary>
    ''' InputBox gives an empty string on Cancel, so an empty answer changes nothing.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename
        ' The box starts from the current Name, or from DefaultName when Name is Nothing.
        Dim newName = InputBox("Name", "Rename", If(SelectionProperty.Name, SelectionProperty.DefaultName))
        ' An unchanged name also does nothing and saves no undo snapshot.
        If Not String.IsNullOrEmpty(newName) AndAlso newName <> SelectionProperty.Name Then
            CommonCode.Project.SaveForUndo()
            Container.RenameInPlace(SelectionProperty, newName)
            CommonCode.WindowView.RefreshAll(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Makes this the active item of its collection, so it is drawn highlighted and picks go to its
    ''' selection.
    ''' </summary>
    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Passes the node count along with the named selections to the container's activation.
        Container.Activate(SelectionProperty, NamedSelections, Model.NumNodes)
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' The expanded state is stored on the item itself, while the OpenRadioss node stores its
        ' own on the model's SelectionProperties.
        SelectionProperty.StoreExpandedState(isExpanded)
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' Here suppress entries set explicit values rather than toggling, so every selected item
        ' ends the same. Move to group receives the group name as input, and Delete is always
        ' offered. The Raw methods take no undo snapshot and do no redraw themselves.
        Dim result As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        If Suppressible IsNot Nothing Then
            result(StandardMenuItem.Suppress) = Sub(input) SuppressRaw(True, False)
            result(StandardMenuItem.Unsuppress) = Sub(input) SuppressRaw(False, False)
            result(StandardMenuItem.SuppressInAllConfigurations) = Sub(input) SuppressRaw(True, True)
            result(StandardMenuItem.UnsuppressInAllConfigurations) = Sub(input) SuppressRaw(False, True)
        End If
        If CanBeGrouped Then
            result(StandardMenuItem.MoveToGroup) = Sub(input) MoveToGroupRaw(CStr(input))
        End If
        result(StandardMenuItem.Delete) = Sub(input) DeleteRaw()
        Return result
    End Function
End Class
