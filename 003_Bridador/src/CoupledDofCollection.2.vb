''' <summary>
''' Keys a coupled degree of freedom by its slave node and slave DOF, and shows each entry as a
''' read-only list row whose only action, Delete, hands its key back to the owning collection.
''' </summary>
Structure CoupledDofKey
    Public SlaveNode As Integer
    Public SlaveDOF As PointLoad.PointLoadType
    Sub New(ByVal Node As Integer, ByVal Dof As PointLoad.PointLoadType)
        SlaveNode = Node
        SlaveDOF = Dof
    End Sub
End Structure

Class CoupledDofEditingRow
    Inherits ListViewItem
    Implements IEditListRow
    Dim Container As CoupledDofCollection
    Dim key As CoupledDofKey
    Sub New(ByVal theContainer As CoupledDofCollection, ByVal theCoupleKey As CoupledDofKey)
        Container = theContainer
        key = theCoupleKey
    End Sub

    Function GetListViewItem() As System.Windows.Forms.ListViewItem Implements IEditListRow.GetListViewItem
        Return Me
    End Function

    Sub Delete() Implements IEditListRow.Delete
        Container.Delete(key)
    End Sub

    ''' <summary>
    ''' The row is read-only: the new value is ignored, matching CanEdit returning False.
    ''' </summary>
    Sub ChangeValue(ByVal newValue As Double) Implements IEditListRow.ChangeValue
        Return
    End Sub

    Public ReadOnly Property CanEdit() As Boolean Implements IEditListRow.CanEdit
        Get
            Return False
        End Get

    End Property
End Class
