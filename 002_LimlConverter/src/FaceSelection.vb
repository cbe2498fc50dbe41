''' <summary>
''' Keeps a set of element faces, each an element ID plus a face number, as the keys of a
''' dictionary, and pairs it with a class that holds one field quantity's node and element values.
''' FaceSelection answers membership tests and can turn its faces into node or element selections,
''' or invert itself against the model's boundary faces. It also writes its faces to a Liml XML file
''' and reads them back. FieldValueClass creates its node and element value stores on the first
''' write and reports their extremes in its display unit, which a unit system can replace.
''' </summary>
Friend Class FaceSelection
    Implements INamedSelection, IEnumerable(Of AFace)
    ''' <summary>
    ''' Set by DeepCopy to the most recent copy and exposed through CopyOfMe, so a caller can reach
    ''' the copy made from this selection.
    ''' </summary>
    Private _CopyOfMe As FaceSelection
    ''' <summary>
    ''' Used as a set: only the keys matter and every value stored is 0. A freshly built AFace must
    ''' match a stored key for ContainsKey or Remove to find it.
    ''' </summary>
    Private ElementFaces As New Dictionary(Of AFace, Integer)
    Private _GeomId, _SurfaceId As Integer
    Private _Name As String
    Private ManagerNodeExpanded, Direct As Boolean

    ''' <summary>
    ''' The node offset is ignored because a face selection holds no nodes. Each face keeps its face
    ''' number and has its element ID shifted, so with elementOffset 100 a face on element 12 is
    ''' added to the copy on element 112.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        Dim FSDeepCopy As New FaceSelection
        'Don't bother copying over node offset since its face
        'selections don't have nodes
        'copy face selections
        For Each TheFace As AFace In ElementFaces.Keys
            TheFace.ElemID = TheFace.ElemID + elementOffset
            FSDeepCopy.ElementFaces.Add(TheFace, 0)
        Next
        'copy misc items
        FSDeepCopy._Name = _Name
        FSDeepCopy._GeomId = _GeomId
        FSDeepCopy._SurfaceId = _SurfaceId
        FSDeepCopy.ManagerNodeExpanded = ManagerNodeExpanded
        FSDeepCopy.Direct = Direct
        ' Remembered so that CopyOfMe can return this copy later; each call replaces the previous
        ' one.
        Me._CopyOfMe = FSDeepCopy
        Return FSDeepCopy
    End Function

    ''' <summary>
    ''' Tries face numbers 1 to 6 and re-keys only those present, so faces (7,2) and (7,5) become
    ''' (9,2) and (9,5) when 7 changes to 9. If a target face already exists, Dictionary.Add throws
    ''' ArgumentException.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        For I As Integer = 1 To 6
            If (ElementFaces.Remove(New AFace(oldElemID, I))) Then
                ElementFaces.Add(New AFace(newElemID, I), 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Face selections contain no nodes, so every node reads as not selected and writes are
    ''' ignored.
    ''' </summary>
    Private Property NodeValue(ByVal nodeID As Integer) As Boolean Implements INamedSelection.Item
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Setting True adds the face only if it is absent, so no duplicate-key exception occurs.
    ''' Setting False removes it, and removing an absent face does nothing.
    ''' </summary>
    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return (ElementFaces.ContainsKey(theFace))
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not (ElementFaces.ContainsKey(theFace)) Then
                    ElementFaces.Add(theFace, 0)
                End If
            Else
                ElementFaces.Remove(theFace)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only False has an effect: it removes faces 1 to 6 of the element. Setting True adds nothing.
    ''' </summary>
    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
        End Get
        Set(ByVal value As Boolean)
            'remove all faces with elemID, if setting to false
            If value = False Then
                For I As Integer = 1 To 6
                    ElementFaces.Remove(New AFace(elemID, I))
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' All three enumerators walk the dictionary keys, so changing the selection while a For Each
    ''' runs over it throws InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return ElementFaces.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return ElementFaces.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator2() As System.Collections.Generic.IEnumerator(Of AFace) Implements System.Collections.Generic.IEnumerable(Of AFace).GetEnumerator
        Return ElementFaces.Keys.GetEnumerator
    End Function

    Public Sub Clear() Implements INamedSelection.Clear
        ElementFaces.Clear()
    End Sub

    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        ' Indexer assignment means adding an existing face overwrites it instead of throwing. An
        ' argument that is not an AFace fails the CType cast.
        ElementFaces(CType(newItem, AFace)) = 0
    End Sub

    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        ' Removing a face that is not selected is a no-op.
        ElementFaces.Remove(CType(item, AFace))
    End Sub

    ''' <summary>
    ''' Writes out this selection in LimlFile format
    ''' </summary>
    ''' <param name="Writer">A reference to a writer already initialized on
    ''' the proper file</param>
    ''' <remarks></remarks>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        'write out start of face selection
        Writer.WriteStartElement("faceselection")
        Writer.WriteAttributeString("name", Name)
        'write CAD link if there is one
        If (LinkedGeomId > 0) Then
            Writer.WriteAttributeString("geomid", LinkedGeomId)
            Writer.WriteAttributeString("geomsurfaceid", LinkedSurfaceId)
        End If
        'write direct flag if is direct selection
        If (IsDirect) Then
            Writer.WriteAttributeString("direct", "true")
        End If
        Dim TheFace As AFace
        'write out the faces
        For Each TheFace In ElementFaces.Keys
            ' One child face element per face, carrying its element ID and face number.
            Writer.WriteStartElement("face")
            Writer.WriteAttributeString("eid", TheFace.ElemID)
            Writer.WriteAttributeString("faceid", TheFace.FaceID)
            Writer.WriteEndElement()
        Next
        'write out end of face selection
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Read a face selection from a Liml file 
    ''' </summary>
    ''' <param name="xpiter">A reference to the XPath nodeiterator whose
    ''' current node is the appropriate face selection</param>
    ''' <remarks></remarks>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) Implements INamedSelection.ReadLimlFile
        'read link
        LinkedGeomId = ValInt(xpiter.Current.GetAttribute("geomid", ""))
        LinkedSurfaceId = ValInt(xpiter.Current.GetAttribute("geomsurfaceid", ""))
        IsDirect = WordToBool(xpiter.Current.GetAttribute("direct", ""))
        'read in faces
        If (xpiter.Current.MoveToChild("face", "")) Then
            Do
                Add(New AFace(ValInt(xpiter.Current.GetAttribute("eid", "")), ValInt(xpiter.Current.GetAttribute("faceid", ""))))
            Loop While (xpiter.Current.MoveToNext("face", ""))
            'back up to containing face selection
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        ' Face selections never ask the manager to refresh.
        Return False
    End Function

    ''' <summary>
    ''' For each face, asks the element how many nodes that face has. FaceAnyNode maps each
    ''' face-local position to the element's local node number, and indexing the element with that
    ''' number gives the node that is added.
    ''' </summary>
    Public Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        'Add all nodes
        Dim ReturnSelection As New NodeSelection
        Dim TestElem As ElementWrapper

        'Check each face
        For Each TestFace As AFace In ElementFaces.Keys
            TestElem = model.Element(TestFace.ElemID)
            'Check each node
            For i As Integer = 1 To TestElem.NumFaceNodes(TestFace.FaceID)
                'Add the node of the face
                ReturnSelection.Add(TestElem(TestElem.FaceAnyNode(i, TestFace.FaceID)))
            Next
        Next
        Return ReturnSelection
    End Function

    Public Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        ' Zero offsets keep every ID unchanged, but the call still overwrites _CopyOfMe with the
        ' new copy.
        Return CType(DeepCopy(0, 0), FaceSelection)
    End Function

    Public Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        Dim ReturnSelection As New ElementSelection
        'Add all element IDs
        For Each TestFace As AFace In ElementFaces.Keys
            ReturnSelection.Add(TestFace.ElemID)
        Next
        Return ReturnSelection
    End Function

    Public Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        ' Snapshot of the current faces, needed because Clear empties ElementFaces before the
        ' membership test below.
        Dim ReturnList As New System.Collections.Generic.Dictionary(Of AFace, Integer)
        'Remember all faces in the selection
        For Each TestFace As AFace In ElementFaces.Keys
            ReturnList.Add(TestFace, 0)
        Next
        'now add all the first order faces not in the original selection
        Me.Clear()
        Dim theFace As AFace
        ' Walks elements 1 to NEGESGlobal. Every face of a non-volume element is a candidate, but
        ' a face of a volume element counts only when it has no adjacent face. For example, a face
        ' shared by two volume elements is never included, whether or not it was selected before.
        For i As Integer = 1 To model.NEGESGlobal
            For Each j As Integer In model.Element(i).FaceIDs
                theFace = New AFace(i, j)
                ' OrElse skips the AdjacentFaces lookup for non-volume elements.
                If Not (model.Element(i).IsVolume) OrElse (model.AdjacentFaces(theFace).Count = 0) Then
                    If Not (ReturnList.ContainsKey(theFace)) Then
                        ElementFaces.Add(theFace, 0)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' If the manager contains a planar face on a volumetric element,
    ''' add all the faces on the other side of the plane.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        Dim DirectionalFace As AFace
        Dim TestElem As ElementWrapper
        Dim AddedNodes(20) As Integer
        ' New faces are collected here and added after the loop, because adding to ElementFaces
        ' while enumerating its keys would throw.
        Dim FacesToBeAdded As New List(Of AFace)

        'if this plane is a volume plane, select the rest of the volume
        For Each TestFace As AFace In ElementFaces.Keys
            'If face is the face of a flat element
            If Model.Element(TestFace.ElemID).IsFlat And TestFace.FaceID = 5 Then
                'get a grip on the element
                TestElem = Model.Element(TestFace.ElemID)
                'step through all adjacent faces
                For Each DirectionalFace In Model.AdjacentFaces(TestFace)
                    ' Skips faces of the flat element itself and keeps the neighbouring elements'
                    ' faces.
                    If DirectionalFace.ElemID <> TestFace.ElemID Then
                        'we're gonna add it
                        FacesToBeAdded.Add(DirectionalFace)
                    End If
                Next
            End If
        Next
        'Add all the new faces
        For Each TheFace As AFace In FacesToBeAdded
            ' Add overwrites rather than throws, so faces already selected or collected twice
            ' cause no error.
            Me.Add(TheFace)
        Next
    End Sub

    Public Property LinkedGeomId() As Integer Implements INamedSelection.LinkedGeomId
        Get
            Return _GeomId
        End Get
        Set(ByVal value As Integer)
            _GeomId = value
        End Set
    End Property

    Public Property LinkedSurfaceId() As Integer Implements INamedSelection.LinkedSurfaceId
        Get
            Return _SurfaceId
        End Get
        Set(ByVal value As Integer)
            _SurfaceId = value
        End Set
    End Property

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ' Stored only, so the manager tree can restore whether this node was expanded.
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Function Faces() As System.Collections.Generic.IEnumerable(Of AFace) Implements INamedSelection.Faces
        ' Returns the live key collection, which reflects later additions and removals.
        Return ElementFaces.Keys
    End Function

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            ' Nothing until DeepCopy has been called on this selection.
            Return _CopyOfMe
        End Get
    End Property

    Public Property Name() As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' Bit test, so a combined SelectionType mask matches whenever it includes the Faces
            ' flag.
            Return (testSelectionType And SelectionType.Faces) <> 0
        End Get
    End Property

    Public ReadOnly Property TypeWordPlural(Optional ByVal number As Integer = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            ' Only exactly 1 is singular, so 0 and the default argument give "faces".
            If number = 1 Then Return "face"
            Return "faces"
        End Get
    End Property

    'Whether or not this is a direct selection
    Public Property IsDirect() As Boolean Implements INamedSelection.IsDirect
        Get
            Return Direct
        End Get
        Set(ByVal value As Boolean)
            Direct = value
        End Set
    End Property

    Public ReadOnly Property AnonymousName() As String Implements INamedSelection.AnonymousName
        Get
            ' For example, 1 face gives "1 face" and 3 faces give "3 faces".
            Return ElementFaces.Count.ToString & " " & CType(Me, INamedSelection).TypeWordPlural(ElementFaces.Count)
        End Get
    End Property

    Public Function IsEmpty() As Boolean Implements INamedSelection.IsEmpty
        Return (ElementFaces.Count = 0)
    End Function

End Class

''' <summary>
''' Holds the values of one field quantity, per node and per element local node. Each store stays
''' Nothing until its first write.
''' </summary>
Friend Class FieldValueClass
    Private NodeValues As NodeFieldValue
    Private ElementValues As ElementFieldValue
    Private ViewChanges As Boolean
    Private _ActiveThing As Integer = 0
    Private ManagerNodeExpanded As Boolean
    Private FieldValueId As FieldValueType
    Private _DisplayUnit As UnitClass
    Private UnitMouseOverArea As System.Drawing.Rectangle

    Public Sub New(ByVal fieldValueId As FieldValueType)
        Me.FieldValueId = fieldValueId
        ' The display unit is built from the quantity mapped to this field ID.
        Me._DisplayUnit = New UnitClass(CommonCode.FieldValueQuantity(fieldValueId))
        ViewChanges = True
    End Sub

    Public Function DeepCopy() As FieldValueClass
        ' Stores that were never created stay Nothing in the copy. The display unit is rebuilt by
        ' the constructor and then replaced with a copy of the current one, which keeps any unit
        ' change made by ChangeUnits.
        Dim ReturnValue As New FieldValueClass(FieldValueId)
        If (Not (NodeValues Is Nothing)) Then ReturnValue.NodeValues = NodeValues.DeepCopy
        If (Not (ElementValues Is Nothing)) Then ReturnValue.ElementValues = ElementValues.DeepCopy
        ReturnValue._DisplayUnit = Me._DisplayUnit.DeepCopy
        ReturnValue.ManagerNodeExpanded = Me.ManagerNodeExpanded
        ReturnValue.ViewChanges = Me.ViewChanges
        Return ReturnValue
    End Function


    Public Function CopyOfDisplayUnit() As UnitClass
        Return Me._DisplayUnit.DeepCopy
    End Function
    ''' <summary>
    ''' Reading before any node value is written returns NoValue without creating the store. Writing
    ''' creates it.
    ''' </summary>
    Default Public Property NodeValue(ByVal NodeID As Integer) As Double
        Get
            If Not (NodeValues Is Nothing) Then
                Return NodeValues(NodeID)
            End If
            Return NoValue
        End Get
        Set(ByVal value As Double)
            If (NodeValues Is Nothing) Then NodeValues = New NodeFieldValue
            NodeValues(NodeID) = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as NodeValue, keyed by element ID and local node number.
    ''' </summary>
    Public Property ElementValue(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Not (ElementValues Is Nothing) Then
                Return ElementValues(elemID, localNode)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal value As Double)
            If (ElementValues Is Nothing) Then
                ElementValues = New ElementFieldValue
            End If
            ElementValues(elemID, localNode) = value
        End Set
    End Property

    Public Function NumberOfNodes() As Integer
        ' Zero when no node value has ever been written.
        If NodeValues Is Nothing Then Return 0
        Return NodeValues.Count
    End Function

    Public Function NumberOfElements() As Integer
        If ElementValues Is Nothing Then Return 0
        Return ElementValues.Count
    End Function

    ''' <summary>
    ''' Takes the larger magnitude of each store's AutoMax and AutoMin, then the larger of the two
    ''' stores. For example, a node range of -8 to 5 gives 8, an element range of -2 to 10 gives 10,
    ''' and the result is 10. With neither store the result is 0.
    ''' </summary>
    Public Function MaxAbsoluteValue() As Double
        Dim ElementValue, ReturnValue As Double
        If (Not (NodeValues Is Nothing)) Then
            ReturnValue = Math.Max(System.Math.Abs(NodeValues.MaxAndMin.AutoMax), Math.Abs(NodeValues.MaxAndMin.AutoMin))
        End If
        If (Not (ElementValues Is Nothing)) Then
            ElementValue = Math.Max(System.Math.Abs(ElementValues.MaxAndMin.AutoMax), Math.Abs(ElementValues.MaxAndMin.AutoMin))
            ReturnValue = Math.Max(ElementValue, ReturnValue)
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Writes this field's extremes into the shared summary under its ID. Element extremes go into
    ''' the element slot at local node 1.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
        If (Not (NodeValues Is Nothing)) Then
            fieldValuesSummary(FieldValueId, FieldValueDataType.NodeMax) = NodeValues.MaxAndMin.AutoMax
            fieldValuesSummary(FieldValueId, FieldValueDataType.NodeMin) = NodeValues.MaxAndMin.AutoMin
        End If
        If (Not (ElementValues Is Nothing)) Then
            fieldValuesSummary.ElementValue(FieldValueId, FieldValueDataType.NodeMax, 1) = ElementValues.MaxAndMin.AutoMax
            fieldValuesSummary.ElementValue(FieldValueId, FieldValueDataType.NodeMin, 1) = ElementValues.MaxAndMin.AutoMin
        End If
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The display unit is always replaced from the new system. The stores' own ChangeUnits
        ' runs only when convertValues is False, and it receives that False.
        _DisplayUnit = newSystem(CommonCode.FieldValueQuantity(FieldValueId))
        If (convertValues) Then
        Else
            If Not (NodeValues Is Nothing) Then NodeValues.ChangeUnits(newSystem, convertValues, CommonCode.FieldValueQuantity(FieldValueId))
            If Not (ElementValues Is Nothing) Then ElementValues.ChangeUnits(newSystem, convertValues, CommonCode.FieldValueQuantity(FieldValueId))
        End If
    End Sub


    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Updates only the display unit, and leaves the stored values untouched.
        Me._DisplayUnit.UpdateUnitSystem(system)
    End Sub

End Class
