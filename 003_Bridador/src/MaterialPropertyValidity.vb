''' <summary>
''' Which material properties an analysis type and solver use (Useful), and which of those must
''' not be left at 0 for the material's chosen types (Required). The material dialog greys out
''' properties that are not useful, and the material's error check reports a required property
''' that is 0.
''' </summary>
Friend NotInheritable Class MaterialPropertyValidity

    Private Sub New()
    End Sub

    Private Shared Function IsMechanical(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D,
                 AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D,
                 AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function IsDynamic(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.NonlinearDynResp3D
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function IsThermal(analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
    End Function

    Private Shared Function IsAcoustic(analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D
    End Function

    ''' <summary>
    ''' Whether the analysis uses the property. usesShellsOrCurvedBeams is True when the material is
    ''' on 3D shells or curved (LINE3) beams, whose thickness and section then always matter.
    ''' </summary>
    Public Shared Function Useful(prop As MaterialProp, analysisType As AnalysisTypeType, solver As SolverType, usesShellsOrCurvedBeams As Boolean) As Boolean
        Dim mechanical = IsMechanical(analysisType)
        Select Case prop
            Case MaterialProp.PlaneStrain
                Return analysisType = AnalysisTypeType.Static2D Or analysisType = AnalysisTypeType.DynResp2D
            Case MaterialProp.ShearFlexibility, MaterialProp.ShearFactorV, MaterialProp.ShearFactorW, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ
                Return mechanical
            Case MaterialProp.ShearCenterV, MaterialProp.ShearCenterW
                Return mechanical And solver = SolverType.Internal
            Case MaterialProp.Perimeter
                ' Convection and radiation on beams act on the perimeter.
                Return IsThermal(analysisType)
            Case MaterialProp.FirstGeometric To MaterialProp.LastGeometric
                Return True
            Case MaterialProp.SpeedOfSound
                Return IsAcoustic(analysisType)
            Case MaterialProp.ThermalExpansionCoeff, MaterialProp.ThermalExpansionCoeffU, MaterialProp.ThermalExpansionCoeffV, MaterialProp.ThermalExpansionCoeffW
                Return mechanical
            Case MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                Return mechanical
            Case MaterialProp.FirstDensity To MaterialProp.LastDensity
                ' Mass also carries gravity and centrifugal loads in static analyses.
                Return mechanical Or analysisType = AnalysisTypeType.ThermalTransient3D Or IsAcoustic(analysisType)
            Case MaterialProp.SpecificHeat
                Return analysisType = AnalysisTypeType.ThermalTransient3D
            Case MaterialProp.FirstThermal To MaterialProp.LastThermal
                Return IsThermal(analysisType)
            Case MaterialProp.Resistance, MaterialProp.Conductivity, MaterialProp.ConductivityU, MaterialProp.ConductivityV, MaterialProp.ConductivityW
                Return analysisType = AnalysisTypeType.DCCurrent3D
            Case MaterialProp.FirstEM To MaterialProp.LastEM
                ' Permittivities: no electrostatic analysis here, only piezoelectric coupling.
                Return mechanical And solver = SolverType.Internal
            Case MaterialProp.FirstFailure To MaterialProp.LastFailure
                Return mechanical
            Case MaterialProp.FirstPiezoelectric To MaterialProp.LastPiezoelectric
                Return mechanical And solver = SolverType.Internal
            Case MaterialProp.FirstPlastic To MaterialProp.LastPlastic
                Return analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Whether prop must be non-zero: it belongs to materialType (the material's type in the
    ''' property's group), the analysis uses it, and 0 would make the element singular or massless,
    ''' e.g. a Young's modulus, a plate thickness, or a density in a dynamic analysis. Properties
    ''' where 0 is meaningful (Poisson's ratio, expansion, off-diagonal terms) are never required.
    ''' </summary>
    Public Shared Function Required(prop As MaterialProp, analysisType As AnalysisTypeType, solver As SolverType,
                                    materialType As MaterialTypeType, mechanicalType As MaterialTypeType, plasticType As MaterialTypeType,
                                    usesShellsOrCurvedBeams As Boolean) As Boolean
        If Not MaterialProperties.PropertiesForType(materialType).Contains(prop) Then Return False
        If Not Useful(prop, analysisType, solver, usesShellsOrCurvedBeams) Then Return False
        Select Case prop
            Case MaterialProp.FirstGeometric, MaterialProp.Ca, MaterialProp.Cb, MaterialProp.Cc, MaterialProp.Cd,
                 MaterialProp.Ta, MaterialProp.Tb, MaterialProp.Tc, MaterialProp.Td, MaterialProp.La, MaterialProp.Lb, MaterialProp.Lc,
                 MaterialProp.Ia, MaterialProp.Ib, MaterialProp.Ic, MaterialProp.Id, MaterialProp.Recta, MaterialProp.Rectb,
                 MaterialProp.RectThickness, MaterialProp.RoundOD, MaterialProp.Area, MaterialProp.Iyy, MaterialProp.Izz
                Return True
            Case MaterialProp.TorsionConstant
                Return IsMechanical(analysisType) And Not ModelData.Is2D(analysisType)
            Case MaterialProp.YoungsModulus, MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW,
                 MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU,
                 MaterialProp.SpringConstant, MaterialProp.DampingCoefficient, MaterialProp.GapStiffness, MaterialProp.HyperElasticC10,
                 MaterialProp.C11, MaterialProp.C22, MaterialProp.C33, MaterialProp.C44, MaterialProp.C55, MaterialProp.C66,
                 MaterialProp.S11, MaterialProp.S22, MaterialProp.S33, MaterialProp.S44, MaterialProp.S55, MaterialProp.S66
                Return True
            Case MaterialProp.Density
                ' Dynamic analyses need mass wherever there is stiffness.
                Return (IsDynamic(analysisType) And mechanicalType <> MaterialTypeType.NoMechanicalType) Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case MaterialProp.ThermalConductivity, MaterialProp.ThermalConductivityU, MaterialProp.ThermalConductivityV, MaterialProp.ThermalConductivityW,
                 MaterialProp.SpecificHeat, MaterialProp.Resistance, MaterialProp.Conductivity, MaterialProp.ConductivityU, MaterialProp.ConductivityV, MaterialProp.ConductivityW
                Return True
            Case MaterialProp.FirstPlastic
                ' The yield stress, once a plastic model is chosen.
                Return plasticType <> MaterialTypeType.NoPlasticType
            Case Else
                Return False
        End Select
    End Function

End Class
