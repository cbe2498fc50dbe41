' Defines a fixed support that holds every translation and rotation DOF on a named selection of
' nodes, faces or elements. ConstrainedDofs is the shared core: it turns the selection into a set
' of node and DOF pairs. ApplyRotatedConstraint passes those pairs to the constraint combiner as
' unit-axis translations and rotations, and RotatableVertexBuffer draws them as arrow and rotation
' symbols. The XML constructor reads the same "selection" attribute that WriteLimlFile writes.
' ViewChanges.Manager is set when a selection is loaded or edited, and cleared once
' ManagerTreeNode has rebuilt the tree entry.
Imports System.Windows.Forms.MecwayUITreeNode
Friend Class spFixedSupport
    Inherits SelectionPropertyBaseWithNamedSelection

    'Members specific to this type:

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Rebuilds a saved support from the "selection" attribute written by WriteLimlFile, looking
    ''' the selection up by name, and marks the manager view as changed so the next ManagerTreeNode
    ''' call reflects it.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsname = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(nsname)
        Me.ViewChanges.Manager = True
    End Sub

    'Padding members:
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' Selection and configurations are passed as Nothing, and the support has no values of its
        ' own (see InstantiateValues), so ViewChanges is the only state set here.
        Dim newsp As New spFixedSupport(Nothing, Nothing)
        newsp.ViewChanges = Me.ViewChanges
        Return newsp
    End Function

    'Members specific to this type:

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim node = New ManagerCustomTreeNode(Me.DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 38, "")
        SelectionPropertyHelper.ShowSuppressState(node, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            node.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        ' Validation runs only for an active support; a suppressed one still gets its tree node
        ' and selection child but reports no errors.
        If Not Me.SuppressedSomehow(container) Then

            SelectionPropertyHelper.ErrorCheck(model, node, Me.AllowedSelectionTypes(), Me.NamedSelection, Me.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)

            ' Check selection contains only things with rotational DOFs.
            Dim selectedNodes = model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
            ' The loop exits at the first node lacking rotational DOFs, so the fatal error is
            ' reported once rather than once per node.
            For Each selectedNode As Integer In selectedNodes
                If Not Me.NodeHasAllDofs(model, selectedNode) Then
                    node.ReportError("Some nodes do not have all rotational DOFs. Fixed support can only be applied to:" & vbNewLine & vbNewLine & "beam nodes," & vbNewLine & "nodes of 6 DOF springs with rotational stiffness," & vbNewLine & "node-surface coupling reference nodes," & vbNewLine & "faces, or" & vbNewLine & "elements.", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next

            spMoment.NonAxisAlignedBeamBCBugCheck(model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection), model, node)
        End If


        ' Restores the user's expand state, then clears the change flag that the XML constructor
        ' and EditUI set.
        If Me.ManagerNodeExpanded Then node.Expand()
        Me.ViewChanges.Manager = False
        Return node
    End Function
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "fixed support"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "fixed"
        End Get
    End Property
    ''' <summary>
    ''' Opens the selection editor with no load components, since a fixed support has no values. On
    ''' OK the chosen selection replaces the current one and True is returned; Cancel leaves the
    ''' support untouched and returns False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean

        Dim frm As New frmSelectionPropertyEditor
        frm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, Me.AllowedSelectionTypes, Me.DefaultName, True, False)
        frm.SetLoadComponents(Nothing, allowTimeDependence, Nothing)

        If UIState.ShowForm(frm, True) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes the element name "fixed" with the selection name, the counterpart of the XML
    ''' constructor, followed by the base class's common data.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
        Writer.WriteStartElement(spFixedSupport.TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ApplyRotatedConstraint(
                    ByVal model As ModelData,
                    ByVal target As RotatedConstraintCombiner,
                    ByVal displacements As GlobalVector,
                    ByVal reactions As GlobalVector,
                    ByVal poses As List(Of ElementPose),
                    ByVal timeTableIndex As Integer)
        ' Each node and DOF pair becomes one constraint along a global unit axis: displacements
        ' through AddTranslation, rotations through AddRotation. A pair with any other DOF matches
        ' no case and adds nothing. A 3D beam node therefore adds six constraints, three
        ' translations and three rotations.
        For Each node In Me.ConstrainedDofs(model)
            Select Case node.Dof
                Case PointLoad.PointLoadType.DisplX
                    target.AddTranslation(node.NodeId, VectorDouble.UnitAxis(AxisType.X), Nothing, timeTableIndex)
                Case PointLoad.PointLoadType.DisplY
                    target.AddTranslation(node.NodeId, VectorDouble.UnitAxis(AxisType.Y), Nothing, timeTableIndex)
                Case PointLoad.PointLoadType.DisplZ
                    target.AddTranslation(node.NodeId, VectorDouble.UnitAxis(AxisType.Z), Nothing, timeTableIndex)
                Case PointLoad.PointLoadType.RotX
                    target.AddRotation(node.NodeId, VectorDouble.UnitAxis(AxisType.X), Nothing, timeTableIndex)
                Case PointLoad.PointLoadType.RotY
                    target.AddRotation(node.NodeId, VectorDouble.UnitAxis(AxisType.Y), Nothing, timeTableIndex)
                Case PointLoad.PointLoadType.RotZ
                    target.AddRotation(node.NodeId, VectorDouble.UnitAxis(AxisType.Z), Nothing, timeTableIndex)
            End Select
        Next
    End Sub
    Public Overrides Sub ApplyRotatedConstraintsAtTime(
                    ByVal model As ModelData,
                    ByVal target As RotatedConstraintCombiner,
                    ByVal time As Double,
                    ByVal poses As List(Of ElementPose))
        ' The support holds the same DOFs at every time, so the call delegates with time-table
        ' index 0 and no displacement or reaction vectors.
        Me.ApplyRotatedConstraint(model, target, Nothing, Nothing, poses, 0)
    End Sub
    ''' <summary>
    ''' The dictionary serves as a set whose keys are unique, so a node shared by several selected
    ''' faces or elements contributes each DOF once; the stored 0 has no meaning. A missing
    ''' selection yields no pairs.
    ''' </summary>
    Private Function ConstrainedDofs(ByVal model As ModelData) As IEnumerable(Of NodeAndDof)
        Dim [set] As New Dictionary(Of NodeAndDof, Integer)
        If Me.NamedSelection IsNot Nothing Then
            ' For a node selection, only nodes that pass NodeHasAllDofs are constrained. A 2D
            ' model gets the in-plane DOFs DisplX, DisplY and RotZ, and a 3D model adds DisplZ,
            ' RotX and RotY. So a 3D beam node gives six pairs, while a node on solids only gives
            ' none.
            If Me.NamedSelection.MatchesType(SelectionType.Nodes) Then

                For Each nodeId As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                    If Me.NodeHasAllDofs(model, nodeId) Then
                        [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.DisplX)) = 0
                        [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.DisplY)) = 0
                        [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.RotZ)) = 0
                        If model.Is3D Then
                            [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.DisplZ)) = 0
                            [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.RotX)) = 0
                            [set](New NodeAndDof(nodeId, PointLoad.PointLoadType.RotY)) = 0
                        End If
                    End If
                Next

            ElseIf Me.NamedSelection.MatchesType(SelectionType.Faces) Then

                For Each face In model.NamedSelections.FacesInSelection(Me.NamedSelection)

                    Dim element = model.Element(face.ElemID)
                    ' For faces, each face node receives every DOF that element.Dofs(True) returns
                    ' for its element, so the constraint follows the element's own DOF set rather
                    ' than a fixed list of six.
                    Dim dofs = element.Dofs(True)

                    For node As Integer = 1 To element.NumFaceNodes(face.FaceID)
                        For Each dof In dofs
                            ' FaceAnyNode maps the face-local node number to the element-local
                            ' one, and the element's indexer turns that into the node ID used as
                            ' the key.
                            [set](New NodeAndDof(element(element.FaceAnyNode(node, face.FaceID)), dof)) = 0
                        Next
                    Next

                Next

            ElseIf Me.NamedSelection.MatchesType(SelectionType.Elements) Then
                For Each elemid As Integer In Me.NamedSelection

                    Dim element = model.Element(elemid)
                    Dim dofs = element.Dofs(True)

                    For nodeNum As Integer = 1 To element.Etype
                        For Each dof In dofs
                            [set](New NodeAndDof(element(nodeNum), dof)) = 0
                        Next
                    Next
                Next
            End If
        End If
        Return [set].Keys
    End Function

    ''' <summary>
    ''' True when any element at the node is a beam or a six-DOF spring with rotations, or when the
    ''' node is a node-surface reference node. A node with no connected elements can pass only
    ''' through that last test.
    ''' </summary>
    Private Function NodeHasAllDofs(ByVal model As ModelData, ByVal nodeId As Integer) As Boolean
        NodeHasAllDofs = False
        For Each elementId In model.ElementsConnectedToNode(nodeId)
            NodeHasAllDofs = NodeHasAllDofs OrElse model.Element(elementId).IsBeam OrElse model.Element(elementId).IsSixDofSpringWithRotations
        Next
        NodeHasAllDofs = NodeHasAllDofs OrElse CommonUtilities.IsNodeSurfaceReferenceNode(model, nodeId)
    End Function

    ''' <summary>
    ''' The flags are combined with Or, so MatchesType accepts any of the three kinds.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)

        ' No selection, or a selection of another kind, gives Nothing instead of a buffer.
        If Me.NamedSelection Is Nothing OrElse Not Me.NamedSelection.MatchesType(spFixedSupport.AllowedSelectionTypes) Then Return Nothing

        'Get basic symbols

        Dim symbols(6)() As SlimDXCommon.VertexPositionNormalColor2
        ' Builds six symbols indexed 1 to 6, leaving index 0 empty. For axis id, slot id*2-1 holds
        ' the translation arrowhead and slot id*2 the rotation symbol, so slots 1 and 2 are X, 3
        ' and 4 are Y, and 5 and 6 are Z, matching the Select below. Each symbol is scaled to
        ' screen size with factor 1.5 before being turned.
        For id As Integer = 1 To 3
            ReDim symbols(id * 2 - 1)(1000)
            ReDim symbols(id * 2)(1000)
            symbols(id * 2 - 1) = SlimDXCommon.MakeArrowHead(False)
            Dim arrowLength = symbols(id * 2 - 1).Length
            symbols(id * 2) = SlimDXCommon.MakeRotationConstraintSymbol
            Dim rotationLength = symbols(id * 2).Length

            For i = 0 To arrowLength - 1
                Display.ScaleSymbolToScreen(symbols(id * 2 - 1)(i).position, 1.5F)
            Next
            For i = 0 To rotationLength - 1
                Display.ScaleSymbolToScreen(symbols(id * 2)(i).position, 1.5F)
            Next

            Dim axis As SlimDX.Vector3
            Dim angle As Double
            ' Each axis gets the base shapes turned by its own rotation: a half turn about Y for
            ' id 1, minus a quarter turn about Z for id 2, and a quarter turn about Y for id 3.
            ' Positions go through TransformCoordinate and normals through TransformNormal, so
            ' shading turns with the shape.
            Select Case id
                Case 1
                    axis = New SlimDX.Vector3(0.0F, 1.0F, 0.0F)
                    angle = Math.PI
                Case 2
                    axis = New SlimDX.Vector3(0.0F, 0.0F, 1.0F)
                    angle = -Math.PI / 2
                Case 3
                    axis = New SlimDX.Vector3(0.0F, 1.0F, 0.0F)
                    angle = Math.PI / 2
            End Select

            Dim rotateMatrix = SlimDX.Matrix.RotationAxis(axis, angle)
            For i = 0 To arrowLength - 1
                symbols(id * 2 - 1)(i).position = SlimDX.Vector3.TransformCoordinate(symbols(id * 2 - 1)(i).position, rotateMatrix)
                symbols(id * 2 - 1)(i).normal = SlimDX.Vector3.TransformNormal(symbols(id * 2 - 1)(i).normal, rotateMatrix)
            Next
            For i = 0 To rotationLength - 1
                symbols(id * 2)(i).position = SlimDX.Vector3.TransformCoordinate(symbols(id * 2)(i).position, rotateMatrix)
                symbols(id * 2)(i).normal = SlimDX.Vector3.TransformNormal(symbols(id * 2)(i).normal, rotateMatrix)
            Next

            ReDim Preserve symbols(id * 2 - 1)(arrowLength - 1)
            ReDim Preserve symbols(id * 2)(rotationLength - 1)
        Next

        Dim verts As New List(Of SlimDXCommon.VertexPositionNormalColor2)

        ' Each constrained pair at a visible node adds its axis symbol moved to the node's display
        ' coordinates. A 3D beam node therefore draws three arrowheads and three rotation symbols,
        ' and nodes that are not visible draw nothing.
        For Each node In Me.ConstrainedDofs(model)
            If model.NodeVisible(node.NodeId) Then

                Dim symbol As SlimDXCommon.VertexPositionNormalColor2()
                Select Case node.Dof
                    Case PointLoad.PointLoadType.DisplX
                        symbol = symbols(1)
                    Case PointLoad.PointLoadType.RotX
                        symbol = symbols(2)
                    Case PointLoad.PointLoadType.DisplY
                        symbol = symbols(3)
                    Case PointLoad.PointLoadType.RotY
                        symbol = symbols(4)
                    Case PointLoad.PointLoadType.DisplZ
                        symbol = symbols(5)
                    Case PointLoad.PointLoadType.RotZ
                        symbol = symbols(6)
                    Case Else
                        ' A DOF that is no displacement or rotation (the temperature of a thermal
                        ' model) is not held, as in ApplyRotatedConstraint, so it gets no symbol.
                        Continue For
                End Select

                Dim vect = model.NodeCoordinatesDisplay(node.NodeId)
                Dim pos = vect.ToVector3
                For Each vert In symbol
                    vert.position += pos
                    verts.Add(vert)
                Next

            End If
        Next

        ' All symbols go into one triangle-list buffer, returned as a single-element list.
        Dim vb As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, verts.ToArray, False)

        Return {vb}

    End Function
    ''' <summary>
    ''' Tells which solver and analysis combinations accept a fixed support, and ManagerTreeNode
    ''' passes the result to ErrorCheck. For example, Mystran with Buckling3D gives True, Radioss
    ''' accepts only NonlinearDynResp3D, and any solver not listed gives False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.CCX, SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or _
                    analysisType = AnalysisTypeType.Static3D Or _
                    analysisType = AnalysisTypeType.StaticAxi Or _
                    analysisType = AnalysisTypeType.Eigen3D Or _
                    analysisType = AnalysisTypeType.DynResp2D Or _
                    analysisType = AnalysisTypeType.DynResp3D Or _
                    analysisType = AnalysisTypeType.DynRespAxi Or _
                    analysisType = AnalysisTypeType.NonlinearDynResp3D Or _
                    analysisType = AnalysisTypeType.Buckling3D Or _
                    analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Eigen3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' A fixed support has no quantities, so unit changes and value setup have nothing to act on,
    ''' and ComponentsByName returns an empty collection.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        'no units
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        'no units
    End Sub
    Protected Overrides Sub InstantiateValues()
        'no values
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        'no components
        Return New LoadComponentsByName
    End Function
End Class
