' Handles the main form's configuration tab menu, the solution and post-processing menu, the
' max/min search, library import, the center of mass tool and UI locking during slow tasks. Most
' handlers follow the same order: take an undo snapshot with Project.SaveForUndo, change the
' shared Project state, invalidate cached graphics where needed, then call WindowView.RefreshAll.
' PopulateSolutionMenu builds one menu item per field variable through FieldMacroMenuItem and then
' hands them out to grouped submenus through AddSubMenu. FindMaxminToolStripMenuItem_Click picks
' either element or node selection and passes exactly one of them to FindMaxAndMin. LockUI and
' UnlockUI disable and re-enable the form's controls and the other open non-modal forms around a
' slow task, recording the task in DoingSlowThread.
Imports Bridador.Common
Imports System.ComponentModel
Imports Bridador.Common.Macros
Imports System.Linq
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the tab context menu open only when the cursor is over a tab header, and first selects
    ''' that tab so the menu commands act on it. Cursor.Position is in screen coordinates, so it is
    ''' converted to the tab control's client space before testing it against each GetTabRect.
    ''' </summary>
    Private Sub mnuConfigurationTab_Opening(sender As Object, e As CancelEventArgs)
        Dim isOnTab As Boolean
        Dim mousePoint As Point = tabConfigurations.PointToClient(Cursor.Position)
        For i As Integer = 0 To tabConfigurations.TabCount - 1
            If tabConfigurations.GetTabRect(i).Contains(mousePoint) Then
                tabConfigurations.SelectedIndex = i
                isOnTab = True
            End If
        Next
        ' Clicks on empty strip area or the page body leave isOnTab False, which cancels the menu.
        e.Cancel = Not isOnTab
    End Sub

    Private Sub NewConfigurationToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        ' The new configuration is always added under the fixed name "Configuration" and becomes
        ' the active one at once.
        Dim newConfiguration As ConfigurationClass = Project.Configurations.Add("Configuration")
        Project.Configurations.SetActiveConfiguration(newConfiguration)
        ' Contour textures and mesh geometry are cached per configuration, so both are invalidated
        ' before the refresh redraws the new active configuration.
        Call InvalidateContourPlotTextures()
        InvalidateMeshGeometry()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' The undo snapshot is taken before Delete is attempted, so it is stored even when Delete
        ' returns False.
        Project.SaveForUndo()
        Dim configurationToDelete As ConfigurationClass = Project.Configurations.ActiveConfiguration
        If Project.Configurations.Delete(configurationToDelete) Then
            ' Timeline graphs tied to the removed configuration are cleared only after a
            ' successful delete.
            Project.Timeline.Graphs.Clear(configurationToDelete)
            Call InvalidateContourPlotTextures()
            InvalidateMeshGeometry()
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Private Sub mnuRenameConfiguration_Click(sender As Object, e As EventArgs)
        ' InputBox returns an empty string when the user cancels, so cancel and a blank name are
        ' both ignored and no undo snapshot is taken.
        Dim resp = InputBox("Name", "Rename Configuration", Project.Configurations.ActiveConfiguration.Name)
        If Not String.IsNullOrEmpty(resp) Then
            Project.SaveForUndo()
            Project.Configurations.Rename(Project.Configurations.ActiveConfiguration, resp)
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub


    Private Sub mnuIgnoreUnvUnits_Click(sender As Object, e As EventArgs)
        ' Flips the persisted setting and flags the control view as changed so the UI picks up the
        ' new state.
        My.Settings.IgnoreUnvUnits = Not My.Settings.IgnoreUnvUnits
        UIState.ViewChanges.Controls = True
    End Sub

    Private Sub mnuSolveAll_Click(sender As Object, e As EventArgs)
        ' AutoCloseSolver is held True only for the duration of the solve-all call and is reset
        ' afterwards, so single solves keep the default behaviour.
        AutoCloseSolver = True
        Call SolveAllConfigurations(True)
        AutoCloseSolver = False
    End Sub

    ''' <summary>
    ''' Places "Maximum" and "Minimum" graphics labels on the nodes with the extreme values of the
    ''' active field variable. It searches only the current selection, taken as elements or nodes
    ''' depending on the named-selection type.
    ''' </summary>
    Private Sub FindMaxminToolStripMenuItem_Click(sender As Object, e As EventArgs)
        PostProActive = True
        Dim maxNodeId, minNodeId As Integer
        Dim model As ModelData = Project.ActiveSolutionModel
        Dim fieldMacro As ISolutionVariableMacro
        fieldMacro = Project.SolutionObjects.ActiveFieldMacro
        Dim activeThing As SolutionVariableCollection.FieldVariableThingType
        Dim fieldVariableId As FieldVariableType = FieldVariableType.None
        ' A field variable id is resolved only when field variables are active and a field macro
        ' exists, otherwise it stays None and the user is told nothing is active.
        If Not (model.FieldVariablesActive = False Or fieldMacro Is Nothing) Then
            fieldVariableId = fieldMacro(model.FieldVariableGroup.ActiveFieldVariables)
            activeThing = fieldMacro.ActiveThing
        End If
        If fieldVariableId = FieldVariableType.None Then
            Call MsgBox("No field variable is active.")
            Exit Sub
        End If
        Dim fieldVariable = model.FieldVariableGroup.ActiveFieldVariables().Item(fieldVariableId, activeThing)
        ' Exactly one of these lists is assigned below and the other stays Nothing, which is the
        ' contract FindMaxAndMin checks.
        Dim selectedNodeIds As List(Of Integer), selectedElemIds As List(Of Integer)
        If model.NamedSelections.CurrentType = SelectionType.Elements Then
            selectedElemIds = model.SelectedElements(True, True)
        Else
            selectedNodeIds = model.SelectedNodes(True, True)
        End If
        ' An empty selection list is reported as no mesh and the search is skipped.
        If (selectedNodeIds IsNot Nothing AndAlso selectedNodeIds.Count = 0) Or (selectedElemIds IsNot Nothing AndAlso selectedElemIds.Count = 0) Then
            Call MsgBox("No solution mesh.")
            Exit Sub
        End If
        If FindMaxAndMin(model, fieldVariable, selectedNodeIds, selectedElemIds, maxNodeId, minNodeId) Then
            model.GraphicsLabels.Clear()
            model.GraphicsLabels.Add("Maximum", maxNodeId)
            model.GraphicsLabels.Add("Minimum", minNodeId)
            ' The extra label marks that the result covers only part of the model, for example 40
            ' selected nodes out of 1200.
            If (selectedNodeIds IsNot Nothing AndAlso selectedNodeIds.Count < model.NumNodes) Then
                model.GraphicsLabels.Add("Selected nodes only", 0)
            End If

            If (selectedElemIds IsNot Nothing AndAlso selectedElemIds.Count < model.NumElements) Then
                model.GraphicsLabels.Add("Selected elements only", 0)
            End If

            WindowView.RefreshAll(False, True, Nothing, True)
        Else
            Call MsgBox("Cannot find any values.")
        End If
    End Sub


    ''' <summary>
    ''' Scans field values for the given elements or nodes and returns, through ByRef, the node ids
    ''' that hold the largest and smallest value. Exactly one of nodeIds and elemIds must be
    ''' non-null. Element mode samples each local node j of each element and reports the global node
    ''' at that position. Node mode reads node values directly, or for element-based variables
    ''' samples the node's value in every connected element. Example: node values 3.0, -2.0, 5.0 on
    ''' nodes 10, 11, 12 give max 5.0 on node 12 and min -2.0 on node 11.
    ''' </summary>
    Public Shared Function FindMaxAndMin(model As ModelData, fieldVariable As IFieldVariableClass, nodeIds As IList(Of Integer), elemIds As IList(Of Integer), ByRef maxNodeId As Integer, ByRef minNodeId As Integer) As Boolean
        maxNodeId = 0 : minNodeId = 0
        ' Passing both lists, or neither, throws, because the caller must decide which kind of
        ' selection to search.
        If (nodeIds Is Nothing) = (elemIds Is Nothing) Then Throw New Exception("E252623")
        ' Starting max at Double.MinValue and min at Double.MaxValue makes the first accepted
        ' value replace both.
        Dim max As Double = Double.MinValue, min As Double = Double.MaxValue
        If elemIds IsNot Nothing Then
            For Each el As Integer In elemIds
                ' Local positions run from 1 up to the element's Etype value and are used as
                ' indices into the element's node list.
                For j As Integer = 1 To model.Element(el).Etype
                    Dim value As Double = fieldVariable(model.Mesh, el, j)
                    ' Samples equal to this constant are skipped and never count toward max or
                    ' min.
                    If value <> 1.0633823966279327E+37 Then
                        If value > max Then
                            max = value : maxNodeId = model.Element(el)(j)
                        End If
                        If value < min Then
                            min = value : minNodeId = model.Element(el)(j)
                        End If
                    End If
                Next
            Next
        ElseIf nodeIds IsNot Nothing Then
            For Each node As Integer In nodeIds
                If fieldVariable.ThingType = SolutionVariableCollection.FieldVariableThingType.NodeValues Then
                    Dim value As Double = CType(fieldVariable, NodeFieldVariable)(node)
                    If value <> 1.0633823966279327E+37 Then
                        If value > max Then
                            max = value : maxNodeId = node
                        End If
                        If value < min Then
                            min = value : minNodeId = node
                        End If
                    End If
                Else
                    ' Element-based variables have one value per element corner, so a node shared
                    ' by four elements is sampled four times and the node is reported if any of
                    ' those samples is extreme.
                    For Each connectedElement In model.Mesh.ElementsConnectedToNode(node)
                        ' The global node id is turned into the element's local position to index
                        ' the element-based variable.
                        Dim localNodeId As Integer = model.Element(connectedElement).LocalNodeFromGlobal(node)
                        Dim value As Double = CType(fieldVariable, ElementFieldVariable)(connectedElement, localNodeId)
                        If value <> 1.0633823966279327E+37 Then
                            If value > max Then
                                max = value : maxNodeId = node
                            End If
                            If value < min Then
                                min = value : minNodeId = node
                            End If
                        End If
                    Next
                End If
            Next
        End If
        ' Node id 0 doubles as "not found": if every sample was skipped, both ids stay 0 and the
        ' caller shows "Cannot find any values."
        Return maxNodeId <> 0 And minNodeId <> 0
    End Function

    ''' <summary>
    ''' Disables the form's controls except the status strip, so progress stays visible, and
    ''' disables the other non-modal open forms. Modal forms are left alone. The reason is stored in
    ''' DoingSlowThread until UnlockUI clears it.
    ''' </summary>
    Sub LockUI(reason As SlowThreadTask)
        For Each contr As Control In Controls
            If contr Is StatusStrip1 Then Continue For
            contr.Enabled = False
        Next
        For Each frm As Form In Application.OpenForms
            If Not (frm Is Me) Then
                If Not frm.Modal Then
                    frm.Enabled = False
                End If
            End If
        Next
        DoingSlowThread = reason
    End Sub

    ''' <summary>
    ''' Reverses LockUI by enabling the other non-modal forms and every control on this form, then
    ''' resets DoingSlowThread to None and refreshes the views.
    ''' </summary>
    Sub UnlockUI()
        For Each frm As Form In Application.OpenForms
            If Not (frm Is Me) Then
                If Not frm.Modal Then
                    frm.Enabled = True
                End If
            End If
        Next
        For Each contr As Control In Controls
            contr.Enabled = True
        Next
        DoingSlowThread = SlowThreadTask.None
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub mnuSolution_Click(sender As Object, e As EventArgs)
        ' The solution menu is rebuilt each time it is clicked so enabled and checked states match
        ' the current project.
        PopulateSolutionMenu(mnuSolution.DropDownItems)
    End Sub

    ''' <summary>
    ''' Repopulates all items in the given menu according to the available postprocessing options
    ''' </summary>
    Public Sub PopulateSolutionMenu(theMenu As ToolStripItemCollection)
        ' The collection is emptied first, so repeated calls replace the items instead of
        ' appending duplicates.
        theMenu.Clear()
        Dim model = Project.ActiveSolutionModel

        ' Post processing menu section (field variable items)
        Dim fieldMacroItems As New Dictionary(Of FieldVariableType, ToolStripItem)
        theMenu.Add("Solve", My.Resources.EqualsIcon, AddressOf mnuSolve_Click)
        theMenu.Add("Solve all configurations", Nothing, AddressOf mnuSolveAll_Click)
        theMenu.Add(New ToolStripSeparator)
        Dim menuItemDeformedView As New ToolStripMenuItem("Deformed view", My.Resources.DeformedView, AddressOf btnDeformedView_Click)
        ' The checkmarks mirror the current display state when the menu is built and are not
        ' updated while the menu stays open.
        menuItemDeformedView.Checked = Project.ActiveSolutionModel.IsDeformed
        theMenu.Add(menuItemDeformedView)
        Dim MnuUndeformedShape As New ToolStripMenuItem("Undeformed shape", My.Resources.DefUnDef, AddressOf btnUndeformedOutline_Click)
        MnuUndeformedShape.Checked = Project.DisplayInfo.UndeformedOutline
        theMenu.Add(MnuUndeformedShape)
        theMenu.Add(New ToolStripMenuItem("Deformed view settings", My.Resources.DeformedSettings, AddressOf btnDeformedViewOptions_Click))
        ' Animation
        Dim mnuAnimate As New ToolStripMenuItem("Animate", My.Resources.animation2)
        mnuAnimate.DropDownItems.Add("Start/stop", Nothing, AddressOf btnAnimate_Click)
        mnuAnimate.DropDownItems.Add("Speed", Nothing, AddressOf CycleTimeToolStripMenuItem_Click)
        mnuAnimate.DropDownItems.Add("Save video to file", Nothing, AddressOf mnuSaveVideoToFile_Click)
        ' The Animate submenu is enabled only when the active solution model reports HasTime as
        ' False.
        mnuAnimate.Enabled = Not Project.ActiveSolutionModel.HasTime
        theMenu.Add(mnuAnimate)
        theMenu.Add(New ToolStripSeparator)

        ' Each macro id gets one item; an id that appears in more than one of these lists keeps
        ' the item from the later loop.
        For Each macroId In FieldMacroShellLayers.MacroIds
            FieldMacroMenuItem(model, fieldMacroItems, macroId, My.Resources.PostPro)
        Next
        For Each macroId In FieldMacroVector.MacroIds
            FieldMacroMenuItem(model, fieldMacroItems, macroId, FieldMacroVector.IconShared(macroId))
        Next
        For Each macroId In FieldMacroCommon.MacroIds
            FieldMacroMenuItem(model, fieldMacroItems, macroId, My.Resources.PostPro)
        Next
        For Each macroId In GlobalMacro.MacroIds
            FieldMacroMenuItem(model, fieldMacroItems, macroId, My.Resources.GlobalVariable)
        Next

        ' Every type listed in the AddSubMenu calls must have been created by the loops above and
        ' may appear in only one list, because AddSubMenu looks each one up and then removes it.
        ' Types created above but not listed never reach the menu.
        AddSubMenu(theMenu, fieldMacroItems, "displacement and velocity", { _
           FieldVariableType.DisplacementMag, _
              FieldVariableType.RotationX, _
           FieldVariableType.AccelerationMag, _
           FieldVariableType.VelocityMag, _
           FieldVariableType.AngularVelocityMag, _
           FieldVariableType.ContactDisplacementNormal})

        AddSubMenu(theMenu, fieldMacroItems, "force and moment", { _
           FieldVariableType.SectionForceU, _
           FieldVariableType.SectionForceV, _
           FieldVariableType.Torsion, _
           FieldVariableType.BendingMomentV, _
           FieldVariableType.ForceNode1Mag, _
           FieldVariableType.MomentNode1Mag, _
           FieldVariableType.MomentPerLengthU, _
           FieldVariableType.ForcePerLengthU, _
           FieldVariableType.ExternalForceMag, _
           FieldVariableType.ReactionForceMag, _
           FieldVariableType.ReactionMomentMag})

        AddSubMenu(theMenu, fieldMacroItems, "stress and strain", { _
           FieldVariableType.StressUU, _
           FieldVariableType.StressPrincipal1, _
           FieldVariableType.StressXX, _
           FieldVariableType.StressVonMises, _
           FieldVariableType.StressTresca, _
           FieldVariableType.FactorOfSafety, _
           FieldVariableType.StrainXX, _
           FieldVariableType.PrincipalStrain1, _
           FieldVariableType.StrainEnergyDensity, _
           FieldVariableType.EquivalentPlasticStrain, _
           FieldVariableType.GreenLagrangeStrainXX, _
           FieldVariableType.GreenLagrangePrincipalStrain1, _
           FieldVariableType.ZienkiewiczZhuStressXX, _
           FieldVariableType.ZZStressPrincipal1, _
           FieldVariableType.ZZStressVonMises, _
           FieldVariableType.ContactPressure, _
           FieldVariableType.Stress11, _
           FieldVariableType.Strain11})

        AddSubMenu(theMenu, fieldMacroItems, "mechanical misc.", { _
                FieldVariableType.ContactState, _
           FieldVariableType.ModalEffectiveMassTx, _
           FieldVariableType.ModalEffectiveMassFractionTx, _
           FieldVariableType.ElementTimeStep, _
           FieldVariableType.InternalEnergy, _
           FieldVariableType.KineticEnergy, _
           FieldVariableType.TimeStep})

        AddSubMenu(theMenu, fieldMacroItems, "thermal and acoustic", { _
                FieldVariableType.Temperature, _
                FieldVariableType.Pressure, _
                FieldVariableType.dPdX, _
                FieldVariableType.HeatFluxMag})

        AddSubMenu(theMenu, fieldMacroItems, "electric", { _
                FieldVariableType.ElectricPotential, _
                FieldVariableType.ElectricCurrent, _
                FieldVariableType.CurrentDensityMag, _
                FieldVariableType.ElectricFieldMag, _
                FieldVariableType.ElectricFluxDensityMag, _
                FieldVariableType.PowerDensity, _
                FieldVariableType.ElectricalEnergyDensity})

        ' single value section
        theMenu.Add(New ToolStripSeparator)
        ' Solver messages cannot be added while a solve is running.
        theMenu.Add(SolverMessages.DisplayNameStatic, My.Resources.SolverMessages, Sub() NewSolutionObjectHelper(New SolverMessages, Nothing)).Enabled = Not IsSolving()
        theMenu.Add(TitleBlock.DisplayNameStatic, Nothing, Sub() NewSolutionObjectHelper(New TitleBlock(Project.Configurations), Nothing))
        ' Passing None with formula True creates a formula macro and opens its editor, unlike the
        ' fixed field variable items.
        theMenu.Add(CommonUtilities.Capitalize(FieldMacroFormula.DefaultDisplayNameStatic), My.Resources.formula, Sub() NewFieldMacro(FieldVariableType.None, True))
        theMenu.Add("Table", My.Resources.TableResults, AddressOf btnTable_Click)
        theMenu.Add("Stress linearization", My.Resources.StressLinearization, Sub() NewSolutionObjectHelper(New StressLinearizationForModel(Project.Configurations), Nothing))
        ' Each single-value item passes a factory that NewSingleValueHelper calls with an integer
        ' id to build the object.
        theMenu.Add("Volume mean", My.Resources.xbarVolume, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionMean(id)))
        theMenu.Add("Surface mean", My.Resources.xbarSurface, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionSurfaceMean(id)))
        theMenu.Add("Volume integral", My.Resources.integralvolume, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionVolumeIntegral(id)))
        theMenu.Add("Surface integral", My.Resources.integralsurface, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionSurfaceIntegral(id)))
        theMenu.Add("Surface normal integral", My.Resources.surfacenormalintegral, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionSurfaceNormalIntegral(id)))
        theMenu.Add("Sum", My.Resources.Sigma, Sub() NewSingleValueHelper(Function(id As Integer) New SolutionSum(id)))
        theMenu.Add("Interpolate", Nothing, AddressOf mnuInterpolate_Click)
        theMenu.Add("Find max/min", Nothing, AddressOf FindMaxminToolStripMenuItem_Click)

        theMenu.Add(New ToolStripSeparator)
        theMenu.Add("Clear values", My.Resources.DeleteIcon, AddressOf ClearSolution_Click)
        theMenu.Add("Delete all", My.Resources.DeleteIcon, AddressOf DeleteAllSolution_Click)
    End Sub

    ''' <summary>
    ''' Adds a field variable macro to the project's solution objects and regenerates field
    ''' variables that changed. A formula macro is deleted again when its EditUI returns False, so
    ''' no empty formula remains. The undo snapshot comes first so the addition can be undone.
    ''' </summary>
    Private Sub NewFieldMacro(macroId As FieldVariableType, formula As Boolean)
        Project.SaveForUndo()
        Dim macro As ISolutionVariableMacro = Project.SolutionObjects.AddMacro(macroId, formula)
        If formula AndAlso Not macro.EditUI(Project.Configurations) Then Call Project.SolutionObjects.Delete(macro, Project.Configurations)
        Project.Configurations.GenerateAllChangedFieldVariables(Project.SolutionObjects)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Moves the listed items out of fieldMacroItems into a new titled submenu, sorted by display
    ''' text. A listed type missing from the dictionary throws. Two items with identical text keep
    ''' only the later one, because the sorted dictionary is keyed by text.
    ''' </summary>
    Private Sub AddSubMenu(parentMenu As ToolStripItemCollection, fieldMacroItems As Dictionary(Of FieldVariableType, ToolStripItem), title As String, contents As IEnumerable(Of FieldVariableType))
        ' Display a section of post-processing options
        Dim subMenu As SortedDictionary(Of String, ToolStripItem)
        subMenu = New SortedDictionary(Of String, ToolStripItem)
        For Each coType In contents
            subMenu(fieldMacroItems(coType).Text) = fieldMacroItems(coType)
            fieldMacroItems.Remove(coType)
        Next
        Dim menuitem1 As New ToolStripMenuItem(CommonUtilities.Capitalize(title))
        parentMenu.Add(menuitem1)
        Dim activeFound As Boolean = False
        ' The cast to ToolStripMenuItem holds because FieldMacroMenuItem creates every item as
        ' one.
        For Each val As ToolStripMenuItem In subMenu.Values
            menuitem1.DropDownItems.Add(val)
            If val.Enabled Then activeFound = True
        Next
        ' The submenu icon shows whether at least one child is usable: PostPro if any item is
        ' enabled, PostProEmpty if none are.
        If activeFound Then
            menuitem1.Image = My.Resources.PostPro
        Else
            menuitem1.Image = My.Resources.PostProEmpty
        End If
    End Sub

    Private Sub ClearSolution_Click(sender As Object, e As EventArgs)
        ' Clears values in the active solution model only, with no undo snapshot, unlike
        ' DeleteAllSolution_Click.
        Project.ActiveSolutionModel.ClearSolution()
    End Sub

    Private Sub DeleteAllSolution_Click(sender As Object, e As EventArgs)
        Project.SaveForUndo()
        ' Removes the solutions from all configurations and all solution objects, then removes the
        ' text box overlay before refreshing.
        Project.Configurations.RemoveSolutions()
        Project.SolutionObjects.Clear(Project.Configurations)
        RemoveTextBoxOverlay()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Builds the menu item for one field variable macro and stores it under its id. A few beam and
    ''' spring quantities get a suffix on their display name. Nothing concatenates as an empty
    ''' string in Visual Basic, so other names stay unchanged.
    ''' </summary>
    Private Sub FieldMacroMenuItem(model As ModelData, fieldMacroItems As Dictionary(Of FieldVariableType, ToolStripItem), macroId As FieldVariableType, icon As Bitmap)
        Dim macroMenuText As String
        Select Case macroId
            Case FieldVariableType.TwistAngle, FieldVariableType.BendingMomentV, FieldVariableType.SectionForceV, FieldVariableType.Torsion
                macroMenuText = " (beams)"
            Case FieldVariableType.ForceNode1Mag, FieldVariableType.MomentNode1Mag
                macroMenuText = " (6 DOF spring)"
            Case Else
                macroMenuText = Nothing
        End Select
        ' The lambda captures this call's macroId parameter, so each item creates its own macro
        ' type.
        Dim mnuItem As ToolStripItem = New ToolStripMenuItem(SolutionObjectCollection.MacroDisplayName(macroId) + macroMenuText, icon, Sub() NewFieldMacro(macroId, False))
        Dim thisTypeValidForModeler As Boolean = SolutionObjectCollection.MacroValidity(macroId, Project.ModelerModel.AnalysisType, Project.ModelerModel.Solver)
        ' The solution side counts only when the solution model has nodes, so an empty solution
        ' never enables an item.
        Dim thisTypeValidForSolution As Boolean = model.NumNodes > 0 AndAlso SolutionObjectCollection.MacroValidity(macroId, model.AnalysisType, model.Solver)
        ' An item is enabled when the macro is valid for either the modeler's or the solution's
        ' analysis type and solver.
        mnuItem.Enabled = thisTypeValidForModeler Or thisTypeValidForSolution
        fieldMacroItems(macroId) = mnuItem
    End Sub

    Private Sub MnuImportFromLibrary_DropDownOpening(sender As ToolStripMenuItem, e As EventArgs) Handles MnuImportFromLibrary.DropDownOpening
        ' The library submenu is regenerated from the configured library path every time it opens,
        ' so new files show up without a restart; picking a file calls ImportLibraryFile.
        Dim libMenu As New LibraryMenu(My.Settings.LibraryPath, AddressOf ImportLibraryFile)
        libMenu.GenerateMenu(sender.DropDownItems)
    End Sub

    Private Sub ImportLibraryFile(fileName As String)
        ' Script files are run instead of merged, and the import stops there without taking an
        ' undo snapshot.
        If ExecuteIfScript(fileName, False, False) Then Exit Sub

        Project.SaveForUndo()
        ' The opened project is merged into the current one and then disposed by the Using block;
        ' a Nothing result merges nothing.
        Using proj As ProjectClass = OpenAFile(fileName, False, False, Nothing, False, True)
            If proj IsNot Nothing Then Project.MergeFrom(proj)
        End Using
        RemoveTextBoxOverlay()
        ' Fitting to screen after the merge brings the imported geometry into view.
        Project.FitToScreen()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub PerspectiveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MnuPerspective.Click
        UIState.Perspective = Not UIState.Perspective
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Completion step for the center of mass job: shows the result form with the finished
    ''' calculation.
    ''' </summary>
    Private Sub CenterOfMassOnExit(coMFinder As CenterOfMass, model As ModelData)
        CoMForm = New FrmCenterOfMass(coMFinder, model)
        UIState.ShowForm(CoMForm, False, Nothing)
    End Sub

    Private Sub MnuCenterOfMass_Click(sender As Object, e As EventArgs) Handles MnuCenterOfMass.Click
        ' Only one center of mass window is shown at a time.
        If CoMForm IsNot Nothing AndAlso CoMForm.Visible Then Exit Sub
        If Not Project.AModelActive() Then Exit Sub
        Dim model As ModelData = Project.ActiveModel()
        ' CCX solutions are rejected, and a face selection stops the command because the
        ' calculation works on elements or nodes.
        If model.IsSolution And model.Solver = SolverType.CCX Then
            MsgBox("Not available for solutions from the CCX solver. Use the modeler instead.")
            Exit Sub
        ElseIf model.SelectedFaces.Count > 0 Then
            MsgBox("Select elements or nodes first.")
            Exit Sub
        End If
        Dim selectedElements As List(Of Integer) = model.SelectedElements(True, True)
        Dim selectedNodes As List(Of Integer) = model.SelectedNodes(True, True)
        ' As for the deformed volume, the deformed shape counts only in post-processing without modes.
        Dim deformed As Boolean = Project.PostProActive And model.Modes.Count = 0
        Dim coMFinder As CenterOfMass
        ' The work delegate builds the calculation with the SlowThreadBgw handle; the completion
        ' delegate reads coMFinder through the shared closure variable, so it relies on the work
        ' delegate having finished first.
        SlowThread.Run(
            Sub(bgw As SlowThreadBgw) coMFinder = New CenterOfMass(model, selectedElements, selectedNodes, deformed, bgw),
            Sub() CenterOfMassOnExit(coMFinder, model),
            False)
    End Sub

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
    Protected Overrides Sub WndProc(ByRef msg As Message)
        ' Every window message goes to the SpaceMouse handler, when one exists, before the form's
        ' default processing.
        If SpaceMouse IsNot Nothing Then
            SpaceMouse.TrackMouseEvents(msg)
        End If

        MyBase.WndProc(msg)
    End Sub

    Private Sub ScriptsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MnuScripts.Click
        UIState.ShowForm(FrmScripts, True, Nothing)
        ' The scripts menu is repopulated after the scripts form is shown, so the menu lists the
        ' scripts as they stand at that point.
        PopulateScriptsMenu()
    End Sub

End Class
