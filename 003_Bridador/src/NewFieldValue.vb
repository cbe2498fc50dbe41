' Stores a result field for a model, both per node and per element-local-node, and serves it to
' the tree view, tables, graphics and solution comparison. ElementFieldValue keeps a growable 2-D
' array in which one fixed marker value stands for "no value", and tracks the highest element ID
' written along with running extremes. FieldValueClass creates its node and element stores only on
' the first write, answers the marker while a store is absent, and picks which store is displayed
' through ActiveThing. GenerateNodalAveragedFieldValues turns element values into node values.
' ViewChanges and the trackers' flags decide when graphics must be redrawn.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

''' <summary>
''' Element results indexed by local node (1 to 20) and element ID; slots never written hold the
''' marker value.
''' </summary>
Friend Class ElementFieldValue
    Implements IFieldValueThing
    ''' <summary>
    ''' The element ID is the last dimension because ReDim Preserve can only resize the last one;
    ''' index 0 in both dimensions is never filled or read by the loops here.
    ''' </summary>
    Dim Values(20, 100) As Double
    ''' <summary>
    ''' Highest element ID ever written; reads above it return the marker, and Count reports it
    ''' instead of a number of stored entries.
    ''' </summary>
    Private MaxElemID As Integer
    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property
    Private _MaxAndMin As New MaxAndMinClass

    ''' <summary>
    ''' Pre-fills every slot for elements 1 to 100 with the marker, so reads of unset entries report
    ''' "no value" rather than 0.
    ''' </summary>
    Sub New()
        Dim iElem, iLocalNode As Integer
        For iElem = 1 To UBound(Values, 2)
            For iLocalNode = 1 To 20
                Values(iLocalNode, iElem) = 1.0633823966279327E+37
            Next
        Next
    End Sub

    Default Public Property Value(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            ' Any ID at or below MaxElemID is already inside the array, because the setter grows
            ' the array before it raises MaxElemID.
            If elemID <= MaxElemID Then
                Return Values(localNode, elemID)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal Value As Double)
            ' Growth example: writing element 150 into an array sized to 100 resizes it to (150 +
            ' 10) * 2 = 320 and marks elements 101 to 320 as unset.
            If elemID > UBound(Values, 2) Then
                Dim OldElem = UBound(Values, 2)
                ReDim Preserve Values(20, (elemID + 10) * 2)
                Dim i, iLocalNode As Integer
                For i = OldElem + 1 To UBound(Values, 2)
                    For iLocalNode = 1 To 20
                        Values(iLocalNode, i) = 1.0633823966279327E+37
                    Next
                Next
            End If
            Values(localNode, elemID) = Value
            MaxElemID = Math.Max(elemID, MaxElemID)
            ' Extremes are only ever extended by writes, so overwriting a value leaves its earlier
            ' contribution in the max/min.
            _MaxAndMin.AddingValue(Value)
        End Set
    End Property


    ''' <summary>
    ''' Groups element values by global node: the result is indexed 1 to NNGESGlobal (index 0 stays
    ''' Nothing), and each list gets one entry per element corner that maps to that node and holds a
    ''' real value.
    ''' </summary>
    Function GetAllByNode(ByVal model As ModelData) As List(Of Double)()
        Dim R(model.NNGESGlobal) As List(Of Double)
        Dim iGlobalNode As Integer
        For iGlobalNode = 1 To model.NNGESGlobal
            R(iGlobalNode) = New List(Of Double)
        Next

        Dim iElem As Integer
        Dim iLocalNode As Integer
        For iElem = 1 To model.NEGESGlobal
            ' Only local nodes up to the element's EType are visited, and
            ' model.Element(iElem)(iLocalNode) gives the global node number.
            For iLocalNode = 1 To model.Element(iElem).EType
                If Me.Value(iElem, iLocalNode) <> 1.0633823966279327E+37 Then
                    R(model.Element(iElem)(iLocalNode)).Add(Me.Value(iElem, iLocalNode))
                End If
            Next iLocalNode
        Next

        Return R
    End Function

    Function DeepCopy() As ElementFieldValue
        Dim R As New ElementFieldValue
        ' Cloning an array of Doubles gives the copy its own values, so later writes to either
        ' object do not affect the other.
        R.Values = CType(Values.Clone(), Double(,))
        R.MaxElemID = MaxElemID
        R._MaxAndMin = _MaxAndMin.DeepCopy
        Return R
    End Function

    Function Count() As Integer
        Return MaxElemID
    End Function

    Function ManagerTreeNode(ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType) As TreeNode
        Return New ManagerCustomTreeNode("Element values", New FieldValueThingOperations(VisualizeThing.Element, Me, fieldValues, fieldValue), "")
    End Function

    ''' <summary>
    ''' Makes two passes: the first finds this field's largest absolute value, the second finds the
    ''' element and local node where CompValuesDifference against the trial is largest. It returns
    ''' Nothing (which VB string comparison treats as "") when no difference is above 0, and
    ''' otherwise a text with the signed gap trial minus this, its location, and the local and group
    ''' maxima.
    ''' </summary>
    Function CompareSolution(ByVal trialElementValue As ElementFieldValue, ByVal leadingText As String, ByVal maxAbsVal As Double) As String

        Dim AutoMax As Double = 0
        Dim iElem, iLocalNode As Integer
        For iElem = 1 To MaxElemID
            For iLocalNode = 1 To 20
                If Not Value(iElem, iLocalNode) = 1.0633823966279327E+37 Then
                    If Math.Abs(Value(iElem, iLocalNode)) > AutoMax Then AutoMax = Math.Abs(Value(iElem, iLocalNode))
                End If
            Next
        Next

        Dim MaxDiff As Double = 0
        Dim delta As Double
        Dim maxDeltaElem, MaxDeltaNode As Integer
        For iElem = 1 To MaxElemID
            For iLocalNode = 1 To 20
                ' All 20 local nodes are compared, including marker slots, and
                ' CompValuesDifference decides how those count.
                delta = CompValuesDifference(Value(iElem, iLocalNode), _
                             trialElementValue.Value(iElem, iLocalNode), _
                             maxAbsVal, False)
                If delta > MaxDiff Then
                    MaxDiff = delta
                    maxDeltaElem = iElem
                    MaxDeltaNode = iLocalNode
                End If
            Next
        Next

        Dim R As String

        If MaxDiff > 0 Then
            R += leadingText & " | Diff error: Difference of " & (trialElementValue.Value(maxDeltaElem, MaxDeltaNode) - Value(maxDeltaElem, MaxDeltaNode)).ToString(CompactNumberFormat) & " at elem " & maxDeltaElem & " local node " & MaxDeltaNode
        End If
        If Not R = "" Then
            R &= " | Local max: " & AutoMax.ToString(CompactNumberFormat) _
                & " Group max: " & maxAbsVal.ToString(CompactNumberFormat)
        End If
        Return R
    End Function

    ''' <summary>
    ''' Writes one row per element-node pair listed by the table options, starting at startRow. Real
    ''' values are converted to the user unit, while the marker is copied unchanged so the table
    ''' still shows "no value".
    ''' </summary>
    Sub FillTable(ByVal table As TableData, ByVal columnNo As Integer, ByVal startRow As Integer, ByVal fieldValueId As FieldValueType)
        Dim row As Integer = startRow
        For Each elemNode In table.Options.GetElementNodes()
            If Value(elemNode.ElemId, elemNode.LocalNode) = 1.0633823966279327E+37 Then
                table.ValueAt(row, columnNo) = 1.0633823966279327E+37
            Else
                table.ValueAt(row, columnNo) = table.Options.FieldValueUnit(fieldValueId).ConvertToUser(Value(elemNode.ElemId, elemNode.LocalNode))
            End If
            row += 1
        Next
    End Sub

    Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal quantityId As QuantityType)
        ' Stored values are rewritten only when convertValues is False; each real value is passed
        ' through the new unit's ConvertToNative, and the marker is skipped so it keeps its
        ' meaning.
        If convertValues Then Return
        Dim unit As UnitClass = newSystem(quantityId)
        Dim iElem, iLocalNode As Integer
        For iElem = 1 To MaxElemID
            For iLocalNode = 1 To 20
                If Values(iLocalNode, iElem) <> 1.0633823966279327E+37 Then
                    Values(iLocalNode, iElem) = unit.ConvertToNative(Values(iLocalNode, iElem))
                End If
            Next
        Next
        _MaxAndMin.ChangeUnits(newSystem, convertValues, quantityId)
    End Sub

End Class

''' <summary>
''' One result quantity, identified by _FieldValueId, with optional node and element stores and its
''' own display unit for output.
''' </summary>
Friend Class FieldValueClass


    Private NodeValues As NodeFieldValue
    Private ElementValues As ElementFieldValue
    ''' <summary>
    ''' Set when the active store changes or on creation; cleared only by RenderGraphicsFake.
    ''' </summary>
    Dim ViewChanges As Boolean 'Indicates if graphics need to be re-rendered and can change over time
    ''' <summary>
    ''' Stays None until the getter of ActiveThing resolves it from the stores that exist.
    ''' </summary>
    Private _ActiveThing As Integer = VisualizeThing.None

    Private ManagerNodeExpanded As Boolean
    Private _FieldValueId As FieldValueType
    Private _DisplayUnit As UnitClass

    Sub New(ByVal fieldValueId As FieldValueType)
        Me._FieldValueId = fieldValueId
        _DisplayUnit = New UnitClass(FieldValueQuantity(fieldValueId))
        ViewChanges = True
    End Sub

    Function DeepCopy() As FieldValueClass
        Dim R As New FieldValueClass(_FieldValueId)
        If NodeValues IsNot Nothing Then R.NodeValues = NodeValues.DeepCopy
        If ElementValues IsNot Nothing Then R.ElementValues = ElementValues.DeepCopy()
        R._DisplayUnit = _DisplayUnit.DeepCopy
        R.ManagerNodeExpanded = ManagerNodeExpanded
        R.ViewChanges = ViewChanges
        Return R
    End Function

    ''' <summary>
    ''' Hands out a copy so callers cannot change this field's own display unit.
    ''' </summary>
    Function CopyOfDisplayUnit() As UnitClass
        Return _DisplayUnit.DeepCopy
    End Function

    ''' <summary>
    ''' The returned chooser is wired to UnitSelectedHandler, so picking a unit in it updates this
    ''' field's unit and redraws every view.
    ''' </summary>
    Function UIEditControl() As UnitChooserControl
        Dim R As UnitChooserControl = _DisplayUnit.UIEditControl()
        AddHandler R.SelectedIndexChanged, AddressOf UnitSelectedHandler
        Return R
    End Function

    Sub UnitSelectedHandler(ByVal sender As UnitChooserControl, ByVal e As EventArgs)
        _DisplayUnit.UpdateFromControl(sender)
        WindowView.RefreshAll()
    End Sub


    Default Property NodeValue(ByVal NodeID As Integer) As Double
        Get
            If NodeValues IsNot Nothing Then
                Return NodeValues.Value(NodeID)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal Value As Double)
            ' The store is created on the first write, so a field that only ever receives element
            ' values never gets a node store.
            If NodeValues Is Nothing Then
                NodeValues = New NodeFieldValue()
            End If
            NodeValues.Value(NodeID) = Value
        End Set
    End Property

    Property ElementValue(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If ElementValues IsNot Nothing Then
                Return ElementValues.Value(elemID, localNode)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal Value As Double)
            If ElementValues Is Nothing Then
                ElementValues = New ElementFieldValue()
            End If
            ElementValues.Value(elemID, localNode) = Value
        End Set
    End Property


    ''' <summary>
    ''' Reaction force and moment magnitudes get fixed names instead of FieldValueName, and reaction
    ''' fields use image 4 while all others use image 3. Child nodes are added only for stores that
    ''' exist, and the expansion saved by StoreExpandedState is restored.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType, ByVal model As ModelData) As TreeNode
        Dim name As String
        If fieldValue = FieldValueType.ReactionForceMag Then
            name = "Reaction Force"
        ElseIf fieldValue = FieldValueType.ReactionMomentMag Then
            name = "Reaction Moment"
        Else
            name = FieldValueName(fieldValue)
        End If

        Dim image As Integer
        If IsReaction() Then image = 4 Else image = 3

        Dim R As New ManagerCustomTreeNode(name, New FieldValueOperations(fieldValues, fieldValue, Me, model), image, "")
        If NodeValues IsNot Nothing Then R.Nodes.Add(NodeValues.ManagerTreeNode(fieldValues, fieldValue))
        If ElementValues IsNot Nothing Then R.Nodes.Add(ElementValues.ManagerTreeNode(fieldValues, fieldValue))


        If ManagerNodeExpanded Then R.Expand()
        Return R
    End Function

    Function NumberOfNodes() As Integer
        If NodeValues Is Nothing Then Return 0
        Return NodeValues.Count()
    End Function

    Function NumberOfElements() As Integer
        If ElementValues Is Nothing Then Return 0
        Return ElementValues.Count()
    End Function

    ''' <summary>
    ''' Averages, for each global node, every element value that touches it and writes the mean
    ''' through NodeValue, which creates the node store if needed. Example: a node shared by two
    ''' elements with values 4 and 6 gets 5. Nodes with no element value are left as they were.
    ''' </summary>
    Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        If ElementValues Is Nothing Then Exit Sub
        Dim values() As List(Of Double) = ElementValues.GetAllByNode(model)
        Dim iNode As Integer
        For iNode = 1 To model.NNGESGlobal
            If values(iNode).Count > 0 Then
                Dim mean As Double = 0
                Dim val As Double
                For Each val In values(iNode)
                    mean += val
                Next
                mean /= values(iNode).Count
                NodeValue(iNode) = mean
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the store chosen by ActiveThing; in node mode the element's local node is first mapped
    ''' to its global node. The marker is returned when that store is absent or nothing is active.
    ''' </summary>
    Public ReadOnly Property Value(ByVal model As ModelData, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            Select Case ActiveThing
                Case VisualizeThing.Node
                    If NodeValues IsNot Nothing Then
                        Return NodeValues.Value(model.Element(elemID)(localNode))
                    End If
                Case VisualizeThing.Element
                    If ElementValues IsNot Nothing Then
                        Return ElementValues.Value(elemID, localNode)
                    End If
            End Select

            Return 1.0633823966279327E+37
        End Get
    End Property

    Public Function GetAllNodeValues() As Double()
        ' Callers must only ask for this once node values exist.
        If NodeValues Is Nothing Then Throw New Exception("E323174")
        Return NodeValues.GetAll
    End Function

    ''' <summary>
    ''' Requires the store for the active thing to exist, since it is read without a check; any
    ''' other ActiveThing gives the Double default of 0. Minimum follows the same rule.
    ''' </summary>
    Public ReadOnly Property Maximum() As Double
        Get
            Select Case ActiveThing
                Case VisualizeThing.Node
                    Return NodeValues.MaxAndMin.DisplayMax
                Case VisualizeThing.Element
                    Return ElementValues.MaxAndMin.DisplayMax
            End Select
        End Get
    End Property
    Public ReadOnly Property Minimum() As Double
        Get
            Select Case ActiveThing
                Case VisualizeThing.Node
                    Return NodeValues.MaxAndMin.DisplayMin
                Case VisualizeThing.Element
                    Return ElementValues.MaxAndMin.DisplayMin
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Largest magnitude of the automatic extremes over both stores, or 0 when neither exists.
    ''' Example: node extremes 3 and -7 with element extremes 5 and -2 give 7.
    ''' </summary>
    Function MaxAbsoluteValue() As Double
        Dim R As Double

        If NodeValues IsNot Nothing Then
            R = Math.Max(Math.Abs(NodeValues.MaxAndMin.AutoMax), Math.Abs(NodeValues.MaxAndMin.AutoMin))
        End If

        If ElementValues IsNot Nothing Then
            Dim elem As Double = Math.Max(Math.Abs(ElementValues.MaxAndMin.AutoMax), Math.Abs(ElementValues.MaxAndMin.AutoMin))
            R = Math.Max(elem, R)
        End If

        Return R
    End Function

    Property ActiveThing() As Integer 'VisualizeThing
        Get
            ' Resolves lazily: node values win over element values, and if neither exists it stays
            ' None and is resolved again on the next read.
            If _ActiveThing = VisualizeThing.None Then
                If NodeValues IsNot Nothing Then
                    _ActiveThing = VisualizeThing.Node
                ElseIf ElementValues IsNot Nothing Then
                    _ActiveThing = VisualizeThing.Element
                End If
            End If
            Return _ActiveThing
        End Get
        Set(ByVal newValue As Integer)
            ' Only a real change marks the graphics for redraw.
            If _ActiveThing <> newValue Then ViewChanges = True
            _ActiveThing = newValue
        End Set
    End Property

    ''' <summary>
    ''' Copies the automatic extremes of each existing store into slot 1 of the summary collection
    ''' for this field.
    ''' </summary>
    Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
        If NodeValues IsNot Nothing Then
            fieldValuesSummary(_FieldValueId, 1) = NodeValues.MaxAndMin.AutoMax
            fieldValuesSummary(_FieldValueId, 1) = NodeValues.MaxAndMin.AutoMin
        End If
        If ElementValues IsNot Nothing Then
            fieldValuesSummary.ElementValue(_FieldValueId, 1, 1) = ElementValues.MaxAndMin.AutoMax
            fieldValuesSummary.ElementValue(_FieldValueId, 1, 1) = ElementValues.MaxAndMin.AutoMin
        End If
    End Sub

    Function IsReaction() As Boolean
        Return IsReaction(Me._FieldValueId)

    End Function
    ''' <summary>
    ''' True for the eight reaction force and moment IDs (magnitude, X, Y, Z of each).
    ''' </summary>
    Shared Function IsReaction(ByVal fieldValueId As FieldValueType) As Boolean
        Return fieldValueId = FieldValueType.ReactionForceMag _
            Or fieldValueId = FieldValueType.ReactionForceX _
            Or fieldValueId = FieldValueType.ReactionForceY _
            Or fieldValueId = FieldValueType.ReactionForceZ _
            Or fieldValueId = FieldValueType.ReactionMomentMag _
            Or fieldValueId = FieldValueType.ReactionMomentX _
            Or fieldValueId = FieldValueType.ReactionMomentY _
            Or fieldValueId = FieldValueType.ReactionMomentZ
    End Function

    ''' <summary>
    ''' Clears the redraw flags, both this field's flag and the active store tracker's flag, so
    ''' DoesItNeedToRenderGraphics reports False until something changes. The active store must
    ''' exist.
    ''' </summary>
    Sub RenderGraphicsFake()
        ViewChanges = False
        Select Case ActiveThing
            Case VisualizeThing.Node
                NodeValues.MaxAndMin.ViewChanges = False
            Case VisualizeThing.Element
                ElementValues.MaxAndMin.ViewChanges = False
        End Select
    End Sub


    ''' <summary>
    ''' True if this field's flag or the active store tracker's flag is set; with nothing active it
    ''' falls through and returns False.
    ''' </summary>
    Function DoesItNeedToRenderGraphics() As Boolean
        If ViewChanges Then Return True

        Select Case ActiveThing
            Case VisualizeThing.Node
                Return NodeValues.MaxAndMin.ViewChanges
            Case VisualizeThing.Element
                Return ElementValues.MaxAndMin.ViewChanges
        End Select
    End Function

    ''' <summary>
    ''' Appends the node comparison, then the element comparison. A store missing only on the trial
    ''' side is reported as absent, while a store missing on this side is not compared at all.
    ''' </summary>
    Function CompareSolution(ByVal trialFieldValue As FieldValueClass, ByVal leadingText As String, ByVal maxAbsVal As Double, ByVal isModeShape As Boolean, ByVal isRotation As Boolean) As String
        Dim R As String
        If NodeValues IsNot Nothing Then
            If trialFieldValue.NodeValues IsNot Nothing Then
                R &= NodeValues.CompareSolution(trialFieldValue.NodeValues, leadingText, maxAbsVal, isModeShape, isRotation, IsReaction)
            Else
                R &= leadingText & "Node values absent "
            End If
        End If
        If ElementValues IsNot Nothing Then
            If trialFieldValue.ElementValues IsNot Nothing Then
                R &= ElementValues.CompareSolution(trialFieldValue.ElementValues, leadingText, maxAbsVal)
            Else
                R &= leadingText & "Element values absent "
            End If
        End If
        Return R
    End Function

    Sub DeleteElementValues()
        ElementValues = Nothing
    End Sub

    Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' table.Options.ElementValues picks which store fills the column. When that store is absent,
    ''' NumberOfAnyNodes rows from startRow are set to the marker. Example: startRow 5 with 3 rows
    ''' fills rows 5, 6 and 7.
    ''' </summary>
    Sub FillTable(ByVal table As TableData, ByVal columnNo As Integer, ByVal startRow As Integer, ByVal fieldValueId As FieldValueType)
        Dim iNode, iElem As Integer
        If table.Options.ElementValues Then
            If ElementValues IsNot Nothing Then
                ElementValues.FillTable(table, columnNo, startRow, fieldValueId)
            Else
                For iElem = 1 To table.Options.NumberOfAnyNodes
                    table.ValueAt(iElem + startRow - 1, columnNo) = 1.0633823966279327E+37
                Next
            End If
        Else
            If NodeValues IsNot Nothing Then
                NodeValues.FillTable(table, columnNo, startRow, fieldValueId)
            Else
                For iNode = 1 To table.Options.NumberOfAnyNodes
                    table.ValueAt(iNode + startRow - 1, columnNo) = 1.0633823966279327E+37
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds every real node value from 1 to NumberOfNodes() into the implicit return variable,
    ''' skipping marker entries; the result is 0 when there is no node store.
    ''' </summary>
    Function Sum() As Double
        Dim i As Integer
        For i = 1 To NumberOfNodes()
            If NodeValue(i) <> 1.0633823966279327E+37 Then
                Sum += NodeValue(i)
            End If
        Next
    End Function

    Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        ' The display unit always follows the new system, even when convertValues is True and the
        ' stored values are left as they are.
        _DisplayUnit = newSystem(CommonCode.FieldValueQuantity(_FieldValueId))

        If convertValues Then Return

        If NodeValues IsNot Nothing Then
            NodeValues.ChangeUnits(newSystem, convertValues, FieldValueQuantity(_FieldValueId))
        End If

        If ElementValues IsNot Nothing Then
            ElementValues.ChangeUnits(newSystem, convertValues, FieldValueQuantity(_FieldValueId))

        End If
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        _DisplayUnit.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Screen area that opens the graphics unit chooser; GraphicsUnitChanger only reads it.
    ''' </summary>
    Dim UnitMouseOverArea As Rectangle
    Sub GraphicsUnitChanger(ByVal mouseX As Integer, ByVal mouseY As Integer)

        ' The chooser opens when the mouse is inside the area, and it is removed only once the
        ' mouse leaves the area grown by 10 pixels on each side. Example: an area from (50,50) to
        ' (150,70) keeps an open chooser for a mouse at (45,45), since the grown area runs from
        ' (40,40) to (160,80).
        Dim R As Rectangle = UnitMouseOverArea
        R.Inflate(New Size(10, 10))
        If UnitMouseOverArea.Contains(mouseX, mouseY) Then
            frmModel.AddGraphicsUnitChooser(UnitMouseOverArea.Left, UnitMouseOverArea.Top - 4, _DisplayUnit, AddressOf UnitSelectedHandler)
        ElseIf Not R.Contains(mouseX, mouseY) Then
            frmModel.RemoveGraphicsUnitChooser()
        End If

    End Sub

End Class
