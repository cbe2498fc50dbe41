''' <summary>
''' Adapts the curved shell base to three-node triangles, supplying linear shape functions, corner
''' and edge-midpoint coordinates, and the strain-displacement matrix the base class uses. In-layer
''' rows are interpolated at the requested point. The two transverse shear rows are built from
''' values tied at fixed edge points and then blended linearly in r and s. The combined matrix goes
''' through the base transform before it is returned.
''' </summary>
Class CurvedShell3
    Inherits CurvedShell

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal nodeCoordinates() As VectorDouble)
        MyBase.New(thisElement, pose, nodeCoordinates, 1 / 3)
        ' The shape check runs after the base constructor, so a mismatched element is rejected
        ' only once the base has already processed it.
        If (thisElement.Shape <> ShapeType.TRI3) Then Throw New Exception("E302123")
        IntegrationPoints = IntegrationPointsTri3.GetInstance
        InLayerStrainPoints = IntegrationPointsTri1.GetInstance
        TransverseShearStrainPoints = IntegrationPointsTri1.GetInstance
    End Sub

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal forNormals As Boolean)
        MyBase.New(thisElement, forNormals)
    End Sub

#Region "B"
    Protected Overrides Function StrainDisplacementMatrix(ByVal r As Double, ByVal s As Double, ByVal t As Double, ByVal terms As StrainTerms) As LittleMatrix

        Dim B As New LittleMatrix(StrainOrder, DofsPerNode * ThisElement.Etype)

        ' Replaces B with the in-layer rows 1 to 4; without this flag B stays the zero matrix
        ' created above.
        If terms And StrainTerms.InLayer Then
            B = CovariantStrainDirectInterpolation(r, s, t, 1, 4)
        End If

        If terms And StrainTerms.Shear Then
            B.Add(StrainDisplacementShear(r, s, t), 0)
        End If

        B = TransformContravariantToLocalAndDoubleShear(B, r, s, t)

        Return B
    End Function

    Private Function StrainDisplacementShear(ByVal r As Double, ByVal s As Double, ByVal t As Double) As LittleMatrix

        Dim B As New LittleMatrix(StrainOrder, DofsPerNode * ThisElement.Etype)
        Dim cov1 As LittleMatrix
        Dim cov2 As LittleMatrix
        Dim cov12 As LittleMatrix

        ' Tying samples are row 6 at edge midpoint (0.5, 0), row 5 at (0, 0.5), and both rows at
        ' (0.5, 0.5) on the sloping edge.
        cov1 = CovariantStrainDirectInterpolation(0.5, 0, 0, 6, 6)
        cov2 = CovariantStrainDirectInterpolation(0, 0.5, 0, 5, 5)
        cov12 = CovariantStrainDirectInterpolation(0.5, 0.5, 0, 5, 6)
        For i = 1 To DofsPerNode * ThisElement.Etype
            Dim d3g12 As Double

            ' At r = 0 row 5 equals the (0, 0.5) sample, and at s = 0 row 6 equals the (0.5, 0)
            ' sample; d3g12 carries the correction toward the sloping edge, and t plays no part.
            d3g12 = cov2(5, i) - cov1(6, i) - cov12(5, i) + cov12(6, i)
            B(5, i) = cov2(5, i) - r * d3g12
            B(6, i) = cov1(6, i) + s * d3g12
        Next
        Return B
    End Function

    ''' <summary>
    ''' Uses Voigt order: rows 1 to 3 take the diagonal, row 4 takes component (1,2), row 5 takes
    ''' (2,3) and row 6 takes (1,3).
    ''' </summary>
    Private Sub AddToB(ByVal B As LittleMatrix, ByVal column As Integer, ByVal scalar As Double, ByVal tensor As LittleMatrix)
        B(1, column) += scalar * tensor(1, 1)
        B(2, column) += scalar * tensor(2, 2)
        B(3, column) += scalar * tensor(3, 3)
        B(4, column) += scalar * tensor(1, 2)
        B(5, column) += scalar * tensor(2, 3)
        B(6, column) += scalar * tensor(1, 3)
    End Sub

#End Region

    Protected Overrides Function AreaApproximate() As Double
        Return AreaApproximateTri()
    End Function

#Region "Order of fields adjustment"
    Protected Overrides Function ReduceTemperatureOrder(ByVal elementTemperatureDiffs() As Double) As Double()
        Return ReducedTemperaturesLinear(elementTemperatureDiffs)
    End Function
#End Region

#Region "Shape functions"
    Protected Overrides Function ShapeFunctions(ByVal r As Double, ByVal s As Double) As Double()
        Dim result(ThisElement.Etype) As Double
        ElementWrapper.ShapeFunctions(r, s, 0, result, ShapeType.TRI3)
        Return result
    End Function

    ''' <summary>
    ''' NS is passed by value, yet as an array reference it is filled in place like NR.
    ''' </summary>
    Protected Overrides Sub ShapeFunctionDerivatives(ByVal r As Double, ByVal s As Double, ByRef NR() As Double, ByVal NS() As Double)
        ElementWrapper.ShapeFunctionDerivatives(r, s, 0, NR, NS, Nothing, ShapeType.TRI3)
    End Sub
#End Region

    Public Overrides Sub RsAtNode(ByVal localNode As Integer, ByRef r As Double, ByRef s As Double)
        Select Case localNode
            Case 1
                r = 0
                s = 0
            Case 2
                r = 1
                s = 0
            Case 3
                r = 0
                s = 1
        End Select
    End Sub

    ''' <summary>
    ''' Face 1 lies between nodes 1 and 2, face 2 between nodes 2 and 3, and face 3 between nodes 3
    ''' and 1; faces 5 and 6 map to the centroid, and other ids leave r and s unchanged.
    ''' </summary>
    Protected Overrides Sub RsAtFaceMidpoint(ByVal faceId As Integer, ByRef r As Double, ByRef s As Double)
        Select Case faceId
            Case 1
                r = 0.5
                s = 0
            Case 2
                r = 0.5
                s = 0.5
            Case 3
                r = 0
                s = 0.5
            Case 5
                r = 1 / 3
                s = 1 / 3
            Case 6
                r = 1 / 3
                s = 1 / 3
        End Select
    End Sub


End Class
