' Holds an offset for a named selection of elements as a three-component load vector. The vector
' is read either in global XYZ axes (beams) or in element UVW axes (shells, where only the third
' component, W, is kept). The XML constructor chooses the mode from a "u" or "x" child, and EditUI
' switches it with two radio buttons whose handler reconfigures the editors. ManagerTreeNode
' checks the mode against the solver, the analysis and the element kinds. Edits, suppression
' changes, changes to selection membership and deletion call InvalidatePoses so that mesh geometry
' and face spheres are rebuilt.
Imports System.Windows.Forms
Friend Class spElementOffset
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Combined with And in EditUI, so the editor never offers time dependence for offsets.
    ''' </summary>
    Const CanAllowTimeDependence As Boolean = False
    ''' <summary>
    ''' In Element mode only the Z slot of the vector carries meaning, as the W offset; EditUI
    ''' forces X and Y to zero.
    ''' </summary>
    Enum CoordinatesType
        [Global]
        [Element]
    End Enum
    ''' <summary>
    ''' Indexed by AxisType. In Element mode X and Y hold zero formulas and Z holds W.
    ''' </summary>
    Private VectorValue As LoadVector
    Public CoordSystem As CoordinatesType = CoordinatesType.Global

    ''' <summary>
    ''' Also used by DeepCopyDerived, which passes Nothing for both arguments and fills in the
    ''' fields afterwards.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selName)
        ' The "u" child is tested first, so a node that has both "u" and "x" loads as Element.
        ' MoveToParent returns the navigator to the offset node before InitializeValues reads it.
        ' With neither child present, the mode stays Global and InitializeValues is not called.
        If xpiter.Current.MoveToChild("u", "") Then
            xpiter.Current.MoveToParent()
            CoordSystem = CoordinatesType.Element
            InitializeValues()
        ElseIf xpiter.Current.MoveToChild("x", "") Then
            xpiter.Current.MoveToParent()
            CoordSystem = CoordinatesType.Global
            InitializeValues()
        End If
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim retVal As New spElementOffset(Nothing, Nothing)
        retVal.ViewChanges = ViewChanges
        retVal.CoordSystem = CoordSystem
        ' The vector is deep-copied so that editing the copy leaves this instance's components
        ' unchanged.
        retVal.VectorValue = VectorValue.DeepCopy()
        Return retVal
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim allowTDep As Boolean = False
        Dim description As String
        ' Global mode shows the whole vector summary. Element mode shows only W, and only when it
        ' is a constant uniform value, converted to user units with 3 digits.
        Select Case CoordSystem
            Case CoordinatesType.Global
                description = VectorValue.SummaryForManager(False)
            Case CoordinatesType.Element
                Dim zParent As ILoadComponent = VectorValue(AxisType.Z)
                If zParent.IsConstantUniform() Then
                    description = " <" & zParent.Unit.PrettyString(zParent.Unit.ConvertToUser(zParent.NativeValue), 3) & ">"
                Else
                    description = ""
                End If
        End Select
        Dim rColl As New ManagerCustomTreeNode(DisplayName & description, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.LoadsOffsets, "")
        SelectionPropertyHelper.ShowSuppressState(rColl, SuppressedSomehow(container))
        If Not (NamedSelection Is Nothing) AndAlso Not NamedSelection.Hidden Then
            rColl.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, rColl, spElementOffset.AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ' allowTDep is False, so time dependence is always disallowed here. Position
            ' dependence is allowed only in Global mode.
            SelectionPropertyHelper.ComponentErrorCheck(rColl, allowTimeDependence And allowTDep, AllowPositionDependence(CoordSystem), ValidityAnalysisType(model.AnalysisType, model.Solver), VectorValue, Nothing, Nothing, Nothing)
            ' Together with ValidityAnalysisType, this leaves Internal with Static3D as the only
            ' solver and analysis pair where Global mode raises none of these errors. CCX fails
            ' the first test, and Internal thermal or DC analyses fail the second.
            If ValidityAnalysisType(model.AnalysisType, model.Solver) And CoordSystem = CoordinatesType.Global Then
                If model.Solver <> SolverType.Internal Then
                    rColl.ReportError(Capitalize(DefaultName) & " in global coordinates (for beams) can not be used with the " & ModelData.SolverName(model.Solver) & " solver.", ErrorSeverity.Fatal)
                ElseIf model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D Or model.AnalysisType = AnalysisTypeType.DCCurrent3D Then
                    rColl.ReportError(Capitalize(DefaultName) & " in global coordinates (for beams) can not be used with " & ModelData.AnalysisTypeName(model.AnalysisType) & ".", ErrorSeverity.Fatal)
                End If
            End If
            If model.DisplayCache.OffsetConflict(Me) Then
                rColl.ReportError("An element that this " & DefaultName & " is applied to already has its offset defined elsewhere.", ErrorSeverity.Fatal)
            End If
            If Not (NamedSelection Is Nothing) AndAlso NamedSelection.MatchesType(SelectionType.Elements) Then
                Dim anyShells As Boolean = False
                Dim anyBeams As Boolean = False
                ' Each ID is classified. An element that is neither beam nor shell sets both
                ' flags, so it triggers an error in either mode.
                For Each selectedElemID As Integer In NamedSelection
                    Dim selectedElem As ElementWrapper = model.Element(selectedElemID)
                    If selectedElem.IsBeam() Then
                        anyBeams = True
                    ElseIf selectedElem.IsShell() Then
                        anyShells = True
                    Else
                        anyBeams = True
                        anyShells = True
                    End If
                Next
                ' For example, in Element mode a selection holding one beam and one shell sets
                ' anyBeams, so the "not a shell element" error is reported.
                If CoordSystem = CoordinatesType.Global And anyShells Then
                    rColl.ReportError("An element that this " & DefaultName & " is applied to is not a beam element.", ErrorSeverity.Fatal)
                ElseIf CoordSystem = CoordinatesType.Element And anyBeams Then
                    rColl.ReportError("An element that this " & DefaultName & " is applied to is not a shell element.", ErrorSeverity.Fatal)
                End If
            End If
        End If
        If ManagerNodeExpanded Then rColl.Expand()
        ' Cleared after the node is rebuilt; edits and unit changes set it back to True.
        ViewChanges.Manager = False
        Return rColl
    End Function


    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "element offset"
        End Get
    End Property
    ''' <summary>
    ''' Used as the XML element name when writing, so it has to match what the file reader expects
    ''' for offsets.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "offset"
        End Get
    End Property

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmSelectionPropertyEditor As New frmSelectionPropertyEditor
        frmSelectionPropertyEditor.Text = DefaultName
        namedSelections.PopulateComboBox(frmSelectionPropertyEditor.cboNS, NamedSelection, spElementOffset.AllowedSelectionTypes, DefaultName, True, False)
        Dim loadControls As List(Of ILoadComponentEditor)
        ' The editors start with position dependence matching the current mode.
        ' rdoType_CheckedChanged updates it when the mode changes.
        loadControls = VectorValue.UiEditControls(allowTimeDependence, AllowPositionDependence(CoordSystem), False)
        frmSelectionPropertyEditor.SetLoadComponents(loadControls, allowTimeDependence, Nothing)
        ' The handlers are attached before Checked is set below, so the initial selection raises
        ' CheckedChanged and hides or relabels the editors to suit the stored mode.
        AddHandler frmSelectionPropertyEditor.rdoSubType1.CheckedChanged, AddressOf rdoType_CheckedChanged
        AddHandler frmSelectionPropertyEditor.rdoSubType2.CheckedChanged, AddressOf rdoType_CheckedChanged
        frmSelectionPropertyEditor.rdoSubType1.Text = "Global coordinates (beams, internal solver)"
        frmSelectionPropertyEditor.rdoSubType2.Text = "Element coordinates (shells)"
        ' Places the second button 1.2 widths to the right of the first button's left edge. For
        ' example, Left 10 and Width 100 give 130.
        frmSelectionPropertyEditor.rdoSubType2.Left = CInt(frmSelectionPropertyEditor.rdoSubType1.Left + frmSelectionPropertyEditor.rdoSubType1.Width * 1.2)
        frmSelectionPropertyEditor.rdoSubType1.Visible = True
        frmSelectionPropertyEditor.rdoSubType2.Visible = True
        Select Case CoordSystem
            Case CoordinatesType.[Global]
                frmSelectionPropertyEditor.rdoSubType1.Checked = True
            Case CoordinatesType.Element
                frmSelectionPropertyEditor.rdoSubType2.Checked = True
        End Select

        If UIState.ShowForm(frmSelectionPropertyEditor, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, frmSelectionPropertyEditor.cboNS)
            ' The vector is rebuilt from all three editors, including hidden ones, so in Element
            ' mode the X and Y values are then overwritten with zero in the unit of Z.
            VectorValue = New LoadVector(QuantityType.First, frmSelectionPropertyEditor.LoadControls)
            If frmSelectionPropertyEditor.rdoSubType1.Checked Then
                CoordSystem = CoordinatesType.Global
            ElseIf frmSelectionPropertyEditor.rdoSubType2.Checked Then
                CoordSystem = CoordinatesType.Element
                VectorValue(AxisType.X) = New LoadComponentFormula(0, VectorValue(AxisType.Z).Unit)
                VectorValue(AxisType.Y) = New LoadComponentFormula(0, VectorValue(AxisType.Z).Unit)
            End If
            ' A new vector or mode changes element poses, so cached geometry is invalidated before
            ' True asks the caller to recalculate.
            InvalidatePoses()
            Return True 'proceed to recalculate.
        Else
            Return False
        End If
    End Function
    Private Sub rdoType_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Assumes the radio button sits directly on the editor form and that LoadControls holds at
        ' least three LoadComponentEditor entries, in X, Y, Z order.
        Dim parent As frmSelectionPropertyEditor = CType(CType(sender, System.Windows.Forms.RadioButton).Parent, frmSelectionPropertyEditor)
        Dim allowPosDep As Boolean
        If parent.rdoSubType1.Checked Then
            CType(parent.LoadControls(0), Control).Visible = True
            CType(parent.LoadControls(1), Control).Visible = True
            CType(parent.LoadControls(2), LoadComponentEditor).grpComponent.Text = "Z"
            allowPosDep = AllowPositionDependence(CoordinatesType.[Global])
        Else
            ' Element mode hides the X and Y editors and renames the Z editor to "W", matching how
            ' EditUI stores the vector.
            CType(parent.LoadControls(0), Control).Visible = False
            CType(parent.LoadControls(1), Control).Visible = False
            CType(parent.LoadControls(2), LoadComponentEditor).grpComponent.Text = "W"
            allowPosDep = AllowPositionDependence(CoordinatesType.Element)
        End If
        ' All three editors get the new position-dependence flag and are redrawn, hidden ones
        ' included.
        For i As Integer = 0 To 2
            CType(parent.LoadControls(i), LoadComponentEditor).AllowPositionDependence = allowPosDep
            CType(parent.LoadControls(i), LoadComponentEditor).Redraw()
        Next
    End Sub
    Public Shared Function AllowPositionDependence(ByVal coordinateSystem As CoordinatesType) As Boolean
        Return coordinateSystem = CoordinatesType.Global
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        ' The reading constructor tells the mode apart only by a "u" or "x" child, so whatever
        ' WriteLimlFileCommon emits decides the mode on reload.
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    'called by ModelData
    Public Shared Function SelectionHasOffsets(ByVal model As ModelData, ByVal selection As INamedSelection, ByVal poses As List(Of ElementPose)) As Boolean
        ' Reads already computed poses, indexed by element ID, so the list must cover every ID in
        ' the selection. Flat elements count when their W offset is nonzero. Other elements count
        ' when the Y or Z pose component is nonzero; X is not tested. Any single hit makes the
        ' result True, and the scan does not stop early.
        Dim hasOffsets As Boolean = False
        If Not (selection Is Nothing) Then
            ' Faces are checked through their owning elements. Element IDs are then checked
            ' separately when the selection is of element type.
            For Each face As AFace In selection.Faces()
                If model.Element(face.ElemID).IsFlat() AndAlso poses(face.ElemID).OffsetUVW.Z <> 0 Then 'Assume that it must be currently displayed in the global XYZ system, so check the W-direction.
                    hasOffsets = True
                ElseIf Not poses(face.ElemID)(AxisType.Y).IsZero Or Not poses(face.ElemID)(AxisType.Z).IsZero Then 'Assume that it must be currently displayed in the global XYZ system
                    hasOffsets = True
                End If
            Next
            If selection.MatchesType(SelectionType.Elements) Then
                For Each elemID As Integer In selection
                    If model.Element(elemID).IsFlat() AndAlso poses(elemID).OffsetUVW.Z <> 0 Then 'Assume that it must be currently displayed in the global XYZ system, so check the W-direction.
                        hasOffsets = True
                    ElseIf Not poses(elemID)(AxisType.Y).IsZero Or Not poses(elemID)(AxisType.Z).IsZero Then 'Assume that it must be currently displayed in the global XYZ system
                        hasOffsets = True
                    End If
                Next
            End If
        End If
        Return hasOffsets
    End Function
    'called by ModelData
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function
    'called by ModelData
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Internal accepts static, thermal and DC 3D analyses; CCX accepts structural and thermal
        ' 3D analyses; any other solver is invalid.
        Select Case solver
            Case SolverType.Internal
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D Or analysisType = AnalysisTypeType.DCCurrent3D
            Case SolverType.CCX
                Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
            Case Else
                Return False
        End Select
    End Function

    Public Function Offset(ByVal position As VectorDouble) As VectorDouble
        ' Each component is evaluated at the position in native units. In Element mode this gives
        ' (0, 0, W).
        Return New VectorDouble(VectorValue(AxisType.X).NativeValue(position), VectorValue(AxisType.Y).NativeValue(position), VectorValue(AxisType.Z).NativeValue(position))
    End Function

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' A new vector is built in the new system; convertValues decides whether the stored
        ' numbers are converted or kept as they are.
        VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        ViewChanges.Manager = True 'Always update as unit symbols displayed.
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        VectorValue.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Shared by every path that can change which elements are offset or by how much.
    ''' </summary>
    Private Sub InvalidatePoses()
        InvalidateMeshGeometry()
        Project.ModelerModel.InvalidateFaceSpheres()
    End Sub
    Public Overrides Property SuppressedSelf(Optional ByVal allConfigurations As Boolean = False) As Boolean
        Get
            Return MyBase.SuppressedSelf(allConfigurations)
        End Get
        Set(ByVal Value As Boolean)
            MyBase.SuppressedSelf(allConfigurations) = Value
            ' Suppressing or unsuppressing adds or removes this offset from the model, so poses
            ' are recomputed.
            InvalidatePoses()
        End Set
    End Property
    Public Overrides Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection)
        MyBase.AddCurrentToSelection(namedSelections)
        InvalidatePoses()
    End Sub
    Public Overrides Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection)
        MyBase.RemoveCurrentFromSelection(namedSelections)
        InvalidatePoses()
    End Sub

    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        MyBase.BeingDeleted(namedSelections)
        InvalidatePoses()
    End Sub
    Public Overrides Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        MyBase.NamedSelectionWasDeleted(deletedNamedSelection)
        If NamedSelection Is Nothing Then InvalidatePoses() 'If the named selection is nothing, then assume it's because the NS was deleted.
    End Sub
    Protected Overrides Sub InstantiateValues()
        ' Starts with an empty vector for the base class to fill.
        VectorValue = New LoadVector()
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim retVal As New LoadComponentsByName()
        ' The same vector is exposed under Xyz or Uvw component names, depending on the mode.
        Select Case CoordSystem
            Case CoordinatesType.Global
                retVal.AddVector(VectorValue, QuantityType.First, LoadComponentsByName.CoordinateType.Xyz)
            Case CoordinatesType.Element
                retVal.AddVector(VectorValue, QuantityType.First, LoadComponentsByName.CoordinateType.Uvw)
        End Select
        Return retVal
    End Function
End Class
