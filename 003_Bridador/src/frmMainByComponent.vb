' Handles the main form's clicks for display modes (animation, deformed view, exploded view, open
' cracks), selection, quick meshing tools, and mass, volume and surface area reports, plus
' creation of solution objects. Most handlers toggle a flag on UIState, Project.DisplayInfo or the
' solution models, or edit Project.ModelerModel, then call WindowView.RefreshAll so the view shows
' the new state. Handlers that change the model call Project.SaveForUndo before the edit, so undo
' goes back to the state before the click. Several buttons forward to the matching menu handler so
' each action lives in one place.
Imports System.ComponentModel
Imports Bridador.Svg

Partial Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Turns animation on or off. Post-processing is switched on first so the animation shows
    ''' solution results.
    ''' </summary>
    Private Sub btnAnimate_Click(sender As Object, e As EventArgs)
        PostProActive = True
        ' Every configuration leaves the static deformed state, not just the active one, so the
        ' deformed button and the animation are not both on when animation starts.
        For Each config In Project.Configurations.Configurations()
            config.SolutionModel.IsDeformed = False
        Next
        ' A toggle: a second click stops the animation. The deformed flags cleared above stay off
        ' either way.
        UIState.IsAnimating = Not UIState.IsAnimating
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Flips the deformed view by reading the active solution model's state, then applies the
    ''' opposite value to all configurations through the DeformedView property.
    ''' </summary>
    Private Sub btnDeformedView_Click(sender As Object, e As EventArgs)
        UIState.IsAnimating = False
        PostProActive = True

        Dim DeformedView = Not Project.ActiveSolutionModel.IsDeformed
        Me.DeformedView = DeformedView
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' The getter reads only the active solution model, while the setter writes every
    ''' configuration. The value read back comes from the active model's IsDeformed after the setter
    ''' has run.
    ''' </summary>
    Public Property DeformedView As Boolean
        Get
            Return Project.ActiveSolutionModel.IsDeformed
        End Get
        Set(value As Boolean)
            For Each config In Project.Configurations.Configurations()
                If value Then
                    ' Turning on copies each model's DeformAmplitude into DeformFactor. Turning
                    ' off clears IsDeformed directly, with no change to the factor.
                    config.SolutionModel.DeformFactor = config.SolutionModel.DeformAmplitude
                Else
                    config.SolutionModel.IsDeformed = False
                End If
            Next

            ' Keeps the toolbar button's checked state in step with the active model after any
            ' change made through this property.
            UpdateDeformedButtonIcon()
        End Set
    End Property

    Public Sub UpdateDeformedButtonIcon()
        btnDeformedView.Checked = Project.ActiveSolutionModel.IsDeformed
    End Sub

    Private Sub mnuIsometric_Click(sender As Object, e As EventArgs)
        ' Turns the preset name into rotation axes, then applies that preset rotation to the
        ' shared display settings.
        Project.DisplayInfo.RotatePreset(Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.IsometricFront))
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuOpenCracks_Click(sender As Object, e As EventArgs)
        ' A toggle. The exit button's caption is set on every click, whether the mode is being
        ' turned on or off, and the exit handler below reads the flags to decide which mode to
        ' leave.
        UIState.OpenCracks = Not UIState.OpenCracks
        cmdExitOpenCracks.Text = "Exit open cracks"
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub MnuExplodedView_Click(sender As Object, e As EventArgs) Handles MnuExplodedView.Click
        UIState.ExplodedView = Not UIState.ExplodedView
        ' Shares the exit button with open cracks, so the caption tells the user which mode the
        ' button will end.
        cmdExitOpenCracks.Text = "Exit exploded view"
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub BtnExplodedView_Click(sender As Object, e As EventArgs) Handles BtnExplodedView.Click
        ' Forwards to the menu handler so the toolbar button and the menu item always toggle the
        ' same flag.
        MnuExplodedView_Click(sender, e)
    End Sub

    Private Sub mnuHollow_Click(sender As Object, e As EventArgs)
        ' Runs only when no faces are selected, because a face selection would mean the user
        ' picked faces instead of elements.
        If Project.ModelerModel.SelectedFaces().Count = 0 Then
            Project.SaveForUndo()
            ' The undo snapshot above is taken before the conversion, so undo brings back the
            ' original volume elements.
            MeshTools.ConvertVolumesToShells(Project.ModelerModel, Project.ModelerModel.SelectedElements(True, True))
            WindowView.RefreshAll(False, True, Nothing, True)
        Else
            MsgBox("Select elements first")
        End If
    End Sub

    Private Sub mnuAutomesh2D_Click(sender As Object, e As EventArgs)
        ' The mesher parameters are created once on first use and kept. Values entered in one
        ' session carry over to the next time the dialog opens.
        If Automesh2dParameters Is Nothing Then
            Automesh2dParameters = New MesherParameters(DefaultUnitSystem)
        End If
        ' A form closed by the user is disposed, so it is dropped here and rebuilt. Without this,
        ' ShowForm would get a disposed form.
        If Automesh2dForm IsNot Nothing AndAlso Automesh2dForm.IsDisposed Then Automesh2dForm = Nothing
        If Automesh2dForm Is Nothing Then
            Automesh2dForm = New frmCADmesher
            Automesh2dForm.SetValues(frmCADmesher.MesherMode.Automesh2D, Automesh2dParameters, Nothing)
        End If
        ' The form is shown modeless, so the user can keep working in the main window while
        ' meshing settings are open.
        UIState.ShowForm(Automesh2dForm, False, Nothing)
    End Sub

    Private Sub mnuAutomesh3D_Click(sender As Object, e As EventArgs)
        ' Mirrors the 2D handler, with its own parameters and form, so 2D and 3D settings never
        ' overwrite each other.
        If Automesh3dParameters Is Nothing Then
            Automesh3dParameters = New MesherParameters(DefaultUnitSystem)
        End If
        If Automesh3dForm IsNot Nothing AndAlso Automesh3dForm.IsDisposed Then Automesh3dForm = Nothing
        If Automesh3dForm Is Nothing Then
            Automesh3dForm = New frmCADmesher
            Automesh3dForm.SetValues(frmCADmesher.MesherMode.Automesh3D, Automesh3dParameters, Nothing)
        End If
        UIState.ShowForm(Automesh3dForm, False, Nothing)
    End Sub

    Private Sub mnuDisconnect_Click(sender As Object, e As EventArgs)
        ' Needs at least one selected element. The selection is queried a second time for the
        ' actual call, after the undo snapshot.
        If Project.ModelerModel.SelectedElements(False, False).Count > 0 Then
            Project.SaveForUndo()
            MeshTools.DisconnectElements(Project.ModelerModel, Project.ModelerModel.SelectedElements(False, False))
            WindowView.RefreshAll(False, True, Nothing, True)
        Else
            MsgBox("Select elements first")
        End If
    End Sub

    Private Sub cmdPlayPause_Click(sender As Object, e As EventArgs)
        ' Flips only the timeline's playback flag, with no explicit refresh here.
        Project.Timeline.IsAnimating = Not Project.Timeline.IsAnimating
    End Sub

    Private Sub mnuLoft_Click(sender As Object, e As EventArgs)
        ' Copies the selected faces into a list first, so the count can be checked and the same
        ' set passed to the loft.
        Dim s As New ArrayList
        For Each face In Project.ModelerModel.SelectedFaces()
            s.Add(face)
        Next

        If s.Count = 0 Then
            MsgBox("Error: No faces selected. First select the faces of one surface, then use the Loft tool again.")
        Else
            ' Asks for the subdivision count and two node IDs. Only the difference between the two
            ' node IDs is passed to the loft, as an offset: a = 5 and b = 12 gives 7.
            Dim input = CustomInputBox("Loft", My.Resources.LoftExample, "Number of subdivisions", 1, QuantityType.Dimensionless,
                                       "A node in selected faces (a)", 1, QuantityType.Dimensionless, "The corresponding node (b)", 1, QuantityType.Dimensionless)
            If input IsNot Nothing Then
                Project.SaveForUndo()
                ' input(0) becomes the subdivision count. A cancelled dialog returns Nothing and
                ' nothing is changed.
                MeshTools.Loft(Project.ModelerModel, s, CInt(input(0)), CInt(input(2) - input(1)))
                WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End If
    End Sub

    Private Sub btnSelectNodes_Click(sender As Object, e As EventArgs) Handles BtnSelectNodes2.Click
        ' Selection type changes only when a model is active. With geometry alone showing, these
        ' buttons do nothing.
        If Project.AModelActive Then
            Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Nodes
            UIState.SelectRectangleOrCircle(False)
        End If
    End Sub

    Private Sub btnSelectFaces_Click(sender As Object, e As EventArgs) Handles BtnSelectFaces2.Click
        If Project.AModelActive Then
            Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Faces
            ' Only face selection passes True to SelectRectangleOrCircle. The node and element
            ' buttons pass False.
            UIState.SelectRectangleOrCircle(True)
        End If
    End Sub

    Private Sub btnSelectElements_Click(sender As Object, e As EventArgs) Handles BtnSelectElements2.Click
        If Project.AModelActive Then
            Project.ActiveModel.NamedSelections.CurrentType(Project.ActiveModel) = SelectionType.Elements
            UIState.SelectRectangleOrCircle(False)
        End If
    End Sub

    ''' <summary>
    ''' Creates one quad element in the modeler model, zooms to its undeformed coordinates and
    ''' selects it, so the new element is in view and ready to edit.
    ''' </summary>
    Private Sub mnuQuickQuad_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim model As ModelData = Project.ModelerModel
        ' QuickQuad returns the new element's ID, which is then used to look up its coordinates
        ' and to set the selection.
        Dim ElementID = MeshTools.QuickQuad(model)
        Project.DisplayInfo.FitPointsToScreen(model.Element(ElementID).GetAllCoordinatesNonDeformed(Nothing))
        model.NamedSelections.SelectElementsOrNodes(model, New Integer() {ElementID})
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Same as the quad handler but for a hex element, with the same undo, fit and select steps.
    ''' </summary>
    Private Sub mnuQuickHex_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        Dim model As ModelData = Project.ModelerModel
        Dim ElementID = MeshTools.QuickHex(model)
        Project.DisplayInfo.FitPointsToScreen(model.Element(ElementID).GetAllCoordinatesNonDeformed(Nothing))
        model.NamedSelections.SelectElementsOrNodes(model, New Integer() {ElementID})
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub


    Private Sub mnuInvertSelection_Click(sender As Object, e As EventArgs)
        ' In geometry mode the selected surfaces are captured before all surfaces are marked
        ' selected. The captured ones are then cleared, which leaves the old unselected set
        ' selected.
        If Project.GeometryActive Then
            Dim selectedAlready = Project.Geometry.SelectedSurfaces()
            For Each surface In Project.Geometry.Surfaces()
                Project.Geometry(surface) = True
            Next
            For Each surface In selectedAlready
                Project.Geometry(surface) = False
            Next
        ElseIf Project.AModelActive Then
            ' For a model, the NamedSelections object performs the inversion itself.
            Project.ActiveModel.NamedSelections.InvertSelection(Project.ActiveModel())
        End If

        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            ' Select all is done by clearing the current selection and then inverting it, so every
            ' item of the current selection type becomes selected.
            Project.ActiveModel.NamedSelections.ClearCurrent()
            Project.ActiveModel.NamedSelections.InvertSelection(Project.ActiveModel())

            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Sums the masses of the selected elements and of any point masses on selected nodes. The
    ''' three ByRef counters are reset here and returned to the caller for the summary text.
    ''' </summary>
    Public Shared Function MassCalculator(model As ModelData, ByRef numberOfElements As Integer, ByRef numberOfPointMasses As Integer, ByRef numberOfZeroMassElements As Integer) As Double
        numberOfElements = 0
        numberOfPointMasses = 0
        Dim mass As Double

        ' Element poses are computed once and indexed by element ID for every mass lookup in the
        ' loop.
        Dim poses = model.ElementPoses(Nothing, Nothing)
        numberOfZeroMassElements = 0
        For Each elemId In model.SelectedElements(True, False)
            numberOfElements += 1
            Dim elementMass = model.ElementMass(elemId, poses(elemId))
            ' Elements with zero mass are still counted in numberOfElements, and are also counted
            ' separately.
            If elementMass = 0.0 Then numberOfZeroMassElements += 1
            mass += elementMass
        Next

        'add mass of point masses
        Dim selectedNodes As New Dictionary(Of Integer, Integer)
        ' Used as a set of selected node IDs, so each point-mass node can be checked in constant
        ' time. The stored value is ignored.
        For Each nodeId In model.SelectedNodes(True, True)
            selectedNodes(nodeId) = 0
        Next
        ' Only unsuppressed mass properties whose named selection matches the Nodes type are
        ' counted. Other selection types add nothing.
        For Each pm In model.SelectionProperties.UnsuppressedItems(Of spMass)()
            If pm.GetNamedSelection IsNot Nothing AndAlso pm.GetNamedSelection.MatchesType(SelectionType.Nodes) Then
                Dim pointMass = pm.MassPerNode()
                ' Each selected node in a mass property adds one MassPerNode. If the property
                ' covers nodes 1 to 5 and nodes 2 and 4 are selected, it adds 2 × MassPerNode and
                ' raises numberOfPointMasses by 2. A node covered by two properties is counted
                ' twice.
                For Each nodeId As Integer In pm.GetNamedSelection
                    If selectedNodes.ContainsKey(nodeId) Then
                        mass += pointMass
                        numberOfPointMasses += 1
                    End If
                Next
            End If
        Next

        Return mass
    End Function

    ''' <summary>
    ''' Shows total mass in a read-only unit-aware field, with warnings for support areal densities
    ''' that are not included in the sum.
    ''' </summary>
    Private Sub mnuMass_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            Dim model = Project.ActiveModel
            ' CCX solutions are turned away here and sent back to the modeler. A face selection is
            ' also rejected, since mass is computed for elements and nodes only.
            If model.IsSolution And model.Solver = SolverType.CCX Then
                MsgBox("Not available for solutions from the CCX solver. Use the modeler instead.")
            ElseIf model.SelectedFaces().Count > 0 Then
                MsgBox("Select elements or nodes first.")
            Else
                Try
                    Dim numberOfElements As Integer
                    Dim numberOfPointMasses As Integer
                    Dim numberOfZeroMassElements As Integer
                    Dim mass = MassCalculator(model, numberOfElements, numberOfPointMasses, numberOfZeroMassElements)
                    Dim form As New frmAreaAndVolume
                    form.Text = "Mass"
                    Dim massEditor As ValueEditor = Nothing
                    AddValueEditorControlReadOnly(form.Controls, massEditor, form.txtLocator, QuantityType.Mass, mass, True)
                    ' Says "all elements" only when the selected count equals the model's element
                    ' count. Otherwise NThings builds the counted phrase.
                    If numberOfElements = model.NumElements Then
                        form.lblDescription.Text = "Mass of all elements"
                    Else
                        form.lblDescription.Text = "Mass of " & CommonUtilities.NThings(numberOfElements, "selected element")
                    End If
                    form.lblDescription.Text &= " and " & numberOfPointMasses & " point masses."

                    Dim hasElasticSupportTotalMass As Boolean = False
                    ' Flags any unsuppressed elastic support with a nonzero areal density, because
                    ' that mass is not part of MassCalculator's sum.
                    For Each support In model.SelectionProperties.UnsuppressedItems(Of spElasticSupport)()
                        If support.ComponentsByName("arealdensity").NativeValue <> 0 Then
                            hasElasticSupportTotalMass = True
                        End If
                    Next

                    Dim hasCompressionTotalMass As Boolean = False
                    For Each support In model.SelectionProperties.UnsuppressedItems(Of spCompressionOnlySupport)()
                        If support.ComponentsByName("arealdensity").NativeValue <> 0 Then
                            hasCompressionTotalMass = True
                        End If
                    Next

                    Dim warnings As New List(Of String)
                    If hasElasticSupportTotalMass Then warnings.Add("Warning: Elastic support areal density is not included.")
                    If hasCompressionTotalMass Then warnings.Add("Warning: Compression only support areal density is not included.")

                    ' The second label doubles as the warning area. It is hidden when there is
                    ' nothing to warn about.
                    If warnings.Count > 0 Then
                        form.lblDescriptionDeformed.Text = String.Join(vbNewLine, warnings)
                        form.lblDescriptionDeformed.Visible = True
                    Else
                        form.lblDescriptionDeformed.Visible = False
                    End If

                    form.ShowDialog()

                    ' Runs after the modal dialog closes, so any unit the user picked in the mass
                    ' field can be offered as a default later.
                    DefaultUnitSystem.SuggestUnits(massEditor)

                Catch ex As SolverException
                    ' Only SolverException is caught. Any other exception passes on to the caller.
                    MsgBox("Cannot calculate mass. " & ex.Message, MsgBoxStyle.Exclamation, "Error")
                End Try
            End If
        End If
    End Sub

    Private Sub mnuVolume_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            Dim model = Project.ActiveModel
            ' The selection is read once and reused for the CCX check and both volume sums.
            Dim selElements = model.SelectedElements(True, False)
            Try
                If model.SelectedFaces().Count > 0 Or model.SelectedNodes(False, False).Count > 0 Then
                    MsgBox("Select elements first.")
                Else
                    ' For CCX solutions every selected element must be a volume element. The first
                    ' one that is not stops the handler before any form is built.
                    If (model.Solver = SolverType.CCX And model.IsSolution) Then
                        For Each elemId In selElements
                            If Not model.Element(elemId).IsVolume Then
                                MsgBox("Some elements are not volume elements. Only 3D volume elements are allowed for solutions from the CCX solver.")
                                Exit Sub
                            End If
                        Next
                    End If
                    Dim volume As Double
                    Dim form As New frmAreaAndVolume
                    form.Text = "Volume"
                    ' Poses are computed once and reused for the undeformed and deformed sums.
                    Dim poses = model.ElementPoses(Nothing, Nothing)

                    Dim numberOfElements = 0
                    For Each elemId In selElements
                        numberOfElements += 1
                        ' False requests the undeformed volume. The loop below passes True for the
                        ' deformed one.
                        volume += model.ElementVolume(elemId, poses(elemId), False)
                    Next
                    Dim locatorEditor As ValueEditor = Nothing
                    AddValueEditorControlReadOnly(form.Controls, locatorEditor, form.txtLocator, QuantityType.Volume, volume, True)

                    If numberOfElements = model.NumElements Then
                        form.lblDescription.Text = "Volume of all elements"
                    ElseIf numberOfElements = 1 Then
                        form.lblDescription.Text = "Volume of " & numberOfElements & " selected element"
                    Else
                        form.lblDescription.Text = "Volume of " & numberOfElements & " selected elements"
                    End If

                    Dim deformedLocatorEditor As ValueEditor = Nothing
                    ' The deformed volume is shown only during post-processing and only when the
                    ' model has no modes. Otherwise the N/A label appears.
                    If Project.PostProActive And model.Modes.Count = 0 Then
                        ' Recounted in the deformed pass. When that pass is skipped, the count
                        ' from the undeformed loop is still valid for the label below.
                        numberOfElements = 0
                        Dim volumeDeformed As Double
                        For Each elemId In selElements
                            numberOfElements += 1
                            volumeDeformed += model.ElementVolume(elemId, poses(elemId), True)
                        Next
                        ' Builds the deformed field by hand instead of calling
                        ' AddValueEditorControlReadOnly. It is placed at txtLocatorDeformed's
                        ' position and set to read-only.
                        Dim deformedLocator = New ValueWithUnit(QuantityType.Volume)
                        deformedLocator.ChangeUnits(DefaultUnitSystem, False)
                        deformedLocator.NativeValue = volumeDeformed
                        deformedLocatorEditor = deformedLocator.GetEditControl(True)
                        form.Controls.Add(deformedLocatorEditor)
                        deformedLocatorEditor.Location = form.txtLocatorDeformed.Location
                        deformedLocatorEditor.ReadOnly = True
                    Else
                        form.lblNA.Visible = True
                    End If
                    If numberOfElements = model.NumElements Then
                        form.lblDescriptionDeformed.Text = "Deformed volume of all elements"
                    ElseIf numberOfElements = 1 Then
                        form.lblDescriptionDeformed.Text = "Deformed volume of " & numberOfElements & " selected element"
                    Else
                        form.lblDescriptionDeformed.Text = "Deformed volume of " & numberOfElements & " selected elements"
                    End If
                    form.ShowDialog()
                    ' The deformed editor stays Nothing when N/A was shown, so SuggestUnits may
                    ' get one editor that is Nothing.
                    DefaultUnitSystem.SuggestUnits(locatorEditor, deformedLocatorEditor)
                    form.Dispose()
                End If
            Catch ex As SolverException
                MsgBox("Cannot calculate volume. " & ex.Message, MsgBoxStyle.Exclamation, "Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads the active model into the list form before showing it, so the list always reflects the
    ''' current model.
    ''' </summary>
    Private Sub mnuNodeElementList_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            frmElementList.SetupForm(Project.ActiveModel)
            UIState.ShowForm(frmElementList, True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Passes True as the first RefreshAll argument, unlike the other handlers, after toggling
    ''' shell thickness display.
    ''' </summary>
    Private Sub btnThickShells_Click(sender As Object, e As EventArgs) Handles mnuShowElementThickness.Click
        Project.DisplayInfo.ThickShells = Not Project.DisplayInfo.ThickShells
        WindowView.RefreshAll(True, True, Nothing, True)
    End Sub

    Private Sub cmdPlayMenu_Click(sender As Object, e As EventArgs)
        ' Opens the drop-down menu just below the play-menu button by offsetting by the button's
        ' height.
        mnuTimeBarPlayButton.Show(cmdPlayMenu, New Point(0, cmdPlayMenu.Height))
    End Sub

    Private Sub btnShowLoads_Click(sender As Object, e As EventArgs)
        Project.DisplayInfo.ShowLoads = Not Project.DisplayInfo.ShowLoads
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub btnQuickQuad_Click(sender As Object, e As EventArgs)
        mnuQuickQuad_Click(sender, e)
    End Sub

    Private Sub btnQuickHex_Click(sender As Object, e As EventArgs)
        mnuQuickHex_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Leaves whichever special view is on. Open cracks is checked first, so if both are on, only
    ''' open cracks is turned off by this click.
    ''' </summary>
    Private Sub cmdExitOpenCracks_Click(sender As Object, e As EventArgs)
        If UIState.OpenCracks Then
            mnuOpenCracks_Click(Nothing, Nothing)
        ElseIf UIState.ExplodedView Then
            MnuExplodedView_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sums the area of each selected face, undeformed and, when available, deformed, and shows
    ''' both in the shared area and volume form.
    ''' </summary>
    Private Sub mnuSurfaceArea_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            Dim model = Project.ActiveModel
            ' For CCX solutions every selected face must be 2D. Otherwise the shared model error
            ' message is shown and nothing is computed.
            If model.Solver = SolverType.CCX And model.IsSolution Then
                For Each face In model.SelectedFaces()
                    If Not model.Element(face.ElemID).Face(face.FaceID).Is2D Then
                        MsgBox(ModelData.ErrorMessage2DCCXFaces)
                        Exit Sub
                    End If
                Next
            End If
            Dim poses = model.ElementPoses(Nothing, Nothing)
            Dim surfaceArea As Double = 0
            For Each face In model.SelectedFaces()
                surfaceArea += model.FaceArea(face, False, poses(face.ElemID))
            Next

            ' Nullable: it stays Nothing outside post-processing or when modes exist, which later
            ' decides between a value field and the N/A label.
            Dim surfaceAreaDeformed As Double? = Nothing
            If Project.PostProActive And model.Modes.Count = 0 Then
                surfaceAreaDeformed = 0
                For Each face In model.SelectedFaces()
                    surfaceAreaDeformed += model.FaceArea(face, True, poses(face.ElemID))
                Next
            End If

            Dim form As New frmAreaAndVolume
            form.Text = "Surface Area"
            Dim locatorEditor As ValueEditor = Nothing
            Dim numberOfFaces As Integer = 0
            ' Counts faces by enumerating the selection, with no Count call, so the label matches
            ' what the sum loops iterated.
            For Each face In model.SelectedFaces()
                numberOfFaces += 1
            Next
            form.lblDescription.Text = "Surface area of " & CommonUtilities.NThings(numberOfFaces, "selected face")
            AddValueEditorControlReadOnly(form.Controls, locatorEditor, form.txtLocator, QuantityType.Area, surfaceArea, True)
            form.lblDescriptionDeformed.Text = "Deformed surface area of " & CommonUtilities.NThings(numberOfFaces, "selected face")
            Dim locatorDeformedEditor As ValueEditor = Nothing
            If surfaceAreaDeformed.HasValue Then
                AddValueEditorControlReadOnly(form.Controls, locatorDeformedEditor, form.txtLocatorDeformed, QuantityType.Area, surfaceAreaDeformed.Value, True)
            Else
                form.lblNA.Visible = True
            End If
            form.ShowDialog()

            ' After the modal dialog, unit choices from both fields are offered for later. The
            ' deformed editor is Nothing when N/A was shown.
            DefaultUnitSystem.SuggestUnits(locatorEditor, locatorDeformedEditor)
            form.Dispose()
        End If
    End Sub


    Private Sub mnuDeleteElementsAndRetainNodes_Click(sender As Object, e As EventArgs)
        If Project.AModelActive Then
            ' Not wrapped in SaveForUndo or followed by a refresh here, unlike the other editing
            ' handlers.
            Project.ActiveModel.DeleteSelectedElementsAndRetainNodes()
        End If
    End Sub

    Private Sub mnuProductActivation_Click(sender As Object, e As EventArgs)
        UIState.ShowForm(frmActivation, True, Nothing)
        ' Marks controls as changed before the refresh, so the main window redraws its controls
        ' after the activation dialog closes.
        UIState.ViewChanges.Controls = True
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuFitToScreen_Click(eventSender As Object, eventArgs As EventArgs)
        ' Removes any text box overlay before refitting.
        RemoveTextBoxOverlay()
        Project.FitToScreen()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub btnFitToScreen_Click(sender As Object, e As EventArgs)
        ' Toolbar forwarder: passes Nothing for both arguments, which the menu handler does not
        ' use.
        mnuFitToScreen_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNodeProperties_Click(sender As Object, e As EventArgs)
        EditNodeCoordinates_Click(sender, e)
    End Sub

    Private Sub BtnEditElements_Click(sender As Object, e As EventArgs)
        EditSelectedElementProperties_Click(sender, e)
    End Sub

    Private Sub CycleTimeToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' The current cycle time is passed in as the starting value. Whatever
        ' GetAnimationCycleTime returns replaces it.
        UIState.AnimationTime = GetAnimationCycleTime(UIState.AnimationTime)
    End Sub

    Private Sub mnuSaveVideoToFile_Click(sender As Object, e As EventArgs)
        ' The two save-video entries differ only in the Boolean passed to SaveVideoToFile.
        SaveVideoToFile(False)
    End Sub

    Private Sub SaveVideoToFileToolStripMenuItem_Click(sender As Object, e As EventArgs)
        SaveVideoToFile(True)
    End Sub

    ''' <summary>
    ''' Adds a new solution object and opens its editor. If the user cancels, a newly added object
    ''' is deleted again. SolverMessages and TitleBlock are kept to one per project by reusing an
    ''' existing instance.
    ''' </summary>
    Private Sub NewSolutionObjectHelper(solutionObject As ISolutionObject, Optional preferredName As String = Nothing)
        Dim realObjectAlreadyPresent As Boolean = False
        If TypeOf solutionObject Is SolverMessages Then
            'These require special handling since there should only ever be one instance
            Dim alreadyInModel = GetFirst(Project.SolutionObjects.TypeItems(Of SolverMessages)())
            If alreadyInModel IsNot Nothing Then
                realObjectAlreadyPresent = True
                solutionObject = alreadyInModel
            Else
                ' A new SolverMessages is filled with the current solver output right after it is
                ' added.
                Project.SaveForUndo()
                Project.SolutionObjects.AddObject(solutionObject)
                StoreSolverMessages()
            End If
        ElseIf TypeOf solutionObject Is TitleBlock Then
            'These require special handling since there should only ever be one instance
            Project.SaveForUndo()
            ' For TitleBlock the undo snapshot is taken even when an existing block is reused and
            ' only edited.
            Dim alreadyInModel = GetFirst(Project.SolutionObjects.TypeItems(Of TitleBlock)())
            If alreadyInModel IsNot Nothing Then
                realObjectAlreadyPresent = True
                solutionObject = alreadyInModel
            Else
                Project.SolutionObjects.AddObject(solutionObject)
            End If
        Else
            Project.SaveForUndo()
            ' The rename happens before AddObject, so the object goes into the collection under
            ' the preferred name.
            If preferredName IsNot Nothing Then
                Project.SolutionObjects.Rename(solutionObject, preferredName)
            End If
            Project.SolutionObjects.AddObject(solutionObject)
        End If
        ' EditUI returning False means cancel. Only an object added by this call is deleted, so
        ' cancelling an edit of an existing SolverMessages or TitleBlock leaves it in place.
        If Not solutionObject.EditUI(Project.Configurations) Then
            If Not realObjectAlreadyPresent Then Project.SolutionObjects.Delete(solutionObject, Project.Configurations)
        Else
            ' A confirmed edit makes the object the active solution item before the refresh.
            Project.SolutionObjects.ActiveItem = solutionObject
        End If
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub


    ''' <summary>
    ''' Copies messages from the first solver source found into the project's solution objects: the
    ''' solver form if its handle exists, then CCX, Radioss, Nastran and Code_Aster objects in that
    ''' order. Only one source is used.
    ''' </summary>
    Public Sub StoreSolverMessages()
        ' Checks the backing field of My.Forms first, so testing whether the default frmSolver
        ' exists does not create it.
        If My.Forms.m_frmSolver IsNot Nothing AndAlso frmSolver.IsHandleCreated Then
            frmSolver.StoreSolverMessages(frmSolver.ConfigurationBeingSolved.SolutionModel, Project.SolutionObjects)
        ElseIf CcxSolverObject IsNot Nothing Then
            CcxSolverObject.StoreSolverMessages(CcxSolverObject.ConfigurationBeingSolved.SolutionModel, Project.SolutionObjects)
        ElseIf RadiossSolverObject IsNot Nothing Then
            RadiossSolverObject.StoreSolverMessages(RadiossSolverObject.ConfigurationBeingSolved.SolutionModel, Project.SolutionObjects)
        ElseIf NastranSolverObject IsNot Nothing Then
            NastranSolverObject.StoreSolverMessages(NastranSolverObject.ConfigurationBeingSolved.SolutionModel, Project.SolutionObjects)
        ElseIf CodeAsterSolverObject IsNot Nothing Then
            CodeAsterSolverObject.StoreSolverMessages(CodeAsterSolverObject.ConfigurationBeingSolved.SolutionModel, Project.SolutionObjects)
        End If
    End Sub

End Class
