''' <summary>
''' Defines a traction load: X, Y and Z pressure components applied to element faces or to shell
''' elements of a named selection. All solver load paths end in ApplyLoads3. The time-independent,
''' time-stepped and CCX entry points each wrap the three components in a delegate evaluated at a
''' time and position. ApplyLoads3 then either passes faces to the shared face-traction routine or
''' integrates the traction over each shell element's surface. The same delegate pattern serves CCX
''' sampling point collection, beam load correction and shell-only application with a
''' caller-supplied traction.
''' </summary>
Friend Class spTraction
    Inherits SelectionPropertyBaseWithNamedSelection
    Implements IPressureOrTraction, IBeamLoadable

    ''' <summary>
    ''' Three components indexed by AxisType. EditUI and ChangeUnits replace it with a new
    ''' LoadVector, while UpdateUnitSystem changes it in place.
    ''' </summary>
    Private VectorValue As LoadVector

    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = True

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selName)
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy gets no selection or configurations but a deep copy of the vector, so the two
        ' loads can be edited independently.
        Return New spTraction(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .VectorValue = Me.VectorValue.DeepCopy}
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Only the X component's time dependence is tested. A time-independent load is applied once,
    ''' evaluated at time 0; otherwise nothing is done here and the load is left to
    ''' ApplyLoadsAtTime.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        If Not VectorValue(AxisType.X).DependsOnTime Then
            ApplyLoadsAtTime2(model, equations, 0, displacements, False, poses)
        End If
    End Sub
    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ApplyLoadsAtTime2(model, equations, time, displacements, False, poses)
    End Sub
    ''' <summary>
    ''' The CCX path passes no displacements and sets forCcx, which ApplyLoads3 forwards to the face
    ''' routine and, negated, to the shell surface integral.
    ''' </summary>
    Public Sub ApplyLoadsAtTimeForCcx(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal poses As List(Of ElementPose)) Implements IPressureOrTraction.ApplyLoadsAtTimeForCcx
        ApplyLoadsAtTime2(model, equations, time, Nothing, True, poses)
    End Sub
    ''' <summary>
    ''' When any component depends on position, the real load pass is replayed against a
    ''' LoadableDummy. The delegate records every position it is asked for and returns a zero
    ''' vector, so positions come out in the order the integration visits them. Otherwise one
    ''' default VectorDouble is the only sample.
    ''' </summary>
    Public Function SamplingPointsForCcx(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As List(Of VectorDouble) Implements IPressureOrTraction.SamplingPointsForCcx
        Dim positions As New List(Of VectorDouble)
        If VectorValue(AxisType.X).DependsOnPosition Or VectorValue(AxisType.Y).DependsOnPosition Or VectorValue(AxisType.Z).DependsOnPosition Then
            ApplyLoads3(model, New LoadableDummy, Function(position As VectorDouble)
                                                      positions.Add(position)
                                                      Return (New VectorDouble)
                                                  End Function, Nothing, True, poses, False)
        Else
            positions.Add(New VectorDouble)
        End If
        Return (positions)
    End Function

    ''' <summary>
    ''' The delegate captures time, so every position evaluated during this pass uses the same load
    ''' time.
    ''' </summary>
    Private Sub ApplyLoadsAtTime2(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal displacements As IGlobalVector, ByVal forCcx As Boolean, ByVal poses As List(Of ElementPose))
        ApplyLoads3(model, equations, Function(position As VectorDouble)
                                          Return (New VectorDouble(VectorValue(AxisType.X).NativeValue(time, position), VectorValue(AxisType.Y).NativeValue(time, position), VectorValue(AxisType.Z).NativeValue(time, position)))
                                      End Function, displacements, forCcx, poses, False)
    End Sub

    ''' <summary>
    ''' The caller supplies the traction directly; the stored VectorValue is not used, no
    ''' displacements are passed, and shellsOnly is set.
    ''' </summary>
    Public Sub ApplyToShells(ByVal model As ModelData, ByVal equations As ILoadable, ByVal traction As DelegateVectorToVector, ByVal poses As List(Of ElementPose))
        ApplyLoads3(model, equations, traction, Nothing, False, poses, True)

    End Sub
    ''' <summary>
    ''' Both solver and explicit-output runs share this routine; the equations object's ApplyLoad
    ''' receives every contribution. shellsOnly reaches only the face routine, because the element
    ''' branch already keeps shells alone.
    ''' </summary>
    Private Sub ApplyLoads3(ByVal model As ModelData, ByVal equations As ILoadable, ByVal traction As DelegateVectorToVector, ByVal displacements As IGlobalVector, ByVal forCcx As Boolean, ByVal poses As List(Of ElementPose), Optional ByVal shellsOnly As Boolean = False)
        'Note that differences between the direct-solver version of this and the 
        'explicit output version are handled by the equations parameter.
        If NamedSelection Is Nothing Then Exit Sub
        If NamedSelection.MatchesType(SelectionType.Faces) Then
            Dim nsFaces = DirectCast(NamedSelection, FaceSelection)
            CommonCode.ApplyTractionToFaces(model, AddressOf equations.ApplyLoad, traction, nsFaces, displacements, forCcx, poses, shellsOnly)
        ElseIf NamedSelection.MatchesType(SelectionType.Elements) Then
            'Surface integral of traction over shell elements
            For Each elemId As Integer In NamedSelection
                ' Non-shell elements are skipped silently here; ErrorCheck reports them as a fatal
                ' error in the manager tree.
                If model.Element(elemId).IsShell Then
                    Dim elem = model.Element(elemId)
                    ' The coordinates are deformed by whatever displacements the caller passed.
                    ' ApplyToShells and the CCX path pass Nothing.
                    Dim deformedCoords = elem.DeformedCoordinates(displacements)
                    Dim loadVectorTransformed As LittleMatrix
                    ' The shell is disposed by Using before its result is applied, so only the
                    ' returned matrix outlives this block.
                    Using curvedShell As CurvedShell = CurvedShell.Create(elem, poses(elemId), deformedCoords)
                        loadVectorTransformed = curvedShell.SurfaceIntegral(5, ElementMatrices.IntegralMode.TractionLoadVector, False, Nothing, Nothing, traction, Nothing, True, Not forCcx)
                    End Using
                    ' The element load vector is the first column of the integral result.
                    ' ApplyLoadVector6Dof spreads it over the element's six-DOF nodes through
                    ' equations.ApplyLoad.
                    Dim loadVector = loadVectorTransformed.Column(1)
                    ElementMatrices.ApplyLoadVector6Dof(elem, AddressOf equations.ApplyLoad, loadVector)
                End If
            Next

        End If

    End Sub
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim outlineNode As New ManagerCustomTreeNode(DisplayName + VectorValue.SummaryForManager(False), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 2, "")
        SelectionPropertyHelper.ShowSuppressState(outlineNode, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then outlineNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))

        ' Suppressed properties are shown with their state but skip every error check.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, outlineNode, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            Me.ErrorCheck(outlineNode, model, NamedSelection)
        End If

        If Me.ManagerNodeExpanded Then outlineNode.Expand()
        Me.ViewChanges.Manager = False
        Return outlineNode
    End Function
    ''' <summary>
    ''' Time dependence is accepted only when the model has time, and a large-displacement warning
    ''' is added where it applies. The shell scan reports at most one fatal error: it stops at the
    ''' first non-shell element in the selection.
    ''' </summary>
    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal namedSelection As INamedSelection)
        Dim allowTimeDependence As Boolean = True
        SelectionPropertyHelper.ComponentErrorCheck(outlineNode, model.HasTime And allowTimeDependence, True, ValidityAnalysisType(model.AnalysisType, model.Solver), VectorValue, Nothing, Nothing, Nothing)
        SelectionPropertyHelper.LargeDisplacementWarning(outlineNode, model, True, False)

        'Check that the NS is applied to shell elements.
        For Each elemId In model.NamedSelections.ElementsInSelection(model, False, namedSelection)
            If Not model.Element(elemId).IsShell Then
                outlineNode.ReportError(CommonUtilities.Capitalize(DefaultName) + " is applied to elements which are not shells.", ErrorSeverity.Fatal)
                Exit For
            End If
        Next

        ' Runs after the shell scan, whatever that scan found.
        SelectionPropertyHelper.PyramidFaceErrorCheck(outlineNode, model, namedSelection, DefaultName)
    End Sub
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "traction"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "traction"
        End Get
    End Property
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' CanAllowTimeDependence is True, so the caller's flag passes through unchanged.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim form As New frmSelectionPropertyEditor
        form.Text = DefaultName
        namedSelections.PopulateComboBox(form.cboNS, NamedSelection, Me.AllowedSelectionTypes, DefaultName, True, False)
        form.SetLoadComponents(VectorValue.UiEditControls(allowTimeDependence, True, False), allowTimeDependence, Nothing)
        If CommonCode.UIState.ShowForm(form, True, Nothing) = Windows.Forms.DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, form.cboNS)
            ' All three components are rebuilt from the editor controls as pressure quantities. On
            ' Cancel nothing changes and False is returned.
            VectorValue = New LoadVector(QuantityType.Pressure, form.LoadControls)
            Return (True)
        Else
            Return (False)
        End If
    End Function
    Public Overrides Sub ShowGraph()
        ' The graph spans time from 0 with no upper limit.
        VectorValue.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity, False)
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return (SelectionType.Faces Or SelectionType.Elements)
    End Function
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As Collections.Generic.IList(Of VertexBufferWrapper)
        ' For faces, the traction is evaluated at each face's approximate undeformed centre, using
        ' the display cache pose. Arrows are scaled so the largest traction has unit length:
        ' magnitudes 2 and 5 give scale 0.2 and lengths 0.4 and 1.
        If NamedSelection IsNot Nothing AndAlso NamedSelection.MatchesType(SelectionType.Faces) Then
            Dim nsFaces = DirectCast(NamedSelection, FaceSelection)
            Dim faceList As New List(Of AFace)
            Dim tractionDirections As New List(Of SlimDX.Vector3)
            Dim maxComponent As Double
            For Each face As AFace In nsFaces
                faceList.Add(face)
                Dim center = model.Element(face.ElemID).FaceCenterApproxNonDeformed(face.FaceID, model.DisplayCache.Pose(face.ElemID))

                Dim traction = New VectorDouble(VectorValue(AxisType.X).NativeValue(time, center), VectorValue(AxisType.Y).NativeValue(time, center), VectorValue(AxisType.Z).NativeValue(time, center))
                maxComponent = Math.Max(traction.Magnitude, maxComponent)

                tractionDirections.Add(traction.ToVector3)
            Next
            ' If every traction is zero there is nothing to scale, so no arrows are drawn and the
            ' method falls through to return Nothing.
            If maxComponent > 0 Then
                Dim scale = 1 / maxComponent
                For i = 0 To tractionDirections.Count - 1
                    tractionDirections(i) = tractionDirections(i) * CSng(scale)
                Next
                Return ({SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, faceList, Nothing, tractionDirections, True, Nothing)})
            End If
        ElseIf NamedSelection IsNot Nothing AndAlso NamedSelection.MatchesType(SelectionType.Elements) Then
            ' For elements, the same scaling is applied, with the traction evaluated at the mean
            ' of each element's undeformed nodes.
            Dim nsElements = DirectCast(NamedSelection, ElementSelection)
            Dim elemList As New List(Of Integer)
            Dim tractionDirections As New List(Of SlimDX.Vector3)
            Dim maxComponent As Double
            For Each elemId As Integer In nsElements
                elemList.Add(elemId)
                Dim location = model.Element(elemId).MidpointOfNodesNonDeformed(model.DisplayCache.Pose(elemId))
                Dim traction = New VectorDouble(VectorValue(AxisType.X).NativeValue(time, location), VectorValue(AxisType.Y).NativeValue(time, location), VectorValue(AxisType.Z).NativeValue(time, location))
                maxComponent = Math.Max(traction.Magnitude, maxComponent)
                tractionDirections.Add(traction.ToVector3)
            Next
            If maxComponent > 0 Then
                Dim scale = 1 / maxComponent
                For i = 0 To tractionDirections.Count - 1
                    tractionDirections(i) = tractionDirections(i) * CSng(scale)
                Next
                Return ({SlimDXCommon.CreateWireframeArrows(Display, model, slimDXDevice, Nothing, elemList, tractionDirections, True, Nothing)})
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Internal and CCX share one list of analysis types; Mystran accepts only static and buckling
    ''' 3D, and CodeAster only nonlinear 3D. Any other solver returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return (analysisType = AnalysisTypeType.MinCode Or _
                    analysisType = AnalysisTypeType.Static3D Or _
                    analysisType = AnalysisTypeType.StaticAxi Or _
                    analysisType = AnalysisTypeType.Eigen3D Or _
                    analysisType = AnalysisTypeType.DynResp2D Or _
                    analysisType = AnalysisTypeType.DynResp3D Or _
                    analysisType = AnalysisTypeType.DynRespAxi Or _
                    analysisType = AnalysisTypeType.NonlinearDynResp3D Or _
                    analysisType = AnalysisTypeType.Buckling3D Or _
                    analysisType = AnalysisTypeType.Nonlinear3D)
            Case SolverType.Mystran
                Return ((analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Buckling3D))
            Case SolverType.CodeAster
                Return ((analysisType = AnalysisTypeType.Nonlinear3D))
            Case Else
                Return (False)
        End Select
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        VectorValue.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        VectorValue = New LoadVector()
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim components As New LoadComponentsByName
        components.AddVector(VectorValue, QuantityType.Pressure, LoadComponentsByName.CoordinateType.Xyz)
        Return (components)
    End Function

    ''' <summary>
    ''' A traction has no normal-pressure scalar, so this returns Nothing while XYZPressureLoad
    ''' returns the vector.
    ''' </summary>
    Public Function NormalPressureLoad() As LoadScalar Implements IPressureOrTraction.NormalPressureLoad
        Return Nothing
    End Function

    Public Function XYZPressureLoad() As LoadVector Implements IPressureOrTraction.XYZPressureLoad
        Return VectorValue
    End Function

    ''' <summary>
    ''' Only face selections are corrected. It runs when a time is given or when the X component
    ''' does not depend on time; with no time given, GetValueOrDefault makes the load time 0.
    ''' </summary>
    Public Sub BeamLoadCorrection(ByVal model As ModelData, ByVal time As Double?, ByVal poses As List(Of ElementPose), ByVal elementLoads As Dictionary(Of Integer, Double())) Implements IBeamLoadable.BeamLoadCorrection
        Dim loadTime As Double
        If NamedSelection IsNot Nothing AndAlso NamedSelection.MatchesType(SelectionType.Faces) Then
            If time.HasValue OrElse Not VectorValue(AxisType.X).DependsOnTime Then
                loadTime = time.GetValueOrDefault()
                ' The delegate captures loadTime, so all positions handed to the face correction
                ' are evaluated at the same time.
                Dim traction As DelegateVectorToVector = Function(position As VectorDouble)
                                                             Return (New VectorDouble(VectorValue(AxisType.X).NativeValue(loadTime, position), VectorValue(AxisType.Y).NativeValue(loadTime, position), VectorValue(AxisType.Z).NativeValue(loadTime, position)))
                                                         End Function
                CommonCode.BeamLoadCorrectionTractionOnFaces(model, traction, NamedSelection, poses, elementLoads)
            End If
        End If
    End Sub
End Class
