''' <summary>
''' Defines a mass flow rate load held as one scalar on a named selection of elements. It is valid
''' only under CCX for steady or transient 3D thermal analyses. The value is edited through the
''' shared property editor form and checked in the manager tree. It is written to LIML as a
''' massflowrate element whose selection attribute the XML constructor reads back. For display, each
''' visible three-node line element gets one arrow head at its second node, aligned with the axis
''' between local nodes 1 and 3.
''' </summary>
Friend Class spMassFlowRate
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' EditUI and ChangeUnits replace this with a new LoadScalar, while UpdateUnitSystem changes it
    ''' in place.
    ''' </summary>
    Private ScalarValue As LoadScalar

    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)

        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Restores only the named selection, by looking up the name that WriteLimlFile stores in the
    ''' selection attribute; no value is read here.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selName)
    End Sub
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "mass flow rate"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "massflowrate"
        End Get
    End Property
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Builds a new scalar in the target system, converting the number only when convertValues is
    ''' set. It then flags the manager tree, a flag that ManagerTreeNode clears after rebuilding.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub


    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
    End Sub

    ''' <summary>
    ''' The copy gets no selection or configurations and a deep copy of the scalar, so editing one
    ''' value leaves the other unchanged.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Return New spMassFlowRate(Nothing, Nothing) With {.ViewChanges = Me.ViewChanges, .ScalarValue = Me.ScalarValue.DeepCopy()}
    End Function
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        ' CanAllowTimeDependence is False, so the editor never offers time-dependent input,
        ' whatever the caller passes.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim form As New frmSelectionPropertyEditor
        form.Text = DefaultName
        namedSelections.PopulateComboBox(form.cboNS, NamedSelection, Me.AllowedSelectionTypes, DefaultName, True, False)
        form.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)
        form.lblComment.Text = "Positive values are in the direction from local node 1 to local node 3 (+U axis)."
        form.lblComment.Visible = True
        If CommonCode.UIState.ShowForm(form, True, Nothing) = Windows.Forms.DialogResult.OK Then
            Me.ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, form.cboNS)
            ' Only the first load control is read, and the value is always rebuilt as a
            ' force-per-unit-velocity quantity. On Cancel nothing changes and False is returned.
            ScalarValue = New LoadScalar(QuantityType.ForcePerUnitVelocity, form.LoadControls(0), Nothing)
            Return (True)
        Else
            Return (False)
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim allowPosDependence As Boolean = False
        Dim outlineNode As New ManagerCustomTreeNode(DisplayName + ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 75, "")

        SelectionPropertyHelper.ShowSuppressState(outlineNode, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then outlineNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))

        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, outlineNode, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ' allowPosDependence is False, so the component check is always told that neither time
            ' nor position dependence is allowed.
            SelectionPropertyHelper.ComponentErrorCheck(outlineNode, allowTimeDependence And allowPosDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ScalarValue, Nothing)
        End If
        If Me.ManagerNodeExpanded Then outlineNode.Expand()
        Me.ViewChanges.Manager = False
        Return outlineNode
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function

    ''' <summary>
    ''' Any solver other than CCX, or any other analysis type under CCX, returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.CCX
                Return (analysisType = AnalysisTypeType.ThermalSteady3D Or _
                    analysisType = AnalysisTypeType.ThermalTransient3D)

            Case Else
                Return (False)
        End Select
    End Function


    Public Function MassFlowRateValue() As LoadScalar
        Return ScalarValue
    End Function
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim components As New LoadComponentsByName
        components.AddScalar(ScalarValue, QuantityType.ForcePerUnitVelocity, "value")
        Return (components)
    End Function
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean) As Collections.Generic.IList(Of VertexBufferWrapper)
        If NamedSelection Is Nothing OrElse Not NamedSelection.MatchesType(AllowedSelectionTypes) Then
            Return Nothing
        End If
        Dim list As New List(Of Integer)
        For Each elemId In NamedSelection.ElementsOrdered
            Dim element = model.Element(elemId)
            ' Only LINE3 elements whose second node is visible get an arrow; other shapes in the
            ' selection are skipped.
            If element.Shape = ShapeType.LINE3 AndAlso model.NodeVisible(element.node(2)) Then
                list.Add(elemId)
            End If

        Next

        Dim headVertices = SlimDXCommon.MakeArrowHead(True)

        ' Each template coordinate is multiplied by 2/ZoomFactor, so at a zoom factor of 4 the
        ' head is half the template size.
        For i = 0 To headVertices.Length - 1
            headVertices(i).Position.X = headVertices(i).Position.X / Display.ZoomFactor * 2
            headVertices(i).Position.Y = headVertices(i).Position.Y / Display.ZoomFactor * 2
            headVertices(i).Position.Z = headVertices(i).Position.Z / Display.ZoomFactor * 2
        Next

        ' This is the negated sign of the value: a positive value gives -1 and a negative one +1,
        ' reversing the arrow along the element axis. Zero gives 0.
        Dim scale = -Math.Sign(ScalarValue.NativeValueTimeless())

        ' The array holds one template-sized block per kept element. With no kept elements the
        ' upper bound is -1 and the array is empty.
        Dim vertices(headVertices.Length * list.Count - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim verticesIndex = 0
        For Each elemId In list
            Dim element = model.Element(elemId)
            Dim node2 = element.node(2)

            Array.Copy(headVertices, 0, vertices, verticesIndex, headVertices.Length)
            verticesIndex += headVertices.Length
            ' Despite its name, elementMidpoint ends up as the unit vector from local node 1 to
            ' local node 3 in undeformed coordinates, which sets the arrow's axis.
            Dim elementMidpoint = element.GetCoordinatesNonDeformed(3, Nothing)
            elementMidpoint = elementMidpoint.Minus(element.GetCoordinatesNonDeformed(1, Nothing))
            elementMidpoint = elementMidpoint.NormalizedReally
            Dim rotate = SlimDXCommon.RotationMatrix(elementMidpoint.ToVector3 * CSng(scale))
            ' Only the block just copied is rotated, and the rotation is about the origin. The
            ' shift to node 2 comes after it, because shifting first would make the rotation swing
            ' the offset as well.
            For i = verticesIndex - headVertices.Length To verticesIndex - 1
                vertices(i).Position = SlimDX.Vector3.TransformCoordinate(vertices(i).Position, rotate)
                vertices(i).Normal = SlimDX.Vector3.TransformNormal(vertices(i).Normal, rotate)
            Next
            For i = verticesIndex - headVertices.Length To verticesIndex - 1
                vertices(i).Position += model.NodeCoordinatesDisplay(node2).ToVector3
                vertices(i).Color = &HFF00FFFF
            Next

        Next

        Return {New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices, False)}

    End Function

End Class
