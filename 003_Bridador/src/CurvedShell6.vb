''' <summary>
''' Six-node curved shell on a TRI6 element, in the natural coordinates of CurvedShell3 (0..1,
''' corners at nodes 1, 3 and 5). In-layer strains are interpolated directly; transverse shear
''' uses the MITC6a tying of the native helper.
''' </summary>
Class CurvedShell6
    Inherits CurvedShell

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal nodeCoordinates() As VectorDouble)
        MyBase.New(thisElement, pose, nodeCoordinates, 1 / 3)
        If (thisElement.Shape <> ShapeType.TRI6) Then Throw New Exception("E302125")
        IntegrationPoints = IntegrationPointsTri6.GetInstance
        InLayerStrainPoints = IntegrationPointsTri3.GetInstance
        TransverseShearStrainPoints = IntegrationPointsTri3.GetInstance
    End Sub

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal forNormals As Boolean)
        MyBase.New(thisElement, forNormals)
    End Sub

#Region "B"
    ''' <summary>
    ''' The in-layer part replaces B outright, so it must run before the shear rows are set.
    ''' </summary>
    Protected Overrides Function StrainDisplacementMatrix(ByVal r As Double, ByVal s As Double, ByVal t As Double, ByVal terms As StrainTerms) As LittleMatrix

        Dim B As New LittleMatrix(StrainOrder, DofsPerNode * ThisElement.Etype)

        If terms And StrainTerms.InLayer Then
            B = CovariantStrainDirectInterpolation(r, s, t, 1, 4)
        End If

        If terms And StrainTerms.Shear Then
            Dim shear As LittleMatrix
            If UseNative Then
                shear = NativeShell.StrainDisplacementShearMitc6a(r, s, UniformEffectiveThickness())
            Else
                shear = CovariantStrainDirectInterpolation(r, s, t, 5, 6)
            End If
            ' Rows 5 and 6 are assigned, replacing whatever the in-layer step put there.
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
        Return AreaApproximateTri()
    End Function

#Region "Order of fields adjustment"
    Protected Overrides Function ReduceTemperatureOrder(ByVal elementTemperatureDiffs() As Double) As Double()
        Return ReducedTemperaturesQuadratic(elementTemperatureDiffs)
    End Function
#End Region

#Region "Shape functions"
    Protected Overrides Function ShapeFunctions(ByVal r As Double, ByVal s As Double) As Double()
        Dim result(ThisElement.Etype) As Double
        ElementWrapper.ShapeFunctions(r, s, 0, result, ShapeType.TRI6)
        Return result
    End Function

    Protected Overrides Sub ShapeFunctionDerivatives(ByVal r As Double, ByVal s As Double, ByRef NR() As Double, ByVal NS() As Double)
        ElementWrapper.ShapeFunctionDerivatives(r, s, 0, NR, NS, Nothing, ShapeType.TRI6)
    End Sub
#End Region

    Public Overrides Sub RsAtNode(ByVal localNode As Integer, ByRef r As Double, ByRef s As Double)
        If localNode >= 1 And localNode <= 6 Then
            r = ElementWrapper.Node_R(ShapeType.TRI6, localNode)
            s = ElementWrapper.Node_S(ShapeType.TRI6, localNode)
        End If
    End Sub

    ''' <summary>
    ''' Faces 1 to 3 are the edge midpoints, which are the midside nodes 2, 4 and 6. Faces 5 and 6
    ''' both give the centroid. Other ids leave r and s unchanged.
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
            Case 5, 6
                r = 1 / 3
                s = 1 / 3
        End Select
    End Sub
End Class
