' Lists 16 sampling points of a pyramid, handed out as a lazily created shared instance. Eight lie
' on the boundary of the square base and eight sit higher up, placed symmetrically in R and S.
' Only coordinates are given: points 1 to 8 are at T = 0, and the rest are at T = 0.25 and 0.95.
Partial Friend Class IntegrationPointsPyr16Edges
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsPyr16Edges
        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 16
    End Function

    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R

        ' Points 1 to 8 go round the base two per side, e.g. point 1 at (-0.5, -1) and point 3 at
        ' (1, -0.5). Points 9 to 16 sit on the diagonals at plus or minus (1 - T): 0.75 at T =
        ' 0.25 and 0.05 at T = 0.95.
        Select Case pointNo
            Case 1
                Return -0.5
            Case 2
                Return 0.5
            Case 3
                Return 1
            Case 4
                Return 1
            Case 5
                Return 0.5
            Case 6
                Return -0.5
            Case 7
                Return -1
            Case 8
                Return -1
            Case 9
                Return -3 / 4
            Case 10
                Return 3 / 4
            Case 11
                Return 3 / 4
            Case 12
                Return -3 / 4
            Case 13
                Return -0.05
            Case 14
                Return +0.05
            Case 15
                Return +0.05
            Case 16
                Return -0.05
        End Select
    End Function

    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return -1
            Case 2
                Return -1
            Case 3
                Return -0.5
            Case 4
                Return 0.5
            Case 5
                Return 1
            Case 6
                Return 1
            Case 7
                Return 0.5
            Case 8
                Return -0.5
            Case 9
                Return -3 / 4
            Case 10
                Return -3 / 4
            Case 11
                Return 3 / 4
            Case 12
                Return 3 / 4
            Case 13
                Return -0.05
            Case 14
                Return -0.05
            Case 15
                Return +0.05
            Case 16
                Return +0.05
        End Select
    End Function

    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        ' There are 8 points at the base, 4 at 0.25 and 4 at 0.95. As with R and S, a number
        ' outside 1 to 16 matches no case and returns 0.
        Select Case pointNo
            Case 1 To 8
                Return 0
            Case 9 To 12
                Return 0.25
            Case 13 To 16
                Return 0.95
        End Select
    End Function
End Class
