' Represents a rotational inertia attached to one node about a single global axis, X, Y or Z, with
' its value stored as a rotational-inertia scalar. The value reaches the solver as a one-entry
' mass matrix on that node's rotational degree of freedom, or through InertiaTensorDiagonal as one
' component of a diagonal vector. ManagerTreeNode checks that the selection holds exactly one node
' able to carry rotation. The drawing code places a flat blue ring at each visible selected node,
' turned so that it lies perpendicular to the chosen axis. The axis is stored in the LIML file as
' an attribute beside the selection, and EditUI maps it to three radio buttons.
Imports System.Xml
Imports SlimDX.Direct3D9

Friend Class spRotationalInertia
  Inherits SelectionPropertyBaseWithNamedSelection

  Private ScalarValue As LoadScalar
  ''' <summary>
  ''' Defaults to X. It is set in EditUI or from the axis attribute, and it is written back by
  ''' WriteLimlFile.
  ''' </summary>
  Private Axis As AxisType = AxisType.X

  Private Const CanAllowTimeDependence As Boolean = False
  Private Const AllowPositionDependence As Boolean = False

  Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
    MyBase.New(configurations)
    Me.NamedSelection = namedSelection
  End Sub

  ''' <summary>
  ''' Reads the selection and axis attributes. The axis text is parsed by CommonUtilities.ValAxis,
  ''' so it must accept the CStr form that WriteLimlFile writes.
  ''' </summary>
  Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection,
                 ByVal configurations As IConfigurationCollection)
    MyBase.New(configurations)
    Dim sSelection As String
    sSelection = xpiter.Current.GetAttribute("selection", "")
    NamedSelection = namedSelections.GetByName(sSelection)
    Axis = CommonUtilities.ValAxis(xpiter.Current.GetAttribute("axis", ""))
  End Sub

  Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
    Dim newNewSel As New spRotationalInertia(Nothing, Nothing)
    ' Unlike the Rayleigh damping copy, this one also carries over ViewChanges along with the
    ' value and the axis.
    newNewSel.ViewChanges = ViewChanges
    newNewSel.ScalarValue = ScalarValue.DeepCopy
    newNewSel.Axis = Axis
    Return newNewSel
  End Function

  Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
    Const allowPositionDependence As Boolean = False
    ' The node label appends the value summary to the display name, so the magnitude shows in the
    ' tree.
    Dim node As New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager, New SelectionPropertyOperations(
                                          container, Me, allowTimeDependence, namedSelections, model),
                                          65, "")
    SelectionPropertyHelper.ShowSuppressState(node, SuppressedSomehow(container))
    If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
      node.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
    End If
    If Not SuppressedSomehow(container) Then

      SelectionPropertyHelper.ErrorCheck(model, node, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
      ' Only one component exists, so Nothing is passed in the second component slot.
      SelectionPropertyHelper.ComponentErrorCheck(node, allowTimeDependence And CanAllowTimeDependence, allowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)
      ' Check that the selection is a single node and that it is connected to an element with rotational degrees of freedom.
      If TypeOf NamedSelection Is NodeSelection Then
        ' The nodes are counted by enumerating the selection. selectedNodeId ends as the last node
        ' seen, which is the only node when the count is 1. An empty node selection triggers
        ' neither error below.
        Dim nodeCount As Integer = 0
        Dim selectedNodeId As Integer
        For Each thisId As Integer In NamedSelection
          nodeCount += 1
          selectedNodeId = thisId
        Next
        If nodeCount > 1 Then
          node.ReportError("This rotational inertia is applied to more than one node. A rotational inertia can only be applied to a single node.", ErrorSeverity.Fatal)
        End If
        If nodeCount = 1 Then
          Dim connectedToRotationalElement As Boolean = False
          ' One connected shell, beam or six-DOF spring with rotations is enough. A node-surface
          ' coupling reference node also qualifies even when no such element is connected.
          For Each eid As Integer In model.ElementsConnectedToNode(selectedNodeId)
            If model.Element(eid).IsShell OrElse model.Element(eid).IsBeam OrElse model.Element(eid).IsSixDofSpringWithRotations Then connectedToRotationalElement = True
          Next
          connectedToRotationalElement = connectedToRotationalElement OrElse (CommonUtilities.IsNodeSurfaceReferenceNode(model, selectedNodeId))
          If Not connectedToRotationalElement Then
            node.ReportError("A rotational inertia can only be applied to a node of a beam, shell or 6 DOF spring element with rotational stiffness or a node-surface coupling reference node.", ErrorSeverity.Fatal)
          End If
        End If
      End If
    End If
    If ManagerNodeExpanded Then node.Expand()
    ViewChanges.Manager = False
    Return node
  End Function

  Public Overrides ReadOnly Property DefaultName As String
    Get
      Return DefaultNameShared
    End Get
  End Property

  Public Shared ReadOnly Property DefaultNameShared As String
    Get
      Return "rotational inertia"
    End Get
  End Property

  Public Shared ReadOnly Property TypeName As String
    Get
      Return "rotationalinertia"
    End Get
  End Property

  Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                                   ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType,
                                   ByVal ic As Boolean) As Boolean
    ' Radio buttons one to three stand for X, Y and Z. Cancel returns False with nothing changed;
    ' OK replaces the selection, the value and the axis.
    allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
    Dim ui As New frmSelectionPropertyEditor
    ui.Text = DefaultName
    namedSelections.PopulateComboBox(ui.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
    ui.rdoSubType1.Text = "X"
    ui.rdoSubType2.Text = "Y"
    ui.rdoSubType3.Text = "Z"
    ui.rdoSubType1.Visible = True
    ui.rdoSubType2.Visible = True
    ui.rdoSubType3.Visible = True
    ' An axis other than X, Y or Z leaves every radio button unchecked.
    Select Case Axis
      Case AxisType.X
        ui.rdoSubType1.Checked = True
      Case AxisType.Y
        ui.rdoSubType2.Checked = True
      Case AxisType.Z
        ui.rdoSubType3.Checked = True
    End Select
    ui.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)
    If CommonCode.UIState.ShowForm(ui, True, Nothing) <> DialogResult.OK Then Return False
    ViewChanges.Manager = True
    SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, ui.cboNS)
    ScalarValue = New LoadScalar(QuantityType.RotationalInertia, ui.LoadControls(0), Nothing)
    ' If no button is checked, Axis keeps its previous value.
    If ui.rdoSubType1.Checked Then Axis = AxisType.X
    If ui.rdoSubType2.Checked Then Axis = AxisType.Y
    If ui.rdoSubType3.Checked Then Axis = AxisType.Z
    Return True
  End Function

  Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
    Writer.WriteStartElement(TypeName)            'start
    Writer.WriteAttributeString("selection", "", NsName)
    ' The axis is written through CStr and read back with ValAxis in the XML constructor, so the
    ' two must agree on the format.
    Writer.WriteAttributeString("axis", CStr(Axis))
    WriteLimlFileCommon(Writer)
    Writer.WriteEndElement()          'end
  End Sub

  ' Returns the (diagonal) inertia tensor I.
  Public Function InertiaTensorDiagonal() As VectorDouble
    ' Only the component for Axis is assigned. For example, Axis Z with a value of 3 puts 3 in the
    ' Z slot and leaves the other slots as the new vector holds them.
    Dim I As New VectorDouble
    I(Axis, 0) = ScalarValue.NativeValueTimeless
    Return I
  End Function

  ''' <summary>
  ''' Returns Nothing unless the selection exists, is a node selection and holds exactly one item;
  ''' otherwise it returns that single ordered node.
  ''' </summary>
  Public Function OnlyNodeId() As Integer?
    If NamedSelection Is Nothing Then Return Nothing
    If Not NamedSelection.MatchesType(SelectionType.Nodes) Then Return Nothing
    If NamedSelection.Count <> 1 Then Return Nothing
    Return NamedSelection.NodesOrdered(0)
  End Function

  Public Overrides Sub ApplyMatrices(ByVal model As ModelData, stiffnessMatrix As ILoadable, massMatrix As ILoadable, dampingMatrix As ILoadable, poses As List(Of ElementPose))
    ' Contributes to the mass matrix only, and only when OnlyNodeId finds a single node. A
    ' multi-node selection, already reported as fatal in the tree, adds nothing here.
    If massMatrix Is Nothing Then Return
    Dim id = OnlyNodeId()
    If Not id.HasValue Then Return
    Dim pointLoadType As PointLoad.PointLoadType
    Select Case Axis
      Case AxisType.X
        pointLoadType = PointLoad.PointLoadType.RotX
      Case AxisType.Y
        pointLoadType = PointLoad.PointLoadType.RotY
      Case AxisType.Z
        pointLoadType = PointLoad.PointLoadType.RotZ
      Case Else
        SolverMsg(SolverMsgTypes.Warning, "Invalid axis type")
        Return
    End Select
    ' A 1x1 element matrix on the node's rotational DOF for Axis. For example, Axis Y with a value
    ' of 2 puts 2 on that node's RotY diagonal entry.
    Dim m As New ElementMatrix(1, id.Value, pointLoadType)
    m.ValueByIndex(1, 1) = ScalarValue.NativeValueTimeless
    massMatrix.ApplyMassMatrix(m)
  End Sub

  Public Shared Function AllowedSelectionTypes() As SelectionType
    ' Only node selections may hold a rotational inertia.
    Return SelectionType.Nodes
  End Function

  Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)
    ' Nothing is drawn without a node selection; otherwise a single triangle-list buffer covers
    ' every visible selected node.
    If NamedSelection Is Nothing OrElse Not NamedSelection.MatchesType(SelectionType.Nodes) Then Return Nothing
    Return New VertexBufferWrapper() {VertexBufferTriangles(Display, model, slimDXDevice, time)}
  End Function

  Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, slimDXDevice As Device, time As Double) As VertexBufferWrapper
    Dim VertexIndex As Integer = 0
    Dim index As Integer

    Dim SizeRing As Integer
    Dim numVerts As Integer = 0
    Dim Vertices(200) As SlimDXCommon.VertexPositionNormalColor2
    VertexIndex = 0
    ' Builds one ring into the spare 201-slot array only to learn how many vertices a ring takes,
    ' which is 72.
    SizeRing = MakeRing(Vertices, VertexIndex)

    ' Count how many vertices are needed.
    For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, NamedSelection)
      ' Hidden nodes must be skipped in exactly the same way in both passes, or the ring writes
      ' would run past the array sized from this count.
      If Not Model.NodeVisible(nodeId) Then Continue For
      numVerts += SizeRing
    Next
    ' Sized exactly to the visible total. With no visible node this is an empty array, and the
    ' second loop writes nothing.
    ReDim Vertices(0 To numVerts - 1)
    VertexIndex = 0
    For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, NamedSelection)
      If Not Model.NodeVisible(nodeId) Then Continue For
      ' MakeRing writes at VertexIndex and advances it past the new ring, so the ring just made
      ' spans VertexIndex - SizeRing to VertexIndex - 1.
      SizeRing = MakeRing(Vertices, VertexIndex)
      For index = VertexIndex - SizeRing To VertexIndex - 1
        ' We make the rotational inertia symbol about 1/8 the size of the model.
        Display.ScaleSymbolToScreen(Vertices(index).position, 8)
      Next
      Select Case Axis
        Case AxisType.X
          ' For X, each vertex's X coordinate moves to Z and X is zeroed, putting the ring in the
          ' Y-Z plane, perpendicular to X. The Y case does the same and puts the ring in the X-Z
          ' plane.
          For index = VertexIndex - SizeRing To VertexIndex - 1
            Vertices(index).position.Z = Vertices(index).position.X
            Vertices(index).position.X = 0
            Vertices(index).normal.X = -1.0!
          Next
        Case AxisType.Y
          For index = VertexIndex - SizeRing To VertexIndex - 1
            Vertices(index).position.Z = Vertices(index).position.Y
            Vertices(index).position.Y = 0
            Vertices(index).normal.Y = -1.0!
          Next
        Case AxisType.Z
          For index = VertexIndex - SizeRing To VertexIndex - 1
            ' For Z the ring already lies in the X-Y plane, so only the normal is set.
            Vertices(index).normal.Z = -1.0!
          Next
      End Select
      ' Translate these triangles to the proper location
      For index = VertexIndex - SizeRing To VertexIndex - 1
        ' Translation comes last, after the scaling and turning about the origin, so each ring
        ' ends up centred on its node's displayed position.
        Vertices(index).position += Model.NodeCoordinatesDisplay(nodeId).ToVector3
      Next
    Next
    Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, Vertices, False)
  End Function

  ''' <summary>
  ''' Appends one ring of 24 triangles at VertexIndex, advances VertexIndex, and returns the number
  ''' of vertices added.
  ''' </summary>
  Private Function MakeRing(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
    Dim Temp(24) As SlimDXCommon.VertexPositionNormalColor2
    ' Make a flat ring in the x-y plane, centred on the origin.
    Temp(1).position.X = 1.3!
    Temp(1).position.Y = 0!
    Temp(1).position.Z = 0!
    Temp(2).position.X = 2!
    Temp(2).position.Y = 0!
    Temp(2).position.Z = 0!
    Temp(3).position.X = 1.7320508!
    Temp(3).position.Y = 1.0000001!
    Temp(3).position.Z = 0!
    Temp(4).position.X = 0.9999992!
    Temp(4).position.Y = 1.7320513!
    Temp(4).position.Z = 0!
    Temp(5).position.X = -6.755325E-07!
    Temp(5).position.Y = 2!
    Temp(5).position.Z = 0!
    Temp(6).position.X = -1.0000004!
    Temp(6).position.Y = 1.7320505!
    Temp(6).position.Z = 0!
    Temp(7).position.X = -1.7320509!
    Temp(7).position.Y = 0.99999976!
    Temp(7).position.Z = 0!
    Temp(8).position.X = -2.0!
    Temp(8).position.Y = -4.7699523E-08!
    Temp(8).position.Z = 0!
    Temp(9).position.X = -1.73205!
    Temp(9).position.Y = -1.0000015!
    Temp(9).position.Z = 0!
    Temp(10).position.X = -1.0000004!
    Temp(10).position.Y = -1.7320507!
    Temp(10).position.Z = 0!
    Temp(11).position.X = 1.3272152E-06!
    Temp(11).position.Y = -2!
    Temp(11).position.Z = 0!
    Temp(12).position.X = 0.99999934!
    Temp(12).position.Y = -1.7320513!
    Temp(12).position.Z = 0!
    Temp(13).position.X = 1.7320513!
    Temp(13).position.Y = -0.9999992!
    Temp(13).position.Z = 0!
    Temp(14).position.X = 1.1258333!
    Temp(14).position.Y = -0.6499995!
    Temp(14).position.Z = 0!
    Temp(15).position.X = 1.1258329!
    Temp(15).position.Y = 0.65000004!
    Temp(15).position.Z = 0!
    Temp(16).position.X = 0.6499995!
    Temp(16).position.Y = 1.1258333!
    Temp(16).position.Z = 0!
    Temp(17).position.X = -4.3909608E-07!
    Temp(17).position.Y = 1.3!
    Temp(17).position.Z = 0!
    Temp(18).position.X = -0.6500002!
    Temp(18).position.Y = 1.1258328!
    Temp(18).position.Z = 0!
    Temp(19).position.X = -1.125833!
    Temp(19).position.Y = 0.6499998!
    Temp(19).position.Z = 0!
    Temp(20).position.X = -1.3!
    Temp(20).position.Y = -3.100469E-08!
    Temp(20).position.Z = 0!
    Temp(21).position.X = -1.1258324!
    Temp(21).position.Y = -0.650001!
    Temp(21).position.Z = 0!
    Temp(22).position.X = -0.6500002!
    Temp(22).position.Y = -1.1258329!
    Temp(22).position.Z = 0!
    Temp(23).position.X = 8.6268983E-07!
    Temp(23).position.Y = -1.3!
    Temp(23).position.Z = 0!
    Temp(24).position.X = 0.64999956!
    Temp(24).position.Y = -1.1258333!
    Temp(24).position.Z = 0!

    ' Scale the ring down and colour it.
    For index As Integer = 1 To 24
      ' Shrinks the radii to 2 × 0.7 = 1.4 and 1.3 × 0.7 = 0.91 before VertexBufferTriangles
      ' scales the ring to the screen.
      Temp(index).position.X *= 0.7!
      Temp(index).position.Y *= 0.7!
      Temp(index).color = System.Drawing.Color.Blue.ToArgb
    Next
    ' Each pair of triangles fills the quad between two neighbouring inner points and the matching
    ' outer points, walking once around the ring.
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(19), Temp(7), Temp(8))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(19), Temp(8), Temp(20))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(20), Temp(8), Temp(9))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(20), Temp(9), Temp(21))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(21), Temp(9), Temp(10))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(21), Temp(10), Temp(22))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(22), Temp(10), Temp(11))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(22), Temp(11), Temp(23))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(23), Temp(11), Temp(12))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(23), Temp(12), Temp(24))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(24), Temp(12), Temp(13))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(24), Temp(13), Temp(14))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(14), Temp(13), Temp(2))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(14), Temp(2), Temp(1))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(1), Temp(2), Temp(3))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(1), Temp(3), Temp(15))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(15), Temp(3), Temp(4))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(15), Temp(4), Temp(16))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(16), Temp(4), Temp(5))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(16), Temp(5), Temp(17))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(17), Temp(5), Temp(6))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(17), Temp(6), Temp(18))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(18), Temp(6), Temp(7))
    SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, Temp(18), Temp(7), Temp(19))
    ' Must equal the number of triangles emitted times three, because VertexBufferTriangles steps
    ' back by this count to find the ring it just made.
    Return 24 * 3
  End Function

  ''' <summary>
  ''' Valid for 3D eigen and 2D or 3D dynamic response with the internal solver, only 3D eigen with
  ''' Mystran, and for no other solver.
  ''' </summary>
  Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
    Select Case solver
      Case SolverType.Internal
        Return analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D
      Case SolverType.Mystran
        Return analysisType = AnalysisTypeType.Eigen3D
      Case Else
        Return False
    End Select
  End Function

  Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    ' Rebuilt through LoadScalar's converting constructor, then the manager tree is flagged for
    ' refresh.
    ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
    ViewChanges.Manager = True
  End Sub

  Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    ScalarValue.UpdateUnitSystem(system)
  End Sub

  Protected Overrides Sub InstantiateValues()
    ScalarValue = New LoadScalar
  End Sub

  Public Overrides Function ComponentsByName() As LoadComponentsByName
    Dim components As New LoadComponentsByName
    ' Exposed under the name value, with the same quantity type that EditUI uses.
    components.AddScalar(ScalarValue, QuantityType.RotationalInertia, "value")
    Return components
  End Function

End Class
