Public Enum AnalysisTypeType
  ''' <summary>
  ''' The bounds alias Static2D and BeamSection2D; all kinds between are contiguous.
  ''' </summary>
  MinCode = 1
  MaxCode = 16

  Static2D = 1
  StaticAxi = 2
  Static3D = 3
  Eigen3D = 4

  DynResp2D = 5
  DynRespAxi = 6
  DynResp3D = 7

  ThermalSteady3D = 8
  ThermalTransient3D = 9

  DCCurrent3D = 10

  HelmholtzAcoustic2D = 11
  HelmholtzAcoustic3D = 12

  Buckling3D = 13

  Nonlinear3D = 14
  NonlinearDynResp3D = 15

  BeamSection2D = 16

End Enum
