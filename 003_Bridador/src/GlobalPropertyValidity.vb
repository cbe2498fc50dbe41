''' <summary>
''' Which analysis settings (PropID) an analysis type and solver need, can use or reject. The
''' settings dialog enables its controls with Useful, and the model's checks report a missing
''' Required setting or a set one that is not Allowed.
''' </summary>
Friend NotInheritable Class GlobalPropertyValidity

    Private Sub New()
    End Sub

    Public Shared Function Required(prop As PropID, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return Validity(prop, analysisType, solver) = VALID.REQD
    End Function

    Public Shared Function Useful(prop As PropID, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Dim v = Validity(prop, analysisType, solver)
        Return v = VALID.REQD Or v = VALID.USEFUL
    End Function

    ''' <summary>
    ''' Allowed includes settings that are ignored.
    ''' </summary>
    Public Shared Function Allowed(prop As PropID, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return Validity(prop, analysisType, solver) <> VALID.NOTALLOWED
    End Function

    Private Shared Function IsTransient(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D,
                 AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.NonlinearDynResp3D
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function Validity(prop As PropID, analysisType As AnalysisTypeType, solver As SolverType) As VALID
        ' Time-dependent analyses need a time period; nonlinear static may have one to step
        ' through loads that vary with time.
        Dim transient = IsTransient(analysisType)
        Dim timed = transient Or analysisType = AnalysisTypeType.Nonlinear3D
        Select Case prop
            Case PropID.TimePeriod
                If transient Then Return VALID.REQD
                If analysisType = AnalysisTypeType.Nonlinear3D Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.TimeStep
                ' The internal solver steps with a fixed size; the external ones take it as the
                ' first increment.
                If transient And solver = SolverType.Internal Then Return VALID.REQD
                If timed Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.AutomaticTimeStepping, PropID.MaxAndMinTimeStep
                ' The explicit solver always chooses its own steps.
                If solver = SolverType.Radioss And analysisType = AnalysisTypeType.NonlinearDynResp3D Then
                    Return If(prop = PropID.AutomaticTimeStepping, VALID.REQD, VALID.USEFUL)
                End If
                If timed And (solver = SolverType.CCX Or solver = SolverType.CodeAster) Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.KeepEveryNthTimeStep
                ' Every-n output is the default output choice, so analyses without time ignore it
                ' rather than reject it.
                Return If(timed, VALID.USEFUL, VALID.IGNORED)

            Case PropID.RegularTimePoints, PropID.ListOfTimePoints
                If timed And solver <> SolverType.Internal Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.NumberOfModes
                If analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D Then Return VALID.REQD
                If analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.DynResp3D Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.ModalResponse
                If analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.DynResp3D Then Return VALID.USEFUL
                Return VALID.NOTALLOWED

            Case PropID.EigenShiftPoint
                ' The internal solver's buckling eigenvalues are found about the shift point, so
                ' it needs one.
                If analysisType = AnalysisTypeType.Buckling3D Then Return If(solver = SolverType.Internal, VALID.REQD, VALID.USEFUL)
                Return VALID.NOTALLOWED

            Case PropID.ConvergenceTolerance
                ' Only the internal solver's iterations take the tolerance.
                If solver <> SolverType.Internal Then Return VALID.NOTALLOWED
                Select Case analysisType
                    Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Nonlinear3D,
                         AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D
                        Return VALID.USEFUL
                    Case Else
                        Return VALID.NOTALLOWED
                End Select

            Case Else
                Return VALID.NOTALLOWED
        End Select
    End Function

End Class
