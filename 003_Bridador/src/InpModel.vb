''' <summary>
''' Holds a finite element input model in memory and sends it to two targets. The model holds nodes,
''' elements, sets, surfaces, materials, sections, transforms, orientations, boundary blocks and
''' steps, and callers fill it through the Add/Create methods and the indexers. ToInpFile writes
''' that content as blocks, in a fixed order, into a new InpFile. ToModel copies it into a
''' ModelData. It pads the mesh so each node and element keeps its own number, reorders the
''' connectivity, maps sets and surfaces to named selections, converts sections, boundaries and the
''' first step, and then deletes the padding. MaxNodeNumber and MaxElemNumber let AddNode/AddElement
''' append after the highest id. LinkNodesToTheirTransforms must run before NodeAxis and
''' NodeTransformBlock return anything but the global defaults.
''' </summary>
Friend Class InpModel
    ''' <summary>
    ''' Write entries through the default NodeCoordinates property or AddNode, so that MaxNodeNumber
    ''' keeps up with the keys.
    ''' </summary>
    Private Nodes As New Dictionary(Of Integer, VectorDouble)() 'Nodal Coordinates (X,Y,Z)
    Private Elements As New Dictionary(Of Integer, InpElement)() 'Element type and connectivity
    ''' <summary>
    ''' Highest element number seen by AddElement and by the ElementType/ElementNode setters. It
    ''' only grows, so gaps are never reused: with elements 3 and 10, the next automatic number is
    ''' 11.
    ''' </summary>
    Private MaxElemNumber As Integer = 0
    ''' <summary>
    ''' Highest node number written through the default property. AddNode numbers new nodes from it.
    ''' </summary>
    Private MaxNodeNumber As Integer = 0
    Public ReadOnly NodeSets As New SetCollection(Of ThingSet)() 'Node and element sets in the AV format
    Public ReadOnly ElemSets As New SetCollection(Of ThingSet)()
    Public ReadOnly Surfaces As New SurfaceCollection()
    Public ReadOnly Materials As Dictionary(Of String, InpMaterial) = New Dictionary(Of String, InpMaterial)() 'Material definitions in the AV format
    Private Sections As New List(Of IInpToModelable)() 'Sections
    Private Steps As New List(Of InpStep)() 'Static steps
    Private BoundaryBlocks As New List(Of InpBlockBoundary)() 'Loadcases from pre-defined *BOUNDARY commands
    ''' <summary>
    ''' Maps a node number to the transform that governs it. Only LinkNodesToTheirTransforms fills
    ''' it, so it stays empty until that runs.
    ''' </summary>
    Private TransformsOnNodes As New Dictionary(Of Integer, InpBlockTransform)()
    Public ReadOnly SkipRotTransforms As New Dictionary(Of Integer, Integer)() '*TRANSFORM blocks
    Private Transforms As New List(Of InpBlockTransform)() '*TRANSFORM blocks
    Private Orientations As New Dictionary(Of String, InpBlockOrientation)() '*ORIENTATION blocks
    Public AbsoluteZero As Double '*PHYSICAL CONSTANTS, ABSOLUTE ZERO
    ''' <summary>
    ''' Built by ToModel from the node sets. It is Nothing until ToModel has run.
    ''' </summary>
    Public NodeSetMap As Dictionary(Of String, INamedSelection) 'Mapping between Inp selection and SMA6 ones
    Public ElsetMap As Dictionary(Of String, INamedSelection) 'Mapping between Inp selection and SMA6 ones
    Public SurfaceMap As Dictionary(Of String, INamedSelection) 'Mapping between Inp selection and SMA6 ones
    ''' <summary>
    ''' ToInpFile writes these blocks before the node block.
    ''' </summary>
    Public FirstBlocks As New List(Of IInpBlock)
    ''' <summary>
    ''' ToInpFile writes these after the boundary blocks and before the steps.
    ''' </summary>
    Public ModelBlocks As New List(Of IInpBlock)
    ''' <summary>
    ''' ToInpFile writes these last, after every step.
    ''' </summary>
    Public LoadcaseBlocks As New List(Of IInpBlock)
    Private _ErrorMessages As New List(Of ErrorMessage)
    ''' <summary>
    ''' Used as a set of keywords, and its values are never read. It is handed to the InpFile built
    ''' by ToInpFile.
    ''' </summary>
    Private OmitKeywords As New Dictionary(Of String, Integer)
    Private SetParameters As New Dictionary(Of String, Dictionary(Of String, String))
    Private OmitParameters As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Counter behind UniqueCode. It is per instance and never reset.
    ''' </summary>
    Private LastUniqueCode As Integer = 0

    Public ReadOnly Reinterpretations As New CcxReinterpretations

    ''' <summary>
    ''' Returns the live key collection, not a copy. Adding an element while a caller enumerates it
    ''' makes the enumeration throw.
    ''' </summary>
    Public Function ElementNumbers() As IEnumerable(Of Integer)
        Return Elements.Keys
    End Function

    Public Function NodeNumbers() As IEnumerable(Of Integer)
        Return Nodes.Keys
    End Function

    ''' <summary>
    ''' Replaces any element already stored under the same number.
    ''' </summary>
    Public Sub AddElement(elemNumber As Integer, newElement As InpElement)
        Elements(elemNumber) = newElement
        MaxElemNumber = Math.Max(MaxElemNumber, elemNumber)
    End Sub

    Public Function AddElement(newElement As InpElement) As Integer
        ' Numbers after the highest existing element: with MaxElemNumber 10, the new element
        ' becomes 11.
        Dim elemNumber = MaxElemNumber + 1
        AddElement(elemNumber, newElement)
        Return elemNumber
    End Function

    ''' <summary>
    ''' When a node belongs to the sets of several transforms, the one later in Transforms wins.
    ''' Entries from earlier calls are kept unless overwritten, because the map is never cleared.
    ''' </summary>
    Public Sub LinkNodesToTheirTransforms()
        'Sets .TransformOnNodes
        For Each trans In Transforms
            ' Transforms whose node set does not exist add nothing.
            If NodeSets.GetSet(trans.NodeSet) IsNot Nothing Then
                For Each nodeId In NodeSets.GetSet(trans.NodeSet).Items
                    TransformsOnNodes(nodeId) = trans
                Next
            End If
        Next
    End Sub

    Public Function AddNode(coordinates As VectorDouble) As Integer
        ' For example, with nodes 1, 2 and 9 the new node gets number 10. The setter then raises
        ' MaxNodeNumber to 10.
        Dim nodeNumber = MaxNodeNumber + 1
        Me(nodeNumber) = coordinates
        Return nodeNumber
    End Function

    Default Public Property NodeCoordinates(ByVal nodeId As Integer) As VectorDouble
        Get
            Dim v As VectorDouble = Nothing
            ' For an unknown node number, v stays Nothing, so callers must expect Nothing back.
            Nodes.TryGetValue(nodeId, v)
            Return v
        End Get
        Set(ByVal v As VectorDouble)
            Nodes(nodeId) = v
            MaxNodeNumber = Math.Max(MaxNodeNumber, nodeId)
        End Set
    End Property

    Public Property ElementType(elemId As Integer) As InpElementType
        Get
            Dim element As InpElement = Nothing
            Elements.TryGetValue(elemId, element)
            ' An unknown element reads as Nothing instead of throwing.
            If element Is Nothing Then Return Nothing
            Return element.Type
        End Get
        Set(value As InpElementType)
            ' Assigning a type to an unknown number creates the element and raises MaxElemNumber.
            If Not Elements.ContainsKey(elemId) Then
                Elements(elemId) = New InpElement(value)
                MaxElemNumber = Math.Max(MaxElemNumber, elemId)
            Else
                Elements(elemId).Type = value
            End If
        End Set
    End Property

    Public Property ElementNode(elemId As Integer, localNode As Integer) As Integer
        Get
            Dim element As InpElement = Nothing
            Elements.TryGetValue(elemId, element)
            ' For an Integer result, Nothing becomes 0, so an unknown element reads as node 0.
            If element Is Nothing Then Return Nothing
            ' Local node numbers are 1-based, as the 1-to-N loops elsewhere in this class use
            ' them.
            Return element.Links(localNode)
        End Get
        Set(value As Integer)
            If Not Elements.ContainsKey(elemId) Then
                ' Creates an untyped element so that connectivity can be read before the type is
                ' known.
                Elements(elemId) = New InpElement()
                MaxElemNumber = Math.Max(MaxElemNumber, elemId)
            End If
            Elements(elemId).Links(localNode) = value
        End Set
    End Property

    Public Sub AddUnsortedNodeSet(nsetName As String, nodeIds As IEnumerable(Of Integer))
        ' Unlike AddToNodeSet, this adds every id without checking that the node exists.
        NodeSets.Add(nsetName, New ThingSet(nodeIds))
    End Sub

    Public Sub AddToNodeSet(nsetName As String, nodeId As Integer)
        ' Ids of nodes not yet defined are dropped silently, so nodes must be added before set
        ' membership.
        If Nodes.ContainsKey(nodeId) Then
            NodeSets.AddToSet(nsetName, nodeId)
        End If
    End Sub

    Public Sub AddToElemSet(elsetName As String, elemId As Integer)
        ' Same rule for elements: an element must exist before it can join a set.
        If Elements.ContainsKey(elemId) Then
            ElemSets.AddToSet(elsetName, elemId)
        End If
    End Sub

    Public ReadOnly Property Material(materialName As String) As InpMaterial
        Get
            ' Accepts Nothing or an unknown name and returns Nothing instead of throwing.
            If materialName IsNot Nothing AndAlso Materials.ContainsKey(materialName) Then
                Return Materials(materialName)
            End If
            Return Nothing
        End Get
    End Property

    Public Function CreateMaterial(name As String) As InpMaterial
        Dim m = New InpMaterial
        ' Replaces any material already stored under the same name.
        Materials(name) = m
        Return m
    End Function

    Public Sub AddSection(newSection As IInpToModelable)
        Sections.Add(newSection)
    End Sub

    Public Sub SetHasRotationBoundaryConditionsOnBeamsOrShells()
        'There are (probably) no elements in the model 
        'that have rotational degree of freedom other than beam & shells elements...
        Dim beamNodes As New Dictionary(Of Integer, Integer) 'Is equivalent to use a HashSet from above .NET V3.5 
        Dim shellNodes As New Dictionary(Of Integer, Integer)

        For Each e In Elements.Values
            'In SMA6, solid elements don’t have rotational degrees of freedom. But they do in Abaqus.
            'B21 & B31
            If e.Type.TypeName = "B21" Or e.Type.TypeName = "B31" Or e.Type.TypeName = "B31R" Or e.Type.TypeName = "B32" Or e.Type.TypeName = "B32R" Then
                ' Every node of a matching beam element is recorded, using local numbers 1 to the
                ' type's node count.
                For i = 1 To e.Type.NumberOfNodes
                    beamNodes(e.Links(i)) = Nothing
                Next
            End If

            ' Matches the listed shell types in the same way, so nodes shared by beams and shells
            ' land in both sets.
            If e.Type.TypeName = "S3" Or e.Type.TypeName = "S4" Or e.Type.TypeName = "S4R" Or e.Type.TypeName = "S6" Or e.Type.TypeName = "S8" Or e.Type.TypeName = "S8R" Then
                For i = 1 To e.Type.NumberOfNodes
                    shellNodes(e.Links(i)) = Nothing
                Next
            End If
        Next

        'There are (probably) no boundary conditions in the model 
        'that constrain rotational degree of freedom other than beam & shells elements...
        Dim rotConstrained As New Dictionary(Of Integer, Integer)

        ' Model-level boundary blocks, added through AddBoundary, count as well as those inside
        ' steps.
        For Each blk In BoundaryBlocks
            For Each n In blk.NodesWithRotDofs
                rotConstrained(n) = Nothing
            Next
        Next

        ' Looks at the boundary blocks of every step, not just the first one that ToModel
        ' converts.
        For Each s In Steps
            For Each blk In s.Blocks
                If TypeOf blk Is InpBlockBoundary Then
                    For Each n In DirectCast(blk, InpBlockBoundary).NodesWithRotDofs
                        rotConstrained(n) = Nothing
                    Next
                End If
            Next
        Next

        ' Each flag is only ever set to True, never reset, so one node that carries a rotational
        ' constraint and belongs to a beam or shell is enough.
        For Each n In rotConstrained.Keys
            If beamNodes.ContainsKey(n) Then
                Reinterpretations.HasRotationBoundaryConditionsOnBeams = True
            End If
            If shellNodes.ContainsKey(n) Then
                Reinterpretations.HasRotationBoundaryConditionsOnShells = True
            End If
        Next
    End Sub

    Public Sub AddStep(newStep As InpStep)
        Steps.Add(newStep)
    End Sub

    Public Sub AddBoundary(newBoundary As InpBlockBoundary)
        BoundaryBlocks.Add(newBoundary)
    End Sub

    Public Function CreateSurfaceFromFaceList(model As ModelData, preferredName As String, faceIds As IEnumerable(Of AFace)) As String
        ' The face list is built right away, before Surfaces.Add runs the factory. The elements
        ' must therefore already exist in model.
        Dim list As New List(Of FaceWrapper)()
        For Each faceId In faceIds
            list.Add(model.Element(faceId.ElemID).Face(faceId.FaceID))
        Next
        ' Returns whatever name Surfaces.Add gives back. That is also the name passed to the
        ' factory.
        Return Surfaces.Add(preferredName, Function(name) New InpBlockSurface(name, list, model.Is3D))
    End Function

    Public Function CreateSurfaceFromInpFaceNum(preferredName As String, elemIds As IEnumerable(Of Integer), inpFaceNum As Integer) As String
        ' Every listed element takes part with the same face number, inpFaceNum.
        Return Surfaces.Add(preferredName, Function(name) New InpBlockSurface(name, elemIds, inpFaceNum))
    End Function

    Public Function CreateNodeSetSurface(preferredName As String, nodeSetName As String) As String
        Return Surfaces.Add(preferredName, Function(name) New InpBlockSurface(name, nodeSetName))
    End Function

    Public Sub AddTransform(transform As InpBlockTransform)
        Transforms.Add(transform)
    End Sub

    Public Sub AddOrientation(name As String, orientation As InpBlockOrientation)
        ' Replaces any orientation already stored under the same name.
        Orientations(name) = orientation
    End Sub

    Public Function Orientation(name As String) As InpBlockOrientation
        If name IsNot Nothing AndAlso Orientations.ContainsKey(name) Then
            Return Orientations(name)
        End If
        Return Nothing
    End Function


    Public Function NodeTransformBlock(nodeId As Integer) As InpBlockTransform
        ' Returns Nothing until LinkNodesToTheirTransforms has assigned a transform to the node.
        If TransformsOnNodes.ContainsKey(nodeId) Then
            Return TransformsOnNodes(nodeId)
        Else
            Return Nothing
        End If
    End Function

    Public Function NodeAxis(nodeId As Integer, axis As AxisType) As VectorDouble
        Dim trans As InpBlockTransform = Nothing
        ' With a transform, the axis is evaluated at the node's coordinates. Indexing Nodes then
        ' throws if the node does not exist.
        If TransformsOnNodes.TryGetValue(nodeId, trans) Then
            Select Case axis
                Case AxisType.X
                    Return trans.XVector(Me.Nodes(nodeId))
                Case AxisType.Y
                    Return trans.YVector(Me.Nodes(nodeId))
                Case AxisType.Z
                    Return trans.ZVector(Me.Nodes(nodeId))
            End Select
        Else
            ' Without a transform, the global unit axes are returned. Any other AxisType value
            ' falls through, so the function returns Nothing.
            Select Case axis
                Case AxisType.X
                    Return New VectorDouble(1.0, 0.0, 0.0)
                Case AxisType.Y
                    Return New VectorDouble(0.0, 1.0, 0.0)
                Case AxisType.Z
                    Return New VectorDouble(0.0, 0.0, 1.0)
            End Select
        End If
    End Function

    Public Sub OmitKeyword(keyword As String)
        ' Only the key is stored. These rules take effect only when ToInpFile hands them to the
        ' InpFile it creates.
        OmitKeywords(keyword) = Nothing
    End Sub

    Public Sub SetParameter(keyword As String, parameterName As String, value As String)
        If Not SetParameters.ContainsKey(keyword) Then
            SetParameters(keyword) = New Dictionary(Of String, String)
        End If
        ' A later call for the same keyword and parameter overwrites the earlier value.
        SetParameters(keyword)(parameterName) = value
    End Sub

    Public Sub OmitParameter(keyword As String, parameterName As String)
        If Not OmitParameters.ContainsKey(keyword) Then
            OmitParameters(keyword) = New List(Of String)
        End If
        ' Duplicates are not filtered: omitting the same parameter twice stores it twice.
        OmitParameters(keyword).Add(parameterName)
    End Sub

    Public Function ToInpFile() As InpFile
        ' The omit and set rules are handed to the new file before any block is added.
        Dim newfile As New InpFile(OmitKeywords, SetParameters, OmitParameters)
        For Each b In FirstBlocks
            newfile.AddBlock(b)
        Next
        Dim nblock = New InpBlockNode()
        For Each nodeId In Nodes.Keys
            nblock.AddNode(nodeId, Me(nodeId))
        Next
        ' The node block is skipped when there are no nodes, so an empty model yields no empty
        ' node block.
        If Nodes.Count > 0 Then
            newfile.AddBlock(nblock)
        End If

        ' Elements follow the nodes they reference, and the sets follow both.
        ElementsToInpFile(newfile)

        'Node Sets
        For Each nsetName In NodeSets.Names
            Dim nb = New InpBlockNset(nsetName, NodeSets.GetSet(nsetName))
            newfile.AddBlock(nb)
        Next

        'Element Sets
        For Each elsetName In ElemSets.Names
            Dim eb = New InpBlockElset(elsetName, ElemSets.GetSet(elsetName))
            newfile.AddBlock(eb)
        Next

        'Surfaces
        For Each surfaceName In Surfaces.Names
            newfile.AddBlock(Surfaces.GetSet(surfaceName))
        Next

        'Orientations
        For Each orient In Orientations.Values
            newfile.AddBlock(orient)
        Next

        'Materials
        For Each materialName In Materials.Keys
            ' Each material writes its own blocks, using its dictionary key as its name.
            Materials(materialName).ToInpFile(newfile, materialName)
        Next

        'Sections
        For Each section In Sections
            ' Sections that do not also implement IInpBlock are left out of the file. ToModel
            ' still converts them.
            If TypeOf (section) Is IInpBlock Then
                newfile.AddBlock(DirectCast(section, IInpBlock))
            End If
        Next

        'Transforms
        For Each trans In Transforms
            newfile.AddBlock(trans)
        Next

        'Boundary Blocks
        For Each bound In BoundaryBlocks
            newfile.AddBlock(bound)
        Next

        'Model Blocks (contact etc.)
        For Each blk In ModelBlocks
            newfile.AddBlock(blk)
        Next

        'Steps
        For Each currentStep In Steps
            ' Each step writes its own blocks. Unlike ToModel, this writes every step, not just
            ' the first.
            currentStep.ToInpFile(newfile)
        Next

        'Loadcases
        For Each blk In LoadcaseBlocks
            newfile.AddBlock(blk)
        Next

        Return newfile
    End Function

    Public Function ToInpErrors() As List(Of ErrorMessage)
        Dim result As New List(Of ErrorMessage)
        ' Returns a copy, so changes by the caller do not touch the stored messages.
        result.AddRange(_ErrorMessages)
        Return result
    End Function

    'Returns False only if the conversion totally fails
    Public Function ToModel(conversionErrors As IList(Of String), model As ModelData) As Boolean
        'Node
        For Each nodeId In Nodes.Keys
            ' Pads the mesh up to nodeId with NoValue nodes so that the node lands at its own
            ' number. For example, with 3 nodes in the model and node 7 next, nodes 4 to 7 are
            ' added and node 7 then gets its coordinates. Padding that never receives coordinates
            ' is removed later by DeleteNonExistantNodesAndElements. Ids already present in the
            ' model are simply overwritten.
            For i = model.NumNodes + 1 To nodeId
                model.AddNode(NoValue, NoValue, NoValue) 'so that the result of next moves to the correct number
            Next
            model.Mesh.Coordinates(nodeId) = Me(nodeId)              'try to get the same number in the SMA 
        Next

        For Each elemId In Elements.Keys
            'Check that the element is complete (does not miss nodes)
            Dim orphans = False
            ' Elements that will be tweaked to compatible ones are excluded from the commpleteness test...
            For i = 1 To ElementImplementation.EType(ElementType(elemId).Shape)
                ' EType gives the node count for the element's shape. Each referenced node that is
                ' missing adds its own error message.
                If Not Nodes.ContainsKey(ElementNode(elemId, i)) Then
                    orphans = True
                    conversionErrors.Add("Node " & ElementNode(elemId, i) & " referenced by element " & elemId & " does not exist.")
                End If
            Next
            ' An element with missing nodes is never created or marked Clipped, so it does not
            ' reach the model.
            If orphans Then Continue For


            'Reorder nodes if necessary
            ' IN:  Cubit (FeBioReader.vb) and Abaqus (InpModel.vb) just follow the logically consistent order, while Nastran uses the visualization order
            ' OUT: Cubit (Analysis.vb) and Abaqus (CcxFile.vb) just required the logically consistent order, while Nastran (NastranSelect.vb) uses the visualization order
            Dim localNodeOrder() As Integer
            ' localNodeOrder(i - 1) is the local node number in this class that feeds model local
            ' node i. For TRI6, model node 2 takes node 4, a midside node, so corners and midsides
            ' come out interleaved.
            Select Case ElementType(elemId).Shape
                Case ShapeType.LINE2
                    localNodeOrder = {1, 2}
                Case ShapeType.LINE3
                    'No change
                    localNodeOrder = {1, 2, 3}
                Case ShapeType.TRI3
                    'No change
                    localNodeOrder = {1, 2, 3}
                Case ShapeType.QUAD4
                    'No change
                    localNodeOrder = {1, 2, 3, 4}
                Case ShapeType.TRI6
                    localNodeOrder = {1, 4, 2, 5, 3, 6}
                Case ShapeType.QUAD8
                    localNodeOrder = {1, 5, 2, 6, 3, 7, 4, 8}
                Case ShapeType.TET4
                    'No change
                    localNodeOrder = {1, 2, 3, 4}
                Case ShapeType.PYR5
                    'No change
                    localNodeOrder = {1, 2, 3, 4, 5}
                Case ShapeType.WEDGE6
                    'No change
                    localNodeOrder = {1, 2, 3, 4, 5, 6}
                Case ShapeType.HEX8
                    'No change
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8}
                Case ShapeType.TET10
                    'No change
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10}
                Case ShapeType.PYR13
                    'NOTE: Neither defined in AV, Nastran, CalculiX or Abaqus 6.10
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13}
                Case ShapeType.WEDGE15
                    ' For WEDGE15, model nodes 10 to 12 take nodes 13 to 15, and model nodes 13 to
                    ' 15 take nodes 10 to 12.
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8, 9, 13, 14, 15, 10, 11, 12}
                Case ShapeType.MaxShape
                    ' For MaxShape, model nodes 13 to 16 take nodes 17 to 20, and model nodes 17
                    ' to 20 take nodes 13 to 16. ChooseElementType pairs this shape with the
                    ' 20-node solid types.
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 17, 18, 19, 20, 13, 14, 15, 16}
                Case ShapeType.None
                    ' With no order, the element is skipped below. It stays unclipped and is
                    ' deleted at cleanup.
                    localNodeOrder = Nothing
            End Select

            'DC1D3 Line3
            'Fluid Network Element Line2 ...CCLAP  (CODELINE -> DC1D2)
            'AV Line3 ->  Fluid Network Element Line3 CODELINE (NODEADJ!!!)  ==> CCLAP???!!!
            'CAXI Hex8 ->Newer than SMA6 no CAXI20R!

            'Check the element type
            Select Case ElementType(elemId)
                ' These type-specific orders replace the shape-based order chosen above. The copy
                ' loop reads each array up to the shape's node count.
                Case InpElementType.CCL18, InpElementType.CCL18H
                    'See Abaqus 5.8 User's Manual §27  
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 10, 11, 12, 7, 8, 9, 13, 14, 15}
                Case InpElementType.CCL24, InpElementType.CCL24H, InpElementType.CCL24R, InpElementType.CCL24RH
                    'See Abaqus Theory Guide § 23
                    localNodeOrder = {1, 2, 3, 4, 5, 6, 7, 8, 13, 14, 15, 16, 9, 10, 11, 12, 17, 18, 19, 20}
                Case InpElementType.GKPS4, InpElementType.GKPE4, InpElementType.GKPS4N, InpElementType.GK3D4L, InpElementType.GK3D4LN, InpElementType.GKAX4, InpElementType.GKAX4N
                    '*NOTE: The gasket elements (GK3D4L, GK3D4LN, GK3D6L, GK3D6LN) differ from the other gasket elements in that the first two nodes of each element 
                    ' represent the top surface of the element, and the third and fourth (or third through sixth for triangular elements) nodes represent the bottom surface of the element. 
                    ' For rectangular or quadrilateral elements the first node on the top must be closest to the third node on the bottom; the second node on the top must be closest to the fourth 
                    ' node on the bottom; and the zero-thickness orientation of the element must be defined with the normal direction (using right-hand-rule) moving from the bottom of the element 
                    ' to the top of the element. If these criteria are not met, the element will probably be distorted, and the analysis may abort.
                    localNodeOrder = {1, 2, 4, 3}
                Case InpElementType.GKPS6, InpElementType.GKPE6, InpElementType.GKPS6N, InpElementType.GK3D6L, InpElementType.GK3D6LN, InpElementType.GKAX6, InpElementType.GKAX6N
                    ' For this group, model nodes 1 to 4 take nodes 1, 3, 6 and 4.
                    localNodeOrder = {1, 3, 6, 4}
                Case InpElementType.GK3D12M, InpElementType.GK3D12MN
                    localNodeOrder = {1, 2, 3, 7, 8, 9}
                Case InpElementType.GK3D18, InpElementType.GK3D18N
                    localNodeOrder = {1, 2, 3, 4, 9, 10, 11, 12}
            End Select

            'Assign shape and connectivity to the model elements
            If localNodeOrder IsNot Nothing Then
                ' Pads the element list so the element lands at its own number, as with the nodes.
                ' Padding elements stay unclipped.
                For i = model.NumElements + 1 To elemId
                    model.Mesh.AddElement()
                Next
                ' Clipped marks the element as really converted. The element-set filter and the
                ' final cleanup both read this mark.
                model.Element(elemId).Clipped = True
                model.ElementShape(elemId) = ElementType(elemId).Shape
                For i = 1 To ElementImplementation.EType(ElementType(elemId).Shape)
                    ' Trace for QUAD8 at i = 2: localNodeOrder(1) is 5, so model node 2 gets this
                    ' element's node 5.
                    model.ElementNode(elemId, i) = ElementNode(elemId, localNodeOrder(i - 1))
                Next
            End If
        Next

        ' The map is rebuilt on each call, so only sets from the latest conversion appear in it.
        NodeSetMap = New Dictionary(Of String, INamedSelection)
        For Each nsetName In NodeSets.Names
            Dim nsel = model.NamedSelections.AddNodeSelection(nsetName, False)
            For Each nodeId In NodeSets.GetSet(nsetName).Items
                ' All members are added as stored. Membership was only checked when the set was
                ' filled through AddToNodeSet.
                model.NamedSelections.AddNode(model, nsel, nodeId)
            Next
            NodeSetMap(nsetName) = nsel
        Next

        'Element Sets
        ElsetMap = New Dictionary(Of String, INamedSelection)
        For Each elsetName In ElemSets.Names
            Dim esel = model.NamedSelections.AddElementSelection(elsetName, False)
            For Each elemId In ElemSets.GetSet(elsetName).Items
                ' Only converted elements join the selection. Elements skipped for missing nodes
                ' or a missing shape are dropped.
                If elemId <= model.NumElements AndAlso model.Element(elemId).Clipped Then
                    model.NamedSelections.AddElement(model, esel, elemId)
                End If
            Next
            ElsetMap(elsetName) = esel
        Next

        'Surfaces
        SurfaceMap = New Dictionary(Of String, INamedSelection)
        For Each surfaceName In Surfaces.Names
            ' Each surface converts itself and returns the selection it created. That selection is
            ' recorded under the surface's name.
            SurfaceMap(surfaceName) = Surfaces.GetSet(surfaceName).ToModel(model, Me, conversionErrors)
        Next

        For Each sect In Sections
            ' Sections run after the selections exist and before any boundary block.
            sect.ToModel(model, Me, conversionErrors)
        Next

        ' Must precede the boundary blocks so that their conversion can see each node's transform
        ' through NodeAxis or NodeTransformBlock.
        LinkNodesToTheirTransforms()
        For Each blk In BoundaryBlocks
            blk.ToModel(model, Me, 0, Nothing, conversionErrors)
        Next

        If Steps.Count > 0 Then
            ' Only the first step is converted. It receives every element of this model, including
            ' any that were skipped.
            Steps(0).ToModel(model, Me, Elements.Values, conversionErrors)
        End If
        If Steps.Count > 1 Then
            ' The remaining steps are reported, not converted.
            conversionErrors.Add("Only the first step is used. The other " & (Steps.Count - 1) & " is/are ignored.")
        End If

        'Mark dangling nodes and elements to be deleted
        DeleteNonExistantNodesAndElements(model)

        ' Every path shown reaches here and returns True. Problems only add entries to
        ' conversionErrors.
        model.Solver = SolverType.CCX
        Return True
    End Function

    ''' <summary>
    ''' Nodes whose X is still NoValue are treated as padding and deleted. Elements not marked
    ''' Clipped are deleted too. Survivors have Clipped reset to False so the mark does not carry
    ''' over into later use of the model.
    ''' </summary>
    Public Shared Sub DeleteNonExistantNodesAndElements(model As ModelData)
        Dim nodeList = New List(Of Integer)
        For nodeId = 1 To model.NumNodes
            ' Only X is tested, because padding nodes get NoValue for all three coordinates.
            If model.Mesh.X(nodeId) = NoValue Then nodeList.Add(nodeId)
        Next
        MeshTools.DeleteNodes(model, nodeList)
        Dim elemList = New List(Of Integer)
        For elemId = 1 To model.NumElements
            If Not model.Element(elemId).Clipped Then
                elemList.Add(elemId)
            Else
                ' Clears the conversion mark on each element that is kept.
                model.Element(elemId).Clipped = False
            End If
        Next
        model.DeleteElements(elemList, False)
    End Sub

    Public Sub AddWarningMessage(message As String)
        If Not String.IsNullOrEmpty(message) Then
            ' True marks a warning. Empty or Nothing messages are dropped.
            _ErrorMessages.Add(New ErrorMessage(message, True))
        End If
    End Sub

    Public Sub AddFatalMessage(message As String)
        If Not String.IsNullOrEmpty(message) Then
            ' False marks a fatal message. Empty or Nothing messages are dropped, as for warnings.
            _ErrorMessages.Add(New ErrorMessage(message, False))
        End If
    End Sub

    Private Sub ElementsToInpFile(inpFileTarget As InpFile)
        ' Groups element numbers by type so that each distinct type gets exactly one element
        ' block. This relies on InpElementType working as a dictionary key.
        Dim eTypeMap = New Dictionary(Of InpElementType, List(Of Integer))
        For Each elemId In Elements.Keys
            Dim e = Elements(elemId)
            Dim eList As List(Of Integer) = Nothing
            If Not eTypeMap.TryGetValue(e.Type, eList) Then
                eList = New List(Of Integer)
                eTypeMap(e.Type) = eList
            End If
            eList.Add(elemId)
        Next
        For Each eType In eTypeMap.Keys
            Dim eblk = New InpBlockElement(eType)
            For Each elemId In eTypeMap(eType)
                ' Connectivity is written as stored, without the reordering ToModel applies.
                eblk.AddElement(elemId, Elements(elemId).Links)
            Next
            inpFileTarget.AddBlock(eblk)
        Next
    End Sub

    Public Function ChooseElementType(analysisType As AnalysisTypeType, shape As ShapeType, truss As Boolean, planeStrain As Boolean, spring As Boolean, sixDofSpring As Boolean, damper As Boolean, gap As Boolean, composite As Boolean, isFluidNetwork As Boolean, incompatibleModeHex8 As Boolean) As InpElementType
        ' Stays Nothing for any combination of analysis type, shape and flags that is not listed,
        ' so callers must check the result.
        Dim etype As InpElementType = Nothing
        Select Case analysisType
            Case AnalysisTypeType.MinCode, AnalysisTypeType.DynResp2D
                Select Case shape
                    Case ShapeType.LINE2
                        ' For LINE2, the flags are tested in order and the first true one wins.
                        ' With both spring and truss set, the result is SPRINGA. When no flag is
                        ' set, the result is a beam type.
                        If spring Then
                            etype = InpElementType.SPRINGA
                        ElseIf damper Then
                            etype = InpElementType.DASHPOTA
                        ElseIf truss Then
                            etype = InpElementType.T2D2
                        Else
                            etype = InpElementType.B31
                        End If
                    Case ShapeType.LINE3
                        If truss Then
                            etype = InpElementType.T2D3
                        Else
                            etype = InpElementType.B32R
                        End If
                    Case ShapeType.TRI3
                        ' planeStrain chooses the CPE variant. Otherwise the CPS variant is used.
                        If planeStrain Then
                            etype = InpElementType.CPE3
                        Else
                            etype = InpElementType.CPS3
                        End If
                    Case ShapeType.TRI6
                        If planeStrain Then
                            etype = InpElementType.CPE6
                        Else
                            etype = InpElementType.CPS6
                        End If
                    Case ShapeType.QUAD4
                        If planeStrain Then
                            etype = InpElementType.CPE4
                        Else
                            etype = InpElementType.CPS4
                        End If
                    Case ShapeType.QUAD8
                        If planeStrain Then
                            etype = InpElementType.CPE8
                        Else
                            etype = InpElementType.CPS8
                        End If
                End Select
            Case AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi
                ' Only area shapes have axisymmetric types here. Line and solid shapes return
                ' Nothing.
                Select Case shape
                    Case ShapeType.TRI3
                        etype = InpElementType.CAX3
                    Case ShapeType.TRI6
                        etype = InpElementType.CAX6
                    Case ShapeType.QUAD4
                        etype = InpElementType.CAX4
                    Case ShapeType.QUAD8
                        etype = InpElementType.CAX8
                End Select
            Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                Select Case shape
                    Case ShapeType.LINE2
                        ' Same priority as in 2D, with sixDofSpring tested after spring and gap
                        ' tested after damper.
                        If spring Then
                            etype = InpElementType.SPRINGA
                        ElseIf sixDofSpring Then
                            etype = InpElementType.SPRING2
                        ElseIf damper Then
                            etype = InpElementType.DASHPOTA
                        ElseIf gap Then
                            etype = InpElementType.GAPUNI
                        ElseIf truss Then
                            etype = InpElementType.T3D2
                        Else
                            etype = InpElementType.B31
                        End If
                    Case ShapeType.LINE3
                        If truss Then
                            etype = InpElementType.T3D3
                        Else
                            etype = InpElementType.B32R
                        End If
                    Case ShapeType.TRI3
                        etype = InpElementType.S3
                    Case ShapeType.TRI6
                        etype = InpElementType.S6
                    Case ShapeType.QUAD4
                        etype = InpElementType.S4
                    Case ShapeType.QUAD8
                        ' Only QUAD8 looks at the composite flag. Composite picks S8R, otherwise
                        ' S8.
                        If composite Then
                            etype = InpElementType.S8R
                        Else
                            etype = InpElementType.S8
                        End If
                    Case ShapeType.TET4
                        etype = InpElementType.C3D4
                    Case ShapeType.TET10
                        etype = InpElementType.C3D10
                    Case ShapeType.PYR5
                        ' Pyramids get the same types as hexahedra of matching order: PYR5 like
                        ' HEX8 without incompatible modes, PYR13 like MaxShape.
                        etype = InpElementType.C3D8
                    Case ShapeType.PYR13
                        etype = InpElementType.C3D20
                    Case ShapeType.WEDGE6
                        etype = InpElementType.C3D6
                    Case ShapeType.WEDGE15
                        etype = InpElementType.C3D15
                    Case ShapeType.HEX8
                        ' HEX8 maps to C3D8I with incompatible modes on and to C3D8 otherwise.
                        If incompatibleModeHex8 Then
                            etype = InpElementType.C3D8I
                        Else
                            etype = InpElementType.C3D8
                        End If
                    Case ShapeType.MaxShape
                        etype = InpElementType.C3D20
                End Select
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                Select Case shape
                    Case ShapeType.LINE2
                        etype = InpElementType.DC1D2
                    Case ShapeType.LINE3
                        ' LINE3 gets a type only for fluid networks. Otherwise it returns Nothing.
                        If isFluidNetwork Then
                            etype = InpElementType.D
                        End If
                    Case ShapeType.TRI3
                        etype = InpElementType.S3
                    Case ShapeType.TRI6
                        etype = InpElementType.S6
                    Case ShapeType.QUAD4
                        etype = InpElementType.S4
                    Case ShapeType.QUAD8
                        etype = InpElementType.S8
                    Case ShapeType.TET4
                        etype = InpElementType.DC3D4
                    Case ShapeType.TET10
                        etype = InpElementType.DC3D10
                    Case ShapeType.PYR5
                        etype = InpElementType.DC3D8
                    Case ShapeType.PYR13
                        etype = InpElementType.DC3D20
                    Case ShapeType.WEDGE6
                        etype = InpElementType.DC3D6
                    Case ShapeType.WEDGE15
                        etype = InpElementType.DC3D15
                    Case ShapeType.HEX8
                        etype = InpElementType.DC3D8
                    Case ShapeType.MaxShape
                        etype = InpElementType.DC3D20
                End Select
            Case AnalysisTypeType.DCCurrent3D
                ' Only the listed solid shapes are mapped. Pyramids, lines and surface shapes
                ' return Nothing here.
                Select Case shape
                    Case ShapeType.TET4
                        etype = InpElementType.DC3D4E
                    Case ShapeType.TET10
                        etype = InpElementType.DC3D10E
                    Case ShapeType.WEDGE6
                        etype = InpElementType.DC3D6E
                    Case ShapeType.WEDGE15
                        etype = InpElementType.DC3D15E
                    Case ShapeType.HEX8
                        etype = InpElementType.DC3D8E
                    Case ShapeType.MaxShape
                        etype = InpElementType.DC3D20E
                End Select
        End Select
        Return etype
    End Function

    Public Function UniqueCode() As String
        ' The counter is incremented before formatting, so the first code is "1", the tenth "A"
        ' and the sixteenth "10". No code repeats within one instance.
        LastUniqueCode += 1
        Return LastUniqueCode.ToString("X")
    End Function
End Class
