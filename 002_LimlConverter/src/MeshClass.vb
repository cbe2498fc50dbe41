''' <summary>
''' Stores 1-based node and element arrays, with each node keeping a list of the elements that
''' reference it. That back-reference lets a coordinate change mark every touching element as having
''' changed geometry. The list is kept consistent by the connectivity setter and the shape setter.
''' Nodes and elements are only appended, and each array doubles in size when full. Edits raise
''' ViewChanges flags. Unit changes go to every element first, then node coordinates are
''' re-expressed when values are not converted.
''' </summary>
Class MeshClass
  ''' <summary>
  ''' Elements lists the ids of elements using this node; ElementNode and ElementShape add and
  ''' remove entries so X, Y and Z can flag the right elements.
  ''' </summary>
  Class NodeRecord
    Public Clipped As Boolean
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Elements As List(Of Integer)

    Public Sub New()
      Elements = New List(Of Integer)
    End Sub
  End Class

  ''' <summary>
  ''' Index 0 is never filled; node ids start at 1 so they match the returned ids.
  ''' </summary>
  Private Node(0) As NodeRecord
  Private _NumberOfNodes As Integer
  ''' <summary>
  ''' Starts with capacity 10000 elements (index 0 unused) and then grows by doubling in AddElement.
  ''' </summary>
  Private _element(10000) As ElementImplementation
  Private _NumberOfElements As Integer
  Public ViewChanges As ViewInvalidation

  Public Sub New()
    ViewChanges.MeshInterior = True
    ViewChanges.Manager = True

  End Sub

  Public Function AddNode(Optional ByVal X As Double = 0, Optional ByVal Y As Double = 0, Optional ByVal Z As Double = 0) As Integer
    ViewChanges.MeshInterior = True
    ViewChanges.Manager = True
    _NumberOfNodes += 1
    ' Growth doubles the count: the first node finds UBound 0 and resizes to 2, and the third node
    ' resizes to 6.
    If UBound(Node) < _NumberOfNodes Then
      ReDim Preserve Node(_NumberOfNodes * 2)
    End If
    Node(_NumberOfNodes) = New NodeRecord
    Node(_NumberOfNodes).X = X
    Node(_NumberOfNodes).Y = Y
    Node(_NumberOfNodes).Z = Z
    Return _NumberOfNodes
  End Function

  Public Function ElementsConnectedToNode(ByVal nodeID As Integer) As IList(Of Integer)
    Return Node(nodeID).Elements
  End Function

  ''' <summary>
  ''' No id is returned; the new element's id is NumberOfElements after the call.
  ''' </summary>
  Public Sub AddElement()
    ViewChanges.MeshInterior = True
    ViewChanges.Manager = True
    _NumberOfElements += 1
    If UBound(_element) < _NumberOfElements Then
      ReDim Preserve _element(_NumberOfElements * 2)
    End If
    _element(_NumberOfElements) = New ElementImplementation()
  End Sub

  Default Public WriteOnly Property ElementNode(ByVal elemID As Integer, ByVal localNode As Integer) As Integer
    Set(ByVal value As Integer)
      ' Node ids outside 1..NumberOfNodes are ignored without error, so a slot cannot be cleared
      ' by assigning 0.
      If value > 0 And value <= _NumberOfNodes Then
        If _element(elemID)(localNode) <> value Then _
        ViewChanges.MeshInterior = True
        ' The element is removed from the old node's list before being added to the new one, so
        ' reassigning a slot leaves a single back-reference.
        If _element(elemID)(localNode) > 0 Then _
        Node(_element(elemID)(localNode)).Elements.Remove(elemID)
        Node(value).Elements.Add(elemID)
        _element(elemID)(localNode) = value
        _element(elemID).GeometryChanged = True
      End If
    End Set
  End Property

  Public Property ElementShape(ByVal elemID As Integer) As ShapeType
    Get
      Return _element(elemID).Shape
    End Get
    Set(ByVal value As ShapeType)
      If _element(elemID).Shape <> value Then
        ViewChanges.MeshInterior = True
        Dim k As Integer
        Dim oldTopologyId As Integer
        Dim newTopologyId As Integer
        ' EType is read before and after the shape change and serves as the top local-node index.
        ' Slots above the new value lose their back-reference: going from 8 to 4 releases slots 5
        ' to 8. Growing runs no iterations.
        oldTopologyId = _element(elemID).EType
        _element(elemID).Shape = value
        newTopologyId = _element(elemID).EType
        For k = newTopologyId + 1 To oldTopologyId
          If _element(elemID)(k) > 0 Then _
          Node(_element(elemID)(k)).Elements.Remove(elemID)
        Next k
        _element(elemID).GeometryChanged = True
      End If
    End Set
  End Property

  Public Property X(ByVal nodeId As Integer) As Double
    Get
      Return Node(nodeId).X
    End Get
    Set(ByVal value As Double)
      ViewChanges.MeshInterior = True
      ViewChanges.Manager = True
      Node(nodeId).X = value
      ' Every element attached to the node is marked, so moving one node refreshes all elements
      ' that share it.
      For Each elemID As Integer In Node(nodeId).Elements
        _element(elemID).GeometryChanged = True
      Next
    End Set
  End Property

  Public Property Y(ByVal nodeId As Integer) As Double
    Get
      Return Node(nodeId).Y
    End Get
    Set(ByVal value As Double)
      ViewChanges.MeshInterior = True
      ViewChanges.Manager = True
      Node(nodeId).Y = value
      For Each elemID As Integer In Node(nodeId).Elements
        _element(elemID).GeometryChanged = True
      Next
    End Set
  End Property

  Public Property Z(ByVal nodeId As Integer) As Double
    Get
      Return Node(nodeId).Z
    End Get
    Set(ByVal value As Double)
      ViewChanges.MeshInterior = True
      ViewChanges.Manager = True
      Node(nodeId).Z = value
      For Each elemID As Integer In Node(nodeId).Elements
        _element(elemID).GeometryChanged = True
      Next
    End Set
  End Property

  Public ReadOnly Property Clipped(ByVal nodeId As Integer) As Boolean
    Get
      Return Node(nodeId).Clipped
    End Get
  End Property

  Public ReadOnly Property NumberOfNodes() As Integer
    Get
      Return _NumberOfNodes
    End Get
  End Property

  Public ReadOnly Property NumberOfElements() As Integer
    Get
      Return _NumberOfElements
    End Get
  End Property

  Public ReadOnly Property Element(ByVal elemId As Integer) As ElementImplementation
    Get
      Return _element(elemId)
    End Get
  End Property

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, _
                         ByVal convertValues As Boolean, _
                         ByVal NodeCoordUnit As UnitClass, _
                         ByVal importingV78File As Boolean)
    Dim NodeId As Integer
    ' Elements convert first, each with the same flags.
    For ElemId As Integer = 1 To _NumberOfElements
      _element(ElemId).ChangeUnits(newSystem, convertValues, importingV78File)
    Next
    If convertValues Then
    Else
      For NodeId = 1 To NumberOfNodes
        ' Each coordinate is read as a user value in NodeCoordUnit, then converted to native using
        ' newSystem's unit for QuantityType.First.
        Node(NodeId).X = newSystem.UnitOf(QuantityType.First).ConvertToNative(NodeCoordUnit.ConvertToUser(Node(NodeId).X))
        Node(NodeId).Y = newSystem.UnitOf(QuantityType.First).ConvertToNative(NodeCoordUnit.ConvertToUser(Node(NodeId).Y))
        Node(NodeId).Z = newSystem.UnitOf(QuantityType.First).ConvertToNative(NodeCoordUnit.ConvertToUser(Node(NodeId).Z))
      Next
      ViewChanges.MeshInterior = True
    End If

  End Sub

  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
    Dim elemId As Integer
    For elemId = 1 To _NumberOfElements
      ' Only the elements are updated; node coordinates are left unchanged here.
      Me.Element(elemId).UpdateUnitSystem(system)
    Next
  End Sub
End Class
