' Stand-in for CodersLab.Windows.Controls.TreeView (a multi-select tree control that is not
' served): a real WinForms TreeView subclass that keeps its own set of selected nodes.
' Members used by the program: SelectedNodes and the SelectionsChanged event; the rest is the base
' TreeView. A plain click (or Up/Down) selects one node, Ctrl-click adds or removes a node,
' Shift-click (or Shift+Up/Down) selects the visible nodes from the last clicked node. A right
' click on an unselected node selects it alone. Selected nodes are drawn highlighted through their
' BackColor and ForeColor; the base tree's own single selection only follows the focused node.
Public Class TreeView
    Inherits System.Windows.Forms.TreeView

    ''' <summary>Raised after SelectedNodes changed, once per click or key.</summary>
    Public Event SelectionsChanged As EventHandler

    Private ReadOnly _selectedNodes As NodesCollection
    Private ReadOnly plainColors As New Dictionary(Of TreeNode, Color())
    Private focusNode As TreeNode
    Private anchorNode As TreeNode
    Private settingBaseNode As Boolean
    Private inUserAction As Boolean
    Private changedInUserAction As Boolean

    Public Sub New()
        _selectedNodes = New NodesCollection(Me)
    End Sub

    Public ReadOnly Property SelectedNodes As NodesCollection
        Get
            Return _selectedNodes
        End Get
    End Property

    ''' <summary>Called by SelectedNodes after nodes joined or left it.</summary>
    Friend Sub NodesChanged(nodes As IList(Of TreeNode), selected As Boolean)
        If nodes.Count = 0 Then Exit Sub
        For Each node In nodes
            If selected Then
                plainColors(node) = New Color() {node.BackColor, node.ForeColor}
                node.BackColor = SystemColors.Highlight
                node.ForeColor = SystemColors.HighlightText
            ElseIf plainColors.ContainsKey(node) Then
                ' A colour the program gave the node while it was selected stays.
                If node.BackColor = SystemColors.Highlight Then node.BackColor = plainColors(node)(0)
                If node.ForeColor = SystemColors.HighlightText Then node.ForeColor = plainColors(node)(1)
                plainColors.Remove(node)
            End If
        Next
        If selected Then
            anchorNode = nodes(nodes.Count - 1)
            SetFocusNode(anchorNode)
        ElseIf nodes.Contains(focusNode) Then
            SetFocusNode(focusNode)
        End If
        If inUserAction Then
            changedInUserAction = True
        Else
            RaiseEvent SelectionsChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        Dim hit = HitTest(e.Location)
        If hit.Node IsNot Nothing AndAlso (hit.Location = TreeViewHitTestLocations.Label OrElse hit.Location = TreeViewHitTestLocations.Image) Then
            If e.Button = MouseButtons.Left Then
                SelectByUser(hit.Node, ModifierKeys)
            ElseIf e.Button = MouseButtons.Right AndAlso Not SelectedNodes.Contains(hit.Node) Then
                SelectByUser(hit.Node, Keys.None)
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Handled before the KeyDown event, so its handlers see the new selection.
        If (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not e.Control Then
            Dim target As TreeNode
            If focusNode Is Nothing OrElse focusNode.TreeView IsNot Me Then
                target = If(Nodes.Count > 0, Nodes(0), Nothing)
            ElseIf e.KeyCode = Keys.Up Then
                target = focusNode.PrevVisibleNode
            Else
                target = focusNode.NextVisibleNode
            End If
            If target IsNot Nothing Then
                SelectByUser(target, e.Modifiers)
                target.EnsureVisible()
            End If
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnBeforeSelect(e As TreeViewCancelEventArgs)
        ' Clicks and keys select through SelectedNodes only.
        If Not settingBaseNode Then e.Cancel = True
        MyBase.OnBeforeSelect(e)
    End Sub

    Private Sub SelectByUser(node As TreeNode, modifiers As Keys)
        Dim rangeStart = anchorNode
        inUserAction = True
        Try
            If (modifiers And Keys.Control) <> 0 Then
                If SelectedNodes.Contains(node) Then SelectedNodes.Remove(node) Else SelectedNodes.Add(node)
                rangeStart = node
            Else
                Dim range = If((modifiers And Keys.Shift) <> 0, VisibleRange(rangeStart, node), Nothing)
                If range Is Nothing Then
                    range = New List(Of TreeNode) From {node}
                    rangeStart = node
                End If
                For Each selected In SelectedNodes.Cast(Of TreeNode)().ToList()
                    If Not range.Contains(selected) Then SelectedNodes.Remove(selected)
                Next
                For Each inRange In range
                    SelectedNodes.Add(inRange)
                Next
            End If
        Finally
            inUserAction = False
        End Try
        anchorNode = rangeStart
        SetFocusNode(node)
        If changedInUserAction Then
            changedInUserAction = False
            RaiseEvent SelectionsChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>The visible nodes from first to last (either order), or Nothing when first is not visible.</summary>
    Private Function VisibleRange(first As TreeNode, last As TreeNode) As List(Of TreeNode)
        If first Is Nothing OrElse first.TreeView IsNot Me Then Return Nothing
        Dim range As New List(Of TreeNode)
        Dim node = If(Nodes.Count > 0, Nodes(0), Nothing)
        Do While node IsNot Nothing
            If node Is first OrElse node Is last OrElse range.Count > 0 Then range.Add(node)
            If range.Count > 0 AndAlso (node Is first OrElse node Is last) AndAlso (range.Count > 1 OrElse first Is last) Then Return range
            node = node.NextVisibleNode
        Loop
        Return Nothing
    End Function

    ''' <summary>The base tree's single selection shows the focused node when it is selected.</summary>
    Private Sub SetFocusNode(node As TreeNode)
        focusNode = node
        settingBaseNode = True
        Try
            SelectedNode = If(SelectedNodes.Contains(node), node, Nothing)
        Finally
            settingBaseNode = False
        End Try
    End Sub
End Class
