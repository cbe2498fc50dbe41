' A target that receives nodal loads, element stiffness, mass and damping matrices, and per-node
' transforms; damping arrives as separate real and imaginary parts.
Imports MathDll

Friend Interface ILoadable

  Sub ApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
  Sub ApplyStiffnessMatrix(matrix As ElementMatrix)
  Sub ApplyMassMatrix(matrix As ElementMatrix)
  Sub ApplyDampingMatrix(matrixReal As ElementMatrix, matrixImag As LittleMatrix)
  Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean)

End Interface
