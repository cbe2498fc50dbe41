' Supplies a 27-point rule on the cube from -1 to 1, using three offsets per axis
' (-0.774596669241483, 0 and +0.774596669241483) in every combination. Each point's weight is the
' product of its three per-axis weights. GetInstance hands out one shared instance, and points are
' numbered 1 to 27 with R varying fastest, then S, then T.
Partial Friend Class IntegrationPointsHex27
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsHex27
        Return Instance
    End Function


    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 27
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' pointNo Mod 3 maps 1, 2 and 3 to 1, 2 and 0, so R cycles through -, 0 and + at each
        ' step; point 14 gives 2, so R = 0.
        Select Case pointNo Mod 3
            Case 1 : Return -0.774596669241483
            Case 2 : Return 0
            Case 0 : Return +0.774596669241483
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        ' Integer division binds tighter than Mod, so this reads ((pointNo - 1) \ 3) Mod 3; point
        ' 14 gives 13 \ 3 = 4, and 4 Mod 3 = 1, so S = 0.
        Select Case (pointNo - 1) \ 3 Mod 3
            Case 0 : Return -0.774596669241483
            Case 1 : Return 0
            Case 2 : Return +0.774596669241483
        End Select
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        ' Point 14 gives 13 \ 9 = 1, so T = 0; points 1 to 9 all lie on the lowest layer.
        Select Case (pointNo - 1) \ 9
            Case 0 : Return -0.774596669241483
            Case 1 : Return 0
            Case 2 : Return +0.774596669241483
        End Select
    End Function


    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight

        ' Wi goes with a zero coordinate and Wj with a nonzero one, so a point's weight holds one
        ' Wi for each zero among R, S and T. The centre point, 14, gets Wi cubed and the corners
        ' get Wj cubed, and all weights sum to (5/9 + 8/9 + 5/9) cubed = 8.
        Dim Wi As Double = 8.0 / 9.0
        Dim Wj As Double = 5.0 / 9.0

        Select Case pointNo
            Case 1 : Return Wj * Wj * Wj
            Case 2 : Return Wi * Wj * Wj
            Case 3 : Return Wj * Wj * Wj
            Case 4 : Return Wi * Wj * Wj
            Case 5 : Return Wi * Wi * Wj
            Case 6 : Return Wi * Wj * Wj
            Case 7 : Return Wj * Wj * Wj
            Case 8 : Return Wi * Wj * Wj
            Case 9 : Return Wj * Wj * Wj
            Case 10 : Return Wi * Wj * Wj
            Case 11 : Return Wi * Wi * Wj
            Case 12 : Return Wi * Wj * Wj
            Case 13 : Return Wi * Wi * Wj
            Case 14 : Return Wi * Wi * Wi
            Case 15 : Return Wi * Wj * Wi
            Case 16 : Return Wi * Wj * Wj
            Case 17 : Return Wi * Wi * Wj
            Case 18 : Return Wi * Wj * Wj
            Case 19 : Return Wj * Wj * Wj
            Case 20 : Return Wi * Wj * Wj
            Case 21 : Return Wj * Wj * Wj
            Case 22 : Return Wi * Wj * Wj
            Case 23 : Return Wi * Wi * Wj
            Case 24 : Return Wi * Wj * Wj
            Case 25 : Return Wj * Wj * Wj
            Case 26 : Return Wi * Wj * Wj
            Case 27 : Return Wj * Wj * Wj
        End Select
    End Function
End Class
