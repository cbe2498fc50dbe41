''' <summary>
''' Integrand ρ·N_i·N_j for a consistent scalar mass matrix, Etype by Etype. The density comes
''' from a function of the natural coordinates, so it may vary inside the element. No Jacobian
''' determinant or integration weight is applied here.
''' </summary>
Friend Class IntegrandMatrixMass
    Implements IIntegrandMatrix

    ''' <summary>
    ''' A scalar such as density given at a point in the element's natural coordinates.
    ''' </summary>
    Public Delegate Function LocalPositionScalar(r As Double, s As Double, t As Double) As Double

    Private ThisElement As ElementWrapper
    Private Density As LocalPositionScalar
    Private NodeCoordinates() As VectorDouble
    Private Dimension As Integer
    Private ThicknessOrArea As Double
    Private IsAxi As Boolean

    ''' <summary>
    ''' dimension is 3 for solids, 2 for planar elements (scaled by thicknessOrArea, or by x, per
    ''' radian, when isAxi) and 1 for lines (scaled by thicknessOrArea as the cross-section area).
    ''' </summary>
    Public Sub New(thisElement As ElementWrapper, density As LocalPositionScalar, nodeCoordinates() As VectorDouble, dimension As Integer, thicknessOrArea As Double, isAxi As Boolean)
        Me.ThisElement = thisElement
        Me.Density = density
        Me.NodeCoordinates = nodeCoordinates
        Me.Dimension = dimension
        Me.ThicknessOrArea = thicknessOrArea
        Me.IsAxi = isAxi
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Room for up to 27 nodes, indexed from 1.
        Dim shapeFunctions(27) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If

        Dim factor As Double = Density(R, S, T)
        Select Case Dimension
            Case 2
                If IsAxi Then
                    ' Per radian of revolution of radius x, as LoadableKuEqualsF keeps the loads.
                    Dim x As Double = 0
                    For nodeNo = 1 To ThisElement.Etype
                        x += shapeFunctions(nodeNo) * NodeCoordinates(nodeNo).X
                    Next
                    factor *= x
                Else
                    factor *= ThicknessOrArea
                End If
            Case 1
                factor *= ThicknessOrArea
        End Select

        Dim mass As New LittleMatrix(ThisElement.Etype, ThisElement.Etype)
        For row = 1 To ThisElement.Etype
            For column = 1 To ThisElement.Etype
                mass(row, column) = shapeFunctions(row) * shapeFunctions(column) * factor
            Next
        Next
        Return mass
    End Function
End Class
