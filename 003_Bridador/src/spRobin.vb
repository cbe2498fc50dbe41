''' <summary>
''' General Robin boundary condition on faces, with constant c0 and c1 coefficients.
''' </summary>
Class spRobin
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Both coefficients are created by InstantiateValues and are replaced with new LoadScalar
    ''' objects by EditUI and ChangeUnits. They are tagged QuantityType.Multiple wherever they are
    ''' built or listed.
    ''' </summary>
    Private c0 As LoadScalar
    Private c1 As LoadScalar

    ''' <summary>
    ''' Both coefficients are constants, and ApplyLoads reads them without time or position.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Only the selection name is read here. The attribute name must match the one WriteLimlFile
    ''' writes, or a saved file reloads without its selection.
    ''' </summary>
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selName)
    End Sub

    ''' <summary>
    ''' The copy is built with no selection and no configurations, and only ViewChanges and the two
    ''' coefficients are set on it. The coefficients go through DeepCopy, so editing the copy's
    ''' values does not reach this instance's fields.
    ''' </summary>
    Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spRobin(Nothing, Nothing) With {
            .ViewChanges = ViewChanges,
            .c0 = c0.DeepCopy(),
            .c1 = c1.DeepCopy()
        }
    End Function

    ''' <summary>
    ''' The element name is TypeName ("robinbc") and the selection goes into the attribute that the
    ''' XPath constructor reads. WriteLimlFileCommon writes the remaining content between the start
    ''' and end tags.
    ''' </summary>
    Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName) 'NamedSelection
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' ApplyLoads first picks a point-load type and a sign from the analysis type, then adds a
    ''' Robin term on each face of the named selection, with Flux as the second load type. For
    ''' example, in Static3D with c0 = 3 and c1 = -1, ApplyRobinBoundary receives PointCharge and
    ''' functions that return -3 and 1.
    ''' </summary>
    Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Dim sign As Double = 1
        Dim pointLoadType As PointLoad.PointLoadType
        Select Case model.AnalysisType
            ' For these analysis types both coefficients are negated together, so their ratio
            ' is kept, e.g. c0 = 2, c1 = -6 become -2 and 6.
            Case AnalysisTypeType.MinCode, AnalysisTypeType.Static3D
                pointLoadType = PointLoad.PointLoadType.PointCharge
                sign = -1
            Case AnalysisTypeType.DCCurrent3D
                pointLoadType = PointLoad.PointLoadType.Current
            Case Else
                ' Any other analysis type passes an Invalid load type on to
                ' ApplyRobinBoundary.
                pointLoadType = PointLoad.PointLoadType.Invalid
        End Select

        ' Each selected face is resolved through its element, and the pose is looked up by the
        ' same ElemID. The poses list must therefore hold an entry at every element ID in the
        ' selection.
        For Each selectedFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            Dim elem As ElementWrapper = model.Element(selectedFace.ElemID)
            Dim face As FaceWrapper = elem.Face(selectedFace.FaceID)
            ' The position argument is ignored, so every point on every face gets the same
            ' coefficients.
            ElementMatrices.ApplyRobinBoundary(equations, pointLoadType, PointLoad.PointLoadType.Flux, face, Function(position) sign * c0.NativeValueTimeless, Function(position) sign * c1.NativeValueTimeless, poses(selectedFace.ElemID))
        Next
    End Sub

    ''' <summary>
    ''' Builds the manager tree node for this property, adding the selection as a child only when it
    ''' is set and not hidden. Both error checks are skipped while the property is suppressed.
    ''' </summary>
    Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim PositionDependence As Boolean = False
        Dim xNode As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Robin)
        SelectionPropertyHelper.ShowSuppressState(xNode, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso NamedSelection.Hidden = False Then
            xNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, xNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ' Position dependence is passed as False to match the editor, which never offers
            ' it.
            SelectionPropertyHelper.ComponentErrorCheck(xNode, allowTimeDependence And CanAllowTimeDependence, PositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, c0, c1)
        End If
        If ManagerNodeExpanded Then xNode.Expand()
        ' Clearing the flag marks the tree as current. EditUI and ChangeUnits set it again after
        ' they change values.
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
            Return "robin boundary condition"
        End Get
    End Property

    Shared ReadOnly Property TypeName() As String
        Get
            Return "robinbc"
        End Get
    End Property

    ''' <summary>
    ''' Because CanAllowTimeDependence is False, the And makes time dependence False whatever the
    ''' caller passes. Each coefficient contributes only the first control returned by
    ''' UiEditControls. On Cancel the selection and both coefficients stay as they were.
    ''' </summary>
    Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Dim PositionDependence As Boolean = False
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim fPropertyEditor As New frmSelectionPropertyEditor
        fPropertyEditor.Text = DefaultName()
        namedSelections.PopulateComboBox(fPropertyEditor.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        Dim LoadComponents As New List(Of ILoadComponentEditor)
        ' The labels c0 and c1 and their order must match LoadControls(0) and (1) read back
        ' below.
        LoadComponents.Add(c0.UiEditControls(allowTimeDependence, "c0", PositionDependence)(0))
        LoadComponents.Add(c1.UiEditControls(allowTimeDependence, "c1", PositionDependence)(0))
        fPropertyEditor.SetLoadComponents(LoadComponents, allowTimeDependence, Nothing)
        If UIState.ShowForm(fPropertyEditor, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, fPropertyEditor.cboNS)
            ' Replacing the objects, rather than editing them, means any copy made earlier by
            ' DeepCopyDerived keeps its old values.
            c0 = New LoadScalar(QuantityType.Multiple, fPropertyEditor.LoadControls(0), Nothing)
            c1 = New LoadScalar(QuantityType.Multiple, fPropertyEditor.LoadControls(1), Nothing)
            EditUI = True 'tells caller to regen list boxes
        Else
            EditUI = False
        End If
    End Function

    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Draws circle markers on the faces of the named selection, with no dependence on time or on
    ''' whether the property is active.
    ''' </summary>
    Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
        VertexBufferCircles(Display, model, slimDXDevice, NamedSelection, Nothing, 6, 0).Render(True, False)
    End Sub

    ''' <summary>
    ''' Valid only with the internal solver, for DC current and static 3D analyses.
    ''' </summary>
    Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' A solver other than Internal always gives False. With Internal, only DCCurrent3D and
        ' Static3D give True, so Internal with MinCode gives False here even though ApplyLoads
        ' gives MinCode a load type.
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.Static3D
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' ChangeUnits builds new LoadScalar objects from the old ones, and convertValues is passed
    ''' through to those constructors. It also sets ViewChanges.Manager so the tree is rebuilt.
    ''' UpdateUnitSystem below instead updates the existing objects in place.
    ''' </summary>
    Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        c0 = New LoadScalar(c0, newSystem, convertValues)
        c1 = New LoadScalar(c1, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        c0.UpdateUnitSystem(system)
        c1.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Both fields must be set before the other members run, because ApplyLoads, EditUI,
    ''' ChangeUnits and DeepCopyDerived all dereference c0 and c1 without a null check.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        c0 = New LoadScalar()
        c1 = New LoadScalar()
    End Sub

    ''' <summary>
    ''' The names "c0" and "c1" are the same labels the editor shows, so each value is reported
    ''' under the name the user sees.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim lcbn As New LoadComponentsByName
        lcbn.AddScalar(c0, QuantityType.Multiple, "c0")
        lcbn.AddScalar(c1, QuantityType.Multiple, "c1")
        Return lcbn
    End Function

End Class
