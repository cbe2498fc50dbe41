' Holds a boundary node number and a refinement factor, both edited through a two-field input box,
' behind the IRefinement interface used by the refinement manager. Its manager tree node wraps
' this instance in a MeshRefinementOperations handler and shows its suppress state. The mesher
' gets no points from it, nothing is rendered and no unit conversion applies to its values.
Imports System.Xml
Imports Bridador.CommonCode
Imports SlimDX

Friend Class RefinementNode
    Implements IRefinement


    Public Shared ReadOnly DisplayName As String = "node refinement"
    Public NodeId As Integer
    Public Factor As Double

    Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
        ' The copy sets the backing field directly, so the suppressed flag is carried over without
        ' going through the property.
        Return New RefinementNode With {.NodeId = NodeId, .Factor = Factor, ._Suppressed = _Suppressed}
    End Function

    Public Function ManagerTreeNode(geometry As GeometryCad, meshParameters As MesherParameters, afterChange As DelegateParameterlessSub) As TreeNode Implements IRefinement.ManagerTreeNode
        Dim node As New ManagerCustomTreeNode(DisplayName, New MeshRefinementOperations(Me, geometry, meshParameters, afterChange), "")

        SelectionPropertyHelper.ShowSuppressState(node, Suppressed)
        Return node
    End Function

    Public Function EditUI() As Boolean Implements IRefinement.EditUI

        ' A result of Nothing from the input box leaves both values untouched and returns False,
        ' so callers act only on confirmed edits.
        Dim inputValues = CustomInputBox(DisplayName, Nothing,
                      "Boundary node number", NodeId, QuantityType.Dimensionless,
                      "Refinement factor", Factor, QuantityType.Dimensionless)
        If inputValues IsNot Nothing Then
            ' CInt rounds to the nearest integer with ties to even, so an entry of 2.5 becomes
            ' node 2 and 3.5 becomes node 4.
            NodeId = CInt(inputValues(0))
            Factor = inputValues(1)
            Return True
        End If
        Return False
    End Function

    Public Sub WriteLimlFile(ByRef Writer As XmlWriter) Implements IRefinement.WriteLimlFile
    End Sub

    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IRefinement.ChangeUnits
    End Sub


    Public Sub UpdateUnitSystem(system As UnitSystem) Implements IRefinement.UpdateUnitSystem
    End Sub

    Public Property Suppressed As Boolean Implements IRefinement.Suppressed
        Get
            Return _Suppressed
        End Get
        Set(value As Boolean)
            _Suppressed = value
        End Set
    End Property
    Private _Suppressed As Boolean

    Public Function DoesItNeedToRefreshManager() As Boolean Implements IRefinement.DoesItNeedToRefreshManager
        ' Returns True on every call, so the manager refreshes this entry whenever it asks.
        Return True 'something like _suppressed state must have changed to generate this event
    End Function

    Public Sub Render(geometry As GeometryCad, ByRef Display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, offset As VectorDouble) Implements IRefinement.Render
        'do nothing
    End Sub

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements IRefinement.DoesItNeedToRenderGraphics
        Return False
    End Function

    ''' <summary>
    ''' An empty list means this refinement adds no refine points for the mesher.
    ''' </summary>
    Public Function PointsForMesher(triangulation As GeometryTriangulation) As List(Of RefinePoint) Implements IRefinement.PointsForMesher
        Return New List(Of RefinePoint)
    End Function

    Public Function RequiresTriangulation() As Boolean Implements IRefinement.RequiresTriangulation
        Return False
    End Function

    Public Sub Activate(geometry As GeometryCad) Implements IRefinement.Activate
        'do nothing
    End Sub
End Class
