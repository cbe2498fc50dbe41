''' <summary>
''' Integrand ∇N_i^T σ ∇N_j of the geometric (stress) stiffness of a solid element, Etype square;
''' the caller copies each entry onto the x, y and z dofs. σ is the stress at the point from the
''' given displacements, less thermal strain and, when potentials are given, piezoelectric stress.
''' </summary>
Friend Class IntegrandMatrixStressStiffnessSolid
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeDisplacements() As VectorDouble
    Private TemperatureDiffs() As Double
    Private NodePotentials() As Double
    Private Pose As ElementPose
    Private Incompatible As IncompatibleHex8
    Private NodeCoordinates() As VectorDouble
    Private Elasticity As LittleMatrix
    Private EMatrixTransposed As LittleMatrix
    Private AlphaX, AlphaY, AlphaZ As Double

    ''' <summary>
    ''' temperatureDiffs and nodePotentials are per local node, indexed from 1; nodePotentials may
    ''' be Nothing. incompatible is Nothing unless the element uses incompatible modes.
    ''' </summary>
    Public Sub New(thisElement As ElementWrapper, nodeDisplacements() As VectorDouble, temperatureDiffs() As Double, nodePotentials() As Double, pose As ElementPose, incompatible As IncompatibleHex8)
        Me.ThisElement = thisElement
        Me.NodeDisplacements = nodeDisplacements
        Me.TemperatureDiffs = temperatureDiffs
        Me.NodePotentials = nodePotentials
        Me.Pose = pose
        Me.Incompatible = incompatible
        NodeCoordinates = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        Elasticity = thisElement.ElasticityTensor(pose).Matrix
        If nodePotentials IsNot Nothing Then EMatrixTransposed = thisElement.PiezoelectricEMatrix(pose).Transpose
        AlphaX = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff1)
        AlphaY = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff2)
        AlphaZ = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff3)
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim stress() As Double = SolutionVariableCollection.StressSolidAtOnePoint(ThisElement, NodeCoordinates, TemperatureDiffs, NodeDisplacements, Elasticity, R, S, T, AlphaX, AlphaY, AlphaZ, EMatrixTransposed, NodePotentials, Pose, Incompatible)
        ' The stress tensor from its six components, in the order of ContractTensorIndices.
        Dim sigma As New LittleMatrix(3, 3)
        For a = 1 To 3
            For b = 1 To 3
                sigma(a, b) = stress(CommonUtilities.ContractTensorIndices(a, b))
            Next
        Next
        Dim etype As Integer = ThisElement.Etype
        Dim gradient As New LittleMatrix(3, etype)
        For node = 1 To etype
            For k = 1 To 3
                gradient(k, node) = inverseJacobian(k, 1) * NR(node) + inverseJacobian(k, 2) * NS(node) + inverseJacobian(k, 3) * NT(node)
            Next
        Next
        Dim GTS As New LittleMatrix(etype, 3)
        GTS.MatrixMatrixMultiply(gradient, sigma, 1, True, False)
        Dim out As New LittleMatrix(etype, etype)
        out.MatrixMatrixMultiply(GTS, gradient, 1, False, False)
        Return out
    End Function
End Class
