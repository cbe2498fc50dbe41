Friend Class MeshClass

    'Contains all routines and variables to hold the FEM mesh (the
    'general organization of nodes and elements, geometry -- does not contain
    'any data about loads, displacements, or material properties)

    ''' <summary>
    ''' Does not contain the node number, which is instead the index of the
    ''' node in the array.  (This is slightly memory inefficient.)
    ''' </summary>
    Public Class NodeRecord
        Public Clipped As Boolean
        Public Coordinates As VectorDouble

        Public Elements As New List(Of Integer)

        Public Function DeepCopy() As NodeRecord
            Dim result As New NodeRecord
            result.Clipped = Clipped
            result.Coordinates = Coordinates
            For Each e In Elements
                result.Elements.Add(e)
            Next
            Return result
        End Function

        Public Sub ChangeUnitsFromMillimeter()
            ' Example: 25 mm becomes 0.025 m.
            Coordinates = Coordinates.Times(0.001) 'from milimeter to meter
        End Sub

    End Class

    Private Node() As NodeRecord
    Private _NumberOfNodes As Integer

    Private _element() As ElementImplementation
    Private _NumberOfElements As Integer

    Public ViewChanges As ViewInvalidation

    Private AdjacentFacesValid As Boolean

    'Changes:
    Private ReadOnly DisplayInvalidator As IDisplayDataInvalidator
    Public ReadOnly ChangeCountGeometry As New ChangeCounter

    Public Sub New(ByVal displayInvalidator As IDisplayDataInvalidator)
        ' Assigned before Clear, which calls the invalidator.
        Me.DisplayInvalidator = displayInvalidator
        Me.Clear()
    End Sub

    Public Function DeepCopy(displayInvalidator As IDisplayDataInvalidator) As MeshClass
        Dim result As New MeshClass(displayInvalidator)
        result._NumberOfNodes = _NumberOfNodes
        result._NumberOfElements = _NumberOfElements
        ' Index 0 of both arrays is unused; valid ids run from 1 to the count.
        ReDim result._element(_NumberOfElements)
        For i = 1 To _NumberOfElements
            result._element(i) = _element(i).DeepCopy(result.DisplayInvalidator)
        Next
        ReDim result.Node(_NumberOfNodes)
        For i = 1 To _NumberOfNodes
            result.Node(i) = Node(i).DeepCopy()
        Next
        ' Forces the adjacency to be rebuilt for the copy on its first request.
        result.AdjacentFacesValid = False
        Return result
    End Function

    Public Sub Clear()

        _NumberOfNodes = 0
        _NumberOfElements = 0

        ' Node grows on demand by doubling; elements start with room for 10000.
        ReDim Node(0)
        ReDim _element(10000)

        'Assume that these need to be updated -- no harm in error on side of caution
        ViewChanges.MeshInterior = True
        ViewChanges.Manager = True
        DisplayInvalidator.InvalidateBadElemIds()
        DisplayInvalidator.InvalidatePoses()
        AdjacentFacesValid = False

        ChangeCountGeometry.Increment()
        ' Cleared so RealElementIds rebuilds on next use.
        _RealElementIds = Nothing
    End Sub

    Public Function AddNode(ByVal newCoordinates As VectorDouble) As Integer
        AddNode()
        Node(_NumberOfNodes).Coordinates = newCoordinates
        Return _NumberOfNodes
    End Function

    ''' <summary>
    ''' Adds a node to the mesh, with no coordinates assigned
    ''' </summary>
    ''' <returns>index of the new node</returns>
    Public Function AddNode() As Integer

        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()
        ViewChanges.Manager = True
        _NumberOfNodes = _NumberOfNodes + 1
        If UBound(Node) < _NumberOfNodes Then
            ' Doubling the capacity keeps repeated adds cheap. Example: the 3rd node grows the
            ' array from upper bound 2 to 6.
            ReDim Preserve Node(_NumberOfNodes * 2)
        End If
        Node(_NumberOfNodes) = New NodeRecord
        Return _NumberOfNodes

    End Function


    ''' <summary>
    ''' Deletes NodeNumber and all elements attached to it
    ''' </summary>
    ''' <param name="NodeNumber"></param>
    Public Sub DeleteNode(ByVal NodeNumber As Integer, ByVal namedSelections As NamedSelectionCollection, ByVal selectionProperties As SelectionPropertyCollection, ByVal initialConditions As InitialConditionsCollection)

        If NodeNumber <= 0 Or NodeNumber > _NumberOfNodes Then Exit Sub

        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()

        'Delete elements attached to NodeNumber
        While Node(NodeNumber).Elements.Count > 0
            DeleteElement(Node(NodeNumber).Elements(0), namedSelections, selectionProperties, initialConditions)
        End While

        'Move highest node in list to overwrite deleted node
        Node(NodeNumber) = Node(_NumberOfNodes)

        'Change links in connected elements to the moved node
        For Each e In Node(_NumberOfNodes).Elements
            For j = 1 To Me._element(e).EType
                If Me._element(e)(j) = _NumberOfNodes Then Me._element(e)(j) = NodeNumber
            Next
        Next

        Node(_NumberOfNodes) = Nothing

        ' Each collection drops the deleted id before renumbering the moved one into its
        ' place, so the two ids never collide.
        initialConditions.SelectionProperties.RemoveNode(NodeNumber)
        initialConditions.SelectionProperties.ChangeNodeId(_NumberOfNodes, NodeNumber)

        selectionProperties.RemoveNode(NodeNumber)
        selectionProperties.ChangeNodeId(_NumberOfNodes, NodeNumber)

        'Change the inputs for the named selection
        namedSelections.RemoveNode(NodeNumber)
        namedSelections.ChangeNodeID(_NumberOfNodes, NodeNumber)

        'Update selection if necessary
        selectionProperties.NodesOrElementsWereDeleted(namedSelections)
        initialConditions.SelectionProperties.NodesOrElementsWereDeleted(namedSelections)
        ' The count is lowered last because every step above uses _NumberOfNodes as the moved
        ' node's old number.
        _NumberOfNodes = _NumberOfNodes - 1

    End Sub 'DeleteNode


    ''' <summary>
    ''' Changes all ANODES index to newNodeId
    ''' </summary>
    ''' <param name="existingNodeId"></param>
    ''' <param name="newNodeId"></param>
    Public Sub RelinkAllANodesElements(existingNodeId As Integer, newNodeId As Integer)

        Dim allElementIds As New List(Of Integer)
        ' Copied first, because the ElementNode setter removes entries from this node's
        ' Elements list while the loop runs.
        allElementIds.AddRange(Me.Node(existingNodeId).Elements)

        For Each i In allElementIds
            For ANode = 1 To Me.Element(i).EType
                ' newNodeId must lie in 1..NumberOfNodes, or the setter silently keeps the old
                ' link.
                If Me.Element(i).Node(ANode) = existingNodeId Then Me.ElementNode(i, ANode) = newNodeId
            Next
        Next

        AdjacentFacesValid = False
        ChangeCountGeometry.Increment()
    End Sub

    Public Function ElementsConnectedToNode(nodeID As Integer) As System.Collections.Generic.IList(Of Integer)
        Return Node(nodeID).Elements
    End Function

    Public Sub AddElement()
        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()
        ViewChanges.Manager = True
        AdjacentFacesValid = False
        _NumberOfElements += 1
        If UBound(_element) < _NumberOfElements Then
            ' Same doubling as for nodes.
            ReDim Preserve _element(_NumberOfElements * 2)
        End If
        _element(_NumberOfElements) = New ElementImplementation(Me.DisplayInvalidator)
        _RealElementIds = Nothing
    End Sub


    Public Sub AddElement(ByVal Shape As ShapeType, ByVal Links0 As Integer())

        AddElement()
        _element(_NumberOfElements).Shape = Shape
        _RealElementIds = Nothing

        ' An empty Links0 leaves all node slots unlinked; otherwise it must hold at least
        ' EType entries, zero-based.
        If Links0.Length > 0 Then
            For j = 1 To Me._element(_NumberOfElements).EType
                ElementNode(_NumberOfElements, j) = Links0(j - 1)
            Next
        End If

    End Sub

    Default Public Property ElementNode(ByVal elemID As Integer, ByVal localNode As Integer) As Integer
        Get
            Return _element(elemID).Node(localNode)
        End Get
        Set(value As Integer)
            ' Zero or out-of-range numbers are ignored without error. A slot holding 0 means
            ' no node is linked.
            If value <= 0 Then Return
            If value > _NumberOfNodes Then Return

            Dim oldValue = _element(elemID).Node(localNode)
            ' Returning here also skips linking, so a slot must differ from value for the
            ' element to be added to the node's list.
            If oldValue = value Then Exit Property 'no change

            'Unlink from old node
            If oldValue > 0 Then Me.Node(oldValue).Elements.Remove(elemID)
            'Set property
            Me.ElementNodeQuick(elemID, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the specified node of the specified element to the given node ID.
    ''' Any connections from the old value or to this node are ignored.
    ''' </summary>
    ''' <param name="elemID"></param>
    ''' <param name="localNode"></param>
    ''' <param name="value"></param>
    Public WriteOnly Property ElementNodeQuick(elemId As Integer, localNode As Integer) As Integer
        Set(value As Integer)
            ViewChanges.MeshInterior = True
            ChangeCountGeometry.Increment()
            AdjacentFacesValid = False

            'Link to new node
            Me.Node(value).Elements.Add(elemId)
            Me._element(elemId).Node(localNode) = value

            _element(elemId).GeometryChanged = True
        End Set
    End Property

    Public Property ElementShape(elemId As Integer) As ShapeType
        Get
            Return _element(elemId).Shape
        End Get
        Set(value As ShapeType)

            If _element(elemId).Shape <> value Then

                ViewChanges.MeshInterior = True
                ChangeCountGeometry.Increment()
                AdjacentFacesValid = False

                Dim oldNumNodes = _element(elemId).EType
                _element(elemId).Shape = value
                _RealElementIds = Nothing

                'Flag any connected nodes as no longer being attached
                For i = _element(elemId).EType + 1 To oldNumNodes
                    If Me._element(elemId).Node(i) > 0 Then Me.Node(Me._element(elemId).Node(i)).Elements.Remove(elemId)
                Next

                _element(elemId).GeometryChanged = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' Does not change any data other than geometry flags in 2D elements
    ''' </summary>
    Public Sub GeometryChangedAll2DElements()
        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()
        For i = 1 To Me.NumberOfElements
            ' Only these four shapes are flagged; all other elements are untouched.
            If Me._element(i).Shape = ShapeType.TRI3 _
                    Or Me._element(i).Shape = ShapeType.TRI6 _
                    Or Me._element(i).Shape = ShapeType.QUAD4 _
                    Or Me._element(i).Shape = ShapeType.QUAD8 Then
                Me._element(i).GeometryChanged = True
            End If
        Next
    End Sub


    Private _RealElementIds As List(Of Integer)

    Public Sub OverwriteElement(ElemID As Integer, newElement As ElementImplementation)

        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()
        ViewChanges.Manager = True
        AdjacentFacesValid = False

        'Unlink old element
        With _element(ElemID)
            For i = 1 To .EType
                If .Node(i) > 0 Then Me.Node(.Node(i)).Elements.Remove(ElemID)
            Next
        End With

        'Overwrite with new element
        Me._element(ElemID) = newElement.DeepCopy(Me.DisplayInvalidator)
        Me._RealElementIds = Nothing

        'Blank remainder of node array
        For i = 1 To 20 : _element(ElemID).Node(i) = 0
        Next

        'Link new element
        With _element(ElemID)
            For i = 1 To .EType
                Me.ElementNode(ElemID, i) = newElement.Node(i)
            Next
        End With
    End Sub

    Public Sub DeleteElement(ByVal elemId As Integer, ByVal namedSelections As NamedSelectionCollection, ByVal selectionProperties As SelectionPropertyCollection, ByVal initialConditions As InitialConditionsCollection)

        If elemId < 1 Then Exit Sub
        If elemId > _NumberOfElements Then Exit Sub

        ViewChanges.MeshInterior = True
        ChangeCountGeometry.Increment()
        ViewChanges.Manager = True
        DisplayInvalidator.InvalidateBadElemIds()
        DisplayInvalidator.InvalidatePoses()
        AdjacentFacesValid = False

        'unlink connections to nodes
        With _element(_NumberOfElements)
            For i = 1 To .EType
                If .Node(i) > 0 Then Me.Node(.Node(i)).Elements.Remove(_NumberOfElements)
            Next
        End With

        'First copy the last element of the array to the place of the deleted element
        'This way the "hole" in the array is filled by the element at the end of the array.
        If elemId <> _NumberOfElements Then
            OverwriteElement(elemId, Me._element(_NumberOfElements))
        End If

        'Find the named selections containing element EID, and delete EID from those selections (other elements
        'keep their ID numbers, and if this is the last element in a comma-separated named selection then
        'the selection is longer blank)
        namedSelections.RemoveElement(elemId)
        namedSelections.ChangeEID(_NumberOfElements, elemId)

        selectionProperties.NodesOrElementsWereDeleted(namedSelections)
        initialConditions.SelectionProperties.NodesOrElementsWereDeleted(namedSelections)

        _NumberOfElements -= 1

        _RealElementIds = Nothing

    End Sub

    ''' <summary>
    ''' Deletes elements and any nodes not in use.  Deleting nodes is done last so the
    ''' error checking for node in use properly accounts for node used only by these elements.
    ''' </summary>
    ''' <param name="elementsToDelete"></param>
    Public Sub DeleteElements(elementsToDelete As IEnumerable(Of Integer), namedSelections As NamedSelectionCollection, selectionProperties As SelectionPropertyCollection, initialConditions As InitialConditionsCollection, Optional deleteNodes As Boolean = False)

        'list of elements to delete
        Dim deleted(_NumberOfElements) As Boolean
        For Each i In elementsToDelete
            deleted(i) = True
        Next

        'list of nodes to delete
        Dim nodesToBeDeleted As New List(Of Integer)
        If deleteNodes Then
            Dim inUse = selectionProperties.NodesInUse
            nodesToBeDeleted = New List(Of Integer)
            For nodeId = 1 To Me._NumberOfNodes
                'Delete nodes only if they are not in use and they are attached
                'only to elements to be deleted
                If Me.Node(nodeId).Elements.Count > 0 AndAlso Not inUse.ContainsKey(nodeId) Then
                    Dim notAttachedToUndeletedElements = True
                    For Each elemId In Me.Node(nodeId).Elements
                        If Not deleted(elemId) Then notAttachedToUndeletedElements = False
                    Next
                    If notAttachedToUndeletedElements Then
                        nodesToBeDeleted.Add(nodeId)
                    End If
                End If
            Next
        End If

        'delete elements (from end to avoid a pain in the butt)
        For i = Me._NumberOfElements To 1 Step -1
            If deleted(i) Then
                DeleteElement(i, namedSelections, selectionProperties, initialConditions)
            End If
        Next

        'delete any isolated nodes (from end to avoid a pain in the butt)
        nodesToBeDeleted.Sort()
        nodesToBeDeleted.Reverse()
        For Each nodeId In nodesToBeDeleted
            DeleteNode(nodeId, namedSelections, selectionProperties, initialConditions)
        Next

    End Sub

    ''' <summary>
    ''' Adds to this file the contents of incomingMesh, adjusting node and element numbers as needed
    ''' </summary>
    ''' <param name="incomingMesh"></param>
    ''' <param name="componentIdMap">May be nothing if no incoming element component IDs but must
    ''' include all incoming elements' IDs if the IDs are to change.  Extra items in map are ignored.</param>
    Public Sub MergeFrom(incomingMesh As MeshClass, Optional componentIdMap As Dictionary(Of Integer, Integer) = Nothing)
        With incomingMesh
            ' Nodes are added before any element so that every node number given to
            ' ElementNode is within range and is accepted.
            Dim nodeidOffset = Me._NumberOfNodes
            For i = 1 To .NumberOfNodes
                Me.AddNode(.Coordinates(i))
            Next
            Dim elementIdOffset = Me._NumberOfElements
            For i = 1 To .NumberOfElements
                Me.AddElement()
                ' The copy is linked to the incoming node numbers, which at this point point
                ' at this mesh's own nodes; the loop below moves them by the offset.
                Me.OverwriteElement(Me._NumberOfElements, .Element(i))
            Next
            'Change node numbers for elements just added
            For i = elementIdOffset + 1 To Me._NumberOfElements
                For a = 1 To Me._element(i).EType
                    ' Example: with 100 existing nodes, incoming node 7 becomes node 107. The
                    ' setter also unlinks the element from node 7.
                    Me.ElementNode(i, a) = Me._element(i).Node(a) + nodeidOffset
                Next
            Next

            'Change component ID numbers for elements just added
            If componentIdMap IsNot Nothing Then
                For i = elementIdOffset + 1 To Me._NumberOfElements
                    ' Every incoming ComponentId must be a key of the map, or the lookup
                    ' throws.
                    Me._element(i).ComponentId = componentIdMap(Me._element(i).ComponentId)
                Next
            End If

        End With
    End Sub

    Public Sub ChangeUnitsFromMillimeter()
        ' Elements are not flagged with GeometryChanged here.
        ChangeCountGeometry.Increment()
        For i = 1 To Me.NumberOfNodes
            Me.Node(i).ChangeUnitsFromMillimeter()
        Next
    End Sub

    Public Property X(ByVal nodeId As Integer) As Double
        Get
            Return Node(nodeId).Coordinates.X
        End Get
        Set(ByVal Value As Double)
            ViewChanges.MeshInterior = True
            ChangeCountGeometry.Increment()
            ViewChanges.Manager = True
            Node(nodeId).Coordinates.X = Value
            ' Every element using the node is flagged, so its derived geometry is rebuilt.
            For Each e In Node(nodeId).Elements
                _element(e).GeometryChanged = True
            Next
        End Set
    End Property

    Public Property Y(ByVal nodeId As Integer) As Double
        Get
            Return Node(nodeId).Coordinates.Y
        End Get
        Set(ByVal Value As Double)
            ViewChanges.MeshInterior = True
            ChangeCountGeometry.Increment()
            ViewChanges.Manager = True
            Node(nodeId).Coordinates.Y = Value
            For Each e In Node(nodeId).Elements
                _element(e).GeometryChanged = True
            Next
        End Set
    End Property

    Public Property Z(ByVal nodeId As Integer) As Double
        Get
            Return Node(nodeId).Coordinates.Z
        End Get
        Set(ByVal Value As Double)
            ViewChanges.MeshInterior = True
            ChangeCountGeometry.Increment()
            ViewChanges.Manager = True
            Node(nodeId).Coordinates.Z = Value
            For Each e In Node(nodeId).Elements
                _element(e).GeometryChanged = True
            Next
        End Set
    End Property

    Public Property Coordinates(ByVal nodeId As Integer) As VectorDouble
        'Quick coordinates retrieval by node number
        Get
            Return Me.Node(nodeId).Coordinates
        End Get
        Set(value As VectorDouble)
            Me.ViewChanges.MeshInterior = True
            Me.ChangeCountGeometry.Increment()
            Me.ViewChanges.Manager = True
            Node(nodeId).Coordinates = value
            For Each e In Node(nodeId).Elements
                _element(e).GeometryChanged = True
            Next
        End Set

    End Property

    Public Property Clipped(nodeId As Integer) As Boolean
        Get
            Return Node(nodeId).Clipped
        End Get
        Set(Value As Boolean)
            ' Only the view is marked; clipping does not count as a geometry change.
            If Node(nodeId).Clipped <> Value Then
                ViewChanges.MeshInterior = True
            End If
            Node(nodeId).Clipped = Value
        End Set
    End Property

    Public ReadOnly Property NumberOfNodes As Integer
        Get
            Return Me._NumberOfNodes
        End Get
    End Property

    Public ReadOnly Property NumberOfElements As Integer
        Get
            Return _NumberOfElements
        End Get
    End Property

    Public ReadOnly Property Element(ByVal elemId As Integer) As ElementImplementation
        Get
            Return Me._element(elemId)
        End Get
    End Property

    Public Function RealElementIds() As List(Of Integer)
        If _RealElementIds Is Nothing Then
            _RealElementIds = New List(Of Integer)
            For i = 1 To _NumberOfElements
                ' Elements whose Shape is 0 are left out. The list is cached and reset on
                ' every add, delete, overwrite or shape change.
                If Element(i).Shape <> 0 Then _RealElementIds.Add(i)
            Next
        End If
        Return _RealElementIds
    End Function

    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean, NodeCoordUnit As UnitClass, Optional lengthsOnly As Boolean = False)
        For Each i In RealElementIds()
            Me._element(i).ChangeUnits(newSystem, convertValues, lengthsOnly)
        Next
        ' Element values are always converted; node coordinates only when convertValues is
        ' False, and then they must currently be in the SI length unit or an exception is
        ' thrown.
        If Not convertValues Then
            If Not NodeCoordUnit.IsEquivalentTo(UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First)) Then
                Throw New System.Exception("E592445")
            End If
            'Coordinates
            For i = 1 To Me.NumberOfNodes
                Me.Node(i).Coordinates.X = newSystem(QuantityType.First).ConvertToNative(Me.Node(i).Coordinates.X)
                Me.Node(i).Coordinates.Y = newSystem(QuantityType.First).ConvertToNative(Me.Node(i).Coordinates.Y)
                Me.Node(i).Coordinates.Z = newSystem(QuantityType.First).ConvertToNative(Me.Node(i).Coordinates.Z)
            Next
            ViewChanges.MeshInterior = True
            ChangeCountGeometry.Increment()
        End If
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem)
        For e = 1 To Me._NumberOfElements
            Me.Element(e).UpdateUnitSystem(system)
        Next
    End Sub


