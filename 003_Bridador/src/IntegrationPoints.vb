' Tabulates numerical integration rules over natural R, S, T coordinates: triangle rules with 1 to
' 88 points, a 14-point rule inside the unit tetrahedron, and two wedge rules that stack a
' triangle rule over three T layers. Each class reports its point count and, for points numbered
' from 1, their coordinates and weights; some classes also supply shape functions through the
' points and an extrapolation of point values to element nodes. Each class hands out one lazily
' created shared instance through GetInstance. For the triangle classes whose extrapolation is
' filled in, node coordinates are first moved into the frame of the points and then passed,
' together with the rule itself, to ElementStressFunctions.ExtrapolateToNodes. The weights of each
' rule add up to the size of its reference region: 1/2 for the triangle, 1/6 for the tetrahedron
' and 1 for the wedge (triangle area 1/2 times a T span of 2).
Option Explicit On   'Force explicit variable declaration
Option Strict On     'Enforce strict type conversion

''' <summary>
''' One-point triangle rule, which gives exact results only for integrands that are linear in R and
''' S.
''' </summary>
Friend Class IntegrationPointsTri1
    Implements IIntegrationPoints

    'Also known as centroidal point
    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        ' If keeps the existing instance when there is one and builds a new one only while
        ' Instance is still Nothing.
        Instance = If(Instance, New IntegrationPointsTri1)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 1
    End Function
    ''' <summary>
    ''' pointNo is ignored, so any number returns the centroid; only point 1 exists.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Return 1 / 3
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 1 / 3
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    ''' <summary>
    ''' The single weight is the whole area of the reference triangle with corners (0,0), (1,0) and
    ''' (0,1).
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 1 / 2
    End Function
    ''' <summary>
    ''' With one point the field is taken as constant over the element, so the extrapolated node
    ''' values depend only on the single point value.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        ' Zero-filled array with one slot per node plus the unused slot 0, passed as both the R
        ' and the S node coordinates; ShapeFunctions below ignores its arguments, so these
        ' coordinates cannot change its values.
        Dim natShape(ElementImplementation.EType(elementShape)) As Double
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natShape, natShape)
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim natShape(ElementImplementation.EType(elementShape)) As Double
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natShape, natShape)
    End Function
    ''' <summary>
    ''' Slot 1 is the only shape function and equals 1 everywhere, which is what makes the arguments
    ''' irrelevant.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Return {0, 1}    'Index 0 is a dummy value
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Three-point triangle rule; each point lies halfway between the centroid and a corner of the
''' reference triangle.
''' </summary>
Friend Class IntegrationPointsTri3
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri3)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 3
    End Function
    ''' <summary>
    ''' Points are (1/6, 1/6), (2/3, 1/6) and (1/6, 2/3); a pointNo outside 1 to 3 matches no case
    ''' and the function returns 0, the Double default.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1 : Return 1 / 6
            Case 2 : Return 2 / 3
            Case 3 : Return 1 / 6
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 1 / 6
            Case 2 : Return 1 / 6
            Case 3 : Return 2 / 3
        End Select
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    ''' <summary>
    ''' Equal weights, and 3 × 1/6 = 1/2, the area of the reference triangle.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 1 / 6
    End Function
    ''' <summary>
    ''' Node coordinates are moved into a frame where the three points act as TRI3 corners, so TRI3
    ''' shape functions can be evaluated at each node.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim natR() As Double, natS() As Double
        FindNodeCoordinates(elementShape, natR, natS)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natR, natS)
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim natR() As Double, natS() As Double
        FindNodeCoordinates(elementShape, natR, natS)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natR, natS)
    End Function
    ''' <summary>
    ''' Inverts the halving that places the points: each node's R and S are pushed away from the
    ''' centroid (1/3, 1/3) by a factor of 2. Arrays are redimensioned with slot 0 unused and one
    ''' slot per node number.
    ''' </summary>
    Private Sub FindNodeCoordinates(elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double)
        Dim eType = ElementImplementation.EType(elementShape)
        ReDim R(eType)
        ReDim S(eType)
        For nodeNo = 1 To eType
            ' Worked number: a node with R = 1 maps to (1 - 1/3) × 2 + 1/3 = 5/3, and one with R =
            ' 0 maps to -1/3. Inside this frame the point at R = 2/3 lands on (2/3 - 1/3) × 2 +
            ' 1/3 = 1, a corner.
            R(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) - 1 / 3) * 2 + 1 / 3
            S(nodeNo) = (ElementWrapper.Node_S(elementShape, nodeNo) - 1 / 3) * 2 + 1 / 3
        Next
    End Sub
    ''' <summary>
    ''' Four slots: slot 0 is unused and slots 1 to 3 take the TRI3 functions; T is not passed on
    ''' and is replaced by 0.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Dim shapeFn(NumPoints()) As Double
        ElementWrapper.ShapeFunctions(R, S, 0, shapeFn, ShapeType.TRI3)
        Return shapeFn
    End Function
    ''' <summary>
    ''' Both derivative arrays are filled on every call and only dR is returned; Nothing is given
    ''' for the T derivative.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Dim dR(NumPoints()) As Double, dS(NumPoints()) As Double
        ElementWrapper.ShapeFunctionDerivatives(R, S, 0, dR, dS, Nothing, ShapeType.TRI3)
        Return dR
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim dR(NumPoints()) As Double, dS(NumPoints()) As Double
        ElementWrapper.ShapeFunctionDerivatives(R, S, 0, dR, dS, Nothing, ShapeType.TRI3)
        Return dS
    End Function
    ''' <summary>
    ''' Slot 0 and the three functions all have zero T derivative, because the planar functions do
    ''' not depend on T.
    ''' </summary>
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0, 0, 0}
    End Function
