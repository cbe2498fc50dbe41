''' <summary>
''' Models a pretension section on a face selection, loaded either by a force or by a length
''' adjustment. Both values are held as LoadScalar objects, and _LoadType picks the one used for
''' display, summaries, graphs and file attributes. When the first selected face is on a line
''' element, ApplyLoads turns the adjustment into equal and opposite nodal forces along the spring.
''' On volume elements, ExtrudeLayer finds a cross-section through a Prism fitted to the selection,
''' extrudes a thin layer there and records FinalSectionFaceIds and FinalOrientation before setting
''' Applied. The prism and the display midpoint are cached, and GeneratePrismAndMidpoint rebuilds
''' them when the mesh geometry or named-selection change counters report a change.
''' </summary>
Friend Class spPretensionSection
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Picks which of the two scalars is active. The inactive one is still kept, edited, copied,
    ''' unit-converted and registered in ComponentsByName.
    ''' </summary>
    Enum LoadOptions
        Force
        Adjustment
    End Enum

    ''' <summary>
    ''' Defaults to Force. The face constructor switches it to Adjustment, and the XML constructor
    ''' switches it only when an attribute says so.
    ''' </summary>
    Private _LoadType As LoadOptions = LoadOptions.Force
    Private ForceValue As LoadScalar
    Private AdjustmentValue As LoadScalar
    Private Const CanAllowTimeDependence As Boolean = True ' can the load vary with time?
    Private Const AllowPositionDependence As Boolean = False ' can the load vary with position? No because the displacements come from a table of constant values
    ''' <summary>
    ''' Set at the end of a successful ExtrudeLayer. Once true, ExtrudeLayer throws on a second call
    ''' and RotatableVertexBuffer draws no symbol. It round-trips through the "applied" attribute.
    ''' </summary>
    Private Applied As Boolean = False
    ''' <summary>
    ''' Nothing means the prism must be rebuilt on the next GetPrism, GetMidpointForDisplay or
    ''' GeneratePrismAndMidpoint call.
    ''' </summary>
    Private _CachedPrism As Prism
    ''' <summary>
    ''' No value means either not yet computed or that the cached prism carries ErrorFlag.
    ''' GeneratePrismAndMidpoint tells these apart by checking the prism again.
    ''' </summary>
    Private _CachedMidpoint As VectorDouble?
    ''' <summary>
    ''' These three snapshots are handed to CheckChange in GeneratePrismAndMidpoint: mesh geometry,
    ''' replacement of the named-selection object, and the selection's contents. A change reported
    ''' by any of them clears both caches.
    ''' </summary>
    Private LastStateMesh As New ChangeCounter.Count
    Private LastStateNamedSelectionObject As New ChangeCounter.Count
    Private LastStateNamedSelectionContents As New ChangeCounter.Count
    ''' <summary>
    ''' Written by ExtrudeLayer as the prism axis used for the extrusion. It is left untouched when
    ''' the prism fails.
    ''' </summary>
    Public FinalOrientation As VectorDouble
    ''' <summary>
    ''' Faces opposite the section faces on the elements adjacent to them after extrusion.
    ''' ExtrudeLayer sets this to Nothing when no prism orientation is found.
    ''' </summary>
    Public FinalSectionFaceIds As List(Of AFace)

    ''' <summary>
    ''' Wraps an existing selection. Neither LoadScalar field is assigned here.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Builds an adjustment-type pretension on one face by registering a new unnamed face selection
    ''' under DefaultName and then adding the face to it. ForceValue is not assigned by this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection, ByVal faceId As AFace, ByVal displacement As Double)
        MyBase.New(configurations)
        ' QuantityType.First is the quantity EditUI and ComponentsByName also use for the
        ' adjustment, so the value is treated the same way everywhere.
        AdjustmentValue = New LoadScalar(QuantityType.First, displacement)
        _LoadType = LoadOptions.Adjustment
        Dim FS As FaceSelection = namedSelections.AddFaceSelection("", False)
        namedSelections.SetDirect(DefaultName, FS)
        FS.Add(faceId)
        Me.NamedSelection = FS
    End Sub
    ''' <summary>
    ''' Reads the element that WriteLimlFile writes. The selection is looked up by the name stored
    ''' in the "selection" attribute.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim NSName As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NSName)

        ' Force is tested first, so an element carrying both attributes set true loads as Force.
        ' When neither is true, the field keeps its Force default.
        If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("force", "")) Then
            _LoadType = LoadOptions.Force
        ElseIf CommonUtilities.WordToBool(xpiter.Current.GetAttribute("adjustment", "")) Then
            _LoadType = LoadOptions.Adjustment
        End If

        Me.Applied = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("applied", ""))
    End Sub

    ''' <summary>
    ''' Copies only the load state and flags. The prism and midpoint caches, the change-count
    ''' snapshots and the Final* fields start empty, so the copy rebuilds its prism on first use.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim output As New spPretensionSection(Nothing, Nothing) With {
            .ViewChanges = ViewChanges,
            ._LoadType = _LoadType,
            .ForceValue = ForceValue.DeepCopy(),
            .AdjustmentValue = AdjustmentValue.DeepCopy(),
            .Applied = Applied}
        Return output
    End Function

    ''' <summary>
    ''' This name is the dialog title, the prefix of the error messages, and the name under which
    ''' the face constructor registers its selection.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "pre-tension section"
        End Get
    End Property
    ''' <summary>
    ''' Element name written by WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "pretensionsection"
        End Get
    End Property
    ''' <summary>
    ''' Shows the editor modally with both scalar editors and two radio buttons that choose between
    ''' them. On OK, both scalars are rebuilt from their controls whatever the choice, so the
    ''' inactive value survives. It returns True only when the dialog returns OK.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                                     ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        Dim OK As Boolean
        ' Dialog-level time dependence is switched off whenever this type does not allow it.
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim Editor As New frmSelectionPropertyEditor
        Editor.Text = DefaultName()
        namedSelections.PopulateComboBox(Editor.cboNS, Me.NamedSelection, AllowedSelectionTypes(), Me.DefaultName, True, False)
        Dim LoadControls As New List(Of ILoadComponentEditor)
        ' Adding the force editors first makes LoadControls(0) the force editor and
        ' LoadControls(1) the adjustment editor. The radio handler and the OK branch both rely on
        ' these positions.
        LoadControls.AddRange(ForceValue.UiEditControls(allowTimeDependence, "Force", False))
        LoadControls.AddRange(AdjustmentValue.UiEditControls(allowTimeDependence, "Length adjustment", False))
        Editor.SetLoadComponents(LoadControls, allowTimeDependence,
            My.Resources.pretension_section_prism)

        ' The handlers are attached before Checked is assigned below, so the change that
        ' assignment causes already enables the editor that matches the current load type.
        AddHandler Editor.rdoSubType1.CheckedChanged, AddressOf rdoType_CheckedChanged
        AddHandler Editor.rdoSubType2.CheckedChanged, AddressOf rdoType_CheckedChanged

        Editor.rdoSubType1.Text = "Force"
        Editor.rdoSubType2.Text = "Length adjustment"
        Editor.rdoSubType1.Visible = True
        Editor.rdoSubType2.Visible = True
        Editor.rdoSubType1.Checked = (_LoadType = LoadOptions.Force)
        Editor.rdoSubType2.Checked = (_LoadType = LoadOptions.Adjustment)
        ' The internal solver and code_aster only accept the adjustment option (see
        ' LineElementErrorCheck), so the force radio button and the force editor are disabled for
        ' them.
        If solver = SolverType.Internal Or solver = SolverType.CodeAster Then
            Editor.rdoSubType1.Enabled = False
            DirectCast(Editor.LoadControls(0), Control).Enabled = False
        End If
        If UIState.ShowForm(Editor, True, Nothing) = DialogResult.OK Then
            ' Marks the manager tree as needing a rebuild. ManagerTreeNode clears the flag after
            ' building the node.
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, Editor.cboNS)
            If Editor.rdoSubType1.Checked Then
                _LoadType = LoadOptions.Force
            ElseIf Editor.rdoSubType2.Checked Then
                _LoadType = LoadOptions.Adjustment
            End If
            ' Both scalars are replaced by new objects read from the editors in the fixed
            ' positions set up above.
            ForceValue = New LoadScalar(QuantityType.Force, Editor.LoadControls(0), Nothing)
            AdjustmentValue = New LoadScalar(QuantityType.First, Editor.LoadControls(1), Nothing)
            OK = True
        Else
            OK = False
        End If
        Return OK
    End Function
    ''' <summary>
    ''' Enables each editor only while its radio button is checked. The form is found as the parent
    ''' of the sender, which requires the radio buttons to sit directly on the form.
    ''' </summary>
    Private Sub rdoType_CheckedChanged(sender As Object, e As EventArgs)
        Dim ParentForm As frmSelectionPropertyEditor = CType(DirectCast(sender, RadioButton).Parent, frmSelectionPropertyEditor)
        DirectCast(ParentForm.LoadControls(0), Control).Enabled = ParentForm.rdoSubType1.Checked
        DirectCast(ParentForm.LoadControls(1), Control).Enabled = ParentForm.rdoSubType2.Checked
    End Sub

    ''' <summary>
    ''' Builds the tree node for this load. The label is the display name followed by the active
    ''' scalar's summary, and the selection appears as a child node when it is not hidden. Error
    ''' checks run only when the load is not suppressed, and they follow different solver rules for
    ''' line and volume use.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
        Dim LoadText As String
        ' The enum has exactly two members and both cases are handled, so LoadText is always
        ' assigned.
        Select Case _LoadType
            Case LoadOptions.Force
                LoadText = ForceValue.SummaryForManager
            Case LoadOptions.Adjustment
                LoadText = AdjustmentValue.SummaryForManager
        End Select
        Dim TreeRoot As New ManagerCustomTreeNode(DisplayName() & LoadText, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 74, "")
        SelectionPropertyHelper.ShowSuppressState(TreeRoot, SuppressedSomehow(container))
        If NamedSelection IsNot Nothing AndAlso Not NamedSelection.Hidden Then
            TreeRoot.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, TreeRoot, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(TreeRoot, allowTimeDependence And CanAllowTimeDependence,
                                                        AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver),
                                                        Nothing, Nothing, AdjustmentValue, ForceValue)
            ' The large-displacement warning is skipped for code_aster.
            If model.Solver <> SolverType.CodeAster Then
                SelectionPropertyHelper.LargeDisplacementWarning(TreeRoot, model, False, True)
            End If
            If NamedSelection IsNot Nothing AndAlso NamedSelection.MatchesType(AllowedSelectionTypes) AndAlso NamedSelection.Count > 0 Then ' Don't add error messages if the selection is suppressed (NamedSelection is Nothing) or has no items
                Dim FirstFaceID As AFace
                ' AppliedToLine looks only at the first face in the selection. It fills
                ' FirstFaceID when it returns True.
                If AppliedToLine(model, FirstFaceID) Then
                    For Each ErrorMessage As String In LineElementErrorCheck(model, FirstFaceID)
                        TreeRoot.ReportError(ErrorMessage, ErrorSeverity.Fatal)
                    Next
                    ' On line elements, a time-dependent adjustment is fatal with code_aster.
                    If allowTimeDependence AndAlso model.Solver = SolverType.CodeAster AndAlso AdjustmentValue.Component.DependsOnTime() Then
                        TreeRoot.ReportError("Time dependent length adjustment is not allowed with code_aster.", ErrorSeverity.Fatal)
                    End If
                Else
                    ' The volume-element route, which uses the extruded section, is accepted only
                    ' with the CCX solver.
                    If model.Solver <> SolverType.CCX Then
                        TreeRoot.ReportError("Invalid solver. " & CommonUtilities.Capitalize(DefaultName) & " on volume elements can only be used with the CCX solver.", ErrorSeverity.Fatal)
                    End If
                    ' GetPrism may rebuild the cache here. ErrorFlag is set when the selection
                    ' yields no pair of face normals more than the minimum angle apart.
                    If GetPrism(model).ErrorFlag Then
                        TreeRoot.ReportError("Error defining prism orientation. It does not have at least two non-parallel faces.", ErrorSeverity.Fatal)
                    End If
                End If
            End If
        End If
        ' The expansion state is restored, and the manager-change flag is cleared because the node
        ' now reflects the current state.
        If Me.ManagerNodeExpanded Then TreeRoot.Expand()
        ViewChanges.Manager = False
        Return TreeRoot
    End Function
    ''' <summary>
    ''' Returns the reasons a line-element pretension is invalid, and an empty list means it is
    ''' valid. Only the element of the first face is inspected for material, shape and face id. For
    ''' example, two selected faces under code_aster produce the "Too many faces" message, and with
    ''' the force option chosen as well the Force message too.
    ''' </summary>
    Private Function LineElementErrorCheck(ByVal model As ModelData, ByVal firstFaceId As AFace) As IList(Of String)
        Dim MessageList As New List(Of String)
        ' Any solver other than these two gets the single invalid-solver message, and the other
        ' checks do not run.
        If model.Solver = SolverType.Internal Or model.Solver = SolverType.CodeAster Then
            If _LoadType = LoadOptions.Force Then
                MessageList.Add("The Force option is not allowed with this analysis type and solver.")
            End If
            If NamedSelection.Count > 1 Then MessageList.Add("Too many faces. On line elements, " & DefaultName & " can only be applied to a single element face.")
            If model.Element(firstFaceId.ElemID).MaterialNeverNone.MechanicalType <> MaterialTypeType.Spring Then MessageList.Add(CommonUtilities.Capitalize(DefaultName) & " is applied to a line element that doesn't have the Spring mechanical material type.")
            If model.Element(firstFaceId.ElemID).Shape <> ShapeType.LINE2 Then MessageList.Add("Invalid element shape. " & CommonUtilities.Capitalize(DefaultName) & " can only applied to line2 or volume elements.")
            ' Face 1 is the only face accepted on a line2 element.
            If firstFaceId.FaceID <> 1 Then MessageList.Add("Invalid face. " & CommonUtilities.Capitalize(DefaultName) & " can only applied to the edge face of a line2 element.")
        Else
            MessageList.Add("Invalid solver. " & CommonUtilities.Capitalize(DefaultName) & " on line elements can only be used with the internal solver or code_aster.")
        End If
        Return MessageList
    End Function
    ''' <summary>
    ''' Writes the TypeName element with the selection name and exactly one of the force or
    ''' adjustment attributes. The "applied" attribute is written only when Applied is true, so
    ''' leaving it out means not applied. The values themselves go through WriteLimlFileCommon.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        If _LoadType = LoadOptions.Force Then
            Writer.WriteAttributeString("force", "", CommonUtilities.BoolToWord(True))
        ElseIf _LoadType = LoadOptions.Adjustment Then
            Writer.WriteAttributeString("adjustment", "", CommonUtilities.BoolToWord(True))
        End If

        If Applied Then Writer.WriteAttributeString("applied", "", CommonUtilities.BoolToWord(Applied))
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement() ' Element
    End Sub

    ''' <summary>
    ''' Only face selections qualify. ManagerTreeNode and EditUI both check against this.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function
    ''' <summary>
    ''' Returns a one-item list. The item is Nothing when the pretension is already applied, has no
    ''' selection, has no visible element among the selected faces, or has no display midpoint.
    ''' Otherwise it is a force or adjustment symbol placed at the midpoint and aligned with the
    ''' section axis.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device,
                                                    ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        Dim pretensionSectionBuffer As VertexBufferWrapper = Nothing
        Dim lineFaceId As AFace

        If Not Applied AndAlso NamedSelection IsNot Nothing Then
            Dim bolAnyVisible As Boolean = False
            ' One visible element is enough, so the scan stops at the first one found.
            For Each id In NamedSelection.FacesOrdered()
                If model.Element(id.ElemID).Visible Then
                    bolAnyVisible = True
                    Exit For
                End If
            Next
            If bolAnyVisible Then
                Dim midpoint As VectorDouble? = GetMidpointForDisplay(model)
                If midpoint.HasValue Then
                    Dim orientation As VectorDouble
                    Dim length As Double
                    Dim includeLines As Boolean
                    ' On a line element, the axis and length come from the difference between the
                    ' first coordinate of face 3 and that of face 2. No prism side lines are drawn
                    ' in this case, whereas volume use draws them along the prism axis with the
                    ' prism length.
                    If AppliedToLine(model, lineFaceId) Then
                        Dim ThisElement As ElementWrapper = model.Element(lineFaceId.ElemID)
                        Dim MidPos As VectorDouble = ThisElement.Face(3).Coordinates(1, True).Minus(ThisElement.Face(2).Coordinates(1, True))
                        orientation = MidPos.Normalized
                        length = MidPos.Magnitude
                        includeLines = False
                    Else
                        orientation = GetPrism(model).Orientation
                        length = GetPrism(model).Length
                        includeLines = True
                    End If
                    Select Case _LoadType
                        Case LoadOptions.Force
                            ' The scalar is sampled at the display time, and its sign decides
                            ' which way the symbols point.
                            pretensionSectionBuffer = VertexBufferTrianglesForce(Display, model, slimDXDevice, orientation, length, midpoint.Value, ForceValue.NativeValueAtTime(time), includeLines)
                        Case LoadOptions.Adjustment
                            pretensionSectionBuffer = VertexBufferTrianglesDisplacement(Display, model, slimDXDevice, orientation, length, midpoint.Value, AdjustmentValue.NativeValueAtTime(time), includeLines)
                    End Select
                End If
            End If
        End If
        Return {pretensionSectionBuffer}
    End Function
    ''' <summary>
    ''' Returns the area-weighted centroid of the faces' parametric midpoints. Each weight is the
    ''' face's approximate area normal dotted with the prism axis, so tilted faces count less and
    ''' faces whose normal points against the axis count negatively. For example, projected areas 1
    ''' and 3 with midpoints at x=0 and x=4 give x=(0·1+4·3)/4=3.
    ''' </summary>
    Private Shared Function Centroid2D(ByVal model As ModelData, ByVal thePrism As Prism, ByVal faceIds As List(Of AFace)) As VectorDouble
        ' Nothing here is the default VectorDouble value that the weighted midpoints are added
        ' onto.
        Dim output As VectorDouble = Nothing
        Dim totalArea As Double = 0.0
        For Each faceId In faceIds
            Dim face = New FaceWrapper(model, faceId)
            Dim elem As ElementWrapper = face.Element
            Dim xyzNodes As VectorDouble() = elem.GetAllCoordinatesNonDeformed(Nothing)
            Dim areaNormal As VectorDouble = face.AreaNormalApprox(xyzNodes)
            Dim area As Double = areaNormal.Dot(thePrism.Orientation)
            totalArea += area
            output = output.Plus(face.TransformRStoXYZ(face.MidpointRorS, face.MidpointRorS, False).Times(area))
        Next
        output = output.Times(1.0 / totalArea)
        Return output
    End Function
    ''' <summary>
    ''' Same projected-area sum as Centroid2D, without the positions. FindSurfaceAtZ compares this
    ''' total against a reference area.
    ''' </summary>
    Private Shared Function Area2D(ByVal model As ModelData, ByVal thePrism As Prism, ByVal faceIds As List(Of AFace)) As Double
        Dim totalArea As Double = 0.0
        For Each faceId In faceIds
            Dim face = New FaceWrapper(model, faceId)
            Dim elem As ElementWrapper = face.Element
            Dim xyzNodes As VectorDouble() = elem.GetAllCoordinatesNonDeformed(Nothing)
            Dim areaNormal As VectorDouble = face.AreaNormalApprox(xyzNodes)
            Dim area As Double = areaNormal.Dot(thePrism.Orientation)
            totalArea += area
        Next
        Return totalArea
    End Function
    ''' <summary>
    ''' Builds the adjustment symbol: two mirrored constraint symbols along +axis and -axis, plus,
    ''' for volume use, two three-sided bars. A zero displacement draws no symbols, so only the bars
    ''' remain or the buffer is empty. The count reserves 24 vertices for the two symbols and 36 for
    ''' the two 18-vertex bars from MakeLine.
    ''' </summary>
    Private Shared Function VertexBufferTrianglesDisplacement(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal orientation As VectorDouble, ByVal length As Double, ByVal midPoint As VectorDouble, displacement As Double, includeLines As Boolean) As VertexBufferWrapper
        Dim s As Integer = Math.Sign(displacement)
        Dim Color As Integer = -1175536
        Const SymbolSize = 8.0
        Dim NumVertices As Integer = If(s = 0, 0, 4 * 3 * 2 * Math.Abs(s))
        If includeLines Then NumVertices += 12 + 12 + 12
        Dim Vertices(NumVertices - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim index As Integer = 0

        If s <> 0 Then
            ' A positive displacement gives offset 0, and a negative one gives 8·1.5=12, so
            ' shortening and lengthening are told apart by where the symbol sits along its axis.
            Dim symbolOffset = CSng(SymbolSize * 1.5 * (1 - s) / 2)
            MakeConstraintSymbol(Vertices, index, Display, orientation, midPoint, symbolOffset)
            MakeConstraintSymbol(Vertices, index, Display, orientation.Times(-1), midPoint, symbolOffset)
        End If
        If includeLines Then
            'Two constraint faces
            MakeLine(Vertices, index, Display, orientation, midPoint, CSng(length), Color, 0)
            MakeLine(Vertices, index, Display, orientation.Times(-1), midPoint, CSng(length), Color, 0)
        End If
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, Vertices, False)
    End Function

    ''' <summary>
    ''' Same layout as the displacement buffer, but with ForceArrow arrows. The bars start
    ''' ForceArrow.Length/4 out from the midpoint so the arrows stay visible.
    ''' </summary>
    Private Shared Function VertexBufferTrianglesForce(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device,
                                   ByVal orientation As VectorDouble, ByVal length As Double, ByVal midpoint As VectorDouble, force As Double,
                                   includeLines As Boolean) As VertexBufferWrapper
        Dim s As Integer = Math.Sign(force)
        Dim Color As Integer = -16711936
        Dim NumVertices As Integer = If(s = 0, 0, ForceArrow.NumVertices * 2 * Math.Abs(s))
        If includeLines Then NumVertices += 36
        Dim Vertices(NumVertices - 1) As SlimDXCommon.VertexPositionNormalColor2
        Dim index As Integer = 0

        If s <> 0 Then
            ' A positive force gives offset 0, and a negative one gives 0.75·ForceArrow.Length,
            ' which shifts both arrows the same way along their own axes.
            Dim arrowOffset As Single = CSng(ForceArrow.Length * 0.75 * (1 - s) / 2)
            ForceArrow.MakeArrow(Vertices, index, Display, orientation, midpoint, arrowOffset)
            ForceArrow.MakeArrow(Vertices, index, Display, orientation.Times(-1), midpoint, arrowOffset)
        End If
        If includeLines Then
            'Two constraint faces
            MakeLine(Vertices, index, Display, orientation, midpoint, CSng(length), Color, ForceArrow.Length / 4)
            MakeLine(Vertices, index, Display, orientation.Times(-1), midpoint, CSng(length), Color, ForceArrow.Length / 4)
        End If
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, Vertices, False)
    End Function

    ''' <summary>
    ''' Writes one arrow head into Vertices starting at VertexIndex and advances the index by its
    ''' vertex count. The caller must have reserved that many slots. The offset is applied along
    ''' local -X before screen scaling, so it is in unscaled symbol units. The head is then rotated
    ''' by the matrix built from direction and moved to position.
    ''' </summary>
    Private Shared Sub MakeConstraintSymbol(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2,
                                      ByRef VertexIndex As Integer, ByRef Display As ViewSettings, ByVal direction As VectorDouble, ByVal position As VectorDouble,
                                      ByVal offset As Single)
        Dim ArrowHalfNumVertices As Integer
        Dim ArrowVertices() As SlimDXCommon.VertexPositionNormalColor2 = SlimDXCommon.MakeArrowHead(toTip:=False)
        ArrowHalfNumVertices = ArrowVertices.Length

        For Count = 0 To ArrowHalfNumVertices - 1
            ArrowVertices(Count).Position -= SlimDX.Vector3.UnitX * offset
        Next
        For Count = 0 To ArrowHalfNumVertices - 1
            Display.ScaleSymbolToScreen(ArrowVertices(Count).Position, 2.0!)
        Next
        Dim matrix1 As SlimDX.Matrix = SlimDXCommon.RotationMatrix(direction.ToVector3())
        For Count = 0 To ArrowHalfNumVertices - 1
            ArrowVertices(Count).Position = SlimDX.Vector3.TransformCoordinate(ArrowVertices(Count).Position, matrix1)
            ArrowVertices(Count).Normal = SlimDX.Vector3.TransformNormal(ArrowVertices(Count).Normal, matrix1)
        Next
        For Count = 0 To ArrowHalfNumVertices - 1
            ArrowVertices(Count).Position += position.ToVector3()
        Next
        For Count = 0 To ArrowHalfNumVertices - 1
            Vertices(VertexIndex + Count) = ArrowVertices(Count)
        Next

        VertexIndex += ArrowHalfNumVertices
    End Sub
    ''' <summary>
    ''' Writes a three-sided bar as six triangles (18 vertices) along local X from 0 to length. Its
    ''' cross-section corners are at (1,0), (-0.5,0.866) and (-0.5,-0.866) in Y,Z, and the ends have
    ''' no caps. Thickness and the start offset scale with the screen, while the bar keeps its model
    ''' length. The bar is then rotated onto direction and moved to position.
    ''' </summary>
    Private Shared Sub MakeLine(ByRef Vertices() As SlimDXCommon.VertexPositionNormalColor2,
                                      ByRef VertexIndex As Integer, ByRef Display As ViewSettings, ByVal direction As VectorDouble, ByVal position As VectorDouble,
                                      ByVal length As Single, ByVal color As Integer, offset As Single)
        Const numFaces As Integer = 6
        Const halfNumVertices = numFaces * 3
        Dim v1 As SlimDXCommon.VertexPositionNormalColor2
        Dim v2 As SlimDXCommon.VertexPositionNormalColor2
        Dim v3 As SlimDXCommon.VertexPositionNormalColor2
        Dim n As SlimDX.Vector3
        Dim r As SlimDX.Vector3
        ' Each long side is split into two triangles. Faces 1 and 2 cover the Y=-0.5 side, 3 and 4
        ' the side toward +Z, and 5 and 6 the side toward -Z. Their winding sets the normal
        ' direction.
        For face = 1 To numFaces
            Select Case face
                Case 1
                    v1.Position.X = 0.0!
                    v1.Position.Y = -0.5!
                    v1.Position.Z = 0.866!
                    v2.Position.X = length
                    v2.Position.Y = -0.5!
                    v2.Position.Z = 0.866!
                    v3.Position.X = 0.0!
                    v3.Position.Y = -0.5!
                    v3.Position.Z = -0.866!
                Case 2
                    v1.Position.X = 0.0!
                    v1.Position.Y = -0.5!
                    v1.Position.Z = -0.866!
                    v2.Position.X = length
                    v2.Position.Y = -0.5!
                    v2.Position.Z = 0.866!
                    v3.Position.X = length
                    v3.Position.Y = -0.5!
                    v3.Position.Z = -0.866!
                Case 3
                    v1.Position.X = 0.0!
                    v1.Position.Y = 1.0!
                    v1.Position.Z = 0.0!
                    v2.Position.X = length
                    v2.Position.Y = 1.0!
                    v2.Position.Z = 0.0!
                    v3.Position.X = length
                    v3.Position.Y = -0.5!
                    v3.Position.Z = 0.866!
                Case 4
                    v1.Position.X = length
                    v1.Position.Y = -0.5!
                    v1.Position.Z = 0.866!
                    v2.Position.X = 0.0!
                    v2.Position.Y = -0.5!
                    v2.Position.Z = 0.866!
                    v3.Position.X = 0.0!
                    v3.Position.Y = 1.0!
                    v3.Position.Z = 0.0!
                Case 5
                    v1.Position.X = 0.0!
                    v1.Position.Y = -0.5!
                    v1.Position.Z = -0.866!
                    v2.Position.X = length
                    v2.Position.Y = -0.5!
                    v2.Position.Z = -0.866!
                    v3.Position.X = length
                    v3.Position.Y = 1.0!
                    v3.Position.Z = 0.0!
                Case 6
                    v1.Position.X = length
                    v1.Position.Y = 1.0!
                    v1.Position.Z = 0.0!
                    v2.Position.X = 0.0!
                    v2.Position.Y = 1.0!
                    v2.Position.Z = 0.0!
                    v3.Position.X = 0.0!
                    v3.Position.Y = -0.5!
                    v3.Position.Z = -0.866!
            End Select
            ' The flat normal is (v1-v2)×(v1-v3), normalized and shared by all three corners so
            ' each side shades flat.
            Dim r0 As SlimDX.Vector3 = SlimDX.Vector3.Subtract(v1.Position, v2.Position)
            r = SlimDX.Vector3.Subtract(v1.Position, v3.Position)
            n = SlimDX.Vector3.Normalize(SlimDX.Vector3.Cross(r0, r))
            v1.Normal = n
            v2.Normal = n
            v3.Normal = n
            v1.Color = color
            v2.Color = color
            v3.Color = color
            SlimDXCommon.MakeLittleTriangle(Vertices, VertexIndex, v1, v2, v3)
        Next face
        ' The loops index back over the last 18 slots, which relies on MakeLittleTriangle
        ' advancing VertexIndex by three per triangle. Start-end vertices (x=0) are shifted by
        ' offset and then scaled. Far-end vertices are scaled and then have X put back to length,
        ' so only the thickness follows screen scale.
        For Count = VertexIndex - halfNumVertices To VertexIndex - 1
            Dim x As Single = Vertices(Count).Position.X
            If x = 0.0! Then
                Vertices(Count).Position.X = x + offset
            End If
            Display.ScaleSymbolToScreen(Vertices(Count).Position, 2.0!)
            If x <> 0.0! Then
                Vertices(Count).Position.X = x
            End If
        Next
        Dim matrix1 As SlimDX.Matrix = SlimDXCommon.RotationMatrix(direction.ToVector3())
        For Count = VertexIndex - halfNumVertices To VertexIndex - 1
            Vertices(Count).Position = SlimDX.Vector3.TransformCoordinate(Vertices(Count).Position, matrix1)
            Vertices(Count).Normal = SlimDX.Vector3.TransformNormal(Vertices(Count).Normal, matrix1)
        Next

        Dim vector2 As SlimDX.Vector3 = position.ToVector3()
        For Count = VertexIndex - halfNumVertices To VertexIndex - 1
            Vertices(Count).Position += vector2
        Next

    End Sub
    ''' <summary>
    ''' Lists the analysis types this load accepts for each solver: the internal solver for MinCode,
    ''' Static3D, Eigen3D and Buckling3D, CCX for static and the dynamic or nonlinear 3D types, and
    ''' code_aster for Nonlinear3D only. ManagerTreeNode passes the result to its error checks.
    ''' </summary>
    Public Overloads Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D Or
                    analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Nonlinear3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False ' should never get here
        End Select
    End Function
    ''' <summary>
    ''' Both scalars are rebuilt in the new unit system, with their numbers converted only when
    ''' convertValues is set. The manager is then flagged for refresh because the summaries change.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ForceValue = New LoadScalar(ForceValue, newSystem, convertValues)
        AdjustmentValue = New LoadScalar(AdjustmentValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Updates both scalars in place without rebuilding them and without flagging the manager.
    ''' </summary>
    Public Overloads Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ForceValue.UpdateUnitSystem(system)
        AdjustmentValue.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Only the active scalar is graphed, over the time range from 0 to positive infinity.
    ''' </summary>
    Public Overrides Sub ShowGraph()
        Select Case _LoadType
            Case LoadOptions.Force
                ForceValue.ShowGraph(Me, DefaultName, 0.0, Double.PositiveInfinity)
            Case LoadOptions.Adjustment
                AdjustmentValue.ShowGraph(Me, DefaultName, 0.0, Double.PositiveInfinity)
        End Select
    End Sub

    Public ReadOnly Property LoadType() As LoadOptions
        Get
            Return _LoadType
        End Get
    End Property
    Public Property ForceLoadScalar As LoadScalar
        Get
            Return ForceValue
        End Get
        Set(ByVal value As LoadScalar)
            ForceValue = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes AdjustmentValue under a different name. LineDisplacements reads it through this
    ''' property. Neither setter flags ViewChanges.
    ''' </summary>
    Public Property DisplacementLoadScalar As LoadScalar
        Get
            Return AdjustmentValue
        End Get
        Set(ByVal value As LoadScalar)
            AdjustmentValue = value
        End Set
    End Property
    ''' <summary>
    ''' Refreshes the prism and midpoint caches. The chain uses Or, so all of the change checks are
    ''' evaluated rather than stopping at the first change; only the selection-contents check is
    ''' skipped when there is no selection. After an invalidation the prism is always rebuilt, even
    ''' with no selection, in which case Prism sets ErrorFlag.
    ''' </summary>
    Private Sub GeneratePrismAndMidpoint(ByVal model As ModelData)
        If model.Mesh.ChangeCountGeometry.CheckChange(Me.LastStateMesh) _
            Or ChangeCountNamedSelection.CheckChange(Me.LastStateNamedSelectionObject) _
            Or (NamedSelection IsNot Nothing AndAlso NamedSelection.ChangeCount.CheckChange(Me.LastStateNamedSelectionContents)) Then
            _CachedPrism = Nothing
            _CachedMidpoint = New VectorDouble?()
        End If
        If _CachedPrism Is Nothing Then
            _CachedPrism = New Prism(model, NamedSelection)
        End If
        If Not _CachedMidpoint.HasValue Then
            ' A failed prism leaves the midpoint empty, and callers treat that as nothing to draw.
            If _CachedPrism.ErrorFlag Then
                _CachedMidpoint = New VectorDouble?()
                Return
            End If
            ' The parallelness checks are off here, so the midpoint uses whatever faces cross the
            ' threshold nearest the prism mid-plane, and no element list is collected.
            Dim foundSectionFaces As List(Of AFace) = SectionFaces(model, _CachedPrism, Nothing, False)
            Dim rawPos As VectorDouble
            ' The fallback averages one element midpoint per selected face. A prism without error
            ' needs at least two 2D faces, so the division never uses zero. For example, faces on
            ' elements with midpoints (0,0,0) and (2,0,0) give (1,0,0).
            If foundSectionFaces.Count > 0 Then
                rawPos = Centroid2D(model, _CachedPrism, foundSectionFaces)
            Else
                Dim nodeCount As Integer = 0
                For Each id As AFace In NamedSelection.FacesOrdered
                    Dim elem As ElementWrapper = model.Element(id.ElemID)
                    rawPos = rawPos.Plus(elem.MidpointOfNodesNonDeformed(Nothing))
                    nodeCount += 1
                Next
                rawPos = rawPos.Times(1.0 / nodeCount)
            End If
            ' Moves the point onto the prism mid-plane along the axis. For example, with axis
            ' (0,0,1) and RotatedMidpointZ 5, a point at z=7 has prism-Z 2 and lands at z=5.
            Dim positionZ As Double = _CachedPrism.TransformToPrismZCoordinate(rawPos)
            _CachedMidpoint = rawPos.Minus(_CachedPrism.Orientation.Times(positionZ))
        End If
    End Sub
    Private Function GetPrism(ByVal model As ModelData) As Prism
        GeneratePrismAndMidpoint(model)
        Return _CachedPrism
    End Function
    ''' <summary>
    ''' Line pretensions use the element's display midpoint and bypass the cache. Volume ones use
    ''' the cached mid-plane centroid, which has no value when the prism fails.
    ''' </summary>
    Private Function GetMidpointForDisplay(ByVal model As ModelData) As VectorDouble?
        Dim lineFaceId As AFace
        If AppliedToLine(model, lineFaceId) Then
            Return model.Element(lineFaceId.ElemID).MidpointOfNodesForDisplay(Nothing)
        Else
            GeneratePrismAndMidpoint(model)
            Return _CachedMidpoint
        End If
    End Function
    ''' <summary>
    ''' True when the first face in selection order belongs to a line element, in which case faceId
    ''' receives that face. Any later faces are not examined. With no selection or an empty one, it
    ''' returns False and leaves faceId unchanged.
    ''' </summary>
    Public Function AppliedToLine(ByVal model As ModelData, ByRef faceId As AFace) As Boolean
        If NamedSelection Is Nothing Then Return False
        Dim selectedFaceId As AFace?
        selectedFaceId = New AFace?()
        For Each id As AFace In NamedSelection.FacesOrdered()
            selectedFaceId = id
            Exit For
        Next
        If Not selectedFaceId.HasValue OrElse Not model.Element(selectedFaceId.Value.ElemID).IsLine Then Return False
        faceId = selectedFaceId.Value
        Return True
    End Function
    ''' <summary>
    ''' Warning messages for the elements the prism's flood fill reaches: mixed component ids,
    ''' differing element-axis orientations, and element selections on other unsuppressed properties
    ''' that cover some but not all of those elements. ExtrudeLayer adds these to its warnings, not
    ''' to its fatal errors.
    ''' </summary>
    Private Function ErrorCheck(ByVal model As ModelData, ByVal thePrism As Prism) As List(Of String)
        Dim errorMessages As New List(Of String)
        Dim elemIds As List(Of Integer) = ConnectedElemIds(model, NamedSelection.FacesOrdered, thePrism)

        ' Check that all elements belong to the same component
        Dim componentId As Integer? = New Integer?()
        For Each elemId As Integer In elemIds
            Dim elem As ElementWrapper = model.Element(elemId)
            If Not componentId.HasValue Then
                componentId = elem.ComponentId
            ElseIf componentId.Value <> elem.ComponentId Then
                errorMessages.Add("Not all elements within the prism belong to the same component.")
                Exit For
            End If
        Next

        ' Check that all element axes are aligned
        Dim theOrientation As ElemOrientation = Nothing
        For Each elemId As Integer In elemIds
            Dim elem As ElementWrapper = model.Element(elemId)
            If theOrientation Is Nothing Then
                theOrientation = elem.PerElementOrientation()
            ElseIf Not theOrientation.EqualOrientation(elem.PerElementOrientation) Then
                errorMessages.Add("Not all elements within the prism have the same element axes orientation.")
                Exit For
            End If
        Next

        Dim selectionProps As SelectionPropertyCollection = model.SelectionProperties
        ' Used as a set of element ids, so its Count is the number of distinct elements inside the
        ' prism.
        Dim numElementsWithinPrism As New Dictionary(Of Integer, Integer)
        For Each elemId In elemIds
            numElementsWithinPrism(elemId) = 0
        Next
        ' For example, with 10 elements inside the prism, an element selection covering 4 of them
        ' triggers the message, while one covering 0 or 10 does not. The Exit For leaves only the
        ' loop over this property's selections, so each property adds at most one message.
        For Each secProp As ISelectionProperty In selectionProps.UnsuppressedItems
            For Each nsel As INamedSelection In secProp.NamedSelections()
                If nsel.MatchesType(SelectionType.Elements) Then
                    Dim countInside As Integer = 0
                    For Each elemId As Integer In nsel
                        If numElementsWithinPrism.ContainsKey(elemId) Then
                            countInside += 1
                        End If
                    Next
                    If countInside > 0 And countInside < numElementsWithinPrism.Count Then
                        errorMessages.Add(CommonUtilities.Capitalize(secProp.DefaultName) & " is applied to only some elements within the prism. It should be either none or all.")
                        Exit For ' don't report for more than one property
                    End If
                End If
            Next
        Next

        Return errorMessages
    End Function
    ''' <summary>
    ''' Inserts the pretension layer in the mesh. It finds the section faces and the elements on
    ''' their lower side, extrudes the section by 5% of the shortest lower element's axial extent,
    ''' and moves those elements onto the new nodes. It then records the far faces of the new layer.
    ''' It must run once: a second call throws, and Applied is set only on success. A failed prism
    ''' adds a fatal error and returns with FinalSectionFaceIds set to Nothing.
    ''' </summary>
    Public Sub ExtrudeLayer(ByVal model As ModelData, ByVal warnings As List(Of String), ByVal fatalErrors As List(Of String))
        If Applied Then Throw New Exception("E134357 " & DefaultName & " already applied.")
        Dim thePrism As Prism = GetPrism(model)
        If Not thePrism.ErrorFlag Then
            warnings.AddRange(ErrorCheck(model, thePrism))
            Dim sectionFaceElemIds As New List(Of Integer)
            ' With a list passed in, SectionFaces also fills sectionFaceElemIds with the elements
            ' touching the section nodes on or below the chosen threshold.
            Dim sectionFaceIds As List(Of AFace) = SectionFaces(model, thePrism, sectionFaceElemIds, True)

            ' Determine the shortest element length
            Dim minLength As Double = Double.MaxValue
            ' The extent of each element along the prism axis is measured from its non-deformed
            ' nodes, using Etype as the node count. For example, extents 10, 4 and 8 give
            ' minLength 4 and a layer thickness of 0.2.
            For Each elemId As Integer In sectionFaceElemIds
                Dim minZ As Double = Double.MaxValue
                Dim maxZ As Double = Double.MinValue
                Dim elem As ElementWrapper = model.Element(elemId)
                Dim elemEtype As Integer = elem.Etype
                For i As Integer = 1 To elemEtype
                    Dim nodeCoordsZ As Double = thePrism.TransformToPrismZCoordinate(elem.GetCoordinatesNonDeformed(i, Nothing))
                    minZ = Math.Min(nodeCoordsZ, minZ)
                    maxZ = Math.Max(nodeCoordsZ, maxZ)
                Next i
                minLength = Math.Min(minLength, maxZ - minZ)
            Next

            Dim layerSize As Double = 0.05 * minLength
            ' The extrusion goes along the negative prism axis. The loop below reads the result as
            ' a map from an original node id to the new node id that replaces it.
            Dim moved As Dictionary(Of Integer, Integer) = MeshTools.Extrude(model, sectionFaceIds, 0, layerSize, 1, thePrism.Orientation.Times(-1), True, Nothing)
            For Each elemId As Integer In sectionFaceElemIds
                Dim elem As ElementWrapper = model.Element(elemId)
                For i As Integer = 1 To elem.Etype
                    Dim newNodeId As Integer
                    ' Only nodes that appear in the map are renumbered, which detaches the
                    ' lower-side elements from the original section nodes.
                    If moved.TryGetValue(elem(i), newNodeId) Then
                        model.ElementNode(elemId, i) = newNodeId
                    End If
                Next
            Next
            FinalSectionFaceIds = New List(Of AFace)
            For Each faceId In sectionFaceIds
                ' After the extrusion, each element adjacent to a section face is taken to be a
                ' new layer element, and its face opposite the shared face is recorded.
                For Each adjacentFaceId In model.Mesh.AdjacentFaces(faceId, False)
                    Dim elem As ElementWrapper = model.Element(adjacentFaceId.ElemID)
                    Dim oppositeFaceId As Integer = elem.OppositeFace(adjacentFaceId.FaceID)
                    FinalSectionFaceIds.Add(New AFace(adjacentFaceId.ElemID, oppositeFaceId))
                Next
            Next
            FinalOrientation = thePrism.Orientation
        Else
            FinalSectionFaceIds = Nothing
            fatalErrors.Add("Cannot find prism orientation")
            Return
        End If

        ' Starts from the recorded faces and adds every face adjacent to them, so both sides of
        ' the section surface are checked.
        Dim sectionFaceIdsOnSolidElems As New List(Of AFace)(FinalSectionFaceIds)
        For Each faceId In FinalSectionFaceIds
            For Each adjacentFaceId In model.Mesh.AdjacentFaces(faceId, False)
                sectionFaceIdsOnSolidElems.Add(adjacentFaceId)
            Next
        Next
        Dim numTriangular As Integer = 0
        For Each faceId In sectionFaceIdsOnSolidElems
            ' On pyr13 elements, faces 1 to 4 are counted as triangular faces.
            If model.Element(faceId.ElemID).Shape = ShapeType.PYR13 And faceId.FaceID <= 4 Then
                numTriangular += 1
            End If
        Next
        If numTriangular > 0 Then
            Dim textOne As String = "pyr13 triangular face is"
            Dim textTwo As String = "pyr13 triangular faces are"
            ' NThings picks the singular or plural phrase from the count.
            Dim message As String = CommonUtilities.NThings(numTriangular, textOne, textTwo) & " on the cross-section surface where the " & DefaultName & " acts. Solution may be incorrect."
            warnings.Add(message)
        End If

        Applied = True
    End Sub
    ''' <summary>
    ''' Union of the flood fills started from each selected face's element, with a dictionary used
    ''' as a set so elements are not repeated. theCylinder is the Prism that limits each fill.
    ''' </summary>
    Private Shared Function ConnectedElemIds(ByVal model As ModelData, ByVal surfaceFaceIds As IEnumerable(Of AFace), ByVal theCylinder As Prism) As IEnumerable(Of Integer)
        Dim foundElemIds As New Dictionary(Of Integer, Integer)
        For Each faceId As AFace In surfaceFaceIds
            FindConnectedElements(model, faceId.ElemID, theCylinder, foundElemIds)
        Next
        Return New List(Of Integer)(foundElemIds.Keys)
    End Function

    ''' <summary>
    ''' Breadth-first fill across faces that have exactly one adjacent face. It accepts a neighbour
    ''' only if it is a volume element whose midpoint prism-Z is within half the prism length. For
    ''' example, with length 10, a midpoint at Z=4 is accepted and one at Z=6 is not. The starting
    ''' element is always included without being tested.
    ''' </summary>
    Private Shared Sub FindConnectedElements(ByVal model As ModelData, ByVal startingElemId As Integer, ByVal thePrism As Prism, ByVal foundElemIds As Dictionary(Of Integer, Integer))
        Dim elemQueue As New Queue(Of Integer)
        foundElemIds(startingElemId) = 0
        elemQueue.Enqueue(startingElemId)
        While elemQueue.Count > 0
            Dim elemId As Integer = elemQueue.Dequeue
            Dim elem As ElementWrapper = model.Element(elemId)
            For Each faceId As Integer In elem.FaceIDs
                Dim adjacentFaces As List(Of AFace) = model.Mesh.AdjacentFaces(New AFace(elemId, faceId), False)
                If adjacentFaces.Count = 1 Then
                    Dim adjacentElem As Integer = adjacentFaces(0).ElemID
                    If Not foundElemIds.ContainsKey(adjacentElem) Then
                        Dim adjElem As ElementWrapper = model.Element(adjacentElem)
                        If adjElem.IsVolume AndAlso Math.Abs(thePrism.TransformToPrismZCoordinate(adjElem.MidpointOfNodesNonDeformed(Nothing))) <= thePrism.Length / 2 Then
                            foundElemIds(adjacentElem) = 0
                            elemQueue.Enqueue(adjacentElem)
                        End If
                    End If
                End If
            Next
        End While
    End Sub
    ''' <summary>
    ''' Finds the cross-section faces. It gathers the shared faces between the flood-filled elements
    ''' and their neighbours, and places candidate thresholds halfway between the sorted
    ''' element-midpoint Z values. Thresholds are then tried from the one nearest the mid-plane
    ''' outward. The first threshold whose crossing faces pass the checks wins, and if none does the
    ''' result is empty. With fewer than two distinct elements, there are no thresholds, the result
    ''' is empty and sectionFaceElemIds is left untouched.
    ''' </summary>
    Private Function SectionFaces(ByVal model As ModelData, ByVal thePrism As Prism, ByVal sectionFaceElemIds As List(Of Integer), Optional ByVal parallelnessCheck As Boolean = True) As List(Of AFace)
        Dim result As New List(Of AFace)
        If thePrism IsNot Nothing Then
            Dim surfaceFaceIds As New List(Of AFace)
            Dim surfaceAdjacentElemIds As New Dictionary(Of AFace, Integer)

            ' NamedSelection is used directly, so callers must pass a prism built without error.
            Dim elemIds As List(Of Integer) = ConnectedElemIds(model, NamedSelection.FacesOrdered, thePrism)
            For Each elemId As Integer In elemIds
                Dim elem As ElementWrapper = model.Element(elemId)
                For Each faceId As Integer In elem.FaceIDs
                    Dim theFace As New AFace(elemId, faceId)
                    Dim faces As List(Of AFace) = model.Mesh.AdjacentFaces(theFace, False)
                    ' A face with exactly one neighbour is recorded together with that neighbour's
                    ' element id, which FindSurfaceAtZ uses to see the other side.
                    If faces.Count = 1 Then
                        surfaceFaceIds.Add(theFace)
                        surfaceAdjacentElemIds(theFace) = faces(0).ElemID
                    End If
                Next
            Next

            Dim elementCenterZs As New Dictionary(Of Integer, Double)
            For Each sfi As AFace In surfaceFaceIds
                ' The prism-Z of both the owning element and its neighbour is stored, so every
                ' element referenced by a recorded face has an entry.
                For Each id As Integer In {sfi.ElemID, surfaceAdjacentElemIds(sfi)}
                    Dim elem As ElementWrapper = model.Element(id)
                    elementCenterZs(id) = thePrism.TransformToPrismZCoordinate(elem.MidpointOfNodesNonDeformed(Nothing))
                Next
            Next
            Dim elementCenterZsList As New List(Of Double)(elementCenterZs.Values)
            elementCenterZsList.Sort()
            Dim thresholds As New List(Of Double)
            For i As Integer = 0 To elementCenterZsList.Count - 2
                thresholds.Add((elementCenterZsList(i) + elementCenterZsList(i + 1)) / 2)
            Next
            If thresholds.Count > 0 Then
                ' BinarySearch returns the bitwise complement of the insertion index when 0 is
                ' absent, and the nearer of the two surrounding thresholds is then chosen. For
                ' example, with thresholds [-3,-1,2,5], the insertion index is 2, and since 2-0 >
                ' 0-(-1), index 1 (value -1) is used.
                Dim startingIndex As Integer = thresholds.BinarySearch(0)
                If startingIndex < 0 Then
                    startingIndex = Not startingIndex
                    startingIndex = Math.Min(startingIndex, thresholds.Count - 1)
                    If startingIndex > 0 AndAlso thresholds(startingIndex) - 0 > 0 - thresholds(startingIndex - 1) Then
                        startingIndex -= 1
                    End If
                End If

                Dim expandingFrom As New List(Of Double)
                ' Two cursors start at the same index and move down and up in turns, so the
                ' thresholds are queued by distance from the start. For example, starting at 1 of
                ' 4 gives [t1,t1,t0,t2,t3]. Each direction stops once its cursor leaves the list.
                Dim tptr As Integer() = {startingIndex, -123456, startingIndex}
                Dim reachedEnd(2) As Boolean
                Do
                    For Each dir As Integer In {-1, 1}
                        If Not reachedEnd(dir + 1) Then
                            If (dir = -1 And tptr(dir + 1) < 0) Or (dir = 1 And tptr(dir + 1) >= thresholds.Count) Then
                                reachedEnd(dir + 1) = True
                            Else
                                expandingFrom.Add(thresholds(tptr(dir + 1)))
                                tptr(dir + 1) += dir
                            End If
                        End If
                    Next
                Loop While Not (reachedEnd(0) And reachedEnd(2))
                Dim refArea As Double
                ' The reference area comes from the faces crossing the starting threshold with no
                ' checks applied. Later candidates must match it within 5%.
                Dim surfaceFacesAtStartingThreshold As List(Of AFace) = FindSurfaceAtZ(model, thePrism, surfaceFaceIds, surfaceAdjacentElemIds, elementCenterZs, expandingFrom(0), False, 0.0)
                If surfaceFacesAtStartingThreshold.Count > 0 Then
                    refArea = Area2D(model, thePrism, surfaceFacesAtStartingThreshold)
                End If
                Dim thresholdZ As Double = 1.0633823966279327E+37
                For Each id As Double In expandingFrom
                    ' With the checks on, a threshold is accepted only if its faces all face along
                    ' the axis and match the reference area. Otherwise the loop moves on. If no
                    ' threshold is accepted, the result is the empty list from the last try.
                    result = FindSurfaceAtZ(model, thePrism, surfaceFaceIds, surfaceAdjacentElemIds, elementCenterZs, id, parallelnessCheck, refArea)
                    If result.Count > 0 Then
                        thresholdZ = id
                        Exit For
                    End If
                Next

                ' The elements collected are those touching any section-face node whose midpoint
                ' lies at or below the accepted threshold. They replace the caller's list and are
                ' the elements ExtrudeLayer detaches.
                If sectionFaceElemIds IsNot Nothing Then
                    Dim secondaryElems As New Dictionary(Of Integer, Integer)
                    ' For each section node, the elements on the lower side of the section are collected
                    For Each sectionFace As AFace In result
                        Dim sideFaceNodes As Integer() = (New FaceWrapper(model, sectionFace)).NodeIds0() ' array should never be modified
                        For Each surfNodeId As Integer In sideFaceNodes
                            For Each elemId As Integer In model.Mesh.ElementsConnectedToNode(surfNodeId)
                                Dim elem As ElementWrapper = model.Element(elemId)
                                If thePrism.TransformToPrismZCoordinate(elem.MidpointOfNodesNonDeformed(Nothing)) <= thresholdZ Then
                                    secondaryElems(elemId) = 0
                                End If
                            Next
                        Next
                    Next
                    sectionFaceElemIds.Clear()
                    sectionFaceElemIds.AddRange(secondaryElems.Keys)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' A face crosses the threshold when its own element's midpoint is at or below it and its
    ''' neighbour's is above, so each crossing is found once from the lower element. With checks on,
    ''' the whole set is discarded if any face normal dotted with the axis is under 0.1, or if the
    ''' projected area differs from referenceArea by more than 5%. For example, against a reference
    ''' of 100, 96 passes and 93 fails.
    ''' </summary>
    Private Shared Function FindSurfaceAtZ(ByVal model As ModelData, ByVal thePrism As Prism, ByVal faceIds As IList(Of AFace),
                                    ByVal adjacentElemIds As Dictionary(Of AFace, Integer), ByVal elementCenterZs As Dictionary(Of Integer, Double),
                                    ByVal thresholdZ As Double, ByVal goodnessChecks As Boolean, ByVal referenceArea As Double) As List(Of AFace)
        Dim foundFaces As New List(Of AFace)
        For Each surfFace As AFace In faceIds
            If elementCenterZs(surfFace.ElemID) <= thresholdZ AndAlso
                    elementCenterZs(adjacentElemIds(surfFace)) > thresholdZ Then
                foundFaces.Add(surfFace)

            End If
        Next

        If goodnessChecks Then

            Dim parallel As Boolean = True
            For Each sectionFace As AFace In foundFaces
                Dim face = New FaceWrapper(model, sectionFace)
                If face.NormalAtMiddle(Nothing).Dot(thePrism.Orientation) < 0.1 Then
                    parallel = False
                End If
            Next

            If parallel And foundFaces.Count > 0 Then
                Dim faceArea As Double = Area2D(model, thePrism, foundFaces)
                Dim areaFractionTolerance As Double = 0.05
                If Math.Abs((faceArea / referenceArea) - 1.0) > areaFractionTolerance Then
                    parallel = False
                End If
            End If

            If Not parallel Then foundFaces.Clear()
        End If

        Return foundFaces
    End Function

    ''' <summary>
    ''' Acts only on line-element pretensions. The spring constant and the time-independent
    ''' adjustment give two nodal force triples that are applied in X, Y and Z to the element's two
    ''' nodes. Volume pretensions add no loads here.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal nodalTemperatures() As Double, ByVal displacements As IGlobalVector, ByVal poses As List(Of ElementPose))
        Dim lineFaceId As AFace
        If AppliedToLine(model, lineFaceId) Then
            LineElementErrorCheck(model, lineFaceId)
            Dim ThisElement As ElementWrapper = model.Element(lineFaceId.ElemID)

            ' The spring constant comes from the element's material. LineElementErrorCheck flags
            ' elements whose material is not of the Spring type.
            Dim springConstant As Double = ThisElement.MaterialNeverNone.Prop(MaterialProp.SpringConstant)
            Dim elementNodeLoads() As Double = SpringPreloadVector(ThisElement, springConstant, AdjustmentValue.NativeValueTimeless)

            For n = 1 To 2
                ' Slot 0 of the load vector is unused, so node n reads slots 3(n-1)+1 to 3(n-1)+3.
                ' For example, node 2 reads 4, 5 and 6.
                equations.ApplyLoad(ThisElement(n), PointLoad.PointLoadType.ForceX, elementNodeLoads((n - 1) * 3 + 1)) 'note 3 freedoms per node
                equations.ApplyLoad(ThisElement(n), PointLoad.PointLoadType.ForceY, elementNodeLoads((n - 1) * 3 + 2)) 'note 3 freedoms per node
                equations.ApplyLoad(ThisElement(n), PointLoad.PointLoadType.ForceZ, elementNodeLoads((n - 1) * 3 + 3)) 'note 3 freedoms per node
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns a one-based, six-entry force vector: node 1 gets minus and node 2 plus the unit
    ''' vector from node 1 to node 2, times k·(-displacement). For example, with k=1000, a
    ''' displacement of 0.002 and an element along +X, node 1 gets +2 and node 2 gets -2 in X, so a
    ''' positive adjustment pulls the nodes together.
    ''' </summary>
    Private Shared Function SpringPreloadVector(ByVal ThisElement As ElementWrapper, ByVal springConstant As Double, ByVal displacement As Double) As Double()
        Dim VectorBetweenNodes As VectorDouble = ThisElement.GetCoordinatesNonDeformed(2, Nothing) _
            .Minus(ThisElement.GetCoordinatesNonDeformed(1, Nothing))
        Dim distBetweenNodes As Double = ThisElement.LengthNonOffset()
        Dim loadMagnitude As Double = springConstant * -displacement
        Return {0,
            -VectorBetweenNodes.X / distBetweenNodes * loadMagnitude,
            -VectorBetweenNodes.Y / distBetweenNodes * loadMagnitude,
            -VectorBetweenNodes.Z / distBetweenNodes * loadMagnitude,
              VectorBetweenNodes.X / distBetweenNodes * loadMagnitude,
              VectorBetweenNodes.Y / distBetweenNodes * loadMagnitude,
              VectorBetweenNodes.Z / distBetweenNodes * loadMagnitude}
    End Function

    ''' <summary>
    ''' Maps each line element carrying an unsuppressed pretension to its time-independent
    ''' adjustment, whatever the load type. A later pretension on the same element overwrites an
    ''' earlier one.
    ''' </summary>
    Public Shared Function LineDisplacements(ByVal model As ModelData) As Dictionary(Of Integer, Double)
        Dim retval As New Dictionary(Of Integer, Double)
        For Each pre As spPretensionSection In model.SelectionProperties.UnsuppressedItems(Of spPretensionSection)()
            Dim lineFaceId As AFace
            If pre.AppliedToLine(model, lineFaceId) Then
                retval(lineFaceId.ElemID) = pre.DisplacementLoadScalar.NativeValueTimeless
            End If
        Next
        Return retval
    End Function

    ''' <summary>
    ''' Gives both scalars default values, so either load type can be edited or read.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        ForceValue = New LoadScalar()
        AdjustmentValue = New LoadScalar()
    End Sub
    ''' <summary>
    ''' Both scalars are registered under fixed names whatever the active load type.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim retval As New LoadComponentsByName
        retval.AddScalar(ForceValue, QuantityType.Force, "force")
        retval.AddScalar(AdjustmentValue, QuantityType.First, "adjustment")
        Return retval
    End Function
    ''' <summary>
    ''' Coordinate frame fitted to the selected faces. The Z axis is the estimated section axis,
    ''' Length is the selection's node extent along it, and RotatedMidpointZ is the centre of that
    ''' extent. When there is no selection or no orientation, ErrorFlag is set and the other values
    ''' keep their defaults.
    ''' </summary>
    Public Class Prism
        Private _Orientation As VectorDouble
        Public ReadOnly Property Orientation As VectorDouble
            Get
                Return _Orientation
            End Get
        End Property
        Private _Length As Double
        Public ReadOnly Property Length As Double
            Get
                Return _Length
            End Get
        End Property
        Private _RotationMatrix As LittleMatrix
        Public ReadOnly Property RotationMatrix As LittleMatrix
            Get
                Return _RotationMatrix
            End Get
        End Property
        Private _RotatedMidpointZ As Double
        Public ReadOnly Property RotatedMidpointZ As Double
            Get
                Return _RotatedMidpointZ
            End Get
        End Property
        Private _ErrorFlag As Boolean = False
        Public ReadOnly Property ErrorFlag As Boolean
            Get
                Return _ErrorFlag
            End Get
        End Property
        ''' <summary>
        ''' Builds the frame and measures the extent along the axis. It stops with ErrorFlag set
        ''' before any geometry is computed when the selection is missing or gives no orientation.
        ''' </summary>
        Public Sub New(ByVal model As ModelData, ByVal namedSelection As INamedSelection)
            If namedSelection Is Nothing Then
                _ErrorFlag = True
                Return
            End If
            Dim v As VectorDouble? = PrismOrientation(model, namedSelection)
            If Not v.HasValue Then
                _ErrorFlag = True
                Return
            End If
            _Orientation = v.Value
            ' x0 and x1 complete a right-handed frame around the unit axis. Applying the transpose
            ' of the column matrix to a point gives its components in this frame, and its Z is the
            ' point's projection on the axis.
            Dim x0 As VectorDouble = CommonUtilities.ArbitraryOrthogonalVector(Me.Orientation)
            Dim x1 As VectorDouble = Me.Orientation.Cross(x0).Normalized
            _RotationMatrix = LittleMatrix.FromColumnVectors(x0, x1, Me.Orientation)

            Dim nodeVectors As New List(Of VectorDouble)
            For Each nodeId As Integer In model.Mesh.NodesOfFaces(namedSelection.FacesOrdered)
                nodeVectors.Add(Me.RotationMatrix.TransposeTimes(model.Mesh.Coordinates(nodeId)))
            Next
            Dim minZ As Double = Double.MaxValue
            Dim maxZ As Double = Double.MinValue
            For Each nodeVector In nodeVectors
                minZ = Math.Min(minZ, nodeVector.Z)
                maxZ = Math.Max(maxZ, nodeVector.Z)
            Next
            ' For example, node Z values running from 2 to 8 give Length 6 and RotatedMidpointZ 5.
            _Length = maxZ - minZ
            _RotatedMidpointZ = (minZ + maxZ) / 2
        End Sub
        ''' <summary>
        ''' Estimates the prism axis from the selection's 2D face normals, using at most 1000 of
        ''' them. The cross product of two side-face normals of a prism lies along the axis, so
        ''' every ordered pair more than the minimum angle apart gives a candidate. No such pair
        ''' means no orientation.
        ''' </summary>
        Private Shared Function PrismOrientation(ByVal model As ModelData, ByVal namedSelection As INamedSelection) As VectorDouble?
            Const maximumNumberOfFaces As Integer = 1000
            Dim faceNormals As New List(Of VectorDouble)
            For Each faceId As AFace In namedSelection.FacesOrdered
                Dim face As New FaceWrapper(model, faceId)
                If face.Is2D Then
                    faceNormals.Add(face.NormalAtMiddle(Nothing))
                End If
                ' Stop looking after we've found this many 2d faces or all 2d faces, whichever is smaller
                If faceNormals.Count >= maximumNumberOfFaces Then Exit For
            Next
            Dim normals As New List(Of VectorDouble)
            For Each normal1 In faceNormals
                For Each normal2 In faceNormals
                    Dim cross12 As VectorDouble = normal1.Cross(normal2)
                    Const minimumAngleDif As Double = 1 * Math.PI / 180
                    ' For unit normals, the cross-product magnitude is the sine of the angle
                    ' between them, so this compares it against π/180.
                    If cross12.Magnitude > minimumAngleDif Then
                        normals.Add(cross12.Normalized)
                    End If
                Next
            Next
            If normals.Count >= 1 Then
                Dim positiveNormals As New List(Of VectorDouble)
                For Each vec In normals
                    Dim posVec As VectorDouble
                    ' Each pair appears in both orders and gives opposite vectors, so all
                    ' candidates are flipped to agree with the first. For example, normals (1,0,0)
                    ' and (0,1,0) give (0,0,1) and (0,0,-1), and both become (0,0,1).
                    If vec.Dot(normals(0)) < 0 Then
                        posVec = vec.Times(-1)
                    Else
                        posVec = vec
                    End If
                    positiveNormals.Add(posVec)
                Next
                Return MedianVector(positiveNormals)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Takes the median of each coordinate independently, so the result need not be one of the
        ''' inputs, and then normalizes it. For an even count it takes the upper middle value: with
        ''' four sorted values, index 2 is used.
        ''' </summary>
        Private Shared Function MedianVector(ByVal vectors As IEnumerable(Of VectorDouble)) As VectorDouble
            Dim xCoords As New List(Of Double)
            Dim yCoords As New List(Of Double)
            Dim zCoords As New List(Of Double)
            For Each vector In vectors
                xCoords.Add(vector.X)
                yCoords.Add(vector.Y)
                zCoords.Add(vector.Z)
            Next
            xCoords.Sort()
            yCoords.Sort()
            zCoords.Sort()
            Dim Index As Integer = xCoords.Count \ 2
            Return New VectorDouble(xCoords(Index), yCoords(Index), zCoords(Index)).Normalized()
        End Function
        ''' <summary>
        ''' Signed distance along the axis from the prism mid-plane. Zero lies on the mid-plane, and
        ''' ±Length/2 marks the ends of the selection.
        ''' </summary>
        Public Function TransformToPrismZCoordinate(ByVal point As VectorDouble) As Double
            Return RotationMatrix.TransposeTimes(point).Z - RotatedMidpointZ
        End Function
    End Class
End Class
