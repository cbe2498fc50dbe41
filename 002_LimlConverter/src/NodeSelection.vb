' Keeps a named set of node IDs and implements the selection interface shared with face and
' element selections, so the face, element and geometry members answer with fixed values and
' ignore writes. The IDs are dictionary keys whose values are always 0, which makes membership
' tests direct. The class reads and writes a "nodeselection" XML element and copies itself with
' shifted IDs. It can also turn the node set into element or face selections by checking which
' model elements and faces have all their nodes in the set.
Imports LimlConverter.CommonUtilities
Imports System.Xml

Friend Class NodeSelection
    Implements INamedSelection, IEnumerable(Of Int32)

    ''' <summary>
    ''' Used as a set: the key is the node ID and the value is always 0.
    ''' </summary>
    Private Nodes As New Dictionary(Of Int32, Int32)
    ''' <summary>
    ''' Holds the result of the latest DeepCopy call and is exposed through CopyOfMe; it stays
    ''' Nothing until DeepCopy runs.
    ''' </summary>
    Private _CopyOfMe As NodeSelection
    Private _Name As String
    Private ManagerNodeExpanded As Boolean
    Private Direct As Boolean

    'Create a deep copy of our selection with all of the node and element ids incremented by input nodeOffset and elementOffset.
    Public Function DeepCopy(ByVal nodeOffset As Int32, ByVal elementOffset As Int32) As INamedSelection Implements INamedSelection.DeepCopy
        Dim theDeepCopy As NodeSelection = New NodeSelection

        ' Every ID moves by the same nodeOffset, so distinct keys stay distinct and Nodes.Add
        ' meets no duplicate; for example, offset 100 turns node 5 into 105.
        For Each i As Int32 In Nodes.Keys
            theDeepCopy.Nodes.Add(i + nodeOffset, 0)
        Next

        theDeepCopy._Name = _Name
        theDeepCopy.ManagerNodeExpanded = ManagerNodeExpanded
        theDeepCopy.Direct = Direct

        ' This is replaced on every call, including the call made by ToNodeSelection.
        _CopyOfMe = theDeepCopy

        Return theDeepCopy
    End Function

    'This is a node selection, so it does not have an eid that needs to be changed.
    Public Sub ChangeEID(ByVal oldElemID As Int32, ByVal newElemID As Int32) Implements INamedSelection.ChangeEID
        'Do nothing
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return Nodes.Keys.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Nodes.Keys.GetEnumerator()
    End Function

    Public Function GetEnumerator2() As IEnumerator(Of Int32) Implements IEnumerable(Of Int32).GetEnumerator
        Return Nodes.Keys.GetEnumerator()
    End Function

    ''' <summary>
    ''' Setting True adds the ID only when it is absent, and setting False removes it;
    ''' Dictionary.Remove on a missing key does nothing.
    ''' </summary>
    Private Property NodeSelected(ByVal nodeID As Int32) As Boolean Implements INamedSelection.Item
        Get
            Return Nodes.ContainsKey(nodeID)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not Nodes.ContainsKey(nodeID) Then Nodes.Add(nodeID, 0)
            Else
                Nodes.Remove(nodeID)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A node selection holds no faces or elements, so this getter and ContainsElement always
    ''' answer False, and their setters discard the value.
    ''' </summary>
    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Do nothing
        End Set
    End Property

    Public Property ContainsElement(ByVal elemID As Int32) As Boolean Implements INamedSelection.ContainsElement
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Do nothing
        End Set
    End Property

    Public Sub Clear() Implements INamedSelection.Clear
        Nodes.Clear()
    End Sub

    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        ' The indexer assignment makes a repeated ID a no-op rather than an error; CInt throws
        ' when newItem cannot be converted.
        Nodes(CInt(newItem)) = 0
    End Sub

    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        Nodes.Remove(CInt(item))
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        Writer.WriteStartElement("nodeselection")
        Writer.WriteAttributeString("name", Name)

        ' The attribute appears only when the flag is set, so false is written as no attribute at
        ' all.
        If IsDirect Then
            Writer.WriteAttributeString("direct", "true")
        End If

        For Each i As Int32 In Nodes.Keys
            Writer.WriteStartElement("node")
            Writer.WriteAttributeString("nid", i)
            Writer.WriteEndElement()
        Next

        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator) Implements INamedSelection.ReadLimlFile
        ' Only the direct flag and the node children are read here; Name is not assigned by this
        ' method.
        IsDirect = WordToBool(xpiter.Current.GetAttribute("direct", ""))

        ' The cursor walks the sibling "node" elements and then MoveToParent returns it to the
        ' selection element, so the caller's iterator position is kept; with no children the
        ' cursor never moves.
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                Add(ValInt(xpiter.Current.GetAttribute("nid", "")))
            Loop While xpiter.Current.MoveToNext("node", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

    'Create a Node Selection that is the same as our selected nodes.
    Public Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        ' Zero offsets give a separate selection with the same IDs, name and flags, and this also
        ' replaces CopyOfMe.
        Return CType(DeepCopy(0, 0), NodeSelection)
    End Function

    'Create a Face Selection that contains every face of every element of the model whose nodes are all in our selection.
    Public Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        Dim ToFaceSel As FaceSelection = New FaceSelection
        Dim ThisElem As Integer
        Dim thisFace As Integer
        Dim CoveredByNodes As Boolean
        Dim ToFacesToRemove As New List(Of AFace)
        Dim j As Integer
        Dim k As Integer
        Dim NodeFound As Boolean
        Dim ThisFaceIsARepeatOfOurSelection As Boolean

        ' Elements are numbered from 1 to NEGESGlobal.
        For ThisElem = 1 To model.NEGESGlobal
            Dim mel As ElementWrapper = model.Element(ThisElem)

            For Each thisFace In mel.FaceIDs
                CoveredByNodes = True

                ' A face counts as covered only when every one of its nodes is in the set; a
                ' single missing node rejects it.
                For i As Integer = 1 To mel.NumFaceNodes(thisFace)
                    If Nodes.ContainsKey(mel.Node(mel.FaceAnyNode(i, thisFace))) = False Then CoveredByNodes = False
                Next

                ' Face 6 of a flat element is never taken, even when all its nodes are selected.
                If mel.IsFlat() And thisFace = 6 Then CoveredByNodes = False

                If CoveredByNodes AndAlso mel.IsVolume() Then
                    'Do not add to face selection if this is a volume and the face is glued to another face 
                    'Note: If we used adjacent faces in the covering of nodes directions above, we wouldn't need this test.
                    If model.AdjacentFaces(New AFace(ThisElem, thisFace)).Count > 0 Then
                        CoveredByNodes = False
                    End If
                End If

                If CoveredByNodes Then ToFaceSel.ContainsFace(New AFace(ThisElem, thisFace)) = True
            Next
        Next

        'Determine if any elements are lines
        Dim MyLineNodes As New Dictionary(Of Int32, Int32)
        Dim AFace As AFace
        Dim firstFaceNode As Int32

        ' First pass: when face 1 of a line element is selected, every node of that element (1 to
        ' EType) is recorded.
        For Each AFace In ToFaceSel
            Dim mel As ElementWrapper = model.Element(AFace.ElemID)
            If mel.IsLine And AFace.FaceID = 1 Then
                For j = 1 To mel.EType
                    MyLineNodes(mel.Node(j)) = 0
                Next
            End If
        Next

        'Next look at the other faces in the face
        For Each AFace In ToFaceSel
            Dim mel As ElementWrapper = model.Element(AFace.ElemID)
            If mel.IsLine And AFace.FaceID > 1 Then
                firstFaceNode = mel.FaceAnyNode(1, AFace.FaceID)
                If MyLineNodes.ContainsKey(mel.Node(firstFaceNode)) Then
                    ToFacesToRemove.Add(AFace)
                End If
            End If
        Next

        ' Removals are gathered first and applied after the loop, so the selection is not changed
        ' while it is being walked.
        For Each AFace In ToFacesToRemove
            ToFaceSel.ContainsFace(AFace) = False
        Next

        ToFacesToRemove.Clear()

        'remove the edges of faces that can be represented by a larger face.
        For Each selectedFace As AFace In ToFaceSel
            ' An edge (face ID below 5) of a flat element is dropped when a selected neighbour
            ' already covers it. The neighbour can be face 5 or 6 of a flat element, or any face
            ' of a volume element.
            If selectedFace.FaceID < 5 And model.Element(selectedFace.ElemID).IsFlat() Then
                For Each adjaceneFace As AFace In model.AdjacentFaces(selectedFace)
                    If ToFaceSel.ContainsFace(adjaceneFace) Then
                        If ((adjaceneFace.FaceID = 5 Or adjaceneFace.FaceID = 6) And model.Element(adjaceneFace.ElemID).IsFlat()) _
                            Or model.Element(adjaceneFace.ElemID).IsVolume() Then

                            ToFacesToRemove.Add(selectedFace)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        For Each aface In ToFacesToRemove
            ToFaceSel.ContainsFace(aface) = False
        Next

        'Next, remove any edge that occurs on more than one face if the other face is in the face selection
        Dim EdgeFacesList As New ArrayList

        For Each AFace In ToFaceSel
            If model.Element(AFace.ElemID).IsFlat() And AFace.FaceID < 5 Then
                EdgeFacesList.Add(AFace)
            End If
        Next

        ' Each row describes one edge face: column 0 holds its node count and columns 1 onward
        ' hold its node IDs, so a row has room for up to 12 nodes. With no edge faces the first
        ' bound is -1, the array is empty and the loops below do not run.
        Dim EdgeArray(EdgeFacesList.Count - 1, 12) As Int32
        'Store the element and face that belongs to the given line id
        Dim LineCounter As Integer = 0
        For Each AFace In EdgeFacesList
            ThisElem = AFace.ElemID
            thisFace = AFace.FaceID

            EdgeArray(LineCounter, 0) = 0
            For j = 1 To model.Element(ThisElem).NumFaceNodes(thisFace)
                EdgeArray(LineCounter, 0) = EdgeArray(LineCounter, 0) + 1
                EdgeArray(LineCounter, EdgeArray(LineCounter, 0)) = model.Element(ThisElem).Node(model.Element(ThisElem).FaceAnyNode(j, thisFace))
            Next

            LineCounter = LineCounter + 1
        Next

        'Look for matching lines
        ToFacesToRemove.Clear()
        ' Each pair i < j is compared. When both have the same node count and every node of i
        ' appears somewhere in j, in any order, face j is removed and face i is kept; for example,
        ' edges {3,7} and {7,3} keep only the first.
        For i As Integer = 0 To EdgeFacesList.Count - 1
            For j = i + 1 To EdgeFacesList.Count - 1
                If EdgeArray(i, 0) = EdgeArray(j, 0) Then
                    ThisFaceIsARepeatOfOurSelection = True

                    For k = 1 To EdgeArray(i, 0)
                        NodeFound = False

                        For h As Integer = 1 To EdgeArray(j, 0)
                            If EdgeArray(i, k) = EdgeArray(j, h) Then NodeFound = True
                        Next

                        If NodeFound = False Then
                            ThisFaceIsARepeatOfOurSelection = False
                            Exit For
                        End If
                    Next

                    'we have a match
                    If ThisFaceIsARepeatOfOurSelection Then ToFacesToRemove.Add(CType(EdgeFacesList.Item(j), AFace))
                End If
            Next
        Next

        For Each aface In ToFacesToRemove
            ToFaceSel.ContainsFace(aface) = False
        Next

        Return ToFaceSel
    End Function

    'Create an Element Selection that contains every element whose nodes are all in our selection
    Public Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        Dim ToElemSel As New ElementSelection
        Dim CoveredByNodes As Boolean
        Dim ThisElem As Int32

        ' An element joins the selection only if all of its nodes 1 to EType are selected, so an
        ' empty node set yields no elements.
        For ThisElem = 1 To model.NEGESGlobal
            CoveredByNodes = True
            Dim mel As ElementWrapper = model.Element(ThisElem)

            For j As Integer = 1 To mel.EType
                If Nodes.ContainsKey(mel.Node(j)) = False Then CoveredByNodes = False
            Next

            If CoveredByNodes Then ToElemSel.Add(ThisElem)
        Next

        Return ToElemSel
    End Function

    Public Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        ' Each ID from 1 to NNGESGlobal is toggled, while IDs in the set outside that range stay
        ' as they are.
        For i As Integer = 1 To model.NNGESGlobal
            If Nodes.ContainsKey(i) Then
                Nodes.Remove(i)
            Else
                Nodes.Add(i, 0)
            End If
        Next
    End Sub

    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        'do nothing
    End Sub

    Public Property LinkedGeomId() As Int32 Implements INamedSelection.LinkedGeomId
        Get
            Return 0
        End Get
        Set(ByVal Value As Int32)
            'Do nothing
        End Set
    End Property

    Public Property LinkedSurfaceId() As Int32 Implements INamedSelection.LinkedSurfaceId
        Get
            Return 0
        End Get
        Set(ByVal Value As Int32)
            'Do nothing
        End Set
    End Property

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Returns a new empty list on each call, because a node selection has no faces.
    ''' </summary>
    Public Function Faces() As System.Collections.Generic.IEnumerable(Of AFace) Implements INamedSelection.Faces
        Return New List(Of AFace)
    End Function

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    Public Property Name() As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' This is a bit-flag test, so any requested type that includes the Nodes flag matches,
            ' even when it is combined with other flags.
            Return (testSelectionType And SelectionType.Nodes) <> 0
        End Get
    End Property

    Public ReadOnly Property TypeWordPlural(Optional ByVal number As Int32 = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            ' Only exactly 1 gives the singular, so 0 gives "nodes".
            If number = 1 Then
                Return "node"
            Else
                Return "nodes"
            End If
        End Get
    End Property

    Public Property IsDirect() As Boolean Implements INamedSelection.IsDirect
        Get
            Return Direct
        End Get
        Set(ByVal Value As Boolean)
            Direct = Value
        End Set
    End Property

    Public ReadOnly Property AnonymousName() As String Implements INamedSelection.AnonymousName
        Get
            ' For example, one node gives "1 node" and three give "3 nodes".
            Return CStr(Nodes.Count) & " " & TypeWordPlural(Nodes.Count)
        End Get
    End Property

    Public Function IsEmpty() As Boolean Implements INamedSelection.IsEmpty
        Return Nodes.Count = 0
    End Function

End Class
