' Models a temperature load on a named selection of nodes, faces or elements. It expands the
' selection into node/position pairs and evaluates the temperature formula at each position. The
' results go either into an ILoadable as temperature loads or into an MpcCombiner as
' prescribed-temperature constraints. Constant, non-interval temperatures take the untimed
' ApplyLoads/ApplyMpcs paths; time-dependent or interval-limited ones are handled only by the
' *AtTime paths, which share the start/end window with Render and ShowGraph. The XML constructor
' sets components on _StartTime and _EndTime without creating them, so those objects must already
' exist when it runs; InstantiateValues is where this class creates them.
Imports XPath = System.Xml.XPath
Imports System.Windows.Forms
Imports SlimDX
Imports SlimDX.Direct3D9

Class spTemperature
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' _StartTime and _EndTime are time-valued scalars bounding the active window; they restrict
    ''' loading only while _UseInterval is True.
    ''' </summary>
    Private _StartTime As LoadScalar
    Private _EndTime As LoadScalar
    ''' <summary>
    ''' The temperature itself; its component may depend on time and on position, which is why every
    ''' evaluation passes a node position.
    ''' </summary>
    Private ScalarValue As LoadScalar
    ''' <summary>
    ''' When True, loads apply only for times inside the start/end window, and the untimed
    ''' ApplyLoads/ApplyMpcs paths do nothing.
    ''' </summary>
    Private _UseInterval As Boolean
    Const CanAllowTimeDependence As Boolean = True
    Const AllowPositionDependence As Boolean = True


    ''' <summary>
    ''' Looks the selection up by name and reads the interval flag from the element; the temperature
    ''' value is not read here.
    ''' </summary>
    Sub New(xpiter As XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsname As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsname)
        _UseInterval = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("interval", ""))
        ' A starttime attribute forces _UseInterval to True regardless of the interval attribute,
        ' and both times are parsed with their units into constant formulas.
        If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("starttime", "")) Then
            Dim st As New ValueWithUnit(QuantityType.Time)
            Dim et As New ValueWithUnit(QuantityType.Time)
            st.FromLimlFileString(xpiter.Current.GetAttribute("starttime", ""))
            et.FromLimlFileString(xpiter.Current.GetAttribute("endtime", ""))
            Me._StartTime.Component = New LoadComponentFormula(st.UserValue, st.Unit)
            Me._EndTime.Component = New LoadComponentFormula(et.UserValue, et.Unit)
            Me._UseInterval = True
        End If
    End Sub


    ''' <summary>
    ''' Creates a constant temperature with no interval; DeepCopyDerived also uses it with
    ''' placeholder arguments and then overwrites the fields through its With initializer.
    ''' </summary>
    Sub New(namedSelection As INamedSelection, temperature As Double, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _UseInterval = False
        ScalarValue = New LoadScalar(QuantityType.Temperature, temperature)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Lower bound of the active window in native units; 0 without an interval, so negative times
    ''' fall outside it.
    ''' </summary>
    Private ReadOnly Property StartTimeNative As Double
        Get
            If _UseInterval Then Return _StartTime.NativeValueTimeless Else Return 0
        End Get
    End Property
    ''' <summary>
    ''' Upper bound; +infinity without an interval. With the interval off, time 5 passes 0 &lt;= 5
    ''' &lt;= +inf, so the load applies at every non-negative time.
    ''' </summary>
    Private ReadOnly Property EndTimeNative As Double
        Get
            If _UseInterval Then Return _EndTime.NativeValueTimeless Else Return Double.PositiveInfinity
        End Get
    End Property

    ReadOnly Property UseInterval As Boolean
        Get
            Return _UseInterval
        End Get
    End Property

    ''' <summary>
    ''' Copies the interval flag, ViewChanges and all three scalars onto a fresh instance; the named
    ''' selection is not assigned here.
    ''' </summary>
    Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spTemperature(Nothing, 0, Nothing) With {.ViewChanges = ViewChanges, ._StartTime = _StartTime.DeepCopy, ._EndTime = _EndTime.DeepCopy, .ScalarValue = ScalarValue.DeepCopy, ._UseInterval = _UseInterval}
    End Function

    ''' <summary>
    ''' The interval attribute is written only when the flag is True, so an element without it
    ''' stands for no interval.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        If _UseInterval Then
            Writer.WriteAttributeString("interval", "", CommonUtilities.BoolToWord(True))
        End If
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Applies only a constant, non-interval temperature, node by node at each evaluation position;
    ''' time-dependent or interval-limited temperatures are handled by ApplyLoadsAtTime.
    ''' </summary>
    Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
        If Not _UseInterval And Not ScalarValue.Component.DependsOnTime Then
            For Each nodeAndPos In NodesAndPositionsToUse(model, poses)
                equations.ApplyLoad(nodeAndPos.NodeId, PointLoad.PointLoadType.Temperature, ScalarValue.Component.NativeValue(nodeAndPos.Position))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses a closed window: with an interval of 2 to 4 in native time, time 4 applies and 4.01
    ''' does not. The formula is evaluated at this time and at each node's position.
    ''' </summary>
    Overrides Sub ApplyLoadsAtTime(model As ModelData, equations As ILoadable, time As Double, nodalTemperatures As Double(), displacements As IGlobalVector, poses As List(Of ElementPose))
        If time >= StartTimeNative And time <= EndTimeNative Then
            For Each nodeAndPos In NodesAndPositionsToUse(model, poses)
                equations.ApplyLoad(nodeAndPos.NodeId, PointLoad.PointLoadType.Temperature, ScalarValue.Component.NativeValue(time, nodeAndPos.Position))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the ordered node ids of the selection converted to nodes, or an empty list when
    ''' there is no named selection.
    ''' </summary>
    Function NodesToUse(model As ModelData) As List(Of Integer)
        If NamedSelection IsNot Nothing Then
            Return GetNamedSelection.ToNodeSelection(model).NodesOrdered
        End If
        Return New List(Of Integer)
    End Function


    ''' <summary>
    ''' Returns one entry per node occurrence. The node id receives the load, and the position is
    ''' where the formula is evaluated. For shell and beam faces or elements, the position is
    ''' shifted using poses indexed by element id. A node shared by several selected faces or
    ''' elements appears once for each of them. The list is empty when there is no selection or its
    ''' type is none of the three handled.
    ''' </summary>
    Function NodesAndPositionsToUse(model As ModelData, poses As List(Of ElementPose)) As IEnumerable(Of NodeAndPosition)
        Dim nodesAndPositions As New List(Of NodeAndPosition)
        If NamedSelection IsNot Nothing Then
            If NamedSelection.MatchesType(SelectionType.Nodes) Then
                For Each nodeid As Integer In NamedSelection
                    nodesAndPositions.Add(New NodeAndPosition(nodeid, model.Mesh.Coordinates(nodeid)))
                Next
            ElseIf NamedSelection.MatchesType(SelectionType.Faces) Then
                For Each face As AFace In NamedSelection
                    Dim elem = model.Element(face.ElemID)
                    Dim facew As New FaceWrapper(elem, face.FaceID)
                    If elem.IsShell Then
                        ' The shell's offset along its normal; every face node is shifted by it
                        ' before any side correction.
                        Dim shellOffset As Double = poses(face.ElemID).OffsetUVW.Z
                        For ifn = 1 To facew.NumFaceNodes
                            Dim nodeid As Integer = facew.NodeId(ifn)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            ' The local node number indexes the element's shell normal, whereas
                            ' nodeid indexes the mesh coordinates.
                            Dim lnode As Integer = facew.LocalNode(ifn)
                            Dim normal As VectorDouble = poses(face.ElemID).ShellNormal(lnode)
                            Dim selectionSide As Double
                            ' Face 5 is moved half a thickness along the normal, face 6 half a
                            ' thickness against it, and any other face id stays on the offset
                            ' surface. Example: thickness 2 and offset 0.5 give 0.5 + 1 = 1.5 for
                            ' face 5 and 0.5 - 1 = -0.5 for face 6.
                            If face.FaceID = 5 Then
                                selectionSide = elem.MaterialNeverNone.CalcProp(MaterialProp.Thickness) / 2
                            ElseIf face.FaceID = 6 Then
                                selectionSide = -elem.MaterialNeverNone.CalcProp(MaterialProp.Thickness) / 2
                            Else
                                selectionSide = 0
                            End If
                            coord = coord.Plus(normal.Times(shellOffset + selectionSide))
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    ElseIf elem.IsBeam Then
                        'Beam face
                        For ifn = 1 To facew.NumFaceNodes
                            Dim nodeid As Integer = facew.NodeId(ifn)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            ' For beams, the pose indexed by local node yields an offset vector
                            ' added directly to the mesh coordinate.
                            coord = coord.Plus(poses(face.ElemID)(facew.LocalNode(ifn)))
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    Else
                        'Solid face
                        For ifn = 1 To facew.NumFaceNodes
                            Dim nodeid As Integer = facew.NodeId(ifn)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    End If
                Next
            ElseIf NamedSelection.MatchesType(SelectionType.Elements) Then
                For Each elemId As Integer In NamedSelection
                    Dim elem = model.Element(elemId)
                    If elem.IsShell Then
                        Dim shellOffset As Double = poses(elemId).OffsetUVW.Z
                        ' Etype serves as the element's node count here. Whole shell elements are
                        ' shifted by the offset only, without the half-thickness side correction
                        ' used for faces.
                        For inn = 1 To elem.Etype
                            Dim nodeid As Integer = elem(inn)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            coord = coord.Plus(poses(elemId).ShellNormal(inn).Times(shellOffset))
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    ElseIf elem.IsBeam Then
                        For inn = 1 To elem.Etype
                            Dim nodeid As Integer = elem(inn)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            coord = coord.Plus(poses(elemId)(inn))
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    Else
                        ' Solid elements use plain mesh coordinates for every node.
                        For i = 1 To elem.Etype
                            Dim nodeid As Integer = elem(i)
                            Dim coord As VectorDouble = model.Mesh.Coordinates(nodeid)
                            nodesAndPositions.Add(New NodeAndPosition(nodeid, coord))
                        Next
                    End If
                Next
            End If
        End If
        Return nodesAndPositions
    End Function

    ''' <summary>
    ''' Pairs a node id with the point at which its temperature is evaluated; this point can differ
    ''' from the node's mesh coordinate.
    ''' </summary>
    Public Structure NodeAndPosition
        Dim NodeId As Integer
        Dim Position As VectorDouble
        Public Sub New(nodeId As Integer, position As VectorDouble)
            Me.NodeId = nodeId
            Me.Position = position
        End Sub
    End Structure

    ''' <summary>
    ''' Uses the same gate as ApplyLoads, but prescribes each node's temperature as a constraint
    ''' instead of applying a load.
    ''' </summary>
    Overrides Sub ApplyMpcs(model As ModelData, target As MpcCombiner, poses As List(Of ElementPose))
        If Not _UseInterval And Not ScalarValue.Component.DependsOnTime Then
            ApplyItMpc(model, target, Function(Value As VectorDouble) ScalarValue.Component.NativeValue(Value), poses)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same closed window as ApplyLoadsAtTime; the lambda captures time so that ApplyItMpc
    ''' stays unaware of it.
    ''' </summary>
    Overrides Sub ApplyMpcsAtTime(model As ModelData, target As MpcCombiner, time As Double, poses As List(Of ElementPose))
        If time >= StartTimeNative And time <= EndTimeNative Then
            ApplyItMpc(model, target, Function(Value As VectorDouble) ScalarValue.Component.NativeValue(time, Value), poses)
        End If
    End Sub

    ''' <summary>
    ''' The delegate decides between timeless and timed evaluation; one MpcLowLevel is added for
    ''' every node occurrence.
    ''' </summary>
    Private Sub ApplyItMpc(model As ModelData, target As MpcCombiner, value As DelegateVectorToDouble, poses As List(Of ElementPose))
        For Each nodeAndPos In NodesAndPositionsToUse(model, poses)
            target.AddMpc(New MpcLowLevel(nodeAndPos.NodeId, PointLoad.PointLoadType.Temperature, value(nodeAndPos.Position)))
        Next
    End Sub

    ''' <summary>
    ''' Evaluates the temperature without a time, in native units.
    ''' </summary>
    ReadOnly Property TemperatureNative As Double
        Get
            Return ScalarValue.NativeValueTimeless
        End Get
    End Property

    ''' <summary>
    ''' Builds the manager tree node with its display text, suppression state and an optional
    ''' selection child. Validation runs only when the property is not suppressed.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        Const PositionOK As Boolean = True
        Dim tn As New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 22, "")
        SelectionPropertyHelper.ShowSuppressState(tn, Me.SuppressedSomehow(container))
        ' Hidden named selections are not added as child nodes.
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            tn.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, tn, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(tn, allowTimeDependence And PositionOK, True, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), Nothing, Nothing, ScalarValue, Nothing)

            ' For analysis/solver pairs that accept thermal stress, a temperature does nothing
            ' mechanically without a thermal stress property, hence the warning. An interval is
            ' rejected outright unless the analysis is ThermalTransient3D.
            If spThermalStress.ValidityAnalysisType(model.AnalysisType, model.Solver) Then
                If Not model.SelectionProperties.HasType(Of spThermalStress) Then tn.ReportError("Temperatures will not cause thermal loading without also having a thermal stress load.", ErrorSeverity.Warning)

                If Not model.AnalysisType = AnalysisTypeType.ThermalTransient3D And UseInterval Then
                    tn.ReportError("Temperature is applied within an interval. Apply within interval must be turned off in mechanical analysis types.", ErrorSeverity.Fatal)
                End If

                SelectionPropertyHelper.NonRampedErrorCheck(tn, model, ScalarValue.Component, FromV4or5, True)
            End If

            ' With CCX, the temperature formula may depend on time or on position, but not on
            ' both.
            If model.Solver = SolverType.CCX AndAlso TemperatureLoad.Component.DependsOnTime AndAlso TemperatureLoad.Component.DependsOnPosition Then
                tn.ReportError("Temperature is a function of both time and position. It must be at most one of those with this analysis type and solver.", ErrorSeverity.Fatal)
            End If
        End If
        ' Restores the expansion state; clearing ViewChanges.Manager marks the tree node as
        ' rebuilt.
        If ManagerNodeExpanded Then tn.Expand()
        ViewChanges.Manager = False
        Return tn
    End Function

    Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "temperature"
        End Get
    End Property

