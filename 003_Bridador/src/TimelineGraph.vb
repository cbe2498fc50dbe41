Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>Class for communicating between the solver thread and the GUI thread during a solution process.</summary>
Friend Class SolverProgressWindow
    Private thread As System.ComponentModel.BackgroundWorker


    Sub New(ByVal solverThread As System.ComponentModel.BackgroundWorker)
        thread = solverThread
    End Sub

    Public Sub AddConvergencePoint(ByVal iterationNo As Integer, ByVal displacementMetric As Double?, ByVal forceMetric As Double?, ByVal workMetric As Double?, ByVal temperatureMetric As Double?, ByVal numberOfClosedContacts As Integer?, ByVal numberOfChangedContacts As Integer?, ByVal tolerance As Double)
        ' ReportProgress delivers the message to the GUI thread's ProgressChanged handler. The
        ' percentage is always 0.
        thread.ReportProgress(0, New SolverProgressMessage(iterationNo, displacementMetric, forceMetric, workMetric, temperatureMetric, numberOfClosedContacts, numberOfChangedContacts, tolerance))
    End Sub

    Public Function AddMessage(ByVal message As String) As Boolean
        thread.ReportProgress(0, New SolverProgressMessage(message))
        ' True once the GUI has requested cancellation, so the solver can stop after this message.
        Return thread.CancellationPending
    End Function

    Public Sub ClearMessages()
        ' Goes through the same constructor as text messages, so a message that is exactly "CLEAR"
        ' cannot be told apart from this request.
        thread.ReportProgress(0, New SolverProgressMessage("CLEAR"))
    End Sub

    Public Function Cancelled() As Boolean
        Return thread.CancellationPending
    End Function

End Class


