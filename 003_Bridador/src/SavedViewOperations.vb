''' <summary>
''' Operations for the tree node of a saved view. Activating the node applies the view; the menu
''' edits, updates from the current view, deletes or renames it.
''' </summary>
Friend Class SavedViewOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' The collection that owns the view; deleting and renaming go through it rather than through
    ''' the view itself.
    ''' </summary>
    Private ReadOnly Container As SavedViewCollection
    Private ReadOnly View As SavedView

    Sub New(container As SavedViewCollection, view As SavedView)
        Me.Container = container
        Me.View = view
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ' Marks the entry just added, Edit, as the menu's default.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        menu.Items.Add("Set to current view", Nothing, AddressOf SetToCurrent_Click)
        menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        Return menu
    End Function

    Private Sub Edit_Click(sender As Object, e As EventArgs)
        ' The snapshot is saved before the dialog opens, even if it is cancelled; the view is
        ' applied and the window redrawn only when EditUI returns True.
        CommonCode.Project.SaveForUndo()
        If View.EditUI() Then
            View.Apply(CommonCode.Project)
            CommonCode.WindowView.RefreshAll(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Only the settings the view already records are updated.
    ''' </summary>
    Private Sub SetToCurrent_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        View.GetFromCurrent(CommonCode.Project, False)
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The bare removal lives in DeleteRaw, so the multi-select Delete entry reuses it without
        ' this click's undo snapshot and redraw.
        DeleteRaw()
        CommonCode.WindowView.RefreshAll(False, False)
    End Sub

    Private Sub DeleteRaw()
        Container.Delete(View)
    End Sub

    Private Sub Rename_Click(sender As Object, e As EventArgs)
        Rename()
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        ' An empty answer (InputBox gives one on Cancel) or an unchanged name does nothing and
        ' saves no undo snapshot.
        Dim newName = InputBox("Name", "Rename View", View.Name)
        If Not String.IsNullOrEmpty(newName) AndAlso newName <> View.Name Then
            CommonCode.Project.SaveForUndo()
            Container.Rename(View, newName)
            CommonCode.WindowView.RefreshAll(False, False)
        End If
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' Applying a view on activation takes no undo snapshot.
        View.Apply(CommonCode.Project)
    End Sub

    ''' <summary>
    ''' Nothing is stored for a saved view's expanded state.
    ''' </summary>
    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        ' Delete is the only action offered when several saved views are selected.
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub) From {
            {StandardMenuItem.Delete, Sub(input) DeleteRaw()}
        }
    End Function
End Class
