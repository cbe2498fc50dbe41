' Holds the solution modes of one analysis, keyed by mode number, where each Mode carries its own
' field variables plus an optional buckling factor, frequency and decay rate. Writes through the
' indexed setters create a mode on first use, while getters either throw or return Nothing when
' the mode is absent. One mode is active at a time, and rendering, maximum displacement and
' ActiveFieldVariables all go to that mode. Changing the active mode raises the Mesh flag in
' ViewChanges, and RebuiltMesh lowers it again. LIML writing merges node and element ids across
' all modes into shared lists before each mode writes its values, and reading consumes those lists
' first.
Option Strict On
Option Explicit On
Imports System.Text
Friend Class ModeCollection
    Implements IFieldVariableGroup
    Private Items As New Dictionary(Of Integer, Mode)
    Public ManagerNodeExpanded As Boolean = True
    ''' <summary>
    ''' Stays 0 until CreateModeIfNotPresent adds the first mode, which then becomes active. The
    ''' ActiveModeNo setter only accepts numbers already present in Items.
    ''' </summary>
    Private _ActiveModeNo As Integer
    ''' <summary>
    ''' Flags that the view polls. Mesh is raised by the constructor and by a change of active mode,
    ''' read by DoesItNeedToRebuildMesh and cleared by RebuiltMesh.
    ''' </summary>
    Structure ViewNotificationType
        Public Graphics As Boolean
        Public Mesh As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' Passed to every Mode created by CreateModeIfNotPresent.
    ''' </summary>
    Public ReadOnly DoublePrecision As Boolean
    ''' <summary>
    ''' Read only at mode creation, so a value set after a mode exists does not reach that mode.
    ''' </summary>
    Private MaxElementNodes As Integer? = Nothing
    ''' <summary>
    ''' Raising Mesh here makes the first deformed draw rebuild its mesh.
    ''' </summary>
    Public Sub New(doublePrecision As Boolean)
        Me.DoublePrecision = doublePrecision
        InvalidateContourPlotTextures()
        ViewChanges.Mesh = True
    End Sub
    ''' <summary>
    ''' May be set once. A second call throws E543160 even if the value is the same.
    ''' </summary>
    Public Sub SetMaxElementNodes(maxElementNodes As Integer)
        If Me.MaxElementNodes.HasValue Then
            Throw New Exception("E543160")
        End If
        Me.MaxElementNodes = maxElementNodes
    End Sub
    ''' <summary>
    ''' Copies the keys, so callers can loop over the result while modes are added.
    ''' </summary>
    Public ReadOnly Property ModesNumbers As List(Of Integer)
        Get
            Return New List(Of Integer)(Items.Keys)
        End Get
    End Property
    Public Function Count() As Integer
        Return Items.Count
    End Function
    ''' <summary>
    ''' The getter throws E698136 for an unknown mode. The setter instead creates the mode, so
    ''' storing a value is also how modes come into being.
    ''' </summary>
    Default Public Property NodeValue(modeNo As Integer, fieldVariable As FieldVariableType, NodeID As Integer) As Double
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).FieldVariables.NodeValue(fieldVariable, NodeID)
            Else
                Throw New Exception("E698136")
            End If
        End Get
        Set(value As Double)
            CreateModeIfNotPresent(modeNo)
            items(modeNo).FieldVariables.NodeValue(fieldVariable, NodeID) = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike NodeValue, an absent mode yields Nothing rather than an exception.
    ''' </summary>
    Public ReadOnly Property NodeValueNullable(modeNo As Integer, fieldVariable As FieldVariableType, NodeID As Integer) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).FieldVariables.NodeValueNullable(fieldVariable, NodeID)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property ElementValueNullable(modeNo As Integer, fieldVariable As FieldVariableType, elemId As Integer, localNode As Integer) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).FieldVariables.ElementValueNullable(fieldVariable, elemId, localNode)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reading an absent mode gives Nothing, and writing creates it, as with NodeValue.
    ''' </summary>
    Public Property GlobalValue(modeNo As Integer, fieldVariableId As FieldVariableType) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).FieldVariables.GlobalValue(fieldVariableId)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            CreateModeIfNotPresent(modeNo)
            items(modeNo).FieldVariables.GlobalValue(fieldVariableId) = value
        End Set
    End Property
    ''' <summary>
    ''' The getter throws E698636 for an absent mode, but a present mode can still return Nothing
    ''' when no buckling factor was stored. The same holds for NativeFrequency and NativeDecayRate.
    ''' </summary>
    Public Property BucklingFactor(modeNo As Integer) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).BucklingFactor
            Else
                Throw New Exception("E698636")
            End If
        End Get
        Set(value As Double?)
            CreateModeIfNotPresent(modeNo)
            items(modeNo).BucklingFactor = value
        End Set
    End Property
    Public Property NativeFrequency(modeNo As Integer) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).NativeFrequency
            Else
                Throw New Exception("E698636")
            End If
        End Get
        Set(value As Double?)
            CreateModeIfNotPresent(modeNo)
            items(modeNo).NativeFrequency = value
        End Set
    End Property
    Public Property NativeDecayRate(modeNo As Integer) As Double?
        Get
            If items.ContainsKey(modeNo) Then
                Return items(modeNo).NativeDecayRate
            Else
                Throw New Exception("E698636")
            End If
        End Get
        Set(value As Double?)
            CreateModeIfNotPresent(modeNo)
            items(modeNo).NativeDecayRate = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the Mode with the current DoublePrecision and MaxElementNodes. The first mode added
    ''' here also becomes the active one.
    ''' </summary>
    Private Sub CreateModeIfNotPresent(modeNo As Integer)
        If Not items.ContainsKey(modeNo) Then
            items.Add(modeNo, New Mode(Me.DoublePrecision, CInt(MaxElementNodes)))
            If _ActiveModeNo = 0 Then
                _ActiveModeNo = modeNo
            End If
        End If
    End Sub
    ''' <summary>
    ''' The implicit return variable starts False. The loop does not stop early, so every mode's own
    ''' check is called even after one returns True.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each m In items.Values
            If m.DoesItNeedToRefreshManager Then
                DoesItNeedToRefreshManager = True
            End If
        Next
    End Function
    ''' <summary>
    ''' Produces one tree node per mode. Each node gets this collection and its mode number so it
    ''' can refer back to the mode.
    ''' </summary>
    Public Function ManagerTreeNodes(model As ModelData, solutionObjects As SolutionObjectCollection, modelerModel As ModelData, modelerStressStiffening As Boolean, modelerHasElasticSupport As Boolean) As List(Of Windows.Forms.TreeNode)
        Dim nodes As New List(Of Windows.Forms.TreeNode)
        For Each mNo In ModesNumbers
            nodes.Add(items(mNo).ManagerTreeNode(model, Me, mNo, solutionObjects, modelerModel, modelerStressStiffening, modelerHasElasticSupport))
        Next
        Return nodes
    End Function
    ''' <summary>
    ''' Runs in three phases: gather ids, write the shared id lists, then write each mode. Progress
    ''' is reported from 0.3 up to 1.0.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, model As ModelData, bgw As SlowThreadBgw)
        ' Builds the union of node ids per field variable across all modes, using the dictionary
        ' as a set whose values are ignored. For example, mode 1 with displacement at nodes 3 and
        ' 5 and mode 2 at nodes 5 and 7 give the list 3, 5, 7.
        Dim nodesWithValues As New Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer))
        For Each modeNo In Items.Keys
            Dim nodes = FieldVariables(modeNo).NodesWithValues()
            For Each fieldVariable In nodes.Keys
                If Not nodesWithValues.ContainsKey(fieldVariable) Then
                    nodesWithValues(fieldVariable) = New Dictionary(Of Integer, Integer)
                End If
                Dim dict = nodesWithValues(fieldVariable)
                For Each nodeId In nodes(fieldVariable)
                    dict(nodeId) = 0
                Next
            Next
        Next
        Dim nodeIdsWithValues As New Dictionary(Of FieldVariableType, List(Of Integer))
        For Each fieldVariable In nodesWithValues.Keys
            nodeIdsWithValues(fieldVariable) = New List(Of Integer)(nodesWithValues(fieldVariable).Keys)
        Next

        ' Builds the same union for element ids.
        Dim elementsWithValues As New Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer))
        For Each modeNo In Items.Keys
            Dim elements = FieldVariables(modeNo).ElementsWithValues()
            For Each fieldVariable In elements.Keys
                If Not elementsWithValues.ContainsKey(fieldVariable) Then
                    elementsWithValues(fieldVariable) = New Dictionary(Of Integer, Integer)
                End If
                Dim dict = elementsWithValues(fieldVariable)
                For Each elementId In elements(fieldVariable)
                    dict(elementId) = 0
                Next
            Next
        Next
        Dim elementIdsWithValues As New Dictionary(Of FieldVariableType, List(Of Integer))
        For Each fieldVariable In elementsWithValues.Keys
            elementIdsWithValues(fieldVariable) = New List(Of Integer)(elementsWithValues(fieldVariable).Keys)
        Next

        ' The id lists are written once, ahead of the modes. Each mode then writes its values
        ' against these same lists.
        SolutionVariableCollection.WriteNodeAndElementIds(Writer, nodeIdsWithValues, elementIdsWithValues)

        Dim cnt = 1
        For Each modeNo In Items.Keys
            Me.items(modeNo).WriteLimlFile(Writer, modeNo, model, nodeIdsWithValues, elementIdsWithValues)
            If bgw IsNot Nothing Then
                ' With 4 modes, progress after the second is 0.3 + 0.7 × 2/4 = 0.65, and after the
                ' last it reaches 1.0.
                bgw.ReportProgress(0.3 + 0.7 * (CDbl(cnt) / Items.Count))
            End If
            cnt += 1
        Next
    End Sub
    ''' <summary>
    ''' Mirrors WriteLimlFile. The shared id lists are read first, then every "mode" child element
    ''' is read into the mode named by its id attribute, and that mode is created if needed.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, mesh As MeshClass, CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, is2DOrAxi As Boolean, fileFormatVersion As Integer, solver As SolverType, v33Strain As V33StrainConverter.Meaning, components As ComponentCollection)
        Dim modeNo As Integer
        Dim dictNodeIdsWithValues As Dictionary(Of FieldVariableType, Integer()) = Nothing
        Dim dictElementIdsWithValues As Dictionary(Of FieldVariableType, Integer()) = Nothing

        SolutionVariableCollection.ReadNodeAndElementIds(xpiter, fileFormatVersion, v33Strain, dictNodeIdsWithValues, dictElementIdsWithValues)

        If xpiter.Current.MoveToChild("mode", "") Then
            Do
                modeNo = ValInt(xpiter.Current.GetAttribute("id", ""))
                CreateModeIfNotPresent(modeNo)
                Me.items(modeNo).ReadLimlFile(xpiter, mesh, CreateFieldMacrosFromFieldVariables, is2DOrAxi, fileFormatVersion, solver, v33Strain, components, dictNodeIdsWithValues, dictElementIdsWithValues)
            Loop While xpiter.Current.MoveToNext("mode", "")
            ' Runs only when a mode child was found. It returns the iterator to the element it
            ' started on, so the caller's position is unchanged.
            xpiter.Current.MoveToParent()
        End If
    End Sub
    Public Sub DeleteElementValues()
        For Each m In Items.Values
            m.FieldVariables.DeleteElementValues()
        Next
    End Sub
    ''' <summary>
    ''' Builds a text report of differences against trialModes. With cyclic symmetry, the per-mode
    ''' field comparison is skipped, and only frequencies and buckling factors are compared.
    ''' </summary>
    Public Function CompareSolution(trialModes As ModeCollection, leadingText As String, hasCyclicSymmetry As Boolean) As String
        Dim s As String = Nothing
        If Not hasCyclicSymmetry Then
            Dim modeSolutions As New System.Text.StringBuilder
            For Each m In Items.Keys
                Dim description = leadingText & "Mode " & CStr(m) & vbTab
                If trialModes.Items.ContainsKey(m) Then
                    s = items(m).CompareSolution(trialModes.items(m), description)
                Else
                    ' A mode present here but missing from trialModes is reported as "Absent".
                    s = description & "Absent"
                End If
                modeSolutions.Append(s)
            Next
            s = modeSolutions.ToString
        End If

        'loop through the modes for the current solution and gather all the results to find the largest result.
        Dim maxResult As Double = 0
        ' The largest absolute frequency or buckling factor of this collection, multiplied by
        ' 1000, becomes the reference value passed to CompValues for every mode.
        For Each m In Items.Keys
            If items(m).NativeFrequency IsNot Nothing Then
                If Math.Abs(CDbl(items(m).NativeFrequency)) > maxResult Then maxResult = Math.Abs(CDbl(items(m).NativeFrequency))
            End If
            If items(m).BucklingFactor IsNot Nothing Then
                If Math.Abs(CDbl(items(m).BucklingFactor)) > maxResult Then maxResult = Math.Abs(CDbl(items(m).BucklingFactor))
            End If
        Next
        maxResult *= 1000

        ' When the mode counts differ, the scalar comparison is skipped and only this note is
        ' added.
        If Me.Count <> trialModes.Count Then
            s = s & "Different numbers of modes"
        Else
            Dim curr As Double
            Dim trial As Double
            Dim c As Double
            Dim description As String
            For Each m In Items.Keys
                description = leadingText & "Mode " & CStr(m) & vbTab

                If items(m).NativeFrequency IsNot Nothing Then
                    curr = CDbl(items(m).NativeFrequency)
                    trial = CDbl(trialModes.items(m).NativeFrequency)
                    ' NaN is turned into 0 before comparing frequencies; buckling factors are
                    ' compared as they stand.
                    If Double.IsNaN(curr) Then curr = 0
                    If Double.IsNaN(trial) Then trial = 0
                    c = CompValues(curr, trial, maxResult, False)
                    ' A positive result is shown as a percentage rounded to 4 places; for example,
                    ' c = 0.0125 prints "1.25% error". The raw stored values follow as "was" and
                    ' "is now".
                    If c > 0 Then
                        s = s & (description & "Frequency ").PadRight(50)
                        s = s & Math.Round(c * 100, 4) & "% error"
                        s = s & " was " & ResultToText(CDbl(items(m).NativeFrequency))
                        s = s & ", is now " & ResultToText(CDbl(trialModes.items(m).NativeFrequency))
                    End If
                End If
                If items(m).BucklingFactor IsNot Nothing Then
                    c = CompValues(CDbl(items(m).BucklingFactor), CDbl(trialModes.items(m).BucklingFactor), maxResult, False)
                    If c > 0 Then
                        s = s & (description & "Buckling factor ").PadRight(50)
                        s = s & Math.Round(c * 100, 4) & "% error"
                        s = s & " was " & ResultToText(CDbl(items(m).BucklingFactor))
                        s = s & ", is now " & ResultToText(CDbl(trialModes.items(m).BucklingFactor))
                    End If
                End If
            Next
        End If
        Return s
    End Function
    ''' <summary>
    ''' Textures are invalidated and Mesh is raised whenever the number differs, but only a number
    ''' that exists in Items becomes active.
    ''' </summary>
    Public WriteOnly Property ActiveModeNo As Integer
        Set
            If _ActiveModeNo <> Value Then
                InvalidateContourPlotTextures()
                ViewChanges.Mesh = True
            End If
            If Items.ContainsKey(Value) Then
                _ActiveModeNo = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Draws only the active mode, looked up directly in Items, so at least one mode must exist.
    ''' </summary>
    Public Sub RenderGraphics(ByRef Display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device)
        items(_ActiveModeNo).RenderGraphics(Display, slimDXDevice)
    End Sub
    ''' <summary>
    ''' A rebuild is requested only while Mesh is raised and the display is deformed.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(isDeformed As Boolean) As Boolean Implements IFieldVariableGroup.DoesItNeedToRebuildMesh
        Return ViewChanges.Mesh And isDeformed
    End Function
    Public Sub RebuiltMesh() Implements IFieldVariableGroup.RebuiltMesh
        ViewChanges.Mesh = False
    End Sub
    ''' <summary>
    ''' Works in two passes over the modes chosen in the table options. The first adds header
    ''' columns after "Mode" for buckling factor, frequency and decay rate, each only if some chosen
    ''' mode has that value. The second fills the rows. For example, modes 1 and 2 where only mode 2
    ''' has a frequency give Mode = 1 and Frequency = 2, and the function returns 3.
    ''' </summary>
    Public Function FillTable(table As TableData, columnOffset As Integer, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer Implements IFieldVariableGroup.FillTable
        Dim columnIndex = 1 'column 0 is for headers
        Dim bucklingFactorColumnIndex = 0
        Dim frequencyColumnIndex = 0
        Dim decayRateColumnIndex = 0
        table(columnIndex) = "Mode"
        columnIndex += 1

        For Each modeNo In table.Options.GetModes()
            If items.ContainsKey(modeNo) Then
                If items(modeNo).BucklingFactor IsNot Nothing Then
                    If bucklingFactorColumnIndex = 0 Then
                        table(columnIndex) = "Buckling factor"
                        bucklingFactorColumnIndex = columnIndex
                        columnIndex += 1
                    End If
                End If
                If items(modeNo).NativeFrequency IsNot Nothing Then
                    If frequencyColumnIndex = 0 Then
                        table(columnIndex) = "Frequency"
                        frequencyColumnIndex = columnIndex
                        columnIndex += 1
                    End If
                End If
                If items(modeNo).NativeDecayRate IsNot Nothing Then
                    If decayRateColumnIndex = 0 Then
                        table(columnIndex) = "Decay rate"
                        decayRateColumnIndex = columnIndex
                        columnIndex += 1
                    End If
                End If
            End If
        Next

        ' rowIndex is captured before the mode adds its rows. The mode's own columns start right
        ' after the scalar columns, shifted by columnOffset.
        For Each modeNo In table.Options.GetModes()
            If items.ContainsKey(modeNo) Then
                Dim rowIndex = table.NumberOfRows
                items(modeNo).FillTable(table, columnIndex - 1 + columnOffset, fieldVarInfo)
                ' One row is filled per any-node, and at least one row. Each row gets the mode
                ' number and its scalar values.
                For anyNodeIndex = 1 To Math.Max(table.Options.NumberOfAnyNodes(), 1)
                    table.ValueAt(rowIndex + anyNodeIndex, 1, True) = modeNo
                    If bucklingFactorColumnIndex > 0 Then table.ValueAt(rowIndex + anyNodeIndex, bucklingFactorColumnIndex, True) = CDbl(items(modeNo).BucklingFactor)
                    ' The table shows UserFrequency and UserDecayRate, not the native values that
                    ' decide whether the column exists.
                    If frequencyColumnIndex > 0 Then table.ValueAt(rowIndex + anyNodeIndex, frequencyColumnIndex, True) = CDbl(items(modeNo).UserFrequency)
                    If decayRateColumnIndex > 0 Then table.ValueAt(rowIndex + anyNodeIndex, decayRateColumnIndex, True) = CDbl(items(modeNo).UserDecayRate)
                Next
            End If
        Next
        ' Returns the index after the scalar columns, not counting the columns the modes filled.
        Return columnIndex
    End Function
    ''' <summary>
    ''' Uses the active mode only.
    ''' </summary>
    Public Function MaximumDisplacement(XFieldVariable As FieldVariableType, YFieldVariable As FieldVariableType, ZFieldVariable As FieldVariableType, XImaginaryFieldVariable As FieldVariableType, YImaginaryFieldVariable As FieldVariableType, ZImaginaryFieldVariable As FieldVariableType) As Double Implements IFieldVariableGroup.MaximumDisplacement
        Return Items(_ActiveModeNo).MaximumDisplacement(XFieldVariable, YFieldVariable, ZFieldVariable, XImaginaryFieldVariable, YImaginaryFieldVariable, ZImaginaryFieldVariable)
    End Function
    ''' <summary>
    ''' Both interface members resolve to the active mode's variables.
    ''' </summary>
    Public Function ActiveFieldVariables() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariables, IFieldVariableGroup.ActiveFieldVariablesSummary
        Return Items(_ActiveModeNo).FieldVariables
    End Function
    ''' <summary>
    ''' Indexes Items directly, so an unknown mode number raises the dictionary's
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function FieldVariables(modeNo As Integer) As SolutionVariableCollection
        Return items(modeNo).FieldVariables
    End Function

    ''' <summary>
    ''' Applies the same unit change to every mode.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        For Each m In items.Values
            m.ChangeUnits(newSystem, convertValues)
        Next
    End Sub
    Public Sub GenerateMaxAndMin(model As ModelData)
        For Each m In items.Values
            m.GenerateMaxAndMin(model)
        Next
    End Sub
    ''' <summary>
    ''' True as soon as any one mode holds the variable.
    ''' </summary>
    Public Function HasVariable(fieldVariableId As FieldVariableType) As Boolean Implements IFieldVariableGroup.HasVariable
        For Each m In Items.Values
            If m.FieldVariables.HasVariable(fieldVariableId) Then Return True
        Next
        Return False
    End Function
    Public Sub DeleteFieldVariable(fieldVariableId As FieldVariableType) Implements IFieldVariableGroup.DeleteFieldVariable
        For Each m In Items.Values
            m.FieldVariables.DeleteVariable(fieldVariableId)
        Next
    End Sub
    ''' <summary>
    ''' Runs the macro once per mode on that mode's own variables and passes the mode's
    ''' NativeFrequency along.
    ''' </summary>
    Public Sub Generate(model As ModelData, fieldMacro As ISolutionVariableMacro, temperatures As GlobalVector, temperatureDiffs As Double(), poses As List(Of ElementPose)) Implements IFieldVariableGroup.Generate
        For Each m In Items.Values
            fieldMacro.Generate(model, m.FieldVariables, Nothing, temperatures, temperatureDiffs, poses, m.NativeFrequency)
        Next
    End Sub
    ''' <summary>
    ''' Evaluates the single-value function separately for each mode.
    ''' </summary>
    Public Sub GenerateSingleValue(model As ModelData, solutionObject As SolutionSingleValueFunction) Implements IFieldVariableGroup.GenerateSingleValue
        For Each m In Items.Values
            solutionObject.Generate(model, m.FieldVariables)
        Next
    End Sub
    Public Sub DeleteSingleValue(singleValueId As Integer) Implements IFieldVariableGroup.DeleteSingleValue
        For Each m In Items.Values
            m.FieldVariables.DeleteSingleValue(singleValueId)
        Next
    End Sub
End Class
