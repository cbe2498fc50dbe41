' Runs an external CalculiX solver on the active configuration and loads its results back into the
' project. Start converts the model to an .inp file, stores a snapshot of the pre-solve project,
' and launches the solver process. When the process ends, SolverProcess_Exited checks the output
' and calls LoadSolution on the UI thread. LoadSolution reads the .frd file and maps contact
' states, selections, components and orientations from the snapshot onto the new solution model.
' Solver output lines arrive on background threads, so every UI update goes through
' Control.Invoke. Start must run before LoadSolution, because only Start sets StoredProject,
' Reinterpretations and ConfigurationBeingSolved.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

Friend Class ExternalSolver

    ''' <summary>
    ''' Delegate signatures used with Control.Invoke so that handlers on background threads can
    ''' change the panel colour and the status label on the UI thread.
    ''' </summary>
    Public Delegate Sub DelegateSetBackgroundColor(ByVal newColor As System.Drawing.Color)
    Public Delegate Sub DelegateShowMessage(ByVal message As String)

    ''' <summary>
    ''' Text that the cancel button shows once the solver has finished.
    ''' </summary>
    Public Shared CloseButtonText As String = "Close"

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses on SolverProcess_Exited and OutputReceived
    ''' attach to whichever Process is assigned here; setting the field to Nothing detaches them.
    ''' </summary>
    WithEvents SolverProcess As Process
    ''' <summary>
    ''' True only between an asynchronous launch and the end of that run, or a StopAndClose call; a
    ''' synchronous run never sets it.
    ''' </summary>
    Private Running As Boolean
    Private SolverWorkingDirectory As String
    Private BaseFileName As String
    Private InpFileName As String
    Private SolutionFullFileName As String
    Private CelFileFullFileName As String
    Private DatFileFullFileName As String
    Private UIControl As SplitContainer
    Private StatusLabel As Label
    Private DetailsForm As frmCcxSolver
    Private SolverExecutable As String

    Private StoredProject As ProjectClass

    ''' <summary>
    ''' Last value parsed from an "actual total time=" output line; ShowProgress shows it as a time
    ''' or as a percentage.
    ''' </summary>
    Private TimeValue As Double
    ''' <summary>
    ''' Last value parsed from an "iteration " output line; zero means none has been seen yet.
    ''' </summary>
    Private IterationNumber As Integer

    ''' <summary>
    ''' Copied from the model at start; it chooses whether TimeValue is shown as a time or as an
    ''' increment percentage.
    ''' </summary>
    Private HasTime As Boolean

    ''' <summary>
    ''' One saver per unsuppressed spSaveOnSolve selection, created before the solve and given the
    ''' new solution after loading.
    ''' </summary>
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)
    Private ConfigurationBeingSolved As ConfigurationClass
    Private ConfNameBeingSolved As String
    Private CancelSolveButton As Button

    ''' <summary>
    ''' Conversion details returned by the .inp converter, such as model-to-solution node and
    ''' element maps and contact flags; every later mapping step depends on them.
    ''' </summary>
    Private Reinterpretations As CcxReinterpretations

    ''' <summary>
    ''' Works out every solver file path from the base name and working directory and builds the
    ''' details form, so the object is ready to Start.
    ''' </summary>
    Public Sub New(ByVal UIsplitContainer As SplitContainer, ByVal messagesLabel As Label, ByVal cancelButton As Button, ByVal cancelHandler As EventHandler, ByVal fileBaseName As String, ByVal workingDirectory As String)
        Me.UIControl = UIsplitContainer
        Me.StatusLabel = messagesLabel

        Me.CancelSolveButton = cancelButton
        Me.CancelSolveButton.Text = "Cancel"

        Me.SolverWorkingDirectory = workingDirectory
        Me.BaseFileName = fileBaseName
        ' The solver is passed only the quoted base name and runs in the working directory, so
        ' every file path here is built from that same base name.
        InpFileName = Path.Combine(Me.SolverWorkingDirectory, fileBaseName & ".inp")
        '.cel names by CalculiX are truncated
        Dim celFileName = fileBaseName & ".cel"
        ' Names of 33 characters or more are cut to 33. For example, a 40-character base name
        ' gives a 44-character .cel name, which is cut to its first 33 characters, dropping the
        ' extension as well.
        If celFileName.Length >= 33 Then celFileName = celFileName.Substring(0, 33)
        CelFileFullFileName = Path.Combine(Me.SolverWorkingDirectory, celFileName)
        Dim frdFileName = fileBaseName & ".frd"
        SolutionFullFileName = Path.Combine(Me.SolverWorkingDirectory, frdFileName)
        Dim datFileName = fileBaseName & ".dat"
        DatFileFullFileName = Path.Combine(Me.SolverWorkingDirectory, datFileName)

        Dim convergenceFullFileName = Path.Combine(Me.SolverWorkingDirectory, fileBaseName & ".cvg")
        Dim file12dFullFileName = Path.Combine(Me.SolverWorkingDirectory, fileBaseName & ".12d")

        DetailsForm = New frmCcxSolver(Me.InpFileName, convergenceFullFileName, Me.SolverWorkingDirectory, frdFileName, file12dFullFileName)
        ' The caller's cancel handler is attached to the details form's cancel button; the button
        ' passed in only has its text set here.
        AddHandler DetailsForm.cmdCancelSolve.Click, cancelHandler
        AddHandler DetailsForm.cmdLoadSolution.Click, AddressOf LoadPartialSolution_Click
        'force it to create its handle so we can call Invoke on it later
        Dim discard = Me.DetailsForm.Handle
    End Sub

    ''' <summary>
    ''' Lets callers avoid starting a second solve while an asynchronous one is running.
    ''' </summary>
    ReadOnly Property IsRunning As Boolean
        Get
            Return Running
        End Get
    End Property

    ''' <summary>
    ''' Show text about state of solve.
    ''' </summary>
    Private Sub ShowMessage(ByVal message As String)
        Me.StatusLabel.Text = message
    End Sub

    ''' <summary>
    ''' Update forces an immediate repaint, so the colour change shows even while the UI thread is
    ''' busy.
    ''' </summary>
    Private Sub SetBackgroundColor(ByVal newColor As System.Drawing.Color)
        Me.UIControl.Panel2.BackColor = newColor
        Me.UIControl.Panel2.Update()
    End Sub

    Private Sub ClearMessage()
        Me.StatusLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Builds the snapshot project that LoadSolution later uses to restore components, selections
    ''' and orientations onto the solution. Reinterpretations must already be set, because the
    ''' laminate check reads it.
    ''' </summary>
    Private Function StoreProject(model As ModelData) As ProjectClass
        Dim projectCopy As New ProjectClass
        projectCopy.FileNameForSaving = Bridador.Project.FileNameForSaving
        Dim itemMapMaterials As New ObjectDictionary(Of MaterialProperties, MaterialProperties)()
        ' The same material map is passed to the component copy below, so both copies share one
        ' material mapping.
        projectCopy.ModelerModel.Materials = model.Materials.DeepCopy(itemMapMaterials)
        ' With laminates, the snapshot keeps no mesh, components or selections, only materials,
        ' solution objects, the analysis type and the time period.
        If Not Reinterpretations.HasLaminates Then
            projectCopy.ModelerModel.NamedSelections.MergeFrom(model.NamedSelections, 0, 0, Nothing)
            projectCopy.ModelerModel.Components = model.Components.DeepCopy(itemMapMaterials)
            projectCopy.ModelerModel.Mesh = model.Mesh.DeepCopy(projectCopy.ModelerModel.DisplayInvalidator)
            ' Orientations are resolved for every element and written onto the copied mesh one
            ' element at a time, with the angle stored in SI angle units. Elements are numbered
            ' from 1.
            Dim orientationsAndOffsets = model.OrientationsAndOffsets(Nothing, Nothing)
            For i = 1 To model.NumElements
                Dim orientation = orientationsAndOffsets(i)
                projectCopy.ModelerModel.Mesh.Element(i).SetPerElementOrientation(orientation.Way, orientation.U, orientation.V, New ValueWithUnit(UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.Angle), orientation.Angle))
            Next
        End If
        projectCopy.SolutionObjects = Bridador.Project.SolutionObjects.DeepCopy
        projectCopy.ModelerModel.AnalysisType = model.AnalysisType
        projectCopy.ModelerModel.TimeStepSettings.TimePeriodWithUnit = model.TimeStepSettings.TimePeriodWithUnit.DeepCopy()
        Return projectCopy
    End Function

    ''' <summary>
    ''' Runs one solve of the active configuration. Nothing happens if the license check fails or a
    ''' solve is already running. With synchronous set to True, it blocks until the solver exits and
    ''' loads the results before returning; otherwise it returns at once and the Exited event
    ''' finishes the work.
    ''' </summary>
    Public Sub Start(solverPath As String, synchronous As Boolean)
        Dim model = Bridador.Project.ModelerModel
        ' The base name is quoted so that a name containing spaces reaches the solver as one
        ' argument.
        Dim fileBaseNameAndQuotes = """" & BaseFileName & """"
        Dim license = New ALicense
        Dim errorMessage As String
        If Not license.SaveSolveOrScriptAllowed(model.NumNodes, errorMessage) Then
            MsgBox("Cannot solve. " & vbCrLf & errorMessage)
            Return
        End If
        If Not Me.Running Then

            ' The project is autosaved before any solver state is touched.
            CommonUtilities.Autosave()

            Me.ConfigurationBeingSolved = Bridador.Project.Configurations.ActiveConfiguration
            ' The configuration and its name are captured now, so results go to the configuration
            ' that was solved even if the active one changes during the run.
            Me.ConfNameBeingSolved = Me.ConfigurationBeingSolved.Name

            'Clear solution before solving new one, so everything initializes properly, and also so it
            'always completes, even if CalculiX crashes.
            Me.ConfigurationBeingSolved.SolutionModel.ClearSolution()

            'save snapshots of current project, for each spSaveOnSolve
            Me.SolutionSavers = New List(Of SaveSolutionAfterSolve)
            ' Each saver takes its snapshot now, before solving, and only receives the solution
            ' after LoadSolution.
            For Each saveOnSolveSelection In model.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
                SolutionSavers.Add(New SaveSolutionAfterSolve(Bridador.Project, saveOnSolveSelection.Path))
            Next

            Dim hasErrors = False
            'read solver path immediately. It could change while we wait for results.
            Me.SolverExecutable = solverPath
            Me.HasTime = model.HasTime
            ClearMessage()
            SetBackgroundColor(CommonCode.SolverRunningColor)
            Me.UIControl.Panel2Collapsed = False

            ' farModel receives the model as the converter reinterpreted it, and that model is
            ' what StoreProject snapshots.
            Dim farModel = New ModelData
            Dim converter = New ModelToInpConverter
            Dim inpData = converter.Convert(model, Bridador.Project.SolutionObjects, Nothing, farModel)
            ' Must be set before StoreProject, which reads HasLaminates from it.
            Me.Reinterpretations = inpData.Reinterpretations

            Me.StoredProject = StoreProject(farModel)
            Reinterpretations.HasSectionForces = Bridador.Project.SolutionObjects.HasSectionForces(model)
            'delete solution files to ensure they are created anew
            Try
                Try
                    My.Computer.FileSystem.DeleteFile(InpFileName)
                Catch ex As FileNotFoundException
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(SolutionFullFileName)
                Catch ex As FileNotFoundException
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(CelFileFullFileName)
                Catch ex As FileNotFoundException
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(DatFileFullFileName)
                Catch ex As FileNotFoundException
                End Try
                ' The directory is created after the deletes. If it did not exist, a delete raises
                ' DirectoryNotFoundException, which the outer handler below catches as an error.
                My.Computer.FileSystem.CreateDirectory(SolverWorkingDirectory)
                inpData.ToInpFile.WriteInpFile(InpFileName)
                ' Every conversion message is shown; only messages that are not warnings stop the
                ' solver from being launched.
                For Each inpError In inpData.ToInpErrors()
                    DetailsForm.AppendError(inpError.ToStringLongHeader() & vbCrLf)
                    If Not inpError.Warning Then hasErrors = True
                Next
            Catch ex As Exception When TypeOf ex Is IO.DirectoryNotFoundException OrElse TypeOf ex Is IO.PathTooLongException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException
                Dim suggestion = ""
                ' The settings hint is added only for access-denied failures while CCXSameFolder
                ' is set.
                If TypeOf ex Is UnauthorizedAccessException AndAlso My.Settings.CCXSameFolder Then
                    suggestion = vbTab & "Set Tools -> Options -> CalculiX -> Working directory -> Managed automatically." & vbCrLf
                End If
                DetailsForm.AppendError(ex.Message & vbCrLf & suggestion)
                hasErrors = True
            End Try
            ' Warnings alone also open the details form, even though the solve goes ahead.
            If Me.DetailsForm.HasErrorOrWarningMessages Then
                Me.ShowDetailsForm()
            End If
            If Not hasErrors Then
                Try
                    ' The process is assigned before Start, so the catch blocks below always find
                    ' it non-Nothing and can report the executable path.
                    Me.SolverProcess = New Process
                    Me.SolverProcess.StartInfo.FileName = Me.SolverExecutable
                    Me.SolverProcess.StartInfo.WorkingDirectory = Me.SolverWorkingDirectory
                    Me.SolverProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

                    Me.SolverProcess.StartInfo.Arguments = fileBaseNameAndQuotes
                    Me.SolverProcess.StartInfo.UseShellExecute = False
                    Me.SolverProcess.StartInfo.CreateNoWindow = True
                    ' Output is redirected only in asynchronous mode, where OutputReceived reads
                    ' it line by line; a synchronous run reads none of it.
                    Me.SolverProcess.StartInfo.RedirectStandardOutput = Not synchronous
                    Me.SolverProcess.StartInfo.RedirectStandardError = Not synchronous
                    Me.SolverProcess.StartInfo.RedirectStandardInput = Not synchronous
                    ' These variables go only to the solver process's environment.
                    Me.SolverProcess.StartInfo.EnvironmentVariables("PRINTF_EXPONENT_DIGITS") = "2"
                    Me.SolverProcess.StartInfo.EnvironmentVariables("MKL_PARDISO_OOC_MAX_CORE_SIZE") = MathDll.PardisoRamLimit0()
                    Me.SolverProcess.StartInfo.EnvironmentVariables("MKL_PARDISO_OOC_PATH") = CommonCode.TempFolder & "CCX_PARDISO_OOC"

                    ' With events off, a synchronous run never raises Exited; it calls the handler
                    ' directly after WaitForExit instead.
                    Me.SolverProcess.EnableRaisingEvents = Not synchronous

                    Me.SolverProcess.Start()

                    If synchronous Then
                        SolverProcess.WaitForExit()

                        ' Runs the same result handling on the calling thread, where the
                        ' Control.Invoke calls inside run straight away.
                        SolverProcess_Exited(Nothing, Nothing)
                    Else
                        ' Asynchronous reads must begin after Start; from then on each line raises
                        ' OutputReceived on a background thread.
                        Me.SolverProcess.BeginOutputReadLine()
                        Me.SolverProcess.BeginErrorReadLine()

                        ShowMessage("Solver running")
                        Me.Running = True
                    End If
                Catch ex As InvalidOperationException
                    If Me.SolverProcess IsNot Nothing Then
                        If Me.SolverExecutable.Trim() = "" Then
                            ShowMessage("Solver not specified")
                        Else
                            ShowMessage("Cannot run solver """ & Me.SolverProcess.StartInfo.FileName & """")
                        End If
                        SetBackgroundColor(CommonCode.SolverFailColor)
                        Me.SolverProcess.Dispose()
                        Me.SolverProcess = Nothing
                    Else
                        ShowMessage("Error running solver")
                    End If
                Catch ex As Win32Exception
                    If Me.SolverProcess IsNot Nothing Then
                        If Me.SolverExecutable.Trim() = "" Then
                            ShowMessage("Solver not specified")
                        Else
                            ShowMessage("Cannot run solver """ & Me.SolverProcess.StartInfo.FileName & """")
                        End If
                        SetBackgroundColor(CommonCode.SolverFailColor)
                        Me.SolverProcess.Dispose()
                        Me.SolverProcess = Nothing
                    Else
                        ShowMessage("Error running solver")
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Kills the solver if it is still running, closes the details form and collapses the panel.
    ''' Errors from a process that has already exited or cannot be killed are ignored.
    ''' </summary>
    Public Sub StopAndClose()
        Try
            If Me.SolverProcess IsNot Nothing Then
                If Not Me.SolverProcess.HasExited Then
                    Me.SolverProcess.Kill()
                    Me.SolverProcess.Dispose()
                    Me.SolverProcess = Nothing
                End If
            End If
        Catch ex As Win32Exception
        Catch ex As InvalidOperationException
        End Try
        If Me.DetailsForm IsNot Nothing Then
            Me.DetailsForm.Close()
            Me.DetailsForm = Nothing
        End If
        ' Short pause after killing and closing, before the panel is collapsed.
        System.Threading.Thread.Sleep(100)
        Me.UIControl.Panel2Collapsed = True
        Me.Running = False
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread when an asynchronous solver exits, or directly on the calling
    ''' thread after a synchronous run. It picks failure, error or success from the output file and
    ''' the messages logged, then loads the solution in the last two cases.
    ''' </summary>
    Public Sub SolverProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles SolverProcess.Exited
        If Me.SolverProcess IsNot Nothing Then
            ' WaitForExit without a timeout also waits for the redirected output handlers to
            ' finish, so all output lines have been appended before HasError is checked.
            Me.SolverProcess.WaitForExit()
            Me.SolverProcess.Dispose()
            Me.SolverProcess = Nothing
        End If
        'needed for delegate calls with numbers to be treated properly 
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Start deleted the old .frd, so its absence here means this run wrote none, and nothing
        ' is loaded.
        If Not My.Computer.FileSystem.FileExists(SolutionFullFileName) Then
            ShowProgress("Solver did not produce an output file.")
            'make window red
            Me.UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverFailColor)
        ElseIf Me.DetailsForm.HasError Then
            ShowProgress("Solver reports *ERROR.")
            'make window red
            Me.UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverFailColor)
            Me.UIControl.Invoke(New DelegateParameterlessSub(Sub() Me.LoadSolution()))
        Else
            ShowProgress("Solver exited")
            'make window green
            Me.UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverSucceedColor)
            Me.UIControl.Invoke(New DelegateParameterlessSub(Sub() Me.LoadSolution()))
        End If

        ' Each control is updated through its own Invoke because this method may be running on a
        ' background thread.
        Me.CancelSolveButton.Invoke(New DelegateParameterlessSub(Sub() Me.CancelSolveButton.Text = ExternalSolver.CloseButtonText))
        Me.DetailsForm.Invoke(New DelegateParameterlessSub(Sub() Me.DetailsForm.SolveFinished()))

        Me.Running = False

    End Sub

    ''' <summary>
    ''' Wired to the details form's load button; loads whatever the solver has written so far and
    ''' marks the result incomplete.
    ''' </summary>
    Private Sub LoadPartialSolution_Click(sender As Object, e As EventArgs)
        Me.LoadSolution(True)
    End Sub

    ''' <summary>
    ''' Reads the .frd into a new model, rebuilds contact states, selections, components and
    ''' orientations from the stored snapshot, installs the model into the configuration that was
    ''' solved, and then runs the save-on-solve steps.
    ''' </summary>
    Private Sub LoadSolution(Optional partialSolution As Boolean = False)
        CommonCode.WaitForSlowThread(AddressOf ShowProgress)
        ' An undo point is saved before the configuration's solution is replaced.
        Bridador.Project.SaveForUndo()
        If Me.StoredProject Is Nothing Then
            Throw New Exception("E925234")
        End If
        Dim solutionModel As New ModelData
        Try
            'read file with CalculiX-required reinterpretations
            solutionModel = FrdFile.Read(SolutionFullFileName, Reinterpretations)
        Catch ex As Exception
            Dim messageWindow As New FrmError()
            messageWindow.TxtMessage.Text = "Error opening solution file " & SolutionFullFileName & vbCrLf & vbCrLf & ex.Message
            'make message window closer to top
            CommonCode.UIState.ShowForm(messageWindow, True)
            Return
        End Try
        ' The snapshot from Start is used rather than the live project, which may have been edited
        ' during the solve.
        Dim originalProject = New ProjectClass(Me.StoredProject, True)
        'Deal with reinterpretations.
        'CalculiX doesn't reinterpret analysis type.
        solutionModel.AnalysisType = originalProject.ModelerModel.AnalysisType

        ' True for the four listed static types when no time period was set and the solver still
        ' wrote time steps; the final time step then becomes the static solution further down.
        Dim staticFollowingTime =
            (originalProject.ModelerModel.AnalysisType = AnalysisTypeType.MinCode _
                Or originalProject.ModelerModel.AnalysisType = AnalysisTypeType.StaticAxi _
                Or originalProject.ModelerModel.AnalysisType = AnalysisTypeType.Static3D _
                Or originalProject.ModelerModel.AnalysisType = AnalysisTypeType.Nonlinear3D) _
            And originalProject.ModelerModel.TimeStepSettings.TimePeriod = 0.0 _
            And solutionModel.TimeSteps.Count > 0

        ' Contact states are gathered in order: elastic contact from the .cel file, then
        ' constraint-based states, which overwrite any earlier state for their nodes, and then tie
        ' handling, which removes Open states.
        If Me.Reinterpretations.OutputContactState Then
            'Infer closed nodes from presence in final time step.
            Dim closedNodes As New NodeContactState
            'Watch also for possible closed nodes missing in solution, in case CalculiX returned no results at all.
            Dim mayHaveMissedClosedNodes = False
            Me.GetElasticContactStates(solutionModel, Me.Reinterpretations, closedNodes, mayHaveMissedClosedNodes, staticFollowingTime)
            Me.GetCEContactStates(solutionModel, Me.Reinterpretations, closedNodes, mayHaveMissedClosedNodes)
            Me.GetTieContactStates(Me.Reinterpretations, closedNodes, mayHaveMissedClosedNodes)

            'If no closed nodes may have been missed, every node of unknown state is open.
            If Not mayHaveMissedClosedNodes Then
                ' Only when no source may have missed a closed node is every unmarked node
                ' declared open, for node counts up to the solution's node count.
                closedNodes.SetUnknownToOpen(solutionModel.NumNodes)
            End If
            'Set contact state field variable for each node.
            For Each nodeId In closedNodes.NodeIds()
                Dim finalState = closedNodes.FinalState(nodeId)
                ' A node gets one final state in every time step and every mode. Only when the
                ' solution has neither does it go into the plain field variables.
                For Each timeStepId In solutionModel.TimeSteps.TimeStepIds()
                    solutionModel.TimeSteps.FieldVariables(timeStepId).NodeValue(FieldVariableType.ContactState, nodeId) = finalState
                Next
                For Each modeNumber In solutionModel.Modes.ModesNumbers
                    solutionModel.Modes.FieldVariables(modeNumber).NodeValue(FieldVariableType.ContactState, nodeId) = finalState
                Next
                If solutionModel.TimeSteps.Count = 0 And solutionModel.Modes.Count = 0 Then
                    solutionModel.FieldVariables.NodeValue(FieldVariableType.ContactState, nodeId) = finalState
                End If
            Next
        End If

        'Map selections and components only if the solution holds at least the original elements.
        If solutionModel.NumElements >= originalProject.ModelerModel.NumElements Then
            ' Selections are remapped in the snapshot before being merged into the solution, so
            ' the merged copies already use solution node and face numbers.
            For Each selection In originalProject.ModelerModel.NamedSelections.Items
                If selection.MatchesType(SelectionType.Nodes) Then
                    ImportNodeSelection(CType(selection, NodeSelection))
                ElseIf selection.MatchesType(SelectionType.Faces) Then
                    ImportFaceSelection(CType(selection, FaceSelection), originalProject.ModelerModel, solutionModel)
                End If
            Next
            'Copy named selections, materials and components from the original project
            solutionModel.NamedSelections.MergeFrom(originalProject.ModelerModel.NamedSelections, 0, 0, Nothing)
            Dim itemMapMaterials As New ObjectDictionary(Of MaterialProperties, MaterialProperties)()
            solutionModel.Materials = originalProject.ModelerModel.Materials.DeepCopy(itemMapMaterials)
            solutionModel.Components = originalProject.ModelerModel.Components.DeepCopy(itemMapMaterials)

            Dim extraComponent As Integer? = Nothing
            ' When the counts are equal, extraComponent stays Nothing, and the Else branch below
            ' is never reached.
            If solutionModel.NumElements > originalProject.ModelerModel.NumElements Then
                extraComponent = solutionModel.Components.Add("Extra_elements")
            End If
            'for elements that CalculiX has generated, reference the original component copied above
            'from the original project, or if it's a new extra element, copy the reference to extraComponent
            For i = 1 To solutionModel.NumElements
                If i <= originalProject.ModelerModel.NumElements Then
                    solutionModel.Element(i).ComponentId = originalProject.ModelerModel.Element(i).ComponentId
                Else
                    solutionModel.Element(i).ComponentId = extraComponent
                End If
            Next
        End If

        'Import beam or shell orientations from the original project onto the
        'solution elements that CalculiX expanded into volume elements.
        If originalProject.ModelerModel.Is3D Then
            ' The orientations are resolved from the original model, because the solution's volume
            ' elements no longer hold the beam or shell geometry they came from.
            Dim orders = originalProject.ModelerModel.OrientationsAndOffsets(Nothing, Nothing)
            For i = 1 To originalProject.ModelerModel.NumElements
                Dim order As ElementPose = orders(i)

                ' The element map gives the solution element made from original element i; zero
                ' means there is none, and that element is skipped.
                Dim t = Me.Reinterpretations(i)
                If t <> 0 Then
                    Dim elementInOriginal = originalProject.ModelerModel.Element(i)
                    If elementInOriginal.IsLine AndAlso solutionModel.Element(t).IsVolume Then
                        ' A line that became a volume takes the first two rows of its beam
                        ' transform as the U and V vectors, with angle zero.
                        Dim localBeamBasis = ElementMatrices.OrientationTransformMatrixLineNoOffset(elementInOriginal, originalProject.ModelerModel.Is3D, order)
                        order = New ElementPose()
                        order.SetOrientation(OrientationType.VectorUV, localBeamBasis.RowVector(1), localBeamBasis.RowVector(2), 0)
                    End If
                    If elementInOriginal.IsFlat AndAlso solutionModel.Element(t).IsVolume Then
                        ' A flat element that became a volume takes its curved-shell basis at the
                        ' midpoint as U and V, with angle zero.
                        Dim centeredBasis = CurvedShell.Create(elementInOriginal, order, Nothing).CartesianLocalBasisAtMidpoint
                        order = New ElementPose()
                        order.SetOrientation(OrientationType.VectorUV, centeredBasis(1), centeredBasis(2), 0)
                    End If
                    solutionModel.Mesh.Element(t).SetPerElementOrientation(order.Way, order.U, order.V, New ValueWithUnit(UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.Angle), order.Angle))
                End If
            Next
        End If

        'For a static analysis without a time period, install the final time step
        'of the solution as the static solution.
        If staticFollowingTime Then
            'get final time step of solution
            Dim timeStepsInSolution = solutionModel.TimeSteps.TimeStepIds()
            ' The last id in the list is taken as the final time step.
            Dim newTimeStep = timeStepsInSolution(timeStepsInSolution.Count - 1)
            Dim presentTimeValue = solutionModel.TimeSteps.NativeTimeValue(newTimeStep)
            solutionModel.InstallSimpleFieldVariables(solutionModel.TimeSteps.FieldVariables(newTimeStep))
            'Mark solution incomplete if the final time step didn't reach the end.
            If presentTimeValue <> 1 Then
                solutionModel.SolutionIncomplete = True
            End If
        End If
        If partialSolution Then
            solutionModel.SolutionIncomplete = True
        End If

        solutionModel.HasRotationBoundaryConditionsOnCcxBeams = Me.Reinterpretations.HasRotationBoundaryConditionsOnBeams
        ' The solution goes into the configuration captured at start, not the one active now.
        Bridador.Project(Me.ConfigurationBeingSolved, True) = solutionModel

        solutionModel.SetDefaultDeformAmplitude(True)

        ' The snapshot's own save-on-solve steps run first, then each saver built in Start is
        ' linked to the new solution and writes its file.
        originalProject.SolutionObjects.DoSaveOnSolve(originalProject.UserPathify(), Me.ConfigurationBeingSolved.SolutionModel, AddressOf ShowMessage, Me.ConfNameBeingSolved)
        For Each saver In Me.SolutionSavers
            saver.LinkNewSolution(ConfigurationBeingSolved.SolutionModel, Me.ConfNameBeingSolved)
            saver.SaveToFile(AddressOf ShowMessage)
        Next
        frmMain.RemoveTextBoxOverlay()
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' With tie contact, every node currently marked Open is removed and the missed flag is set.
    ''' This keeps the later step from marking all unknown nodes open.
    ''' </summary>
    Private Sub GetTieContactStates(ccxReinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean)
        'For TIE constraints, we always consider offset nodes open, because we don't
        'support CalculiX reinterpretation of a close pair as offset.
        If ccxReinterpretations.HasTieContact Then
            ' States are removed while NodeIds is being walked, so this depends on NodeIds
            ' returning something that stays valid while states are removed.
            For Each nodeId In solutionContactStates.NodeIds()
                Dim state = solutionContactStates.GetState(nodeId)
                If state IsNot Nothing AndAlso state = NodeContactState.OpenClosedType.Open Then solutionContactStates.RemoveState(nodeId)
            Next
            mayHaveMissedClosedNodes = True
        End If
    End Sub
    ''' <summary>
    ''' Read final time step of solution to find contact states of pairs. Nodes will be declared closed for the
    ''' entire solution if they are closed in the final time step.
    ''' </summary>
    Private Sub GetElasticContactStates(model As ModelData, ccxReinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean, onlyUseFinalTimeStep As Boolean)
        Dim celData As CelFile
        If ccxReinterpretations.HasElasticContact AndAlso Not ccxReinterpretations.HasLaminates Then
            Try
                celData = New CelFile(Me.CelFileFullFileName)
            Catch ex As Exception
                'Failure to read .cel file can just mean there are no closed nodes, but we don't
                'know for sure that's wrong.
                DebugLog.GetInstance.AppendLine("Exception reading .cel file " & ex.ToString(), DebugLog.LogLevel.Warn)
                mayHaveMissedClosedNodes = True
                Return
            End Try
            'we only get the element set from the highest-numbered step and sub-step for a node.
            Dim maxColumns = New FourDigitBaseAny(0, 0, 0, 0)
            Dim maxSetName = ""
            For Each elsetName In celData.ElsetNames
                Dim columnNumbersNullable = ParseCelElsetName(elsetName)
                If Not columnNumbersNullable.HasValue Then
                    'Failure to parse element set name is a problem, because we don't
                    'know if we've found all surfaces undergoing contact.
                    mayHaveMissedClosedNodes = True
                    Return
                End If
                Dim columnNumbers = columnNumbersNullable.Value

                ' The set with the highest (A, B, C, D) tuple is kept. For example, (1,2,1,1)
                ' beats (1,1,9,9), because B decides before C.
                If columnNumbers > maxColumns Then
                    maxColumns = columnNumbers
                    maxSetName = elsetName
                End If
            Next
            If Not String.IsNullOrEmpty(maxSetName) Then
                Dim surfaceSet = celData.GetElset(maxSetName)
                'convert to solution node IDs
                For Each nodeLine In surfaceSet
                    ' Node ids are replaced in place with solution ids. A zero means no mapping,
                    ' so the node is flagged, and it is skipped when connected elements are looked
                    ' up below.
                    For i = 0 To nodeLine.GetUpperBound(0)
                        Dim elsetNodeId = nodeLine(i)
                        Dim solutionNodeId = ccxReinterpretations.FrdToSolutionNodeId(elsetNodeId)
                        If solutionNodeId = 0 Then
                            'If some nodes never converted to C3D20R or C3D8R, it's a problem.
                            mayHaveMissedClosedNodes = True
                        End If
                        nodeLine(i) = solutionNodeId
                    Next
                Next
                'Elements connected to any node of the surface set.
                Dim closedElementCentreNodesDictionary = New Dictionary(Of Integer, Integer)
                For Each nodeLine In surfaceSet
                    For Each nodeId In nodeLine
                        If nodeId = 0 Then Continue For
                        For Each elementId In model.Mesh.ElementsConnectedToNode(nodeId)
                            closedElementCentreNodesDictionary(elementId) = 0
                        Next
                    Next
                Next

                'Corner node pairs of the midside nodes of all elements in closedElementCentreNodesDictionary.
                'The pair's corresponding value is the midside node number.
                Dim cornerPairsOfCentreNodesOfClosedElements = New Dictionary(Of NodePair, Integer)
                For Each elementId In closedElementCentreNodesDictionary.Keys
                    Dim element = model.Element(elementId)
                    ' Each node position of the element is tested; only midside positions yield a
                    ' corner pair, which is used as the key for that midside node.
                    For i = 1 To element.Etype
                        Dim corner1 As Integer
                        Dim corner2 As Integer
                        If element.CornerNodesOfMidsideNode(i, corner1, corner2) Then
                            Dim node1 = element(corner1)
                            Dim node2 = element(corner2)
                            Dim elementCentre = element(i)
                            cornerPairsOfCentreNodesOfClosedElements(New NodePair(node1, node2)) = elementCentre
                        End If
                    Next
                Next
                Dim closedNodes = New Dictionary(Of Integer, Integer)
                For Each nodeLine In surfaceSet
                    For Each nodeId In nodeLine
                        closedNodes(nodeId) = 0
                    Next
                    'also close the midside nodes between pairs of closed nodes.
                    Select Case nodeLine.Length
                        ' A 6-node line is treated as two triangles (0,1,2) and (3,4,5), and an
                        ' 8-node line as two quads (0..3) and (4..7). Each edge's corner pair
                        ' looks up the midside node between them, which is then also closed.
                        Case 6
                            Dim nodePairs = New NodePair() {New NodePair(nodeLine(0), nodeLine(1)),
                                                            New NodePair(nodeLine(1), nodeLine(2)),
                                                            New NodePair(nodeLine(2), nodeLine(0)),
                                                            New NodePair(nodeLine(3), nodeLine(4)),
                                                            New NodePair(nodeLine(4), nodeLine(5)),
                                                            New NodePair(nodeLine(5), nodeLine(3))}
                            For Each pair In nodePairs
                                Dim elementCentreNodeId As Integer
                                If cornerPairsOfCentreNodesOfClosedElements.TryGetValue(pair, elementCentreNodeId) Then
                                    closedNodes(elementCentreNodeId) = 0
                                End If
                            Next
                        Case 8
                            Dim nodePairs = New NodePair() {New NodePair(nodeLine(0), nodeLine(1)),
                                                            New NodePair(nodeLine(1), nodeLine(2)),
                                                            New NodePair(nodeLine(2), nodeLine(3)),
                                                            New NodePair(nodeLine(3), nodeLine(0)),
                                                            New NodePair(nodeLine(4), nodeLine(5)),
                                                            New NodePair(nodeLine(5), nodeLine(6)),
                                                            New NodePair(nodeLine(6), nodeLine(7)),
                                                            New NodePair(nodeLine(7), nodeLine(4))}
                            For Each pair In nodePairs
                                Dim elementCentreNodeId As Integer
                                If cornerPairsOfCentreNodesOfClosedElements.TryGetValue(pair, elementCentreNodeId) Then
                                    closedNodes(elementCentreNodeId) = 0
                                End If
                            Next
                    End Select
                Next

                ' With time steps present, only the final time step can be trusted here, so unless
                ' the caller allows that, no node is marked and the flag is set.
                If model.TimeSteps.Count() > 0 And Not onlyUseFinalTimeStep Then
                    'Nodes closed in earlier time steps aren't tracked, so the states may be incomplete.
                    mayHaveMissedClosedNodes = True
                    Return
                End If

                For Each nodeId In closedNodes.Keys
                    solutionContactStates.SetState(nodeId, NodeContactState.OpenClosedType.Closed)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Four integer parts compared in order, so that .cel set names can be ranked by their A, B, C
    ''' and D numbers.
    ''' </summary>
    Private Structure FourDigitBaseAny
        ReadOnly A As Integer
        ReadOnly B As Integer
        ReadOnly C As Integer
        ReadOnly D As Integer

        Sub New(digitA As Integer, digitB As Integer, digitC As Integer, digitD As Integer)
            Me.A = digitA
            Me.B = digitB
            Me.C = digitC
            Me.D = digitD
        End Sub

        Public Shared Operator <(lhs As FourDigitBaseAny, rhs As FourDigitBaseAny) As Boolean
            ' Lexicographic: B is compared only when the A parts are equal, C only when the B
            ' parts are also equal, and so on.
            Return lhs.A < rhs.A OrElse lhs.A = rhs.A AndAlso
                (lhs.B < rhs.B OrElse lhs.B = rhs.B AndAlso
                (lhs.C < rhs.C OrElse lhs.C = rhs.C AndAlso
                lhs.D < rhs.D))
        End Operator
        Public Shared Operator >(lhs As FourDigitBaseAny, rhs As FourDigitBaseAny) As Boolean
            Return rhs < lhs
        End Operator

        Public Shared Operator =(lhs As FourDigitBaseAny, rhs As FourDigitBaseAny) As Boolean
            ' Uses non-short-circuit And; every part must match.
            Return lhs.A = rhs.A And lhs.B = rhs.B And lhs.C = rhs.C And lhs.D = rhs.D
        End Operator

        Public Shared Operator <>(lhs As FourDigitBaseAny, rhs As FourDigitBaseAny) As Boolean
            Return Not (lhs = rhs)
        End Operator

    End Structure

    ''' <summary>
    ''' Extract from element set name 4-digit base-1 I,J,K,L giving set generation number. Given "SSF_A=  1_B=  1_C=  1_D=  1", return 1,1,1,1
    ''' </summary>
    Private Function ParseCelElsetName(elsetName As String) As FourDigitBaseAny?
        ' The text is split on underscores, and each of the four parts after the first has its
        ' two-character prefix dropped before being parsed. For example, "A=  1" becomes "  1",
        ' which gives 1.
        Dim tokens = elsetName.Split("_"c)
        Dim i = ValInt(tokens(1).Substring(2))
        Dim j = ValInt(tokens(2).Substring(2))
        Dim k = ValInt(tokens(3).Substring(2))
        Dim l = ValInt(tokens(4).Substring(2))

        ' A zero in any part is treated as a parse failure and logged; the caller then stops
        ' reading contact states from the file.
        If i = 0 Or j = 0 Or k = 0 Or l = 0 Then
            DebugLog.GetInstance.AppendLine("Error parsing elset name from .cel file: " & elsetName, DebugLog.LogLevel.Warn)
            Return Nothing
        End If
        Return New FourDigitBaseAny(i, j, k, l)

    End Function

    ''' <summary>
    ''' Copies each contact state recorded during conversion onto every solution node mapped from
    ''' that model node. A model node with no solution nodes sets the missed flag.
    ''' </summary>
    Private Sub GetCEContactStates(model As ModelData, ccxReinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean)
        For Each modelNodeId In ccxReinterpretations.ContactStates.NodeIds()
            Dim zeroSolutionNodes = True
            For Each solutionNodeId In ccxReinterpretations.ModelToSolutionNodeIds(modelNodeId)
                zeroSolutionNodes = False
                Dim state = ccxReinterpretations.ContactStates.GetState(modelNodeId)
                solutionContactStates.SetState(solutionNodeId, state)
            Next
            If zeroSolutionNodes Then
                'Model node has no solution nodes.
                'Don't know anything about model nodes not linked to solution.
                mayHaveMissedClosedNodes = True
            End If
        Next
    End Sub

    Private Sub ImportNodeSelection(selection As NodeSelection)
        'select all mapped nodes
        Dim modelNodeNumbers As New List(Of Integer)(selection)
        selection.Clear()
        For Each modelNodeNumber In modelNodeNumbers
            For Each solutionNodeNumber In Reinterpretations.ModelToSolutionNodeIds(modelNodeNumber)
                selection.Add(solutionNodeNumber)
            Next
        Next
    End Sub

    Private Sub ImportFaceSelection(selection As FaceSelection, originalModel As ModelData, importedModel As ModelData)
        ' Works on a copy of the face list, because faces are removed and added while iterating.
        For Each face In New List(Of AFace)(selection.FacesOrdered)
            Dim elementInOriginal = originalModel.Element(face.ElemID)
            Dim wasSurfaceQuadratic = elementInOriginal.Shape = ShapeType.QUAD4 Or elementInOriginal.Shape = ShapeType.QUAD8 Or elementInOriginal.Shape = ShapeType.TRI3 Or elementInOriginal.Shape = ShapeType.TRI6
            Dim isVolumeElementAfter = importedModel.Element(face.ElemID).IsVolume
            Dim newFaceNumber As Integer

            ' A quad or triangle that became a volume has its face number remapped: 1 to 3, 2 to
            ' 4, 3 to 5, 4 to 6, 5 to 2 and 6 to 1. Any other face number throws.
            If wasSurfaceQuadratic And isVolumeElementAfter Then
                Select Case face.FaceID
                    Case 1
                        newFaceNumber = 3
                    Case 2
                        newFaceNumber = 4
                    Case 3
                        newFaceNumber = 5
                    Case 4
                        newFaceNumber = 6
                    Case 5
                        newFaceNumber = 2
                    Case 6
                        newFaceNumber = 1
                    Case Else
                        Throw New Exception("E097235")
                End Select
                selection.ContainsFace(face) = False
                selection.ContainsFace(New AFace(face.ElemID, newFaceNumber)) = True
            End If

            Dim wasLineQuadratic = elementInOriginal.Shape = ShapeType.LINE2 Or elementInOriginal.Shape = ShapeType.LINE3
            ' For a line that became a volume, face 1 becomes volume faces 1, 2, 3 and 5, face 2
            ' becomes face 6, and face 3 becomes face 4. Zero is used only as the marker for the
            ' side case.
            If wasLineQuadratic And isVolumeElementAfter Then
                Dim newLineEndIndex As Integer
                Select Case face.FaceID
                    Case 1
                        newLineEndIndex = 0
                    Case 2
                        newLineEndIndex = 6
                    Case 3
                        newLineEndIndex = 4
                    Case Else
                        Throw New Exception("E097235")
                End Select
                selection.ContainsFace(face) = False
                If newLineEndIndex = 0 Then
                    'The line's side maps to all side faces of the volume element.
                    selection.ContainsFace(New AFace(face.ElemID, 1)) = True
                    selection.ContainsFace(New AFace(face.ElemID, 2)) = True
                    selection.ContainsFace(New AFace(face.ElemID, 3)) = True
                    selection.ContainsFace(New AFace(face.ElemID, 5)) = True
                Else
                    selection.ContainsFace(New AFace(face.ElemID, newLineEndIndex)) = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles both stdout and stderr lines on background threads.
    ''' </summary>
    Private Sub OutputReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles SolverProcess.OutputDataReceived, SolverProcess.ErrorDataReceived
        'needed for delegate calls with numbers to be treated properly 
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        AppendMessage(e.Data & vbCrLf)
    End Sub

    Private Sub AppendMessage(ByVal newText As String)
        Try
            If Me.DetailsForm IsNot Nothing Then
                ' Text is appended on the form's thread. An InvalidOperationException, for example
                ' when the form's handle is gone, is ignored so output keeps being parsed.
                Me.DetailsForm.Invoke(New DelegateStringSub(AddressOf Me.DetailsForm.AppendText), newText)
            End If
        Catch ex As InvalidOperationException
        End Try

        If newText.Contains("actual total time=") Then
            ' The value is everything after the first "=". For example, "actual total time= 0.5"
            ' gives TimeValue 0.5.
            Dim position = newText.IndexOf("="c) + 1
            If position <= newText.Length - 1 Then
                Me.TimeValue = ValDbl(newText.Substring(position, newText.Length - position))
            End If
        End If
        If newText.Contains("iteration ") Then
            ' The number is read from the text after the first "n" in the line.
            Dim position = newText.IndexOf("n"c) + 1
            Me.IterationNumber = ValInt(newText.Substring(position, newText.Length - position))
        End If

        ShowProgress()
    End Sub

    ''' <summary>
    ''' Builds up to three lines (time or increment, iteration, extra text), leaving out any that
    ''' are empty, and posts them to the status label through the UI control.
    ''' </summary>
    Private Sub ShowProgress(Optional additionalMessage As String = "")
        Dim timeMessage As String
        If Me.TimeValue > 0 Then
            If Me.HasTime Then
                timeMessage = "Time " & New UnitClass(QuantityType.Time).MakeString(TimeValue, CommonCode.CompactNumberFormat)
            Else
                ' Without a time period, the value is shown as a fraction of the step. For
                ' example, 0.5 is shown as "Increment 50%".
                timeMessage = "Increment " & (Me.TimeValue * 100.0).ToString(CommonCode.CompactNumberFormat) & "%"
            End If
        Else
            timeMessage = Nothing
        End If

        Dim itMessage As String
        If Me.IterationNumber > 0 Then
            itMessage = "Iteration " & Me.IterationNumber.ToString(CommonCode.CompactNumberFormat)
        Else
            itMessage = Nothing
        End If

        Dim message As String = Nothing
        If Not String.IsNullOrEmpty(timeMessage) Then
            message &= timeMessage & vbCrLf
        End If
        If Not String.IsNullOrEmpty(itMessage) Then
            message &= itMessage & vbCrLf
        End If
        If Not String.IsNullOrEmpty(additionalMessage) Then
            message &= additionalMessage
        End If

        Me.UIControl.Invoke(New DelegateShowMessage(AddressOf ShowMessage), message)
    End Sub


    ''' <summary>
    ''' Shows the details form without modal blocking. Once no solve is running, it also clears the
    ''' owner so the form stands on its own.
    ''' </summary>
    Public Sub ShowDetailsForm()
        CommonCode.UIState.ShowForm(DetailsForm, False)
        If Not Me.Running Then
            Me.DetailsForm.Owner = Nothing
        End If
        Me.DetailsForm.BringToFront()
    End Sub
End Class
