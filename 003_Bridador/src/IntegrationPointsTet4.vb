Partial Friend Class IntegrationPointsTet4
    'Natural coordinates should be in the range 0..1
    Implements IIntegrationPoints
    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTet4())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP

        Return 4
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' Each point has one coordinate a ≈ 0.5854 and two others b ≈ 0.1382, with a + 3b = 1.
        ' Point 2 has all three at b, so it lies nearest the origin corner. The large coordinate
        ' is R for point 1, S for point 4 and T for point 3. A pointNo outside 1..4 returns 0.0.
        Select Case pointNo
            Case 1
                Return 0.5854101966249685
            Case 2
                Return 0.1381966011250105
            Case 3
                Return 0.1381966011250105
            Case 4
                Return 0.1381966011250105
        End Select
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return 0.1381966011250105
            Case 2
                Return 0.1381966011250105
            Case 3
                Return 0.1381966011250105
            Case 4
                Return 0.5854101966249685
        End Select
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1
                Return 0.1381966011250105
            Case 2
                Return 0.1381966011250105
            Case 3
                Return 0.5854101966249685
            Case 4
                Return 0.1381966011250105
        End Select
    End Function

    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' Four equal weights of 1/24 sum to 1/6, the volume of the reference tetrahedron.
        Weight = 1.0 / 24.0
    End Function

End Class
