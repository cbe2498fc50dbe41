' Runs an external CalculiX-type solver on the active configuration and brings its results back
' into the project. Start converts the model to an input file, keeps a snapshot of the pre-solve
' project, deletes old output files, writes the new input and launches the solver, either blocking
' or with process events. Solver output flows through OutputReceived and AppendMessage into the
' details form and the progress label. On exit, SolverProcess_Exited colours the panel and
' marshals LoadSolution to the UI thread. LoadSolution reads the result file and uses
' Reinterpretations and the snapshot to map contact states, selections, components and
' orientations back before installing the result. Start must set Reinterpretations and
' StoredProject before StoreProject, LoadSolution or the contact helpers run.
Option Explicit On
Option Infer On
Imports System.IO

Class CcxSolverRunner
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on SolverProcess_Exited and OutputReceived attach
    ''' automatically each time a new Process is assigned, and detach when it is set to Nothing.
    ''' </summary>
    Private WithEvents SolverProcess As Process
    Public Delegate Sub DelegateSetBackgroundColor(newColor As Drawing.Color)
    Public Delegate Sub DelegateShowMessage(message As String)
    ''' <summary>
    ''' When true, Start blocks until the solver exits and calls the exit handler itself, output is
    ''' appended without GUI marshalling, and ShowProgress never updates the label.
    ''' </summary>
    Private Synchronous As Boolean
    ''' <summary>
    ''' Set only after a successful asynchronous launch; cleared by the exit handler and by
    ''' StopAndClose. Start does nothing while it is true.
    ''' </summary>
    Private Running As Boolean
    Private WorkingDirectory As String
    Private FileBaseName As String
    Private InpFileName As String
    ''' <summary>
    ''' Output files that Start deletes before each run, so that LoadSolution and the contact
    ''' readers never pick up results left from an earlier solve.
    ''' </summary>
    Private SolutionFullFileName, CelFileFullFileName, DatFileFullFileName, CvgFileFullFileName As String
    Private UIControl As SplitContainer
    Private MessagesLabel As Label
    Private DetailsForm As FrmExternalSolver
    Private SolverPath As String
    Private StoredProject As ProjectClass
    ''' <summary>
    ''' Last value parsed from an "actual total time=" output line; ShowProgress shows it only when
    ''' it is positive.
    ''' </summary>
    Private TimeValue As Double
    ''' <summary>
    ''' Last value parsed from an "iteration" output line; ShowProgress shows it only when it is
    ''' positive.
    ''' </summary>
    Private IterationNumber As Integer
    ''' <summary>
    ''' Chooses whether progress shows a time with units or a percentage of the increment.
    ''' </summary>
    Private HasTime As Boolean
    ''' <summary>
    ''' Rebuilt on every Start from the unsuppressed save-on-solve items; used only after a full,
    ''' non-partial load.
    ''' </summary>
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)
    ''' <summary>
    ''' Captured at Start so the result is written to the configuration that was solved, even if the
    ''' active configuration changes during the solve.
    ''' </summary>
    Public ConfigurationBeingSolved As ConfigurationClass
    Private ConfNameBeingSolved As String
    Private CancelButton As Button
    ''' <summary>
    ''' Mapping data produced by the input converter. It links model node and element ids to
    ''' solution ids and carries flags (laminates, elastic or tie contact, shell rotations) that
    ''' change how results are imported.
    ''' </summary>
    Private Reinterpretations As CcxReinterpretations

    ''' <summary>
    ''' Picks the solver executable from settings according to the Femaster flag. It builds every
    ''' input and output path from the base name and working directory, then creates the details
    ''' form that shows solver output.
    ''' </summary>
    Public Sub New(UIsplitContainer As SplitContainer, messagesLabel As Label, cancelButton As Button, cancelHandler As EventHandler, fileBaseName As String, workingDirectory As String, synchronous As Boolean)
        Me.UIControl = UIsplitContainer
        Me.MessagesLabel = messagesLabel
        Me.CancelButton = cancelButton
        cancelButton.Text = "Cancel"
        If Project.ModelerModel.Femaster Then
            SolverPath = My.Settings.FemasterSolverPath
        Else
            SolverPath = My.Settings.CCXSolverPath
        End If
        Me.WorkingDirectory = workingDirectory
        Me.FileBaseName = fileBaseName

        Me.InpFileName = Path.Combine(workingDirectory, fileBaseName & ".inp")
        Me.Synchronous = synchronous

        Dim celFileName As String = fileBaseName & ".cel"
        ' Names of 33 characters or more are cut to exactly 33. For example, a 30-character base
        ' name gives 34 characters with ".cel" and becomes the first 33, ending in ".ce". A name
        ' of exactly 33 characters is unchanged.
        If celFileName.Length >= 33 Then
            celFileName = celFileName.Substring(0, 33)
        End If
        Me.CelFileFullFileName = Path.Combine(workingDirectory, celFileName)

        Dim frdFileName As String = fileBaseName & ".frd"
        Me.SolutionFullFileName = Path.Combine(workingDirectory, frdFileName)

        Dim datFileName As String = fileBaseName & ".dat"
        Me.DatFileFullFileName = Path.Combine(workingDirectory, datFileName)

        Me.CvgFileFullFileName = Path.Combine(workingDirectory, fileBaseName & ".cvg")

        Dim f12dFileFullFileName As String = Path.Combine(workingDirectory, fileBaseName & ".12d")

        ' The result file is passed as a bare name, while the other files are passed as full
        ' paths.
        DetailsForm = New FrmExternalSolver(SolverType.CCX, WorkingDirectory, InpFileName, CvgFileFullFileName, frdFileName, f12dFileFullFileName)
        ' The caller's cancel handler is attached to the form's cancel button. The load button
        ' reads whatever partial result the solver has written so far.
        AddHandler DetailsForm.cmdCancelSolve.Click, cancelHandler
        AddHandler DetailsForm.cmdLoadSolution.Click, AddressOf LoadPartialSolution_Click

        ' Reading Handle also creates the form's window handle, which Control.Invoke needs when
        ' output threads later append text to a form that has not yet been shown.
        Dim _handle As IntPtr = DetailsForm.Handle 'prevent on-top flicker at beginning of solve
    End Sub

    ReadOnly Property IsRunning As Boolean
        Get
            Return Running
        End Get
    End Property

    Private Sub ShowMessage(message As String)
        MessagesLabel.Text = message
    End Sub

    Private Sub SetBackgroundColor(newColor As Drawing.Color)
        UIControl.Panel2.BackColor = newColor
        UIControl.Panel2.Update()
    End Sub

    Private Sub ClearMessage()
        MessagesLabel.Text = ""
    End Sub

    Public Shared CloseButtonText As String = "Close"

    ''' <summary>
    ''' Builds a separate project holding copies of the data LoadSolution needs to map results back,
    ''' so edits to the live project during the solve do not change that mapping. One material map
    ''' is shared by the material and component copies, so copied components refer to the copied
    ''' materials. With laminates, selections, components and mesh are left out, and LoadSolution's
    ''' mapping then works on that reduced snapshot.
    ''' </summary>
    Private Function StoreProject(model As ModelData) As ProjectClass
        Dim p As New ProjectClass
        p.FileNameForSaving = Project.FileNameForSaving

        Dim itemMapMaterials As New ObjectDictionary(Of MaterialProperties, MaterialProperties)()

        p.ModelerModel.Materials = model.Materials.DeepCopy(itemMapMaterials)

        If Not Reinterpretations.HasLaminates Then
            p.ModelerModel.NamedSelections.MergeFrom(model.NamedSelections, 0, 0, Nothing)
            p.ModelerModel.Components = model.Components.DeepCopy(itemMapMaterials)
            p.ModelerModel.Mesh = model.Mesh.DeepCopy(p.ModelerModel.DisplayInvalidator)

            ' Poses are indexed by element id starting at 1. Each copied element receives its
            ' pose, with the angle stored in SI angle units.
            Dim poses As List(Of ElementPose) = model.ElementPoses()

            For id As Integer = 1 To model.NumElements
                Dim pose As ElementPose = poses(id)
                p.ModelerModel.Mesh.Element(id).SetPerElementOrientation(pose.Way, pose.U, pose.V, New ValueWithUnit(UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.Angle), pose.Angle))
            Next id
        End If
        p.SolutionObjects = Project.SolutionObjects.DeepCopy
        p.ModelerModel.AnalysisType = model.AnalysisType
        p.ModelerModel.Femaster = model.Femaster
        p.ModelerModel.TimeStepSettings.TimePeriodWithUnit.NativeValue = model.TimeStepSettings.TimePeriod

        Return p
    End Function

