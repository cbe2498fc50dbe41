''' <summary>
''' Eight-node curved shell on a QUAD8 element, in the natural coordinates of CurvedShell4 (−1..1,
''' corners at nodes 1, 3, 5 and 7), integrated with the 3×3 rule. In-layer and transverse shear
''' strains use the MITC8 tying of the native helper.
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

        Dim gaussR = {0, -1, 1, 1, -1}, gaussS = {0, -1, -1, 1, 1}, a = 1 / Math.Sqrt(3)
        If terms And StrainTerms.InLayer Then
            If UseNative Then
                ' Cartesian strains at the 2×2 points 1 to 4; the edge midpoints 5 to 8 each add their
                ' part of the assumed field.
                Dim eGlobal(4) As LittleMatrix
                For k = 1 To 4
                    eGlobal(k) = NativeShell.Mitc8Points1to4(a * gaussR(k), a * gaussS(k), t, UniformEffectiveThickness())
                Next
                For k = 5 To 8
                    CurvedShellDll.AddMatrixTimesScalar(B, NativeShell.Mitc8Points5to8(k, eGlobal, r, s, t, UniformEffectiveThickness()), 1)
                Next
            Else
                B = CovariantStrainDirectInterpolation(r, s, t, 1, 4)
            End If
        End If

        If terms And StrainTerms.Shear Then
            Dim shear As LittleMatrix
            If UseNative Then
                ' e_rt tied at (±a, ±1) and its mean, e_st at (±1, ±a) and its mean.
                Dim tyingR = {0, -a, a, -a, a}, tyingS = {0.0, -1, -1, 1, 1}
                shear = NativeShell.Mitc8StrainDisplacementShear(tyingR, tyingS, 6, 3, UniformEffectiveThickness(), Mitc8ShearFunctions(r, s))
                CurvedShellDll.AddMatrixTimesScalar(shear, NativeShell.Mitc8StrainDisplacementShear(tyingS, tyingR, 5, 3, UniformEffectiveThickness(), Mitc8ShearFunctions(s, r)), 1)
            Else
                shear = CovariantStrainDirectInterpolation(r, s, t, 5, 6)
            End If
            For i = 1 To DofsPerNode * ThisElement.Etype
                B(5, i) = shear(5, i)
                B(6, i) = shear(6, i)
            Next
        End If

        B = TransformContravariantToLocalAndDoubleShear(B, r, s, t)

        Return B
    End Function

    ''' <summary>
    ''' Interpolation functions 1 to 5 of the MITC8 e_rt field (span of 1, r, s, rs and s²): 1 to 4
    ''' for the tying points (−a, −1), (a, −1), (−a, 1) and (a, 1), 5 for the element mean. The e_st
    ''' field takes them with r and s exchanged.
    ''' </summary>
    Private Shared Function Mitc8ShearFunctions(r As Double, s As Double) As Double()
        Dim h(5) As Double
        Dim signR = {0, -1, 1, -1, 1}, signS = {0, -1, -1, 1, 1}
        For k = 1 To 4
            h(k) = 3 / 8 * (s * s - 1 / 3) + signS(k) * s / 4 + signR(k) * r * (1 + signS(k) * s) * Math.Sqrt(3) / 4
        Next
        h(5) = 3 / 2 * (1 - s * s)
        Return h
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