#Region "Tree"


    Public Shared ReadOnly Property TypeName As String
        Get
            Return "temperature2"
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Shows the editor, and on OK replaces the selection, interval flag, both times and the
    ''' temperature. Returns True only when the user confirmed.
    ''' </summary>
    Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean


        Const PositionOK As Boolean = True
        allowTimeDependence = allowTimeDependence And PositionOK

        Dim f As New frmSelectionPropertyEditor()
        f.Text = DefaultName
        namedSelections.PopulateComboBox(f.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        ' The time panel also appears when an interval is already set, so the interval can be
        ' switched off even where time dependence is not allowed.
        If allowTimeDependence Or _UseInterval Then
            f.pnlTimeOptions.Visible = True
        End If
        f.chkUseInterval.Checked = _UseInterval
        ' The stored times are shown as their values at time 0 with no position.
        Dim startTime As New ValueWithUnit(_StartTime.Component.Unit, _StartTime.Component.UserValue(0, Nothing))
        Dim endTime As New ValueWithUnit(_EndTime.Component.Unit, _EndTime.Component.UserValue(0, Nothing))
        f.startTimeControl = startTime.GetEditControl(True)
        f.endTimeControl = endTime.GetEditControl(True)
        f.pnlTimeOptions.Controls.Add(f.startTimeControl)
        f.pnlTimeOptions.Controls.Add(f.endTimeControl)
        ' The unit-aware controls take the places of the plain txtStart and txtEnd boxes.
        f.startTimeControl.Location = f.txtStart.Location
        f.endTimeControl.Location = f.txtEnd.Location
        ' Calling the handler directly makes the panel reflect the initial checkbox state before
        ' the form opens.
        f.chkUseInterval_CheckedChanged(Nothing, Nothing)
        f.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", True), allowTimeDependence, Nothing)

        If UIState.ShowForm(f, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, f.cboNS)
            _UseInterval = f.chkUseInterval.Checked

            ' Start and end times are stored even when the interval is unchecked, so they are kept
            ' for later edits.
            Dim newStartTime As New ValueWithUnit(QuantityType.Time)
            Dim newEndTime As New ValueWithUnit(QuantityType.Time)
            newStartTime.UpdateFromControl(f.startTimeControl, False)
            newEndTime.UpdateFromControl(f.endTimeControl, False)
            Me._StartTime.Component = New LoadComponentFormula(newStartTime.UserValue, newStartTime.Unit)
            Me._EndTime.Component = New LoadComponentFormula(newEndTime.UserValue, newEndTime.Unit)


            ' The temperature is rebuilt from the first load control, the one supplied by
            ' SetLoadComponents.
            ScalarValue = New LoadScalar(QuantityType.Temperature, f.LoadControls(0), Nothing)

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The graph is limited to the active window, which runs from 0 to +infinity without an
    ''' interval.
    ''' </summary>
    Public Overrides Sub ShowGraph()
        ScalarValue.ShowGraph(Me, DefaultName, StartTimeNative, EndTimeNative)
    End Sub


    ''' <summary>
    ''' Bit flags combined with Or; the editor combo and the error check both use this set.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    Overrides Sub Render(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean)

        ' Draws nothing unless the property is active and time lies in the window. Hidden nodes
        ' are skipped. Values are in user units to match the UnitString label, and they are drawn
        ' at display coordinates while the formula is evaluated at the load position.
        If isActive AndAlso time >= StartTimeNative And time <= EndTimeNative Then
            Dim coords As New List(Of Vector3)
            Dim temperatures As New List(Of Double)
            For Each nodeAndPose In NodesAndPositionsToUse(model, model.DisplayCache.Poses)
                If model.NodeVisible(nodeAndPose.NodeId) Then
                    coords.Add(model.NodeCoordinatesDisplay(nodeAndPose.NodeId).ToVector3)
                    temperatures.Add(ScalarValue.Component.UserValue(time, nodeAndPose.Position))
                End If
            Next
            SlimDXCommon.VertexBufferTemperatures(Display, slimDXDevice, coords, temperatures, ScalarValue.UnitString).RenderWithTexture(SlimDXResources.GetInstance.Texture_Font, True, 0, -1, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With initial conditions, only ThermalTransient3D under the Internal or CCX solver is valid.
    ''' Otherwise each solver has its own list, and any other solver is invalid.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType, initialConditions As Boolean) As Boolean
        If initialConditions Then
            Select Case solver
                Case SolverType.Internal
                    Return analysisType = AnalysisTypeType.ThermalTransient3D
                Case SolverType.CCX
                    Return analysisType = AnalysisTypeType.ThermalTransient3D
                Case Else
                    Return False
            End Select
        End If
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D Or analysisType = AnalysisTypeType.DCCurrent3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D Or analysisType = AnalysisTypeType.DCCurrent3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Rebuilds only the temperature scalar, converting its value when convertValues is True; the
    ''' interval times are left unchanged.
    ''' </summary>
    Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Unlike ChangeUnits, this updates all three scalars, including the interval times.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
        _StartTime.UpdateUnitSystem(system)
        _EndTime.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Returns the stored scalar itself; ManagerTreeNode reads its component through this function.
    ''' </summary>
    Function TemperatureLoad() As LoadScalar
        Return ScalarValue
    End Function

    ''' <summary>
    ''' Creates empty scalars for the temperature and both interval bounds.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
        _StartTime = New LoadScalar
        _EndTime = New LoadScalar
    End Sub

    ''' <summary>
    ''' Exposes the three scalars under fixed names, each tagged with its quantity type.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim lc As New LoadComponentsByName()
        lc.AddScalar(ScalarValue, QuantityType.Temperature, "value")
        lc.AddScalar(_StartTime, QuantityType.Time, "starttime")
        lc.AddScalar(_EndTime, QuantityType.Time, "endtime")
        Return lc
    End Function

End Class
