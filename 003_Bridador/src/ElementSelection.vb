''' <summary>
''' Holds a set of mesh element IDs as the element-level implementation of a named selection,
''' mapping each ID to an insertion stamp so the set can also be read back in selection order. Add,
''' Remove and Clear are the only paths that change the set; each of them drops the cached face
''' lists and bumps the change counter, and picking, inverting and reading from a file all go
''' through them. Render turns the set into two triangle buffers: exposed volume faces and flat
''' faces, kept in a buffer shared across the program and rebuilt only after invalidation, and line
''' elements, rebuilt on every call. The set can also be copied with an ID offset, written to and
''' read from XML, and converted to node or face selections.
''' </summary>
Friend Class ElementSelection
    Implements INamedSelection, IEnumerable(Of Integer)

    ' The pseudo-list that stores the object's data, using a dictionary for efficient ordering and life cycle funcitons
    Private ReadOnly Elements As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Stamp counter for Add, stored as each key's value and used by ElementsOrdered; it wraps
    ''' modulo 1073741824, so the Add after stamp 1073741823 stores 0.
    ''' </summary>
    Private MaxOrderIndex As Integer = 0

    ''' <summary>
    ''' Last copy made by DeepCopy, exposed through CopyOfMe; it stays Nothing until DeepCopy or
    ''' ToElementSelection is called.
    ''' </summary>
    Private _CopyOfMe As ElementSelection
    Private _Name As String
    ''' <summary>
    ''' Set by StoreExpandedState and applied when ManagerTreeNode builds a node, so the tree keeps
    ''' its expansion across rebuilds.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Backs IsDirect; a direct selection counts as Hidden, is written with a "direct" attribute
    ''' and reports ToBeDeleted once it is empty.
    ''' </summary>
    Private Direct As Boolean
    ''' <summary>
    ''' Set only by the constructor; temporary selections count as Hidden and are skipped by
    ''' WriteLimlFile.
    ''' </summary>
    Private _Temporary As Boolean
    Public ReadOnly Property Temporary As Boolean Implements INamedSelection.Temporary
        Get
            Return _Temporary
        End Get
    End Property
    ''' <summary>
    ''' Turned on by SetAsCurrent and never turned off here; it picks which branch
    ''' InvalidateFacesToRender takes.
    ''' </summary>
    Private IsCurrent As Boolean = False

    ''' <summary>
    ''' Cached faces for the shared 2D buffer; Nothing means the list and the buffer must be rebuilt
    ''' on the next Render.
    ''' </summary>
    Private FacesToRender2D As List(Of AFace)
    Private FacesToRenderViewDependent As List(Of AFace)

    Private _LastTreeNode As TreeNode
    ''' <summary>
    ''' Incremented by every Add, Remove and Clear, including ones that leave the set unchanged.
    ''' </summary>
    Private _ChangeCount As New ChangeCounter

