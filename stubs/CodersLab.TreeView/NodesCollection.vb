' Part of the stand-in for CodersLab.Windows.Controls.TreeView (not served): the set of selected
' nodes, TreeView.SelectedNodes. Count, Item, Contains, Add, Remove, Clear and For Each; every
' change is passed to the owning tree, which highlights the nodes and raises SelectionsChanged.
Public Class NodesCollection
    Inherits CollectionBase

    Private ReadOnly owner As TreeView
    Private clearedNodes As List(Of TreeNode)

    Friend Sub New(owner As TreeView)
        Me.owner = owner
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As TreeNode
        Get
            Return DirectCast(List(index), TreeNode)
        End Get
    End Property

    ''' <summary>Adds a node once; a node already selected stays where it is.</summary>
    Public Function Add(node As TreeNode) As Integer
        If List.Contains(node) Then Return List.IndexOf(node)
        Return List.Add(node)
    End Function

    Public Sub Remove(node As TreeNode)
        If List.Contains(node) Then List.Remove(node)
    End Sub

    Public Function Contains(node As TreeNode) As Boolean
        Return List.Contains(node)
    End Function

    Protected Overrides Sub OnInsertComplete(index As Integer, value As Object)
        owner.NodesChanged(New TreeNode() {DirectCast(value, TreeNode)}, True)
    End Sub

    Protected Overrides Sub OnRemoveComplete(index As Integer, value As Object)
        owner.NodesChanged(New TreeNode() {DirectCast(value, TreeNode)}, False)
    End Sub

    Protected Overrides Sub OnClear()
        clearedNodes = InnerList.Cast(Of TreeNode)().ToList()
    End Sub

    Protected Overrides Sub OnClearComplete()
        owner.NodesChanged(clearedNodes, False)
    End Sub
End Class
