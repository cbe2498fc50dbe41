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

  ''' <summary>
  ''' Analysis types named by some load and solver files but not offered by this program: they lie
  ''' outside MinCode to MaxCode, have no file code, and no model has them, so the cases that test
  ''' for them never apply.
  ''' </summary>
  Eigen2D = 17
  Modal2D = 18
  Buckling2D = 19
  FrequencySweep2D = 20
  AcousticModalResponse3D = 21
  HeatTransferSteady3DThenStructuralStatic = 22
  NonNewtonianVelocity = 23

End Enum
