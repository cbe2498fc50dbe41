''' <summary>
''' Models a radiation boundary condition on the faces of a named selection, with an ambient
''' temperature and an emissivity held as LoadScalar values and an optional cavity flag. Instances
''' are built from arguments, from an XML element (which supplies the selection name and cavity
''' flag), or by deep copy, and WriteLimlFile writes the same attributes back out. During solving,
''' ApplyLoads or ApplyLoadsAtTime wraps the two loads as position functions and hands them to
''' Apply. Apply linearises the fourth-power radiation law about each face's current mean
''' temperature into a Robin condition. ManagerTreeNode and EditUI present and validate the
''' settings, and Render draws a fixed-size arrow on every visible selected face.
''' </summary>
Class spRadiation
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Evaluated per position, and per time in transient runs; must be an absolute temperature for
    ''' the Stefan-Boltzmann expression in Apply to be physical.
    ''' </summary>
    Private AmbientTemperature As LoadScalar
    Private Emissivity As LoadScalar
    ''' <summary>
    ''' When set, the tree label shows "&lt;cavity&gt;" instead of the emissivity summary, and the
    ''' internal solver reports a fatal error.
    ''' </summary>
    Private _Cavity As Boolean = False

    ''' <summary>
    ''' ANDed with the caller's flag in EditUI and in the component error check, so both must be
    ''' true to offer time-dependent loads.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = True

    ''' <summary>
    ''' Sets only the selection; neither load is assigned by this constructor.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' A missing attribute comes back from GetAttribute as an empty string rather than Nothing, so
    ''' both lookups still run when the XML omits them.
    ''' </summary>
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selName)
        _Cavity = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("cavity", ""))
    End Sub

    ''' <summary>
    ''' Wraps the plain numbers as constant LoadScalars, with temperature dimensions on the ambient
    ''' value and no dimensions on the emissivity.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal ambientTemperature As Double, ByVal emissivity As Double, ByVal configurations As IConfigurationCollection, ByVal cavity As Boolean)
        MyBase.New(configurations)
        Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature, ambientTemperature)
        Me.Emissivity = New LoadScalar(QuantityType.Dimensionless, emissivity)
        _Cavity = cavity
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Starts from the two-argument constructor with Nothing for both arguments, then fills the
    ''' copy's state; the loads are deep-copied so later edits to the copy leave this instance
    ''' unchanged.
    ''' </summary>
    Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spRadiation(Nothing, Nothing) With {
            .ViewChanges = ViewChanges,
            .AmbientTemperature = AmbientTemperature.DeepCopy(),
            .Emissivity = Emissivity.DeepCopy(),
            ._Cavity = _Cavity
        }
    End Function

    ''' <summary>
    ''' The cavity attribute is written only when the flag is set; when false, the element carries
    ''' just the selection name plus whatever WriteLimlFileCommon adds.
    ''' </summary>
    Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName) 'NamedSelection
        If _Cavity Then
            Writer.WriteAttributeString("cavity", CommonUtilities.BoolToWord(True))
        End If
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Shared by the steady and time-dependent entry points, which differ only in how ambientTemp
    ''' and emissivity are evaluated. Radiation is nonlinear in temperature, so it relies on
    ''' nodalTemperatures from an earlier solution to fix each face's coefficient.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal ambientTemp As DelegateVectorToDouble, ByVal emissivity As DelegateVectorToDouble, ByVal poses As List(Of ElementPose))

        ' Without a temperature field there is nothing to linearise about, so no load is added.
        If nodalTemperatures Is Nothing Then Exit Sub

        ' Any non-thermal analysis leaves the equations untouched.
        If model.AnalysisType <> AnalysisTypeType.ThermalSteady3D And model.AnalysisType <> AnalysisTypeType.ThermalTransient3D Then Exit Sub

        For Each selectedFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim elem As ElementWrapper = model.Element(selectedFace.ElemID)
            Dim face As FaceWrapper = elem.Face(selectedFace.FaceID)
            ' poses is indexed by element ID, so it must hold an entry for every element
            ' referenced by the selection.
            Dim faceArea As Double = elem.AreaOfFace(selectedFace.FaceID, poses(selectedFace.ElemID), Nothing)
            'find average face temperature
            Dim faceTemp As Double = ElementMatrices.FaceIntegral(face, ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar, Nothing, False, Function(faceNode As Integer) nodalTemperatures(face.NodeId(faceNode)), Nothing, Nothing, Nothing, model.AnalysisType, True, False, poses(selectedFace.ElemID))(1, 1)
            ' The face integral of the nodal temperatures divided by the face area gives the
            ' area-weighted mean, so one temperature stands for the whole face.
            faceTemp /= faceArea

            ' Uses the factorisation T^4 - Ta^4 = (T^2 + Ta^2)(T + Ta)(T - Ta), so q = c0 * (T -
            ' Ta) with c0 acting as a radiation film coefficient. Worked example: emissivity 1
            ' with T = Ta = 300 gives c0 = 5.67e-8 * 180000 * 600, about 6.1 per unit area per
            ' degree.
            Dim c0 As New DelegateVectorToDouble(Function(position) StefanBoltzmannSI * emissivity(position) * (faceTemp ^ 2 + ambientTemp(position) ^ 2) * (faceTemp + ambientTemp(position)))
            ' Multiplying c0 by the ambient temperature gives the constant part, -c0*Ta, so the
            ' Robin term reproduces c0*(T - Ta).
            Dim c1 As New DelegateVectorToDouble(Function(position) -c0(position) * ambientTemp(position)) 'this is the form K(c1)=c0 <-heat flux

            ElementMatrices.ApplyRobinBoundary(equations, PointLoad.PointLoadType.HeatFlux, PointLoad.PointLoadType.Temperature, face, c0, c1, poses(selectedFace.ElemID))

        Next
    End Sub

    ''' <summary>
    ''' Passes the NativeValue methods directly as position-only delegates, so the loads are
    ''' evaluated without a time argument.
    ''' </summary>
    Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Apply(model, equations, nodalTemperatures, AddressOf AmbientTemperature.Component.NativeValue, AddressOf Emissivity.Component.NativeValue, poses)
    End Sub

    ''' <summary>
    ''' Lambdas capture time so that Apply can keep its position-only delegate signature.
    ''' </summary>
    Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Apply(model, equations, nodalTemperatures, Function(position) AmbientTemperature.Component.NativeValue(time, position), Function(position) Emissivity.Component.NativeValue(time, position), poses)
    End Sub

    ''' <summary>
    ''' Builds the manager label and child node, then runs the validation checks only when the
    ''' condition is not suppressed.
    ''' </summary>
    Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim PositionDependence As Boolean = True 'true because FEA_CavityRadiation may become first configuration
        Dim emissivity2 As String
        If _Cavity Then
            emissivity2 = " <cavity>"
        Else
            emissivity2 = Emissivity.SummaryForManager
        End If
        Dim xNode As New ManagerCustomTreeNode(DisplayName & emissivity2, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Radiation)
        SelectionPropertyHelper.ShowSuppressState(xNode, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso NamedSelection.Hidden = False Then
            xNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, xNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            SelectionPropertyHelper.ComponentErrorCheck(xNode, allowTimeDependence And CanAllowTimeDependence, True, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, AmbientTemperature, Emissivity)
            ' Under CCX, the check fails when either load varies with time and either load varies
            ' with position, even if the two dependences belong to different loads.
            If (model.Solver = SolverType.CCX) AndAlso (AmbientTemperature.Component.DependsOnTime OrElse Emissivity.Component.DependsOnTime) AndAlso (AmbientTemperature.Component.DependsOnPosition OrElse Emissivity.Component.DependsOnPosition) Then
                xNode.ReportError(CommonUtilities.Capitalize(DefaultNameShared) & " cannot be a function of both time and position with the CCX solver.", ErrorSeverity.Fatal)
            End If
            If (model.Solver = SolverType.Internal) AndAlso (_Cavity) Then
                xNode.ReportError("Cavity radiation is not available with the internal solver.", ErrorSeverity.Fatal)
            End If
        End If
        If ManagerNodeExpanded Then xNode.Expand()
        ' Clears the flag that EditUI and ChangeUnits set, marking the tree as refreshed.
        ViewChanges.Manager = False
        Return xNode
    End Function

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "radiation"
        End Get
    End Property

    Shared ReadOnly Property TypeName() As String
        Get
            Return "radiationbc"
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the dialog is confirmed, in which case the selection, both loads and
    ''' the cavity flag are replaced from the dialog controls.
    ''' </summary>
    Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim fPropertyEditor As New frmSelectionPropertyEditor
        fPropertyEditor.Text = DefaultName()
        Dim LoadComponents As New List(Of ILoadComponentEditor)
        LoadComponents.Add(AmbientTemperature.UiEditControls(allowTimeDependence, "Ambient temperature", True)(0))
        LoadComponents.Add(Emissivity.UiEditControls(allowTimeDependence, "Emissivity", True)(0))
        fPropertyEditor.SetLoadComponents(LoadComponents, allowTimeDependence, Nothing)
        ' Shows the cavity checkbox with the other five checkboxes hidden, but only when
        ' UIState.CavityRadiation is set or the flag is already on.
        If UIState.CavityRadiation OrElse _Cavity Then 'show it either if the appropriate solver is chosen or the cavity radiation option is already being used with a solver change
            fPropertyEditor.pnlCheckboxes.SendToBack()
            fPropertyEditor.chk1.Text = "Cavity (ccx)"
            fPropertyEditor.chk1.Checked = _Cavity
            'other checkboxes not visible
            fPropertyEditor.chk2.Visible = False
            fPropertyEditor.chk3.Visible = False
            fPropertyEditor.Chk4.Visible = False
            fPropertyEditor.Chk5.Visible = False
            fPropertyEditor.Chk6.Visible = False
            'checkboxes visible
            fPropertyEditor.pnlCheckboxes.Visible = True
        End If
        namedSelections.PopulateComboBox(fPropertyEditor.cboNS, NamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        If UIState.ShowForm(fPropertyEditor, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, fPropertyEditor.cboNS)
            ' LoadControls(0) and (1) follow the order of the LoadComponents list, ambient
            ' temperature first and emissivity second; reordering one without the other swaps the
            ' loads.
            AmbientTemperature = New LoadScalar(QuantityType.Temperature, fPropertyEditor.LoadControls(0), Nothing)
            Emissivity = New LoadScalar(QuantityType.Dimensionless, fPropertyEditor.LoadControls(1), Nothing)
            _Cavity = fPropertyEditor.chk1.Checked
            EditUI = True 'tells caller to regen list boxes
        Else
            EditUI = False
        End If
    End Function

    ''' <summary>
    ''' Only face selections are accepted, which matches Apply and CreateSymbols iterating over
    ''' faces.
    ''' </summary>
    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Rebuilds the vertex buffer on every call; the time and isActive arguments are not used.
    ''' </summary>
    Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
        CreateSymbols(Display, model, slimDXDevice).Render(True, False)
    End Sub
    ''' <summary>
    ''' Each arrow is laid out in screen space at the projected origin's depth and unprojected back
    ''' to world space, then shifted to the face centre, so its on-screen size depends on the scale
    ''' factors and not on zoom.
    ''' </summary>
    Private Function CreateSymbols(ByRef displayInfo As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        If NamedSelection Is Nothing Then Return New VertexBufferWrapper(slimDXDevice)
        Dim newCircleStartindex As Integer
        Dim newCircleEndIndex As Integer
        Dim Vertices() As SlimDXCommon.VertexPositionColor2
        Dim Center As SlimDX.Vector3
        Dim vertexIndex As Integer
        vertexIndex = 0
        Dim VisibleFaceCount As Integer = 0
        For Each face As AFace In NamedSelection.FacesOrdered
            If Model.Element(face.ElemID).Visible Then VisibleFaceCount += 1
        Next
        ' A scratch array big enough for one arrow lets MakeRadiationArrow report its vertex count
        ' (22) before the real size is known.
        ReDim Vertices(100) 'rough array size
        ' For example, 5 visible faces give 5 * 22 = 110 vertices, indices 0 to 109. With no
        ' visible faces the bound becomes -1, giving an empty array.
        ReDim Preserve Vertices(VisibleFaceCount * MakeRadiationArrow(Vertices, vertexIndex) - 1)
        ' Resets the index that the sizing call advanced, so the first real arrow starts at slot
        ' 0.
        vertexIndex = 0
        ' Projects the world origin once; its screen X and Y anchor every arrow, and its depth is
        ' used as Z for unprojection.
        Center = displayInfo.ProjectPoint(SlimDX.Vector3.Zero)
        For Each face As AFace In NamedSelection.FacesOrdered
            'create symbol at NS centre
            If Model.Element(face.ElemID).Visible Then
                newCircleEndIndex = MakeRadiationArrow(Vertices, vertexIndex)
                ' MakeRadiationArrow has already advanced vertexIndex, so subtracting its return
                ' value recovers the first slot of the arrow just written.
                newCircleStartindex = vertexIndex - newCircleEndIndex
                'scale to curr
                For i As Integer = newCircleStartindex To vertexIndex - 1
                    Vertices(i).Position *= displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor
                    Vertices(i).Position.X += Center.X
                    Vertices(i).Position.Y += Center.Y
                    Vertices(i).Position.Z = Center.Z
                    Vertices(i).Position = displayInfo.UnProjectPoint(Vertices(i).Position)
                Next
                Dim nodePosition As ElementPose = Model.DisplayCache.Pose(face.ElemID)
                Dim elemCenter As VectorDouble = Model.Element(face.ElemID).FaceCenterApproxForDisplay(face.FaceID, nodePosition)
                'translate to position
                For i As Integer = vertexIndex - newCircleEndIndex To vertexIndex - 1
                    Vertices(i).Position += elemCenter.ToVector3()
                Next
            End If
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, Vertices, False)
    End Function

    ''' <summary>
    ''' Writes 11 line segments, as 22 vertices for a LineList, starting at VertexIndex, advances
    ''' VertexIndex by 22 and returns 22. Points 1 to 10 form a connected polyline, and points 11
    ''' and 12 each join point 10. newVertices(0) is never copied, and all Z values stay at zero.
    ''' </summary>
    Private Function MakeRadiationArrow(ByRef Vertices() As SlimDXCommon.VertexPositionColor2, ByRef VertexIndex As Integer) As Integer
        Dim newVertices(12) As SlimDXCommon.VertexPositionColor2
        newVertices(1).Position.X = 0.0F 'tip
        newVertices(1).Position.Y = 0.0F 'tip
        newVertices(1).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(2).Position.X = -1.0181041F
        newVertices(2).Position.Y = -3.5639462F
        newVertices(2).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(3).Position.X = 1.527482F
        newVertices(3).Position.Y = -6.109529F
        newVertices(3).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(4).Position.X = 8.655138F
        newVertices(4).Position.Y = -4.073017F
        newVertices(4).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(5).Position.X = 11.200734F
        newVertices(5).Position.Y = -6.61859F
        newVertices(5).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(6).Position.X = 9.16424F
        newVertices(6).Position.Y = -13.746277F
        newVertices(6).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(7).Position.X = 11.709826F
        newVertices(7).Position.Y = -16.29186F
        newVertices(7).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(8).Position.X = 13.994598F
        newVertices(8).Position.Y = -15.686805F
        newVertices(8).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(9).Position.X = 16.13639F
        newVertices(9).Position.Y = -16.13637F
        newVertices(9).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(10).Position.X = 21.63761F
        newVertices(10).Position.Y = -21.63758F
        newVertices(10).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(11).Position.X = 14.266412F
        newVertices(11).Position.Y = -20.302883F
        newVertices(11).Color = System.Drawing.Color.Blue.ToArgb
        newVertices(12).Position.X = 20.479584F
        newVertices(12).Position.Y = -14.089678F
        newVertices(12).Color = System.Drawing.Color.Blue.ToArgb

        '2012JUL31: hand-optimized
        Vertices(VertexIndex + 0) = newVertices(1)
        Vertices(VertexIndex + 1) = newVertices(2)
        Vertices(VertexIndex + 2) = newVertices(2)
        Vertices(VertexIndex + 3) = newVertices(3)
        Vertices(VertexIndex + 4) = newVertices(3)
        Vertices(VertexIndex + 5) = newVertices(4)
        Vertices(VertexIndex + 6) = newVertices(4)
        Vertices(VertexIndex + 7) = newVertices(5)
        Vertices(VertexIndex + 8) = newVertices(5)
        Vertices(VertexIndex + 9) = newVertices(6)
        Vertices(VertexIndex + 10) = newVertices(6)
        Vertices(VertexIndex + 11) = newVertices(7)
        Vertices(VertexIndex + 12) = newVertices(7)
        Vertices(VertexIndex + 13) = newVertices(8)
        Vertices(VertexIndex + 14) = newVertices(8)
        Vertices(VertexIndex + 15) = newVertices(9)
        Vertices(VertexIndex + 16) = newVertices(9)
        Vertices(VertexIndex + 17) = newVertices(10)
        Vertices(VertexIndex + 18) = newVertices(10)
        Vertices(VertexIndex + 19) = newVertices(11)
        Vertices(VertexIndex + 20) = newVertices(10)
        Vertices(VertexIndex + 21) = newVertices(12)

        VertexIndex += 22
        Return 22
    End Function

    ''' <summary>
    ''' The internal solver accepts steady and transient thermal analyses, CCX accepts only
    ''' transient thermal, and every other solver is rejected.
    ''' </summary>
    Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Builds new LoadScalars in the new unit system, converting the stored numbers only when
    ''' convertValues is true, and flags the manager for refresh.
    ''' </summary>
    Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        AmbientTemperature = New LoadScalar(AmbientTemperature, newSystem, convertValues)
        Emissivity = New LoadScalar(Emissivity, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Updates the existing loads in place, with no manager refresh flag.
    ''' </summary>
    Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        AmbientTemperature.UpdateUnitSystem(system)
        Emissivity.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Only one graph is shown: ambient temperature takes precedence if it depends on time;
    ''' otherwise emissivity is graphed if it does, and nothing is shown when neither does.
    ''' </summary>
    Overrides Sub ShowGraph()
        If AmbientTemperature.Component.DependsOnTime Then
            AmbientTemperature.ShowGraph(Me, "Ambient temperature", 0, Double.PositiveInfinity)
        ElseIf Emissivity.Component.DependsOnTime Then
            Emissivity.ShowGraph(Me, "Emissivity", 0, Double.PositiveInfinity)
        End If
    End Sub

    Function AmbientTemperatureLoad() As LoadScalar
        Return AmbientTemperature
    End Function
    Function EmissivityLoad() As LoadScalar
        Return Emissivity
    End Function

    ''' <summary>
    ''' Gives both loads default LoadScalar values.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        AmbientTemperature = New LoadScalar()
        Emissivity = New LoadScalar()
    End Sub

    ''' <summary>
    ''' The keys "ambienttemp" and "emissivity" are how these components are looked up by name.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim lcbn As New LoadComponentsByName
        lcbn.AddScalar(AmbientTemperature, QuantityType.Temperature, "ambienttemp")
        lcbn.AddScalar(Emissivity, QuantityType.Dimensionless, "emissivity")
        Return lcbn
    End Function

    ''' <summary>
    ''' Declared without a type, so callers receive the Boolean boxed as an Object.
    ''' </summary>
    ReadOnly Property Cavity()
        Get
            Return _Cavity
        End Get
    End Property

End Class
