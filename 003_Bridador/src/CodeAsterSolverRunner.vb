' Runs the external code_aster solver on the active configuration and loads its result file back
' into the model. Start writes the study files and launches the solver with redirected output; it
' then either blocks until the solver exits or returns and lets the Exited event call FinishSolve.
' Each output line goes to the details form and is scanned for a progress time. FinishSolve and
' StopAndClose compete for the process through a lock and a taken flag, so only one of them
' disposes it, and the Cancelled flag suppresses any later UI updates. When the run ends,
' LoadSolution reads displacements, forces, stresses and reactions per time step, warns if the
' last step falls short of the full load or time period, then stores the solution and runs the
' save-on-solve outputs.
Imports System.IO
Imports System.Text.RegularExpressions

Class CodeAsterSolverRunner

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on SolverProcess_Exited and OutputReceived attach
    ''' to whatever process is assigned here; it is set to Nothing once FinishSolve or StopAndClose
    ''' takes it.
    ''' </summary>
    WithEvents SolverProcess As Process
    Private ReadOnly ProcessLock As New Object 'Lock object for thread safety.
    ''' <summary>
    ''' Set by whichever of FinishSolve or StopAndClose reaches the lock first; the other then sees
    ''' it set and leaves the process alone, so the process is disposed at most once.
    ''' </summary>
    Private ProcessTaken As Boolean = False
    ''' <summary>
    ''' Once set by StopAndClose it stays set, and FinishSolve, ShowProgress and the marshalled UI
    ''' callbacks all check it before touching the UI.
    ''' </summary>
    Private Cancelled As Boolean = False

    Private Synchronous As Boolean 'when true, the whole GUI waits during calculation
    Private Running As Boolean 'get value using IsRunning
    Public ReadOnly Property IsRunning As Boolean
        Get
            Return Running
        End Get
    End Property

    Private WorkingDirectory As String, FileBaseName As String
    Private CommFileName As String, ExportFileName As String, MessFileName As String
    Private ResultFileName As String

    Private UIControl As SplitContainer
    Private MessagesLabel As Label, DetailsForm As FrmExternalSolver
    Private SolverPath As String
    Private SolvingModel As ModelData
    Public ConfigurationBeingSolved As ConfigurationClass
    Private CancelButton As Button
    Private SolutionObjects As SolutionObjectCollection
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)
    Private ConfNameBeingSolved As String

    Public Delegate Sub DelegateShowMessage(ByVal message As String) 'have a similar delegate for same signature in undo class
    Public Delegate Sub DelegateSetBackgroundColor(ByVal newColor As Color) 'have a similar delegate for same signature in undo class
    Private UserPathify As DelegateStringToString

    Public Shared CloseButtonText As String = "Close" 'other class uses this

    ''' <summary>
    ''' Matches a solver progress line of the form "label: d.dddddddddddde±N", optionally followed
    ''' by " - label: integer", and captures the number. For example, "Instant: 5.000000000000e-01"
    ''' captures 5.000000000000e-01, which is 0.5.
    ''' </summary>
    Private Shared ReadOnly TimeLine As New Regex("^[^:]+:\s+([0-9]\.[0-9]{12}[eE][+-][0-9]+)(\s+-\s[^:]+:\s*[0-9]+)?\s*$")

    ''' <summary>
    ''' All file names derive from the .comm path. For example, working directory "work" and base
    ''' name "model" give work\model.comm, work\model.export, work\model.mess and work\model.rmed.
    ''' </summary>
    Public Sub New(ByVal UIsplitContainer As SplitContainer, ByVal messagesLabel As Label, ByVal cancelButton As Button, ByVal cancelHandler As EventHandler, ByVal fileBaseName As String, ByVal workingDirectory As String, ByVal synchronous As Boolean)
        Me.UIControl = UIsplitContainer
        Me.MessagesLabel = messagesLabel
        Me.CancelButton = cancelButton
        Me.CancelButton.Text = "Cancel"

        Me.SolverPath = My.Settings.CodeAsterSolverPath()

        Me.Synchronous = synchronous
        Me.WorkingDirectory = workingDirectory
        Me.FileBaseName = fileBaseName
        Me.CommFileName = Path.Combine(workingDirectory, fileBaseName + ".comm")
        'the .export file does not have the model name. If there are multiple models in one folder, multiple .export files exist.
        Me.ExportFileName = Path.ChangeExtension(Me.CommFileName, ".export")
        Me.MessFileName = Path.ChangeExtension(Me.CommFileName, ".mess")
        Me.ResultFileName = Path.ChangeExtension(Me.CommFileName, ".rmed")

        ' The details form collects solver output and errors; its Cancel button is wired to the
        ' caller's handler, so cancelling from the form goes through the same path as the main
        ' Cancel button.
        Me.DetailsForm = New FrmExternalSolver(SolverType.CodeAster, WorkingDirectory, CommFileName, Nothing, Nothing, Nothing)
        AddHandler Me.DetailsForm.cmdCancelSolve.Click, cancelHandler
        ' Reading Handle forces the form's window handle to be created, so form.Invoke in
        ' AppendMessage can marshal output to it even before the form has been shown.
        Dim TempHandle As IntPtr = Me.DetailsForm.Handle
    End Sub

    Private Sub ShowMessage(ByVal message As String)
        Me.MessagesLabel.Text = message
    End Sub

    Private Sub SetBackgroundColor(ByVal newColor As Color)
        Me.UIControl.Panel2.BackColor = newColor 'colored area behind .text on the screen
        Me.UIControl.Panel2.Update()
    End Sub

    Private Sub ClearMessage()
        Me.MessagesLabel.Text = ""
    End Sub

    Public Sub Start()
        ' A second Start while the solver is running is ignored.
        If Me.Running Then Return

        'Ensures configurations have been saved properly
        CommonCode.Project.Configurations.ResetDeepCopy(True)

        Me.SolvingModel = New ModelData(CommonCode.Project.ModelerModel, False, False)
        Me.SolutionObjects = CommonCode.Project.SolutionObjects.DeepCopy()
        Me.UserPathify = CommonCode.Project.UserPathify()

        Dim CanSolveText As String
        ' The license check is based on the node count; when it fails, the reason text it returns
        ' is shown and nothing is written or launched.
        If Not (New ALicense()).SaveSolveOrScriptAllowed(Me.SolvingModel.NumNodes, CanSolveText) Then
            MsgBox("Cannot solve. " & vbNewLine & CanSolveText)
            Exit Sub
        End If

        CommonUtilities.Autosave()

        Me.ConfigurationBeingSolved = CommonCode.Project.Configurations.ActiveConfiguration
        Me.ConfNameBeingSolved = Me.ConfigurationBeingSolved.Name
        ' Clears the previous solution before the run, so a failed or cancelled solve does not
        ' leave old results displayed as if current.
        Me.ConfigurationBeingSolved.SolutionModel.ClearSolution()

        ' Save-on-solve targets are gathered now from the unsuppressed items, so later edits
        ' during the run do not change where LoadSolution saves.
        Me.SolutionSavers = New List(Of SaveSolutionAfterSolve)
        For Each saveOnSolve In Me.SolvingModel.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
            Me.SolutionSavers.Add(New SaveSolutionAfterSolve(CommonCode.Project, saveOnSolve.Path))
        Next

        Dim WriteError As Boolean = False

        Me.ClearMessage()
        Me.SetBackgroundColor(CommonCode.SolverRunningColor)
        Me.UIControl.Panel2Collapsed = False
        Try
            My.Computer.FileSystem.CreateDirectory(Me.WorkingDirectory)
            ' Old input and output files are removed so LoadSolution, which reads the .rmed file
            ' only if it exists, cannot pick up results left by an earlier run; a missing file is
            ' the normal case and is ignored.
            For Each OldName As String In {Me.CommFileName, Me.ExportFileName, Path.ChangeExtension(Me.CommFileName, ".med"), Me.MessFileName, Me.ResultFileName}
                Try
                    My.Computer.FileSystem.DeleteFile(OldName)
                Catch FileNotFound As FileNotFoundException 'expected
                End Try
            Next
            CodeAsterStudyFiles.Write(Me.SolvingModel, Me.SolutionObjects, Me.CommFileName)
        Catch ex As Exception
            Dim ExcHelp As String = ""
            ' An access error with the same-folder setting enabled gets an extra hint that points
            ' the user to the managed working directory option.
            If TypeOf ex Is UnauthorizedAccessException AndAlso My.Settings.CodeAsterSameFolder Then
                ExcHelp = vbTab & "Set Tools -> Options -> Code_aster -> Working directory -> Managed automatically." & vbNewLine
            End If
            Me.DetailsForm.AppendError("Error writing code_aster files. " & ex.Message + vbNewLine + ExcHelp)
            WriteError = True
        End Try

        If Me.DetailsForm.HasErrorOrWarningMessages Then Me.ShowDetailsForm()

        ' On a write failure the solver is never launched and Running stays False; the Cancel
        ' button becomes Close so the user can dismiss the panel.
        If WriteError Then
            Me.ShowMessage("Error writing input files")
            Me.SetBackgroundColor(CommonCode.SolverFailColor)
            Me.CancelButton.Text = CloseButtonText
            Me.DetailsForm.SolveFinished()
            Exit Sub
        End If

        Try
            Me.SolverProcess = New Process()
            Me.SolverProcess.StartInfo.FileName = Me.SolverPath
            Me.SolverProcess.StartInfo.WorkingDirectory = Me.WorkingDirectory
            Me.SolverProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' The solver's only argument is the quoted .export path, so paths containing spaces
            ' survive.
            Me.SolverProcess.StartInfo.Arguments = """" & Me.ExportFileName & """"
            Me.SolverProcess.StartInfo.UseShellExecute = False
            Me.SolverProcess.StartInfo.CreateNoWindow = True 'Hides window
            Me.SolverProcess.StartInfo.RedirectStandardOutput = True
            Me.SolverProcess.StartInfo.RedirectStandardError = True
            ' Standard input is redirected only in asynchronous mode, and the Exited event is
            ' raised only in that mode, because in synchronous mode WaitForExit below is followed
            ' by a direct call to FinishSolve.
            Me.SolverProcess.StartInfo.RedirectStandardInput = Not Me.Synchronous
            Dim utf8WithoutBom As New Text.UTF8Encoding(False)
            Me.SolverProcess.StartInfo.StandardOutputEncoding = utf8WithoutBom
            Me.SolverProcess.StartInfo.StandardErrorEncoding = utf8WithoutBom
            ' Output is read as UTF-8 without a BOM, and the solver's Python side is told to write
            ' UTF-8, so non-ASCII text in messages arrives intact.
            Me.SolverProcess.StartInfo.EnvironmentVariables("PYTHONIOENCODING") = "utf-8"
            Me.SolverProcess.EnableRaisingEvents = Not Me.Synchronous

            Me.SolverProcess.Start()
            ' Asynchronous reads start only after Start; each line raises OutputReceived on a
            ' worker thread in both modes.
            Me.SolverProcess.BeginOutputReadLine()
            Me.SolverProcess.BeginErrorReadLine()
            Me.Running = True
            If Me.Synchronous Then
                ' Blocks the calling thread, which is the UI thread when started from the GUI,
                ' until the solver exits.
                Me.SolverProcess.WaitForExit()
                Me.FinishSolve()
            Else
                Me.ShowMessage("code_aster running")
            End If

        Catch e As Exception When TypeOf e Is InvalidOperationException Or TypeOf e Is ComponentModel.Win32Exception 'If the solver doesn't start
            If Me.SolverPath.Trim() = "" Then
                Me.ShowMessage("run_aster.bat not specified. Set it in Tools -> Options -> Code_aster.")
            Else
                Me.ShowMessage("Cannot run """ & Me.SolverPath & """")
            End If
            Me.SetBackgroundColor(CommonCode.SolverFailColor)
            If Not (Me.SolverProcess Is Nothing) Then
                Me.SolverProcess.Dispose()
                Me.SolverProcess = Nothing
            End If
            Me.Running = False
        End Try
    End Sub

    ''' <summary>
    ''' Reached only in asynchronous mode, on a worker thread; the Synchronous test keeps
    ''' FinishSolve from running twice if events were somehow raised.
    ''' </summary>
    Private Sub SolverProcess_Exited(ByVal sender As Object, ByVal e As EventArgs) Handles SolverProcess.Exited
        If Not Me.Synchronous Then
            Me.FinishSolve()
        End If
    End Sub

    ''' <summary>
    ''' Takes the process under the lock unless StopAndClose already has it. If the run was
    ''' cancelled, nothing further happens. Otherwise the exit code and any error on the details
    ''' form choose a fail or success message and color, and the solution is loaded, directly in
    ''' synchronous mode or by Invoke onto the UI thread otherwise.
    ''' </summary>
    Private Sub FinishSolve()
        Dim proc As Process = Nothing
        'Safely try to get the solver process
        SyncLock (Me.ProcessLock)
            If Not Me.ProcessTaken Then
                proc = Me.SolverProcess
            End If
            Me.ProcessTaken = True
        End SyncLock
        'If it was merely cancelled we do not want to finish the solve as we would want to kill the solver process
        If Not Me.Cancelled Then
            Dim exitCode As Integer = 0
            If Not proc Is Nothing Then
                ' The Exited event can come before all redirected output has been delivered, and
                ' waiting again here lets the remaining lines reach the details form before its
                ' error state is checked.
                proc.WaitForExit()
                exitCode = proc.ExitCode
                Me.SolverProcess = Nothing
                proc.Dispose()
            End If

            Dim message As String, color As Color
            ' An exit code of 0 with an error logged on the details form still counts as a
            ' failure, as does a non-zero exit code with no logged error.
            If Not Me.DetailsForm Is Nothing AndAlso
                    Me.DetailsForm.HasError OrElse exitCode <> 0 Then
                message = "code_aster reported an error."
                color = CommonCode.SolverFailColor
            Else
                message = "code_aster finished."
                color = CommonCode.SolverSucceedColor
            End If

            If Me.Synchronous Then
                Me.ShowMessage(message)
                Me.SetBackgroundColor(color)
                Me.LoadSolution()
                Me.CancelButton.Text = CloseButtonText
                If Not Me.DetailsForm Is Nothing Then
                    Me.DetailsForm.SolveFinished()
                End If
            Else
                If Not Me.Cancelled Then
                    Try
                        ' Invoke runs the block on the UI thread and waits for it. Cancelled is
                        ' checked again inside because StopAndClose may have run between the outer
                        ' check and the marshalled call.
                        Me.UIControl.Invoke(Sub()
                                                If Not Me.Cancelled Then
                                                    Me.ShowMessage(message)
                                                    Me.SetBackgroundColor(color)
                                                    Me.LoadSolution()
                                                    Me.CancelButton.Text = CloseButtonText
                                                    If Not Me.DetailsForm Is Nothing Then
                                                        Me.DetailsForm.SolveFinished()
                                                    End If
                                                End If
                                            End Sub)
                    Catch e As InvalidOperationException When Me.Cancelled 'catch Cancel happening during Invoke
                    End Try
                End If
            End If
            Me.Running = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The undo point is saved before the solved model replaces the
    ''' configuration's model, so the solve can be undone. Result read errors of the listed kinds
    ''' are shown as a message rather than thrown. After the model is stored, save-on-solve outputs
    ''' and the savers captured in Start write files, and the views are refreshed.
    ''' </summary>
    Private Sub LoadSolution()
        CommonCode.WaitForSlowThread(AddressOf ShowMessage)
        CommonCode.Project.SaveForUndo()

        ' When the solver failed before writing results, no .rmed file exists; the model is still
        ' stored so its solver messages and warnings remain available.
        If IO.File.Exists(Me.ResultFileName) Then
            Try
                Me.ReadResults()
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is UnauthorizedAccessException
                ShowMessage("Error reading code_aster results. " & ex.Message)
                SetBackgroundColor(CommonCode.SolverFailColor)
            End Try
        End If

        Me.StoreSolverMessages(Me.SolvingModel, SolutionObjects)

        ' Installs the solved model into the configuration captured at Start, even if another
        ' configuration has since become active.
        CommonCode.Project(ConfigurationBeingSolved, True) = Me.SolvingModel
        Me.SolvingModel.SetDefaultDeformAmplitude(True)
        Me.SolutionObjects.DoSaveOnSolve(Me.UserPathify, ConfigurationBeingSolved.SolutionModel, AddressOf ShowMessage, ConfNameBeingSolved)

        For Each saver In Me.SolutionSavers
            saver.LinkNewSolution(Me.ConfigurationBeingSolved.SolutionModel, Me.ConfNameBeingSolved)
            saver.SaveToFile(Sub(value As String) ShowMessage(value))
        Next

        frmMain.RemoveTextBoxOverlay()

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Each reader reports every time step it finds through CreateTime, which records the step's
    ''' time and keeps the highest step number with its time. After all readers, that last step's
    ''' variables become the current field. A warning is added if the last step fell short of the
    ''' full load factor or the time period.
    ''' </summary>
    Private Sub ReadResults()
        'There is no way to learn element sizes from the results. It is unused by the current displayed results.
        Me.SolvingModel.SetMaxElementNodes()

        'get last time step where any results were obtained,
        'in case later ones failed to finish
        Dim lastStepNumber As Integer = 0 - 1
        Dim lastStepTime As Double = 0
        Dim CreateTime = Sub(stepNumber As Integer, time As Double)
                             Me.SolvingModel.TimeSteps.NativeTimeValue(stepNumber) = time
                             If (stepNumber > lastStepNumber) Then
                                 lastStepNumber = stepNumber
                                 lastStepTime = time
                             End If
                         End Sub
        Me.ReadDisplacementAndRotation(CreateTime)
        Me.ReadBeamForces(CreateTime)
        Me.ReadTrussForces(CreateTime)
        Me.ReadShellForces(CreateTime)
        Me.ReadShellStresses(CreateTime)
        Me.ReadReactions(CreateTime)
        If lastStepNumber >= 0 Then
            If Not Me.SolvingModel.TimeStepSettings.HasTimePeriod() Then
                Me.SolvingModel.InstallSimpleFieldVariables(Me.SolvingModel.TimeSteps.FieldVariables(lastStepNumber))
                ' Without a time period the time value is the load fraction. For example, a last
                ' step at time 0.8 gives "only reached 80% of the loads". The 0.999999 factor
                ' tolerates rounding in a completed run.
                If lastStepTime < 0.999999 Then
                    Me.SolvingModel.SolutionWarnings.Add("Solve incomplete. code_aster only reached " & (100 * lastStepTime).ToString("G4") & "% of the loads. Solution may be incorrect.")
                End If
            Else
                Dim finalTime = Me.SolvingModel.TimeStepSettings.TimePeriod()
                ' With a time period the last time is compared to that period. For example, with a
                ' period of 10 and a last time of 7.5, the warning reports stopping at 7.5.
                If lastStepTime < 0.999999 * finalTime Then
                    Me.SolvingModel.SolutionWarnings.Add("Solve incomplete. code_aster stopped at time " + lastStepTime.ToString("G6") + " before the end of the time period (" + finalTime.ToString("G6") + "). Solution may be incorrect.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Components are read in groups of three: a group is stored only if all three of its
    ''' components are in the step, so a file with translations but no rotations still fills the
    ''' displacements. Node ids outside 1..NumNodes, such as extra gap nodes, are skipped.
    ''' </summary>
    Private Sub ReadDisplacementAndRotation(ByVal noteStep As Action(Of Integer, Double))
        Dim steps = MedResultFile.ReadNodalField(Me.ResultFileName, "DEPL")
        Dim groups = New List(Of Tuple(Of String(), FieldVariableType()))({
            Tuple.Create(New String() {"DX", "DY", "DZ"}, New FieldVariableType() {FieldVariableType.DisplacementX, FieldVariableType.DisplacementY, FieldVariableType.DisplacementZ}),
            Tuple.Create(New String() {"DRX", "DRY", "DRZ"}, New FieldVariableType() {FieldVariableType.RotationX, FieldVariableType.RotationY, FieldVariableType.RotationZ})
        })
        For Each timeStep In steps
            noteStep(timeStep.StepNumber, timeStep.Time)
            Dim solUnit As SolutionVariableCollection = Me.SolvingModel.TimeSteps.FieldVariables(timeStep.StepNumber)
            For Each group In groups
                Dim indexes = group.Item1.Select(Function(name) timeStep.ComponentIndex(name)).ToArray()
                If Not indexes.Contains(-1) Then
                    For i = 0 To timeStep.NodePositions.Length - 1
                        Dim nodeId = timeStep.NodePositions(i)
                        If nodeId >= 1 AndAlso nodeId <= Me.SolvingModel.NumNodes Then
                            For direction = 0 To 2
                                solUnit.NodeValue(group.Item2(direction), nodeId) = timeStep.Value(indexes(direction), i)
                            Next
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reactions are zeroed for every model node before filling, so nodes that the file does not
    ''' list show 0 rather than a value left from another step. Reaction forces on extra gap nodes
    ''' are then added to a real node of their gap element.
    ''' </summary>
    Private Sub ReadReactions(ByVal noteStep As Action(Of Integer, Double))
        Dim steps = MedResultFile.ReadNodalField(Me.ResultFileName, "REAC_NODA")
        If steps.Count = 0 Then Return

        'To move from gap additional nodes to the first nodes
        Dim gapExtraNodeIdToFirstIds As Dictionary(Of Integer, Integer) =
            New Dictionary(Of Integer, Integer)
        Dim gapElIds As List(Of Integer) = CodeAsterStudyFiles.GapElementIds(Me.SolvingModel)
        ' Extra gap nodes are numbered after the model's nodes, in gap element order. For example,
        ' with 100 nodes and gap elements 7 and 12, node 101 maps to node 2 of element 7 and node
        ' 102 maps to node 2 of element 12.
        For i As Integer = 0 To gapElIds.Count - 1
            'extra nodes are not noted in SolvingModel yet
            gapExtraNodeIdToFirstIds.Add(Me.SolvingModel.NumNodes + 1 + i, Me.SolvingModel.Element(gapElIds(i))(2))
        Next

        Dim groups As New List(Of Tuple(Of String(), FieldVariableType()))({
            Tuple.Create(New String() {"DX", "DY", "DZ"}, New FieldVariableType() {FieldVariableType.ReactionForceX, FieldVariableType.ReactionForceY, FieldVariableType.ReactionForceZ}),
            Tuple.Create(New String() {"DRX", "DRY", "DRZ"}, New FieldVariableType() {FieldVariableType.ReactionMomentX, FieldVariableType.ReactionMomentY, FieldVariableType.ReactionMomentZ})
        })
        For Each timeStep In steps
            noteStep(timeStep.StepNumber, timeStep.Time)
            Dim solUnit As SolutionVariableCollection = Me.SolvingModel.TimeSteps.FieldVariables(timeStep.StepNumber)
            For Each group In groups
                Dim indexes = group.Item1.Select(Function(name) timeStep.ComponentIndex(name)).ToArray()
                If Not indexes.Contains(-1) Then
                    For nodeId = 1 To Me.SolvingModel.NumNodes
                        For direction = 0 To 2
                            solUnit.NodeValue(group.Item2(direction), nodeId) = 0
                        Next
                    Next
                    For i = 0 To timeStep.NodePositions.Length - 1
                        Dim nodeId = timeStep.NodePositions(i)
                        If nodeId >= 1 AndAlso nodeId <= Me.SolvingModel.NumNodes Then
                            For direction = 0 To 2
                                solUnit.NodeValue(group.Item2(direction), nodeId) = timeStep.Value(indexes(direction), i)
                            Next
                        End If
                    Next
                    ' Only the force group gets the gap-node contribution; reaction moments on
                    ' extra gap nodes are dropped.
                    If group.Item2(0) = FieldVariableType.ReactionForceX Then
                        For i = 0 To timeStep.NodePositions.Length - 1
                            Dim firstId As Integer
                            If gapExtraNodeIdToFirstIds.TryGetValue(timeStep.NodePositions(i), firstId) Then
                                For direction = 0 To 2
                                    solUnit.NodeValue(group.Item2(direction), firstId) += timeStep.Value(indexes(direction), i)
                                Next
                            End If
                        Next
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Step numbers are collected while reading so that TurnBeamForcesToElementAxes rotates exactly
    ''' the steps that received beam forces.
    ''' </summary>
    Private Sub ReadBeamForces(ByVal noteStep As Action(Of Integer, Double))
        Dim vars = New List(Of Tuple(Of String, FieldVariableType))({
            Tuple.Create("N", FieldVariableType.SectionForceU),
            Tuple.Create("VY", FieldVariableType.SectionForceV),
            Tuple.Create("VZ", FieldVariableType.SectionForceW),
            Tuple.Create("MT", FieldVariableType.Torsion),
            Tuple.Create("MFY", FieldVariableType.BendingMomentV),
            Tuple.Create("MFZ", FieldVariableType.BendingMomentW)
            })
        Dim stepNumbers As New List(Of Integer)
        Me.ReadSegmentForces(Sub(stepNumber As Integer, time As Double)
                                 stepNumbers.Add(stepNumber)
                                 noteStep(stepNumber, time)
                             End Sub, "SIEF_ELNO", vars, Function(element As ElementWrapper) element.IsBeam(), "beam")
        Me.TurnBeamForcesToElementAxes(stepNumbers)
    End Sub

    ''' <summary>
    ''' For each beam whose section principal angle is non-zero, the V/W shear forces and bending
    ''' moments at both ends are rotated by that angle in every given step; beams with a zero angle
    ''' are left as read.
    ''' </summary>
    Private Sub TurnBeamForcesToElementAxes(ByVal stepNumbers As List(Of Integer))
        For elId = 1 To Me.SolvingModel.NumElements
            Dim element = Me.SolvingModel.Element(elId)
            If element.IsBeam() Then
                Dim rotation As Double = BeamSection.PrincipalAngleFromV(element.MaterialNeverNone())
                If rotation <> 0 Then
                    For Each stepNumber In stepNumbers
                        Dim fieldVariables As SolutionVariableCollection = Me.SolvingModel.TimeSteps.FieldVariables(stepNumber)
                        For node = 1 To 2
                            fieldVariables.TurnToElementAxesVW(FieldVariableType.SectionForceV, FieldVariableType.SectionForceW, elId, node, rotation)
                            fieldVariables.TurnToElementAxesVW(FieldVariableType.BendingMomentV, FieldVariableType.BendingMomentW, elId, node, rotation)
                        Next
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub ReadTrussForces(ByVal noteStep As Action(Of Integer, Double))
        Dim vars = New List(Of Tuple(Of String, FieldVariableType))({
            Tuple.Create("N", FieldVariableType.SectionForceU)
            })

        'code_aster truss forces do not take into account the truss displacements. It can be comparable to shell forces. Instead we recover them ourselves for now.
        'the truss may have gotten displaced to be a truss element. Then, despite only truss forces can be output, it is also a rod and we should include it too.
        Dim trussOrSpringDisplacementSteps As List(Of MedResultFile.NodalStep) = Nothing
        Dim displacementsByNode As VectorDouble() = Nothing
        Dim displacementsByNodeStep As Integer
        ' Gives each truss or spring force a factor of deformed length over undeformed length. For
        ' example, an undeformed axis (1,0,0) with the end node displaced 0.02 in x relative to
        ' the start gives 1.02 / 1 = 1.02. The displacement steps are read from the file once, on
        ' first use, and the per-node array is rebuilt only when the step number changes.
        Dim reportDefLen As Func(Of Integer, Integer, Double) = Function(stepNumber As Integer, elemId As Integer) As Double
                                                                    If trussOrSpringDisplacementSteps Is Nothing Then _
                                                                            trussOrSpringDisplacementSteps = Me.ReadTrussDisplacementSteps()
                                                                    If displacementsByNode Is Nothing OrElse displacementsByNodeStep <> stepNumber Then
                                                                        displacementsByNode = Me.TranslationsByNode(trussOrSpringDisplacementSteps, stepNumber)
                                                                        displacementsByNodeStep = stepNumber
                                                                    End If
                                                                    Dim el As ElementWrapper = Me.SolvingModel.Element(elemId)
                                                                    Dim xyz1 As VectorDouble = Me.SolvingModel.Mesh.Coordinates(el(2)).Minus(Me.SolvingModel.Mesh.Coordinates(el(1)))
                                                                    Dim xyz2 As VectorDouble = xyz1.Plus(displacementsByNode(el(2)).Minus(displacementsByNode(el(1))))
                                                                    Return xyz2.Magnitude() / xyz1.Magnitude()
                                                                End Function

        ' The filter accepts line elements that are either marked as truss or have a spring
        ' material, matching the two cases described above.
        Me.ReadSegmentForces(noteStep, "SIEF_ELNO_TRUSS", vars,
                             Function(element As ElementWrapper) element.IsLine() AndAlso (element.Truss OrElse element.MaterialNeverNone().MechanicalType = MaterialTypeType.Spring),
                             "truss or spring", reportDefLen)
    End Sub

    ''' <summary>
    ''' Used only by ReadTrussForces, through its lazy length factor.
    ''' </summary>
    Private Function ReadTrussDisplacementSteps() As List(Of MedResultFile.NodalStep)
        'code_aster writes truss displacement in the DEPL field or the DEPL_TRUSS fields.
        'Here we read the DEPL_TRUSS field only if non-empty.
        Dim trussDisp As List(Of MedResultFile.NodalStep) = MedResultFile.ReadNodalField(Me.ResultFileName, "DEPL_TRUSS")
        If trussDisp.Count > 0 Then
            Return trussDisp
        Else
            Return MedResultFile.ReadNodalField(Me.ResultFileName, "DEPL")
        End If
    End Function

    ''' <summary>
    ''' Returns an array indexed directly by node id, 0 to NumNodes, with slot 0 and unlisted nodes
    ''' left as Nothing. A step missing from the file, or a missing translation component, raises an
    ''' IOException, which LoadSolution reports as a read error.
    ''' </summary>
    Private Function TranslationsByNode(ByVal steps As List(Of MedResultFile.NodalStep), ByVal stepNumber As Integer) As VectorDouble()
        Dim nodalStep = steps.Find(Function(item) item.StepNumber = stepNumber)
        If nodalStep Is Nothing Then Throw New System.IO.IOException("code_aster's truss or spring forces at step " & stepNumber & " have no displacement.")
        Dim indexX As Integer = nodalStep.ComponentIndex("DX")
        Dim indexY As Integer = nodalStep.ComponentIndex("DY")
        Dim indexZ As Integer = nodalStep.ComponentIndex("DZ")
        If indexX < 0 OrElse indexY < 0 OrElse indexZ < 0 Then Throw New System.IO.IOException("code_aster's displacement for the truss or spring forces doesn't have all its components.")
        Dim result(Me.SolvingModel.NumNodes) As VectorDouble
        For i = 0 To nodalStep.NodePositions.Length - 1
            Dim nodeId As Integer = nodalStep.NodePositions(i)
            If nodeId >= 1 AndAlso nodeId <= Me.SolvingModel.NumNodes Then result(nodeId) = New VectorDouble(nodalStep.Value(indexX, i), nodalStep.Value(indexY, i), nodalStep.Value(indexZ, i))
        Next
        Return result
    End Function

    Private Sub ReadShellForces(ByVal noteStep As Action(Of Integer, Double))
        Dim vars = New List(Of Tuple(Of String, FieldVariableType))({
            Tuple.Create("NXX", FieldVariableType.ForcePerLengthU),
            Tuple.Create("NYY", FieldVariableType.ForcePerLengthV),
            Tuple.Create("NXY", FieldVariableType.ForcePerLengthUV),
            Tuple.Create("QX", FieldVariableType.ForcePerLengthWU),
            Tuple.Create("QY", FieldVariableType.ForcePerLengthVW),
            Tuple.Create("MXX", FieldVariableType.MomentPerLengthU),
            Tuple.Create("MYY", FieldVariableType.MomentPerLengthV),
            Tuple.Create("MXY", FieldVariableType.MomentPerLengthUV)
        })
        Me.ReadShellField(noteStep, "EFGE_ELNO", vars, "forces")
    End Sub

    ''' <summary>
    ''' Reads stresses at three positions through the shell thickness, -1, 0 and 1, each mapped to
    ''' ply 1 at that position and to field name index 0 to 2. Both the elastic and plastic field
    ''' names are tried, and a field absent from the file adds nothing.
    ''' </summary>
    Private Sub ReadShellStresses(ByVal noteStep As Action(Of Integer, Double))
        For i = -1 To 1
            Dim vars = New List(Of Tuple(Of String, FieldVariableType))({
                Tuple.Create("SIXX", FieldVariableNames.PlyVariable(FieldVariableType.StressUU, 1, i)),
                Tuple.Create("SIYY", FieldVariableNames.PlyVariable(FieldVariableType.StressVV, 1, i)),
                Tuple.Create("SIZZ", FieldVariableNames.PlyVariable(FieldVariableType.StressWW, 1, i)),
                Tuple.Create("SIXY", FieldVariableNames.PlyVariable(FieldVariableType.StressUV, 1, i)),
                Tuple.Create("SIXZ", FieldVariableNames.PlyVariable(FieldVariableType.StressWU, 1, i)),
                Tuple.Create("SIYZ", FieldVariableNames.PlyVariable(FieldVariableType.StressVW, 1, i))
                })
            Me.ReadShellField(noteStep, CodeAsterStudyFiles.ShellStressFieldNames(i + 1), vars, "stresses")
            Me.ReadShellField(noteStep, CodeAsterStudyFiles.PlasticShellStressFieldNames(i + 1), vars, "stresses")
        Next
    End Sub

    ''' <summary>
    ''' Reads each shell cell type separately. Cell positions in the file count, from 1, the model's
    ''' elements of the matching shape in element id order, and only elements that are shells
    ''' receive values. Components missing from a step are skipped.
    ''' </summary>
    Private Sub ReadShellField(ByVal noteStep As Action(Of Integer, Double), ByVal fieldName As String,
                               ByVal componentVariables As List(Of Tuple(Of String, FieldVariableType)), ByVal fieldKind As String)
        ' Each entry pairs a file cell type with the model shape and a map from value point to
        ' element node. For TR7, points 0 to 5 go to nodes 1, 3, 5, 2, 4, 6, so the corner values
        ' listed first land on the odd-numbered model nodes.
        Dim shells As New List(Of Tuple(Of String, ShapeType, Integer()))({
            Tuple.Create("TR7", ShapeType.TRI6, {1, 3, 5, 2, 4, 6}),
            Tuple.Create("QU9", ShapeType.QUAD8, {1, 3, 5, 7, 2, 4, 6, 8})
        })
        For Each shell As Tuple(Of String, ShapeType, Integer()) In shells
            Dim steps As List(Of MedResultFile.ElementNodeStep) = MedResultFile.ReadElementNodeField(Me.ResultFileName, fieldName, shell.Item1)
            If steps.Count = 0 Then Continue For
            Dim nodeOrder As Integer() = shell.Item3
            Dim elemsOfShape As New List(Of Integer)
            For elId = 1 To Me.SolvingModel.NumElements
                If Me.SolvingModel.Element(elId).Shape = shell.Item2 Then elemsOfShape.Add(elId)
            Next
            For Each timeStep In steps
                ' These cell types carry one more point than the mapped model nodes (7 for 6, 9
                ' for 8), and that last point is not stored; any other count means the field
                ' layout is not the expected one and the read is aborted.
                If timeStep.PointsPerCell <> nodeOrder.Length + 1 Then _
                    Throw New System.IO.IOException("code_aster's shell " & fieldKind & " have " &
                                         timeStep.PointsPerCell & " values per " & shell.Item1 &
                                         " cell instead of one at each of its " & (nodeOrder.Length + 1) & " nodes.")
                noteStep(timeStep.StepNumber, timeStep.Time)
                Dim solUnit As SolutionVariableCollection = Me.SolvingModel.TimeSteps.FieldVariables(timeStep.StepNumber)
                For Each group In componentVariables
                    Dim index As Integer = timeStep.ComponentIndex(group.Item1)
                    If index < 0 Then Continue For
                    For i = 0 To timeStep.CellPositions.Length - 1
                        Dim elOfShape = timeStep.CellPositions(i)
                        If elOfShape >= 1 AndAlso elOfShape <= elemsOfShape.Count Then
                            Dim elemId As Integer = elemsOfShape(elOfShape - 1)
                            If Me.SolvingModel.Element(elemId).IsShell Then
                                For iNode = 0 To nodeOrder.Length - 1
                                    solUnit.ElementValue(group.Item2, elemId, nodeOrder(iNode)) = timeStep.Value(index, i, iNode)
                                Next
                            End If
                        End If
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads a per-element-end field on two-node segment cells. Cell positions count, from 1, the
    ''' model's LINE2 elements in element id order; includeElement picks which of them receive
    ''' values. The optional valueFactor scales both end values of an element in a given step.
    ''' </summary>
    Private Sub ReadSegmentForces(ByVal noteStep As Action(Of Integer, Double), ByVal fieldName As String,
                                 ByVal componentVariables As List(Of Tuple(Of String, FieldVariableType)),
                                 ByVal includeElement As Func(Of ElementWrapper, Boolean), ByVal elementKind As String,
                                 Optional ByVal valueFactor As Func(Of Integer, Integer, Double) = Nothing)
        Dim steps As List(Of MedResultFile.ElementNodeStep) = MedResultFile.ReadElementNodeField(Me.ResultFileName, fieldName, "SE2")
        If steps.Count = 0 Then Return
        Dim elemsOfShape As New List(Of Integer)
        For elId = 1 To Me.SolvingModel.NumElements
            If Me.SolvingModel.Element(elId).Shape = ShapeType.LINE2 Then elemsOfShape.Add(elId)
        Next
        For Each timeStep In steps
            ' Exactly one value at each end is expected; any other layout aborts the read with an
            ' IOException, which LoadSolution reports as a read error.
            If timeStep.PointsPerCell <> 2 Then _
                    Throw New System.IO.IOException("code_aster's " & elementKind & " forces have " &
                                                    timeStep.PointsPerCell & " values per " & elementKind & " instead of one at each end.")
            noteStep(timeStep.StepNumber, timeStep.Time)
            Dim solUnit As SolutionVariableCollection = Me.SolvingModel.TimeSteps.FieldVariables(timeStep.StepNumber)
            For Each group In componentVariables
                Dim index As Integer = timeStep.ComponentIndex(group.Item1)
                If index < 0 Then Continue For
                For i = 0 To timeStep.CellPositions.Length - 1
                    Dim elOfShape = timeStep.CellPositions(i)
                    If elOfShape >= 1 AndAlso elOfShape <= elemsOfShape.Count Then
                        Dim elemId As Integer = elemsOfShape(elOfShape - 1)
                        If includeElement(Me.SolvingModel.Element(elemId)) Then
                            Dim factor As Double = 1
                            If Not valueFactor Is Nothing Then factor = valueFactor(timeStep.StepNumber, elemId)
                            For iNode = 1 To 2
                                solUnit.ElementValue(group.Item2, elemId, iNode) = factor * timeStep.Value(index, i, iNode - 1)
                            Next
                        End If
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets Cancelled first so that any FinishSolve, progress or output callback still in flight
    ''' skips the UI. It then takes the process under the lock if FinishSolve has not, ends the
    ''' process tree, and disposes the details form, so later output finds no form to write to.
    ''' </summary>
    Public Sub StopAndClose()
        Me.Cancelled = True 'stops printing messages after this. Value stored in Me.
        Dim proc As Process = Nothing
        SyncLock (Me.ProcessLock)
            If Not Me.ProcessTaken Then proc = Me.SolverProcess
            Me.ProcessTaken = True
        End SyncLock
        If Not proc Is Nothing Then
            Me.SolverProcess = Nothing
            Try
                ' Turning events off keeps the kill below from raising Exited and starting
                ' FinishSolve on this process.
                proc.EnableRaisingEvents = False
                If Not proc.HasExited Then
                    ' taskkill ends the child processes too; Kill is the fallback if the main
                    ' process is still alive afterwards. Errors from a process that has already
                    ' quit are ignored.
                    KillProcessTree(proc.Id)
                    If Not proc.HasExited Then proc.Kill()
                End If
            Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception Or TypeOf ex Is InvalidOperationException
                'Should just mean the process has quit already...
                'NOP
            End Try
            proc.Dispose()
        End If
        If Not Me.DetailsForm Is Nothing Then
            Me.DetailsForm.Dispose()
            Me.DetailsForm = Nothing
        End If
        Threading.Thread.Sleep(100)
        Me.UIControl.Panel2Collapsed = True
        Me.Running = False
    End Sub

    Private Shared Sub KillProcessTree(ByVal processId As Integer)
        'Use the windows command line to nuke the process and all its children
        Try
            ' /T includes child processes and /F forces termination. The wait is capped at 5
            ' seconds, and a failure to start taskkill is ignored, since Kill follows in
            ' StopAndClose.
            Using proc As Process = Process.Start(New ProcessStartInfo("taskkill", "/T /F /PID " & processId) With {.UseShellExecute = False, .CreateNoWindow = True})
                proc.WaitForExit(5000)
            End Using
        Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception Or TypeOf ex Is InvalidOperationException
            'NOP
        End Try
    End Sub

    ''' <summary>
    ''' Copies the details form text into the model only when an unsuppressed solver-messages object
    ''' asks for it and the form still exists; after a cancel the form is gone and nothing is
    ''' stored.
    ''' </summary>
    Public Sub StoreSolverMessages(ByVal model As ModelData, ByVal solutionObjects As SolutionObjectCollection)
        'Store messages from the solver for later input
        If solutionObjects.TypeItemsUnsuppressed(Of SolverMessages)().Count > 0 AndAlso Not (Me.DetailsForm Is Nothing) Then
            model.SolverMessages = New SolverMessageData()
            model.SolverMessages.Messages = Me.DetailsForm.GetMessagesText()
        End If
    End Sub

    Private Sub OutputReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs) Handles SolverProcess.OutputDataReceived, SolverProcess.ErrorDataReceived
        ' Nothing in Data marks the end of the stream, not an empty line.
        If e.Data Is Nothing Then Return
        'Here to unsure that the file is parsed with the same decimal separator used was it was written (independent of locale of this thread).
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Me.AppendMessage(e.Data & vbNewLine)
    End Sub

    Private Sub AppendMessage(ByVal newText As String)
        Try
            ' A local copy is used because StopAndClose can set DetailsForm to Nothing on another
            ' thread between the test and the call.
            Dim form As FrmExternalSolver = Me.DetailsForm 'previous could cause Disposed
            If Not form Is Nothing Then
                If Me.Synchronous Then
                    ' In synchronous mode the UI thread is blocked in WaitForExit, so marshalling
                    ' onto it would not return; the text is appended without the GUI thread
                    ' instead.
                    form.AppendTextNoGui(newText)
                Else
                    form.Invoke(New DelegateStringSub(AddressOf form.AppendText), New Object() {newText})
                End If
            End If
        Catch e As InvalidOperationException
            'seem to happen sometimes, before I added a Cancel button to close without waiting for the solver.
        End Try

        ' Every line, including stderr lines, is checked for a progress time; lines that do not
        ' match leave the progress message unchanged.
        Dim match As Match = TimeLine.Match(newText)
        If match.Success Then
            ShowProgress(CommonUtilities.ValDbl(match.Groups(1).Value)) 'That parses a constant as the decimal separator is a period.
        End If
    End Sub

    ''' <summary>
    ''' Only asynchronous runs show progress, since a synchronous run blocks the UI thread. Models
    ''' with time show the time in time units; other models show the load fraction as a percentage,
    ''' so 0.5 becomes "Increment 50%".
    ''' </summary>
    Private Sub ShowProgress(ByVal timeValue As Double)
        If Not Me.Synchronous Then
            Dim message As String
            If Me.SolvingModel.HasTime() Then
                message = "Time " & (New UnitClass(QuantityType.Time)).MakeString(timeValue, CommonCode.CompactNumberFormat)
            Else
                message = "Increment " & (timeValue * 100).ToString(CommonCode.CompactNumberFormat) & "%"
            End If
            Try
                Me.UIControl.Invoke(Sub()
                                        If Not Me.Cancelled Then
                                            Me.ShowMessage(message)
                                        End If
                                    End Sub)
            Catch e As InvalidOperationException
                'can happen when closing the form.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' While the solver runs, the form keeps the owner given by ShowForm; once the run has ended
    ''' the owner is cleared.
    ''' </summary>
    Public Sub ShowDetailsForm()
        If Not Me.DetailsForm Is Nothing Then
            CommonCode.UIState.ShowForm(Me.DetailsForm, False, Nothing)
            If Not Me.Running Then
                Me.DetailsForm.Owner = Nothing
            End If
            Me.DetailsForm.BringToFront()
        End If
    End Sub

End Class
