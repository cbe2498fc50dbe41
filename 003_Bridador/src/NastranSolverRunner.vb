' Runs an external Nastran-format solver on a copy of the active configuration's model and loads
' its .f06 results back into that copy. Start copies the model and solution objects and writes the
' .bdf through NastranWriter, which also yields the Reinterpretations mapping. It then launches
' the solver process, either blocking until it exits (synchronous) or returning and relying on the
' Exited event. SolverProcess_Exited marshals LoadSolution onto the UI thread; LoadSolution
' converts each result block into field variables of SolvingModel and hands that model to the
' project. Solver output streams into the details form through OutputReceived and AppendMessage,
' while StopAndClose kills the process and tears the UI down.
Imports System.IO
Imports System.Threading

''' <summary>
''' One instance drives one solve: construct it, call Start, and later call StopAndClose.
''' SolvingModel, SolutionObjects and Reinterpretations are set by Start and used by LoadSolution,
''' so LoadSolution can only run after Start has reached the writer.
''' </summary>
Class NastranSolverRunner
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on SolverProcess_Exited and OutputReceived follow
    ''' whatever process is assigned here; setting it to Nothing after disposal leaves no process
    ''' attached.
    ''' </summary>
    Private WithEvents SolverProcess As System.Diagnostics.Process
    ''' <summary>
    ''' True means Start blocks in WaitForExit and runs the exit handler itself. False means Start
    ''' returns at once and the Exited event, raised on a non-GUI thread, finishes the run.
    ''' </summary>
    Private Synchronous As Boolean
    ''' <summary>
    ''' Set only in the asynchronous branch of Start and cleared by SolverProcess_Exited and
    ''' StopAndClose; a synchronous solve never sets it.
    ''' </summary>
    Private Running As Boolean
    Private WorkingDirectory As String
    Private FileBaseName As String
    Private BdfFileName As String
    ''' <summary>
    ''' Full path of the .f06 listing that LoadSolution passes to the F06 reader; built from the
    ''' same base name and directory as BdfFileName.
    ''' </summary>
    Private SolutionFullFileName As String
    Private UIControl As SplitContainer
    Private MessagesLabel As Label
    ''' <summary>
    ''' Form that collects solver output and errors and offers cancel and load buttons. StopAndClose
    ''' disposes it and sets it to Nothing, so every user checks for Nothing first.
    ''' </summary>
    Private DetailsForm As FrmExternalSolver
    Private SolverPath As String
    ''' <summary>
    ''' Private copy of the modeler model made at each Start; results are written into it and it is
    ''' installed into the project only at the end of LoadSolution.
    ''' </summary>
    Private SolvingModel As ModelData
    ''' <summary>
    ''' One saver per unsuppressed save-on-solve selection property of the solving model, rebuilt on
    ''' every Start and run after the solution has been installed.
    ''' </summary>
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)
    Public ConfigurationBeingSolved As ConfigurationClass
    Private ConfNameBeingSolved As String
    Private CancelButton As Button
    Private SolutionObjects As SolutionObjectCollection
    Private UserPathify As DelegateStringToString
    ''' <summary>
    ''' Taken from the NastranWriter that wrote the .bdf; it maps solver grid and element ids back
    ''' to model node and element ids and transforms result vectors, so it must come from the same
    ''' writer run as the file being read.
    ''' </summary>
    Private Reinterpretations As NastranReinterpretations
    ''' <summary>
    ''' Shared text put on the cancel button once the solver has exited; being Shared, a change
    ''' affects all instances.
    ''' </summary>
    Public Shared CloseButtonText As String = "Close"

    Public Delegate Sub DelegateSetBackgroundColor(ByVal newColor As Color)

    ''' <summary>
    ''' Stores the UI parts and file names, reads the solver path from settings, and builds the
    ''' details form with the given cancel handler on its cancel button. It starts nothing; Start
    ''' does the work.
    ''' </summary>
    Public Sub New(ByVal UIsplitContainer As SplitContainer, ByVal messagesLabel As Label, ByVal cancelButton As Button, ByVal cancelHandler As EventHandler, ByVal fileBaseName As String, ByVal workingDirectory As String, ByVal synchronous As Boolean)
        UIControl = UIsplitContainer
        Me.MessagesLabel = messagesLabel
        Me.CancelButton = cancelButton
        Me.CancelButton.Text = "Cancel"
        SolverPath = My.Settings.NastranSolverPath
        Me.Synchronous = synchronous
        Me.WorkingDirectory = workingDirectory
        Me.FileBaseName = fileBaseName
        ' With fileBaseName "model", BdfFileName ends in model.bdf and SolutionFullFileName in
        ' model.f06, both inside WorkingDirectory.
        BdfFileName = Path.Combine(Me.WorkingDirectory, fileBaseName & ".bdf")
        SolutionFullFileName = Path.Combine(Me.WorkingDirectory, fileBaseName & ".f06")

        DetailsForm = New FrmExternalSolver(SolverType.Mystran, Me.WorkingDirectory, BdfFileName, Nothing, Nothing, Nothing)
        AddHandler DetailsForm.cmdCancelSolve.Click, cancelHandler
        ' Lets the user load the .f06 as it stands on disk, which can happen while the solver
        ' process is still running.
        AddHandler DetailsForm.cmdLoadSolution.Click, AddressOf LoadPartialSolution_Click
        ' Reading Handle forces the form's window handle to be created now, so that Invoke calls
        ' on it from the solver's output threads work before the form has ever been shown.
        Dim h As IntPtr = DetailsForm.Handle
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return Running
        End Get
    End Property
    Public Delegate Sub DelegateShowMessage(ByVal message As String)
    ''' <summary>
    ''' Touches a WinForms label, so it must run on the UI thread; background callers reach it
    ''' through ShowProgress, which uses Invoke.
    ''' </summary>
    Private Sub ShowMessage(ByVal message As String)
        MessagesLabel.Text = message
    End Sub

    ''' <summary>
    ''' Update repaints the panel at once, so the new colour is visible even while the UI thread
    ''' stays busy, for example in a synchronous WaitForExit.
    ''' </summary>
    Private Sub SetBackgroundColor(ByVal newColor As Color)
        UIControl.Panel2.BackColor = newColor
        UIControl.Panel2.Update()
    End Sub

    Private Sub ClearMessage()
        MessagesLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Does nothing while a run is in progress. On a license failure it stops with a message box
    ''' before touching files or UI; otherwise it writes the input file and, unless writing reported
    ''' errors, launches the solver.
    ''' </summary>
    Public Sub Start()
        'Attempts to run nastran

        If Running Then Exit Sub
        CommonCode.Project.Configurations.ResetDeepCopy(True)
        'make any references first to ModelerModel in this method go via SolvingModel
        SolvingModel = New ModelData(CommonCode.Project.ModelerModel, False, False)
        ' The solution objects and the path mapper are captured now with the model copy, and
        ' LoadSolution later uses these captured values.
        SolutionObjects = CommonCode.Project.SolutionObjects.DeepCopy()
        UserPathify = CommonCode.Project.UserPathify()

        Dim reason As String
        Dim license As New ALicense
        ' The license check is based on the node count of the copied model; on refusal, reason is
        ' filled in and shown to the user.
        If Not license.SaveSolveOrScriptAllowed(SolvingModel.NumNodes, reason) Then
            MsgBox("Cannot solve. " & vbNewLine & reason)
            Exit Sub
        End If

        If Not Running Then
            ' The project is autosaved and the active configuration is fixed before anything is
            ' written, and its previous solution is cleared, so the views do not show stale
            ' results during the run.
            Bridador.CommonUtilities.Autosave()
            ConfigurationBeingSolved = CommonCode.Project.Configurations.ActiveConfiguration
            ConfNameBeingSolved = ConfigurationBeingSolved.Name
            ConfigurationBeingSolved.SolutionModel.ClearSolution()

            SolutionSavers = New List(Of SaveSolutionAfterSolve)
            ' Only unsuppressed spSaveOnSolve items of the copied model's selection properties get
            ' a saver; each saver is given the item's path.
            For Each spSave In SolvingModel.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
                SolutionSavers.Add(New SaveSolutionAfterSolve(CommonCode.Project, spSave.Path))
            Next

            Dim CreationError As Boolean = False

            ClearMessage()
            ' The panel turns to the running colour and is expanded before the input file is
            ' written, so any write failure is reported in a visible panel.
            SetBackgroundColor(CommonCode.SolverRunningColor)
            UIControl.Panel2Collapsed = False

            ' Reinterpretations is taken from the writer before WriteFile runs; LoadSolution
            ' relies on it even when a later step fails.
            Dim nastranWriter As New NastranWriter(BdfFileName, SolvingModel, SolutionObjects)
            Reinterpretations = nastranWriter.Reinterpretations

            Try
                'remove any temporary file at hand by both name and instance
                'The idea is to remove as much as possibile the artifact of a previous
                'crashed solve
                Try
                    ' Only FileNotFoundException is swallowed for each deletion. Any other
                    ' failure, such as a locked file, jumps to the outer Catch, marks
                    ' CreationError and keeps the solver from starting on stale files.
                    My.Computer.FileSystem.DeleteFile(BdfFileName)
                Catch ex As FileNotFoundException

                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(Path.Combine(Me.WorkingDirectory, FileBaseName & ".F06"))
                Catch ex As FileNotFoundException

                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(Path.Combine(Me.WorkingDirectory, FileBaseName & ".out"))
                Catch ex As FileNotFoundException

                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(Path.Combine(Me.WorkingDirectory, FileBaseName & ".OP2"))
                Catch ex As FileNotFoundException

                End Try
                Try
                    My.Computer.FileSystem.DeleteFile(Path.Combine(Me.WorkingDirectory, FileBaseName & ".ERR"))
                Catch ex As FileNotFoundException

                End Try

                ' The working directory is created, or left as it is if present, before the writer
                ' opens the .bdf in it.
                My.Computer.FileSystem.CreateDirectory(Me.WorkingDirectory)
                nastranWriter.WriteFile()

                ' Every message the writer collected is copied to the details form, and any single
                ' message is enough to block the solver launch below.
                For Each message In nastranWriter.ErrorMessages
                    DetailsForm.AppendError(message & vbNewLine)
                    CreationError = True
                Next

            Catch ex As Exception When TypeOf ex Is DirectoryNotFoundException Or TypeOf ex Is PathTooLongException Or TypeOf ex Is IOException Or TypeOf ex Is UnauthorizedAccessException Or TypeOf ex Is Security.SecurityException
                Dim msg As String = ""
                ' For an access failure while the same-folder setting is on, a hint line pointing
                ' to the automatic working directory option is added after the exception text.
                If TypeOf ex Is UnauthorizedAccessException AndAlso My.Settings.NastranSameFolder Then
                    msg = vbTab & "Set Tools -> Options -> Nastran -> Working directory -> Managed automatically." & vbNewLine
                End If
                DetailsForm.AppendError(ex.Message & vbNewLine & msg)
                CreationError = True
            End Try

            ' Writer errors and warnings are shown before the solver starts, so the user sees them
            ' even if launching is skipped.
            If DetailsForm.HasErrorOrWarningMessages Then
                ShowDetailsForm()
            End If

            If Not CreationError Then
                Try
                    ' The process runs hidden with no shell. Both output streams are redirected
                    ' and read line by line through OutputReceived, which feeds the details form.
                    SolverProcess = New Process
                    SolverProcess.StartInfo.FileName = SolverPath
                    SolverProcess.StartInfo.WorkingDirectory = Me.WorkingDirectory
                    SolverProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    ' The .bdf path is wrapped in double quotes so a working directory containing
                    ' spaces stays a single argument.
                    SolverProcess.StartInfo.Arguments = """" & BdfFileName & """"
                    SolverProcess.StartInfo.UseShellExecute = False
                    SolverProcess.StartInfo.CreateNoWindow = True
                    SolverProcess.StartInfo.RedirectStandardOutput = True
                    SolverProcess.StartInfo.RedirectStandardError = True
                    SolverProcess.StartInfo.RedirectStandardInput = Not Synchronous
                    ' With events enabled only for asynchronous runs, the synchronous path does
                    ' not also get an Exited event. It calls the handler once itself after
                    ' WaitForExit.
                    SolverProcess.EnableRaisingEvents = Not Synchronous
                    SolverProcess.Start()
                    ' The asynchronous reads must begin after Start; they deliver each line to
                    ' OutputReceived on thread-pool threads.
                    SolverProcess.BeginOutputReadLine()
                    SolverProcess.BeginErrorReadLine()
                    If Synchronous Then
                        ' Blocks the calling thread until the solver ends, then runs the exit
                        ' handler on this same thread, so results are loaded before Start returns.
                        SolverProcess.WaitForExit()
                        SolverProcess_Exited(Nothing, Nothing)
                    Else
                        ShowMessage("Solver running")
                        Running = True
                    End If
                Catch ex As Exception When TypeOf ex Is InvalidOperationException Or TypeOf ex Is System.ComponentModel.Win32Exception
                    If SolverProcess IsNot Nothing Then
                        If SolverPath.Trim = "" Then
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

    Private Sub SetEnvVars(process As Process)
        Dim envvars As New EnvironmentVariableList(My.Settings.OpenRadiossEnvironmentVariables)
        For Each name In envvars.Names
            process.StartInfo.EnvironmentVariables(name) = envvars.Value(name)
        Next
    End Sub

    ''' <summary>
    ''' Finishes every run: it shows the outcome colour, loads results on the UI thread, turns the
    ''' cancel button into a close button, tells the form the solve is over, and clears Running.
    ''' </summary>
    Public Sub SolverProcess_Exited(ByVal sender As Object, ByVal e As EventArgs) Handles SolverProcess.Exited      'this is on the non-GUI thread
        If SolverProcess IsNot Nothing Then
            ' Calling WaitForExit without a timeout also waits for the redirected output and error
            ' streams to be read to the end, so the details form has every line before errors are
            ' checked and results are loaded.
            SolverProcess.WaitForExit()
            SolverProcess.Dispose()
            SolverProcess = Nothing
        End If
        ' Result parsing on this thread then uses the invariant culture, so decimal points in the
        ' .f06 are read the same regardless of the user's locale.
        Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture

        ' If DetailsForm is Nothing, the null-conditional yields Nothing, which If treats as
        ' False, so a closed form is reported as a normal exit.
        If DetailsForm?.HasError Then
            ShowProgress("Error or warning reported.")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverFailColor)
        Else
            ShowProgress("Solver exited")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverSucceedColor)
        End If

        ' LoadSolution is marshalled to the UI thread because it changes the project and refreshes
        ' views; Invoke waits until it has finished.
        UIControl.Invoke(New DelegateParameterlessSub(AddressOf LoadSolution))
        CancelButton.Invoke(Sub()
                                CancelButton.Text = CloseButtonText
                            End Sub)

        ' Copied to a local so StopAndClose cannot set the field to Nothing between the check and
        ' the Invoke.
        Dim t As FrmExternalSolver = DetailsForm

        If Not t Is Nothing Then
            t.Invoke(Sub()
                         t.SolveFinished()
                     End Sub)
        End If
        Running = False
    End Sub

    ''' <summary>
    ''' Safe to call when no process is running; it then only disposes the form and collapses the
    ''' panel.
    ''' </summary>
    Public Sub StopAndClose()
        'Cancel is triggered by the user pushing the cancel button
        'Interrupts a run in progress or removes the solve progress form from the screen

        Try
            ' The process may exit between HasExited and Kill; the resulting Win32Exception or
            ' InvalidOperationException is ignored and the process field stays as it is.
            If SolverProcess IsNot Nothing AndAlso Not SolverProcess.HasExited Then
                SolverProcess.Kill()
                SolverProcess.Dispose()
                SolverProcess = Nothing
            End If
        Catch ex As Exception When TypeOf ex Is System.ComponentModel.Win32Exception Or TypeOf ex Is InvalidOperationException

        End Try
        ' Disposing the form makes later AppendMessage calls find Nothing and drop their text; a
        ' pending Invoke on the disposed form is absorbed by the InvalidOperationException catch
        ' there.
        If DetailsForm IsNot Nothing Then
            DetailsForm.Dispose()
            DetailsForm = Nothing
        End If
        Thread.Sleep(100)
        ' The result panel is hidden and Running cleared even if the process could not be killed.
        UIControl.Panel2Collapsed = True
        Running = False
    End Sub

    ''' <summary>
    ''' Handler for the details form's load button, wired in the constructor.
    ''' </summary>
    Private Sub LoadPartialSolution_Click(ByVal sender As Object, ByVal e As EventArgs)
        LoadSolution()
    End Sub

    ''' <summary>
    ''' Reads the .f06 into SolvingModel: for modal or buckling results it fills the mode sets,
    ''' otherwise the static fields. It then stores solver messages, installs the model into the
    ''' project and runs the save-on-solve actions.
    ''' </summary>
    Private Sub LoadSolution()
        CommonCode.WaitForSlowThread(AddressOf ShowProgress)
        ' An undo point is saved before the project's solution is replaced further down.
        CommonCode.Project.SaveForUndo()

        Dim reader As IF06Reader
        ' The reader type depends on CommonCode.Galnelin. If opening fails, an error form is shown
        ' and reader keeps its default Nothing, so all result parsing is skipped but the model is
        ' still installed and saved below.
        Try
            If CommonCode.Galnelin Then
                reader = New F06ReaderGalnelin(SolutionFullFileName)
            Else
                reader = New F06ReaderMystran(SolutionFullFileName)
            End If
        Catch ex As Exception
            Dim err As New FrmError
            err.TxtMessage.Text = "Error opening solution file " & SolutionFullFileName & vbNewLine & vbNewLine & ex.Message
            CommonCode.UIState.ShowForm(err, True, Nothing)
        End Try

        ' Must run before any ElementValue writes, as the per-element value storage is sized from
        ' it.
        SolvingModel.SetMaxElementNodes()

        If reader IsNot Nothing Then

            ' When contact state output was requested, nodes with unknown state are set to open
            ' across all NumNodes before any state is copied into field variables.
            If Reinterpretations.OutputContactState Then
                Reinterpretations.ContactStates.SetUnknownToOpen(SolvingModel.NumNodes)
            End If

            ' A non-Nothing EigenValues selects the mode branch; each key is a mode number used to
            ' index the mode field sets.
            If reader.EigenValues IsNot Nothing Then
                For Each gid In reader.EigenValues.Keys
                    ' The same eigenvalue becomes a buckling factor or a natural frequency,
                    ' depending on what the reader detected.
                    If reader.Buckling Then
                        SolvingModel.Modes.BucklingFactor(gid) = reader.EigenValues(gid)
                    Else
                        SolvingModel.Modes.NativeFrequency(gid) = reader.EigenValues(gid)
                    End If

                    ' For each mode, the displacement vectors are mapped from solver grid ids to
                    ' model node ids. Grids with no matching node are skipped, and vectors are
                    ' turned into the basic system before X, Y and Z are stored.
                    If reader.EigenVectorDisplacements?.ContainsKey(gid) AndAlso Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.DisplacementMag) Then
                        For Each node As Integer In reader.EigenVectorDisplacements(gid).Keys
                            Dim nodeId As Integer? = Reinterpretations.GidToNodeId(node)
                            If nodeId IsNot Nothing Then
                                Dim disp As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.EigenVectorDisplacements(gid)(node))
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.DisplacementX, nodeId.Value) = disp.X
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.DisplacementY, nodeId.Value) = disp.Y
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.DisplacementZ, nodeId.Value) = disp.Z
                            End If
                        Next
                    End If

                    ' Rotations are gated by the RotationX exclusion and go through the same
                    ' displacement transform as translations, filling RotationX, RotationY and
                    ' RotationZ.
                    If reader.EigenVectorRotations?.ContainsKey(gid) AndAlso Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.RotationX) Then
                        For Each node As Integer In reader.EigenVectorRotations(gid).Keys
                            Dim nodeId As Integer? = Reinterpretations.GidToNodeId(node)

                            If nodeId IsNot Nothing Then
                                Dim rot As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.EigenVectorRotations(gid)(node))
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.RotationX, nodeId.Value) = rot.X
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.RotationY, nodeId.Value) = rot.Y
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.RotationZ, nodeId.Value) = rot.Z
                            End If

                        Next
                    End If

                    ' Contact states are the final states held by Reinterpretations, not values
                    ' read from the file; they are copied into a mode only when that mode has
                    ' displacement results.
                    If Reinterpretations.OutputContactState Then
                        If reader.EigenVectorDisplacements?.ContainsKey(gid) Then
                            For Each nodeId As Integer In Reinterpretations.ContactStates.NodeIds
                                SolvingModel.Modes.FieldVariables(gid).NodeValue(FieldVariableType.ContactState, nodeId) = Reinterpretations.ContactStates.FinalState(nodeId)
                            Next
                        End If
                    End If

                    ' Spring forces are filled only for modes that carry spring force data, and
                    ' only on elements flagged as six-dof springs.
                    If reader.EigenVectorCelasForces?.ContainsKey(gid) Then
                        For Each eid In SolvingModel.AllRealElementIds
                            If SolvingModel.Element(eid).IsSixDofSpring Then
                                Dim cdofs As New List(Of Integer)
                                ' DOFs 1 to 3 are the force components and 4 to 6 the moments;
                                ' each group is dropped when its magnitude macro is excluded.
                                If Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ForceNode1Mag) Then
                                    cdofs.AddRange(New Integer() {1, 2, 3})
                                End If
                                If Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.MomentNode1Mag) Then
                                    cdofs.AddRange(New Integer() {4, 5, 6})
                                End If
                                For Each cdof In cdofs
                                    ' Each DOF of a six-dof spring element maps to a separate
                                    ' solver spring id, or Nothing when that DOF was not written.
                                    Dim c As Integer? = Reinterpretations.SixDofSpringEid(eid, cdof)
                                    If c IsNot Nothing Then
                                        Dim force As Double = 0.0
                                        If reader.EigenVectorCelasForces(gid).ContainsKey(c.Value) Then
                                            ' The solver force is stored with its sign flipped; a
                                            ' mapped spring missing from the results gets 0.0.
                                            force = -reader.EigenVectorCelasForces(gid)(c.Value)
                                        End If
                                        Dim field As FieldVariableType
                                        ' For example, cdof 5 maps to MomentNode1V; cdof values
                                        ' outside 1 to 6 cannot occur because cdofs only receives
                                        ' 1 to 6.
                                        Select Case cdof
                                            Case 1 : field = FieldVariableType.ForceNode1U
                                            Case 2 : field = FieldVariableType.ForceNode1V
                                            Case 3 : field = FieldVariableType.ForceNode1W
                                            Case 4 : field = FieldVariableType.MomentNode1U
                                            Case 5 : field = FieldVariableType.MomentNode1V
                                            Case 6 : field = FieldVariableType.MomentNode1W
                                        End Select
                                        ' The same value is written at both local nodes of the
                                        ' spring element.
                                        For localNode As Integer = 1 To 2
                                            SolvingModel.Modes.FieldVariables(gid).ElementValue(field, eid, localNode) = force
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

            Else

                ' Static branch. VB's And evaluates both sides, which is harmless here because the
                ' right side does not use the reader. Each grid is mapped to a model node and
                ' transformed to the basic system.
                If reader.Displacements IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.DisplacementMag) Then
                    For Each gid As Integer In reader.Displacements.Keys
                        Dim nodeId As Integer? = Reinterpretations.GidToNodeId(gid)
                        If nodeId IsNot Nothing Then
                            Dim disp As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.Displacements(gid))
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.DisplacementX, nodeId.Value) = disp.X
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.DisplacementY, nodeId.Value) = disp.Y
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.DisplacementZ, nodeId.Value) = disp.Z
                        End If
                    Next
                End If

                If reader.Rotations IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.RotationX) Then
                    For Each gid In reader.Rotations.Keys
                        Dim nodeId = Reinterpretations.GidToNodeId(gid)
                        If nodeId IsNot Nothing Then
                            Dim rot As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.Rotations(gid))
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.RotationX, nodeId.Value) = rot.X
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.RotationY, nodeId.Value) = rot.Y
                            SolvingModel.FieldVariables.NodeValue(FieldVariableType.RotationZ, nodeId.Value) = rot.Z
                        End If
                    Next
                End If

                ' Contact states are copied only when static displacements exist, using the final
                ' states held in Reinterpretations.
                If Reinterpretations.OutputContactState And Not reader.Displacements Is Nothing Then
                    For Each gid In Reinterpretations.ContactStates.NodeIds
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ContactState, gid) = Reinterpretations.ContactStates.FinalState(gid)
                    Next
                End If

                ' Reaction components are first zeroed at every node 1 to NumNodes, then SPC and
                ' MPC contributions are summed with +=. For example, an SPC Z of 10 and an MPC Z
                ' of -4 at the same node, after the transform, give ReactionForceZ 6.
                If (reader.SpcForces IsNot Nothing Or reader.MpcForces IsNot Nothing) And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ReactionForceMag) Then
                    'the initial value of a reaction force is zero
                    For n As Integer = 1 To SolvingModel.NumNodes
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceX, n) = 0.0
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceY, n) = 0.0
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceZ, n) = 0.0
                    Next
                    If reader.SpcForces IsNot Nothing Then
                        For Each gid In reader.SpcForces.Keys
                            Dim nodeId = Reinterpretations.GidToNodeId(gid)
                            ' SPC grids that are not model nodes may be elastic-support grids,
                            ' which are mapped through their own lookup before being skipped.
                            If nodeId Is Nothing Then
                                nodeId = Reinterpretations.ElasticSupportGidToNodeId(gid)
                            End If
                            If nodeId IsNot Nothing Then
                                Dim vec As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.SpcForces(gid))
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceX, nodeId.Value) += vec.X
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceY, nodeId.Value) += vec.Y
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceZ, nodeId.Value) += vec.Z
                            End If
                        Next
                    End If
                    ' MPC forces use only the plain grid-to-node mapping.
                    If reader.MpcForces IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ReactionForceMag) Then
                        For Each gid In reader.MpcForces.Keys
                            Dim nodeId = Reinterpretations.GidToNodeId(gid)
                            If nodeId IsNot Nothing Then
                                Dim vec As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.MpcForces(gid))
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceX, nodeId.Value) += vec.X
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceY, nodeId.Value) += vec.Y
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionForceZ, nodeId.Value) += vec.Z
                            End If
                        Next
                    End If
                End If

                ' Moments are zeroed and then summed as the forces above, gated by
                ' ReactionMomentMag.
                If (reader.SpcMoments IsNot Nothing Or reader.MpcMoments IsNot Nothing) And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ReactionMomentMag) Then
                    For n As Integer = 1 To SolvingModel.NumNodes
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentX, n) = 0.0
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentY, n) = 0.0
                        SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentZ, n) = 0.0
                    Next
                    ' Moments use only the plain grid-to-node mapping, for SPC as well as MPC.
                    If reader.SpcMoments IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ReactionMomentMag) Then
                        For Each gid In reader.SpcMoments.Keys
                            Dim nodeId = Reinterpretations.GidToNodeId(gid)
                            If nodeId IsNot Nothing Then
                                Dim vec As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.SpcMoments(gid))
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentX, nodeId.Value) += vec.X
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentY, nodeId.Value) += vec.Y
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentZ, nodeId.Value) += vec.Z
                            End If
                        Next
                    End If
                    If reader.MpcMoments IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ReactionMomentMag) Then
                        For Each gid In reader.MpcMoments.Keys
                            Dim nodeId = Reinterpretations.GidToNodeId(gid)
                            If nodeId IsNot Nothing Then
                                Dim vec As VectorDouble = Reinterpretations.TransformDisplacementToBasic(nodeId.Value, reader.MpcMoments(gid))
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentX, nodeId.Value) += vec.X
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentY, nodeId.Value) += vec.Y
                                SolvingModel.FieldVariables.NodeValue(FieldVariableType.ReactionMomentZ, nodeId.Value) += vec.Z
                            End If
                        Next
                    End If
                End If

                ' Runs for every six-dof spring even when the reader has no spring forces: the
                ' null-conditional ContainsKey yields Nothing, treated as False, so the fields are
                ' set to 0.0.
                For Each eid In SolvingModel.AllRealElementIds
                    If SolvingModel.Element(eid).IsSixDofSpring Then
                        Dim cdofs As New List(Of Integer)
                        If Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ForceNode1Mag) Then
                            cdofs.AddRange(New Integer() {1, 2, 3})
                        End If
                        If Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.MomentNode1Mag) Then
                            cdofs.AddRange(New Integer() {4, 5, 6})
                        End If
                        For Each cdof In cdofs
                            Dim c As Integer? = Reinterpretations.SixDofSpringEid(eid, cdof)
                            If c IsNot Nothing Then
                                Dim force As Double = 0.0
                                If reader.CelasForces?.ContainsKey(c.Value) Then
                                    force = -reader.CelasForces(c.Value)
                                End If
                                Dim field As FieldVariableType
                                Select Case cdof
                                    Case 1 : field = FieldVariableType.ForceNode1U
                                    Case 2 : field = FieldVariableType.ForceNode1V
                                    Case 3 : field = FieldVariableType.ForceNode1W
                                    Case 4 : field = FieldVariableType.MomentNode1U
                                    Case 5 : field = FieldVariableType.MomentNode1V
                                    Case 6 : field = FieldVariableType.MomentNode1W
                                End Select
                                For localNode As Integer = 1 To 2
                                    SolvingModel.FieldVariables.ElementValue(field, eid, localNode) = force
                                Next
                            End If
                        Next
                    End If
                Next

                ' Solid stresses are read per element at positions 1 to EType of the element's
                ' linear equivalent, transformed to global axes (False marks stress, True strain),
                ' and then spread to midside nodes.
                If reader.SolidStress IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.StressXX) Then
                    For Each eid In reader.SolidStress.Keys
                        If SolvingModel.RealElement(eid) Then
                            ' Using the linear equivalent's count means only the first positions
                            ' get file values; midside nodes of quadratic solids are filled by
                            ' InterpolateQuadraticValues below.
                            For m As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(SolvingModel.Element(eid).Shape))
                                Dim t6 As Vector6 = Reinterpretations.TransformSolidVector6ToGlobal(eid, reader.SolidStress(eid)(m), False)
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressXX, eid, m) = t6.XX
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressYY, eid, m) = t6.YY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressZZ, eid, m) = t6.ZZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressXY, eid, m) = t6.XY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressYZ, eid, m) = t6.YZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StressZX, eid, m) = t6.ZX
                            Next
                        End If
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.StressXX, FieldVariableType.StressYY, FieldVariableType.StressZZ,
                                                                 FieldVariableType.StressXY, FieldVariableType.StressYZ, FieldVariableType.StressZX}
                        ' Each global component is averaged separately onto midside nodes from its
                        ' two neighbours.
                        InterpolateQuadraticValues(SolvingModel, fieldName)
                    Next
                End If

                ' Same as the solid stress block, with strain fields, gated by the StrainXX
                ' exclusion, and the transform called with True.
                If reader.SolidStrain IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.StrainXX) Then
                    For Each eid In reader.SolidStrain.Keys
                        If SolvingModel.RealElement(eid) Then
                            For m As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(SolvingModel.Element(eid).Shape))
                                Dim t6 As Vector6 = Reinterpretations.TransformSolidVector6ToGlobal(eid, reader.SolidStrain(eid)(m), True)
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainXX, eid, m) = t6.XX
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainYY, eid, m) = t6.YY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainZZ, eid, m) = t6.ZZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainXY, eid, m) = t6.XY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainYZ, eid, m) = t6.YZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableType.StrainZX, eid, m) = t6.ZX
                            Next
                        End If
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.StrainXX, FieldVariableType.StrainYY, FieldVariableType.StrainZZ,
                                                                 FieldVariableType.StrainXY, FieldVariableType.StrainYZ, FieldVariableType.StrainZX}
                        InterpolateQuadraticValues(SolvingModel, fieldName)
                    Next
                End If

                ' Shell stresses are stored per ply layer (bottom -1, mid 0, top 1, ply 1) in
                ' material axes. Corner results take precedence, centroid-only results are spread
                ' to corners, and the mid layer is the average of bottom and top.
                If reader.ShellStress IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.StressUU) Then
                    Dim doneData As New Dictionary(Of Integer, Integer)
                    Dim thickness As Double = 1.2
                    For Each c In reader.ShellStress.Keys
                        ' First pass: entries with Corner 1 or more are placed at the local node
                        ' for that corner, and the element is marked 1 in doneData.
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner >= 1 Then
                            Dim vec As Vector6 = reader.ShellStress(c)
                            vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                            Dim localNode = ElementWrapper.QuadraticNode(SolvingModel.Mesh.Element(c.ElemId).Shape, c.Corner)
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUU, 1, c.BottomTop), c.ElemId, localNode) = vec.XX
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVV, 1, c.BottomTop), c.ElemId, localNode) = vec.YY
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWW, 1, c.BottomTop), c.ElemId, localNode) = vec.ZZ
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUV, 1, c.BottomTop), c.ElemId, localNode) = vec.XY
                            ' The two transverse shear components are divided by the fixed
                            ' thickness value before being stored; the in-plane ones are stored
                            ' unchanged.
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVW, 1, c.BottomTop), c.ElemId, localNode) = vec.YZ / thickness
                            SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWU, 1, c.BottomTop), c.ElemId, localNode) = vec.ZX / thickness
                            doneData(c.ElemId) = 1
                        End If
                    Next

                    ' Second pass: Corner 0 entries are used only for elements without corner
                    ' data. The same value goes to every corner node, and the element is marked 0.
                    ' QUAD8 elements get no centroid spreading.
                    For Each c In reader.ShellStress.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner = 0 Then
                            If Not (doneData.ContainsKey(c.ElemId) AndAlso doneData(c.ElemId) = 1) Then
                                If SolvingModel.Element(c.ElemId).Shape <> ShapeType.QUAD8 Then
                                    Dim vec As Vector6 = reader.ShellStress(c)
                                    vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                                    Dim elem As ElementWrapper = SolvingModel.Element(c.ElemId)
                                    For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                                        Dim localNode = elem.QuadraticNode(n)
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUU, 1, c.BottomTop), c.ElemId, localNode) = vec.XX
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVV, 1, c.BottomTop), c.ElemId, localNode) = vec.YY
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWW, 1, c.BottomTop), c.ElemId, localNode) = vec.ZZ
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressUV, 1, c.BottomTop), c.ElemId, localNode) = vec.XY
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressVW, 1, c.BottomTop), c.ElemId, localNode) = vec.YZ / thickness
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StressWU, 1, c.BottomTop), c.ElemId, localNode) = vec.ZX / thickness
                                    Next
                                    doneData(c.ElemId) = 0
                                End If
                            End If
                        End If
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.StressUU, FieldVariableType.StressVV, FieldVariableType.StressWW,
                                                                FieldVariableType.StressUV, FieldVariableType.StressVW, FieldVariableType.StressWU}
                        Dim plyB As FieldVariableType = FieldVariableNames.PlyVariable(fieldName, 1, -1)
                        Dim plyM As FieldVariableType = FieldVariableNames.PlyVariable(fieldName, 1, 0)
                        Dim plyT As FieldVariableType = FieldVariableNames.PlyVariable(fieldName, 1, 1)
                        ' Both markers are in doneData, so every element filled by either pass
                        ' gets a mid layer. For example, bottom StressUU 100 and top -40 give 30.
                        For Each elemId As Integer In doneData.Keys
                            For localNode As Integer = 1 To SolvingModel.Element(elemId).Etype
                                SolvingModel.FieldVariables.ElementValue(plyM, elemId, localNode) = (SolvingModel.FieldVariables.ElementValue(plyB, elemId, localNode) _
                                                                                                + SolvingModel.FieldVariables.ElementValue(plyT, elemId, localNode)) / 2.0
                            Next
                        Next
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.StressUU, FieldVariableType.StressVV, FieldVariableType.StressWW,
                                                                FieldVariableType.StressUV, FieldVariableType.StressVW, FieldVariableType.StressWU}
                        ' All three layers are then interpolated to midside nodes independently.
                        For bottomTop As Integer = -1 To 1
                            Dim fv As FieldVariableType = FieldVariableNames.PlyVariable(fieldName, 1, bottomTop)
                            InterpolateQuadraticValues(SolvingModel, fv)
                        Next

                    Next


                End If

                ' Shell strains are collected per element in ShellVector6s before being stored,
                ' because unlike stresses they are transformed to global axes per layer through
                ' the element's curved shell geometry.
                If reader.ShellStrain IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.StrainXX) Then
                    Dim shellVals As New Dictionary(Of Integer, NastranSolverRunner.ShellVector6s)
                    For Each c In reader.ShellStrain.Keys
                        If SolvingModel.RealElement(c.ElemId) Then
                            If Not shellVals.ContainsKey(c.ElemId) Then
                                ' Arrays are sized from the mesh element's EType so any local node
                                ' index of that element fits.
                                shellVals(c.ElemId) = New ShellVector6s(SolvingModel.Mesh.Element(c.ElemId).EType)
                            End If
                        End If
                    Next
                    Dim doneData As New Dictionary(Of Integer, Integer)

                    ' Corner and centroid passes follow the same rules as for shell stress, but
                    ' fill the bottom or top arrays chosen by BottomTop instead of field
                    ' variables.
                    For Each c In reader.ShellStrain.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner >= 1 Then
                            Dim vec As Vector6 = reader.ShellStrain(c)
                            vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, True)
                            Dim localNode = ElementWrapper.QuadraticNode(SolvingModel.Mesh.Element(c.ElemId).Shape, c.Corner)
                            shellVals(c.ElemId).Value(c.BottomTop, localNode) = vec
                            doneData(c.ElemId) = 1
                        End If
                    Next

                    For Each c In reader.ShellStrain.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner = 0 Then
                            If Not (doneData.ContainsKey(c.ElemId) AndAlso doneData(c.ElemId) = 1) Then
                                If SolvingModel.Element(c.ElemId).Shape <> ShapeType.QUAD8 Then
                                    Dim vec As Vector6 = reader.ShellStrain(c)
                                    vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, True)
                                    Dim elem As ElementWrapper = SolvingModel.Element(c.ElemId)
                                    For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                                        Dim localNode = elem.QuadraticNode(n)
                                        shellVals(c.ElemId).Value((c.BottomTop), localNode) = vec
                                    Next
                                    doneData(c.ElemId) = 0
                                End If
                            End If
                        End If
                    Next

                    'calculate Midsurface = (Bottom + Top) / 2
                    For Each elemId In shellVals.Keys
                        Dim elem As ElementWrapper = SolvingModel.Element(elemId)
                        Dim vals As ShellVector6s = shellVals(elemId)
                        For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                            Dim localNode As Integer = elem.QuadraticNode(n)
                            ' For example, bottom XX 2e-3 and top -1e-3 give a midsurface XX of
                            ' 5e-4.
                            vals.Midsurface(localNode) = (vals.Bottom(localNode).Plus(vals.Top(localNode))).Times(0.5)
                        Next
                    Next

                    'transform all shell values to global coordinates
                    Dim poses = SolvingModel.ElementPoses(Nothing, Nothing)
                    For Each elemId In shellVals.Keys
                        ' Each layer is transformed at its own through-thickness coordinate, -1, 0
                        ' or 1, so curvature is taken into account; the True argument marks the
                        ' values as strains.
                        Dim shell As CurvedShell = CurvedShell.Create(SolvingModel.Element(elemId), poses(elemId), Nothing)
                        Dim vals = shellVals(elemId)
                        vals.Bottom = shell.TransformLocalToGlobal(vals.Bottom, shell.TCoordinate(-1), True)
                        vals.Midsurface = shell.TransformLocalToGlobal(vals.Midsurface, shell.TCoordinate(0), True)
                        vals.Top = shell.TransformLocalToGlobal(vals.Top, shell.TCoordinate(1), True)
                    Next

                    For Each elemId In shellVals.Keys
                        Dim elem As ElementWrapper = SolvingModel.Element(elemId)
                        Dim vals = shellVals(elemId)
                        For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                            Dim localNode As Integer = elem.QuadraticNode(n)
                            For bottomTop As Integer = -1 To 1
                                ' The global strain names (XX, YY and so on) are written per ply
                                ' layer, in contrast to the material-axis names used for shell
                                ' stress.
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainXX, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).XX
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainYY, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).YY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainZZ, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).ZZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainXY, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).XY
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainYZ, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).YZ
                                SolvingModel.FieldVariables.ElementValue(FieldVariableNames.PlyVariable(FieldVariableType.StrainZX, 1, bottomTop), elemId, localNode) = vals.Value(bottomTop, localNode).ZX
                            Next
                        Next
                    Next

                    'interpolate quadratic values to midsize nodes
                    For Each fieldName As FieldVariableType In {FieldVariableType.StrainXX, FieldVariableType.StrainYY, FieldVariableType.StrainZZ,
                                                                FieldVariableType.StrainXY, FieldVariableType.StrainYZ, FieldVariableType.StrainZX}
                        For bottomTop As Integer = -1 To 1
                            Dim fv As FieldVariableType = FieldVariableNames.PlyVariable(fieldName, 1, bottomTop)
                            InterpolateQuadraticValues(SolvingModel, fv)
                        Next

                    Next
                End If

                ' Shell force resultants per length carry no layers. Corner and centroid handling
                ' follows the shell stress rules, and only the UU, VV, UV, VW and WU members are
                ' used.
                If reader.ShellForces IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.ForcePerLengthU) Then
                    Dim doneData As New Dictionary(Of Integer, Integer)
                    For Each c In reader.ShellForces.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner >= 1 Then
                            Dim vec As Vector6 = reader.ShellForces(c)
                            vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                            Dim localNode = ElementWrapper.QuadraticNode(SolvingModel.Mesh.Element(c.ElemId).Shape, c.Corner)
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthU, c.ElemId, localNode) = vec.UU
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthV, c.ElemId, localNode) = vec.VV
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthUV, c.ElemId, localNode) = vec.UV
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthVW, c.ElemId, localNode) = vec.VW
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthWU, c.ElemId, localNode) = vec.WU
                            doneData(c.ElemId) = 1
                        End If
                    Next

                    For Each c In reader.ShellForces.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner = 0 Then
                            If Not (doneData.ContainsKey(c.ElemId) AndAlso doneData(c.ElemId) = 1) Then
                                If SolvingModel.Element(c.ElemId).Shape <> ShapeType.QUAD8 Then
                                    Dim vec As Vector6 = reader.ShellForces(c)
                                    vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                                    Dim elem As ElementWrapper = SolvingModel.Element(c.ElemId)
                                    For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                                        Dim localNode = elem.QuadraticNode(n)
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthU, c.ElemId, localNode) = vec.UU
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthV, c.ElemId, localNode) = vec.VV
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthUV, c.ElemId, localNode) = vec.UV
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthVW, c.ElemId, localNode) = vec.VW
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.ForcePerLengthWU, c.ElemId, localNode) = vec.WU
                                    Next
                                    doneData(c.ElemId) = 0
                                End If
                            End If
                        End If
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.ForcePerLengthU, FieldVariableType.ForcePerLengthV, FieldVariableType.ForcePerLengthUV,
                                                               FieldVariableType.ForcePerLengthVW, FieldVariableType.ForcePerLengthWU}
                        InterpolateQuadraticValues(SolvingModel, fieldName)
                    Next

                End If

                ' Moment resultants follow the same corner and centroid rules, but only UU, VV and
                ' UV are stored.
                If reader.ShellMoments IsNot Nothing And Not Reinterpretations.ExcludeMacros.Contains(FieldVariableType.MomentPerLengthU) Then
                    Dim doneData As New Dictionary(Of Integer, Integer)
                    For Each c In reader.ShellMoments.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner >= 1 Then
                            Dim vec As Vector6 = reader.ShellMoments(c)
                            ' The solver's moments are negated before the material transform; the
                            ' centroid pass below does the same.
                            vec = vec.Times(-1)
                            vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                            Dim localNode = ElementWrapper.QuadraticNode(SolvingModel.Mesh.Element(c.ElemId).Shape, c.Corner)
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthU, c.ElemId, localNode) = vec.UU
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthV, c.ElemId, localNode) = vec.VV
                            SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthUV, c.ElemId, localNode) = vec.UV
                            doneData(c.ElemId) = 1
                        End If
                    Next

                    For Each c In reader.ShellMoments.Keys
                        If SolvingModel.RealElement(c.ElemId) AndAlso c.Corner = 0 Then
                            If Not (doneData.ContainsKey(c.ElemId) AndAlso doneData(c.ElemId) = 1) Then
                                If SolvingModel.Element(c.ElemId).Shape <> ShapeType.QUAD8 Then
                                    Dim vec As Vector6 = reader.ShellMoments(c)
                                    vec = vec.Times(-1)
                                    vec = Reinterpretations.TransformShellVector6ToMaterial(c.ElemId, c.Corner, vec, False)
                                    Dim elem As ElementWrapper = SolvingModel.Element(c.ElemId)
                                    For n As Integer = 1 To ElementImplementation.EType(ElementWrapper.LinearEquiv(elem.Shape))
                                        Dim localNode = elem.QuadraticNode(n)
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthU, c.ElemId, localNode) = vec.UU
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthV, c.ElemId, localNode) = vec.VV
                                        SolvingModel.FieldVariables.ElementValue(FieldVariableType.MomentPerLengthUV, c.ElemId, localNode) = vec.UV
                                    Next
                                    doneData(c.ElemId) = 0
                                End If
                            End If
                        End If
                    Next

                    For Each fieldName As FieldVariableType In {FieldVariableType.MomentPerLengthU, FieldVariableType.MomentPerLengthV, FieldVariableType.MomentPerLengthUV}
                        InterpolateQuadraticValues(SolvingModel, fieldName)
                    Next

                End If
            End If
        End If

        ' Runs even when the reader failed to open, so the solver output text can still be
        ' attached to the model.
        StoreSolverMessages(SolvingModel, SolutionObjects)

        ' Installs SolvingModel as the solution of the configuration captured in Start, even if
        ' the user changed the active configuration meanwhile.
        CommonCode.Project(ConfigurationBeingSolved, True) = SolvingModel


        SolvingModel.SetDefaultDeformAmplitude(True)

        ' Save-on-solve objects and savers read ConfigurationBeingSolved.SolutionModel, so they
        ' run after the model is installed; progress text goes to the messages label.
        SolutionObjects.DoSaveOnSolve(UserPathify, ConfigurationBeingSolved.SolutionModel, AddressOf ShowMessage, ConfNameBeingSolved)

        ' Each saver is first linked to the new solution and configuration name, then writes its
        ' file.
        For Each s In SolutionSavers
            s.LinkNewSolution(ConfigurationBeingSolved.SolutionModel, ConfNameBeingSolved)
            s.SaveToFile(Sub(value) ShowMessage(value))
        Next

        frmMain.RemoveTextBoxOverlay()

        ' A full view refresh makes the new results visible.
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' For every pair of nodes n &lt; m of each real element that has a midside node between them,
    ''' the midside value is set to the average of the two. For example, 10 and 20 give 15. Pairs
    ''' missing either value are left alone, and elements with no midside nodes get nothing.
    ''' </summary>
    Private Shared Sub InterpolateQuadraticValues(ByVal model As ModelData, ByVal fieldVariable As FieldVariableType)
        For Each elemId In model.AllRealElementIds
            For n As Integer = 1 To model.Element(elemId).Etype
                For m As Integer = n + 1 To model.Element(elemId).Etype
                    ' A result of zero or less means the two nodes have no midside node between
                    ' them.
                    Dim interpNode As Integer = ElementWrapper.MidsideNodeBetween(model.Element(elemId).Shape, n, m)
                    If interpNode > 0 Then
                        Dim val1 As Double? = model.FieldVariables.ElementValueNullable(fieldVariable, elemId, n)
                        Dim val2 As Double? = model.FieldVariables.ElementValueNullable(fieldVariable, elemId, m)
                        If val1.HasValue AndAlso val2.HasValue Then
                            model.FieldVariables.ElementValue(fieldVariable, elemId, interpNode) = (val1.Value + val2.Value) / 2.0
                        End If
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Messages are copied only if an unsuppressed SolverMessages solution object exists and the
    ''' details form is still open. An existing SolverMessages on the model is then replaced.
    ''' </summary>
    Public Sub StoreSolverMessages(ByVal model As ModelData, ByVal solutionObjects As SolutionObjectCollection)
        If solutionObjects.TypeItemsUnsuppressed(Of SolverMessages).Count > 0 AndAlso DetailsForm IsNot Nothing Then
            model.SolverMessages = New SolverMessageData
            model.SolverMessages.Messages = DetailsForm.GetMessagesText
        End If
    End Sub

    ''' <summary>
    ''' Handles both standard output and standard error on thread-pool threads. At the end of each
    ''' stream, e.Data is Nothing, which appends just an empty line.
    ''' </summary>
    Private Sub OutputReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs) Handles SolverProcess.ErrorDataReceived, SolverProcess.OutputDataReceived
        Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        AppendMessage(e.Data & vbNewLine)
    End Sub

    ''' <summary>
    ''' Adds a line to the details form from a non-UI thread. A local copy of the form guards
    ''' against StopAndClose clearing the field mid-call.
    ''' </summary>
    Private Sub AppendMessage(ByVal newText As String)
        Try
            Dim t As FrmExternalSolver = DetailsForm
            If Not t Is Nothing Then
                ' In synchronous mode, the UI thread is blocked in WaitForExit, so an Invoke would
                ' wait for it; the text is appended directly instead.
                If Synchronous Then
                    t.AppendTextNoGui(newText)
                Else
                    t.Invoke(New DelegateStringSub(AddressOf t.AppendText), newText)
                End If
            End If
        Catch ex As InvalidOperationException
            'Invoke call can fail in rare circumstances, simply ignore them
        End Try
        ShowProgress()
    End Sub

    ''' <summary>
    ''' Empty messages are ignored. In synchronous mode nothing is shown, because the Invoke would
    ''' target the blocked UI thread.
    ''' </summary>
    Private Sub ShowProgress(Optional ByVal additionalMessage As String = "")
        Dim message As String = additionalMessage
        If Not String.IsNullOrEmpty(message) AndAlso Not Synchronous Then
            UIControl.Invoke(New DelegateShowMessage(AddressOf ShowMessage), message)
        End If
    End Sub

    ''' <summary>
    ''' Shows the details form without a modal wait and brings it to the front. Outside a running
    ''' solve its owner is cleared.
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

    ''' <summary>
    ''' Holds one Vector6 per local node for the bottom, midsurface and top layers of a shell
    ''' element, indexed by layer -1, 0 or 1 to match PlyVariable.
    ''' </summary>
    Private Class ShellVector6s
        Public Bottom() As Vector6
        Public Midsurface() As Vector6
        Public Top() As Vector6
        Public Sub New(ByVal eType As Integer)
            ' ReDim takes the upper bound, so each array has indices 0 to eType; local nodes are
            ' 1-based, and index 0 is not used.
            ReDim Bottom(eType)
            ReDim Midsurface(eType)
            ReDim Top(eType)
        End Sub
        ''' <summary>
        ''' Any layer value other than -1, 0 or 1 reads as Nothing, and writes with such a value are
        ''' ignored.
        ''' </summary>
        Default Public Property Value(ByVal bottomTop As Integer, ByVal localNode As Integer) As Vector6
            Get
                Select Case bottomTop
                    Case -1 : Return Bottom(localNode)
                    Case 0 : Return Midsurface(localNode)
                    Case 1 : Return Top(localNode)
                End Select
            End Get
            Set(ByVal value As Vector6)
                Select Case bottomTop
                    Case -1 : Bottom(localNode) = value
                    Case 0 : Midsurface(localNode) = value
                    Case 1 : Top(localNode) = value
                End Select
            End Set
        End Property
    End Class

End Class
