''' <summary>
''' Prescribes a rotation at each node of a selection, with a direction vector giving the axis and a
''' scalar giving the angle. The angle may vary with time, but only for the CCX, Radioss and
''' CodeAster solvers. During solve assembly, ApplyRotatedConstraint or
''' ApplyRotatedConstraintsAtTime passes each node's axis and angle to a RotatedConstraintCombiner.
''' The manager tree entry checks the settings against the model, including rotational degrees of
''' freedom at every node, and the display draws a symbol turned to the axis at each visible node.
''' Node, face and element selections are accepted and reduced to their nodes for both the solve and
''' the drawing.
''' </summary>
Class spNodeRotation
    Inherits SelectionPropertyBaseWithNamedSelection
#Region "basic methods"
    ''' <summary>
    ''' Defaults the axis to +X as a dimensionless vector; this constructor does not set the angle.
    ''' </summary>
    Sub New(namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.VectorValue = New LoadVector(QuantityType.Dimensionless, 1, 0, 0)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Restores the selection from the name stored in the "selection" attribute by WriteLimlFile.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)

        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(ns)
    End Sub
    ''' <summary>
    ''' Builds a complete rotation from an explicit axis and angle.
    ''' </summary>
    Sub New(namedSelection As INamedSelection, direction As VectorDouble, angle As Double, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.ScalarValue = New LoadScalar(QuantityType.Angle, angle)
        Me.VectorValue = New LoadVector(QuantityType.Dimensionless, direction.X, direction.Y, direction.Z)
        Me.NamedSelection = namedSelection
    End Sub
#End Region

#Region "perform operations"
    ''' <summary>
    ''' Rotation angle with quantity type Angle; it may be constant or time-dependent.
    ''' </summary>
    Private ScalarValue As LoadScalar
    ''' <summary>
    ''' Axis as a dimensionless vector; a zero vector is reported as a fatal error in
    ''' ManagerTreeNode.
    ''' </summary>
    Private VectorValue As LoadVector
    ''' <summary>
    ''' Time dependence is permitted here, but EditUI and ManagerTreeNode also require one of three
    ''' solvers.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True, AllowPositionDependence As Boolean = False
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy starts with no selection or configurations and deep copies both the angle and
        ' the axis.
        Return (New spNodeRotation(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy,
            .VectorValue = Me.VectorValue.DeepCopy})
    End Function
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "node rotation"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "noderotation"
        End Get
    End Property
    Public Overrides Sub ApplyRotatedConstraint(model As ModelData, target As RotatedConstraintCombiner,
         displacements As GlobalVector, reactions As GlobalVector, poses As List(Of ElementPose), timeTableIndex As Integer)
        Dim magnitude As Double
            ' A time-dependent angle is passed as a unit magnitude together with timeTableIndex
            ' instead of a value at one moment; a constant angle is passed as its own value.
            If Me.ScalarValue.Component.DependsOnTime Then
                magnitude = 1
            Else
                magnitude = Me.ScalarValue.NativeValueTimeless
            End If
        ' Every node in the selection gets the same axis and magnitude.
        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
            target.AddRotation(nd, Me.VectorValue.NativeTimeless, magnitude, timeTableIndex)
        Next
    End Sub
    Public Overrides Sub ApplyRotatedConstraintsAtTime(model As ModelData, target As RotatedConstraintCombiner, time As Double, poses As List(Of ElementPose))
        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
            ' The angle is evaluated at the requested time and table index 0 is passed, so the
            ' value handed over is already the one for that time.
            target.AddRotation(nd, Me.VectorValue.NativeTimeless, Me.ScalarValue.NativeValueAtTime(time), 0)
        Next
    End Sub
    ''' <summary>
    ''' Returns False at the first node without rotational degrees of freedom; an empty selection
    ''' yields True.
    ''' </summary>
    Private Function HasRotationalDof(model As ModelData) As Boolean
        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
            If Not CommonUtilities.HasRotationalDof(model, nd) Then Return False
        Next
        Return True
    End Function
#End Region

#Region "display"
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection,
            maxNodeId As Integer,
            solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        ' Time dependence needs the caller's permission, the class constant, and CCX, Radioss or
        ' CodeAster. Any other solver gets a constant-only angle editor.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence And (solver = SolverType.CCX Or solver = SolverType.Radioss Or
            solver = SolverType.CodeAster)
        Dim res As Boolean
        Dim editor As New frmSelectionPropertyEditor
        With editor
            .Text = Me.DefaultName
            namedSelections.PopulateComboBox(.cboNS, Me.NamedSelection, spNodeRotation.AllowedSelectionTypes, Me.DefaultName)
            ' Offers the vector's current effective axis as the starting choice.
            .SetVectorAxesOptions(Me.VectorValue.EffectiveAxis, "Constrained axis")
            Dim ctrls As New List(Of ILoadComponentEditor)
            ' The vector's controls come first, which puts the angle control at index 3, where the
            ' code below reads it.
            ctrls.AddRange(Me.VectorValue.UiEditControls(False, False, False))
            ctrls.Add(Me.ScalarValue.UiEditControls(allowTimeDependence, "angle")(0))
            .SetLoadComponents(ctrls, allowTimeDependence)

            'Change control back to not editing
            If spDisplacement.HideInputField(ic, analysisType, solver, Me.ScalarValue.Component) Then
                ' When spDisplacement.HideInputField reports so, the angle control is disabled so
                ' its value cannot be edited.
                DirectCast(ctrls.Item(3), Control).Enabled = False
            End If

            ' Changes apply only after OK; cancelling returns False and leaves the property
            ' unchanged.
            If CommonCode.UIState.ShowForm(editor) = DialogResult.OK Then
                Me.ViewChanges.Manager = True

                SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, .cboNS)
                ' The vector is rebuilt from the whole control list and the angle from index 3.
                Me.VectorValue = New LoadVector(QuantityType.Dimensionless, .LoadControls)
                Me.ScalarValue = New LoadScalar(QuantityType.Angle, .LoadControls(3))
                res = True
            End If
        End With
        Return res
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean,
            namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
        Dim s As String
        ' When the vector lies on an axis, the label starts with "<" and the axis name; otherwise
        ' s starts as Nothing, which concatenates as an empty string.
        If Me.VectorValue.EffectiveAxis <> AxisType.None Then s = " <" & CommonCode.AxisName(Me.VectorValue.EffectiveAxis)
        Dim fv As ILoadComponent = Me.ScalarValue.Component()
        ' A constant zero angle adds nothing, a formula adds its short text, and a time list adds
        ' a marker. For example, a formula angle on an axis gives the display name, "<", the axis
        ' name, the formula text and ">".
        If Not (fv.IsConstantUniform And fv.NativeValue = 0) Then
            If TypeOf fv Is LoadComponentFormula Then
                s = s & " " & DirectCast(fv, LoadComponentFormula).ShortStringForManager
            ElseIf TypeOf fv Is LoadComponentTimeList Then
                s = s & " 𐌎"
            End If
        End If
        ' The label always ends with ">", even when no axis name was added.
        s = s & ">"
        Dim t As New ManagerCustomTreeNode(Me.DisplayName & s, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 60)
        SelectionPropertyHelper.ShowSuppressState(t, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then t.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, t, spNodeRotation.AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ' Applies the same three-solver rule as EditUI, so the check matches what the editor
            ' allowed.
            allowTimeDependence = allowTimeDependence And CanAllowTimeDependence And (model.Solver = SolverType.CCX Or model.Solver = SolverType.Radioss Or
                model.Solver = SolverType.CodeAster)
            SelectionPropertyHelper.ComponentErrorCheck(t, allowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver),
                Me.VectorValue, Nothing, Me.ScalarValue, Nothing)
            ' In 2D the axis may have only a Z component; any X or Y part is a fatal error.
            If model.Is2D AndAlso (Me.VectorValue.NativeXtimeless <> 0 Or Me.VectorValue.NativeYtimeless <> 0) Then t.ReportError(
                "X and Y components must be zero with a 2D analysis type.", ErrorSeverity.Fatal)
            ' A nonzero angle is fatal unless the collection holds initial conditions or
            ' spDisplacement.ValidityNonZero accepts nonzero values for this analysis type and
            ' solver.
            If Me.ScalarValue.NativeValueTimeless <> 0 AndAlso Not container.ContainsInitialConditions AndAlso Not spDisplacement.ValidityNonZero(
                    model.AnalysisType, model.Solver) Then t.ReportError(
                "Rotation angle must be zero with this analysis type.", ErrorSeverity.Fatal)


            ' Checks every node of the selection; a single node without rotational DOFs is enough
            ' to fail.
            If Not HasRotationalDof(model) Then t.ReportError(
                "No rotational DOFs. Every node that " & DefaultName & " is applied to must be " _
                    & "part of a beam or shell element or otherwise have rotational DOFs.", ErrorSeverity.Fatal)
            If Me.VectorValue.NativeXtimeless = 0 And Me.VectorValue.NativeYtimeless = 0 And Me.VectorValue.NativeZtimeless = 0 Then
                t.ReportError("Direction vector is zero.", ErrorSeverity.Fatal)
            End If
            ' For Radioss nonlinear dynamic runs, a nonzero angle at time 0 is only a warning.
            If model.Solver = SolverType.Radioss AndAlso model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D AndAlso
                   Me.ScalarValue.NativeValueAtTime(0) <> 0 Then t.ReportError(
               "Angle is not zero at time = 0. The initial condition for rotation will be zero regardless.", ErrorSeverity.Warning)
            ' Reuses the shared non-ramped check and, from spMoment, the beam boundary-condition
            ' check on the selected nodes.
            SelectionPropertyHelper.NonRampedErrorCheck(t, model, Me.ScalarValue.Component, Me.FromV4or5, False)
            spMoment.NonAxisAlignedBeamBCBugCheck(model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection), model, t)
        End If
        If Me.ManagerNodeExpanded Then t.Expand()
        ' Cleared after rebuilding, pairing with the flag set in EditUI and ChangeUnits.
        Me.ViewChanges.Manager = False
        Return t
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' Stores the selection by name, which the XML constructor reads back.
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Faces and elements are accepted as well as nodes. They are reduced to nodes with
        ' ToNodeSelection when drawn and with NodesInSelection when applied.
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData,
        slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)
        ' Returns Nothing when there is no selection or its type is not allowed, so no symbol is
        ' drawn.
        If Me.NamedSelection IsNot Nothing AndAlso Me.NamedSelection.MatchesType(AllowedSelectionTypes) Then
            Return {VertexBufferTriangles(Display, model, slimDXDevice)}
        Else
            Return Nothing
        End If
    End Function
    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData,
        slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        ' One template symbol is built, scaled and rotated once, then copied to each visible node.
        Dim VertexBufferTemp As SlimDXCommon.VertexPositionNormalColor2() = SlimDXCommon.MakeRotationConstraintSymbol()
        'scale to screen
        Dim VerticesPerSymbol As Integer = VertexBufferTemp.Length
        For i As Integer = 0 To VerticesPerSymbol - 1
            ' Scales each template vertex to screen size using factor 2.
            Display.ScaleSymbolToScreen(VertexBufferTemp(i).position, 2)
        Next

        'calculate direction cosine matrix
        Dim dcm As SlimDX.Matrix = SlimDXCommon.RotationMatrix(-Me.VectorValue.NativeTimeless.ToVector3)
        For i As Integer = 0 To VerticesPerSymbol - 1
            VertexBufferTemp(i).position = SlimDX.Vector3.TransformCoordinate(VertexBufferTemp(i).position, dcm)
            VertexBufferTemp(i).normal = SlimDX.Vector3.TransformNormal(VertexBufferTemp(i).normal, dcm)
        Next

        'make permanent vertex array.
        Dim nVertices As Integer = 0
        ' Visible nodes are counted first so the buffer is sized exactly; with none the array is
        ' empty.
        For Each nd As Integer In NamedSelection.ToNodeSelection(Model)
            If Model.NodeVisible(nd) Then nVertices = nVertices + VerticesPerSymbol

        Next
        Dim VertexBuffer(nVertices - 1) As SlimDXCommon.VertexPositionNormalColor2
        'fix positions
        Dim VertexNumber As Integer = 0
        For Each nd As Integer In NamedSelection.ToNodeSelection(Model)
            If Model.NodeVisible(nd) Then
                'copy VertexBufferTemp values to VertexBuffer
                Array.Copy(VertexBufferTemp, 0, VertexBuffer, VertexNumber, VerticesPerSymbol)
                VertexNumber += VerticesPerSymbol
                'offset each triangle added (overwrites)
                For i As Integer = VertexNumber - VerticesPerSymbol To VertexNumber - 1
                    VertexBuffer(i).position += Model.NodeCoordinatesDisplay(nd).ToVector3
                Next i
            End If
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, VertexBuffer, False)
    End Function
    ''' <summary>
    ''' Per solver. In the shared Internal/CCX branch, Nonlinear3D is accepted only for CCX:
    ''' Internal with Nonlinear3D gives False, while CCX with it gives True. Unlisted solvers give
    ''' False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return (analysisType = AnalysisTypeType.MinCode) Or
                    (analysisType = AnalysisTypeType.Static3D) Or
                    (analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX) Or
                    (analysisType = AnalysisTypeType.Eigen3D) Or
                    (analysisType = AnalysisTypeType.DynResp2D) Or
                    (analysisType = AnalysisTypeType.DynResp3D) Or
                    (analysisType = AnalysisTypeType.NonlinearDynResp3D) Or
                    (analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.Radioss
                Return (analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case SolverType.Mystran
                Return (analysisType = AnalysisTypeType.Static3D) Or
                    (analysisType = AnalysisTypeType.Eigen3D) Or
                    (analysisType = AnalysisTypeType.Buckling3D)
            Case SolverType.CodeAster
                Return (analysisType = AnalysisTypeType.Nonlinear3D)
            Case Else
                Return False
        End Select
    End Function
    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ' Both values are rebuilt in the new unit system and the manager is flagged;
        ' UpdateUnitSystem below updates them in place without the flag.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.VectorValue = New LoadVector(Me.VectorValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
        Me.VectorValue.UpdateUnitSystem(system)
    End Sub
    Public Overrides Sub ShowGraph()
        ' Plots the angle from time 0 onward.
        Me.ScalarValue.ShowGraph(Me, Me.DefaultName, 0.0, Double.PositiveInfinity)
    End Sub
    Public ReadOnly Property AngleLoadScalar As LoadScalar
        Get
            Return Me.ScalarValue
        End Get
    End Property
    Protected Overrides Sub InstantiateValues()
        Me.ScalarValue = New LoadScalar
        Me.VectorValue = New LoadVector
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim b As New LoadComponentsByName
        ' Exposes the angle as "value" and the axis as its X, Y and Z components.
        b.AddScalar(Me.ScalarValue, QuantityType.Angle, "value")
        b.AddVector(Me.VectorValue, QuantityType.Dimensionless, LoadComponentsByName.CoordinateType.Xyz)
        Return b
    End Function
#End Region
End Class
