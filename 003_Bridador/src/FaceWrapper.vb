Friend Class FaceWrapper
    Private ReadOnly _FaceId As Integer
    Public ReadOnly Element As ElementWrapper
    Private _Shape As FaceShapeType
    Public ReadOnly NumFaceNodes As Integer

    Public Sub New(model As ModelData, faceId As AFace)
        Me.New(model.Element(faceId.ElemID), faceId.FaceID)
    End Sub
    Public Sub New(element As ElementWrapper, faceId As Integer)
        _FaceId = faceId
        Me.Element = element
        ' This count is fixed at construction and Shape is cached on first use, so later changes
        ' to the element's faces are not seen.
        Me.NumFaceNodes = element.NumFaceNodes(_FaceId)
    End Sub

    ''' <param name="faceNodeId">1 to N, where N is the number of nodes for the face</param>
    Public Function Coordinates(faceNodeId As Integer, Optional forDisplay As Boolean = True) As VectorDouble
        Dim localNodeId = LocalNode(faceNodeId)
        If forDisplay Then
            Return Element.GetCoordinatesForDisplay(localNodeId, Nothing)
        Else
            Return Element.GetCoordinatesNonDeformed(localNodeId, Nothing)
        End If
    End Function

    Public Function GetAllCoordinates() As VectorDouble()
        ' The array is sized NumFaceNodes + 1 so that face node i sits at index i, with index 0
        ' left Nothing. For example, a Quad8 face gets 9 slots.
        Dim result(NumFaceNodes) As VectorDouble
        For i = 1 To NumFaceNodes
            ' Always uses undeformed coordinates, unlike Coordinates, which defaults to display
            ' coordinates.
            result(i) = Element.GetCoordinatesNonDeformed(LocalNode(i), Nothing)
        Next
        Return result
    End Function

    ''' <summary>(The global node coords arrays are indexed 1 to n for a face with n nodes.)</summary>
    Public Function CoordinatesFromLocalNodeCoordinates(localNodeCoordinates() As VectorDouble) As VectorDouble()
        If localNodeCoordinates Is Nothing Then Return Nothing
        Dim result(NumFaceNodes) As VectorDouble
        For nd = 1 To NumFaceNodes
            ' The input is indexed by element node and the output by face node.
            result(nd) = localNodeCoordinates(LocalNode(nd))
        Next
        Return result
    End Function

    ''' <param name="faceNodeId">1 to N, where N is the number of nodes for the face</param>
    Public Function NodeId(faceNodeId As Integer) As Integer
        Return Element(LocalNode(faceNodeId))
    End Function

    ''' <summary>
    ''' Returns the model global node ids in order from the first node to the last node for this face. 0-based array.
    ''' </summary>
    Public Function NodeIds0() As Integer()
        Dim result(NumFaceNodes - 1) As Integer
        For nd = 1 To NumFaceNodes
            result(nd - 1) = NodeId(nd)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns the model global node ids in order from the first node to the last node for this face. 1-based array.
    ''' </summary>
    Public Function NodeIds1() As Integer()
        ' Index 0 stays 0, and face node i is at index i.
        Dim result(NumFaceNodes) As Integer
        For nd = 1 To NumFaceNodes
            result(nd) = NodeId(nd)
        Next
        Return result
    End Function

    Public ReadOnly Property FaceId As Integer
        Get
            Return _FaceId
        End Get
    End Property

    ''' <summary>
    ''' Returns False for mechanical faces only on elements with mechanics whose material reports
    ''' IsSpring6DofSpringDamperGap. Thermal faces return False only on fluid-network elements, and
    ''' DC current faces only on resistors. 2D Helmholtz faces count only from face id 5 up, 3D
    ''' Helmholtz faces always count, and any other analysis type throws.
    ''' </summary>
    Public Function ShouldHaveArea(analysisType As AnalysisTypeType) As Boolean
        If ModelData.IsMechanical(analysisType) Then
            If Not Element.HasMechanics() OrElse Not Element.MaterialNeverNone.IsSpring6DofSpringDamperGap Then
                Return True
            End If
        ElseIf analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D Then
            If Not Element.IsFluidNetwork() Then
                Return True
            End If
        ElseIf analysisType = AnalysisTypeType.DCCurrent3D Then
            If Element.MaterialNeverNone.EMType <> MaterialTypeType.Resistor Then
                Return True
            End If
        ElseIf analysisType = AnalysisTypeType.HelmholtzAcoustic2D Then
            If Me.FaceId >= 5 Then Return True
        ElseIf analysisType = AnalysisTypeType.HelmholtzAcoustic3D Then
            Return True
        Else
            Throw New Exception("E087132")
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the normal based on all of the node coordinates (not just the corner nodes).
    ''' For flat elements, this function returns (X, Y, Z) = (0, 0, A) if the normal is [0, 0, A].
    ''' For a curved element, the curved face will be interpolated.
    ''' On a curved face, the result can be inaccurate if R or S is close to -1.
    ''' Example: for FaceId = 3, if R is 0.1 then maybe don't use this.
    ''' </summary>
    Public Function AreaNormalAtPoint(R As Double, S As Double, faceNodecoordinates() As VectorDouble) As VectorDouble
        ' Ten slots hold values for face nodes 1 to 9; slot 0 is unused.
        Dim Nr(9) As Double
        Dim Ns(9) As Double
        ShapeFunctionDerivatives(R, S, Nr, Ns)
        Dim u = New VectorDouble()
        Dim v = New VectorDouble()

        ' faceNodecoordinates is indexed by face node from 1 to NumFaceNodes, as GetAllCoordinates
        ' returns it, not by element node.
        For nd = 1 To NumFaceNodes
            u = u.Plus(faceNodecoordinates(nd).Times(Nr(nd)))
            v = v.Plus(faceNodecoordinates(nd).Times(Ns(nd)))
        Next

        ' Neither tangent is normalized, so the result's length is the area per unit of R and S at
        ' this point, not 1.
        Return u.Cross(v)
    End Function

    Public Function AreaNormalApprox(coords() As VectorDouble) As VectorDouble
        Dim area As New VectorDouble()
        Select Case Element.Shape
            ' For a line element, face 1 is the line itself and gets the in-plane perpendicular
            ' (n.Y, -n.X, 0) of the chord. For example, a chord of (2, 0, 0) gives (0, -2, 0).
            ' Faces 2 and 3 get vectors along the line, and any other face id leaves area at its
            ' initial value.
            Case ShapeType.LINE2
                Dim n = coords(2).Minus(coords(1))
                If FaceId = 1 Then
                    'node 1
                    area.X = n.Y
                    area.Y = -n.X
                    area.Z = 0
                ElseIf FaceId = 2 Then
                    'node 2
                    area = n.Times(-1)
                ElseIf FaceId = 3 Then
                    'node 3
                    area = n
                End If
            ' Here the chord runs from node 1 to node 3, while the end faces measure from node 2.
            Case ShapeType.LINE3
                Dim n As VectorDouble
                If FaceId = 1 Then
                    'node 1
                    n = coords(3).Minus(coords(1))
                    area.X = n.Y
                    area.Y = -n.X
                    area.Z = 0
                ElseIf FaceId = 2 Then
                    'node 2
                    area = coords(1).Minus(coords(2))
                ElseIf FaceId = 3 Then
                    'node 3
                    area = coords(3).Minus(coords(2))
                End If
            Case Else
                Dim u, v As VectorDouble

                Select Case Me.Shape
                    Case FaceShapeType.Line2, FaceShapeType.Line3
                        ' This returns the unit normal from NormalAtMiddle, so its length does not
                        ' follow the edge length.
                        Return NormalAtMiddle(coords)

                    ' Half the cross product of two edges from corner 1 is the triangle's vector
                    ' area. Tri6 midside nodes are ignored, so a curved face is approximated.
                    Case FaceShapeType.Tri3, FaceShapeType.Tri6
                        u = coords(Element.FaceCornerNode(2, FaceId)).Minus(coords(Element.FaceCornerNode(1, FaceId)))
                        v = coords(Element.FaceCornerNode(3, FaceId)).Minus(coords(Element.FaceCornerNode(1, FaceId)))
                        area = u.Cross(v).Times(0.5)

                    ' Half the cross product of the two diagonals is the vector area of a
                    ' straight-edged quadrilateral, warped or not; midside nodes are ignored.
                    ' Example: unit-square corners give diagonals (1, 1, 0) and (-1, 1, 0), a
                    ' cross product of (0, 0, 2), and an area of 1.
                    Case FaceShapeType.Quad4, FaceShapeType.Quad8
                        u = coords(Element.FaceCornerNode(3, FaceId)).Minus(coords(Element.FaceCornerNode(1, FaceId)))
                        v = coords(Element.FaceCornerNode(4, FaceId)).Minus(coords(Element.FaceCornerNode(2, FaceId)))
                        area = u.Cross(v).Times(0.5)

                End Select
        End Select
        Return area
    End Function

    Public Function NormalApprox(Optional deformedCoordinates() As VectorDouble = Nothing) As VectorDouble
        If deformedCoordinates Is Nothing Then
            deformedCoordinates = Element.GetAllCoordinatesForDisplay(Nothing)
        End If
        Return AreaNormalApprox(deformedCoordinates).Normalized
    End Function

    ''' <summary>
    ''' The pose reaches only non-2D faces; 2D faces always use display coordinates.
    ''' </summary>
    Public Function AreaApprox(pose As ElementPose) As Double
        If Is2D() Then
            Return AreaNormalApprox(Element.GetAllCoordinatesForDisplay(Nothing)).Magnitude
        Else
            Return Element.AreaOfFace(FaceId, pose, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Face centres are (0.5, 0) for lines, (1/3, 1/3) for triangles and (0.5, 0.5) for quads,
    ''' matching MidpointRorS. Any other shape returns Nothing.
    ''' </summary>
    Public Function NormalAtMiddle(Optional elementNodeCoordinates() As VectorDouble = Nothing) As VectorDouble
        Select Case Me.Shape
            Case FaceShapeType.Point
                Return NormalAtPoint(0, 0, elementNodeCoordinates)
            Case FaceShapeType.Line2, FaceShapeType.Line3
                Return NormalAtPoint(0.5, 0, elementNodeCoordinates)
            Case FaceShapeType.Tri3, FaceShapeType.Tri6
                Return NormalAtPoint(1.0 / 3, 1.0 / 3, elementNodeCoordinates)
            Case FaceShapeType.Quad4, FaceShapeType.Quad8
                Return NormalAtPoint(0.5, 0.5, elementNodeCoordinates)
        End Select
    End Function

    ''' <summary>
    ''' Returns the normal to this face approximated using the node coordinates on this face
    ''' (not using all of the node coords on the element)
    ''' </summary>
    Public Function NormalAtPoint(R As Double, S As Double, Optional localNodeCoordinates() As VectorDouble = Nothing) As VectorDouble
        ' Defaults to undeformed coordinates indexed by element node, whereas NormalApprox
        ' defaults to display coordinates.
        localNodeCoordinates = If(localNodeCoordinates, Element.GetAllCoordinatesNonDeformed(Nothing))
        Dim normal As VectorDouble
        Dim Nr(9) As Double
        Dim Ns(9) As Double
        If Shape() = FaceShapeType.Tri3 Or Shape() = FaceShapeType.Tri6 Or
           Shape() = FaceShapeType.Quad4 Or Shape() = FaceShapeType.Quad8 Then

            ShapeFunctionDerivatives(R, S, Nr, Ns)

            Dim u, v As VectorDouble
            For fnode = 1 To NumFaceNodes
                Dim nd = Element.FaceAnyNode(fnode, FaceId)
                u = u.Plus(localNodeCoordinates(nd).Times(Nr(fnode)))
                v = v.Plus(localNodeCoordinates(nd).Times(Ns(fnode)))
            Next

            normal = u.Cross(v)
        ElseIf Element.IsFlat AndAlso (Shape() = FaceShapeType.Line2 Or Shape() = FaceShapeType.Line3) Then
            Dim dudr, dvds As Double
            ' Each face id picks the element edge that the face parameter R runs along. For
            ' example, face 2 of a triangle at R = 0.5 maps to (0.5, 0.5), the middle of the r + s
            ' = 1 edge.
            Select Case Element.Shape
                Case ShapeType.TRI3, ShapeType.TRI6
                    Select Case FaceId
                        Case 1
                            dudr = R
                            dvds = 0
                        Case 2
                            dudr = 1 - R
                            dvds = R
                        Case 3
                            dudr = 0
                            dvds = 1 - R
                    End Select
                Case ShapeType.QUAD4, ShapeType.QUAD8
                    Select Case FaceId
                        Case 1
                            dudr = R
                            dvds = 0
                        Case 2
                            dudr = 1
                            dvds = R
                        Case 3
                            dudr = 1 - R
                            dvds = 1
                        Case 4
                            dudr = 0
                            dvds = 1 - R
                    End Select
            End Select

            ' The derivatives are evaluated at the element point (dudr, dvds) chosen above.
            Element.ShapeFunctionDerivatives(dudr, dvds, 0.0, Nr, Ns, Nothing)

            Dim u, v As VectorDouble
            ' This sums over all of the element's nodes, not just the face's, because these
            ' derivatives belong to the element's shape functions.
            For fnode = 1 To Element.Etype
                u = u.Plus(localNodeCoordinates(fnode).Times(Nr(fnode)))
                v = v.Plus(localNodeCoordinates(fnode).Times(Ns(fnode)))
            Next

            normal = u.Cross(v)
            u = Nothing
            v = Nothing

            ' Nr is reused for the face's own derivative along R, and NS is not needed.
            ShapeFunctionDerivatives(R, 0, Nr, Nothing)

            Dim Tangent As New VectorDouble
            For fnode = 1 To NumFaceNodes
                Tangent = Tangent.Plus(localNodeCoordinates(LocalNode(fnode)).Times(Nr(fnode)))
            Next
            ' The order Tangent x plane normal sets which side of the edge the normal points to;
            ' swapping the operands flips it.
            normal = Tangent.Cross(normal)
        ElseIf Shape() = FaceShapeType.Point Then
            Dim mapToFace As Double
            Select Case FaceId
                Case 2
                    mapToFace = 0
                Case 3
                    mapToFace = 1
            End Select

            Element.ShapeFunctionDerivatives(mapToFace, 0, 0.0, Nr, Nothing, Nothing)
            For fnode = 1 To Element.Etype
                If FaceId = 2 Then
                    normal = normal.Plus(localNodeCoordinates(fnode).Times(-Nr(fnode)))
                ElseIf FaceId = 3 Then
                    normal = normal.Plus(localNodeCoordinates(fnode).Times(Nr(fnode)))
                End If
            Next
        End If

        ' Every branch ends here, so the result is a unit vector; a shape matched by no branch
        ' normalizes an unset vector.
        normal.Normalize()
        Return normal
    End Function

    ''' <summary>
    ''' Returns the approximate tangent at at A specified location on this face. Returns the appropriate face tangent at the specified coordinates.
    ''' Beware of API changes.
    ''' </summary>
    ''' <param name="R">The local dimensionless coordinate [-1 to 1].</param>
    ''' <param name="coordinates">The nodal coordinates [Enod][NumDim].</param>
    Public Function TangentAtPoint(R As Double, coordinates() As VectorDouble) As VectorDouble
        Dim Nr(9) As Double
        Dim SecondOut() As Double = Nothing

        Dim Tangent = New VectorDouble()
        ' Only line faces get a tangent, summed over all element nodes; for any other shape the
        ' unset vector is normalized.
        If Shape() = FaceShapeType.Line2 Or Shape() = FaceShapeType.Line3 Then

            Element.ShapeFunctionDerivatives(R, 0, 0, Nr, SecondOut, Nothing)

            For fnode = 1 To Element.Etype
                Tangent = Tangent.Plus(coordinates(fnode).Times(Nr(fnode)))
            Next

        End If

        ' R = 0.5 gives the same tangent
        ' no matter which face is chosen
        If R < 0.5 Then
            ' This makes the tangent at either half point toward the nearer end of the face.
            Tangent = Tangent.Times(-1)
        End If

        Return Tangent.Normalized()
    End Function

    ''' <param name="S">(0 for a line)</param>
    ''' <param name="forDisplay">Whether displaced coordinates are used.</param>
    Public Function TransformRStoXYZ(R As Double, S As Double, forDisplay As Boolean) As VectorDouble
        ' NV is indexed by face node, so position is the sum of N_i times the coordinates of face
        ' node i.
        Dim NV = ShapeFunctions(R, S)


        Dim position As New VectorDouble()
        For fnode = 1 To NumFaceNodes
            position = position.Plus(Coordinates(fnode, forDisplay).Times(NV(fnode)))
        Next

        Return position
    End Function

    ''' <summary>
    ''' Line and point faces have no value here and throw.
    ''' </summary>
    Public Function MidpointRorS() As Double
        Select Case Shape()
            Case FaceShapeType.Tri3, FaceShapeType.Tri6
                Return 1 / 3
            Case FaceShapeType.Quad4, FaceShapeType.Quad8
                Return 1 / 2
            Case Else
                Throw New Exception("E067812")
        End Select
    End Function

    Public Function Shape() As FaceShapeType
        ' The enum value 0 also marks the shape as not yet looked up, so a face whose shape has
        ' that value is fetched from the element on every call.
        If _Shape = Nothing Then
            _Shape = Element.FaceShape(FaceId)
        End If
        Return _Shape
    End Function

    Public Function Is1D() As Boolean
        Return Shape() = FaceShapeType.Line2 Or Shape() = FaceShapeType.Line3
    End Function
    Public Function Is2D() As Boolean
        Return Shape() = FaceShapeType.Tri3 Or Shape() = FaceShapeType.Tri6 Or Shape() = FaceShapeType.Quad4 Or Shape() = FaceShapeType.Quad8
    End Function

    ''' <summary>
    ''' Catch-all for use of shape functions that are not face-specific.
    ''' </summary>
    Public Function FaceShapeAsElementShape() As ShapeType
        Select Case Shape()
            Case FaceShapeType.Line2
                Return ShapeType.LINE2
            Case FaceShapeType.Line3
                Return ShapeType.LINE3
            Case FaceShapeType.Tri3
                Return ShapeType.TRI3
            Case FaceShapeType.Tri6
                Return ShapeType.TRI6
            Case FaceShapeType.Quad4
                Return ShapeType.QUAD4
            Case FaceShapeType.Quad8
                Return ShapeType.QUAD8
        End Select
    End Function

    Public Function ShapeFunctions(R As Double, S As Double) As Double()
        Dim result(9) As Double
        ElementWrapper.ShapeFunctions(R, S, 0, result, FaceShapeAsElementShape)
        Return result
    End Function
    Public Sub ShapeFunctionDerivatives(R As Double, S As Double, NR() As Double, NS() As Double)
        ElementWrapper.ShapeFunctionDerivatives(R, S, 0, NR, NS, Nothing, FaceShapeAsElementShape)

        Return
    End Sub
    ''' <param name="FaceNodeId">1 to N, where N is the number of nodes for the face</param>
    Public Function Node_R(FaceNodeId As Integer) As Double
        If Shape() = FaceShapeType.Point Then
            Return 0
        End If
        Return ElementWrapper.Node_R(FaceShapeAsElementShape, FaceNodeId)
    End Function
    ''' <param name="FaceNodeId">1 to N, where N is the number of nodes for the face</param>
    Public Function Node_S(FaceNodeId As Integer) As Double
        If Shape() = FaceShapeType.Point Then
            Return 0
        End If
        Return ElementWrapper.Node_S(FaceShapeAsElementShape, FaceNodeId)
    End Function

    ''' <param name="cornerNode">1 or 2 if line, 1 or 2 or 3 if tri, 1 or 2 or 3 or 4 if quad</param>
    ''' <returns>The face node id corresponding to the specified corner node.</returns>
    Public Function FaceNodeFromCornerNode(cornerNode As Integer) As Integer
        Select Case Shape()
            Case FaceShapeType.Point
                Return cornerNode
            Case FaceShapeType.Line2
                Return cornerNode
            Case FaceShapeType.Line3
                Select Case cornerNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 5
                    Case 4
                        Return 7
                End Select
            Case FaceShapeType.Tri3
                Return cornerNode
            Case FaceShapeType.Tri6
                Select Case cornerNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 5
                    Case 4
                        Return 7
                End Select
            Case FaceShapeType.Quad4
                Return cornerNode
            Case FaceShapeType.Quad8
                Select Case cornerNode
                    Case 1
                        Return 1
                    Case 2
                        Return 3
                    Case 3
                        Return 5
                    Case 4
                        Return 7
                End Select
        End Select
    End Function

    ''' <returns>The face node id that uses the specified local node id.</returns>
    Public Function FaceNodeFromLocalNode(localNode As Integer) As Integer
        For i As Integer = 1 To NumFaceNodes
            If Me.LocalNode(i) = localNode Then Return i
        Next
        ' Returns 0 when no face node uses that local node, since face node ids start at 1.
        Return Nothing
    End Function

    Public Function Visible() As Boolean
        Return Element.Visible()
    End Function

    Public Function HasLocalNode(localNode As Integer) As Boolean
        For i As Integer = 1 To NumFaceNodes
            If Me.LocalNode(i) = localNode Then Return True
        Next
        Return False
    End Function

    ''' <summary>The element-wide node id (in index0) for the given face node id (in index1).</summary>
    Public Function LocalNode(faceNodeId As Integer) As Integer
        Return Element.FaceAnyNode(faceNodeId, FaceId)
    End Function

    ''' <summary>The face node id (in index1) for the given model global node id.</summary>
    Public Function FaceNodeFromGlobal(nodeId As Integer) As Integer
        For lnodeId As Integer = 1 To NumFaceNodes
            If Element.Nodes(LocalNode(lnodeId)) = nodeId Then Return lnodeId
        Next
        ' Returns 0 when the global node is not on this face; otherwise the first matching face
        ' node wins.
        Return 0
    End Function
End Class
