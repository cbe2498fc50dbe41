''' <summary>
''' Operations for the tree node of one named selection. Activating it shows the selection as the
''' current selection (Ctrl toggles it into the current one). The menu puts a load on it, changes
''' it with the current selection, deletes or renames it.
''' </summary>
Friend Class NamedSelectionOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' The model supplies the loads menu and the solution test, and it deletes; the collection
    ''' makes every change that combines the selection with the current one.
    ''' </summary>
    Private ReadOnly Model As ModelData
    Private ReadOnly NamedSelections As NamedSelectionCollection
    Private ReadOnly NamedSelection As INamedSelection

    Sub New(model As ModelData, namedSelections As NamedSelectionCollection, namedSelection As INamedSelection)
        Me.Model = model
        Me.NamedSelections = namedSelections
        Me.NamedSelection = namedSelection
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        ' The loads submenu is left out for a solution model, and so is its separator. False and
        ' the selection are passed to LoadsAndConstraintsMenu.
        If Not Model.IsSolution Then
            Dim loads As New ToolStripMenuItem("Loads && constraints")
            loads.DropDownItems.AddRange(Model.LoadsAndConstraintsMenu(False, NamedSelection))
            menu.Items.Add(loads)
            menu.Items.Add(New ToolStripSeparator)
        End If
        Dim things = NamedSelection.TypeWordPlural(0)
        ' Each change goes through Change_Click, which wraps it in an undo save and a refresh. The
        ' item text ends in the selection's plural word, so it reads as "Add selected " followed
        ' by that word.
        menu.Items.Add("Add selected " & things, Nothing, Sub(sender, e) Change_Click(AddressOf AddRaw))
        menu.Items.Add("Remove selected " & things, Nothing, Sub(sender, e) Change_Click(AddressOf RemoveRaw))
        menu.Items.Add(StandardMenuItem.IntersectionWithCurrent.Text, Nothing, Sub(sender, e) Change_Click(AddressOf IntersectRaw))
        menu.Items.Add("Delete", My.Resources.DeleteIcon, Sub(sender, e) Change_Click(AddressOf DeleteRaw))
        ' F2 is shown as the shortcut key and runs the same Rename as the tree node.
        menu.Items.Add(New ToolStripMenuItem("Rename", Nothing, AddressOf Rename_Click, Keys.F2))
        Return menu
    End Function

    ''' <summary>
    ''' Saves the undo state before the change, so Undo returns to how things were before the click;
    ''' saving afterwards would record the already changed state. RefreshAll runs last, so the view
    ''' shows the result.
    ''' </summary>
    Private Sub Change_Click(change As DelegateParameterlessSub)
        CommonCode.Project.SaveForUndo()
        change()
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub AddRaw()
        NamedSelections.AddCurrentToSelection(NamedSelection)
    End Sub

    Private Sub RemoveRaw()
        NamedSelections.RemoveCurrentFromSelection(NamedSelection)
    End Sub

    Private Sub IntersectRaw()
        NamedSelections.IntersectionWithCurrent(NamedSelection)
    End Sub

    Private Sub DeleteRaw()
        Model.DeleteNamedSelection(NamedSelection)
    End Sub

    Private Sub Rename_Click(sender As Object, e As EventArgs)
        Rename()
    End Sub

    ''' <summary>
    ''' InputBox gives an empty string on Cancel, so an empty answer changes nothing.
    ''' </summary>
    Sub Rename() Implements IManagerNodeOperations.Rename
        Dim newName = InputBox("Name", "Rename Named Selection", NamedSelection.Name)
        ' An unchanged name is skipped too, so no undo step is recorded for a change that does
        ' nothing.
        If Not String.IsNullOrEmpty(newName) AndAlso newName <> NamedSelection.Name Then
            CommonCode.Project.SaveForUndo()
            NamedSelections.RenameInPlace(NamedSelection, newName)
            CommonCode.WindowView.RefreshAll(False, True)
        End If
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
        ' With Ctrl held down, the selection is XORed into the current one; otherwise it replaces
        ' it.
        If controlKey Then
            NamedSelections.XorToCurrent(NamedSelection)
        Else
            NamedSelections.CopyToCurrent(NamedSelection)
        End If
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        NamedSelection.StoreExpandedState(isExpanded)
    End Sub

    ''' <summary>
    ''' The delegates ignore their input and call the raw changes directly, without the undo save
    ''' and refresh that Change_Click adds.
    ''' </summary>
    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Dim result As New Dictionary(Of StandardMenuItem, DelegateObjectSub)
        ' The first type that matches decides which add and remove entries appear. If no type
        ' matches, only intersection and delete are offered.
        If NamedSelection.MatchesType(SelectionType.Nodes) Then
            result(StandardMenuItem.AddNodes) = Sub(input) AddRaw()
            result(StandardMenuItem.RemoveNodes) = Sub(input) RemoveRaw()
        ElseIf NamedSelection.MatchesType(SelectionType.Faces) Then
            result(StandardMenuItem.AddFaces) = Sub(input) AddRaw()
            result(StandardMenuItem.RemoveFaces) = Sub(input) RemoveRaw()
        ElseIf NamedSelection.MatchesType(SelectionType.Elements) Then
            result(StandardMenuItem.AddElements) = Sub(input) AddRaw()
            result(StandardMenuItem.RemoveElements) = Sub(input) RemoveRaw()
        End If
        result(StandardMenuItem.IntersectionWithCurrent) = Sub(input) IntersectRaw()
        result(StandardMenuItem.Delete) = Sub(input) DeleteRaw()
        Return result
    End Function
End Class