#Region "Interface functions"

    Public ReadOnly Property ChangeCount() As ChangeCounter Implements INamedSelection.ChangeCount
        Get
            Return _ChangeCount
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

    ' Satisfies the interface for deep duplication
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        ' The node offset is ignored because this selection holds no node IDs.
        Return DeepCopy(elementOffset)
    End Function


    ' We need a deep-copy for the last-known state on undo/redo
    Public Function DeepCopy(ByVal elementOffset As Integer) As ElementSelection
        ' Name made at last step
        Dim result As New ElementSelection(Temporary)

        ' Copy elements
        For Each key In Elements.Keys
            ' Only keys are shifted and stamps are kept: element 12 at stamp 3 with offset 100
            ' becomes element 112 at stamp 3.
            result.Elements.Add(key + elementOffset, Elements(key))
        Next

        ' Copying the counter makes later Adds on the copy stamp after the copied elements, so
        ' order is kept.
        result.MaxOrderIndex = MaxOrderIndex

        ' Temporary comes through the constructor; IsCurrent, the face caches, LastTreeNode and
        ' the change counter are not copied, so the copy starts uncached with a fresh counter.
        result._Name = _Name
        result.ManagerNodeExpanded = ManagerNodeExpanded
        result.Direct = Direct

        ' Store reference of copy for good measure
        _CopyOfMe = result

        Return result
    End Function

    ''' <summary>
    ''' Does nothing unless the old ID is present; the new ID gets a fresh stamp through Add, so it
    ''' moves to the end of ElementsOrdered, and invalidation and the counter increment happen once,
    ''' in Add.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID

        If Elements.Remove(oldElemID) Then
            Me.Add(newElemID)
        End If

    End Sub

    ''' <summary>
    ''' All three enumerators yield keys in dictionary order, not stamp order; callers that need
    ''' selection order use ElementsOrdered.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function
    Public Function GetEnumerator2() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function

#End Region

    ' Note these properties are Boolean, even though the Get portions are not actually doing what you might think
    Public Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements INamedSelection.HasNodeID
        Get
            ' Always reports False and ignores assignment, since an element selection holds no
            ' nodes or faces.
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Do nothing here
        End Set
    End Property
    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Do nothing here
        End Set
    End Property
    ''' <summary>
    ''' Assigning True adds the ID and assigning False removes it; assigning True to an ID already
    ''' present gives it a new stamp.
    ''' </summary>
    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
            Return Elements.ContainsKey(elemID)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Add(elemID)
            Else
                Me.Remove(elemID)
            End If
        End Set
    End Property

#Region "Interface functions that differ if object is a Selection or a NamedSelection"

    Public ReadOnly Property Contains(ByVal item As Object) As Boolean Implements INamedSelection.Contains
        Get
            ' The Object item reaches the Integer parameter through an implicit conversion, so
            ' only values convertible to Integer can be tested.
            Return ContainsElement(item)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The current selection only drops its own face lists, so its next Render rebuilds them; any
    ''' other selection instead invalidates the shared mesh geometry and the model's face spheres.
    ''' </summary>
    Public Sub InvalidateFacesToRender()
        If IsCurrent Then
            FacesToRender2D = Nothing
            FacesToRenderViewDependent = Nothing
        Else
            SlimDXCommon.InvalidateMeshGeometry()
            CommonCode.Project.ModelerModel.InvalidateFaceSpheres()
        End If
    End Sub

    Private Function VertexBuffer2D(ByVal Model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        ' Only the face list is cached here; the vertex array and buffer are built again on every
        ' call.
        If FacesToRender2D Is Nothing Then
            FacesToRender2D = New List(Of AFace)

            For Each eid In Elements.Keys
                Dim theElement As ElementWrapper = Model.Element(eid)
                If theElement.Visible() Then
                    If theElement.IsVolume Then
                        For Each fid In theElement.FaceIDs
                            ' If the face is exposed
                            Dim adjacentFaces As List(Of AFace) = Model.Mesh.AdjacentFaces(New AFace(eid, fid), False)
                            ' A volume face is drawn when nothing is adjacent, when the first
                            ' adjacent face belongs to an unselected element, or when that element
                            ' is hidden. For two selected visible elements sharing a face, neither
                            ' draws it; deselect one and the other draws it.
                            If adjacentFaces.Count = 0 OrElse Not Elements.ContainsKey(adjacentFaces(0).ElemID) OrElse Not Model.Element(adjacentFaces(0).ElemID).Visible() Then
                                FacesToRender2D.Add(New AFace(eid, fid))
                            End If
                        Next
                    ElseIf theElement.IsFlat Then
                        ' Every face of a visible flat element is drawn, with no adjacency test.
                        For Each fid In theElement.FaceIDs
                            FacesToRender2D.Add(New AFace(eid, fid))
                        Next
                    End If
                End If
            Next
        End If

        ' Node coordinates are fetched once per build and shared by every face passed to
        ' MakeAnElementFace.
        Dim allVertexCoordinates() As SlimDX.Vector3 = Model.AllNodeCoordinatesSingle()

        ' Fixed array of 10001 vertices; BufferCount starts at 0 and is handed to
        ' MakeAnElementFace with it.
        Dim VertexList(10000) As SlimDXCommon.VertexPositionNormalColorTexture2

        Dim BufferCount As Integer = 0

        For Each AFace In FacesToRender2D
            ' AFace stores the way to access the plane element selected and the face of the element
            ' For each face, add triangles to vertexlsit
            ElementFacesForRendering.MakeAnElementFace(Model, displayInfo, Model.Element(AFace.ElemID), Model.DisplayCache.Pose(AFace.ElemID), BufferCount, 0I, Nothing, Nothing, System.Drawing.Color.Blue.ToArgb, AFace.FaceID, VertexList, allVertexCoordinates, True, False, Nothing)
        Next

        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, VertexList, True)
    End Function

    Private Function VertexBufferViewDependent(ByVal Model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, Optional ByVal randomMax As Integer? = Nothing) As VertexBufferWrapper
        If FacesToRenderViewDependent Is Nothing Then
            ' Only visible line elements go into this list; volume and flat elements are handled
            ' by VertexBuffer2D.
            FacesToRenderViewDependent = New List(Of AFace)

            For Each eid In Elements.Keys
                Dim theElement As ElementWrapper = Model.Element(eid)
                If theElement.Visible() AndAlso theElement.IsLine Then
                    For Each fid In theElement.FaceIDs
                        FacesToRenderViewDependent.Add(New AFace(eid, fid))
                    Next
                End If
            Next
        End If

        Dim allVertexCoordinates() As SlimDX.Vector3 = Model.AllNodeCoordinatesSingle()

        Dim VertexList(10000) As SlimDXCommon.VertexPositionNormalColorTexture2

        Dim xtraVertexList As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

        Dim BufferCount As Integer = 0
        For Each af In FacesToRenderViewDependent
            ' With randomMax set, each face is kept with probability randomMax / count. With
            ' randomMax 50 and 200 faces, each has a 0.25 chance, about 50 in total; when
            ' randomMax is at least the count, every face is kept because NextDouble is below 1.
            If randomMax Is Nothing OrElse CommonCode.Randomizer.NextDouble < randomMax.Value / FacesToRenderViewDependent.Count Then
                ' The condition uses And, not AndAlso, so MakeAnElementFace always runs; only when
                ' it returns False for face 1 is a thick edge of width 3 added to the extra list.
                Dim plane As ElementWrapper = Model.Element(af.ElemID)
                ' AFace stores the way to access the plane element selected and the face of the element
                ' For each face, add triangles to vertexlsit
                If Not ElementFacesForRendering.MakeAnElementFace(Model, displayInfo, plane, Model.DisplayCache.Pose(af.ElemID), BufferCount, 0I, Nothing, Nothing, System.Drawing.Color.Blue.ToArgb, af.FaceID, VertexList, allVertexCoordinates, True, False, Nothing) And af.FaceID = 1 Then
                    ElementFacesForRendering.MakeElementEdgeWithThickLine(Model, displayInfo, xtraVertexList, New AFace(af.ElemID, 1), Function(x) System.Drawing.Color.Blue.ToArgb, Nothing, Nothing, Nothing, 3)
                End If
            End If
        Next

        ' Trims the array to the filled vertices plus the extra ones: BufferCount 36 with 12
        ' extras gives 48 entries; with both zero it becomes an empty array.
        ReDim Preserve VertexList(BufferCount - 1 + xtraVertexList.Count)
        ' Extra edge vertices go right after the face vertices, continuing BufferCount.
        For Each vertex In xtraVertexList
            VertexList(BufferCount) = vertex
            BufferCount += 1
        Next

        ' This buffer is never cached, so each Render redraws the random sample of line faces.
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, VertexList, True)
    End Function

    ''' <summary>
    ''' Draws with clockwise culling and sets cull mode to None afterwards, whatever it was before.
    ''' </summary>
    Public Sub Render(ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal model As ModelData, ByVal randomMax As Integer?) Implements INamedSelection.Render

        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.Clockwise)

        ' Make buffers if required
        If FacesToRender2D Is Nothing Then
            ' Clearing the buffer also prompts its recalculation
            SlimDXResources.GetInstance.VB_Selected2DSurfaces = Nothing
        End If
        ' If it's null, make it.
        If SlimDXResources.GetInstance.VB_Selected2DSurfaces Is Nothing Then
            ' The buffer lives in the SlimDXResources singleton, shared by all selections; it is
            ' rebuilt when this object's face list was dropped or when something else cleared it.
            SlimDXResources.GetInstance.VB_Selected2DSurfaces = VertexBuffer2D(model, displayInfo, slimDXDevice)
        End If
        ' Render the by-position group of faces
        SlimDXResources.GetInstance.VB_Selected2DSurfaces.Render(False, False)


        ' Make view-dependent buffers if required
        ' Line elements selected while in useful-2D (render contours as maintained planes)
        VertexBufferViewDependent(model, displayInfo, slimDXDevice, randomMax).Render(True, False)

        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.None)


    End Sub

    ' Constructor
    Public Sub New(ByVal isTemporary As Boolean)
        ' Temporary can only be set here; the parameterless constructor leaves it False.
        _Temporary = isTemporary
    End Sub
    Public Sub New()

    End Sub

