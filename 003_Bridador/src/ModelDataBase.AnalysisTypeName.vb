Partial Class ModelDataBase

    ''' <summary>
    ''' The name of an analysis type as shown to the user, e.g. in the tree and in messages.
    ''' </summary>
    Public Shared Function AnalysisTypeName(analysisType As AnalysisTypeType) As String
        ' Each analysis type has its own fixed display text. The strings are not built from the
        ' enum member names, so renaming a member does not change what the user sees.
        Select Case analysisType
            Case AnalysisTypeType.Static2D : Return "Static 2D"
            Case AnalysisTypeType.StaticAxi : Return "Static axisymmetric"
            Case AnalysisTypeType.Static3D : Return "Static 3D"
            Case AnalysisTypeType.Eigen3D : Return "Modal 3D"
            Case AnalysisTypeType.DynResp2D : Return "Dynamic response 2D"
            Case AnalysisTypeType.DynRespAxi : Return "Dynamic response axisymmetric"
            Case AnalysisTypeType.DynResp3D : Return "Dynamic response 3D"
            Case AnalysisTypeType.ThermalSteady3D : Return "Thermal steady state"
            Case AnalysisTypeType.ThermalTransient3D : Return "Thermal transient"
            Case AnalysisTypeType.DCCurrent3D : Return "DC current"
            Case AnalysisTypeType.HelmholtzAcoustic2D : Return "Acoustic 2D"
            Case AnalysisTypeType.HelmholtzAcoustic3D : Return "Acoustic 3D"
            Case AnalysisTypeType.Buckling3D : Return "Buckling 3D"
            Case AnalysisTypeType.Nonlinear3D : Return "Nonlinear static 3D"
            Case AnalysisTypeType.NonlinearDynResp3D : Return "Nonlinear dynamic response 3D"
            Case AnalysisTypeType.BeamSection2D : Return "Beam section 2D"
            ' A value with no case of its own falls back to its underlying integer. For example, a
            ' value of 20 reads "Analysis type 20", so the result is never empty.
            Case Else : Return "Analysis type " & CInt(analysisType)
        End Select
    End Function

End Class
