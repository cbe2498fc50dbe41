''' <summary>
''' Defines a velocity condition on a named selection of nodes, faces or elements, built from a
''' direction (VectorValue, which may vary with position) and a magnitude (ScalarValue, which may
''' vary with position or time). The editor dialog, LIML serialisation, unit changes and the manager
''' tree node all read or replace these two fields. NodesAppliedTo turns the selection into node
''' ids, and DirectionAtNode evaluates the direction at one node. PositionDependenceAllowed gates
''' both solver application methods and raises a fatal error in the tree. The ViewChanges.Manager
''' flag is raised whenever the values change and cleared once the tree node has been rebuilt, and
''' LoadableDummy implements ILoadable with empty members.
''' </summary>
Friend Class spVelocity
    Inherits SelectionPropertyBaseWithNamedSelection

    'The velocity is given by the VectorValue multiplied component-wise by the scalar ScalarValue.

    Public Sub New(namedSelection As INamedSelection, configurations As IConfigurationCollection)
        'Normal constructor
        MyBase.New(configurations)
        ' The default direction is the dimensionless unit X vector, so a new velocity points along
        ' +X until it is edited.
        VectorValue = New LoadVector(QuantityType.Dimensionless, 1.0, 0.0, 0.0)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Only the selection name is read from the element's "selection" attribute, and it is resolved
    ''' against the existing collection by name.
    ''' </summary>
    Public Sub New(xpiter As Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        'Read from LIML file
        MyBase.New(configurations)

        'Get name of named selection
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy is built with Nothing arguments and then receives the view-change state and
        ' deep copies of both values, so editing the copy does not alter this instance's scalar or
        ' vector.
        Dim sp As New spVelocity(Nothing, Nothing)
        sp.ViewChanges = ViewChanges
        sp.ScalarValue = ScalarValue.DeepCopy
        sp.VectorValue = VectorValue.DeepCopy
        Return sp
    End Function

    ''' <summary>
    ''' Both this name and TypeName evaluate to "velocity". TypeName is the LIML element name
    ''' written by WriteLimlFile.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "velocity"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "velocity"
        End Get
    End Property

    ''' <summary>
    ''' Returns True unless the direction depends on position and a selection is set. With a face
    ''' selection, any face whose element is a shell makes it False; with an element selection, only
    ''' shells with a nonzero Z offset do. Node selections always pass.
    ''' </summary>
    Public Function PositionDependenceAllowed(model As ModelData) As Boolean
        If VectorValue.DependsOnPosition AndAlso NamedSelection IsNot Nothing Then
            'Node positions are only meaningful on selections if all the shells are midsurface.
            If NamedSelection.MatchesType(SelectionType.Faces) Then
                'All the shells must be midsurface.
                For Each face As AFace In NamedSelection.FacesOrdered
                    If model.Element(face.ElemID).IsShell Then
                        'Is shell.
                        Return False
                    End If
                Next
            ElseIf NamedSelection.MatchesType(SelectionType.Elements) Then
                'All the shells must be midsurface.
                For Each elemId As Integer In NamedSelection
                    Dim element As ElementWrapper = model.Element(elemId)
                    ' Unlike the face case, an unoffset shell is accepted here. For example, a
                    ' shell whose pose offset Z is 0.0 passes, while one with 0.5 fails.
                    If element.IsShell AndAlso model.DisplayCache.Pose(elemId).OffsetUVW.Z <> 0.0 Then
                        'Is offset shell.
                        Return False
                    End If
                Next
            End If
        End If
        Return True
    End Function

    Public Sub ApplyRotatedVelocity(model As ModelData, target As RotatedConstraintCombiner)
        ' When position dependence is not allowed, no node receives a translation at all, rather
        ' than a partial set.
        If PositionDependenceAllowed(model) Then
            For Each node In NodesAppliedTo(model)
                Dim coordinates As VectorDouble = model.Mesh.Coordinates(node)
                ' The direction comes from DirectionAtNode, and the magnitude is the scalar
                ' evaluated at the same node's coordinates, so both can vary across the selection.
                target.AddTranslation(node, DirectionAtNode(model.Mesh, node), ScalarValue.Component.NativeValue(coordinates), 0)
            Next
        End If
    End Sub

    Public Sub ApplyRotatedVelocityAtTime(model As ModelData, target As RotatedConstraintCombiner, time As Double)
        If PositionDependenceAllowed(model) Then
            For Each node In NodesAppliedTo(model)
                Dim coordinates As VectorDouble = model.Mesh.Coordinates(node)
                ' Same as ApplyRotatedVelocity, but the scalar is also evaluated at the given
                ' time.
                target.AddTranslation(node, DirectionAtNode(model.Mesh, node), ScalarValue.Component.NativeValue(time, coordinates), 0)
            Next
        End If
    End Sub


    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim alwaysAllowTimeDependenceInRadioss As Boolean = True
        ' Because the local flag is always True, time dependence survives only if the caller
        ' allowed it and the solver is CCX or Radioss. For example, True with the Internal solver
        ' gives False.
        allowTimeDependence = allowTimeDependence And alwaysAllowTimeDependenceInRadioss And (solver = SolverType.CCX Or solver = SolverType.Radioss)
        'Create the form.
        Dim frm As New frmSelectionPropertyEditor
        frm.Text = DefaultName

        'Populate named selections.
        namedSelections.PopulateComboBox(frm.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)

        'Set the constrained direction axes drop-down.
        frm.SetVectorAxesOptions(VectorValue.EffectiveAxis, "Constrained direction")

        'Set components editors.
        Dim loadControls As New List(Of ILoadComponentEditor)
        loadControls.AddRange(VectorValue.UiEditControls(False, True, False))
        ' Only the first editor returned for the scalar is used. It is appended after the vector
        ' editors, so it follows them in the list.
        loadControls.Add(ScalarValue.UiEditControls(allowTimeDependence, "velocity", True)(0))
        frm.SetLoadComponents(loadControls, allowTimeDependence, Nothing)

        'Show the form.
        If CommonCode.UIState.ShowForm(frm, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, frm.cboNS)
            ' On OK the previous values are replaced by new ones built from the dialog's editors,
            ' not updated in place.
            VectorValue = New LoadVector(QuantityType.Dimensionless, frm.LoadControls)
            ' Index 3 is read as the scalar editor, which depends on the three vector editors
            ' being added first in the list built above.
            ScalarValue = New LoadScalar(QuantityType.Velocity, frm.LoadControls(3), Nothing)
            Return True
        End If
        Return False
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim alwaysAllowTimeDependenceInRadioss As Boolean = True

        'Make the tree node.
        Dim description As String = " <"  'The node text will be DisplayName + description.

        'Add X, Y, Z if appropriate.
        Dim axis As AxisType = VectorValue.EffectiveAxis
        ' A single effective axis is shown as its letter. Otherwise each formula component is
        ' listed, with ", " after X and Y so that constants leave empty slots.
        Select Case axis
            Case AxisType.X : description &= "X"
            Case AxisType.Y : description &= "Y"
            Case AxisType.Z : description &= "Z"
            Case AxisType.None
                For Each axis1 As AxisType In CommonCode.AllAxes
                    Dim f As ILoadComponent = VectorValue(axis1)
                    'Only display the formulas. (Don't display constants, e.g. "0", because this might confuse people into thinking that is the actual value, when really the actual value is 0 mm/ms or m/s.)
                    If TypeOf f Is LoadComponentFormula Then
                        description &= CType(f, LoadComponentFormula).ShortStringForManager
                    End If
                    If axis1 <> AxisType.Z Then
                        description &= ", "
                    End If
                Next
        End Select

        'Add formula icon if appropriate.
        Dim lc As ILoadComponent = ScalarValue.Component
        ' Nothing is appended when the magnitude is a uniform constant of 0. A formula adds its
        ' short text, and a time list adds a symbol.
        If Not (lc.IsConstantUniform And lc.NativeValue = 0) Then
            If TypeOf lc Is LoadComponentFormula Then
                description &= " " & CType(lc, LoadComponentFormula).ShortStringForManager
            ElseIf TypeOf lc Is LoadComponentTimeList Then
                description &= " 𐌎"
            End If
        End If

        description &= ">"
        ' The display name plus the bracketed description becomes the node text. The operations
        ' object carries the container and model so that tree actions can act on this property.
        Dim n As New ManagerCustomTreeNode(DisplayName & description, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Velocities, "")
        SelectionPropertyHelper.ShowSuppressState(n, SuppressedSomehow(container))

        'Make named selection subnode.
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            n.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        'Error checking.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, n, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), Nothing)

            'Warn if is acting on node attached to a beam/truss/shell element.
            If model.Solver = SolverType.CCX Then
                Dim isClamped As Boolean = False
                For Each nodeId As Integer In Me.NodesAppliedTo(model)
                    For Each ElemIdx As Integer In model.Mesh.ElementsConnectedToNode(nodeId)
                        ' The element shape is checked first. Line elements count unless their
                        ' material is a spring/damper/gap, and flat elements always count. One
                        ' match is enough, since the flag never resets.
                        If ElementWrapper.IsLine(model.Mesh.Element(ElemIdx).Shape) Or ElementWrapper.IsFlat(model.Mesh.Element(ElemIdx).Shape) Then
                            Dim elem As ElementWrapper = model.Element(ElemIdx)
                            'Beam/truss or shell
                            If elem.IsLine AndAlso Not elem.MaterialNeverNone.IsSpring6DofSpringDamperGap Then 'Beam or truss
                                isClamped = True
                            End If
                            If elem.IsFlat Then 'Shell
                                isClamped = True
                            End If
                        End If
                    Next
                Next
                If isClamped Then
                    n.ReportError(CommonUtilities.Capitalize(DefaultName) & " may not work correctly on nodes belonging to beam, truss, or shell elements with the CCX solver.", ErrorSeverity.Warning)
                End If
            End If

            ' Mirrors the time-dependence rule used in EditUI, but takes the solver from the
            ' model.
            Dim timeDependenceAllowed As Boolean = allowTimeDependence And alwaysAllowTimeDependenceInRadioss And (model.Solver = SolverType.CCX Or model.Solver = SolverType.Radioss)
            SelectionPropertyHelper.ComponentErrorCheck(n, timeDependenceAllowed, True, ValidityAnalysisType(model.AnalysisType, model.Solver, container.ContainsInitialConditions), VectorValue, Nothing, ScalarValue, Nothing)
            If VectorValue.DependsOnPosition Then
                'Test for zero direction vector.
                For Each nodeId In NodesAppliedTo(model)
                    ' Only the first node with a zero direction is reported. For example, a
                    ' direction formula of (x, 0, 0) gives zero magnitude at a node with x = 0.
                    If DirectionAtNode(model.Mesh, nodeId).Magnitude = 0 Then
                        n.ReportError("Direction vector is zero at node " & nodeId.ToString & ".", ErrorSeverity.Fatal)
                        Exit For
                    End If
                Next
            ElseIf VectorValue.NativeXtimeless = 0 And VectorValue.NativeYtimeless = 0 And VectorValue.NativeZtimeless = 0 Then
                n.ReportError("Direction vector is zero.", ErrorSeverity.Fatal)
            End If

            ' This message also appears when an offset shell in an element selection fails
            ' PositionDependenceAllowed.
            If Not PositionDependenceAllowed(model) Then
                n.ReportError(CommonUtilities.Capitalize(DefaultName) & " as a function of position is not allowed on shell faces. Use a node or element selection instead.", ErrorSeverity.Fatal)
            End If

            If model.AnalysisType = AnalysisTypeType.DynResp3D AndAlso model.ModalResponse Then
                n.ReportError("Initial " & DefaultName & " is not allowed with mode superposition.", ErrorSeverity.Fatal)
            End If

        End If

        'Restore expansion state.
        If ManagerNodeExpanded Then n.Expand()

        ' The flag is cleared here because the tree now reflects the current values. EditUI and
        ' ChangeUnits set it again.
        ViewChanges.Manager = False
        Return n
    End Function

    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        'Start node.
        Writer.WriteStartElement(TypeName)

        'Write named selection.
        Writer.WriteAttributeString("selection", "", NsName)

        'Write the common stuff.
        WriteLimlFileCommon(Writer)

        'Close node.
        Writer.WriteEndElement()
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Bit flags combined with Or. The same mask filters the combo box, drives error checking,
        ' and decides whether arrows are drawn.
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    Private Function DirectionAtNode(mesh As MeshClass, nodeId As Integer) As VectorDouble
        ' Each axis component is evaluated separately at the node's mesh coordinates, so
        ' position-dependent formulas can give a different direction at every node.
        Return New VectorDouble(VectorValue(AxisType.X).NativeValue(mesh.Coordinates(nodeId)), VectorValue(AxisType.Y).NativeValue(mesh.Coordinates(nodeId)), VectorValue(AxisType.Z).NativeValue(mesh.Coordinates(nodeId)))
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        'Return if named selection is missing.
        If NamedSelection Is Nothing OrElse Not NamedSelection.MatchesType(AllowedSelectionTypes) Then Return Nothing

        Dim nodes As IEnumerable(Of Integer) = NodesAppliedTo(model)

        'Make vertices.
        Dim vertices() As SlimDXCommon.VertexPositionNormalColor2 = SlimDXCommon.MakeArrowHead(True)
        Dim verticesCount As Integer = vertices.Length
        Dim iLast As Integer = verticesCount - 1

        'Scale to screen.
        Dim i As Integer
        For i = 0 To iLast
            Display.ScaleSymbolToScreen(vertices(i).position, 2)
        Next

        'Apply fixed, unrotated direction vector to template.
        Dim isConstant As Boolean = Not VectorValue.DependsOnPosition
        Dim m As SlimDX.Matrix
        If isConstant Then
            Dim direction As VectorDouble = VectorValue.NativeTimeless
            ' The negated direction is passed to build the rotation, and the same convention is
            ' used in the per-node branch below.
            m = SlimDXCommon.RotationMatrix(-direction.ToVector3)
            For i = 0 To iLast
                vertices(i).position = SlimDX.Vector3.TransformCoordinate(vertices(i).position, m)
                vertices(i).normal = SlimDX.Vector3.TransformNormal(vertices(i).normal, m)
            Next
        End If

        'Count number of vertices.
        Dim count As Integer = 0
        ' The first pass counts visible nodes so the output array can be sized exactly. For
        ' example, 3 visible nodes and a template of N vertices give 3N points.
        For Each nodeIndex In nodes
            If model.NodeVisible(nodeIndex) Then
                count += verticesCount
            End If
        Next

        'Make an array of vertices.
        Dim points(count - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim j As Integer = 0
        For Each nodeIndex In nodes
            If model.NodeVisible(nodeIndex) Then
                ' Node k's copy occupies positions kN to kN+N-1, which is the range both loops
                ' below walk using j after it has been advanced.
                Array.Copy(vertices, 0, points, j, verticesCount)
                j += verticesCount
                If Not isConstant Then
                    'Direction depends on position.
                    Dim direction As VectorDouble = DirectionAtNode(model.Mesh, nodeIndex)
                    m = SlimDXCommon.RotationMatrix(-direction.ToVector3)
                    For i = (j - verticesCount) To (j - 1)
                        points(i).position = SlimDX.Vector3.TransformCoordinate(points(i).position, m)
                        points(i).normal = SlimDX.Vector3.TransformNormal(points(i).normal, m)
                    Next
                End If
                'Move to coordinate.
                For i = (j - verticesCount) To (j - 1)
                    ' Display coordinates are used, so the arrows follow the displayed node
                    ' positions.
                    points(i).position += model.NodeCoordinatesDisplay(nodeIndex).ToVector3
                Next
            End If
        Next

        'Return the array.
        Return {New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, points, False)}
    End Function

    Public Function NodesAppliedTo(model As ModelData) As IEnumerable(Of Integer)
        ' The node set is resolved from the model's selection collection each time, so it tracks
        ' the current selection contents.
        Return model.NamedSelections.NodesInSelection(model, True, NamedSelection)
    End Function

    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType, initialConditions As Boolean) As Boolean
        ' With initial conditions, CCX accepts nonlinear or linear 3D dynamic response and Radioss
        ' only nonlinear. Otherwise only Radioss with nonlinear dynamic response is valid; for
        ' example, CCX without initial conditions gives False.
        If initialConditions Then
            Select Case solver
                Case SolverType.Internal : Return False
                Case SolverType.CCX : Return analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.DynResp3D
                Case SolverType.Radioss : Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                Case Else : Return False
            End Select
        Else
            Select Case solver
                Case SolverType.Internal, SolverType.CCX : Return False
                Case SolverType.Radioss : Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                Case Else : Return False
            End Select
        End If
    End Function

    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ' Both values are rebuilt through constructors that take the new unit system and the
        ' conversion flag, and the manager is then marked for refresh.
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        ' The existing objects are updated in place rather than replaced, unlike ChangeUnits.
        ScalarValue.UpdateUnitSystem(system)
        VectorValue.UpdateUnitSystem(system)
    End Sub

    Public Overrides Sub ShowGraph()
        ' The scalar is graphed from 0 up to positive infinity.
        ScalarValue.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity)
    End Sub

    Private ScalarValue As LoadScalar
    Private VectorValue As LoadVector
    Protected Overrides Sub InstantiateValues()
        ' Gives both values empty defaults through the overridden hook.
        ScalarValue = New LoadScalar()
        VectorValue = New LoadVector()
    End Sub

    Public ReadOnly Property DistanceLoadScalar As LoadScalar
        Get
            ' Exposes the magnitude object itself, not a copy.
            Return ScalarValue
        End Get
    End Property

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim components As New LoadComponentsByName()
        ' The scalar is registered under "value" as a velocity, and the vector as dimensionless
        ' XYZ components.
        components.AddScalar(ScalarValue, QuantityType.Velocity, "value")
        components.AddVector(VectorValue, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.Xyz)
        Return components
    End Function

    Const CanAllowTimeDependence As Boolean = True

    Const AllowPositionDependence As Boolean = True
End Class

''' <summary>
''' Every ILoadable member has an empty body, so calls through this class apply nothing.
''' </summary>
Friend Class LoadableDummy
    Implements ILoadable
    Public Sub ApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double) Implements ILoadable.ApplyLoad
    End Sub

    Public Sub ApplyStiffnessMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
    End Sub
    Public Sub ApplyMassMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
    End Sub

    Public Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform
    End Sub

    Public Sub ApplyDampingMatrix(matrixReal As ElementMatrix, matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix

    End Sub
End Class
