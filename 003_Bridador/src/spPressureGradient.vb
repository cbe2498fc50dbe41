''' <summary>
''' Applies a ForcePerLengthCubed scalar to every element of one named selection, adding it,
''' negated, as a one-DOF NonNewtonianLoad body load. It is valid only in NonNewtonianVelocity
''' analyses. The value lives in a LoadScalar, which is built by a constructor, read from or written
''' to a LIML element named pressuregradientz, replaced by the edit dialog, or rebuilt on a unit
''' change. Edits and unit changes raise ViewChanges.Manager, which DoesItNeedToRefreshManager
''' reports and ManagerTreeNode clears after rebuilding the node. Render draws a small black circle
''' around each visible element's midpoint.
''' </summary>
Friend Class spPressureGradient
    Inherits SelectionPropertyBase
    Private ScalarValue As LoadScalar

    ''' <summary>
    ''' Remembers whether the manager tree node was open. StoreExpandedState sets it, and
    ''' ManagerTreeNode reapplies it to each fresh node.
    ''' </summary>
    Dim ManagerNodeExpanded As Boolean

    Public Sub New(newSelection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed)
        Me.NamedSelection = newSelection
    End Sub

    ''' <summary>
    ''' Reads back what WriteLimlFile writes: the "selection" attribute names the selection to look
    ''' up, and the "value" data is parsed by LoadScalar.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection)
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(selectionName)
        ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed, xpiter, "value")
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, nodalTemperatures() As Double, displacements As IGlobalVector)
        For Each elementNo In model.NamedSelections.ElementsInSelection(model, False, NamedSelection)
            ' The sign is flipped only here, so the stored scalar keeps the value the user
            ' entered.
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoad.PointLoadType.NonNewtonianLoad, -ScalarValue.NativeValueTimeless, elementNo)
        Next
    End Sub


    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Starts from a Nothing selection. Only the view flags, a deep copy of the scalar and the
        ' expanded state are copied here.
        Dim Temp As New spPressureGradient(Nothing)

        Temp.ViewChanges = Me.ViewChanges
        Temp.ScalarValue = Me.ScalarValue.DeepCopy()
        Temp.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return Temp
    End Function

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "pressure gradient Z"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "pressuregradientz"
        End Get
    End Property

    Public Overrides Function DoesItNeedToRefreshManager() As Boolean
        Return Me.ViewChanges.Manager
    End Function


    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection) As Boolean
        Dim LoadEditForm As New frmSelectionPropertyEditor
        LoadEditForm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(LoadEditForm.cboNS, Me.NamedSelection, Me.AllowedSelectionTypes(), Me.DefaultName)
        LoadEditForm.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, ""), allowTimeDependence)

        ' On OK the selection and value are taken from the dialog and the manager is flagged for
        ' refresh. On cancel nothing changes and False is returned.
        If (CommonCode.UIState.ShowForm(LoadEditForm, True) = DialogResult.OK) Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(Me.NamedSelection, namedSelections, LoadEditForm.cboNS)
            Me.ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed, LoadEditForm.LoadControls)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode
        Dim Temp As New ManagerCustomTreeNode(Me.DefaultName + ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections), "")

        SelectionPropertyHelper.ShowSuppressState(Temp, Me.Suppressed)

        If Me.NamedSelection IsNot Nothing AndAlso Me.NamedSelection.Hidden = False Then
            Temp.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        ' Suppressed loads skip the selection and time-dependence checks, so they show no error
        ' marks.
        If Suppressed = False Then
            SelectionPropertyHelper.ErrorCheck(Temp, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
            SelectionPropertyHelper.TimeDependentErrorCheck(Temp, model, ValidityAnalysisType(model.AnalysisType), Nothing, ScalarValue, Nothing)
        End If

        If ManagerNodeExpanded Then Temp.Expand()

        ' Clearing the flag here makes DoesItNeedToRefreshManager return False until the next edit
        ' or unit change.
        ViewChanges.Manager = False
        Return Temp
    End Function

    Public Overrides Sub WriteLimlFile(Writer As Xml.XmlWriter, fileFormatVersion As LimlFormatVersion)
        Writer.WriteStartElement(TypeName)
        ' The suppressed attribute is written only when true, so a missing attribute means not
        ' suppressed.
        If Suppressed Then Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
        Writer.WriteAttributeString("selection", "", Me.NsName())

        ScalarValue.WriteLimlFile(Writer, "value")
        Writer.WriteEndElement()
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function

    Public Overrides Sub Render(ByRef Display As ViewSettings,
                                ByVal model As ModelData,
                                ByVal slimDXDevice As SlimDX.Direct3D9.Device, time As Double, isActive As Boolean)
        CreateSymbols(Display, model, slimDXDevice).Render(True)
    End Sub

    Private Function CreateSymbols(ByRef Display As ViewSettings, ByRef Model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then
            Dim symb As New VertexBufferWrapper(slimDXDevice)

            'Return new empty symbols so there is no index out of range exception
            Return symb
        End If

        ' Counts the visible elements first so the vertex array can be sized exactly before it is
        ' filled.
        Dim SideVertices As Integer = 0
        For Each e In Model.NamedSelections.ElementsInSelection(Model, False, Me.NamedSelection)
            If Model.element(e).Visible Then SideVertices += 1
        Next


        Dim SidePoints(100) As SlimDXCommon.VertexPositionColor2
        Dim CurrentStart As Integer
        Dim CircleSize As Single = 6
        ' MakeCircle runs once into a scratch array only to learn how many vertices one circle
        ' takes. The array is then sized for one circle per visible element: with 24 vertices per
        ' circle, 4 visible elements give indexes 0 to 95.
        ReDim SidePoints(SideVertices * SlimDXCommon.MakeCircle(SidePoints, CurrentStart, CircleSize) - 1)
        ' The sizing call advanced CurrentStart, so it is reset here. The loop below relies on
        ' each MakeCircle call moving it past the vertices it wrote.
        CurrentStart = 0
        Dim AddVector, CentreOfDistribution As SlimDX.Vector3
        ' CentreOfDistribution is the zero vector. It is projected to screen space so the circle
        ' offsets can be added in screen units at the origin's depth.
        Display.ProjectPoint(CentreOfDistribution, CentreOfDistribution)

        Dim PlotNumVertices As Integer
        For Each NodeNumber In Model.NamedSelections.ElementsInSelection(Model, False, NamedSelection)
            If Model.element(NodeNumber).Visible Then
                CircleSize = 6
                PlotNumVertices = SlimDXCommon.MakeCircle(SidePoints, CurrentStart, CircleSize)
                Dim DUMMY1 As Integer
                ' Offsets the circle in screen space around the projected origin, then unprojects
                ' it, so the circle's size is set in screen units, not model units.
                For DUMMY1 = CurrentStart - PlotNumVertices To CurrentStart - 1
                    SidePoints(DUMMY1).Position.X = SidePoints(DUMMY1).Position.X + CentreOfDistribution.X
                    SidePoints(DUMMY1).Position.Y = SidePoints(DUMMY1).Position.Y + CentreOfDistribution.Y
                    SidePoints(DUMMY1).Position.Z = CentreOfDistribution.Z
                    Display.UnProject(SidePoints(DUMMY1).Position, SidePoints(DUMMY1).Position)
                Next

                ' The unprojected circle is then moved by the element midpoint so it surrounds
                ' that element. Hidden elements get no circle, matching the count above.
                AddVector = Model.Element(NodeNumber).Midpoint()
                For DUMMY1 = CurrentStart - PlotNumVertices To CurrentStart - 1
                    SidePoints(DUMMY1).Position = SlimDX.Vector3.Add(SidePoints(DUMMY1).Position, AddVector)
                    SidePoints(DUMMY1).Color = System.Drawing.Color.Black.ToArgb()
                Next
            End If

        Next
        ' Drawn as a LineList, so each consecutive pair of vertices forms one segment.
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, SidePoints, False)
    End Function

    ''' <summary>
    ''' Shared so callers can test an analysis type without an instance. ManagerTreeNode uses it for
    ''' its error checks.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.NonNewtonianVelocity
    End Function


    Public Overrides Sub StoreExpandedState(ByVal IsExpanded As Boolean)
        ManagerNodeExpanded = IsExpanded
    End Sub

    'Overriden
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The scalar is rebuilt for the new unit system, and the manager is flagged because the
        ' tree label includes the scalar's summary.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub


    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

End Class
