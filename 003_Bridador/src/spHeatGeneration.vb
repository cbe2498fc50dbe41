' Defines an internal heat generation load, a rate per unit volume that may vary with position and
' time, and turns it into nodal heat-flux loads over the selected elements. ApplyLoads and
' ApplyLoadsAtTime each wrap the LoadScalar in a position function, with the second fixing the
' time. Both pass that function to ApplyToSelection for body-load integration element by element.
' SamplingPointsForCcx reuses the same path with a recording function and a dummy loadable to
' collect the positions where the value is evaluated.
Imports System.Xml.XPath

''' <summary>
''' Step of base type acting on Nodes.  Holds load/support values.  Operations for Manager TreeView.
''' </summary>
Friend Class spHeatGeneration
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Heat generation rate per unit volume; unlike the heat flow value, it may depend on position.
    ''' </summary>
    Private ScalarValue As LoadScalar

    ''' <summary>Can this object be time-dependent?</summary>
    Const CanAllowTimeDependence As Boolean = True
    ''' <summary>Can the value depend on position?  (Simple boolean since it also depends on analysis</summary>
    Const AllowPositionDependence As Boolean = True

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
        ' Reads only the selection name, written by WriteLimlFile; ScalarValue is not set in this
        ' constructor.
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selectionName)
    End Sub


    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' The lambda reads ScalarValue each time it is called, so every evaluated position gets
        ' its own value.
        ApplyToSelection(model, Function(position) Me.ScalarValue.Component.NativeValue(position), AddressOf equations.ApplyLoad, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double,
             ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' The lambda captures time, so every position in this pass is evaluated at the same
        ' instant.
        ApplyToSelection(model, Function(position) Me.ScalarValue.Component.NativeValue(time, position), AddressOf equations.ApplyLoad, poses)
    End Sub

    ''' <summary>
    ''' Walks elements only, matching AllowedSelectionTypes; no volume normalisation is done because
    ''' the value is already per unit volume, and Get1DofBodyLoad calls heatGenerationRate with
    ''' positions.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal heatGenerationRate As DelegateVectorToDouble,
                                 ByVal applyLoad As DelegateApplyLoad, ByVal poses As List(Of ElementPose))
        For Each el As Integer In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
            Dim elem As ElementWrapper = model.Element(el)

            Dim nodal_loads() = ElementMatrices.Get1DofBodyLoad(elem, heatGenerationRate, Nothing, poses(el))
            ' Nodes run from 1 to Etype, the same indexing used for nodal_loads.
            For i As Integer = 1 To elem.Etype
                applyLoad(elem(i), PointLoad.PointLoadType.HeatFlux, nodal_loads(i))
            Next
        Next
    End Sub


    ''' <summary>
    ''' For a position-dependent value, runs ApplyToSelection with a function that records each
    ''' position it is given and returns 0, sending the zero loads to a LoadableDummy rather than
    ''' real equations.
    ''' </summary>
    Public Function SamplingPointsForCcx(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As List(Of VectorDouble)
        Dim sampling_points As New List(Of VectorDouble)

        If ScalarValue.Component.DependsOnPosition() Then

            ApplyToSelection(model, Function(position)
                                        sampling_points.Add(position)
                                        Return 0.0
                                    End Function, AddressOf New LoadableDummy().ApplyLoad, poses)
        End If
        ' A value that does not depend on position, or a selection with no elements, yields one
        ' default VectorDouble, so the list is never empty.
        If sampling_points.Count = 0 Then
            sampling_points.Add(New VectorDouble())
        End If
        Return sampling_points
    End Function

    ''' <summary>
    ''' Copies only ViewChanges and a deep copy of the value into a fresh instance built with no
    ''' selection or configurations.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim s As New spHeatGeneration(Nothing, Nothing)
        s.ViewChanges = Me.ViewChanges
        s.ScalarValue = Me.ScalarValue.DeepCopy

        Return s
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "internal heat generation"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatgeneration"
        End Get
    End Property

    ''' <summary>
    ''' Time dependence is offered only if both the caller and CanAllowTimeDependence allow it; on
    ''' OK the selection and value are replaced and True is returned, otherwise nothing changes.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
             ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' if so, allow edit
        ' if not, open properties dialog for ns
        ' Edit
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmTemperature As New frmSelectionPropertyEditor()
        frmTemperature.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frmTemperature.cboNS, Me.NamedSelection, AllowedSelectionTypes(), Me.DefaultName, True, False)
        frmTemperature.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, "", True), allowTimeDependence, Nothing)
        If UIState.ShowForm(frmTemperature, True, Nothing) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frmTemperature.cboNS)
            ' Rebuilt as power per unit volume from the first load control.
            Me.ScalarValue = New LoadScalar(QuantityType.PowerPerUnitVolume, frmTemperature.LoadControls(0), Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The component check is passed AllowPositionDependence, which is True, and no pyramid face
    ''' check is made.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        ' "Create value text
        Dim createValueText As String = Me.ScalarValue.SummaryForManager()
        Dim myCustTreeNode As New ManagerCustomTreeNode(Me.DisplayName & createValueText, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 55, "")

        SelectionPropertyHelper.ShowSuppressState(myCustTreeNode, Me.SuppressedSomehow(container))
        ' add back in named selection tree node
        If Me.NamedSelection IsNot Nothing AndAlso (Not Me.NamedSelection.Hidden) Then
            myCustTreeNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not Me.SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, myCustTreeNode, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(myCustTreeNode, allowTimeDependence And CanAllowTimeDependence, AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue, Nothing)
        End If
        If Me.ManagerNodeExpanded Then myCustTreeNode.Expand()
        ' Clears the flag set by EditUI and ChangeUnits.
        Me.ViewChanges.Manager = False
        Return myCustTreeNode
    End Function

    Public Overrides Sub ShowGraph()
        ScalarValue.ShowGraph(Me, DefaultName, 0.0, Double.PositiveInfinity)
    End Sub

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' Element named by TypeName, carrying the selection attribute that the XPath constructor
        ' reads.
        Writer.WriteStartElement(TypeName)
        ' reference
        Writer.WriteAttributeString("selection", "", NsName)

        Me.WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Elements only, since ApplyToSelection and SamplingPointsForCcx walk only elements.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of VertexBufferWrapper)
        Return New VertexBufferWrapper() {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, NamedSelection)}
    End Function
    ''' <summary>
    ''' True only for the Internal and Ccx solvers in 3D steady or transient thermal analysis.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.Ccx
                Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Replaces the value in the new unit system and flags the manager tree; UpdateUnitSystem below
    ''' does not flag it.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
    Public ReadOnly Property HeatGenerationRate() As LoadScalar
        Get
            Return ScalarValue
        End Get
    End Property

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar
    End Sub

    ''' <summary>
    ''' Exposes the value as power per unit volume under the name value.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim list As New LoadComponentsByName
        list.AddScalar(Me.ScalarValue, QuantityType.PowerPerUnitVolume, "value")
        Return list
    End Function
End Class