#Region "Meshing operations"

    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        ' The dictionary is a set of element IDs so an element hit by several faces is toggled
        ' once; otherwise element 7 with two picked faces would be toggled twice and left
        ' unchanged.
        Dim elemIDs As New Dictionary(Of Integer, Integer)
        For Each AFace As AFace In model.PickFacesByShape(display, X1, Y1, X2, Y2, False, True)
            elemIDs(AFace.ElemID) = 0
        Next
        XorIntoSelf(elemIDs.Keys)
    End Sub
    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        Dim elemIDs As New Dictionary(Of Integer, Integer)
        ' Passes X, Y, radius and 0 where the rectangle passes its two corners, and True instead
        ' of False in the fifth argument.
        For Each AFace As AFace In model.PickFacesByShape(display, X, Y, radius, 0.0F, True, True)
            elemIDs(AFace.ElemID) = 0
        Next
        XorIntoSelf(elemIDs.Keys)
    End Sub
    ''' <summary>
    ''' Toggles each ID: {1, 2} xored with {2, 3} gives {1, 3}, and 3 gets a new stamp.
    ''' </summary>
    Public Sub XorIntoSelf(ByVal elemIds As IEnumerable(Of Integer))
        For Each elemId In elemIds
            ContainsElement(elemId) = Not ContainsElement(elemId)
        Next
    End Sub
    Public Function ContextMenu(ByVal model As ModelData) As ContextMenuStrip Implements INamedSelection.ContextMenu
        Dim theContextMenu As ContextMenuStrip = Nothing
        ' An empty selection returns Nothing, so callers must handle having no menu.
        If Elements.Count > 0 Then
            theContextMenu = My.Forms.frmMain.MakeContextMenu
            ' Solution models get only the contour-fit item and "Hide component"; other models get
            ' the mesh tools, component, named selection, loads, delete and properties items.
            If model.IsSolution Then
                NamedSelectionCollection.AddFitContourScaleToSelectionMenuItem(theContextMenu, model)
                theContextMenu.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)
            Else
                Dim meshToolsDropDown As New ToolStripMenuItem("Mesh tools")
                theContextMenu.Items.Add(meshToolsDropDown)
                meshToolsDropDown.DropDown.Items.AddRange(My.Forms.frmMain.MeshToolsMenu(False, False, True).ToArray)
                theContextMenu.Items.Add("Add elements to new component", My.Resources.JigsawPiece, AddressOf model.AddSelectedElementsToNewComponent_Click)
                ' Count - 1 targets the item just added, giving its icon a fuchsia transparent
                ' colour.
                theContextMenu.Items(theContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                theContextMenu.Items.Add("Hide component", My.Resources.JigsawPieceDotted, AddressOf model.HideSelectedElementsComponent_Click)
                theContextMenu.Items.Add("Add elements to new named selection", My.Resources.ElementSelection, AddressOf model.CreateFromCurrent_Click)
                theContextMenu.Items(theContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia

                Dim loadingsDropDown As ToolStripMenuItem = New ToolStripMenuItem("Loads && constraints")
                theContextMenu.Items.Add(loadingsDropDown)
                loadingsDropDown.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing, False, Nothing))

                theContextMenu.Items.Add("Delete elements", My.Resources.DeleteIcon, AddressOf model.DeleteSelectedThings_Click)
                theContextMenu.Items(theContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
                theContextMenu.Items.Add(New ToolStripSeparator)

                theContextMenu.Items.Add("Element properties", My.Resources.element_properties, AddressOf My.Forms.frmMain.EditSelectedElementProperties_Click)
                theContextMenu.Items(theContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            End If

        End If
        Return theContextMenu
    End Function

#End Region

    Public Sub Clear() Implements INamedSelection.Clear
        Elements.Clear()
        ' With the set empty, resetting the stamp counter lets stamps restart at 1.
        MaxOrderIndex = 0
        InvalidateFacesToRender()
        ChangeCount.Increment()
    End Sub

    Public Sub Add(newItem As Object) Implements INamedSelection.Add
        ' newItem must be a boxed Integer or DirectCast throws; an ID already present is
        ' overwritten with the new stamp rather than duplicated.
        MaxOrderIndex += 1
        MaxOrderIndex = CInt(MaxOrderIndex Mod 1073741824.0)
        Elements(DirectCast(newItem, Integer)) = MaxOrderIndex

        InvalidateFacesToRender()
        ChangeCount.Increment()
    End Sub

    Public Sub Remove(item As Object) Implements INamedSelection.Remove
        ' Invalidation and the counter increment happen even when the ID was not in the set.
        Elements.Remove(DirectCast(item, Integer))

        InvalidateFacesToRender()
        ChangeCount.Increment()
    End Sub

#Region "LIML data file handling"

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        ' Temporary selections write nothing; elements are written in dictionary order, and
        ' "direct" only appears when true.
        If Not Temporary Then
            Writer.WriteStartElement("elementselection")
            Writer.WriteAttributeString("name", Name)
            If IsDirect Then
                Writer.WriteAttributeString("direct", "true")
            End If
            For Each eid In Elements.Keys
                Writer.WriteStartElement("element")
                Writer.WriteAttributeString("eid", CStr(eid))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        End If
    End Sub
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        ' Only the direct flag and element IDs are read here, not the name; elements are added to
        ' whatever is already in the set.
        IsDirect = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("direct", ""))

        If xpiter.Current.MoveToChild("element", "") Then
            Do
                ' Each ID goes through Add, so stamps follow file order and the caches and counter
                ' update per element.
                Me.Add(CommonUtilities.ValInt(xpiter.Current.GetAttribute("eid", "")))
            Loop While xpiter.Current.MoveToNext("element", "")
            ' Moving back to the parent restores the navigator to the selection node after
            ' iterating its children.
            xpiter.Current.MoveToParent()
        End If
    End Sub

#End Region

    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection, Optional ByVal displayName As String = "") As TreeNode Implements INamedSelection.ManagerTreeNode
        ' Or evaluates both sides; a given display name is kept only when the selection is Hidden,
        ' otherwise Name is used, giving labels such as "Name <3 elements>".
        If displayName = "" Or Not Hidden Then
            displayName = Name
        End If
        Dim theTreeNode As New ManagerCustomTreeNode(displayName & " <" & Elements.Count & " " & TypeWordPlural(Elements.Count) & ">", New NamedSelectionOperations(model, theNamedSelections, Me), Name)
        theTreeNode.ImageIndex = 7
        theTreeNode.SelectedImageIndex = 7
        If ManagerNodeExpanded Then
            theTreeNode.Expand()
        End If
        ' Stores the node just built so the interface's LastTreeNode points at it.
        LastTreeNode = theTreeNode
        Return theTreeNode
    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

    Public Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        Dim result As New NodeSelection()
        For Each eid In Elements.Keys
            ' Adds each element's node at positions 1 through Etype; a node shared by several
            ' elements is passed to Add once per element.
            For k = 1 To model.Element(eid).Etype
                result.Add(model.Element(eid)(k))
            Next
        Next
        Return result
    End Function
    ' Converts an element selection to a face selection
    ' Loops through all elements and adds their exposed faces
    Public Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        Dim result As New FaceSelection()
        For Each eid In Elements.Keys
            ' Flat elements map to face 5 and line elements to face 1; other elements add only
            ' faces with no adjacent face, unlike VertexBuffer2D, which also counts faces next to
            ' unselected or hidden elements.
            If model.Element(eid).IsFlat() Then
                result.Add(New AFace(eid, 5))
            ElseIf model.Element(eid).IsLine Then
                result.Add(New AFace(eid, 1))
            Else
                For Each faceID In model.Element(eid).FaceIDs
                    If model.Mesh.AdjacentFaces(New AFace(eid, faceID), False).Count = 0 Then
                        result.Add(New AFace(eid, faceID))
                    End If
                Next
            End If
        Next

        Return result
    End Function
    ' Converts an element selection and returns it
    Public Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        ' Returns a copy with unchanged IDs and, as a side effect, updates CopyOfMe.
        Return DeepCopy(0)
    End Function
    Public Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        ' Selected elements are removed even when hidden, but unselected ones are added only when
        ' visible, so inverting twice can drop hidden elements.
        For Each eid In model.AllRealElementIds
            If Elements.ContainsKey(eid) Then
                Me.Remove(eid)
            ElseIf model.Element(eid).Visible() Then
                Me.Add(eid)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Has no effect for element selections.
    ''' </summary>
    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
    ''' <summary>
    ''' Node and face queries return new empty lists because this selection holds only elements.
    ''' </summary>
    Public Function NodesOrdered() As List(Of Integer) Implements INamedSelection.NodesOrdered
        Return New List(Of Integer)
    End Function
    Public Function FacesOrdered() As List(Of AFace) Implements INamedSelection.FacesOrdered
        Return New List(Of AFace)
    End Function

    Public Function Faces() As IEnumerable(Of AFace) Implements INamedSelection.Faces
        Return New List(Of AFace)
    End Function

    Public Function ElementsOrdered() As List(Of Integer) Implements INamedSelection.ElementsOrdered
        ' Sorts by stamp: Add 9 then Add 4 gives [9, 4]; adding 9 again gives [4, 9].
        Dim result As IEnumerable(Of Integer) = From pair In Elements Order By pair.Value Select pair.Key
        Return New List(Of Integer)(result)
    End Function

#Region "Properties"

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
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

    Public ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' True whenever the Elements flag is set in the tested mask, even if other flags are
            ' set too.
            Return (testSelectionType And SelectionType.Elements) <> 0
        End Get
    End Property

    Public ReadOnly Property TypeWordPlural(Optional ByVal number As Integer = 0) As String Implements INamedSelection.TypeWordPlural
        Get
            Return CommonUtilities.Pluralify("element", number)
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
    Public ReadOnly Property AnonymousName() As String Implements INamedSelection.AnonymousName
        Get
            ' Built from the element count, for example "3 elements" as produced by Pluralify.
            Return Elements.Count & " " & TypeWordPlural(Elements.Count)
        End Get
    End Property
    Public ReadOnly Property Hidden() As Boolean Implements INamedSelection.Hidden
        Get
            ' Or evaluates both properties; either being true hides the selection.
            Return IsDirect Or Temporary
        End Get
    End Property

    Public Function Count() As Integer Implements INamedSelection.Count
        Return Elements.Count
    End Function

    Public Function IsLinked() As Boolean Implements INamedSelection.IsLinked
        Return False
    End Function
    Public Sub Unlink() Implements INamedSelection.Unlink
        ' do nothing
    End Sub

    Public Function ToBeDeleted() As Boolean Implements INamedSelection.ToBeDeleted
        ' Only an empty direct selection reports that it should be deleted.
        Return IsDirect And Count() = 0
    End Function

    ''' <summary>
    ''' One-way switch; afterwards InvalidateFacesToRender only clears this object's own face lists.
    ''' </summary>
    Public Sub SetAsCurrent() Implements INamedSelection.SetAsCurrent
        IsCurrent = True
    End Sub

#End Region

End Class
