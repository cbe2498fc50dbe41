''' <summary>
''' Operations for the tree node of a background picture: edit its placement, show or hide it,
''' or delete it.
''' </summary>
Friend Class BackgroundPictureOperations
    Implements IManagerNodeOperations

    Private ReadOnly Container As BackgroundPictureCollection
    Private ReadOnly Picture As BackgroundPicture

    Sub New(container As BackgroundPictureCollection, picture As BackgroundPicture)
        Me.Container = container
        Me.Picture = picture
    End Sub

    Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim menu = frmMain.MakeContextMenu()
        menu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(menu)
        menu.Items.Add(If(Picture.Visible, "Hide", "Show"), Nothing, AddressOf Visible_Click)
        menu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return menu
    End Function

    Private Sub Edit_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        If Picture.EditUI() Then
            CommonCode.WindowView.RefreshAll(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Visibility changes take no undo point.
    ''' </summary>
    Private Sub Visible_Click(sender As Object, e As EventArgs)
        Picture.Visible = Not Picture.Visible
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        DeleteRaw()
        CommonCode.WindowView.RefreshAll(False, True)
    End Sub

    Private Sub DeleteRaw()
        Container.Delete(Picture)
    End Sub

    Sub Activate(controlKey As Boolean) Implements IManagerNodeOperations.Activate
    End Sub

    Sub StoreExpandedState(isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub

    Sub Rename() Implements IManagerNodeOperations.Rename
    End Sub

    Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub) Implements IManagerNodeOperations.MultiSelectContextMenu
        Return New Dictionary(Of StandardMenuItem, DelegateObjectSub) From {
            {StandardMenuItem.Show, Sub(input) Picture.Visible = True},
            {StandardMenuItem.Hide, Sub(input) Picture.Visible = False},
            {StandardMenuItem.Delete, Sub(input) DeleteRaw()}
        }
    End Function
End Class
