''' <summary>
''' Finds the element that holds a global point, and the point's natural coordinates (r, s, t) in
''' it. Volume elements are searched in 3D. Flat elements are searched in the XY plane, for 2D
''' models, and only when they lie in the point's Z plane. Line elements are never found.
''' </summary>
Friend Class GlobalToElementCoordinates
    Private ReadOnly Mesh As MeshClass
    Private ReadOnly BoundingBoxes() As AxisAlignedBoundingBox

    ''' <summary>The element found by the last successful Find.</summary>
    Public ElemId As Integer
    ''' <summary>Natural coordinates (r, s, t) of the last found point, held as X, Y and Z.</summary>
    Public ElementCoordinates As VectorDouble

    ' Newton steps stop when the change in natural coordinates is below this.
    Private Const Tolerance As Double = 0.000000001
    Private Const MaxIterations As Integer = 50
    ' A point may lie this far outside the natural domain and still count as inside, so points on
    ' a shared face are found in one of its elements.
    Private Const InsideTolerance As Double = 0.000001

    ''' <summary>
    ''' boundingBoxes is indexed by element id, as ModelData.AABBs gives it.
    ''' </summary>
    Public Sub New(mesh As MeshClass, boundingBoxes() As AxisAlignedBoundingBox)
        Me.Mesh = mesh
        Me.BoundingBoxes = boundingBoxes
    End Sub

    ''' <summary>
    ''' True when an element holds the point; ElemId and ElementCoordinates then describe it.
    ''' </summary>
    Public Function Find(point As VectorDouble) As Boolean
        For elemId As Integer = 1 To Mesh.NumberOfElements
            ' Elements whose box does not hold the point are skipped without the Newton search.
            If BoundingBoxes IsNot Nothing AndAlso elemId <= BoundingBoxes.GetUpperBound(0) AndAlso BoundingBoxes(elemId).Exists Then
                If Not BoundingBoxes(elemId).ContainsPoint(point) Then Continue For
            End If
            Dim natural As VectorDouble
            If TryElement(elemId, point, natural) Then
                Me.ElemId = elemId
                Me.ElementCoordinates = natural
                Return True
            End If
        Next
        Return False
    End Function

    Private Function TryElement(elemId As Integer, point As VectorDouble, ByRef natural As VectorDouble) As Boolean
        Dim element As New ElementWrapper(Mesh, elemId, Nothing)
        Dim shape As ShapeType = element.Shape
        Dim numNodes As Integer = element.Etype
        Dim threeD As Boolean = element.IsVolume
        If Not threeD And Not element.IsFlat Then Return False

        Dim coordinates(numNodes) As VectorDouble
        For nodeNo = 1 To numNodes
            coordinates(nodeNo) = element.GetCoordinatesNonDeformed(nodeNo, Nothing)
        Next
        If Not threeD Then
            ' A flat element is only searched where it lies in the point's Z plane.
            For nodeNo = 1 To numNodes
                If Math.Abs(coordinates(nodeNo).Z - point.Z) > InsideTolerance * (1 + Math.Abs(point.Z)) Then Return False
            Next
        End If

        ' Start at the mean of the node positions in natural coordinates.
        Dim r, s, t As Double
        For nodeNo = 1 To numNodes
            r += ElementWrapper.Node_R(shape, nodeNo)
            s += ElementWrapper.Node_S(shape, nodeNo)
            If threeD Then t += ElementWrapper.Node_T(shape, nodeNo)
        Next
        r /= numNodes : s /= numNodes : t /= numNodes

        Dim N(numNodes), dR(numNodes), dS(numNodes), dT(numNodes) As Double
        Dim converged As Boolean = False
        For iteration = 1 To MaxIterations
            ElementWrapper.ShapeFunctions(r, s, t, N, shape)
            If threeD Then
                ElementWrapper.ShapeFunctionDerivatives(r, s, t, dR, dS, dT, shape)
            Else
                ElementWrapper.ShapeFunctionDerivatives(r, s, 0, dR, dS, Nothing, shape)
            End If
            ' Residual and Jacobian of x(r, s, t) - point.
            Dim fx, fy, fz As Double
            Dim j As New LittleMatrix(If(threeD, 3, 2), If(threeD, 3, 2))
            fx = -point.X : fy = -point.Y : fz = -point.Z
            For nodeNo = 1 To numNodes
                Dim c = coordinates(nodeNo)
                fx += N(nodeNo) * c.X
                fy += N(nodeNo) * c.Y
                fz += N(nodeNo) * c.Z
                j(1, 1) += dR(nodeNo) * c.X : j(1, 2) += dS(nodeNo) * c.X
                j(2, 1) += dR(nodeNo) * c.Y : j(2, 2) += dS(nodeNo) * c.Y
                If threeD Then
                    j(1, 3) += dT(nodeNo) * c.X
                    j(2, 3) += dT(nodeNo) * c.Y
                    j(3, 1) += dR(nodeNo) * c.Z : j(3, 2) += dS(nodeNo) * c.Z : j(3, 3) += dT(nodeNo) * c.Z
                End If
            Next
            Dim inverse As LittleMatrix = j.Inverse(False, False)
            If inverse Is Nothing Then Return False
            Dim deltaR, deltaS, deltaT As Double
            If threeD Then
                deltaR = inverse(1, 1) * fx + inverse(1, 2) * fy + inverse(1, 3) * fz
                deltaS = inverse(2, 1) * fx + inverse(2, 2) * fy + inverse(2, 3) * fz
                deltaT = inverse(3, 1) * fx + inverse(3, 2) * fy + inverse(3, 3) * fz
            Else
                deltaR = inverse(1, 1) * fx + inverse(1, 2) * fy
                deltaS = inverse(2, 1) * fx + inverse(2, 2) * fy
            End If
            If Double.IsNaN(deltaR) OrElse Double.IsNaN(deltaS) OrElse Double.IsNaN(deltaT) Then Return False
            r -= deltaR : s -= deltaS : t -= deltaT
            ' Far outside the element the map need not be invertible; give up.
            If Math.Abs(r) > 10 OrElse Math.Abs(s) > 10 OrElse Math.Abs(t) > 10 Then Return False
            If Math.Abs(deltaR) + Math.Abs(deltaS) + Math.Abs(deltaT) < Tolerance Then
                converged = True
                Exit For
            End If
        Next
        If Not converged Then Return False

        ' Inside when every shape function of the linear equivalent shape is not negative.
        Dim linearShape As ShapeType = ElementWrapper.LinearEquiv(shape)
        Dim linearN(ElementImplementation.EType(linearShape)) As Double
        ElementWrapper.ShapeFunctions(r, s, If(threeD, t, 0), linearN, linearShape)
        For nodeNo = 1 To ElementImplementation.EType(linearShape)
            If linearN(nodeNo) < -InsideTolerance Then Return False
        Next
        natural = New VectorDouble(r, s, If(threeD, t, 0))
        Return True
    End Function
End Class
