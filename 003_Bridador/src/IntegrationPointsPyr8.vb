' Supplies an 8-point pyramid rule as a lazily created shared instance, made of two layers of four
' points placed on the diagonals of the cross-section. Points 1 to 4 form the upper layer and 5 to
' 8 the lower. Within each layer the R and S signs run (+,+), (+,-), (-,-) and (-,+).
Partial Friend Class IntegrationPointsPyr8
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsPyr8
        Return Instance
    End Function


    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 8
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' Each offset equals (1 - T) / Sqrt(3): 0.4558 * 0.5774 = 0.2632 for the upper layer and
        ' 0.8775 * 0.5774 = 0.5066 for the lower.
        Select Case pointNo
            Case 1 : Return 0.26318405556971386
            Case 2 : Return 0.26318405556971386
            Case 3 : Return -0.26318405556971386
            Case 4 : Return -0.26318405556971386
            Case 5 : Return 0.5066163033497878
            Case 6 : Return 0.5066163033497878
            Case 7 : Return -0.5066163033497878
            Case 8 : Return -0.5066163033497878
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1 : Return 0.26318405556971386
            Case 2 : Return -0.26318405556971386
            Case 3 : Return -0.26318405556971386
            Case 4 : Return 0.26318405556971386
            Case 5 : Return 0.5066163033497878
            Case 6 : Return -0.5066163033497878
            Case 7 : Return -0.5066163033497878
            Case 8 : Return 0.5066163033497878
        End Select
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1 To 4 : Return 0.544151844011225
            Case 5 To 8 : Return 0.122514822655441
        End Select
    End Function

    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' Four weights of 0.1008 and four of 0.2325 sum to about 1.3333, i.e. 4/3; the lower,
        ' wider layer carries more weight.
        Select Case pointNo
            Case 1 To 4 : Return 0.100785882079825
            Case 5 To 8 : Return 0.232547451253508
        End Select
    End Function
End Class
