' Models a charge load on a named selection and turns it into nodal point charges for the equation
' system. ApplyLoads tries three ways of spreading the one scalar value, in order: over the volume
' of the selected elements, then over the area of the selected faces if that volume total is zero,
' then evenly over the selected nodes if both totals are zero. The rest of the class edits the
' value in a form, shows it as a manager tree node with error checks, writes it to XML under
' TypeName, and copies or converts it as a whole. Only the timeless native value is ever read,
' because time dependence is forced off.
Option Explicit On
Option Strict On
Imports Bridador.CommonCode
Imports Bridador.CommonCode.Utilities
Friend Class spCharge
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' The single charge quantity. It is created by InstantiateValues and replaced, not mutated, by
    ''' EditUI and ChangeUnits.
    ''' </summary>
    Private ScalarValue As LoadScalar
    ''' <summary>
    ''' EditUI and ManagerTreeNode AND this constant with the caller's flag, so time dependence is
    ''' off for this load whatever the caller passes.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.new(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Reads only the selection name, from the same "selection" attribute that WriteLimlFile
    ''' writes. The charge value is not read in this constructor.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim nsname As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName((nsname))
    End Sub
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' DC current 3D analyses get no charge loads at all.
        If model.AnalysisType = AnalysisTypeType.DCCurrent3D Then Return
        ' Holds the summed ElementVolume of the selected elements. It stays 0 when the selection
        ' has no elements, which switches ApplyLoads to the face path.
        Dim Area As Double = 0
        For Each e In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
            Area += model.ElementVolume(e, poses(e), False)
        Next
        ' Each element gets a uniform density of -value/Area. For example, a value of 6 over
        ' elements of volume 1 and 2 gives a density of -2 in both.
        For Each e In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
            Dim elem = model.Element(e)
            'same loads applied to all elements, but divide by area - effectively the load density per element.
            Dim loads As Double() = ElementMatrices.Get1DofBodyLoad(elem, Function(position) -Me.ScalarValue.NativeValueTimeless / Area, Nothing, poses(e))
            ' EType serves as the node count, and the loads array is indexed from 1 to match
            ' elem(j).
            For j = 1 To elem.EType
                equations.ApplyLoad(elem(j), PointLoad.PointLoadType.PointCharge, loads(j))
            Next
        Next
        Dim AreaFace As Double = 0
        ' The face path runs only when the element volume total is exactly zero.
        If Area = 0 Then
            For Each f In model.NamedSelections.FacesInSelection(NamedSelection)
                AreaFace += model.Element(f.ElemID).AreaOfFace(f.FaceID, poses(f.ElemID), Nothing)
            Next
            ' Each face gets a surface density of -value/AreaFace. Column 1 of the integral holds
            ' one load per face node, indexed from 1.
            For Each f In model.NamedSelections.FacesInSelection(NamedSelection)
                Dim Face As FaceWrapper = model.Element(f.ElemID).Face(f.FaceID)
                'same loads applied to all elements, but divide by area - effectively the load density per element.
                Dim loads As Double() = ElementMatrices.FaceIntegral(Face, ElementMatrices.IntegralMode.IntegrateResults, _
                    Nothing, False, Nothing, Function(position) -Me.ScalarValue.NativeValueTimeless() / AreaFace, Nothing, Nothing, Nothing, True, False, poses(f.ElemID)).Column(1)
                For j = 1 To Face.NumFaceNodes
                    equations.ApplyLoad(Face.NodeId(j), PointLoad.PointLoadType.PointCharge, loads(j))
                Next
            Next
        End If
        ' This is the last fallback. Each selected node gets -value/count, so a value of 6 over 3
        ' nodes gives -2 per node. An empty node set means the loop never runs.
        If AreaFace = 0 And Area = 0 Then
            Dim count As Integer = model.NamedSelections.NodesInSelection(model, False, NamedSelection).Count
            For Each NodeId As Integer In model.NamedSelections.NodesInSelection(model, False, NamedSelection)
                equations.ApplyLoad(NodeId, PointLoad.PointLoadType.PointCharge, -Me.ScalarValue.NativeValueTimeless / count)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Builds the copy with no selection or configurations, shares the ViewChanges object, and
    ''' deep-copies the scalar.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spCharge(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, _
            .ScalarValue = Me.ScalarValue.DeepCopy()}
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "charge"
        End Get
    End Property
    ''' <summary>
    ''' This is the XML element name that WriteLimlFile writes.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "electriccharge"
        End Get
    End Property
    ''' <summary>
    ''' Shows the editor form. On OK it replaces the selection and the value, flags the manager view
    ''' and returns True. Any other result leaves the state unchanged and returns False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
                                     ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        Dim f As New frmSelectionPropertyEditor
        f.Text = DefaultName
        namedSelections.PopulateComboBox(f.cboNS, NamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        f.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)

        If CommonCode.UIState.ShowForm(f, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, f.cboNS)
            ' Builds a fresh Charge scalar from the form's first load control.
            Me.ScalarValue = New LoadScalar(QuantityType.Charge, f.LoadControls(0), Nothing)
            Return True
        End If
        Return False
    End Function
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, _
            ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        ' The label is the display name followed by the value's summary text.
        Dim ret As New ManagerCustomTreeNode(DisplayName & Me.ScalarValue.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 44, "")

        SelectionPropertyHelper.ShowSuppressState(ret, Me.SuppressedSomehow(container))

        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            ret.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        ' Suppressed loads skip both error checks.
        If Me.SuppressedSomehow(container) = False Then
            SelectionPropertyHelper.ErrorCheck(model, ret, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(ret, allowTimeDependence And CanAllowTimeDependence, AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue, Nothing)
        End If

        If ManagerNodeExpanded Then ret.Expand()
        ' Clears the manager change flag once the node has been rebuilt from the current state.
        Me.ViewChanges.Manager = False
        Return ret
    End Function

    ''' <summary>
    ''' Writes the selection attribute here, and WriteLimlFileCommon adds the remaining content
    ''' inside the same element.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
  

    ''' <summary>
    ''' Elements, nodes and faces are the three selection kinds that ApplyLoads has a path for.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements Or SelectionType.Nodes Or SelectionType.Faces
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As System.Collections.Generic.IList(Of CommonCode.VertexBufferWrapper)
        Return New VertexBufferWrapper() {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, NamedSelection)}
    End Function
    ''' <summary>
    ''' Valid only for the internal solver with a Static3D analysis. ManagerTreeNode passes this
    ''' result into both error checks.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return solver = SolverType.Internal And _
            analysisType = AnalysisTypeType.Static3D
    End Function
    ''' <summary>
    ''' Rebuilds the scalar in the new unit system, converting stored numbers only when
    ''' convertValues is True, and marks the manager view as changed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
    End Sub
    ''' <summary>
    ''' Exposes the charge under the name "value".
    ''' </summary>
    Public Overrides Function ComponentsByName() As CommonCode.LoadComponentsByName
        Dim lcbn As New LoadComponentsByName
        lcbn.AddScalar(ScalarValue, QuantityType.Charge, "value")
        Return lcbn
    End Function
End Class