#Region "3D mesh adjacency routines"

    'Given a face of an element, return the faces of elements (including
    'other faces of the same element) that contain all the corner nodes
    'of that face.

    Private Function FindAdjacentFaces(elemId As Integer, faceId As Integer) As List(Of AFace)
        Dim result As New List(Of AFace)
        Dim NumNodes = Me._element(elemId).NumFaceNodes(faceId)
        Dim DisallowedNodes(NumNodes - 1) As Integer
        Dim ElementNodes As ElementImplementation
        Dim Candidates As List(Of Integer)
        Dim WhichToLookAt As Integer
        Dim i As Integer

        'create a list of nodes that MUST be in the candidate face
        For i = 1 To NumNodes
            DisallowedNodes(i - 1) = Me._element(elemId).Node(Me._element(elemId).FaceAnyNode(i, faceId))
        Next

        'Candidate elements are those connected to one of the face's nodes
        'that also contain all of the other nodes of the face
        Candidates = New List(Of Integer)

        ' Any face node serves as the starting point, since a candidate must contain all of
        ' them; the second is used when the face has more than one.
        If Me._element(elemId).NumFaceNodes(faceId) = 1 Then
            WhichToLookAt = 0
        Else
            WhichToLookAt = 1
        End If

        ' This is the node's live list; it is only read here.
        For Each m In Me.ElementsConnectedToNode(DisallowedNodes(WhichToLookAt))

            ElementNodes = Me._element(m)

            Dim NotCandidate As Boolean = False
            For Each disallowedNode In DisallowedNodes
                Dim DisallowedIncluded As Boolean = False
                For i = 1 To ElementNodes.EType
                    If ElementNodes.Node(i) = disallowedNode Then
                        DisallowedIncluded = True
                        Exit For
                    End If
                Next i
                If Not DisallowedIncluded Then
                    NotCandidate = True
                    Exit For
                End If
            Next
            If Not NotCandidate Then
                Candidates.Add(m)
            End If

        Next

        'For each candidate element, find which of its faces contain
        'all nodes of the given face
        For Each CandidateElemID In Candidates
            ElementNodes = Me._element(CandidateElemID)
            For Each CandidateFaceID In ElementNodes.FaceIDs
                'Skip the face itself; another face of the same element
                'may still be adjacent to it.
                If elemId <> CandidateElemID OrElse faceId <> CandidateFaceID Then
                    Dim NotAdjacent As Boolean = False
                    For Each disallowedNode In DisallowedNodes
                        Dim ContainsANODs As Boolean = False
                        For a = 1 To ElementNodes.NumFaceNodes(CandidateFaceID)
                            If ElementNodes.Node(ElementNodes.FaceAnyNode(a, CandidateFaceID)) = disallowedNode Then
                                ContainsANODs = True
                                Exit For
                            End If
                        Next 'a
                        If Not ContainsANODs Then
                            NotAdjacent = True
                            Exit For
                        End If
                    Next
                    If Not NotAdjacent Then
                        result.Add(New AFace(CandidateElemID, CandidateFaceID))
                    End If
                End If
            Next
        Next

        Return result
    End Function

    Public Function AdjacentFaces(theFace As AFace, Optional justThisOne As Boolean = False) As List(Of AFace)

        'Returns a collection containing all facing faces.
        'If justThisOne = True, then only this face is searched
        'and the adjacency of the whole mesh is not built
        If justThisOne Then Return FindAdjacentFaces(theFace.ElemID, theFace.FaceID)

        ' The whole mesh is built in one pass and kept until a change clears
        ' AdjacentFacesValid.
        If Not AdjacentFacesValid Then
            'clear and rebuild
            For Each elemId In Me.RealElementIds()
                Me._element(elemId).AdjacentFaces.Clear()
                For Each FaceId In Me._element(elemId).FaceIDs
                    For Each newAFace In FindAdjacentFaces(elemId, FaceId)
                        Me._element(elemId).AdjacentFaces.Add(FaceId, newAFace)
                    Next
                Next
            Next
            AdjacentFacesValid = True
        End If
        'copy
        Dim result As New List(Of AFace)
        For i = 1 To Me._element(theFace.ElemID).AdjacentFaces.Count(theFace.FaceID)
            result.Add(Me._element(theFace.ElemID).AdjacentFaces(theFace.FaceID, i))
        Next
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Gathers all nodes from faces specified.  Precisely, this gathers, for each face, all
    ''' nodes in that face that are not midside nodes.  Note that with a linear element, 
    ''' midside nodes are duplicates of the A nodes, and this operation should not result in 
    ''' having a linear element listed twice for a single face)
    ''' </summary>
    ''' <param name="faceIds">The faces.</param>
    ''' <returns>The list of nodes.</returns>
    Public Function NodesOfFaces(faceIds As IEnumerable(Of AFace)) As IEnumerable(Of Integer)
        ' Used as a set, so a node shared by several faces is returned once.
        Dim result As New Dictionary(Of Integer, Integer)
        For Each f In faceIds
            With Me.Element(f.ElemID)
                For cornerNodeIndex = 1 To .NumFaceNodes(f.FaceID)
                    result(.Node(.FaceAnyNode(cornerNodeIndex, f.FaceID))) = 0
                Next
            End With
        Next
        Return result.Keys
    End Function

End Class
