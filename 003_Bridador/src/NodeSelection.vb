' Holds a set of mesh node IDs, each mapped to a counter value that records the order in which it
' was added, and puts that set behind the selection interface used for nodes, faces and elements.
' Picking by rectangle or circle, the Xor helper and Invert all go through Add and Remove, so
' every change bumps ChangeCount and gets a fresh order index. The same set is drawn as one
' billboard triangle per visible node, saved to and read from XML, shown in the manager tree, and
' converted to face or element selections by checking element and face nodes against it. The face,
' element and link members of the interface return empty or fixed values here.
Imports SlimDX.Direct3D9
Imports System.Xml

Friend Class NodeSelection
    Implements INamedSelection
    Implements IEnumerable(Of Integer)

    ''' <summary>
    ''' Maps node ID to its order index. Keys are the selected nodes; values only rank them for
    ''' NodesOrdered.
    ''' </summary>
    Private ReadOnly Nodes As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Last order index handed out by Add. Clear resets it to 0, so the next Add gives 1.
    ''' </summary>
    Private MaxOrderIndex As Integer = 0
    ''' <summary>
    ''' Set by DeepCopy to the most recent copy it made, and returned by CopyOfMe.
    ''' </summary>
    Private _CopyOfMe As NodeSelection
    Private _Name As String
    Private ManagerNodeExpanded As Boolean
    Private Direct As Boolean
    Private _Temporary As Boolean

    Public ReadOnly Property Temporary As Boolean Implements INamedSelection.Temporary
        Get
            Return _Temporary
        End Get
    End Property

    Public Sub New(ByVal isTemporary As Boolean)
        _Temporary = isTemporary
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Element IDs are not stored, so only the node offset is passed on.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        Return DeepCopy(nodeOffset)
    End Function

    ''' <summary>
    ''' Node IDs are shifted by nodeOffset while their order indexes are kept, so NodesOrdered on
    ''' the copy gives the same sequence. For example, nodes {3, 7} with offset 100 become {103,
    ''' 107}. The copy gets its own new ChangeCount, and this object remembers it in _CopyOfMe.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer) As NodeSelection
        Dim answer = New NodeSelection(Temporary)
        For Each nodeID In Nodes.Keys
            answer.Nodes.Add(nodeID + nodeOffset, Nodes(nodeID))
        Next
        answer.MaxOrderIndex = MaxOrderIndex
        answer._Name = _Name
        answer.ManagerNodeExpanded = ManagerNodeExpanded
        answer.Direct = Direct
        _CopyOfMe = answer
        Return answer
    End Function

    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        'Nothing to do
    End Sub

    ''' <summary>
    ''' All three enumerators yield node IDs in dictionary key order, not pick order; use
    ''' NodesOrdered when the order of adding matters.
    ''' </summary>
    Public Overloads Function GetEnumerator() As IEnumerator Implements INamedSelection.GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

    Public Overloads Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator2() As System.Collections.Generic.IEnumerator(Of Integer) Implements System.Collections.Generic.IEnumerable(Of Integer).GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

    ''' <summary>
    ''' Setting True calls Add, which also gives a node that is already present a new, higher order
    ''' index. Setting False calls Remove.
    ''' </summary>
    Public Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements INamedSelection.HasNodeID
        Get
            Return Nodes.ContainsKey(nodeID)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Add(nodeID)
            Else
                Remove(nodeID)
            End If
        End Set
    End Property

    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The item must be convertible to Integer, since CInt is applied before the lookup.
    ''' </summary>
    Public ReadOnly Property Contains(ByVal item As Object) As Boolean Implements INamedSelection.Contains
        Get
            Return ContainsNode(CInt(item))
        End Get
    End Property

    ''' <summary>
    ''' Builds a triangle list with three vertices per shown node. The billboard triangle is built
    ''' once at the origin and shifted to each node's display coordinates.
    ''' </summary>
    Private Function VertexBuffer(ByVal Model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As Device, Optional ByVal randomMax As Integer? = Nothing) As VertexBufferWrapper
        ' Starts with 10001 slots. Growth is checked before each write: once numVertices passes
        ' Length minus 10 (more than 9991), the array is resized to index Length times 2, which is
        ' 20003 slots. This keeps room for the next three writes.
        Dim triangles(10000) As SlimDXCommon.VertexPositionNormalColorTexture2

        Dim billBoardTriangles = SlimDXCommon.MakeTriangleBillboard(displayInfo, CSng(10 * displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor), New VectorDouble)

        Dim numVertices = 0
        For Each nodeId In Nodes.Keys
            ' When randomMax is given, each node is kept with chance randomMax divided by Count.
            ' For example, randomMax 100 with 400 nodes keeps each node with chance 0.25, so about
            ' 100 nodes are drawn. If randomMax is at least Count, every node passes.
            If randomMax Is Nothing OrElse CommonCode.Randomizer.NextDouble < randomMax.Value / Nodes.Count Then
                If Model.NodeVisible(nodeId) Then
                    If numVertices > triangles.Length - 10 Then
                        ReDim Preserve triangles(triangles.Length * 2)
                    End If
                    triangles(numVertices + 0) = billBoardTriangles(0)
                    triangles(numVertices + 1) = billBoardTriangles(1)
                    triangles(numVertices + 2) = billBoardTriangles(2)
                    Dim nodeCoords = Model.NodeCoordinatesDisplay(nodeId).ToVector3
                    triangles(numVertices + 0).position += nodeCoords
                    triangles(numVertices + 1).position += nodeCoords
                    triangles(numVertices + 2).position += nodeCoords
                    numVertices += 3
                End If
            End If
        Next

        ' Trims the array to the vertices written. With no visible nodes, this gives an empty
        ' array.
        ReDim Preserve triangles(numVertices - 1)
        Return New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, triangles, True)
    End Function

    ''' <summary>
    ''' Builds a new vertex buffer on every call, textured with the selected-node image.
    ''' </summary>
    Public Sub Render(ByVal displayInfo As ViewSettings, ByVal slimDXDevice As Device, ByVal model As ModelData, ByVal randomMax As Integer?) Implements INamedSelection.Render
        Dim myVertexBuffer = VertexBuffer(model, displayInfo, slimDXDevice, randomMax)
        myVertexBuffer.RenderWithTexture(SlimDXResources.GetInstance.Tex_SelectedNode, True, 0, -1, False, Nothing)
    End Sub

    ''' <summary>
    ''' Toggles each visible, unoccluded node whose projected screen point lies inside the inclusive
    ''' rectangle. A node already selected is therefore removed. The caller must pass X1 no greater
    ''' than X2 and Y1 no greater than Y2, or no node passes the test.
    ''' </summary>
    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        'Make selection by rectangle
        Dim temp As SlimDX.Vector3

        ' Node IDs are taken as running from 1 to NumNodes.
        For I = 1 To model.NumNodes
            If model.NodeVisible(I) Then
                temp = display.ProjectPoint(model.NodeCoordinatesDisplay(I).ToVector3)

                If temp.X <= X2 And temp.X >= X1 And temp.Y <= Y2 And temp.Y >= Y1 Then
                    If Not model.IsNodeOccluded(display, I) Then
                        ContainsNode(I) = Not ContainsNode(I)
                    End If
                End If

            End If
        Next

    End Sub


    ''' <summary>
    ''' Same toggling rule as PickByRectangle, using the plain 2D distance between the projected
    ''' point and the circle centre. The projected depth is ignored.
    ''' </summary>
    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        'Make selection by circle
        Dim temp As SlimDX.Vector3

        For I = 1 To model.NumNodes
            If model.NodeVisible(I) Then
                temp = display.ProjectPoint(model.NodeCoordinatesDisplay(I).ToVector3)

                If Math.Sqrt((temp.X - X) ^ 2 + (temp.Y - Y) ^ 2) <= radius Then
                    If Not model.IsNodeOccluded(display, I) Then
                        ContainsNode(I) = Not ContainsNode(I)
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Symmetric difference: IDs in the input that are present get removed, and absent ones get
    ''' added. An ID listed twice toggles back.
    ''' </summary>
    Public Sub XorIntoSelf(ByVal nodeIds As IEnumerable(Of Integer))
        For Each nodeid In nodeIds
            ContainsNode(nodeid) = Not ContainsNode(nodeid)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when the selection is empty, so callers must check for it. Solution models
    ''' get a short menu; otherwise the menu offers mesh tools, component, load and delete actions.
    ''' </summary>
    Public Function ContextMenu(ByVal model As ModelData) As ContextMenuStrip Implements INamedSelection.ContextMenu
        Dim MyMenu As ContextMenuStrip = Nothing
        'Create and display the context menu
        If Nodes.Count > 0 Then
            MyMenu = frmMain.MakeContextMenu

            If model.IsSolution Then
                NamedSelectionCollection.AddFitContourScaleToSelectionMenuItem(MyMenu, model)
                MyMenu.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)
                MyMenu.Items.Add(NewLocalRefinementMenuItem(model))
            Else
                Dim toolStripMenuItem = New ToolStripMenuItem("Mesh tools")
                MyMenu.Items.Add(toolStripMenuItem)
                toolStripMenuItem.DropDown.Items.AddRange(frmMain.MeshToolsMenu(True, False, False).ToArray)

                MyMenu.Items.Add("Add elements to new component", My.Resources.JigsawPiece, AddressOf model.AddSelectedElementsToNewComponent_Click)
                MyMenu.Items(MyMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                MyMenu.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)

                MyMenu.Items.Add("Add nodes to new named selection", My.Resources.NodeSelection, AddressOf model.CreateFromCurrent_Click)
                MyMenu.Items(MyMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                Dim loadsAndConstraints = New ToolStripMenuItem("Loads && constraints")
                MyMenu.Items.Add(loadsAndConstraints)
                loadsAndConstraints.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing, False, Nothing))
                MyMenu.Items.Add(NewLocalRefinementMenuItem(model))
                MyMenu.Items.Add("Delete nodes", My.Resources.DeleteIcon, AddressOf model.DeleteSelectedThings_Click)
                MyMenu.Items(MyMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                MyMenu.Items.Add(New ToolStripSeparator)
                MyMenu.Items.Add("Node coordinates", My.Resources.node_properties, AddressOf frmMain.EditNodeCoordinates_Click)
                MyMenu.Items(MyMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            End If
        End If

        Return MyMenu
    End Function

    ''' <summary>
    ''' The item is always returned, but it is enabled only when exactly one node is selected, that
    ''' node has at least one incident element, and the first such element's component links to a
    ''' geometry ID above 0 that resolves to a GeometryCad.
    ''' </summary>
    Private Function NewLocalRefinementMenuItem(ByVal model As ModelData) As ToolStripItem
        Dim MenuItem = New ToolStripMenuItem(CommonUtilities.Capitalize(RefinementSphere.DisplayName)) With {.Enabled = False}
        If Count() = 1 Then
            Dim onlyNode = CommonCode.GetFirst(Nodes.Keys)
            Dim incidentElementIds = model.Mesh.ElementsConnectedToNode(onlyNode)
            If incidentElementIds.Count >= 1 Then
                Dim groupGeomId = model.Components.LinkedGeomId(model.Element(incidentElementIds(0)).ComponentId)
                If groupGeomId > 0 AndAlso TypeOf CommonCode.Project.Geometry.GetByGeomId(groupGeomId) Is GeometryCad Then
                    Dim group = CommonCode.Project.Geometry.GetByGeomId(groupGeomId)
                    ' Mean LinearSize of the incident elements. For example, sizes 2, 4 and 6 give
                    ' 4, so clicking makes a refinement at the node with sizes 4 and 1.
                    Dim meanSize = 0.0
                    For Each eid In incidentElementIds
                        meanSize += model.Element(eid).LinearSize
                    Next
                    meanSize /= incidentElementIds.Count
                    ' The handler captures group, onlyNode and meanSize as they are when the menu
                    ' is built, not when it is clicked.
                    AddHandler MenuItem.Click, Sub(sender, e) group.NewRefinement(model.Mesh.Coordinates(onlyNode), meanSize, meanSize / 4)
                    MenuItem.Enabled = True
                End If
            End If
        End If
        Return MenuItem
    End Function

    Public Sub Clear() Implements INamedSelection.Clear
        Nodes.Clear()
        MaxOrderIndex = 0
        ChangeCount.Increment()
    End Sub

    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        ' Wraps the counter at 2^30, so an index of 1073741823 is followed by 0. After a wrap,
        ' later nodes sort before earlier ones in NodesOrdered.
        MaxOrderIndex = (MaxOrderIndex + 1) Mod 1073741824
        ' Uses the indexer rather than Dictionary.Add, so a duplicate ID does not throw; its order
        ' index is overwritten instead.
        Nodes(DirectCast(newItem, Integer)) = MaxOrderIndex
        ChangeCount.Increment()
    End Sub

    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        ' Removing an absent ID is harmless, but ChangeCount still increments.
        Nodes.Remove(DirectCast(item, Integer))
        ChangeCount.Increment()
    End Sub


    ''' <summary>
    ''' Temporary selections are not saved. The direct attribute is written only when true, and
    ''' nodes are written in key order, so pick order is not kept on disk.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter) Implements INamedSelection.WriteLimlFile
        If Temporary Then Exit Sub

        Writer.WriteStartElement("nodeselection")
        Writer.WriteAttributeString("name", Name)
        If IsDirect Then Writer.WriteAttributeString("direct", "true")
        For Each nodeid As Integer In Nodes.Keys
            Writer.WriteStartElement("node")
            Writer.WriteAttributeString("nid", nodeid)
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Does not clear existing nodes first; the IDs read are added through Add, so their order
    ''' indexes follow file order. The navigator is moved back to the parent so the caller's
    ''' position is restored.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        IsDirect = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("direct", ""))
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                Add(CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", "")))
            Loop While (xpiter.Current.MoveToNext("node", ""))
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Private _ChangeCount As New ChangeCounter
    Public ReadOnly Property ChangeCount As ChangeCounter Implements INamedSelection.ChangeCount
        Get
            Return _ChangeCount
        End Get
    End Property

    Private _LastTreeNode As TreeNode
    Public Property LastTreeNode As TreeNode Implements INamedSelection.LastTreeNode
        Get
            Return _LastTreeNode
        End Get
        Set(ByVal value As TreeNode)
            _LastTreeNode = value
        End Set
    End Property

    ''' <summary>
    ''' A passed display name is used only for hidden (direct or temporary) selections; in every
    ''' other case, Name is used. The label appends the node count and the plural type word in angle
    ''' brackets.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection, Optional ByVal displayName As String = "") As TreeNode Implements INamedSelection.ManagerTreeNode
        'Make a node for this selection
        If displayName = "" Or Me.Hidden = False Then
            displayName = Name
        End If
        Dim node = New ManagerCustomTreeNode(displayName & " <" & Nodes.Count & " " & TypeWordPlural(Nodes.Count) & ">", New NamedSelectionOperations(model, theNamedSelections, Me), Name) _
            With {.ImageIndex = 5, .SelectedImageIndex = 5}

        ' Restores the expanded state recorded by StoreExpandedState when the tree is rebuilt.
        If ManagerNodeExpanded Then
            node.Expand()
        End If

        LastTreeNode = node

        Return node
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

    ''' <summary>
    ''' Goes through DeepCopy, so this also sets CopyOfMe to the returned copy.
    ''' </summary>
    Public Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        Return DeepCopy(0)
    End Function

    ''' <summary>
    ''' A face of an element is included only when all of its face nodes are selected. For example,
    ''' a quad face with three of its four nodes selected is left out.
    ''' </summary>
    Public Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        Dim newFaceSelection As New FaceSelection
        'Make a face selection from a node selection:
        'Use all partially contained faces and edges explicit in nodes.
        Dim myelem As ElementWrapper
        Dim faceList As New List(Of AFace)
        For elemID = 1 To model.NumElements()
            myelem = model.Element(elemID)
            For Each faceID In myelem.FaceIDs()

                Dim faceInList = True
                For fnode = 1 To myelem.NumFaceNodes(faceID)
                    If Not Me.Nodes.ContainsKey(myelem(myelem.FaceAnyNode(fnode, faceID))) Then faceInList = False
                Next

                'Do not include all volume edges in a face selection.
                '(i.e. that would exclude edges through the centre of a cube from the selection.)
                'The rule is - If the face is shared between volumes, only include
                'edges which form part the of the initial shell surrounding all volumes.
                If myelem.IsFlat() And faceID = 6 Then faceInList = False
                If faceInList AndAlso myelem.IsVolume() AndAlso model.Mesh.AdjacentFaces(New AFace(elemID, faceID), False).Count > 0 Then
                    faceInList = False
                End If

                If faceInList Then
                    newFaceSelection.ContainsFace(New AFace(elemID, faceID)) = True
                End If


            Next
        Next

        'Exclude lines connected to lines
        Dim hosts = New Dictionary(Of Integer, Integer) 'A hashset of hosts of lines
        ' For line elements, face 1 is the line itself. Its nodes, counted by Etype, are collected
        ' as hosts in a dictionary used as a set.
        For Each face As AFace In newFaceSelection
            myelem = model.Element(face.ElemID)
            If myelem.IsLine() And face.FaceID = 1 Then
                'Add hosts to hash set
                For node = 1 To myelem.Etype()
                    hosts(myelem(node)) = 0
                Next
            End If
        Next

        'Store lines to exclude from the face selection (connected to line hosts)
        For Each face As AFace In newFaceSelection
            myelem = model.Element(face.ElemID)
            If myelem.IsLine() And face.FaceID > 1 Then
                If hosts.ContainsKey(myelem(myelem.FaceAnyNode(1, face.FaceID))) Then
                    faceList.Add(face)
                End If
            End If
        Next

        For Each face In faceList
            newFaceSelection.ContainsFace(face) = False
        Next

        'Remove inconvenient shell edges- See function comment for explanation
        newFaceSelection.RemoveInconvenientShellEdges(model)

        Return newFaceSelection
    End Function


    ''' <summary>
    ''' An element is included only when every one of its nodes, 1 to Etype, is selected. A
    ''' four-node element with three selected nodes is left out.
    ''' </summary>
    Public Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        'Make Elementselection from Nodeselection
        Dim ToElemSelection = New ElementSelection
        For Each elemID In model.AllRealElementIds
            Dim inList = True
            Dim theElem = model.Element(elemID)
            For node = 1 To theElem.Etype()
                If Not Nodes.ContainsKey(theElem(node)) Then inList = False
            Next
            If inList Then
                ToElemSelection.Add(elemID)
            End If
        Next
        Return ToElemSelection
    End Function

    ''' <summary>
    ''' Selected nodes are removed, and unselected nodes are added only if visible, so hidden nodes
    ''' stay unselected. Each change goes through Add or Remove and bumps ChangeCount.
    ''' </summary>
    Public Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        For nodeID = 1 To model.NumNodes
            If Me.Nodes.ContainsKey(nodeID) Then
                Remove(nodeID)
            ElseIf model.NodeVisible(nodeID) Then
                Add(nodeID)
            End If
        Next
    End Sub

    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume

    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Sorts by order index ascending, which gives the order of adding until the counter wraps.
    ''' </summary>
    Public Function NodesOrdered() As List(Of Integer) Implements INamedSelection.NodesOrdered
        Return New List(Of Integer)(From pair In Nodes Order By pair.Value Select pair.Key)
    End Function

    Public Function FacesOrdered() As List(Of AFace) Implements INamedSelection.FacesOrdered
        Return New List(Of AFace)
    End Function

    Public Function Faces() As IEnumerable(Of AFace) Implements INamedSelection.Faces
        Return New List(Of AFace)
    End Function

    Public Function ElementsOrdered() As List(Of Integer) Implements INamedSelection.ElementsOrdered
        Return New List(Of Integer)
    End Function

    Public ReadOnly Property CopyOfMe As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    Public Property Name As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Public Overrides Function toString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Bitwise test of the Nodes flag; any non-zero result converts to True.
    ''' </summary>
    Public ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            Return testSelectionType And SelectionType.Nodes
        End Get
    End Property

    Public ReadOnly Property TypeWordPlural(Optional number As Integer = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            Return CommonUtilities.Pluralify("node", number)
        End Get
    End Property

    Public Property IsDirect As Boolean Implements INamedSelection.IsDirect
        Get
            Return Direct
        End Get
        Set(ByVal Value As Boolean)
            Direct = Value
        End Set
    End Property

    Public ReadOnly Property AnonymousName As String Implements INamedSelection.AnonymousName
        Get
            Return Nodes.Count & " " & TypeWordPlural(Nodes.Count)
        End Get
    End Property

    ''' <summary>
    ''' Direct and temporary selections count as hidden, which changes which label ManagerTreeNode
    ''' uses.
    ''' </summary>
    Public ReadOnly Property Hidden As Boolean Implements INamedSelection.Hidden
        Get
            Return IsDirect Or Temporary
        End Get
    End Property

    Public Function Count() As Integer Implements INamedSelection.Count
        Return Nodes.Count
    End Function

    Public Function IsLinked() As Boolean Implements INamedSelection.IsLinked
        Return False
    End Function

    Public Sub Unlink() Implements INamedSelection.Unlink
        'Do nothing
    End Sub

    ''' <summary>
    ''' Only a direct selection that has become empty is flagged for deletion.
    ''' </summary>
    Public Function ToBeDeleted() As Boolean Implements INamedSelection.ToBeDeleted
        Return IsDirect And Count() = 0
    End Function

    Public Sub SetAsCurrent() Implements INamedSelection.SetAsCurrent
        'Do nothing
    End Sub
End Class
