' Holds a tree of CAD parts and subassemblies read from a STEP file or from another assembly
' source, and keeps that tree matched to the files on disk. A root is built from a file name or
' from a saved XML element. Reloads read the file's occurrence list and match it against the
' existing children: matched parts keep their GeomIds and model links, vanished ones are unlinked,
' and new ones get fresh GeomIds. Non-STEP children are matched by persistent key bytes; STEP
' children are matched by StepMatchSignals, first level by level and then across the whole tree.
' File hashes decide whether a reload is needed, and a ViewChanges flag tells the manager tree
' when to rebuild its node, while rendering, picking, visibility and bounding-box queries walk the
' same tree recursively.
Imports System.IO
Imports SlimDX.Direct3D9

Class GeometryAssembly
    ''' <summary>
    ''' Contained items, indexed by id. (GeomIDs for geometries, subcomponent occurrence IDs for assemblies.)
    ''' </summary>
    Private Items As New Dictionary(Of Integer, GeometryCad)
    ''' <summary>
    ''' The subassembly occurrences within this assembly.
    ''' </summary>
    Public ReadOnly Assemblies As New List(Of GeometryAssembly)
    ''' <summary>
    ''' Saved as the "expanded" attribute and applied when the manager node is built;
    ''' StoreExpandedState updates it.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True

    ''' <summary>
    ''' Represents whether or not the view needs to be changed.
    ''' </summary>
    ''' <remarks>Manager changes require a redrawing of the node and graphics changes a redraw event.</remarks>
    Public Structure ViewNotificationType
        Public Manager As Boolean
        Public Graphics As Boolean
    End Structure
    ''' <summary>
    ''' Manager is raised by visibility changes, reloads and unlinking, and cleared only by
    ''' ManagerTreeNode.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' True only for the top-level assembly. Both reload entry points require it, and serialization
    ''' writes the source and body mode only for it.
    ''' </summary>
    Public ReadOnly IsRoot As Boolean

    ''' <summary>
    ''' Hash of the file as last loaded. Nothing means unknown, which DetectFileChanges treats as
    ''' changed, so clearing it forces the next reload.
    ''' </summary>
    Private Hash As FileHash
    ''' <summary>
    ''' Filled by the occurrence readers during a reload and reported as a fatal error on the
    ''' manager node.
    ''' </summary>
    Private ErrorMessage As String = Nothing
    ''' <summary>
    ''' Nothing for STEP subassemblies, which have no file of their own; saved relative to the
    ''' reference path.
    ''' </summary>
    Private AbsolutePathFileName As String
    Private _Source As GeometryAssemblySource
    ''' <summary>Persistent key in Renvonix Design.</summary>
    Private PersistentKey As Byte()
    ''' <summary>
    ''' Match signature of a STEP subassembly occurrence. It is replaced with the new occurrence's
    ''' signals each time the subassembly is matched.
    ''' </summary>
    Private StepSignals As StepMatchSignals
    ''' <summary>
    ''' Passed to the STEP splitter and saved as bodies="part"; only the root's value is read back
    ''' from the file.
    ''' </summary>
    Private StepOneItemPerPart As Boolean = False
    ''' <summary>
    ''' Tree-node text for non-root assemblies; the root shows its file name instead.
    ''' </summary>
    Public OccurrenceName As String
    ''' <summary>Call this Sub to load a new assembly file.</summary>
    Public Sub New(ByVal filename As String, Optional ByVal stepOneItemPerPart As Boolean = False)
        IsRoot = True
        Me.AbsolutePathFileName = filename
        Select Case Path.GetExtension(filename).ToUpper
            Case ".STEP", ".STP"
                _Source = GeometryAssemblySource.Step
                Me.StepOneItemPerPart = stepOneItemPerPart
            Case Else
                _Source = GeometryAssemblySource.Renvonix
        End Select
    End Sub
    ''' <summary>
    ''' Builds an empty non-STEP subassembly identified by its persistent key; ReloadRecursive or
    ''' DeepCopy fills it.
    ''' </summary>
    Public Sub New(ByVal persistentKey As Byte(), ByVal occurrenceName As String, ByVal fileName As String)
        IsRoot = False
        _Source = GeometryAssemblySource.Renvonix
        Me.PersistentKey = persistentKey
        Me.OccurrenceName = occurrenceName
        AbsolutePathFileName = fileName
    End Sub
    ''' <summary>
    ''' Builds an empty STEP subassembly with no file path; later reloads match it through its
    ''' signals.
    ''' </summary>
    Public Sub New(ByVal occurrenceName As String, ByVal stepSignals As StepMatchSignals)
        IsRoot = False
        _Source = GeometryAssemblySource.Step
        Me.StepSignals = stepSignals
        Me.OccurrenceName = occurrenceName
        AbsolutePathFileName = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds a subtree from a saved assembly element and recurses for each nested assembly
    ''' element. The parent's source is passed down because only the root element carries the source
    ''' attribute. Each MoveToChild is paired with MoveToParent, so the navigator is back on this
    ''' element before the next kind of child is read.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String, ByVal isRoot As Boolean, Optional ByVal parentSource As GeometryAssemblySource = GeometryAssemblySource.Renvonix)
        Me.IsRoot = isRoot
        If isRoot Then
            If xpiter.Current.GetAttribute("source", "") = "step" Then
                _Source = GeometryAssemblySource.Step
                StepOneItemPerPart = xpiter.Current.GetAttribute("bodies", "") = "part"
            Else
                _Source = GeometryAssemblySource.Renvonix
            End If
        Else
            Me._Source = parentSource
        End If
        ' Non-STEP subassemblies keep their own file, while STEP subassemblies live inside the
        ' root's file.
        If (_Source = GeometryAssemblySource.Step) And Not isRoot Then
            AbsolutePathFileName = Nothing
        Else
            AbsolutePathFileName = Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        End If
        ManagerNodeExpanded = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("expanded", ""))
        If Not isRoot Then
            If xpiter.Current.MoveToChild("name", "") Then
                Me.OccurrenceName = xpiter.Current.Value
                xpiter.Current.MoveToParent()
            End If
            If _Source = GeometryAssemblySource.Renvonix Then
                If xpiter.Current.MoveToChild("key", "") Then
                    Me.PersistentKey = CommonUtilities.FromHexString(xpiter.Current.Value)
                    xpiter.Current.MoveToParent()
                End If
            Else
                StepSignals = StepMatchSignals.ReadLimlFile(xpiter)
            End If
        End If
        Hash = FileHash.ReadLimlFile(xpiter)
        If xpiter.Current.MoveToChild("geometry", "") Then
            Do
                ' The saved id becomes the GeomId, so model links removed or kept by GeomId refer
                ' to the same part after a save and load.
                Dim geomId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                AddItem(New GeometryCad(geomId, xpiter, referencePath, _Source))
            Loop While xpiter.Current.MoveToNext("geometry", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("assembly", "") Then
            Do
                Dim assembly As New GeometryAssembly(xpiter, referencePath, False, _Source)
                Assemblies.Add(assembly)
            Loop While xpiter.Current.MoveToNext("assembly", "")
            xpiter.Current.MoveToParent()
        End If
        ' Body data is attached only after every child has been read, because the matching walks
        ' the whole loaded tree.
        If isRoot And _Source = GeometryAssemblySource.Step Then
            AttachStepBodyData()
        End If
    End Sub

    Public ReadOnly Property Source As GeometryAssemblySource
        Get
            Return _Source
        End Get
    End Property

    Public ReadOnly Property IsStepOneItemPerPart As Boolean
        Get
            Return StepOneItemPerPart
        End Get
    End Property

    ''' <summary>
    ''' Copies the tree recursively. When freeGeomIds is given, each part takes the next queued id
    ''' and geomIdMap records old to new; for example, ids 3 and 7 with queue {10, 11} map 3→10 and
    ''' 7→11 in dictionary order. geomIdMap must then be non-null, and the queue must hold one id
    ''' per part in the whole subtree, or Dequeue throws.
    ''' </summary>
    Public Function DeepCopy(Optional freeGeomIds As Queue(Of Integer) = Nothing, Optional geomIdMap As Dictionary(Of Integer, Integer) = Nothing) As GeometryAssembly
        Dim result As GeometryAssembly
        If Me.IsRoot Then
            ' The filename constructor infers the source from the extension; the assignments below
            ' restore the real source and per-part flag.
            result = New GeometryAssembly(Me.AbsolutePathFileName)
        ElseIf _Source = GeometryAssemblySource.Step Then
            result = New GeometryAssembly(Me.OccurrenceName, StepSignals?.DeepCopy)
        Else
            result = New GeometryAssembly(Me.PersistentKey, Me.OccurrenceName, AbsolutePathFileName)
        End If
        result._Source = Me._Source
        result.StepOneItemPerPart = StepOneItemPerPart
        For Each key In Me.Items.Keys
            If freeGeomIds IsNot Nothing Then
                Dim oldGeomId As Integer = key
                Dim newGeomId As Integer = freeGeomIds.Dequeue
                geomIdMap(oldGeomId) = newGeomId
                result.AddItem(Me.Items(key).DeepCopy(newGeomId))
            Else
                result.AddItem(Me.Items(key).DeepCopy(Nothing))
            End If
        Next
        ' The same queue and map are shared, so ids stay unique across the whole copied tree.
        For Each a In Me.Assemblies
            result.Assemblies.Add(a.DeepCopy(freeGeomIds, geomIdMap))
        Next
        result.Hash = If(Me.Hash IsNot Nothing, Me.Hash.DeepCopy, Nothing)
        result.ErrorMessage = Me.ErrorMessage
        result.ManagerNodeExpanded = Me.ManagerNodeExpanded
        ' Copied through the field, so the setter does not raise the rebuild flag; ViewChanges is
        ' then copied as it is.
        result._Visible = Me._Visible
        result.ViewChanges = Me.ViewChanges
        Return result
    End Function

    Private _Visible As Boolean = True
    ''' <summary>
    ''' Setting the value, even to the same value, marks the manager node for rebuild. Children keep
    ''' their own flags, which rendering combines with the parent's.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ViewChanges.Manager = True
            Me._Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Dictionary.Add throws on a duplicate GeomId, so each id must be unique within this assembly.
    ''' </summary>
    Private Sub AddItem(ByVal geometry As GeometryCad)
        Items.Add(geometry.GeomId, geometry)
    End Sub

    ''' <summary>
    ''' Returns True at the first difference found: a missing hash, a file that cannot be hashed, a
    ''' hash mismatch, or any changed part or subassembly. STEP subassemblies report False because
    ''' the root's file hash already covers them.
    ''' </summary>
    Public Function DetectFileChanges() As Boolean
        If Me._Source = GeometryAssemblySource.Step And Not Me.IsRoot Then
            Return False
        End If
        If Me.Hash Is Nothing Then
            Return True
        End If
        Dim h As FileHash = FileHash.Generate(Me.AbsolutePathFileName)
        If h Is Nothing Then
            Return True
        End If
        If Not Me.Hash.Compare(h) Then
            Return True
        End If
        For Each g As GeometryCad In Items.Values
            If g.DetectFileChanges Then Return True
        Next
        For Each a As GeometryAssembly In Me.Assemblies
            If a.DetectFileChanges Then Return True
        Next
        Return False
    End Function
    ''' <summary>Call from the root assembly. Recurisvely reload thos assembly and ones within that hve changed until we reach one more more geometries that have changed.</summary>
    Public Sub ReloadIfChanged(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal invalidateExploder As DelegateParameterlessSub)
        ' Only the root may start a reload; a subassembly throws.
        If Me.IsRoot = False Then
            Throw New Exception("E295233")
        End If
        ' A change anywhere reloads the whole tree from the root, not just the changed branch.
        If Me.DetectFileChanges Then
            Me.ReloadForced(getFreeGeomId, modelerModel, invalidateExploder)
        End If
    End Sub
    ''' <summary>
    ''' Reloads regardless of hashes. stepTree and stepTreeHash let a caller pass an already split
    ''' STEP tree and its hash, so the file is not split again. On a read failure the hash is
    ''' cleared so the next ReloadIfChanged retries, the children are left as they were, and the
    ''' error text is kept for the tree node.
    ''' </summary>
    Public Sub ReloadForced(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal invalidateExploder As DelegateParameterlessSub, Optional ByVal stepTree As StepAssemblySplitter.AssemblyNode = Nothing, Optional ByVal stepTreeHash As FileHash = Nothing)
        If Me.IsRoot = False Then
            Throw New Exception("E295234")
        End If
        Dim newHash As FileHash = stepTreeHash
        If newHash Is Nothing Then newHash = FileHash.Generate(Me.AbsolutePathFileName)
        Dim occurrences As IEnumerable(Of GeometryOccurrenceInfo)
        If _Source = GeometryAssemblySource.Step Then
            occurrences = GetStepOccurrences(Me.AbsolutePathFileName, StepOneItemPerPart, stepTree, ErrorMessage)
        Else
            occurrences = RenvonixInterface.GetInstance.GetAssemblyOccurrences(AbsolutePathFileName, ErrorMessage)
        End If
        If occurrences Is Nothing Then
            Me.Hash = Nothing
        Else
            ' Compared before Hash is overwritten; an unchanged STEP file allows MatchUnchanged
            ' pairing at each level.
            Dim hashUnchanged As Boolean = (Me.Hash IsNot Nothing AndAlso Me.Hash.Compare(newHash))
            Me.Hash = newHash

            If _Source = GeometryAssemblySource.Step Then
                ReloadStep(getFreeGeomId, modelerModel, occurrences, hashUnchanged)
            Else
                ReloadRecursive(getFreeGeomId, modelerModel, occurrences)
            End If
            GenerateTriangulations(invalidateExploder)
        End If
        ' Raised even on failure, so the node is rebuilt and shows ErrorMessage.
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Non-STEP reload of one level. Each occurrence is matched to an existing child by persistent
    ''' key; the child is reused, keeping its GeomId, or a new one is created. Subassemblies refresh
    ''' their file hashes and recurse on their sub-occurrences. Afterwards, parts and subassemblies
    ''' whose keys no longer appear are removed and their model links dropped.
    ''' </summary>
    Private Sub ReloadRecursive(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal occurrences As IEnumerable(Of GeometryOccurrenceInfo))
        ' Used as a set; the value is ignored.
        Dim geomIdsToUnlink As New Dictionary(Of Integer, Integer)
        For Each occurrenceInfo As GeometryOccurrenceInfo In occurrences
            If occurrenceInfo.IsAssembly Then
                Dim match As GeometryAssembly = Nothing
                For Each assembly As GeometryAssembly In Assemblies
                    If assembly.PersistentKey.SequenceEqual(occurrenceInfo.PersistentKey) Then
                        match = assembly
                        Exit For
                    End If
                Next
                If match Is Nothing Then
                    match = New GeometryAssembly(occurrenceInfo.PersistentKey, occurrenceInfo.OccurrenceName, occurrenceInfo.FileName)
                    Assemblies.Add(match)
                End If
                ' Each subassembly's own file hash is refreshed, so its DetectFileChanges compares
                ' against the reloaded state.
                match.Hash = FileHash.Generate(occurrenceInfo.FileName)
                match.ReloadRecursive(getFreeGeomId, modelerModel, occurrenceInfo.SubOccurrences)
            Else
                Dim match As GeometryCad = Nothing
                For Each geometry In Items.Values
                    If geometry.OccurrenceInfo.PersistentKey.SequenceEqual(occurrenceInfo.PersistentKey) Then
                        match = geometry
                    End If
                Next
                If match Is Nothing Then
                    ' New parts take a fresh id from the caller-supplied allocator.
                    AddItem(New GeometryCad(getFreeGeomId(), occurrenceInfo.FileName, occurrenceInfo))
                Else
                    match.AbsolutePath = occurrenceInfo.FileName
                    match.OccurrenceInfo = occurrenceInfo
                End If
            End If
        Next

        ' Search for items that have been deleted from the assembly but remained
        ' within the Bridador model.

        For Each geom As GeometryCad In Items.Values
            Dim isCurrentlyInAssembly As Boolean = False
            For Each occurrenceInfo In occurrences
                If geom.OccurrenceInfo.PersistentKey.SequenceEqual(occurrenceInfo.PersistentKey) Then
                    isCurrentlyInAssembly = True
                End If
            Next
            If Not isCurrentlyInAssembly Then
                geomIdsToUnlink(geom.GeomId) = 0
            End If
        Next
        ' Items is changed only here, after the scan above, because a Dictionary cannot change
        ' while its Values are enumerated.
        For Each geomId As Integer In geomIdsToUnlink.Keys
            Me.Items.Remove(geomId)
            ' The predicate matches every collected id, so links to any removed part are dropped.
            modelerModel.RemoveGeometryLinks(Function(testGeomId) geomIdsToUnlink.ContainsKey(testGeomId))
        Next

        ' Search for subassemblies that have been deleted within the assembly but remain
        ' within the Bridador model.

        Dim subAssembliesToRemove As New List(Of GeometryAssembly)
        ' Collected first and removed afterwards, because Assemblies cannot change while it is
        ' enumerated.
        For Each subassembly1 As GeometryAssembly In Assemblies
            Dim isCurrentlyInAssembly As Boolean = False
            For Each occurrenceInfo In occurrences
                If subassembly1.PersistentKey.SequenceEqual(occurrenceInfo.PersistentKey) Then
                    isCurrentlyInAssembly = True
                End If
            Next
            If Not isCurrentlyInAssembly Then
                subAssembliesToRemove.Add(subassembly1)
            End If
        Next
        For Each subassembly1 As GeometryAssembly In subAssembliesToRemove
            ' Drops the model links of every part in the removed subtree before the subtree itself
            ' is discarded.
            subassembly1.UnlinkContents(modelerModel)
            Me.Assemblies.Remove(subassembly1)
        Next
    End Sub

    ''' <summary>Get the flat list of components for an assembly.
    ''' In the PartsOnly mode, move all the components to the root assembly.
    ''' </summary>
    Private Shared Function GetStepOccurrences(ByVal fileName As String, ByVal oneItemPerPart As Boolean, ByVal stepTree As StepAssemblySplitter.AssemblyNode, ByRef errorMessage As String) As List(Of GeometryOccurrenceInfo)
        ' Cleared first, so a message left from an earlier reload does not mark this read as
        ' failed.
        errorMessage = Nothing
        If stepTree Is Nothing Then
            Try
                stepTree = StepAssemblySplitter.Split(fileName, oneItemPerPart, errorMessage)
            Catch ex As Exception
                errorMessage = ex.Message
            End Try
        End If
        ' Either a missing tree or a non-empty message counts as failure, with a generic message
        ' if the splitter gave none.
        If (stepTree Is Nothing) Or (Not String.IsNullOrEmpty(errorMessage)) Then
            If String.IsNullOrEmpty(errorMessage) Then
                errorMessage = "Couldn't read STEP assembly " & fileName & "."
            End If
            Return Nothing
        ElseIf stepTree.Children.Count = 1 Then
            Return StepSubOccurrences(stepTree.Children(0))
        Else
            Dim results As New List(Of GeometryOccurrenceInfo)
            For i As Integer = 0 To stepTree.Children.Count - 1
                results.Add(StepOccurrence(stepTree.Children(i), i))
            Next
            Return results
        End If
    End Function
    ''' <summary>
    ''' Turns a splitter node into one occurrence. A node with no children and exactly one body
    ''' collapses into a part that carries the body data and adds that body to the node's signals.
    ''' Any other node, including an empty one, becomes an occurrence built from its
    ''' sub-occurrences.
    ''' </summary>
    Private Shared Function StepOccurrence(ByVal node As StepAssemblySplitter.AssemblyNode, ByVal siblingIndex As Integer) As GeometryOccurrenceInfo
        Dim signals As StepMatchSignals = StepMatchSignals.ForOccurrence(node, siblingIndex)
        If (node.Children.Count = 0) AndAlso (node.BodyFiles.Count = 1) Then
            Dim b As StepAssemblySplitter.AssemblyNode.BodyNode = node.BodyFiles(0)
            signals.AddBody(b)
            Return New GeometryOccurrenceInfo(node.OriginalName, signals, b.Data)
        Else
            Return New GeometryOccurrenceInfo(node.OriginalName, signals, StepSubOccurrences(node))
        End If
    End Function
    ''' <summary>
    ''' Lists child nodes first, then the node's bodies as parts, each with its index in its own
    ''' list feeding the match signals. An unnamed body is named by its 1-based position, so the
    ''' third unnamed body becomes "Body 3".
    ''' </summary>
    Private Shared Function StepSubOccurrences(ByVal node As StepAssemblySplitter.AssemblyNode) As List(Of GeometryOccurrenceInfo)
        Dim subOccurrences As New List(Of GeometryOccurrenceInfo)
        For i As Integer = 0 To node.Children.Count - 1
            subOccurrences.Add(StepOccurrence(node.Children(i), i))
        Next
        For i As Integer = 0 To node.BodyFiles.Count - 1
            Dim b As StepAssemblySplitter.AssemblyNode.BodyNode = node.BodyFiles(i)
            Dim name As String = b.OriginalName
            If String.IsNullOrEmpty(name) Then
                name = "Body " & CStr(i + 1)
            End If
            subOccurrences.Add(New GeometryOccurrenceInfo(name, StepMatchSignals.ForBody(b, i), b.Data))
        Next
        Return subOccurrences
    End Function

    ''' <summary>
    ''' Tree-wide pass for STEP reloads. ReloadStepRecursive first pairs items level by level and
    ''' collects whatever stays unpaired. Those leftovers are then matched across the whole tree
    ''' with the moved-part threshold, so a part moved to another subassembly keeps its GeomId and
    ''' model links and is re-added under its new parent. Old parts still unpaired lose their links,
    ''' and new ones still unpaired get fresh ids.
    ''' </summary>
    Private Sub ReloadStep(ByVal getFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal occurrences As IEnumerable(Of GeometryOccurrenceInfo), ByVal fileUnchanged As Boolean)
        Dim geomIdsToUnlink As New Dictionary(Of Integer, Integer)
        Dim unmatchedOld As New List(Of GeometryCad)
        Dim unmatchedNew As New List(Of Tuple(Of GeometryAssembly, GeometryOccurrenceInfo))
        ReloadStepRecursive(occurrences, unmatchedOld, unmatchedNew, fileUnchanged)
        Dim oldSignals As List(Of StepMatchSignals) = unmatchedOld.Select(Function(geometry) geometry.OccurrenceInfo.StepSignals).ToList
        Dim newSignals As List(Of StepMatchSignals) = unmatchedNew.Select(Function(item) item.Item2.StepSignals).ToList
        ' Each entry belongs to one new occurrence and holds the index of its old part, or a
        ' negative value for none.
        Dim matchedOldIndexes As Integer() = StepMatchSignals.Match(oldSignals, newSignals, False, StepMatchSignals.MovedMatchThreshold)
        Dim matched As New HashSet(Of GeometryCad)
        For i As Integer = 0 To unmatchedNew.Count - 1
            If matchedOldIndexes(i) >= 0 Then
                Dim geometry As GeometryCad = unmatchedOld(matchedOldIndexes(i))
                geometry.OccurrenceInfo = unmatchedNew(i).Item2
                unmatchedNew(i).Item1.AddItem(geometry)
                matched.Add(geometry)
            End If
        Next
        For Each geometry As GeometryCad In unmatchedOld
            If Not matched.Contains(geometry) Then
                geomIdsToUnlink(geometry.GeomId) = 0
            End If
        Next
        ' modelerModel may be Nothing, in which case no links are touched.
        If (geomIdsToUnlink.Count > 0) And modelerModel IsNot Nothing Then
            modelerModel.RemoveGeometryLinks(Function(testGeomId) geomIdsToUnlink.ContainsKey(testGeomId))
        End If
        For i As Integer = 0 To unmatchedNew.Count - 1
            If matchedOldIndexes(i) < 0 Then
                ' Unpaired new parts get a fresh id and no file path of their own.
                unmatchedNew(i).Item1.AddItem(New GeometryCad(getFreeGeomId(), Nothing, unmatchedNew(i).Item2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Per-level STEP matching. Subassemblies are paired first, with MatchUnchanged when the file
    ''' hash is unchanged and otherwise with Match and MatchThreshold. Assemblies is rebuilt in the
    ''' new occurrence order, and every part of an unpaired old subassembly goes to unmatchedOld.
    ''' The method then recurses into each subassembly before pairing this level's parts the same
    ''' way.
    ''' </summary>
    Private Sub ReloadStepRecursive(ByVal occurrences As IEnumerable(Of GeometryOccurrenceInfo), ByVal unmatchedOld As List(Of GeometryCad), ByVal unmatchedNew As List(Of Tuple(Of GeometryAssembly, GeometryOccurrenceInfo)), ByVal fileUnchanged As Boolean)
        Dim matchFunction As Func(Of IList(Of StepMatchSignals), IList(Of StepMatchSignals), Integer()) = Function(oldSignals, newSignals)
                                                                                                              If fileUnchanged Then
                                                                                                                  Return StepMatchSignals.MatchUnchanged(oldSignals, newSignals)
                                                                                                              Else
                                                                                                                  Return StepMatchSignals.Match(oldSignals, newSignals, True, StepMatchSignals.MatchThreshold)
                                                                                                              End If
                                                                                                          End Function

        ' Match up assembly occurrences
        Dim newSubAssemblies As List(Of GeometryOccurrenceInfo) = occurrences.Where(Function(occurrence As GeometryOccurrenceInfo) occurrence.IsAssembly).ToList
        ' Old signals are listed in Assemblies order, so the indexes in the result refer to that
        ' order.
        Dim matchedOldSubAssemblies As Integer() = matchFunction(Me.Assemblies.Select(Function(assembly) assembly.StepSignals).ToList, newSubAssemblies.Select(Function(occurrence As GeometryOccurrenceInfo) occurrence.StepSignals).ToList)
        Dim subAssemblies As New List(Of GeometryAssembly)
        For i As Integer = 0 To newSubAssemblies.Count - 1
            Dim occurrence As GeometryOccurrenceInfo = newSubAssemblies(i)
            If matchedOldSubAssemblies(i) >= 0 Then
                Dim assembly As GeometryAssembly = Me.Assemblies(matchedOldSubAssemblies(i))
                assembly.OccurrenceName = occurrence.OccurrenceName
                assembly.StepSignals = occurrence.StepSignals
                subAssemblies.Add(assembly)
            Else
                ' A new subassembly starts empty, so all its parts reach unmatchedNew and can
                ' still claim a moved old part in the tree-wide pass.
                subAssemblies.Add(New GeometryAssembly(occurrence.OccurrenceName, occurrence.StepSignals))
            End If
        Next
        For Each assembly As GeometryAssembly In Me.Assemblies
            If subAssemblies.Contains(assembly) = False Then
                ' An unpaired subassembly is dropped, but its parts remain candidates for the
                ' tree-wide pass.
                unmatchedOld.AddRange(assembly.CadGeometries)
            End If
        Next
        Me.Assemblies.Clear()
        Me.Assemblies.AddRange(subAssemblies)
        ' Recurse into subassemblies
        For i As Integer = 0 To newSubAssemblies.Count - 1
            ' subAssemblies lines up one to one with newSubAssemblies, so the same index selects
            ' the occurrence's sub-occurrences.
            subAssemblies(i).ReloadStepRecursive(newSubAssemblies(i).SubOccurrences, unmatchedOld, unmatchedNew, fileUnchanged)
        Next

        ' Match up geometries
        Dim newGeometries As List(Of GeometryOccurrenceInfo) = occurrences.Where(Function(occurrence As GeometryOccurrenceInfo) occurrence.IsAssembly = False).ToList
        ' A copy is taken because unpaired parts are removed from Items while this list is walked.
        Dim oldAllGeometries As List(Of GeometryCad) = Items.Values.ToList
        Dim matchedOldIndexes As Integer() = matchFunction(oldAllGeometries.Select(Function(geometry) geometry.OccurrenceInfo.StepSignals).ToList, newGeometries.Select(Function(occurrence As GeometryOccurrenceInfo) occurrence.StepSignals).ToList)
        Dim matched As New HashSet(Of GeometryCad)
        For i As Integer = 0 To newGeometries.Count - 1
            If matchedOldIndexes(i) >= 0 Then
                Dim geometry As GeometryCad = oldAllGeometries(matchedOldIndexes(i))
                geometry.OccurrenceInfo = newGeometries(i)
                matched.Add(geometry)
            Else
                ' Stores this assembly with the occurrence, so the tree-wide pass knows where to
                ' add the part.
                unmatchedNew.Add(Tuple.Create(Me, newGeometries(i)))
            End If
        Next
        For Each geometry As GeometryCad In oldAllGeometries
            If Not matched.Contains(geometry) Then
                Items.Remove(geometry.GeomId)
                unmatchedOld.Add(geometry)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs after a saved STEP root is loaded: it splits the file again and hands each saved part
    ''' its body data without changing the tree. If the file changed before or during the split,
    ''' nothing is attached and the hash is cleared or already differs, so the next ReloadIfChanged
    ''' rebuilds the tree. A failed attachment also clears the hash.
    ''' </summary>
    Private Sub AttachStepBodyData()
        If DetectFileChanges() Then
            Return
        End If
        ' The second change check after this split catches a file modified while it was being
        ' split.
        Dim occurrences As List(Of GeometryOccurrenceInfo) = GetStepOccurrences(Me.AbsolutePathFileName, StepOneItemPerPart, Nothing, ErrorMessage)
        If occurrences IsNot Nothing AndAlso Me.DetectFileChanges Then
            ' Problem: this file has changed in a small way since the last time its triangulation was displayed.
            ' Its body data can't stand alone without its triangulated surface.
            ' Simplest approach is just to discard the body data and abort triangulation until the user explicitly asks for a whole-file reload.
            Me.Hash = Nothing
        ElseIf occurrences IsNot Nothing Then
            If AttachStepBodyDataRecursive(occurrences) = False Then
                Hash = Nothing
            End If
        Else
            Hash = Nothing
        End If
        ' Triangulations are built with a do-nothing invalidation callback; the early return above
        ' skips this step.
        GenerateTriangulations(Sub() Return)
    End Sub
    ''' <summary>
    ''' Pairs saved children with fresh occurrences using MatchUnchanged only, refreshes subassembly
    ''' signals and attaches body data to paired parts. Returns False if any new occurrence is
    ''' unpaired at any depth, or if a level's child counts differ.
    ''' </summary>
    Private Function AttachStepBodyDataRecursive(ByVal occurrences As IEnumerable(Of GeometryOccurrenceInfo)) As Boolean
        Dim result As Boolean = True
        Dim newAssemblies As List(Of GeometryOccurrenceInfo) = (From occurrence As GeometryOccurrenceInfo In occurrences Where occurrence.IsAssembly).ToList
        Dim matchedOldAssemblies As Integer() = StepMatchSignals.MatchUnchanged((From assembly In Me.Assemblies Select assembly.StepSignals).ToList, (From occurrence In newAssemblies Select occurrence.StepSignals).ToList)
        For i As Integer = 0 To newAssemblies.Count - 1
            If matchedOldAssemblies(i) >= 0 Then
                Me.Assemblies(matchedOldAssemblies(i)).StepSignals = newAssemblies(i).StepSignals
                If Not Me.Assemblies(matchedOldAssemblies(i)).AttachStepBodyDataRecursive(newAssemblies(i).SubOccurrences) Then
                    result = False
                End If
            Else
                result = False
            End If
        Next

        Dim newParts As List(Of GeometryOccurrenceInfo) = (From occurrence As GeometryOccurrenceInfo In occurrences Where occurrence.IsAssembly = False).ToList
        Dim oldParts As List(Of GeometryCad) = Items.Values.ToList
        Dim matchedOldParts As Integer() = StepMatchSignals.MatchUnchanged((From part In oldParts Select part.OccurrenceInfo.StepSignals).ToList, (From occurrence In newParts Select occurrence.StepSignals).ToList)
        For i As Integer = 0 To newParts.Count - 1
            If matchedOldParts(i) >= 0 Then
                oldParts(matchedOldParts(i)).AttachStepBodyData(newParts(i))
            Else
                result = False
            End If
        Next

        ' Sanity checks.
        If ((newAssemblies.Count = Me.Assemblies.Count) = False) Or ((newParts.Count = oldParts.Count) = False) Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>Unlink conents of this assembly and subassembies within it.</summary>
    Public Sub UnlinkContents(ByVal modelerModel As ModelData)
        ' Removes model links for this level's GeomIds and then recurses; the items themselves
        ' stay in the tree.
        modelerModel.RemoveGeometryLinks(Function(testGeomId) Items.ContainsKey(testGeomId))
        For Each a As GeometryAssembly In Me.Assemblies
            a.UnlinkContents(modelerModel)
        Next
        Me.ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Builds triangulations for every part in the subtree, this level's parts before those of
    ''' subassemblies.
    ''' </summary>
    Private Sub GenerateTriangulations(ByVal invalidateExploder As DelegateParameterlessSub)
        For Each geometry As GeometryCad In Items.Values
            geometry.GenerateTriangulation(invalidateExploder)
        Next
        For Each assembly As GeometryAssembly In Assemblies
            assembly.GenerateTriangulations(invalidateExploder)
        Next
    End Sub

    ''' <summary>
    ''' Flattens the subtree: this level's parts first, then each subassembly's parts in depth-first
    ''' order.
    ''' </summary>
    Public Function CadGeometries() As List(Of GeometryCad)
        Dim result As New List(Of GeometryCad)
        result.AddRange(Me.Items.Values)
        For Each subAssembly As GeometryAssembly In Me.Assemblies
            result.AddRange(subAssembly.CadGeometries)
        Next
        Return result
    End Function
    Public Sub HighlightAllParts()
        For Each geometry As GeometryCad In CadGeometries()
            geometry.HighlightWholePart()
        Next
    End Sub
    ''' <summary>
    ''' Looks in this level first, then in subassemblies depth-first, keeping the first match;
    ''' returns Nothing if the id is absent everywhere.
    ''' </summary>
    Public Function GetByGeomId(ByVal geomId As Integer) As GeometryCad
        Dim result As GeometryCad = Nothing
        Me.Items.TryGetValue(geomId, result)
        For Each a As GeometryAssembly In Me.Assemblies
            If result Is Nothing Then
                result = a.GetByGeomId(geomId)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' True when any part or subassembly below, or this level itself, has a pending manager change.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each g As GeometryCad In Items.Values
            If g.DoesItNeedToRefreshManager Then
                Return True
            End If
        Next
        For Each a As GeometryAssembly In Assemblies
            If a.DoesItNeedToRefreshManager Then
                Return True
            End If
        Next
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' Writes the element that the XML constructor reads back. All attributes come before any child
    ''' element, as XmlWriter requires. Then follow the name and key or signals for subassemblies,
    ''' the hash, each part with its GeomId, and the nested assembly elements.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal referencePath As String)
        'Write Assembly Information
        Writer.WriteStartElement("assembly")
        ' The filename is stored relative to referencePath and is omitted for STEP subassemblies,
        ' whose path is Nothing.
        If Me.AbsolutePathFileName IsNot Nothing Then
            Writer.WriteAttributeString("filename", "", CommonUtilities.RelativizePath(Me.AbsolutePathFileName, referencePath))
        End If
        If (IsRoot = True) And (_Source = GeometryAssemblySource.Step) Then
            Writer.WriteAttributeString("source", "", "step")
            If StepOneItemPerPart Then
                Writer.WriteAttributeString("bodies", "", "part")
            End If
        End If
        ' expanded is written only when True.
        If ManagerNodeExpanded = True Then
            Writer.WriteAttributeString("expanded", CommonUtilities.BoolToWord(True))
        End If
        If Not IsRoot Then
            Writer.WriteElementString("name", "", OccurrenceName)
            If _Source = GeometryAssemblySource.Renvonix Then
                Writer.WriteElementString("key", "", CommonUtilities.ToHexString(PersistentKey))
            Else
                StepSignals?.WriteLimlFile(Writer)
            End If
        End If

        Hash?.WriteLimlFile(Writer)

        ' Write geometry and subassemblies
        For Each g As Integer In Items.Keys
            Items(g).WriteLimlFile(Writer, g, referencePath)
        Next
        For Each a As GeometryAssembly In Me.Assemblies
            a.WriteLimlFile(Writer, referencePath)
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Builds the tree node for this subtree, adding parts first and then subassemblies, each
    ''' recursively. A hidden assembly gets a different image, the stored ErrorMessage is reported
    ''' on the node, and the saved expanded state is applied.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal geometries As GeometryCollection, ByVal modelermodel As ModelData, ByVal rootAssembly As GeometryAssembly) As TreeNode
        Dim nodeText As String
        If IsRoot Then
            nodeText = Path.GetFileName(Me.AbsolutePathFileName)
        Else
            nodeText = Me.OccurrenceName
        End If
        Dim node As New ManagerCustomTreeNode(nodeText, New GeometryAssemblyOperations(Me, geometries, modelermodel, rootAssembly), ImageIndex.Assembly, "")
        If Not Visible Then
            node.ImageIndex = 89
            node.SelectedImageIndex = 89
        End If
        ' Add geometries to node
        For Each g As GeometryCad In Items.Values
            node.Nodes.Add(g.ManagerTreeNode(geometries, modelermodel, rootAssembly))
        Next
        For Each a As GeometryAssembly In Assemblies
            node.Nodes.Add(a.ManagerTreeNode(geometries, modelermodel, rootAssembly))
        Next
        node.ReportError(Me.ErrorMessage, ErrorSeverity.Fatal)
        If ManagerNodeExpanded Then
            node.Expand()
        End If
        ' Cleared after the rebuild; each recursive call clears its own level, so this level no
        ' longer asks for a rebuild.
        ViewChanges.Manager = False
        Return node
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>Returns number of subassemblies/parts that couldn't be meshed.</summary>
    Public Function GenerateAllMeshes(ByVal GetFreeGeomId As DelegateIntegerFunction, ByVal modelerModel As ModelData, ByVal invalidateExploder As DelegateParameterlessSub) As Integer
        Dim result As Integer = 0
        If IsRoot Then
            ReloadIfChanged(GetFreeGeomId, modelerModel, invalidateExploder)
        End If
        For Each geometry As GeometryCad In Items.Values
            If geometry.GenerateMesh(modelerModel, invalidateExploder) = False Then
                result += 1
            End If
        Next
        For Each assembly As GeometryAssembly In Assemblies
            result += assembly.GenerateAllMeshes(GetFreeGeomId, modelerModel, invalidateExploder)
        Next
        Return result
    End Function

    Public Property AbsolutePath() As String
        Get
            Return AbsolutePathFileName
        End Get
        Set(ByVal value As String)
            ' Relative values are ignored without error, so the stored path stays absolute.
            If Path.IsPathRooted(value) Then
                Me.AbsolutePathFileName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Collects a hit from each part, using that part's own offset, and from each subassembly. It
    ''' then returns the hit whose reported distance value is largest, together with its triangle. A
    ''' hidden assembly yields no hits and returns Nothing, with closestDistance at Single.MinValue
    ''' and triangle unchanged.
    ''' </summary>
    Public Function PickByPoint(ByVal displayInfo As ViewSettings, ByVal X As Single, ByVal Y As Single, ByRef closestDistance As Single, ByVal offsets As DelegateIntegerToVector, Optional ByRef triangle As TriangleIntersection = Nothing) As IGeomEntity
        Dim hits As New Dictionary(Of IGeomEntity, Single)
        Dim triangles As New Dictionary(Of IGeomEntity, TriangleIntersection)
        Dim d As Single
        If Visible Then
            Dim result As IGeomEntity
            Dim triangle1 As TriangleIntersection

            For Each geometry As GeometryCad In Items.Values
                result = geometry.PickByPoint(displayInfo, X, Y, d, offsets(geometry.GeomId), triangle1)
                If result IsNot Nothing Then
                    hits(result) = d
                    triangles(result) = triangle1
                End If
            Next
            Dim triangle2 As TriangleIntersection
            For Each assembly As GeometryAssembly In Assemblies
                result = assembly.PickByPoint(displayInfo, X, Y, d, offsets, triangle2)
                If result IsNot Nothing Then
                    hits(result) = d
                    triangles(result) = triangle2
                End If
            Next
        End If
        Dim hit As IGeomEntity = Nothing
        closestDistance = Single.MinValue
        For Each assembly As IGeomEntity In hits.Keys
            If hits(assembly) > closestDistance Then
                closestDistance = hits(assembly)
                hit = assembly
                triangle = triangles(assembly)
            End If
        Next
        Return hit

    End Function

    ''' <summary>
    ''' Merges the boxes of the whole subtree into one map keyed by GeomId.
    ''' </summary>
    Public Function AxisAlignedBoundingBoxes(ByVal includeInvisible As Boolean) As Dictionary(Of Integer, AxisAlignedBoundingBox)
        Dim result As New Dictionary(Of Integer, AxisAlignedBoundingBox)
        For Each geometry As GeometryCad In Items.Values
            result(geometry.GeomId) = geometry.AxisAlignedBoundingBox(includeInvisible)
        Next
        For Each assembly As GeometryAssembly In Assemblies
            Dim childResult As Dictionary(Of Integer, AxisAlignedBoundingBox) = assembly.AxisAlignedBoundingBoxes(includeInvisible)
            For Each key As Integer In childResult.Keys
                result(key) = childResult(key)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each level passes Visible And parentVisible down, so a hidden assembly passes False to
    ''' everything below it while the children's own flags stay unchanged.
    ''' </summary>
    Public Sub RenderGraphics(ByRef displayInfo As ViewSettings, ByVal slimDXDevice As Device, ByVal detailFactor As Double?, ByVal parentVisible As Boolean, ByVal offsets As DelegateIntegerToVector)
        For Each g As GeometryCad In Items.Values
            g.RenderGraphics(displayInfo, slimDXDevice, detailFactor, Visible And parentVisible, offsets(g.GeomId))
        Next
        For Each a As GeometryAssembly In Assemblies
            a.RenderGraphics(displayInfo, slimDXDevice, detailFactor, Visible And parentVisible, offsets)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when targetGeom is a part at this level or below, or targetAssembly is a
    ''' subassembly at this level or below. Along that path each level keeps visible only the child
    ''' leading to the target; for root → A → part P, A shows only P and the root shows only A. A
    ''' matched targetAssembly is not searched, so its contents keep their flags, and this
    ''' assembly's own flag is left to its parent.
    ''' </summary>
    Public Function HideAllBut(ByVal targetGeom As GeometryCad, ByVal targetAssembly As GeometryAssembly) As Boolean
        Dim containsVisibleGeometry As Boolean = False
        Dim visibleAssembly As GeometryAssembly = Nothing
        For Each g As GeometryCad In Items.Values
            If g Is targetGeom Then
                containsVisibleGeometry = True
            End If
        Next
        For Each a As GeometryAssembly In Assemblies
            If a Is targetAssembly Then
                containsVisibleGeometry = True
                visibleAssembly = a
            ElseIf a.HideAllBut(targetGeom, targetAssembly) Then
                containsVisibleGeometry = True
                visibleAssembly = a
            End If
        Next
        If containsVisibleGeometry Then
            ' Hide all components except visibleItem's ancestors
            For Each g As GeometryCad In Items.Values
                g.Visible = (g Is targetGeom)
            Next
            For Each a As GeometryAssembly In Assemblies
                a.Visible = (a Is visibleAssembly)
            Next
        End If
        Return containsVisibleGeometry
    End Function
    ''' <summary>
    ''' Clears every hidden flag in the subtree, marking each assembly's node for rebuild.
    ''' </summary>
    Public Sub ShowAll()
        Visible = True
        For Each g As GeometryCad In Items.Values
            g.Visible = True
        Next
        For Each a As GeometryAssembly In Assemblies
            a.ShowAll()
        Next
    End Sub
End Class
