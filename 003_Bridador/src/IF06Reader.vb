''' <summary>
''' Holds results read from an F06 file in settable dictionaries. Nodal vectors are keyed by integer
''' id, shell results by F06Common.ElemNodePos, and eigen results by two nested integer keys.
''' </summary>
Friend Interface IF06Reader

  Property Displacements As Dictionary(Of Integer, VectorDouble)
  Property Rotations As Dictionary(Of Integer, VectorDouble)

  Property SpcForces As Dictionary(Of Integer, VectorDouble)
  Property SpcMoments As Dictionary(Of Integer, VectorDouble)

  Property MpcForces As Dictionary(Of Integer, VectorDouble)
  Property MpcMoments As Dictionary(Of Integer, VectorDouble)

  Property CelasForces As Dictionary(Of Integer, Double)

  Property ShellStress As Dictionary(Of F06Common.ElemNodePos, Vector6)
  Property ShellStrain As Dictionary(Of F06Common.ElemNodePos, Vector6)
  Property ShellForces As Dictionary(Of F06Common.ElemNodePos, Vector6)
  Property ShellMoments As Dictionary(Of F06Common.ElemNodePos, Vector6)

  ''' <summary>
  ''' Solid results keep a list of Vector6 per id, whereas each shell key holds a single Vector6.
  ''' </summary>
  Property SolidStress As Dictionary(Of Integer, List(Of Vector6))
  Property SolidStrain As Dictionary(Of Integer, List(Of Vector6))

  Property EigenValues As Dictionary(Of Integer, Double)
  Property Buckling As Boolean

  ''' <summary>
  ''' These are two-level maps: the outer integer key selects an eigen result, and the inner key
  ''' selects the item within it.
  ''' </summary>
  Property EigenVectorDisplacements As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
  Property EigenVectorRotations As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
  Property EigenVectorCelasForces As Dictionary(Of Integer, Dictionary(Of Integer, Double))

End Interface
