''' <summary>
''' Operations for the tree node of a solution object (table, title block, solver messages,
''' single value, stress linearization): edit, suppress, delete, and rename a table.
''' </summary>
Friend Class SolutionObjectOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' Project that supplies the undo snapshot, the configurations and the solution-object
    ''' collection that every action below works on.
    ''' </summary>
    Private ReadOnly _Project As ProjectClass
    Private ReadOnly SolutionObject As ISolutionObject

    Sub New(project As ProjectClass, solutionObject As ISolutionObject)
        _Project = project
        Me.SolutionObject = solutionObject
    End Sub

    ''' <summary>
    ''' Edit is added first and made the default item; the suppress item's text shows the opposite
    ''' of the current state, and Rename appears only for tables.
    ''' </summary>
    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        If SolutionObject.Suppressable Then
            menu.Items.Add(If(Suppressed(), ManagerCustomTreeNode.UnsuppressInConfMenuText, ManagerCustomTreeNode.SuppressInConfMenuText), Nothing, AddressOf Suppress_Click)
        End If
        menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        If TypeOf SolutionObject Is Table Then
            menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        End If
        Return menu
    End Function

    ''' <summary>
    ''' Every suppressable solution object has a Suppressed property with an optional
    ''' all-configurations argument; it is not part of ISolutionObject, so it is reached late-bound.
    ''' </summary>
    Private Function Suppressed() As Boolean
        ' Callers reach this only after checking Suppressable, so the late-bound member is
        ' expected to exist.
        Dim target As Object = SolutionObject
        Return CBool(target.Suppressed(False))
    End Function

    Private Sub SuppressRaw(value As Boolean)
        If SolutionObject.Suppressable Then
            Dim target As Object = SolutionObject
            target.Suppressed(False) = value
        End If
    End Sub

    Private Sub Edit_Click(sender As Object, e As EventArgs)
        ' The undo snapshot is taken before the editor opens, and the view is refreshed only when
        ' EditUI returns True.
        _Project.SaveForUndo()
        If SolutionObject.EditUI(_Project.Configurations) Then
            CommonCode.WindowView.RefreshAll(False)
        End If
    End Sub

    Private Sub Suppress_Click(sender As Object, e As EventArgs)
        _Project.SaveForUndo()
        ' Toggles by reading the current state, so one menu item serves both suppress and
        ' unsuppress.
        SuppressRaw(Not Suppressed())
        CommonCode.WindowView.RefreshAll(False)
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        _Project.SaveForUndo()
        DeleteRaw()
        CommonCode.WindowView.RefreshAll(False)
    End Sub

    ''' <summary>
    ''' Takes no undo snapshot and does no refresh; Delete_Click adds both around it.
    ''' </summary>
    Private Sub DeleteRaw()
        _Project.SolutionObjects.Delete(SolutionObject, _Project.Configurations)
    End Sub

    Private Sub Rename_Click(sender As Object, e As EventArgs)
        Rename()
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
        Dim table = TryCast(SolutionObject, Table)
        If table Is Nothing Then Return
        ' InputBox returns an empty string on cancel, so cancelling, an empty name or the same
        ' name changes nothing and takes no undo snapshot.
        Dim newName = InputBox("Name", "Rename", table.Name)
        If Not String.IsNullOrEmpty(newName) AndAlso newName <> table.Name Then
            _Project.SaveForUndo()
            _Project.SolutionObjects.Rename(table, newName)
            CommonCode.WindowView.RefreshAll(False)
        End If
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' controlKey is ignored; objects that cannot be active leave the active item unchanged.
        If SolutionObject.CanBeActive Then _Project.SolutionObjects.ActiveItem = SolutionObject
    End Sub

    ''' <summary>
    ''' Nothing is stored, so the expanded state of this node is not kept.
    ''' </summary>
    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub

    ''' <summary>
    ''' The delegates ignore their input and call the raw operations without taking an undo snapshot
    ''' or refreshing; the suppress entries are offered only for suppressable objects.
    ''' </summary>
    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim result As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        If SolutionObject.Suppressable Then
            result(StandardMenuItem.Suppress) = Sub(input) SuppressRaw(True)
            result(StandardMenuItem.Unsuppress) = Sub(input) SuppressRaw(False)
        End If
        result(StandardMenuItem.Delete) = Sub(input) DeleteRaw()
        Return result
    End Function
End Class
