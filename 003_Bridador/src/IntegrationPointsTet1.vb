Partial Friend Class IntegrationPointsTet1
    'Natural coordinates should be in the range 0..1
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTet1())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP
        Return 1
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' "/" is floating division, so 1 / 4 is 0.25. This is the centroid of the tetrahedron with
        ' corners at the origin and on the three unit axes.
        Return 1 / 4
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 1 / 4
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 1 / 4
    End Function

    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' A rounded 1/6, the volume of that tetrahedron. pointNo is ignored.
        Weight = 0.1666666666667
    End Function

End Class
