''' <summary>
''' Extends ISolutionObject with a builder of its manager tree node from the field variables, both
''' models and three modeler flags.
''' </summary>
Friend Interface ISolutionObjectNonGlobal
  Inherits ISolutionObject
  Function ManagerTreeNode(fieldVariables As SolutionVariableCollection, solutionModel As ModelData, modelerModel As ModelData,
                            modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean) As TreeNode
End Interface
