' Holds the geometry of a model: standalone CAD parts kept in a dictionary by integer id, and a
' list of assemblies that carry their own parts. Most operations go over both, standalone items
' first and then each assembly, so ids, bounding boxes, picking and rendering cover every part.
' New ids come from a scan for the lowest id that no item or assembly part already uses, and that
' scan is passed to assemblies as a delegate. Changes clear a cached exploded-view layout, which
' is rebuilt lazily from the bounding boxes. Changes also raise the ViewChanges flags, which are
' cleared again when the manager tree is built or the graphics are drawn.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Xml
Imports SlimDX.Direct3D9
Imports System.Xml.XPath
Imports SlimDX
Imports BridadorCommon

Friend Class GeometryCollection
    ''' <summary>
    ''' Standalone parts keyed by their GeomId; parts inside assemblies are not stored here.
    ''' </summary>
    Private Items As New Dictionary(Of Integer, GeometryCad)
    Private Assemblies As New List(Of GeometryAssembly)
    ''' <summary>
    ''' Set by StoreExpandedState and applied each time ManagerTreeNode rebuilds the tree node.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True
    ''' <summary>
    ''' Raised by mutating methods and read by DoesItNeedToRefreshManager; ManagerTreeNode clears
    ''' Manager and RenderGraphics clears Graphics.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Cached exploded layout; Nothing means stale, and ExplodedViewOffset rebuilds it on the next
    ''' call while exploded view is on.
    ''' </summary>
    Private Exploder As ExplodedView

    ''' <summary>
    ''' The exploder cache is not copied, so the copy builds its own layout on first use; items go
    ''' through AddItem and are keyed by the copied GeomId.
    ''' </summary>
    Public Function DeepCopy() As GeometryCollection
        Dim copy As New GeometryCollection()
        For Each key As Integer In Items.Keys
            copy.AddItem(Items(key).DeepCopy(Nothing))
        Next
        For Each Assembly As GeometryAssembly In Me.Assemblies
            copy.Assemblies.Add(Assembly.DeepCopy(Nothing, Nothing))
        Next
        copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
        copy.ViewChanges = Me.ViewChanges
        Return copy
    End Function

    ''' <summary>
    ''' Update this geometry collection by adding contents of another
    ''' </summary>
    ''' <returns>Dictionary mapping ids from incoming to this collection</returns>
    Public Function MergeFrom(incomingGeometry As GeometryCollection) As Dictionary(Of Integer, Integer)
        Dim mapping As New Dictionary(Of Integer, Integer)
        ' Asks for as many ids as the incoming collection has parts in total, including assembly
        ' parts, all computed against this collection before anything is added. Example: with ids
        ' 1, 2 and 4 in use and 3 incoming parts, the queue holds 3, 5 and 6.
        Dim spareIds As New Queue(Of Integer)(GetFreeGeomIds(incomingGeometry.CadGeometries().Count))
        For Each keyValue In incomingGeometry.Items.Keys
            Dim newId = spareIds.Dequeue()
            ' Records the old-to-new id so callers and the assembly copies below can remap
            ' references.
            mapping(keyValue) = newId
            Me.AddItem(incomingGeometry.Items(keyValue).DeepCopy(newId))
        Next
        For Each Assembly As GeometryAssembly In incomingGeometry.Assemblies
            ' Assemblies draw their part ids from the same queue after the standalone items have
            ' taken theirs, and receive the mapping built so far.
            Assemblies.Add(Assembly.DeepCopy(spareIds, mapping))
        Next
        Me.InvalidateExploder()
        ViewChanges.Manager = True
        Return mapping
    End Function

    Public Sub AddCAD(fileName As String, displayInfo As ViewSettings)
        ' Upper-casing makes the extension match case-insensitive.
        Dim ext = IO.Path.GetExtension(fileName).ToUpper()
        If ext = ".AD_ASM" Then
            Dim newAssembly = New GeometryAssembly(fileName, False)
            Assemblies.Add(newAssembly)
            Me.InvalidateExploder()
            ViewChanges.Manager = True
            ' The assembly is already in Assemblies here, so the GetFreeGeomId delegate also
            ' searches inside it while it loads.
            newAssembly.ReloadIfChanged(AddressOf GetFreeGeomId, Nothing, AddressOf InvalidateExploder)
        ElseIf ext = ".AD_PRT" OrElse ext = ".AD_SMP" Then
            AddItem(New GeometryCad(Me.GetFreeGeomId(), fileName, Nothing))
        ElseIf ext = ".STEP" OrElse ext = ".STP" Then
            Dim err As String = Nothing
            Dim rootNode As StepAssemblySplitter.AssemblyNode = Nothing
            Dim hash = FileHash.Generate(fileName)
            Dim useFile = True
            ' Read once so that Split and the GeometryAssembly constructor use the same setting.
            Dim explodeAssemblies = CommonCode.StepOneItemPerPart
            Try
                rootNode = StepAssemblySplitter.Split(fileName, explodeAssemblies, err)
                If rootNode IsNot Nothing AndAlso rootNode.BodyFiles IsNot Nothing Then
                    ' The file counts as a single part only when the root has no bodies of its own
                    ' and exactly one child, which has one body file and no children. If that
                    ' child's BodyFiles is Nothing, isPart is Nothing, .Value throws, and the
                    ' catch below sets err.
                    Dim isPart = rootNode.BodyFiles.Count = 0 AndAlso rootNode.Children.Count = 1 AndAlso
                        rootNode.Children(0).BodyFiles?.Count = 1 AndAlso
                        rootNode.Children(0).Children.Count = 0
                    useFile = isPart.Value
                End If
            Catch ex As Exception
                err = ex.Message
            End Try
            ' The file becomes an assembly only when splitting raised no error and the tree is
            ' more than one part. Otherwise the whole file is imported as one GeometryCad, which
            ' also happens when rootNode or its BodyFiles is Nothing, since useFile stays True.
            If String.IsNullOrEmpty(err) AndAlso Not useFile Then
                Dim newAssembly = New GeometryAssembly(fileName, explodeAssemblies)
                Assemblies.Add(newAssembly)
                Me.InvalidateExploder()
                ViewChanges.Manager = True
                ' Hands over the tree already split above and the hash taken before splitting.
                newAssembly.ReloadForced(AddressOf GetFreeGeomId, Nothing, AddressOf InvalidateExploder, rootNode, hash)
            Else
                AddItem(New GeometryCad(Me.GetFreeGeomId(), fileName, Nothing))
            End If
        End If
        ' Fits the view to the corners of all visible boxes, exploded offsets included, so the
        ' newly added geometry is on screen.
        displayInfo.FitPointsToScreen(Me.BoundingPoints(False))
        ViewChanges.Manager = True
    End Sub

    Private Sub AddItem(ByVal geometry As GeometryCad)
        ' Dictionary.Add throws on a duplicate id, so callers must supply an unused GeomId.
        Items.Add(geometry.GeomId, geometry)
        Me.InvalidateExploder()
    End Sub

    Public Function ManagerTreeNode(ByVal modelerModel As ModelData) As TreeNode
        GraphicsTimer?.BeginSection("GeometryCollection.MTN")
        Dim manager1 As New ManagerCustomTreeNode("Geometry", New GeometryCollectionOperations(Me, modelerModel), 15, "")
        manager1.Nodes.AddRange(Me.ChildTreeNodes(modelerModel).ToArray())
        If Me.ManagerNodeExpanded Then
            manager1.Expand()
        End If
        ' Building the tree counts as the manager refresh, so the pending flag is cleared here.
        ViewChanges.Manager = False
        GraphicsTimer?.EndSection()
        Return manager1
    End Function
    Public Function ChildTreeNodes(modelerModel As ModelData) As List(Of TreeNode)
        Dim nodes As New List(Of TreeNode)
        ' Assembly nodes come before standalone part nodes in the tree.
        For Each assembly As GeometryAssembly In Me.Assemblies
            nodes.Add(assembly.ManagerTreeNode(Me, modelerModel, assembly))
        Next
        For Each item As GeometryCad In Me.Items.Values
            nodes.Add(item.ManagerTreeNode(Me, modelerModel, Nothing))
        Next

        Return nodes
    End Function

    ''' <summary>
    ''' Returns True as soon as any part or assembly reports a pending change; otherwise it falls
    ''' back to this collection's own flag.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each item As GeometryCad In Me.Items.Values
            If item.DoesItNeedToRefreshManager() Then
                Return True
            End If
        Next
        For Each assembly As GeometryAssembly In Assemblies
            If assembly.DoesItNeedToRefreshManager() Then
                Return True
            End If
        Next
        Return ViewChanges.Manager
    End Function

    Public Sub GenerateAllMeshes(ByVal modelerModel As ModelData)
        ' Standalone failures count one each, and each assembly adds its own failure count, so the
        ' user gets a single message with the total.
        Dim failed As Integer = 0
        For Each geometry As GeometryCad In Items.Values()
            If Not geometry.GenerateMesh(modelerModel, AddressOf Me.InvalidateExploder) Then
                failed += 1
            End If
        Next
        For Each assembly In Assemblies
            failed += assembly.GenerateAllMeshes(AddressOf GetFreeGeomId, modelerModel, AddressOf Me.InvalidateExploder)
        Next
        If failed > 0 Then
            MsgBox(AutoMesh.CadMeshingFailedMessage(failed))
        End If
    End Sub

    Public Function GenerateAssemblyMesh(modelerModel As ModelData, rootAssembly As GeometryAssembly, assembly As GeometryAssembly) As Boolean
        ' Only a sub-assembly is checked against changes in its root file; meshing the root itself
        ' skips the check.
        If Not assembly.IsRoot AndAlso rootAssembly.DetectFileChanges() Then
            MsgBox("Assembly has changed. Reload root assembly before meshing.")
            Return False
        Else
            Dim failed As Integer = assembly.GenerateAllMeshes(AddressOf GetFreeGeomId, modelerModel, AddressOf Me.InvalidateExploder)
            If failed > 0 Then
                MsgBox(AutoMesh.CadMeshingFailedMessage(failed))
                Return False
            Else
                Return True
            End If
        End If
    End Function
    Public Function GeneratePartMesh(modelerModel As ModelData, rootAssembly As GeometryAssembly, geometry As GeometryCad) As Boolean
        ' For a standalone part rootAssembly is Nothing; the ?. result is then Nothing, which If
        ' treats as False, so meshing goes ahead.
        If rootAssembly?.DetectFileChanges() Then
            MsgBox("Assembly has changed. Reload root assembly before meshing.")
            Return False
        ElseIf Not geometry.GenerateMesh(modelerModel, AddressOf Me.InvalidateExploder) Then
            MsgBox(AutoMesh.CadMeshingFailedMessage(1))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Flattened list, standalone parts first, used for id counts, selection and unit updates.
    ''' </summary>
    Public Function CadGeometries() As List(Of GeometryCad)
        Dim output As New List(Of GeometryCad)
        output.AddRange(Me.Items.Values)
        For Each assembly In Me.Assemblies
            output.AddRange(assembly.CadGeometries())
        Next
        Return output
    End Function
    ''' <summary>
    ''' Returns the live list, so changes made by callers affect this collection.
    ''' </summary>
    Public Function GetAssemblies() As List(Of GeometryAssembly)
        Return Assemblies
    End Function

    Public Sub InvalidateExploder()
        Exploder = Nothing
    End Sub
    ''' <summary>
    ''' ExplodedViewFactor is a percentage: at 50 the offset is half the part's exploded vector.
    ''' Returns Nothing when exploded view is off.
    ''' </summary>
    Private Function ExplodedViewOffset(geomId As Integer) As VectorDouble
        If UIState.ExplodedView Then
            If Exploder Is Nothing Then
                ' The layout is built from visible parts only.
                Exploder = New ExplodedView(AxisAlignedBoundingBoxes(False))
            End If
            Return Exploder.GeomVector(geomId).Times(UIState.ExplodedViewFactor / 100.0)
        End If
        Return Nothing
    End Function

    Public Sub RenderGraphics(ByRef displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, updateCenterOfRotation As Boolean, detailFactor As Double?)
        ' The graphics flag is cleared at the start of drawing.
        ViewChanges.Graphics = False
        displayInfo.RenderAxes(slimDXDevice, False, False)
        For Each item As GeometryCad In Items.Values
            item.RenderGraphics(displayInfo, slimDXDevice, detailFactor, True, ExplodedViewOffset(item.GeomId))
        Next
        For Each assembly As GeometryAssembly In Assemblies
            ' Assemblies get the offset function rather than a value, so each contained part can
            ' look up its own id.
            assembly.RenderGraphics(displayInfo, slimDXDevice, detailFactor, True, AddressOf ExplodedViewOffset)
        Next
    End Sub
    Public Function BoundingPoints(includeInvisible As Boolean) As IEnumerable(Of VectorDouble)
        Dim points As New List(Of VectorDouble)
        ' Each existing box gives its 8 corners, shifted by the exploded offset; e.g. min (0,0,0)
        ' and max (1,2,3) give (0,0,0), (0,0,3), … (1,2,3).
        Dim boxes = AxisAlignedBoundingBoxes(includeInvisible)
        For Each geomId In boxes.Keys
            Dim bb = boxes(geomId)
            If bb.Exists Then
                Dim offset = ExplodedViewOffset(geomId)
                For Each ix In {bb.Min.X, bb.Max.X}
                    For Each iy In {bb.Min.Y, bb.Max.Y}
                        For Each iz In {bb.Min.Z, bb.Max.Z}
                            points.Add((New VectorDouble(ix, iy, iz)).Plus(offset))
                        Next
                    Next
                Next
            End If
        Next
        Return points
    End Function
    ''' <summary>
    ''' Keys are geom ids; an assembly box overwrites any earlier entry with the same id.
    ''' </summary>
    Public Function AxisAlignedBoundingBoxes(includeInvisible As Boolean) As Dictionary(Of Integer, AxisAlignedBoundingBox)
        Dim output As New Dictionary(Of Integer, AxisAlignedBoundingBox)
        For Each item As GeometryCad In Items.Values
            output(item.GeomId) = item.AxisAlignedBoundingBox(includeInvisible)
        Next
        For Each assembly As GeometryAssembly In Assemblies
            Dim aBoxes = assembly.AxisAlignedBoundingBoxes(includeInvisible)
            For Each id In aBoxes.Keys
                output(id) = aBoxes(id)
            Next
        Next
        Return output
    End Function

    Public Sub UnHighlightAll()
        'This function is Called once for every item of each geometry.
        For Each item As GeometryCad In CadGeometries()
            item.UnHighlightAll()
        Next
    End Sub

    Public Sub DeselectAll()
        'This function is Called once for every item of each geometry.
        For Each item As GeometryCad In CadGeometries()
            item.DeselectAll()
        Next
    End Sub

    ''' <summary>
    ''' Default property, so collection(id) reads or sets the selection state of one surface on the
    ''' part that owns it.
    ''' </summary>
    Default Public Property SurfaceSelected(geomSurfaceId As GeometrySurfaceId) As Boolean
        Get
            Return GetByGeomId(geomSurfaceId.GeomId)(geomSurfaceId.SurfaceId)
        End Get
        Set(value As Boolean)
            GetByGeomId(geomSurfaceId.GeomId)(geomSurfaceId.SurfaceId) = value
        End Set
    End Property
    Public Function PickEntityByPoint(displayInfo As ViewSettings, x As Single, y As Single, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity
        ' One candidate per standalone part and per assembly, keyed by the entity that was hit.
        Dim depths As New Dictionary(Of IGeomEntity, Single)
        Dim triangles As New Dictionary(Of IGeomEntity, TriangleIntersection)
        Dim newDepth As Single
        Dim newEntity As IGeomEntity
        Dim newToTriangle As TriangleIntersection
        For Each g In Items.Values()
            newEntity = g.PickByPoint(displayInfo, x, y, newDepth, ExplodedViewOffset(g.GeomId), newToTriangle)
            If newEntity IsNot Nothing Then
                depths(newEntity) = newDepth
                triangles(newEntity) = newToTriangle
            End If
        Next
        Dim newAssemblyTriangle As TriangleIntersection
        For Each assembly In Assemblies
            newEntity = assembly.PickByPoint(displayInfo, x, y, newDepth, AddressOf ExplodedViewOffset, newAssemblyTriangle)
            If newEntity IsNot Nothing Then
                depths(newEntity) = newDepth
                triangles(newEntity) = newAssemblyTriangle
            End If
        Next
        ' The candidate with the largest depth value wins; e.g. depths 0.3 and 0.7 pick the 0.7
        ' entity. If nothing is hit, the result is Nothing and triangle is left unchanged.
        Dim maxDepth = Single.MinValue
        Dim result As IGeomEntity = Nothing
        For Each entity In depths.Keys()
            If depths(entity) > maxDepth Then
                maxDepth = depths(entity)
                result = entity
                triangle = triangles(entity)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Pairs each selected surface with the id of its part, over all parts including assembly
    ''' parts.
    ''' </summary>
    Public Function SelectedSurfaces() As List(Of GeometrySurfaceId)
        Dim shown As New List(Of GeometrySurfaceId)
        For Each item As GeometryCad In CadGeometries()
            For Each surfaceId In item.SelectedSurfaces()
                shown.Add(New GeometrySurfaceId(item.GeomId, surfaceId))
            Next
        Next
        Return shown
    End Function
    Public Function Surfaces() As List(Of GeometrySurfaceId)
        Dim shown As New List(Of GeometrySurfaceId)
        For Each item As GeometryCad In CadGeometries()
            For Each surfaceId In item.Surfaces()
                shown.Add(New GeometrySurfaceId(item.GeomId, surfaceId))
            Next
        Next
        Return shown
    End Function
    
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Scans upward from 1 and skips ids used anywhere, so gaps are filled first; e.g. with 1, 2
    ''' and 4 used, count 2 gives 3 and 5.
    ''' </summary>
    Private Function GetFreeGeomIds(ByVal count As Integer) As List(Of Integer)
        Dim output As New List(Of Integer)
        Dim candidate = 1
        While output.Count < count
            If GetByGeomId(candidate) Is Nothing Then
                output.Add(candidate)
            End If
            candidate += 1
        End While
        Return output
    End Function
    Public Function GetFreeGeomId() As Integer
        Return GetFreeGeomIds(1)(0)
    End Function

    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, referencePath As String)
        ' Each standalone part is written under its dictionary key; assemblies write their own
        ' elements afterwards.
        For Each geomId In Items.Keys
            Items(geomId).WriteLimlFile(Writer, geomId, referencePath)
        Next
        For Each assembly In Assemblies
            assembly.WriteLimlFile(Writer, referencePath)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, referencePath As String)
        ' MoveToChild moves the iterator's current navigator, so MoveToParent returns it to the
        ' parent before the search for assembly elements.
        If xpiter.Current.MoveToChild("geometry", "") Then
            Do
                ' The part is created with the id stored in the file, so two elements with the
                ' same id make AddItem throw.
                Dim meshId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                AddItem(New GeometryCad(meshId, xpiter, referencePath, Nothing))
            Loop While xpiter.Current.MoveToNext("geometry", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("assembly", "") Then
            Do
                Dim assembly As New GeometryAssembly(xpiter, referencePath, True, GeometryAssemblySource.Renvonix)
                Assemblies.Add(assembly)
            Loop While xpiter.Current.MoveToNext("assembly", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Sub Delete(geomId As Integer, modelerModel As ModelData)
        Items.Remove(geomId)
        ' Items.Remove does nothing for an id that is missing or belongs to an assembly part, but
        ' links to that id are still removed from the model.
        modelerModel.RemoveGeometryLinks(Function(testGeomId As Integer) testGeomId = geomId)
        Me.InvalidateExploder()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
    End Sub
    Public Sub DeleteAssembly(assembly As GeometryAssembly, modelerModel As ModelData)
        ' Only top-level assemblies can be deleted here; any other assembly throws.
        If Not Assemblies.Contains(assembly) Then
            Throw New Exception("E046942")
        End If
        ' Model links to the assembly's contents are removed before the assembly leaves the list.
        assembly.UnlinkContents(modelerModel)
        Assemblies.Remove(assembly)
        Me.InvalidateExploder()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem)
        For Each item In CadGeometries()
            item.UpdateUnitSystem(system)
        Next
    End Sub

    Public Function GraphicsContextMenu(modelerModel As ModelData) As ContextMenuStrip
        ' The first part with any selected surface supplies the menu; with no selection there is
        ' no menu.
        For Each g In Me.CadGeometries()
            If g.SelectedSurfaces().Count > 0 Then
                Return g.ContextMenu(modelerModel, Me, Nothing)
            End If
        Next
        Return Nothing
    End Function
    Public Sub NewFaceSelection_Click(sender As Object, e As EventArgs)
        ' An undo point is saved before the named selection changes.
        Project.SaveForUndo()
        Project.ModelerModel.NamedSelections.AddLinkedFaceSelection(SelectedSurfaces(), True)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Public Function GetByGeomId(ByVal geomId As Integer) As GeometryCad
        Dim output As GeometryCad = Nothing
        Items.TryGetValue(geomId, output)
        ' Standalone parts are checked first, then assemblies in order; the first match wins and
        ' later assemblies are skipped.
        For Each assembly In Assemblies
            If output Is Nothing Then
                output = assembly.GetByGeomId(geomId)
            End If
        Next
        Return output
    End Function

    Public Sub InvalidateDisplay()
        InvalidateExploder()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
    End Sub
    ''' <summary>
    ''' Does nothing unless the target is a standalone part, a top-level assembly, or inside an
    ''' assembly whose HideAllBut reports it. If found, only the target part and the last matching
    ''' assembly stay visible at the top level.
    ''' </summary>
    Public Sub HideAllBut(targetGeom As GeometryCad, targetAssembly As GeometryAssembly)
        Dim found As Boolean = False
        Dim foundAssembly As GeometryAssembly = Nothing
        For Each item In Items.Values
            If item Is targetGeom Then
                found = True
            End If
        Next
        For Each assembly In Assemblies
            If assembly Is targetAssembly Then
                found = True
                foundAssembly = assembly
            ElseIf assembly.HideAllBut(targetGeom, targetAssembly) Then
                found = True
                foundAssembly = assembly
            End If
        Next
        If found Then
            For Each item In Items.Values
                item.Visible = (item Is targetGeom)
            Next
            For Each assembly In Assemblies
                assembly.Visible = (assembly Is foundAssembly)
            Next
        End If
    End Sub
    Public Sub ShowAll()
        For Each item In Items.Values
            item.Visible = True
        Next
        For Each assembly In Assemblies
            assembly.ShowAll()
        Next
    End Sub

    ''' <summary>
    ''' Pending refresh flags for the manager tree and the graphics view.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean 'if Needs manager update
        Public Graphics As Boolean 'if Needs GraphicsView update
    End Structure
End Class
