''' <summary>
''' Keeps the bookkeeping that lets results from frd output be matched to the modeler's own nodes
''' and elements. Callers first register modeler elements, GAPUNI element ends and
''' SixDofSpring-generated elements. ModelToFrdNodeMap then turns each modeler node into the frd
''' nodes that stand in for it. CreateModelToSolutionNodeIdMap composes that with the frd-to-solver
''' numbering, so model, frd and solver node ids can be translated. Some lookups build their caches
''' from the registration dictionaries on first use, so every registration must come before the
''' first lookup; unknown ids in single-value lookups come back as 0.
''' </summary>
Friend Class CcxReinterpretations
    Public HasSectionForces As Boolean = False
    Public HasContactRampingStep As Boolean = False
    Public HasRotationBoundaryConditionsOnBeams As Boolean = False
    Public HasRotationBoundaryConditionsOnShells As Boolean = False
    Public SkipMode1Zero As Boolean = False

    ''' <summary>
    ''' Copy of a modeler element's shape and node links, kept so ModelToFrdNodeMap can compare it
    ''' with the frd element that has the same id.
    ''' </summary>
    Public Structure NativeElement
        Public ReadOnly Shape As ShapeType
        ' Each is a link between a local node number (1-based) and a modeler node id
        Public ReadOnly NodeIdLinks() As Integer
        Public Sub New(shape As ShapeType, nodeIdLinks() As Integer)
            Me.Shape = shape
            ' The array is cloned, so later changes to the caller's array cannot alter the stored
            ' links.
            Me.NodeIdLinks = CType(nodeIdLinks.Clone(), Integer())
        End Sub
        ''' <summary>
        ''' Indexes the array directly with the local number. ModelToFrdNodeMap reads slots 1 to
        ''' EType of the shape and never slot 0, so the array must reach index EType.
        ''' </summary>
        Public Function Link(localNode As Integer) As Integer
            Return NodeIdLinks(localNode)
        End Function
    End Structure
    Public ReadOnly GapUniFixedNodes As New Dictionary(Of Integer, Integer) ' element number to model id
    Public ReadOnly GapUniMeshNodes As New Dictionary(Of Integer, Integer) ' element number to model id
    ''' <summary>
    ''' Built once, from the GAPUNI dictionaries, on the first MeshNodeOfFixedNode call, and never
    ''' refreshed afterwards.
    ''' </summary>
    Private FixedToMeshNodeMap As Dictionary(Of Integer, Integer) 'fixed node num to mesh node num
    ''' <summary>
    ''' Used as a set, since its values are always 0; built once on the first IsGapUniMeshNode call.
    ''' </summary>
    Private GapUniMeshNodeNums As Dictionary(Of Integer, Integer) 'index of nodes that are the mesh end of a GAPUNI element
    Private SixDofSpringGeneratedElements As New HashSet(Of Integer)

    ''' <summary>
    ''' A repeated element id replaces the earlier entry.
    ''' </summary>
    Public Sub AddModelerElement(elemId As Integer, shape As ShapeType, links() As Integer)
        ModelerElements(elemId) = New NativeElement(shape, links)
    End Sub

    ''' <summary>
    ''' Both dictionaries use the element number as key, so a second call for the same element
    ''' overwrites both ends.
    ''' </summary>
    Public Sub AddGapUniElement(inpElemNum As Integer, inpFixedNodeNum As Integer, inpMeshNodeNum As Integer)
        GapUniFixedNodes(inpElemNum) = inpFixedNodeNum
        GapUniMeshNodes(inpElemNum) = inpMeshNodeNum
    End Sub
    Public Sub AddSixDofSpringGeneratedElement(inpElemNum As Integer)
        SixDofSpringGeneratedElements.Add(inpElemNum)
    End Sub
    ''' <summary>
    ''' True for GAPUNI elements, found through their fixed-node entry, and for elements registered
    ''' as SixDofSpring generated.
    ''' </summary>
    Public Function IgnoreElement(inpElemNum As Integer) As Boolean
        Return GapUniFixedNodes.ContainsKey(inpElemNum) OrElse SixDofSpringGeneratedElements.Contains(inpElemNum)
    End Function
    ''' <summary>
    ''' Used as a set: AddNoRFNodeId stores 0 as the value, so adding the same id twice leaves one
    ''' entry.
    ''' </summary>
    Public ReadOnly NoRFNodeIds As New Dictionary(Of Integer, Integer) ' modeler node numbers to filter out of force reports

    Public Sub AddNoRFNodeId(modelNodeId As Integer)
        NoRFNodeIds(modelNodeId) = 0
    End Sub
    ''' <summary>
    ''' Counts the GAPUNI elements that end on each mesh node; for example, elements 10 and 11 that
    ''' both have mesh node 7 give {7: 2}. Nodes with no GAPUNI element are absent rather than
    ''' mapped to 0.
    ''' </summary>
    Public Function NumGapUniElementsOnNodes() As Dictionary(Of Integer, Integer)
        Dim answer As New Dictionary(Of Integer, Integer)
        For Each meshNode In GapUniMeshNodes.Values
            If Not answer.ContainsKey(meshNode) Then answer(meshNode) = 0
            answer(meshNode) += 1
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Returns 0 for an unknown fixed node, because TryGetValue leaves the default value. If two
    ''' elements share a fixed node, the one enumerated later wins.
    ''' </summary>
    Public Function MeshNodeOfFixedNode(inpFixedNodeNum As Integer) As Integer
        Dim meshNode As Integer
        If FixedToMeshNodeMap Is Nothing Then
            FixedToMeshNodeMap = New Dictionary(Of Integer, Integer)
            For Each elemNum In GapUniFixedNodes.Keys
                FixedToMeshNodeMap(GapUniFixedNodes(elemNum)) = GapUniMeshNodes(elemNum)
            Next
        End If
        FixedToMeshNodeMap.TryGetValue(inpFixedNodeNum, meshNode)
        Return meshNode
    End Function
    ''' <summary>
    ''' Tests membership against the mesh ends of the GAPUNI elements registered before the first
    ''' call.
    ''' </summary>
    Public Function IsGapUniMeshNode(inpNodeNum As Integer) As Boolean
        If GapUniMeshNodeNums Is Nothing Then
            GapUniMeshNodeNums = New Dictionary(Of Integer, Integer)
            For Each meshNode In GapUniMeshNodes.Values
                GapUniMeshNodeNums(meshNode) = 0
            Next
        End If
        Return GapUniMeshNodeNums.ContainsKey(inpNodeNum)
    End Function
    Public ReadOnly ModelerElements As New Dictionary(Of Integer, NativeElement)
    'The following map is in the direction modeller -> solver.
    Private ModelToSolutionNodeIdMap As Dictionary(Of Integer, Generic.List(Of Integer))

    Private FrdToSolutionNodeIdMap As Dictionary(Of Integer, Integer) ' in the direction frd -> solver

    ''' <summary>
    ''' Must run before ModelToSolutionNodeIds and FrdToSolutionNodeId, because both read the maps
    ''' created here. A Nothing modelToFrdNodes, which ModelToFrdNodeMap returns on a mismatch,
    ''' leaves the model map empty, so every model node then maps to an empty list. Each frd node
    ''' listed for a model node must be a key of frdToSolutionNodeMap, or the indexer throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Sub CreateModelToSolutionNodeIdMap(modelToFrdNodes As Dictionary(Of Integer, List(Of Integer)), frdToSolutionNodeMap As Dictionary(Of Integer, Integer))
        ModelToSolutionNodeIdMap = New Dictionary(Of Integer, Generic.List(Of Integer))
        If modelToFrdNodes IsNot Nothing Then
            For Each modelNodeId In modelToFrdNodes.Keys
                ModelToSolutionNodeIdMap(modelNodeId) = New Generic.List(Of Integer)
                For Each frdNodeId In modelToFrdNodes(modelNodeId)
                    ModelToSolutionNodeIdMap(modelNodeId).Add(frdToSolutionNodeMap(frdNodeId))
                Next
            Next
        End If
        ' The frd map is copied entry by entry, so later changes to the caller's dictionary do not
        ' reach this object.
        FrdToSolutionNodeIdMap = New Dictionary(Of Integer, Integer)
        For Each frdNodeId In frdToSolutionNodeMap.Keys
            FrdToSolutionNodeIdMap(frdNodeId) = frdToSolutionNodeMap(frdNodeId)
        Next
    End Sub
    ''' <summary>
    ''' An unknown model node gets a new empty list. A known one returns the stored list itself, so
    ''' a caller that changes it also changes the map.
    ''' </summary>
    Public Function ModelToSolutionNodeIds(modelNodeId As Integer) As Generic.List(Of Integer)
        Dim solNodeIds As Generic.List(Of Integer) = Nothing
        If Not ModelToSolutionNodeIdMap.TryGetValue(modelNodeId, solNodeIds) Then
            Return New Generic.List(Of Integer)
        End If
        Return solNodeIds
    End Function
    ''' <summary>
    ''' Returns 0 for an frd node that has no solver id.
    ''' </summary>
    Public Function FrdToSolutionNodeId(frdNodeId As Integer) As Integer
        Dim solNodeId As Integer
        FrdToSolutionNodeIdMap.TryGetValue(frdNodeId, solNodeId)
        Return solNodeId
    End Function

    Private FrdToSolutionElemIdMap As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Default property, so an instance can be indexed directly by frd element number. Reading an
    ''' unmapped number gives 0, and setting overwrites any earlier value.
    ''' </summary>
    Default Public Property FrdToSolutionElemId(ByVal frdElemNum As Integer) As Integer
        Get
            Dim solElemId As Integer
            FrdToSolutionElemIdMap.TryGetValue(frdElemNum, solElemId)
            Return solElemId
        End Get
        Set(ByVal value As Integer)
            FrdToSolutionElemIdMap(frdElemNum) = value
        End Set
    End Property
    Public ContactStates As New NodeContactState
    Public OutputContactState As Boolean
    Public HasElasticContact As Boolean
    Public HasTieContact As Boolean

    Public HasLaminates As Boolean

    Public ReadOnly RotToRefNodes As New Dictionary(Of Integer, Integer)
    Public Nonlinear As Boolean = False
    ''' <summary>
    ''' Gives each modeler node the distinct frd nodes that stand in for it, or returns Nothing when
    ''' any modeler element lacks an frd element with the same id. For each local node i of the
    ''' modeler shape, ExpandedNodes lists the matching frd local nodes, and their frd ids are
    ''' gathered under modeler node Link(i). For example, a LINE2 element whose frd element has a
    ''' different shape sends local node 1 to frd locals 1, 4, 5 and 8, so that modeler node
    ''' collects those four frd ids.
    ''' </summary>
    Public Function ModelToFrdNodeMap(frdElements As SortedDictionary(Of Integer, FrdFile.FrdElement)) As Dictionary(Of Integer, List(Of Integer))
        For Each modelerElemId In ModelerElements.Keys
            If Not frdElements.ContainsKey(modelerElemId) Then Return Nothing
        Next

        Dim modelNodeToFrdNodes As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
        For Each modelerElemId In ModelerElements.Keys
            If frdElements.ContainsKey(modelerElemId) Then
                Dim modelerElem As NativeElement = ModelerElements(modelerElemId)
                Dim maxLocal As Integer = ElementImplementation.EType(modelerElem.Shape)
                For i = 1 To maxLocal
                    For Each newNodeLocal In ExpandedNodes(modelerElem.Shape, frdElements(modelerElemId).Shape, i)
                        Dim frdNode As Integer = frdElements(modelerElemId).Link(newNodeLocal)
                        Dim modelNode As Integer = modelerElem.Link(i)
                        If Not modelNodeToFrdNodes.ContainsKey(modelNode) Then modelNodeToFrdNodes(modelNode) = New Dictionary(Of Integer, Integer)
                        modelNodeToFrdNodes(modelNode)(frdNode) = 0 'relies on duplicate being overwritten
                    Next
                Next
            End If
        Next
        ' The inner dictionaries worked as sets; here their keys become lists, in the dictionary's
        ' enumeration order.
        Dim answer As New Dictionary(Of Integer, List(Of Integer))
        For Each modelNode In modelNodeToFrdNodes.Keys
            answer(modelNode) = New List(Of Integer)
            For Each frdNode In modelNodeToFrdNodes(modelNode).Keys
                answer(modelNode).Add(frdNode)
            Next
        Next
        Return answer
    End Function


    ''' <summary>
    ''' Maps one local node of the modeler shape to the corresponding local nodes of the frd
    ''' element. Equal shapes map a node to itself; otherwise only the shapes below are handled. For
    ''' example, TRI6 local node 2 gives frd locals 7 and 13.
    ''' </summary>
    Private Shared Function ExpandedNodes(originalShape As ShapeType, newShape As ShapeType, localNode As Integer) As IList(Of Integer)
        If newShape = originalShape Then Return {localNode}
        Select Case originalShape
            Case ShapeType.LINE2
                Select Case localNode
                    Case 1
                        Return {1, 4, 5, 8}
                    Case 2
                        Return {2, 3, 6, 7}
                End Select
            Case ShapeType.LINE3
                Select Case localNode
                    Case 1
                        Return {1, 4, 8, 5, 12, 16, 20, 13}
                    Case 2
                        Return {9, 11, 19, 17}
                    Case 3
                        Return {2, 3, 7, 6, 10, 15, 18, 14}
                End Select
            Case ShapeType.TRI3
                Select Case localNode
                    Case 1
                        Return {1, 4}
                    Case 2
                        Return {2, 5}
                    Case 3
                        Return {3, 6}
                End Select
            Case ShapeType.TRI6
                Select Case localNode
                    Case 1
                        Return {1, 10, 4}
                    Case 2
                        Return {7, 13}
                    Case 3
                        Return {2, 11, 5}
                    Case 4
                        Return {8, 14}
                    Case 5
                        Return {3, 12, 6}
                    Case 6
                        Return {9, 15}
                End Select
            Case ShapeType.QUAD4
                Select Case localNode
                    Case 1
                        Return {1, 5}
                    Case 2
                        Return {2, 6}
                    Case 3
                        Return {3, 7}
                    Case 4
                        Return {4, 8}
                End Select
            Case ShapeType.QUAD8
                Select Case localNode
                    Case 1
                        Return {1, 13, 5}
                    Case 2
                        Return {9, 17}
                    Case 3
                        Return {2, 14, 6}
                    Case 4
                        Return {10, 18}
                    Case 5
                        Return {3, 15, 7}
                    Case 6
                        Return {11, 19}
                    Case 7
                        Return {4, 16, 8}
                    Case 8
                        Return {12, 20}
                End Select

            ' PYR5 nodes 1 to 4 keep their numbers, while node 5 spreads to frd locals 5 to 8.
            Case ShapeType.PYR5
                Select Case localNode
                    Case 1, 2, 3, 4
                        Return {localNode}
                    Case 5
                        Return {5, 6, 7, 8}
                End Select
            Case ShapeType.PYR13
                Select Case localNode
                    Case 1, 2, 3, 4
                        Return {localNode}
                    Case 5
                        Return {5, 6, 7, 8, 17, 18, 19, 20}
                    Case 6
                        Return {9}
                    Case 7
                        Return {10}
                    Case 8
                        Return {11}
                    Case 9
                        Return {12}
                    Case 10
                        Return {13}
                    Case 11
                        Return {14}
                    Case 12
                        Return {15}
                    Case 13
                        Return {16}
                End Select

        End Select
        ' Reached for any shape pair or local node number not covered above.
        Throw New Exception("E172343")
    End Function
End Class