End Class

''' <summary>
''' Four-point triangle rule with a negative weight at the centroid.
''' </summary>
Friend Class IntegrationPointsTri4
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri4)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 4
    End Function
    ''' <summary>
    ''' Point 1 is the centroid; points 2 to 4 are (0.2, 0.6), (0.2, 0.2) and (0.6, 0.2), each with
    ''' two equal barycentric coordinates of 0.2.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1 : Return 1 / 3
            Case 2 : Return 0.2
            Case 3 : Return 0.2
            Case 4 : Return 0.6
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 1 / 3
            Case 2 : Return 0.6
            Case 3 : Return 0.2
            Case 4 : Return 0.2
        End Select
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    ''' <summary>
    ''' The weights still total 1/2: -0.28125 + 3 × 0.2604166… = -0.28125 + 0.78125 = 0.5. Any value
    ''' summed with this rule can therefore come out below the smallest point value.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1 : Return -0.28125
            Case 2, 3, 4 : Return 0.2604166666666667
        End Select
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Six-point triangle rule that also interpolates values through its own points and extrapolates
''' them to TRI6 nodes.
''' </summary>
Friend Class IntegrationPointsTri6
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri6)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 6
    End Function
    ''' <summary>
    ''' Points 1 to 3 have two barycentric coordinates of about 0.446 and the third of about 0.108;
    ''' points 4 to 6 have two of about 0.092 and the third of about 0.817.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1 : Return 0.44594849091597
            Case 2 : Return 0.44594849091597
            Case 3 : Return 0.10810301816807
            Case 4 : Return 0.09157621350977
            Case 5 : Return 0.09157621350977
            Case 6 : Return 0.81684757298046
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 0.44594849091597
            Case 2 : Return 0.10810301816807
            Case 3 : Return 0.44594849091597
            Case 4 : Return 0.09157621350977
            Case 5 : Return 0.81684757298046
            Case 6 : Return 0.09157621350977
        End Select
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    ''' <summary>
    ''' The two groups of three share a weight: 3 × 0.111690… + 3 × 0.054975… comes to 0.5 within
    ''' rounding.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1 : Return 0.111690794839005
            Case 2 : Return 0.111690794839005
            Case 3 : Return 0.111690794839005
            Case 4 : Return 0.05497587182766
            Case 5 : Return 0.05497587182766
            Case 6 : Return 0.05497587182766
        End Select
    End Function
    ''' <summary>
    ''' Unlike the TRI3 version, the node coordinates are passed unchanged, because ShapeFunctions
    ''' already interpolates through the integration points themselves.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim natR() As Double, natS() As Double
        FindNodeCoordinates(elementShape, natR, natS)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natR, natS)
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim natR() As Double, natS() As Double
        FindNodeCoordinates(elementShape, natR, natS)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, natR, natS)
    End Function
    ''' <summary>
    ''' Unlike IntegrationPointsTri3, the nodes keep their own natural coordinates: the six points
    ''' are not the TRI6 nodes moved by one map, and ShapeFunctions below interpolates through the
    ''' points themselves.
    ''' </summary>
    Private Sub FindNodeCoordinates(elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double)
        ' The value from EType is used as the highest node number, both for the array bounds and
        ' for the loop.
        Dim eType = ElementImplementation.EType(elementShape)
        ReDim R(eType)
        ReDim S(eType)
        For nodeNo = 1 To eType
            R(nodeNo) = ElementWrapper.Node_R(elementShape, nodeNo)
            S(nodeNo) = ElementWrapper.Node_S(elementShape, nodeNo)
        Next
    End Sub
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        ' Seven slots: index 0 is unused and 1 to 6 first hold the TRI6 shape functions at (R, S).
        ' They are then turned into the quadratics that are 1 at one integration point and 0 at
        ' the other five, so a quadratic field is reproduced exactly. a(k, p) holds TRI6 function
        ' k at point p, and a * result = shapeFn is solved by Gauss-Jordan elimination; no pivot
        ' of this fixed matrix is near zero, so no rows are swapped.
        Dim shapeFn(NumPoints()) As Double, atPoint(NumPoints()) As Double, a(NumPoints(), NumPoints()) As Double
        ' The right-hand side: TRI6 function values at the requested point, written into slots 1
        ' to 6.
        ElementWrapper.ShapeFunctions(R, S, T, shapeFn, ShapeType.TRI6)
        For pointNo = 1 To NumPoints()
            ' Me. is needed because the parameters R and S hide the class's R and S functions;
            ' without it the loop would read the argument values.
            ElementWrapper.ShapeFunctions(Me.R(pointNo), Me.S(pointNo), 0, atPoint, ShapeType.TRI6)
            ' Fills column pointNo of a with the six TRI6 values at that point.
            For k = 1 To NumPoints() : a(k, pointNo) = atPoint(k) : Next
        Next
        ' Worked case: if (R, S) is integration point 1, shapeFn starts out equal to column 1 of
        ' a, so the solve ends with 1 in slot 1 and 0 in slots 2 to 6.
        For col = 1 To NumPoints()
            For row = 1 To NumPoints()
                ' The pivot row itself is left unchanged; every other row has its entry in column
                ' col cleared.
                If row = col Then Continue For
                Dim factor = a(row, col) / a(col, col)
                ' Starts at column col because the pivot row's entries to the left were already
                ' cleared by earlier columns, so they would only subtract zeros.
                For j = col To NumPoints() : a(row, j) -= factor * a(col, j) : Next
                shapeFn(row) -= factor * shapeFn(col)
            Next
        Next
        ' After elimination a is diagonal, so each unknown is its right-hand side divided by the
        ' diagonal entry.
        For pointNo = 1 To NumPoints() : shapeFn(pointNo) /= a(pointNo, pointNo) : Next
        Return shapeFn
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Treats the six TRI6 nodes as the points, so values sampled at the points already are node
''' values.
''' </summary>
Friend Class IntegrationPointsTri6Nodes
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri6Nodes)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 6
    End Function
    ''' <summary>
    ''' Point coordinates are read from ElementWrapper's TRI6 node table, so point n and node n
    ''' coincide.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Return ElementWrapper.Node_R(ShapeType.TRI6, pointNo)
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return ElementWrapper.Node_S(ShapeType.TRI6, pointNo)
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' No conversion is needed; the same array object is returned, so writing into the result also
    ''' changes the caller's input.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Return valuesAtIntegrationPoints
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Return valuesAtIntegrationPoints
    End Function
    ''' <summary>
    ''' The function's own return variable is passed as the output array, and the result is whatever
    ''' it holds once ElementWrapper.ShapeFunctions returns.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        ElementWrapper.ShapeFunctions(R, S, T, ShapeFunctions, ShapeType.TRI6)
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Seven-point triangle rule: the centroid plus two groups of three points that are placed
''' symmetrically.
''' </summary>
Friend Class IntegrationPointsTri7
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri7)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 7
    End Function
    ''' <summary>
    ''' Points 2 to 4 have two barycentric coordinates of 0.470142064; points 5 to 7 have two of
    ''' 0.101286507. The coordinates are given to about nine digits.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1 : Return 1 / 3
            Case 2 : Return 0.470142064
            Case 3 : Return 0.059715872
            Case 4 : Return 0.470142064
            Case 5 : Return 0.101286507
            Case 6 : Return 0.797426985
            Case 7 : Return 0.101286507
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 1 / 3
            Case 2 : Return 0.470142064
            Case 3 : Return 0.470142064
            Case 4 : Return 0.059715872
            Case 5 : Return 0.101286507
            Case 6 : Return 0.101286507
            Case 7 : Return 0.797426985
        End Select
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    ''' <summary>
    ''' 0.1125 + 3 × 0.0661970764 + 3 × 0.0629695903 ≈ 0.5000000001, the triangle area within the
    ''' precision of the constants.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1 : Return 0.1125
            Case 2, 3, 4 : Return 0.0661970764
            Case 5, 6, 7 : Return 0.0629695903
        End Select
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' 88-point triangle rule whose coordinate and weight tables are generated once in the constructor
''' from symmetric orbits.
''' </summary>
Friend Class IntegrationPointsTri88
    Implements IIntegrationPoints

    ''' <summary>
    ''' Bounds come from NumPoints, giving slots 0 to 88 with slot 0 unused. Field initializers run
    ''' before the constructor body, so the arrays exist when New fills them.
    ''' </summary>
    Private ReadOnly GPR(NumPoints), GPS(NumPoints), _Weight(NumPoints) As Double

    Private Shared Instance As IIntegrationPoints
    ''' <summary>
    ''' The constructor runs only on the first call, so the 88-entry tables are built just once and
    ''' then shared.
    ''' </summary>
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTri88)
        Return Instance
    End Function
    ''' <summary>
    ''' Point 1 is the centroid, points 2 to 16 are five orbits of three points and points 17 to 88
    ''' are twelve orbits of six: 1 + 15 + 72 = 88. The raw weights TWT, TWB and TWC add to 1 over
    ''' all copies, so each is halved to give the area 1/2.
    ''' </summary>
    Sub New()
        Dim TA, TB(4), TC(11), TD(11) As Double
        Dim TWT, TWB(4), TWC(11) As Double
        Dim i As Integer
        'Triangular element with 88 points
        TA = 1.0 / 3.0
        ' Raw weight of the centroid; the raw TB and TC weights apply to each point of their
        ' orbit.
        TWT = 0.012537607994496656
        ' Each TB value b gives the three points whose barycentric coordinates are (b, b, 1 - 2b)
        ' in some order.
        TB(0) = 0.21587430593299198
        TWB(0) = 0.027471869876424214
        TB(1) = 0.07537676652974727
        TWB(1) = 0.009765272277051424
        TB(2) = 0.010300828137221793
        TWB(2) = 0.0013984195353918235
        TB(3) = 0.4936022112987002
        TWB(3) = 0.009292102625185183
        TB(4) = 0.4615509381069253
        TWB(4) = 0.016577876032366927
        ' Each TC and TD pair (c, d) gives the six orderings of the barycentric coordinates (c, d,
        ' 1 - c - d), sharing weight TWC.
        TC(0) = 0.328621406424237
        TWC(0) = 0.02066776234866508
        TD(0) = 0.4293405702582104
        TC(1) = 0.26048036178656875
        TWC(1) = 0.020822235521154506
        TD(1) = 0.10157753428096944
        TC(2) = 0.1370742358464553
        TWC(2) = 0.009568638419849061
        TD(2) = 0.7100659730011302
        TC(3) = 0.14672694587229979
        TWC(3) = 0.024452770968972463
        TD(3) = 0.49854547767841484
        TC(4) = 0.02699897774255329
        TWC(4) = 0.003155730630630534
        TD(4) = 0.049186722672582
        TC(5) = 0.06187178593361703
        TWC(5) = 0.012136796365321298
        TD(5) = 0.7796601465405694
        TC(6) = 0.047724367427622
        TWC(6) = 0.014966480143886449
        TD(6) = 0.37049153914954763
        TC(7) = 0.12060051518636437
        TWC(7) = 0.006327593321777739
        TD(7) = 0.8633469487547526
        TC(8) = 0.0026971477967097876
        TWC(8) = 0.0013425603120636959
        TD(8) = 0.0561949381877455
        TC(9) = 0.0030156332779423625
        TWC(9) = 0.002776076916347554
        TD(9) = 0.20867500674842135
        TC(10) = 0.02990537578845702
        TWC(10) = 0.010739844474184941
        TD(10) = 0.7211512409120341
        TC(11) = 0.006756654222460989
        TWC(11) = 0.005367805738187453
        TD(11) = 0.6400554419405419
        GPR(1) = TA
        GPS(1) = TA
        ' Halving turns the raw weight into one for the reference triangle of area 1/2.
        _Weight(1) = TWT / 2
        ' Orbit i fills points 2 + 3i to 4 + 3i; for example, i = 4 fills points 14, 15 and 16,
        ' the last slot before the six-point orbits.
        For i = 0 To 4
            GPR(1 + i * 3 + 1) = TB(i)
            GPS(1 + i * 3 + 1) = 1.0 - 2.0 * TB(i)
            _Weight(1 + i * 3 + 1) = TWB(i) / 2
            GPR(1 + i * 3 + 2) = 1.0 - 2.0 * TB(i)
            GPS(1 + i * 3 + 2) = TB(i)
            _Weight(1 + i * 3 + 2) = TWB(i) / 2
            GPR(1 + i * 3 + 3) = TB(i)
            GPS(1 + i * 3 + 3) = TB(i)
            _Weight(1 + i * 3 + 3) = TWB(i) / 2
        Next
        ' Orbit i fills points 17 + 6i to 22 + 6i; for i = 11 that is 83 to 88, the last slot of
        ' the arrays.
        For i = 0 To 11
            GPR(16 + i * 6 + 1) = TD(i)
            GPS(16 + i * 6 + 1) = 1.0 - TC(i) - TD(i)
            _Weight(16 + i * 6 + 1) = TWC(i) / 2
            GPR(16 + i * 6 + 2) = 1.0 - TC(i) - TD(i)
            GPS(16 + i * 6 + 2) = TD(i)
            _Weight(16 + i * 6 + 2) = TWC(i) / 2
            GPR(16 + i * 6 + 3) = TC(i)
            GPS(16 + i * 6 + 3) = 1.0 - TC(i) - TD(i)
            _Weight(16 + i * 6 + 3) = TWC(i) / 2
            GPR(16 + i * 6 + 4) = 1.0 - TC(i) - TD(i)
            GPS(16 + i * 6 + 4) = TC(i)
            _Weight(16 + i * 6 + 4) = TWC(i) / 2
            GPR(16 + i * 6 + 5) = TC(i)
            GPS(16 + i * 6 + 5) = TD(i)
            _Weight(16 + i * 6 + 5) = TWC(i) / 2
            GPR(16 + i * 6 + 6) = TD(i)
            GPS(16 + i * 6 + 6) = TC(i)
            _Weight(16 + i * 6 + 6) = TWC(i) / 2
        Next i
    End Sub

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 88
    End Function
    ''' <summary>
    ''' A pointNo outside 0 to 88 is out of the array bounds, and 0 returns the unused slot, which
    ''' holds 0.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Return GPR(pointNo)
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return GPS(pointNo)
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return _Weight(pointNo)
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' 14-point rule over the unit tetrahedron R, S, T ≥ 0, R + S + T ≤ 1.
''' </summary>
Friend Class IntegrationPointsTet14
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTet14)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 14
    End Function
    ''' <summary>
    ''' Points 1 to 6 take two of the four barycentric coordinates as 0.4545 and two as 0.0455;
    ''' points 7 to 10 take three as 0.3109 and one as 0.0673; points 11 to 14 take three as 0.0927
    ''' and one as 0.7218. The fourth coordinate is 1 - R - S - T.
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1 : Return 0.45449629587435
            Case 2 : Return 0.45449629587435
            Case 3 : Return 0.45449629587435
            Case 4 : Return 0.04550370412565
            Case 5 : Return 0.04550370412565
            Case 6 : Return 0.04550370412565
            Case 7 : Return 0.310885919263301
            Case 8 : Return 0.067342242210098
            Case 9 : Return 0.310885919263301
            Case 10 : Return 0.310885919263301
            Case 11 : Return 0.092735250310891
            Case 12 : Return 0.721794249067326
            Case 13 : Return 0.092735250310891
            Case 14 : Return 0.092735250310891
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 0.45449629587435
            Case 2 : Return 0.04550370412565
            Case 3 : Return 0.04550370412565
            Case 4 : Return 0.45449629587435
            Case 5 : Return 0.45449629587435
            Case 6 : Return 0.04550370412565
            Case 7 : Return 0.310885919263301
            Case 8 : Return 0.310885919263301
            Case 9 : Return 0.067342242210098
            Case 10 : Return 0.310885919263301
            Case 11 : Return 0.092735250310891
            Case 12 : Return 0.092735250310891
            Case 13 : Return 0.721794249067326
            Case 14 : Return 0.092735250310891
        End Select
    End Function
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1 : Return 0.04550370412565
            Case 2 : Return 0.45449629587435
            Case 3 : Return 0.04550370412565
            Case 4 : Return 0.45449629587435
            Case 5 : Return 0.04550370412565
            Case 6 : Return 0.45449629587435
            Case 7 : Return 0.310885919263301
            Case 8 : Return 0.310885919263301
            Case 9 : Return 0.310885919263301
            Case 10 : Return 0.067342242210098
            Case 11 : Return 0.092735250310891
            Case 12 : Return 0.092735250310891
            Case 13 : Return 0.092735250310891
            Case 14 : Return 0.721794249067326
        End Select
    End Function
    ''' <summary>
    ''' 6 × 0.007091… + 4 × 0.018781… + 4 × 0.012248… ≈ 0.1666667, the volume 1/6 of the unit
    ''' tetrahedron.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1, 2, 3, 4, 5, 6 : Return 0.007091003462847
            Case 7, 8, 9, 10 : Return 0.018781320953003
            Case 11, 12, 13, 14 : Return 0.012248840519394
        End Select
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' Nine-point wedge rule: the three-point triangle rule repeated at each of three Gauss-Legendre
''' levels in T.
''' </summary>
Friend Class IntegrationPointsWedge9
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsWedge9)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 9
    End Function
    ''' <summary>
    ''' Within each group of three, the R and S values repeat those of IntegrationPointsTri3: (1/6,
    ''' 1/6), (2/3, 1/6) and (1/6, 2/3).
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1, 3, 4, 6, 7, 9 : Return 1 / 6
            Case 2, 5, 8 : Return 2 / 3
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1, 2, 4, 5, 7, 8 : Return 1 / 6
            Case 3, 6, 9 : Return 2 / 3
        End Select
    End Function
    ''' <summary>
    ''' Points are numbered layer by layer: 1 to 3 at T = -√0.6, 4 to 6 at T = 0 and 7 to 9 at T =
    ''' +√0.6.
    ''' </summary>
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1, 2, 3 : Return -0.774596669241483
            Case 4, 5, 6 : Return 0.0
            Case 7, 8, 9 : Return 0.774596669241483
        End Select
    End Function
    ''' <summary>
    ''' Each weight is the triangle weight 1/6 times the Gauss weight in T: 1/6 × 5/9 ≈ 0.0926 on
    ''' the outer layers and 1/6 × 8/9 ≈ 0.1481 in the middle, totalling 1.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1, 2, 3, 7, 8, 9 : Return 0.092592592592593
            Case 4, 5, 6 : Return 0.148148148148148
        End Select
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException()
    End Function
End Class

''' <summary>
''' 18-point wedge rule: a six-point triangle rule repeated at three Gauss-Legendre levels in T.
''' </summary>
Friend Class IntegrationPointsWedge18
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsWedge18)
        Return Instance
    End Function
    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 18
    End Function
    ''' <summary>
    ''' Within each layer of six, positions 1 to 3 are interior points (1/6, 1/6), (1/6, 2/3) and
    ''' (2/3, 1/6), and positions 4 to 6 are edge midpoints (0, 1/2), (1/2, 0) and (1/2, 1/2).
    ''' </summary>
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1, 2, 7, 8, 13, 14 : Return 0.166666666666667
            Case 3, 9, 15 : Return 0.666666666666667
            Case 4, 10, 16 : Return 0
            Case 5, 6, 11, 12, 17, 18 : Return 1 / 2
        End Select
    End Function
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1, 3, 7, 9, 13, 15 : Return 0.166666666666667
            Case 2, 8, 14 : Return 0.666666666666667
            Case 4, 6, 10, 12, 16, 18 : Return 1 / 2
            Case 5, 11, 17 : Return 0
        End Select
    End Function
    ''' <summary>
    ''' The layer is (pointNo - 1) \ 6: points 1 to 6 sit at T = -√0.6, 7 to 12 at T = 0 and 13 to
    ''' 18 at T = +√0.6.
    ''' </summary>
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1, 2, 3, 4, 5, 6 : Return -0.7745966692414834
            Case 7, 8, 9, 10, 11, 12 : Return 0
            Case 13, 14, 15, 16, 17, 18 : Return 0.7745966692414834
        End Select
    End Function
    ''' <summary>
    ''' Interior points carry 0.15 and midpoints 1/60 of the triangle, times 5/9 or 8/9 in T; for
    ''' example, 0.15 × 8/9 ≈ 0.1333 and 1/60 × 5/9 ≈ 0.00926. Over all 18 points, 0.5 + 0.0556 +
    ''' 0.4 + 0.0444 = 1.
    ''' </summary>
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Select Case pointNo
            Case 1, 2, 3, 13, 14, 15 : Return 0.083333333333333
            Case 4, 5, 6, 16, 17, 18 : Return 0.009259259259259
            Case 7, 8, 9 : Return 0.133333333333333
            Case 10, 11, 12 : Return 0.014814814814815
        End Select
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException()
    End Function
End Class
