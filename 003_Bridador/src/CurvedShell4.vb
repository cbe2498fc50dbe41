''' <summary>
''' Adapts the curved shell base to four-node quadrilaterals on the square from -1 to 1, supplying
''' bilinear shape functions and their derivatives, node and face-midpoint coordinates, and the
''' strain-displacement matrix. In-layer rows come from the base interpolation at the requested
''' point. Each transverse shear row is sampled at two opposite edge midpoints and interpolated
''' linearly between them. The base transform is applied after that.
''' </summary>
Class CurvedShell4
    Inherits CurvedShell

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal nodeCoordinates() As VectorDouble)
        MyBase.New(thisElement, pose, nodeCoordinates, 0)
        ' As in the triangle, the shape check follows the base constructor.
        If (thisElement.Shape <> ShapeType.QUAD4) Then Throw New Exception("E302124")

        IntegrationPoints = IntegrationPointsQuad4Center0.GetInstance
        InLayerStrainPoints = IntegrationPointsQuad4Center0.GetInstance
        TransverseShearStrainPoints = IntegrationPointsQuad4Center0.GetInstance
    End Sub

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal forNormals As Boolean)
        MyBase.New(thisElement, forNormals)
    End Sub

#Region "B"
    Protected Overrides Function StrainDisplacementMatrix(ByVal r As Double, ByVal s As Double, ByVal t As Double, ByVal terms As StrainTerms) As LittleMatrix

        Dim B As New LittleMatrix(StrainOrder, DofsPerNode * ThisElement.Etype)

        If terms And StrainTerms.InLayer Then
            B = CovariantStrainDirectInterpolation(r, s, t, 1, 4)
        End If

        ' Rows 5 and 6 are assigned rather than added, so any values the in-layer step left there
        ' are overwritten.
        If terms And StrainTerms.Shear Then
            Dim cov2NS As LittleMatrix
            Dim cov1NR As LittleMatrix
            Dim cov2_NS As LittleMatrix
            Dim cov1_NR As LittleMatrix

            cov2NS = CovariantStrainDirectInterpolation(0, 1, 0, 5, 6)
            cov1NR = CovariantStrainDirectInterpolation(-1, 0, 0, 5, 6)
            cov2_NS = CovariantStrainDirectInterpolation(0, -1, 0, 5, 6)
            cov1_NR = CovariantStrainDirectInterpolation(1, 0, 0, 5, 6)
            For i = 1 To DofsPerNode * ThisElement.Etype
                ' Row 5 runs linearly from the r = -1 sample to the r = 1 sample; at r = 0.5 the
                ' weights are 0.75 on cov1_NR and 0.25 on cov1NR. Row 6 does the same in s between
                ' (0, -1) and (0, 1).
                B(5, i) = 1 / 2 * (1 + r) * cov1_NR(5, i) + 1 / 2 * (1 - r) * cov1NR(5, i)
                B(6, i) = 1 / 2 * (1 + s) * cov2NS(6, i) + 1 / 2 * (1 - s) * cov2_NS(6, i)
            Next
        End If

        B = TransformContravariantToLocalAndDoubleShear(B, r, s, t)

        Return B
    End Function

#End Region

    Protected Overrides Function AreaApproximate() As Double
        Return AreaApproximateQuad()
    End Function

#Region "Order of fields adjustment"
    Protected Overrides Function ReduceTemperatureOrder(ByVal elementTemperatureDiffs() As Double) As Double()
        Return ReducedTemperaturesLinear(elementTemperatureDiffs)
    End Function
#End Region

#Region "Shape functions"
    Protected Overrides Function ShapeFunctions(ByVal r As Double, ByVal s As Double) As Double()
        Dim result(ThisElement.Etype) As Double

        ' Each function is 1 at its own node and 0 at the others; for example, result(3) = 1/4 * 2
        ' * 2 = 1 at (1, 1). The four always sum to 1, and index 0 stays zero.
        result(1) = 1 / 4 * (1 - r) * (1 - s)
        result(2) = 1 / 4 * (1 + r) * (1 - s)
        result(3) = 1 / 4 * (1 + r) * (1 + s)
        result(4) = 1 / 4 * (1 - r) * (1 + s)
        Return result
    End Function

    Protected Overrides Sub ShapeFunctionDerivatives(ByVal r As Double, ByVal s As Double, ByRef NR() As Double, ByVal NS() As Double)
        ' These are partial derivatives of the functions above; for example, NR(4) = -(1 + s)/4
        ' comes from differentiating (1 - r)(1 + s)/4.
        NR(1) = -1 / 4 + s / 4
        NR(2) = 1 / 4 - s / 4
        NR(3) = 1 / 4 + s / 4
        NR(4) = -1 / 4 + (-1 / 4) * s

        NS(1) = -1 / 4 + r / 4
        NS(2) = -1 / 4 + (-1 / 4) * r
        NS(3) = 1 / 4 + r / 4
        NS(4) = 1 / 4 - r / 4
    End Sub
#End Region

    ''' <summary>
    ''' Writing -1 + 2x maps unit-square corners onto the parameter square, giving nodes
    ''' counterclockwise from (-1, -1); other numbers leave r and s unchanged.
    ''' </summary>
    Public Overrides Sub RsAtNode(ByVal localNode As Integer, ByRef r As Double, ByRef s As Double)
        Select Case localNode
            Case 1
                r = -1 + 2 * 0
                s = -1 + 2 * 0
            Case 2
                r = -1 + 2 * 1
                s = -1 + 2 * 0
            Case 3
                r = -1 + 2 * 1
                s = -1 + 2 * 1
            Case 4
                r = -1 + 2 * 0
                s = -1 + 2 * 1
        End Select
    End Sub

    ''' <summary>
    ''' Faces 1 to 4 are edge midpoints in node order, with face 1 at (0, -1) between nodes 1 and 2;
    ''' faces 5 and 6 map to the centre, and other ids leave r and s unchanged.
    ''' </summary>
    Protected Overrides Sub RsAtFaceMidpoint(ByVal faceId As Integer, ByRef r As Double, ByRef s As Double)
        Select Case faceId
            Case 1
                r = 2 * 0.5 - 1
                s = 2 * 0 - 1
            Case 2
                r = 2 * 1 - 1
                s = 2 * 0.5 - 1
            Case 3
                r = 2 * 0.5 - 1
                s = 2 * 1 - 1
            Case 4
                r = 2 * 0 - 1
                s = 2 * 0.5 - 1
            Case 5
                r = 0
                s = 0
            Case 6
                r = 0
                s = 0
        End Select
    End Sub


End Class
