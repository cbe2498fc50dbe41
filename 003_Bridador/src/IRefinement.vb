' A mesh refinement that the user edits and that is copied, shown in the manager tree, rendered
' over geometry and written to a LIML file. It can be suppressed and follows unit changes. It
' supplies refine points to the mesher from a GeometryTriangulation, and RequiresTriangulation
' tells whether it needs one.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Xml
Imports System.Collections.Generic

Friend Interface IRefinement

  Function EditUI() As Boolean
  Function DeepCopy() As IRefinement
  Function DoesItNeedToRefreshManager() As Boolean
  Function ManagerTreeNode(geometry As GeometryCad, meshParameters As MesherParameters, afterChange As DelegateParameterlessSub) As System.Windows.Forms.TreeNode
  Sub WriteLimlFile(ByRef Writer As XmlWriter)
  Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
  Sub UpdateUnitSystem(system As UnitSystem)

  Property Suppressed As Boolean
  Function DoesItNeedToRenderGraphics() As Boolean
  Sub Render(geometry As GeometryCad, ByRef Display As ViewSettings, slimDXDevice As Device, offset As VectorDouble)
  Function PointsForMesher(triangulation As GeometryTriangulation) As List(Of RefinePoint)
  Function RequiresTriangulation() As Boolean

  Sub Activate(geometry As GeometryCad)

End Interface
