'''
''' Integration point locations and weights for a 4 point Gauss integration rule over
''' a quad4.
'''
Partial Friend Class IntegrationPointsQuad4
    Implements IIntegrationPoints

    ' https://en.wikipedia.org/wiki/Gaussian_quadrature
    Private Shared Instance As IIntegrationPoints

    ''' <summary>
    ''' Creates the rule on the first call and returns that same object afterwards.
    ''' </summary>
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsQuad4())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 4
    End Function

    ''' <summary>
    ''' Points are numbered with R alternating low, high, and S low for points 1–2 and high for 3–4;
    ''' the values 0.5 ± 0.5/√3 ≈ 0.2113 and 0.7887 are ±1/√3 moved from -1..1 into 0..1. Any
    ''' pointNo outside 1..4 matches no case and returns 0.0.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                Return 0.5 - 0.5 / Math.Sqrt(3.0)
            Case 2
                Return 0.5 + 0.5 / Math.Sqrt(3.0)
            Case 3
                Return 0.5 - 0.5 / Math.Sqrt(3.0)
            Case 4
                Return 0.5 + 0.5 / Math.Sqrt(3.0)
        End Select
    End Function

    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return 0.5 - 0.5 / Math.Sqrt(3.0)
            Case 2
                Return 0.5 - 0.5 / Math.Sqrt(3.0)
            Case 3
                Return 0.5 + 0.5 / Math.Sqrt(3.0)
            Case 4
                Return 0.5 + 0.5 / Math.Sqrt(3.0)
        End Select
    End Function

    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0.0
    End Function

    ''' <summary>
    ''' Each of the four points carries 0.25, so the weights sum to 1, the area of the 0..1 square.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 0.25
    End Function

    Public Function ExtrapolateToNodes(elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Double()) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        ' These arrays are 1-based like the node numbers, and index 0 stays 0.
        Dim nodeR(numNodes) As Double
        Dim nodeS(numNodes) As Double

        For i As Integer = 1 To numNodes
            ' Stretches about the centre by √3 so the integration points land on 0 and 1: 0.2113
            ' becomes (0.2113−0.5)·1.732+0.5 = 0, while a node at 0 becomes −0.366 and one at 1
            ' becomes 1.366. These coordinates and this rule are then passed to
            ' ElementStressFunctions.ExtrapolateToNodes.
            nodeR(i) = (ElementWrapper.Node_R(elementShape, i) - 0.5) * Math.Sqrt(3.0) + 0.5      '+1!
            nodeS(i) = (ElementWrapper.Node_S(elementShape, i) - 0.5) * Math.Sqrt(3.0) + 0.5
        Next

        ExtrapolateToNodes = ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Dim inFunctions(NumPoints()) As Double
        ElementWrapper.ShapeFunctions(R, S, 0.0, inFunctions, ShapeType.QUAD4)

        Dim functions(NumPoints()) As Double
        ' Entries 3 and 4 are swapped relative to ElementWrapper's QUAD4 order. Both derivative
        ' methods apply the same swap, so values and derivatives stay in one order, and all three
        ' methods must change together.
        functions(1) = inFunctions(1)
        functions(2) = inFunctions(2)
        functions(3) = inFunctions(4)
        functions(4) = inFunctions(3)

        ShapeFunctions = functions
    End Function

    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Dim inFunctionsR(NumPoints()) As Double
        Dim inFunctionsS(NumPoints()) As Double
        ' One call yields both the R and S derivatives; only the R set is kept, and Nothing is
        ' passed for the T output.
        ElementWrapper.ShapeFunctionDerivatives(R, S, 0.0, inFunctionsR, inFunctionsS, Nothing, ShapeType.QUAD4)

        Dim functions(NumPoints()) As Double
        functions(1) = inFunctionsR(1)
        functions(2) = inFunctionsR(2)
        functions(3) = inFunctionsR(4)
        functions(4) = inFunctionsR(3)

        ShapeFunctionDerivativeR = functions
    End Function

    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim inFunctionsR(NumPoints()) As Double
        Dim inFunctionsS(NumPoints()) As Double
        ElementWrapper.ShapeFunctionDerivatives(R, S, 0.0, inFunctionsR, inFunctionsS, Nothing, ShapeType.QUAD4)

        Dim functions(NumPoints()) As Double
        functions(1) = inFunctionsS(1)
        functions(2) = inFunctionsS(2)
        functions(3) = inFunctionsS(4)
        functions(4) = inFunctionsS(3)

        ShapeFunctionDerivativeS = functions
    End Function

    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        ' New Double(4) gives five zeros at indices 0..4, since this planar rule has no T
        ' dependence.
        ShapeFunctionDerivativeT = New Double(4) {}
    End Function

End Class
