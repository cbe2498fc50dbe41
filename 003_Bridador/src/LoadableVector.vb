' Collects loads into solver vectors through ILoadable, ignoring stiffness, damping and
' node-transform calls. LoadableModalResponse projects each nodal load onto the eigenvectors,
' adding to one generalized load per mode at the time step set by SetTimeStep, which must be
' called before the loads for that step arrive. LoadableVector adds loads straight into a
' GlobalVector indexed by constraint dofs. It can also gather the diagonal of element mass
' matrices and fill prescribed values from multi-point constraints.
Imports BridadorInterfaces

Class LoadableModalResponse
    Implements ILoadable

    ''' <summary>
    ''' Indexed as (mode, time step), with modes running from 1 to NumberOfModes; the array passed
    ''' to the constructor is written in place, so the caller's array holds the result.
    ''' </summary>
    Private GeneralizedLoadVectors As Double(,)
    Private EigenVectors() As GlobalVector
    ''' <summary>
    ''' Stays 0 until SetTimeStep is called, so loads applied earlier go into step column 0.
    ''' </summary>
    Private TimeStepId As Integer
    Private NumberOfModes As Integer
    Private DofMeaningProvider As IDofKnower

    Public Sub New(dofMeaningProvider As IDofKnower, loadedEVectors As Double(,), eigenVectors() As GlobalVector, numberOfModes As Integer)
        GeneralizedLoadVectors = loadedEVectors
        Me.EigenVectors = eigenVectors
        Me.NumberOfModes = numberOfModes
        Me.DofMeaningProvider = dofMeaningProvider
    End Sub

    Public Sub SetTimeStep(TimeStepId As Integer)
        Me.TimeStepId = TimeStepId
    End Sub

    Public Sub ApplyConstraint(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
        ' The dof is used as given, whereas ApplyLoad first converts a load dof into its
        ' constraint dof.
        ApplyToArray(nodeId, dof, value)
    End Sub


    Public Sub ApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double) Implements ILoadable.ApplyLoad
        ApplyToArray(nodeId, CommonUtilities.DofLoadToConstraint(dof), value)
    End Sub

    Private Sub ApplyToArray(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
        Dim globalDof = DofMeaningProvider.GetGlobalDof(nodeId, dof)
        ' A negative global dof is skipped, so such a load adds nothing.
        If globalDof >= 0 Then
            For n = 1 To NumberOfModes
                ' The generalized load of mode n grows by the eigenvector component at that dof
                ' times the load; for example, a component of 0.2 and a load of 50 add 10, and
                ' repeated calls accumulate.
                GeneralizedLoadVectors(n, TimeStepId) += EigenVectors(n).ValueByGlobalDof(globalDof) * value
            Next
        End If
    End Sub

    Public Sub ApplyStiffnessMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
        ' Element matrices do not contribute to the modal load projection.
        Return
    End Sub

    Public Sub ApplyMassMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
        Return
    End Sub

    Public Sub ApplyDampingMatrix(matrixReal As ElementMatrix, matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
        Return
    End Sub

    Public Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        Return
    End Sub
End Class

'Applies loads into a GlobalVector class.
Class LoadableVector
    Implements ILoadable

    Private _Vector As GlobalVector

    Private Axisymmetric As Boolean
    Private IsMassMatrix As Boolean

    ''' <summary>
    ''' isAxi divides every later load by 2π, and isMassMatrix switches ApplyMassMatrix on.
    ''' </summary>
    Public Sub New(dofKnower As IDofKnower, isAxi As Boolean, Optional isMassMatrix As Boolean = False)
        _Vector = New GlobalVector(dofKnower)
        Axisymmetric = isAxi
        Me.IsMassMatrix = isMassMatrix
    End Sub

    Public Sub ApplyMpcs(mpcs As IEnumerable(Of MpcLowLevel), Optional ignoreUnknown As Boolean = False)
        For Each mpc In mpcs
            If mpc.NumberOfRetainedTerms = 0 Then
                ' With no retained terms the constraint reads coefficient times value equals
                ' constant, so the condensed dof is set directly; a constant of 0.5 and a
                ' coefficient of 2 give 0.25, overwriting any earlier value.
                _Vector.Value(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof) = mpc.Constant / mpc.CondensedTerm.Value
            ElseIf Not ignoreUnknown Then   'E987124
                Throw New Exception("E987124")
            End If
        Next
    End Sub

    Public ReadOnly Property Vector As GlobalVector
        Get
            Return _Vector
        End Get
    End Property

    ''' <summary>
    ''' The vector is indexed by constraint dofs, so each load type maps to the dof it acts on;
    ''' point charge and current both map to electric potential, and any other type gives Invalid.
    ''' </summary>
    Private Function LoadDofToConstraintDof(dof As PointLoad.PointLoadType) As PointLoad.PointLoadType
        Select Case dof
            Case PointLoad.PointLoadType.ForceX
                Return PointLoad.PointLoadType.DisplX
            Case PointLoad.PointLoadType.ForceY
                Return PointLoad.PointLoadType.DisplY
            Case PointLoad.PointLoadType.ForceZ
                Return PointLoad.PointLoadType.DisplZ
            Case PointLoad.PointLoadType.MomX
                Return PointLoad.PointLoadType.RotX
            Case PointLoad.PointLoadType.MomY
                Return PointLoad.PointLoadType.RotY
            Case PointLoad.PointLoadType.MomZ
                Return PointLoad.PointLoadType.RotZ
            Case PointLoad.PointLoadType.HeatFlux
                Return PointLoad.PointLoadType.Temperature
            Case PointLoad.PointLoadType.PointCharge
                Return PointLoad.PointLoadType.ElectricPotential
            Case PointLoad.PointLoadType.Current
                Return PointLoad.PointLoadType.ElectricPotential
            Case Else
                Return PointLoad.PointLoadType.Invalid
        End Select
    End Function


    'Alters the load on one node directly
    Public Sub ApplyLoad(nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyLoad
        If Axisymmetric Then
            ' In axisymmetric models the load is divided by 2π, so a load of 10 adds about 1.5915;
            ' loads accumulate on the same dof.
            _Vector.Value(nodeId, LoadDofToConstraintDof(dof)) += value / (2 * Math.PI)
        Else
            _Vector.Value(nodeId, LoadDofToConstraintDof(dof)) += value
        End If
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
        Return
    End Sub
    ''' <summary>
    ''' Only diagonal terms are stored, and they are added, so a node shared by several elements
    ''' sums every element's value.
    ''' </summary>
    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
        ' When the vector is not meant for masses, mass matrices are ignored.
        If IsMassMatrix Then
            For n = 1 To matrix.NumberOfNodes
                For Each dof In matrix.Dofs()
                    ' Local node n is mapped to its global node, and only the diagonal entry for
                    ' the same node and dof is taken.
                    _Vector.Value(matrix.GlobalNode(n), dof) += matrix.Value(n, dof, n, dof)
                Next
            Next
        End If
    End Sub

    Public Sub ApplyDampingMatrix(ByVal matrixReal As ElementMatrix, ByVal matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
        Return
    End Sub

    Public Sub ApplyNodeTransform(nodeId As Integer, ByVal matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        Return        'Do nothing since a load vector is in one reference system
    End Sub


End Class
