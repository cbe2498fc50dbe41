' Models a convection boundary condition on selected faces, made of an ambient temperature and a
' heat transfer coefficient that may both vary with time and position. ApplyLoads and
' ApplyLoadsAtTime wrap the two scalars as functions of position, fixing the time in the latter,
' and pass them to Apply. Apply adds a Robin boundary term for every selected face, but only in
' thermal steady or transient analyses. The rest of the class edits both values in one form,
' builds a manager tree node with solver-specific checks, writes XML, converts units, and draws a
' line arrow at the center of each visible selected face.
Option Explicit On
Option Strict On
Imports Bridador.CommonCode
Imports Bridador.CommonCode.Utilities
Friend Class spConvection
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' Ambient temperature scalar. EditUI reads it from load control 0 and ComponentsByName exposes
    ''' it as "ambienttemp".
    ''' </summary>
    Private AmbientTemperature As LoadScalar
    ''' <summary>
    ''' Heat transfer coefficient scalar. EditUI reads it from load control 1, and it alone supplies
    ''' the manager label's summary.
    ''' </summary>
    Private HeatTransferCoefficient As LoadScalar
    ''' <summary>
    ''' Time dependence is allowed here, so the caller's flag passes through unchanged.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = True

    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.new(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsname As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName((nsname))
    End Sub
    ''' <summary>
    ''' Builds constant scalars from plain numbers, with the same quantity types that EditUI uses.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal ambientTemperature As Double, ByVal heatTransferCoefficient As Double, ByVal configurations As IConfigurationCollection)
        MyBase.new(configurations)
        Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature, ambientTemperature)
        Me.HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, heatTransferCoefficient)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Shares the ViewChanges object, deep-copies both scalars, and leaves the selection and
    ''' configurations as Nothing.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spConvection(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, _
            .AmbientTemperature = Me.AmbientTemperature.DeepCopy(), _
            .HeatTransferCoefficient = Me.HeatTransferCoefficient.DeepCopy()}
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' For each selected face, passes h(position) as the coefficient and
    ''' -h(position)*Tamb(position) as the second term. For example, h=10 and Tamb=20 at a point
    ''' give 10 and -200.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, _
        ByVal ambientTemp As DelegateVectorToDouble, ByVal htCoeff As DelegateVectorToDouble, _
          ByVal poses As List(Of ElementPose))
        ' Any other analysis type adds nothing.
        If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            For Each f In model.NamedSelections.FacesInSelection(NamedSelection)
                Dim Face As FaceWrapper = model.Element(f.ElemID).Face(f.FaceID)

                ElementMatrices.ApplyRobinBoundary(equations, PointLoad.PointLoadType.Heatflux, PointLoad.PointLoadType.Empty, Face, _
                    Function(position) htCoeff(position), Function(position) -htCoeff(position) * ambientTemp(position), poses(f.ElemID))
            Next
        End If
    End Sub
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Steady form: evaluates both scalars by position only.
        Apply(model, equations, Function(position) AmbientTemperature.Component.NativeValue(position), Function(position) HeatTransferCoefficient.Component.NativeValue(position), poses)
    End Sub
    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Transient form: the lambdas capture time, so Apply needs no time argument.
        Apply(model, equations, Function(position) AmbientTemperature.Component.NativeValue(time, position), Function(position) HeatTransferCoefficient.Component.NativeValue(time, position), poses)
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, _
            ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        Dim ret As New ManagerCustomTreeNode(DisplayName & Me.HeatTransferCoefficient.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 66, "")

        SelectionPropertyHelper.ShowSuppressState(ret, Me.SuppressedSomehow(container))

        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            ret.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Me.SuppressedSomehow(container) = False Then
            SelectionPropertyHelper.ErrorCheck(model, ret, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(ret, allowTimeDependence And CanAllowTimeDependence, AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.AmbientTemperature, Me.HeatTransferCoefficient)
            ' This check applies only to CCX. It fails when either value depends on time and
            ' either depends on position, so a time-varying ambient temperature with a
            ' position-varying coefficient is also rejected.
            If model.Solver = SolverType.CCX AndAlso ((Me.AmbientTemperature.Component.DependsOnTime Or Me.HeatTransferCoefficient.Component.DependsOnTime) And (Me.AmbientTemperature.Component.DependsOnPosition Or Me.HeatTransferCoefficient.Component.DependsOnPosition)) Then
                ret.ReportError(CommonUtilities.Capitalize(Me.DefaultNameShared) & " cannot be a function of both time and position with the CCX solver.", ErrorSeverity.Fatal)
            End If
        End If

        If ManagerNodeExpanded Then ret.Expand()
        Me.ViewChanges.Manager = False
        Return ret
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "convection"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "convectionbc"
        End Get
    End Property
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
                                     ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        Dim f As New frmSelectionPropertyEditor
        f.Text = DefaultName
        namedSelections.PopulateComboBox(f.cboNS, NamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        Dim lcl As New List(Of ILoadComponentEditor)
        ' Takes the first editor from each scalar, in this order, because the OK branch reads
        ' ambient temperature from LoadControls(0) and the coefficient from LoadControls(1).
        lcl.Add((Me.AmbientTemperature.UiEditControls(allowTimeDependence, "Ambient temperature", True))(0)) : lcl.Add((Me.HeatTransferCoefficient.UiEditControls(allowTimeDependence, "Heat transfer coefficient", True))(0))
        f.SetLoadComponents(lcl, allowTimeDependence, Nothing)

        If CommonCode.UIState.ShowForm(f, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, f.cboNS)
            Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature, f.LoadControls(0), Nothing)
            Me.HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, f.LoadControls(1), Nothing)
            Return True
        End If
        Return False
    End Function
    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Faces only, matching Apply, which walks FacesInSelection.
        Return SelectionType.Faces
    End Function
    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
        ' Rebuilds the symbol buffer on every render call.
        CreateSymbols(Display, model, slimDXDevice).Render(True, False)
    End Sub
    Private Function CreateSymbols(ByRef displayInfo As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        ' With no selection, an empty buffer is drawn.
        If NamedSelection Is Nothing Then Return New VertexBufferWrapper(slimDXDevice)
        ' Counts only visible faces, so that the array sized below holds exactly one arrow per
        ' drawn face.
        Dim FaceCount As Integer = 0
        For Each face In NamedSelection.FacesOrdered
            If Model.Element(face.ElemID).Visible Then FaceCount += 1
        Next
        ' This scratch array exists only to learn how many vertices one arrow uses. FirstIndex is
        ' reset afterwards, so that first write is discarded.
        Dim Vertices(100) As SlimDXCommon.VertexPositionColor2
        Dim FirstIndex As Integer
        Dim VertexPerElement As Integer = MakeConvectionArrow(Vertices, FirstIndex)
        ' With 14 vertices per arrow, 3 visible faces give 42 vertices, indices 0 to 41.
        ReDim Vertices(FaceCount * VertexPerElement - 1)
        FirstIndex = 0
        ' p is the screen projection of the origin. Each arrow is scaled and placed around it in
        ' screen space, then unprojected, so its size follows the display scale factors.
        Dim p As New SlimDX.Vector3
        p = displayInfo.ProjectPoint(p)
        For Each f In NamedSelection.FacesOrdered
            If Model.Element(f.ElemID).Visible Then
                Dim TempFirst As Integer = MakeConvectionArrow(Vertices, FirstIndex)
                ' MakeConvectionArrow has already advanced FirstIndex by TempFirst, so this range
                ' covers exactly the arrow just written.
                For i = FirstIndex - TempFirst To FirstIndex - 1
                    Vertices(i).Position *= CSng(displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor)
                    Vertices(i).Position.X += p.X
                    Vertices(i).Position.Y += p.Y
                    ' Z is set rather than added, which puts the whole arrow at the origin's
                    ' projected depth before it is unprojected.
                    Vertices(i).Position.Z = p.Z
                    'back out
                    Vertices(i).Position = displayInfo.UnProjectPoint(Vertices(i).Position)
                Next

                ' Face centers come from the display cache pose, so the arrow follows the
                ' displayed element position.
                Dim ElemPoseCache As ElementPose = Model.DisplayCache.Pose(f.ElemID)
                Dim center As SlimDX.Vector3 = (Model.Element(f.ElemID).FaceCenterApproxForDisplay(f.FaceID, ElemPoseCache).ToVector3())
                For i = FirstIndex - TempFirst To FirstIndex - 1
                    Vertices(i).Position += center
                Next
            End If
        Next
        ' LineList pairs consecutive vertices into segments, so each 14-vertex arrow draws 7
        ' lines.
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, Vertices, False)
    End Function
    ''' <summary>
    ''' Writes one arrow as 14 vertices starting at VertexIndex, advances VertexIndex by 14 and
    ''' returns 14. The caller must leave room for indices VertexIndex to VertexIndex+13, and q(0)
    ''' is never used.
    ''' </summary>
    Private Function MakeConvectionArrow(ByRef Vertices() As SlimDXCommon.VertexPositionColor2, ByRef VertexIndex As Integer) As Integer
        Dim q(8) As SlimDXCommon.VertexPositionColor2
        q(1).Position.X = -2.0369792!
        q(1).Position.Y = 2.6443179!
        q(1).Color = -30720
        q(2).Position.X = -0.021429295!
        q(2).Position.Y = 7.511068!
        q(2).Color = -30720
        q(3).Position.X = 3.7032206!
        q(3).Position.Y = -11.214782!
        q(3).Color = -30720
        q(4).Position.X = -2.0369792!
        q(4).Position.Y = -2.6233823!
        q(4).Color = -30720
        q(5).Position.X = 3.7032206!
        q(5).Position.Y = 11.235718!
        q(5).Color = -30720
        q(6).Position.X = -0.021429295!
        q(6).Position.Y = -7.4901323!
        q(6).Color = -30720
        q(7).Position.X = -2.3791265!
        q(7).Position.Y = -9.69759!
        q(7).Color = -30720
        q(8).Position.X = 2.870724!
        q(8).Position.Y = -5.5310416!
        q(8).Color = -30720

        ' The vertices form seven pairs; the 5-2, 2-1, 1-4, 4-6 and 6-3 pairs make a chain, and
        ' 3-8 and 3-7 start from the same point.
        Vertices(VertexIndex + 0) = q(5)
        Vertices(VertexIndex + 1) = q(2)
        Vertices(VertexIndex + 2) = q(2)
        Vertices(VertexIndex + 3) = q(1)
        Vertices(VertexIndex + 4) = q(1)
        Vertices(VertexIndex + 5) = q(4)
        Vertices(VertexIndex + 6) = q(4)
        Vertices(VertexIndex + 7) = q(6)
        Vertices(VertexIndex + 8) = q(6)
        Vertices(VertexIndex + 9) = q(3)
        Vertices(VertexIndex + 10) = q(3)
        Vertices(VertexIndex + 11) = q(8)
        Vertices(VertexIndex + 12) = q(3)
        Vertices(VertexIndex + 13) = q(7)

        VertexIndex += 14
        Return 14
    End Function

    ''' <summary>
    ''' Convection is valid for the internal and CCX solvers, and only in thermal steady or
    ''' transient analyses.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds both scalars in the new unit system, converting stored numbers only when
    ''' convertValues is True, and marks the manager view as changed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.AmbientTemperature = New LoadScalar(AmbientTemperature, newSystem, convertValues)
        Me.HeatTransferCoefficient = New LoadScalar(HeatTransferCoefficient, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.AmbientTemperature.UpdateUnitSystem(system)
        Me.HeatTransferCoefficient.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Graphs at most one value. Ambient temperature wins when both depend on time, and nothing is
    ''' shown when neither does.
    ''' </summary>
    Public Overrides Sub ShowGraph()
        If Me.AmbientTemperature.Component.DependsOnTime Then
            Me.AmbientTemperature.ShowGraph(Me, "Ambient temperature", 0.0, Double.PositiveInfinity)
        ElseIf Me.HeatTransferCoefficient.Component.DependsOnTime Then
            Me.HeatTransferCoefficient.ShowGraph(Me, "Heat transfer coefficient", 0.0, Double.PositiveInfinity)
        End If
    End Sub
    ''' <summary>
    ''' Returns the field itself, so changes made through it affect this load.
    ''' </summary>
    Public Function AmbientTemperatureLoad() As LoadScalar
        Return AmbientTemperature
    End Function
    Public Function HeatTransferCoeffLoad() As LoadScalar
        Return HeatTransferCoefficient
    End Function

    Protected Overrides Sub InstantiateValues()
        AmbientTemperature = New LoadScalar()
        HeatTransferCoefficient = New LoadScalar()
    End Sub
    ''' <summary>
    ''' Exposes the two values under the names "ambienttemp" and "coefficient".
    ''' </summary>
    Public Overrides Function ComponentsByName() As CommonCode.LoadComponentsByName
        Dim lcbn As New LoadComponentsByName
        lcbn.AddScalar(AmbientTemperature, QuantityType.Temperature, "ambienttemp")
        lcbn.AddScalar(HeatTransferCoefficient, QuantityType.HeatFluxPerUnitTemperature, "coefficient")
        Return lcbn
    End Function
End Class
