Partial Friend Class ModelData

    ''' <summary>
    ''' Runs the internal solver on this model, which is the solution model frmSolver built, and
    ''' leaves the results in it. The analysis type chooses the Solver* routine, and the field
    ''' variables the solution objects need choose what each routine generates. Returns False when
    ''' the licence refuses the model, on a stop request, or on an error, which is reported through
    ''' progress followed by "Failed".
    ''' </summary>
    Public Function Solve(ByVal progress As SolverProgressWindow, ByVal solutionObjects As SolutionObjectCollection, ByVal userPathify As DelegateStringToString, ByVal configurationName As String) As Boolean
        ' The free edition solves models of up to ALicense.FreeNodeLimit nodes.
        Dim licenceMessage As String = Nothing
        If Not (New ALicense).SaveSolveOrScriptAllowed(NumNodes, licenceMessage) Then
            progress.AddMessage("Error: Cannot solve. " & licenceMessage)
            progress.AddMessage("Failed")
            Return False
        End If

        Dim solved As Boolean = False
        Try
            ' The result collections of this fresh solution copy learn the element size before
            ' the first mode or element value is stored, as the external runners' readers do.
            SetMaxElementNodes()
            Dim wanted As IList(Of FieldVariableType) = solutionObjects.MacrosForSolverToGenerate(Me)
            Dim poses As List(Of ElementPose) = ElementPoses()

            Select Case AnalysisType
                Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D
                    solved = SolverStatic.SolveStatic(Me, progress, Wants(wanted, FieldVariableType.DisplacementMag), Wants(wanted, FieldVariableType.RotationX),
                                                      Wants(wanted, FieldVariableType.ReactionForceMag), Wants(wanted, FieldVariableType.ReactionMomentMag),
                                                      Wants(wanted, FieldVariableType.ElectricPotential), Wants(wanted, FieldVariableType.Temperature),
                                                      poses, userPathify, True)

                Case AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D
                    Dim stressStiffnessData As StressStiffness = Nothing
                    If StressStiffnessApply() Then
                        ' Stress stiffening and buckling take their stresses from a static solve of
                        ' the same loads, whose results stay in the solution.
                        progress.AddMessage("Static solution for stress stiffening")
                        If Not SolverStatic.SolveStatic(Me, progress, True, True, Wants(wanted, FieldVariableType.ReactionForceMag), Wants(wanted, FieldVariableType.ReactionMomentMag),
                                                        Wants(wanted, FieldVariableType.ElectricPotential), Wants(wanted, FieldVariableType.Temperature),
                                                        poses, userPathify, False) Then
                            solved = False
                            Exit Select
                        End If
                        stressStiffnessData = New StressStiffness(ThermalStrainTemperatures(poses), FieldVariables, poses, spPretensionSection.LineDisplacements(Me))
                    End If
                    solved = SolverEigenvalue.SolveEigenvalue(Me, progress, stressStiffnessData, Wants(wanted, FieldVariableType.DisplacementMag), Wants(wanted, FieldVariableType.RotationX),
                                                              Wants(wanted, FieldVariableType.Pressure), WantsAny(wanted, FieldVariableType.ModalEffectiveMassTx, FieldVariableType.ModalEffectiveMassRz),
                                                              WantsAny(wanted, FieldVariableType.ModalEffectiveMassFractionTx, FieldVariableType.ModalEffectiveMassFractionRz), poses, userPathify)

                Case AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D
                    ' Impedance adds damping, which needs the complex quadratic eigenvalue solve.
                    If SelectionProperties.HasType(Of spImpedance)() Then
                        solved = SolverComplexAcoustic.SolveComplexAcoustic(Me, progress, poses, userPathify)
                    Else
                        solved = SolverEigenvalue.SolveEigenvalue(Me, progress, Nothing, False, False, True, False, False, poses, userPathify)
                    End If

                Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D
                    If ModalResponse Then
                        solved = SolverDynamicResponse.SolveModalResponse(Me, progress, Wants(wanted, FieldVariableType.DisplacementMag), Wants(wanted, FieldVariableType.RotationX),
                                                                         Wants(wanted, FieldVariableType.VelocityMag), Wants(wanted, FieldVariableType.AngularVelocityMag), poses, userPathify)
                    Else
                        solved = SolverDynamicResponse.SolveDynamicResponse(Me, progress, Wants(wanted, FieldVariableType.DisplacementMag), Wants(wanted, FieldVariableType.RotationX),
                                                                           Wants(wanted, FieldVariableType.VelocityMag), Wants(wanted, FieldVariableType.AngularVelocityMag),
                                                                           Wants(wanted, FieldVariableType.AccelerationMag), poses, userPathify)
                    End If

                Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.DCCurrent3D
                    solved = Solver1DOF.Solve1DOFSteadyState(Me, progress, Wants(wanted, FieldVariableType.Temperature), Wants(wanted, FieldVariableType.ElectricPotential), poses, userPathify)

                Case AnalysisTypeType.ThermalTransient3D
                    solved = Solver1DOF.SolveThermalTransient(Me, progress, Wants(wanted, FieldVariableType.Temperature), poses, userPathify)

                Case Else
                    progress.AddMessage("Error: " & AnalysisTypeName(AnalysisType) & " is not solved by the internal solver.")
                    solved = False
            End Select
        Catch ex As SolverException
            progress.AddMessage("Error: " & ex.Message)
            solved = False
        Catch ex As Exception
            progress.AddMessage("Error: " & ex.Message)
            solved = False
        End Try

        If solved Then
            ' The extremes are part of a solution: the "save after solve" files that frmSolver
            ' writes next carry them, and the result comparison of the testcases run scales by them.
            ' The derived variables (magnitudes, von Mises) come first, so the outputs saved here
            ' and their extremes hold them too.
            GenerateAllFieldVariables(solutionObjects)
            GenerateMaxAndMin()
            solutionObjects.DoSaveOnSolve(userPathify, Me, Sub(message As String) progress.AddMessage(message), configurationName)
        ElseIf Not progress.Cancelled Then
            progress.AddMessage("Failed")
        End If
        Return solved
    End Function

    ''' <summary>
    ''' True when the list holds the variable or, for a vector, any of its components or its
    ''' magnitude.
    ''' </summary>
    Private Shared Function Wants(ByVal wanted As IList(Of FieldVariableType), ByVal variable As FieldVariableType) As Boolean
        Dim magnitude As FieldVariableType = FieldMacroVector.VectorMag(variable)
        For Each item In wanted
            If item = variable Then Return True
            If magnitude <> FieldVariableType.None AndAlso FieldMacroVector.VectorMag(item) = magnitude Then Return True
        Next
        Return False
    End Function

    Private Shared Function WantsAny(ByVal wanted As IList(Of FieldVariableType), ByVal first As FieldVariableType, ByVal last As FieldVariableType) As Boolean
        For Each item In wanted
            If item >= first And item <= last Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Temperature differences from thermal stress and prescribed temperatures, as the stress
    ''' stiffness needs them. With time they stay zero.
    ''' </summary>
    Private Function ThermalStrainTemperatures(ByVal poses As List(Of ElementPose)) As LoadableThermalStrain
        Dim thermalStrainLoad As New LoadableThermalStrain(NumNodes)
        If Not HasTime Then
            For Each prop As ISelectionProperty In SelectionProperties.UnsuppressedItems
                If TypeOf prop Is spThermalStress Or TypeOf prop Is spTemperature Or TypeOf prop Is spNodeTemperature Then
                    prop.ApplyLoads(Me, thermalStrainLoad, Nothing, Nothing, poses)
                End If
            Next
        End If
        Return thermalStrainLoad
    End Function
End Class
