' Supplies a 27-point pyramid rule as a lazily created shared instance, made of three height
' layers of 3-by-3 points whose R and S offsets shrink toward the top. Each point's weight is one
' per-layer factor times two in-plane factors, Wi for an outer position and Wj for the middle one.
Partial Friend Class IntegrationPointsPyr27
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsPyr27
        Return Instance
    End Function


    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 27
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R

        ' R stays constant over each run of three points while S cycles through -, 0 and + within
        ' it. So points 1 to 9 form the top layer, 10 to 18 the middle and 19 to 27 the bottom.
        ' Each offset equals 0.774596669241483 times (1 - T), e.g. 0.7746 * (1 - 0.705) = 0.2285.
        Select Case pointNo
            Case 1 To 3 : Return -0.22850430565396754
            Case 4 To 6 : Return 0
            Case 7 To 9 : Return 0.22850430565396754
            Case 10 To 12 : Return -0.5058087078539246
            Case 13 To 15 : Return 0
            Case 16 To 18 : Return 0.5058087078539246
            Case 19 To 21 : Return -0.7180557413198884
            Case 22 To 24 : Return 0
            Case 25 To 27 : Return 0.7180557413198884
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1, 4, 7 : Return -0.22850430565396754
            Case 2, 5, 8 : Return 0
            Case 3, 6, 9 : Return 0.22850430565396754
            Case 10, 13, 16 : Return -0.5058087078539246
            Case 11, 14, 17 : Return 0
            Case 12, 15, 18 : Return 0.5058087078539246
            Case 19, 22, 25 : Return -0.7180557413198884
            Case 20, 23, 26 : Return 0
            Case 21, 24, 27 : Return 0.7180557413198884
        End Select
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        ' Layers run from top to bottom; the lower layers use the larger offsets listed in R.
        Select Case pointNo
            Case 1 To 9 : Return 0.705002209888498
            Case 10 To 18 : Return 0.347003766038352
            Case 19 To 27 : Return 0.07299402407315
        End Select
    End Function

    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight

        ' A layer's corner points take Wi twice, its edge midpoints take Wi and Wj, and its centre
        ' takes Wj twice. The in-plane factors sum to (0.5556 + 0.8889 + 0.5556) squared = 4 and
        ' the layer factors to about 0.3333, so all weights sum to about 4/3.
        Dim Wi = 0.5555555555555556
        Dim Wj = 0.8888888888888888
        Dim Wt5 = 0.029950703008581
        Dim Wt3 = 0.146246269259866
        Dim Wt1 = 0.157136361064887


        Select Case pointNo
            Case 1, 3, 7, 9 : Return Wt5 * Wi * Wi
            Case 2, 4, 6, 8 : Return Wt5 * Wi * Wj
            Case 5 : Return Wt5 * Wj * Wj
            Case 10, 12, 16, 18 : Return Wt3 * Wi * Wi
            Case 11, 13, 15, 17 : Return Wt3 * Wi * Wj
            Case 14 : Return Wt3 * Wj * Wj
            Case 19, 21, 25, 27 : Return Wt1 * Wi * Wi
            Case 20, 22, 24, 26 : Return Wt1 * Wi * Wj
            Case 23 : Return Wt1 * Wj * Wj
        End Select

    End Function
End Class
