' Finds damped acoustic modes as a quadratic eigenvalue problem and writes them into the model's
' mode results. Models with more than one used material, or with contact, constraint-equation or
' node-surface-coupling properties, are rejected before any work is done. The eigen system is then
' built in a fixed order: DOFs, MPC ordering, non-zero structure, allocation, element and property
' assembly, MPC application, solve and MPC removal. A True return from progress.AddMessage means
' the run stops and False is returned. Only eigenvalues with non-negative imaginary part are kept,
' as frequency, decay rate and real and imaginary pressure shapes.
Imports System.Collections.Generic
Module SolverComplexAcoustic

    Public Function SolveComplexAcoustic( _
       Model As ModelData, progress As SolverProgressWindow, poses As List(Of ElementPose), _
       ByVal userPathify As DelegateStringToString) As Boolean

        ' An empty or null string means the material check passed; any other text becomes the
        ' error shown.
        Dim SolvingText As String = Model.Components.HasMultipleUsedMaterials(New MaterialToElement(Model))
        If Not String.IsNullOrEmpty(SolvingText) Then
            Throw New SolverException(SolvingText)
        End If
        If Model.SelectionProperties.HasType(Of spContact)() Then
            Throw New SolverException( _
               CommonUtilities.Capitalize(spContact.DefaultNameShared) + " can not be used with " + _
               spImpedance.DefaultNameShared + ".")
        End If
        If Model.SelectionProperties.HasType(Of spConstraintEquation)() Then
            Throw New SolverException( _
               CommonUtilities.Capitalize(spConstraintEquation.DefaultNameShared) + " can not be used with " + _
               spImpedance.DefaultNameShared + ".")
        End If
        If Model.SelectionProperties.HasType(Of spNodeSurfaceCoupling)() Then
            Throw New SolverException( _
               CommonUtilities.Capitalize(spNodeSurfaceCoupling.DefaultNameShared) + " can not be used with " + _
               spImpedance.DefaultNameShared + ".")
        End If
        ' Eigenvalues of this real quadratic problem come in complex-conjugate pairs, so twice the
        ' requested count is asked for.
        Dim Stiffness As New LoadableQuadraticEigenvalue( _
           Model.NumNodes, Model.NumberOfModes * 2, True) ' 2 modes requested gives 4 values

        Dim UsedDofs As IEnumerable(Of NodeAndDof) = Model.DofsForSolver(poses)
        Dim Mpcs As IEnumerable(Of MpcLowLevel)

        If progress.AddMessage("Allocating matrices") Then
            Return False
        End If
        Mpcs = Model.ApplyMpcs.MpcsForSolver
        ' Every DOF must be added before MPCs are placed in the ordering, and both must come
        ' before the non-zero structure is defined.
        Stiffness.ResetStructure()

        For Each n As NodeAndDof In UsedDofs
            Stiffness.AddDof(n.NodeId, n.Dof)
        Next n

        Stiffness.AddMpcsToDofOrdering(Mpcs)

        Stiffness.StartDefiningNonZeros()
        ' Each MPC adds its own coupling entries to the structure, so that allocation leaves room
        ' for them.
        Stiffness.AddElementsToStructure(Model.ElementListForSolver(Model.NumElements))
        For Each A In Mpcs
            Stiffness.AddMpcToNonZeroStructure(A)
        Next

        Stiffness.AllocateMatrix()

        If progress.AddMessage("Assembling matrices") Then
            Return False
        End If

        ' Elements are numbered from 1, and poses is indexed by the same element number.
        For ElementCount As Integer = 1 To Model.NumElements ' Mass and stiffness matrices:
            Stiffness.ApplyStiffnessMatrix(ElementMatrices.ElementStiffness(Model.Element(ElementCount), Model.AnalysisType, Nothing, poses(ElementCount), Model.IncompatibleModeHex8))
            Stiffness.ApplyMassMatrix(ElementMatrices.ElementMass( _
                                Model.AnalysisType, Model.Element(ElementCount), ElementCount, poses(ElementCount)))
        Next ElementCount

        ' Selection properties add their own terms to the system after the element matrices are in
        ' place.
        Model.SelectionProperties.ApplyMatrices(Model, Nothing, Nothing, Stiffness, poses)

        Stiffness.ApplyMpcs(Mpcs)

        progress.AddMessage("Solving matrices")
        Stiffness.Solve( _
           progress, CommonCode.TempFolder, _
           Model.SelectionProperties, userPathify)
        If progress.AddMessage("+") Then
            Return False
        End If

        ' MPCs are removed after the solve, so eigenvectors are reported on the original DOFs.
        Stiffness.UnApplyMpcs(Mpcs)

        ' An odd count would break the conjugate pairing assumed below, so it is treated as an
        ' error.
        If Stiffness.ActualNumberOfModes Mod 2 <> 0 Then
            Throw New Exception("E268343 " + CStr(Stiffness.ActualNumberOfModes))
        End If
        ' If no eigenvalue has a non-negative imaginary part, the default of 1 keeps every mode.
        Dim FirstPositiveMode As Integer = 1
        ' Find mode number of first non-negative mode
        For Mode As Integer = 1 To Stiffness.ActualNumberOfModes
            If Stiffness.EigenValue(Mode).imag >= 0 Then
                FirstPositiveMode = Mode
                Exit For
            End If
        Next
        ' Stored modes are renumbered from 1. Example: for imaginary parts -w2, -w1, w1, w2, the
        ' first kept value is 3, so solver modes 3 and 4 become modes 1 and 2.
        For Mode As Integer = FirstPositiveMode To Stiffness.ActualNumberOfModes
            Dim ModalMode As Integer = Mode - FirstPositiveMode + 1
            ' The imaginary part is the angular frequency and the negated real part is the decay
            ' rate. Example: eigenvalue -3 + 628.3i gives about 100 Hz and a decay rate of 3.
            Model.Modes.NativeFrequency(ModalMode) = Stiffness.EigenValue(Mode).imag / (2 * Math.PI)
            Model.Modes.NativeDecayRate(ModalMode) = -Stiffness.EigenValue(Mode).real
            ' Only pressure DOFs are stored; real parts go to the field variable mapped from the
            ' DOF, and imaginary parts go to PressureImaginary.
            For Each NDV As NodeDofValue In Stiffness.EigenVectorRealCopy(Mode).GetAll
                If NDV.Dof = PointLoad.PointLoadType.Pressure Then
                    Model.Modes(ModalMode, CommonCode.FieldVariableFromDof(NDV.Dof), NDV.NodeId) = NDV.Value
                End If
            Next
            For Each NDV As NodeDofValue In Stiffness.EigenVectorImagCopy(Mode).GetAll
                If NDV.Dof = PointLoad.PointLoadType.Pressure Then
                    Model.Modes(ModalMode, FieldVariableType.PressureImaginary, NDV.NodeId) = NDV.Value
                End If
            Next
        Next

        Return True

    End Function

End Module
