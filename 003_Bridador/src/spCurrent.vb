' Applies an electric current load to a named selection of faces or nodes in DC current analyses.
' ApplyLoads takes the stored current in ScalarValue and spreads it over the selection's faces in
' proportion to their area. It does this by integrating a uniform current density over each face
' and adding the nodal results. If the faces give no total area, it splits the current equally
' among the selection's nodes instead. The other members edit the value through a dialog, build
' the manager tree entry with error checks, write the XML element, draw spheres, copy the load and
' convert units.
Imports Bridador.CommonCode

Friend Class spCurrent
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Holds the current magnitude; set by InstantiateValues, replaced by EditUI and ChangeUnits,
    ''' and read by ApplyLoads, the manager summary and ComponentsByName.
    ''' </summary>
    Private ScalarValue As LoadScalar

    ''' <summary>
    ''' ANDed with the caller's flag, so time dependence is offered only when both allow it.
    ''' </summary>
    Private Const CanAllowTimeDependence = True
    Private Const AllowPositionDependence = False

    Sub New(namedSelection As INamedSelection, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Resolves the selection by name from the "selection" attribute, the same attribute
    ''' WriteLimlFile writes.
    ''' </summary>
    Sub New(xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection)
        MyBase.New(configurations)

        'Load Data
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selectionName)

    End Sub


    Public Overrides Sub ApplyLoads(model As ModelData, equations As ILoadable, nodalTemperatures() As Double, displacements As IGlobalVector, poses As List(Of ElementPose))
        ' implemented without regard to variable poses because loads on faces aren't supported yet
        If model.AnalysisType <> AnalysisTypeType.DCCurrent3D Then Return

        ' at the moment, we calculate the current density assuming the current is distributed in the selection's faces according to their area
        Dim totalArea As Double = 0
        ' The first pass sums face areas so the second pass can use one uniform density, current
        ' divided by totalArea. For example, 10 over faces of area 2 and 3 gives density 2, so the
        ' faces carry 4 and 6.
        For Each face As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            totalArea += model.Element(face.ElemID).AreaOfFace(face.FaceID, poses(face.ElemID), Nothing)
        Next

        For Each face3 As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim face As FaceWrapper = model.Element(face3.ElemID).Face(face3.FaceID)
            ' The density is built from the timeless value, so no time is evaluated here. Column 1
            ' of the face integral holds one entry per face node, indexed from 1, and these become
            ' the nodal currents.
            Dim fIF As Double() = ElementMatrices.FaceIntegral(face, ElementMatrices.IntegralMode.NoPartialDer, Nothing, False, Nothing, Function(position As VectorDouble) ScalarValue.NativeValueTimeless() / totalArea, Nothing, Nothing, Nothing, True, False, poses(face3.ElemID)).Column(1)
            For i As Integer = 1 To face.NumFaceNodes
                ' ApplyLoad is called once per face node, so a node shared by several faces
                ' receives the sum of their contributions.
                equations.ApplyLoad(face.NodeId(i), PointLoad.PointLoadType.Current, fIF(i))
            Next
        Next


        ' if the totalArea came to nothing, assume constant voltage or something and apply the current to the nodes instead
        If totalArea = 0 Then
            ' Also reached when the selection has only nodes, because the face loops then add
            ' nothing. For example, 4 nodes and a current of 10 give 2.5 per node.
            Dim nCount As Integer = model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection).Count

            For Each nodeNum As Integer In model.NamedSelections.NodesInSelection(model, False, Me.NamedSelection)
                equations.ApplyLoad(nodeNum, PointLoad.PointLoadType.Current, ScalarValue.NativeValueTimeless() / nCount)
            Next

        End If

    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' Built with Nothing for the selection and configurations; only ViewChanges and a deep
        ' copy of ScalarValue are set here.
        Return New spCurrent(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy}
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "current"
        End Get
    End Property

    ''' <summary>
    ''' Element name used by WriteLimlFile for this load.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "electriccurrent"
        End Get
    End Property

    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim form As New frmSelectionPropertyEditor With {.Text = DefaultName}
        namedSelections.PopulateComboBox(form.cboNS, Me.NamedSelection, AllowedSelectionTypes, DefaultName, True, False)

        form.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)

        ' Changes are applied only when the dialog returns OK; otherwise the load is left as it
        ' was and False is returned.
        If CommonCode.UIState.ShowForm(form, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, form.cboNS)
            ' The new value is read from the first load control that SetLoadComponents placed on
            ' the form.
            ScalarValue = New LoadScalar(QuantityType.Current, form.LoadControls(0), Nothing)
            Return True
        End If
        Return False
    End Function

    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As System.Windows.Forms.TreeNode
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        ' The label joins the display name with the value's summary text.
        Dim ret = New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.ElectricCurrent, "")
        SelectionPropertyHelper.ShowSuppressState(ret, Me.SuppressedSomehow(container))

        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            ret.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If

        ' Error checks are skipped while the load is suppressed.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, ret, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)

            SelectionPropertyHelper.ComponentErrorCheck(ret, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)
        End If
        If ManagerNodeExpanded Then
            ret.Expand()
        End If
        ' Cleared after rebuilding the node; EditUI and ChangeUnits set it again when the value
        ' changes.
        ViewChanges.Manager = False
        Return ret
    End Function

    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)

        Me.WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Faces are used for the area-weighted split, nodes for the equal split.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces Or SelectionType.Nodes
    End Function

    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean) As IList(Of VertexBufferWrapper)
        Return {CommonCode.VertexBufferSpheres(Display, model, slimDXDevice, NamedSelection)}
    End Function

    ''' <summary>
    ''' True only for the two Bridador solvers running DCCurrent3D; every other solver returns
    ''' False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Bridador64, SolverType.Bridador86
                Return analysisType = AnalysisTypeType.DCCurrent3D
        End Select
        Return False
    End Function

    Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        ' A new LoadScalar is built from the old one for the new unit system, and the manager view
        ' is then marked as changed.
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim ret As New LoadComponentsByName
        ' Exposes the current under the component name "value".
        ret.AddScalar(ScalarValue, QuantityType.Current, "value")
        Return ret
    End Function


End Class
