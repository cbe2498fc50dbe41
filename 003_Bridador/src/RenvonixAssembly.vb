' Holds a CAD assembly as a tree: each node keeps its part geometries keyed by geometry id, plus
' nested sub-assemblies, and nearly every operation recurses through that tree. The root is built
' from a file name or read back from a LIML XML element, and WriteLimlFile writes the same element
' shape that the reading constructor expects. Only the root may reload. It compares stored file
' hashes, fetches the occurrence tree from RenvonixInterface, and ReloadRecursive matches
' occurrences to existing nodes by persistent key, then adds, updates or removes and unlinks
' geometry. A Manager change flag is set by edits and cleared when ManagerTreeNode rebuilds the
' node, so the UI knows when to refresh.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Xml.XPath
Imports System.Diagnostics.CodeAnalysis
Imports SlimDX
Imports SlimDX.Direct3D9

Friend Class RenvonixAssembly

#Region "Data members"

    ''' <summary>
    ''' Part geometries owned directly by this node, keyed by GeomId; ids must be unique within the
    ''' dictionary, because AddItem uses Add.
    ''' </summary>
    Private Items As New Dictionary(Of Integer, GeometryCad)
    ''' <summary>
    ''' The list reference is fixed, but its contents are added to and removed from during loading,
    ''' deep copy and reload.
    ''' </summary>
    Public ReadOnly Assemblies As New List(Of RenvonixAssembly)

    ' ManagerNodeExpanded records the last known state of the Manager node.
    'This is because the node never exists when the Manager is not visible, 
    'so when showing, it needs to update the tree in order for the node to be created
    Private ManagerNodeExpanded As Boolean = True

    'This structure records what has changed since the last repaint. 
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' True only for the top of the tree; reloading is allowed only on the root.
    ''' </summary>
    Public ReadOnly IsRoot As Boolean

    'Used for detection of changed files
    Private Hash As FileHash

    ''' <summary>
    ''' Reported as a fatal error on this node's manager tree node and carried over by DeepCopy.
    ''' </summary>
    Private RenvonixError As String = Nothing

#Region "Information used to load a subassembly in a root assembly"

    'NOTE: If IsRoot, then file name is full path name
    '      If not IsRoot, then file name is relative to dotModel file
    Private AbsolutePathFileName As String

    'PersistentKey for this Occurrence
    Private PersistentKey() As Byte
    'OccurrenceName for this Occurrence.
    Public OccurrenceName As String

#End Region

#End Region

