''' <summary>
''' Reports whether a solver can run a given analysis type. Internal covers every listed type from
''' MinCode to Buckling3D but not Nonlinear3D, NonlinearDynResp3D or MaxCode. CCX covers the same
''' types except DCCurrent3D and the two Helmholtz acoustic types, and adds Nonlinear3D and
''' NonlinearDynResp3D. Mystran is accepted only for Static3D, Eigen3D and Buckling3D. CodeAster is
''' accepted only for Nonlinear3D and MaxCode, and Radioss only for NonlinearDynResp3D. Any analysis
''' type outside the listed cases returns False for every solver.
''' </summary>
Public Class AnalysisTypeValidity
  Public Shared Function Useful(solver As SolverType, analysisType As AnalysisTypeType) As Boolean
    Select Case analysisType
      Case AnalysisTypeType.MinCode
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.Static3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX Or
          solver = SolverType.Mystran
      Case AnalysisTypeType.StaticAxi
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.Eigen3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX Or
          solver = SolverType.Mystran
      Case AnalysisTypeType.DynResp2D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.DynResp3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.DynRespAxi
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.ThermalSteady3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.ThermalTransient3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX
      Case AnalysisTypeType.DCCurrent3D
        Return solver = SolverType.Internal
      Case AnalysisTypeType.HelmholtzAcoustic2D
        Return solver = SolverType.Internal
      Case AnalysisTypeType.HelmholtzAcoustic3D
        Return solver = SolverType.Internal
      Case AnalysisTypeType.Buckling3D
        Return solver = SolverType.Internal Or
          solver = SolverType.CCX Or
          solver = SolverType.Mystran
      Case AnalysisTypeType.Nonlinear3D
        Return solver = SolverType.CCX Or
          solver = SolverType.CodeAster
      Case AnalysisTypeType.NonlinearDynResp3D
        Return solver = SolverType.CCX Or
          solver = SolverType.Radioss
      Case AnalysisTypeType.MaxCode
        Return solver = SolverType.CodeAster
      Case Else
        Return False
    End Select
  End Function
End Class
