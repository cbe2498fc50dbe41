' Two selection-based model properties: a fluid pressure that is turned into per-node multipoint
' constraints, and an elastic support that adds oriented spring stiffness at face nodes. Each
' class is built from a named selection or read from an XML element, edited in a form, and shown
' as a tree node that runs error checks against the model's solver and analysis type. Each is also
' applied to the solver input, drawn in the 3D view and written back to XML. Numeric inputs are
' held as LoadScalar values, which the edit form, unit changes and the copy routine rebuild or
' replace.
Imports SlimDX
Imports System.Xml.XPath
Imports Bridador.CommonCode

''' <summary>
''' Fluid pressure on a named selection of nodes, faces or elements, applied by fixing the pressure
''' degree of freedom of every node in the selection to one timeless value.
''' </summary>
Friend Class spFluidPressure
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' Pressure value. It is rebuilt from the first edit control when the form is accepted, and by
    ''' ChangeUnits.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Const CanAllowTimeDependence As Boolean = True
    Const AllowPositionDependence As Boolean = False
    ''' <summary>
    ''' Leaves the pressure value unset; DeepCopyDerived uses this constructor and then assigns the
    ''' value itself.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Reads only the "selection" attribute, which is the same attribute WriteLimlFile writes, and
    ''' resolves it to a selection by name.
    ''' </summary>
    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(ns)
    End Sub
    Sub New(ByVal namedSelection As INamedSelection, ByVal pressure As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ScalarValue = New LoadScalar(QuantityType.Pressure, pressure)
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Gives every node from NodesInSelection a constraint of type Pressure at the same timeless
    ''' native value, so a node listed twice gets two constraints. The poses argument is not used
    ''' here.
    ''' </summary>
    Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner, poses As List(Of ElementPose))
        For Each node As Integer In model.NamedSelections.NodesInSelection(model, True, NamedSelection)
            target.AddMpc(New MpcLowLevel(node, PointLoad.PointLoadType.Pressure, ScalarValue.NativeValueTimeless()))
        Next
    End Sub

    Public ReadOnly Property PressureNative() As Double
        Get
            Return ScalarValue.NativeValueTimeless()
        End Get
    End Property

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' Built with null selection and configurations; only the view flags and a deep copy of the
        ' pressure are carried into the result.
        Dim result As New spFluidPressure(CType(Nothing, INamedSelection), CType(Nothing, IConfigurationCollection))
        result.ViewChanges = ViewChanges
        result.ScalarValue = ScalarValue.DeepCopy
        Return result
    End Function


    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "fluid pressure"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "fluidpressure"
        End Get
    End Property
    ''' <summary>
    ''' Masks the time-dependence permission with the class constant, fills the selection combo with
    ''' only the allowed selection types, and shows a single pressure editor. On OK it marks the
    ''' manager view as changed, switches the selection to the combo choice and rebuilds the value
    ''' from edit control 0. It returns whether the user accepted.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                            ByVal maxNodeId As Integer, ByVal solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Const CanAllowTimeDependence As Boolean = True
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmsp As New frmSelectionPropertyEditor
        frmsp.Text = DefaultName
        namedSelections.PopulateComboBox(frmsp.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        frmsp.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, "", False), allowTimeDependence, Nothing)
        If CommonCode.UIState.ShowForm(frmsp, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, frmsp.cboNS)
            ScalarValue = New LoadScalar(QuantityType.Pressure, frmsp.LoadControls(0), Nothing)

            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
                                      ByVal allowTimeDependence As Boolean,
                                      ByVal namedSelections As NamedSelectionCollection,
                                      ByVal model As ModelData) As TreeNode

        Const CanAllowTimeDependence As Boolean = True
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        ' The label is the display name followed by the value summary. The attached operations
        ' object lets the tree node act on this property within its container.
        Dim result As New ManagerCustomTreeNode(DisplayName & ScalarValue.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.Pressure, "")
        SelectionPropertyHelper.ShowSuppressState(result, Me.SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then result.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        ' Error checks run only when the property is not suppressed, so a suppressed pressure
        ' never reports errors.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                   Nothing, Nothing, ScalarValue, Nothing)
            ' Both conditions are always evaluated. For example, a value of 5 in a 3D Helmholtz
            ' analysis gets a fatal error. Since ValidityAnalysisType accepts only Helmholtz
            ' analyses, a pressure that passes every check has the value 0.
            If ScalarValue.NativeValueTimeless <> 0 And (model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D) Then
                result.ReportError("Pressure must be zero.", ErrorSeverity.Fatal)
            End If
        End If
        If ManagerNodeExpanded Then result.Expand()
        ' Clears the manager-changed flag once the node has been rebuilt from the current state.
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' Writes an element named by TypeName that carries the selection name; the remaining content
    ''' comes from the shared base writer.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function
    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Direct3D9.Device,
                                  ByVal time As Double, ByVal isActive As Boolean)
        ' Draws circle symbols over the selection through the shared vertex-buffer helper.
        Dim pressure = CommonCode.VertexBufferCircles(Display, model, slimDXDevice,
                               NamedSelection, Nothing, 6, 0)
        pressure.Render(True, False)
    End Sub
    ''' <summary>
    ''' Accepts only the internal solver with a 2D or 3D Helmholtz acoustic analysis. CCX and every
    ''' other solver are rejected.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return (analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D)
            Case SolverType.CCX
                Return False
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Replaces the value with one in the new unit system, converting the number only when
    ''' convertValues is set, and flags the manager view for rebuild. UpdateUnitSystem instead
    ''' updates the existing value in place and sets no flag.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        ScalarValue = New LoadScalar()
    End Sub

    ''' <summary>
    ''' Exposes the pressure under the key "value" with the Pressure quantity type.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim result As New LoadComponentsByName()
        result.AddScalar(ScalarValue, QuantityType.Pressure, "value")
        Return result
    End Function
End Class

''' <summary>
''' Elastic foundation on faces. Each face node gets a 3x3 stiffness with normal stiffness along the
''' averaged node normal and tangential stiffness in the two perpendicular directions, each scaled
''' by the area share of that node.
''' </summary>
Friend Class spElasticSupport
    Inherits SelectionPropertyBaseWithNamedSelection
    ''' <summary>
    ''' The two stiffnesses are per unit area (ForcePerLengthCubed). The areal density is mass per
    ''' area; in the tree node it must be nonzero for Radioss and zero for every other solver.
    ''' </summary>
    Private NormalStiffness As LoadScalar
    Private TangentialStiffness As LoadScalar
    Private ArealDensity As LoadScalar
    Const CanAllowTimeDependence As Boolean = False
    Const AllowPositionDependence As Boolean = False
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Reads only the "selection" attribute, the same one WriteLimlFile writes. The three scalar
    ''' values are not read here.
    ''' </summary>
    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(ns)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        ' Starts from an empty instance and deep-copies all three scalars, so edits to the copy do
        ' not reach this instance's values.
        Dim result As New spElasticSupport(CType(Nothing, INamedSelection), CType(Nothing, IConfigurationCollection))
        result.ViewChanges = ViewChanges
        result.NormalStiffness = NormalStiffness.DeepCopy
        result.TangentialStiffness = TangentialStiffness.DeepCopy
        result.ArealDensity = ArealDensity.DeepCopy
        Return result
    End Function

    ''' <summary>Total length of stiffnesses for nodes long normals and tangents</summary>
    Public Sub NodeStiffnesses(ByVal model As ModelData, ByRef nodeIds As List(Of Integer), poses As List(Of ElementPose),
                          ByRef normalStiffnesses As List(Of Double), ByRef tangentStiffnesses As List(Of Double), ByRef normals As List(Of VectorDouble), ByRef tangents As List(Of VectorDouble),
                          Optional ByRef masses As List(Of Double) = Nothing)
        Dim areas As List(Of Double)
        ' The shared overload fills nodeIds, areas, normals and tangents as parallel lists; the
        ' loops below add stiffness and mass lists at the same indices.
        NodeStiffnesses(model, NamedSelection, poses, nodeIds, areas, normals, tangents)
        normalStiffnesses = New List(Of Double)
        tangentStiffnesses = New List(Of Double)
        ' The masses argument is always replaced, even when the caller passed nothing.
        masses = New List(Of Double)
        ' Each entry scales the node's area share by a timeless per-area value. For example, a
        ' share of 0.25 with normal stiffness 1000 gives 250.
        For Each area As Double In areas
            normalStiffnesses.Add(area * Me.NormalStiffness.NativeValueTimeless())
            tangentStiffnesses.Add(area * Me.TangentialStiffness.NativeValueTimeless())
            masses.Add(area * Me.ArealDensity.NativeValueTimeless())
        Next
    End Sub
    Public Shared Sub NodeStiffnesses(ByVal model As ModelData, ByVal namedSelection As INamedSelection, poses As List(Of ElementPose),
                          ByRef nodeIds As List(Of Integer), ByRef values As List(Of Double), ByRef normals As List(Of VectorDouble), ByRef tangents As List(Of VectorDouble))
        ' All four outputs start as new empty lists, so an invalid or empty selection returns
        ' empty lists rather than nothing.
        nodeIds = New List(Of Integer)
        values = New List(Of Double)
        normals = New List(Of VectorDouble)
        tangents = New List(Of VectorDouble)
        ' If any face in the selection has no area defined by its nodes, the whole selection is
        ' skipped and nothing is added.
        If Not FacesValid(model, namedSelection) Then
            Return
        End If
        ' Node normals are found once for the whole selection and then looked up by node ID for
        ' each face node.
        Dim normalDict As Dictionary(Of Integer, VectorDouble) = ElementMatrices.FindNormals(model, namedSelection, poses, Nothing)
        For Each af As AFace In model.NamedSelections.FacesInSelection(namedSelection)
            Dim element As ElementWrapper = model.Element(af.ElemID)
            Dim faceWrapper As FaceWrapper = element.Face(af.FaceID)
            ' Integrates a unit density over the face in mass mode using the element's pose. Row
            ' i, column 1 of the result is read below as the area share of face node i.
            Dim area As LittleMatrix = ElementMatrices.FaceIntegral(faceWrapper, ElementMatrices.IntegralMode.Mass, Nothing, False, Nothing, Function(position) 1.0, Nothing, Nothing, model.AnalysisType, True, False, poses(af.ElemID))
            ' Adds one entry per node per face, so a node shared by two selected faces appears
            ' twice and gets both contributions when the stiffness is applied.
            For i As Integer = 1 To element.NumFaceNodes(af.FaceID)
                Dim nodeID As Integer = faceWrapper.NodeId(i)
                nodeIds.Add(nodeID)
                Dim a As Double = area(i, 1)
                values.Add(a)
                Dim normal As VectorDouble = normalDict(nodeID).Normalized
                normals.Add(normal)
                ' The tangent is any vector orthogonal to the unit normal. Because both tangential
                ' directions use the same stiffness, which one is chosen does not change the
                ' result.
                Dim tangent As VectorDouble = CommonUtilities.ArbitraryOrthogonalVector(normal)
                tangents.Add(tangent)
            Next
        Next
    End Sub

    ''' <summary>Apply the K matrix</summary>
    Public Overrides Sub ApplyMatrices(model As ModelData, ByVal stiffnessMatrix As ILoadable, ByVal massMatrix As ILoadable,
                                        ByVal dampingMatrix As ILoadable, poses As List(Of ElementPose))
        Dim nodeIds As List(Of Integer)
        Dim normalStiffnesses, tangentStiffnesses As List(Of Double)
        Dim normals, tangents As List(Of VectorDouble)
        ' Acts only when a stiffness target is given; no mass or damping entries are added here.
        If stiffnessMatrix IsNot Nothing Then
            NodeStiffnesses(model, nodeIds, poses, normalStiffnesses, tangentStiffnesses, normals, tangents)
            For i = 0 To nodeIds.Count - 1
                ' Stiffness in the local frame: normal stiffness first, then the tangential value
                ' on both in-plane axes.
                Dim kmatrix As New LittleMatrix({{normalStiffnesses(i), 0.0, 0.0},
                                            {0.0, tangentStiffnesses(i), 0.0},
                                            {0.0, 0.0, tangentStiffnesses(i)}})
                Dim lmatrix As New LittleMatrix(3, 3)
                lmatrix.ColumnVector(1) = normals(i)
                lmatrix.ColumnVector(2) = tangents(i)
                ' The third axis is normal cross tangent, so the three columns of lmatrix are the
                ' local axes written in global coordinates.
                lmatrix.ColumnVector(3) = lmatrix.ColumnVector(1).Cross(lmatrix.ColumnVector(2))
                ' Rotates the local stiffness to global axes as L·K·Lᵀ. For example, with the
                ' normal along global Z, the ZZ term equals the normal stiffness and the XX and YY
                ' terms equal the tangential stiffness.
                Dim k As LittleMatrix = lmatrix.Times(kmatrix).Times(lmatrix.Transpose())
                Dim matrix As New ElementMatrix(3, nodeIds(i), PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ)
                ' Only the upper triangle (k2 ≥ j) is filled, since L·K·Lᵀ is symmetric.
                For j As Integer = 1 To 3
                    For k2 As Integer = j To 3
                        matrix.ValueByIndex(j, k2) = k(j, k2)
                    Next
                Next
                stiffnessMatrix.ApplyStiffnessMatrix(matrix)
                ' If the target is a Ku=F system, the node is also registered so reaction forces
                ' are reported for it.
                Dim lKuEqualsF As LoadableKuEqualsF = TryCast(stiffnessMatrix, LoadableKuEqualsF)
                If lKuEqualsF IsNot Nothing Then lKuEqualsF.AddReactionForceNode(matrix.GlobalNode(1))
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "elastic support"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "elasticsupport"
        End Get
    End Property
    ''' <summary>
    ''' Masks the time-dependence permission with a false value, so these scalars are always edited
    ''' as constant values.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                            ByVal maxNodeId As Integer, ByVal solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim CanAllowTimeDependence As Boolean = False
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmsp As New frmSelectionPropertyEditor
        frmsp.Text = DefaultName
        namedSelections.PopulateComboBox(frmsp.cboNS, NamedSelection, AllowedSelectionTypes, DefaultName, True, False)
        ' The three editors are added in a fixed order: normal, tangential, then areal density.
        ' LoadControls(0), (1) and (2) below depend on that order.
        Dim controls As New List(Of ILoadComponentEditor)
        controls.AddRange(Me.NormalStiffness.UiEditControls(allowTimeDependence, "Normal stiffness per unit area", False))
        controls.AddRange(Me.TangentialStiffness.UiEditControls(allowTimeDependence, "Tangential stiffness per unit area", False))
        controls.AddRange(Me.ArealDensity.UiEditControls(allowTimeDependence, "Areal density", False))
        frmsp.SetLoadComponents(controls, allowTimeDependence, My.Resources.elasticsupportsprings)
        ' On OK, marks the manager view as changed, applies the chosen selection and rebuilds all
        ' three scalars from the controls.
        If CommonCode.UIState.ShowForm(frmsp, True, Nothing) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, frmsp.cboNS)
            Me.NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, frmsp.LoadControls(0), Nothing)
            Me.TangentialStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, frmsp.LoadControls(1), Nothing)
            Me.ArealDensity = New LoadScalar(QuantityType.ArealDensity, frmsp.LoadControls(2), Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
                                             ByVal allowTimeDependence As Boolean,
                                             ByVal namedSelections As NamedSelectionCollection,
                                             ByVal model As ModelData) As TreeNode
        Const CanAllowTimeDependence As Boolean = False
        ' Only the normal stiffness summary appears in the node label.
        Dim result As New ManagerCustomTreeNode(DisplayName & NormalStiffness.SummaryForManager(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.ElasticSupport, "")
        SelectionPropertyHelper.ShowSuppressState(result, Me.SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then result.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ' Each of the three scalars is checked with time dependence turned off by the class
            ' constant.
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                   Nothing, Nothing, Me.NormalStiffness, Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                   Nothing, Nothing, Me.TangentialStiffness, Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(result, allowTimeDependence And CanAllowTimeDependence, False, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                   Nothing, Nothing, Me.ArealDensity, Nothing)
            ' Edges of shells and beams have no area, which would leave NodeStiffnesses with
            ' nothing to act on, so this case is a fatal error.
            If Not spElasticSupport.FacesValid(model, NamedSelection) Then
                result.ReportError("This " & DefaultName & " is applied to the edge of shell or a beam. It can only be used on faces which have area defined by their nodes.", ErrorSeverity.Fatal)
            End If
            SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, NamedSelection, DefaultName)
            ' Areal density is required with Radioss and rejected with every other solver. For
            ' example, a density of 0 with Radioss is fatal, and a density of 2 with CCX is fatal.
            Select Case model.Solver
                Case SolverType.Radioss
                    If ArealDensity.Component.NativeValue = 0 Then
                        result.ReportError("Areal density is zero. It must be nonzero with the " & ModelData.SolverName(model.Solver) & " solver.", ErrorSeverity.Fatal)
                    End If
                Case Else
                    If ArealDensity.Component.NativeValue <> 0 Then
                        result.ReportError("Areal density is not allowed with the " & ModelData.SolverName(model.Solver) & " solver.", ErrorSeverity.Fatal)
                    End If
            End Select
        End If
        If ManagerNodeExpanded Then result.Expand()
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' Returns false as soon as one face has no node-defined area, and true for a selection with no
    ''' faces.
    ''' </summary>
    Private Shared Function FacesValid(ByVal model As ModelData, ByVal namedSelection As INamedSelection) As Boolean
        For Each af As AFace In model.NamedSelections.FacesInSelection(namedSelection)
            If Not model.Element(af.ElemID).IsAreaFace(af.FaceID) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Direct3D9.Device,
                                  ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        ' Returns no buffer when there is no selection or the selection is not of the face type.
        If NamedSelection Is Nothing OrElse Not NamedSelection.MatchesType(AllowedSelectionTypes) Then Return Nothing
        Dim arrow As SlimDXCommon.VertexPositionNormalColor2() = SlimDXCommon.MakeArrowHead(False)
        Dim n As Integer
        n = arrow.Length
        ' The arrow head is moved 20 units along local X before it is combined with the spring.
        For i = 0 To n - 1
            arrow(i).position.X += 20.0F
        Next
        Dim lvertices As SlimDXCommon.VertexPositionNormalColor2() = MakeSpring()
        n += lvertices.Length
        ' The arrow and spring vertices are combined into one template, which is then scaled to a
        ' fixed screen size.
        Dim vertices As Object() = New Object(n) {}
        Array.Copy(arrow, vertices, arrow.Length)
        Array.Copy(lvertices, 0, vertices, arrow.Length, lvertices.Length)
        For i = 0 To n - 1
            Display.ScaleSymbolToScreen(vertices(i).position, 1.5F)
        Next
        ' The first pass counts vertices for visible elements only. The fill pass below must use
        ' the same visibility test, or the array size and the write index would not match.
        Dim nfaces As Integer = 0
        For Each af As AFace In NamedSelection.FacesOrdered
            If model.Element(af.ElemID).Visible Then nfaces += n
        Next
        Dim allVertices(nfaces - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim index As Integer = 0
        For Each af As AFace In NamedSelection.FacesOrdered
            If model.Element(af.ElemID).Visible Then
                Array.Copy(vertices, 0, allVertices, index, n)
                index += n
                ' Each face's copy of the template is rotated to the approximate face normal;
                ' normals are transformed with the same matrix so lighting follows the rotation.
                Dim rotationmatrix As Matrix = SlimDXCommon.RotationMatrix(model.Element(af.ElemID).Face(af.FaceID).NormalApprox(Nothing).ToVector3)
                For i2 = index - n To index - 1
                    allVertices(i2).position = Vector3.TransformCoordinate(allVertices(i2).position, rotationmatrix)
                    allVertices(i2).normal = Vector3.TransformNormal(allVertices(i2).normal, rotationmatrix)
                Next

                Dim pose As ElementPose = model.DisplayCache.Pose(af.ElemID)
                ' The rotated copy is then moved to the face centre, computed with the display
                ' pose of the element.
                Dim center As Vector3 = model.Element(af.ElemID).FaceCenterApproxForDisplay(af.FaceID, pose).ToVector3
                For i2 = index - n To index - 1
                    allVertices(i2).color = &HFFEE1010
                    allVertices(i2).position += center
                Next
            End If
        Next
        Return New VertexBufferWrapper() {New VertexBufferWrapper(slimDXDevice, Direct3D9.PrimitiveType.TriangleList, allVertices, False)}
    End Function

    Private Function MakeSpring() As SlimDXCommon.VertexPositionNormalColor2()
        ' Space for 24 triangles of 3 vertices each, filled by MakeLittleTriangle from index k.
        Dim tris(12 * 2 * 3 - 1) As SlimDXCommon.VertexPositionNormalColor2
        ' Entries 1 to 15 are the spring corner points; entry 0 is not used.
        Dim p(15) As SlimDXCommon.VertexPositionNormalColor2
        p(1).position = New Vector3(3.0F, -0.575F, -0.99592924F)
        p(2).position = New Vector3(3.0F, -0.575F, -0.7361216F)
        p(3).position = New Vector3(4.0F, 0.15F, -1.3322677E-16F)
        p(4).position = New Vector3(4.0F, -0.075F, -0.12990381F)
        p(5).position = New Vector3(4.0F, -0.075F, 0.12990381F)
        p(6).position = New Vector3(0.0F, -0.075F, -0.12990381F)
        p(7).position = New Vector3(0.0F, -0.075F, 0.12990381F)
        p(8).position = New Vector3(0.0F, 0.15F, -6.6613384E-17F)
        p(9).position = New Vector3(2.0F, 0.925F, 0.12990381F)
        p(10).position = New Vector3(2.0F, 1.15F, 0.0F)
        p(11).position = New Vector3(2.0F, 0.925F, -0.12990381F)
        p(12).position = New Vector3(1.0F, -0.575F, 0.7361216F)
        p(13).position = New Vector3(1.0F, -0.575F, 0.99592924F)
        p(14).position = New Vector3(1.0F, -0.35F, 0.8660254F)
        p(15).position = New Vector3(3.0F, -0.35F, -0.8660254F)
        Dim tri, miditri, botright As SlimDXCommon.VertexPositionNormalColor2
        Dim k, i As Integer
        k = 0
        ' Each case picks three corners of one triangle. Their order sets the direction of the
        ' face normal computed below.
        For i = 1 To 24
            Select Case i
                Case 1
                    miditri = p(15) : tri = p(4) : botright = p(1)
                Case 2
                    miditri = p(2) : tri = p(5) : botright = p(3)
                Case 3
                    miditri = p(2) : tri = p(3) : botright = p(15)
                Case 4
                    miditri = p(1) : tri = p(5) : botright = p(2)
                Case 5
                    miditri = p(6) : tri = p(12) : botright = p(13)
                Case 6
                    miditri = p(8) : tri = p(14) : botright = p(12)
                Case 7
                    miditri = p(7) : tri = p(13) : botright = p(14)
                Case 8
                    miditri = p(8) : tri = p(7) : botright = p(14)
                Case 9
                    miditri = p(6) : tri = p(8) : botright = p(12)
                Case 10
                    miditri = p(7) : tri = p(6) : botright = p(13)
                Case 11
                    miditri = p(14) : tri = p(9) : botright = p(10)
                Case 12
                    miditri = p(13) : tri = p(11) : botright = p(9)
                Case 13
                    miditri = p(12) : tri = p(10) : botright = p(11)
                Case 14
                    miditri = p(14) : tri = p(10) : botright = p(12)
                Case 15
                    miditri = p(13) : tri = p(9) : botright = p(14)
                Case 16
                    miditri = p(12) : tri = p(11) : botright = p(13)
                Case 17
                    miditri = p(10) : tri = p(15) : botright = p(1)
                Case 18
                    miditri = p(9) : tri = p(2) : botright = p(15)
                Case 19
                    miditri = p(11) : tri = p(1) : botright = p(2)
                Case 20
                    miditri = p(9) : tri = p(15) : botright = p(10)
                Case 21
                    miditri = p(10) : tri = p(1) : botright = p(11)
                Case 22
                    miditri = p(11) : tri = p(2) : botright = p(9)
                Case 23
                    miditri = p(15) : tri = p(3) : botright = p(4)
                Case 24
                    miditri = p(1) : tri = p(4) : botright = p(5)
            End Select
            Dim diff1 As Vector3 = Vector3.Subtract(tri.position, miditri.position)
            Dim diff2 As Vector3 = Vector3.Subtract(tri.position, botright.position)
            ' One flat normal is shared by all three vertices. It is computed before the uniform
            ' ×5 scaling, which does not change its direction.
            Dim normal As Vector3 = Vector3.Normalize(Vector3.Cross(diff1, diff2))
            tri.normal = normal : miditri.normal = normal : botright.normal = normal
            tri.position = Vector3.Multiply(tri.position, 5.0F)
            miditri.position = Vector3.Multiply(miditri.position, 5.0F)
            botright.position = Vector3.Multiply(botright.position, 5.0F)
            SlimDXCommon.MakeLittleTriangle(tris, k, tri, miditri, botright)
        Next
        Return tris
    End Function

    ''' <summary>
    ''' Internal and CCX accept the six 3D structural analyses; Mystran accepts static, eigen and
    ''' buckling; Radioss accepts only nonlinear dynamic response. Any other solver is rejected.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or
                    analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D Or
                    analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or
                    analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.Radioss
                Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds all three scalars in the new unit system, converting numbers only when
    ''' convertValues is set, and flags the manager view.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        NormalStiffness = New LoadScalar(NormalStiffness, newSystem, convertValues)
        TangentialStiffness = New LoadScalar(TangentialStiffness, newSystem, convertValues)
        ArealDensity = New LoadScalar(ArealDensity, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        NormalStiffness.UpdateUnitSystem(system)
        TangentialStiffness.UpdateUnitSystem(system)
        ArealDensity.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Gives all three scalars default empty values.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        NormalStiffness = New LoadScalar()
        TangentialStiffness = New LoadScalar()
        ArealDensity = New LoadScalar()
    End Sub

    ''' <summary>
    ''' Keys "modulus", "tangential" and "arealdensity" name the normal stiffness, tangential
    ''' stiffness and areal density.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim result As New LoadComponentsByName()
        result.AddScalar(NormalStiffness, QuantityType.ForcePerLengthCubed, "modulus")
        result.AddScalar(TangentialStiffness, QuantityType.ForcePerLengthCubed, "tangential")
        result.AddScalar(ArealDensity, QuantityType.ArealDensity, "arealdensity")
        Return result
    End Function
End Class