#Region "Start"
    ''' <summary>
    ''' Refuses to run if the license check on the node count fails. Otherwise, if no solve is
    ''' running, it writes the input file and launches the solver; file errors and launch failures
    ''' are reported rather than thrown.
    ''' </summary>
    Public Sub Start()
        Dim model As ModelData = Project.ModelerModel
        ' Quoted so that a base name containing spaces reaches the solver as one argument.
        Dim TxtModelFile As String = """" & FileBaseName & """"

        Dim explanation As String = Nothing
        If Not (New ALicense).SaveSolveOrScriptAllowed(model.NumNodes(), explanation) Then
            MsgBox("Cannot solve. " & vbCrLf & explanation)
            Exit Sub
        End If

        If Not Running Then
            ' Autosaves and clears the target configuration's old solution before anything is
            ' written, so a failed run leaves no stale result shown.
            CommonUtilities.Autosave()
            ConfigurationBeingSolved = Project.Configurations.ActiveConfiguration
            ConfNameBeingSolved = ConfigurationBeingSolved.Name
            ConfigurationBeingSolved.SolutionModel.ClearSolution()

            SolutionSavers = New List(Of SaveSolutionAfterSolve)()
            For Each spSavethis As spSaveOnSolve In model.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
                SolutionSavers.Add(New SaveSolutionAfterSolve(Project, spSavethis.Path))
            Next spSavethis

            Dim errorOccured As Boolean = False

            HasTime = model.HasTime()

            ClearMessage()

            SetBackgroundColor(CommonCode.SolverRunningColor)
            UIControl.Panel2Collapsed = False

            ' The converter also fills modelNoTemps, and that model, rather than the live one, is
            ' snapshotted. Reinterpretations must be assigned before StoreProject, because
            ' StoreProject reads its laminate flag.
            Dim modelNoTemps As New Bridador.ModelData(True)
            Dim ccxModel As InpModel = (New ModelToInpConverter()).Convert(model, project.SolutionObjects, Nothing, modelNoTemps)
            Me.Reinterpretations = ccxModel.Reinterpretations
            StoredProject = StoreProject(modelNoTemps)

            ' Each delete tolerates a missing file. If the result file is gone and the solver
            ' fails, LoadSolution finds no file and imports an empty model instead of old results.
            Try
                Try
                    My.Computer.FileSystem.DeleteFile(InpFileName)
                Catch ex As FileNotFoundException
                    'was already deleted
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(SolutionFullFileName)
                Catch ex As FileNotFoundException
                    'was already deleted
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(CelFileFullFileName)
                Catch ex As FileNotFoundException
                    'was already deleted
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(DatFileFullFileName)
                Catch ex As FileNotFoundException
                    'was already deleted
                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(CvgFileFullFileName)
                Catch ex As FileNotFoundException
                    'was already deleted
                End Try

                ' Creating an existing directory does nothing, so this only matters on the first
                ' run in a new working directory.
                My.Computer.FileSystem.CreateDirectory(WorkingDirectory)

                ccxModel.ToInpFile().WriteInpFile(InpFileName)
                ' Every converter message is shown, but only non-warnings block the launch.
                For Each inpError As ErrorMessage In ccxModel.ToInpErrors
                    DetailsForm.AppendError(inpError.ToStringLongHeader() & vbCrLf)
                    If Not inpError.Warning Then
                        errorOccured = True
                    End If
                Next inpError
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is System.UnauthorizedAccessException OrElse TypeOf ex Is PathTooLongException OrElse TypeOf ex Is DirectoryNotFoundException OrElse TypeOf ex Is Security.SecurityException
                Dim extra As String = ""
                If TypeOf ex Is System.UnauthorizedAccessException AndAlso My.Settings.CCXSameFolder Then
                    extra = vbTab & "Set Tools -> Options -> CalculiX -> Working directory -> Managed automatically." & vbCrLf
                End If
                DetailsForm.AppendError(ex.Message & vbCrLf & extra)
                errorOccured = True
            End Try

            ' Opens the details form whenever there is anything to read, including warnings that
            ' did not stop the solve.
            If DetailsForm.HasErrorOrWarningMessages Then
                ShowDetailsForm()
            End If

            If Not errorOccured Then
                Try
                    ' Output and error are redirected for line-by-line capture. Standard input is
                    ' redirected and events are enabled only in asynchronous mode, because in
                    ' synchronous mode the exit handler is called directly after WaitForExit.
                    SolverProcess = New Process()
                    SolverProcess.StartInfo.FileName = SolverPath
                    SolverProcess.StartInfo.WorkingDirectory = WorkingDirectory
                    SolverProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    SolverProcess.StartInfo.Arguments = TxtModelFile
                    SolverProcess.StartInfo.UseShellExecute = False
                    SolverProcess.StartInfo.CreateNoWindow = True
                    SolverProcess.StartInfo.RedirectStandardOutput = True
                    SolverProcess.StartInfo.RedirectStandardError = True
                    SolverProcess.StartInfo.RedirectStandardInput = Not Synchronous
                    ' Environment for the child process: two-digit exponents in printed numbers, a
                    ' memory limit for the PARDISO solver, and a temporary folder for its
                    ' out-of-core storage.
                    SolverProcess.StartInfo.EnvironmentVariables("PRINTF_EXPONENT_DIGITS") = "2"
                    SolverProcess.StartInfo.EnvironmentVariables("MKL_PARDISO_OOC_MAX_CORE_SIZE") = CStr(MathDll.PardisoRamLimit0())
                    SolverProcess.StartInfo.EnvironmentVariables("MKL_PARDISO_OOC_PATH") = TempFolder & "CCX_PARDISO_OOC"
                    SolverProcess.EnableRaisingEvents = Not Synchronous

                    SolverProcess.Start()
                    ' Asynchronous reading can only begin after Start; each line then arrives on a
                    ' worker thread through OutputReceived.
                    SolverProcess.BeginOutputReadLine()
                    SolverProcess.BeginErrorReadLine()

                    If Synchronous Then
                        SolverProcess.WaitForExit()
                        ' Called with Nothing arguments because the handler does not use them.
                        SolverProcess_Exited(Nothing, Nothing)
                    Else
                        ShowMessage("Solver running")
                        Running = True
                    End If
                Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is System.ComponentModel.Win32Exception
                    If SolverProcess IsNot Nothing Then
                        If SolverPath.Trim() = "" Then
                            ShowMessage("Solver not specified")
                        Else
                            ShowMessage("Cannot run solver """ & SolverProcess.StartInfo.FileName & """")
                        End If
                        SetBackgroundColor(CommonCode.SolverFailColor)
                        SolverProcess.Dispose()
                        SolverProcess = Nothing
                    Else
                        ShowMessage("Error running solver")
                    End If
                End Try
            End If
        End If
    End Sub
#End Region

#Region "Complete"
    ''' <summary>
    ''' Kills a solver that is still running, disposes the details form and hides the solver panel.
    ''' Exceptions from a process that has already ended are ignored.
    ''' </summary>
    Public Sub StopAndClose()

        Try
            If SolverProcess IsNot Nothing AndAlso Not SolverProcess.HasExited Then
                SolverProcess.Kill()
                SolverProcess.Dispose()
                SolverProcess = Nothing
            End If
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is System.ComponentModel.Win32Exception
            'didn't seem to be running
        End Try

        If DetailsForm IsNot Nothing Then
            DetailsForm.Dispose()
            DetailsForm = Nothing
        End If
        ' A short pause after the kill before the panel collapses and Running is cleared.
        System.Threading.Thread.Sleep(100)
        UIControl.Panel2Collapsed = True
        Running = False
    End Sub

    ''' <summary>
    ''' In asynchronous mode this runs on a thread-pool thread, so every UI change goes through
    ''' Invoke. It decides success from the details form's error state, loads the result unless a
    ''' cascade error was reported, and switches the cancel button to a close button.
    ''' </summary>
    Public Sub SolverProcess_Exited(sender As Object, e As EventArgs) Handles SolverProcess.Exited
        If SolverProcess IsNot Nothing Then
            ' The parameterless WaitForExit also waits for the redirected asynchronous output to
            ' reach end of stream, so the last solver lines are in the form before its error state
            ' is checked.
            SolverProcess.WaitForExit() 'necessary, even after the exit event is received
            SolverProcess.Dispose()
            SolverProcess = Nothing
        End If

        ' Makes number formatting and parsing on this thread culture-independent.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture

        ' If the form has already been disposed, the null-conditional gives Nothing, which If
        ' treats as false, so the success colour is used.
        If DetailsForm?.HasError Then
            ShowProgress("Solver reports error.")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), {CommonCode.SolverFailColor})
        Else
            ShowProgress("Solver exited")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), {CommonCode.SolverSucceedColor})
        End If

        ' Not applied to Nothing is still Nothing, so when the form is gone no solution is loaded
        ' either.
        If Not DetailsForm?.HasCcxCascadeError Then
            UIControl.Invoke(New DelegateParameterlessSub(Sub()
                                                              LoadSolution(False)
                                                          End Sub))
        End If

        CancelButton.Invoke(Sub()
                                CancelButton.Text = CloseButtonText
                            End Sub)
        ' The lambda uses this local copy, so it runs against the same instance the
        ' null-conditional tested.
        Dim solverForm As FrmExternalSolver = DetailsForm
        solverForm?.Invoke(Sub() solverForm.SolveFinished())

        Running = False
    End Sub

    Private Sub LoadPartialSolution_Click(sender As Object, e As EventArgs)
        LoadSolution(True)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It reads the result file into a new model, or keeps an empty one if
    ''' the file is missing or unreadable, then maps it back with the Start snapshot and
    ''' Reinterpretations and installs it into the solved configuration. Undo is saved first, so the
    ''' import can be reverted.
    ''' </summary>
    Private Sub LoadSolution(Optional partialSolution As Boolean = False)
        CommonCode.WaitForSlowThread(AddressOf ShowProgress)
        Project.SaveForUndo()

        Dim importedModel As ModelData = New ModelData(New Boolean?(False), False)

        If My.Computer.FileSystem.FileExists(SolutionFullFileName) Then
            Try
                ' A read failure is shown in an error form; the empty model still goes on to be
                ' installed.
                importedModel = FrdFile.Read(SolutionFullFileName, Reinterpretations)
            Catch ex As Exception
                Dim frm As New FrmError()
                frm.TxtMessage.Text = "Error opening solution file " & SolutionFullFileName & vbCrLf & vbCrLf & ex.Message
                CommonCode.UIState.ShowForm(frm, True, Nothing)
            End Try
        End If

        importedModel.Solver = SolverType.CCX
        importedModel.Femaster = StoredProject.ModelerModel.Femaster

        StoreSolverMessages(importedModel, StoredProject.SolutionObjects)

        ' Everything below is mapped against this project built from the Start snapshot, not
        ' against the live project.
        Dim preModel As ProjectClass = New ProjectClass(StoredProject, True)

        importedModel.AnalysisType = preModel.ModelerModel.AnalysisType
        ' True only for the four static or nonlinear analysis types, when no time period is set
        ' and the result has at least one time step. For example, Static3D with no period and
        ' three steps gives true. When true, the final step's fields become the plain fields
        ' further on, and only the final contact state is trusted.
        Dim staticIncrement As Boolean = (preModel.ModelerModel.AnalysisType = AnalysisTypeType.MinCode Or preModel.ModelerModel.AnalysisType = AnalysisTypeType.StaticAxi Or preModel.ModelerModel.AnalysisType = AnalysisTypeType.Static3D Or preModel.ModelerModel.AnalysisType = AnalysisTypeType.Nonlinear3D) And Not preModel.ModelerModel.TimeStepSettings.HasTimePeriod And importedModel.TimeSteps.Count > 0

        ' Contact sources are combined in order: elastic contact marks closed nodes, the
        ' converter's own states are copied next, and tie contact then removes open states.
        ' Unknown nodes are forced to open only when no source reported that it might have missed
        ' closed nodes.
        If Reinterpretations.OutputContactState Then
            Dim solutionContactState As New NodeContactState()
            Dim mayHaveMissedClosedNodes As Boolean = False
            GetElasticContactStates(importedModel, Reinterpretations, solutionContactState, mayHaveMissedClosedNodes, staticIncrement)
            GetCEContactStates(importedModel, Reinterpretations, solutionContactState, mayHaveMissedClosedNodes)
            GetTieContactStates(Reinterpretations, solutionContactState, mayHaveMissedClosedNodes)
            If Not mayHaveMissedClosedNodes Then
                solutionContactState.SetUnknownToOpen(importedModel.NumNodes)
            End If
            ' A single final state per node is written into every time step and every mode. A
            ' result with neither gets it in its plain field variables.
            For Each nid In solutionContactState.NodeIds()
                Dim cs = solutionContactState.FinalState(nid)

                For Each tid In importedModel.TimeSteps.TimeStepIds()
                    importedModel.TimeSteps.FieldVariables(tid).NodeValue(FieldVariableType.ContactState, nid) = cs
                Next tid
                For Each mid As Integer In importedModel.Modes.ModesNumbers()
                    importedModel.Modes.FieldVariables(mid).NodeValue(FieldVariableType.ContactState, nid) = cs
                Next mid
                If importedModel.TimeSteps.Count() = 0 And importedModel.Modes.Count() = 0 Then
                    importedModel.FieldVariables.NodeValue(FieldVariableType.ContactState, nid) = cs
                End If
            Next nid
        End If

        ' Selections, materials and components are carried over only when the result has at least
        ' as many elements as the original model.
        If importedModel.NumElements >= preModel.ModelerModel.NumElements Then
            For Each sel As INamedSelection In preModel.ModelerModel.NamedSelections.Items
                If sel.MatchesType(SelectionType.Nodes) Then
                    ImportNodeSelection(DirectCast(sel, NodeSelection))
                ElseIf sel.MatchesType(SelectionType.Faces) Then
                    ImportFaceSelection(DirectCast(sel, FaceSelection), preModel.ModelerModel, importedModel)
                End If
            Next sel

            importedModel.NamedSelections.MergeFrom(preModel.ModelerModel.NamedSelections, 0, 0, Nothing)
            Dim itemMapMaterials As New ObjectDictionary(Of MaterialProperties, MaterialProperties)()
            importedModel.Materials = preModel.ModelerModel.Materials.DeepCopy(itemMapMaterials)
            importedModel.Components = preModel.ModelerModel.Components.DeepCopy(itemMapMaterials)

            Dim extraElementsComponentId As Integer? = Nothing
            ' Elements that exist in the original model keep their component. Any others share one
            ' "Extra_elements" component, created the first time such an element appears.
            For id As Integer = 1 To importedModel.NumElements
                If preModel.ModelerModel.RealElement(id) Then
                    importedModel.Element(id).ComponentId = preModel.ModelerModel.Element(id).ComponentId
                Else
                    If extraElementsComponentId Is Nothing Then
                        extraElementsComponentId = importedModel.Components.Add("Extra_elements")
                    End If
                    importedModel.Element(id).ComponentId = extraElementsComponentId.Value
                End If
            Next id
        End If

        ' Element ids are looped in the original model, and Reinterpretations gives the matching
        ' element in the result, with 0 meaning none. A line or flat element that became a volume
        ' gets a new vector-based orientation built from the line transform or the shell's local
        ' basis at its midpoint. Other elements keep their pose.
        If preModel.ModelerModel.Is3D() Then
            Dim poses As List(Of ElementPose) = preModel.ModelerModel.ElementPoses(Nothing, Nothing)

            For id As Integer = 1 To preModel.ModelerModel.NumElements
                Dim pose As ElementPose = poses(id)
                Dim originalId As Integer = Reinterpretations(id)
                If originalId <> 0 Then
                    Dim e1 As ElementWrapper = preModel.ModelerModel.Element(id)
                    If e1.IsLine() AndAlso importedModel.Element(originalId).IsVolume Then
                        Dim b As LittleMatrix = ElementMatrices.OrientationTransformMatrixLineNoOffset(e1, preModel.ModelerModel.Is3D(), pose)
                        pose = New ElementPose()
                        pose.SetOrientation(OrientationType.VectorUV, b.RowVector(1), b.RowVector(2), 0)
                    End If
                    If e1.IsFlat AndAlso importedModel.Element(originalId).IsVolume() Then
                        Dim e2 As CurvedShell = CurvedShell.Create(e1, pose, Nothing)
                        Dim axes As VectorDouble() = e2.CartesianLocalBasisAtMidpoint
                        pose = New ElementPose()
                        pose.SetOrientation(OrientationType.VectorUV, axes(1), axes(2), 0)
                    End If
                    importedModel.Mesh.Element(originalId).SetPerElementOrientation(pose.Way, pose.U, pose.V,
                            New ValueWithUnit(UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.Angle),
                            pose.Angle))
                End If
            Next id
        End If

        If staticIncrement Then
            Dim timeStepIDs As List(Of Integer) = importedModel.TimeSteps.TimeStepIds()
            ' Takes the last time step id. If its time value is not 1, for example 0.75, the
            ' increment did not reach the end and a warning is added.
            Dim id As Integer = timeStepIDs(timeStepIDs.Count - 1)
            Dim lastTimeValue As Double = importedModel.TimeSteps.NativeTimeValue(id)
            importedModel.InstallSimpleFieldVariables(importedModel.TimeSteps.FieldVariables(id))
            If lastTimeValue <> 1 Then
                importedModel.SolutionWarnings.Add("Solve incomplete. Solution may be incorrect.")
            End If
        End If

        If partialSolution Then
            importedModel.SolutionWarnings.Add("Solve incomplete. Solution for the final time step may be incorrect.")
        End If

        importedModel.HasRotationBoundaryConditionsOnCcxShells = Reinterpretations.HasRotationBoundaryConditionsOnShells
        importedModel.HasCCXElasticContact = Reinterpretations.HasElasticContact

        ' Installing the model in the configuration happens before save-on-solve, because those
        ' savers link to the configuration's new solution model.
        Project(Me.ConfigurationBeingSolved, True) = importedModel
        importedModel.SetDefaultDeformAmplitude(True)

        ' A partial load skips save-on-solve and the per-solve savers, so incomplete results are
        ' never written to their files.
        If Not partialSolution Then
            preModel.SolutionObjects.DoSaveOnSolve(preModel.UserPathify(), Me.ConfigurationBeingSolved.SolutionModel, AddressOf ShowMessage, Me.ConfNameBeingSolved)

            For Each savethis As SaveSolutionAfterSolve In SolutionSavers
                savethis.LinkNewSolution(Me.ConfigurationBeingSolved.SolutionModel, Me.ConfNameBeingSolved)
                savethis.SaveToFile(Sub(value As String) ShowMessage(value))
            Next savethis
        End If

        My.Forms.frmMain.RemoveTextBoxOverlay()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Stores solver messages only when an unsuppressed solver-messages object exists and the
    ''' details form is still alive to supply the text.
    ''' </summary>
    Sub StoreSolverMessages(ByVal model As ModelData, solutionObjects As SolutionObjectCollection)
        If solutionObjects.TypeItemsUnsuppressed(Of SolverMessages).Count > 0 AndAlso Not (DetailsForm Is Nothing) Then
            model.SolverMessages = New SolverMessageData
            model.SolverMessages.Messages = DetailsForm.GetMessagesText
        End If
    End Sub

    ''' <summary>
    ''' Tie contact only ever removes open states and always sets the missed flag, so unknown nodes
    ''' are not then forced to open.
    ''' </summary>
    Private Sub GetTieContactStates(reinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean)
        If reinterpretations.HasTieContact Then
            For Each nodeID As Integer In solutionContactStates.NodeIds()
                Dim nodeState As NodeContactState.OpenClosedType? = solutionContactStates.GetState(nodeID)
                If nodeState.HasValue AndAlso nodeState.Value = NodeContactState.OpenClosedType.Open Then
                    solutionContactStates.RemoveState(nodeID) 'tie constraints don't seem to be reflected in the output
                End If
            Next nodeID
            mayHaveMissedClosedNodes = True
        End If
    End Sub

    ''' <summary>
    ''' Finds nodes that are closed under elastic contact. It reads the contact element set named by
    ''' the chosen convergence record and expands it to the midside nodes on contact edges. Any
    ''' doubt sets mayHaveMissedClosedNodes instead of guessing: an unreadable or empty file, a
    ''' count mismatch, unmapped nodes, or history that one state cannot represent.
    ''' </summary>
    Private Sub GetElasticContactStates(model As ModelData, reinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean, onlyUseFinalTimeStep As Boolean)
        If reinterpretations.HasElasticContact AndAlso (Not reinterpretations.HasLaminates) Then
            Dim celData As CelFile
            Try
                celData = New CelFile(CelFileFullFileName)
            Catch ex As Exception
                DebugLog.GetInstance().AppendLine("Exception reading .cel file " & ex.ToString(), DebugLog.LogLevel.Error)
                mayHaveMissedClosedNodes = True
                Exit Sub
            End Try
            Dim cvgData As New CvgFile(CvgFileFullFileName)
            If cvgData.ReadError Then
                mayHaveMissedClosedNodes = True
                Exit Sub
            End If
            If cvgData.Records.Count = 0 Then
                mayHaveMissedClosedNodes = True
                Exit Sub
            End If
            Dim finalRecord As CvgFile.CvgRecord
            ' Steady thermal analysis uses the first convergence record; every other type uses the
            ' last.
            If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Then
                finalRecord = cvgData.Records(0)
            Else
                finalRecord = cvgData.Records(cvgData.Records.Count - 1)
            End If

            ' For example, step 1, increment 3, attempt 1 and iteration 5 give
            ' "contactelements_st1_in3_at1_it5".
            Dim elset As String = "contactelements_st" & finalRecord.StepNumber & "_in" & finalRecord.IncNumber & "_at" & finalRecord.AttNumber & "_it" & finalRecord.IterNumber
            Dim ctE As List(Of Integer()) = celData.GetElset(elset)

            ' A set size that differs from the count in the record means the contact output is
            ' incomplete.
            If ctE.Count <> finalRecord.NumContactElements Then
                mayHaveMissedClosedNodes = True
                Exit Sub
            End If
            If ctE.Count = 0 Then
                Exit Sub
            End If

            ' Node ids are rewritten in place into solution ids. An id that does not map becomes 0
            ' and sets the missed flag.
            For Each element As Integer() In ctE
                For n = 0 To element.GetUpperBound(0)
                    Dim nId As Integer = reinterpretations.FrdToSolutionNodeId(element(n))
                    If nId = 0 Then
                        mayHaveMissedClosedNodes = True
                    End If
                    element(n) = nId
                Next n
            Next element

            'Find all elements attached to these nodes
            Dim htElemNumbers As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
            For Each element As Integer() In ctE
                For n = 0 To element.GetUpperBound(0)
                    Dim nodeId As Integer = element(n)
                    If nodeId <> 0 Then
                        For Each elementId As Integer In model.Mesh.ElementsConnectedToNode(nodeId)
                            htElemNumbers(elementId) = 0
                        Next elementId
                    End If
                Next n
            Next element

            ' Maps each corner-node pair to its midside node, but only for elements touching
            ' contact nodes, which keeps the map small.
            Dim htMidSides As Dictionary(Of NodePair, Integer) = New Dictionary(Of NodePair, Integer)
            For Each elementId As Integer In htElemNumbers.Keys
                Dim element As ElementWrapper = model.Element(elementId)
                For localNode As Integer = 1 To element.Etype
                    Dim cn1 As Integer, cn2 As Integer
                    If element.CornerNodesOfMidsideNode(localNode, cn1, cn2) Then
                        Dim node1 As Integer = element(cn1)
                        Dim node2 As Integer = element(cn2)
                        Dim midNode As Integer = element(localNode)
                        htMidSides(New NodePair(node1, node2)) = midNode
                    End If
                Next localNode
            Next elementId

            Dim htContactNodes As New Dictionary(Of Integer, Integer)
            For Each element As Integer() In ctE
                For n = 0 To element.GetUpperBound(0)
                    htContactNodes(element(n)) = 0
                Next n

                ' A 6-node contact element is read as two triangles and an 8-node one as two
                ' quads, and each edge is looked up for a midside node.
                Dim countNodeElementActually As Integer = element.Length()
                Dim faceNodeNumbers As NodePair() = {}
                ' Six nodes form two triangles and eight nodes two quads; each edge is checked for
                ' a midside node. Other counts check none.
                Select Case countNodeElementActually
                    Case 6
                        faceNodeNumbers = {New NodePair(element(0), element(1)),
                                        New NodePair(element(1), element(2)),
                                        New NodePair(element(2), element(0)),
                                        New NodePair(element(3), element(4)),
                                        New NodePair(element(4), element(5)),
                                        New NodePair(element(5), element(3))}
                    Case 8
                        faceNodeNumbers = {New NodePair(element(0), element(1)),
                                        New NodePair(element(1), element(2)),
                                        New NodePair(element(2), element(3)),
                                        New NodePair(element(3), element(0)),
                                        New NodePair(element(4), element(5)),
                                        New NodePair(element(5), element(6)),
                                        New NodePair(element(6), element(7)),
                                        New NodePair(element(7), element(4))}
                End Select

                For Each face As NodePair In faceNodeNumbers
                    'Find midside nodes on the face
                    Dim mid As Integer
                    If htMidSides.TryGetValue(face, mid) Then
                        htContactNodes.Item(mid) = 0
                    End If
                Next face
            Next element

            ' Closed states are set only when the final state alone is wanted or there is no time
            ' history. Otherwise the missed flag is set and no node is marked closed.
            If onlyUseFinalTimeStep Or model.TimeSteps.Count = 0 Then
                For Each nodeId As Integer In htContactNodes.Keys
                    solutionContactStates.SetState(nodeId, NodeContactState.OpenClosedType.Closed)
                Next nodeId
            Else
                mayHaveMissedClosedNodes = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies each state the converter recorded for a model node onto every solution node it maps
    ''' to. A model node with no mapping sets the missed flag.
    ''' </summary>
    Private Sub GetCEContactStates(model As ModelData, reinterpretations As CcxReinterpretations, solutionContactStates As NodeContactState, ByRef mayHaveMissedClosedNodes As Boolean)
        For Each modelNodeID As Integer In reinterpretations.ContactStates.NodeIds()
            Dim mappedAtLeastOnce = False
            For Each solutionNodeID In reinterpretations.ModelToSolutionNodeIds(modelNodeID)
                mappedAtLeastOnce = True
                Dim state As NodeContactState.OpenClosedType? = reinterpretations.ContactStates.GetState(modelNodeID)
                solutionContactStates.SetState(solutionNodeID, state)
            Next solutionNodeID
            If Not mappedAtLeastOnce Then
                mayHaveMissedClosedNodes = True
            End If
        Next modelNodeID
    End Sub

    ''' <summary>
    ''' Replaces each original node id with all solution ids it maps to. An id may expand to several
    ''' nodes or vanish.
    ''' </summary>
    Private Sub ImportNodeSelection(selection As NodeSelection)
        Dim previous As New List(Of Integer)(selection)
        selection.Clear()
        For Each originalNodeId In previous
            For Each modifiedNodeId In Me.Reinterpretations.ModelToSolutionNodeIds(originalNodeId)
                selection.Add(modifiedNodeId)
            Next modifiedNodeId
        Next originalNodeId
    End Sub

    Private Sub ImportFaceSelection(selection As FaceSelection, originalModel As ModelData, importedModel As ModelData)
        ' Loops over a copy because the selection's faces are changed inside the loop. Only
        ' elements that are now volumes in the result are remapped; others keep their faces.
        For Each faceOrdered As AFace In New List(Of AFace)(selection.FacesOrdered)
            Dim element As ElementWrapper = originalModel.Element(faceOrdered.ElemID)

            If element.Shape = ShapeType.QUAD4 Or element.Shape = ShapeType.QUAD8 Or element.Shape = ShapeType.TRI3 Or element.Shape = ShapeType.TRI6 Then
                If importedModel.Element(faceOrdered.ElemID).IsVolume Then
                    Dim abaqusFaceNumber As Integer
                    ' Shell faces 1 to 6 are renumbered for the volume element. For example, face
                    ' 5 becomes face 2 and face 6 becomes face 1. Any other face id throws.
                    Select Case faceOrdered.FaceID
                        Case 1
                            abaqusFaceNumber = 3
                        Case 2
                            abaqusFaceNumber = 4
                        Case 3
                            abaqusFaceNumber = 5
                        Case 4
                            abaqusFaceNumber = 6
                        Case 5
                            abaqusFaceNumber = 2
                        Case 6
                            abaqusFaceNumber = 1
                        Case Else
                            Throw New Exception("E097235")
                    End Select
                    selection.ContainsFace(faceOrdered) = False
                    selection.ContainsFace(New AFace(faceOrdered.ElemID, abaqusFaceNumber)) = True
                End If
            End If

            If element.Shape = ShapeType.LINE2 Or element.Shape = ShapeType.LINE3 Then
                If importedModel.Element(faceOrdered.ElemID).IsVolume Then
                    Dim unifiedFaceNumber As Integer
                    Select Case faceOrdered.FaceID
                        ' For a line that became a volume, face 1 is replaced by faces 1, 2, 3 and
                        ' 5, face 2 by face 6, and face 3 by face 4.
                        Case 1 'axial start
                            unifiedFaceNumber = 0
                        Case 2 'axial end
                            unifiedFaceNumber = 6
                        Case 3 'transverse
                            unifiedFaceNumber = 4
                        Case Else
                            Throw New Exception("E097235")
                    End Select
                    selection.ContainsFace(faceOrdered) = False
                    If unifiedFaceNumber = 0 Then
                        selection.ContainsFace(New AFace(faceOrdered.ElemID, 1)) = True
                        selection.ContainsFace(New AFace(faceOrdered.ElemID, 2)) = True
                        selection.ContainsFace(New AFace(faceOrdered.ElemID, 3)) = True
                        selection.ContainsFace(New AFace(faceOrdered.ElemID, 5)) = True
                    Else
                        selection.ContainsFace(New AFace(faceOrdered.ElemID, unifiedFaceNumber)) = True
                    End If
                End If
            End If

        Next faceOrdered
    End Sub

    ''' <summary>
    ''' Handles both standard output and standard error on the process's reader threads. Setting the
    ''' culture keeps number parsing independent of the user's locale.
    ''' </summary>
    Private Sub OutputReceived(sender As Object, e As DataReceivedEventArgs) Handles SolverProcess.OutputDataReceived, SolverProcess.ErrorDataReceived
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        AppendMessage(e.Data & vbCrLf)
    End Sub

    ''' <summary>
    ''' Sends text to the form directly in synchronous mode, or marshalled through Invoke otherwise.
    ''' A form that has become unavailable is ignored. It then parses progress values and refreshes
    ''' the progress message.
    ''' </summary>
    Private Sub AppendMessage(newText As String)
        Try
            Dim form0 As FrmExternalSolver = Me.DetailsForm
            If form0 IsNot Nothing Then
                If Synchronous Then
                    form0.AppendTextNoGui(newText)
                Else
                    form0.Invoke(New DelegateStringSub(AddressOf form0.AppendText), {newText})
                End If
            End If
        Catch ex As InvalidOperationException
            'Form not available; not running in GUI?
        End Try

        If newText.Contains("actual total time=") Then
            ' Everything after the first "=" is parsed; for example "actual total time=0.5" gives
            ' 0.5.
            Dim index As Integer = newText.IndexOf("="c) + 1
            If index <= newText.Length - 1 Then
                TimeValue = CommonUtilities.ValDbl(newText.Substring(index, newText.Length - index))
            End If
        End If
        If newText.Contains("iteration ") Then
            ' Everything after the first "n" is passed to ValInt. For a line "iteration 7" that
            ' "n" ends the word, leaving " 7" and the line break.
            Dim index As Integer = newText.IndexOf("n"c) + 1
            IterationNumber = CommonUtilities.ValInt(newText.Substring(index, newText.Length - index))
        End If
        ShowProgress()
    End Sub

    ''' <summary>
    ''' Builds up to three lines: time or increment, iteration, and an optional extra message.
    ''' Without time, the value is a fraction shown as a percentage, so 0.25 becomes "Increment
    ''' 25%". The label is updated through Invoke only in asynchronous mode.
    ''' </summary>
    Private Sub ShowProgress(Optional additionalMessage As String = "")
        Dim timePart As String
        If TimeValue > 0 Then
            If HasTime Then
                timePart = "Time " & (New UnitClass(QuantityType.Time)).MakeString(TimeValue, CommonCode.CompactNumberFormat)
            Else
                timePart = "Increment " & (TimeValue * 100).ToString(CommonCode.CompactNumberFormat) & "%"
            End If
        End If
        Dim iterationPart As String
        If IterationNumber > 0 Then
            iterationPart = "Iteration " & IterationNumber.ToString(CommonCode.CompactNumberFormat)
        End If
        Dim combinedMessage As String
        If Not String.IsNullOrEmpty(timePart) Then
            combinedMessage &= timePart & vbCr & vbLf
        End If
        If Not String.IsNullOrEmpty(iterationPart) Then
            combinedMessage &= iterationPart & vbCr & vbLf
        End If
        If Not String.IsNullOrEmpty(additionalMessage) Then
            combinedMessage &= additionalMessage
        End If
        If Not Synchronous Then
            UIControl.Invoke(New DelegateShowMessage(AddressOf ShowMessage), combinedMessage)
        End If
    End Sub

    ''' <summary>
    ''' Shows the details form without waiting for it to close. Once no solve is running, its owner
    ''' is cleared before it is brought to the front.
    ''' </summary>
    Public Sub ShowDetailsForm()
        If DetailsForm IsNot Nothing Then
            CommonCode.UIState.ShowForm(DetailsForm, False, Nothing)
            If Not Running Then
                DetailsForm.Owner = Nothing
            End If
            DetailsForm.BringToFront()
        End If
    End Sub
#End Region

End Class
