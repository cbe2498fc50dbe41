' A solution object that also builds its own manager tree node from a solution model.
Imports SlimDX.Direct3D9
Imports System.Xml.XPath

Friend Interface ISolutionObjectGlobal
  Inherits ISolutionObject

  Function ManagerTreeNode(solutionModel As ModelData) As TreeNode

End Interface