#Region "Constructors"
    'Constructor for the root assembly
    Public Sub New(ByVal filename As String)
        IsRoot = True
        AbsolutePathFileName = filename
    End Sub

    'Constructor for sub-assemblies
    Public Sub New(ByVal persistentKey() As Byte, ByVal occurrenceName As String, ByVal fileName As String)
        IsRoot = False
        Me.PersistentKey = persistentKey
        Me.OccurrenceName = occurrenceName
        Me.AbsolutePathFileName = fileName
    End Sub


    'Reconstitutes the root Assembly from a LIML file
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal referencePath As String, ByVal isRoot As Boolean)
        ' Expects xpiter.Current to sit on an assembly element; every MoveToChild that succeeds is
        ' paired with MoveToParent, so the cursor is back on that element before the next child
        ' lookup.
        Me.IsRoot = isRoot

        ' The stored file name is relative to referencePath and is joined back here; WriteLimlFile
        ' relativizes it against the same path.
        AbsolutePathFileName = Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        ManagerNodeExpanded = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("expanded", ""))

        ' Only sub-assemblies carry name and key child elements; the root is identified by its
        ' file alone.
        If Not isRoot Then
            If xpiter.Current.MoveToChild("name", "") Then
                OccurrenceName = xpiter.Current.Value
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("key", "") Then
                PersistentKey = CommonUtilities.FromHexString(xpiter.Current.Value)
                xpiter.Current.MoveToParent()
            End If
        End If

        ' Hash
        Hash = FileHash.ReadLimlFile(xpiter)

        ' Each geometry child element becomes one GeometryCad whose id comes from the id
        ' attribute; MoveToNext walks the sibling geometry elements in order.
        If xpiter.Current.MoveToChild("geometry", "") Then
            Do
                Dim id As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                Dim geom As New GeometryCad(id, xpiter, referencePath, True)
                AddItem(geom)

            Loop While xpiter.Current.MoveToNext("geometry", "")
            xpiter.Current.MoveToParent()
        End If

        ' Nested assembly elements are read recursively as non-root nodes, so the depth on disk
        ' becomes the depth of the tree.
        If xpiter.Current.MoveToChild("assembly", "") Then
            Do
                Dim ass As New RenvonixAssembly(xpiter, referencePath, False)
                Assemblies.Add(ass)
            Loop While xpiter.Current.MoveToNext("assembly", "")
            xpiter.Current.MoveToParent()
        End If

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies the whole subtree. When freeGeomIds is given, each copied geometry takes the next id
    ''' from the queue in tree order, and geomIdMap must then be non-null to record old id to new
    ''' id. Without a queue, Nothing is passed to the geometry's DeepCopy.
    ''' </summary>
    Public Function DeepCopy(Optional freeGeomIds As Queue(Of Integer) = Nothing, Optional geomIdMap As Dictionary(Of Integer, Integer) = Nothing) As RenvonixAssembly
        Dim copy As RenvonixAssembly

        'Renvonix does not allow more than 1 level of sub-assemblies.
        'However, code should be able to handle arbitrary levels of sub-assemblies nested within each other
        If IsRoot Then
            copy = New RenvonixAssembly(AbsolutePathFileName)
        Else
            copy = New RenvonixAssembly(PersistentKey, OccurrenceName, AbsolutePathFileName)
        End If

        Dim nGeomsInSubAss As Integer = 0

        For Each geomId As Integer In Items.Keys
            If freeGeomIds IsNot Nothing Then
                ' Queue.Dequeue throws if the queue runs out, so the caller must supply at least
                ' one id per geometry in the whole subtree.
                Dim newId As Integer = CType(freeGeomIds.Dequeue, Integer)
                geomIdMap(geomId) = newId
                copy.AddItem(Items(geomId).DeepCopy(newId))
            Else
                copy.AddItem(Items(geomId).DeepCopy(Nothing))
            End If

            nGeomsInSubAss += 1
        Next

        For Each subAss As RenvonixAssembly In Assemblies
            ' The same queue and map are passed down, so ids are consumed across all levels and
            ' the map covers every copied geometry.
            copy.Assemblies.Add(subAss.DeepCopy(freeGeomIds, geomIdMap))
        Next

        copy.Hash = If(Hash IsNot Nothing, Hash.DeepCopy, Nothing)
        copy.RenvonixError = RenvonixError
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        ' Assigned through the field, not the Visible property, so the copy does not get a Manager
        ' change that the source lacks; ViewChanges is then copied as-is.
        copy._Visible = _Visible
        copy.ViewChanges = ViewChanges

        Return copy
    End Function

#Region "Visibility"

    Private _Visible As Boolean = True

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            ' Marks the manager view as changed even when the value does not change.
            ViewChanges.Manager = True
            _Visible = value
        End Set
    End Property

#End Region


    'Used when loading a model from file
    Private Sub AddItem(ByVal geometry As GeometryCad)
        ' Dictionary.Add throws ArgumentException on a duplicate GeomId.
        Items.Add(geometry.GeomId, geometry)
    End Sub

    ''' <summary>
    ''' Returns True as soon as any change is found. A missing stored hash, a hash that cannot be
    ''' generated now, or a mismatch all count as changed. Otherwise each geometry is checked, then
    ''' each sub-assembly recursively; only a fully matching tree yields False.
    ''' </summary>
    Public Function DetectFileChanges() As Boolean
        'Check hash of root assembly
        If Hash Is Nothing Then Return True

        Dim currentHash As FileHash = FileHash.Generate(AbsolutePathFileName)
        If currentHash Is Nothing Then Return True
        If (Not Hash.Compare(currentHash)) Then Return True

        'same hash for this 
        For Each Item As GeometryCad In Items.Values
            If Item.DetectFileChanges() Then Return True
        Next

        For Each Ass As RenvonixAssembly In Assemblies
            If Ass.DetectFileChanges() Then Return True
        Next

        Return False
    End Function

    Public Sub ReloadIfChanged(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal invalidateExploder As DelegateParameterlessSub)
        ' Sub-assemblies are reloaded only from within the root's ReloadRecursive, which works
        ' from the occurrence tree fetched once at the root.
        If Not IsRoot Then
            Throw New Exception("E295233")
        End If

        If DetectFileChanges() Then
            ReloadForced(getFreeGeomId, modelerModel, invalidateExploder)
        End If
    End Sub

    Public Sub ReloadForced(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal invalidateExploder As DelegateParameterlessSub)
        If Not IsRoot Then
            Throw New Exception("E295234")
        End If

        'load the components recursively, adding or updating existing geometry automatically
        Dim occurrences As IEnumerable(Of RenvonixOccurrenceInfo) = RenvonixInterface.GetInstance.GetAssemblyOccurrences(AbsolutePathFileName, RenvonixError)
        ' When no occurrences come back, the hash is dropped so that DetectFileChanges reports a
        ' change and the reload is tried again later; the existing contents stay as they were.
        If occurrences Is Nothing Then
            Hash = Nothing
        Else
            ' The hash is stored before the recursive reload, and triangulation runs only after
            ' the tree structure has been brought up to date.
            Hash = FileHash.Generate(AbsolutePathFileName)
            ReloadRecursive(getFreeGeomId, modelerModel, occurrences)
            GenerateTriangulations(invalidateExploder)
        End If
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Makes this node match occurrences in two passes. First, each occurrence is matched by
    ''' PersistentKey to an existing sub-assembly or geometry, or a new one is created, and existing
    ''' geometry gets the new file name and occurrence info. Second, anything whose key no longer
    ''' appears is removed, and its links in modelerModel are removed too.
    ''' </summary>
    Private Sub ReloadRecursive(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal occurrences As IEnumerable(Of RenvonixOccurrenceInfo))
        'check my contents vs the occurrences
        For Each occ As RenvonixOccurrenceInfo In occurrences
            If occ.IsAssembly Then
                'find myself (new or old)
                Dim found As RenvonixAssembly = Nothing
                For Each ass As RenvonixAssembly In Assemblies
                    If ass.PersistentKey.SequenceEqual(occ.PersistentKey) Then
                        found = ass
                        Exit For
                    End If
                Next
                If found Is Nothing Then
                    ' A new sub-assembly starts empty; the recursive call below fills it from
                    ' occ.SubOccurrences.
                    found = New RenvonixAssembly(occ.PersistentKey, occ.OccurrenceName, occ.FileName)
                    Assemblies.Add(found)
                End If

                'found myself
                found.Hash = FileHash.Generate(occ.FileName)
                found.ReloadRecursive(getFreeGeomId, modelerModel, occ.SubOccurrences)

            Else
                'check if i already have an entry for this part
                Dim found As GeometryCad = Nothing
                For Each item In Items.Values
                    If CType(item, GeometryCad).OccurrenceInfo.PersistentKey.SequenceEqual(occ.PersistentKey) Then
                        found = item
                    End If
                Next
                ' New parts get a fresh id from getFreeGeomId. Matched parts keep their id, so
                ' links in modelerModel that refer to that id stay valid.
                If found Is Nothing Then
                    'no, add new putting occurrence name
                    AddItem(New GeometryCad(getFreeGeomId.Invoke, occ.FileName, occ))
                Else
                    'yes, update
                    found.AbsolutePath = occ.FileName
                    found.OccurrenceInfo = occ
                End If

            End If
        Next

        'check if everything i have still exists. If not remove it
        'record that i'm looking for a component that has the same persistent key as i'm testing
        Dim TEMP_MapGeomIdToBoolean As New Dictionary(Of Integer, Integer)()
        For Each item In Items.Values
            Dim itemFound As Boolean = False
            For Each occ As RenvonixOccurrenceInfo In occurrences
                If CType(item, GeometryCad).OccurrenceInfo.PersistentKey.SequenceEqual(occ.PersistentKey) Then
                    itemFound = True
                End If
            Next
            If Not itemFound Then
                TEMP_MapGeomIdToBoolean.Item(item.GeomId) = 0
            End If
        Next
        For Each toBeDeleted In TEMP_MapGeomIdToBoolean.Keys
            Items.Remove(toBeDeleted)
            ' The predicate tests membership in the whole set of removed ids, so each call removes
            ' the links of every deleted geometry.
            modelerModel.RemoveGeometryLinks(Function(testGeomId) TEMP_MapGeomIdToBoolean.ContainsKey(testGeomId))
        Next

        'check my sub-assemblies that are no longer there and remove them
        Dim FoundSub As New List(Of RenvonixAssembly)
        For Each Ass As RenvonixAssembly In Assemblies
            Dim found As Boolean = False
            For Each occ As RenvonixOccurrenceInfo In occurrences
                If Ass.PersistentKey.SequenceEqual(occ.PersistentKey) Then
                    found = True
                End If
            Next
            If Not found Then
                FoundSub.Add(Ass)
            End If
        Next
        For Each ass In FoundSub
            ' Links to geometry anywhere in the removed subtree are cleared before it is dropped,
            ' so modelerModel is left without references to ids that no longer exist.
            ass.UnlinkContents(modelerModel)
            Assemblies.Remove(ass)
        Next
    End Sub


    Public Sub UnlinkContents(ByVal modelerModel As ModelData)
        ' The predicate matches only this node's own ids; the loop then clears each nested
        ' sub-assembly's links in the same way.
        modelerModel.RemoveGeometryLinks(Function(testGeomId) Items.ContainsKey(testGeomId))
        For Each ass As RenvonixAssembly In Assemblies
            ass.UnlinkContents(modelerModel)
        Next
        ViewChanges.Manager = True
    End Sub

    Private Sub GenerateTriangulations(ByVal invalidateExploder As DelegateParameterlessSub)
        For Each geom As GeometryCad In Items.Values
            geom.GenerateTriangulation(invalidateExploder)
        Next
        For Each Ass As RenvonixAssembly In Assemblies
            Ass.GenerateTriangulations(invalidateExploder)
        Next
    End Sub

