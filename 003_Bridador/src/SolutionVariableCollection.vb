''' <summary>
''' Holds a solved model's results keyed by field variable: per-node arrays, per-element-local-node
''' arrays, derived complex-modulus node arrays, numbered single values and global scalars. Values
''' arrive through the NodeValue and ElementValue setters, which create storage on first write, or
''' through ReadLimlFile, which relies on the id lists from ReadNodeAndElementIds and on
''' SetMaxElementNodes having run. GenerateMaxAndMin fills the extrema that comparison, displacement
''' scaling and rendering read. Render methods turn values into SlimDX contour textures or vertex
''' colours, arrows, beam diagrams and a colour key, and rebuild cached textures when the shared
''' ViewChanges flag is set. Static helpers compute stresses, strains and beam end forces.
''' </summary>
Friend Class SolutionVariableCollection

    ''' <summary>
    ''' Fixed at construction. New variables are created with it, WriteLimlFile picks valuesdouble
    ''' or valuessingle blocks by it, and ReadLimlFile expects the matching kind, passing a mismatch
    ''' to FileReadError through ReadBase64Double or ReadBase64Single.
    ''' </summary>
    Public ReadOnly DoublePrecision As Boolean


    ''' <summary>
    ''' Setting True makes the next RenderGraphicsContourPlot discard its cached contour textures;
    ''' setting False lets the cache be reused. The render and arrow methods clear the flag
    ''' themselves after rebuilding.
    ''' </summary>
    Public WriteOnly Property ViewChangesLightGraphics() As Boolean
        Set(ByVal value As Boolean)
            ViewChanges.LightGraphics = value
        End Set
    End Property

    ''' <summary>
    ''' Node results per field variable; each NodeFieldVariable is read and written by 1-based
    ''' global node id through its default indexer.
    ''' </summary>
    Private NodeItems As New ArrayDictionary(Of NodeFieldVariable)(1)
    ''' <summary>
    ''' Element results per field variable, indexed by element id and local node; each is sized with
    ''' MaxElementNodes when it is created.
    ''' </summary>
    Private ElementItems As New ArrayDictionary(Of ElementFieldVariable)(1)
    ''' <summary>
    ''' Filled only by GenerateMaxAndMin, keyed by the real-part variable id, holding the modulus of
    ''' the real and imaginary node values. It is left out of HasVariable, VariableTypes,
    ''' DeleteVariable and file output, and only Clear empties it.
    ''' </summary>
    Private ComplexModulusNodeItems As New ArrayDictionary(Of NodeFieldVariable)(1)

    ''' <summary>
    ''' Numbered scalars that are not field variables; written and read as singlevalue elements and
    ''' left out of HasVariable and VariableTypes.
    ''' </summary>
    Private SingleValueItems As New Dictionary(Of Integer, Double)

    ''' <summary>
    ''' One scalar per global field variable; unlike SingleValueItems it is counted by HasVariable
    ''' and VariableTypes, but IsEmpty ignores it.
    ''' </summary>
    Private GlobalItems As New Dictionary(Of FieldVariableType, Double)

    ''' <summary>
    ''' Largest number of local nodes per element, Nothing until SetMaxElementNodes runs once.
    ''' NewElementItem refuses to create element storage while it is Nothing, and Clear does not
    ''' reset it.
    ''' </summary>
    Private MaxElementNodes As Integer? = Nothing

    ''' <summary>
    ''' Dirty flag shared by the render methods: while LightGraphics is True the next contour render
    ''' invalidates the cached contour textures.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    ''' <summary>
    ''' Colour key layout in pixels: left offset, box width, top offset and row pitch. The box
    ''' height is one less than the row pitch, leaving a one-pixel gap between adjacent colour
    ''' boxes; labels, unit and bottom text are placed from the same constants.
    ''' </summary>
    Public Const COLORKEYLEFT As Short = 50
    Public Const COLORKEYWIDTH As Short = 30
    Public Const COLORKEYTOP As Short = 50
    Public Const COLORKEYHEIGHT As Short = 20
    Public Const COLORKEYBOXHEIGHT As Short = 19

    ''' <summary>
    ''' Selects which store a lookup uses: the per-node map or the per-element-local-node map.
    ''' </summary>
    Public Enum FieldVariableThingType As Integer
        NodeValues = 0
        ElementValues = 1
    End Enum

    ''' <summary>
    ''' Starting with LightGraphics True makes the first contour render invalidate whatever contour
    ''' textures are cached in the shared SlimDXResources.
    ''' </summary>
    Public Sub New(ByVal useDoublePrecision As Boolean)
        Me.DoublePrecision = useDoublePrecision
        Me.ViewChanges.LightGraphics = True
    End Sub

    ''' <summary>
    ''' Empties all five stores and marks graphics dirty. MaxElementNodes keeps its value, so a
    ''' later SetMaxElementNodes call on the same instance still throws.
    ''' </summary>
    Public Sub Clear()
        NodeItems.Clear()
        ElementItems.Clear()
        ComplexModulusNodeItems.Clear()
        SingleValueItems.Clear()
        GlobalItems.Clear()
        Me.ViewChanges.LightGraphics = True
    End Sub


    ''' <summary>
    ''' Write-once: a second call throws after logging the old and new counts at Fatal level and the
    ''' stack trace at Debug level, even when the new count equals the old one.
    ''' </summary>
    Public Sub SetMaxElementNodes(ByVal newMaxElementNodes As Integer)
        If Me.MaxElementNodes IsNot Nothing Then
            DebugLog.GetInstance.AppendLine("E543168 " & CStr(Me.MaxElementNodes.Value) & " " & CStr(newMaxElementNodes), DebugLog.LogLevel.Fatal)
            DebugLog.GetInstance.AppendLine(System.Environment.StackTrace, DebugLog.LogLevel.Debug)
            Throw New System.Exception("E543158")
        End If
        Me.MaxElementNodes = newMaxElementNodes
    End Sub

    ''' <summary>
    ''' With allowNotReady True an unset count reads as 0, so callers can probe before the count is
    ''' known; otherwise an unset count is logged with a stack trace and thrown.
    ''' </summary>
    Public Function GetMaxElementNodes(ByVal allowNotReady As Boolean) As Integer
        If Me.MaxElementNodes Is Nothing Then
            If allowNotReady Then
                Return 0
            Else
                DebugLog.GetInstance.AppendLine("E543161", DebugLog.LogLevel.Fatal)
                DebugLog.GetInstance.AppendLine(System.Environment.StackTrace, DebugLog.LogLevel.Debug)
                Throw New System.Exception("E543161")
            End If
        End If
        Return Me.MaxElementNodes.Value
    End Function

    ''' <summary>
    ''' Creates an empty node variable with this collection's precision and registers it; callers in
    ''' this class check ContainsKey before calling it.
    ''' </summary>
    Public Function NewNodeItem(ByVal fieldVariableId As FieldVariableType) As NodeFieldVariable
        Dim nodeFieldVariable As New NodeFieldVariable(fieldVariableId, Me.DoublePrecision)
        NodeItems.Add(fieldVariableId, nodeFieldVariable)
        Return nodeFieldVariable
    End Function
    ''' <summary>
    ''' Returns Nothing for a missing variable, whereas NodeValue returns NoValue;
    ''' Convert2dAxiPrincipalStressToInPlane and SolidBeamFaceTexture rely on the Nothing result to
    ''' detect absence.
    ''' </summary>
    Public Function NodeItem(ByVal fieldVariableId As FieldVariableType) As NodeFieldVariable
        Dim var As NodeFieldVariable = Nothing
        If NodeItems.TryGetValue(fieldVariableId, var) Then
            Return var
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Element storage needs MaxElementNodes to size each element's local-node slots, so creation
    ''' before SetMaxElementNodes logs the variable's short name at Fatal level and throws. The
    ''' ElementValue setter and ReadLimlFile reach this path too.
    ''' </summary>
    Public Function NewElementItem(ByVal fieldVariableId As FieldVariableType) As ElementFieldVariable
        If Me.MaxElementNodes Is Nothing Then
            DebugLog.GetInstance.AppendLine("E543266 " & FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId), DebugLog.LogLevel.Fatal)
            Throw New System.Exception("E543266 " & FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId))
        End If
        Dim elementFieldVariable As New ElementFieldVariable(fieldVariableId, Me.DoublePrecision, Me.MaxElementNodes.Value)
        ElementItems.Add(fieldVariableId, elementFieldVariable)
        Return elementFieldVariable
    End Function
    ''' <summary>
    ''' Nothing when no element values are stored for the variable.
    ''' </summary>
    Public Function ElementItem(ByVal fieldVariableId As FieldVariableType) As ElementFieldVariable
        Dim var As ElementFieldVariable = Nothing
        If ElementItems.TryGetValue(fieldVariableId, var) Then
            Return var
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the modulus array built by GenerateMaxAndMin for a real-part id; Nothing before that
    ''' call or when either part was missing.
    ''' </summary>
    Public Function ComplexModulusItem(ByVal realFieldVariableId As FieldVariableType) As NodeFieldVariable
        Dim var As NodeFieldVariable = Nothing
        If ComplexModulusNodeItems.TryGetValue(realFieldVariableId, var) Then
            Return var
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Maps a store selector to NodeItem or ElementItem so callers can work through
    ''' IFieldVariableClass without knowing which store holds the data; an absent variable or an
    ''' unrecognised selector gives Nothing.
    ''' </summary>
    Public Function Item(ByVal fieldVariableId As FieldVariableType, ByVal thingId As FieldVariableThingType) As IFieldVariableClass
        Select Case thingId
            Case FieldVariableThingType.NodeValues
                Return NodeItem(fieldVariableId)
            Case FieldVariableThingType.ElementValues
                Return ElementItem(fieldVariableId)
        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' Copies the entries of a global vector that belong to one degree of freedom into the node
    ''' variable CommonCode maps it to. Entries for other degrees of freedom are skipped, and each
    ''' copied value goes through the NodeValue setter, so the node variable is created on the first
    ''' match.
    ''' </summary>
    Public Sub CopyFromBulk(ByVal values As GlobalVector, ByVal dof As PointLoad.PointLoadType, Optional ByVal changedofTo As PointLoad.PointLoadType = PointLoad.PointLoadType.Invalid)
        Dim FieldVariableId As FieldVariableType
        ' A changedofTo of 0 keeps the variable derived from dof; any other value stores the dof's
        ' values under the variable of changedofTo, while the filter below still selects entries
        ' by dof.
        If changedofTo = 0 Then
            FieldVariableId = CommonCode.FieldVariableFromDof(dof)
        Else
            FieldVariableId = CommonCode.FieldVariableFromDof(changedofTo)
        End If
        For Each subVector As NodeDofValue In values.GetAll
            If subVector.Dof = dof Then
                Me.NodeValue(FieldVariableId, subVector.NodeId) = subVector.Value
            End If
        Next
    End Sub


    ''' <summary>
    ''' Drops every element variable; node, global and single values remain, and MaxElementNodes
    ''' keeps its value.
    ''' </summary>
    Public Sub DeleteElementValues()
        ElementItems.Clear()
    End Sub

    ''' <summary>
    ''' Removes the variable from the node, element and global stores wherever it is present; single
    ''' values and any complex-modulus array for the id stay in place.
    ''' </summary>
    Public Sub DeleteVariable(ByVal fieldVariableId As FieldVariableType)
        If NodeItems.ContainsKey(fieldVariableId) Then
            NodeItems.Delete(fieldVariableId)
        End If
        If ElementItems.ContainsKey(fieldVariableId) Then
            ElementItems.Delete(fieldVariableId)
        End If

        If GlobalItems.ContainsKey(fieldVariableId) Then
            DeleteGlobalValue(fieldVariableId)
        End If
    End Sub

    ''' <summary>
    ''' Dictionary.Remove does nothing for a missing id, so deleting an absent value changes
    ''' nothing.
    ''' </summary>
    Public Sub DeleteSingleValue(ByVal singleValueId As Integer)
        SingleValueItems.Remove(singleValueId)
    End Sub

    ''' <summary>
    ''' Default indexer. Reading a missing id gives Nothing rather than throwing, and assigning
    ''' Nothing deletes the id, so the dictionary never holds an entry without a value.
    ''' </summary>
    Default Public Property SingleValue(ByVal singleValueId As Integer) As Double?
        Get
            Dim storedValue As Double
            If SingleValueItems.TryGetValue(singleValueId, storedValue) Then
                Return storedValue
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            If value IsNot Nothing Then
                SingleValueItems(singleValueId) = value.Value
            Else
                DeleteSingleValue(singleValueId)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removing an id that is not stored changes nothing.
    ''' </summary>
    Public Sub DeleteGlobalValue(ByVal fieldVariableId As FieldVariableType)
        GlobalItems.Remove(fieldVariableId)
    End Sub

    ''' <summary>
    ''' Same contract as SingleValue: Nothing reads as absent, and assigning Nothing deletes the
    ''' global value.
    ''' </summary>
    Public Property GlobalValue(ByVal fieldVariableId As FieldVariableType) As Double?
        Get
            Dim storedValue As Double
            If GlobalItems.TryGetValue(fieldVariableId, storedValue) Then
                Return storedValue
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            If value IsNot Nothing Then
                GlobalItems(fieldVariableId) = value.Value
            Else
                DeleteGlobalValue(fieldVariableId)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the variable is absent, the node id is below 1, or the stored value is the
    ''' NoValue sentinel; otherwise the stored value. The id check keeps node 0 and negative ids out
    ''' of the array lookup.
    ''' </summary>
    Public ReadOnly Property NodeValueNullable(ByVal fieldVariable As FieldVariableType, ByVal NodeID As Integer) As Double?
        Get
            If NodeItems.ContainsKey(fieldVariable) AndAlso NodeID >= 1 Then
                Dim storedValue As Double = Me.NodeItems(fieldVariable)(NodeID)
                If storedValue <> NoValue Then
                    Return storedValue
                End If
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The getter returns NoValue for an absent variable without creating it; the setter creates
    ''' the variable on first write through NewNodeItem.
    ''' </summary>
    Public Property NodeValue(ByVal fieldVariable As FieldVariableType, ByVal NodeID As Integer) As Double
        Get
            If NodeItems.ContainsKey(fieldVariable) Then
                Return Me.NodeItems(fieldVariable)(NodeID)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal value As Double)
            If Not NodeItems.ContainsKey(fieldVariable) Then
                Me.NewNodeItem(fieldVariable)
            End If
            Me.NodeItems(fieldVariable)(NodeID) = value
        End Set
    End Property
    ''' <summary>
    ''' Same rules as NodeValueNullable for element results: Nothing for an absent variable, an
    ''' element id below 1 or a NoValue entry.
    ''' </summary>
    Public ReadOnly Property ElementValueNullable(ByVal fieldVariable As FieldVariableType, ByVal elemID As Integer, ByVal localNode As Integer) As Double?
        Get
            If ElementItems.ContainsKey(fieldVariable) AndAlso elemID >= 1 Then
                Dim storedValue As Double = Me.ElementItems(fieldVariable)(elemID, localNode)
                If storedValue <> NoValue Then
                    Return storedValue
                End If
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The setter creates element storage on first write through NewElementItem, so it throws if
    ''' SetMaxElementNodes has not run; the getter returns NoValue without creating anything.
    ''' </summary>
    Public Property ElementValue(ByVal fieldVariable As FieldVariableType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If ElementItems.ContainsKey(fieldVariable) Then
                Return Me.ElementItems(fieldVariable)(elemID, localNode)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal value As Double)
            If Not ElementItems.ContainsKey(fieldVariable) Then
                Me.NewElementItem(fieldVariable)
            End If
            Me.ElementItems(fieldVariable)(elemID, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Reads one value through the IFieldVariableClass indexer, which receives the mesh with the
    ''' element id and local node, so node and element stores are read with the same element-based
    ''' address. An absent variable gives NoValue.
    ''' </summary>
    Public Function Value(ByVal model As ModelData, ByVal fieldVariableId As FieldVariableType, ByVal thingId As FieldVariableThingType, ByVal elemId As Integer, ByVal localNode As Integer) As Double
        Dim var As IFieldVariableClass = Item(fieldVariableId, thingId)
        If var IsNot Nothing Then
            Return var(model.Mesh, elemId, localNode)
        Else
            Return NoValue
        End If
    End Function

    ''' <summary>
    ''' Tries the preferred store first and falls back to the other when the result is NoValue.
    ''' Example: preferred NodeValues with no node array for the variable makes the first read
    ''' NoValue, so the element store is read at the same element and local node; if that is NoValue
    ''' too, NoValue is returned.
    ''' </summary>
    Public Function NodeOrElementValue(ByVal model As ModelData, ByVal fieldVariableId As FieldVariableType, ByVal preferredThingId As FieldVariableThingType, ByVal elemId As Integer, ByVal localNode As Integer) As Double
        Dim result As Double = Me.Value(model, fieldVariableId, preferredThingId, elemId, localNode)
        If result = NoValue Then
            Select Case preferredThingId
                Case FieldVariableThingType.NodeValues
                    result = Me.Value(model, fieldVariableId, FieldVariableThingType.ElementValues, elemId, localNode)
                Case FieldVariableThingType.ElementValues
                    result = Me.Value(model, fieldVariableId, FieldVariableThingType.NodeValues, elemId, localNode)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns flux vectors at each local node, 1-based with slot 0 unused. Shell elements pass
    ''' nodal potentials to a CurvedShell built for the pose; other elements take nodal gradients
    ''' from GradOfFieldVariable and form flux = -(matrixFactor × gradient). The node variable must
    ''' exist, since NodeItems is indexed here without a presence check.
    ''' </summary>
    Public Function FluxGlobalAtNodes(ByVal thisElement As ElementWrapper, ByVal matrixFactor As LittleMatrix, ByVal fieldVariableId As FieldVariableType, ByVal pose As ElementPose) As VectorDouble()
        Dim flux(thisElement.Etype) As VectorDouble
        If thisElement.IsShell Then
            ' Potentials are gathered by global node id; thisElement(nodeIndex) maps the local
            ' node to the global one.
            Dim potential(thisElement.Etype) As Double
            For nodeIndex As Integer = 1 To thisElement.Etype
                potential(nodeIndex) = Me.NodeItems(fieldVariableId)(thisElement(nodeIndex))
            Next
            ' Using disposes the shell once its fluxes have been read.
            Using shell As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                flux = shell.FluxGlobalAtNodes(potential, matrixFactor)
            End Using
        Else
            Dim grads() As VectorDouble = Me.GradOfFieldVariable(thisElement, fieldVariableId)
            For nodeIndex As Integer = 1 To thisElement.Etype
                flux(nodeIndex) = (matrixFactor.Times(grads(nodeIndex))).Times(-1)
            Next
        End If
        Return flux
    End Function
    ''' <summary>
    ''' Gradient of a node variable at each local node. Values are gathered by global node id, the
    ''' element's undeformed coordinates are taken, and GradAtPoint is evaluated at each node's
    ''' natural coordinates (Node_R, Node_S, Node_T). Arrays are 1-based; slot 0 is unused.
    ''' </summary>
    Public Function GradOfFieldVariable(ByVal thisElement As ElementWrapper, ByVal fieldVariableId As FieldVariableType) As VectorDouble()
        Dim values(thisElement.Etype) As Double
        Dim grads(thisElement.Etype) As VectorDouble

        For nodeIndex As Integer = 1 To thisElement.Etype
            values(nodeIndex) = Me.NodeItems(fieldVariableId)(thisElement(nodeIndex))
        Next
        Dim nodeCoordinates() As VectorDouble = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        For nodeIndex As Integer = 1 To thisElement.Etype
            grads(nodeIndex) = ElementStressFunctions.GradAtPoint(thisElement, thisElement.Node_R(nodeIndex), thisElement.Node_S(nodeIndex), thisElement.Node_T(nodeIndex), nodeCoordinates, values)
        Next
        Return grads
    End Function


    ''' <summary>
    ''' Fills MaxAndMin for every node and element variable, first from the stored values and then
    ''' from the faces of all model elements, and marks each one finished. It then builds
    ''' complex-modulus node arrays for the listed real/imaginary pairs. These extrema feed
    ''' MaximumDisplacement, CompareSolution and the colour scales.
    ''' </summary>
    Public Sub GenerateMaxAndMin(ByVal model As ModelData)
        Dim extremaFinder As New ExtremaFinder(model, model.AllElementIds)

        For Each nodeFieldVariable As NodeFieldVariable In NodeItems.Values
            extremaFinder.FindNodeValues(nodeFieldVariable, model)
            extremaFinder.FindInFaces(nodeFieldVariable, nodeFieldVariable.MaxAndMin, model)
            nodeFieldVariable.MaxAndMin.Finished = True
        Next

        For Each elementFieldVariable As ElementFieldVariable In ElementItems.Values
            extremaFinder.FindElementValues(elementFieldVariable, model)
            extremaFinder.FindInFaces(elementFieldVariable, elementFieldVariable.MaxAndMin, model)
            elementFieldVariable.MaxAndMin.Finished = True
        Next

        ' Only Pressure is listed, with PressureImaginary as its partner; a new entry needs a
        ' matching imagVar assignment, otherwise imagVar keeps its default value.
        For Each fieldVar As FieldVariableType In {FieldVariableType.Pressure}
            Dim imagVar As FieldVariableType
            If fieldVar = FieldVariableType.Pressure Then imagVar = FieldVariableType.PressureImaginary
            Dim realPressure As NodeFieldVariable = Nothing
            Dim imaginaryPressure As NodeFieldVariable = Nothing
            ' And evaluates both lookups, and the modulus array is built only when both parts
            ' exist. The new array is added under the real-part id.
            If NodeItems.TryGetValue(fieldVar, realPressure) And NodeItems.TryGetValue(imagVar, imaginaryPressure) Then
                Dim nodeFieldVariable As New NodeFieldVariable(fieldVar, Me.DoublePrecision)
                Me.ComplexModulusNodeItems.Add(fieldVar, nodeFieldVariable)
                For node As Integer = 1 To model.NumNodes
                    Dim realValue As Double = realPressure(node)
                    Dim imaginaryValue As Double = imaginaryPressure(node)
                    ' Only nodes where both parts hold values get a modulus; other nodes keep what
                    ' the new variable holds. Example: real 3 and imaginary 4 give sqrt(9 + 16) =
                    ' 5.
                    If Not realValue = NoValue And Not imaginaryValue = NoValue Then
                        Dim modulus As Double = Math.Sqrt(realValue ^ 2 + imaginaryValue ^ 2)
                        nodeFieldVariable(node) = modulus
                    End If
                Next
                ' The modulus gets its own extrema, so it can be scaled like any other node
                ' variable.
                extremaFinder.FindNodeValues(nodeFieldVariable, model)
                extremaFinder.FindInFaces(nodeFieldVariable, nodeFieldVariable.MaxAndMin, model)
                nodeFieldVariable.MaxAndMin.Finished = True
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the distinct ids present in the node, element and global stores. The dictionary
    ''' serves as a set, so an id stored both per node and per element appears once. Single values
    ''' and complex-modulus arrays are not included. The result is the key collection of a new
    ''' dictionary, not a view of the stores.
    ''' </summary>
    Public Function VariableTypes() As IEnumerable(Of FieldVariableType)
        Dim dict As New Dictionary(Of FieldVariableType, Integer)
        For Each i As Integer In NodeItems.Keys
            dict(i) = 0
        Next
        For Each i As Integer In ElementItems.Keys
            dict(i) = 0
        Next
        For Each i As Integer In GlobalItems.Keys
            dict(i) = 0
        Next
        Return dict.Keys
    End Function


    ''' <summary>
    ''' Rotates a pair of element values at one element local node by angle: V' = cos·V - sin·W and
    ''' W' = sin·V + cos·W. Both originals are read before either write, so W' uses the unrotated V.
    ''' Nothing changes unless both values are present. Example: angle π/2, V = 1 and W = 0 give V'
    ''' = 0 and W' = 1, up to rounding.
    ''' </summary>
    Public Sub TurnToElementAxesVW(ByVal variableV As FieldVariableType, ByVal variableW As FieldVariableType, ByVal elemId As Integer, ByVal localNode As Integer, ByVal angle As Double)
        Dim Vvalue As Double? = Me.ElementValueNullable(variableV, elemId, localNode)
        Dim Wvalue As Double? = Me.ElementValueNullable(variableW, elemId, localNode)
        If (Vvalue Is Nothing = False) AndAlso (Wvalue Is Nothing = False) Then
            Dim cosine As Double = System.Math.Cos(angle)
            Dim sine As Double = System.Math.Sin(angle)
            Me.ElementValue(variableV, elemId, localNode) = cosine * Vvalue.Value - sine * Wvalue.Value
            Me.ElementValue(variableW, elemId, localNode) = sine * Vvalue.Value + cosine * Wvalue.Value
        End If
    End Sub

    ''' <summary>
    ''' True when the id is in the node, element or global store; single values and complex-modulus
    ''' arrays do not count.
    ''' </summary>
    Public Function HasVariable(ByVal fieldVariableId As FieldVariableType) As Boolean
        If NodeItems.ContainsKey(fieldVariableId) Then
            Return True
        ElseIf ElementItems.ContainsKey(fieldVariableId) Then
            Return True
        ElseIf GlobalItems.ContainsKey(fieldVariableId) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Largest Count over the node variables, 0 when there are none; used as the shared upper node
    ''' id when scanning for stored values.
    ''' </summary>
    Private Function NumberOfNodes() As Integer
        Dim n As Integer = 0
        For Each fieldVar As NodeFieldVariable In NodeItems.Values
            n = Math.Max(fieldVar.Count, n)
        Next
        Return n
    End Function

    ''' <summary>
    ''' Largest Count over the element variables, 0 when there are none.
    ''' </summary>
    Private Function NumberOfElements() As Integer
        Dim n As Integer = 0
        For Each fieldVar As ElementFieldVariable In ElementItems.Values
            n = Math.Max(fieldVar.Count, n)
        Next
        Return n
    End Function

    ''' <summary>
    ''' For each node variable, lists the node ids from 1 to the largest node count whose value is
    ''' not NoValue. The lists feed WriteNodeAndElementIds and WriteLimlFile, which must be given
    ''' the same dictionary so that values line up with ids.
    ''' </summary>
    Public Function NodesWithValues() As Dictionary(Of FieldVariableType, List(Of Integer))
        Dim dict As New Dictionary(Of FieldVariableType, List(Of Integer))
        For Each nv As NodeFieldVariable In NodeItems.Values
            Dim listOfNodes As New List(Of Integer)
            For node As Integer = 1 To Me.NumberOfNodes
                If nv(node) <> NoValue Then
                    listOfNodes.Add(node)
                End If
            Next
            dict(nv.FieldVariableId) = listOfNodes
        Next
        Return dict
    End Function
    ''' <summary>
    ''' An element is listed when its first local node holds a value; the other local nodes are not
    ''' checked, and WriteLimlFile then writes all Etype local values of each listed element.
    ''' </summary>
    Public Function ElementsWithValues() As Dictionary(Of FieldVariableType, List(Of Integer))
        Dim dict As New Dictionary(Of FieldVariableType, List(Of Integer))
        For Each ev As ElementFieldVariable In ElementItems.Values
            Dim listOfElements As New List(Of Integer)
            For elem As Integer = 1 To Me.NumberOfElements
                If ev(elem, 1) <> NoValue Then
                    listOfElements.Add(elem)
                End If
            Next
            dict(ev.FieldVariableId) = listOfElements
        Next
        Return dict
    End Function

    ''' <summary>
    ''' Writes each id list as raw 4-byte integers in host byte order, base64 encoded and wrapped,
    ''' one nodeids or elementnodeids element per variable named by its short name.
    ''' ReadNodeAndElementIds reads these without byte swapping. An empty list gives a zero-length
    ''' byte array, which Base64StringForFile turns into a single line break.
    ''' </summary>
    Public Shared Sub WriteNodeAndElementIds(ByVal writer As System.Xml.XmlWriter, ByVal variablesAndNodes As Dictionary(Of FieldVariableType, List(Of Integer)), ByVal variablesAndElements As Dictionary(Of FieldVariableType, List(Of Integer)))
        For Each FieldVariableId As FieldVariableType In variablesAndNodes.Keys
            Dim l As List(Of Integer) = variablesAndNodes(FieldVariableId)
            Dim bytes(l.Count * 4 - 1) As Byte
            Buffer.BlockCopy(l.ToArray, 0, bytes, 0, bytes.Length)

            writer.WriteStartElement("nodeids")
            writer.WriteAttributeString("name", FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableId))
            writer.WriteString(Base64StringForFile(bytes))
            writer.WriteEndElement()
        Next
        For Each FieldVariableId As FieldVariableType In variablesAndElements.Keys
            Dim l As List(Of Integer) = variablesAndElements(FieldVariableId)
            Dim bytes(l.Count * 4 - 1) As Byte
            Buffer.BlockCopy(l.ToArray, 0, bytes, 0, bytes.Length)

            writer.WriteStartElement("elementnodeids")
            writer.WriteAttributeString("name", FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableId))
            writer.WriteString(Base64StringForFile(bytes))
            writer.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Writes singlevalue, globalvariable, nodevariable and elementnodevariable elements in that
    ''' order. Node and element values are written in the order of the given id lists and carry no
    ''' ids of their own, so the lists must be the ones passed to WriteNodeAndElementIds. A listed
    ''' variable that is not stored is written through a fresh empty variable, so each listed
    ''' variable still gets an element.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal variablesAndNodes As Dictionary(Of FieldVariableType, List(Of Integer)), ByVal variablesAndElems As Dictionary(Of FieldVariableType, List(Of Integer)))

        For Each singleValueId As Integer In Me.SingleValueItems.Keys
            Writer.WriteStartElement("singlevalue")
            Writer.WriteAttributeString("id", CStr(singleValueId))
            Writer.WriteAttributeString("value", CStr(SingleValueItems(singleValueId)))
            Writer.WriteEndElement()
        Next

        For Each fieldVariableId As FieldVariableType In Me.GlobalItems.Keys
            Writer.WriteStartElement("globalvariable")
            Writer.WriteAttributeString("name", FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId))
            ' Global values go in the element text rather than an attribute; ReadLimlFile reads
            ' the element's Value.
            Writer.WriteString(CStr(GlobalItems(fieldVariableId)))
            Writer.WriteEndElement()
        Next


        For Each fieldVariableId As FieldVariableType In variablesAndNodes.Keys
            Writer.WriteStartElement("nodevariable")
            Writer.WriteAttributeString("name", FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId))

            Dim fv As NodeFieldVariable = Me.NodeItem(fieldVariableId)
            If fv Is Nothing Then
                fv = New NodeFieldVariable(fieldVariableId, Me.DoublePrecision)
            End If
            ' Extrema are written before the value block; the reader reads the values first and
            ' then passes the same element to MaxAndMin.ReadLimlFile.
            fv.MaxAndMin.WriteLimlFile(Writer, model.Components)

            Dim nodes As List(Of Integer) = variablesAndNodes(fieldVariableId)

            ' The precision fixed at construction decides the block name and width: 8-byte doubles
            ' in valuesdouble or 4-byte singles in valuessingle, which lose precision through
            ' CSng.
            If DoublePrecision Then
                Dim values As New List(Of Double)
                For Each node As Integer In nodes
                    values.Add(fv(node))
                Next
                WriteBase64Double(Writer, "valuesdouble", values)
            Else
                Dim values As New List(Of Single)
                For Each node As Integer In nodes
                    values.Add(CSng(fv(node)))
                Next
                WriteBase64Single(Writer, "valuessingle", values)
            End If
            Writer.WriteEndElement()
        Next

        For Each fieldVariableId As FieldVariableType In variablesAndElems.Keys
            Writer.WriteStartElement("elementnodevariable")
            Writer.WriteAttributeString("name", FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId))

            Dim fv As ElementFieldVariable = Me.ElementItem(fieldVariableId)
            If fv Is Nothing Then
                ' The fallback element variable is sized for 20 local nodes rather than
                ' MaxElementNodes.
                fv = New ElementFieldVariable(fieldVariableId, Me.DoublePrecision, 20)
            End If
            fv.MaxAndMin.WriteLimlFile(Writer, model.Components)

            Dim elems As List(Of Integer) = variablesAndElems(fieldVariableId)

            If DoublePrecision Then
                Dim values As New List(Of Double)
                For Each elem As Integer In elems
                    ' Each listed element contributes Etype values, local nodes 1 to Etype, taken
                    ' from the model's element; the reader walks the flat block with the same
                    ' strides taken from the mesh.
                    Dim etype As Integer = model.Element(elem).Etype
                    For localNode As Integer = 1 To etype
                        values.Add(fv(elem, localNode))
                    Next
                Next
                WriteBase64Double(Writer, "valuesdouble", values)
            Else
                Dim values As New List(Of Single)
                For Each elem As Integer In elems
                    Dim etype As Integer = model.Element(elem).Etype
                    For localNode As Integer = 1 To etype
                        values.Add(CSng(fv(elem, localNode)))
                    Next
                Next
                WriteBase64Single(Writer, "valuessingle", values)
            End If
            Writer.WriteEndElement()
        Next

    End Sub

    ''' <summary>
    ''' Writes integers as raw host-order bytes, 4 per value, inside the named element; the same
    ''' encoding as WriteNodeAndElementIds.
    ''' </summary>
    Private Shared Sub WriteBase64Integer(ByVal Writer As System.Xml.XmlWriter, ByVal elementName As String, ByVal values As List(Of Integer))

        Dim bytes(values.Count * 4 - 1) As Byte
        Buffer.BlockCopy(values.ToArray, 0, bytes, 0, bytes.Length)
        Writer.WriteStartElement(elementName)
        Writer.WriteString(Base64StringForFile(bytes))
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' 4 bytes per Single, copied in host byte order.
    ''' </summary>
    Private Sub WriteBase64Single(ByVal Writer As System.Xml.XmlWriter, ByVal elementName As String, ByVal values As List(Of Single))

        Dim bytes(values.Count * 4 - 1) As Byte
        Buffer.BlockCopy(values.ToArray, 0, bytes, 0, bytes.Length)
        Writer.WriteStartElement(elementName)
        Writer.WriteString(Base64StringForFile(bytes))
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' 8 bytes per Double, copied in host byte order; ReadBase64Double reads such blocks with
    ''' bigEndian False.
    ''' </summary>
    Private Sub WriteBase64Double(ByVal Writer As System.Xml.XmlWriter, ByVal elementName As String, ByVal values As List(Of Double))

        Dim bytes(values.Count * 8 - 1) As Byte
        Buffer.BlockCopy(values.ToArray, 0, bytes, 0, bytes.Length)
        Writer.WriteStartElement(elementName)
        Writer.WriteString(Base64StringForFile(bytes))
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Base64-encodes and breaks the text into lines of 64 characters, each ending in CRLF.
    ''' Example: 100 characters give i = 0 to 99 \ 64 = 1, a full 64-character line then a
    ''' 36-character line; 128 characters give exactly two full lines. Empty input still yields one
    ''' CRLF, because -1 integer-divided by 64 is 0.
    ''' </summary>
    Private Shared Function Base64StringForFile(ByVal bytes() As Byte) As String
        Dim s As String = Convert.ToBase64String(bytes)
        Dim s2 As New System.Text.StringBuilder
        Dim lineLength As Integer = 64
        For i As Integer = 0 To (s.Length - 1) \ lineLength
            If i * lineLength + lineLength <= s.Length Then
                s2.Append(s.Substring(i * lineLength, lineLength) & vbCrLf)
            Else
                s2.Append(s.Substring(i * lineLength, s.Length - i * lineLength) & vbCrLf)
            End If
        Next
        Return s2.ToString
    End Function

    ''' <summary>
    ''' Reinterprets the Double's bits as Int64, swaps them from network (big-endian) order to host
    ''' order with IPAddress.NetworkToHostOrder, and reinterprets them back; on a big-endian host
    ''' the bits are unchanged. Used for value blocks of files before format 31.
    ''' </summary>
    Private Function NetworkToHostOrder(ByVal value As Double) As Double
        Return BitConverter.Int64BitsToDouble(System.Net.IPAddress.NetworkToHostOrder(BitConverter.DoubleToInt64Bits(value)))
    End Function
    ''' <summary>
    ''' Inverse of NetworkToHostOrder, producing big-endian bits from host order.
    ''' </summary>
    Private Function HostToNetworkOrder(ByVal value As Double) As Double
        Return BitConverter.Int64BitsToDouble(System.Net.IPAddress.HostToNetworkOrder(BitConverter.DoubleToInt64Bits(value)))
    End Function

    ''' <summary>
    ''' Reads the id lists written by WriteNodeAndElementIds, keyed by variable; ReadLimlFile needs
    ''' them to place values for formats 31 and later. Both dictionaries are always replaced by new
    ''' ones, so older formats return them empty. Each loop moves into the first matching child,
    ''' steps through same-named siblings and moves back to the parent, leaving the navigator where
    ''' it started for the next read.
    ''' </summary>
    Public Shared Sub ReadNodeAndElementIds(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal fileFormatVersion As Integer, ByVal v33Strain As V33StrainConverter.Meaning, ByRef variablesAndNodes As Dictionary(Of FieldVariableType, Integer()), ByRef variablesAndElems As Dictionary(Of FieldVariableType, Integer()))
        variablesAndNodes = New Dictionary(Of FieldVariableType, Integer())
        variablesAndElems = New Dictionary(Of FieldVariableType, Integer())

        If fileFormatVersion < 31 Then
            Exit Sub
        End If
        If xpiter.Current.MoveToChild("nodeids", "") Then
            Do
                ' Short names are mapped to ids with the v33Strain option; ReadLimlFile maps value
                ' elements the same way when called with the same option, so the keys match.
                Dim FieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.GetAttribute("name", ""), v33Strain)
                ' Ids are read in host byte order, matching how WriteNodeAndElementIds wrote them.
                Dim nodes() As Integer = ReadBase64Integer(xpiter, False)
                variablesAndNodes(FieldVariableId) = nodes
            Loop While xpiter.Current.MoveToNext("nodeids", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("elementnodeids", "") Then
            Do
                Dim FieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.GetAttribute("name", ""), v33Strain)
                Dim elems() As Integer = ReadBase64Integer(xpiter, False)
                variablesAndElems(FieldVariableId) = elems
            Loop While xpiter.Current.MoveToNext("elementnodeids", "")
            xpiter.Current.MoveToParent()
        End If

    End Sub

    ''' <summary>
    ''' Loads data written by WriteLimlFile from the element under the navigator: single values,
    ''' globals, node variables and element variables, then for formats up to 3 the older per-node
    ''' and per-element attribute layout. Formats 31 and later place values by the id lists from
    ''' ReadNodeAndElementIds; earlier ones carry their own big-endian id and value blocks. Old
    ''' principal-stress data is then converted and the callback receives every variable id. Element
    ''' data needs SetMaxElementNodes to have run.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal mesh As MeshClass, ByVal CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, ByVal is2DOrAxi As Boolean, ByVal fileFormatVersion As Integer, ByVal solver As SolverType, ByVal v33Strain As V33StrainConverter.Meaning, ByVal components As ComponentCollection, ByVal variablesAndNodes As Dictionary(Of FieldVariableType, Integer()), ByVal variablesAndElems As Dictionary(Of FieldVariableType, Integer()))

        If xpiter.Current.MoveToChild("singlevalue", "") Then
            Do
                Dim singleValueId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                Dim readValue As Double = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("value", ""))
                ' Goes through the SingleValue setter; a parsed value is never Nothing, so it is
                ' stored.
                Me.SingleValue(singleValueId) = readValue
            Loop While xpiter.Current.MoveToNext("singlevalue", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("globalvariable", "") Then
            Do
                Dim fieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.GetAttribute("name", ""), V33StrainConverter.Meaning.DontTouch)
                ' Globals are always read with DontTouch, whatever v33Strain says, and set
                ' straight into the dictionary.
                Me.GlobalItems(fieldVariableId) = CommonUtilities.ValDbl(xpiter.Current.Value)
            Loop While xpiter.Current.MoveToNext("globalvariable", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("nodevariable", "") Then
            Do
                Dim fieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.GetAttribute("name", ""), v33Strain)
                ' Created here so the variable exists even if no values follow; values are then
                ' written through NodeValue.
                If Not NodeItems.ContainsKey(fieldVariableId) Then
                    Me.NewNodeItem(fieldVariableId)
                End If

                If fileFormatVersion >= 31 Then
                    ' The id list for this variable must exist; value i goes to node nodes(i).
                    ' Example: nodes {5, 9} and results {1.5, 2.0} set node 5 to 1.5 and node 9 to
                    ' 2.0.
                    Dim nodes() As Integer = variablesAndNodes(fieldVariableId)
                    If DoublePrecision Then
                        Dim results() As Double = ReadBase64Double(xpiter, "valuesdouble", False)
                        For index As Integer = 0 To nodes.Length - 1
                            NodeValue(fieldVariableId, nodes(index)) = results(index)
                        Next
                    Else
                        ' Singles widen to Double through the NodeValue setter.
                        Dim results() As Single = ReadBase64Single(xpiter, "valuessingle")
                        For index As Integer = 0 To nodes.Length - 1
                            NodeValue(fieldVariableId, nodes(index)) = results(index)
                        Next
                    End If
                Else
                    ' Pre-31 layout: the node ids sit in a nodes child in big-endian order. Moving
                    ' back to the parent is needed because ReadBase64Double looks for its values
                    ' child from the variable element.
                    xpiter.Current.MoveToChild("nodes", "")
                    Dim nodes() As Integer = ReadBase64Integer(xpiter, True)
                    xpiter.Current.MoveToParent()

                    Dim results() As Double = ReadBase64Double(xpiter, "values", True)

                    For index As Integer = 0 To nodes.Length - 1
                        NodeValue(fieldVariableId, nodes(index)) = results(index)
                    Next
                End If
                ' Extrema are read from the variable element after its values.
                Me.NodeItems(fieldVariableId).MaxAndMin.ReadLimlFile(xpiter, components)
            Loop While xpiter.Current.MoveToNext("nodevariable", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("elementnodevariable", "") Then
            Do
                Dim fieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.GetAttribute("name", ""), v33Strain)
                ' Created before reading so SetAllLocalNodeValues has a target; NewElementItem
                ' throws if SetMaxElementNodes has not run.
                If Not ElementItems.ContainsKey(fieldVariableId) Then
                    NewElementItem(fieldVariableId)
                End If

                If fileFormatVersion >= 31 Then
                    Dim elements() As Integer = variablesAndElems(fieldVariableId)
                    If DoublePrecision Then
                        Dim results() As Double = ReadBase64Double(xpiter, "valuesdouble", False)
                        ' index walks the flat value block, each element taking Etype consecutive
                        ' entries from the mesh. Example: elements {3, 7} with Etype 4 and 8 read
                        ' entries 0–3 for element 3 and 4–11 for element 7.
                        Dim index As Integer = 0
                        For elementIndex As Integer = 0 To elements.Length - 1
                            Dim etype As Integer = mesh.Element(elements(elementIndex)).EType
                            ElementItems(fieldVariableId).SetAllLocalNodeValuesDouble(elements(elementIndex), results, etype, index)
                            index += etype
                        Next
                    Else
                        Dim results() As Single = ReadBase64Single(xpiter, "valuessingle")
                        Dim index As Integer = 0
                        For elementIndex As Integer = 0 To elements.Length - 1
                            Dim etype As Integer = mesh.Element(elements(elementIndex)).EType
                            ElementItems(fieldVariableId).SetAllLocalNodeValuesSingle(elements(elementIndex), results, etype, index)
                            index += etype
                        Next
                    End If
                Else
                    ' Pre-31 element layout: big-endian ids in an elements child, then a
                    ' big-endian values child read from the variable element.
                    xpiter.Current.MoveToChild("elements", "")
                    Dim elements() As Integer = ReadBase64Integer(xpiter, True)
                    xpiter.Current.MoveToParent()

                    Dim results() As Double = ReadBase64Double(xpiter, "values", True)
                    Dim index As Integer = 0
                    For elementIndex As Integer = 0 To elements.Length - 1
                        Dim etype As Integer = mesh.Element(elements(elementIndex)).EType
                        ElementItems(fieldVariableId).SetAllLocalNodeValuesDouble(elements(elementIndex), results, etype, index)
                        index += etype
                    Next
                End If
                Me.ElementItems(fieldVariableId).MaxAndMin.ReadLimlFile(xpiter, components)
            Loop While xpiter.Current.MoveToNext("elementnodevariable", "")
            xpiter.Current.MoveToParent()
        End If

        'we read files created before file version 4, which had XML-based data
        If fileFormatVersion <= 3 Then

            ' Format 3 and older: each node element carries nid plus one attribute per variable
            ' short name; attributes whose name maps to an id of 0 or less are ignored.
            If xpiter.Current.MoveToChild("node", "") Then
                Do
                    Dim nodeId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("nid", ""))

                    If xpiter.Current.MoveToFirstAttribute Then
                        Do
                            If xpiter.Current.Name <> "nid" Then
                                Dim fieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.Name, v33Strain)
                                If fieldVariableId > 0 Then
                                    Dim readValue As Double = CommonUtilities.ValDbl(xpiter.Current.Value)
                                    NodeValue(fieldVariableId, nodeId) = readValue
                                End If
                            End If
                        Loop While xpiter.Current.MoveToNextAttribute
                        ' Moves from the last attribute back to the node element so MoveToNext
                        ' finds the next node sibling.
                        xpiter.Current.MoveToParent()
                    End If
                Loop While xpiter.Current.MoveToNext("node", "")
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("elem", "") Then
                Do
                    ' Each elem element holds localnode children whose id attribute is the local
                    ' node number and whose other attributes are variable values; these go through
                    ' the ElementValue setter, which needs MaxElementNodes set.
                    Dim elemId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("eid", ""))

                    If xpiter.Current.MoveToChild("localnode", "") Then
                        Do
                            Dim localNodeId As Integer = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                            If xpiter.Current.MoveToFirstAttribute Then
                                Do
                                    If xpiter.Current.Name <> "id" Then
                                        Dim fieldVariableId As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(xpiter.Current.Name, v33Strain)
                                        If fieldVariableId > 0 Then
                                            ElementValue(fieldVariableId, elemId, localNodeId) = CommonUtilities.ValDbl(xpiter.Current.Value)
                                        End If
                                    End If
                                Loop While xpiter.Current.MoveToNextAttribute
                                ' Back from the last attribute to the localnode element before
                                ' moving to its next sibling.
                                xpiter.Current.MoveToParent()
                            End If
                        Loop While xpiter.Current.MoveToNext("localnode", "")
                        xpiter.Current.MoveToParent()
                    End If
                Loop While xpiter.Current.MoveToNext("elem", "")
                xpiter.Current.MoveToParent()
            End If
        End If


        ' Runs after all layouts are read so it sees every principal-stress variable; the solver
        ' comparison tells it whether the internal solver produced the results.
        Convert2dAxiPrincipalStressToInPlane(mesh, is2DOrAxi, fileFormatVersion, solver = SolverType.Internal)

        ' Called after the conversion, so the ids passed include the in-plane variables and
        ' exclude the ones the conversion deleted.
        CreateFieldMacrosFromFieldVariables(Me.VariableTypes)
    End Sub

    ''' <summary>
    ''' Applies only to files of format 7 or older holding principal stress 1 or 2. Each store's
    ''' dimension is judged: 3 when principal 3 exists, 2 when principal 1 and 2 both exist, -1 when
    ''' only one of them exists, 0 when none. It is compared with the desired dimension, 2 for 2D or
    ''' axisymmetric models from the internal solver and 3 otherwise; a mismatch in either store
    ''' marks both -1.
    ''' </summary>
    Private Sub Convert2dAxiPrincipalStressToInPlane(ByVal mesh As MeshClass, ByVal is2DOrAxi As Boolean, ByVal fileFormatVersion As Integer, ByVal internalSolver As Boolean)
        Dim nodeDimensions As Integer = 0
        Dim elementDimensions As Integer = 0
        If fileFormatVersion <= 7 And (Me.HasVariable(FieldVariableType.StressPrincipal1) Or Me.HasVariable(FieldVariableType.StressPrincipal2)) Then
            Dim desiredDimensions As Integer 'desiredDimensions=3 still works for files with in-plane stresses saved as 3D and read back in as in-plane
            If is2DOrAxi And internalSolver Then
                desiredDimensions = 2
            Else
                desiredDimensions = 3
            End If
            If NodeItem(FieldVariableType.StressPrincipal3) IsNot Nothing Then
                nodeDimensions = 3
            ElseIf NodeItem(FieldVariableType.StressPrincipal1) IsNot Nothing And NodeItem(FieldVariableType.StressPrincipal2) IsNot Nothing Then
                nodeDimensions = 2
            ElseIf NodeItem(FieldVariableType.StressPrincipal1) IsNot Nothing Or NodeItem(FieldVariableType.StressPrincipal2) IsNot Nothing Then
                nodeDimensions = -1
            End If
            If ElementItem(FieldVariableType.StressPrincipal3) IsNot Nothing Then
                elementDimensions = 3
            ElseIf ElementItem(FieldVariableType.StressPrincipal1) IsNot Nothing And ElementItem(FieldVariableType.StressPrincipal2) IsNot Nothing Then
                elementDimensions = 2
            ElseIf ElementItem(FieldVariableType.StressPrincipal1) IsNot Nothing Or ElementItem(FieldVariableType.StressPrincipal2) IsNot Nothing Then
                elementDimensions = -1
            End If

            ' Example: a 3D model whose node store has principal 1 and 2 but not 3 gives
            ' nodeDimensions 2 against desired 3, so both become -1 and nothing is converted; a 2D
            ' internal-solver model with the same data keeps 2 and is converted.
            If ((nodeDimensions <> desiredDimensions) And nodeDimensions > 0) Or ((elementDimensions <> desiredDimensions) And elementDimensions > 0) Then
                nodeDimensions = -1
                elementDimensions = -1
            End If

        End If
        ' Newer files leave both at 0 and skip both the message and the conversion. A -1 in either
        ' store reports one message and converts neither store.
        If nodeDimensions = -1 Or elementDimensions = -1 Then
            'Don't know what software created a file with some principal stresses and not others
            CommonCode.FileReadError("Cannot determine if the principal stresses are in-plane or 3D. Treating them as 3D.")
        Else
            ' In-plane node data is copied node by node into the principal1plane and
            ' principal2plane variables, created through the NodeValue setter, and the variables
            ' stored under ids 39 and 40 are then removed from the node store.
            If nodeDimensions = 2 Then
                For node As Integer = 1 To mesh.NumberOfNodes
                    NodeValue(FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate("principal1plane", V33StrainConverter.Meaning.DontTouch), node) = NodeValue(FieldVariableType.StressPrincipal1, node)
                    NodeValue(FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate("principal2plane", V33StrainConverter.Meaning.DontTouch), node) = NodeValue(FieldVariableType.StressPrincipal2, node)
                Next
                NodeItems.Delete(39)
                NodeItems.Delete(40)
            End If
            ' Same copy for each element local node up to its Etype, followed by removal of ids 39
            ' and 40 from the element store; the ElementValue writes need MaxElementNodes.
            If elementDimensions = 2 Then
                For iElem As Integer = 1 To mesh.NumberOfElements
                    For iNode As Integer = 1 To mesh.Element(iElem).EType
                        ElementValue(FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate("principal1plane", V33StrainConverter.Meaning.DontTouch), iElem, iNode) = ElementValue(FieldVariableType.StressPrincipal1, iElem, iNode)
                        ElementValue(FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate("principal2plane", V33StrainConverter.Meaning.DontTouch), iElem, iNode) = ElementValue(FieldVariableType.StressPrincipal2, iElem, iNode)
                    Next
                Next
                ElementItems.Delete(39)
                ElementItems.Delete(40)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decodes the current element's text into 4-byte integers, swapping each from big-endian when
    ''' bigEndian is set for pre-31 files. Buffer.BlockCopy copies the whole byte count, so the
    ''' block length must be a multiple of 4.
    ''' </summary>
    Private Shared Function ReadBase64Integer(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal bigEndian As Boolean) As Integer()
        Dim bytes() As Byte = System.Convert.FromBase64String(xpiter.Current.Value)
        Dim values(bytes.Length \ 4 - 1) As Integer
        Buffer.BlockCopy(bytes, 0, values, 0, bytes.Length)
        If bigEndian Then
            For index As Integer = 0 To values.Length - 1
                values(index) = System.Net.IPAddress.NetworkToHostOrder(values(index))
            Next
        End If
        Return values
    End Function
    ''' <summary>
    ''' Reads the named child of the current element as 8-byte doubles and returns to the parent, so
    ''' calls can follow one another from the same variable element. A precision mismatch is passed
    ''' to FileReadError. Big-endian blocks from pre-31 files are byte-swapped through
    ''' NetworkToHostOrder.
    ''' </summary>
    Private Function ReadBase64Double(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal elementName As String, ByVal bigEndian As Boolean) As Double()
        If Not DoublePrecision Then
            CommonCode.FileReadError("Double precision data in single precision solution.")
        End If
        xpiter.Current.MoveToChild(elementName, "")
        Dim bytes() As Byte = System.Convert.FromBase64String(xpiter.Current.Value)
        xpiter.Current.MoveToParent()
        Dim values(bytes.Length \ 8 - 1) As Double
        Buffer.BlockCopy(bytes, 0, values, 0, bytes.Length)
        If bigEndian Then
            For index As Integer = 0 To values.Length - 1
                values(index) = Me.NetworkToHostOrder(values(index))
            Next
        End If
        Return values
    End Function
    ''' <summary>
    ''' Single blocks are only written in host order, so there is no swap option; otherwise it
    ''' mirrors ReadBase64Double with 4 bytes per value.
    ''' </summary>
    Private Function ReadBase64Single(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal elementName As String) As Single()
        If DoublePrecision Then
            CommonCode.FileReadError("Single precision data in double precision solution.")
        End If
        xpiter.Current.MoveToChild(elementName, "")
        Dim bytes() As Byte = System.Convert.FromBase64String(xpiter.Current.Value)
        xpiter.Current.MoveToParent()
        Dim values(bytes.Length \ 4 - 1) As Single
        Buffer.BlockCopy(bytes, 0, values, 0, bytes.Length)
        Return values
    End Function
    ''' <summary>
    ''' True when there are no node variables, element variables or single values; global values and
    ''' complex-modulus arrays are not considered, so a collection holding only globals counts as
    ''' empty.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return (Me.NodeItems.Count = 0 And Me.ElementItems.Count = 0 And Me.SingleValueItems.Count = 0)
    End Function

    'Fills the in-memory table with the variables in fieldVariables
    Public Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer, ByVal fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer
        ' Each variable listed in the table options takes the next column after columnOffset,
        ' headed by its display name or N/A. Rows start after the table's existing rows; values
        ' are converted to user units except NoValue, which is stored as it is. Node and
        ' element-node domains write one row per listed node or element node, globals a single
        ' row. The return value is 1 in every case.
        Dim nextColumn As Integer = columnOffset
        Dim firstRow As Integer = table.NumberOfRows + 1
        For Each fieldVariableId As FieldVariableType In table.Options.GetFieldVariables

            nextColumn += 1
            If fieldVarInfo.ContainsKey(fieldVariableId) Then
                table(nextColumn) = fieldVarInfo(fieldVariableId).DisplayName
            Else
                table(nextColumn) = "N/A"
            End If

            Select Case table.Options.DomainType
                Case TableOptions.VariableDomainType.Node
                    If NodeItems.ContainsKey(fieldVariableId) Then
                        Dim nextRow As Integer = firstRow
                        For Each node As Integer In table.Options.GetNodes
                            Dim cellValue As Double = NodeItems(fieldVariableId)(node)
                            If cellValue = NoValue Then
                                table.ValueAt(nextRow, nextColumn, DoublePrecision) = NoValue
                            Else
                                table.ValueAt(nextRow, nextColumn, DoublePrecision) = table.Options.FieldVariableUnit(fieldVariableId).ConvertToUser(cellValue)
                            End If
                            nextRow += 1
                        Next
                    Else
                        ' A variable missing from the store fills NumberOfAnyNodes rows of its
                        ' column with NoValue.
                        For node As Integer = 1 To table.Options.NumberOfAnyNodes
                            table.ValueAt(node + firstRow - 1, nextColumn, DoublePrecision) = NoValue
                        Next
                    End If
                Case TableOptions.VariableDomainType.ElementNode
                    If ElementItems.ContainsKey(fieldVariableId) Then
                        Dim nextRow As Integer = firstRow
                        ' Element-node rows are addressed by element id and local node from the
                        ' options' list, in list order.
                        For Each enp As ElementNode In table.Options.GetElementNodes
                            Dim cellValue As Double = (ElementItems(fieldVariableId))(enp.ElemId, enp.LocalNode)
                            If cellValue = NoValue Then
                                table.ValueAt(nextRow, nextColumn, DoublePrecision) = NoValue
                            Else
                                table.ValueAt(nextRow, nextColumn, DoublePrecision) = table.Options.FieldVariableUnit(fieldVariableId).ConvertToUser(cellValue)
                            End If
                            nextRow += 1
                        Next
                    Else
                        For node As Integer = 1 To table.Options.NumberOfAnyNodes
                            table.ValueAt(node + firstRow - 1, nextColumn, DoublePrecision) = NoValue
                        Next
                    End If
                Case TableOptions.VariableDomainType.GlobalVar
                    ' A global occupies only the first new row of its column.
                    Dim globalVarValue As Double? = Me.GlobalValue(fieldVariableId)
                    If globalVarValue IsNot Nothing Then
                        table.ValueAt(firstRow, nextColumn, DoublePrecision) = table.Options.FieldVariableUnit(fieldVariableId).ConvertToUser(globalVarValue.Value)
                    Else
                        table.ValueAt(firstRow, nextColumn, DoublePrecision) = NoValue
                    End If
            End Select
        Next

        ' Example: with 5 existing rows and 10 anynodes, the 0 goes to row 15 of column 1.
        If nextColumn = columnOffset AndAlso table.Options.NumberOfAnyNodes > 0 Then
            'add at least one empty row to the table so that the table length is the number of anynodes
            table.ValueAt(table.Options.NumberOfAnyNodes + table.NumberOfRows, 1, DoublePrecision) = 0
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Largest absolute extreme among up to six node variables, real and imaginary parts, read from
    ''' their stored MaxAndMin rather than from the node arrays, so GenerateMaxAndMin or a file read
    ''' must have filled them. Absent variables are skipped; with none present the result is 0.
    ''' </summary>
    Public Function MaximumDisplacement(ByVal XFieldVariable As FieldVariableType, ByVal YFieldVariable As FieldVariableType, ByVal ZFieldVariable As FieldVariableType, ByVal XImaginaryFieldVariable As FieldVariableType, ByVal YImaginaryFieldVariable As FieldVariableType, ByVal ZImaginaryFieldVariable As FieldVariableType) As Double
        Dim result As Double = 0
        If NodeItems.ContainsKey(XFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(XFieldVariable).MaxAndMin), result)
        End If

        If NodeItems.ContainsKey(YFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(YFieldVariable).MaxAndMin), result)
        End If

        If NodeItems.ContainsKey(ZFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(ZFieldVariable).MaxAndMin), result)
        End If


        If NodeItems.ContainsKey(XImaginaryFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(XImaginaryFieldVariable).MaxAndMin), result)
        End If

        If NodeItems.ContainsKey(YImaginaryFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(YImaginaryFieldVariable).MaxAndMin), result)
        End If

        If NodeItems.ContainsKey(ZImaginaryFieldVariable) Then
            result = Math.Max(MaxAbsoluteValue(NodeItems(ZImaginaryFieldVariable).MaxAndMin), result)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Larger of the absolute maximum and the absolute minimum. Example: DataMax 3 and DataMin -7
    ''' give 7.
    ''' </summary>
    Private Function MaxAbsoluteValue(ByVal maxAndMin As MaxAndMinClass) As Double
        Return Math.Max(Math.Abs(maxAndMin.DataMax), Math.Abs(maxAndMin.DataMin))
    End Function

    ''' <summary>
    ''' Stored values are not converted here: with convertValues True the only effect is marking
    ''' graphics dirty, and False throws.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        If convertValues Then
            ViewChanges.LightGraphics = True
        Else
            Throw New System.Exception("E293455")
        End If
    End Sub


    ''' <summary>
    ''' Registers every node and element variable in the summary collection through each variable's
    ''' UpdateSummary, and every global id with the value 0.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldVariablesSummary As SolutionVariableCollection)
        For Each FieldVar As NodeFieldVariable In NodeItems.Values
            FieldVar.UpdateSummary(fieldVariablesSummary)
        Next
        For Each FieldVar As ElementFieldVariable In ElementItems.Values
            FieldVar.UpdateSummary(fieldVariablesSummary)
        Next
        For Each fieldVariableId As FieldVariableType In GlobalItems.Keys
            fieldVariablesSummary.GlobalValue(fieldVariableId) = 0
        Next
    End Sub

    ''' <summary>
    ''' Compares this collection, the reference, with a trial collection and appends a message for
    ''' each variable that differs, returning Nothing when none do. The group scale is the largest
    ''' absolute extreme over all reference node and element variables. Some derived variables are
    ''' skipped, vector components are scaled by their vector's largest component, and a reference
    ''' StressVonMisesTop is matched with a ply variable in the trial. Variables missing from the
    ''' trial are reported, except rotations or discrete variables whose reference extremes are both
    ''' 0.
    ''' </summary>
    Public Function CompareSolution(ByVal trialFieldVariables As SolutionVariableCollection, ByVal leadingText As String, ByVal isModeShape As Boolean) As String
        ' Starts at the default 0, so with no stored variables the group scale stays 0.
        Dim maxAbsVal As Double
        Dim result As String = Nothing
        For Each oneField As FieldVariableType In NodeItems.Keys
            maxAbsVal = Math.Max(maxAbsVal, MaxAbsoluteValue(NodeItems(oneField).MaxAndMin))
        Next
        For Each oneField As FieldVariableType In ElementItems.Keys
            maxAbsVal = Math.Max(maxAbsVal, MaxAbsoluteValue(ElementItems(oneField).MaxAndMin))
        Next
        ' Node values are compared first, then element values; dict holds only the current store's
        ' variables, so vector component lookups stay within that store.
        For Each locationType As SolutionVariableCollection.FieldVariableThingType In {SolutionVariableCollection.FieldVariableThingType.NodeValues, SolutionVariableCollection.FieldVariableThingType.ElementValues}
            Dim dict As New Dictionary(Of FieldVariableType, IFieldVariableClass)
            Select Case locationType
                Case FieldVariableThingType.NodeValues
                    For Each oneField As FieldVariableType In NodeItems.Keys
                        dict(oneField) = NodeItems(oneField)
                    Next
                Case FieldVariableThingType.ElementValues
                    For Each oneField As FieldVariableType In ElementItems.Keys
                        dict(oneField) = ElementItems(oneField)
                    Next
            End Select
            For Each fieldVariableId As FieldVariableType In dict.Keys
                ' Force-per-length WU and VW and the listed short names are not compared.
                If fieldVariableId <> FieldVariableType.ForcePerLengthWU And fieldVariableId <> FieldVariableType.ForcePerLengthVW And _
                   FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "bendingmomy" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "bendingmomz" And _
                   FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal1plane" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal2plane" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal1b" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal2b" And _
                   FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal1m" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal2m" And _
                   FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal1u" And FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) <> "principal2u" Then
                    ' Padded to 50 characters so the appended diagnostics line up.
                    Dim leadingTextLocal As String = (leadingText & FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId) & " ").PadRight(50)

                    'Choose max value of a vector as max value of one component so it can be compared relative to the vector or the coordinate components
                    Dim maxAbsValLocal As Double
                    ' For a variable FieldMacroVector ties to a vector, the scale is the largest
                    ' absolute extreme among the X, Y and Z components present in this store, so a
                    ' small component is judged against the whole vector; below 1e-6 the group
                    ' scale is used instead.
                    Dim vectorMag As FieldVariableType = FieldMacroVector.VectorMag(fieldVariableId)
                    If vectorMag <> FieldVariableType.None Then
                        maxAbsValLocal = 0
                        If dict.ContainsKey(FieldMacroVector.VectorXComponent(vectorMag)) Then
                            maxAbsValLocal = Math.Max(maxAbsValLocal, MaxAbsoluteValue(dict(FieldMacroVector.VectorXComponent(vectorMag)).MaxAndMin))
                        End If
                        If dict.ContainsKey(FieldMacroVector.VectorYComponent(vectorMag)) Then
                            maxAbsValLocal = Math.Max(maxAbsValLocal, MaxAbsoluteValue(dict(FieldMacroVector.VectorYComponent(vectorMag)).MaxAndMin))
                        End If
                        If dict.ContainsKey(FieldMacroVector.VectorZComponent(vectorMag)) Then
                            maxAbsValLocal = Math.Max(maxAbsValLocal, MaxAbsoluteValue(dict(FieldMacroVector.VectorZComponent(vectorMag)).MaxAndMin))
                        End If
                        If maxAbsValLocal < 0.000001 Then
                            maxAbsValLocal = maxAbsVal
                        End If
                    Else
                        maxAbsValLocal = maxAbsVal
                    End If

                    ' Rotations are handled specially both in the missing-variable check below and
                    ' inside CompareSolutionNode.
                    Dim isRotation As Boolean = fieldVariableId = FieldVariableType.RotationX Or fieldVariableId = FieldVariableType.RotationY Or fieldVariableId = FieldVariableType.RotationZ

                    Dim fieldVariableToLookup As FieldVariableType
                    ' The trial is looked up under PlyVariable(StressVonMises, 1, 1) while the
                    ' reference side keeps its own id.
                    If fieldVariableId = FieldVariableType.StressVonMisesTop Then
                        fieldVariableToLookup = FieldVariableNames.PlyVariable(FieldVariableType.StressVonMises, 1, 1)
                    Else
                        fieldVariableToLookup = fieldVariableId
                    End If

                    Select Case locationType
                        Case SolutionVariableCollection.FieldVariableThingType.NodeValues
                            If trialFieldVariables.NodeItems.ContainsKey(fieldVariableToLookup) Then
                                result &= CompareSolutionNode(trialFieldVariables.NodeItems(fieldVariableToLookup), leadingTextLocal, maxAbsValLocal, isModeShape, isRotation, FieldMacroVector.IsDiscrete(fieldVariableId), NodeItems(fieldVariableId))
                            ElseIf (isRotation Or FieldMacroVector.IsDiscrete(fieldVariableId)) And dict(fieldVariableId).MaxAndMin.DataMax = 0 And dict(fieldVariableId).MaxAndMin.DataMin = 0 Then
                                'the trial solution has no data for this field variable, which is all zero anyway
                            Else
                                result &= leadingText & "Node values absent " & FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId)
                            End If
                        Case SolutionVariableCollection.FieldVariableThingType.ElementValues
                            If trialFieldVariables.ElementItems.ContainsKey(fieldVariableToLookup) Then
                                result &= CompareSolutionElem(trialFieldVariables.ElementItems(fieldVariableToLookup), leadingTextLocal, maxAbsValLocal, ElementItems(fieldVariableId))
                            Else
                                result &= leadingText & "Element values absent " & FieldVariableNames.GetInstance.FieldVariableShortName(fieldVariableId)
                            End If
                    End Select
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns a message for the node with the largest difference, or Nothing. For mode shapes,
    ''' trial values are multiplied by the reference value over the trial value at the node where
    ''' the reference is largest in magnitude, cancelling a mode's arbitrary sign and amplitude.
    ''' Example: reference largest at node 7 with -2 and trial(7) = 4 give factor -0.5, so a trial 4
    ''' becomes -2. A zero trial value there makes the factor 1, as does a non-mode comparison.
    ''' </summary>
    Private Function CompareSolutionNode(ByVal trialNodeValues As NodeFieldVariable, ByVal leadingText As String, ByVal maxAbsVal As Double, ByVal isModeShape As Boolean, ByVal isRotation As Boolean, ByVal noValueIsZero As Boolean, ByVal referenceNodeItem As NodeFieldVariable) As String

        Dim result As String = Nothing
        Dim maxDiff As Double
        Dim tempDiff As Double
        Dim nodeMaxDiff As Integer

        Dim maxAbsValTrial As Double
        Dim maxArgValTrial As Double
        If isModeShape Then
            'Find node with max value in reference model
            maxArgValTrial = 0
            ' Scans nodes 1 to the reference Count; ties keep the first node found.
            For [iN] As Integer = 1 To referenceNodeItem.Count
                If Math.Abs(referenceNodeItem([iN])) > Math.Abs(maxArgValTrial) Then
                    maxArgValTrial = referenceNodeItem([iN])
                    nodeMaxDiff = [iN]
                End If
            Next
            maxAbsValTrial = trialNodeValues(nodeMaxDiff)
            If Not CommonUtilities.NonZero(maxAbsValTrial) Then
                maxArgValTrial = 1
                maxAbsValTrial = 1
            End If
        Else
            'Scale trial values to have same maximum as reference model
            maxAbsValTrial = 1
            maxArgValTrial = 1
        End If

        ' Largest reference magnitude ignoring NoValue; it is only reported, not used for scaling.
        Dim localMax As Double = 0
        For [iN] As Integer = 1 To referenceNodeItem.Count
            If referenceNodeItem([iN]) <> NoValue AndAlso Math.Abs(referenceNodeItem([iN])) > Math.Abs(localMax) Then
                localMax = Math.Abs(referenceNodeItem([iN]))
            End If
        Next

        maxDiff = 0
        For [iN] As Integer = 1 To referenceNodeItem.Count
            ' A rotation that is exactly 0 in the reference and NoValue in the trial counts as no
            ' difference.
            If Not (isRotation And referenceNodeItem([iN]) = 0 And trialNodeValues([iN]) = NoValue) Then
                tempDiff = CommonUtilities.CompValuesDifference(referenceNodeItem([iN]), trialNodeValues([iN]) * maxArgValTrial / maxAbsValTrial, maxAbsVal, noValueIsZero)
            Else
                tempDiff = 0
            End If
            ' Only the worst node is kept; ties keep the lowest node id.
            If tempDiff > maxDiff Then
                maxDiff = tempDiff
                nodeMaxDiff = [iN]
            End If
        Next

        If maxDiff > 0 Then
            result &= leadingText
            ' The reported difference is the scaled trial value minus the reference value at that
            ' node.
            result &= " | Diff error: Difference of " & (trialNodeValues(nodeMaxDiff) * maxArgValTrial / maxAbsValTrial - referenceNodeItem(nodeMaxDiff)).ToString(CommonCode.CompactNumberFormat) & " at node " & CStr(nodeMaxDiff)
        End If
        ' In Visual Basic Nothing compares equal to an empty string, so when no difference was
        ' found no maxima text is added.
        If result <> "" Then
            result &= " | Local max: " & localMax.ToString(CommonCode.CompactNumberFormat) & " Group max: " & maxAbsVal.ToString(CommonCode.CompactNumberFormat)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Element counterpart of CompareSolutionNode, without mode-shape scaling or rotation handling
    ''' and with NoValue not treated as zero. Every element up to the reference Count and every
    ''' local-node slot up to its per-element slot count is compared with the trial at the same
    ''' address, and the worst one is reported with local and group maxima.
    ''' </summary>
    Private Function CompareSolutionElem(ByVal trialElementValue As ElementFieldVariable, ByVal leadingText As String, ByVal maxAbsVal As Double, ByVal elemItem As ElementFieldVariable) As String

        Dim result As String = Nothing
        Dim maxDiff As Double
        Dim tempDiff As Double
        Dim elemMaxDiff As Integer
        Dim nodeMaxDiff As Integer

        Dim localMax As Double = 0
        For iE As Integer = 1 To elemItem.Count
            For [iN] As Integer = 1 To elemItem.GetMaxElementNodes
                If elemItem(iE, [iN]) <> NoValue AndAlso Math.Abs(elemItem(iE, [iN])) > localMax Then
                    localMax = Math.Abs(elemItem(iE, [iN]))
                End If
            Next
        Next

        maxDiff = 0
        For iE As Integer = 1 To elemItem.Count
            For [iN] As Integer = 1 To elemItem.GetMaxElementNodes
                tempDiff = CommonUtilities.CompValuesDifference(elemItem(iE, [iN]), trialElementValue(iE, [iN]), maxAbsVal, False)
                ' The strict comparison keeps the first worst slot in element, then local-node
                ' order.
                If tempDiff > maxDiff Then
                    maxDiff = tempDiff
                    elemMaxDiff = iE
                    nodeMaxDiff = [iN]
                End If
            Next [iN]
        Next iE

        If maxDiff > 0 Then
            result &= leadingText
            result &= " | Diff error: Difference of " & (trialElementValue(elemMaxDiff, nodeMaxDiff) - elemItem(elemMaxDiff, nodeMaxDiff)).ToString(CommonCode.CompactNumberFormat) & " at elem " & CStr(elemMaxDiff) & " local node " & CStr(nodeMaxDiff)
        End If
        If result <> "" Then
            result &= " | Local max: " & localMax.ToString(CommonCode.CompactNumberFormat) & " Group max: " & maxAbsVal.ToString(CommonCode.CompactNumberFormat)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Draws the colour key as NumberOfColors boxes of two triangles each, stacked with band 0
    ''' lowest, then the value labels, variable name and unit, and returns the screen rectangle of
    ''' the unit text for mouse-over. Each box shades from the colour just inside its lower boundary
    ''' to the colour just inside its upper one.
    ''' </summary>
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal theDisplayUnit As UnitClass, ByRef unitMouseOverArea As Rectangle, ByVal maxAndMin As MaxAndMinClass, ByVal displayName As String, ByVal invertColorsVar As FieldVariableType, ByVal components As ComponentCollection)
        Dim colorIndex As Integer

        Dim vertexArray(0 To 6 * Display.NumberOfColors - 1) As SlimDXCommon.VertexPositionNormalColor2
        For colorIndex = 0 To Display.NumberOfColors - 1
            ' Sampling 0.00001 inside each band's edges keeps a box's two colours within its own
            ' band. Example: with 10 colours, band 3 samples 0.30001 at its bottom edge and
            ' 0.39999 at its top.
            Dim color1 As Integer = Display.ColorOf(colorIndex / Display.NumberOfColors + 0.00001, invertColorsVar)
            Dim color2 As Integer = Display.ColorOf((colorIndex + 1) / Display.NumberOfColors - 0.00001, invertColorsVar)

            vertexArray(colorIndex * 6 + 0).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT))
            ' Band colorIndex sits NumberOfColors - 1 - colorIndex row pitches below the top
            ' offset, so the highest band is at the top; positions are in a frame centred on the
            ' screen.
            vertexArray(colorIndex * 6 + 0).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex))
            vertexArray(colorIndex * 6 + 0).position.Z = -0.1
            vertexArray(colorIndex * 6 + 0).normal.Z = -1
            vertexArray(colorIndex * 6 + 0).color = color1

            vertexArray(colorIndex * 6 + 1).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT) + CInt(COLORKEYWIDTH))
            vertexArray(colorIndex * 6 + 1).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex))
            vertexArray(colorIndex * 6 + 1).position.Z = -0.1
            vertexArray(colorIndex * 6 + 1).normal.Z = -1
            vertexArray(colorIndex * 6 + 1).color = color1

            vertexArray(colorIndex * 6 + 2).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT) + CInt(COLORKEYWIDTH))
            ' Upper vertices lie COLORKEYBOXHEIGHT above the lower ones and take color2.
            vertexArray(colorIndex * 6 + 2).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex) - CInt(COLORKEYBOXHEIGHT))
            vertexArray(colorIndex * 6 + 2).position.Z = -0.1
            vertexArray(colorIndex * 6 + 2).normal.Z = -1
            vertexArray(colorIndex * 6 + 2).color = color2

            vertexArray(colorIndex * 6 + 3).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT))
            vertexArray(colorIndex * 6 + 3).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex))
            vertexArray(colorIndex * 6 + 3).position.Z = -0.1
            vertexArray(colorIndex * 6 + 3).normal.Z = -1
            vertexArray(colorIndex * 6 + 3).color = color1

            vertexArray(colorIndex * 6 + 4).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT) + CInt(COLORKEYWIDTH))
            vertexArray(colorIndex * 6 + 4).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex) - CInt(COLORKEYBOXHEIGHT))
            vertexArray(colorIndex * 6 + 4).position.Z = -0.1
            vertexArray(colorIndex * 6 + 4).normal.Z = -1
            vertexArray(colorIndex * 6 + 4).color = color2

            vertexArray(colorIndex * 6 + 5).position.X = -GraphicsWidth / 2 + CSng(CInt(COLORKEYLEFT))
            vertexArray(colorIndex * 6 + 5).position.Y = GraphicsHeight / 2 - CInt(COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors - 1 - colorIndex) - CInt(COLORKEYBOXHEIGHT))
            vertexArray(colorIndex * 6 + 5).position.Z = -0.1
            vertexArray(colorIndex * 6 + 5).normal.Z = -1
            vertexArray(colorIndex * 6 + 5).color = color2
        Next

        ' Queued with the deferred HUD renderer without a texture; the labels follow with the font
        ' texture.
        Dim vb As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertexArray, False)
        vb.RenderHudDeferred(Nothing, False)

        ' The scale comes from the display extremes for the shown components: DisplaySetMin for
        ' the bottom and the MaxAndMin default indexer for the top.
        Dim minValue As Double = maxAndMin.DisplaySetMin(components)
        Dim maxValue As Double = maxAndMin(components)
        Dim labelsVb As VertexBufferWrapper = MakeFieldVariables(Display, slimDXDevice, minValue, maxValue, displayName, theDisplayUnit)
        labelsVb.RenderHudDeferred(SlimDXResources.GetInstance.Texture_Font, False)

        ' Hit area of the unit label: it starts 10 pixels right of the boxes at the top offset
        ' plus NumberOfColors row pitches, is 9 pixels per unit character wide and 13 high, all
        ' scaled by CommonScaleFactor.
        unitMouseOverArea = New Rectangle(CInt(Display.CommonScaleFactor * (COLORKEYLEFT + COLORKEYWIDTH + 10)), _
                               CInt(Display.CommonScaleFactor * (COLORKEYTOP + COLORKEYHEIGHT * (Display.NumberOfColors + 0))), _
                               CInt(Display.CommonScaleFactor * (9 * theDisplayUnit.ToString.Length)), _
                               CInt(Display.CommonScaleFactor * 13.0F))
    End Sub

    Public Sub RenderBottomText(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal bottomText As IList(Of String))
        Dim vb As VertexBufferWrapper = MakeBottomText(Display, slimDXDevice, bottomText)
        vb.RenderHudDeferred(SlimDXResources.GetInstance.Texture_Font, False)
    End Sub

    ''' <summary>
    ''' Builds one text slot per line, 240 vertices each, with lines one row pitch apart starting
    ''' one pitch below the bottom of the colour key.
    ''' </summary>
    Private Function MakeBottomText(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal bottomText As IList(Of String)) As VertexBufferWrapper
        Dim vertexArray() As SlimDXCommon.VertexPositionNormalColorTexture2 = New SlimDXCommon.VertexPositionNormalColorTexture2(0 To 240 * bottomText.Count - 1) {}

        Dim line As Integer
        For Each oneItem As String In bottomText
            SlimDXCommon.MakeScreenText(oneItem, -GraphicsWidth / 2 + CSng(COLORKEYLEFT), GraphicsHeight / 2 - CInt(COLORKEYTOP) - CInt(COLORKEYHEIGHT * Display.NumberOfColors) - CInt(COLORKEYHEIGHT * (line + 1)), vertexArray, line)
            line += 1
        Next

        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertexArray, True)
    End Function

    ''' <summary>
    ''' Labels the NumberOfColors + 1 band boundaries from the top value down in user units, then
    ''' places the layer name above the key in slot N + 1 and the unit below it in slot N + 2,
    ''' filling all N + 3 slots. Example: 4 colours, min 0 and max 100 give labels 100, 75, 50, 25,
    ''' 0 from top to bottom. A minimum above the maximum shows N/A, and equal values repeat the
    ''' minimum.
    ''' </summary>
    Private Shared Function MakeFieldVariables(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal minValue As Double, ByVal maxValue As Double, ByVal LayerNameString As String, ByVal unit As UnitClass) As VertexBufferWrapper
        minValue = unit.ConvertToUser(minValue)
        maxValue = unit.ConvertToUser(maxValue)

        Dim vertexArray() As SlimDXCommon.VertexPositionNormalColorTexture2 = New SlimDXCommon.VertexPositionNormalColorTexture2(0 To 240 * (Display.NumberOfColors + 3) - 1) {}
        Dim color As Integer

        For color = 0 To Display.NumberOfColors
            Dim fieldStr As String
            ' temp falls linearly from maxValue at color 0 to minValue at color NumberOfColors.
            Dim temp As Double = (maxValue - minValue) * (Display.NumberOfColors - color) / Display.NumberOfColors + minValue
            If (maxValue - minValue < 0) Then
                fieldStr = "N/A"
            ElseIf (maxValue - minValue = 0) Then
                fieldStr = minValue.ToString(CommonCode.CompactNumberFormat)
            Else
                fieldStr = temp.ToString(CommonCode.CompactNumberFormat)
            End If
            SlimDXCommon.MakeScreenText(fieldStr, -GraphicsWidth / 2 + CSng(COLORKEYLEFT + COLORKEYWIDTH + 10), _
                             GraphicsHeight / 2 - CInt(COLORKEYTOP) - CInt(COLORKEYHEIGHT * color) + CInt(COLORKEYHEIGHT) + 5, vertexArray, color)
        Next

        color = 0 + Display.NumberOfColors + 1
        SlimDXCommon.MakeScreenText(LayerNameString, -GraphicsWidth / 2 + COLORKEYLEFT, GraphicsHeight / 2 - CInt(COLORKEYTOP) + 2 * COLORKEYHEIGHT + 5, vertexArray, color)

        color = 0 + Display.NumberOfColors + 2
        SlimDXCommon.MakeScreenText(unit.ToString, -GraphicsWidth / 2 + CSng(COLORKEYLEFT + COLORKEYWIDTH + 10), GraphicsHeight / 2 - CInt(COLORKEYTOP) - CInt(COLORKEYHEIGHT * Display.NumberOfColors) - 0, vertexArray, color)


        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertexArray, True)
    End Function

    ''' <summary>
    ''' Draws the contour plot of one variable. Cached data live in SlimDXResources: in smooth mode
    ''' per-vertex colours are baked into the surface buffers and ContourPlotTextures is set to an
    ''' empty array as a marker that they are current; otherwise textures are built and drawn per
    ''' vertex range. Rebuilding textures clears the matching vertex buffer so both are rebuilt
    ''' together. Surfaces and beam surfaces are handled separately, then line elements are drawn as
    ''' thick coloured lines when edges or wireframe are shown.
    ''' </summary>
    Public Sub RenderGraphicsContourPlot(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal maxAndMin As MaxAndMinClass, ByVal thingId As FieldVariableThingType, ByVal beamPoints As Boolean, ByVal fieldVariableIdCommon As FieldVariableType, Optional ByVal multiVariableBaseId As FieldVariableType = FieldVariableType.None)
        ' And binds tighter than OrElse, so the cache is invalidated when the extremes or this
        ' collection changed, or in smooth mode when either surface buffer is missing. The last
        ' case matters because colours are only computed while ContourPlotTextures is Nothing, so
        ' a missing smooth buffer can only be rebuilt with colours if the textures are invalidated
        ' too.
        If maxAndMin.ViewChanges OrElse Me.ViewChanges.LightGraphics OrElse
               displayInfo.SmoothContours And SlimDXResources.GetInstance.VB_Surfaces Is Nothing OrElse
               displayInfo.SmoothContours And SlimDXResources.GetInstance.VB_SurfacesBeams Is Nothing Then
            'if any vertex buffer is invalidated, recreate the textures
            SlimDXCommon.InvalidateContourPlotTextures()
            ' Flags are cleared after invalidating so later frames reuse the cache until something
            ' changes again.
            maxAndMin.ViewChanges = False
            Me.ViewChanges.LightGraphics = False
        End If


        If model.FieldVariablesActive Then
            Dim minValue As Double = maxAndMin.DisplaySetMin(model.Components)
            Dim maxValue As Double = maxAndMin(model.Components)

            If displayInfo.ShowElementSurfaces Then

                Dim vertexValuesSurfaces As Integer() = Nothing
                If SlimDXResources.GetInstance.ContourPlotTextures Is Nothing Then
                    If displayInfo.SmoothContours Then
                        ' Smooth mode computes one colour per surface vertex, consumed by the
                        ' buffer build below.
                        vertexValuesSurfaces = CreateVertexColors(model, displayInfo, slimDXDevice, beamPoints, minValue, maxValue, fieldVariableIdCommon, multiVariableBaseId, thingId, False)
                        SlimDXResources.GetInstance.ContourPlotTextures = {}
                    Else
                        'creates vertices consistent with the surface textures
                        SlimDXResources.GetInstance.ContourPlotTextures = CreateTextures(model, displayInfo, slimDXDevice, beamPoints, minValue, maxValue, fieldVariableIdCommon, multiVariableBaseId, thingId, False)
                    End If
                    ' Clearing the buffer forces it to be rebuilt to match the new textures or
                    ' colours.
                    SlimDXResources.GetInstance.VB_Surfaces = Nothing
                End If
                If SlimDXResources.GetInstance.VB_Surfaces Is Nothing Then
                    ' vertexValuesSurfaces is Nothing in texture mode, or holds the colours just
                    ' computed in smooth mode.
                    model.CreateVertexBufferElements(displayInfo, slimDXDevice, model.AllNodeCoordinatesSingle, vertexValuesSurfaces)
                End If
                displayInfo.ElementFacesAreVisible = True

                ' CreateTextures returns Nothing when the data would be too large, and then
                ' nothing is drawn.
                If SlimDXResources.GetInstance.VB_Surfaces.NumberOfVertices > 0 And SlimDXResources.GetInstance.ContourPlotTextures IsNot Nothing Then

                    ' Clockwise culling applies during the surface pass only; the state is reset
                    ' to no culling afterwards.
                    slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.Clockwise)

                    If displayInfo.SmoothContours Then
                        SlimDXResources.GetInstance.VB_Surfaces.Render(False, True)
                    Else
                        ' FirstVertexInTexture holds one more entry than there are textures:
                        ' texture i covers vertices FirstVertexInTexture(i) to
                        ' FirstVertexInTexture(i + 1) - 1.
                        For i As Integer = 0 To UBound(SlimDXResources.GetInstance.FirstVertexInTexture) - 1
                            SlimDXResources.GetInstance.VB_Surfaces.RenderWithTexture(SlimDXResources.GetInstance.ContourPlotTextures(i), False, SlimDXResources.GetInstance.FirstVertexInTexture(i), SlimDXResources.GetInstance.FirstVertexInTexture(i + 1) - 1, False, Nothing)
                        Next
                    End If

                    slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.None)
                End If

                ' Beam surfaces repeat the same cache logic with their own textures, buffer and
                ' vertex ranges.
                Dim vertexValuesSurfacesBeams As Integer() = Nothing
                If SlimDXResources.GetInstance.ContourPlotTexturesBeams Is Nothing Then
                    If displayInfo.SmoothContours Then
                        vertexValuesSurfacesBeams = CreateVertexColors(model, displayInfo, slimDXDevice, beamPoints, minValue, maxValue, fieldVariableIdCommon, multiVariableBaseId, thingId, True)
                        SlimDXResources.GetInstance.ContourPlotTexturesBeams = {}
                    Else
                        SlimDXResources.GetInstance.ContourPlotTexturesBeams = CreateTextures(model, displayInfo, slimDXDevice, beamPoints, minValue, maxValue, fieldVariableIdCommon, multiVariableBaseId, thingId, True)
                    End If
                    SlimDXResources.GetInstance.VB_SurfacesBeams = Nothing
                End If
                If SlimDXResources.GetInstance.VB_SurfacesBeams Is Nothing Then
                    model.CreateVertexBufferElementsBeams(displayInfo, slimDXDevice, model.AllNodeCoordinatesSingle, vertexValuesSurfacesBeams)
                End If
                displayInfo.ElementFacesAreVisible = True

                If SlimDXResources.GetInstance.VB_SurfacesBeams.NumberOfVertices > 0 And SlimDXResources.GetInstance.ContourPlotTexturesBeams IsNot Nothing Then

                    slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.Clockwise)

                    If displayInfo.SmoothContours Then
                        SlimDXResources.GetInstance.VB_SurfacesBeams.Render(False, True)
                    Else
                        For i As Integer = 0 To UBound(SlimDXResources.GetInstance.FirstVertexInTextureBeams) - 1
                            SlimDXResources.GetInstance.VB_SurfacesBeams.RenderWithTexture(SlimDXResources.GetInstance.ContourPlotTexturesBeams(i), False, SlimDXResources.GetInstance.FirstVertexInTextureBeams(i), SlimDXResources.GetInstance.FirstVertexInTextureBeams(i + 1) - 1, False, Nothing)
                        Next
                    End If

                    slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.None)
                End If

            End If

            'Draw colored lines for line elements
            If displayInfo.ModelEdges Or displayInfo.WireFrame Then

                ' Line values start as NoValue; with beamPoints set they stay so, and ValueToColor
                ' draws them in the no-value colour.
                Dim nodeValues(2) As Double
                nodeValues(0) = NoValue
                nodeValues(1) = NoValue
                nodeValues(2) = NoValue

                Dim vertexArray As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

                For iElement As Integer = 1 To model.NumElements
                    Dim s As ShapeType = model.Mesh.ElementShape(iElement)
                    If (s = ShapeType.Line2 Or s = ShapeType.Line3) AndAlso model.Element(iElement).Visible Then
                        Dim thisFace As New AFace(iElement, 1)

                        If beamPoints = False Then
                            ' Line3 passes local nodes in the order 1, 3, 2 and Line2 passes 1, 2
                            ' with the third left NoValue, the same order CreateTextures uses for
                            ' beam surfaces.
                            nodeValues(0) = Me.Value(model, fieldVariableIdCommon, thingId, iElement, 1)
                            If s = ShapeType.Line3 Then
                                nodeValues(1) = Me.Value(model, fieldVariableIdCommon, thingId, iElement, 3)
                                nodeValues(2) = Me.Value(model, fieldVariableIdCommon, thingId, iElement, 2)
                            Else
                                nodeValues(1) = Me.Value(model, fieldVariableIdCommon, thingId, iElement, 2)
                            End If
                        End If

                        ' The lambda maps each value to a colour with this frame's display range.
                        ElementFacesForRendering.MakeElementEdgeWithThickLine(model, displayInfo, vertexArray, thisFace, Function(v As Double) ValueToColor(v, displayInfo, minValue, maxValue, fieldVariableIdCommon), nodeValues(0), nodeValues(1), nodeValues(2), 3.0)
                    End If
                Next
                Dim renderedLinesFinalVertices As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertexArray.ToArray, True)
                renderedLinesFinalVertices.Render(True, True)

                'make sure alpha lines are prepared before being render on top of face edges
                model.SetColoredLinesDone()

            End If


        End If
    End Sub

    ''' <summary>
    ''' Renders vector arrows, then invalidates the contour textures and clears both dirty flags, so
    ''' a following contour render rebuilds its textures.
    ''' </summary>
    Public Sub RenderGraphicsVectorFieldArrows(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal magFieldVariableId As FieldVariableType, ByVal xFieldVariableId As FieldVariableType, ByVal yFieldVariableId As FieldVariableType, ByVal zFieldVariableId As FieldVariableType, ByVal maxAndMin As MaxAndMinClass)
        Dim vertexBufferWrapper As VertexBufferWrapper = Me.CreateVectorFieldArrows(displayInfo, model, slimDXDevice, maxAndMin, magFieldVariableId, xFieldVariableId, yFieldVariableId, zFieldVariableId)
        If vertexBufferWrapper IsNot Nothing Then
            vertexBufferWrapper.Render(True, False)
        End If

        SlimDXCommon.InvalidateContourPlotTextures()
        maxAndMin.ViewChanges = False
        Me.ViewChanges.LightGraphics = False
    End Sub

    ''' <summary>
    ''' Builds one arrow per visible node with at least one component value. Each node's vector is
    ''' its components divided by the display maximum, missing components counting as 0; an arrow
    ''' template is mirrored and sized by symbol size over zoom, stretched by the vector's relative
    ''' length, collapsed when the magnitude is absent or outside the display range, rotated to the
    ''' vector direction, moved to the node and coloured by magnitude. A zoom factor of 0 returns
    ''' Nothing.
    ''' </summary>
    Public Function CreateVectorFieldArrows(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal sourceOfMinAndMax As MaxAndMinClass, ByVal magFieldVarId As FieldVariableType, ByVal xFieldVarId As FieldVariableType, ByVal yFieldVarId As FieldVariableType, ByVal zFieldVarId As FieldVariableType) As VertexBufferWrapper
        Dim VertexArray() As SlimDXCommon.VertexPositionColor2 = Nothing
        Dim line As Integer 'used as an loop index more than once
        Dim numLines As Integer

        ' Indexed by node id; nodes without data keep a zero vector and are skipped when arrows
        ' are placed.
        Dim displacementVectorDisplacementCoords(Model.NumNodes) As SlimDX.Vector3
        If Display.ZoomFactor = 0 Then
            Return Nothing
        End If

        '************************************************************
        'Calculate the length of arrow lines
        '************************************************************
        line = 0
        numLines = 0
        Dim minValue As Double = sourceOfMinAndMax.DisplaySetMin(Model.Components)

        Dim maxValue As Double = sourceOfMinAndMax(Model.Components)

        For node As Integer = 1 To Model.NumNodes
            If Model.NodeVisible(node) AndAlso ((Not Me.NodeValue(xFieldVarId, node) = NoValue) Or (Not Me.NodeValue(yFieldVarId, node) = NoValue) Or (Not Me.NodeValue(zFieldVarId, node) = NoValue)) Then

                Dim x As Double = Me.NodeValue(xFieldVarId, node)
                Dim y As Double = Me.NodeValue(yFieldVarId, node)
                Dim z As Double = Me.NodeValue(zFieldVarId, node)
                If x = NoValue Then x = 0
                If y = NoValue Then y = 0
                If z = NoValue Then z = 0

                ' Example: maximum 10 and components (3, 4, 0) give (0.3, 0.4, 0) of length 0.5,
                ' so the arrow is drawn at half the template length.
                displacementVectorDisplacementCoords(node).X = CSng(x / maxValue)
                displacementVectorDisplacementCoords(node).Y = CSng(y / maxValue)
                displacementVectorDisplacementCoords(node).Z = CSng(z / maxValue)
            End If
        Next

        ' Eight vertices are reserved per visible node whether or not it gets an arrow; unused
        ' slots stay at their zero default.
        For node As Integer = 1 To Model.NumNodes
            If Model.NodeVisible(node) Then
                numLines += 8
            End If
        Next

        ' With no visible nodes the array is resized to length 0.
        ReDim Preserve VertexArray(numLines - 1)
        ' With the minimum above the maximum no arrows are placed and the buffer holds only zero
        ' vertices.
        If maxValue >= minValue Then

            For node As Integer = 1 To Model.NumNodes
                If displacementVectorDisplacementCoords(node).Length <> 0 Then
                    Dim magFieldVariableValue As Double
                    magFieldVariableValue = Me.NodeValue(magFieldVarId, node)

                    ' line is treated as advanced past the new vertices: the arrow's first vertex
                    ' is line minus the returned count.
                    Dim arrowVertices As Integer = SlimDXCommon.MakeFaceLoadArrow(VertexArray, line)
                    Dim beginarrow As Integer = line - arrowVertices
                    Dim endarrow As Integer = line - 1
                    Dim lineIndex As Integer
                    For lineIndex = beginarrow To endarrow
                        ' X is reflected as 18 - x, then X is scaled by 1.5 and Y and Z by 0.8,
                        ' all times 2 × GraphicsSymbolSizeFactor / ZoomFactor, so the zoom factor
                        ' divides out of the arrow size.
                        VertexArray(lineIndex).Position.X = 18 - VertexArray(lineIndex).Position.X
                        VertexArray(lineIndex).Position.X = CSng((VertexArray(lineIndex).Position.X) * 2.0F * 1.5 * Display.GraphicsSymbolSizeFactor / Display.ZoomFactor)
                        VertexArray(lineIndex).Position.Y = CSng((VertexArray(lineIndex).Position.Y) * 2.0F * 0.8 * Display.GraphicsSymbolSizeFactor / Display.ZoomFactor)
                        VertexArray(lineIndex).Position.Z = CSng((VertexArray(lineIndex).Position.Z) * 2.0F * 0.8 * Display.GraphicsSymbolSizeFactor / Display.ZoomFactor)
                    Next

                    Dim value2 As Double
                    Dim outofrange As Boolean

                    If magFieldVariableValue = NoValue Then
                        outofrange = True
                    Else
                        value2 = CommonUtilities.NormalizeFieldValue(magFieldVariableValue, maxValue, minValue)

                        ' A normalised magnitude outside 0 to 1 lies outside the display range.
                        If value2 > 1 Or value2 < 0 Then
                            outofrange = True
                        Else
                            outofrange = False
                        End If
                    End If
                    Dim lineLength As Single = displacementVectorDisplacementCoords(node).Length

                    Dim copyIndex As Integer
                    For copyIndex = beginarrow To endarrow
                        VertexArray(copyIndex).Position *= lineLength
                        If outofrange Then
                            ' Out-of-range arrows are collapsed to the origin before rotation and
                            ' translation.
                            VertexArray(copyIndex).Position = SlimDX.Vector3.Zero
                        End If
                    Next

                    ' The rotation is built from the node's vector and turns the template onto its
                    ' direction.
                    Dim rotator As SlimDX.Matrix = SlimDXCommon.RotationMatrix(displacementVectorDisplacementCoords(node))
                    For copyIndex = beginarrow To endarrow
                        VertexArray(copyIndex).Position = SlimDX.Vector3.TransformCoordinate(VertexArray(copyIndex).Position, rotator)
                    Next

                    Dim color As Integer
                    ' The colour comes from the magnitude variable, not from the scaled vector.
                    color = ValueToColor(magFieldVariableValue, Display, minValue, maxValue, magFieldVarId)
                    For copyIndex = beginarrow To endarrow
                        ' Translation to the displayed node position comes after rotation, so the
                        ' arrow turns about its own origin.
                        VertexArray(copyIndex).Position += (Model.NodeCoordinatesDisplay(node)).ToVector3
                        VertexArray(copyIndex).Color = color
                    Next
                End If
            Next
        End If

        CreateVectorFieldArrows = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, VertexArray, False)
    End Function

    ''' <summary>
    ''' Builds and renders the diagrams, then clears both dirty flags without invalidating the
    ''' contour textures.
    ''' </summary>
    Public Sub RenderBeamForceDiagrams(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal vFieldVariableId As FieldVariableType, ByVal wFieldVariableId As FieldVariableType, ByVal maxAndMin As MaxAndMinClass, ByVal bendingMoments As Boolean)
        Dim vertexBufferWrapper As VertexBufferWrapper = Me.CreateBeamForceDiagrams(displayInfo, model, slimDXDevice, maxAndMin, vFieldVariableId, wFieldVariableId, bendingMoments)
        vertexBufferWrapper.Render(True, False)
        maxAndMin.ViewChanges = False
        Me.ViewChanges.LightGraphics = False
    End Sub

    ''' <summary>
    ''' For each visible line element, draws a closed outline for the v and w variables: from the
    ''' base at the first node out to a tip offset along an element axis, through the tips of
    ''' successive local nodes, and back to the base at the last node. Offsets are proportional to
    ''' the value over the largest absolute display extreme, and colours follow the normalised
    ''' value. A local value that is NoValue or outside the display range drops that variable's
    ''' diagram for the element.
    ''' </summary>
    Public Function CreateBeamForceDiagrams(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal sourceOfMinAndMax As MaxAndMinClass, ByVal vFieldVarId As FieldVariableType, ByVal wFieldVarId As FieldVariableType, ByVal bendingMoments As Boolean) As VertexBufferWrapper
        Dim minValueAsSigned As Double = sourceOfMinAndMax.DisplaySetMin(Model.Components)
        Dim maxValueAsSigned As Double = sourceOfMinAndMax(Model.Components)
        ' The larger absolute extreme is used, so positive and negative values share one length
        ' scale.
        Dim maxValueAsUnsigned As Double = System.Math.Max(System.Math.Abs(maxValueAsSigned), System.Math.Abs(minValueAsSigned))

        Dim beamLines As New List(Of SlimDXCommon.VertexPositionColor2)
        ' A value equal to maxValueAsUnsigned is drawn at 50 units passed to ScaleSymbolToScreen.
        ' Example: half the maximum is drawn at 25.
        Dim handScaleFactor As Double = 50

        Dim eVars() As FieldVariableType = {vFieldVarId, wFieldVarId}
        Dim DirectionSign As Integer
        If Display.ZoomFactor <> 0 Then

            For element As Integer = 1 To Model.NumElements
                Dim e As ShapeType = Model.Mesh.ElementShape(element)
                If e = ShapeType.Line2 Or e = ShapeType.Line3 Then
                    Dim thisElement As ElementWrapper = Model.Element(element)
                    If thisElement.Visible Then
                        ' Rows 2 and 3 of this orientation matrix supply the two transverse
                        ' directions used for the diagrams.
                        Dim ijkbefore As LittleMatrix = ElementMatrices.OrientationTransformMatrixLine(thisElement, Model.Is3D, Model.DisplayCache.Pose(element))

                        ' Indexed 1 to Etype; up to three local nodes fit in the 0 to 3 range.
                        Dim coords(3) As SlimDX.Vector3
                        For i As Integer = 1 To thisElement.Etype
                            Dim a As VectorDouble = thisElement.GetCoordinatesForDisplay(i, Model.DisplayCache.Pose(element))
                            coords(i) = a.ToVector3
                        Next
                        ' Two-node beams add the per-end offsets returned by
                        ' OffsetBeamDeltaDueToRotation to their display coordinates.
                        If e = ShapeType.Line2 Then
                            Dim oldCoords() As VectorDouble = Model.OffsetBeamDeltaDueToRotation(thisElement, True, Nothing)
                            coords(1) += oldCoords(1).ToVector3
                            coords(2) += oldCoords(2).ToVector3
                        End If

                        ' The v variable uses axis row 2 and the w variable row 3.
                        For Each eVariableId As FieldVariableType In eVars
                            Select Case eVariableId
                                Case vFieldVarId
                                    DirectionSign = 2
                                Case wFieldVarId
                                    DirectionSign = 3
                            End Select
                            Dim signumbending As Integer = 1
                            ' For bending moments the axes swap and the v diagram is negated.
                            ' Example: v then draws along row 3 with sign -1, and w along row 2
                            ' with sign +1.
                            If bendingMoments Then
                                DirectionSign = If(DirectionSign = 2, 3, 2)
                                signumbending = If(eVariableId = vFieldVarId, -1, 1) 'change sign of bending moment so that moments appear positive for a simple beam
                            End If

                            Dim JKforI As VectorDouble = ijkbefore.RowVector(DirectionSign)
                            Dim iForce As SlimDX.Vector3 = JKforI.ToVector3 * CSng(signumbending)
                            Dim lineVector(3) As SlimDX.Vector3
                            Dim lineColor(3) As Integer
                            Dim isValid As Boolean = True
                            For ielement As Integer = 1 To thisElement.Etype
                                ' Element values are used when present, node values otherwise.
                                Dim FieldVariableThing As SolutionVariableCollection.FieldVariableThingType = Me.PreferredThingId(eVariableId, SolutionVariableCollection.FieldVariableThingType.ElementValues)
                                Dim fieldVarVal As Double = Me.Value(Model, eVariableId, FieldVariableThing, element, ielement)
                                If fieldVarVal = NoValue Then
                                    isValid = False
                                    Exit For
                                End If
                                lineVector(ielement) = iForce

                                ' Normalised against the signed extremes for the colour and range
                                ' check; the length uses the unsigned scale instead.
                                Dim normal As Double = CommonUtilities.NormalizeFieldValue(fieldVarVal, maxValueAsSigned, minValueAsSigned)
                                If normal > 1 Or normal < 0 Then
                                    isValid = False
                                    Exit For
                                End If

                                Dim factor As Double
                                If CommonUtilities.NonZero(maxValueAsUnsigned) Then
                                    factor = fieldVarVal / maxValueAsUnsigned
                                Else
                                    factor = 0.0# 'maxvalue is 0, all values are 0. Displacement not zero in this case is no value
                                End If

                                ' lineVector(ielement) is used afterwards as the tip offset, so
                                ' this call is relied on to set its length.
                                Display.ScaleSymbolToScreen(lineVector(ielement), CSng(handScaleFactor * factor))
                                lineColor(ielement) = Display.ColorOf(normal, eVariableId)

                            Next ielement

                            ' Line-list pairs: base to tip at the first node, tip to tip between
                            ' successive local nodes in order 1, 2, 3, then tip to base at the
                            ' last node.
                            If isValid Then
                                Dim color As SlimDXCommon.VertexPositionColor2
                                color.Color = lineColor(1)
                                color.Position = coords(1)
                                beamLines.Add(color)
                                color.Position = coords(1) + lineVector(1)
                                beamLines.Add(color)

                                For ielement As Integer = 1 To thisElement.Etype - 1
                                    color.Color = lineColor(ielement)
                                    color.Position = coords(ielement) + lineVector(ielement)
                                    beamLines.Add(color)
                                    color.Color = lineColor(ielement + 1)
                                    color.Position = coords(ielement + 1) + lineVector(ielement + 1)
                                    beamLines.Add(color)
                                Next
                                color.Color = lineColor(thisElement.Etype)
                                color.Position = coords(thisElement.Etype)
                                beamLines.Add(color)
                                color.Position = coords(thisElement.Etype) + lineVector(thisElement.Etype)
                                beamLines.Add(color)
                            End If

                        Next eVariableId

                    End If
                End If
            Next element
        End If

        CreateBeamForceDiagrams = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, beamLines.ToArray, False)
    End Function

    ''' <summary>
    ''' Packs all faces to render into 256×256 ARGB textures. Each face gets a ContourRes×ContourRes
    ''' cell, (256 \ ContourRes)² cells per texture. Example: ContourRes 16 gives 256 cells per
    ''' block, so 300 faces need (300 - 1) \ 256 + 1 = 2 textures. Face helpers paint cells in face
    ''' order, advancing FaceNo, and the pixel array is uploaded block by block. Too much data or
    ''' running out of memory records a graphics error; in the size case Nothing is returned.
    ''' </summary>
    Private Function CreateTextures(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal BeamPoints As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal fieldVariableIdCommon As FieldVariableType, ByVal multiVariableBaseId As FieldVariableType, ByVal thingId As FieldVariableThingType, ByVal beams As Boolean) As SlimDX.Direct3D9.Texture()
        Dim contourtexture As SlimDX.Direct3D9.Texture() = Nothing
        Try
            Dim ContourRes As Integer = ElementFacesForRendering.TexSideRes(displayInfo.ContourRes, model, If(beams, displayInfo.MinBeamRes, 1))
            Dim FaceNo As Integer = 0
            Dim BlockFaceNumber As Integer = 256 \ ContourRes * (256 \ ContourRes)
            Dim BlockNumber As Integer

            ' FacesToRender reports the face count through FaceNo, which is reset below to serve
            ' as the running cell index.
            Dim facesToRender As List(Of AFace) = model.FacesToRender(displayInfo, beams, FaceNo, 0)
            BlockNumber = (FaceNo - 1) \ BlockFaceNumber + 1
            Dim TexUArray((BlockNumber * (256 * 256) - 1)) As Integer
            Dim DimensionOfTexUArray As Long = CLng(TexUArray.Length) * 4

            ' The byte count must fit in an Int32 for the byte array and BlockCopy; the check
            ' keeps a 56-byte margin below Integer.MaxValue.
            If DimensionOfTexUArray > Integer.MaxValue - 56 Then
                CommonCode.UIState.AddGraphicsError(New System.Exception("Contour plot requires too much texture data. Try reducing contour plot resolution."))
                Return Nothing
            End If

            FaceNo = 0
            For Each oneFace As AFace In facesToRender
                Dim thisElement As ElementWrapper = model.Element(oneFace.ElemID)
                Select Case thisElement.Shape
                    Case ShapeType.Line2
                        ' Beam values go in as local nodes 1, 2 with midside 0 for Line2, and 1,
                        ' 3, 2 for Line3.
                        SolidBeamFaceTexture(model, oneFace.ElemID, displayInfo, ContourRes, FaceNo, TexUArray, oneFace.FaceID, minValue, maxValue, Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 1), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 2), 0, BeamPoints, thisElement.MaterialNeverNone, thingId, fieldVariableIdCommon, Nothing)
                    Case ShapeType.Line3
                        SolidBeamFaceTexture(model, oneFace.ElemID, displayInfo, ContourRes, FaceNo, TexUArray, oneFace.FaceID, minValue, maxValue, Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 1), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 3), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 2), BeamPoints, thisElement.MaterialNeverNone, thingId, fieldVariableIdCommon, Nothing)
                    Case ShapeType.Tri3, ShapeType.Tri6, ShapeType.Quad4, ShapeType.Quad8
                        ' These element shapes are drawn as thick shells with edge, bottom and top
                        ' faces.
                        ThickShellFaceTexture(model, thisElement, displayInfo, ContourRes, FaceNo, TexUArray, oneFace.FaceID, minValue, maxValue, thingId, Nothing, fieldVariableIdCommon, multiVariableBaseId)
                    Case Else
                        ' OrdinaryFaceTexture returns without painting or advancing FaceNo for
                        ' face shapes it does not handle.
                        OrdinaryFaceTexture(model, displayInfo, fieldVariableIdCommon, minValue, maxValue, thisElement, oneFace, ContourRes, FaceNo, TexUArray, thingId)
                End Select
            Next oneFace

            Dim TexByte((DimensionOfTexUArray - 1)) As Byte 'unsigned char array
            ' ARGB Integers are copied byte for byte; on a little-endian host each becomes B, G,
            ' R, A in memory, the A8R8G8B8 layout.
            Buffer.BlockCopy(TexUArray, 0, TexByte, 0, CInt(DimensionOfTexUArray))
            ReDim contourtexture(BlockNumber - 1)
            For index As Integer = 0 To BlockNumber - 1
                contourtexture(index) = New SlimDX.Direct3D9.Texture(slimDXDevice, 256, 256, 1, SlimDX.Direct3D9.Usage.None, SlimDX.Direct3D9.Format.A8R8G8B8, SlimDX.Direct3D9.Pool.Managed)
                ' The block index selects a 256 × 256 × 4-byte slice of the byte array for each
                ' texture.
                contourtexture(index).LockRectangle(0, SlimDX.Direct3D9.LockFlags.None).Data.Write(TexByte, 256 * 256 * 4 * index, 256 * 256 * 4)
                contourtexture(index).UnlockRectangle(0)
            Next index

        Catch ex As OutOfMemoryException
            CommonCode.UIState.AddGraphicsError(New System.Exception("Out of memory creating contour plot. Try reducing contour plot resolution."))
        End Try
        CreateTextures = contourtexture
    End Function

    ''' <summary>
    ''' Smooth-mode counterpart of CreateTextures: walks the same faces, has each face helper append
    ''' one value per triangle vertex through its vertexValues path, and converts the list to
    ''' colours. Texture arguments are passed as 0 or Nothing because that path does not use them.
    ''' </summary>
    Private Function CreateVertexColors(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal BeamPoints As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal fieldVariableIdCommon As FieldVariableType, ByVal multiVariableBaseId As FieldVariableType, ByVal thingId As FieldVariableThingType, ByVal beams As Boolean) As Integer()
        Dim facesToRender As List(Of AFace) = model.FacesToRender(displayInfo, beams, 0, 0)
        Dim vertexValues As New List(Of Double)
        For Each oneFace As AFace In facesToRender
            Dim thisElement As ElementWrapper = model.Element(oneFace.ElemID)
            Select Case thisElement.Shape
                Case ShapeType.Line2
                    SolidBeamFaceTexture(model, oneFace.ElemID, displayInfo, 0, 0, Nothing, oneFace.FaceID, 0, 0, Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 1), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 2), 0, BeamPoints, thisElement.MaterialNeverNone, thingId, fieldVariableIdCommon, vertexValues)
                Case ShapeType.Line3
                    SolidBeamFaceTexture(model, oneFace.ElemID, displayInfo, 0, 0, Nothing, oneFace.FaceID, 0, 0, Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 1), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 3), Value(model, fieldVariableIdCommon, thingId, oneFace.ElemID, 2), BeamPoints, thisElement.MaterialNeverNone, thingId, fieldVariableIdCommon, vertexValues)
                Case ShapeType.Tri3, ShapeType.Tri6, ShapeType.Quad4, ShapeType.Quad8
                    ThickShellFaceTexture(model, thisElement, displayInfo, 0, 0, Nothing, oneFace.FaceID, 0, 0, thingId, vertexValues, fieldVariableIdCommon, multiVariableBaseId)
                Case Else
                    ' Item may be Nothing, and then OrdinaryFaceVertexValues appends NoValue for
                    ' each vertex, keeping the count aligned with the triangles.
                    OrdinaryFaceVertexValues(model, Item(fieldVariableIdCommon, thingId), thisElement, oneFace, vertexValues)
            End Select
        Next oneFace
        Return ValuesToColors(vertexValues, displayInfo, minValue, maxValue, fieldVariableIdCommon)
    End Function

    Private Shared Function ValuesToColors(ByVal vertexValues As IList(Of Double), ByVal displayInfo As ViewSettings, ByVal minValue As Double, ByVal maxValue As Double, ByVal invertColorsVar As FieldVariableType) As Integer()
        Dim result(vertexValues.Count - 1) As Integer
        For i As Integer = 0 To vertexValues.Count - 1
            result(i) = ValueToColor(vertexValues(i), displayInfo, minValue, maxValue, invertColorsVar)
        Next
        Return result
    End Function

    ''' <summary>
    ''' NoValue or NaN gives the no-value colour from settings; other values are normalised against
    ''' the display range and coloured by the view settings.
    ''' </summary>
    Public Shared Function ValueToColor(ByVal vertexValue As Double, ByVal displayInfo As ViewSettings, ByVal minValue As Double, ByVal maxValue As Double, ByVal invertColorsVar As FieldVariableType) As Integer
        If vertexValue = NoValue Or Double.IsNaN(vertexValue) Then ' NaN is used to flag no displacement in a thin shell element
            Return My.Settings.NoValueColor.ToArgb()
        Else
            Return displayInfo.ColorOf(CommonUtilities.NormalizeFieldValue(vertexValue, maxValue, minValue), invertColorsVar)
        End If
    End Function

    ''' <summary>
    ''' Appends one value per triangle vertex for a face, three per triangle, listed as face-local
    ''' node numbers. Quad4 is split into triangles (1, 3, 4) and (1, 2, 3), Tri6 into four
    ''' triangles, and Quad8 into eight, four of which fan to a centre point numbered 9 whose value
    ''' is interpolated from all face nodes. A missing variable appends NoValue for every entry.
    ''' </summary>
    Private Sub OrdinaryFaceVertexValues(ByVal model As ModelData, ByVal fieldVariable As IFieldVariableClass, ByVal thisElement As ElementWrapper, ByVal faceThing As AFace, ByVal vertexValues As IList(Of Double))
        Dim faceNodes() As Integer = Nothing
        Select Case thisElement.FaceShape(faceThing.FaceID)
            Case FaceShapeType.Tri3
                faceNodes = {1, 2, 3}
            Case FaceShapeType.Tri6
                faceNodes = {2, 6, 1, 3, 4, 2, 4, 5, 6, 2, 4, 6}
            Case FaceShapeType.Quad4
                faceNodes = {1, 3, 4, 1, 2, 3}
            Case FaceShapeType.Quad8
                faceNodes = {2, 8, 1, 4, 2, 3, 6, 4, 5, 8, 6, 7, 8, 2, 9, 2, 4, 9, 4, 6, 9, 6, 8, 9}
        End Select
        For Each fn As Integer In faceNodes
            If fieldVariable Is Nothing Then
                vertexValues.Add(NoValue)
            ElseIf fn = 9 Then
                Dim FaceWrapper As FaceWrapper = thisElement.Face(faceThing.FaceID)
                ' Centre value: the face's shape functions evaluated at parameter (0.5, 0.5)
                ' weight the values of its face nodes.
                Dim shapeFunctions() As Double = FaceWrapper.ShapeFunctions(0.5, 0.5)
                Dim centreValue As Double = 0
                For fnInner As Integer = 1 To FaceWrapper.NumFaceNodes
                    centreValue += fieldVariable(model.Mesh, faceThing.ElemID, thisElement.FaceAnyNode(fnInner, faceThing.FaceID)) * shapeFunctions(fnInner)
                Next
                vertexValues.Add(centreValue)
            Else
                vertexValues.Add(fieldVariable(model.Mesh, faceThing.ElemID, thisElement.FaceAnyNode(fn, faceThing.FaceID)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes a face's node values to MakeFacetTexture in the order it expects, padded to eight
    ''' entries with zeros. Tri3 and Quad4 take the face nodes in reverse (3, 2, 1 and 4, 3, 2, 1);
    ''' Tri6 and Quad8 start at node 1 and then descend (1, 6, …, 2 and 1, 8, …, 2). Other face
    ''' shapes return without painting, so FaceNo is not advanced.
    ''' </summary>
    Private Sub OrdinaryFaceTexture(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal fieldVariableId As FieldVariableType, ByVal minValue As Double, ByVal maxValue As Double, ByVal thisElement As ElementWrapper, ByVal faceThing As AFace, ByVal contourRes As Integer, ByRef faceNo As Integer, ByVal texUArray() As Integer, ByVal thingId As FieldVariableThingType)
        Dim faceCornerNodes As Integer
        Select Case thisElement.FaceShape(faceThing.FaceID)
            Case FaceShapeType.Quad8
                faceCornerNodes = 8
                MakeFacetTexture(displayInfo, faceCornerNodes, faceNo, texUArray, contourRes, minValue, maxValue, fieldVariableId, New Double(7) {Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(8, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(7, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))})
            Case FaceShapeType.Quad4
                faceCornerNodes = 4
                MakeFacetTexture(displayInfo, faceCornerNodes, faceNo, texUArray, contourRes, minValue, maxValue, fieldVariableId, New Double(7) {Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), 0, 0, 0, 0})
            Case FaceShapeType.Tri6
                faceCornerNodes = 6
                MakeFacetTexture(displayInfo, faceCornerNodes, faceNo, texUArray, contourRes, minValue, maxValue, fieldVariableId, New Double(7) {Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)), 0, 0})
            Case FaceShapeType.Tri3
                faceCornerNodes = 3
                MakeFacetTexture(displayInfo, faceCornerNodes, faceNo, texUArray, contourRes, minValue, maxValue, fieldVariableId, New Double(7) {Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)), Value(model, fieldVariableId, thingId, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), 0, 0, 0, 0, 0})
            Case Else
                Return
        End Select

    End Sub

    ''' <summary>
    ''' Maps thick-shell element faces to texture cells or vertex values. Faces 1 to 3 for triangles
    ''' or 1 to 4 for quads mix top and bottom values along an element edge; face 5 uses bottom
    ''' values and face 6 top values. Without multiVariableBaseId the same value is used at top,
    ''' middle and bottom; with it, they come from ply variables. Face ids not listed for a shape
    ''' draw nothing.
    ''' </summary>
    Private Sub ThickShellFaceTexture(ByVal Model As ModelData, ByVal thisElement As ElementWrapper, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As Integer, ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal thingId As FieldVariableThingType, ByVal vertexValues As IList(Of Double), ByVal fieldVariableIdCommon As FieldVariableType, ByVal multiVariableBaseId As FieldVariableType)
        Dim valueTop(9), valueMiddle(9), valueBottom(9) As Double
        Dim fieldVariableId As FieldVariableType
        If multiVariableBaseId = FieldVariableType.None Then
            For iETYPE As Integer = 1 To thisElement.Etype
                Dim nodeValue As Double = Value(Model, fieldVariableIdCommon, thingId, thisElement.ElemId, iETYPE)
                valueTop(iETYPE) = nodeValue
                valueMiddle(iETYPE) = nodeValue
                valueBottom(iETYPE) = nodeValue
            Next
            fieldVariableId = fieldVariableIdCommon
        Else
            ' Top is PlyVariable(base, 1, -1) and bottom PlyVariable(base, nPlies, 1); the middle
            ' PlyVariable(base, 1, 0) is read only for a single ply and is NoValue otherwise. In
            ' texture mode MakeFacetTexture paints a face wholly in the no-value colour when any
            ' value is NoValue, which then covers edge faces that use middle values.
            Dim nPlies As Integer = thisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
            For iETYPE As Integer = 1 To thisElement.Etype
                valueTop(iETYPE) = Value(Model, FieldVariableNames.PlyVariable(multiVariableBaseId, 1, -1), thingId, thisElement.ElemId, iETYPE)
                If nPlies = 1 Then
                    valueMiddle(iETYPE) = Value(Model, FieldVariableNames.PlyVariable(multiVariableBaseId, 1, 0), thingId, thisElement.ElemId, iETYPE)
                Else
                    valueMiddle(iETYPE) = NoValue
                End If
                valueBottom(iETYPE) = Value(Model, FieldVariableNames.PlyVariable(multiVariableBaseId, nPlies, 1), thingId, thisElement.ElemId, iETYPE)
            Next
            fieldVariableId = multiVariableBaseId
        End If

        If vertexValues Is Nothing Then
            Select Case thisElement.Shape
                Case ShapeType.Tri3
                    Select Case faceID
                        Case 1
                            ' Linear edge face as an eight-value quad: top, middle and bottom at
                            ' one corner, the averaged bottom midpoint, bottom, middle and top at
                            ' the next corner, then the averaged top midpoint.
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueMiddle(1), valueBottom(1), (valueBottom(1) + valueBottom(2)) / 2, valueBottom(2), valueMiddle(2), valueTop(2), (valueTop(1) + valueTop(2)) / 2})
                        Case 2
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(2), valueMiddle(2), valueBottom(2), (valueBottom(2) + valueBottom(3)) / 2, valueBottom(3), valueMiddle(3), valueTop(3), (valueTop(2) + valueTop(3)) / 2})
                        Case 3
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(3), valueMiddle(3), valueBottom(3), (valueBottom(3) + valueBottom(1)) / 2, valueBottom(1), valueMiddle(1), valueTop(1), (valueTop(3) + valueTop(1)) / 2})
                        Case 5
                            MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueBottom(3), valueBottom(2), valueBottom(1), 0, 0, 0, 0, 0})
                        Case 6
                            MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(2), valueTop(3), 0, 0, 0, 0, 0})
                    End Select
                Case ShapeType.Tri6
                    Select Case faceID
                        Case 1
                            ' Quadratic edges use the stored values at three nodes along the edge,
                            ' a top row then a bottom row, with middle values at the two end
                            ' nodes.
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(3), valueTop(2), valueTop(1), valueMiddle(1), valueBottom(1), valueBottom(2), valueBottom(3), valueMiddle(3)})
                        Case 2
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(5), valueTop(4), valueTop(3), valueMiddle(3), valueBottom(3), valueBottom(4), valueBottom(5), valueMiddle(5)})
                        Case 3
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(6), valueTop(5), valueMiddle(5), valueBottom(5), valueBottom(6), valueBottom(1), valueMiddle(1)})
                        Case 5
                            MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueBottom(1), valueBottom(6), valueBottom(5), valueBottom(4), valueBottom(3), valueBottom(2), 0, 0})
                        Case 6
                            MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(2), valueTop(3), valueTop(4), valueTop(5), valueTop(6), 0, 0})
                    End Select
                Case ShapeType.Quad4
                    Select Case faceID
                        Case 1
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueMiddle(1), valueBottom(1), (valueBottom(1) + valueBottom(2)) / 2, valueBottom(2), valueMiddle(2), valueTop(2), (valueTop(1) + valueTop(2)) / 2})
                        Case 2
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(2), valueMiddle(2), valueBottom(2), (valueBottom(2) + valueBottom(3)) / 2, valueBottom(3), valueMiddle(3), valueTop(3), (valueTop(2) + valueTop(3)) / 2})
                        Case 3
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(3), valueMiddle(3), valueBottom(3), (valueBottom(3) + valueBottom(4)) / 2, valueBottom(4), valueMiddle(4), valueTop(4), (valueTop(3) + valueTop(4)) / 2})
                        Case 4
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(4), valueMiddle(4), valueBottom(4), (valueBottom(4) + valueBottom(1)) / 2, valueBottom(1), valueMiddle(1), valueTop(1), (valueTop(4) + valueTop(1)) / 2})
                        Case 5
                            MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueBottom(4), valueBottom(3), valueBottom(2), valueBottom(1), 0, 0, 0, 0})
                        Case 6
                            MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(2), valueTop(3), valueTop(4), 0, 0, 0, 0})
                    End Select
                Case ShapeType.Quad8
                    Select Case faceID
                        Case 1
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(3), valueTop(2), valueTop(1), valueMiddle(1), valueBottom(1), valueBottom(2), valueBottom(3), valueMiddle(3)})
                        Case 2
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(5), valueTop(4), valueTop(3), valueMiddle(3), valueBottom(3), valueBottom(4), valueBottom(5), valueMiddle(5)})
                        Case 3
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(7), valueTop(6), valueTop(5), valueMiddle(5), valueBottom(5), valueBottom(6), valueBottom(7), valueMiddle(7)})
                        Case 4
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(8), valueTop(7), valueMiddle(7), valueBottom(7), valueBottom(8), valueBottom(1), valueMiddle(1)})
                        Case 5
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueBottom(1), valueBottom(8), valueBottom(7), valueBottom(6), valueBottom(5), valueBottom(4), valueBottom(3), valueBottom(2)})
                        Case 6
                            MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableId, New Double(7) {valueTop(1), valueTop(2), valueTop(3), valueTop(4), valueTop(5), valueTop(6), valueTop(7), valueTop(8)})
                    End Select
            End Select
        Else
            Select Case thisElement.Shape
                Case ShapeType.Tri3
                    Select Case faceID
                        Case 1
                            ' Vertex mode drops middle values for linear edges and uses a plain
                            ' quad of top and bottom corner values.
                            MakeFacetVertexValues(4, {valueTop(1), valueBottom(1), valueBottom(2), valueTop(2)}, vertexValues)
                        Case 2
                            MakeFacetVertexValues(4, {valueTop(2), valueBottom(2), valueBottom(3), valueTop(3)}, vertexValues)
                        Case 3
                            MakeFacetVertexValues(4, {valueTop(3), valueBottom(3), valueBottom(1), valueTop(1)}, vertexValues)
                        Case 5
                            MakeFacetVertexValues(3, {valueBottom(3), valueBottom(2), valueBottom(1)}, vertexValues)
                        Case 6
                            MakeFacetVertexValues(3, {valueTop(1), valueTop(2), valueTop(3)}, vertexValues)
                    End Select
                Case ShapeType.Tri6
                    Select Case faceID
                        Case 1
                            MakeFacetVertexValues(8, {valueTop(3), valueTop(2), valueTop(1), valueMiddle(1), valueBottom(1), valueBottom(2), valueBottom(3), valueMiddle(3)}, vertexValues)
                        Case 2
                            MakeFacetVertexValues(8, {valueTop(5), valueTop(4), valueTop(3), valueMiddle(3), valueBottom(3), valueBottom(4), valueBottom(5), valueMiddle(5)}, vertexValues)
                        Case 3
                            MakeFacetVertexValues(8, {valueTop(1), valueTop(6), valueTop(5), valueMiddle(5), valueBottom(5), valueBottom(6), valueBottom(1), valueMiddle(1)}, vertexValues)
                        Case 5
                            MakeFacetVertexValues(6, {valueBottom(1), valueBottom(6), valueBottom(5), valueBottom(4), valueBottom(3), valueBottom(2)}, vertexValues)
                        Case 6
                            MakeFacetVertexValues(6, {valueTop(1), valueTop(2), valueTop(3), valueTop(4), valueTop(5), valueTop(6)}, vertexValues)
                    End Select
                Case ShapeType.Quad4
                    Select Case faceID
                        Case 1
                            MakeFacetVertexValues(4, {valueTop(1), valueBottom(1), valueBottom(2), valueTop(2)}, vertexValues)
                        Case 2
                            MakeFacetVertexValues(4, {valueTop(2), valueBottom(2), valueBottom(3), valueTop(3)}, vertexValues)
                        Case 3
                            MakeFacetVertexValues(4, {valueTop(3), valueBottom(3), valueBottom(4), valueTop(4)}, vertexValues)
                        Case 4
                            MakeFacetVertexValues(4, {valueTop(4), valueBottom(4), valueBottom(1), valueTop(1)}, vertexValues)
                        Case 5
                            MakeFacetVertexValues(4, {valueBottom(4), valueBottom(3), valueBottom(2), valueBottom(1)}, vertexValues)
                        Case 6
                            MakeFacetVertexValues(4, {valueTop(1), valueTop(2), valueTop(3), valueTop(4)}, vertexValues)
                    End Select
                Case ShapeType.Quad8
                    Select Case faceID
                        Case 1
                            MakeFacetVertexValues(8, {valueTop(3), valueTop(2), valueTop(1), valueMiddle(1), valueBottom(1), valueBottom(2), valueBottom(3), valueMiddle(3)}, vertexValues)
                        Case 2
                            MakeFacetVertexValues(8, {valueTop(5), valueTop(4), valueTop(3), valueMiddle(3), valueBottom(3), valueBottom(4), valueBottom(5), valueMiddle(5)}, vertexValues)
                        Case 3
                            MakeFacetVertexValues(8, {valueTop(7), valueTop(6), valueTop(5), valueMiddle(5), valueBottom(5), valueBottom(6), valueBottom(7), valueMiddle(7)}, vertexValues)
                        Case 4
                            MakeFacetVertexValues(8, {valueTop(1), valueTop(8), valueTop(7), valueMiddle(7), valueBottom(7), valueBottom(8), valueBottom(1), valueMiddle(1)}, vertexValues)
                        Case 5
                            ' Quad8 bottom and top faces add a centre value from face shape
                            ' functions at (0.5, 0.5) and use the nine-value triangulation.
                            Dim bottomMiddleValue As Double = 0
                            Dim shapeFunctions() As Double = thisElement.Face(faceID).ShapeFunctions(0.5, 0.5)
                            For fnInner As Integer = 1 To 8
                                bottomMiddleValue += valueBottom(fnInner) * shapeFunctions(fnInner)
                            Next
                            MakeFacetVertexValues(9, {valueBottom(1), valueBottom(2), valueBottom(3), valueBottom(4), valueBottom(5), valueBottom(6), valueBottom(7), valueBottom(8), bottomMiddleValue}, vertexValues)
                        Case 6
                            Dim topMiddleValue As Double = 0
                            Dim shapeFunctions As Double() = thisElement.Face(faceID).ShapeFunctions(0.5, 0.5)
                            For fnInner As Integer = 1 To 8
                                topMiddleValue += valueTop(fnInner) * shapeFunctions(fnInner)
                            Next
                            ' The top face lists its ring from node 1 descending to 2, the reverse
                            ' of the bottom face order.
                            MakeFacetVertexValues(9, {valueTop(1), valueTop(8), valueTop(7), valueTop(6), valueTop(5), valueTop(4), valueTop(3), valueTop(2), topMiddleValue}, vertexValues)
                    End Select
                Case Else
                    Return
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Paints beam elements drawn as solid sections. Face 1 is the side surface, split into
    ''' pointCans facets by the section's BeamCornersStressPoints, which also fills steps with a
    ''' stress-point number for each facet edge; other faces are end caps. Only the listed section
    ''' types are drawn. Values come either from the four longitudinal stress-point variables at
    ''' both ends or from the end values fvNode1 and fvNode2.
    ''' </summary>
    Private Sub SolidBeamFaceTexture(ByVal Model As ModelData, ByVal elemId As Integer, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As Integer, ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal fvNode1 As Double, ByVal fvNode2 As Double, ByVal fvNodeMidside As Double, ByVal beamPoints As Boolean, ByVal material As MaterialProperties, ByVal thingType As FieldVariableThingType, ByVal fieldVariableIdCommon As FieldVariableType, ByVal vertexValues As IList(Of Double))
        Const maxSteps As Integer = 13 + 13
        Dim radius(maxSteps - 1) As SlimDX.Vector3
        Dim steps(maxSteps - 1) As Integer
        'Use in-memory stress special points from the element only
        Dim pointCans As Integer
        Dim stressPointsByCorner As IFieldVariableClass = Nothing
        Dim stressPointsByRight As IFieldVariableClass = Nothing
        Dim stressPointsByLeft As IFieldVariableClass = Nothing
        Dim stressPointsByMid As IFieldVariableClass = Nothing
        Dim r1, r2, r3, r4 As Double


        Dim quadratic As Boolean = Model.Element(elemId).Shape = ShapeType.Line3

        If (material.GeometricType = MaterialTypeType.CSection) Or (material.GeometricType = MaterialTypeType.TSection) Or (material.GeometricType = MaterialTypeType.LSection) Or (material.GeometricType = MaterialTypeType.LSectionAxisAligned) Or (material.GeometricType = MaterialTypeType.ISection) Or _
            (material.GeometricType = MaterialTypeType.RectangularBar) Or (material.GeometricType = MaterialTypeType.RectangularTube) Or (material.GeometricType = MaterialTypeType.CircularBar) Or (material.GeometricType = MaterialTypeType.CircularTube) Or (material.GeometricType = MaterialTypeType.UniformGeneralSection) Or (material.GeometricType = MaterialTypeType.Plate) Then

            pointCans = (New BeamSection(material)).BeamCornersStressPoints(steps)

            Select Case faceID
                Case 1
                    If beamPoints Then
                        'Find the special stress points of this cell
                        Select Case thingType
                            Case FieldVariableThingType.NodeValues
                                stressPointsByCorner = Me.NodeItem(FieldVariableType.StressLongitudinalPoint1)
                                stressPointsByRight = Me.NodeItem(FieldVariableType.StressLongitudinalPoint2)
                                stressPointsByLeft = Me.NodeItem(FieldVariableType.StressLongitudinalPoint3)
                                stressPointsByMid = Me.NodeItem(FieldVariableType.StressLongitudinalPoint4)
                            Case FieldVariableThingType.ElementValues
                                stressPointsByCorner = Me.ElementItem(FieldVariableType.StressLongitudinalPoint1)
                                stressPointsByRight = Me.ElementItem(FieldVariableType.StressLongitudinalPoint2)
                                stressPointsByLeft = Me.ElementItem(FieldVariableType.StressLongitudinalPoint3)
                                stressPointsByMid = Me.ElementItem(FieldVariableType.StressLongitudinalPoint4)
                        End Select
                    End If

                    For loopcount As Integer = 1 To pointCans
                        If beamPoints Then
                            ' If any of the four stress-point variables is missing, every facet
                            ' gets NoValue.
                            If stressPointsByCorner Is Nothing Or stressPointsByRight Is Nothing Or stressPointsByLeft Is Nothing Or stressPointsByMid Is Nothing Then
                                r1 = NoValue
                                r2 = NoValue
                                r3 = NoValue
                                r4 = NoValue
                            Else
                                ' steps(loopcount - 1) picks the stress point of the facet's first
                                ' edge and steps(loopcount) that of its second, 0 meaning none; r1
                                ' and r2 come from local node 2, r3 and r4 from local node 1.
                                ' Example: steps 1 then 2 give r1 = point 1 at node 2, r2 = point
                                ' 2 at node 2, r3 = point 2 at node 1, r4 = point 1 at node 1.
                                Select Case steps(loopcount - 1 + 0)
                                    Case 0
                                        r1 = NoValue
                                        r4 = NoValue
                                    Case 1
                                        r1 = stressPointsByCorner(Model.Mesh, elemId, 2)
                                        r4 = stressPointsByCorner(Model.Mesh, elemId, 1)
                                    Case 2
                                        r1 = stressPointsByRight(Model.Mesh, elemId, 2)
                                        r4 = stressPointsByRight(Model.Mesh, elemId, 1)
                                    Case 3
                                        r1 = stressPointsByLeft(Model.Mesh, elemId, 2)
                                        r4 = stressPointsByLeft(Model.Mesh, elemId, 1)
                                    Case 4
                                        r1 = stressPointsByMid(Model.Mesh, elemId, 2)
                                        r4 = stressPointsByMid(Model.Mesh, elemId, 1)
                                End Select
                                Select Case steps(loopcount - 1 + 1)
                                    Case 0
                                        r2 = NoValue
                                        r3 = NoValue
                                    Case 1
                                        r2 = stressPointsByCorner(Model.Mesh, elemId, 2)
                                        r3 = stressPointsByCorner(Model.Mesh, elemId, 1)
                                    Case 2
                                        r2 = stressPointsByRight(Model.Mesh, elemId, 2)
                                        r3 = stressPointsByRight(Model.Mesh, elemId, 1)
                                    Case 3
                                        r2 = stressPointsByLeft(Model.Mesh, elemId, 2)
                                        r3 = stressPointsByLeft(Model.Mesh, elemId, 1)
                                    Case 4
                                        r2 = stressPointsByMid(Model.Mesh, elemId, 2)
                                        r3 = stressPointsByMid(Model.Mesh, elemId, 1)
                                End Select
                            End If
                        Else
                            ' Without stress points each facet varies only along the beam: node
                            ' 2's value on one side, node 1's on the other.
                            r1 = fvNode2
                            r2 = fvNode2
                            r3 = fvNode1
                            r4 = fvNode1
                        End If

                        ' Quadratic beams without stress points use an eight-value quad with the
                        ' midside value between the end values.
                        If quadratic And Not beamPoints Then
                            If vertexValues Is Nothing Then
                                MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, _
                                        maxValue, fieldVariableIdCommon, New Double(8) {fvNode1, fvNodeMidside, fvNode2, fvNode2, fvNode2, fvNodeMidside, fvNode1, fvNode1, 0}, True)
                            Else
                                MakeFacetVertexValues(8, {fvNode1, fvNodeMidside, fvNode2, fvNode2, fvNode2, fvNodeMidside, fvNode1, fvNode1}, vertexValues)
                            End If
                        Else
                            If vertexValues Is Nothing Then
                                ' lineEdge lets MakeFacetTexture copy one edge's values onto a
                                ' missing opposite edge and colour only a strip of the cell.
                                MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, _
                                    maxValue, fieldVariableIdCommon, New Double(7) {r1, r2, r3, r4, 0, 0, 0, 0}, True)
                            Else
                                MakeFacetVertexValues(4, {r1, r2, r3, r4}, vertexValues)
                            End If
                        End If
                    Next loopcount
                Case Else
                    ' End caps: face 2 uses the first end's value and face 3 the second's; with
                    ' stress points both are NoValue.
                    Dim endValue1, endValue2 As Double
                    If beamPoints Then
                        endValue1 = NoValue
                        endValue2 = NoValue
                    Else
                        endValue1 = fvNode1
                        endValue2 = fvNode2
                    End If

                    ' Number of quads per end cap by section type; Plate and any type not listed
                    ' keep 0 and draw no cap.
                    Dim vertices As Integer 'Number of vertices in end cap
                    Select Case material.GeometricType
                        Case MaterialTypeType.CSection
                            vertices = 3
                        Case MaterialTypeType.TSection
                            vertices = 2
                        Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                            vertices = 2
                        Case MaterialTypeType.ISection
                            vertices = 3
                        Case MaterialTypeType.RectangularBar, MaterialTypeType.UniformGeneralSection
                            vertices = 1
                        Case MaterialTypeType.RectangularTube
                            vertices = 4
                        Case MaterialTypeType.CircularBar
                            vertices = 5
                        Case MaterialTypeType.CircularTube
                            vertices = 12
                    End Select

                    Select Case faceID
                        Case 2
                            For loopcount As Integer = 1 To vertices
                                If vertexValues Is Nothing Then
                                    MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableIdCommon, New Double(7) {endValue1, endValue1, endValue1, endValue1, 0, 0, 0, 0})
                                Else
                                    MakeFacetVertexValues(4, {endValue1, endValue1, endValue1, endValue1}, vertexValues)
                                End If
                            Next loopcount
                        Case 3
                            For loopcount As Integer = 1 To vertices
                                If vertexValues Is Nothing Then
                                    MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, fieldVariableIdCommon, New Double(7) {endValue2, endValue2, endValue2, endValue2, 0, 0, 0, 0})
                                Else
                                    MakeFacetVertexValues(4, {endValue2, endValue2, endValue2, endValue2}, vertexValues)
                                End If
                            Next loopcount
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Triangulates a facet's values into the flat per-vertex list, three entries per triangle. 3
    ''' values give one triangle (2, 1, 0); 4 give (3, 1, 0) and (3, 2, 1); 6 cut corners at 0, 2
    ''' and 4 and fill the middle with (5, 3, 1); 8 cut corners at 0, 2, 4 and 6 and split the inner
    ''' quad 1, 3, 5, 7 in two; 9 cut the same corners and fan the inner quad to the centre entry 8.
    ''' Other counts throw.
    ''' </summary>
    Private Sub MakeFacetVertexValues(ByVal faceShape As Integer, ByVal localValues As IList(Of Double), ByVal vertexValues As IList(Of Double))
        Select Case faceShape
            Case 3
                vertexValues.Add(localValues(2))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(0))

            Case 4
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(0))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(2))
                vertexValues.Add(localValues(1))

            Case 6
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(0))
                vertexValues.Add(localValues(4))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(2))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(1))

            Case 8
                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(0))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(2))
                vertexValues.Add(localValues(1))

                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(4))
                vertexValues.Add(localValues(3))

                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(6))
                vertexValues.Add(localValues(5))

                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(1))

            Case 9
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(0))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(2))

                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(4))

                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(6))

                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(8))
                vertexValues.Add(localValues(1))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(8))
                vertexValues.Add(localValues(3))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(8))
                vertexValues.Add(localValues(5))
                vertexValues.Add(localValues(7))
                vertexValues.Add(localValues(8))

            Case Else
                Throw New System.Exception("E292324")
        End Select
    End Sub


    ''' <summary>
    ''' Paints one face into its cell of the texture pixel array. Values are normalised to 0..1 and
    ''' interpolated at each pixel centre with the shape functions of a 3- or 6-node triangle or a
    ''' 4-, 8- or 9-node quad; the result picks one of NumberOfColors flat band colours, or the
    ''' no-value, under-range or over-range colour. FaceNo selects the cell and is advanced by one.
    ''' </summary>
    Private Shared Sub MakeFacetTexture(ByRef Display As ViewSettings, ByRef FaceShape As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As Integer, ByVal ContourRes As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal invertColorsVar As FieldVariableType, ByVal Value() As Double, Optional ByVal lineEdge As Boolean = False)

        Dim y1, y2, y3, ME1_2, ME2_3, ME3_1, ME1_4, ME2_7, ME3_4, ME6_7, ME2_6, ME5_6, ME3_7 As Single
        Dim sideRes As Integer
        If ContourRes > 0 Then
            ' sideRes cells fit across a 256-pixel block; a zero resolution falls back to 1.
            sideRes = 256 \ ContourRes
        Else
            sideRes = 1
        End If
        Dim Value_S0_Rf1 As Single
        Dim temp_Center_S, temp_Center_R As Integer
        Dim temp_S As Integer
        Dim tempArray(9) As Single
        Dim edgeState As Integer

        Dim numberOfElementColors As Integer = Display.NumberOfColors
        ' Band colours are sampled at band centres (i + 0.5) / N; the three entries after them are
        ' the no-value, under-range and over-range colours at indices N, N + 1 and N + 2.
        Dim colorsOnSurface(numberOfElementColors + 2) As Integer
        For i As Integer = 0 To numberOfElementColors - 1
            colorsOnSurface(i) = Display.ColorOf((i + 0.5) / numberOfElementColors, invertColorsVar)
        Next i
        colorsOnSurface(numberOfElementColors + 0) = My.Settings.NoValueColor.ToArgb
        colorsOnSurface(numberOfElementColors + 1) = My.Settings.UnderRangeColor.ToArgb
        colorsOnSurface(numberOfElementColors + 2) = My.Settings.OverRangeColor.ToArgb

        Dim lengthInTexture As Integer 'start of the current row in the texture

        For Face As Integer = 1 To FaceShape
            'Get node values from the element data and put into a temporary array
            tempArray(Face) = CSng(Value(Face - 1))
        Next
        edgeState = 0
        ' For beam facets, when both values of one edge (entries 1 and 4, or 2 and 3) are missing
        ' they are copied from the opposite edge, and edgeState records which edge was filled so
        ' only a strip of rows keeps its colour.
        If lineEdge Then
            If tempArray(1) = NoValue AndAlso tempArray(4) = NoValue Then
                tempArray(1) = tempArray(2)
                tempArray(4) = tempArray(3)
                edgeState = 1
            End If
            If tempArray(2) = NoValue AndAlso tempArray(3) = NoValue Then
                tempArray(2) = tempArray(1)
                tempArray(3) = tempArray(4)
                edgeState = 2
            End If
        End If

        ' This check runs after the beam fill-in above, so only values still missing force state
        ' 3. tempArray holds Singles, the same type as NoValue.
        For Face As Integer = 1 To FaceShape
            If tempArray(Face) = NoValue Then
                'If there is no value for any of the nodes in this face, draw the face in the no-value color
                edgeState = 3
            Else
                ' Values are mapped to 0..1 against the display range, the space the band
                ' arithmetic below works in.
                tempArray(Face) = CSng(CommonUtilities.NormalizeFieldValue(tempArray(Face), maxValue, minValue))
            End If

        Next Face

        'Calculate the position of this face in the texture blocks
        Dim blockNumber As Integer = FaceNo \ (sideRes * sideRes) ' first block is number 0
        ' Cell position: blockNumber picks the 256×256 block, temp_Center_R the row of cells and
        ' temp_Center_S the column. Example: ContourRes 16 (16 cells across) and FaceNo 300 give
        ' block 1, remainder 44, column 44 \ 16 = 2, row 44 mod 16 = 12, and start 65536 +
        ' 12·256·16 + 2·16 = 114720.
        temp_Center_S = (FaceNo Mod (sideRes * sideRes)) \ sideRes
        temp_Center_R = (FaceNo Mod (sideRes * sideRes)) Mod sideRes
        temp_S = blockNumber * 256 * 256 + temp_Center_R * 256 * ContourRes + temp_Center_S * ContourRes

        FaceNo += 1

        Select Case FaceShape
            Case 3
                'Triangle cell (corner node values 1,2,3)
                For mainLineIndex As Integer = 0 To ContourRes - 1
                    ' Pixel centres sit at (index + 0.5) / ContourRes, and rows shrink so only the
                    ' half-cell where row + column < ContourRes is painted. Weights are linear: y1
                    ' for entry 3, y2 for entry 2 and 1 - y1 - y2 for entry 1.
                    y1 = CSng((mainLineIndex + 0.5) / ContourRes)                   'Normalise this loop index for R and S directions
                    lengthInTexture = temp_S + mainLineIndex * 256                  'rows of a bitmap block are 256 pixels
                    Value_S0_Rf1 = tempArray(3) * y1

                    For lineIndex As Integer = 0 To ContourRes - 1 - mainLineIndex
                        y2 = CSng((lineIndex + 0.5) / ContourRes)
                        y3 = tempArray(1) * (1 - y1 - y2)
                        ME1_2 = tempArray(2) * y2
                        ' sum the values to get a numeric value for this point  all points are in 0 to 1 range
                        Dim cornerSum As Integer = CInt((y3 + ME1_2 + Value_S0_Rf1) * numberOfElementColors - 0.5)
                        ' CInt rounds to the nearest integer, so v·N - 0.5 picks the band
                        ' containing v. Example: 10 colours and v = 0.37 give 3.2, band 3.
                        If edgeState = 3 Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf cornerSum < 0 Then
                            cornerSum = numberOfElementColors + 1                     ' under range
                        ElseIf cornerSum >= numberOfElementColors Then
                            cornerSum = numberOfElementColors + 2                   ' over range
                        End If
                        TexUArray(lengthInTexture + lineIndex) = colorsOnSurface(cornerSum)
                    Next lineIndex
                Next mainLineIndex
            Case 4
                'Quad cell (corner node values 1,2,3,4)
                For i As Integer = 0 To ContourRes - 1
                    y1 = CSng((i + 0.5) / ContourRes)                   'Normalise this loop index for R and S directions
                    lengthInTexture = temp_S + (i * 256)
                    For lineIndex As Integer = 0 To ContourRes - 1
                        y2 = CSng((lineIndex + 0.5) / ContourRes)

                        ' Bilinear weights: entry 1 at (y1, y2) = (1, 0), entry 2 at (0, 0), entry
                        ' 3 at (0, 1), entry 4 at (1, 1). Example: at the cell centre each weight
                        ' is 0.25, so the value is the average of the four.
                        ME1_2 = tempArray(1) * y1 * (1 - y2)
                        ME2_3 = tempArray(2) * (1 - y1) * (1 - y2)
                        ME3_1 = tempArray(3) * (y2) * (1 - y1)
                        ME1_4 = tempArray(4) * (y1) * (y2)

                        ' sum the values to get a numeric value for this point  all points are in 0 to 1 range
                        Dim cornerSum As Integer = CInt((ME1_2 + ME2_3 + ME3_1 + ME1_4) * numberOfElementColors - 0.5)
                        ' After an edge fill only a strip keeps its colour. Example: ContourRes 16
                        ' with state 1 colours rows 0 to 4 and paints the rest no-value; state 2
                        ' colours rows 12 to 15.
                        If (edgeState = 1) AndAlso i > (0.25 * ContourRes) Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf (edgeState = 2) AndAlso i < (0.75 * ContourRes) Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf edgeState = 3 Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf cornerSum < 0 Then
                            cornerSum = numberOfElementColors + 1                     ' under range
                        ElseIf cornerSum >= numberOfElementColors Then
                            cornerSum = numberOfElementColors + 2                   ' over range
                        End If
                        TexUArray(lengthInTexture + lineIndex) = colorsOnSurface(cornerSum)
                    Next lineIndex
                Next i
            Case 6
                'Triangle cell with midside nodes
                For mainLineIndex As Integer = 0 To ContourRes - 1

                    y1 = CSng((mainLineIndex + 0.5) / ContourRes)                   'Normalise this loop index for R and S directions
                    lengthInTexture = temp_S + mainLineIndex * 256
                    ' Quadratic triangle: corner weights L(2L - 1) for entry 1 at L = 1 - y1 - y2,
                    ' entry 3 at L = y2 and entry 5 at L = y1; midside weights 4·Li·Lj for entry 2
                    ' between 1 and 3, entry 4 between 3 and 5, entry 6 between 5 and 1. The entry
                    ' 5 term depends only on the row, so it is computed once per row.
                    ME3_1 = tempArray(5) * y1 * ((y1 + y1) - 1)

                    For lineIndex As Integer = 0 To ContourRes - 1 - mainLineIndex
                        y2 = CSng((lineIndex + 0.5) / ContourRes)

                        ME1_2 = tempArray(1) * (1 - y1 - y2) * (((1 - y1 - y2) + (1 - y1 - y2)) - 1)
                        ME2_3 = tempArray(2) * 4 * y2 * (1 - y1 - y2)
                        ME1_4 = tempArray(3) * y2 * ((y2 + y2) - 1)
                        ME2_7 = tempArray(4) * 4 * y1 * y2
                        ME3_4 = tempArray(6) * 4 * (1 - y1 - y2) * y1
                        ' sum the values to get a numeric value for this point  all points are in 0 to 1 range
                        Dim cornerSum As Integer = CInt((ME1_2 + ME2_3 + ME1_4 + ME2_7 + ME3_1 + ME3_4) * numberOfElementColors - 0.5)
                        If edgeState = 3 Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf cornerSum < 0 Then
                            cornerSum = numberOfElementColors + 1                     ' under range
                        ElseIf cornerSum >= numberOfElementColors Then
                            cornerSum = numberOfElementColors + 2                   ' over range
                        End If
                        TexUArray(lengthInTexture + lineIndex) = colorsOnSurface(cornerSum)
                    Next lineIndex
                Next mainLineIndex
            Case 8
                'Quad cell with midside nodes
                For mainLineIndex As Integer = 0 To ContourRes - 1
                    y1 = CSng((mainLineIndex + 0.5) / ContourRes)                   'Normalise this loop index for R and S directions
                    lengthInTexture = temp_S + (mainLineIndex * 256)
                    For lineIndex As Integer = 0 To ContourRes - 1
                        y2 = CSng((lineIndex + 0.5) / ContourRes)

                        ' Eight-node quad on 0..1 coordinates, each weight 1 at its own point and
                        ' 0 at the others. Corners are entries 1, 3, 5, 7 at (y1, y2) = (1, 0),
                        ' (0, 0), (0, 1), (1, 1); entries 2, 4, 6, 8 sit at the edge midpoints
                        ' between 1–3, 3–5, 5–7 and 7–1.
                        ME1_2 = tempArray(1) * (-y1) * (1 - y2) * (1 - 2 * (y1 - y2))
                        ME2_3 = tempArray(2) * 4 * (y1) * (1 - y1) * (1 - y2)
                        ME3_4 = tempArray(3) * (1 - y1) * (1 - y2) * (1 - 2 * (y1 + y2))
                        ME1_4 = tempArray(4) * 4 * (y2) * (1 - y1) * (1 - y2)
                        ME6_7 = tempArray(5) * (-y2) * (1 - y1) * (1 + 2 * (y1 - y2))
                        ME2_6 = tempArray(6) * 4 * (y1) * (y2) * (1 - y1)
                        ME5_6 = tempArray(7) * (-y1) * (y2) * (3 - 2 * (y1 + y2))
                        ME3_7 = tempArray(8) * 4 * (y1) * (y2) * (1 - y2)
                        ' sum the values to get a numeric value for this point  all points are in 0 to 1 range
                        Dim cornerSum As Integer = CInt((ME1_2 + ME2_3 + ME3_4 + ME1_4 + ME6_7 + ME2_6 + ME5_6 + ME3_7) * numberOfElementColors - 0.5)
                        If edgeState = 3 Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf cornerSum < 0 Then
                            cornerSum = numberOfElementColors + 1                     ' under range
                        ElseIf cornerSum >= numberOfElementColors Then
                            cornerSum = numberOfElementColors + 2                   ' over range
                        End If
                        TexUArray(lengthInTexture + lineIndex) = colorsOnSurface(cornerSum)
                    Next lineIndex
                Next mainLineIndex

            Case 9
                'Quad cell with midside nodes and a centre node
                For loop1 As Integer = 0 To ContourRes - 1
                    ' Nine-node quad on r, s in -1..1, with s falling from near +1 at the first
                    ' row. Corner entries 1, 3, 5, 7 sit at (r, s) = (-1, -1), (1, -1), (1, 1),
                    ' (-1, 1); midside entries 2, 4, 6, 8 at (0, -1), (1, 0), (0, 1), (-1, 0);
                    ' entry 9, weighted (1 - r²)(1 - s²), is the centre.
                    y2 = 1 - CSng((loop1 + 0.5) / ContourRes)                   'Normalise this loop index for R and S directions
                    lengthInTexture = temp_S + (loop1 * 256)
                    For lineIndex As Integer = 0 To ContourRes - 1
                        y1 = CSng((lineIndex + 0.5) / ContourRes)
                        Dim rCoord As Single = 2 * y1 - 1
                        Dim sCoord As Single = 2 * y2 - 1
                        Dim y12 As Single = rCoord * rCoord
                        Dim y22 As Single = sCoord * sCoord
                        ME1_2 = tempArray(1) * (y12 * y22 - sCoord * y12 - rCoord * y22 + rCoord * sCoord) / 4
                        ME2_3 = tempArray(2) * (y22 - y12 * y22 - sCoord + sCoord * y12) / 2
                        ME3_4 = tempArray(3) * (y12 * y22 - sCoord * y12 + rCoord * y22 - rCoord * sCoord) / 4
                        ME1_4 = tempArray(4) * (y12 - y12 * y22 + rCoord - rCoord * y22) / 2
                        ME6_7 = tempArray(5) * (y12 * y22 + sCoord * y12 + rCoord * y22 + rCoord * sCoord) / 4
                        ME2_6 = tempArray(6) * (y22 - y12 * y22 + sCoord - sCoord * y12) / 2
                        ME5_6 = tempArray(7) * (y12 * y22 + sCoord * y12 - rCoord * y22 - rCoord * sCoord) / 4
                        ME3_7 = tempArray(8) * (y12 - y12 * y22 - rCoord + rCoord * y22) / 2
                        Dim middleToCorner As Single = tempArray(9) * (1 - y22 - y12 + (y12 * y22))
                        ' sum the values to get a numeric value for this point  all points are in 0 to 1 range
                        Dim cornerSum As Integer = CInt((ME1_2 + ME2_3 + ME3_4 + ME1_4 + ME6_7 + ME2_6 + ME5_6 + ME3_7 + middleToCorner) * numberOfElementColors - 0.5)
                        If edgeState = 3 Then
                            cornerSum = numberOfElementColors + 0
                        ElseIf cornerSum < 0 Then
                            cornerSum = numberOfElementColors + 1                     ' under range
                        ElseIf cornerSum >= numberOfElementColors Then
                            cornerSum = numberOfElementColors + 2                   ' over range
                        End If
                        TexUArray(lengthInTexture + lineIndex) = colorsOnSurface(cornerSum)
                    Next lineIndex
                Next loop1
            Case Else
                ' not a face shape with a surface to map
        End Select
    End Sub

    ''' <summary>
    ''' Creates a node variable from the element variable of the same id by averaging, at each
    ''' global node, every non-NoValue value of the element local nodes attached to it. Nothing
    ''' happens when a node variable already exists or no element variable does, and nodes without
    ''' values are not written. Example: a node shared by three elements holding 2, 4 and NoValue
    ''' gets 3.
    ''' </summary>
    Public Sub GenerateNodalAveragedFieldVariable(ByVal mesh As MeshClass, ByVal fieldVariableId As FieldVariableType)
        If Me.NodeItem(fieldVariableId) Is Nothing Then
            Dim elemVariable As ElementFieldVariable = Me.ElementItem(fieldVariableId)
            If elemVariable IsNot Nothing Then
                Dim dict(mesh.NumberOfNodes) As List(Of Double)
                For node As Integer = 1 To mesh.NumberOfNodes
                    dict(node) = New List(Of Double)
                Next
                For iElem As Integer = 1 To mesh.NumberOfElements
                    For iNode As Integer = 1 To mesh.Element(iElem).EType
                        'Only average real values
                        If (elemVariable)(iElem, iNode) <> NoValue Then
                            ' mesh.Element(iElem)(iNode) gives the global node of the local node.
                            dict(mesh.Element(iElem)(iNode)).Add((elemVariable)(iElem, iNode))
                        End If
                    Next
                Next
                For node As Integer = 1 To mesh.NumberOfNodes
                    If dict(node).Count > 0 Then
                        Dim average As Double = 0
                        For Each v As Double In dict(node)
                            average += v
                        Next
                        average /= dict(node).Count
                        Me.NodeValue(elemVariable.FieldVariableId, node) = average
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Principal stresses of a symmetric stress tensor from its invariants a3 (trace), b3 and c3
    ''' (determinant): Cardano's method on the depressed cubic gives one root, the remaining
    ''' quadratic gives the other two, and the three are returned largest first. Example: a diagonal
    ''' tensor 3, 1, 2 has invariants 6, 11, 6 and yields 3, 2, 1.
    ''' </summary>
    Public Shared Sub PrincipalStress3D(ByVal s As Vector6, ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double)
        'Solve cubic equation s^3 - a3 s^2 + b3 s - c3 = 0
        'to obtain the principal stresses s1 s2 s3
        Dim a3 As Double = s.XX + s.YY + s.ZZ
        Dim b3 As Double = s.XX * s.YY + s.XX * s.ZZ + s.YY * s.ZZ - (s.XY ^ 2) - (s.ZX ^ 2) - (s.YZ ^ 2)
        Dim c3 As Double = s.XX * s.YY * s.ZZ - s.XX * (s.YZ ^ 2) - s.YY * (s.ZX ^ 2) - s.ZZ * (s.XY ^ 2) + 2 * s.XY * s.ZX * s.YZ

        'Written as x^3 + b x^2 + c x + d
        Dim b2 As Double = -a3
        Dim c2 As Double = b3
        Dim d2 As Double = -c3

        'Substitute y = x - b2/3 to get y^3 + p*y + q = 0
        Dim p As Double = c2 - ((b2 ^ 2) / 3)
        Dim q As Double = d2 + ((2 * (b2 ^ 3)) - 9 * b2 * c2) / 27
        Dim disc As Double = ((q ^ 2) / 4) + ((p ^ 3) / 27)

        ' The cube root is taken of the complex number -q/2 + i·sqrt(|disc|): CubeRootDisc is the
        ' cube root of its modulus and t one third of its argument, giving u + iv.
        Dim CubeRootDisc As Double = CommonUtilities.CubeRoot(Math.Sqrt(((-q / 2) ^ 2) + Math.Abs(disc)))
        Dim t As Double = Math.Atan2(Math.Sqrt(Math.Abs(disc)), (-q / 2)) / 3
        'Take the principal cube root of the complex number
        Dim u As Double = CubeRootDisc * Math.Cos(t)
        Dim v As Double = CubeRootDisc * Math.Sin(t)

        Dim xmult As Double = (3 * (u ^ 2)) + (3 * (v ^ 2))

        ' u and v are both 0 only when q and disc are both 0, the triple-root case. Example: a
        ' hydrostatic 5, 5, 5 tensor gives p = q = 0 and all three roots 5.
        If xmult = 0 Then
            'repeated roots
            s1 = -b2 / 3
        Else
            ' With w = u + iv this is the real part of w - p/(3w), minus b2/3, since the real part
            ' of p/(3w) is p·u / (3(u² + v²)).
            s1 = u - p * u / xmult - b2 / 3
        End If
        'These square roots have been corrected for round off
        disc = Math.Max((-3 * (s1 ^ 2)) - (2 * b2 * s1) + (b2 ^ 2) - (4 * c2), 0)
        ' s2 and s3 are the roots of the quadratic left after dividing out s1; the clamp on its
        ' discriminant stops rounding from producing a square root of a small negative number.
        s2 = (-b2 - s1 + Math.Sqrt(disc)) / 2
        s3 = (-b2 - s1 - Math.Sqrt(disc)) / 2

        'Sort s1 s2 s3
        Sort3Values(s1, s2, s3, s1, s2, s3)

    End Sub


    ''' <summary>
    ''' Sorts three values into descending order with three compare-and-swap steps. Inputs are ByVal
    ''' copies, so the outputs may be the very variables passed as inputs, as PrincipalStress3D
    ''' does. Example: 1, 3, 2 becomes 3, 1, 2, then 3, 2, 1, and the last step swaps nothing.
    ''' </summary>
    Public Shared Sub Sort3Values(ByVal in1 As Double, ByVal in2 As Double, ByVal in3 As Double, ByRef outMax As Double, ByRef outMid As Double, ByRef outMin As Double)

        If in1 < in2 Then
            Dim sst As Double = in1
            in1 = in2
            in2 = sst
        End If

        If in2 < in3 Then
            Dim sst As Double = in2
            in2 = in3
            in3 = sst
        End If

        If in1 < in2 Then
            Dim sst As Double = in1
            in1 = in2
            in2 = sst
        End If
        outMax = in1
        outMid = in2
        outMin = in3


    End Sub
    ''' <summary>
    ''' Von Mises equivalent stress from the six components. Example: uniaxial XX = 100 with the
    ''' rest 0 gives sqrt(100² + 0 + 100²) / sqrt(2) = 100.
    ''' </summary>
    Public Shared Function VonMisesEquivalentStress(ByVal s As Vector6) As Double
        Return Math.Sqrt(((s.XX - s.YY) ^ 2) + ((s.YY - s.ZZ) ^ 2) + ((s.ZZ - s.XX) ^ 2) + 6 * ((s.XY ^ 2) + (s.YZ ^ 2) + (s.ZX ^ 2))) / Math.Sqrt(2)
    End Function
    ''' <summary>
    ''' Largest difference between any two principal stresses. Example: 3, 2, 1 gives 2.
    ''' </summary>
    Public Shared Function TrescaStress(ByVal s1 As Double, ByVal s2 As Double, ByVal s3 As Double) As Double
        Return Math.Max(Math.Abs(s1 - s2), Math.Max(Math.Abs(s1 - s3), Math.Abs(s2 - s3)))
    End Function
    ''' <summary>
    ''' Mechanical strain at one natural-coordinate point: total strain from the incompatible Hex8
    ''' formulation when one is given, else from the standard strain-displacement matrix, minus the
    ''' thermal strain from the nodal temperature differences and the expansion tensor rotated by
    ''' the pose.
    ''' </summary>
    Public Shared Function MechanicalStrainSolidAtOnePoint(ByVal thisElement As ElementWrapper, ByRef nodeCoordinates() As VectorDouble, ByRef temperatureDifference() As Double, ByRef nodeDisplacements() As VectorDouble, ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef thermalExpansionU As Double, ByRef thermalExpansionV As Double, ByRef thermalExpansionW As Double, ByVal pose As ElementPose, ByVal incompatibleElement As IncompatibleHex8) As Vector6
        Dim answer As Vector6
        If incompatibleElement IsNot Nothing Then
            answer = incompatibleElement.Strain(nodeDisplacements, R, S, T)
        Else
            answer = StrainSolidAtOnePointStandard(thisElement, nodeCoordinates, nodeDisplacements, R, S, T)
        End If

        Dim mthermui As LittleMatrix = ElementMatrices.Rotated3x3Tensor(thermalExpansionU, thermalExpansionV, thermalExpansionW, pose)
        Dim thermalStrain As Vector6 = LoadableThermalStrain.ThermalStrainVector(thisElement, temperatureDifference, mthermui, New VectorDouble(R, S, T))

        Return answer.Minus(thermalStrain)

    End Function
    ''' <summary>
    ''' Stress at one point: elasticity times mechanical strain, minus the piezoelectric stress eᵀ·E
    ''' with E = -grad(potential) when nodal potentials are given. Vectors are 1-based, so the field
    ''' is passed with a leading 0, and the result is a 7-slot array using indices 1 to 6.
    ''' </summary>
    Public Shared Function StressSolidAtOnePoint(ByVal thisElement As ElementWrapper, ByRef nodeCoordinates() As VectorDouble, ByRef temperatureDifference() As Double, ByRef nodeDisplacements() As VectorDouble, ByRef elasticity As LittleMatrix, ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef thermalExpansionX As Double, ByRef thermalExpansionY As Double, ByRef thermalExpansionZ As Double, ByVal eMatrixTransposed As LittleMatrix, ByVal nodePotentials() As Double, ByVal pose As ElementPose, ByVal incompatibleElement As IncompatibleHex8) As Double()
        'Multiply strain in global direction by elasticity
        '{s}=[so]*{e}
        Dim mechanicalStrainArray As Vector6 = MechanicalStrainSolidAtOnePoint(thisElement, nodeCoordinates, temperatureDifference, nodeDisplacements, R, S, T, thermalExpansionX, thermalExpansionY, thermalExpansionZ, pose, incompatibleElement)

        Dim sSolid() As Double = elasticity.TimesVector(mechanicalStrainArray.ToArray)

        'Subtract stress from piezoelectric potential if required
        If nodePotentials IsNot Nothing Then
            Dim gradient6AtPoint As VectorDouble = ElementStressFunctions.GradAtPoint(thisElement, R, S, T, nodeCoordinates, nodePotentials)
            Dim electricField6 As VectorDouble = gradient6AtPoint.Times(-1)
            Dim piezoStressOrig() As Double = eMatrixTransposed.TimesVector(New Double() {0, electricField6.X, electricField6.Y, electricField6.Z})
            For loop1 As Integer = 1 To 6
                sSolid(loop1) -= piezoStressOrig(loop1)
            Next
        End If

        Dim stress(6) As Double
        For loop1 As Integer = 1 To 6
            stress(loop1) = sSolid(loop1)
        Next loop1
        Return stress
    End Function

    ''' <summary>
    ''' Gathers nodal displacements from the node variables stored under ids 2, 3 and 4 into X, Y
    ''' and Z. Ids 2 and 3 are required; id 4 is required only when requireDimensions is 3, and
    ''' otherwise a missing Z stays 0. Stored NoValue entries pass through unchanged. A missing
    ''' required id returns Nothing.
    ''' </summary>
    Public Function NodeDisplacements(ByVal thisElement As ElementWrapper, ByVal requireDimensions As Integer) As VectorDouble()
        Dim displacement(thisElement.Etype) As VectorDouble
        For nodeIndex As Integer = 1 To thisElement.Etype
            If Me.NodeItems.ContainsKey(2) Then
                displacement(nodeIndex).X = Me.NodeItems(2)(thisElement(nodeIndex))
            Else
                Return Nothing
            End If
            If Me.NodeItems.ContainsKey(3) Then
                displacement(nodeIndex).Y = Me.NodeItems(3)(thisElement(nodeIndex))
            Else
                Return Nothing
            End If
            If Me.NodeItems.ContainsKey(4) Then
                displacement(nodeIndex).Z = Me.NodeItems(4)(thisElement(nodeIndex))
            Else
                If requireDimensions = 3 Then
                    Return Nothing
                End If
            End If
        Next
        Return displacement
    End Function


    ''' <summary>
    ''' Gathers nodal rotations from ids 9, 10 and 11 into X, Y and Z, turning NoValue into 0. X and
    ''' Y are required only when requireDimensions is 3 and Z when it is 2 or more; missing optional
    ''' components stay 0. Example: requireDimensions 2 with only id 11 stored gives rotations (0,
    ''' 0, z).
    ''' </summary>
    Public Function NodeRotations(ByVal thisElement As ElementWrapper, ByVal requireDimensions As Integer) As VectorDouble()
        Dim rotation(thisElement.Etype) As VectorDouble
        For nodeIndex As Integer = 1 To thisElement.Etype
            If Me.NodeItems.ContainsKey(9) Then
                rotation(nodeIndex).X = CommonUtilities.NoValueTo0(Me.NodeItems(9)(thisElement(nodeIndex)))
            Else
                If requireDimensions = 3 Then
                    Return Nothing
                End If
            End If
            If Me.NodeItems.ContainsKey(10) Then
                rotation(nodeIndex).Y = CommonUtilities.NoValueTo0(Me.NodeItems(10)(thisElement(nodeIndex)))
            Else
                If requireDimensions = 3 Then
                    Return Nothing
                End If
            End If
            If Me.NodeItems.ContainsKey(11) Then
                rotation(nodeIndex).Z = CommonUtilities.NoValueTo0(Me.NodeItems(11)(thisElement(nodeIndex)))
            Else
                If requireDimensions >= 2 Then
                    Return Nothing
                End If
            End If
        Next
        Return rotation
    End Function

    ''' <summary>
    ''' End forces of a 2D beam in element axes, in a 1-based 7-slot array, read from fieldVariables
    ''' rather than this instance. A truss gets only axial force: -F at slot 1 and +F at slot 4.
    ''' Otherwise displacements are turned into element axes, end 2's axial displacement loses the
    ''' thermal elongation α·ΔT·L, the six local values (u, v, θz per end) are multiplied by the
    ''' local stiffness, and end 1's three forces are negated. Missing displacements or rotations
    ''' return Nothing.
    ''' </summary>
    Public Function BeamForcesInElementCoordinates2D(ByVal thisElement As ElementWrapper, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatureDiffs() As Double, ByVal pose As ElementPose) As Double()
        'Multiply the element end displacements by the local stiffness matrix to get the 6 beam end forces.
        Dim displacement() As VectorDouble = fieldVariables.NodeDisplacements(thisElement, 2)
        Dim rotation() As VectorDouble = fieldVariables.NodeRotations(thisElement, 2)
        Dim beamForce() As Double = Nothing
        If thisElement.Truss And displacement IsNot Nothing Then
            'Truss elements carry axial force only
            Dim lineTensileForce As Double = ElementStressFunctions.LineTensileForceLinear(thisElement, displacement, temperatureDiffs, False, Nothing, pose)
            beamForce = New Double(6) {}
            beamForce(1) = -lineTensileForce : beamForce(4) = lineTensileForce
        ElseIf displacement IsNot Nothing And rotation IsNot Nothing Then

            Dim mOrientation As LittleMatrix = ElementMatrices.OrientationTransformMatrixLineNoOffset(thisElement, False, pose)
            ElementMatrices.TransformVectorsInPlace(displacement, mOrientation)
            ' ΔT is the average of the two end differences. Example: 10 and 30 give 20.
            Dim averageDeltaT As Double = (temperatureDiffs(1) + temperatureDiffs(2)) / 2

            'Remove the thermal expansion from the axial displacement
            displacement(2).X -= thisElement.MaterialNeverNone.Prop(MaterialProp.ThermalExpansionCoeff) * averageDeltaT * thisElement.LengthNonOffset
            Dim displacementVector6(6) As Double
            For nodeIndex As Integer = 1 To 2
                displacementVector6((nodeIndex - 1) * 3 + 1) = displacement(nodeIndex).X
                displacementVector6((nodeIndex - 1) * 3 + 2) = displacement(nodeIndex).Y
                displacementVector6((nodeIndex - 1) * 3 + 3) = rotation(nodeIndex).Z
            Next
            beamForce = ElementMatrices.StiffnessBeam2DLocal(thisElement, thisElement.MaterialNeverNone).TimesVector(displacementVector6)
            For index As Integer = 1 To 3
                beamForce(index) *= -1
            Next
        End If
        Return beamForce
    End Function
    ''' <summary>
    ''' 3D counterpart giving 12 end forces in a 1-based 13-slot array. Missing rotations are
    ''' replaced by zeros when only axial force is wanted and both pose entries are zero. A truss
    ''' gets +F at slots 1 and 7. Otherwise offset coupling is applied, displacements and rotations
    ''' are turned into element axes, the thermal elongation is removed from end 2's axial
    ''' displacement, the 12 local values are multiplied by the stiffness, any load corrections for
    ''' the element are subtracted, and end 1's six forces are negated.
    ''' </summary>
    Public Function BeamForcesInElementCoordinates3D(ByVal thisElement As ElementWrapper, ByVal temperatureDiffs() As Double, ByVal pose As ElementPose, Optional ByVal axialOnly As Boolean = False, Optional ByVal beamLoadCorrections As Dictionary(Of Integer, Double()) = Nothing) As Double()
        'Multiply the element end displacements by the local stiffness matrix to get the 12 beam end forces.
        Dim displacement() As VectorDouble = Me.NodeDisplacements(thisElement, 3)
        Dim rotation() As VectorDouble = Me.NodeRotations(thisElement, 3)
        If rotation Is Nothing And axialOnly And pose(1).IsZero And pose(2).IsZero Then
            ' New VectorDouble(2) gives slots 0 to 2 with zero components.
            rotation = New VectorDouble(2) {}
        End If
        Dim beamForce() As Double = Nothing
        If thisElement.Truss And displacement IsNot Nothing Then
            'Truss elements carry axial force only
            Dim lineTensileForce As Double = ElementStressFunctions.LineTensileForceLinear(thisElement, displacement, temperatureDiffs, True, Nothing, pose)
            beamForce = New Double(12) {}
            beamForce(1) = lineTensileForce : beamForce(7) = lineTensileForce
        ElseIf displacement IsNot Nothing And rotation IsNot Nothing Then
            displacement = ElementMatrices.BeamOffsetCouplingApply(displacement, rotation, pose)
            Dim mOrientation As LittleMatrix = ElementMatrices.OrientationTransformMatrixLine(thisElement, True, pose)
            ElementMatrices.TransformVectorsInPlace(displacement, mOrientation)
            ElementMatrices.TransformVectorsInPlace(rotation, mOrientation)
            Dim averageDeltaT As Double = (temperatureDiffs(1) + temperatureDiffs(2)) / 2

            'Remove the thermal expansion from the axial displacement
            displacement(2).X -= thisElement.MaterialNeverNone.Prop(MaterialProp.ThermalExpansionCoeff) * averageDeltaT * thisElement.Length(pose)

            Dim displacementVector12(12) As Double
            For nodeIndex As Integer = 1 To 2
                displacementVector12((nodeIndex - 1) * 6 + 1) = displacement(nodeIndex).X
                displacementVector12((nodeIndex - 1) * 6 + 2) = displacement(nodeIndex).Y
                displacementVector12((nodeIndex - 1) * 6 + 3) = displacement(nodeIndex).Z
                displacementVector12((nodeIndex - 1) * 6 + 4) = rotation(nodeIndex).X
                displacementVector12((nodeIndex - 1) * 6 + 5) = rotation(nodeIndex).Y
                displacementVector12((nodeIndex - 1) * 6 + 6) = rotation(nodeIndex).Z
            Next
            Dim potential() As Double = ElementMatrices.StiffnessBeam3DLocal(thisElement, thisElement.MaterialNeverNone, pose).TimesVector(displacementVector12)
            Dim corr As Double() = Nothing
            ' Corrections are looked up by element id and subtracted slot by slot from the
            ' stiffness result before the sign change.
            If beamLoadCorrections IsNot Nothing AndAlso beamLoadCorrections.TryGetValue(thisElement.ElemId, corr) Then
                For i As Integer = 1 To 12
                    potential(i) -= corr(i)
                Next
            End If

            For index As Integer = 1 To 6
                potential(index) *= -1
            Next
            beamForce = potential

        End If
        Return beamForce
    End Function

    ''' <summary>
    ''' Strain at each local node's natural coordinates for volume elements, through
    ''' IncompatibleHex8 when requested for a Hex8 and the standard strain-displacement matrix
    ''' otherwise. Flat elements throw; other elements get the 1-based array with default values.
    ''' </summary>
    Public Shared Function TotalStrainContinuum(ByVal thisElement As ElementWrapper, ByVal nodeDisplacements() As VectorDouble, ByVal pose As ElementPose, ByVal incompatibleModeHex8 As Boolean) As Vector6()
        Dim coordinates() As VectorDouble = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        Dim strainArray(thisElement.Etype) As Vector6
        If thisElement.IsVolume Then
            Dim iHex8 As IncompatibleHex8
            If thisElement.Shape = ShapeType.Hex8 AndAlso incompatibleModeHex8 Then
                iHex8 = New IncompatibleHex8(thisElement, pose)
                For inode As Integer = 1 To thisElement.Etype
                    strainArray(inode) = iHex8.Strain(nodeDisplacements, thisElement.Node_R(inode), thisElement.Node_S(inode), thisElement.Node_T(inode))
                Next
            Else
                For inode As Integer = 1 To thisElement.Etype
                    strainArray(inode) = StrainSolidAtOnePointStandard(thisElement, coordinates, nodeDisplacements, thisElement.Node_R(inode), thisElement.Node_S(inode), thisElement.Node_T(inode))
                Next
            End If
        ElseIf thisElement.IsFlat Then
            Throw New System.Exception("E033872")
        End If
        Return strainArray
    End Function

    ''' <summary>
    ''' Builds the 6 × 3n strain-displacement matrix from shape-function derivatives turned into
    ''' global axes by the inverse Jacobian, then multiplies it by the nodal displacements. Rows 1
    ''' to 3 are normal strains. Each shear row gets two entries, one at a row from
    ''' ContractTensorIndices and one at the literal row 4, 5 or 6, so the pairing relies on
    ''' ContractTensorIndices(1, 2), (2, 3) and (1, 3) giving 4, 5 and 6, which yields engineering
    ''' shear such as ∂u/∂y + ∂v/∂x.
    ''' </summary>
    Public Shared Function StrainSolidAtOnePointStandard(ByVal ThisElement As ElementWrapper, ByVal nodeCoordinates() As VectorDouble, ByVal nodeDisplacements() As VectorDouble, ByVal R As Double, ByVal S As Double, ByVal T As Double) As Vector6
        'Calculates linear strain matrix bu and gives
        '{e}=[bu] {u_global} in the current element
        Dim eETYPE As Integer = ThisElement.Etype
        Dim eGN1(eETYPE) As Double
        Dim eGS1(eETYPE) As Double
        Dim eGT1(eETYPE) As Double
        Dim bu(6, (3 * eETYPE)) As Double
        Dim strain(6) As Double

        'Obtain shape function derivatives at this point
        ThisElement.ShapeFunctionDerivatives(R, S, T, eGN1, eGS1, eGT1)

        ' The inverse Jacobian maps natural-coordinate derivatives to x, y and z; a Nothing result
        ' is reported through SolverJacobianError.
        Dim instance As LittleMatrix = ThisElement.InverseJacobian(3, eGN1, eGS1, eGT1, nodeCoordinates, Nothing, 0.0)
        If instance Is Nothing Then
            CommonUtilities.SolverJacobianError(ThisElement.ElemId)
        End If

        'Derivatives of the shape functions in global axes
        Dim eJX, eJY, eJZ As Double
        For loop1 As Integer = 1 To eETYPE
            instance.TimesVector(eGN1(loop1), eGS1(loop1), eGT1(loop1), eJX, eJY, eJZ)

            'Equation 3.13 p82 Bathe FE procedures
            'Make bu matrix
            bu(1, (3 * (loop1 - 1)) + 1) = eJX        'bu(n)=[d/dx 0     0    ] x{Ng,1}{Ng,2}...
            bu(2, (3 * (loop1 - 1)) + 2) = eJY        '     [0     d/dy 0    ]   {Ng,1}{Ng,2}...
            bu(3, (3 * (loop1 - 1)) + 3) = eJZ        '     [0     0    d/dz ]   {Ng,1}{Ng,2}...
            bu(CommonUtilities.ContractTensorIndices(1, 2), (3 * (loop1 - 1)) + 1) = eJY
            bu(4, (3 * (loop1 - 1)) + 2) = eJX
            bu(CommonUtilities.ContractTensorIndices(2, 3), (3 * (loop1 - 1)) + 2) = eJZ
            bu(5, (3 * (loop1 - 1)) + 3) = eJY
            bu(CommonUtilities.ContractTensorIndices(1, 3), (3 * (loop1 - 1)) + 1) = eJZ
            bu(6, (3 * (loop1 - 1)) + 3) = eJX
        Next

        'Multiply bu by displacement to get strain in global axes
        For iCol As Integer = 1 To 6
            For mLoop As Integer = 1 To eETYPE
                strain(iCol) += bu(iCol, (mLoop - 1) * 3 + 1) * nodeDisplacements((mLoop)).X
                strain(iCol) += bu(iCol, (mLoop - 1) * 3 + 2) * nodeDisplacements((mLoop)).Y
                strain(iCol) += bu(iCol, (mLoop - 1) * 3 + 3) * nodeDisplacements((mLoop)).Z
            Next
        Next
        Return Vector6.From1BasedArray(strain)
    End Function

    ''' <summary>
    ''' Returns the only store holding the variable: ElementValues when it is in the element map
    ''' alone, NodeValues when it is in the node map alone. In both maps or in neither the result is
    ''' Nothing.
    ''' </summary>
    Public Function OnlyThingId(ByVal fieldVariableId As FieldVariableType) As FieldVariableThingType?
        If NodeItems.ContainsKey(fieldVariableId) OrElse ElementItems.ContainsKey(fieldVariableId) Then
            If Me.Item(fieldVariableId, FieldVariableThingType.NodeValues) Is Nothing Then
                Return SolutionVariableCollection.FieldVariableThingType.ElementValues
            End If
            If Me.Item(fieldVariableId, FieldVariableThingType.ElementValues) Is Nothing Then
                Return SolutionVariableCollection.FieldVariableThingType.NodeValues
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the requested store when both or neither hold the variable, otherwise returns
    ''' whichever store does. Example: requested ElementValues with only node values stored gives
    ''' NodeValues.
    ''' </summary>
    Public Function PreferredThingId(ByVal fieldVariableId As FieldVariableType, ByVal thingId As FieldVariableThingType) As FieldVariableThingType
        Dim nodeAvailable As Boolean = Me.Item(fieldVariableId, FieldVariableThingType.NodeValues) IsNot Nothing
        Dim elementAvailable As Boolean = Me.Item(fieldVariableId, FieldVariableThingType.ElementValues) IsNot Nothing
        If nodeAvailable And elementAvailable Then
            Return thingId
        ElseIf nodeAvailable Then
            Return FieldVariableThingType.NodeValues
        ElseIf elementAvailable Then
            Return FieldVariableThingType.ElementValues
        Else
            Return thingId
        End If
    End Function

End Class
