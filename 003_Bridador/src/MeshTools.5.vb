' Sweeps selected faces or nodes into new elements in four ways: straight extrusion (along a
' vector or the face normals), revolution about an axis, lofting onto nodes at a fixed id offset,
' and extrusion onto a cylinder. Each operation gathers originating nodes, either from faces or
' from a node list for curves. It then appends a contiguous block of new nodes per originating
' node with ExtrudeCreateNodes and positions that block. Elements are built along each node's
' chain, using the FirstNewNode and NumberOfNewNodes recorded in OrigNodeProps, and then the
' originating shell or line elements are deleted. Revolve and Loft then merge nodes that must
' coincide.
Partial Friend Class MeshTools

    ''' <summary>
    ''' Builds a chain of line elements from each originating node through its new nodes, each
    ''' element taking the component chosen for that originating node. Linear example with
    ''' FirstNewNode 101: element 1 is (orig, 101), element 2 is (101, 102), and so on. Quadratic
    ''' example with FirstNewNode 101: element 1 is (orig, 101, 102), element 2 is (102, 103, 104),
    ''' and so on.
    ''' </summary>
    Private Shared Sub ExtrudeCreateElementsFromNodes(ByVal model As ModelData, ByVal originatingNodes As Dictionary(Of Integer, OrigNodeProps), ByVal NumberOfElements As Integer, ByVal originatingNodeComponentIds As Dictionary(Of Integer, Integer))
        Dim l As Integer
        Dim new_nodes(4) As Integer
        Dim element_nodes(4) As Integer
        Dim Shape As ShapeType
        Dim startingElems As Integer = model.NumElements
        Dim originatingNode As Integer
        For Each originatingNode In originatingNodes.Keys
            Dim firstElement As Integer = model.NumElements
            Dim element(20) As Integer
            For l = 1 To NumberOfElements
                If originatingNodes(originatingNode).Quadratic Then
                    Shape = ShapeType.LINE3
                Else
                    Shape = ShapeType.LINE2
                End If
                If l = 1 Then
                    new_nodes(1) = originatingNode
                    If originatingNodes(originatingNode).Quadratic Then
                        ' Quadratic chains use two new nodes per element, so the first element
                        ' ends at the second new node and the node before it is the midside.
                        element_nodes(1) = originatingNodes(originatingNode).FirstNewNode + 1
                    Else
                        element_nodes(1) = originatingNodes(originatingNode).FirstNewNode
                    End If
                Else
                    If originatingNodes(originatingNode).Quadratic Then
                        ' For element l, the chain start is the end node of element l-1. With
                        ' quadratic nodes that is FirstNewNode + 2(l-1) - 1, and with linear nodes
                        ' it is FirstNewNode + (l-2).
                        new_nodes(1) = originatingNodes(originatingNode).FirstNewNode + 2 * l - 3
                    Else
                        new_nodes(1) = originatingNodes(originatingNode).FirstNewNode + l - 2
                    End If
                    If originatingNodes(originatingNode).Quadratic Then
                        element_nodes(1) = new_nodes(1) + 2
                    Else
                        element_nodes(1) = new_nodes(1) + 1
                    End If
                End If
                Select Case Shape
                    Case ShapeType.LINE2
                        element(0) = new_nodes(1)
                        element(1) = element_nodes(1)
                    Case ShapeType.LINE3
                        element(0) = new_nodes(1)
                        ' LINE3 midside is the node just before the end node, which
                        ' ExtrudeCreateNodes allocated in that order.
                        element(1) = element_nodes(1) - 1
                        element(2) = element_nodes(1)
                End Select
                model.AddElement(Shape, element)
                ' originatingNodeComponentIds must hold every originating node's key; the callers
                ' fill it for each node in the curve node list.
                model.Element(model.NumElements).ComponentId = originatingNodeComponentIds(originatingNode)
            Next
        Next
        model.ClearSelection()
        ' Add the new elements to the selection. E.g. so they can be made into a separate part.
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        ' Elements above startingElems are exactly those added by this call, because AddElement
        ' appends.
        For k As Integer = startingElems + 1 To model.NumElements
            model.NamedSelections.AddElement(model, Nothing, k)
        Next
    End Sub

    ''' <summary>
    ''' Deletes elements whose selected face is the whole element, meaning face 1 of a line or face
    ''' 5 or 6 of a shell, because the swept elements replace them. The matching faces are then
    ''' removed from the caller's list, so later steps do not refer to deleted elements. Faces of
    ''' other shapes keep their elements.
    ''' </summary>
    Private Shared Sub ExtrudeDeleteOriginatingElements(ByVal model As ModelData, ByVal OriginatingFaces As List(Of AFace))
        Dim DeleteElements As New Dictionary(Of Integer, Integer)
        Dim RemoveFaces As New List(Of AFace)
        For Each face In OriginatingFaces
            Dim shape = model.Element(face.ElemID).Shape
            If (
                    (shape = ShapeType.LINE2 And face.FaceID = 1) Or
                    (shape = ShapeType.LINE3 And face.FaceID = 1) Or
                    (shape = ShapeType.TRI3 And (face.FaceID = 5 Or face.FaceID = 6)) Or
                    (shape = ShapeType.TRI6 And (face.FaceID = 5 Or face.FaceID = 6)) Or
                    (shape = ShapeType.QUAD4 And (face.FaceID = 5 Or face.FaceID = 6)) Or
                    (shape = ShapeType.QUAD8 And (face.FaceID = 5 Or face.FaceID = 6))
                ) Then
                ' A dictionary keyed by element id ensures an element is listed once even when
                ' both of its faces 5 and 6 were selected.
                DeleteElements(face.ElemID) = 0
                RemoveFaces.Add(face)
            End If
        Next
        model.DeleteElements(DeleteElements.Keys, False)
        For Each face In RemoveFaces
            OriginatingFaces.Remove(face)
        Next
    End Sub

    ''' <summary>
    ''' Appends the new nodes for one originating node at the origin, leaving the caller to position
    ''' them. Quadratic nodes need two per element (midside and end) and linear nodes need one, so 3
    ''' elements give 6 or 3 nodes. The parameter is ByRef so the caller's variable receives
    ''' FirstNewNode and NumberOfNewNodes.
    ''' </summary>
    Private Shared Sub ExtrudeCreateNodes(ByVal model As ModelData, ByRef OriginatingNodeProperties As OrigNodeProps, ByVal numberOfElements As Integer)
        Dim l As Integer
        If OriginatingNodeProperties.Quadratic Then
            OriginatingNodeProperties.NumberOfNewNodes = numberOfElements * 2
        Else
            OriginatingNodeProperties.NumberOfNewNodes = numberOfElements
        End If
        ' New ids are contiguous from the current count plus one, which lets callers address the
        ' block as FirstNewNode onward.
        OriginatingNodeProperties.FirstNewNode = model.NumNodes + 1
        For l = 1 To OriginatingNodeProperties.NumberOfNewNodes
            model.AddNode(0, 0, 0)
        Next
    End Sub

    ''' <summary>
    ''' Ties keep the component first reached in the dictionary's enumeration, because the
    ''' comparison is strict. A node with no connected elements returns 0.
    ''' </summary>
    Private Shared Function ChooseComponentAtNode(ByVal mesh As MeshClass, ByVal nodeId As Integer) As Integer

        ' Choose the most common component connected to this node.
        ' E.g. helps work towards splitting parts into components, without leaving nodes connected to elements of the original parts.

        Dim count As New Dictionary(Of Integer, Integer)()
        For Each elemID In mesh.ElementsConnectedToNode(nodeId)
            Dim id = mesh.Element(elemID).ComponentId
            If Not count.ContainsKey(id) Then
                count(id) = 1
            Else
                count(id) += 1
            End If
        Next

        Dim bestCount = 0
        Dim bestId = 0
        For Each id In count.Keys
            If count(id) > bestCount Then
                bestCount = count(id)
                bestId = id
            End If
        Next
        Return bestId

    End Function

    ''' <summary>
    ''' Extrudes faces, or nodes when nodeList is non-empty, by Thickness. It moves along a fixed
    ''' direction vector, or along averaged face normals when normalDirection is 1 or -1. The result
    ''' maps each originating node to the last node of its new chain, which is the extruded tip.
    ''' </summary>
    Public Shared Function Extrude(ByVal model As ModelData, ByVal OriginatingFaceList As List(Of AFace), ByVal normalDirection As Integer, ByVal Thickness As Double, ByVal NumberOfElements As Integer, directionVector As VectorDouble?, Optional ByVal preserveNamedSelections As Boolean = False, Optional nodeList As IList(Of Integer) = Nothing) As Dictionary(Of Integer, Integer)

        Dim extrudeFromCurves As Boolean = Not nodeList Is Nothing AndAlso nodeList.Count > 0

        ' Curves have no faces to supply normals, so a vector is required for them, and the
        ' normals branch below is never reached for curves.
        If extrudeFromCurves And Not directionVector.HasValue Then Throw New Exception("442464") ' Direction must be specified. Not an error the user is expected to see.
        ' Passes only when exactly one of the options is given. Example: normalDirection 1 with no
        ' vector gives False Xor True, which passes. Normal direction 0 with a vector gives True
        ' Xor False, which also passes. Both given or neither given yields False, which throws.
        If Not ((normalDirection = 0) Xor Not directionVector.HasValue) Then Throw New Exception("E123632") ' Only a direction or a vector can be specified.

        Dim OriginatingNodes As Dictionary(Of Integer, OrigNodeProps)
        Dim originatingNodeComponentIds As New Dictionary(Of Integer, Integer) ' Assign the component ID for the newly created elements based on which of the original parts they connect to.
        Dim normals As Dictionary(Of Integer, VectorDouble) = Nothing
        If extrudeFromCurves Then

            OriginatingNodes = New Dictionary(Of Integer, OrigNodeProps)()
            For Each nodeId In nodeList
                Dim pr As Object = New OrigNodeProps
                ' Curve nodes are extruded linearly, so ExtrudeCreateNodes makes one node per
                ' element and LINE2 elements result.
                pr.Quadratic = False
                OriginatingNodes(nodeId) = CType(pr, OrigNodeProps)

                originatingNodeComponentIds(nodeId) = ChooseComponentAtNode(model.Mesh, nodeId)

            Next

        Else
            ' The last argument is True only when normals will be used.
            ExtrudeRemoveUnusableFaces(model, OriginatingFaceList, Not directionVector.HasValue)
            OriginatingNodes = ExtrudeFindNodesFromFaces(model, OriginatingFaceList)
        End If

        ' Nodes that have no averaged normal are dropped, so normals(orignodeId) below cannot
        ' miss.
        If Not directionVector.HasValue Then
            normals = FaceNormalsAtNodes(model, OriginatingFaceList)
            Dim originatingNodes2 As New Dictionary(Of Integer, MeshTools.OrigNodeProps)
            For Each nodeId In OriginatingNodes.Keys
                If normals.ContainsKey(nodeId) Then
                    originatingNodes2(nodeId) = OriginatingNodes(nodeId)
                End If
            Next
            OriginatingNodes = originatingNodes2
        End If

        For Each orignodeId In OriginatingNodes.Keys

            Dim b = OriginatingNodes(orignodeId)

            ExtrudeCreateNodes(model, b, NumberOfElements)

            ' model.NumNodes has just grown by this node's block only, so this range is exactly
            ' its new nodes.
            For k = model.NumNodes - b.NumberOfNewNodes + 1 To model.NumNodes
                ' The step index runs 1..N, so the distances are Thickness*i/N. Example: Thickness
                ' 6 with three linear elements gives 2, 4, 6. Three quadratic elements give N = 6
                ' and distances 1 through 6, placing midside nodes halfway.
                Dim distance As Double = Thickness / b.NumberOfNewNodes * (k - model.NumNodes + b.NumberOfNewNodes)

                Dim vec As VectorDouble
                If (directionVector.HasValue) Then

                    vec = directionVector.Value
                    ' The vector is normalized so that Thickness alone sets the length.
                    vec = vec.Normalized
                    vec = vec.Times(distance)

                ElseIf normalDirection = 1 Then

                    vec = normals(orignodeId)
                    vec = vec.Times(distance)

                ElseIf normalDirection = -1 Then

                    vec = normals(orignodeId)
                    vec = vec.Times(-distance)

                End If
                model.Mesh.Coordinates(k) = model.Mesh.Coordinates(orignodeId).Plus(vec)
            Next
        Next

        If extrudeFromCurves Then
            ExtrudeCreateElementsFromNodes(model, OriginatingNodes, NumberOfElements, originatingNodeComponentIds)
        Else
            ExtrudeCreateElementsFromFaces(model, OriginatingFaceList, OriginatingNodes, normalDirection, NumberOfElements, True, preserveNamedSelections)
            ExtrudeDeleteOriginatingElements(model, OriginatingFaceList)
            ' Called after deletion to tidy elements left degenerate by the extrusion.
            CorrectCollapsed(model)
        End If

        Dim tol As New Dictionary(Of Integer, Integer)
        For Each node_id In OriginatingNodes.Keys
            ' FirstNewNode + NumberOfNewNodes - 1 is the last node in the block, which is the far
            ' end of the extrusion.
            tol(node_id) = OriginatingNodes(node_id).FirstNewNode + OriginatingNodes(node_id).NumberOfNewNodes - 1
        Next
        Return tol

    End Function

    ''' <summary>
    ''' Sums each face's normal, evaluated at the node's local coordinates, into every node on that
    ''' face, then normalizes the sum. A node shared by several faces therefore gets their averaged
    ''' direction. Only nodes on the given faces appear in the result.
    ''' </summary>
    Public Shared Function FaceNormalsAtNodes(ByVal model As ModelData, ByVal faces As IEnumerable(Of AFace)) As Dictionary(Of Integer, VectorDouble)
        Dim NormalsHash As New Dictionary(Of Integer, VectorDouble)
        Dim NewNormal As VectorDouble
        For Each face In faces
            Dim f = model.Element(face.ElemID).Face(face.FaceID)
            For i = 1 To f.NumFaceNodes
                Dim id = f.NodeId(i)
                If Not NormalsHash.ContainsKey(id) Then NormalsHash(id) = New VectorDouble()

                NewNormal = f.NormalAtPoint(f.Node_R(i), f.Node_S(i), Nothing)
                NormalsHash(id) = NormalsHash(id).Plus(NewNormal)
            Next
        Next
        Dim res As New Dictionary(Of Integer, VectorDouble)
        For Each k In NormalsHash.Keys
            res(k) = NormalsHash(k).Normalized()
        Next
        Return res
    End Function

    ''' <summary>
    ''' Revolves faces, or nodes for curves, through angle radians about an axis through origin. It
    ''' then welds the seam of a full turn and collapses nodes lying on the axis.
    ''' </summary>
    Public Shared Sub Revolve(ByVal model As ModelData, ByVal originatingFaceList As List(Of AFace), ByVal axis As AxisType, ByVal origin As VectorDouble, ByVal angle As Double, ByVal NumberOfElements As Integer, Optional ByVal nodeList As IList(Of Integer) = Nothing)

        Dim extrudeFromCurves As Boolean = Not nodeList Is Nothing AndAlso nodeList.Count > 0

        Dim originatingNodes As Dictionary(Of Integer, OrigNodeProps)
        Dim originatingNodeComponentIds As New Dictionary(Of Integer, Integer) ' Assign the component ID for the newly created elements based on which of the original parts they connect to.
        If extrudeFromCurves Then

            originatingNodes = New Dictionary(Of Integer, OrigNodeProps)()
            For Each nodeId In nodeList
                Dim pr As Object = New OrigNodeProps
                ' Curves are revolved with quadratic nodes, giving LINE3 elements, with two new
                ' nodes per element.
                pr.Quadratic = True
                originatingNodes(nodeId) = CType(pr, OrigNodeProps)

                originatingNodeComponentIds(nodeId) = ChooseComponentAtNode(model.Mesh, nodeId)

            Next

        Else
            ExtrudeRemoveUnusableFaces(model, originatingFaceList, False)
            originatingNodes = ExtrudeFindNodesFromFaces(model, originatingFaceList)
        End If

        For Each originatingNodeId In originatingNodes.Keys
            Dim nodeProperties = originatingNodes(originatingNodeId)
            ExtrudeCreateNodes(model, nodeProperties, NumberOfElements)
            For i = nodeProperties.FirstNewNode To nodeProperties.LastNewNode
                ' New node i is turned by the fraction of its position in the block. Example:
                ' angle π/2 with two quadratic elements gives 4 nodes at π/8, π/4, 3π/8, and π/2.
                Dim rotation As Double = angle * (i - nodeProperties.FirstNewNode + 1) / nodeProperties.NumberOfNewNodes
                model.Mesh.Coordinates(i) = RotateCoordinates(model, originatingNodeId, axis, origin, rotation)
            Next
        Next

        If extrudeFromCurves Then
            ExtrudeCreateElementsFromNodes(model, originatingNodes, NumberOfElements, originatingNodeComponentIds)
        Else
            ExtrudeCreateElementsFromFaces(model, originatingFaceList, originatingNodes, 0, NumberOfElements, True, False)
            ExtrudeDeleteOriginatingElements(model, originatingFaceList)
        End If

        Dim weldNodes As New List(Of Integer)
        ' Treats the angle as a full turn when |angle| is within a relative 1e-8 of 2π. In that
        ' case the last ring coincides with the originating nodes.
        If Math.Abs((Math.Abs(angle) - 2 * Math.PI) / (2 * Math.PI)) < 0.00000001 Then
            For Each node_id In originatingNodes.Keys
                Dim last_node_id As Integer = originatingNodes(node_id).LastNewNode
                For Each ElemID In model.ElementsConnectedToNode(last_node_id)
                    ' Etype is used as the element's node count when scanning its node slots.
                    Dim Nodes As Integer = model.Element(ElemID).Etype
                    For k = 1 To Nodes
                        If model.ElementNode(ElemID, k) = last_node_id Then
                            ' The elements are repointed onto the originating node, and the
                            ' duplicate end node is queued for deletion.
                            model.ElementNode(ElemID, k) = node_id
                        End If
                    Next
                Next
                weldNodes.Add(last_node_id)
            Next
        End If

        ' With a unit axis, |(p - origin) × axis| is a node's distance from the axis. maxD is the
        ' largest such distance among originating nodes and scales the tolerance below.
        Dim axisVec As VectorDouble = VectorDouble.UnitAxis(axis)
        Dim maxD As Double = 0
        For Each node_id In originatingNodes.Keys
            Dim dv As VectorDouble = model.Mesh.Coordinates(node_id)
            dv = dv.Minus(origin)
            dv = dv.Cross(axisVec)
            Dim d As Double = dv.Magnitude()
            If d > maxD Then maxD = d
        Next

        Dim nodesToWeld As New List(Of Integer)
        For Each node_id In originatingNodes.Keys
            Dim dv As VectorDouble = model.Mesh.Coordinates(node_id)
            dv = dv.Minus(origin)
            dv = dv.Cross(axisVec)
            ' Nodes within this fraction of maxD are treated as on the axis. Rotating them does
            ' not move them, so their whole new chain collapses onto them.
            If dv.Magnitude() <= maxD * CoincidentNodeDistanceFactor Then
                nodesToWeld.Add(node_id)
            End If
        Next

        For Each node_id In nodesToWeld
            Dim nodeProperties = originatingNodes(node_id)
            For i = nodeProperties.FirstNewNode To nodeProperties.LastNewNode
                For Each ElemID In model.ElementsConnectedToNode(i)
                    Dim Nodes As Integer = model.Element(ElemID).Etype
                    For k = 1 To Nodes
                        If model.ElementNode(ElemID, k) = i Then
                            model.ElementNode(ElemID, k) = node_id
                        End If
                    Next
                Next
                weldNodes.Add(i)
            Next
        Next

        ' Deletion happens only after every repointing is done. CorrectCollapsed then deals with
        ' elements that now repeat a node.
        DeleteNodes(model, weldNodes)
        CorrectCollapsed(model)
    End Sub

    ''' <summary>
    ''' Works in a frame indexed by axis: component 0 lies along the axis and is kept, while
    ''' components 1 and 2 are rotated. It takes the in-plane radius and current polar angle from
    ''' Atan2, adds angle to that angle, and converts back, all relative to origin.
    ''' </summary>
    Private Shared Function RotateCoordinates(ByVal model As ModelData, ByVal nodeId As Integer, ByVal axis As AxisType, ByVal origin As VectorDouble, ByVal angle As Double) As VectorDouble
        Dim c As VectorDouble = model.Mesh.Coordinates(nodeId).Minus(origin)

        'Get magnitude of distance from axis
        Dim axisDistance As Double = c.MagnitudeInPlane(axis)
        'Get angle of node about axis
        Dim nodeAngle As Double = Math.Atan2(c(axis, 2), c(axis, 1))

        Dim res As VectorDouble
        res(axis, 0) = c(axis, 0)
        res(axis, 1) = axisDistance * Math.Cos(nodeAngle + angle)
        res(axis, 2) = axisDistance * Math.Sin(nodeAngle + angle)

        Return res.Plus(origin)

    End Function

    ''' <summary>
    ''' Fills the space between the selected faces and the nodes whose ids are each originating id
    ''' plus loftFaceNodeDifference. Each chain ends on that existing node.
    ''' </summary>
    Public Shared Sub Loft(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal NumberOfElements As Integer, ByVal loftFaceNodeDifference As Integer)

        Dim OriginatingNodesHash As New Hashtable
        Dim OriginatingNodes As Dictionary(Of Integer, OrigNodeProps)
        Dim originatingFaceList As New List(Of AFace)
        For Each face In OriginatingFaces
            originatingFaceList.Add(CType(face, AFace))
        Next
        ExtrudeRemoveUnusableFaces(model, originatingFaceList, False)
        OriginatingNodes = ExtrudeFindNodesFromFaces(model, originatingFaceList)
        For Each id As Integer In OriginatingNodes.Keys
            OriginatingNodesHash(id) = OriginatingNodes(id)
        Next

        Dim LowerFaceNode As Integer = 1
        Dim UpperFaceNode As Integer = model.NumNodes
        For Each errornode As Integer In OriginatingNodesHash.Keys
            ' Despite the names, LowerFaceNode ends as the largest originating id and
            ' UpperFaceNode as the smallest. The checks below keep every id + difference within
            ' 1..NumNodes; they check only the range.
            LowerFaceNode = Math.Max(errornode, LowerFaceNode)
            UpperFaceNode = Math.Min(errornode, UpperFaceNode)
        Next

        If LowerFaceNode + loftFaceNodeDifference > model.NumNodes Then
            MsgBox("Error: Insufficient number of corresponding nodes. Every node in the selection must correspond with another node in the model.")
            Exit Sub
        ElseIf UpperFaceNode + loftFaceNodeDifference < 1 Then
            MsgBox("Error: The specified node numbers aren't on two corresponding sets of faces.")
            Exit Sub
        End If

        Dim pairs As New Dictionary(Of Integer, Integer) ' Old nodes to new nodes.

        For Each originatingNodeId As Integer In OriginatingNodesHash.Keys
            Dim NodeProperties As OrigNodeProps = CType(OriginatingNodesHash(originatingNodeId), OrigNodeProps)
            ExtrudeCreateNodes(model, NodeProperties, NumberOfElements)
            ' The last new node of each chain is recorded to be replaced by its target node once
            ' elements exist.
            pairs(model.NumNodes) = originatingNodeId + loftFaceNodeDifference
            For k = model.NumNodes - NodeProperties.NumberOfNewNodes + 1 To model.NumNodes
                ' p runs from 1/N up to 1, so the final node lands exactly on the target. Example:
                ' N = 4 gives p values of 0.25, 0.5, 0.75, and 1.
                Dim p = (k - (model.NumNodes - NodeProperties.NumberOfNewNodes)) / NodeProperties.NumberOfNewNodes
                model.Mesh.X(k) = (1 - p) * model.Mesh.X(originatingNodeId) + p * model.Mesh.X(originatingNodeId + loftFaceNodeDifference)
                model.Mesh.Y(k) = (1 - p) * model.Mesh.Y(originatingNodeId) + p * model.Mesh.Y(originatingNodeId + loftFaceNodeDifference)
                model.Mesh.Z(k) = (1 - p) * model.Mesh.Z(originatingNodeId) + p * model.Mesh.Z(originatingNodeId + loftFaceNodeDifference)
            Next
        Next

        Dim startElems As Integer = model.NumElements

        ExtrudeCreateElementsFromFaces(model, originatingFaceList, OriginatingNodes, 0, NumberOfElements, True, False)

        For k = startElems + 1 To model.NumElements
            Dim etype = model.Element(k).Etype
            For nodeIndex = 1 To etype
                Dim nodeNum As Integer = model.ElementNode(k, nodeIndex)
                If pairs.ContainsKey(nodeNum) Then
                    ' New elements now end on the existing target nodes instead of the temporary
                    ' last nodes.
                    model.ElementNode(k, nodeIndex) = pairs(nodeNum)
                End If
            Next
        Next

        ExtrudeDeleteOriginatingElements(model, originatingFaceList)

        Dim affectedNodes As New Dictionary(Of Integer, Integer)
        For Each affectedNode In pairs.Values
            affectedNodes(affectedNode) = 0
        Next
        Dim deleteElems As New List(Of Integer)
        ' Pre-existing elements whose nodes are all target nodes, such as the target faces now
        ' enclosed, are deleted.
        For elemId As Integer = 1 To startElems
            Dim ok As Boolean = False
            For nodeIndex = 1 To model.Element(elemId).Etype
                If Not affectedNodes.ContainsKey(model.ElementNode(elemId, nodeIndex)) Then
                    ok = True
                End If
            Next
            If Not ok Then
                deleteElems.Add(elemId)
            End If
        Next
        model.DeleteElements(deleteElems, False)

        ' Walks ids from highest to lowest. If deleting a node shifts the ids above it, the ids
        ' still to be checked are lower and unaffected.
        For nodeId As Integer = model.NumNodes To 1 Step -1
            If pairs.ContainsKey(nodeId) Then
                model.DeleteNode(nodeId)
            End If
        Next

        CorrectCollapsed(model)

    End Sub


    ''' <summary>
    ''' Extrudes faces radially so that each face node ends on a cylinder of the given radius around
    ''' the line through center along axis. Originating elements are deleted only when
    ''' deleteOrigElems is set.
    ''' </summary>
    Public Shared Sub ExtrudeToCylinder(ByVal model As ModelData, ByVal originatingFaces As IEnumerable(Of AFace), ByVal center As VectorDouble, ByVal axis As VectorDouble, ByVal radius As Double, ByVal NumberOfElements As Integer, ByVal deleteOrigElems As Boolean)
        Dim originatingFaceList As List(Of AFace) = New List(Of AFace)
        For Each face As AFace In originatingFaces
            originatingFaceList.Add(face)
        Next
        ExtrudeRemoveUnusableFaces(model, originatingFaceList, False)
        Dim originatingNodesDict As Dictionary(Of Integer, OrigNodeProps) = ExtrudeFindNodesFromFaces(model, originatingFaceList)
        Dim originatingNodesHash As Hashtable = New Hashtable
        For Each id As Integer In originatingNodesDict.Keys
            originatingNodesHash(id) = originatingNodesDict(id)
        Next
        ' The array is indexed by node id and sized before new nodes are added, so only
        ' originating ids are filled.
        Dim amounts() As VectorDouble = New VectorDouble(model.NumNodes) {}
        axis.Normalize()
        For Each face As AFace In originatingFaceList
            For i = 1 To model.Element(face.ElemID).NumFaceNodes(face.FaceID)
                Dim localNodeId As Integer = model.Element(face.ElemID).FaceAnyNode(i, face.FaceID)
                Dim id As Integer = model.Element(face.ElemID)(localNodeId)
                Dim dv As VectorDouble = model.Mesh.Coordinates(id)
                dv = dv.Minus(center)
                dv = dv.Cross(axis)
                ' For a unit axis, ((p - c) × a) × a equals minus the component of p - c
                ' perpendicular to a. This points from the node toward the axis, with length equal
                ' to its distance from the axis.
                Dim ra As VectorDouble = dv.Cross(axis)
                ' The displacement brings the node to distance radius along its radial line.
                ' Example: at distance 5 with radius 3, it moves 2 inward. With radius 8, it moves
                ' 3 outward.
                amounts(id) = ra.Minus(ra.Normalized.Times(radius))
            Next
        Next

        For Each id As Integer In originatingNodesHash.Keys
            Dim properties As OrigNodeProps = CType(originatingNodesHash(id), OrigNodeProps)
            ExtrudeCreateNodes(model, properties, NumberOfElements)
            Dim jFirstNewNode As Integer = model.NumNodes - properties.NumberOfNewNodes + 1
            Dim jLastNewNode As Integer = model.NumNodes
            For j = jFirstNewNode To jLastNewNode
                ' New node j moves by fraction index/N of the full displacement, so the last node
                ' sits on the cylinder.
                model.Mesh.Coordinates(j) = model.Mesh.Coordinates(id).Plus(amounts(id).Times(1 / properties.NumberOfNewNodes * (j - model.NumNodes + properties.NumberOfNewNodes)))
            Next
        Next

        ExtrudeCreateElementsFromFaces(model, originatingFaceList, originatingNodesDict, 0, NumberOfElements, False, False)
        If deleteOrigElems Then ExtrudeDeleteOriginatingElements(model, originatingFaceList)
    End Sub

    ''' <summary>
    ''' Averages the normals at this node over faces containing it that are either face 5 of a flat
    ''' element or have no adjacent face. The result is not normalized, and it stays at the default
    ''' value when no face qualifies.
    ''' </summary>
    Public Shared Function NodeNormal(model As ModelData, nodeId As Integer) As VectorDouble
        Dim faceCount As Integer = 0 ' Number of faces that are flat that connect to the node.
        Dim res As VectorDouble
        For Each elemId In model.Mesh.ElementsConnectedToNode(nodeId)
            Dim elem As ElementWrapper = model.Element(elemId)
            For Each i In elem.FaceIDs
                Dim face As FaceWrapper = elem.Face(i)
                Dim node_i As Integer = face.FaceNodeFromGlobal(nodeId)
                If node_i > 0 Then
                    ' And binds tighter than Or here, so the test reads (flat and face 5) or (no
                    ' adjacent faces).
                    If elem.IsFlat() And i = 5 Or model.Mesh.AdjacentFaces(New AFace(elemId, i), True).Count = 0 Then
                        ' If a face is flat or a 3d face on an edge of a part then use the normal at that point.
                        res = res.Plus(face.NormalAtPoint(face.Node_R(node_i), face.Node_S(node_i), Nothing))
                        faceCount = faceCount + 1
                    End If
                End If
            Next
        Next
        ' Dividing only when faces were found avoids division by zero.
        If faceCount > 0 Then
            res = res.Times(1.0 / faceCount)
        End If
        Return res

    End Function

End Class
