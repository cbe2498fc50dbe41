Option Explicit On
Option Strict On

''' <summary>
''' Collects per-component extrema of a field variable over nodes, elements and the interior and
''' edges of quadratic element faces; faces are gathered once on first use and reused for every
''' variable.
''' </summary>
Friend Class ExtremaFinder

    '' @Property ExtremaFinder For finding the max and min values of a field variable on the faces of elements.

    Private FacesToUse As List(Of FaceWrapper)
    Private ReadOnly Model As ModelData
    Private ReadOnly ElemIds As IEnumerable(Of Integer)
    Private ReadOnly FaceIds As IEnumerable(Of AFace)
    ''' <summary>
    ''' Coefficient tables are 1-based, and index 0 is an unused 0. Each derivative is CoeffR*r +
    ''' Constant; for Line3 node 1 gives -3+4r, the derivative of (1-r)(1-2r).
    ''' </summary>
    Private Shared ReadOnly dNdRCoeffR_Line3() As Double = {0, 4, -8, 4}, dNdRConstant_Line3() As Double = {0, -3, 4, -1}
    ''' <summary>
    ''' Tri6 first derivatives are CoeffR*r + CoeffS*s + Constant. dNdRCoeffS and dNdSCoeffR hold
    ''' the same numbers, so the matrix built from them is symmetric.
    ''' </summary>
    Public Shared ReadOnly dNdRCoeffR_Tri6() As Double = {0, 4, -8, 4, 0, 0, 0}, dNdRCoeffS_Tri6() As Double = {0, 4, -4, 0, 4, 0, -4}, dNdRConstant_Tri6() As Double = {0, -3, 4, -1, 0, 0, 0}
    Public Shared ReadOnly dNdSCoeffR_Tri6() As Double = {0, 4, -4, 0, 4, 0, -4}, dNdSCoeffS_Tri6() As Double = {0, 4, 0, 0, 0, 4, -8}, dNdSConstant_Tri6() As Double = {0, -3, 0, 0, 0, -1, 4}
    ''' <summary>
    ''' Quad8 second derivatives in R and S on 0..1. Each is linear in R and S, so the Hessian must
    ''' be rebuilt at every Newton step.
    ''' </summary>
    Private Shared ReadOnly d2NdRdRCoeffS_Quad8() As Double = {0, -4, 8, -4, 0, 4, -8, 4, 0}, d2NdRdRConstant_Quad8() As Double = {0, 4, -8, 4, 0, 0, 0, 0, 0}
    Private Shared ReadOnly d2NdRdSCoeffR_Quad8() As Double = {0, -4, 8, -4, 0, 4, -8, 4, 0}, d2NdRdSCoeffS_Quad8() As Double = {0, -4, 0, 4, -8, 4, 0, -4, 8}, d2NdRdSConstant_Quad8() As Double = {0, 5, -4, -1, 4, -3, 4, -1, -4}

    ''' <summary>
    ''' The S-derivative tables are read from the R tables at the node mirrored across r = s, which
    ''' avoids storing a second copy.
    ''' </summary>
    Private Shared ReadOnly Property d2NdSdSCoeffR_Quad8(faceNode As Integer) As Double
        Get
            Return d2NdRdRCoeffS_Quad8(SwapRSNodes(faceNode))
        End Get
    End Property
    Private Shared ReadOnly Property d2NdSdSConstant_Quad8(faceNode As Integer) As Double
        Get
            Return d2NdRdRConstant_Quad8(SwapRSNodes(faceNode))
        End Get
    End Property
    Private Shared ReadOnly Property d2NdSdRCoeffS_Quad8(faceNode As Integer) As Double
        Get
            Return d2NdRdSCoeffR_Quad8(SwapRSNodes(faceNode))
        End Get
    End Property
    Private Shared ReadOnly Property d2NdSdRCoeffR_Quad8(faceNode As Integer) As Double
        Get
            Return d2NdRdSCoeffS_Quad8(SwapRSNodes(faceNode))
        End Get
    End Property
    Private Shared ReadOnly Property d2NdSdRConstant_Quad8(faceNode As Integer) As Double
        Get
            Return d2NdRdSConstant_Quad8(SwapRSNodes(faceNode))
        End Get
    End Property

    ''' <summary>
    ''' Maps a Quad8 face node to its mirror when r and s are swapped: 2↔8, 3↔7, 4↔6, and 1 and 5
    ''' map to themselves. This assumes node 1 is at (0,0), 3 at (1,0), 5 at (1,1) and 7 at (0,1),
    ''' which matches the edge mapping in FindInFaces.
    ''' </summary>
    Private Shared Function SwapRSNodes(ByVal faceNode As Integer) As Integer
        Return (9 - faceNode) Mod 8 + 1
    End Function
    Public Sub New(model As ModelData, elemIds As IEnumerable(Of Integer))
        Me.Model = model
        Me.ElemIds = elemIds
    End Sub

    Public Sub New(model As ModelData, faceIds As IEnumerable(Of AFace))
        Me.Model = model
        Me.FaceIds = faceIds
    End Sub

    ''' <summary>
    ''' Builds FacesToUse only once. Element ids win over face ids, and the method throws when the
    ''' object was built with neither.
    ''' </summary>
    Public Sub InitializeLazy()
        If FacesToUse Is Nothing Then
            Dim listOfFaces As New List(Of AFace)
            If ElemIds IsNot Nothing Then
                For Each elemId In ElemIds
                    Dim e = Model.Element(elemId)
                    For Each faceId In e.FaceIDs
                        listOfFaces.Add(New AFace(elemId, faceId))
                    Next
                Next
            ElseIf FaceIds IsNot Nothing Then
                For Each F In FaceIds
                    listOfFaces.Add(F)
                Next
            Else
                Throw New Exception("E032343")
            End If
            FacesToUse = New List(Of FaceWrapper)
            For Each facesId In listOfFaces
                Dim elem = Model.Element(facesId.ElemID)

                If (elem.IsFlat() AndAlso facesId.FaceID = 5) OrElse Model.Mesh.AdjacentFaces(facesId, False).Count = 0 Then 'except for linear hexes where only faces 5 have to be done since these face values can be extrapolated to the other faces, this is  really only necessary 1) to speed up the evaluation 2) to account for the flat faces of prisms and pyramids having collapsed edges that cannot be extrapolated from neighbors.
                    Dim theFace = elem.Face(facesId.FaceID)
                    ' Only quadratic face shapes are kept, so FindInFaces never sees any other
                    ' shape.
                    If theFace.Shape <> FaceShapeType.Line3 AndAlso theFace.Shape <> FaceShapeType.Tri6 AndAlso theFace.Shape <> FaceShapeType.Quad8 Then Continue For
                    FacesToUse.Add(theFace)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the model passed in, because the parameter hides the field of the same name. Returns
    ''' without adding anything once MaxAndMin is Finished.
    ''' </summary>
    Public Sub FindNodeValues(fieldVariable As NodeFieldVariable, model As ModelData)
        If fieldVariable.MaxAndMin.Finished Then Exit Sub

        Dim numNodes = fieldVariable.Count
        For nodeNo = 1 To numNodes 'For all nodes whose actual values have been determined
            Dim usedAnElement = False
            ' A node shared by several elements adds its value once per element, under that
            ' element's component. A node with no elements goes to NoComponent.
            For Each elemNo In model.Mesh.ElementsConnectedToNode(nodeNo)
                usedAnElement = True
                Dim j As Integer = model.Mesh.Element(elemNo).ComponentId
                fieldVariable.MaxAndMin.AddingValue(fieldVariable.Value(nodeNo), j)
            Next

            If Not usedAnElement Then
                fieldVariable.MaxAndMin.AddingValue(fieldVariable.Value(nodeNo), MaxAndMinClass.NoComponent)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each element adds GetMaxElementNodes values, all filed under that element's component.
    ''' </summary>
    Public Sub FindElementValues(fieldVariable As ElementFieldVariable, model As ModelData)
        If fieldVariable.MaxAndMin.Finished Then Exit Sub
        Dim numElems = fieldVariable.Count
        For elemNo = 1 To numElems
            Dim j As Integer = model.Mesh.Element(elemNo).ComponentId
            Dim n = fieldVariable.GetMaxElementNodes
            For nodeNo = 1 To n
                fieldVariable.MaxAndMin.AddingValue(fieldVariable.Value(elemNo, nodeNo), j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Find the max and min on the faces for GP values of field variables. This is similar to the preprocessor face plotting, 
    ''' but with additional cases finding points within the triangles and max min for the higher order shape triangles to find 
    ''' the likely max min even though not tested in Bridador 30 yet. Also allows for faces not lying on planes. This extra 
    ''' functionality is though not used for Quad shapes yet, as it is more complex and this method does preprocessor plotting 
    ''' for the faces of higher order shapes.
    ''' </summary>
    ''' <param name="fieldVariable">The variable for which the max and min values are determined</param>
    ''' <param name="model"></param>
    Public Sub FindInFaces(fieldVariable As IFieldVariableClass, maxandmin As MaxAndMinClass, model As ModelData)
        If fieldVariable.MaxAndMin.Finished Then Exit Sub
        InitializeLazy()

        ' The bounds are read once before the loop, so extrema added during the loop do not
        ' tighten the pruning test.
        Dim maxPossible As Double = maxandmin.DataMax
        Dim minPossible As Double = maxandmin.DataMin
        For Each theFace In FacesToUse
            Dim j As Integer = model.Mesh.Element(theFace.Element.ElemId).ComponentId
            Dim v(theFace.NumFaceNodes) As Double
            Dim allValid = True, fMaxInFace As Double = Double.MinValue, fMinInFace As Double = Double.MaxValue
            For i = 1 To theFace.NumFaceNodes
                v(i) = fieldVariable(model.Mesh, theFace.Element.ElemId, theFace.LocalNode(i))
                ' A node equal to this marker still counts toward the face's range, but it stops
                ' the face from being searched for interior and edge extrema.
                If v(i) = NoValue Then allValid = False
                fMaxInFace = Math.Max(fMaxInFace, v(i))
                fMinInFace = Math.Min(fMinInFace, v(i))
            Next i

            ' A face is searched only if its nodal max is within half its nodal spread of DataMax,
            ' or its nodal min is within half of DataMin. Example: nodes 2..6 with DataMax 7 gives
            ' 6 > 7 - 2, so the face is searched.
            If (fMaxInFace > maxPossible - (fMaxInFace - fMinInFace) / 2 OrElse fMinInFace < minPossible + (fMaxInFace - fMinInFace) / 2) And allValid Then 'if it is possible that an extremum (outside the bounds) could be found on the face and all the values are valid,

                Dim a As Double = 0, b As Double = 0, c As Double = 0, bR As Double = 0, bS As Double = 0, cS As Double = 0
                Select Case theFace.Shape()
                    Case FaceShapeType.Tri6 'Tri6 faces where the shape functions transform covect between r and s

                        For i = 1 To 6
                            b += dNdRCoeffR_Tri6(i) * v(i)
                            c += dNdRCoeffS_Tri6(i) * v(i)
                            a += dNdRConstant_Tri6(i) * v(i)
                            bR += dNdSCoeffR_Tri6(i) * v(i)
                            bS += dNdSCoeffS_Tri6(i) * v(i)
                            cS += dNdSConstant_Tri6(i) * v(i)
                        Next
                        Dim valueDerivatives As New LittleMatrix(2, 2)
                        valueDerivatives(1, 1) = b
                        valueDerivatives(1, 2) = c
                        valueDerivatives(2, 1) = bR
                        valueDerivatives(2, 2) = bS

                        ' Solving grad v = 0 gives the single stationary point of the quadratic.
                        ' When Inverse returns Nothing, no interior point is added.
                        Dim invertedValueDerivatives = valueDerivatives.Inverse(False, False)
                        If invertedValueDerivatives IsNot Nothing Then 'see if the coordinates that render the partial derivatives of the vector v equal to zero are within the face's range
                            Dim exFunc = invertedValueDerivatives.TimesVector({0, -a, -cS})
                            ' Strict inequalities restrict this to the interior of the face; edges
                            ' and corners are handled elsewhere.
                            If exFunc(1) > 0 AndAlso exFunc(2) > 0 AndAlso exFunc(1) + exFunc(2) < 1 Then
                                AddExtremum(exFunc(1), exFunc(2), v, theFace, maxandmin, j)
                            End If
                        End If
                    Case FaceShapeType.Quad8
                        ' Starts at the face centre and runs a fixed three Newton steps with no
                        ' convergence test. The result counts only if it lands strictly inside the
                        ' unit square.
                        Dim QuadFaceCoeffs As Double() = {0, 0.5, 0.5}
                        Const numIterations = 3
                        For i As Integer = 1 To numIterations
                            QuadFaceCoeffs = NewtonIterationQuad8(QuadFaceCoeffs(1), QuadFaceCoeffs(2), v, theFace)
                        Next

                        If QuadFaceCoeffs(1) > 0 AndAlso QuadFaceCoeffs(1) < 1 AndAlso QuadFaceCoeffs(2) > 0 AndAlso QuadFaceCoeffs(2) < 1 Then
                            AddExtremum(QuadFaceCoeffs(1), QuadFaceCoeffs(2), v, theFace, maxandmin, j)
                        End If

                End Select

                'Check along the edges
                For edgeNo = 1 To theFace.NumFaceNodes \ 2 '!!! Slow this is doing this for each field variable
                    a = 0 : b = 0
                    For constantCoeffs = 1 To 3
                        ' Walks the perimeter in corner-mid-corner triples and wraps back to node
                        ' 1. For example, Tri6 edge 3 uses nodes 5, 6, 1 and Quad8 edge 4 uses
                        ' nodes 7, 8, 1.
                        Dim nodeNo = ((edgeNo - 1) * 2 + constantCoeffs - 1) Mod Math.Min(theFace.NumFaceNodes, 8) + 1
                        b += dNdRCoeffR_Line3(constantCoeffs) * v(nodeNo)
                        a += dNdRConstant_Line3(constantCoeffs) * v(nodeNo)
                    Next
                    ' When b = 0 the edge is linear. The division then gives infinity or NaN, and
                    ' both fail the range test below.
                    Dim eRoot = -a / b
                    If eRoot > 0 AndAlso eRoot < 1 Then
                        Select Case theFace.Shape
                            Case FaceShapeType.Line3
                                AddExtremum(eRoot, 0, v, theFace, maxandmin, j)
                            Case FaceShapeType.Tri6
                                ' The edge parameter is converted to face (r, s). Edge 2 runs from
                                ' (1,0) to (0,1), and edge 3 runs from (0,1) back to (0,0).
                                Select Case edgeNo
                                    Case 1
                                        AddExtremum(eRoot, 0, v, theFace, maxandmin, j)
                                    Case 2
                                        AddExtremum(1 - eRoot, eRoot, v, theFace, maxandmin, j)
                                    Case 3
                                        AddExtremum(0, 1 - eRoot, v, theFace, maxandmin, j)
                                End Select
                            Case FaceShapeType.Quad8
                                ' Quad8 edges run anticlockwise: s=0, then r=1, then s=1 reversed,
                                ' then r=0 reversed.
                                Select Case edgeNo
                                    Case 1
                                        AddExtremum(eRoot, 0, v, theFace, maxandmin, j)
                                    Case 2
                                        AddExtremum(1, eRoot, v, theFace, maxandmin, j)
                                    Case 3
                                        AddExtremum(1 - eRoot, 1, v, theFace, maxandmin, j)
                                    Case 4
                                        AddExtremum(0, 1 - eRoot, v, theFace, maxandmin, j)
                                End Select
                        End Select
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Performs one Newton step on grad v = 0: (R,S) minus the inverse Hessian times the gradient.
    ''' A singular Hessian leaves (R,S) unchanged.
    ''' </summary>
    Private Function NewtonIterationQuad8(R As Double, S As Double, v() As Double, theFace As FaceWrapper) As Double()
        Dim valueDerivatives As New LittleMatrix(2, 2)
        For faceNode = 1 To theFace.NumFaceNodes
            valueDerivatives(1, 1) += (d2NdRdRCoeffS_Quad8(faceNode) * S + d2NdRdRConstant_Quad8(faceNode)) * v(faceNode)
            valueDerivatives(1, 2) += (d2NdRdSCoeffR_Quad8(faceNode) * R + d2NdRdSCoeffS_Quad8(faceNode) * S + d2NdRdSConstant_Quad8(faceNode)) * v(faceNode)
            valueDerivatives(2, 1) += (d2NdSdRCoeffS_Quad8(faceNode) * S + d2NdSdRCoeffR_Quad8(faceNode) * R + d2NdSdRConstant_Quad8(faceNode)) * v(faceNode)
            valueDerivatives(2, 2) += (d2NdSdSCoeffR_Quad8(faceNode) * R + d2NdSdSConstant_Quad8(faceNode)) * v(faceNode)
        Next
        ' Sized for 1-based indexing of up to eight face nodes.
        Dim dNdR(9), dNdS(9) As Double
        theFace.ShapeFunctionDerivatives(R, S, dNdR, dNdS)
        Dim dvdRes = 0.0
        For faceNode = 1 To theFace.NumFaceNodes
            dvdRes += dNdR(faceNode) * v(faceNode)
        Next
        Dim dVdSRes = 0.0
        For faceNode = 1 To theFace.NumFaceNodes
            dVdSRes += dNdS(faceNode) * v(faceNode)
        Next

        Dim invertedValueDerivatives = valueDerivatives.Inverse(False, False)
        Dim newCoords As Double()
        If invertedValueDerivatives IsNot Nothing Then
            newCoords = invertedValueDerivatives.TimesVector({0, dvdRes, dVdSRes})
        Else
            newCoords = {0.0, 0.0, 0.0}
        End If
        newCoords(1) = R - newCoords(1)
        newCoords(2) = S - newCoords(2)
        Return newCoords
    End Function

    ''' <summary>
    ''' Evaluates the interpolated field at face coordinates (R,S) and adds it under componentId.
    ''' </summary>
    Private Sub AddExtremum(ByVal R As Double, ByVal S As Double, ByVal v() As Double, ByVal theFace As FaceWrapper, ByVal maxandmin As MaxAndMinClass, ByVal componentId As Integer)
        Dim shapeFunctions() As Double = theFace.ShapeFunctions(R, S)
        Dim res = 0.0
        For i = 1 To theFace.NumFaceNodes
            res += v(i) * shapeFunctions(i)
        Next
        maxandmin.AddingValue(res, componentId)
    End Sub

End Class
