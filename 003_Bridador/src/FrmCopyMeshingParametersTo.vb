Partial Class FrmCopyMeshingParametersTo

    Private Sub TvGeometries_BeforeCheck(sender As Object, e As TreeViewCancelEventArgs) Handles TvGeometries.BeforeCheck
        ' Prevent user from checking anything except for Geometry nodes.
        If Not IsGeometryNode(e.Node) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Setting Checked on every node raises BeforeCheck for each one, which cancels the change on
    ''' non-geometry nodes, so only geometry nodes end up checked or unchecked.
    ''' </summary>
    Private Sub ChkAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAll.CheckedChanged
        For Each n As TreeNode In TvGeometries.Nodes
            CheckAllChildNodes(n, ChkAll.Checked)
        Next n
    End Sub
    Private Sub CheckAllChildNodes(node As TreeNode, nodeChecked As Boolean)
        node.Checked = nodeChecked
        ' Recursion continues below a cancelled node so geometry nodes under groups are still
        ' reached.
        For Each subnode As TreeNode In node.Nodes
            CheckAllChildNodes(subnode, nodeChecked)
        Next subnode
    End Sub
    ''' <summary>
    ''' Greys out every node that fails IsGeometryNode, the same test BeforeCheck uses, so the nodes
    ''' shown in light grey are the ones that cannot be checked.
    ''' </summary>
    Public Sub DeEmphasiseNonGeometryNodes()
        For Each node As TreeNode In TvGeometries.Nodes
            DeEmphasiseOtherNodes(node)
        Next node
    End Sub
    Private Sub DeEmphasiseOtherNodes(node As TreeNode)
        If Not IsGeometryNode(node) Then node.ForeColor = Color.LightGray
        For Each subnode As TreeNode In node.Nodes
            DeEmphasiseOtherNodes(subnode)
        Next subnode
    End Sub
    Public Function IsGeometryNode(node As TreeNode) As Boolean
        ' Every node in the tree must be a ManagerCustomTreeNode, or this cast throws.
        Return DirectCast(node, ManagerCustomTreeNode).MeshParameters IsNot Nothing
    End Function
    ''' <summary>
    ''' Walks the tree depth-first, parent before children, so the list follows tree order; it is
    ''' empty when nothing is checked.
    ''' </summary>
    Public Function CheckedGeometryNodes() As List(Of ManagerCustomTreeNode)
        Dim result As New List(Of ManagerCustomTreeNode)
        For Each node As TreeNode In TvGeometries.Nodes
            CheckedChildNodes(node, result)
        Next node
        Return result
    End Function
    Private Sub CheckedChildNodes(node As TreeNode, result As List(Of ManagerCustomTreeNode))
        ' VB's And does not short-circuit, so IsGeometryNode and its cast run on every node,
        ' checked or not.
        If node.Checked And IsGeometryNode(node) Then result.Add(DirectCast(node, ManagerCustomTreeNode))
        For Each subnode As TreeNode In node.Nodes
            CheckedChildNodes(subnode, result)
        Next subnode
    End Sub
End Class
