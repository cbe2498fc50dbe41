''' <summary>
''' Pressures and traction loads have many similar functions
''' </summary>
Friend Interface IPressureOrTraction

  ''' <summary>
  ''' Apply an equivalent force to each node.
  ''' Includes prestress scaling for MEC file.
  ''' </summary>
  Sub ApplyLoadsAtTimeForCcx(model As ModelData, equations As ILoadable, time As Double, poses As List(Of ElementPose))

  ''' <summary>
  ''' Eg. 2x2 sampling points. Used for CCX.
  ''' </summary>
  Function SamplingPointsForCcx(model As ModelData, poses As List(Of ElementPose)) As List(Of VectorDouble)

  ''' <summary>
  ''' Zero when there is shear in
  ''' </summary>
  Function NormalPressureLoad() As LoadScalar

  ''' <summary>
  ''' Zero when there is pressure in
  ''' </summary>
  Function XYZPressureLoad() As LoadVector

End Interface
