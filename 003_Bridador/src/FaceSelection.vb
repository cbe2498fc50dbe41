''' <summary>
''' Holds a named set of element faces, each AFace mapped to an order number so the faces can be
''' returned in the order they were added. Every Add, Remove and Clear bumps the ChangeCounter,
''' which callers can poll to see that the contents changed. Besides faces it can hold a list of
''' linked geometry surfaces. The temporary, visible-linked, master-linked and direct flags decide
''' whether the selection is saved, hidden from the manager or due for deletion. Faces arrive
''' through Add, through picking (which toggles faces) or through ReadLimlFile. They leave as XML,
''' tree nodes, rendered faces, or node and element selections.
''' </summary>
Friend Class FaceSelection
    Implements INamedSelection, IEnumerable(Of AFace)

    ''' <summary>
    ''' Set by DeepCopy to the most recent copy and exposed through CopyOfMe; stays Nothing until a
    ''' copy is made.
    ''' </summary>
    Private _CopyOfMe As FaceSelection
    ''' <summary>
    ''' Key is the face and value is the order number it got from MaxOrderIndex when added;
    ''' FacesOrdered sorts by this value.
    ''' </summary>
    Private ReadOnly ElementFaces As New Dictionary(Of AFace, Integer)
    ''' <summary>
    ''' Last order number handed out by Add; Clear resets it to 0, so after a Clear the first face
    ''' added gets 1.
    ''' </summary>
    Private MaxOrderIndex As Integer = 0
    ''' <summary>
    ''' Geometry surfaces this selection is linked to; a non-empty list is what IsLinked reports.
    ''' </summary>
    Private _LinkedIds As New List(Of GeometrySurfaceId)
    Private _Name As String
    ''' <summary>
    ''' Remembered expand state of the manager tree node, reapplied each time ManagerTreeNode builds
    ''' a fresh node.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    Private Direct As Boolean
    Private _Temporary As Boolean
    Private _VisibleLinked As Boolean
    Private _MasterLinked As Boolean
    Private _LastTreeNode As TreeNode
    Private _ChangeCount As New ChangeCounter
    Public ReadOnly Property ChangeCount As ChangeCounter Implements INamedSelection.ChangeCount
        Get
            Return _ChangeCount
        End Get
    End Property
    Private ReadOnly Property Temporary() As Boolean Implements INamedSelection.Temporary
        Get
            Return _Temporary
        End Get
    End Property

    Public Property LastTreeNode() As TreeNode Implements INamedSelection.LastTreeNode
        Get
            Return _LastTreeNode
        End Get
        Set(ByVal value As TreeNode)
            _LastTreeNode = value
        End Set
    End Property

    ''' <summary>
    ''' At most one of the three flags may be true, and any pair of them throws. The parameterless
    ''' constructor leaves all three false.
    ''' </summary>
    Public Sub New(ByVal isTemporary As Boolean, isVisibleLinked As Boolean, isMasterLinked As Boolean)
        If isTemporary And isVisibleLinked Then Throw New Exception("E590856")
        If isTemporary And isMasterLinked Then Throw New Exception("E590857")
        If isVisibleLinked And isMasterLinked Then Throw New Exception("E590858")
        _Temporary = isTemporary
        _VisibleLinked = isVisibleLinked
        _MasterLinked = isMasterLinked
    End Sub


    Public Sub New()

    End Sub

    Public Function DeepCopy(nodeOffset As Integer, elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        ' nodeOffset is not used because a face selection stores element ids only.
        Return DeepCopy(elementOffset)
    End Function


    ''' <summary>
    ''' The copy gets the same flags, name, direct state and expand state, plus its own
    ''' ChangeCounter. Each face's element id is shifted by elementOffset while its face id and
    ''' order number are kept: with offset 100, face (7, 3) with order 4 becomes (107, 3) with order
    ''' 4. The linked list is copied into a new list, so later linking on one does not touch the
    ''' other.
    ''' </summary>
    Public Function DeepCopy(ByVal elementOffset As Integer) As FaceSelection
        Dim NewFaceSelection As FaceSelection = New FaceSelection(Temporary, _VisibleLinked, _MasterLinked)
        For Each i As AFace In ElementFaces.Keys
            ' Goes straight to the dictionary rather than through Add, so order numbers are
            ' carried over unchanged; MaxOrderIndex is copied afterwards to match.
            NewFaceSelection.ElementFaces.Add(New AFace(i.ElemID + elementOffset, i.FaceID), ElementFaces(i))
        Next
        NewFaceSelection.MaxOrderIndex = MaxOrderIndex
        NewFaceSelection._Name = _Name
        NewFaceSelection._LinkedIds = New List(Of GeometrySurfaceId)(_LinkedIds)
        NewFaceSelection.ManagerNodeExpanded = ManagerNodeExpanded
        NewFaceSelection.Direct = Direct
        _CopyOfMe = NewFaceSelection
        Return NewFaceSelection
    End Function

    Public ReadOnly Property MasterLinked() As Boolean
        Get
            Return _MasterLinked
        End Get
    End Property

    Public ReadOnly Property VisibleLinked() As Boolean
        Get
            Return _VisibleLinked
        End Get
    End Property

    ''' <summary>
    ''' Tries face ids 1 to 6 of the old element. Each one found is removed and re-added under the
    ''' new id through Add, so it gets a fresh order number at the end of the order.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        For i As Integer = 1 To 6
            If ElementFaces.Remove(New AFace(oldElemID, i)) Then Add(New AFace(newElemID, i))
        Next
    End Sub

    Private Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements INamedSelection.HasNodeID
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Setting True adds only an absent face, so a face already present keeps its order number.
    ''' Setting False goes through Remove, which bumps ChangeCount even when the face was not there.
    ''' </summary>
    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return ElementFaces.ContainsKey(theFace)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                If Not ElementFaces.ContainsKey(theFace) Then
                    Add(theFace)
                End If
            Else
                Remove(theFace)
            End If
        End Set
    End Property

    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            ' Only False has an effect: it removes faces 1 to 6 of the element. Setting True does
            ' nothing.
            If value = False Then
                If ElementFaces.Count > 0 Then 'don't do anything unless necessary, cause slow
                    For faceID As Integer = 1 To 6
                        Remove(New AFace(elemID, faceID))
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The item is cast to AFace, so callers must pass one.
    ''' </summary>
    Public ReadOnly Property Contains(ByVal item As Object) As Boolean Implements INamedSelection.Contains
        Get
            Return ContainsFace(CType(item, AFace))
        End Get
    End Property

    ''' <summary>
    ''' All of the enumerators below yield the dictionary keys in dictionary order, not by order
    ''' number; use FacesOrdered when add order matters.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return ElementFaces.Keys.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator
        Return ElementFaces.Keys.GetEnumerator()
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function

    Public Function GetEnumerator2() As IEnumerator(Of AFace) Implements IEnumerable(Of AFace).GetEnumerator
        Return ElementFaces.Keys.GetEnumerator()
    End Function

    ''' <summary>
    ''' Culling is switched to clockwise only for this draw and set back to none afterwards. The
    ''' faces are passed as a snapshot list, with ContainsFace as the membership test.
    ''' </summary>
    Public Sub Render(ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, model As ModelData, randomMax As Integer?) Implements INamedSelection.Render
        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.Clockwise)
        ElementFacesForRendering.SomeElementFaces(
            model,
            displayInfo,
            slimDXDevice,
            randomMax,
            New List(Of AFace)(ElementFaces.Keys),
            Function(theFace As AFace) ContainsFace(theFace),
            &HFF0000FF,
            &HFF333366,
            False).Render(True, False)
        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.None)
    End Sub


    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        ' Faces inside the screen rectangle are toggled rather than added, so picking an already
        ' selected face deselects it.
        XorIntoSelf(model.PickFacesByShape(display, X1, Y1, X2, Y2, False, False))
    End Sub

    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        ' Same shape pick as the rectangle, with the radius in the third slot, 0 in the fourth,
        ' and True as the flag.
        XorIntoSelf(model.PickFacesByShape(display, X, Y, radius, 0, True, False))
    End Sub

    ''' <summary>
    ''' Each listed face is flipped: present ones are removed and absent ones are added with a new
    ''' order number. A face listed twice ends up as it started.
    ''' </summary>
    Public Sub XorIntoSelf(ByVal faceIds As IEnumerable(Of AFace))
        For Each faceId As AFace In faceIds
            ContainsFace(faceId) = Not (ContainsFace(faceId))
        Next
    End Sub

    ''' <summary>
    ''' Runs two passes over faces numbered below 5 on flat elements. The first drops such a face
    ''' when an adjacent face in the selection is face 5 or 6 of a flat element, or belongs to a
    ''' volume element. The second drops faces whose node set repeats that of an earlier remaining
    ''' face, so one face per node set survives.
    ''' </summary>
    Public Sub RemoveInconvenientShellEdges(ByVal model As ModelData)

        Dim toRemove As New List(Of AFace)
        toRemove.Clear()
        ' Faces to drop are collected first and removed after the loop, because removing while
        ' enumerating Me, which is the dictionary's keys, would throw.
        For Each face1 As AFace In Me
            If face1.FaceID < 5 And model.Element(face1.ElemID).IsFlat = True Then
                For Each face2 As AFace In model.Mesh.AdjacentFaces(face1, False)
                    If ContainsFace(face2) = True AndAlso (((face2.FaceID = 5 Or face2.FaceID = 6) And model.Element(face2.ElemID).IsFlat = True) Or
                            model.Element(face2.ElemID).IsVolume = True) Then
                        toRemove.Add(face1)
                        Exit For
                    End If
                Next
            End If
        Next
        For Each face1 In toRemove
            ContainsFace(face1) = False
        Next

        Dim edgeFaces As New List(Of AFace)
        For Each face1 In Me
            If model.Element(face1.ElemID).IsFlat = True And face1.FaceID < 5 Then
                edgeFaces.Add(face1)
            End If
        Next

        ' One row per edge face: column 0 holds the node count and columns 1 to 12 hold node
        ' numbers, so a face is assumed to have at most 12 nodes. With no edge faces the array has
        ' no rows and the loops below do nothing.
        Dim objListNodes(,) As Integer
        ReDim objListNodes(edgeFaces.Count - 1, 12)
        Dim i As Integer = 0
        For Each face1 As AFace In edgeFaces
            Dim elemID As Integer = face1.ElemID
            Dim faceID As Integer = face1.FaceID
            objListNodes(i, 0) = 0
            Dim numFaceNodes As Integer = model.Element(elemID).NumFaceNodes(faceID)
            For j As Integer = 1 To numFaceNodes
                objListNodes(i, 0) = objListNodes(i, 0) + 1
                ' Stores the element's node at the position FaceAnyNode gives for the j-th node of
                ' this face.
                objListNodes(i, objListNodes(i, 0)) = model.Element(elemID)(model.Element(elemID).FaceAnyNode(j, faceID))
            Next
            i = i + 1
        Next

        toRemove.Clear()
        For i = 0 To edgeFaces.Count - 1
            For j = i + 1 To edgeFaces.Count - 1
                ' Only faces with the same node count are compared. Each node of face i is looked
                ' up among the nodes of face j, and the first miss ends the check. Nodes {3, 8}
                ' against {8, 3} match, so face j, the later one, is queued.
                If objListNodes(i, 0) = objListNodes(j, 0) Then
                    Dim boolFound As Boolean
                    Dim boolAreSame As Boolean
                    boolFound = False
                    boolAreSame = True
                    For k As Integer = 1 To objListNodes(i, 0)
                        boolFound = False
                        For m As Integer = 1 To objListNodes(j, 0)
                            If objListNodes(i, k) = objListNodes(j, m) Then
                                boolFound = True
                            End If
                        Next
                        If boolFound = False Then
                            boolAreSame = False
                            Exit For
                        End If
                    Next
                    If boolAreSame = True Then
                        ' A face can be queued more than once when it matches several earlier
                        ' faces. Removing it again leaves the dictionary unchanged.
                        toRemove.Add(edgeFaces(j))
                    End If
                End If
            Next
        Next

        For Each face1 In toRemove
            ContainsFace(face1) = False
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty selection. Solution models get only the contour-fit and hide
    ''' items; otherwise the mesh, component, selection, loads and delete items are added.
    ''' </summary>
    Public Function ContextMenu(model As ModelData) As ContextMenuStrip Implements INamedSelection.ContextMenu
        Dim result As ContextMenuStrip = Nothing
        If ElementFaces.Count > 0 Then
            result = frmMain.MakeContextMenu()

            If model.IsSolution Then
                NamedSelectionCollection.AddFitContourScaleToSelectionMenuItem(result, model)
                result.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)

            Else
                Dim meshToolsItem As New ToolStripMenuItem("Mesh tools")
                result.Items.Add(meshToolsItem)
                meshToolsItem.DropDown.Items.AddRange(frmMain.MeshToolsMenu(False, True, False).ToArray)

                result.Items.Add("Add elements to new component", My.Resources.JigsawPiece, AddressOf model.AddSelectedElementsToNewComponent_Click)
                ' Applies to the item just added, which is always last in the collection.
                result.Items(result.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                result.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)
                result.Items.Add("Add faces to new named selection", My.Resources.FaceSelection, AddressOf model.CreateFromCurrent_Click)
                result.Items(result.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                ' The doubled ampersand shows as a single "&" in the menu text.
                Dim loadsToolsItem As New ToolStripMenuItem("Loads && constraints")
                result.Items.Add(loadsToolsItem)
                loadsToolsItem.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing, False, Nothing))
                result.Items.Add("Delete elements", My.Resources.DeleteIcon, AddressOf model.DeleteSelectedThings_Click)
                result.Items(result.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            End If
        End If
        Return result
    End Function

    Public Sub Clear() Implements INamedSelection.Clear
        ElementFaces.Clear()
        MaxOrderIndex = 0
        ChangeCount.Increment()
    End Sub

    ''' <summary>
    ''' Order numbers wrap through Mod &amp;H40000000: after 1073741823 the next number is 0.
    ''' Assigning through the indexer means re-adding a present face gives it a new number and moves
    ''' it to the end of the order.
    ''' </summary>
    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        MaxOrderIndex += 1
        MaxOrderIndex = MaxOrderIndex Mod &H40000000
        ElementFaces(CType(newItem, AFace)) = MaxOrderIndex
        ChangeCount.Increment()
    End Sub

    ''' <summary>
    ''' ChangeCount is bumped even when the face was not present.
    ''' </summary>
    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        ElementFaces.Remove(CType(item, AFace))
        ChangeCount.Increment()
    End Sub

    ''' <summary>
    ''' Temporary selections are not written. Linked surfaces go out as geom children, with "back"
    ''' only for back faces, and faces as face children in dictionary order. Order numbers are not
    ''' saved; ReadLimlFile re-adds faces in file order.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        If Temporary Then Exit Sub
        Writer.WriteStartElement("faceselection")
        Writer.WriteAttributeString("name", Name)

        If IsLinked() AndAlso _VisibleLinked Then Writer.WriteAttributeString("visible", CommonUtilities.BoolToWord(True))
        If IsDirect Then Writer.WriteAttributeString("direct", "true")
        For Each geomSurf In _LinkedIds
            Writer.WriteStartElement("geom")
            Writer.WriteAttributeString("id", CType(geomSurf.GeomId, String))
            Writer.WriteAttributeString("surfaceid", CStr(geomSurf.SurfaceId.SurfaceNumber))
            If geomSurf.SurfaceId.FrontFace = False Then
                Writer.WriteAttributeString("back", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteEndElement()
        Next
        For Each face1 As AFace In ElementFaces.Keys
            Writer.WriteStartElement("face")
            Writer.WriteAttributeString("eid", CType(face1.ElemID, String))
            Writer.WriteAttributeString("faceid", CType(face1.FaceID, String))
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the navigator on the faceselection element and moves back to it after reading each
    ''' group of children. No name is read here.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        Dim geomId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("geomid", ""))
        Dim geomSurfaceId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("geomsurfaceid", ""))
        ' An Integer compared with Nothing is compared with 0, so a geomid of 0 adds no surface. A
        ' surface taken from these attributes is always a front face.
        If geomId <> Nothing Then
            ' The following if statement deals with loading compound named selections, which complicates matters,
            ' but I don't see anyway to simplifying this code to make it clearer at present
            Dim geomSurface As New GeometrySurfaceId(geomId, New ASurfaceId(geomSurfaceId, True))
            _LinkedIds.Add(geomSurface)
        End If

        Dim isVisible As Boolean = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("visible", ""))
        IsDirect = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("direct", ""))
        If xpiter.Current.MoveToChild("geom", "") Then
            Do
                Dim geomId1 As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                Dim geomSurfaceId1 As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("surfaceid", ""))
                Dim frontFace As Boolean = Not CommonUtilities.WordToBool(xpiter.Current.GetAttribute("back", ""))
                Dim geomSurface1 As New GeometrySurfaceId(geomId1, New ASurfaceId(geomSurfaceId1, frontFace))
                ' Remove before Add keeps each surface at most once and moves a repeated one to
                ' the end.
                _LinkedIds.Remove(geomSurface1)
                _LinkedIds.Add(geomSurface1)
            Loop While xpiter.Current.MoveToNext("geom", "")
            xpiter.Current.MoveToParent()
        End If
        ' Visible-linked only when the attribute said so and at least one surface was read.
        _VisibleLinked = IsLinked() And isVisible

        If xpiter.Current.MoveToChild("face", "") Then
            Do
                Me.Add(New AFace(CommonUtilities.ValInt(xpiter.Current.GetAttribute("eid", "")), CommonUtilities.ValInt(xpiter.Current.GetAttribute("faceid", ""))))
            Loop While xpiter.Current.MoveToNext("face", "")
            xpiter.Current.MoveToParent()
        End If
        ' A selection that ends up linked to exactly one surface, and is neither visible-linked
        ' nor direct, is marked as master-linked.
        If (_VisibleLinked = False) And (Direct = False) AndAlso _LinkedIds.Count = 1 Then
            _MasterLinked = True
        End If
    End Sub

    Public Function ManagerTreeNode(model As ModelData, theNamedSelections As NamedSelectionCollection, Optional displayName As String = "") As TreeNode Implements INamedSelection.ManagerTreeNode
        Dim description As String
        If (_LinkedIds.Count > 0) Then
            description = "<linked, " & _LinkedIds.Count.ToString & ">"
        Else
            ' Linked selections show their surface count instead of their face count. For example,
            ' "Top" with two linked surfaces reads "Top <linked, 2>".
            description = "<" & ElementFaces.Count & " " & TypeWordPlural(ElementFaces.Count) & ">"
        End If

        ' The given display name is used only when one is supplied and the selection is hidden;
        ' otherwise Name is shown.
        If displayName = "" Or Hidden = False Then displayName = Name
        Dim mainFacesNode As New ManagerCustomTreeNode(displayName & " " & description, New NamedSelectionOperations(model, theNamedSelections, Me), Name)
        mainFacesNode.ImageIndex = 6 'FaceNamedSelectionIcon
        mainFacesNode.SelectedImageIndex = 6 'FaceNamedSelectionIcon
        If ManagerNodeExpanded = True Then mainFacesNode.Expand()
        ' Kept so the selection can find the node it was last shown as.
        LastTreeNode = mainFacesNode
        Return mainFacesNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

    Public Function ToNodeSelection(model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        Dim result As New NodeSelection
        For Each node As Integer In model.Mesh.NodesOfFaces(Me.ElementFaces.Keys)
            result.Add(node)
        Next
        Return result
    End Function


    Public Function ToFaceSelection(model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        ' Offset 0 keeps the element ids; this also makes the new selection the one CopyOfMe
        ' returns.
        Return DeepCopy(0)
    End Function

    Public Function ToElementSelection(model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        Dim result As New ElementSelection
        For Each face1 As AFace In ElementFaces.Keys
            ' Adds the element id once per selected face, so an element with several selected
            ' faces is added several times.
            result.Add(face1.ElemID)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The old faces are snapshotted, since Clear empties the dictionary and restarts order numbers
    ''' at 1. Only visible elements are revisited, so previously selected faces of hidden elements
    ''' are dropped rather than kept. New faces are filtered by element kind: volume faces with no
    ''' adjacent faces, flat faces 5 and 6, line face 1, and every face of other kinds.
    ''' </summary>
    Public Sub Invert(model As ModelData) Implements INamedSelection.Invert
        Dim oldFaceSelection As New Dictionary(Of AFace, Integer)
        Dim newFace As AFace
        For Each face1 As AFace In ElementFaces.Keys
            oldFaceSelection.Add(face1, Nothing)
        Next
        Clear()

        For i As Integer = 1 To model.NumElements
            Dim element1 As ElementWrapper = model.Element(i)
            If element1.Visible = True Then
                For Each faceID As Integer In element1.FaceIDs
                    newFace = New AFace(i, faceID)
                    If Not oldFaceSelection.ContainsKey(newFace) Then
                        Dim boolIsFine As Boolean = False
                        If element1.IsVolume = True Then
                            If model.Mesh.AdjacentFaces(newFace, False).Count = 0 Then
                                boolIsFine = True
                            End If
                        ElseIf element1.IsFlat = True Then
                            If faceID = 5 Or faceID = 6 Then
                                boolIsFine = True
                            End If
                        ElseIf element1.IsLine = True Then
                            If faceID = 1 Then
                                boolIsFine = True
                            End If
                        Else
                            boolIsFine = True
                        End If
                        If boolIsFine = True Then Add(newFace)
                    End If
                Next
            End If
        Next
    End Sub

    Public Sub CopyFaceSelectionsFromPlaneToVolume(Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        Dim ElementNodeIds(20) As Integer
        Dim neighboursToAdd As List(Of AFace) = New List(Of AFace)
        ' Adjacent faces of other elements next to face 5 of each flat element are collected first
        ' and added afterwards, because adding while enumerating the keys would throw. Adding a
        ' face already present moves it to the end of the order.
        For Each face1 As AFace In ElementFaces.Keys
            If Model.Element(face1.ElemID).IsFlat And face1.FaceID = 5 Then
                With Model.Element(face1.ElemID)
                    For Each face2 As AFace In Model.Mesh.AdjacentFaces(face1, False)
                        If face2.ElemID <> face1.ElemID Then neighboursToAdd.Add(face2)
                    Next
                End With
            End If
        Next

        For Each face1 As AFace In neighboursToAdd
            Add(face1)
        Next
    End Sub

    Public Function IsLinked() As Boolean Implements INamedSelection.IsLinked
        Return (_LinkedIds.Count > 0)
    End Function

    Public Sub Unlink() Implements INamedSelection.Unlink
        _LinkedIds.Clear()
    End Sub

    Public Function LinkedSurfaces() As List(Of GeometrySurfaceId)
        ' Returns a copy, so callers cannot change the linked list directly.
        Return New List(Of GeometrySurfaceId)(_LinkedIds)
    End Function

    ''' <summary>
    ''' For a master-linked selection, unlinking always throws, and linking throws when its single
    ''' surface is a different one. Linking a first surface to a selection that already holds faces
    ''' throws. Linking sets visible-linked unless the selection is master-linked, direct or
    ''' temporary, and emptying the list clears it.
    ''' </summary>
    Public Property SurfaceLinked(geomSurfaceId As GeometrySurfaceId) As Boolean
        Get
            Return _LinkedIds.Contains(geomSurfaceId)
        End Get
        Set(value As Boolean)
            If _MasterLinked Then
                If value = False Or (value AndAlso _LinkedIds.Count = 1 AndAlso _LinkedIds(0) <> geomSurfaceId) Then Throw New Exception("E979935")
            End If
            If value And _LinkedIds.Count = 0 And Me.Count > 0 Then Throw New Exception("E014534")
            _LinkedIds.Remove(geomSurfaceId)
            If value Then
                _LinkedIds.Add(geomSurfaceId)
                If Not (_MasterLinked) And Not (Direct) And Not (Temporary) Then
                    _VisibleLinked = True
                End If
            End If
            If _LinkedIds.Count = 0 Then
                _VisibleLinked = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Throws unless master-linked. Replaces only the surface number of the first linked surface,
    ''' keeping its geometry id and front or back side.
    ''' </summary>
    Public Sub ChangeMasterLinkedSurfaceNumber(newSurfaceNumber As Integer)
        If MasterLinked = False Then Throw New Exception("E143422")
        Dim geomSurfaceId As GeometrySurfaceId = _LinkedIds(0)
        _LinkedIds(0) = New GeometrySurfaceId(geomSurfaceId.GeomId, New ASurfaceId(newSurfaceNumber, geomSurfaceId.SurfaceId.FrontFace))
    End Sub

    ''' <summary>
    ''' Remaps the geometry id of each linked surface through the map, keeping the surface id; an id
    ''' missing from the map makes the dictionary lookup throw.
    ''' </summary>
    Public Sub ChangeGeometryIds(geometryIdMap As Dictionary(Of Integer, Integer))
        For i = 0 To _LinkedIds.Count - 1
            Dim currentId As GeometrySurfaceId = _LinkedIds(i)
            Dim newId As GeometrySurfaceId = New GeometrySurfaceId(geometryIdMap(currentId.GeomId), currentId.SurfaceId)
            _LinkedIds(i) = newId
        Next
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Function NodesOrdered() As List(Of Integer) Implements INamedSelection.NodesOrdered
        Return New List(Of Integer)()
    End Function


    ''' <summary>
    ''' Sorts ascending by order number, so the earliest-added face comes first. Adding A, then B,
    ''' then A again gives A 3 and B 2, so the result is [B, A].
    ''' </summary>
    Public Function FacesOrdered() As List(Of AFace) Implements INamedSelection.FacesOrdered
        Dim orderedPairs As IOrderedEnumerable(Of KeyValuePair(Of AFace, Integer)) = From pair As KeyValuePair(Of AFace, Integer) In ElementFaces Order By pair.Value Ascending
        Dim faces As IEnumerable(Of AFace) = From pair As KeyValuePair(Of AFace, Integer) In orderedPairs Select pair.Key
        Return New List(Of AFace)(faces)
    End Function

    Public Function Faces() As IEnumerable(Of AFace) Implements INamedSelection.Faces
        Return ElementFaces.Keys
    End Function

    Public Function ElementsOrdered() As List(Of Integer) Implements INamedSelection.ElementsOrdered
        Return New List(Of Integer)
    End Function

    Public ReadOnly Property CopyOfMe As INamedSelection Implements INamedSelection.CopyOfMe
        Get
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

    Public ReadOnly Property MatchesType(testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' A bit test, so a combined selection type that includes Faces also matches.
            Return (testSelectionType And SelectionType.Faces) <> 0
        End Get
    End Property

    Public ReadOnly Property TypeWordPlural(Optional number As Integer = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            Return CommonUtilities.Pluralify("face", number)
        End Get
    End Property

    Public Property IsDirect() As Boolean Implements INamedSelection.IsDirect
        Get
            Return Direct
        End Get
        Set(ByVal value As Boolean)
            Direct = value
        End Set
    End Property

    Public ReadOnly Property Hidden() As Boolean Implements INamedSelection.Hidden
        Get
            ' Hidden when direct, temporary, or linked without being visible-linked.
            Return (IsDirect) Or (IsLinked() And _VisibleLinked = False) Or Temporary
        End Get
    End Property

    Public ReadOnly Property AnonymousName() As String Implements INamedSelection.AnonymousName
        Get
            ' Hidden linked selections are named by surface count, such as "1 geometry surface" or
            ' "3 geometry surfaces". All others are named by face count.
            If IsLinked() And Hidden Then
                Dim numSurfaces As Integer = LinkedSurfaces().Count
                If numSurfaces = 1 Then
                    Return numSurfaces & " geometry surface"
                Else
                    Return numSurfaces & " geometry surfaces"
                End If
            Else
                Return ElementFaces.Count & " " & TypeWordPlural(ElementFaces.Count)
            End If
        End Get
    End Property

    Public Function Count() As Integer Implements INamedSelection.Count
        Return ElementFaces.Count
    End Function

    Public Function ToBeDeleted() As Boolean Implements INamedSelection.ToBeDeleted
        ' Only an empty, unlinked, direct selection is due for deletion.
        Return (IsDirect And Me.Count = 0 And IsLinked() = False)
    End Function

    Public Sub SetAsCurrent() Implements INamedSelection.SetAsCurrent

    End Sub
End Class