''' <summary>One labelled line on a time domain graph.</summary>
Friend Class TimelineCurve
    Public ReadOnly Label As String
    Public ReadOnly Points As ZedGraph.PointPairList

    Public Sub New(ByVal label As String, ByVal points As ZedGraph.PointPairList)
        Me.Label = label
        Me.Points = points
    End Sub
End Class


''' <summary>Represents one or more lines to be drawn on a time domain graph</summary>
Friend Class TimelineGraph

    ''' <summary>Points are stored in this unit</summary>
    Public ReadOnly Unit As UnitClass
    ''' <summary>Display format for point values, compatible with ZedGraph.</summary>
    Public ReadOnly NumberFormat As String
    ''' <summary>List of curve colors, one per curve.</summary>
    Public ReadOnly Colors As Generic.List(Of Drawing.Color)
    ''' <summary>A serial number allocated to the graph when it is created.  Used for determining the oldest
    ''' graph that can be replaced with a newer one on the same axis, if needed.</summary>
    Public ReadOnly Sequence As Integer
    ''' <summary>The index of the vertical axis, 0=left,1=right</summary>
    Public ReadOnly Axis As Integer

    ''' <summary>Object that is replaced with a newer graph if someone wants to update a graph.</summary>
    Public ReadOnly Identity As Object
    ''' <summary>The time-history points on a graph show what happened at different times.</summary>
    Public ReadOnly Curves As Generic.List(Of TimelineCurve)

    Public Sub New(ByVal curves As Generic.List(Of TimelineCurve), ByVal unit As UnitClass, ByVal numberFormat As String, ByVal colors As Generic.List(Of Drawing.Color), ByVal sequence As Integer, ByVal axis As Integer, ByVal identity As Object)
        Me.Curves = curves
        Me.Unit = unit
        Me.NumberFormat = numberFormat
        Me.Colors = colors
        Me.Sequence = sequence
        Me.Axis = axis
        Me.Identity = identity
    End Sub

    ReadOnly Property Color() As Drawing.Color
        Get
            ' Throws if the graph was added with no curves, because ChooseColors then returns an
            ' empty list.
            Return Colors(0)
        End Get
    End Property

    ''' <summary>Gets the points in the specified unit.</summary>
    Public Function PointsInUnit(ByVal curve As TimelineCurve, ByVal displayUnit As UnitClass) As ZedGraph.PointPairList
        If Unit.IsEquivalentTo(displayUnit) Then
            ' Returns the stored list itself, not a copy, so changes to it alter the graph.
            Return curve.Points
        Else
            Dim result As New ZedGraph.PointPairList
            For Each p As ZedGraph.PointPair In curve.Points
                ' Double.MaxValue passes through unconverted, so it is still recognisable after
                ' conversion.
                If p.Y = [Double].MaxValue Then
                    result.Add(p.X, [Double].MaxValue)
                Else
                    result.Add(p.X, Unit.ConvertToOther(p.Y, displayUnit))
                End If
            Next
            Return result
        End If
    End Function

End Class

''' <summary>Represents a list of TimelineGraph objects, plus a variable that says whether the list has changed.</summary>
Friend Class TimelineGraphCollection
    ''' <summary>The list has changed since the image was last drawn</summary>
    Private Dirty As Boolean = True

    ''' <summary>Provides the set of graphs in the collection.</summary>
    Private ReadOnly _Items As New Generic.List(Of TimelineGraph)
    Public ReadOnly Property Items() As Generic.IEnumerable(Of TimelineGraph)
        Get
            Return _Items
        End Get
    End Property
    ReadOnly Property Count() As Integer
        Get
            Return _Items.Count
        End Get
    End Property
    Public Function Newest() As TimelineGraph
        If _Items.Count = 0 Then Return Nothing
        Return _Items(_Items.Count - 1)
    End Function
    ''' <summary>Removes all graphs.  This should be done whenever the active state variable is changed.</summary>
    Public Sub Clear()
        Me.Dirty = True
        _Items.Clear()
    End Sub
    ''' <summary>For animated contact analysis, clears all graphs corresponding to variables on a particular configuration</summary>
    Public Function Clear(ByVal configuration As ConfigurationClass) As Boolean
        ' Marked dirty even when nothing matches. The return value tells the caller whether
        ' anything was removed.
        Dirty = True
        Return _Items.RemoveAll(Function(aGraph) IsFromConfiguration(aGraph, configuration)) > 0
    End Function

    Private Shared Function IsFromConfiguration(ByVal aGraph As TimelineGraph, ByVal configuration As ConfigurationClass) As Boolean
        Dim identityTuple As Runtime.CompilerServices.ITuple = TryCast(aGraph.Identity, Runtime.CompilerServices.ITuple)
        ' Matches by reference on the tuple's second item. Identities that are not tuples are
        ' never removed.
        Return identityTuple IsNot Nothing AndAlso identityTuple.Length > 1 AndAlso identityTuple(1) Is configuration
    End Function

    Public Const NumberOfAxes = 2
    ''' <summary>Returns the unit in use on the left axis, or right axis, or Nothing if that axis is empty.</summary>
    Public Function AxisUnit(ByVal axis As Integer) As UnitClass
        Dim graph As TimelineGraph = NewestOnAxis(axis)
        If graph Is Nothing Then Return Nothing
        Return graph.Unit
    End Function

    ''' <summary>Returns the most recently added graph on the specified axis, or Nothing if no graph is showing on that axis.</summary>
    Private Function NewestOnAxis(ByVal axis As Integer) As TimelineGraph
        For i = _Items.Count - 1 To 0 Step -1
            If _Items(i).Axis = axis Then Return _Items(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Generates the key used to decide when more than one dimension shares the same axes.  The key determines whether the new graph can
    ''' replace a graph that is already displayed on the axis.
    ''' </summary>
    Private Shared Function DimensionKey(ByVal theUnit As UnitClass) As String
        Dim qs = UnitClass.QuantityIdString(theUnit.Quantity)
        ' Quantities sharing the id "*" are told apart by their numeric value. For example, a
        ' value of 7 gives "*7".
        If qs = "*" Then qs &= CInt(theUnit.Quantity)
        Return qs
    End Function

    ''' <summary>Adds a new TimeLineGraph object to the list, creating the specified list of curves.</summary>
    ''' <param name="curves">Defines the points to be shown on the graph.</param>
    ''' <param name="theUnit">The unit in which curve values are stored.</param>
    ''' <param name="numberFormat">The display format for point values</param>
    ''' <param name="identity">May be null to not facilitate replacement of one graph by another.</param>
    Public Sub Add(ByVal curves As System.Collections.Generic.List(Of TimelineCurve), ByVal theUnit As UnitClass, ByVal numberFormat As String, ByVal identity As Object)

        ' Check whether a graph with the same identity currently exists
        Dim reusedColors As Generic.List(Of Drawing.Color) = Nothing
        If identity IsNot Nothing Then
            ' Runs backwards so RemoveAt does not skip items. Object.Equals gives value equality
            ' for tuples, so a newly built tuple with equal items replaces the old graph. When
            ' several match, the colours of the oldest one are kept.
            For i = _Items.Count - 1 To 0 Step -1
                If Object.Equals(_Items(i).Identity, identity) Then
                    reusedColors = _Items(i).Colors
                    _Items.RemoveAt(i)
                End If
            Next
        End If

        ' Check whether the new unit replaces an existing one
        Dim dimension As String = DimensionKey(theUnit)
        ' Chosen after the same-identity graph is removed, so that graph no longer holds an axis.
        Dim axis As Integer = ChooseAxis(dimension)
        ' Keeps the rule that one axis holds one dimension. Graphs of any other dimension on the
        ' chosen axis are dropped, so every curve on an axis can be converted to that axis's unit.
        _Items.RemoveAll(Function(existing) existing.Axis = axis AndAlso DimensionKey(existing.Unit) <> dimension)

        ' Add the new graph
        Dim color As List(Of Drawing.Color) = ChooseColors(curves.Count, reusedColors)
        _Items.Add(New TimelineGraph(curves, theUnit.DeepCopy, numberFormat, color, NextSequence, axis, identity))
        NextSequence += 1

        ' Trim older graphs if not enough room
        While _Items.Count > My.Settings.MaxNumGraphs
            ' Removes by insertion order, oldest first. If the setting is 0 or less, every graph
            ' is removed, including the new one.
            _Items.RemoveAt(0)
        End While

        ' Request a redraw of the graph
        Me.Dirty = True
    End Sub
 
    ''' <summary>Incremented when a graph is created, used to delete oldest graph to make room for a new graph.</summary>
    Private NextSequence As Integer

    Private NextColorIndex As Integer
    ''' <summary>Gets the standard vector colors</summary>
    Private Shared ReadOnly VectorColors() As Drawing.Color = {Drawing.Color.Red, Drawing.Color.Lime, Drawing.Color.Blue}
    ''' <summary>Get the standard palette colors</summary>
    Private Shared ReadOnly Palette() As Drawing.Color = {
Drawing.Color.FromArgb(255, 127, 14), Drawing.Color.FromArgb(148, 103, 189), Drawing.Color.FromArgb(23, 190, 207), Drawing.Color.FromArgb(
140, 86, 75), Drawing.Color.FromArgb(227, 119, 194), Drawing.Color.FromArgb(127, 127, 127), Drawing.Color.FromArgb(188, 189, 34), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(
255, 200, 0), Drawing.Color.FromArgb(0, 128, 128), Drawing.Color.FromArgb(128, 0, 128), Drawing.Color.FromArgb(255, 0, 255)}

    ''' <summary>
    ''' Puts together a a list of colors for a time-history graph.
    ''' </summary>
    Private Function ChooseColors(ByVal numCurves As Integer, ByVal reusedColors As Generic.List(Of Drawing.Color)) As Generic.List(Of Drawing.Color)
        Dim color As New Generic.List(Of Drawing.Color)
        If reusedColors IsNot Nothing Then
            ' A replacing graph with more curves than before gets its extra colours from the
            ' palette.
            color.AddRange(reusedColors.Take(numCurves))
        ElseIf numCurves > 1 AndAlso Not VectorColorsInUse() Then
            color.AddRange(VectorColors.Take(numCurves))
        End If
        Do While color.Count < numCurves
            ' Cycles the 12-entry palette, so index 13 gives Palette(1). NextColorIndex is never
            ' reset, not even by Clear.
            color.Add(Palette(NextColorIndex Mod Palette.Length))
            NextColorIndex += 1
        Loop
        Return color
    End Function

    Private Function VectorColorsInUse() As Boolean
        For Each g In _Items
            For Each c In g.Colors
                For Each vec In VectorColors
                    ' Compares ARGB values, because Color equality also compares the named state.
                    ' Color.Red does not equal FromArgb(255, 0, 0).
                    If c.ToArgb = vec.ToArgb Then Return True
                Next
            Next
        Next
        Return False
    End Function

    ''' <summary>Find which axis to add a new graph to.</summary>
    ''' <param name="dimension">The dimension of the new graph.  Ignored when all axes are showing graphs of this dimension.</param>
    ''' <returns>0 = left, 1 = right.</returns>
    Private Function ChooseAxis(ByVal dimension As String) As Integer
        Dim emptyAxis As Integer = -1
        Dim reusableAxis As Integer = -1
        Dim reusableAxisSeqNo As Integer = Integer.MaxValue
        For axis = 0 To NumberOfAxes - 1
            Dim g As TimelineGraph = NewestOnAxis(axis)
            If g Is Nothing Then
                If emptyAxis < 0 Then emptyAxis = axis
            Else
                If DimensionKey(g.Unit) = dimension Then Return axis
                If g.Sequence < reusableAxisSeqNo Then
                    reusableAxisSeqNo = g.Sequence
                    reusableAxis = axis
                End If
            End If
        Next
        If emptyAxis >= 0 Then Return emptyAxis
        Return reusableAxis
    End Function

    ''' <summary>When this is run, it adds to the current accumulated graphics a marker at the node of each node graph in the collection.</summary>
    Public Sub RenderGraphics(ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal model As ModelData)

        For Each g As TimelineGraph In Items

            ' Get the definition of the graph, giving the node of interest, and the color of the graph
            Dim t = TryCast(g.Identity, Tuple(Of String, ConfigurationClass, FieldVariableType, Integer))
            ' Only identities of exactly this tuple type, tagged "node" and belonging to this
            ' model, get a marker.
            If t Is Nothing OrElse t.Item1 <> "node" OrElse t.Item2.SolutionModel IsNot model Then Continue For

            ' Get the node ID
            Dim NodeId = t.Item4
            ' Node IDs run from 1 to NumNodes. Anything else is skipped.
            If NodeId < 1 OrElse NodeId > model.NumNodes Then Continue For

            ' Check the node is visible
            If Not model.NodeVisible(NodeId) Then Continue For

            ' Get coordinates, allowing node to be deformed
            model.DeformEnabled = True
            Dim xyz = model.NodeCoordinatesDisplay(NodeId)
            model.DeformEnabled = False

            ' Get marker size (somewhere between small graph squares and large nodes)
            Dim size = (14 * CommonCode.Project.DisplayInfo.CommonScaleFactor * CommonCode.Project.DisplayInfo.GraphicsSymbolSizeFactor)
            Dim triangleList = SlimDXCommon.MakeTriangleBillboard(CommonCode.Project.DisplayInfo, size, xyz)

            Dim vertexBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, triangleList, True)

            ' The marker uses the graph's first curve colour.
            vertexBuffer.RenderWithTexture(SlimDXResources.GetInstance.Tex_NodeDotGraph, True, 0, -1, True, g.Color.ToArgb)

        Next
    End Sub

    ''' <summary>Returns true if there are graph changes that need to render to the back screen by calling DrawGraphs.</summary>
    Public Function DoesItNeedToDrawGraphs() As Boolean
        Return Me.Dirty
    End Function

    ''' <summary>
    ''' Render the collection on the screen.
    ''' </summary>
    Public Sub DrawGraphs()
        ' Cleared first, so changes made during drawing request another draw.
        Me.Dirty = False

        ' Get some values
        Dim thePane As ZedGraph.GraphPane = frmMain.graphTime.GraphPane
        Dim graphCollection As TimelineGraphCollection = CommonCode.Project.Timeline.Graphs

        ' Recreate the graph for display.

        ' Set the interpolated value format
        If graphCollection.Newest Is Nothing Then
            frmMain.graphTime.PointValueFormat = Nothing
        Else
            ' The newest graph's format applies to every curve.
            frmMain.graphTime.PointValueFormat = graphCollection.Newest.NumberFormat
        End If

        ' Clear existing graphs
        thePane.ZoomStack.Clear()
        thePane.CurveList.Clear()

        ' Draw all graphs
        For Each g As TimelineGraph In graphCollection.Items

            For i = 0 To g.Curves.Count - 1
                Dim curve As TimelineCurve = g.Curves(i)
                ' Values are converted to the unit of the newest graph on the same axis. The
                ' newest graph is drawn twice as thick.
                AddOneCurve(thePane, curve.Label, g.PointsInUnit(curve, graphCollection.AxisUnit(g.Axis)), g.Colors(i), g.Axis = 1, If(g Is graphCollection.Newest, 2, 1))
            Next
        Next

        ' Setup axes
        For Each ax As ZedGraph.Axis In {thePane.YAxis, thePane.Y2Axis}
            ViewPort.SetAxisAutoScale(ax)

            Dim unit As UnitClass = graphCollection.AxisUnit(If(ax Is thePane.YAxis, 0, 1))
            If unit Is Nothing Then
                ax.Title.Text = ""
            Else
                ax.Title.Text = unit.ToString
            End If
        Next

        thePane.Y2Axis.IsVisible = (graphCollection.AxisUnit(1) IsNot Nothing)
        ' When both axes are empty, the left axis stays visible so the pane is not bare.
        thePane.YAxis.IsVisible = (graphCollection.AxisUnit(0) IsNot Nothing) OrElse (graphCollection.AxisUnit(1) Is Nothing)

        ' Must follow adding curves and setting autoscale, so the axis ranges are recalculated
        ' before Refresh.
        thePane.AxisChange()
        frmMain.graphTime.Refresh()
    End Sub
    Private Sub AddOneCurve(ByVal thePane As ZedGraph.GraphPane, ByVal label As String, ByVal points As ZedGraph.PointPairList, ByVal lineColor As Drawing.Color, ByVal onRightAxis As Boolean, ByVal lineWidth As Single)
        Dim theCurve As ZedGraph.LineItem = thePane.AddCurve(label, points, lineColor, ZedGraph.SymbolType.None)
        theCurve.IsY2Axis = onRightAxis
        theCurve.Line.IsAntiAlias = True
        theCurve.Line.Width = lineWidth
        theCurve.Label.FontSpec = New ZedGraph.FontSpec
        ' For example, a display scale of 1.25 gives 12.5.
        theCurve.Label.FontSpec.Size = 10 * frmMain.ManualDisplayScaleFactor
        theCurve.Label.FontSpec.Border.IsVisible = False
    End Sub
End Class
