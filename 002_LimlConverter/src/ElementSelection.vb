''' <summary>
''' Keeps a named set of element IDs and serves it through the named-selection interface, where
''' members about nodes, faces or linked geometry return fixed defaults and ignore writes. Contents
''' can be copied with an ID offset, renumbered, inverted against the model's element count, and
''' written to and read back from Liml XML. Conversions to node or face selections look up each
''' element in the model. DeepCopy records its latest copy so callers can reach it afterwards
''' through CopyOfMe.
''' </summary>
Class ElementSelection : Implements INamedSelection, IEnumerable(Of Integer)

    ''' <summary>
    ''' Keys are the element IDs. Every value stored is 0 and carries no meaning, so the dictionary
    ''' acts as a set with fast membership tests.
    ''' </summary>
    Private Elements As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Set by DeepCopy to the most recent copy and exposed through CopyOfMe. It stays Nothing until
    ''' a copy is made.
    ''' </summary>
    Private _CopyOfMe As ElementSelection
    Private _Name As String
    ''' <summary>
    ''' Stored by StoreExpandedState and carried into copies; nothing else here reads it.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    Private Direct As Boolean

    ''' <summary>
    ''' Shifts every element ID by elementOffset, so IDs 3 and 7 with offset 100 become 103 and 107.
    ''' The name, direct flag and expanded state are copied unchanged.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        Dim newCopy As New ElementSelection
        For Each e As Integer In Elements.Keys
            newCopy.Elements.Add(e + elementOffset, 0)
        Next
        newCopy._Name = _Name
        newCopy.ManagerNodeExpanded = ManagerNodeExpanded
        newCopy.Direct = Direct
        ' Remembered so that CopyOfMe returns this copy until the next DeepCopy.
        _CopyOfMe = newCopy
        Return newCopy
    End Function

    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        ' Acts only if the old ID was present. If the new ID is already selected, Dictionary.Add
        ' throws after the old ID has been removed.
        If Elements.Remove(oldElemID) Then Elements.Add(newElemID, 0)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return Elements.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Elements.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator2() As System.Collections.Generic.IEnumerator(Of Integer) Implements System.Collections.Generic.IEnumerable(Of Integer).GetEnumerator
        Return Elements.Keys.GetEnumerator
    End Function

    Private Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements INamedSelection.Item
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Do Nothing
        End Set
    End Property

    Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            ' Element selections hold no faces, so the getter yields False (Nothing converted to
            ' Boolean) and the setter ignores its value.
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
            ContainsElement = Elements.ContainsKey(elemID)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                'should work like it's an add to the existing selection, don't drop things out
                If Not Elements.ContainsKey(elemID) Then Elements.Add(elemID, 0)
            Else
                ' Removing an ID that is absent leaves the set unchanged.
                Elements.Remove(elemID)
            End If
        End Set
    End Property

    Public Sub Clear() Implements INamedSelection.Clear
        Elements.Clear()
    End Sub

    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        ' Uses indexer assignment rather than Add, so adding an ID that is already present is
        ' harmless. CInt throws if the object cannot convert to an integer.
        Elements(CInt(newItem)) = 0
    End Sub

    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        Elements.Remove(CInt(item))
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        Writer.WriteStartElement("elementselection")
        Writer.WriteAttributeString("name", Name)
        ' The direct attribute is written only when true; ReadLimlFile reads it back through
        ' WordToBool.
        If IsDirect Then Writer.WriteAttributeString("direct", "true")
        ' Writes one element child per ID, each with its eid attribute, in dictionary enumeration
        ' order.
        For Each i As Integer In Elements.Keys
            Writer.WriteStartElement("element")
            Writer.WriteAttributeString("eid", i)
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the iterator to be on an elementselection element and does not read the name. It
    ''' adds to the existing contents rather than replacing them.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) Implements INamedSelection.ReadLimlFile
        IsDirect = WordToBool(xpiter.Current.GetAttribute("direct", ""))
        If xpiter.Current.MoveToChild("element", "") Then
            Do
                Add(ValInt(xpiter.Current.GetAttribute("eid", "")))
            Loop While xpiter.Current.MoveToNext("element", "")
            ' Returns to the parent element so the caller's position is restored; this is needed
            ' only after MoveToChild has succeeded.
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

    Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        Dim selection As New NodeSelection
        For Each eid As Integer In Elements.Keys
            ' EType is used as the element's node count, so nodes 1 through EType are added. A
            ' node shared by several elements is passed to Add once for each element.
            For i As Integer = 1 To model.Element(eid).EType
                selection.Add(model.Element(eid).Node(i))
            Next
        Next
        Return selection
    End Function

    Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        Dim selection As New FaceSelection
        For Each eid As Integer In Elements.Keys
            ' Flat elements contribute face 5 and line elements face 1. Other elements contribute
            ' each face for which model.AdjacentFaces returns an empty collection.
            If model.Element(eid).IsFlat Then
                selection.Add(New AFace(eid, 5))
            ElseIf model.Element(eid).IsLine Then
                selection.Add(New AFace(eid, 1))
            Else
                For Each FNum As Integer In model.Element(eid).FaceIDs
                    If model.AdjacentFaces(New AFace(eid, FNum)).Count = 0 Then
                        selection.Add(New AFace(eid, FNum))
                    End If
                Next
            End If
        Next
        Return selection
    End Function

    Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        ' Makes a zero-offset copy, which also updates CopyOfMe.
        Return DeepCopy(0, 0)
    End Function

    Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        ' Toggles every ID from 1 to NEGESGlobal, so with 5 elements and {2,4} selected the result
        ' is {1,3,5}. IDs above that range stay as they are.
        For i As Integer = 1 To model.NEGESGlobal
            If Elements.ContainsKey(i) Then
                Elements.Remove(i)
            Else
                Elements.Add(i, 0)
            End If
        Next
    End Sub

    Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        'does nothing, but that is probably okay
    End Sub

    Property LinkedGeomId() As Integer Implements INamedSelection.LinkedGeomId
        Get
            ' Nothing converts to 0 for an Integer, and the setter ignores its value.
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            'do nothing
        End Set
    End Property

    Property LinkedSurfaceId() As Integer Implements INamedSelection.LinkedSurfaceId
        Get
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            'do nothing
        End Set
    End Property

    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    Function Faces() As System.Collections.Generic.IEnumerable(Of AFace) Implements INamedSelection.Faces
        ' Always returns a new empty list.
        Return New List(Of AFace)
    End Function

    ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    Property Name() As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Overrides Function ToString() As String
        Return Name
    End Function

    ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' Bitwise test that is true when the Elements flag is set in testSelectionType, even
            ' if other flags are set as well.
            Return (SelectionType.Elements And testSelectionType) <> 0
        End Get
    End Property

    ReadOnly Property TypeWordPlural(Optional ByVal number As Integer = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            ' Zero and every number other than 1 get the plural form.
            If number = 1 Then
                Return "element"
            Else
                Return "elements"
            End If
        End Get
    End Property

    Property IsDirect() As Boolean Implements INamedSelection.IsDirect
        Get
            Return Direct
        End Get
        Set(ByVal value As Boolean)
            Direct = value
        End Set
    End Property

    ReadOnly Property AnonymousName() As String Implements INamedSelection.AnonymousName
        Get
            ' For example, 1 element gives "1 element" and 3 give "3 elements".
            Return Elements.Count & " " & TypeWordPlural(Elements.Count)
        End Get
    End Property

    Function IsEmpty() As Boolean Implements INamedSelection.IsEmpty
        Return Elements.Count = 0
    End Function

End Class
