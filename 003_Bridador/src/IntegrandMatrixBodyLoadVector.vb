''' <summary>
''' Integrand for a scalar body load given as a function of global position. Entry i is N_i times
''' the load at the point, an Etype by 1 column. No Jacobian determinant or weight is applied.
''' </summary>
Friend Class IntegrandMatrixBodyLoadVector
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeCoordinates() As VectorDouble
    Private GlobalCoordinates() As VectorDouble
    Private LoadFunction As DelegateVectorToDouble

    ''' <summary>
    ''' nodeCoordinates are those the element is integrated in (a line may be rotated into its own
    ''' frame); globalCoordinates place the point where loadFunction is evaluated.
    ''' </summary>
    Public Sub New(thisElement As ElementWrapper, nodeCoordinates() As VectorDouble, globalCoordinates() As VectorDouble, loadFunction As DelegateVectorToDouble)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodeCoordinates
        Me.GlobalCoordinates = globalCoordinates
        Me.LoadFunction = loadFunction
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim shapeFunctions(27) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If
        Dim position As New VectorDouble
        For nodeNo = 1 To ThisElement.Etype
            position = position.Plus(GlobalCoordinates(nodeNo).Times(shapeFunctions(nodeNo)))
        Next
        Dim load As Double = LoadFunction(position)
        Dim integrandMatrix As New LittleMatrix(ThisElement.Etype, 1)
        For nodeNo = 1 To ThisElement.Etype
            integrandMatrix(nodeNo, 1) = shapeFunctions(nodeNo) * load
        Next
        Return integrandMatrix
    End Function
End Class
