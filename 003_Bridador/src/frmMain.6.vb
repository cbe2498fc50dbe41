' Builds the tree manager's context menus and handles menu commands for solving, view presets and
' node or element number display. With several nodes selected, only the menu items that every node
' offers are kept, and each item collects one delegate per node. A click saves an undo point where
' needed, calls every collected delegate with one shared argument, then calls RefreshAll. The Move
' to Group and library material submenus are filled only when they open. Solve stops and discards
' any previous solver runners before it starts the runner for the project's solver type, and
' ExternalSolverCancelled lets the cancel button end a run of SolveAllConfigurations.
Imports System.Text

Partial Friend Class frmMain
    Inherits Form

    ''' <summary>
    ''' loc is in tvManager client coordinates and is used in both branches. With no nodes selected,
    ''' no menu is shown.
    ''' </summary>
    Private Sub ShowManagerContextMenu(x As Integer, y As Integer)
        Dim loc As New Point(x, y)

        If tvManager.SelectedNodes.Count = 1 Then
            CType(tvManager.SelectedNodes(0), ManagerCustomTreeNode).ShowContextMenu(loc)
            Exit Sub
        End If

        If tvManager.SelectedNodes.Count > 1 Then
            'figure out which context menu items are in common to all selected nodes
            Dim easyAssigners As New Dictionary(Of StandardMenuItem, List(Of DelegateObjectSub))
            ' The first node only supplies the starting set of keys with empty lists. It is
            ' visited again in the loop below, so its own delegates are still added.
            For Each itemKey In CType(tvManager.SelectedNodes(0), ManagerCustomTreeNode).MultiSelectContextMenu().Keys
                easyAssigners(itemKey) = New List(Of DelegateObjectSub)
            Next
            For Each nod In tvManager.SelectedNodes
                Dim h = CType(nod, ManagerCustomTreeNode).MultiSelectContextMenu()
                ' The loop runs over a copy of the keys, because removing from the dictionary
                ' while enumerating its live Keys would throw. For example, if node A offers Color
                ' and Delete and node B offers only Color, Delete is dropped when B is visited,
                ' and Color ends with two delegates.
                For Each itemKey In New List(Of StandardMenuItem)(easyAssigners.Keys)
                    If h.ContainsKey(itemKey) Then
                        easyAssigners(itemKey).Add(h(itemKey))
                    Else
                        easyAssigners.Remove(itemKey)
                    End If
                Next
            Next

            If easyAssigners.Count > 0 Then
                ' Items are ordered by SortIndex. If two items share a SortIndex, the later one
                ' overwrites the earlier, so only one of them appears.
                Dim sortedCM As New SortedList(Of Integer, StandardMenuItem)
                For Each xx In easyAssigners.Keys
                    sortedCM(xx.SortIndex) = xx
                Next
                ' If the selected nodes have no item in common, easyAssigners is empty and no menu
                ' is shown.
                Dim c = MakeContextMenu()

                'add the menu items
                For Each menuItem In sortedCM.Values
                    Select Case menuItem
                        Case StandardMenuItem.AssignMaterialFromLibrary
                            c.Items.Add(AssignMaterialFromLibrarySubMenu(easyAssigners(menuItem)))
                        Case StandardMenuItem.MoveToGroup
                            c.Items.Add(MoveToGroupSubMenu(easyAssigners(menuItem), CommonCode.Project.ModelerModel))
                        Case StandardMenuItem.SetToGeometrySurfaces
                            ' The count of selected surfaces is read once, when the menu is built,
                            ' not when the item is clicked.
                            Dim msg As String = "Set to " + CommonUtilities.NThings(CommonCode.Project.Geometry.SelectedSurfaces.Count, "selected geometry surface")
                            c.Items.Add(msg, menuItem.Icon, Sub(sender As Object, e As EventArgs) MultiSelectMenuHandler(menuItem, easyAssigners(menuItem)))
                        Case Else
                            c.Items.Add(menuItem.Text, menuItem.Icon, Sub(sender As Object, e As EventArgs) MultiSelectMenuHandler(menuItem, easyAssigners(menuItem)))
                    End Select
                Next

                c.Show(tvManager, loc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The empty placeholder item gives the submenu an arrow so that DropDownOpening fires. The
    ''' group list is built at that moment, so it reflects the groups that exist when the submenu
    ''' opens.
    ''' </summary>
    Public Shared Function MoveToGroupSubMenu(handlers As IList(Of DelegateObjectSub), model As ModelData) As ToolStripMenuItem
        Dim subMenu As New ToolStripMenuItem(StandardMenuItem.MoveToGroup.Text, My.Resources.FolderLoads)
        subMenu.DropDownItems.Add("")
        AddHandler subMenu.DropDownOpening, Sub(sender As Object, e As EventArgs) MnuMoveToGroup_DropDownOpening(subMenu, handlers, model)
        Return subMenu
    End Function

    Private Shared Sub MnuMoveToGroup_DropDownOpening(sender As ToolStripMenuItem, handlers As IList(Of DelegateObjectSub), model As ModelData)
        ' The group names come from CommonCode.Project.ModelerModel. The model argument is used
        ' only when a new group is created.
        Dim loadGroups = CommonCode.Project.ModelerModel.SelectionProperties.AllItems(Of spGroup)

        ' Clearing the items removes the placeholder and any items from an earlier opening, so
        ' repeated openings don't duplicate entries.
        sender.DropDownItems.Clear()

        For Each lgr In loadGroups
            sender.DropDownItems.Add(lgr.Name, My.Resources.FolderLoads, Sub(sender2, e2) MoveToGroup_Click(lgr.Name, False, handlers, model))
        Next
        sender.DropDownItems.Add(New ToolStripSeparator)
        ' "New group" passes an empty name with createNew set. "None" passes the literal string
        ' "None", which the handlers must interpret.
        sender.DropDownItems.Add("New group", My.Resources.FolderLoads, Sub(sender2, e2) MoveToGroup_Click("", True, handlers, model))
        sender.DropDownItems.Add("None", Nothing, Sub(sender2, e2) MoveToGroup_Click("None", False, handlers, model))
    End Sub

    ''' <summary>
    ''' The undo point is saved before the group is created, so a single undo reverts both the new
    ''' group and the moves.
    ''' </summary>
    Private Shared Sub MoveToGroup_Click(groupName As String, createNew As Boolean, handlers As IList(Of DelegateObjectSub), model As ModelData)
        CommonCode.Project.SaveForUndo()
        If createNew Then
            Dim g As New spGroup(model.Configurations)
            model.AddNewLoad(g, False)
            ' The name is read after AddNewLoad, and that name is what every handler receives.
            groupName = g.Name
        End If

        For Each handler In handlers
            handler.Invoke(groupName)
        Next
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Three delegates are nested here. A library menu entry yields a file name,
    ''' AssignLibraryMaterial loads and imports one material from that file, and
    ''' MnuMaterialFromLibraryAssigner passes the result to every collected handler.
    ''' </summary>
    Public Shared Function AssignMaterialFromLibrarySubMenu(materialAssigners As IList(Of DelegateObjectSub)) As ToolStripMenuItem
        Dim subMenu As New ToolStripMenuItem(StandardMenuItem.AssignMaterialFromLibrary.Text, Nothing)
        subMenu.DropDownItems.Add("") 'this trick causes Windows to call the DropDownOpening handler without the user having to hover over the item
        AddHandler subMenu.DropDownOpening, Sub(sender As Object, e As EventArgs) MnuMaterialFromLibrary_DropDownOpening(subMenu, Sub(fileName As String) AssignLibraryMaterial(fileName, Sub(mat) MnuMaterialFromLibraryAssigner(mat, materialAssigners)))
        Return subMenu
    End Function

    ''' <summary>
    ''' The AssignLibraryMaterial parameter hides the shared method of the same name. Here it is the
    ''' delegate that receives the chosen file name.
    ''' </summary>
    Private Shared Sub MnuMaterialFromLibrary_DropDownOpening(sender As ToolStripMenuItem, AssignLibraryMaterial As DelegateStringSub)
        'this function creates items for the "Assign Material" submenu.
        Dim lblMenu As New LibraryMenu(My.Settings.LibraryPath, AssignLibraryMaterial)
        lblMenu.GenerateMenu(sender.DropDownItems)
    End Sub

    ''' <summary>
    ''' The library file is opened as a separate project. The Using block disposes it when it ends,
    ''' including on the error path.
    ''' </summary>
    Private Shared Sub AssignLibraryMaterial(fileName As String, materialAssigner As DelegateObjectSub)
        'load the file
        Using thump As ProjectClass = CommonCode.OpenAFile(fileName, False, False)
            If thump IsNot Nothing Then
                Dim compositeMaterial As MaterialProperties = Nothing
                Dim material As MaterialProperties = Nothing
                Dim countOfComposites As Integer = 0
                Dim countOfMaterials As Integer = 0
                ' For each kind the last item seen is kept, and the counts decide below whether
                ' the file is accepted.
                For Each mat In thump.ModelerModel.Materials.GetItems()
                    countOfMaterials += 1
                    material = mat
                    If mat.GeometricType = MaterialTypeType.Composite Then
                        countOfComposites += 1
                        compositeMaterial = mat
                    End If
                Next
                ' A composite takes priority, so its ply materials are not picked as the material
                ' to import.
                Dim keeperMaterial As MaterialProperties = compositeMaterial
                If keeperMaterial Is Nothing Then keeperMaterial = material


                ' And binds tighter than Or, so the file is rejected when there are no composites
                ' and the material count is not one, or when there is more than one composite.
                ' Examples: 1 material and 0 composites is accepted; 3 materials and 0 composites
                ' is rejected; 1 composite with 2 plies (3 materials) is accepted; 0 materials is
                ' rejected.
                If countOfComposites = 0 And countOfMaterials <> 1 Or countOfComposites > 1 Then
                    MsgBox("Error: The file must contain only one material or one composite and its ply materials. It contains " + CommonUtilities.NThings(countOfMaterials, "material") + " including " + CommonUtilities.NThings(countOfComposites, "composite") + ".")
                Else
                    'assign the material
                    CommonCode.Project.SaveForUndo()
                    ' The handlers receive the object returned by AddDuplicate on the current
                    ' project's materials, not the object from the library project, which is
                    ' disposed when the Using block ends.
                    Dim importedMaterial As MaterialProperties = CommonCode.Project.ModelerModel.Materials.AddDuplicate(keeperMaterial, New ObjectDictionary(Of MaterialProperties, MaterialProperties))
                    materialAssigner(importedMaterial)
                    CommonCode.WindowView.RefreshAll()
                End If
            End If
        End Using
    End Sub

    Private Shared Sub MnuMaterialFromLibraryAssigner(newMaterial As MaterialProperties, handlers As IList(Of DelegateObjectSub))
        For Each handler In handlers
            handler(newMaterial)
        Next
    End Sub

    ''' <summary>
    ''' pr is the single argument passed to every handler. The Select fills it and decides whether
    ''' to go on, so a cancelled dialog leaves the model and the undo history untouched.
    ''' </summary>
    Private Sub MultiSelectMenuHandler(menuItem As StandardMenuItem, handlers As List(Of DelegateObjectSub))
        'special cases
        Dim pr As Object = Nothing
        Dim [continue] As Boolean = False
        Select Case menuItem
            Case StandardMenuItem.AssignMaterial
                'special material case
                [continue] = Component.ChangeMaterialUI(CommonCode.Project.ModelerModel.Materials, Nothing, pr)
            Case StandardMenuItem.Color
                'if they click color, pick a new color
                Dim s As DialogResult = CommonDialog1Color.ShowDialog
                [continue] = (s = DialogResult.OK)
                pr = CommonDialog1Color.Color
            Case Else
                pr = Nothing
                [continue] = True
        End Select

        If [continue] Then
            ' The undo point is saved only after the dialogs succeed, and only for items marked
            ' Undoable.
            If menuItem.Undoable Then CommonCode.Project.SaveForUndo()
            'all other cases
            For Each _handler In handlers
                _handler(pr)
            Next
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    ''' <summary>
    ''' The limits form is loaded with the current slider limits, the active field macro's display
    ''' unit, and the active solution model's components and precision flag before it is shown.
    ''' </summary>
    Private Sub mnuColorKeyMinMax_Click(sender As Object, e As EventArgs)
        'load form
        frmFieldVariableLimits.LoadSettings(MaxAndMinForSliders, CommonCode.Project.SolutionObjects.ActiveFieldMacro.DisplayUnitOnlyOne, CommonCode.Project.ActiveSolutionModel.Components, CommonCode.Project.ActiveSolutionModel.ThisSolutionDoublePrecision)
        'show form
        CommonCode.UIState.ShowForm(frmFieldVariableLimits, True)
    End Sub

    Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim frmOpt As New frmOptions
        ' The second LoadSettings argument is the only difference from mnuColorKeyColors_Click,
        ' where it is True. RefreshAll runs after ShowForm returns, so any changed settings are
        ' redrawn.
        frmOpt.LoadSettings(CommonCode.Project.DisplayInfo, False, False)
        CommonCode.UIState.ShowForm(frmOpt, True)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub mnuColorKeyColors_Click(sender As Object, e As EventArgs)
        Dim frmOpt As New frmOptions
        frmOpt.LoadSettings(CommonCode.Project.DisplayInfo, True, False)
        CommonCode.UIState.ShowForm(frmOpt, True)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub mnuSolve_Click(sender As Object, e As EventArgs)
        Solve(False)
    End Sub

    ''' <summary>
    ''' Both checks must pass, or an exception is thrown. Each configuration is made active before
    ''' Solve, so the input file name gets that configuration's name, and the loop stops after a
    ''' cancel from the internal or an external solver.
    ''' </summary>
    Public Sub SolveAllConfigurations(synchronous As Boolean)
        If Not synchronous Then Throw New Exception("E079535")
        If Not CommonCode.AutoCloseSolver Then Throw New Exception("E079535")
        For Each config In CommonCode.Project.Configurations.Configurations
            CommonCode.Project.Configurations.SetActiveConfiguration(config)
            Solve(synchronous)
            If frmSolver.SolverCanceled Or ExternalSolverCancelled Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' The null-conditional calls give Nothing when a runner doesn't exist, and If treats Nothing
    ''' as false, so a missing runner counts as idle.
    ''' </summary>
    Private Function IsSolving() As Boolean
        If frmSolver.IsBusy Then
            Return True
        ElseIf CcxSolverObject?.IsRunning Then
            Return True
        ElseIf RadiossSolverObject?.IsRunning Then
            Return True
        ElseIf NastranSolverObject?.IsRunning Then
            Return True
        ElseIf CodeAsterSolverObject?.IsRunning Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Solve returns at once if any solver is busy. Otherwise it stops and discards every earlier
    ''' runner and closes the stored message form before it starts the runner for the current solver
    ''' type. SolverType.None stops after this cleanup and starts nothing.
    ''' </summary>
    Public Sub Solve(synchronous As Boolean)
        If IsSolving() Then
            Exit Sub
        End If
        'close the frmSolver so we don't accidentally have two solvers running at the same time later
        frmSolver.Close()

        'close frmSolverCCX so we don't accidentally have two solvers running at the same time later
        CcxSolverObject?.StopAndClose()
        CcxSolverObject = Nothing

        'close frmSolverRadioss so we don't accidentally have two solvers running at the same time later
        RadiossSolverObject?.StopAndClose()
        RadiossSolverObject = Nothing

        'close Nastran solver so we don't accidentally have two solvers running at the same time later
        NastranSolverObject?.StopAndClose()
        NastranSolverObject = Nothing

        'close Code_Aster solver so we don't accidentally have two solvers running at the same time later
        CodeAsterSolverObject?.StopAndClose()
        CodeAsterSolverObject = Nothing

        'close the message list; we won't need it any more
        StoredSolverMessagesForm?.Close()

        ' Macros that the field macro formulas depend on for the current solver are added to the
        ' solution objects before the solver starts.
        For Each myFieldMacroFunction In CommonCode.Project.SolutionObjects.TypeItems(Of FieldMacroFormula)
            'add any macros which are dependencies of field macro formulas
            For Each my_dependency In myFieldMacroFunction.Dependencies(CommonCode.Project.ModelerModel.Solver)
                CommonCode.Project.SolutionObjects.AddMacro(my_dependency, False)
            Next
        Next
        Select Case CommonCode.Project.ModelerModel.Solver
            Case SolverType.None

            Case SolverType.Internal
                'show frmSolver so the user can calculate stuff
                CommonCode.UIState.ShowForm(frmSolver, synchronous)
            Case SolverType.CCX
                'start frmSolverCCX so the user can calculate stuff, unless a calculation is in progress
                Dim workingDirectory As String
                ' The solver works next to the saved project only when the setting is on and the
                ' project has a file name. Otherwise it uses a solver-specific subfolder of
                ' TempFolder. GetFullPath resolves a relative saved name against the current
                ' directory first, so GetDirectoryName returns an absolute folder.
                If My.Settings.CCXSameFolder And CommonCode.Project.FileNameForSaving <> "" Then
                    workingDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(CommonCode.Project.FileNameForSaving))
                Else
                    workingDirectory = CommonCode.TempFolder + "ccx"
                End If
                Dim nam = ExternalSolverInputFileBaseName()
                ' The runner is given the status controls and the cancel callback.
                ' ExternalSolverCancelled is reset before Start, so an earlier cancel doesn't end
                ' the next configuration in SolveAllConfigurations.
                CcxSolverObject = New CcxSolverRunner(splitOutlineAndProgress, lblSolverStatus, cmdSolverCancel, AddressOf cmdSolverCancel_Click, nam, workingDirectory, synchronous)
                ExternalSolverCancelled = False
                CcxSolverObject.Start()
            Case SolverType.Radioss

                'start frmSolverRadioss so the user can calculate stuff, unless a calculation is in progress
                Dim workingDirectory As String
                If My.Settings.OpenRadiossSameFolder And CommonCode.Project.FileNameForSaving <> "" Then
                    workingDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(CommonCode.Project.FileNameForSaving))
                Else
                    workingDirectory = CommonCode.TempFolder + "openradioss"
                End If
                Dim nam = ExternalSolverInputFileBaseName()
                RadiossSolverObject = New RadiossSolverRunner(splitOutlineAndProgress, lblSolverStatus, cmdSolverCancel, AddressOf cmdSolverCancel_Click, nam, workingDirectory, synchronous)
                ExternalSolverCancelled = False
                RadiossSolverObject.Start()

            Case SolverType.Mystran
                'start NastranSolver so the user can calculate stuff, unless a calculation is in progress
                Dim workingDirectory As String
                If My.Settings.NastranSameFolder And CommonCode.Project.FileNameForSaving <> "" Then
                    workingDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(CommonCode.Project.FileNameForSaving))
                Else
                    workingDirectory = CommonCode.TempFolder + "mystran"
                End If
                Dim nam = ExternalSolverInputFileBaseName()
                NastranSolverObject = New NastranSolverRunner(splitOutlineAndProgress, lblSolverStatus, cmdSolverCancel, AddressOf cmdSolverCancel_Click, nam, workingDirectory, synchronous)
                ExternalSolverCancelled = False
                NastranSolverObject.Start()
            Case SolverType.CodeAster
                'start CodeAsterSolver so the user can calculate stuff, unless a calculation is in progress
                Dim workingDirectory As String
                If My.Settings.CodeAsterSameFolder And CommonCode.Project.FileNameForSaving <> "" Then
                    workingDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(CommonCode.Project.FileNameForSaving))
                Else
                    workingDirectory = CommonCode.TempFolder + "code_aster"
                End If
                Dim nam = ExternalSolverInputFileBaseName()
                CodeAsterSolverObject = New CodeAsterSolverRunner(splitOutlineAndProgress, lblSolverStatus, cmdSolverCancel, AddressOf cmdSolverCancel_Click, nam, workingDirectory, synchronous)
                ExternalSolverCancelled = False
                CodeAsterSolverObject.Start()
        End Select
    End Sub

    ''' <summary>
    ''' An unsaved project gets a fixed name. Otherwise the name is the file name without its
    ''' extension, plus "_" and the active configuration's name when there is more than the default
    ''' configuration.
    ''' </summary>
    Private Function ExternalSolverInputFileBaseName() As String
        'what will be the name of the input file (and the folder in the temporary files)?
        Dim inputFileBaseName As String
        If String.IsNullOrEmpty(CommonCode.Project.FileNameForSaving) Then
            inputFileBaseName = "bridador"
        Else
            inputFileBaseName = IO.Path.GetFileNameWithoutExtension(CommonCode.Project.FileNameForSaving)
            If Not CommonCode.Project.Configurations.OnlyDefault Then
                inputFileBaseName = inputFileBaseName + "_" + CommonCode.Project.Configurations.ActiveConfiguration.Name
            End If
            inputFileBaseName = CommonUtilities.FileNameify(inputFileBaseName)

            'do this to get rid of strange unicode characters in the name
            inputFileBaseName = inputFileBaseName.Replace(" ", "_")
            Dim newEncoding As Encoding = Encoding.GetEncoding("us-ascii", New EncoderReplacementFallback("_"), New DecoderReplacementFallback("_"))
            Dim newBytes As Byte() = newEncoding.GetBytes(inputFileBaseName)
            inputFileBaseName = newEncoding.GetString(newBytes)
        End If
        Return inputFileBaseName
    End Function


    ''' <summary>
    ''' Only a running external solver triggers the prompt, and both No and Cancel leave it running.
    ''' With nothing running, the flag is set and StopAndClose is called without asking.
    ''' </summary>
    Private Sub cmdSolverCancel_Click(sender As Object, e As EventArgs)
        'if solver running, confirm that they want to cancel it
        Dim okayToStopSolving As Boolean = True
        ' With nullable Booleans, Nothing Or True is True and Nothing Or Nothing is Nothing, which
        ' If treats as false.
        If CcxSolverObject?.IsRunning Or RadiossSolverObject?.IsRunning Or NastranSolverObject?.IsRunning Or CodeAsterSolverObject?.IsRunning Then
            If MsgBox("Stop solver?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                okayToStopSolving = False
            End If
        End If

        If okayToStopSolving Then
            ExternalSolverCancelled = True
            CcxSolverObject?.StopAndClose()
            RadiossSolverObject?.StopAndClose()
            NastranSolverObject?.StopAndClose()
            CodeAsterSolverObject?.StopAndClose()
        End If
    End Sub

    ''' <summary>
    ''' Each existing runner shows its details form. Solve clears all four runners before it creates
    ''' one.
    ''' </summary>
    Private Sub cmdOutputMessages_Click(sender As Object, e As EventArgs)
        CcxSolverObject?.ShowDetailsForm()
        RadiossSolverObject?.ShowDetailsForm()
        NastranSolverObject?.ShowDetailsForm()
        CodeAsterSolverObject?.ShowDetailsForm()
    End Sub

    Private Sub PlateToolStripMenuItem_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmMeshGenerator, False)
    End Sub

    ''' <summary>
    ''' Menu items and toolbar buttons share this handler, and the sender picks the preset. An
    ''' unmatched sender only triggers a refresh.
    ''' </summary>
    Private Sub mnuXY_Click(sender As Object, e As EventArgs)
        If (sender Is mnuXY) Or (sender Is btnViewXY) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XY)
        ElseIf (sender Is mnuYX) Or (sender Is btnViewYX) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YX)
        ElseIf (sender Is mnuZY) Or (sender Is btnViewZY) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZY)
        ElseIf (sender Is mnuYZ) Or (sender Is btnViewYZ) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YZ)
        ElseIf (sender Is mnuZX) Or (sender Is btnViewZX) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZX)
        ElseIf (sender Is mnuXZ) Or (sender Is btnViewXZ) Then
            CommonCode.Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XZ)
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub
    ''' <summary>
    ''' If only node numbers are showing, they are turned off. Otherwise node numbers are shown
    ''' alone. DefaultShowNodeElementNumber records this choice so the split button can repeat it.
    ''' </summary>
    Private Sub mnuShowNodeNumbers_Click(sender As Object, e As EventArgs) Handles mnuShowNodeNumbersMainMenu.Click
        If CommonCode.Project.DisplayInfo.ShowNodeNumbers And Not CommonCode.Project.DisplayInfo.ShowElementNumbers Then
            CommonCode.Project.DisplayInfo.ShowNodeNumbers = False
        Else
            CommonCode.Project.DisplayInfo.ShowNodeNumbers = True
            CommonCode.Project.DisplayInfo.ShowElementNumbers = False
        End If

        DefaultShowNodeElementNumber = 1
        btnNodeElementNumbers.Image = mnuShowNodeNumbers.Image
        btnNodeElementNumbers.Text = mnuShowNodeNumbers.Text
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' If only element numbers are showing, they are turned off. Otherwise element numbers are
    ''' shown alone.
    ''' </summary>
    Private Sub mnuShowElementNumbers_Click(sender As Object, e As EventArgs) Handles mnuShowElementNumbersMainMenu.Click
        If Not CommonCode.Project.DisplayInfo.ShowNodeNumbers And CommonCode.Project.DisplayInfo.ShowElementNumbers Then
            CommonCode.Project.DisplayInfo.ShowElementNumbers = False
        Else
            CommonCode.Project.DisplayInfo.ShowNodeNumbers = False
            CommonCode.Project.DisplayInfo.ShowElementNumbers = True
        End If

        DefaultShowNodeElementNumber = 2
        btnNodeElementNumbers.Image = mnuShowElementNumbers.Image
        btnNodeElementNumbers.Text = mnuShowElementNumbers.Text
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' If both are showing, both are turned off. Otherwise both are turned on.
    ''' </summary>
    Private Sub mnuShowBothNumbers_Click(sender As Object, e As EventArgs) Handles mnuShowBothNumbersMainMenu.Click
        If CommonCode.Project.DisplayInfo.ShowNodeNumbers And CommonCode.Project.DisplayInfo.ShowElementNumbers Then
            CommonCode.Project.DisplayInfo.ShowNodeNumbers = False
            CommonCode.Project.DisplayInfo.ShowElementNumbers = False
        Else
            CommonCode.Project.DisplayInfo.ShowNodeNumbers = True
            CommonCode.Project.DisplayInfo.ShowElementNumbers = True
        End If

        DefaultShowNodeElementNumber = 3
        btnNodeElementNumbers.Image = mnuShowBothNumbers.Image
        btnNodeElementNumbers.Text = "Show node and element numbers"
        'For some reason the RefreshScreen() fails when the Undo menu is being drawn

        If sender IsNot Nothing Then CommonCode.WindowView.RefreshAll()
    End Sub
    ''' <summary>
    ''' The last chosen mode is repeated. If DefaultShowNodeElementNumber is anything other than 1,
    ''' 2 or 3, nothing happens. The button passes itself as sender, so mnuShowBothNumbers_Click
    ''' always redraws here.
    ''' </summary>
    Private Sub btnNodeElementNumbers_ButtonClick(sender As Object, e As EventArgs)
        Select Case DefaultShowNodeElementNumber
            Case 1
                mnuShowNodeNumbers_Click(sender, e)
            Case 2
                mnuShowElementNumbers_Click(sender, e)
            Case 3
                mnuShowBothNumbers_Click(sender, e)
        End Select
    End Sub
    ''' <summary>
    ''' This tool form and those opened below are passed False as ShowForm's second argument, while
    ''' the options and limits dialogs pass True.
    ''' </summary>
    Private Sub SelectNodesByFormulaToolStripMenuItem_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmSelectNodesFormula, False)
    End Sub
    Private Sub mnuCurveGenerator_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmEquationCurve, False)

    End Sub

    Private Sub mnuMoveCopy_Click(eventSender As Object, eventArgs As EventArgs)
        CommonCode.UIState.ShowForm(frmMove, False)
    End Sub

    Private Sub mnuRotateCopy_Click(eventSender As Object, eventArgs As EventArgs)
        CommonCode.UIState.ShowForm(frmRotate, False)
    End Sub

    ''' <summary>
    ''' Through its Handles clause, this handler also runs for BtnMirror.
    ''' </summary>
    Private Sub mnuMirrorCopy_Click(eventSender As Object, eventArgs As EventArgs) Handles BtnMirror.Click
        CommonCode.UIState.ShowForm(frmMirror, False)
    End Sub

    Private Sub mnuScaleCopy_Click(eventSender As Object, eventArgs As EventArgs) Handles BtnScale.Click
        CommonCode.UIState.ShowForm(frmScale, False)
    End Sub

    Private Sub mnuExtrude_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmExtrude, False)
    End Sub

    Private Sub mnuRevolve_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmRevolve, False)
    End Sub

    Private Sub mnuHole_Click(sender As Object, e As EventArgs)
        CommonCode.UIState.ShowForm(frmHole, False)
    End Sub

    ''' <summary>
    ''' Through its Handles clause, this handler also runs for BtnProjectOntoSurface.
    ''' </summary>
    Private Sub mnuFitSurface_Click(eventSender As Object, eventArgs As EventArgs) Handles BtnProjectOntoSurface.Click
        CommonCode.UIState.ShowForm(frmProjectNodesOntoSurface, False)
    End Sub

    Private Sub mnuMerge_Click(eventSender As Object, eventArgs As EventArgs)
        CommonCode.UIState.ShowForm(frmMerge, False)
    End Sub

    ''' <summary>
    ''' The form is refreshed before it is shown so it displays the current settings. The button
    ''' icon is updated after ShowForm returns, so it reflects any change made in the form.
    ''' </summary>
    Private Sub btnDeformedViewOptions_Click(sender As Object, e As EventArgs)
        'Show the precision form
        frmDeformed.RefreshForm()
        CommonCode.UIState.ShowForm(frmDeformed, True)
        UpdateDeformedButtonIcon()
    End Sub

    Private Sub btnUndeformedOutline_Click(sender As Object, e As EventArgs)
        ' Toggling the outline also sets PostProActive, whatever state it had before.
        CommonCode.PostProActive = True
        CommonCode.Project.DisplayInfo.UndeformedOutline = Not CommonCode.Project.DisplayInfo.UndeformedOutline
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub InitialDisplacementsForModeSuperpositionToolStripMenuItem_Click(sender As Object, e As EventArgs)
        'toggle initial displacement mode
        CommonCode.UIState.InitialDisplacement = Not CommonCode.UIState.InitialDisplacement
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Menu images are 16 pixels scaled by ManualDisplayScaleFactor, and CInt rounds the result.
    ''' For example, a factor of 1.5 gives 24×24 and a factor of 1.1 gives 17.6, which rounds to 18.
    ''' </summary>
    Public Function MakeContextMenu() As ContextMenuStrip
        Return New ContextMenuStrip With {.ImageScalingSize = New Size(CInt(16 * ManualDisplayScaleFactor), CInt(16 * ManualDisplayScaleFactor))}
    End Function

End Class
