' Defines a total heat flow rate load on a named selection and turns it into nodal heat-flux
' loads, along with editing, tree display, drawing and liml writing. The value is held in one
' power LoadScalar. ApplyLoads and ApplyLoadsAtTime read it, without time or at a given time, and
' pass it to ApplyToSelection. ApplyToSelection spreads the total over the selection's elements by
' volume, else over its faces by area, else evenly over its nodes. EditUI and ChangeUnits set
' ViewChanges.Manager, and ManagerTreeNode clears it after rebuilding the node.
Imports System.Xml.XPath

''' <summary>
''' Step of base type acting on Nodes.  Holds load/support values.  Operations for Manager TreeView.
''' </summary>
Friend Class spHeatFlow
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Total heat flow rate as a power quantity; read by the apply methods, replaced by EditUI and
    ''' ChangeUnits, and created empty by InstantiateValues.
    ''' </summary>
    Private ScalarValue As LoadScalar

    ''' <summary>Can this object be time-dependent?</summary>
    Const CanAllowTimeDependence As Boolean = True
    ''' <summary>Can the value depend on position?  (Simple boolean since it also depends on analysis</summary>
    Const AllowPositionDependence As Boolean = False

    ''' <summary>Constructor</summary>
    ''' <param name="namedSelection">Named selection to act on.  Also determines type of named selection this can act on.</param>
    ''' <param name="configurations">List of configurations for this step</param>
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub


    ''' <exception cref="System.Exception">Bad liml file</exception>
    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection,
                  ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Only the selection name is read, from the attribute WriteLimlFile writes, and it is
        ' resolved against the supplied collection; ScalarValue is not set by this constructor.
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selectionName)

    End Sub

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal value As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Wraps the plain number as a power LoadScalar, the same quantity type EditUI and
        ' ComponentsByName use.
        Me.ScalarValue = New LoadScalar(QuantityType.Power, value)
        Me.NamedSelection = namedSelection
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Uses the value without time dependence and sends each nodal contribution straight to the
        ' equations' ApplyLoad.
        ApplyToSelection(model, ScalarValue.NativeValueTimeless, AddressOf equations.ApplyLoad, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double,
             ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' Same path as ApplyLoads but with the value taken at the given time, so a time-varying
        ' rate is redistributed at each call.
        ApplyToSelection(model, ScalarValue.NativeValueAtTime(time), AddressOf equations.ApplyLoad, poses)
    End Sub

    ''' <summary>
    ''' Distributes the total heatFlowRate in tiers: over elements by volume, then over faces by
    ''' area only if the volume total is zero, then equally over nodes only if the area total is
    ''' also zero.
    ''' </summary>
    Public Sub ApplyToSelection(ByVal model As ModelData, ByVal heatFlowRate As Double, ByVal applyLoad As DelegateApplyLoad, ByVal poses As List(Of ElementPose))
        Dim totalVolume As Double = 0.0
        ' First pass sums the selected elements' volumes at their poses; it must finish before the
        ' second pass because every element's density uses the total.
        For Each el As Integer In model.NamedSelections.ElementsInSelection(model, False, Me.NamedSelection)
            totalVolume += model.ElementVolume(el, poses(el), False)
        Next

        For Each el As Integer In model.NamedSelections.ElementsInSelection(model, False, Me.NamedSelection)
            Dim elem As ElementWrapper = model.Element(el)
            ' Volume density of the whole rate: 100 over elements of volume 2 and 3 gives a total
            ' of 5, so each element gets the constant 20, passed as a position-independent
            ' function to the body-load integration.
            Dim heatFluxDensity = heatFlowRate / totalVolume
            Dim nodal_loads() = ElementMatrices.Get1DofBodyLoad(elem, Function(position) heatFluxDensity, Nothing, poses(el))
            ' Etype serves as the node count here; nodal_loads and the element's node ids are both
            ' indexed from 1.
            For i As Integer = 1 To elem.Etype
                applyLoad(elem(i), PointLoad.PointLoadType.HeatFlux, nodal_loads(i))
            Next
        Next

        ' Declared outside the face branch so the node fallback below can test it; it stays 0 when
        ' the element tier ran.
        Dim areaSum As Double = 0
        ' Reached when the volume total is zero, as with a selection holding no elements; the rate
        ' is then spread over the selected faces as a uniform flux.
        If totalVolume = 0 Then
            ' no elements, do by nodes
            ' find total face area, or number of nodes, or both
            ' apply on faces as a flux
            For Each af As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                Dim elem As ElementWrapper = model.Element(af.ElemID)
                areaSum += elem.AreaOfFace(af.FaceID, poses(af.ElemID), Nothing)
            Next

            For Each af As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                ' convert flux to nodal flow rates
                Dim nodal_loads As Double() = New Double(20) {}
                Dim f As FaceWrapper = New FaceWrapper(model.Element(af.ElemID), af.FaceID)

                ' Integrates the uniform flux heatFlowRate/areaSum over this face and takes column
                ' 1 as the nodal flow rates; 100 over faces of area 4 and 6 gives a flux of 10 per
                ' unit area.
                nodal_loads = ElementMatrices.FaceIntegral(f, 1, Nothing, False, Nothing, Function(position) heatFlowRate / areaSum, Nothing, Nothing, Nothing, True, False,
                                                           poses(af.ElemID)).Column(1)
                Dim nf As Integer = f.NumFaceNodes
                For i As Integer = 1 To nf
                    applyLoad(f.NodeId(i), PointLoad.PointLoadType.HeatFlux, nodal_loads(i))
                Next
            Next
        End If

        ' Last resort for a node-only selection, reached only when both the volume total and the
        ' area total are zero.
        If areaSum = 0 And totalVolume = 0 Then

            Dim numNodes As Integer = 0
            ' Nodes are counted in a separate pass because each share needs the total: 100 over 4
            ' nodes gives 25 to each.
            For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                numNodes += 1
            Next

            Dim heatFluxPerNode = heatFlowRate / numNodes
            For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                applyLoad(node, PointLoad.PointLoadType.HeatFlux, heatFluxPerNode)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Copies only ViewChanges and a deep copy of the value into a fresh instance built with no
    ''' selection or configurations.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim s As New spHeatFlow(Nothing, Nothing)
        s.ViewChanges = Me.ViewChanges
        s.ScalarValue = Me.ScalarValue.DeepCopy

        Return s
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Shared so the name is available without an instance; EditUI uses it as the dialog title and
    ''' passes it to PopulateComboBox.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "heat flow rate"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatflow"
        End Get
    End Property


    ''' <summary>
    ''' Time dependence is offered only if both the caller and CanAllowTimeDependence allow it; the
    ''' selection and value are replaced, and True is returned, only when the dialog closes with OK.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
             ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' if so, allow edit
        ' if not, open properties dialog for ns
        ' Edit
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmTemperature As New frmSelectionPropertyEditor()
        frmTemperature.Text = DefaultName
        namedSelections.PopulateComboBox(frmTemperature.cboNS, NamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        frmTemperature.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)
        If UIState.ShowForm(frmTemperature, True, Nothing) = DialogResult.OK Then
            ' Flags the manager tree for rebuild; ManagerTreeNode clears the flag again.
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frmTemperature.cboNS)
            ' Rebuilds the value as a power quantity from the first load control.
            Me.ScalarValue = New LoadScalar(QuantityType.Power, frmTemperature.LoadControls(0), Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean,
             ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode

        ' "Create value text
        Dim createValueText As String = Me.ScalarValue.SummaryForManager()
        Dim myCustTreeNode As New ManagerCustomTreeNode(Me.DisplayName & createValueText, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 53, "")

        SelectionPropertyHelper.ShowSuppressState(myCustTreeNode, Me.SuppressedSomehow(container))
        ' add back in named selecton tree node
        If Me.NamedSelection IsNot Nothing AndAlso (Not Me.NamedSelection.Hidden) Then
            myCustTreeNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        ' Validity checks are skipped for suppressed loads; the component check passes False for
        ' position dependence, in line with AllowPositionDependence.
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, myCustTreeNode, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(myCustTreeNode, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue, Nothing)
            SelectionPropertyHelper.PyramidFaceErrorCheck(myCustTreeNode, model, NamedSelection, DefaultName)
        End If

        If Me.ManagerNodeExpanded Then myCustTreeNode.Expand()
        ' Clears the flag set by EditUI and ChangeUnits now that the node shows the current state.
        Me.ViewChanges.Manager = False
        Return myCustTreeNode
    End Function

    Public Overrides Sub ShowGraph()
        ' Graph range starts at 0 with no upper bound.
        ScalarValue.ShowGraph(Me, DefaultName, 0.0, Double.PositiveInfinity)
    End Sub

    ''' <summary>
    ''' Writes the selection name as the attribute the XPath constructor reads back, then the common
    ''' data.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        ' reference
        Writer.WriteAttributeString("selection", "", NsName)

        Me.WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The three flags correspond to the three tiers of ApplyToSelection: elements, faces and
    ''' nodes.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        Return New VertexBufferWrapper() {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, NamedSelection)}
    End Function

    ''' <summary>
    ''' Other solvers return False whatever the analysis type.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.Ccx
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Updates the unit system in place without flagging the manager tree, unlike ChangeUnits.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

    Public ReadOnly Property HeatFlowRate As LoadScalar
        Get
            Return Me.ScalarValue
        End Get
    End Property

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar
    End Sub

    ''' <summary>
    ''' Exposes the single value as power under the name value.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim list As New LoadComponentsByName
        list.AddScalar(Me.ScalarValue, QuantityType.Power, "value")
        Return list
    End Function

End Class
