' A named set of nodes, faces or elements that can be rendered, picked by rectangle or circle,
' inverted, and converted into any of the three selection kinds. It can be copied with node and
' element offsets, written to a LIML file, and shown as a manager tree node. ChangeCount records
' edits, so callers can tell whether the manager must refresh.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Xml
Imports MathDll

Friend Interface INamedSelection

  Function DeepCopy(nodeOffset As Integer, elementOffset As Integer) As INamedSelection

  ReadOnly Property ChangeCount As ChangeCounter

  Sub ChangeEID(oldElemID As Integer, newElemID As Integer)
  ''' <summary>
  ''' Membership tests are properties with setters, so an item can be both queried and assigned
  ''' through the same member.
  ''' </summary>
  Property ContainsFace(theFace As AFace) As Boolean
  Property ContainsElement(elemID As Integer) As Boolean
  ReadOnly Property Contains(item As Object) As Boolean
  Default Property HasNodeID(nodeID As Integer) As Boolean
  ReadOnly Property MatchesType(testSelectionType As SelectionType) As Boolean

  ''' <summary>
  ''' The Ordered functions return lists, whereas Faces returns only an enumerable.
  ''' </summary>
  Function NodesOrdered() As List(Of Integer)
  Function FacesOrdered() As List(Of AFace)
  Function Faces() As IEnumerable(Of AFace)
  Function ElementsOrdered() As List(Of Integer)

  Function GetEnumerator() As System.Collections.IEnumerator

  ''' <summary>
  ''' randomMax is nullable, so a call may pass no value.
  ''' </summary>
  Sub Render(displayInfo As ViewSettings, slimDXDevice As Device, model As ModelData, randomMax As Integer?)
  Sub PickByRectangle(model As ModelData, display As ViewSettings, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single)
  Sub PickByCircle(model As ModelData, display As ViewSettings, X As Single, Y As Single, radius As Single)

  Function ContextMenu(model As ModelData) As System.Windows.Forms.ContextMenuStrip

  Sub Clear()
  Sub Add(newItem As Object)
  Sub Remove(item As Object)

  Sub WriteLimlFile(ByRef Writer As XmlWriter)

  Function ManagerTreeNode(model As ModelData, theNamedSelections As NamedSelectionCollection, Optional displayName As String = "") As System.Windows.Forms.TreeNode
  Function DoesItNeedToRefreshManager() As Boolean
  Function ToNodeSelection(model As ModelData) As NodeSelection
  Function ToFaceSelection(model As ModelData) As FaceSelection
  Function ToElementSelection(model As ModelData) As ElementSelection
  ''' <summary>
  ''' Inverts the set against the whole model passed in.
  ''' </summary>
  Sub Invert(model As ModelData)
  Sub CopyFaceSelectionsFromPlaneToVolume(Model As ModelData)
  Function IsLinked() As Boolean
  Sub Unlink()

  Sub StoreExpandedState(isExpanded As Boolean)


  ReadOnly Property CopyOfMe As INamedSelection
  Property Name As String
  ReadOnly Property AnonymousName As String
  ''' <summary>
  ''' The optional number lets the wording depend on a count, defaulting to 0.
  ''' </summary>
  ReadOnly Property TypeWordPlural(Optional number As Integer = 0) As String
  Property IsDirect As Boolean
  ReadOnly Property Hidden As Boolean

  Function Count() As Integer

  Function ToBeDeleted() As Boolean
  Property LastTreeNode As System.Windows.Forms.TreeNode

  ''' <summary>
  ''' Temporary is read-only here; nothing on this interface can change it.
  ''' </summary>
  ReadOnly Property Temporary As Boolean

  Sub SetAsCurrent()

End Interface
