' A property attached to named selections that appears in the manager tree, is edited through a
' dialog given the solver and analysis type, renders in the view, and is written to a LIML file.
' During a solve it feeds the equations through its Apply methods: matrices, loads, multipoint
' constraints and rotated constraints. Some of these take a time and others a time-table index. It
' tracks the named selections it uses, hears about their deletion, and can be suppressed for one
' or for all configurations.
Imports System.Xml
Imports SlimDX.Direct3D9
Imports System.Windows.Forms
Imports SlimDX
Imports System
Imports ZedGraph
Imports System.Xml.XPath

Friend Interface ISelectionProperty

  Function DeepCopy() As ISelectionProperty

  Function DoesItNeedToRefreshManager() As Boolean

  ''' <summary>
  ''' Render takes an isActive flag, while RenderActive draws with no such flag.
  ''' </summary>
  Sub Render(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device, time As Double, isActive As Boolean)
  Sub RenderActive(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device, time As Double)

  Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)

  Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode

  ReadOnly Property DefaultName As String

  Property Name As String

  ReadOnly Property DisplayName As String

  Property GroupName As String

  ''' <summary>
  ''' Receives the solver and analysis type, so what the editor offers can depend on them; the
  ''' Boolean result goes back to the caller.
  ''' </summary>
  Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType,
                  analysisType As AnalysisTypeType, ic As Boolean) As Boolean

  Sub WriteLimlFile(Writer As XmlWriter)

  ''' <summary>
  ''' Works from already solved displacement and reaction vectors at a time-table index, whereas
  ''' ApplyRotatedConstraintsAtTime takes a time and no vectors.
  ''' </summary>
  Sub ApplyRotatedConstraint(model As ModelData, target As RotatedConstraintCombiner, displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose), timeTableIndex As Integer)
  Sub ApplyRotatedConstraintsAtTime(model As ModelData, target As RotatedConstraintCombiner, time As Double, poses As List(Of ElementPose))

  Sub ApplyMatrices(model As ModelData, stiffnessMatrix As ILoadable, massMatrix As ILoadable, dampingMatrix As ILoadable, poses As List(Of ElementPose))

  ''' <summary>
  ''' ApplyLoads takes no time and ApplyLoadsAtTime takes one; both receive nodal temperatures and
  ''' current displacements along with the poses.
  ''' </summary>
  Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
  Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))

  ''' <summary>
  ''' Constraint equations go to an MpcCombiner, not to the ILoadable that receives loads; the
  ''' AtTime form adds a time.
  ''' </summary>
  Sub ApplyMpcs(model As ModelData, target As MpcCombiner, poses As List(Of ElementPose))
  Sub ApplyMpcsAtTime(model As ModelData, target As MpcCombiner, time As Double, poses As List(Of ElementPose))

  Sub ShowGraph()

  Function IsUnique() As Boolean

  Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)

  Function NamedSelections() As List(Of INamedSelection)

  Sub StoreExpandedState(isExpanded As Boolean)

  Sub Activate(namedSelections As NamedSelectionCollection, numNodes As Integer)
  Function SelectionModifiable() As Boolean
  Function TypeWordPlural() As String

  Sub AddCurrentToSelection(namedSelections As NamedSelectionCollection)
  Sub RemoveCurrentFromSelection(namedSelections As NamedSelectionCollection)
  Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection)

  Sub BeingDeleted(namedSelections As NamedSelectionCollection)

  ''' <summary>
  ''' Takes the whole property collection, unlike SuppressedSelf, which has only the
  ''' allConfigurations option.
  ''' </summary>
  ReadOnly Property SuppressedSomehow(selectionProperties As SelectionPropertyCollection) As Boolean
  Property SuppressedSelf(Optional allConfigurations As Boolean = False) As Boolean
  Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
  Sub UpdateUnitSystem(system As UnitSystem)
  Property FromV4or5 As Boolean

  ''' <summary>
  ''' Reads suppression flags from an XPath iterator, the counterpart of the state that
  ''' SuppressedSelf exposes.
  ''' </summary>
  Sub ReadSuppressedStates(xpiter As XPathNodeIterator)

  Property LastTreeNode As TreeNode

  Function ComponentsByName() As LoadComponentsByName

End Interface
