''' <summary>
''' Keeps the display state for the field variables of one SolutionVariableCollection: which manager
''' tree nodes are expanded, which field variable is active, and whether node or element values are
''' shown for each variable. ManagerTreeNodes builds the manager tree from the collection and clears
''' the collection's ViewChangesManager flag, which DoesItNeedToRefreshManager reports. Changing the
''' active variable or its node/element choice sets ViewChangesLightGraphics on the collection. Both
''' the active variable and the per-variable choice are picked lazily on first read.
''' ActiveFieldVariableObject combines the two to return the item to draw.
''' </summary>
Friend Class FieldVariablesForTree
    Private _FieldVariables As SolutionVariableCollection

    ''' <summary>
    ''' Used as a set: a key present means that variable's tree node is expanded, and the stored
    ''' Integer is never read.
    ''' </summary>
    Private _NodeElemManagerNodesExpanded As Dictionary(Of FieldVariableType, Integer) = _
        New Dictionary(Of FieldVariableType, Integer)

    Private _ActiveFieldVariable As FieldVariableType
    ''' <summary>
    ''' Node-or-element choice per variable, filled either by the ActiveThing getter's default or by
    ''' SetActiveThing.
    ''' </summary>
    Private _ActiveThings As New Dictionary(Of FieldVariableType, SolutionVariableCollection.FieldVariableThingType)

    Public Sub New(ByVal fieldVariables As SolutionVariableCollection)
        _FieldVariables = fieldVariables
    End Sub

    ''' <summary>
    ''' True until ManagerTreeNodes rebuilds the tree and resets the flag.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return _FieldVariables.ViewChangesManager
    End Function


    Public Property NodeElemManagerNodeExpanded(ByVal fieldVariableId As FieldVariableType) As Boolean
        Get
            Return _NodeElemManagerNodesExpanded.ContainsKey(fieldVariableId)
        End Get
        Set(ByVal value As Boolean)
            ' True stores the key with a dummy 0 and repeated sets are harmless. False removes the
            ' key only when it is present.
            If value Then
                _NodeElemManagerNodesExpanded(fieldVariableId) = 0
            ElseIf _NodeElemManagerNodesExpanded.ContainsKey(fieldVariableId) Then
                _NodeElemManagerNodesExpanded.Remove(fieldVariableId)
            End If
        End Set

    End Property

    Public Function ManagerTreeNodes(ByVal model As ModelData) As List(Of TreeNode)
        Dim answer As New List(Of TreeNode)
        Dim anyReactionsInModel As Boolean
        ' Only the three dynamic response analysis types count as dynamic; this hides reaction
        ' entries below.
        Dim isDynamicModel As Boolean = model.AnalysisType = AnalysisTypeType.DynResp2D Or _
        model.AnalysisType = AnalysisTypeType.DynResp3D Or _
        model.AnalysisType = AnalysisTypeType.DynRespAxi

        For Each fieldVariableId As FieldVariableType In _FieldVariables.FieldVariableTypes
            If NodeFieldVariable.IsReaction(fieldVariableId) Then
                anyReactionsInModel = True
            End If

            ' Every non-reaction variable gets a node. A reaction variable gets one only in a
            ' non-dynamic model and only when FieldMacroVector.VectorMag maps it to itself. In a
            ' DynResp3D model, for example, no reaction entry appears at all.
            If Not NodeFieldVariable.IsReaction(fieldVariableId) Or _
                (Not isDynamicModel And FieldMacroVector.VectorMag(fieldVariableId) = fieldVariableId) Then
                Dim name As String
                ' The two reaction magnitudes get fixed labels instead of the FieldVariableNames
                ' lookup.
                If fieldVariableId = FieldVariableType.ReactionForceMag Then
                    name = "Reaction Force"
                ElseIf fieldVariableId = FieldVariableType.ReactionMomentMag Then
                    name = "Reaction Moment"
                Else
                    name = FieldVariableNames.GetInstance.FieldVariableName(fieldVariableId)
                End If

                Dim iconBitmapIndex As Integer
                ' Reactions use icon index 4 and all other variables use 3.
                If NodeFieldVariable.IsReaction(fieldVariableId) Then
                    iconBitmapIndex = 4
                Else
                    iconBitmapIndex = 3
                End If
                ' The operations object gets this instance, so actions on the tree node can read
                ' and change the expanded and active state kept here.
                Dim tn As New ManagerCustomTreeNode(name, New FieldVariableOperations( _
            _FieldVariables, fieldVariableId, model, Me), iconBitmapIndex, "")

                ' Child subtrees are added for node values and element values, each only when the
                ' collection has that item.
                If _FieldVariables.NodeItem(fieldVariableId) IsNot Nothing Then
                    tn.Nodes.Add(_FieldVariables.NodeItem(fieldVariableId).ManagerTreeNode(_FieldVariables, Me))
                End If

                If _FieldVariables.ElementItem(fieldVariableId) IsNot Nothing Then
                    tn.Nodes.Add(_FieldVariables.ElementItem(fieldVariableId).ManagerTreeNode(_FieldVariables, Me))
                End If

                ' Restores the expanded state recorded through NodeElemManagerNodeExpanded, so a
                ' rebuild keeps what the user opened.
                If NodeElemManagerNodeExpanded(fieldVariableId) Then
                    tn.Expand()
                End If
                answer.Add(tn)
            End If
        Next

        ' Cleared after building, so DoesItNeedToRefreshManager returns False until the collection
        ' sets the flag again.
        _FieldVariables.ViewChangesManager = False

        Return answer
    End Function

    Public Function ActiveFieldVariableObject() As IFieldVariableClass

        ' Reading ActiveFieldVariableId may pick a default first. It stays 0 only when the
        ' collection lists no field variable types.
        If ActiveFieldVariableId <> 0 Then

            ' Reading ActiveThing caches a default choice for the variable, or throws E948563 if
            ' the variable has neither node nor element values.
            If ActiveThing(ActiveFieldVariableId) = _
        SolutionVariableCollection.FieldVariableThingType.NodeValues Then

                Return _FieldVariables.NodeItem(ActiveFieldVariableId)

            ElseIf ActiveThing(ActiveFieldVariableId) = _
        SolutionVariableCollection.FieldVariableThingType.ElementValues Then

                Return _FieldVariables.ElementItem(ActiveFieldVariableId)

            Else
                Return Nothing
            End If

        Else
            Return Nothing
        End If

    End Function

    Public Property ActiveFieldVariableId() As FieldVariableType
        Get

            ' 0 means nothing has been chosen. The default order is DisplacementMag node values,
            ' then Temperature node values, then the first type the collection enumerates. With no
            ' types at all, the value stays 0, the flag is still raised, and this search repeats
            ' on every read.
            If _ActiveFieldVariable = 0 Then
                If _FieldVariables.NodeItem(FieldVariableType.DisplacementMag) IsNot Nothing Then
                    _FieldVariables.ViewChangesLightGraphics = True
                    _ActiveFieldVariable = FieldVariableType.DisplacementMag
                ElseIf _FieldVariables.NodeItem(FieldVariableType.Temperature) IsNot Nothing Then
                    _FieldVariables.ViewChangesLightGraphics = True
                    _ActiveFieldVariable = FieldVariableType.Temperature
                Else
                    _FieldVariables.ViewChangesLightGraphics = True
                    For Each fieldVariableId As FieldVariableType In _FieldVariables.FieldVariableTypes
                        _ActiveFieldVariable = fieldVariableId
                        Exit For
                    Next

                End If
            End If

            Return _ActiveFieldVariable
        End Get

        Set(ByVal value As FieldVariableType)
            ' Graphics are flagged for refresh only on a real change.
            If _ActiveFieldVariable <> value Then
                _FieldVariables.ViewChangesLightGraphics = True
                _ActiveFieldVariable = value
            End If
        End Set
    End Property

    Public Property ActiveThing(ByVal fieldVariableId As FieldVariableType) As SolutionVariableCollection.FieldVariableThingType
        Get
            Dim answer As SolutionVariableCollection.FieldVariableThingType
            ' A cached choice always wins over the default.
            If _ActiveThings.TryGetValue(fieldVariableId, answer) Then
                Return answer
            Else
                ' On first use, node values are preferred over element values, and the choice is
                ' cached so later reads are stable.
                If _FieldVariables.NodeItem(fieldVariableId) IsNot Nothing Then
                    _ActiveThings(fieldVariableId) = _
        SolutionVariableCollection.FieldVariableThingType.NodeValues
                ElseIf _FieldVariables.ElementItem(fieldVariableId) IsNot Nothing Then
                    _ActiveThings(fieldVariableId) = _
        SolutionVariableCollection.FieldVariableThingType.ElementValues
                End If

                If _ActiveThings.ContainsKey(fieldVariableId) Then
                    Return _ActiveThings(fieldVariableId)
                Else
                    ' Reached when the variable has neither node nor element values.
                    Throw New Exception("E948563")
                End If
            End If
        End Get

        Set(ByVal thingId As SolutionVariableCollection.FieldVariableThingType)
            ' Any other thingId is ignored. Each case passes a predicate, so the choice is
            ' recorded only for variables that actually hold that kind of value.
            Select Case thingId
                Case SolutionVariableCollection.FieldVariableThingType.NodeValues
                    SetActiveThing(fieldVariableId, thingId, _
                    AddressOf HasNode)
                Case SolutionVariableCollection.FieldVariableThingType.ElementValues
                    SetActiveThing(fieldVariableId, thingId, _
                    AddressOf HasElement)
            End Select
        End Set
    End Property

    Private Sub SetActiveThing(ByVal fieldVariableId As FieldVariableType, _
                               ByVal thingId As SolutionVariableCollection.FieldVariableThingType, _
                               ByVal hasVariable As HasFieldVar)
        ' Graphics are flagged unless this variable and kind are already the active pair. Because
        ' And does not short-circuit, ActiveThing(fieldVariableId) is always read here, which can
        ' cache a default or throw.
        If Not (fieldVariableId = ActiveFieldVariableId And thingId = ActiveThing(fieldVariableId)) Then
            _FieldVariables.ViewChangesLightGraphics = True
        End If
        ' For the grouped stresses, choosing a kind for one member applies it to every member of
        ' the group that has that kind. For example, setting ElementValues on StressVonMisesUpper
        ' also sets it for Bottom and Membrane where their element items exist.
        If fieldVariableId = FieldVariableType.StressLongitudinalPoint1 Or _
            fieldVariableId = FieldVariableType.StressLongitudinalPoint2 Or _
            fieldVariableId = FieldVariableType.StressLongitudinalPoint3 Or _
            fieldVariableId = FieldVariableType.StressLongitudinalPoint4 Then
            If hasVariable(FieldVariableType.StressLongitudinalPoint1) Then
                _ActiveThings(FieldVariableType.StressLongitudinalPoint1) = thingId
            End If
            If hasVariable(FieldVariableType.StressLongitudinalPoint2) Then
                _ActiveThings(FieldVariableType.StressLongitudinalPoint2) = thingId
            End If
            If hasVariable(FieldVariableType.StressLongitudinalPoint3) Then
                _ActiveThings(FieldVariableType.StressLongitudinalPoint3) = thingId
            End If
            If hasVariable(FieldVariableType.StressLongitudinalPoint4) Then
                _ActiveThings(FieldVariableType.StressLongitudinalPoint4) = thingId
            End If
        ElseIf fieldVariableId = FieldVariableType.StressVonMisesBottom Or _
            fieldVariableId = FieldVariableType.StressVonMisesMembrane Or _
            fieldVariableId = FieldVariableType.StressVonMisesUpper Then
            If hasVariable(FieldVariableType.StressVonMisesBottom) Then
                _ActiveThings(FieldVariableType.StressVonMisesBottom) = thingId
            End If
            If hasVariable(FieldVariableType.StressVonMisesMembrane) Then
                _ActiveThings(FieldVariableType.StressVonMisesMembrane) = thingId
            End If
            If hasVariable(FieldVariableType.StressVonMisesUpper) Then
                _ActiveThings(FieldVariableType.StressVonMisesUpper) = thingId
            End If
        ElseIf fieldVariableId = FieldVariableType.StressPrincipal1US Or _
        fieldVariableId = FieldVariableType.StressPrincipal1Membrane Or _
        fieldVariableId = FieldVariableType.StressPrincipal1BS Then
            If hasVariable(FieldVariableType.StressPrincipal1US) Then
                _ActiveThings(FieldVariableType.StressPrincipal1US) = thingId
            End If
            If hasVariable(FieldVariableType.StressPrincipal1Membrane) Then
                _ActiveThings(FieldVariableType.StressPrincipal1Membrane) = thingId
            End If
            If hasVariable(FieldVariableType.StressPrincipal1BS) Then
                _ActiveThings(FieldVariableType.StressPrincipal1BS) = thingId
            End If
        ElseIf fieldVariableId = FieldVariableType.StressPrincipal2US Or _
        fieldVariableId = FieldVariableType.StressPrincipal2Membrane Or _
        fieldVariableId = FieldVariableType.StressPrincipal2BS Then
            If hasVariable(FieldVariableType.StressPrincipal2US) Then
                _ActiveThings(FieldVariableType.StressPrincipal2US) = thingId
            End If
            If hasVariable(FieldVariableType.StressPrincipal2Membrane) Then
                _ActiveThings(FieldVariableType.StressPrincipal2Membrane) = thingId
            End If
            If hasVariable(FieldVariableType.StressPrincipal2BS) Then
                _ActiveThings(FieldVariableType.StressPrincipal2BS) = thingId
            End If
        Else
            ' An ungrouped variable records the choice only for itself, and only when it has that
            ' kind of value.
            If hasVariable(fieldVariableId) Then
                _ActiveThings(fieldVariableId) = thingId
            End If
        End If
    End Sub

    ''' <summary>
    ''' Predicate that tells whether the collection holds a given kind of item for a variable.
    ''' </summary>
    Private Delegate Function HasFieldVar(ByVal fieldVariableId As FieldVariableType) As Boolean

    ''' <summary>
    ''' True when the collection has a node-values item for the variable; HasElement does the same
    ''' for element values.
    ''' </summary>
    Private Function HasNode(ByVal fieldVaraibleId As FieldVariableType) As Boolean
        Return Not _FieldVariables.NodeItem(fieldVaraibleId) Is Nothing
    End Function
    Private Function HasElement(ByVal fieldVaraibleId As FieldVariableType) As Boolean
        Return Not _FieldVariables.ElementItem(fieldVaraibleId) Is Nothing
    End Function

End Class
