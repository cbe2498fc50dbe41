''' <summary>
''' Applies a scalar acceleration to a named face selection; it is valid only for 3D acoustic modal
''' response analyses. The value is held in a LoadScalar and edited through the selection property
''' dialog. It is written to the LIML XML as an element named TypeName with a "selection" attribute,
''' and it is checked when its manager tree node is built. At solve time, ApplyLoads or
''' ApplyLoadsAtTime evaluates the scalar and passes it to ApplyToSelection, which adds a Robin
''' boundary term on every face of the selection.
''' </summary>
Friend Class spAcceleration
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' EditUI combines this with the caller's flag, so time dependence can only be offered when
    ''' both allow it.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = True
    Private Const AllowPositionDependence As Boolean = False
    Private ScalarValue As New LoadScalar

    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        Me.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Only the selection is restored here, by resolving the name in the "selection" attribute
    ''' against the collection.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        Me.New(configurations)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(nsName)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' Uses the constructor that takes a selection, passing Nothing for both arguments. Only
        ' ViewChanges and a deep copy of the scalar are carried over.
        Return New spAcceleration(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy}
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        ' Because isconstant stays True, the time-dependence flag passed to ComponentErrorCheck
        ' equals allowTimeDependence.
        Dim isconstant As Boolean = True
        Dim result As New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then result.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        ' A suppressed load skips all validation. For the face-area check, Exit For stops at the
        ' first face with no area, so the error is reported once.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And isconstant, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)
            For Each item As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
                If Not NonZero(model.Element(item.ElemID).AreaOfFace(item.FaceID, Nothing)) Then
                    result.ReportError("This acceleration is applied to an element face which has no surface area.", ErrorType.Fatal)
                    Exit For
                End If
            Next
        End If
        If ManagerNodeExpanded Then result.Expand()
        ' The flag is cleared once the node is rebuilt; EditUI and ChangeUnits set it again when
        ' something changes.
        ViewChanges.Manager = False
        Return result
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "accelerationXX"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "accelerationXX"
        End Get
    End Property

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim t As New frmSelectionPropertyEditor
        t.Text = DefaultName
        namedSelections.PopulateComboBox(t.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True)
        t.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)
        ' On cancel nothing is changed and False is returned.
        If UIState.ShowForm(t, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            ' The selection is copied to a local, updated from the combo box, and then assigned
            ' back to the property.
            Dim tmp As INamedSelection = NamedSelection
            SelectionPropertyHelper.ChangeNamedSelection(tmp, namedSelections, t.cboNS)
            NamedSelection = tmp
            ' The value is rebuilt from the first editor control as an Acceleration quantity.
            ScalarValue = New LoadScalar(QuantityType.Acceleration, t.LoadControls(0), CType(Nothing, UnitChooserControl))
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ILoadable, ByVal acceleration As Double, ByVal poses As List(Of ElementPose))
        For Each item As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            ' Adds a Robin term on the VelX dof of each face, with a zero coefficient and a source
            ' of minus the acceleration that does not depend on position. The poses list is
            ' indexed by element id.
            ElementMatrices.ApplyRobinBoundary(equations, PointLoad.PointLoadType.VelX, 0, model.Element(item.ElemID).Face(item.FaceID), Function(position As VectorDouble) 0.0, Function(position As VectorDouble) -acceleration, poses(item.ElemID))
        Next
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ' The time-free value is used here; ApplyLoadsAtTime below evaluates the scalar at the
        ' given time instead.
        ApplyToSelection(model, equations, ScalarValue.NativeValueTimeless, poses)
    End Sub

    Public Overrides Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        ApplyToSelection(model, equations, ScalarValue.NativeValueAtTime(time), poses)
    End Sub

    Public Overrides Sub ShowGraph()
        ScalarValue.ShowGraph(Me, DefaultName, 0, Double.PositiveInfinity)
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        Return {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, NamedSelection)}
    End Function

    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' The solver argument is ignored; only the analysis type decides validity.
        Return (analysisType = AnalysisTypeType.AcousticModalResponse3D)
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The scalar is replaced by a copy in the new unit system, and convertValues decides
        ' whether its numbers are converted. Setting the Manager flag makes the tree node be
        ' rebuilt.
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim lcbn As New LoadComponentsByName
        lcbn.AddScalar(ScalarValue, QuantityType.Acceleration, "value")
        Return lcbn
    End Function


End Class
