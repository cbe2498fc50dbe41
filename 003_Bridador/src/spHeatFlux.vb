''' <summary>
''' Applies a heat flux per unit area to a face selection, held as a LoadScalar that may depend on
''' position and time. ApplyLoads and ApplyLoadsAtTime both route through ApplyToSelection, which
''' integrates the flux over each face and hands one value per face node to the equations as a
''' HeatFlux point load. SamplingPointsForCcx reuses that path with a recording function to collect
''' the evaluation positions. EditUI, ChangeUnits, ComponentsByName and the tree summary all read or
''' replace the same ScalarValue. ValidityAnalysisType limits the load to steady and transient 3D
''' thermal analyses with the CCX or internal solver.
''' </summary>
Friend Class spHeatFlux
    Inherits SelectionPropertyBaseWithNamedSelection

    'Members specific to this type:
    Private ScalarValue As LoadScalar

    ''' <summary>
    ''' EditUI combines this with the caller's flag, so time dependence is offered only when both
    ''' allow it.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = True

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsname = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(nsname)
    End Sub
    ''' <summary>
    ''' Builds a constant flux from a plain number in PowerPerUnitArea units.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal value As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.ScalarValue = New LoadScalar(QuantityType.PowerPerUnitArea, value)
        Me.NamedSelection = namedSelection
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' The steady form evaluates the flux by position only; ApplyLoadsAtTime captures its time
        ' in the closure and evaluates by both time and position.
        Me.ApplyToSelection(model,
                            Function(position) Me.ScalarValue.Component.NativeValue(position),
                            AddressOf equations.ApplyLoad,
                            poses)
    End Sub
    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))

        Me.ApplyToSelection(model,
                            Function(position) Me.ScalarValue.Component.NativeValue(time, position),
                            AddressOf equations.ApplyLoad,
                            poses)
    End Sub

    ''' <summary>
    ''' For each selected face, FaceIntegral in ScalarToScalarPerNode mode integrates the flux over
    ''' the face. It returns one column whose entries 1 to NumFaceNodes are the nodal shares, and
    ''' each is applied to the matching global node. poses is indexed by element ID, so it must hold
    ''' an entry for every element on a selected face.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal heatFlux As DelegateVectorToDouble, ByVal applyLoad As DelegateApplyLoad, ByVal poses As List(Of ElementPose))
        For Each face In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            Dim values(20) As Double
            Dim faceWrapper As New FaceWrapper(model.Element(face.ElemID), face.FaceID)

            values = ElementMatrices.FaceIntegral(faceWrapper, ElementMatrices.IntegralMode.ScalarToScalarPerNode, Nothing, False, Nothing, heatFlux, Nothing, Nothing, Nothing, True, False, poses(face.ElemID)).Column(1)
            For i As Integer = 1 To faceWrapper.NumFaceNodes
                applyLoad(faceWrapper.NodeId(i), PointLoad.PointLoadType.HeatFlux, values(i))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Computes no loads. Instead it runs ApplyToSelection with a function that records each
    ''' position it is asked for and returns 0, and with a dummy loadable, so the list holds every
    ''' point the face integration samples, in the order visited.
    ''' </summary>
    Public Function SamplingPointsForCcx(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As List(Of VectorDouble)
        Dim points As New List(Of VectorDouble)
        If Me.ScalarValue.Component.DependsOnPosition Then
            Me.ApplyToSelection(model,
                                Function(position As VectorDouble) As Double
                                    points.Add(position)
                                    Return 0
                                End Function,
                                AddressOf (New LoadableDummy).ApplyLoad,
                                poses)
        End If
        ' A position-independent flux, or a selection with no faces, yields a single Nothing
        ' entry, so callers always receive at least one point.
        If points.Count = 0 Then points.Add(Nothing)
        Return points
    End Function

    'Padding members:
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' ScalarValue is deep-copied so that editing the copy's flux cannot change this one.
        Return New spHeatFlux(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy}
    End Function
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "heat flux"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatflux"
        End Get
    End Property
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And spHeatFlux.CanAllowTimeDependence
        Dim frm As New frmSelectionPropertyEditor
        frm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, Me.AllowedSelectionTypes, Me.DefaultName, True, False)
        frm.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, "", True), allowTimeDependence, Nothing)

        If UIState.ShowForm(frm, True) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
            ' The edited value replaces ScalarValue with a new LoadScalar built from the single
            ' control, always in PowerPerUnitArea.
            Me.ScalarValue = New LoadScalar(QuantityType.PowerPerUnitArea, frm.LoadControls(0), Nothing)
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        ' Always True, so the time-dependence check below depends only on the caller's flag.
        Dim allowTimeDependent = True
        ' The label carries the flux summary, so it changes whenever ScalarValue does.
        Dim node = New ManagerCustomTreeNode(Me.DisplayName & Me.ScalarValue.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 54, "")
        SelectionPropertyHelper.ShowSuppressState(node, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            node.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, node, Me.AllowedSelectionTypes(), Me.NamedSelection, Me.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(node, allowTimeDependence And allowTimeDependent, True, Me.ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue, Nothing)
            SelectionPropertyHelper.PyramidFaceErrorCheck(node, model, Me.NamedSelection, Me.DefaultName)
        End If

        If Me.ManagerNodeExpanded Then node.Expand()
        Me.ViewChanges.Manager = False
        Return node
    End Function
    Public Overrides Sub ShowGraph()
        Me.ScalarValue.ShowGraph(Me, Me.DefaultName, 0, Double.PositiveInfinity)
    End Sub
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter)
        Writer.WriteStartElement(spHeatFlux.TypeName)
        Writer.WriteAttributeString("selection", "", Me.NsName)
        Me.WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        Return {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, Me.NamedSelection)}
    End Function
    ''' <summary>
    ''' Only the CCX and internal solvers accept a heat flux, and only for ThermalSteady3D or
    ''' ThermalTransient3D; every other pair gives False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.CCX, SolverType.Internal
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Replaces the scalar with one in the new unit system, converting the number when
        ' convertValues is set. It then flags the manager view, because the tree label shows the
        ' value.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub
    ReadOnly Property HeatFlux() As LoadScalar
        Get
            Return Me.ScalarValue
        End Get
    End Property
    Protected Overrides Sub InstantiateValues()
        Me.ScalarValue = New LoadScalar
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim namedComponents As New LoadComponentsByName
        ' Exposes the flux under the component name "value".
        namedComponents.AddScalar(Me.ScalarValue, QuantityType.PowerPerUnitArea, "value")
        Return namedComponents
    End Function
End Class
