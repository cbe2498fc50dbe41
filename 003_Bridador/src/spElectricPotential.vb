' Defines an electric potential (voltage) condition on a named selection: it holds one scalar
' voltage and, at solve time, turns it into one constraint per node of that selection. Instances
' are built directly, from an XML element's "selection" attribute, or by deep copy. They are then
' edited in a dialog, listed in the manager tree with error checks, written back as a "voltage"
' element and drawn as circles. Editing and unit changes rebuild the scalar and set
' ViewChanges.Manager, which ManagerTreeNode clears after rebuilding the node. The condition is
' only valid with the internal solver in DC current or static 3D analyses.
Imports System.Xml, System.Xml.XPath
Imports SlimDX.Direct3D9

Friend Class spElectricPotential
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' The voltage value. Callers read it through NativeValueTimeless, so only its time-independent
    ''' native value reaches constraints and PotentialNative. The first two constructors do not
    ''' assign it.
    ''' </summary>
    Private ScalarValue As LoadScalar

    ''' <summary>
    ''' False, so time dependence is never offered for this condition. EditUI and ManagerTreeNode
    ''' redeclare it locally with the same value.
    ''' </summary>
    Const CanAllowTimeDependence As Boolean = False
    Const AllowPositionDependence As Boolean = False
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Only the selection name is read here. It is resolved against the supplied collection, so
        ' the collection must already hold that selection.
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selName)
    End Sub
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal potential As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.ScalarValue = New LoadScalar(QuantityType.Voltage, potential)
        Me.NamedSelection = namedSelection
    End Sub
    Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal poses As System.Collections.Generic.List(Of ElementPose))
        ' Each node of the selection gets its own constraint, and all of them carry the same
        ' timeless native voltage.
        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, True, Me.NamedSelection)
            target.AddMpc(New MpcLowLevel(nd, PointLoad.PointLoadType.ElectricPotential, Me.ScalarValue.NativeValueTimeless))
        Next
    End Sub
    Public ReadOnly Property PotentialNative As Double
        Get
            Return Me.ScalarValue.NativeValueTimeless
        End Get
    End Property
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' The copy gets no named selection or configurations from this call. The scalar is
        ' deep-copied, so editing the copy's value leaves this instance unchanged.
        Return New spElectricPotential(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy}
    End Function
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Overloads Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "electric potential"
        End Get
    End Property
    ''' <summary>
    ''' Used as the XML element name in WriteLimlFile.
    ''' </summary>
    Public Overloads Shared ReadOnly Property TypeName As String
        Get
            Return "voltage"
        End Get
    End Property
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean,
                                     ByVal namedSelections As NamedSelectionCollection,
                                     ByVal maxNodeId As Integer,
                                     ByVal solver As SolverType,
                                     ByVal analysisType As AnalysisTypeType,
                                     ByVal ic As Boolean) As Boolean


        Const CanAllowTimeDependence As Boolean = False
        ' ANDing with the False constant forces this to False whatever the caller passed, so the
        ' editor shows no time-dependent controls.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim ret As Boolean
        Dim frm As New frmSelectionPropertyEditor
        frm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, NamedSelection, AllowedSelectionTypes(), Me.DefaultName)
        ' Adds exactly one scalar control. LoadControls(0) below reads it back.
        frm.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence)
        If CommonCode.UIState.ShowForm(frm) = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, frm.cboNS)
            ' Rebuilds the scalar from the edited control rather than changing it in place.
            ' Setting Manager first marks the tree node for rebuilding.
            Me.ScalarValue = New LoadScalar(QuantityType.Voltage, frm.LoadControls(0))
            ret = True
        Else
            ret = False
        End If
        Return ret
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
                                              ByVal allowTimeDependence As Boolean,
                                              ByVal namedSelections As NamedSelectionCollection,
                                              ByVal model As ModelData) As TreeNode
        Const CanAllowTimeDependence As Boolean = False
        ' The node label is the display name followed by the scalar's own summary text.
        Dim ret As New ManagerCustomTreeNode(Me.DisplayName & ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 46, "")
        SelectionPropertyHelper.ShowSuppressState(ret, Me.SuppressedSomehow(container))
        If Me.NamedSelection IsNot Nothing AndAlso Not Me.NamedSelection.Hidden Then
            ret.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        ' Suppressed conditions skip the selection and component checks, so they show no validity
        ' errors.
        If Me.SuppressedSomehow(container) = False Then
            SelectionPropertyHelper.ErrorCheck(model, ret, AllowedSelectionTypes(), Me.NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ' Time dependence is again masked off with the constant, so the component check treats
            ' the value as timeless.
            SelectionPropertyHelper.ComponentErrorCheck(ret, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, Me.ScalarValue, Nothing)
        End If
        If ManagerNodeExpanded Then ret.Expand()
        ' Cleared here because the node now reflects the current state.
        Me.ViewChanges.Manager = False
        Return ret
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        ' Matches the attribute the XML constructor reads back.
        Writer.WriteAttributeString("selection", "", Me.NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    Public Overloads Shared Function AllowedSelectionTypes() As SelectionType
        ' Bit flags: a selection of nodes, faces or elements is accepted.
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function
    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean)
        Dim NodeArrows As VertexBufferWrapper = CommonCode.VertexBufferCircles(Display, model, slimDXDevice, Me.NamedSelection)
        NodeArrows.Render()
    End Sub
    ''' <summary>
    ''' For example, Internal with DCCurrent3D or Static3D returns True, Internal with any other
    ''' analysis returns False, and CCX always returns False.
    ''' </summary>
    Public Overloads Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.Static3D
            Case SolverType.CCX
                Return False
            Case Else
                Debug.Fail("Invalid solver.")
                Return False
        End Select
    End Function
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The scalar is rebuilt in the new system. convertValues decides whether the number is
        ' converted or kept as entered.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub
    Protected Overrides Sub InstantiateValues()
        Me.ScalarValue = New LoadScalar
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim ret As New LoadComponentsByName
        ' Exposes the scalar under the component name "value".
        ret.AddScalar(Me.ScalarValue, QuantityType.Voltage, "value")
        Return ret
    End Function
End Class