#Region "Meshes"

    ''' <summary>
    ''' Flattens the tree into one list: this node's geometries first, then each sub-assembly's list
    ''' in order.
    ''' </summary>
    Public Function CadGeometries() As List(Of GeometryCad)
        Dim Res As New List(Of GeometryCad)
        Res.AddRange(Items.Values)
        For Each Ass As RenvonixAssembly In Assemblies
            Res.AddRange(Ass.CadGeometries)
        Next
        Return Res
    End Function

    ''' <summary>
    ''' Looks in this node first, then asks sub-assemblies in order until one returns a match;
    ''' returns Nothing when no node holds the id.
    ''' </summary>
    Public Function GetByGeomId(ByVal geomId As Integer) As GeometryCad
        Dim res As GeometryCad = Nothing
        Items.TryGetValue(geomId, res)
        For Each Ass As RenvonixAssembly In Assemblies
            If res Is Nothing Then
                res = Ass.GetByGeomId(geomId)
            End If
        Next
        Return res
    End Function

#End Region

#Region "Manager Screen"

    ''' <summary>
    ''' Children are checked before this node's own flag, so a change anywhere in the subtree makes
    ''' the whole manager tree refresh.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        ' Just return true if something's changed, as proper incremental updating is little used, and only for polylines,
        ' so probably doesn't pay for itself.

        For Each geom As GeometryCad In Items.Values
            If geom.DoesItNeedToRefreshManager() Then
                Return True
            End If
        Next
        For Each Ass As RenvonixAssembly In Assemblies
            If Ass.DoesItNeedToRefreshManager Then
                Return True
            End If
        Next
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Writes one assembly element in the shape the LIML constructor reads: filename and expanded
    ''' attributes, name and key for non-root nodes, the hash, the geometry elements, then nested
    ''' assembly elements.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal referencePath As String)
        Writer.WriteStartElement("assembly")
        Writer.WriteAttributeString("filename", "", CommonUtilities.RelativizePath(AbsolutePathFileName, referencePath))
        ' The expanded attribute is written only when the node is expanded, so a collapsed node
        ' has no such attribute.
        If ManagerNodeExpanded Then
            Writer.WriteAttributeString("expanded", CommonUtilities.BoolToWord(True))
        End If

        If Not IsRoot Then
            Writer.WriteElementString("name", "", OccurrenceName)
            Writer.WriteElementString("key", "", CommonUtilities.ToHexString(PersistentKey))
        End If

        ' Hash
        If Hash IsNot Nothing Then
            Hash.WriteLimlFile(Writer)
        End If

        For Each id As Integer In Items.Keys
            Items(id).WriteLimlFile(Writer, id, referencePath)
        Next

        For Each Ass As RenvonixAssembly In Assemblies
            Ass.WriteLimlFile(Writer, referencePath)
        Next

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Builds the manager tree node for this subtree; the root shows its file name and a
    ''' sub-assembly shows its occurrence name. Building the node clears this node's Manager flag,
    ''' so it stays clear until the next edit.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal geometries As GeometryCollection, ByVal modelermodel As ModelData, ByVal rootAssembly As RenvonixAssembly) As TreeNode
        Dim _Name As String
        If IsRoot Then
            _Name = Path.GetFileName(AbsolutePathFileName)
        Else
            _Name = OccurrenceName
        End If
        Dim res As New ManagerCustomTreeNode(_Name, New GeometryAssemblyOperations(Me, geometries, modelermodel, rootAssembly), ImageIndex.Assembly, "")

        ' Can only select visible ones.  Shading shows which ones are invisible.
        If Not Visible Then
            res.ImageIndex = ImageIndex.AssemblyInvisible
            res.SelectedImageIndex = ImageIndex.AssemblyInvisible
        End If

        For Each geom As GeometryCad In Items.Values
            res.Nodes.Add(geom.ManagerTreeNode(geometries, modelermodel, rootAssembly))
        Next

        For Each Ass As RenvonixAssembly In Assemblies
            res.Nodes.Add(Ass.ManagerTreeNode(geometries, modelermodel, rootAssembly))
        Next

        res.ReportError(RenvonixError, ErrorSeverity.Fatal)

        If ManagerNodeExpanded Then
            res.Expand()
        End If

        ViewChanges.Manager = False
        Return res
    End Function

    'instruct to keep a record of the expand / collapse state of a file manager node
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

#End Region

    ''' <summary>
    ''' Returns how many geometries in the whole subtree failed to produce a mesh. For example,
    ''' three local parts with one failure plus a sub-assembly reporting two gives 3. The root first
    ''' reloads if its files changed, so meshes are built from the current contents.
    ''' </summary>
    Public Function GenerateAllMeshes(ByVal GetFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, invalidateExploder As DelegateParameterlessSub) As Integer
        Dim faceWithNoMeshCount As Integer = 0

        If IsRoot Then
            ReloadIfChanged(GetFreeGeomId, modelerModel, invalidateExploder)
        End If

        For Each geom As GeometryCad In Items.Values
            If Not geom.GenerateMesh(modelerModel, invalidateExploder) Then
                faceWithNoMeshCount += 1
            End If
        Next

        For Each subAss As RenvonixAssembly In Assemblies
            faceWithNoMeshCount += subAss.GenerateAllMeshes(GetFreeGeomId, modelerModel, invalidateExploder)
        Next

        Return faceWithNoMeshCount
    End Function

    Public Property AbsolutePath As String
        Get
            Return AbsolutePathFileName
        End Get

        Set(ByVal value As String)
            ' A relative path is ignored and the stored path is left unchanged.
            If IO.Path.IsPathRooted(value) Then
                AbsolutePathFileName = value
            End If
        End Set
    End Property
