' Defines a displacement constraint on the nodes of a named selection: a dimensionless direction
' vector, which may vary with position, and a distance scalar, which may vary with time. The two
' ApplyRotated methods add one translation per node to a RotatedConstraintCombiner, using the
' direction that DirectionAtNode evaluates at that node. EditUI and ChangeUnits replace both
' values and set ViewChanges.Manager, and ManagerTreeNode clears it after rebuilding the tree node
' and running its checks. ValidityAnalysisType and ValidityNonZero decide which solver and
' analysis pairs accept the constraint, and which of those accept a non-zero distance.
Imports CommonCode.Utilities
Imports System.Xml

''' <summary>
''' Holds the selection through its base class and keeps the constraint as two separately editable
''' values, so a direction can be set per axis while the distance carries its own time dependence.
''' </summary>
Friend Class spDisplacement
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Distance moved along the direction, stored as a QuantityType.First quantity; it is the only
    ''' value checked against zero for analysis types that forbid non-zero displacement.
    ''' </summary>
    Private ScalarValue As LoadScalar
    ''' <summary>
    ''' Constrained direction, dimensionless, with one component per axis; its length is not
    ''' checked, only whether it is zero.
    ''' </summary>
    Private VectorValue As LoadVector
    ''' <summary>
    ''' ANDed with the caller's flag and SolverAllowsTimeDependence in both EditUI and
    ''' ManagerTreeNode, so clearing it turns off time dependence in editing and in checking
    ''' together.
    ''' </summary>
    Const CanAllowTimeDependence As Boolean = True
    Const AllowPositionDependence As Boolean = True

#Region "constructors"
    ''' <summary>
    ''' Starts the direction along X as (1, 0, 0); the distance is not set here.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.VectorValue = New LoadVector(QuantityType.Dimensionless, 1, 0, 0)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads the selection name from the "selection" attribute of the current XML node, the same
    ''' attribute WriteLimlFile writes, and resolves it by name in the collection.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selectionName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selectionName)
    End Sub

    ''' <summary>
    ''' Copies the three direction components into a dimensionless vector and wraps the distance as
    ''' a First quantity.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal direction As VectorDouble, ByVal value As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.ScalarValue = New LoadScalar(QuantityType.First, value)
        Me.VectorValue = New LoadVector(QuantityType.Dimensionless, direction.X, direction.Y, direction.Z)
        Me.NamedSelection = namedSelection
    End Sub
#End Region

    ''' <summary>
    ''' Builds a blank instance with no selection and no configurations, then gives it DeepCopy
    ''' results of both values instead of the original references.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim spe As New spDisplacement(Nothing, CType(Nothing, IConfigurationCollection))
        spe.ViewChanges = ViewChanges
        spe.ScalarValue = ScalarValue.DeepCopy
        spe.VectorValue = VectorValue.DeepCopy
        Return spe
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "displacement"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "displacement"
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the direction depends on position and the selection is set, and
    ''' either a selected face belongs to a shell element, or a selected element is a shell whose
    ''' pose offset has a non-zero Z. Because of the ElseIf, a selection that matches Faces never
    ''' gets the element test.
    ''' </summary>
    Public Function PositionDependenceAllowed(ByVal model As ModelData) As Boolean
        If Me.VectorValue.DependsOnPosition AndAlso Me.NamedSelection IsNot Nothing Then
            If Me.NamedSelection.MatchesType(SelectionType.Faces) Then
                For Each face In Me.NamedSelection.FacesOrdered
                    If model.Element(face.ElemID).IsShell Then Return False
                Next
            ElseIf Me.NamedSelection.MatchesType(SelectionType.Elements) Then
                For Each elementId As Integer In Me.NamedSelection
                    If model.Element(elementId).IsShell AndAlso model.DisplayCache.Pose(elementId).OffsetUVW.Z <> 0 Then Return False
                Next
            End If
        End If
        Return True
    End Function

    Public Overrides Sub ApplyRotatedConstraint(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal displacements As GlobalVector, ByVal reactions As GlobalVector, ByVal poses As List(Of ElementPose), ByVal timeTableIndex As Integer)
        ' When this check fails, nothing is added to the combiner, and ManagerTreeNode reports the
        ' same condition as a fatal error.
        If PositionDependenceAllowed(model) Then
            Dim value As Double
            ' A time-dependent distance is passed as 1.0 together with timeTableIndex. A constant
            ' distance is passed as its timeless native value.
            If ScalarValue.Component.DependsOnTime Then
                value = 1.0
            Else
                value = ScalarValue.NativeValueTimeless()
            End If
            For Each node In NodesAppliedTo(model)
                target.AddTranslation(node, DirectionAtNode(model.Mesh, node), value, timeTableIndex)
            Next
        End If
    End Sub

    Public Overrides Sub ApplyRotatedConstraintsAtTime(ByVal model As ModelData, ByVal target As RotatedConstraintCombiner, ByVal time As Double, ByVal poses As List(Of ElementPose))
        If PositionDependenceAllowed(model) Then
            For Each node In NodesAppliedTo(model)
                ' Evaluates the distance at the given time for every node and always passes table
                ' index 0, so each call gives a snapshot at one time.
                target.AddTranslation(node, DirectionAtNode(model.Mesh, node), ScalarValue.NativeValueAtTime(time), 0)
            Next
        End If
    End Sub

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' Time dependence is offered only when the caller, the class constant and the solver all
        ' allow it; for example, the Internal solver never offers it.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence And SolverAllowsTimeDependence(solver)
        Dim frm As New frmSelectionPropertyEditor
        frm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, AllowedSelectionTypes, Me.DefaultName, True)
        frm.SetVectorAxesOptions(Me.VectorValue.EffectiveAxis, "Constrained direction")
        Dim cs As New List(Of ILoadComponentEditor)
        ' The vector's controls come first and the distance control is appended after them, so
        ' index 3 is the distance only if the vector supplies exactly three controls; both cs(3)
        ' and frm.LoadControls(3) rely on this order.
        cs.AddRange(Me.VectorValue.UiEditControls(False, True, False))
        cs.Add(Me.ScalarValue.UiEditControls(allowTimeDependence, "displacement", False)(0))
        frm.SetLoadComponents(cs, allowTimeDependence)
        ' Disables the distance field when the distance is a valid constant-zero formula and this
        ' analysis and solver pair does not accept a non-zero distance, which keeps the user from
        ' entering a value that would be rejected.
        If HideInputField(ic, analysisType, solver, Me.ScalarValue.Component) Then
            DirectCast(cs(3), Control).Enabled = False
        End If
        ' Only OK changes anything. The selection is updated in place from the combo box, and both
        ' values are rebuilt from the form's controls.
        If UIState.ShowForm(frm) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
            Me.VectorValue = New LoadVector(QuantityType.Dimensionless, frm.LoadControls)
            Me.ScalarValue = New LoadScalar(QuantityType.First, frm.LoadControls(3))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when all conditions hold: not an initial condition, non-zero distance not allowed,
    ''' constant uniform zero, of formula type, and no formula error. For example, Mystran with
    ''' Eigen3D and a formula "0" gives True, while Mystran with Static3D gives False because
    ''' ValidityNonZero accepts it.
    ''' </summary>
    Public Shared Function HideInputField(ByVal isInitialCondition As Boolean, ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType, ByVal loadComponent As ILoadComponent) As Boolean
        If Not isInitialCondition AndAlso Not ValidityNonZero(analysisType, solver) AndAlso loadComponent.IsConstantUniform AndAlso _
         loadComponent.NativeValue() = 0 AndAlso TypeOf loadComponent Is LoadComponentFormula AndAlso String.IsNullOrEmpty(DirectCast(loadComponent, LoadComponentFormula).ErrorMessage()) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        ' Builds a suffix such as " <Y>" for a direction fixed to one axis. Otherwise it lists
        ' each axis's formula short string, with ", " after every axis except Z.
        Dim description As String = " <"
        Select Case VectorValue.EffectiveAxis
            Case AxisType.X : description &= "X"
            Case AxisType.Y : description &= "Y"
            Case AxisType.Z : description &= "Z"
            Case AxisType.None
                For Each axis_ In CommonCode.AllAxes
                    Dim mag = Me.VectorValue(axis_)
                    Dim asLcf = TryCast(mag, LoadComponentFormula)
                    If asLcf IsNot Nothing Then
                        description &= asLcf.ShortStringForManager
                    End If
                    If axis_ <> AxisType.Z Then description &= ", "
                Next
        End Select
        Dim lc = Me.ScalarValue.Component
        ' A constant uniform zero distance adds nothing. The non-short-circuit And evaluates
        ' NativeValue even for a component that is not constant.
        If Not (lc.IsConstantUniform() And lc.NativeValue = 0) Then
            Dim lcf = TryCast(lc, LoadComponentFormula)
            If lcf IsNot Nothing Then
                description &= " " & lcf.ShortStringForManager
            Else
                Dim lcts = TryCast(lc, LoadComponentTimeList)
                ' A time-list distance is marked with a symbol instead of its values.
                If lcts IsNot Nothing Then description &= " 𐌎"
            End If
        End If

        description &= ">"
        Dim node As New ManagerCustomTreeNode(Me.DisplayName & description, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Displacement)
        SelectionPropertyHelper.ShowSuppressState(node, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then node.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        ' Validity checks run only when the constraint is not suppressed, so a suppressed
        ' constraint shows no errors.
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, node, AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions))
            Dim atd = allowTimeDependence And CanAllowTimeDependence And SolverAllowsTimeDependence(model.Solver)
            SelectionPropertyHelper.ComponentErrorCheck(node, atd, True, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), Me.VectorValue, Nothing, Me.ScalarValue)
            If model.Is2D AndAlso Me.VectorValue.NativeZtimeless() <> 0 Then
                node.ReportError("The Z component must be zero with a 2D analysis type.", ErrorSeverity.Fatal)
            End If
            ' Rejects a non-zero distance unless the container holds initial conditions or
            ' ValidityNonZero accepts the pair. For example, Internal with DynResp3D passes
            ' ValidityAnalysisType but fails here.
            If Me.ScalarValue.NativeValueTimeless() <> 0 AndAlso Not container.ContainsInitialConditions AndAlso Not ValidityNonZero(model.AnalysisType, model.Solver) Then
                node.ReportError("Displacement distance must be zero with this analysis type and solver.", ErrorSeverity.Fatal)
            End If
            ' A position-dependent direction is evaluated at every applied node and stops at the
            ' first zero, so at most one node is reported. A constant direction is checked once on
            ' its timeless components.
            If Me.VectorValue.DependsOnPosition Then
                For Each nodeId In NodesAppliedTo(model)
                    If Me.DirectionAtNode(model.Mesh, nodeId).Magnitude = 0 Then
                        node.ReportError("Direction vector is zero at node " & nodeId.ToString & ".", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
            ElseIf Me.VectorValue.NativeXtimeless = 0 And Me.VectorValue.NativeYtimeless = 0 And Me.VectorValue.NativeZtimeless = 0 Then
                node.ReportError("Direction vector is zero.", ErrorSeverity.Fatal)
            End If
            SelectionPropertyHelper.NonRampedErrorCheck(node, model, Me.ScalarValue.Component, FromV4or5)
            ' The offset error takes precedence. Because of the ElseIf, a selection that triggers
            ' it never also gets the position-dependence error.
            If model.Solver = SolverType.Internal AndAlso spElementOffset.SelectionHasOffsets(model, Me.NamedSelection, model.DisplayCache.Poses) Then
                node.ReportError(CommonUtilities.Capitalize(Me.DefaultName) & " is not allowed on offset shell or beam elements or faces with the internal solver. Apply it to nodes instead.", ErrorSeverity.Fatal)
            ElseIf Not PositionDependenceAllowed(model) Then
                node.ReportError(CommonUtilities.Capitalize(Me.DefaultName) & " as a function of position is not allowed on shell faces or offset shell elements. Use a node or element selection instead.", ErrorSeverity.Fatal)
            End If
            ' Warns when the distance at time 0 is non-zero for Radioss nonlinear dynamic
            ' response.
            If model.Solver = SolverType.Radioss AndAlso model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D AndAlso ScalarValue.NativeValueAtTime(0) <> 0 Then
                node.ReportError("Displacement is not zero at time = 0. The initial condition for displacement will be zero regardless.", ErrorSeverity.Warning)
            End If
            CheckCcxBeamDisplacement(node, Me.NamedSelection, Me.ScalarValue, model)
        End If
        ' Clearing the Manager flag after the rebuild pairs with EditUI and ChangeUnits, which set
        ' it.
        If Me.ManagerNodeExpanded Then node.Expand()
        Me.ViewChanges.Manager = False
        Return node
    End Function

    ''' <summary>
    ''' Warns only for CCX with a non-default distance and a selection. Element selections are not
    ''' scanned; a selection matching both Nodes and Faces runs both scans, and the warning is
    ''' reported at most once.
    ''' </summary>
    Public Shared Sub CheckCcxBeamDisplacement(ByVal treeNode As ManagerCustomTreeNode, ByVal namedSelection As INamedSelection, ByVal displacement As LoadScalar, ByVal model As ModelData)
        If model.Solver = SolverType.CCX AndAlso Not displacement.Component.IsDefault AndAlso namedSelection IsNot Nothing Then
            Dim warn = False
            If namedSelection.MatchesType(SelectionType.Nodes) Then
                Dim countBeamNodes As Integer = 0
                For Each nodeId As Integer In namedSelection
                    countBeamNodes += 1
                    ' The counter increases before the test, so up to 1000 nodes are checked and
                    ' the loop ends at the 1001st. A beam beyond that point goes unreported.
                    If countBeamNodes > 1000 Then Exit For ' Avoid lag
                    ' One connected beam element is enough, and both loops end as soon as warn is
                    ' set.
                    For Each elementId In model.Mesh.ElementsConnectedToNode(nodeId)
                        If model.Element(elementId).IsBeam Then
                            warn = True
                            Exit For
                        End If
                    Next
                    If warn Then Exit For
                Next
            End If
            If namedSelection.MatchesType(SelectionType.Faces) Then
                Dim countBeamElements As Integer = 0
                For Each face In namedSelection.FacesOrdered
                    countBeamElements += 1
                    ' Same cap as the node scan, but at 10000 faces.
                    If countBeamElements > 10000 Then Exit For ' Avoid lag
                    If model.Element(face.ElemID).IsBeam Then
                        warn = True
                        Exit For
                    End If
                Next
            End If
            If warn Then treeNode.ReportError("Non-zero displacement constraints on beam elements with the CCX solver cause incorrect stress in some cases.", ErrorSeverity.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Writes a "displacement" element whose "selection" attribute the XPath constructor reads
    ''' back; the values are written by the shared common writer.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' A flag combination: RotatableVertexBuffer tests the selection against it, and ErrorCheck and
    ''' the combo box use it to validate and filter selections.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    ''' <summary>
    ''' Evaluates each direction component at the node's mesh coordinates. For a
    ''' position-independent vector this gives the same constant direction at every node.
    ''' </summary>
    Private Function DirectionAtNode(ByVal mesh As MeshClass, ByVal nodeId As Integer) As VectorDouble
        Return New VectorDouble(Me.VectorValue(AxisType.X).NativeValue(mesh.Coordinates(nodeId)), _
         Me.VectorValue(AxisType.Y).NativeValue(mesh.Coordinates(nodeId)), Me.VectorValue(AxisType.Z).NativeValue(mesh.Coordinates(nodeId)))
    End Function


    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        ' Returns Nothing rather than an empty list when there is no selection or its type is not
        ' allowed.
        If Me.NamedSelection Is Nothing OrElse Not Me.NamedSelection.MatchesType(AllowedSelectionTypes) Then Return Nothing
        Dim nodeIds = Me.NodesAppliedTo(model)
        Dim numEntities As Integer
        Dim i As Integer
        Dim initialCoordinates = SlimDXCommon.MakeArrowHead(False)
        Dim initialNumEntities = initialCoordinates.Length
        For i = 0 To initialNumEntities - 1
            ' Scales the arrowhead template to screen size before any rotation, so every arrow
            ' starts from the same scaled shape.
            Display.ScaleSymbolToScreen(initialCoordinates(i).position, 2.0F)
        Next
        Dim isConstantDirection As Boolean = Not Me.VectorValue.DependsOnPosition
        Dim rotationMatrix As SlimDX.Matrix
        ' For a constant direction, the rotation for the negated direction is applied once to the
        ' template instead of once per node.
        If isConstantDirection Then
            'Do the precalculations here.
            Dim direction As VectorDouble = Me.VectorValue.NativeTimeless()
            rotationMatrix = SlimDXCommon.RotationMatrix(-1 * direction.ToVector3)
            For i = 0 To initialNumEntities - 1
                initialCoordinates(i).position = SlimDX.Vector3.TransformCoordinate(initialCoordinates(i).position, rotationMatrix)
                initialCoordinates(i).normal = SlimDX.Vector3.TransformNormal(initialCoordinates(i).normal, rotationMatrix)
            Next
        End If
        ' Counts the visible nodes first so the vertex array has exactly the right size. With n
        ' template vertices and four visible nodes, it holds 4n entries, and the second arrow
        ' fills n to 2n-1. With no visible nodes, the bound -1 gives an empty array.
        numEntities = 0
        For Each nodeId As Integer In nodeIds
            If model.NodeVisible(nodeId) Then numEntities += initialNumEntities
        Next
        Dim c(numEntities - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim arrayIndex As Integer = 0
        For Each nodeId As Integer In nodeIds
            If model.NodeVisible(nodeId) Then
                'Copy the base shape to the positions in the vertex buffer.
                Array.Copy(initialCoordinates, 0, c, arrayIndex, initialNumEntities)
                arrayIndex += initialNumEntities
                ' For a position-dependent direction, only the slice just copied for this node is
                ' rotated.
                If Not isConstantDirection Then
                    Dim direction = DirectionAtNode(model.Mesh, nodeId)
                    rotationMatrix = SlimDXCommon.RotationMatrix(-1 * direction.ToVector3)
                    For i = arrayIndex - initialNumEntities To arrayIndex - 1
                        c(i).position = SlimDX.Vector3.TransformCoordinate(c(i).position, rotationMatrix)
                        c(i).normal = SlimDX.Vector3.TransformNormal(c(i).normal, rotationMatrix)
                    Next
                End If
                ' Translation comes last, after rotation, so the arrow turns about its own origin
                ' before moving to the node's display position.
                For i = arrayIndex - initialNumEntities To arrayIndex - 1
                    c(i).position += model.NodeCoordinatesDisplay(nodeId).ToVector3
                Next
            End If
        Next
        Return {New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, c, False)}
    End Function

    ''' <summary>
    ''' Every node-based step (applying constraints, checking zero directions and drawing arrows)
    ''' resolves its nodes through this one call.
    ''' </summary>
    Public Function NodesAppliedTo(ByVal model As ModelData) As IEnumerable(Of Integer)
        Return model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
    End Function

    ''' <summary>
    ''' With initial conditions, the result is decided in the first Select and never falls through.
    ''' Internal also needs UIState.InitialDisplacement. Without them, each solver has its own list.
    ''' For example, Radioss accepts only NonlinearDynResp3D, and an unlisted solver gets False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType, ByVal initialConditions As Boolean) As Boolean
        If initialConditions Then
            Select Case solver
                Case SolverType.Internal
                    Return (analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D) AndAlso UIState.InitialDisplacement
                Case SolverType.CCX
                    Return analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                Case Else
                    Return False
            End Select
        End If
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen3D Or _
                 analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or _
                  analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Internal and Mystran are excluded, so time dependence is never offered for them.
    ''' </summary>
    Private Shared Function SolverAllowsTimeDependence(ByVal solver As SolverType) As Boolean
        Return solver = SolverType.CCX Or solver = SolverType.Radioss Or solver = SolverType.CodeAster
    End Function

    ''' <summary>
    ''' A subset of the pairs ValidityAnalysisType accepts without initial conditions. For example,
    ''' Internal with Eigen3D is valid but must have a zero distance.
    ''' </summary>
    Public Shared Function ValidityNonZero(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or _
                 analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds both values in the new system, converting their numbers when convertValues is set,
    ''' and marks the tree node for rebuild.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.VectorValue = New LoadVector(Me.VectorValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Updates both values in place and does not set the Manager flag, unlike ChangeUnits.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
        Me.VectorValue.UpdateUnitSystem(system)
    End Sub

    Public Overrides Sub ShowGraph()
        ' Plots the distance from time 0 with no upper limit.
        ScalarValue.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity)
    End Sub

    Public ReadOnly Property DistanceLoadScalar() As LoadScalar
        Get
            Return Me.ScalarValue
        End Get
    End Property

    ''' <summary>
    ''' Supplies default-constructed values for both fields.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        Me.ScalarValue = New LoadScalar()
        Me.VectorValue = New LoadVector()
    End Sub

    ''' <summary>
    ''' Registers the distance under "value" and the direction as XYZ components, using the same
    ''' quantity types the constructors use.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim c = New LoadComponentsByName
        c.AddScalar(Me.ScalarValue, QuantityType.First, "value")
        c.AddVector(Me.VectorValue, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.Xyz)
        Return c
    End Function

End Class
