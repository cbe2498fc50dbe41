Imports System.Text
Imports ZedGraph

''' <summary>
''' Holds the results of a time-dependent solution, one time step per id, each with its time and
''' field values. The active time picks the step shown; the IFieldVariableGroup members that show
''' results act on that step, the rest on all steps. A preprocessing model keeps only the active
''' time here (for time-dependent loads) and has no steps.
''' </summary>
Friend Class TimeStepCollection
    Implements IFieldVariableGroup

    Private Class TimeStep
        Public ReadOnly Time As New ValueWithUnit(QuantityType.Time)
        Public ReadOnly FieldVariables As SolutionVariableCollection
        Public Sub New(doublePrecision As Boolean, maxElementNodes As Integer?)
            FieldVariables = New SolutionVariableCollection(doublePrecision)
            If maxElementNodes.HasValue Then FieldVariables.SetMaxElementNodes(maxElementNodes.Value)
        End Sub
    End Class

    Private ReadOnly Items As New Dictionary(Of Integer, TimeStep)
    Public ReadOnly DoublePrecision As Boolean
    Private MaxElementNodes As Integer? = Nothing
    Private _ActiveTimeValue As Double
    Public ManagerNodeExpanded As Boolean = True
    Structure ViewNotificationType
        Public Graphics As Boolean
        Public Mesh As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    Public Sub New(doublePrecision As Boolean)
        Me.DoublePrecision = doublePrecision
        ViewChanges.Mesh = True
        ViewChanges.Graphics = True
    End Sub

    ''' <summary>
    ''' Can be set once only, as in ModeCollection. Steps made before it is set get it then.
    ''' </summary>
    Public Sub SetMaxElementNodes(maxElementNodes As Integer)
        If Me.MaxElementNodes.HasValue Then Throw New Exception("E543161")
        Me.MaxElementNodes = maxElementNodes
        For Each s In Items.Values
            s.FieldVariables.SetMaxElementNodes(maxElementNodes)
        Next
    End Sub

    Public Function Count() As Integer
        Return Items.Count
    End Function

    Public Function HasTimeStep(timeStepId As Integer) As Boolean
        Return Items.ContainsKey(timeStepId)
    End Function

    ''' <summary>
    ''' The step ids in order of their times (ids break ties).
    ''' </summary>
    Public Function TimeStepIds() As List(Of Integer)
        Dim ids As New List(Of Integer)(Items.Keys)
        ids.Sort(Function(a, b)
                     Dim c = Items(a).Time.NativeValue.CompareTo(Items(b).Time.NativeValue)
                     Return If(c <> 0, c, a.CompareTo(b))
                 End Function)
        Return ids
    End Function

    Private Function GetOrCreate(timeStepId As Integer) As TimeStep
        Dim s As TimeStep = Nothing
        If Not Items.TryGetValue(timeStepId, s) Then
            s = New TimeStep(DoublePrecision, MaxElementNodes)
            Items.Add(timeStepId, s)
            ViewChanges.Mesh = True
        End If
        Return s
    End Function

    ''' <summary>
    ''' Setting creates the step. Reading a step that does not exist throws.
    ''' </summary>
    Public Property NativeTimeValue(timeStepId As Integer) As Double
        Get
            Return Items(timeStepId).Time.NativeValue
        End Get
        Set(value As Double)
            GetOrCreate(timeStepId).Time.NativeValue = value
        End Set
    End Property

    ''' <summary>
    ''' The step's results; a step that does not exist yet is created (at time 0), so readers can
    ''' fill values before or after giving the time.
    ''' </summary>
    Public Function FieldVariables(timeStepId As Integer) As SolutionVariableCollection
        Return GetOrCreate(timeStepId).FieldVariables
    End Function

    ''' <summary>
    ''' A node's value in one step. Setting creates the step; reading a missing step throws, as in
    ''' ModeCollection.
    ''' </summary>
    Default Public Property NodeValue(timeStepId As Integer, fieldVariable As FieldVariableType, nodeId As Integer) As Double
        Get
            Return Items(timeStepId).FieldVariables.NodeValue(fieldVariable, nodeId)
        End Get
        Set(value As Double)
            GetOrCreate(timeStepId).FieldVariables.NodeValue(fieldVariable, nodeId) = value
        End Set
    End Property

    Public Property ElementValue(timeStepId As Integer, fieldVariable As FieldVariableType, elemId As Integer, localNode As Integer) As Double
        Get
            Return Items(timeStepId).FieldVariables.ElementValue(fieldVariable, elemId, localNode)
        End Get
        Set(value As Double)
            GetOrCreate(timeStepId).FieldVariables.ElementValue(fieldVariable, elemId, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Stores one dof of a solver vector as the step's node values (see
    ''' SolutionVariableCollection.CopyFromBulk).
    ''' </summary>
    Public Sub CopyFromBulk(timeStepId As Integer, values As GlobalVector, dof As PointLoad.PointLoadType, changeDofTo As PointLoad.PointLoadType)
        GetOrCreate(timeStepId).FieldVariables.CopyFromBulk(values, dof, changeDofTo)
    End Sub

    ''' <summary>
    ''' The step whose time is nearest to nativeTime (the earlier one on a tie); -1 when there are
    ''' no steps.
    ''' </summary>
    Public Function NearistTimeStep(nativeTime As Double) As Integer
        Dim best As Integer = -1
        Dim bestDistance As Double = Double.MaxValue
        For Each id In TimeStepIds()
            Dim d = Math.Abs(Items(id).Time.NativeValue - nativeTime)
            If d < bestDistance Then
                best = id
                bestDistance = d
            End If
        Next
        Return best
    End Function

    Private Function ActiveTimeStepId() As Integer
        Return NearistTimeStep(_ActiveTimeValue)
    End Function

    Public Function GetActiveTimeValue() As Double
        Return _ActiveTimeValue
    End Function

    ''' <summary>
    ''' Sets the active time. It is kept at 0 or more and, where the analysis has a time period,
    ''' not beyond it. With steps, it moves onto the nearest step's time.
    ''' </summary>
    Public WriteOnly Property ActiveTimeValue(settings As TimeStepSettingsClass) As Double
        Set(value As Double)
            Dim t = Math.Max(0, value)
            If Items.Count > 0 Then
                t = Items(NearistTimeStep(t)).Time.NativeValue
            ElseIf settings IsNot Nothing AndAlso settings.HasTimePeriod Then
                t = Math.Min(t, settings.TimePeriod)
            End If
            If t <> _ActiveTimeValue Then
                _ActiveTimeValue = t
                ViewChanges.Mesh = True
                ViewChanges.Graphics = True
                InvalidateContourPlotTextures()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Steps the active time to the next (direction 1) or previous (-1) step in time order,
    ''' stopping at the first and last.
    ''' </summary>
    Public Sub ChangeActiveTimeStep(direction As Integer, settings As TimeStepSettingsClass)
        Dim ids = TimeStepIds()
        If ids.Count = 0 Then Return
        Dim index = ids.IndexOf(ActiveTimeStepId()) + Math.Sign(direction)
        index = Math.Max(0, Math.Min(ids.Count - 1, index))
        ActiveTimeValue(settings) = Items(ids(index)).Time.NativeValue
    End Sub

#Region "IFieldVariableGroup"
    Private ReadOnly EmptyFieldVariables As New SolutionVariableCollection(True)

    ''' <summary>
    ''' The active step's results; an empty collection when there are no steps.
    ''' </summary>
    Public Function ActiveFieldVariables() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariables, IFieldVariableGroup.ActiveFieldVariablesSummary
        Dim id = ActiveTimeStepId()
        If id = -1 Then Return EmptyFieldVariables
        Return Items(id).FieldVariables
    End Function

    Public Function DoesItNeedToRebuildMesh(isDeformed As Boolean) As Boolean Implements IFieldVariableGroup.DoesItNeedToRebuildMesh
        Return ViewChanges.Mesh And isDeformed
    End Function

    Public Sub RebuiltMesh() Implements IFieldVariableGroup.RebuiltMesh
        ViewChanges.Mesh = False
    End Sub

    ''' <summary>
    ''' One block of rows per step whose time lies between the table's start and end times
    ''' (an end time of 0 means no upper limit). Column 1 holds the time.
    ''' </summary>
    Public Function FillTable(table As TableData, columnOffset As Integer, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer Implements IFieldVariableGroup.FillTable
        Dim columnIndex = 1
        table(columnIndex) = "Time"
        columnIndex += 1
        For Each id In TimeStepIds()
            Dim s = Items(id)
            Dim t = s.Time.NativeValue
            If t < table.Options.StartTime Then Continue For
            If table.Options.EndTime > 0 AndAlso t > table.Options.EndTime Then Continue For
            Dim rowIndex = table.NumberOfRows
            s.FieldVariables.FillTable(table, columnIndex - 1 + columnOffset, fieldVarInfo)
            For anyNodeIndex = 1 To Math.Max(table.Options.NumberOfAnyNodes(), 1)
                table.ValueAt(rowIndex + anyNodeIndex, 1, True) = s.Time.UserValue
            Next
        Next
        Return columnIndex
    End Function

    Public Function HasVariable(fieldVariableId As FieldVariableType) As Boolean Implements IFieldVariableGroup.HasVariable
        For Each s In Items.Values
            If s.FieldVariables.HasVariable(fieldVariableId) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The largest over all steps, so the deformation scale stays the same through an animation.
    ''' </summary>
    Public Function MaximumDisplacement(XFieldVariable As FieldVariableType, YFieldVariable As FieldVariableType, ZFieldVariable As FieldVariableType, XImaginaryFieldVariable As FieldVariableType, YImaginaryFieldVariable As FieldVariableType, ZImaginaryFieldVariable As FieldVariableType) As Double Implements IFieldVariableGroup.MaximumDisplacement
        Dim result As Double = 0
        For Each s In Items.Values
            result = Math.Max(result, s.FieldVariables.MaximumDisplacement(XFieldVariable, YFieldVariable, ZFieldVariable, XImaginaryFieldVariable, YImaginaryFieldVariable, ZImaginaryFieldVariable))
        Next
        Return result
    End Function

    Public Sub DeleteFieldVariable(fieldVariableId As FieldVariableType) Implements IFieldVariableGroup.DeleteFieldVariable
        For Each s In Items.Values
            s.FieldVariables.DeleteVariable(fieldVariableId)
        Next
    End Sub

    Public Sub DeleteSingleValue(singleValueId As Integer) Implements IFieldVariableGroup.DeleteSingleValue
        For Each s In Items.Values
            s.FieldVariables.DeleteSingleValue(singleValueId)
        Next
    End Sub

    ''' <summary>
    ''' Each step's time goes to the macro with that step's variables.
    ''' </summary>
    Public Sub Generate(model As ModelData, fieldMacro As ISolutionVariableMacro, temperatures As GlobalVector, temperatureDiffs As Double(), poses As List(Of ElementPose)) Implements IFieldVariableGroup.Generate
        For Each s In Items.Values
            fieldMacro.Generate(model, s.FieldVariables, s.Time.NativeValue, temperatures, temperatureDiffs, poses, Nothing)
        Next
    End Sub

    Public Sub GenerateSingleValue(model As ModelData, solutionObject As SolutionSingleValueFunction) Implements IFieldVariableGroup.GenerateSingleValue
        For Each s In Items.Values
            solutionObject.Generate(model, s.FieldVariables)
        Next
    End Sub
#End Region

    Public Sub GenerateMaxAndMin(model As ModelData)
        For Each s In Items.Values
            s.FieldVariables.GenerateMaxAndMin(model)
        Next
    End Sub

    ''' <summary>
    ''' Field macro nodes of the active step, shown when the time steps are the model's results.
    ''' </summary>
    Public Function ManagerTreeNodes(model As ModelData, solutionObjects As SolutionObjectCollection, isActiveGroup As Boolean, modelerModel As ModelData, modelerStressStiffening As Boolean, modelerHasElasticSupport As Boolean) As List(Of TreeNode)
        If isActiveGroup AndAlso model.IsSolution AndAlso Items.Count > 0 Then
            Return solutionObjects.ManagerTreeNodesFieldMacros(ActiveFieldVariables(), model, modelerModel, modelerStressStiffening, modelerHasElasticSupport)
        End If
        Return New List(Of TreeNode)
    End Function

    ''' <summary>
    ''' Shows the active time and step under the model.
    ''' </summary>
    Public Sub RenderGraphics(ByRef Display As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device)
        Dim id = ActiveTimeStepId()
        If id = -1 Then Return
        Dim lines As New List(Of String)
        lines.Add("Time = " & Items(id).Time.ToString(MediumNumberFormat))
        Items(id).FieldVariables.RenderBottomText(Display, slimDXDevice, lines)
        ViewChanges.Graphics = False
    End Sub

#Region "Time graphs"
    Private Function NodeCurve(nodeId As Integer, fieldVariable As FieldVariableType, unit As UnitClass) As PointPairList
        Dim points As New PointPairList
        For Each id In TimeStepIds()
            Dim v = Items(id).FieldVariables.NodeValueNullable(fieldVariable, nodeId)
            If v.HasValue Then points.Add(Items(id).Time.NativeValue, If(unit Is Nothing, v.Value, unit.ConvertToUser(v.Value)))
        Next
        Return points
    End Function

    Private Function GlobalCurve(fieldVariable As FieldVariableType, unit As UnitClass) As PointPairList
        Dim points As New PointPairList
        For Each id In TimeStepIds()
            Dim v = Items(id).FieldVariables.GlobalValue(fieldVariable)
            If v.HasValue Then points.Add(Items(id).Time.NativeValue, If(unit Is Nothing, v.Value, unit.ConvertToUser(v.Value)))
        Next
        Return points
    End Function

    ''' <summary>
    ''' Graphs one node's value of a field variable against time. Nothing happens without steps.
    ''' </summary>
    Public Sub ShowTimeGraph(configuration As ConfigurationClass, nodeId As Integer, fieldVariable As FieldVariableType, macro As ISolutionVariableMacro)
        If Items.Count = 0 Or macro Is Nothing Then Return
        Dim unit = macro.DisplayUnit(fieldVariable)
        WindowView.AddTimeGraphCurve(macro, configuration, unit, macro.CombinedName(fieldVariable) & " node " & nodeId, NodeCurve(nodeId, fieldVariable, unit))
    End Sub

    Public Sub ShowTimeGraph(nodeId As Integer, fieldVariable As FieldVariableType, macro As ISolutionVariableMacro)
        ShowTimeGraph(Nothing, nodeId, fieldVariable, macro)
    End Sub

    ''' <summary>
    ''' Graphs a global value (e.g. kinetic energy) against time.
    ''' </summary>
    Public Sub ShowTimeGraph(configuration As ConfigurationClass, macro As GlobalMacro, fieldVariable As FieldVariableType)
        If Items.Count = 0 Or macro Is Nothing Then Return
        Dim unit = macro.DisplayUnit(fieldVariable)
        WindowView.AddTimeGraphCurve(macro, configuration, unit, macro.CombinedName(fieldVariable), GlobalCurve(fieldVariable, unit))
    End Sub

    Public Sub ShowTimeGraph(macro As GlobalMacro)
        ShowTimeGraph(Nothing, macro, macro.MacroId)
    End Sub
#End Region

#Region "Files"
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, model As ModelData, bgw As SlowThreadBgw)
        ' As in ModeCollection: the id lists are the union over all steps and are written once,
        ' before the steps, which write their values against them.
        Dim nodesWithValues As New Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer))
        Dim elementsWithValues As New Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer))
        For Each s In Items.Values
            Union(nodesWithValues, s.FieldVariables.NodesWithValues())
            Union(elementsWithValues, s.FieldVariables.ElementsWithValues())
        Next
        Dim nodeIds = ToLists(nodesWithValues)
        Dim elementIds = ToLists(elementsWithValues)
        SolutionVariableCollection.WriteNodeAndElementIds(Writer, nodeIds, elementIds)

        Dim cnt = 1
        For Each id In TimeStepIds()
            Writer.WriteStartElement("timestep")
            Writer.WriteAttributeString("id", CStr(id))
            Writer.WriteAttributeString("time", Items(id).Time.ToString)
            Items(id).FieldVariables.WriteLimlFile(Writer, model, nodeIds, elementIds)
            Writer.WriteEndElement()
            If bgw IsNot Nothing Then bgw.ReportProgress(0.3 + 0.7 * (CDbl(cnt) / Items.Count))
            cnt += 1
        Next
    End Sub

    Private Shared Sub Union(target As Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer)), source As Dictionary(Of FieldVariableType, List(Of Integer)))
        For Each fieldVariable In source.Keys
            If Not target.ContainsKey(fieldVariable) Then target(fieldVariable) = New Dictionary(Of Integer, Integer)
            For Each id In source(fieldVariable)
                target(fieldVariable)(id) = 0
            Next
        Next
    End Sub

    Private Shared Function ToLists(sets As Dictionary(Of FieldVariableType, Dictionary(Of Integer, Integer))) As Dictionary(Of FieldVariableType, List(Of Integer))
        Dim result As New Dictionary(Of FieldVariableType, List(Of Integer))
        For Each fieldVariable In sets.Keys
            result(fieldVariable) = New List(Of Integer)(sets(fieldVariable).Keys)
        Next
        Return result
    End Function

    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, mesh As MeshClass, CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, is2DOrAxi As Boolean, fileFormatVersion As Integer, solver As SolverType, v33Strain As V33StrainConverter.Meaning, components As ComponentCollection)
        Dim nodeIds As Dictionary(Of FieldVariableType, Integer()) = Nothing
        Dim elementIds As Dictionary(Of FieldVariableType, Integer()) = Nothing
        SolutionVariableCollection.ReadNodeAndElementIds(xpiter, fileFormatVersion, v33Strain, nodeIds, elementIds)
        If xpiter.Current.MoveToChild("timestep", "") Then
            Do
                Dim id As Integer = ValInt(xpiter.Current.GetAttribute("id", ""))
                Dim s = GetOrCreate(id)
                s.Time.FromLimlFileString(xpiter.Current.GetAttribute("time", ""))
                s.FieldVariables.ReadLimlFile(xpiter, mesh, CreateFieldMacrosFromFieldVariables, is2DOrAxi, fileFormatVersion, solver, v33Strain, components, nodeIds, elementIds)
            Loop While xpiter.Current.MoveToNext("timestep", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub
#End Region

    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        For Each s In Items.Values
            s.Time.ChangeUnits(newSystem, convertValues)
        Next
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem)
        For Each s In Items.Values
            s.Time.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' For the regression runner: the steps that differ from trial's, step by step (matched by
    ''' id), and a line when the numbers of steps or their times differ. Empty when all match.
    ''' </summary>
    Public Function CompareSolution(trial As TimeStepCollection, numNodes As Integer, leadingText As String) As String
        Dim sb As New StringBuilder
        If Count() <> trial.Count() Then
            sb.Append(leadingText & "Different numbers of time steps (" & Count() & " and " & trial.Count() & ")")
            Return sb.ToString()
        End If
        Dim maxTime As Double = 0
        For Each s In Items.Values
            maxTime = Math.Max(maxTime, Math.Abs(s.Time.NativeValue))
        Next
        For Each id In TimeStepIds()
            Dim description = leadingText & "Time step " & CStr(id) & vbTab
            If Not trial.Items.ContainsKey(id) Then
                sb.Append(description & "Absent")
                Continue For
            End If
            Dim c = CompValues(Items(id).Time.NativeValue, trial.Items(id).Time.NativeValue, maxTime, False)
            If c > 0 Then
                sb.Append((description & "Time ").PadRight(50) & Math.Round(c * 100, 4) & "% error was " & ResultToText(Items(id).Time.NativeValue) & ", is now " & ResultToText(trial.Items(id).Time.NativeValue))
            End If
            If numNodes > 0 Then sb.Append(Items(id).FieldVariables.CompareSolution(trial.Items(id).FieldVariables, description, False))
        Next
        Return sb.ToString()
    End Function

End Class
