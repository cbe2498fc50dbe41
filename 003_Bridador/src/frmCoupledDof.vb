''' <summary>
''' Lists coupled degree-of-freedom pairs for editing. Setup stores the collection, the model and
''' the row list, and it must run before either button is used, since both buttons rely on those
''' fields. Each row supplies its own list item. New adds a pair through the collection and then
''' rebuilds the rows from it before redrawing.
''' </summary>
Friend Class frmCoupledDof

    Dim CoupledDofs As CoupledDofCollection
    Dim Model As ModelData
    Dim Rows As List(Of IEditListRow)

    Public Sub Setup(ByVal coupledDofs As CoupledDofCollection, ByVal model As ModelData, ByVal rows As List(Of IEditListRow))
        Me.CoupledDofs = coupledDofs
        Me.Model = model
        Me.Rows = rows
        RefreshDisplay()
    End Sub

    Private Sub RefreshDisplay()
        ' ListView.Clear removes the columns as well as the items, so the four headers are added
        ' again on every refresh.
        lstThings.Clear()
        lstThings.Columns.Add("Master Node")
        lstThings.Columns.Add("Master DOF")
        lstThings.Columns.Add("Slave Node")
        lstThings.Columns.Add("Slave DOF")

        For Each row As IEditListRow In Rows
            lstThings.Items.Add(row.GetListViewItem)
        Next


        Me.lstThings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
    End Sub


    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim selected As ListViewItem
        For Each selected In lstThings.SelectedItems
            'do not use the cw.delete because it removes it again
            DirectCast(selected, IEditListRow).Delete()
            lstThings.Items.Remove(selected)
        Next
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        CoupledDofs.AddUI(Model)
        Rows = CoupledDofs.GetEditingRows(Nothing, New List(Of Integer))
        Me.RefreshDisplay()
    End Sub
End Class
