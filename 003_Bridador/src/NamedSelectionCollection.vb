''' <summary>
''' Keeps a set of named node, face and element selections, stored by unique name, plus one working
''' current selection that picking, rendering, the context menu and the selection-mode controls act
''' on. Named selections are added through RenameAndAdd, so each one's Name always equals its
''' dictionary key. The current selection is replaced only through SetCurrentSelection, and named
''' selections are copied into or out of it with DeepCopy. Face selections can be linked to CAD
''' surfaces: each surface has one master-linked selection holding its faces, and other linked
''' selections take faces from those masters. Nearly every change sets ViewChanges.Manager, and only
''' ManagerTreeNode clears it, which is how the manager tree knows to rebuild.
''' </summary>
Class NamedSelectionCollection
    ''' <summary>
    ''' Change flags read by the views; Manager is raised by most mutations here and cleared by
    ''' ManagerTreeNode after the tree is rebuilt.
    ''' </summary>
    Public ViewChanges As ViewNotificationType

    Public Structure ViewNotificationType
        Public General As Boolean
        Public Manager As Boolean
    End Structure


    ''' <summary>
    ''' Named selections keyed by their Name; RenameAndAdd and RenameInPlace keep key and Name
    ''' equal, while DeepCopy copies keys across unchanged.
    ''' </summary>
    Private ItemsByName As New Dictionary(Of String, INamedSelection)
    ''' <summary>
    ''' Working selection; not stored in ItemsByName, so it never appears in the manager tree, the
    ''' file output or GetByName results.
    ''' </summary>
    Private CurrentSelection As INamedSelection
    Public ManagerNodeExpanded As Boolean 'Used for storing the expanded state of the treenode in the manager
    ''' <summary>
    ''' With forceNodeMode the current selection starts as nodes; otherwise the kind is taken from
    ''' the string that the CurrentType(model) setter saves in settings. Manager starts True so the
    ''' first refresh check rebuilds the tree.
    ''' </summary>
    Sub New(ByVal forceNodeMode As Boolean)
        ViewChanges.Manager = True
        If forceNodeMode Then
            SetCurrentSelection(New NodeSelection)
        Else
            'Determine from last selection type
            Select Case My.Settings.SelectionType
                Case settingNode
                    SetCurrentSelection(CType(New NodeSelection, INamedSelection))
                Case settingFace
                    SetCurrentSelection(CType(New FaceSelection, INamedSelection))
                Case settingElement
                    SetCurrentSelection(CType(New ElementSelection, INamedSelection))
            End Select
        End If
        ManagerNodeExpanded = True
    End Sub

    ''' <summary>
    ''' Values written to My.Settings.SelectionType and compared in the constructor to restore the
    ''' last chosen selection kind.
    ''' </summary>
    Private Shared settingNode As String = "node"
    Private Shared settingFace As String = "face"
    Private Shared settingElement As String = "element"

    ''' <summary>
    ''' Builds a fresh collection, whose constructor creates a current selection from settings, then
    ''' overwrites its contents with zero-offset copies of every named selection and of this
    ''' collection's current selection.
    ''' </summary>
    Function DeepCopy() As NamedSelectionCollection
        Dim Copy As New NamedSelectionCollection(False)
        For Each NamedSelection In ItemsByName.Values
            Dim newNamedSelection = NamedSelection.DeepCopy(0, 0)
            ' Written straight into the dictionary instead of through RenameAndAdd, so the copies
            ' keep their exact names.
            Copy.ItemsByName(NamedSelection.Name) = newNamedSelection
        Next
        Copy.ManagerNodeExpanded = ManagerNodeExpanded
        Copy.ViewChanges = ViewChanges
        'Copy/recreate Current selection
        Copy.SetCurrentSelection(CurrentSelection.DeepCopy(0, 0))
        Return Copy
    End Function

    ''' <summary>
    ''' Adds copies of another collection's named selections, shifting node and element ids by the
    ''' given offsets. Names that clash with existing ones are made unique by RenameAndAdd, and the
    ''' incoming collection is not modified.
    ''' </summary>
    Sub MergeFrom(ByVal incomingNamedSelections As NamedSelectionCollection, ByVal nodeOffset As Integer, ByVal elementOffset As Integer, ByVal geometryIdMap As Dictionary(Of Integer, Integer))
        ViewChanges.Manager = True
        For Each NamedSelection In incomingNamedSelections.ItemsByName.Values
            Dim NewNamedSelection = NamedSelection.DeepCopy(nodeOffset, elementOffset)   'Copy/modify it first before renaming it or the old name will cause problems
            ' Only face selections carry geometry ids, and a Nothing map leaves them as copied.
            If TypeOf (NewNamedSelection) Is FaceSelection And geometryIdMap IsNot Nothing Then
                CType(NewNamedSelection, FaceSelection).ChangeGeometryIds(geometryIdMap)   'Change geometry id for the import
            End If
            Me.RenameAndAdd(NewNamedSelection, NewNamedSelection.Name)
        Next
    End Sub

    ''' <summary>
    ''' Every assignment of CurrentSelection goes through here, so each new current selection is
    ''' marked current and unlinked before use.
    ''' </summary>
    Private Sub SetCurrentSelection(ByVal selection As INamedSelection)
        CurrentSelection = selection
        CurrentSelection.SetAsCurrent()
        CurrentSelection.Unlink()
    End Sub

    ''' <summary>
    ''' Like the other Add methods, the requested name may be altered to stay unique; callers should
    ''' read the returned selection's Name.
    ''' </summary>
    Public Function AddNodeSelection(ByVal newName As String, ByVal Optional temporary As Boolean = False) As INamedSelection
        ViewChanges.Manager = True
        Dim namedSelection = New NodeSelection(temporary)
        RenameAndAdd(namedSelection, newName)
        Return namedSelection
    End Function

    Public Function AddFaceSelection(ByVal newName As String, ByVal Optional temporary As Boolean = False) As FaceSelection
        Return CreateFaceSelection(newName, temporary, False, False)
    End Function

    ''' <summary>
    ''' The name is built from the first surface only, for example "Surface03007b" for geometry 3,
    ''' surface 7, back face. An empty list throws before anything is created.
    ''' </summary>
    Public Function AddLinkedFaceSelection(ByVal geomSurfaceIds As IList(Of GeometrySurfaceId), ByVal visible As Boolean) As FaceSelection
        If geomSurfaceIds.Count > 0 Then
            'Create new visible linked face selection
            Dim selection = CreateFaceSelection(LinkedName(geomSurfaceIds(0)), False, visible, False)
            'Add surfaces to selection
            AddToLinkedFaceSelection(selection, geomSurfaceIds)
            Return selection
        End If
        Throw New Exception("E129867")
    End Function

    ''' <summary>
    ''' Allowed only on non-master selections that are already linked, visible-linked or empty. For
    ''' each surface the selection is marked linked, then given every face of that surface's master
    ''' selection. If no master exists yet, MasterLinkedFaceSelection creates an empty one and adds
    ''' it to the collection.
    ''' </summary>
    Public Sub AddToLinkedFaceSelection(ByVal selection As FaceSelection, ByVal geomSurfaceIds As IList(Of GeometrySurfaceId))
        If (selection.IsLinked Or selection.VisibleLinked Or selection.Count = 0) And
            Not selection.MasterLinked Then
            For Each geomSurfaceId In geomSurfaceIds
                'Link selection to surface
                selection.SurfaceLinked(geomSurfaceId) = True
                'Link faces to surface
                For Each face In MasterLinkedFaceSelection(geomSurfaceId).FacesOrdered()
                    selection.ContainsFace(face) = True
                Next
            Next
            ViewChanges.Manager = True
        Else
            Throw New Exception("E309868")
        End If
    End Sub

    ''' <summary>
    ''' Reverses AddToLinkedFaceSelection, removing the master's faces for each surface. It throws
    ''' for master-linked or hidden selections, and may also create an empty master when none exists
    ''' for a surface.
    ''' </summary>
    Public Sub RemoveFromLinkedFaceSelection(ByVal selection As FaceSelection, ByVal geomSurfaceIds As IList(Of GeometrySurfaceId))
        If Not selection.MasterLinked And
           Not selection.Hidden Then
            For Each geomSurfaceId In geomSurfaceIds
                'Unlink selection from surface
                selection.SurfaceLinked(geomSurfaceId) = False
                'Unlink faces of surface
                For Each face In MasterLinkedFaceSelection(geomSurfaceId).FacesOrdered()
                    selection.ContainsFace(face) = False
                Next
            Next
            ViewChanges.Manager = True
        Else
            Throw New Exception("E309869")
        End If
    End Sub

    ''' <summary>
    ''' Linear search over a copy of the face selections; the first master-linked one flagged for
    ''' the surface wins. Otherwise a new master-linked selection, named by LinkedName and flagged
    ''' only for this surface, is added with no faces.
    ''' </summary>
    Public Function MasterLinkedFaceSelection(ByVal geomSurfaceId As GeometrySurfaceId) As FaceSelection
        'First search for a selection already containing the surface
        For Each selection In Items(Of FaceSelection)()
            If selection.MasterLinked AndAlso selection.SurfaceLinked(geomSurfaceId) Then
                Return selection
            End If
        Next
        'If not found then create a new one
        Dim name As String = LinkedName(geomSurfaceId)
        Dim newSelection As FaceSelection = CreateFaceSelection(name, False, False, True)
        newSelection.SurfaceLinked(geomSurfaceId) = True
        Return newSelection
    End Function

    ''' <summary>
    ''' A master-linked selection whose surface's geometry no longer exists is deleted outright.
    ''' Other linked selections are only unlinked from that surface, and deleted when ToBeDeleted
    ''' then reports true.
    ''' </summary>
    Public Sub CleanBrokenLinks(ByVal geomIdExists As DelegateIntegerToBoolean, ByVal model As ModelData)
        Dim selectionsToRemove As New List(Of INamedSelection)
        For Each selection In Items(Of FaceSelection)()
            For Each geomSurfaceId In selection.LinkedSurfaces()
                If Not geomIdExists(geomSurfaceId.GeomId) Then
                    If selection.MasterLinked Then
                        selectionsToRemove.Add(selection)
                    Else
                        selection.SurfaceLinked(geomSurfaceId) = False
                        If selection.ToBeDeleted Then
                            selectionsToRemove.Add(selection)
                        End If
                    End If
                End If
            Next
        Next
        ' Deletion is left to the model after the scan, so the collection is not altered while its
        ' selections are being walked.
        For Each selection In selectionsToRemove
            model.DeleteNamedSelection(selection)
        Next
    End Sub

    ''' <summary>
    ''' Shared by the public face-creation paths; the two flags distinguish plain, visible-linked
    ''' and master-linked face selections.
    ''' </summary>
    Private Function CreateFaceSelection(ByVal newName As String, ByVal temporary As Boolean, ByVal visibleLinked As Boolean, ByVal masterLinked As Boolean) As FaceSelection
        ViewChanges.Manager = True
        Dim faceSelection = New FaceSelection(temporary, visibleLinked, masterLinked)
        RenameAndAdd(faceSelection, newName)
        Return faceSelection
    End Function

    ''' <summary>
    ''' Geometry id padded to two digits and surface number to three, with "b" appended for a back
    ''' face. Example: geometry 12, surface 45, front face gives "Surface12045". Longer numbers are
    ''' not truncated; 123 gives "123".
    ''' </summary>
    Private Function LinkedName(ByVal geomSurfaceId As GeometrySurfaceId) As String
        Dim postfix As String = If(geomSurfaceId.SurfaceId.FrontFace, "", "b")
        Return "Surface" & CStr(geomSurfaceId.GeomId).PadLeft(2, "0"c) & CStr(geomSurfaceId.SurfaceId.SurfaceNumber).PadLeft(3, "0"c) & postfix
    End Function

    Public Function AddElementSelection(ByVal newName As String, ByVal Optional temporary As Boolean = False) As ElementSelection
        ViewChanges.Manager = True
        Dim elementSelection = New ElementSelection(temporary)
        RenameAndAdd(elementSelection, newName)
        Return elementSelection
    End Function

    ''' <summary>
    ''' These three overloads clear the id from every named selection and from the current
    ''' selection, via AllSelections.
    ''' </summary>
    Public Sub RemoveElement(ByVal removingElemID As Integer)
        ViewChanges.Manager = True
        For Each NamedSelection In AllSelections()
            NamedSelection.ContainsElement(removingElemID) = False
        Next
    End Sub
    Public Sub RemoveFace(ByVal removingFaceID As AFace)
        ViewChanges.Manager = True
        For Each NamedSelection In AllSelections()
            NamedSelection.ContainsFace(removingFaceID) = False
        Next
    End Sub

    Public Sub RemoveNode(ByVal removingNodeID As Integer)
        ViewChanges.Manager = True
        For Each NamedSelection In AllSelections()
            NamedSelection.HasNodeID(removingNodeID) = False
        Next
    End Sub

    ''' <summary>
    ''' These per-selection overloads touch only the given selection but still raise the manager
    ''' flag.
    ''' </summary>
    Public Sub RemoveElement(ByVal namedSelection As INamedSelection, ByVal removingElemID As Integer)
        ViewChanges.Manager = True
        namedSelection.ContainsElement(removingElemID) = False
    End Sub
    Public Sub RemoveFace(ByVal namedSelection As INamedSelection, ByVal removingFaceID As AFace)
        ViewChanges.Manager = True
        namedSelection.ContainsFace(removingFaceID) = False
    End Sub

    Public Sub RemoveNode(ByVal namedSelection As INamedSelection, ByVal removingNodeID As Integer)
        ViewChanges.Manager = True
        namedSelection.HasNodeID(removingNodeID) = False
    End Sub

    ''' <summary>
    ''' Node ids above model.NumNodes are ignored without error. For example, with 100 nodes, id 101
    ''' leaves the selection unchanged. A Nothing selection throws.
    ''' </summary>
    Public Sub AddNode(ByVal model As ModelData, ByVal namedSelection As INamedSelection, ByVal nodeId As Integer)
        If namedSelection Is Nothing Then Throw New Exception("E123129")
        If nodeId <= model.NumNodes Then
            namedSelection.HasNodeID(nodeId) = True
            ViewChanges.Manager = True
        End If
    End Sub

    ''' <summary>
    ''' A Nothing target means the current selection. The manager flag is raised only for named
    ''' targets, because the current selection is not shown in the manager tree.
    ''' </summary>
    Public Sub AddFace(ByVal namedSelection As INamedSelection, ByVal faceId As AFace)
        If namedSelection Is Nothing Then
            CurrentSelection.ContainsFace(faceId) = True
        Else
            namedSelection.ContainsFace(faceId) = True
            ViewChanges.Manager = True
        End If
    End Sub

    ''' <summary>
    ''' Ids for which model.RealElement is false are skipped. The Nothing target rule is the same as
    ''' in AddFace.
    ''' </summary>
    Public Sub AddElement(ByVal model As ModelData, ByVal namedSelection As INamedSelection, ByVal elemId As Integer)
        If model.RealElement(elemId) Then
            If namedSelection Is Nothing Then
                CurrentSelection.ContainsElement(elemId) = True
            Else
                namedSelection.ContainsElement(elemId) = True
                ViewChanges.Manager = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The old key is removed before UniqueName runs, so the selection's own current name does not
    ''' count as taken. Renaming "A" to "A" can therefore keep "A".
    ''' </summary>
    Public Sub RenameInPlace(ByVal namedSelection As INamedSelection, ByVal newName As String)
        ViewChanges.Manager = True
        ItemsByName.Remove(namedSelection.Name)
        namedSelection.Name = UniqueName(newName, Function(testName As String) ItemsByName.ContainsKey(testName), False)
        ItemsByName.Item(namedSelection.Name) = namedSelection
    End Sub

    ''' <summary>
    ''' UniqueName receives a predicate that tests the dictionary, and the selection is stored under
    ''' whatever name it returns. The indexer overwrites rather than throws if the key exists.
    ''' </summary>
    Public Sub RenameAndAdd(ByVal namedSelection As INamedSelection, ByVal newName As String)
        ViewChanges.Manager = True
        namedSelection.Name = UniqueName(newName, Function(testName As String) ItemsByName.ContainsKey(testName), False)
        ItemsByName.Item(namedSelection.Name) = namedSelection
    End Sub

    ''' <summary>
    ''' Delegates the renumbering to each selection, including the current one. The manager flag is
    ''' not raised.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer)
        For Each NamedSelection In AllSelections()
            NamedSelection.ChangeEID(oldElemID, newElemID)
        Next
    End Sub

    ''' <summary>
    ''' Moves membership from the old id to the new one only in selections holding the old id. A
    ''' selection that already held the new id keeps it.
    ''' </summary>
    Public Sub ChangeNodeID(ByVal oldNodeID As Integer, ByVal newNodeID As Integer)
        For Each NamedSelection In AllSelections()
            If NamedSelection.HasNodeID(oldNodeID) Then
                NamedSelection.HasNodeID(oldNodeID) = False
                NamedSelection.HasNodeID(newNodeID) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the current selection is drawn here.
    ''' </summary>
    Public Sub RenderCurrentSelection(ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal model As ModelData, ByVal randomMax As Integer?)
        CurrentSelection.Render(displayInfo, slimDXDevice, model, randomMax)
    End Sub

    ''' <summary>
    ''' Writes the named selections in dictionary enumeration order; the current selection is not
    ''' saved.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        For Each sel In ItemsByName.Values()
            sel.WriteLimlFile(Writer)
        Next
    End Sub

    ''' <summary>
    ''' Expects the navigator on the parent element. Each of the three child kinds is read by moving
    ''' to its first child, walking siblings of the same name, and letting the new selection read
    ''' its own content there. Names go through the Add methods, so duplicates in the file get
    ''' unique names.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        Dim name As String
        If xpiter.Current.MoveToChild("nodeselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                CType(AddNodeSelection(name, False), NodeSelection).ReadLimlFile(xpiter)
            Loop Until Not xpiter.Current.MoveToNext("nodeselection", "")
            ' Returns to the parent so the next MoveToChild searches from the right level; without
            ' this the later kinds would not be found.
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("faceselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                AddFaceSelection(name, False).ReadLimlFile(xpiter)
            Loop Until Not xpiter.Current.MoveToNext("faceselection", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("elementselection", "") Then
            Do
                name = xpiter.Current.GetAttribute("name", "")
                AddElementSelection(name, False).ReadLimlFile(xpiter)
            Loop Until Not xpiter.Current.MoveToNext("elementselection", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Normalises the corners so the selection always gets top-left then bottom-right. For example,
    ''' (10,50) and (4,20) become (4,20) to (10,50).
    ''' </summary>
    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        CurrentSelection.PickByRectangle(model, display, Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Max(X1, X2), Math.Max(Y1, Y2))
    End Sub

    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single)
        CurrentSelection.PickByCircle(model, display, X, Y, radius)
    End Sub

    Public Function ContextMenu(ByVal model As ModelData) As ContextMenuStrip
        Return CurrentSelection.ContextMenu(model)
    End Function

    ''' <summary>
    ''' Snapshot of the current selection saved as a non-direct named selection. The current
    ''' selection itself is left unchanged.
    ''' </summary>
    Public Function CreateFromCurrent(ByVal newName As String) As INamedSelection
        ViewChanges.Manager = True
        Dim copy = CurrentSelection.DeepCopy(0, 0)
        copy.IsDirect = False
        RenameAndAdd(copy, newName)
        Return copy
    End Function

    ''' <summary>
    ''' The name becomes the load name, a space and the type word, then is made unique. The
    ''' selection is then flagged as direct.
    ''' </summary>
    Public Sub SetDirect(ByVal loadName As String, ByVal namedSelection As INamedSelection)
        RenameInPlace(namedSelection, loadName & " " & namedSelection.TypeWordPlural(0))
        namedSelection.IsDirect = True
    End Sub

    ''' <summary>
    ''' Copies rather than shares, so later edits to the current selection leave the named one
    ''' intact. Nothing is ignored.
    ''' </summary>
    Public Sub CopyToCurrent(ByVal namedSelection As INamedSelection)
        If namedSelection IsNot Nothing Then
            SetCurrentSelection(namedSelection.DeepCopy(0, 0))
        End If
    End Sub

    ''' <summary>
    ''' Applies only when both selections are of the same kind; mixed kinds leave the current
    ''' selection unchanged.
    ''' </summary>
    Public Sub XorToCurrent(ByVal namedSelection As INamedSelection)
        If CurrentSelection.MatchesType(SelectionType.Nodes) And namedSelection.MatchesType(SelectionType.Nodes) Then
            CType(CurrentSelection, NodeSelection).XorIntoSelf(CType(namedSelection, IEnumerable(Of Integer)))

        ElseIf CurrentSelection.MatchesType(SelectionType.Faces) And namedSelection.MatchesType(SelectionType.Faces) Then
            CType(CurrentSelection, FaceSelection).XorIntoSelf(CType(namedSelection, IEnumerable(Of AFace)))
        ElseIf CurrentSelection.MatchesType(SelectionType.Elements) And namedSelection.MatchesType(SelectionType.Elements) Then
            CType(CurrentSelection, ElementSelection).XorIntoSelf(CType(namedSelection, IEnumerable(Of Integer)))
        End If
    End Sub

    ''' <summary>
    ''' Requires exactly the same runtime type; otherwise nothing happens. Each member of the
    ''' current selection is added to the named one.
    ''' </summary>
    Public Sub AddCurrentToSelection(ByVal namedSelection As INamedSelection)
        If CurrentSelection.GetType() Is namedSelection.GetType() Then
            ViewChanges.Manager = True
            For Each item In CurrentSelection
                namedSelection.Add(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same type rule as AddCurrentToSelection; removes each member of the current selection from
    ''' the named one.
    ''' </summary>
    Public Sub RemoveCurrentFromSelection(ByVal namedSelection As INamedSelection)
        If CurrentSelection.GetType() Is namedSelection.GetType() Then
            ViewChanges.Manager = True
            For Each item In CurrentSelection
                namedSelection.Remove(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the items of the named selection that the current selection also contains; the
    ''' current selection is not changed.
    ''' </summary>
    Public Sub IntersectionWithCurrent(ByVal namedSelection As INamedSelection)
        If CurrentSelection.GetType() Is namedSelection.GetType() Then
            ViewChanges.Manager = True
            'code to remove must run after loop or get removal while loop is active error 'so save it and then remove it
            Dim listOfNSToDelete As New List(Of Object)
            For Each item In namedSelection
                If Not CurrentSelection.Contains(item) Then
                    listOfNSToDelete.Add(item)
                End If
            Next
            For Each item In listOfNSToDelete
                namedSelection.Remove(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a Nothing name or an unknown name.
    ''' </summary>
    Public Function GetByName(ByVal nsName As String) As INamedSelection
        Dim namedSelection As INamedSelection = Nothing
        If nsName IsNot Nothing Then
            ItemsByName.TryGetValue(nsName, namedSelection)
        End If
        Return namedSelection
    End Function

    ''' <summary>
    ''' Removes by the selection's Name; the current selection is unaffected.
    ''' </summary>
    Public Sub Delete(ByVal namedSelection As INamedSelection)
        ViewChanges.Manager = True
        ItemsByName.Remove(namedSelection.Name)
    End Sub

    ''' <summary>
    ''' Empties the named selections only; the current selection keeps its contents.
    ''' </summary>
    Public Sub Clear()
        ItemsByName.Clear()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Temporary selections are emptied but stay in the collection under their names.
    ''' </summary>
    Public Sub ClearTemporary()
        For Each NamedSelection In ItemsByName.Values
            If NamedSelection.Temporary Then
                NamedSelection.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies to named selections only, not the current one, and does not raise the manager flag.
    ''' </summary>
    Public Sub IfHasNodeThenAddNode(ByVal ifHasNodeID As Integer, ByVal addNodeID As Integer)
        For Each ns In ItemsByName.Values
            If ns.HasNodeID(ifHasNodeID) Then
                ns.HasNodeID(addNodeID) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' A selection gains addFace only if it holds every listed face. With faces A and B, a
    ''' selection holding only A is skipped.
    ''' </summary>
    Public Sub IfHasAllFacesThenAddFace(ByVal addFace As AFace, ByVal ParamArray ifHasFaces() As AFace)
        For Each NS In ItemsByName.Values
            Dim hasAll = True
            ' An empty list would otherwise count as "has all" and add the face everywhere.
            If ifHasFaces.Length = 0 Then hasAll = False    'no faces to check
            For Each face In ifHasFaces
                If Not NS.ContainsFace(face) Then hasAll = False
            Next
            If hasAll Then
                NS.ContainsFace(addFace) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same rule as the face version, applied to element ids.
    ''' </summary>
    Public Sub IfHasAllElementsThenAddElement(ByVal addElemID As Integer, ByVal ParamArray ifHasElemIDs() As Integer)
        For Each NS In ItemsByName.Values
            Dim hasAll = True
            If ifHasElemIDs.Length = 0 Then hasAll = False    'no elements to check
            For Each elemId In ifHasElemIDs
                If Not NS.ContainsElement(elemId) Then hasAll = False
            Next
            If hasAll Then
                NS.ContainsElement(addElemID) = True
            End If
        Next
    End Sub

    <Obsolete("use CurrentSelectionHasNode()")>
    Public Sub IfHasNodeThenAddNodeCurrent(ByVal fromNodeID As Integer, ByVal toNodeID As Integer)
        If CurrentSelection.HasNodeID(fromNodeID) Then
            CurrentSelection.HasNodeID(toNodeID) = True
        End If
    End Sub

    <Obsolete("use CurrentSelectionHasFace()")>
    Public Sub IfHasFaceThenAddFaceCurrent(ByVal fromFaceID As AFace, ByVal toFaceID As AFace)
        If CurrentSelection.ContainsFace(fromFaceID) Then
            CurrentSelection.ContainsFace(toFaceID) = True
        End If
    End Sub

    ''' <summary>
    ''' Returns a new list, so callers may add or delete selections while iterating it.
    ''' </summary>
    Public Function Items() As List(Of INamedSelection)
        Dim allSelectionsCopy As New List(Of INamedSelection)
        For Each item In ItemsByName.Values
            allSelectionsCopy.Add(item)
        Next
        Return allSelectionsCopy
    End Function

    ''' <summary>
    ''' Filtered copy containing only the selections of runtime type T.
    ''' </summary>
    Public Function Items(Of T)() As List(Of T)
        Dim allTSelectionsCopy As New List(Of T)
        For Each item In ItemsByName.Values
            If TypeOf item Is T Then
                allTSelectionsCopy.Add(CType(item, T))
            End If
        Next
        Return allTSelectionsCopy
    End Function

    ''' <summary>
    ''' Hidden selections are left out. Names are unique dictionary keys, so SortedList.Add cannot
    ''' meet a duplicate.
    ''' </summary>
    Public Function VisibleNamesSorted() As IList(Of String)
        Dim namedList As New SortedList(Of String, Integer)
        For Each NamedSelection In ItemsByName.Values
            If Not NamedSelection.Hidden Then
                namedList.Add(NamedSelection.Name, 0)
            End If
        Next
        Return namedList.Keys
    End Function

    ''' <summary>
    ''' One child node per visible named selection, in sorted name order; the stored expanded state
    ''' is reapplied.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal theProject As ProjectClass, ByVal model As ModelData) As ManagerCustomTreeNode
        Dim treeNode = New ManagerCustomTreeNode("Named Selections", New NamedSelectionCollectionOperations(theProject, model, Me), ImageIndex.NamedSelection, "namedselections")
        For Each name In VisibleNamesSorted()
            Dim namedSelection = GetByName(name)
            Dim currentNode = namedSelection.ManagerTreeNode(model, Me, "")
            treeNode.Nodes.Add(currentNode)
        Next
        If ManagerNodeExpanded Then treeNode.Expand()
        ' Clearing the flag here makes DoesItNeedToRefreshManager false until the next change.
        ViewChanges.Manager = False
        Return treeNode
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' True if this collection's own flag or any named selection's flag asks for a rebuild; the
    ''' current selection is not consulted.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Dim ans As Boolean
        For Each NS In ItemsByName.Values
            If NS.DoesItNeedToRefreshManager() Then ans = True
        Next
        Return ans Or ViewChanges.Manager
    End Function

    ''' <summary>
    ''' With convertToNodes the selection is converted. Otherwise a NodeSelection is returned as the
    ''' same object, not a copy, and other kinds or Nothing give a new empty selection.
    ''' </summary>
    Public Function NodesInSelection(ByVal model As ModelData, ByVal convertToNodes As Boolean, ByVal namedSelection As INamedSelection) As NodeSelection
        If namedSelection IsNot Nothing Then
            Dim nodeNS As NodeSelection
            If convertToNodes Then
                nodeNS = namedSelection.ToNodeSelection(model)
            Else
                Dim selectionNS = namedSelection
                If TypeOf selectionNS Is NodeSelection Then
                    ' Callers that modify this result modify the named selection itself.
                    nodeNS = CType(selectionNS, NodeSelection)
                Else
                    nodeNS = New NodeSelection 'Just return an empty selection
                End If
            End If
            Return nodeNS
        End If
        Return New NodeSelection 'Just return an empty selection
    End Function

    ''' <summary>
    ''' Nothing gives an empty list; otherwise the selection's ordered faces.
    ''' </summary>
    Public Function FacesInSelection(ByVal namedSelection As INamedSelection) As IEnumerable(Of AFace)
        If namedSelection IsNot Nothing Then Return namedSelection.FacesOrdered()
        Return New List(Of AFace) 'Just return an empty selection
    End Function

    ''' <summary>
    ''' Mirrors NodesInSelection for elements; without conversion an ElementSelection is returned as
    ''' itself.
    ''' </summary>
    Public Function ElementsInSelection(ByVal model As ModelData, ByVal convertToElements As Boolean, ByVal namedSelection As INamedSelection) As IEnumerable(Of Integer)
        If namedSelection IsNot Nothing Then
            If convertToElements Then
                Return namedSelection.ToElementSelection(model)
            Else
                If TypeOf namedSelection Is ElementSelection Then
                    Return CType(namedSelection, ElementSelection)
                Else
                    Return New List(Of Integer) 'Just return an empty selection
                End If
            End If
        End If
        Return New List(Of Integer) 'Just return an empty selection
    End Function

    ''' <summary>
    ''' These three wrappers apply the by-selection queries to the current selection.
    ''' </summary>
    Public Function NodesInCurrentSelection(ByVal model As ModelData, ByVal convertToNodes As Boolean) As IEnumerable(Of Integer)
        Return NodesInSelection(model, convertToNodes, CurrentSelection)
    End Function

    Public Function FacesInCurrentSelection() As IEnumerable(Of AFace)
        Return FacesInSelection(CurrentSelection)
    End Function

    Public Function ElementsInCurrentSelection(ByVal model As ModelData, ByVal convertToElements As Boolean) As IEnumerable(Of Integer)
        Return ElementsInSelection(model, convertToElements, CurrentSelection)
    End Function

    ''' <summary>
    ''' Empty means a count of zero.
    ''' </summary>
    Public Function CurrentSelectionIsEmpty() As Boolean
        Return CurrentSelection.Count = 0
    End Function

    ''' <summary>
    ''' Default property, so collection(nodeId) reads or sets node membership of the current
    ''' selection.
    ''' </summary>
    Default Public Property CurrentSelectionHasNode(ByVal nodeId As Integer) As Boolean
        Get
            Return CurrentSelection.HasNodeID(nodeId)
        End Get
        Set(ByVal value As Boolean)
            CurrentSelection.HasNodeID(nodeId) = value
        End Set
    End Property

    Public Property CurrentSelectionHasFace(ByVal faceId As AFace) As Boolean
        Get
            Return CurrentSelection.ContainsFace(faceId)
        End Get
        Set(ByVal value As Boolean)
            CurrentSelection.ContainsFace(faceId) = value
        End Set
    End Property

    Public Property CurrentSelectionHasElement(ByVal elemId As Integer) As Boolean
        Get
            Return CurrentSelection.ContainsElement(elemId)
        End Get
        Set(ByVal value As Boolean)
            CurrentSelection.ContainsElement(elemId) = value
        End Set
    End Property

    Public Sub InvertSelection(ByVal model As ModelData)
        CurrentSelection.Invert(model)
    End Sub

    Public Sub ClearCurrent()
        CurrentSelection.Clear()
    End Sub

    ''' <summary>
    ''' Keeps the three toolbar buttons, the second button set and the three menu items in step, so
    ''' only the entries for the current selection's kind are checked.
    ''' </summary>
    Public Sub RenderControls()
        Dim useGraphicsAreaForSelection As Boolean = False
        If useGraphicsAreaForSelection And My.Settings.SelectionButtonsInGraphicsArea Then
            'Buttons in drawing area
            frmMain.toolBarSelectionMode.Visible = True
            frmMain.BtnSelectNodes2.Visible = False
            frmMain.BtnSelectFaces2.Visible = False
            frmMain.BtnSelectElements2.Visible = False
        Else
            'Buttons in toolbar
            frmMain.toolBarSelectionMode.Visible = False
            frmMain.BtnSelectNodes2.Visible = True
            frmMain.BtnSelectFaces2.Visible = True
            frmMain.BtnSelectElements2.Visible = True
        End If
        'Depending on the selection type is it pressed
        If TypeOf CurrentSelection Is NodeSelection Then
            frmMain.btnSelectFaces.Checked = False
            frmMain.btnSelectElements.Checked = False
            frmMain.btnSelectNodes.Checked = True
            frmMain.BtnSelectFaces2.Checked = False
            frmMain.BtnSelectElements2.Checked = False
            frmMain.BtnSelectNodes2.Checked = True
            frmMain.mnuSelectNodes.Checked = True
            frmMain.mnuSelectFaces.Checked = False
            frmMain.mnuSelectElements.Checked = False
        End If
        If TypeOf CurrentSelection Is FaceSelection Then
            frmMain.btnSelectNodes.Checked = False
            frmMain.btnSelectElements.Checked = False
            frmMain.btnSelectFaces.Checked = True
            frmMain.BtnSelectNodes2.Checked = False
            frmMain.BtnSelectElements2.Checked = False
            frmMain.BtnSelectFaces2.Checked = True
            frmMain.mnuSelectNodes.Checked = False
            frmMain.mnuSelectFaces.Checked = True
            frmMain.mnuSelectElements.Checked = False
        End If
        If TypeOf CurrentSelection Is ElementSelection Then
            frmMain.btnSelectNodes.Checked = False
            frmMain.btnSelectFaces.Checked = False
            frmMain.btnSelectElements.Checked = True
            frmMain.BtnSelectNodes2.Checked = False
            frmMain.BtnSelectFaces2.Checked = False
            frmMain.BtnSelectElements2.Checked = True
            frmMain.mnuSelectNodes.Checked = False
            frmMain.mnuSelectFaces.Checked = False
            frmMain.mnuSelectElements.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The getter maps the current selection's runtime type to its kind.
    ''' </summary>
    Public Property CurrentType() As SelectionType
        Get
            If TypeOf CurrentSelection Is NodeSelection Then Return SelectionType.Nodes
            If TypeOf CurrentSelection Is FaceSelection Then Return SelectionType.Faces
            If TypeOf CurrentSelection Is ElementSelection Then Return SelectionType.Elements
        End Get
        Set(ByVal value As SelectionType)
            ' Replaces the current selection with an empty one of the requested kind, discarding
            ' its contents. Any other value, such as WholeModel, throws.
            Select Case value
                Case SelectionType.Nodes
                    SetCurrentSelection(New NodeSelection)
                Case SelectionType.Faces
                    SetCurrentSelection(New FaceSelection)
                Case SelectionType.Elements
                    SetCurrentSelection(New ElementSelection)
                Case Else
                    Throw New Exception("E135983")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Unlike the plain setter, converts the existing contents to the new kind through the model
    ''' and remembers the kind in settings unless the model is a solution.
    ''' </summary>
    Public WriteOnly Property CurrentType(ByVal model As ModelData) As SelectionType
        Set(ByVal value As SelectionType)
            ' Read before the switch so the clean-up below runs only on a real change of kind.
            Dim oldType = CurrentType
            Select Case value
                Case SelectionType.Nodes
                    SetCurrentSelection(CurrentSelection.ToNodeSelection(model))
                    If Not model.IsSolution Then My.Settings.SelectionType = settingNode
                Case SelectionType.Faces
                    SetCurrentSelection(CurrentSelection.ToFaceSelection(model))
                    If Not model.IsSolution Then My.Settings.SelectionType = settingFace
                Case SelectionType.Elements
                    SetCurrentSelection(CurrentSelection.ToElementSelection(model))
                    If Not model.IsSolution Then My.Settings.SelectionType = settingElement
                Case Else
                    Throw New Exception("E135982")
            End Select

            'Clear invisible objects
            If value <> oldType Then
                'Clear invisible nodes from selection
                For NodeID = 1 To model.NumNodes
                    ' Node and element ids are walked from 1 to the model's counts, so items
                    ' hidden in the view do not remain selected after conversion.
                    If Not model.NodeVisible(NodeID) Then
                        CurrentSelection.HasNodeID(NodeID) = False
                    End If
                Next
                'Clear invisible elements from selection
                For ElemID = 1 To model.NumElements
                    If Not model.Element(ElemID).Visible() Then
                        CurrentSelection.ContainsElement(ElemID) = False
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes 1 to TypeWordPlural, where SetDirect passes 0.
    ''' </summary>
    Public Function CurrentTypeWord() As String
        Return CurrentSelection.TypeWordPlural(1)
    End Function

    ''' <summary>
    ''' Delegates to each named selection; the current selection is not included.
    ''' </summary>
    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData)
        For Each NamedSelection In ItemsByName.Values
            NamedSelection.CopyFaceSelectionsFromPlaneToVolume(Model)
        Next
    End Sub

    ''' <summary>
    ''' A geometry id of 0 or less skips all work apart from raising the manager flag.
    ''' </summary>
    Public Sub ImportCad(ByVal newSelections As NamedSelectionCollection, ByVal elemIdOffset As Integer, ByVal geomId As Integer, ByVal model As ModelData)
        ViewChanges.Manager = True
        'If geomId greater than 0 then the CAD geometry has been imported
        If geomId > 0 Then
            'To modify master linked face selections, iterate through all master linked face selections replacing all face IDs with their imported versions
            'Keep a dictionary of ASurfaceIds for master linked face selections with new faces
            Dim surfaceIdList As New Dictionary(Of ASurfaceId, Integer)
            For Each selection In newSelections.Items(Of FaceSelection)()
                If selection.MasterLinked Then
                    'All will have the same surface ID so just take the first one
                    Dim surfaceId As ASurfaceId = selection.LinkedSurfaces()(0).SurfaceId
                    ' Reuses this collection's master for the same surface or creates one, then
                    ' refills it. Offset example: face (12, 3) with offset 1000 becomes face
                    ' (1012, 3).
                    Dim newSelection = MasterLinkedFaceSelection(New GeometrySurfaceId(geomId, surfaceId))
                    newSelection.Clear()
                    For Each face As AFace In selection
                        newSelection.ContainsFace(New AFace(face.ElemID + elemIdOffset, face.FaceID)) = True
                    Next
                    ' Dictionary.Add throws if two incoming master selections share a surface id.
                    surfaceIdList.Add(surfaceId, 0)
                End If
            Next
            'Find pre existing master linked face selections of this geometry whose surfaces were not imported, to delete
            Dim MasterLinkedNSList As New List(Of INamedSelection)()
            For Each selection In Items(Of FaceSelection)()
                ' Masters of this geometry whose surface was not among the imported ones are
                ' collected for deletion; the refilled masters are kept.
                If selection.MasterLinked AndAlso (selection.LinkedSurfaces()(0).GeomId = geomId And Not surfaceIdList.ContainsKey(selection.LinkedSurfaces()(0).SurfaceId)) Then
                    MasterLinkedNSList.Add(selection)
                End If
            Next
            For Each namedSelection In MasterLinkedNSList
                model.DeleteNamedSelection(namedSelection)
            Next
        End If
        'No action needed for linked face selections
        'No action needed for general face selections (do not consist of linked faces by definition)
    End Sub

    ''' <summary>
    ''' geomIdsToRemove reports which geometry ids are going away. Master-linked selections of such
    ''' geometry are deleted. Other face selections lose those surfaces, and are deleted too if that
    ''' leaves a previously linked selection unlinked.
    ''' </summary>
    Public Sub DeleteByGeomId(ByVal geomIdsToRemove As DelegateIntegerToBoolean, ByVal model As ModelData)
        ViewChanges.Manager = True
        'Delete linked face selections that have been linked to surfaces with missing geometry
        'We must calculate a list of named selections to delete before deleting them, as we will not be able to iterate over the Items list of LinkedFS after deleting one from it
        Dim deleteLinkedSelectionList As New List(Of INamedSelection)
        For Each selection In Items(Of FaceSelection)()
            'Record if the original selection was linked to add to the delete list later if required
            Dim original_linked As Boolean = selection.IsLinked
            If selection.MasterLinked AndAlso geomIdsToRemove(selection.LinkedSurfaces()(0).GeomId) Then
                deleteLinkedSelectionList.Add(selection)
            Else
                'Remove deleted surfaces from linked faces selections
                For Each geomSurfaceId In selection.LinkedSurfaces()
                    If geomIdsToRemove(geomSurfaceId.GeomId) Then
                        selection.SurfaceLinked(geomSurfaceId) = False
                    End If
                Next
            End If
            ' Catches selections that were linked only to removed geometry.
            If original_linked And Not selection.IsLinked() Then
                deleteLinkedSelectionList.Add(selection)
            End If
        Next
        'Delete calculated linked face selections as now empty
        For Each selection In deleteLinkedSelectionList
            model.DeleteNamedSelection(selection)
        Next
    End Sub

    ''' <summary>
    ''' Fills the box in a fixed order, where a later SelectedIndex assignment overrides an earlier
    ''' one: current selection, whole model, CAD surfaces, hidden attached selection, sorted visible
    ''' named selections, then a "none" entry. For example, with a non-empty matching current
    ''' selection and a visible attached selection "B", the current entry is chosen first and then
    ''' replaced by "B".
    ''' </summary>
    Public Sub PopulateComboBox(ByVal target As ComboBox, ByVal selectedSelection As INamedSelection, ByVal allowedTypes As SelectionType, ByVal loadName As String, ByVal Optional currentSelectionAsDefault As Boolean = True, ByVal Optional allowNone As Boolean = False)
        'Add the current model selection (if of matching type) in top of list
        target.SuspendLayout()
        ' Clearing the items resets SelectedIndex to -1, which the "nothing chosen yet" tests
        ' below rely on.
        target.Items.Clear()
        Dim count As Integer

        ' The current selection is offered only when non-empty and of an allowed kind.
        If CurrentSelection.MatchesType(allowedTypes) And Not CurrentSelectionIsEmpty() Then
            count = target.Items.Add(New NamedSelectionProvider(Me, loadName))
            If target.SelectedIndex = -1 Then
                If currentSelectionAsDefault Then target.SelectedIndex = count
            End If
        End If

        If CBool(allowedTypes And SelectionType.WholeModel) Then
            count = target.Items.Add(New NamedSelectionProvider(True))
            ' Without an attached selection, the whole model takes precedence over the current
            ' selection.
            If target.SelectedIndex = -1 Or selectedSelection Is Nothing Then target.SelectedIndex = count
        End If

        'Add the current CAD selection (of matching type) after the model in list
        Dim selectedGeomSurfaceIds = CommonCode.Project.Geometry.SelectedSurfaces()
        ' The CAD entry may take the default selection when CAD geometry is active, even over
        ' earlier entries.
        If selectedGeomSurfaceIds.Count > 0 Then
            count = target.Items.Add(New NamedSelectionProvider(Me, loadName, selectedGeomSurfaceIds))
            If target.SelectedIndex = -1 Or CommonCode.Project.GeometryActive Then
                If currentSelectionAsDefault Then target.SelectedIndex = count
            End If
        End If

        'Add the currently attached selection if it is hidden
        If If(selectedSelection IsNot Nothing, selectedSelection.Hidden, False) Then
            ' A hidden attached selection is not in the sorted list below, so it is added here and
            ' always selected.
            count = target.Items.Add(New NamedSelectionProvider(selectedSelection))
            target.SelectedIndex = count
        End If

        'Sort all named selections according to name and add values to list
        Dim namedList As New SortedList(Of String, INamedSelection)
        ' Sorting by name gives the combo box the same order as the manager tree.
        For Each namedSelection In ItemsByName.Values
            If Not namedSelection.Hidden Then
                namedList.Add(namedSelection.Name, namedSelection)
            End If
        Next
        For Each namedSelection In namedList.Values
            If Not namedSelection.Hidden Then
                count = target.Items.Add(New NamedSelectionProvider(namedSelection))
                If namedSelection Is selectedSelection Then
                    target.SelectedIndex = count
                End If
            End If
        Next

        ' The "none" entry is added when allowed or when nothing else was chosen, so the box never
        ' ends with no selection.
        If (allowNone) Or target.SelectedIndex = -1 Then
            count = target.Items.Add(New NamedSelectionProvider(False))
            If target.SelectedIndex = -1 Then target.SelectedIndex = count
        End If
        target.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Exposes the live current selection object, not a copy.
    ''' </summary>
    Public ReadOnly Property Current() As INamedSelection
        Get
            Return CurrentSelection
        End Get
    End Property

    ''' <summary>
    ''' For every selection, including the current one, and each given element, swaps the membership
    ''' of the two face numbers. For element 5 holding face 1 but not face 2, afterwards it holds
    ''' face 2 but not face 1; tmp keeps the first value during the swap.
    ''' </summary>
    Public Sub SwapFaceIds(ByVal elemIds As IEnumerable(Of Integer), ByVal face1 As Integer, ByVal face2 As Integer)
        ViewChanges.Manager = True
        For Each NamedSelection In AllSelections()
            For Each ElemID In elemIds
                Dim tmp = NamedSelection.ContainsFace(New AFace(ElemID, face1))
                NamedSelection.ContainsFace(New AFace(ElemID, face1)) = NamedSelection.ContainsFace(New AFace(ElemID, face2))
                NamedSelection.ContainsFace(New AFace(ElemID, face2)) = tmp
            Next
        Next
    End Sub

    ''' <summary>
    ''' New list with the current selection first, then the named ones, used where an operation must
    ''' reach both.
    ''' </summary>
    Private Function AllSelections() As List(Of INamedSelection)
        Dim ns As New List(Of INamedSelection)
        ns.Add(CurrentSelection)
        ns.AddRange(ItemsByName.Values)
        Return ns
    End Function

    ''' <summary>
    ''' Adds a menu item wired to the model's fit handler.
    ''' </summary>
    Public Shared Sub AddFitContourScaleToSelectionMenuItem(ByVal menu As ContextMenuStrip, ByVal model As ModelData)
        menu.Items.Add("Fit contour plot max/min to selection", Nothing, AddressOf model.FitScaleToSelection_Click)
        Dim ft = FieldVariableType.None
        Dim macro = CommonCode.Project.SolutionObjects.ActiveFieldMacro
        If macro IsNot Nothing Then ft = macro.ActiveFieldVariableId(model.FieldVariableGroup.ActiveFieldVariables)
        ' ft stays None unless there is an active field macro. The item is enabled only when ft
        ' differs from Nothing, which for an enum is its zero value.
        menu.Items(menu.Items.Count - 1).Enabled = ft <> Nothing
    End Sub

    ''' <summary>
    ''' Selects elements by switching to element mode with conversion, clearing the model selection
    ''' and adding each real element. It then switches back, so node mode ends with those elements
    ''' converted to nodes, while face or element mode ends in element mode.
    ''' </summary>
    Public Sub SelectElementsOrNodes(ByVal model As ModelData, ByVal elemIds As IEnumerable(Of Integer))
        Dim saveCurrentType = CurrentType
        model.ClearSelection()
        CurrentType(model) = SelectionType.Elements
        For Each elemId In elemIds
            AddElement(model, Nothing, elemId)
        Next
        If saveCurrentType = SelectionType.Elements Or saveCurrentType = SelectionType.Faces Then
            CurrentType(model) = SelectionType.Elements
        ElseIf saveCurrentType = SelectionType.Nodes Then
            CurrentType(model) = SelectionType.Nodes
        End If
    End Sub

End Class
