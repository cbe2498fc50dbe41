''' <summary>
''' Collects the outline edges of a mesh. These are edges where two outside faces meet at more than
''' the angle threshold, plus line faces of flat elements with no adjacent outside elements. It then
''' turns them into thick-line triangles.
''' </summary>
Friend Class ModelEdgeNodes

    Private Structure EdgeNodes
        ' There are certain contexts (such as in the MakeVertexBuffer routine) where the fact 
        ' that the nodes 1 and 2 stored here in a particular order is important, so don't change
        ' the order of node 1 and 2.
        Public NodeId1 As Integer
        Public NodeId2 As Integer
        Public NodeIdMid As Integer
        Public Visible As Boolean
    End Structure
    Private ModelEdges As List(Of EdgeNodes)


    Public Sub New(model As ModelData)

        GraphicsTimer?.BeginSection("ModelEdges.New")

        ' find faces on outside of model
        GraphicsTimer?.BeginSection("outside faces")
        Dim outsideFaces As New HashSet(Of AFace)
        ' Create an array to indicate which elements are on the outside of the model. This could 
        ' be based on whether or not any of their faces are in the hashset above, but this method
        ' is quicker.
        Dim outsideElements As New ArrayDictionary(Of Boolean)(model.NumElements)
        For Each face In model.OutsideFacesWholeModel
            outsideFaces.Add(face)
            outsideElements(face.ElemID) = True
        Next
        GraphicsTimer?.EndSection()

        ' A lazy cache indexed directly by element ID, sized so IDs up to NumElements fit. Each
        ' wrapper is fetched from the model at most once.
        Dim elements(0 To model.NumElements) As ElementWrapper
        Dim getElement = Function(elemId As Integer) As ElementWrapper
                             If elements(elemId) Is Nothing Then elements(elemId) = model.Element(elemId)
                             Return elements(elemId)
                         End Function

        Dim connectedElements As New List(Of Integer)

        ' An angle above which we will allow edge sensing. Columns will be ignored, in other 
        ' words. Set this to something smaller to allow mesh refinement details to be shown.
        Dim CosUseThetaWrtVertical = Math.Cos(20 * Math.PI / 180)

        ModelEdges = New List(Of EdgeNodes)

        ' Loop through every outside face in model.
        For Each face In outsideFaces
            ' Faces that are not lines or points.
            If Not IsLineOrPoint(getElement(face.ElemID).FaceShape(face.FaceID)) Then

                Dim FaceWrapper As New FaceWrapper(getElement(face.ElemID), face.FaceID)
                Dim numCornerNodes As Integer = getElement(face.ElemID).NumFaceCornerNodes(face.FaceID)

                Dim faceNormal As VectorDouble
                Dim IsFlat As Boolean = getElement(face.ElemID).IsFlat

                ' Loop the corners of this element's face. Called corners since there may or may not 
                ' be actual nodes there.
                For cornerNo = 1 To numCornerNodes

                    Dim CornerNodeID = getElement(face.ElemID).FaceCornerNode(cornerNo, face.FaceID)
                    ' After the last corner this wraps back to corner 1, so a quad gives edges
                    ' 1-2, 2-3, 3-4 and 4-1.
                    Dim NextCornerNodeID = getElement(face.ElemID).FaceCornerNode(If(cornerNo = numCornerNodes, 1, cornerNo + 1), face.FaceID)

                    ' Model node numbers returned with .FaceCornerNode are only element or 
                    ' face-local numbers, not indexes into the model global arrays.
                    Dim GlobalCornerNodeID As Integer = getElement(face.ElemID)(CornerNodeID)
                    Dim GlobalNextCornerNodeID As Integer = getElement(face.ElemID)(NextCornerNodeID)

                    ' Get a list of all the elements using the nodes at the extremes of this face's edge.
                    connectedElements.Clear()
                    For Each ConnectedElemId In model.Mesh.ElementsConnectedToNode(GlobalCornerNodeID)
                        Dim ConnectedElem As ElementImplementation = model.Mesh.Element(ConnectedElemId)
                        For NodeNo = 1 To ConnectedElem.EType
                            If ConnectedElem(NodeNo) = GlobalNextCornerNodeID Then
                                connectedElements.Add(ConnectedElemId)
                            End If
                        Next
                    Next

                    Dim normalCalcd As Boolean = False

                    For Each connectedElemId In connectedElements
                        ' Only proceed if the elements are different OR the item we're checking 
                        ' isn't the face we're currently processing. Needed for flat-faced 
                        ' tet4's, where the elements are the same.
                        If (Not IsFlat OrElse connectedElemId <> face.ElemID) Then
                            Dim connectedElem As ElementWrapper = getElement(connectedElemId)
                            For Each connectedFaceId In connectedElem.FaceIDs
                                If connectedElemId = face.ElemID AndAlso connectedFaceId = face.FaceID Then Continue For
                                If IsLineOrPoint(connectedElem.FaceShape(connectedFaceId)) Then Continue For
                                ' Only another outside face can form a visible outline with this
                                ' one.
                                If Not outsideFaces.Contains(New AFace(connectedElemId, connectedFaceId)) Then Continue For
                                Dim foundOneNodeMatch As Boolean = False, foundAllNodeMatch As Boolean = False
                                Dim connectedElemCorner1 As Integer = 0, connectedElemCorner2 As Integer = 0
                                For nodeNo = 1 To connectedElem.NumFaceCornerNodes(connectedFaceId)
                                    Dim connectedElemNodeId As Integer = connectedElem.FaceCornerNode(nodeNo, connectedFaceId)
                                    Dim connectedElemGlobalNodeId As Integer = connectedElem(connectedElemNodeId)
                                    If connectedElemGlobalNodeId = GlobalCornerNodeID Then
                                        foundOneNodeMatch = True
                                        connectedElemCorner1 = nodeNo
                                    End If
                                    If connectedElemGlobalNodeId = GlobalNextCornerNodeID Then
                                        foundAllNodeMatch = True
                                        connectedElemCorner2 = nodeNo
                                    End If
                                Next
                                ' The match is kept only when the edge runs the other way round
                                ' the connected face: corner1 equals corner2 + 1, or corner1 is
                                ' more than one below corner2, which covers the wrap-around. On a
                                ' triangle, corner2 = 3 with corner1 = 1 is kept, while corner2 =
                                ' 1 with corner1 = 2 is rejected.
                                If Not (connectedElemCorner1 = connectedElemCorner2 + 1) And connectedElemCorner1 >= connectedElemCorner2 - 1 Then
                                    foundOneNodeMatch = False
                                End If
                                ' Only proceed if the 2 faces share a common edge.
                                If Not foundOneNodeMatch Or Not foundAllNodeMatch Then Continue For
                                ' Normal is returned from this function as a unit vector.
                                If Not normalCalcd Then
                                    ' Only calculate the normal once for the cases, such as 
                                    ' tetrahedra, when we may call this loop more than once.
                                    faceNormal = FaceWrapper.NormalAtPoint(FaceWrapper.Node_R(FaceWrapper.FaceNodeFromCornerNode(cornerNo)), FaceWrapper.Node_S(FaceWrapper.FaceNodeFromCornerNode(cornerNo)), Nothing)
                                    normalCalcd = True
                                End If
                                Dim connectedFaceWrapper As New FaceWrapper(connectedElem, connectedFaceId)
                                ' Normal is returned from this function as a unit vector.
                                Dim connectedFaceNormal As VectorDouble = connectedFaceWrapper.NormalAtPoint(connectedFaceWrapper.Node_R(connectedFaceWrapper.FaceNodeFromCornerNode(connectedElemCorner1)), connectedFaceWrapper.Node_S(connectedFaceWrapper.FaceNodeFromCornerNode(connectedElemCorner1)), Nothing)
                                ' Only proceed if the angular difference between the normals is above a threshold.
                                If faceNormal.Dot(connectedFaceNormal) >= CosUseThetaWrtVertical Then Continue For
                                ' If we're here we've found a side that should be drawn
                                Dim newelement As New EdgeNodes
                                ' NodeId1 to NodeId2 follows this face's corner order. A sharp
                                ' edge is found from each of the two faces sharing it, so it is
                                ' stored once per face, in opposite orders.
                                newelement.NodeId1 = GlobalCornerNodeID
                                newelement.NodeId2 = GlobalNextCornerNodeID
                                ' NodeIdMid of 0 marks a straight edge, and MakeVertexBuffer
                                ' relies on that.
                                If getElement(face.ElemID).NumFaceMidNodes(face.FaceID) > 0 Then
                                    newelement.NodeIdMid = getElement(face.ElemID)(getElement(face.ElemID).FaceMidsideNode(cornerNo, face.FaceID))
                                Else
                                    newelement.NodeIdMid = 0
                                End If
                                newelement.Visible = (getElement(face.ElemID)).Visible
                                ModelEdges.Add(newelement)
                            Next
                        End If
                    Next
                Next

            Else
                ' Then handle Line and Point faces.
                If face.FaceID >= 5 Then Continue For
                If Not getElement(face.ElemID).IsFlat Then Continue For
                ' Line faces that the model reports as adjacent to outside elements are skipped,
                ' so only free line edges are drawn.
                If model.HasAdjacentElements(face, outsideElements) Then Continue For
                Dim newelement As New EdgeNodes
                ' A line face has a single edge: corners 1 and 2, with midside node 1.
                newelement.NodeId1 = getElement(face.ElemID)(getElement(face.ElemID).FaceCornerNode(1, face.FaceID))
                newelement.NodeId2 = getElement(face.ElemID)(getElement(face.ElemID).FaceCornerNode(2, face.FaceID))
                If getElement(face.ElemID).NumFaceMidNodes(face.FaceID) > 0 Then
                    newelement.NodeIdMid = getElement(face.ElemID)(getElement(face.ElemID).FaceMidsideNode(1, face.FaceID))
                Else
                    newelement.NodeIdMid = 0
                End If
                newelement.Visible = (getElement(face.ElemID)).Visible
                ModelEdges.Add(newelement)
            End If
        Next
        GraphicsTimer?.EndSection()
    End Sub

    Private Shared Function IsLineOrPoint(shape As FaceShapeType) As Boolean
        Return shape = FaceShapeType.Line2 OrElse shape = FaceShapeType.Line3 OrElse shape = FaceShapeType.Point
    End Function

    Public Function MakeVertexBuffer(model As ModelData, ByRef display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, lineColor As Integer) As VertexBufferWrapper
        ' Visible edges use this thickness. Hidden edges are drawn at a fixed 0.5 only when
        ' ShowHiddenModelEdges is on.
        Dim edgegap As Double = My.Settings.ModelEdgesThickness
        Dim ShowHiddenModelEdges As Boolean = My.Settings.ShowHiddenModelEdges
        Dim verts As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

        For Each edge In ModelEdges
            If edge.Visible Or ShowHiddenModelEdges Then
                Dim thickness As Double = If(edge.Visible, edgegap, 0.5)
                ' A straight edge is one segment. An edge with a mid node is drawn as two segments
                ' through it.
                If edge.NodeIdMid = 0 Then
                    Dim curVertex1 = model.NodeCoordinatesDisplay(edge.NodeId1)
                    Dim curVertex2 = model.NodeCoordinatesDisplay(edge.NodeId2)
                    ElementFacesForRendering.ThickLine(
                                       curVertex1.ToVector3, curVertex2.ToVector3, verts, display,
                                       lineColor, lineColor, thickness, 1.0)
                End If
                If edge.NodeIdMid > 0 Then
                    Dim curVertex1 = model.NodeCoordinatesDisplay(edge.NodeId1).ToVector3
                    Dim curVertex3 = model.NodeCoordinatesDisplay(edge.NodeIdMid).ToVector3
                    Dim curVertex2 = model.NodeCoordinatesDisplay(edge.NodeId2).ToVector3

                    ElementFacesForRendering.ThickLine(
                                       curVertex1, curVertex3, verts, display,
                                       lineColor, lineColor, thickness, 1.0)
                    ElementFacesForRendering.ThickLine(
                                       curVertex3, curVertex2, verts, display,
                                       lineColor, lineColor, thickness, 1.0)
                End If
            End If
        Next

        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, verts.ToArray(), True)

    End Function

    ''' <summary>
    ''' The count includes hidden edges and any edge stored once per adjacent face.
    ''' </summary>
    Public Function Count() As Integer
        Return ModelEdges.Count
    End Function
End Class
