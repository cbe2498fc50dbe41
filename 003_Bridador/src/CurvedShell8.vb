''' <summary>
''' Eight-node curved shell on a QUAD8 element, in the natural coordinates of CurvedShell4 (−1..1,
''' corners at nodes 1, 3, 5 and 7). In-layer and transverse shear strains are interpolated
''' directly, integrated with the 3×3 rule.
''' </summary>
Class CurvedShell8
    Inherits CurvedShell

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal nodeCoordinates() As VectorDouble)
        MyBase.New(thisElement, pose, nodeCoordinates, 0)
        If (thisElement.Shape <> ShapeType.QUAD8) Then Throw New Exception("E302126")
        IntegrationPoints = IntegrationPointsQuad9Center0.GetInstance
        InLayerStrainPoints = IntegrationPointsQuad9Center0.GetInstance
        TransverseShearStrainPoints = IntegrationPointsQuad9Center0.GetInstance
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

        If terms And StrainTerms.Shear Then
            Dim shear As LittleMatrix = CovariantStrainDirectInterpolation(r, s, t, 5, 6)
            For i = 1 To DofsPerNode * ThisElement.Etype
                B(5, i) = shear(5, i)
                B(6, i) = shear(6, i)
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
        Return ReducedTemperaturesQuadratic(elementTemperatureDiffs)
    End Function
#End Region

#Region "Shape functions"
    ''' <summary>
    ''' The QUAD8 functions of the 0..1 element, evaluated at ((r + 1)/2, (s + 1)/2).
    ''' </summary>
    Protected Overrides Function ShapeFunctions(ByVal r As Double, ByVal s As Double) As Double()
        Dim result(ThisElement.Etype) As Double
        ElementWrapper.ShapeFunctions((r + 1) / 2, (s + 1) / 2, 0, result, ShapeType.QUAD8)
        Return result
    End Function

    ''' <summary>
    ''' Derivatives of the 0..1 functions halved, for the −1..1 coordinates.
    ''' </summary>
    Protected Overrides Sub ShapeFunctionDerivatives(ByVal r As Double, ByVal s As Double, ByRef NR() As Double, ByVal NS() As Double)
        ElementWrapper.ShapeFunctionDerivatives((r + 1) / 2, (s + 1) / 2, 0, NR, NS, Nothing, ShapeType.QUAD8)
        For i = 1 To ThisElement.Etype
            NR(i) /= 2
            NS(i) /= 2
        Next
    End Sub
#End Region

    Public Overrides Sub RsAtNode(ByVal localNode As Integer, ByRef r As Double, ByRef s As Double)
        If localNode >= 1 And localNode <= 8 Then
            r = -1 + 2 * ElementWrapper.Node_R(ShapeType.QUAD8, localNode)
            s = -1 + 2 * ElementWrapper.Node_S(ShapeType.QUAD8, localNode)
        End If
    End Sub

    ''' <summary>
    ''' Face k is the edge through midside node 2k, so face 1 is (0, −1) and the rest go
    ''' counter-clockwise. Faces 5 and 6 are both the centre.
    ''' </summary>
    Protected Overrides Sub RsAtFaceMidpoint(ByVal faceId As Integer, ByRef r As Double, ByRef s As Double)
        Select Case faceId
            Case 1
                r = 0
                s = -1
            Case 2
                r = 1
                s = 0
            Case 3
                r = 0
                s = 1
            Case 4
                r = -1
                s = 0
            Case 5, 6
                r = 0
                s = 0
        End Select
    End Sub
End Class
