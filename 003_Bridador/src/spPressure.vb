''' <summary>
''' Defines a pressure load that acts normal to the faces of a named selection, for both the solver
''' and the editor UI. The magnitude is held in one LoadScalar, which may depend on time and
''' position. ApplyLoads, ApplyLoadsAtTime, the CCX entry points and BeamLoadCorrection all negate
''' it and pass it to a loop over the faces that turns it into nodal forces. ApplyToFaces sends
''' point and line faces through a six-degree-of-freedom force-per-area path that uses the element
''' pose, and sends other faces through a normal-pressure face integral with three forces per node.
''' ManagerTreeNode and ErrorCheck report which combinations of solver, analysis type and face are
''' refused or warned about. WriteLimlFile and the XML constructor share the "selection" attribute,
''' so a saved load can be read back.
''' </summary>
Friend Class spPressure
    Inherits SelectionPropertyBaseWithNamedSelection
    Implements IPressureOrTraction
    Implements IBeamLoadable

    ''' <summary>
    ''' Sole store of the pressure magnitude; it is replaced as a whole by EditUI and ChangeUnits,
    ''' and deep-copied by DeepCopyDerived.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private Const CanAllowTimeDependence As Boolean = True
    ''' <summary>
    ''' True when the load was read from a file with format version 6 or lower (for example, 6 gives
    ''' True and 7 gives False); ErrorCheck uses it only to warn about the changed shell-offset
    ''' behaviour.
    ''' </summary>
    Private FromV1to6 As Boolean = False

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

#Region "ctor"
    ''' <summary>
    ''' Restores the load from XML: the "selection" attribute written by WriteLimlFile is resolved
    ''' by name against the supplied collection, and the format version decides FromV1to6 before
    ''' InitializeValues runs.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection, ByVal fileFormatVersion As Integer)
        MyBase.New(configurations)
        Dim NSName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(NSName)
        If fileFormatVersion <= 6 Then FromV1to6 = True
        InitializeValues()
    End Sub
#End Region

    ''' <summary>
    ''' The result depends only on the solver: CCX, Internal and Mystran accept a pressure that
    ''' varies with position, and Radioss, CodeAster and any other solver do not.
    ''' </summary>
    Private Function AllowPositionDependence(ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Select Case solver
            Case SolverType.CCX, SolverType.Internal
                Return True
            Case SolverType.Mystran
                Return True
            Case SolverType.Radioss, SolverType.CodeAster
                Return False
            Case Else
                Return False
        End Select
    End Function

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal value As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ScalarValue = New LoadScalar(QuantityType.Pressure, value)
        Me.NamedSelection = namedSelection
    End Sub

#Region "Duplicate"
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy is built with no named selection and no configurations; only ViewChanges, a
        ' deep copy of ScalarValue and the version flag are carried over here.
        Return New spPressure(Nothing, Nothing) With {.ViewChanges = ViewChanges, .ScalarValue = ScalarValue.DeepCopy, .FromV1to6 = FromV1to6}
    End Function
#End Region

    ''' <summary>
    ''' Writes a "surfacepressure" element whose selection attribute matches what the XML
    ''' constructor reads; the shared value data goes through WriteLimlFileCommon between the start
    ''' and end tags.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As System.Collections.Generic.List(Of ElementPose))
        ' The sign is flipped, so a positive pressure produces a force opposite to the face normal
        ' that ApplyToFaces multiplies it by.
        ApplyToFaces(model, equations, NamedSelection, displacements, Function(position As VectorDouble) -ScalarValue.Component.NativeValue(position), False, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As System.Collections.Generic.List(Of ElementPose))
        ApplyToFaces(model, equations, NamedSelection, displacements, Function(position As VectorDouble) -ScalarValue.Component.NativeValue(time, position), False, poses)
    End Sub

    ''' <summary>
    ''' Same as ApplyLoadsAtTime, except that positions are not displaced (Nothing) and the forCcx
    ''' flag is passed through to the beam and line force computation.
    ''' </summary>
    Public Sub ApplyLoadsAtTimeForCcx(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal poses As System.Collections.Generic.List(Of ElementPose)) Implements IPressureOrTraction.ApplyLoadsAtTimeForCcx
        ApplyToFaces(model, equations, NamedSelection, Nothing, Function(position As VectorDouble) -ScalarValue.Component.NativeValue(time, position), True, poses)
    End Sub

    ''' <summary>
    ''' Collects the positions at which CCX would evaluate the pressure, by running the real face
    ''' loop against a LoadableDummy with a load function that records each position and returns
    ''' zero. If the value does not depend on position, a single default VectorDouble is returned,
    ''' so the list is never empty.
    ''' </summary>
    Public Function SamplingPointsForCcx(ByVal model As ModelData, ByVal poses As System.Collections.Generic.List(Of ElementPose)) As System.Collections.Generic.List(Of VectorDouble) Implements IPressureOrTraction.SamplingPointsForCcx
        Dim points As New System.Collections.Generic.List(Of VectorDouble)
        If ScalarValue.Component.DependsOnPosition() Then
            ApplyToFaces(model, New LoadableDummy, NamedSelection, Nothing, Function(position As VectorDouble)
                                                                                  points.Add(position)
                                                                                  Return 0
                                                                              End Function, True, poses)
        Else
            points.Add(New VectorDouble)
        End If
        Return points
    End Function

    ''' <summary>
    ''' Each face in the selection is handled on its own, using coordinates deformed by the given
    ''' displacements. Point and line faces (beam ends and shell edges) go through a force-per-area
    ''' load vector that includes the element offset and supports six degrees of freedom per node.
    ''' Other faces are integrated as normal pressure, and the resulting column is spread as X, Y
    ''' and Z forces.
    ''' </summary>
    Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector, ByVal loadFunction As DelegateVectorToDouble, ByVal forCcx As Boolean, ByVal poses As System.Collections.Generic.List(Of ElementPose))
        For Each aface In model.NamedSelections.FacesInSelection(namedSelection)
            Dim elem As ElementWrapper = model.Element(aface.ElemID)
            Dim face As FaceWrapper = elem.Face(aface.FaceID)
            Dim elemPositions() As VectorDouble = elem.DeformedCoordinates(displacements)
            If face.Shape = FaceShapeType.Point Or face.Shape = FaceShapeType.Line2 Or face.Shape = FaceShapeType.Line3 Then
                ' Face 1 of a line element is skipped, so pressure on a beam or truss edge face
                ' contributes nothing here; ErrorCheck reports this case as fatal for the Internal
                ' solver.
                If (elem.IsLine And aface.FaceID = 1) Then Continue For
                Dim pose As ElementPose = poses(aface.ElemID)
                ' The offset is added before the normal is taken, so the normal and the sampled
                ' positions refer to the offset location rather than the nodal line or plane.
                elem.AddOffset(elemPositions, pose)
                Dim normal As VectorDouble = face.NormalApprox(elemPositions)
                ' The scalar pressure is turned into a traction vector by scaling the approximate
                ' face normal; the normal is computed once per face and is not re-evaluated at
                ' each integration point.
                Dim loadVector As Double() = ElementMatrices.LoadVectorForcePerArea(model, elem, aface.FaceID, elemPositions, Function(position As VectorDouble) normal.Times(loadFunction(position)), forCcx, pose)
                ElementMatrices.ApplyLoadVector6Dof(elem, AddressOf equations.ApplyLoad, loadVector)
            Else
                ' F is read as three rows per element node: node i owns rows 3(i-1)+1 to 3(i-1)+3.
                ' For example, i = 2 maps to rows 4, 5 and 6 for ForceX, ForceY and ForceZ.
                Dim F As LittleMatrix = ElementMatrices.FaceIntegral(face, ElementMatrices.IntegralMode.NormalPressure, elemPositions, False, Nothing, loadFunction, Nothing, Nothing, model.AnalysisType, True, False, poses(aface.ElemID))
                For i As Integer = 1 To elem.Etype
                    equations.ApplyLoad(elem(i), PointLoad.PointLoadType.ForceX, F(3 * (i - 1) + 1, 1))
                    equations.ApplyLoad(elem(i), PointLoad.PointLoadType.ForceY, F(3 * (i - 1) + 2, 1))
                    equations.ApplyLoad(elem(i), PointLoad.PointLoadType.ForceZ, F(3 * (i - 1) + 3, 1))
                Next
            End If
        Next
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        ' The node label joins the display name with the value summary, and the node's operations
        ' object keeps the container so that edits and suppression act on this collection.
        Dim maintreenode As New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Pressure, "")
        SelectionPropertyHelper.ShowSuppressState(maintreenode, SuppressedSomehow(container))

        If Not NamedSelection Is Nothing AndAlso Not NamedSelection.Hidden Then maintreenode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))

        ' Validity and component checks run only for loads that are not suppressed, so a
        ' suppressed pressure never shows errors.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, maintreenode, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ErrorCheck(maintreenode, model, NamedSelection)
        End If

        If ManagerNodeExpanded Then maintreenode.Expand()
        ' Clears the dirty flag once the tree node is rebuilt; EditUI and ChangeUnits set it
        ' again.
        ViewChanges.Manager = False
        Return maintreenode
    End Function

    ''' <summary>
    ''' Runs generic component checks first, then scans the selected faces once to set shape and
    ''' element-kind flags, and then turns those flags into solver-specific fatal errors or
    ''' warnings.
    ''' </summary>
    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal namedSelection As INamedSelection)
        SelectionPropertyHelper.ComponentErrorCheck(outlineNode, model.HasTime And CanAllowTimeDependence, AllowPositionDependence(model.Solver, model.AnalysisType, False), ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)

        If ScalarValue.Component.DependsOnPosition Then
            SelectionPropertyHelper.LargeDisplacementWarning(outlineNode, model, True, False)
        End If

        ' The eigen analysis type with CCX always draws this warning, whatever faces are selected.
        If model.Solver = SolverType.CCX And model.AnalysisType = AnalysisTypeType.Eigen3D Then outlineNode.ReportError("Stress stiffening with pressure and the CCX solver may produce wrong results due to a possible bug in CCX.", ErrorSeverity.Warning)

        Dim hasEdgeLineFaces As Boolean = False
        Dim hasPointOrLine2 As Boolean = False
        Dim hasTri6 As Boolean = False
        Dim hasQuad8 As Boolean = False
        Dim hasNonShell2dFace As Boolean = False
        Dim hasNonShellFaces As Boolean = False
        For Each aface As AFace In model.NamedSelections.FacesInSelection(namedSelection)
            Dim face As FaceWrapper = model.Element(aface.ElemID).Face(aface.FaceID)
            ' Matches the same line-element face 1 case that ApplyToFaces skips.
            If face.Element.IsLine AndAlso aface.FaceID = 1 Then hasEdgeLineFaces = True
            ' For shell elements, any face ID other than 5 or 6 is treated as an edge face, as the
            ' code_aster message states; faces 5 and 6 raise neither shell flag.
            If Not face.Element.IsShell Then
                hasNonShellFaces = True
            ElseIf aface.FaceID <> 5 And aface.FaceID <> 6 Then
                hasNonShell2dFace = True
            End If
            ' Line3 faces fall into the Else branch, so only Point and Line2 faces set
            ' hasPointOrLine2.
            Select Case face.Shape
                Case FaceShapeType.Point
                    hasPointOrLine2 = True
                Case FaceShapeType.Line2
                    hasPointOrLine2 = True
                Case FaceShapeType.Tri6
                    hasTri6 = True
                Case FaceShapeType.Quad8
                    hasQuad8 = True
                Case Else
                    'ok: no support check required.
            End Select
        Next
        If model.Solver = SolverType.Internal AndAlso hasEdgeLineFaces Then
            outlineNode.ReportError("Pressure on beam/truss edge faces is not supported.", ErrorSeverity.Fatal)
        End If
        If model.Solver = SolverType.Radioss Then
            If hasPointOrLine2 Then outlineNode.ReportError("Pressure on beam/truss or shell edge faces. Those are not supported with this solver.", ErrorSeverity.Fatal)
            If hasQuad8 Then outlineNode.ReportError("Pressure on hex20 faces. Those are not supported with this solver.", ErrorSeverity.Fatal)
            If hasTri6 Then outlineNode.ReportError("Pressure on tet10 faces is not distributed uniformly with this solver.", ErrorSeverity.Warning)
        End If
        If model.Solver = SolverType.CodeAster Then
            If hasNonShell2dFace Then outlineNode.ReportError("Pressure on shell edge faces is not supported with the code_aster solver. Use a line pressure instead.", ErrorSeverity.Fatal)
            If hasNonShellFaces Then outlineNode.ReportError("Pressure on faces of elements other than shells is not supported with the code_aster solver.", ErrorSeverity.Fatal)
        End If
        SelectionPropertyHelper.NonRampedErrorCheck(outlineNode, model, ScalarValue.Component, FromV4or5, False)

        ' Only older files with position-dependent pressure are scanned again, and a single
        ' warning is raised if any selected element is a shell.
        If FromV1to6 AndAlso ScalarValue.Component.DependsOnPosition() Then
            Dim shellInvolved As Boolean = False
            For Each aface As AFace In model.NamedSelections.FacesInSelection(namedSelection)
                Dim elem As ElementWrapper = model.Element(aface.ElemID)
                If elem.IsShell Then shellInvolved = True
            Next
            If shellInvolved Then outlineNode.ReportError("Pressure as a function of position on shell faces now includes the offset between the face and the nodal plane to determine the position. Bridador version 6 and earlier ignored this distance.", ErrorSeverity.Warning)
        End If

        If ScalarValue.Component.DependsOnPosition Then SelectionPropertyHelper.PyramidFaceErrorCheck(outlineNode, model, namedSelection, DefaultName)
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "pressure"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "surfacepressure"
        End Get
    End Property

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' Time dependence is allowed in the editor only if both the caller and this load type
        ' permit it.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim form As New frmSelectionPropertyEditor()
        form.Text = DefaultName
        namedSelections.PopulateComboBox(form.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        form.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", AllowPositionDependence(solver, analysisType, ic)), allowTimeDependence, Nothing)
        ' On OK the named selection and value are replaced and the manager is marked dirty; True
        ' tells the caller that something changed, and Cancel leaves the load untouched and
        ' returns False.
        If CommonCode.UIState.ShowForm(form, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, form.cboNS)

            ' The value is rebuilt from the first load control only, because a pressure has a
            ' single normal component.
            ScalarValue = New LoadScalar(QuantityType.Pressure, form.LoadControls(0), CType(Nothing, UnitChooserControl))

            Return True
        End If
        Return False

    End Function

    Public Overrides Sub ShowGraph()
        ' Plots the value from time 0 with no upper time limit.
        ScalarValue.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity)
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

#Region "Draw"

    ''' <summary>
    ''' Builds one arrow per selected face, using non-deformed, posed geometry. Each arrow is the
    ''' face normal times minus the value at the face centre, divided by the largest absolute value,
    ''' so the largest load has unit scale. For example, values 2 and -4 give maxLoad 4 and factors
    ''' -0.5 and 1. If every value is zero or no faces exist, nothing is drawn and Nothing is
    ''' returned.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        If Not NamedSelection Is Nothing Then
            If NamedSelection.MatchesType(SelectionType.Faces) Then
                Dim faces As New System.Collections.Generic.List(Of AFace)
                Dim arrowDirections As New System.Collections.Generic.List(Of SlimDX.Vector3)
                Dim maxLoad As Double = 0
                For Each aface In NamedSelection.FacesOrdered
                    faces.Add(aface)
                    Dim value As Double = ScalarValue.Component.NativeValue(time, model.Element(aface.ElemID).FaceCenterApproxNonDeformed(aface.FaceID, model.DisplayCache.Pose(aface.ElemID)))
                    maxLoad = Math.Max(Math.Abs(value), maxLoad)
                    Dim elemPosns() As VectorDouble = model.Element(aface.ElemID).GetAllCoordinatesNonDeformed(model.DisplayCache.Pose(aface.ElemID))
                    Dim normal As VectorDouble = model.Element(aface.ElemID).Face(aface.FaceID).NormalApprox(elemPosns)
                    normal = normal.Times(-value)
                    Dim arrowDirection As SlimDX.Vector3 = normal.ToVector3
                    arrowDirections.Add(arrowDirection)
                Next
                If maxLoad > 0 Then
                    For i = 0 To arrowDirections.Count - 1
                        arrowDirections(i) = SlimDX.Vector3.Multiply(arrowDirections(i), CSng(1 / maxLoad))
                    Next
                    Return New VertexBufferWrapper() {SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, faces, Nothing, arrowDirections, True, Nothing)}
                End If
            End If
        End If
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Lists, for each solver, the analysis types for which a pressure is valid; any solver not
    ''' listed rejects every analysis type.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.CCX, SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Builds a new LoadScalar in the new unit system, converting the stored numbers only when
        ' convertValues is set, and marks the manager for redraw.
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

    Public Function NormalPressureLoad() As LoadScalar Implements IPressureOrTraction.NormalPressureLoad
        Return ScalarValue
    End Function

    ''' <summary>
    ''' This load has only a normal component, so no XYZ vector load is provided.
    ''' </summary>
    Public Function XYZPressureLoad() As LoadVector Implements IPressureOrTraction.XYZPressureLoad
        Return Nothing
    End Function

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
    End Sub

    ''' <summary>
    ''' Exposes the single scalar under the name "normal" with the pressure quantity type.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim ans As New LoadComponentsByName
        ans.AddScalar(ScalarValue, QuantityType.Pressure, "normal")
        Return ans
    End Function

    ''' <summary>
    ''' Adds correction terms to elementLoads for beam point faces only. A supplied time selects the
    ''' time-dependent evaluation, and a missing time selects the time-independent one. As in
    ''' ApplyToFaces, the value is negated and scaled by the face normal, but here it uses
    ''' non-deformed posed coordinates, without displacements.
    ''' </summary>
    Public Sub BeamLoadCorrection(ByVal model As ModelData, ByVal time As Double?, ByVal poses As System.Collections.Generic.List(Of ElementPose), ByVal elementLoads As System.Collections.Generic.Dictionary(Of Integer, Double())) Implements IBeamLoadable.BeamLoadCorrection
        Dim loadFunction As DelegateVectorToDouble
        If time IsNot Nothing Then
            loadFunction = Function(position As VectorDouble) -ScalarValue.Component.NativeValue(time.Value, position)
        Else
            loadFunction = Function(position As VectorDouble) -ScalarValue.Component.NativeValue(position)
        End If
        For Each aface In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim elem As ElementWrapper = model.Element(aface.ElemID)
            Dim face As FaceWrapper = elem.Face(aface.FaceID)
            If elem.IsBeam AndAlso face.Shape = FaceShapeType.Point Then
                Dim pose As ElementPose = poses(aface.ElemID)
                Dim elemPositions() As VectorDouble = elem.GetAllCoordinatesNonDeformed(pose)
                Dim normal As VectorDouble = face.NormalApprox(elemPositions)
                ElementMatrices.AddBeamLoadCorrectionForcePerArea(model, elem, aface.FaceID, elemPositions, Function(position As VectorDouble) normal.Times(loadFunction(position)), pose, elementLoads)
            End If
        Next
    End Sub

End Class
