' Holds two 3-point rules for line elements, each a lazily created shared instance:
' IntegrationPointsLine3 on a parameter from 0 to 1 and IntegrationPointsLine3Center0 on -1 to 1.
' Both use the same points mapped by r' = 0.5 + 0.5 r, with the 0-to-1 weights being half the
' -1-to-1 ones.
Partial Friend Class IntegrationPointsLine3
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints

        If Instance Is Nothing Then Instance = New IntegrationPointsLine3

        Return Instance
    End Function



    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 3
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                ' These are about 0.1127, 0.5 and 0.8873, which are -Sqrt(3/5), 0 and Sqrt(3/5)
                ' mapped from the range -1 to 1 into 0 to 1.
                Return 0.5 - 0.5 * Math.Sqrt(3 / 5)
            Case 2
                Return +0.5
            Case 3
                Return 0.5 + 0.5 * Math.Sqrt(3 / 5)
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function


    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' 5/18 + 4/9 + 5/18 = 1, matching the unit length of the 0-to-1 range; each weight is half
        ' the matching Center0 weight.
        Select Case pointNo
            Case 1
                Return 5 / 18
            Case 2
                Return 4 / 9
            Case 3
                Return 5 / 18
        End Select
    End Function
End Class

Partial Friend Class IntegrationPointsLine3Center0
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints

        If Instance Is Nothing Then Instance = New IntegrationPointsLine3Center0

        Return Instance
    End Function



    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 3
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                ' These are about -0.7746, 0 and 0.7746.
                Return -Math.Sqrt(3 / 5)
            Case 2
                Return 0
            Case 3
                Return Math.Sqrt(3 / 5)
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function


    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' 5/9 + 8/9 + 5/9 = 2, the length of the range -1 to 1, with the middle point carrying the
        ' largest weight.
        Select Case pointNo
            Case 1
                Return 5.0 / 9
            Case 2
                Return 8.0 / 9
            Case 3
                Return 5.0 / 9
        End Select
    End Function
End Class