#End Region

#Region "Draw"

    ''' <summary>
    ''' Tests only when this assembly is visible, so a hidden sub-assembly hides everything below it
    ''' from picking. Among the hits, the candidate with the largest distance value wins, and its
    ''' triangle is returned. With no hits, closestDistance stays Single.MinValue, triangle is not
    ''' set, and Nothing is returned.
    ''' </summary>
    Public Function PickByPoint(ByVal displayInfo As ViewSettings, ByVal X As Single, ByVal Y As Single, ByRef closestDistance As Single, ByVal offsets As DelegateIntegerToVector, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity
        Dim candidates As New Dictionary(Of IGeomEntity, Single)
        Dim triangles As New Dictionary(Of IGeomEntity, TriangleIntersection)

        Dim tempDistance As Single
        If Visible Then
            Dim geomCadResult As IGeomEntity
            For Each geom As GeometryCad In Items.Values
                Dim pickedTriangle As TriangleIntersection
                ' Each geometry receives its own offset vector from the delegate; sub-assemblies
                ' receive the delegate itself so they can do the same lookup.
                geomCadResult = geom.PickByPoint(displayInfo, X, Y, tempDistance, offsets.Invoke(geom.GeomId), pickedTriangle)
                If geomCadResult IsNot Nothing Then
                    candidates(geomCadResult) = tempDistance
                    triangles(geomCadResult) = pickedTriangle
                End If
            Next
            Dim pickedAssemblyTriangle As TriangleIntersection
            For Each Ass As RenvonixAssembly In Assemblies
                geomCadResult = Ass.PickByPoint(displayInfo, X, Y, tempDistance, offsets, pickedAssemblyTriangle)
                If geomCadResult IsNot Nothing Then
                    candidates(geomCadResult) = tempDistance
                    triangles(geomCadResult) = pickedAssemblyTriangle
                End If
            Next
        End If

        closestDistance = Single.MinValue
        Dim closestObject As IGeomEntity = Nothing

        For Each candidate As IGeomEntity In candidates.Keys
            If candidates(candidate) > closestDistance Then
                closestDistance = candidates(candidate)
                closestObject = candidate
                triangle = triangles(candidate)
            End If
        Next

        Return closestObject
    End Function

    ''' <summary>
    ''' Returns boxes for every geometry in the subtree keyed by GeomId; an id from a sub-assembly
    ''' overwrites the same id already in the result.
    ''' </summary>
    Public Function AxisAlignedBoundingBoxes(ByVal includeInvisible As Boolean) As Dictionary(Of Integer, AxisAlignedBoundingBox)
        Dim res As New Dictionary(Of Integer, AxisAlignedBoundingBox)
        For Each geom As GeometryCad In Items.Values
            res(geom.GeomId) = geom.AxisAlignedBoundingBox(includeInvisible)
        Next
        For Each Ass As RenvonixAssembly In Assemblies
            Dim subAssBoxes As Dictionary(Of Integer, AxisAlignedBoundingBox) = Ass.AxisAlignedBoundingBoxes(includeInvisible)
            For Each geomId As Integer In subAssBoxes.Keys
                res(geomId) = subAssBoxes(geomId)
            Next
        Next
        Return res
    End Function

    Public Sub RenderGraphics(ByRef displayInfo As ViewSettings, ByVal slimDXDevice As Device, ByVal detailFactor As Double?, ByVal parentVisible As Boolean, ByVal offsets As DelegateIntegerToVector)
        'Assumes rendering settings (e.g. specular reflectivity) are set.

        For Each geom As GeometryCad In Items.Values
            ' Effective visibility is this node's Visible combined with every ancestor's, passed
            ' down as parentVisible, so hiding an assembly hides all of its descendants.
            geom.RenderGraphics(displayInfo, slimDXDevice, detailFactor, Visible And parentVisible, offsets.Invoke(geom.GeomId))
        Next
        For Each Ass As RenvonixAssembly In Assemblies
            Ass.RenderGraphics(displayInfo, slimDXDevice, detailFactor, Visible And parentVisible, offsets)
        Next
    End Sub

    ''' <summary>
    ''' Returns whether this subtree contains the target geometry or target assembly. Only a node on
    ''' the path to the target changes visibility: it keeps the target or the branch that leads to
    ''' it visible and hides its other geometries and sub-assemblies. For example, if geometry g is
    ''' in sub-assembly A under the root, A keeps only g visible, and the root hides its own parts
    ''' and every sub-assembly except A. The root's own Visible is not changed.
    ''' </summary>
    Public Function HideAllBut(ByVal targetGeom As GeometryCad, ByVal targetAssembly As RenvonixAssembly) As Boolean
        Dim containsTargetGeometry As Boolean = False

        Dim containsTargetAssembly As RenvonixAssembly = Nothing
        For Each geom As GeometryCad In Items.Values
            If geom Is targetGeom Then
                containsTargetGeometry = True
            End If
        Next

        For Each Ass As RenvonixAssembly In Assemblies
            ' A matching target assembly is not recursed into, so its own contents keep their
            ' visibility.
            If Ass Is targetAssembly Then
                containsTargetGeometry = True
                containsTargetAssembly = Ass
            ElseIf Ass.HideAllBut(targetGeom, targetAssembly) Then
                containsTargetGeometry = True
                containsTargetAssembly = Ass
            End If
        Next

        If containsTargetGeometry Then
            For Each geom As GeometryCad In Items.Values
                geom.Visible = (geom Is targetGeom)
            Next
            For Each Ass As RenvonixAssembly In Assemblies
                Ass.Visible = (Ass Is containsTargetAssembly)
            Next
        End If

        Return containsTargetGeometry
    End Function

    ''' <summary>
    ''' Sets this node and every node and geometry below it visible; each Visible assignment on an
    ''' assembly also marks its manager view as changed.
    ''' </summary>
    Public Sub ShowAll()
        Visible = True
        For Each geom As GeometryCad In Items.Values
            geom.Visible = True
        Next

        For Each Ass As RenvonixAssembly In Assemblies
            Ass.ShowAll()
        Next
    End Sub

#End Region

#Region "ViewChanges"
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
    ''' <summary>
    ''' A value type, so it is copied when assigned in DeepCopy; Manager is set by edits and reloads
    ''' and cleared by ManagerTreeNode.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
        Public Graphics As Boolean
    End Structure
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
#End Region

End Class
