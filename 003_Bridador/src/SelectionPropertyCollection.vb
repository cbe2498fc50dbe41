' Holds the ordered set of loads, constraints, solver directives and other selection properties of
' a model, with a name index and an optional active item. Items enter through Add, which enforces
' single-instance types and unique names, and leave through Delete or Clear. Reading a liml file,
' merging another collection and converting old files all funnel through Add. Solving code walks
' the list in insertion order and skips anything suppressed in the active configuration, while
' ManagerTreeNodes and the render methods build the tree and graphics from the same list.
' ViewChanges.Manager is raised by every structural change and cleared only when the Loads and
' Constraints tree is rebuilt.
Imports System.Xml
Imports SlimDX.Direct3D9

Friend Class SelectionPropertyCollection

    ''' <summary>
    ''' Insertion order is the order used for writing files, applying loads and MPCs, rendering and
    ''' the index ranges read back by ReadLimlFileLoadcases, because Add always appends to the end.
    ''' </summary>
    Private _Items As New List(Of ISelectionProperty)
    ''' <summary>
    ''' Only items with a non-empty name are indexed here, so an unnamed item is in _Items but
    ''' cannot be found by GetByName or block another item's name.
    ''' </summary>
    Private ItemsByName As New Dictionary (Of String, ISelectionProperty)
    ''' <summary>
    ''' Set by Activate and cleared by Delete or Clear when the active item goes away; it is the
    ''' only item drawn as active by Render, RenderActive and RotatableVertexBuffers.
    ''' </summary>
    Private ActiveProperty As ISelectionProperty

    ' If any boundary condition is added, the ViewChanges structure is set True, so that the view is updated the next time around. 
    ' It applies to more than just the View
    Private Structure ViewNotificationType
        ''' <summary>
        ''' Raised by Rename, Delete and Clear and lowered by ManagerTreeNodes for the Loads and
        ''' Constraints location, so DoesItNeedToRefreshManager reports a rebuild after any change
        ''' to names or membership.
        ''' </summary>
        Public Manager As Boolean
    End Structure
    ''' <summary>
    ''' Starts True so the first DoesItNeedToRefreshManager call always asks for the tree to be
    ''' built.
    ''' </summary>
    Private ViewChanges As ViewNotificationType = New ViewNotificationType With {
        .Manager = True
    }
    ''' <summary>
    ''' Only exposed through ContainsInitialConditions; DeepCopy carries it over explicitly because
    ''' the copy is made with the parameterless constructor.
    ''' </summary>
    Private _IsInitialConditions As Boolean

    ' The Manager Window holds four top-level treenodes : Loads and Constraints, CCX Directives, Nastran Directives and Radioss directives.
    ' The user can collapse and expand each of the four top-level treenodes. If a user has collapsed (or expanded) a treenode then that information is stored.
    ' Every time the model tree is refreshed (i.e. rebuilt), these treenodes should retain the same state (Expanded/Collapsed) as before.
    Public ManagerNodeExpanded As Boolean
    Public ManagerNodeExpandedCCX As Boolean
    Public ManagerNodeExpandedRadioss As Boolean
    Public ManagerNodeExpandedNastran As Boolean
    ''' <summary>
    ''' All four top-level headings start expanded, so a freshly built tree shows every heading open
    ''' until the user collapses one.
    ''' </summary>
    Public Sub New()
        ManagerNodeExpanded = True
        ManagerNodeExpandedCCX = True
        ManagerNodeExpandedRadioss = True
        ManagerNodeExpandedNastran = True
    End Sub
    ''' <summary>
    ''' Chains to New() first so the expansion flags are set before the initial-conditions flag is
    ''' recorded.
    ''' </summary>
    Public Sub New(ByVal isInitialConditions As Boolean)
        Me.New()
        _IsInitialConditions = isInitialConditions
    End Sub

    ''' <summary>
    ''' Produces an independent collection whose items are each copied through their own DeepCopy,
    ''' so editing the copy leaves this collection unchanged. ActiveProperty is not carried over and
    ''' stays Nothing in the copy.
    ''' </summary>
    Public Function DeepCopy() As SelectionPropertyCollection
        Dim newSPC As New SelectionPropertyCollection
        ' Items are copied in the original order and registered directly in ItemsByName without
        ' going through Rename, so names are kept exactly and ViewChanges is not raised by this
        ' loop.
        For Each oldItem In _Items
            Dim newItem As ISelectionProperty = oldItem.DeepCopy
            newSPC._Items.Add(newItem)
            If Not String.IsNullOrEmpty(newItem.Name) Then
                newSPC.ItemsByName(newItem.Name) = newItem
            End If
        Next
        newSPC.ManagerNodeExpanded = ManagerNodeExpanded
        newSPC.ManagerNodeExpandedCCX = ManagerNodeExpandedCCX
        newSPC.ManagerNodeExpandedRadioss = ManagerNodeExpandedRadioss
        newSPC.ManagerNodeExpandedNastran = ManagerNodeExpandedNastran

        ' ViewChanges is a structure, so this assignment copies the flag value rather than sharing
        ' it between the two collections.
        newSPC.ViewChanges = ViewChanges

        newSPC._IsInitialConditions = _IsInitialConditions
        Return newSPC
    End Function

    ''' <summary>
    ''' Copies every item of another collection into this one, shifting node ids by nodeOffset so
    ''' they refer to the appended nodes. Because Add may rename a group to avoid a clash, the group
    ''' names are remapped in a second pass. For example, incoming group "G" meets an existing "G",
    ''' Add gives the copy a different name, and each copied member whose GroupName is "G" is moved
    ''' to that new name.
    ''' </summary>
    Public Sub MergeFrom(incomingSelectionProperties As SelectionPropertyCollection, nodeOffset As Integer)
        Dim oldGroupToNewGroup As New Dictionary(Of String, String)
        Dim copies As New List(Of ISelectionProperty)
        ' The incoming collection is only read; each item is copied before it is shifted or
        ' renamed, so the source keeps its node ids and names.
        For Each oldItem In incomingSelectionProperties._Items
            Dim newItem As ISelectionProperty = oldItem.DeepCopy
            ' Node-valued properties and constraint equations are the two kinds that carry
            ' explicit node ids, so they are the only ones shifted, matching RemoveNode and
            ' ChangeNodeId below.
            Dim spnv = TryCast(newItem, SelectionPropertyNodeValuesBase)
            If spnv IsNot Nothing Then
                spnv.ShiftAllNodeIds(nodeOffset)
            End If

            Dim spce = TryCast(newItem, spConstraintEquation)
            If spce IsNot Nothing Then
                spce.ShiftAllNodeIds(nodeOffset)
            End If

            ' Add receives newItem by reference; when the type is single-instance and already
            ' present, newItem is replaced by the existing item, which is then the object recorded
            ' in copies.
            Add(newItem)

            ' The mapping is recorded after Add so it holds the final name; it is keyed by the
            ' name the group had in the incoming collection, which is what the members' GroupName
            ' still holds.
            If TypeOf newItem Is spGroup Then
                oldGroupToNewGroup(oldItem.Name) = newItem.Name
            End If
            copies.Add(newItem)
        Next

        ' Done as a separate pass because a member can appear before its group in the incoming
        ' list, and the group's new name is only known once every item has been added.
        For Each copy In copies
            Dim oldName = copy.GroupName
            Dim newName As String = Nothing
            ' Only group names that actually came from the incoming collection are rewritten; a
            ' GroupName that matches no incoming group is left as it was, and existing items of
            ' this collection are never touched.
            If oldName IsNot Nothing AndAlso oldGroupToNewGroup.TryGetValue(oldName, newName) Then
                copy.GroupName = newName
            End If
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _Items.Count
        End Get
    End Property

    ' Manager treenodes need to be updated more often than other state -- Active Condition, etc
    ' For example, some loads cannot be attached to teh ground, others cannot, and we grey these out in the manager.
    Public Function DoesItNeedToRefreshManager() As Boolean
        ' Every item is asked even after one has answered True, so each item's
        ' DoesItNeedToRefreshManager is called on each check; the collection-wide flag is then
        ' ORed in.
        Dim itNeeds As Boolean
        For Each selectionProperty In _Items
            If selectionProperty.DoesItNeedToRefreshManager Then
                itNeeds = True
            End If
        Next
        Return itNeeds Or ViewChanges.Manager

    End Function

    ''' <summary>
    ''' Returns named items in ascending name order followed by unnamed ones in their original
    ''' order. For items Beta, Nothing, Alpha the result is Alpha, Beta, then the unnamed item. Two
    ''' items with the same name make SortedList.Add throw an ArgumentException, so names passed
    ''' here must be distinct.
    ''' </summary>
    Public Shared Function Sort(items As IEnumerable(Of ISelectionProperty)) As List(Of ISelectionProperty)
        '
        ' Sort the treenodes based on their names
        ' 
        Dim ItemsSortedByName As New SortedList(Of String, ISelectionProperty)
        Dim unnamed As New List(Of ISelectionProperty)
        For Each item In items
            ' Only Nothing counts as unnamed; an empty-string name is sorted with the named items.
            If item.Name IsNot Nothing Then
                ItemsSortedByName.Add(item.Name, item)
            Else
                unnamed.Add(item)
            End If
        Next
        ' SortedList.Values enumerates in key order, so copying it here fixes the alphabetical
        ' order before the unnamed items are appended.
        Dim sorted As New List(Of ISelectionProperty)
        For Each item In ItemsSortedByName.Values
            sorted.Add(item)
        Next
        For Each item In unnamed
            sorted.Add(item)
        Next
        Return sorted
    End Function

    ''' <summary>
    ''' Builds the tree nodes for one location of the Manager tree from the items placed there by
    ''' TreeLocation. Items without a group become top-level nodes, and each top-level spGroup
    ''' receives as children the sorted items whose GroupName equals its name. Each item's
    ''' LastTreeNode is updated to the node just built.
    ''' </summary>
    Public Function ManagerTreeNodes(model As ModelData, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, treeLocation As SelectionPropertyTreeLocation) As List(Of TreeNode)
        '
        ' Generate the treenodes underneath the heading "Loads and Constraints"
        ' 
        CommonCode.GraphicsTimer?.BeginSection("SelectionPropertyCollection.MTN")
        ' Every item's component flags are cleared, including items that belong to other tree
        ' locations, before any nodes are built.
        For Each selectionProperty In _Items
            selectionProperty.ComponentsByName.ClearViewChanges_Manager
        Next

        Dim orphans As New List(Of ISelectionProperty)
        Dim groups As New Dictionary(Of String, List(Of ISelectionProperty))
        For Each selectionProperty In _Items
            ' Filtering by location happens before grouping, so a group and its members only nest
            ' when both belong to the requested location.
            If SelectionPropertyCollection.TreeLocation(selectionProperty) <> treeLocation Then
                Continue For
            End If
            Dim groupName = selectionProperty.GroupName
            ' Grouping is one level deep: only items with no GroupName are top level, and a member
            ' is shown only if an spGroup with exactly that name is among the top-level items.
            ' Members of a name that no top-level group carries produce no node.
            If groupName Is Nothing Then
                orphans.Add(selectionProperty)
            Else
                If Not groups.ContainsKey(groupName) Then
                    groups(groupName) = New List(Of ISelectionProperty)
                End If
                groups(groupName).Add(selectionProperty)
            End If
        Next
        ' Sort throws on duplicate names, which relies on Rename keeping registered names unique
        ' within the collection.
        orphans = Sort(orphans)

        For Each groupName In groups.Keys.ToList
            groups(groupName) = Sort(groups(groupName))
        Next

        Dim trueSelectionProperties As New List(Of TreeNode)
        ' The top-level order is the Sort order, with unnamed items last; children of a group
        ' follow the same order within that group.
        For Each sp In orphans
            Dim tn As TreeNode = sp.ManagerTreeNode(Me, allowTimeDependence, namedSelections, model)
            sp.LastTreeNode = tn
            ' Children are created with the same arguments as their group so that every node
            ' reflects the same model and time-dependence setting.
            If TypeOf sp Is spGroup Then
                If groups.ContainsKey(sp.Name) Then
                    For Each innerSp In groups(sp.Name)
                        Dim g = innerSp.ManagerTreeNode(Me, allowTimeDependence, namedSelections, model)
                        innerSp.LastTreeNode = g
                        tn.Nodes.Add(g)
                    Next
                End If
            End If
            trueSelectionProperties.Add(tn)
        Next
        ' Only the Loads and Constraints rebuild clears the pending flag, so building the CCX,
        ' Radioss or Nastran sections alone leaves DoesItNeedToRefreshManager returning True.
        If treeLocation = SelectionPropertyTreeLocation.LoadsAndConstraints Then
            ' Manager treenodes need to be updated more often than other state -- Active Condition, etc
            ' For example, some loads cannot be attached to teh ground, others cannot, and we grey these out in the manager.
            ViewChanges.Manager = False
        End If
        CommonCode.GraphicsTimer?.EndSection()
        Return trueSelectionProperties
    End Function

    ''' <summary>
    ''' Decides where an item appears in the Manager tree purely from its runtime type; any type not
    ''' listed here falls to Loads and Constraints.
    ''' </summary>
    Public Shared Function TreeLocation(selectionProperty As ISelectionProperty) As SelectionPropertyTreeLocation
        ' The non-short-circuit Or means every TypeOf test in a branch is evaluated, which has no
        ' side effects here but means the order of the branches, not of the tests, decides the
        ' result.
        If TypeOf selectionProperty Is spCCXModifyKeyword Or _
            TypeOf selectionProperty Is spCCXCustomStepContents Or TypeOf selectionProperty Is spCCXCustomModelDefinition Or _
            TypeOf selectionProperty Is spCCXCustomElementType Or TypeOf selectionProperty Is spCCXDontGenerateStep Or _
            TypeOf selectionProperty Is spCCXNoExtraContactStep Then
            Return SelectionPropertyTreeLocation.CCX
        ElseIf TypeOf selectionProperty Is spRadiossCustomModelDefinition Or _
            TypeOf selectionProperty Is spRadiossCustomEngineInput Or TypeOf selectionProperty Is spRadiossModifyStarterKeyword Then
            Return SelectionPropertyTreeLocation.Radioss
        ElseIf TypeOf selectionProperty Is spNastranCustomCaseControl Or _
            TypeOf selectionProperty Is spNastranCustomBulkData Or TypeOf selectionProperty Is spNastranModifyBulkDataEntry Then
            Return SelectionPropertyTreeLocation.Nastran
        ElseIf TypeOf selectionProperty Is spComment Then
            Return SelectionPropertyTreeLocation.RootTop
        ElseIf TypeOf selectionProperty Is ExportOnSolve Then
            Return SelectionPropertyTreeLocation.Root
        Else
            Return SelectionPropertyTreeLocation.LoadsAndConstraints
        End If
    End Function

    ''' <summary>
    ''' Removes an item and, if it is an spGroup, every item whose GroupName equals the group's
    ''' name. Only direct members are collected, so items belonging to a group that is itself a
    ''' member are not removed.
    ''' </summary>
    Public Sub Delete(selectionProperty As ISelectionProperty, namedSelections As NamedSelectionCollection) 

        Dim toDelete As New List(Of ISelectionProperty)
        toDelete.Add(selectionProperty)

        ' If the object is a group object then the group properties object is also deleted
        ' and all property objects in the group are deleted with it
        '
        If TypeOf selectionProperty Is spGroup Then
            ' Members are collected into toDelete first because _Items cannot be modified while
            ' the For Each is enumerating it.
            For Each otherSP In _Items
                If otherSP.GroupName = selectionProperty.Name Then
                    toDelete.Add(otherSP)
                End If
            Next
        End If

        ' Each item is told it is being deleted before it is taken out of the list, so it can
        ' still reach namedSelections while it is part of the collection.
        For Each sp In toDelete
            sp.BeingDeleted(namedSelections)
            If ActiveProperty Is sp Then
                ActiveProperty = Nothing
            End If
            ' The name index is updated alongside the list so the freed name can be reused by a
            ' later Add or Rename.
            _Items.Remove(sp)
            If Not String.IsNullOrEmpty(sp.Name) Then
                ItemsByName.Remove(sp.Name)
            End If
        Next
        ViewChanges.Manager = True ' The model tree has to be updated
    End Sub

    ''' <summary>
    ''' Empties the collection and drops the active item, then raises the Manager flag so the tree
    ''' is rebuilt empty.
    ''' </summary>
    Public Sub Clear()
        ActiveProperty = Nothing
        _Items.Clear()
        ItemsByName.Clear
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Appends an item under a unique name and returns True, or returns False without adding
    ''' anything. newSP is passed by reference: when its type is single-instance and an item of that
    ''' exact type already exists, newSP is replaced by the existing item so the caller continues
    ''' with it. For example, adding a second item of a unique type returns False and hands back the
    ''' one already in the list.
    ''' </summary>
    Public Function Add(ByRef newSP As ISelectionProperty, Optional preferredName As String = Nothing) As Boolean 
        '
        ' Check whether the object being added is duplicated, or already exists (e.g. if it is a fixed support)
        '
        Dim ok As Boolean = True
        ' The comparison uses the exact runtime type, so a derived type is not treated as the same
        ' as its base. If several items of that type are present, the last one found is returned.
        If newSP.IsUnique Then
            For Each sp In _Items
                If sp.GetType Is newSP.GetType Then
                    newSP = sp
                    ok = False
                End If
            Next
        End If

        ' When no preferredName is given, the item's own name is the candidate. An empty string is
        ' a real value here: ReadLimlFile passes "" for a missing name attribute, and Rename then
        ' leaves a non-group item unnamed.
        If ok Then
            '
            ' Ensure that its name is unique
            ' 
            If preferredName Is Nothing Then
                preferredName = newSP.Name
            End If
            ' existing is False because the item is not yet in the collection, so there is no old
            ' name to drop from ItemsByName.
            Rename(newSP, preferredName, False)
            _Items.Add(newSP)
            Return True ' true means we added a new sp
        Else
            Return False
        End If
    End Function

    Public Function IsEmpty() As Boolean
        Return _Items.Count = 0
    End Function

    ''' <summary>
    ''' Writes each item in list order; ReadLimlFile rebuilds them in the same element order when
    ''' the file is read back.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter)
        For Each selectionProperty In _Items
            selectionProperty.WriteLimlFile(Writer)
        Next
    End Sub

    ''' <summary>
    ''' Reads the children of the current element, creating one selection property per recognised
    ''' element name and adding it under the stored name. Unrecognised names are skipped. After the
    ''' main loop it converts older file content: a separate node temperature element, version 3
    ''' fixed supports with their rotation constraints, and, for eigenvalue models from format 13 or
    ''' earlier, a stress stiffening group.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, model As ModelData, configurations As IConfigurationCollection, fileFormatVersion As Integer)
        ' The navigator is moved into the children and moved back to the parent afterwards, so the
        ' later MoveToChild calls search from the same element the caller passed in.
        If xpiter.Current.MoveToFirstChild Then
            Do
                Dim sp As ISelectionProperty = Nothing
                ' Elements named "node" are skipped on purpose; sp stays Nothing so nothing is
                ' added for them.
                If xpiter.Current.Name = "node" Then
                    sp = Nothing ' this is an esoteric type used by selection properties
                ElseIf xpiter.Current.Name = spForce.TypeName Then
                    sp = New spForce(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spFixedSupport.TypeName Then
                    sp = New spFixedSupport(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spPinnedSupport.TypeName Then
                    sp = New spPinnedSupport(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spFrictionlessSupport.TypeName Then
                    sp = New spFrictionlessSupport(xpiter, namedSelections, configurations, fileFormatVersion, model)
                ElseIf xpiter.Current.Name = spElasticSupport.TypeName Then
                    sp = New spElasticSupport(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spCompressionOnlySupport.TypeName Then
                    sp = New spCompressionOnlySupport(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spSymmetry.TypeName Then
                    sp = New spSymmetry(xpiter, namedSelections, configurations, model)
                ElseIf xpiter.Current.Name = spDisplacement.TypeName Then
                    sp = New spDisplacement(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spNodeRotation.TypeName Then
                    sp = New spNodeRotation(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spVelocity.TypeName Then
                    sp = New spVelocity(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = "contact" Then
                    sp = New spContact(xpiter, namedSelections, configurations, spContact.OldContactType.BondedContact, fileFormatVersion)
                ElseIf xpiter.Current.Name = "ccxcontact" Then
                    sp = New spContact(xpiter, namedSelections, configurations, spContact.OldContactType.Contact, fileFormatVersion)
                ElseIf xpiter.Current.Name = "thermalcontactconductance" Then
                    sp = New spContact(xpiter, namedSelections, configurations, spContact.OldContactType.ThermalContactConductance, fileFormatVersion)
                ElseIf xpiter.Current.Name = spContact.TypeName Then
                    sp = New spContact(xpiter, namedSelections, configurations, spContact.OldContactType.None, fileFormatVersion)
                ElseIf xpiter.Current.Name = spNodeSurfaceCoupling.TypeName Then
                    sp = New spNodeSurfaceCoupling(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spPretensionSection.TypeName Then
                    sp = New spPretensionSection(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spFlexibleJoint.TypeName Then
                    sp = New spFlexibleJoint(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spPressure.TypeName Then
                    ' A child element "x" identifies the older pressure layout; the navigator is
                    ' moved back before construction so the spTraction constructor sees the
                    ' pressure element itself.
                    If xpiter.Current.MoveToChild("x", "") Then ' If this is Bridador 1 version pressure XYZ file
                        xpiter.Current.MoveToParent()
                        sp = New spTraction(xpiter, namedSelections, configurations)
                        CommonCode.FileReadError("Pressure XYZ has been converted to " & spTraction.DefaultNameShared & " which behaves the same.")
                    Else ' For Bridador 2 and onwards version
                        sp = New spPressure(xpiter, namedSelections, configurations, fileFormatVersion)
                    End If
                ElseIf xpiter.Current.Name = spTraction.TypeName Then
                    sp = New spTraction(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spMoment.TypeName Then
                    sp = New spMoment(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spLinePressure.TypeName Then
                    sp = New spLinePressure(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spHydrostaticPressure.TypeName Then
                    ' The flag is True for file format 6 and earlier, so the constructor can read
                    ' the older hydrostatic layout.
                    sp = New spHydrostaticPressure(xpiter, namedSelections, configurations, fileFormatVersion<=6)
                ElseIf xpiter.Current.Name = spMass.TypeName Then
                    sp = New spMass(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spRotationalInertia.TypeName Then
                    sp = New spRotationalInertia(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spTemperature.TypeName Then
                    sp = New spTemperature(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spNodeTemperature.TypeName Then
                    sp = New spNodeTemperature(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spThermalStress.TypeName Then
                    sp = New spThermalStress(xpiter, configurations)
                ElseIf xpiter.Current.Name = spHeatFlow.TypeName Then
                    sp = New spHeatFlow(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spHeatFlux.TypeName Then
                    sp = New spHeatFlux(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spHeatGeneration.TypeName Then
                    sp = New spHeatGeneration(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spNodeHeatGeneration.TypeName Then
                    sp = New spNodeHeatGeneration(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spFluidPressure.TypeName Then
                    sp = New spFluidPressure(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spElectricPotential.TypeName Then
                    sp = New spElectricPotential(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spCharge.TypeName Then
                    sp = New spCharge(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spCurrent.TypeName Then
                    sp = New spCurrent(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spConvection.TypeName Then
                    sp = New spConvection(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spRadiation.TypeName Then
                    sp = New spRadiation(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spRobin.TypeName Then
                    sp = New spRobin(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spCyclicSymmetry.TypeName Then
                    sp = New spCyclicSymmetry(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spConstraintEquation.TypeName Then
                    sp = New spConstraintEquation(xpiter, configurations)
                ElseIf xpiter.Current.Name = spRayleighDamping.TypeName Then
                    sp = New spRayleighDamping(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spGravity.TypeName Then
                    sp = New spGravity(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCentrifugal.TypeName Then
                    sp = New spCentrifugal(xpiter, configurations)
                ElseIf xpiter.Current.Name = spMassFlowRate.TypeName Then
                    sp = New spMassFlowRate(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spForcedConvection.TypeName Then
                    sp = New spForcedConvection(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spImpedance.TypeName Then
                    sp = New spImpedance(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = "ccxdontgenerate" Then
                    CommonCode.FileReadError("Don't generate keyword is no longer available. It will be converted to Modify keyword which includes the same functionality.")
                    sp = New spCCXModifyKeyword(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCCXModifyKeyword.TypeName Then
                    sp = New spCCXModifyKeyword(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCCXCustomStepContents.TypeName Then
                    sp = New spCCXCustomStepContents(xpiter, configurations, fileFormatVersion) 
                    ' The warning is shown for formats 8 and 9 regardless of the attribute, and
                    ' for other formats only when the beforenodefile attribute is set.
                    If fileFormatVersion = 8 Or fileFormatVersion = 9 Or CommonUtilities.WordToBool(xpiter.Current.GetAttribute("beforenodefile", "")) Then
                        CommonCode.FileReadError(CommonUtilities.Capitalize(spCCXCustomStepContents.DefaultNameShared) & " is defined to be inserted before *NODE FILE but will inserted before *END STEP instead.")
                    End If
                ElseIf xpiter.Current.Name = spCCXCustomModelDefinition.TypeName Then
                    sp = New spCCXCustomModelDefinition(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCCXDontGenerateStep.TypeName Then
                    sp = New spCCXDontGenerateStep(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCCXNoExtraContactStep.TypeName Then
                    sp = New spCCXNoExtraContactStep(xpiter, configurations)
                ElseIf xpiter.Current.Name = spCCXCustomElementType.TypeName Then
                    sp = New spCCXCustomElementType(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spElementOffset.TypeName Then
                    sp = New spElementOffset(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spElementOrientation.TypeName Then
                    sp = New spElementOrientation(xpiter, namedSelections, configurations)
                ElseIf xpiter.Current.Name = spSaveOnSolve.TypeNameShared Then
                    sp = New spSaveOnSolve(xpiter, configurations)
                ElseIf xpiter.Current.Name = spExportStiffnessMatrix.TypeNameShared Then
                    sp = New spExportStiffnessMatrix(xpiter, configurations)
                ElseIf xpiter.Current.Name = spExportMassMatrix.TypeNameShared Then
                    sp = New spExportMassMatrix(xpiter, configurations)
                ElseIf xpiter.Current.Name = spExportLoadVector.TypeNameShared Then
                    sp = New spExportLoadVector(xpiter, configurations)
                ElseIf xpiter.Current.Name = spExportDofOrdering.TypeNameShared Then
                    sp = New spExportDofOrdering(xpiter, configurations)
                ElseIf xpiter.Current.Name = spGroup.TypeName Then
                    sp = New spGroup(xpiter, configurations)
                ElseIf xpiter.Current.Name = spRadiossCustomModelDefinition.TypeName Then
                    sp = New spRadiossCustomModelDefinition(xpiter, configurations)
                ElseIf xpiter.Current.Name = spRadiossCustomEngineInput.TypeName Then
                    sp = New spRadiossCustomEngineInput(xpiter, configurations)
                ElseIf xpiter.Current.Name = spRadiossModifyStarterKeyword.TypeName Then
                    sp = New spRadiossModifyStarterKeyword(xpiter, configurations)
                ElseIf xpiter.Current.Name = spNastranCustomCaseControl.TypeName Then
                    sp = New spNastranCustomCaseControl(xpiter, configurations)
                ElseIf xpiter.Current.Name = spNastranCustomBulkData.TypeName Then
                    sp = New spNastranCustomBulkData(xpiter, configurations)
                ElseIf xpiter.Current.Name = spNastranModifyBulkDataEntry.TypeName Then
                    sp = New spNastranModifyBulkDataEntry(xpiter, configurations)
                ElseIf xpiter.Current.Name = spComment.TypeName Then
                    sp = New spComment(xpiter, configurations)
                End If
                ' Every recognised element gets the same common handling below: version flag,
                ' group, suppression states and load components, then Add.
                If sp IsNot Nothing Then
                    ' Note that the file may be out of date: 
                    '   FromV4or5: one of the relatively few objects with time dependences that converted correctly to a spec that the updated code can handle
                    '              internally it uses loads/LoadCollection which converts updated files to use spTimeFunctions
                    sp.FromV4or5 = fileFormatVersion = 4 Or fileFormatVersion = 5

                    ' GetAttribute returns an empty string when the attribute is absent, so both
                    ' name and group are "" rather than Nothing for elements that lack them.
                    Dim name As String = xpiter.Current.GetAttribute("name", "")
                    Dim group As String = xpiter.Current.GetAttribute("group", "")
                    sp.GroupName = group

                    ' Suppression states are read before the components so the item is fully
                    ' configured by the time Add places it in the collection.
                    sp.ReadSuppressedStates(xpiter)
                    Dim components As LoadComponentsByName = sp.ComponentsByName
                    ' Only labels the item already defines are looked up; a component missing from
                    ' the file returns Nothing and the item keeps its constructed default.
                    For Each label In components.Labels()
                        Dim loadComponent = CommonCode.ReadLoadComponent(components.Quantity(label), xpiter, label)
                        If loadComponent IsNot Nothing Then
                            components(label) = loadComponent
                        End If
                    Next
                    ' Items are added in file order, so a group written after its members is still
                    ' matched later by name in ManagerTreeNodes.
                    Add(sp, name) ' Note: Add() will change name if there is a conflict
                End If

            Loop While xpiter.Current.MoveToNext(XPath.XPathNodeType.Element)
            ' Returns the navigator to the element that was current on entry, which the following
            ' conversion steps depend on.
            xpiter.Current.MoveToParent
        End If ' /LoadsAndConstraints

        Dim nt As ISelectionProperty
        ' The check only looks for the child; the navigator is moved back so the spNodeTemperature
        ' constructor reads from the parent element, and the result goes through Add like any
        ' other item.
        If xpiter.Current.MoveToChild("nodetemperature", "") Then
            xpiter.Current.MoveToParent
            nt = New spNodeTemperature(xpiter, namedSelections, configurations)
            Add(nt)
        End If

        ' Convert V3 fixedsupport
        If xpiter.Current.MoveToChild("fix", "") Then
            ' Each legacy "fix" element becomes a fixed support that keeps its suppressed
            ' attribute, followed by rotation constraints derived from its faces.
            Do
                Dim fs As ISelectionProperty
                fs = New spFixedSupport(xpiter, namedSelections, configurations)
                ' An empty or missing suppressed attribute is passed to WordToBool as it stands.
                fs.SuppressedSelf(False) = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("suppressed", ""))
                Add(fs)
                ' Called after Add, so the rotation items it creates follow the fixed support in
                ' list order and can copy its suppressed state.
                ConvertVersion123FixedSupport(model, fs, namedSelections)
            Loop While xpiter.Current.MoveToNext("fix", "")
            xpiter.Current.MoveToParent()
        End If

        ' Older versions of ccx would automatically apply stress stiffening when loads were present.
        ' Now stress stiffening is switched off by default and must be explicitly turned on.
        If fileFormatVersion <= 13 AndAlso model.AnalysisType = AnalysisTypeType.Eigen3D Then
            ' The group's suppression states take the place of the old stress stiffening switch: a
            ' stored switch is read as is, otherwise the group is suppressed in every
            ' configuration.
            Dim stressStiffening = New ConfigurationSuppressStates(configurations)
            Dim ssRead As Boolean = False
            If xpiter.Current.MoveToChild("stressstiffening", "") Then
                stressStiffening.ReadLimlFile(xpiter)
                xpiter.Current.MoveToParent()
                ssRead = True
            Else
                ' Older versions of ccx would automatically apply stress stiffening when loads were present.
                ' If a user didn't have stress stiffening explicitly specified then the loads need to be suppressed.
                stressStiffening.SuppressedInAll = True
            End If

            ' Every load already read, from any of the earlier steps, that qualifies for stress
            ' stiffening is collected so it can be put under the new group.
            Dim stressStiffeningLoads = New List(Of ISelectionProperty)
            For Each loadSP In _Items
                If ModelDataBase.IsLoadForStressStiffening(loadSP) Then
                    stressStiffeningLoads.Add(loadSP)
                End If
            Next
            ' No group is created when there are no qualifying loads, so the suppression states
            ' read above are then not kept anywhere.
            If stressStiffeningLoads.Count > 0 Then
                Dim ssg = New spGroup(stressStiffening, 0)
                Dim ssgsp As ISelectionProperty = ssg
                ' Add takes its item by reference as ISelectionProperty, so the group is passed
                ' through ssgsp and cast back afterwards to get whatever object Add settled on.
                Add(ssgsp, "Stress stiffening loads")
                ssg = DirectCast(ssgsp, spGroup)
                ' Members are assigned after Add because Add may have changed the preferred name
                ' to avoid a clash; any earlier GroupName of these loads is replaced.
                For Each sl In stressStiffeningLoads
                    sl.GroupName = ssg.Name
                Next
            End If

            ' The warning is raised when qualifying loads were found or a switch was stored, and
            ' never for solution models.
            If (stressStiffeningLoads.Count > 0 Or ssRead) And Not model.IsSolution Then
                CommonCode.FileReadError("Stress stiffening is now automatically applied when loads are present.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Node-valued properties and constraint equations are the item kinds that hold node ids, so
    ''' only they are told about the removed node; suppressed items are included.
    ''' </summary>
    Public Sub RemoveNode(NID As Integer)
        For Each spnv In AllItems(Of SelectionPropertyNodeValuesBase)()
            spnv.RemoveNode(NID)
        Next
        ' Constraint equations are handled in a second pass over the list because they are not
        ' node-valued properties but still reference nodes directly.
        For Each spce In AllItems(Of spConstraintEquation)()
            spce.RemoveNode(NID)
        Next
    End Sub

    Public Sub ChangeNodeId(origNodeId As Integer, newNodeId As Integer)
        For Each spnv In AllItems(Of SelectionPropertyNodeValuesBase)()
            spnv.ChangeNodeId(origNodeId, newNodeId)
        Next
        For Each spce In AllItems(Of spConstraintEquation)()
            spce.ChangeNodeId(origNodeId, newNodeId)
        Next
    End Sub

    ''' <summary>
    ''' Only node-valued properties are told about the duplicate; constraint equations are left
    ''' referring to the original node id.
    ''' </summary>
    Public Sub DuplicateNode(origNodeId As Integer, newNodeId As integer)
        For Each spnv In AllItems(Of SelectionPropertyNodeValuesBase)()
            spnv.DuplicateNode(origNodeId, newNodeId)
        Next

    End Sub

    ''' <summary>
    ''' Converts old load-case blocks into configurations: each load case's items are read with
    ''' ReadLimlFile and then suppressed in every configuration whose name differs from the load
    ''' case name. Solution models skip the conversion entirely, and anything other than a
    ''' ConfigurationCollection raises an exception.
    ''' </summary>
    Public Sub ReadLimlFileLoadcases(xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, model As ModelData, configurations As IConfigurationCollection, fileFormatVersion As Integer)

        If Not model.IsSolution Then

            Dim cc As ConfigurationCollection
            ' The concrete collection is needed for its Configurations list and
            ' SetActiveConfiguration, which the interface parameter does not offer here.
            If TypeOf configurations Is ConfigurationCollection Then
                cc = DirectCast(configurations, ConfigurationCollection)
            Else
                Throw New Exception("E068923")
            End If

            ' Read liml and convert into selection properties by config
            ' The suppressed state of each condition is set based on 
            If xpiter.Current.MoveToChild("loadcase", "") Then
                CommonCode.FileReadError("Load cases are no longer available. They will be converted to configurations which provide similar functionality.")

                Do
                    ' The load case name is read before ReadLimlFile moves the navigator into the
                    ' load case's children.
                    Dim lastName = xpiter.Current.GetAttribute("name", "")

                    ' Add always appends to _Items, so the items read for this load case occupy
                    ' the indices from the count before to the count after. For example, 3 items
                    ' before and 5 after means indices 3 and 4; a rejected single-instance item
                    ' does not increase the count and is not touched.
                    Dim lastNewSelectionProperty As Integer = _Items.Count
                    ReadLimlFile(xpiter, namedSelections, model, configurations, fileFormatVersion)
                    Dim nextNewSelectionProperty As Integer = _Items.Count
                    For newSP = lastNewSelectionProperty To nextNewSelectionProperty - 1
                        ' Set each config suppressed in all other load cases
                        For Each config In cc.Configurations
                            ' Only a configuration with exactly the load case's name keeps the new
                            ' items unsuppressed.
                            If config.Name <> lastName Then
                                ' The configuration is made active before each assignment, so the
                                ' suppression is recorded while that configuration is active. The
                                ' last configuration set in the loop remains active afterwards.
                                cc.SetActiveConfiguration(config)
                                _Items(newSP).SuppressedSelf(False) = True
                            End If
                        Next
                    Next

                Loop While xpiter.Current.MoveToNext("loadcase", "")
                xpiter.Current.MoveToParent()
            End If
        End If
    End Sub

    ' Based on the fixed support specified, generated a rotation z and eachadjacent connected to the face likely to rotate but that don;t have a constraint on rotation
    '
    Private Sub ConvertVersion123FixedSupport(model As ModelData, newFixedSupport As ISelectionProperty, namedSelections As NamedSelectionCollection)

        ' The dictionaries here are used as sets of node ids; the stored value 0 has no meaning.
        Dim nodeOrientations As New Dictionary(Of Integer, Integer)
        For Each af As AFace In model.NamedSelections.FacesInSelection(DirectCast(newFixedSupport, SelectionPropertyBaseWithNamedSelection).GetNamedSelection)
            Dim f As FaceWrapper = model.Element(af.ElemID).Face(af.FaceID)
            If Not f.Element.Dofs.Contains(PointLoad.PointLoadType.RotZ) Then
                ' Nodes are collected from faces of elements without a RotZ degree of freedom;
                ' NodeId is indexed from 1 to NumFaceNodes.
                For j As Integer = 1 To f.NumFaceNodes
                    nodeOrientations(f.NodeId(j)) = 0
                Next
            End If
        Next

        ' A second pass removes any node that also lies on a face of an element with RotZ, since
        ' those nodes are already held in rotation by the fixed support.
        For Each af As AFace In model.NamedSelections.FacesInSelection(DirectCast(newFixedSupport, SelectionPropertyBaseWithNamedSelection).GetNamedSelection)
            Dim f As FaceWrapper = model.Element(af.ElemID).Face(af.FaceID)
            If f.Element.Dofs.Contains(PointLoad.PointLoadType.RotZ) Then
                For j As Integer = 1 To f.NumFaceNodes
                    nodeOrientations.Remove(f.NodeId(j))
                Next
            End If
        Next

        ' Of the remaining nodes, one is kept only if some element connected to it carries RotZ; a
        ' node attached only to elements without rotations gets no rotation constraint.
        Dim newNodeOrientations As New Dictionary(Of Integer, Integer)
        For Each nodeId In nodeOrientations.Keys
            For Each enl In model.Mesh.ElementsConnectedToNode(nodeId)
                If model.Element(enl).Dofs.Contains(PointLoad.PointLoadType.RotZ) Then
                    newNodeOrientations(nodeId) = 0
                End If
            Next
        Next

        ' Constraint equations of the model are applied to a scratch MpcCombiner only to find
        ' which degrees of freedom they use; nothing from it is kept.
        Dim rccd As New MpcCombiner
        Dim poses As List(Of ElementPose) = model.ElementPoses
        For Each sp As spConstraintEquation In model.SelectionProperties.UnsuppressedItems(Of spConstraintEquation)()
            sp.ApplyMpcs(model, rccd, poses)
        Next

        ' A remaining node whose rotation appears in any constraint equation is also constrained,
        ' even if none of its connected elements carries RotZ. For example, node 7 on a face of an
        ' element without rotations, not connected to any rotational element but used by an
        ' equation on RotY, is added here.
        For Each dofId In rccd.GetDofs()
            If dofId.Dof = PointLoad.PointLoadType.RotX Or dofId.Dof = PointLoad.PointLoadType.RotY Or dofId.Dof = PointLoad.PointLoadType.RotZ Then
                If nodeOrientations.ContainsKey(dofId.NodeId) Then
                    newNodeOrientations(dofId.NodeId) = 0
                End If
            End If
        Next

        ' Nothing is created when no node qualifies. Each new rotation item gets its own node
        ' selection from FixedSupportNewSelection, all holding the same node ids.
        If newNodeOrientations.Count > 0 Then
            Dim newSP As ISelectionProperty
            ' 2D models get only the Z rotation constraint; 3D models get X, Y and Z, each with a
            ' zero value.
            If model.Is3D Then
                newSP = New spNodeRotation(FixedSupportNewSelection(model, namedSelections, newNodeOrientations.Keys), VectorDouble.UnitAxis(AxisType.X), 0R, model.Configurations)
                ' Each new item copies the suppressed state of the fixed support it came from.
                newSP.SuppressedSelf(False) = newFixedSupport.SuppressedSomehow(Me)
                Add(newSP)

                newSP = New spNodeRotation(FixedSupportNewSelection(model, namedSelections, newNodeOrientations.Keys), VectorDouble.UnitAxis(AxisType.Y), 0R, model.Configurations)
                newSP.SuppressedSelf(False) = newFixedSupport.SuppressedSomehow(Me)
                Add(newSP)
            End If
            newSP = New spNodeRotation(FixedSupportNewSelection(model, namedSelections, newNodeOrientations.Keys), VectorDouble.UnitAxis(AxisType.Z), 0R, model.Configurations)
            newSP.SuppressedSelf(False) = newFixedSupport.SuppressedSomehow(Me)
            Add(newSP)
        End If
    End Sub

    ''' <summary>
    ''' Creates a new node selection holding the given node ids and registers it in namedSelections
    ''' under the default node rotation name through SetDirect. Each call creates a separate
    ''' selection.
    ''' </summary>
    Private Function FixedSupportNewSelection(model As ModelData, namedSelections As NamedSelectionCollection, nodeIds As IEnumerable(Of Integer)) As INamedSelection
        ' The selection is created with an empty name; the name it ends up known by comes from the
        ' SetDirect call.
        Dim ns As INamedSelection = model.NamedSelections.AddNodeSelection("", False)
        namedSelections.SetDirect(spNodeRotation.DefaultNameShared, ns)
        For Each nodeId In nodeIds
            ns.Add(nodeId)
        Next
        Return ns
    End Function

    ' Apply stiffness, mass and damping to model equations
    Public Sub ApplyMatrices(model As ModelData, stiffnessMatrix As ILoadable, massMatrix As ILoadable, dampingMatrix As ILoadable, poses As List(Of ElementPose))
        ' Items are visited in list order and suppressed ones skipped; each item adds its own
        ' stiffness, mass or damping contribution to the matrices passed in.
        For Each selectionProperty In _Items
            If Not selectionProperty.SuppressedSomehow(Me) Then
                selectionProperty.ApplyMatrices(model, stiffnessMatrix, massMatrix, dampingMatrix, poses)
            End If
        Next
    End Sub

    ''' <summary>
    ''' For calculating the default element temperaature (as required).
    ''' </summary>
    Public Function NodesWithTemperatures(model As ModelData, poses As List(Of ElementPose)) As Dictionary(Of Integer, Boolean)
        ' Node ids are used as keys, so a node listed by several temperature items appears once;
        ' the Boolean value is always True.
        Dim ans As New Dictionary(Of Integer, Boolean)
        For Each sp In UnsuppressedItems()
            Dim ta = TryCast(sp, spTemperature)
            If ta IsNot Nothing Then
                For Each nap In ta.NodesAndPositionsToUse(model, poses)
                    ans(nap.NodeId) = True
                Next
                ' Continue For keeps an spTemperature from also being tested as an
                ' spNodeTemperature.
                Continue For
            End If

            Dim nt = TryCast(sp, spNodeTemperature)
            If nt IsNot Nothing Then
                ' Nodes are limited by model.NumNodes, so only node ids that exist in the model
                ' are included.
                For Each nodeId In nt.NodeListExisting(model.NumNodes)
                    ans(nodeId) = True
                Next
            End If
        Next
        Return ans
    End Function

    Public Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))

        ' Every unsuppressed item contributes its loads in list order to the same equations
        ' object.
        For Each selectionProperty In _Items
            If Not selectionProperty.SuppressedSomehow(Me) Then
                ' SuppressedSomehow for all load cases means suppressed in the active one. The active load case will not be considered in this loop
                selectionProperty.ApplyLoads(model, equations, nodalTemperatures, displacements, poses)
            End If
        Next
    End Sub

    Public Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
        ' Displacements are passed on only for nonlinear 3D analyses; every other analysis type
        ' gives the items Nothing instead.
        For Each selectionProperty In _Items
            If Not selectionProperty.SuppressedSomehow(Me) Then
                ' SuppressedSomehow for all load cases means suppressed in the active one. The active load case will not be considered in this loop
                If model.AnalysisType = AnalysisTypeType.Nonlinear3D Then
                    selectionProperty.ApplyLoadsAtTime(model, equations, time, nodalTemperatures, displacements, poses)
                Else
                    selectionProperty.ApplyLoadsAtTime(model, equations, time, nodalTemperatures, Nothing, poses)
                End If
            End If
        Next
    End Sub

    ' Calculations for various forms of distributed loads require the undeformed shape to be known.
    '
    Public Function BeamLoadCorrections(model As ModelData, time As Double?, poses As List(Of ElementPose)) As Dictionary(Of Integer, Double())
        Dim ans As Dictionary(Of Integer, Double())
        ans = Nothing ' Removed this functionality due to memory usage

        Return ans
    End Function

    ''' <summary>
    ''' Every item is told, suppressed or not, so none keeps a reference to the deleted selection.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        For Each sp In _Items
            sp.NamedSelectionWasDeleted(deletedNamedSelection)
        Next
    End Sub

    ''' <summary>
    ''' Returns True only for an item of type T that is not suppressed; a suppressed item of that
    ''' type counts as absent.
    ''' </summary>
    Public Function HasType(Of T As ISelectionProperty)() As Boolean
        For Each sp In _Items
            If TypeOf sp Is T AndAlso Not sp.SuppressedSomehow(Me) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns a new list, so the caller can Add or Delete items while looping over the result
    ''' without disturbing the enumeration.
    ''' </summary>
    Public Function UnsuppressedItems() As IEnumerable(Of ISelectionProperty)
        Dim uns As New List(Of ISelectionProperty)
        For Each sp In _Items
            If Not sp.SuppressedSomehow(Me) Then uns.Add(sp)
        Next
        Return uns
    End Function

    ''' <summary>
    ''' Both conditions are checked before the cast, so DirectCast is only reached for items that
    ''' are of type T.
    ''' </summary>
    Public Function UnsuppressedItems(Of T As ISelectionProperty)() As List(Of T)
        Dim ilist As New List(Of T)
        For Each sp In _Items
            If Not sp.SuppressedSomehow(Me) AndAlso TypeOf sp Is T Then ilist.Add(DirectCast(sp, T))
        Next
        Return ilist
    End Function

    ''' <summary>
    ''' Unlike UnsuppressedItems, suppressed items are included, which is what node renumbering and
    ''' NodesInUse need.
    ''' </summary>
    Public Function AllItems(Of T As ISelectionProperty)() As List(Of T)
        Dim ilist As New List(Of T)
        For Each sp In _Items
            If TypeOf sp Is T Then ilist.Add(DirectCast(sp, T))
        Next
        Return ilist
    End Function

    ''' <summary>
    ''' A null, empty or unknown name gives Nothing; only names registered in ItemsByName can be
    ''' found.
    ''' </summary>
    Public Function GetByName(name As String) As ISelectionProperty
        If Not String.IsNullOrEmpty(name) Then
            Dim sp As ISelectionProperty = Nothing
            ItemsByName.TryGetValue (name, sp)
            Return sp
        End If
        Return Nothing
    End Function

    ' This is used to add the loads and constraints to the 3D picture
    '
    Public Sub Render(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device, groupActive As Boolean,
                      Optional time As Double = 1.0633823966279327E+37)

        ' A zoom factor of zero or less draws nothing at all.
        If Display.ZoomFactor > 0R Then
            ' Go through each boundary condition and add it to the graphics shown
            For Each selectionProperty In _Items
                If Not selectionProperty.SuppressedSomehow(Me) Then
                    ' An item is drawn as active only when it is ActiveProperty and the caller
                    ' reports its group active.
                    selectionProperty.Render(Display, model, slimDXDevice, time, selectionProperty Is ActiveProperty And groupActive)
                End If
            Next
        End If
    End Sub

    Public Sub RenderActive(displayInfo As ViewSettings, model As ModelData, slimDXDevice As Device, groupActive As Boolean, time As Double)
        ' And evaluates both operands; ActiveProperty.RenderActive is reached only when both are
        ' true.
        If ActiveProperty IsNot Nothing And groupActive Then
            ActiveProperty.RenderActive(displayInfo, model, slimDXDevice, time)
        End If
    End Sub

    ''' <summary>
    ''' Collects the rotatable vertex buffers of all unsuppressed items into one flat list; it
    ''' returns an empty list, never Nothing, when the zoom factor is not positive or no item
    ''' supplies buffers.
    ''' </summary>
    Public Function RotatableVertexBuffers(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device,
                                           groupActive As Boolean, Optional time As Double = 1.0633823966279327E+37) As List(Of VertexBufferWrapper)

        ' Go through each boundary condition and add it to the graphics shown
        ' 
        Dim rotatableVBs As New List(Of VertexBufferWrapper)
        If Display.ZoomFactor > 0R Then

            For Each selectionProperty In UnsuppressedItems()
                ' An item may return Nothing or a list containing Nothing entries; both are
                ' skipped below.
                Dim spVBs As IList(Of VertexBufferWrapper) = selectionProperty.RotatableVertexBuffer(Display, model, slimDXDevice, time, selectionProperty Is ActiveProperty And groupActive)
                If spVBs IsNot Nothing Then
                    For Each vb In spVBs
                        If vb IsNot Nothing Then
                            rotatableVBs.Add(vb)
                        End If
                    Next
                End If
            Next
        End If

        Return rotatableVBs
    End Function

    ''' <summary>
    ''' Passing Nothing clears the active item without calling Activate on anything.
    ''' </summary>
    Public Sub Activate(selectionProperty As ISelectionProperty, namedSelections As NamedSelectionCollection, numNodes As Integer)
        ' This object becomes the active selection property - the one of the currently selected tab panel
        ' Selection events change the properties of this object

        ActiveProperty = selectionProperty

        ' Update the SelectionProperty in case the user is currently picking a named selection
        '
        If selectionProperty IsNot Nothing Then
            ' Activate is called after ActiveProperty is set, so the item is already the active
            ' one while it reacts.
            selectionProperty.Activate(namedSelections, numNodes)
        End If
    End Sub

    Public ReadOnly Property ContainsInitialConditions As Boolean
        Get
            Return _IsInitialConditions
        End Get
    End Property

    ''' <summary>
    ''' Gathers the rotated constraints of every unsuppressed item into a new combiner.
    ''' Displacements are given only to compression-only supports; every other item receives Nothing
    ''' for them, while reactions are given to all.
    ''' </summary>
    Public Function RotatedConstraints(model As ModelData, displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose)) As RotatedConstraintCombiner
        Dim rccd As New RotatedConstraintCombiner
        For Each selectionProperty In UnsuppressedItems()
            If TypeOf selectionProperty Is spCompressionOnlySupport Then
                selectionProperty.ApplyRotatedConstraint(model, rccd, displacements, reactions, poses, 0)
            Else
                selectionProperty.ApplyRotatedConstraint(model, rccd, Nothing, reactions, poses, 0)
            End If
        Next
        Return rccd
    End Function

    Public Sub ApplyMpcs(model As ModelData, target As MpcCombiner)
        ' Element poses are fetched once and shared by every item in the loop.
        Dim poses = model.ElementPoses
        For Each selectionProperty In _Items
            If Not selectionProperty.SuppressedSomehow(Me) Then
                selectionProperty.ApplyMpcs(model, target, poses)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like ApplyMpcs but passes the time to each item so time-dependent constraints use
    ''' their value at that moment.
    ''' </summary>
    Public Sub ApplyMpcsAtTime(model As ModelData, target As MpcCombiner, time As Double)
        Dim poses = model.ElementPoses
        For Each selectionProperty In _Items
            If Not selectionProperty.SuppressedSomehow(Me) Then
                selectionProperty.ApplyMpcsAtTime(model, target, time, poses)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every item is told, suppressed or not, so selections can be updated after nodes or elements
    ''' disappear.
    ''' </summary>
    Public Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection)
        For Each selectionProperty In _Items
            selectionProperty.NodesOrElementsWereDeleted(namedSelections)
        Next
    End Sub

    ''' <summary>
    ''' Every item is updated regardless of suppression so values stay consistent if an item is
    ''' unsuppressed later.
    ''' </summary>
    Public Sub UpdateUnitSystem(system As UnitSystem)
        For Each sp In _Items
            sp.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' Copies a nodal temperature or power density field from a solution into a node-valued load
    ''' and returns a status line. Errors are returned as text starting with "Error:" instead of
    ''' being thrown, and nothing is changed in that case.
    ''' </summary>
    Public Function CopyFieldVariableFromSolution(model As ModelData, solutionModel As ModelData, solutionVariable As FieldVariableType) As String

        ' Values are copied by node id, so both models must have the same node count for the ids
        ' to match.
        If model.NumNodes <> solutionModel.NumNodes Then
            Return "Error: The model and solution have different numbers of nodes. Cannot transfer values."
        End If

        If Not solutionModel.FieldVariableGroup.HasVariable(solutionVariable) Then
            Return "Error: The solution does not contain " & FieldMacroCommon.DisplayNameStatic(solutionVariable) & "."
        End If

        ' It the number of matching existing conditions is exactly 1 then do no create a new one
        Dim matchCount = 0
        ' Only unsuppressed items are counted, so a suppressed node temperature item is neither
        ' reused nor counted.
        Dim lastMatch As ISelectionProperty = Nothing
        ' For example, one unsuppressed spNodeTemperature gives matchCount 1 and is reused; none
        ' or two gives a new spNodeTemperature instead.
        Select Case solutionVariable
            Case FieldVariableType.Temperature
                For Each nt In UnsuppressedItems(Of spNodeTemperature)()
                    matchCount += 1
                    lastMatch = nt
                Next
            Case FieldVariableType.PowerDensity
                For Each nhg In UnsuppressedItems(Of spNodeHeatGeneration)()
                    matchCount += 1
                    lastMatch = nhg
                Next
        End Select

        Dim existingLoad As ISelectionProperty = Nothing
        Dim statusLine As String
        ' Exactly one match is needed to reuse an item; zero or several matches both lead to a new
        ' item being created and added.
        If matchCount = 1 Then
            ' update the existing property's value
            existingLoad = lastMatch
            statusLine = "The existing " & existingLoad.DefaultName & " object has been updated with the active solution's " & FieldMacroCommon.DisplayNameStatic (solutionVariable) & "."
        Else
            ' create a new instance of the variable
            Dim typeName As String = Nothing
            Select Case solutionVariable
                Case FieldVariableType.Temperature
                    existingLoad = New spNodeTemperature(model.Configurations)
                    typeName = spNodeTemperature.DefaultNameShared
                Case FieldVariableType.PowerDensity
                    existingLoad = New spNodeHeatGeneration(model.Configurations)
                    typeName = spNodeHeatGeneration.DefaultNameShared
            End Select
            Add(existingLoad)
            statusLine = "A new " & typeName & " object has been created with the active solution's " & FieldMacroCommon.DisplayNameStatic (solutionVariable) & "."
        End If
        ' Node ids run from 1 to NumNodes, matching the node numbering used by NodeValue.
        For nodeId = 1 To solutionModel.NumNodes
            ' Nodes holding NoValue in the solution are skipped and keep their
            ' previous value in the load.
            If solutionModel.FieldVariableGroup.ActiveFieldVariables.NodeValue(solutionVariable, nodeId) <> NoValue Then
                ' The value is converted through its string form with ValDbl before it is stored
                ' as the load's native value.
                Dim valueBase As Double = CommonUtilities.ValDbl(solutionModel.FieldVariableGroup.ActiveFieldVariables.NodeValue(solutionVariable, nodeId).ToString)
                DirectCast(existingLoad, SelectionPropertyNodeValuesBase).NativeValue(nodeId) = valueBase
            End If
        Next
        Return statusLine
    End Function

    ''' <summary>
    ''' Renames an item already in the collection; its current name is dropped from the index first,
    ''' so that name is not treated as taken by itself.
    ''' </summary>
    Public Sub RenameInPlace(selectionProperty As ISelectionProperty, candidateName As String)
        Rename (selectionProperty, candidateName, True)
    End Sub

    ''' <summary>
    ''' Gives an item a name and keeps ItemsByName in step. existing tells whether the item is
    ''' already in the collection; when it is, its old name is released first and, for a group, the
    ''' members are moved to the new name.
    ''' </summary>
    Private Sub Rename(selectionProperty As ISelectionProperty, candidateName As String, existing As Boolean)
        ' When existing is False the old name is not removed, which is right for Add because the
        ' item has not yet been registered.
        If existing AndAlso Not String.IsNullOrEmpty(selectionProperty.Name) Then
            ItemsByName.Remove(selectionProperty.Name)
        End If
        '
        ' Return a name not already in the collection and starting with candidateName
        ' 
        Dim newName As String
        ' An empty candidate leaves a non-group item unnamed, while a group always goes through
        ' UniqueName so members can still refer to it. For example, Add with preferredName ""
        ' leaves a force unnamed.
        If String.IsNullOrEmpty(candidateName) And TypeOf selectionProperty IsNot spGroup Then
            newName = Nothing
        Else
            ' The predicate checks only ItemsByName, so names of unnamed or unregistered items
            ' never block a candidate.
            newName = CommonUtilities.UniqueName(candidateName, Function(testName) ItemsByName.ContainsKey(testName), False)
        End If
        ' If we change the name of a group, then all items in the group are updated
        '
        If existing AndAlso (TypeOf selectionProperty Is spGroup And selectionProperty.Name IsNot Nothing) Then
            ' Members are matched against the group's old name, so this loop must run before the
            ' new name is assigned below.
            For Each sp In _Items
                If sp.GroupName = selectionProperty.Name Then
                    sp.GroupName = newName
                End If
            Next
        End If

        ' The new name is assigned even when it is Nothing; the index is updated only when it is
        ' non-empty.
        selectionProperty.Name = newName

        If Not String.IsNullOrEmpty(selectionProperty.Name) Then
            ItemsByName(selectionProperty.Name) = selectionProperty
        End If

        ' Any rename, including one made by Add, marks the Manager tree for rebuilding.
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' returns a dictionary of node -> 0
    ''' </summary>
    Public Function NodesInUse() As Dictionary(Of Integer, Integer)
        ' The dictionary is used as a set of node ids; the value 0 has no meaning. Suppressed
        ' items are included.
        Dim answer As New Dictionary(Of Integer, Integer)

        ' Node surface coupling - the coupled node
        For Each spnsc As spNodeSurfaceCoupling In AllItems(Of spNodeSurfaceCoupling)()
            ' A node surface coupling contributes its coupled node only when it has one.
            Dim nodeId = spnsc.TheNodeId()
            If nodeId.HasValue Then answer(nodeId.Value) = 0
        Next

        ' Every node referenced by any term of a constraint equation is counted, including repeats
        ' across equations, which the dictionary collapses.
        For Each spce As spConstraintEquation In AllItems(Of spConstraintEquation)()
            For Each term In spce.TermsNative
                answer(term.NodeId) = 0
            Next
        Next

        Return answer
    End Function

    ''' <summary>
    ''' Where Selection Properties should be placed in the Manager tree
    ''' </summary>
    Public Enum SelectionPropertyTreeLocation
        ''' <summary>
        ''' Default location for every type not matched in TreeLocation.
        ''' </summary>
        LoadsAndConstraints
        CCX
        Radioss
        Nastran
        ''' <summary>
        ''' Used for ExportOnSolve items, which sit directly under the tree root.
        ''' </summary>
        Root
        ''' <summary>
        ''' Used for spComment items, placed at the top of the tree root.
        ''' </summary>
        RootTop
    End Enum


End Class
