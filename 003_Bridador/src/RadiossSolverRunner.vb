' Runs the OpenRadioss starter and then the engine as external processes on a model file written
' from a copy of the project model, streams their output into a details form and a status label,
' and loads the results into the configuration being solved. Start copies the model, checks the
' license, deletes earlier result files, writes the .rad file and launches the starter. When the
' starter exits, its handler launches the engine on the UI thread through Invoke. When the engine
' exits, its handler colours the panel, loads the solution and relabels the cancel button. Values
' taken from the writer in Start are kept in fields until LoadSolution reads the results.
Imports System.Threading
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.ComponentModel
Imports System.ComponentModel.Design.ObjectSelectorEditor

Class RadiossSolverRunner
    ''' <summary>
    ''' Shared text put on the cancel button once the engine has exited.
    ''' </summary>
    Public Shared CloseButtonText As String = "Close"

    ''' <summary>
    ''' WithEvents so the Handles clauses below attach to whichever Process is assigned; the fields
    ''' are set to Nothing after disposal.
    ''' </summary>
    Private WithEvents StarterProcess As Process
    Private WithEvents EngineProcess As Process

    ''' <summary>
    ''' When True, each process is waited on in the calling thread, output goes to the form without
    ''' Invoke, and ShowProgress shows nothing on the label.
    ''' </summary>
    Private Synchronous As Boolean

    ''' <summary>
    ''' Set True only after the starter is launched asynchronously; cleared on engine exit, on
    ''' engine launch failure and in StopAndClose, and checked by Start to refuse a second run.
    ''' </summary>
    Private Running As Boolean
    Private WorkingDirectory As String
    Private RadFileName As String
    Private RunName As String
    Private UIControl As System.Windows.Forms.SplitContainer
    Private MessagesLabel As System.Windows.Forms.Label
    Private DetailsForm As FrmExternalSolver
    Private StarterPath As String
    Private EnginePath As String

    ''' <summary>
    ''' A copy of the modeler model that is written to the input file, filled by the importer and
    ''' then assigned to ConfigurationBeingSolved.
    ''' </summary>
    Private SolvingModel As ModelData
    ''' <summary>
    ''' Last simulated time parsed from a solver line containing " T=" and " DT="; no time is shown
    ''' while it is zero or less.
    ''' </summary>
    Private TimeValue As Double
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)
    Public ConfigurationBeingSolved As ConfigurationClass
    Private ConfNameBeingSolved As String

    Private CancelButton As System.Windows.Forms.Button

    Private SolutionObjects As SolutionObjectCollection

    Private UserPathify As DelegateStringToString
    ''' <summary>
    ''' These three values come from the writer in Start and are passed to SolutionImporter.Read so
    ''' the results map back onto the written model.
    ''' </summary>
    Private ExcludeMacros As List(Of FieldVariableType)
    Private NumExtraNodes As Integer
    Private Reinterpretations As RadiossReinterpretations

    ''' <summary>
    ''' Executable paths come from settings; the input file is "&lt;runName&gt;_0000.rad" in the
    ''' working directory, so run "job" in C:\w gives C:\w\job_0000.rad.
    ''' </summary>
    Sub New(ByVal UIsplitContainer As System.Windows.Forms.SplitContainer, ByVal messagesLabel As System.Windows.Forms.Label, ByVal cancelButton As System.Windows.Forms.Button,
            ByVal cancelHandler As EventHandler, ByVal runName As String, ByVal workingDirectory As String, ByVal synchronous As Boolean)
        UIControl = UIsplitContainer
        Me.MessagesLabel = messagesLabel
        Me.CancelButton = cancelButton
        Me.CancelButton.Text = "Cancel"

        StarterPath = My.Settings.OpenRadiossStarterPath
        EnginePath = My.Settings.OpenRadiossEnginePath
        Me.Synchronous = synchronous

        Me.WorkingDirectory = workingDirectory
        Me.RunName = runName
        RadFileName = Path.Combine(Me.WorkingDirectory, runName & "_0000.rad")

        ' Registering the form's Cancel button here lets the caller's handler stop the run from
        ' either place.
        DetailsForm = New FrmExternalSolver(SolverType.Radioss, Me.WorkingDirectory, RadFileName, Nothing, Nothing, Nothing)
        AddHandler DetailsForm.cmdCancelSolve.Click, cancelHandler
        AddHandler DetailsForm.cmdLoadSolution.Click, AddressOf LoadPartialSolution_Click
        With DetailsForm
            ' Reading Handle creates the form's window handle, so Invoke on the form works from
            ' process-event threads before the form has been shown.
            Dim h As System.IntPtr = .Handle
        End With

    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return Running
        End Get
    End Property

    Private Sub ShowMessage(ByVal message As String)
        MessagesLabel.Text = message
    End Sub

    ''' <summary>
    ''' Lets SetBackgroundColor be passed through UIControl.Invoke from process-event threads.
    ''' </summary>
    Public Delegate Sub DelegateSetBackgroundColor(ByVal newColor As Color)
    Private Sub SetBackgroundColor(ByVal newColor As Color)
        UIControl.Panel2.BackColor = newColor
        ' Update repaints the panel at once rather than when the message loop next runs.
        UIControl.Panel2.Update()
    End Sub

    Private Sub ClearMessage()
        MessagesLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Runs on the UI thread; in asynchronous mode it returns once the starter has been launched,
    ''' and the rest of the run continues in the Exited handlers.
    ''' </summary>
    Sub Start()
        ' The model, solution objects and path function are copied before the license check, so
        ' the check counts the nodes of the model that would be written.
        CommonCode.Project.Configurations.ResetDeepCopy(True)
        SolvingModel = New ModelData(CommonCode.Project.ModelerModel, False, False)
        SolutionObjects = CommonCode.Project.SolutionObjects.DeepCopy()
        UserPathify = CommonCode.Project.UserPathify()

        Dim message As String
        Dim lic As New ALicense
        ' When the license refuses the node count, a message box is shown and nothing is written
        ' or launched.
        If Not lic.SaveSolveOrScriptAllowed(SolvingModel.NumNodes, message) Then
            MsgBox("Cannot solve. " & vbCrLf & message)
            Exit Sub
        End If

        If Not Running Then
            CommonUtilities.Autosave()
            ConfigurationBeingSolved = CommonCode.Project.Configurations.ActiveConfiguration
            ConfNameBeingSolved = ConfigurationBeingSolved.Name
            ' The configuration's earlier solution is cleared before the run, so it no longer
            ' holds old results while this run is solving.
            ConfigurationBeingSolved.SolutionModel.ClearSolution()
            SolutionSavers = New List(Of SaveSolutionAfterSolve)
            ' One saver per unsuppressed save-on-solve item; they are used only when a full
            ' solution is loaded.
            For Each item As spSaveOnSolve In SolvingModel.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
                SolutionSavers.Add(New SaveSolutionAfterSolve(CommonCode.Project, item.Path))
            Next

            Dim errors As Boolean = False

            ClearMessage()
            SetBackgroundColor(CommonCode.SolverRunningColor)
            UIControl.Panel2Collapsed = False

            ' The writer's reinterpretations, excluded macros and extra node count are captured
            ' here for LoadSolution.
            Dim writer As New RadiossWriter(RadFileName, SolvingModel, SolutionObjects)
            Reinterpretations = writer.Reinterpretations
            ExcludeMacros = writer.ExcludeMacros
            NumExtraNodes = writer.NumExtraNodes
            Try
                Try
                    ' A missing file is not an error; any other IO or access failure falls to the
                    ' outer Catch and blocks the launch.
                    My.Computer.FileSystem.DeleteFile(RadFileName)
                Catch ex As FileNotFoundException

                End Try

                ' Deletes the restart and listing files for indices 0 and 1; for run "job", index
                ' 1 gives job_0001_0001.rst and job_0001.out.
                For Each index As Integer In {0, 1}
                    Dim engStr As String = "_" & index.ToString("D4")
                    Dim res As String = Path.Combine(WorkingDirectory, RunName & engStr & "_0001.rst")
                    Try
                        My.Computer.FileSystem.DeleteFile(res)
                    Catch ex As FileNotFoundException

                    End Try
                    Dim out As String = Path.Combine(WorkingDirectory, RunName & engStr & ".out")
                    Try
                        My.Computer.FileSystem.DeleteFile(out)
                    Catch ex As FileNotFoundException

                    End Try
                Next
                Dim h3d As String = Path.Combine(WorkingDirectory, RunName & ".h3d")
                Try
                    My.Computer.FileSystem.DeleteFile(h3d)
                Catch ex As FileNotFoundException

                End Try
                ' Animation files are numbered from A001 upward (A1000 once past three digits),
                ' and deletion stops at the first number that has no file.
                For i As Integer = 1 To 99999999
                    Dim anim As String = Path.Combine(WorkingDirectory, RunName & "A" & i.ToString("D3"))
                    Try
                        My.Computer.FileSystem.DeleteFile(anim)
                    Catch ex As FileNotFoundException
                        Exit For
                    End Try
                Next
                Try
                    Dim out As String = Path.Combine(WorkingDirectory, RunName & "T01")
                    My.Computer.FileSystem.DeleteFile(out)
                Catch ex As FileNotFoundException

                End Try
                Try
                    Dim out As String = Path.Combine(WorkingDirectory, RunName & "_0001.thy")
                    My.Computer.FileSystem.DeleteFile(out)
                Catch ex As FileNotFoundException

                End Try

                My.Computer.FileSystem.CreateDirectory(WorkingDirectory)
                writer.WriteFile()

                ' Each writer error is shown in the details form, and any one of them stops the
                ' solver from being launched.
                For Each err As String In writer.ErrorMessages
                    DetailsForm.AppendError(err & vbCrLf)
                    errors = True
                Next
            Catch ex As Exception When TypeOf ex Is DirectoryNotFoundException OrElse TypeOf ex Is PathTooLongException _
            OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException
                Dim sameFolderMessage As String = ""
                ' Adds a hint about the working-directory option only when access was denied while
                ' the same-folder setting is on.
                If TypeOf ex Is UnauthorizedAccessException AndAlso My.Settings.OpenRadiossSameFolder Then
                    sameFolderMessage = vbTab & "Set Tools -> Options -> OpenRadioss -> Working directory -> Managed automatically." & vbCrLf
                End If
                DetailsForm.AppendError(ex.Message & vbCrLf & sameFolderMessage)
                errors = True
            End Try

            ' The details form is shown for errors or warnings, even when the warnings still allow
            ' the run to go ahead.
            If DetailsForm.HasErrorOrWarningMessages Then ShowDetailsForm()
            If Not errors Then
                Try
                    StarterProcess = New Process()
                    StarterProcess.StartInfo.FileName = StarterPath
                    StarterProcess.StartInfo.WorkingDirectory = WorkingDirectory
                    StarterProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    ' The arguments name the input file and thread count; with 4 threads this
                    ' gives -i "C:\w\job_0000.rad" -nt 4.
                    StarterProcess.StartInfo.Arguments = "-i """ & RadFileName & """ -nt " & My.Settings.OpenRadiossThreads.ToString
                    StarterProcess.StartInfo.UseShellExecute = False
                    StarterProcess.StartInfo.CreateNoWindow = True
                    StarterProcess.StartInfo.RedirectStandardOutput = True
                    StarterProcess.StartInfo.RedirectStandardError = True
                    StarterProcess.StartInfo.RedirectStandardInput = Not Synchronous
                    SetEnvVars(StarterProcess)

                    ' The Exited event is raised only in asynchronous mode; in synchronous mode
                    ' the handler is called directly after WaitForExit, so it runs once either
                    ' way.
                    StarterProcess.EnableRaisingEvents = Not Synchronous
                    StarterProcess.Start()
                    ' Output and error lines are read asynchronously and arrive in OutputReceived
                    ' on background threads.
                    StarterProcess.BeginOutputReadLine()
                    StarterProcess.BeginErrorReadLine()

                    If Synchronous Then
                        StarterProcess.WaitForExit()
                        StarterProcess_Exited(Nothing, Nothing)
                    Else
                        ShowMessage("Starter running")
                        Running = True
                    End If
                Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is Win32Exception
                    ' A non-Nothing process means Start itself failed, usually because the path is
                    ' empty or the file cannot be run; the panel turns to the fail colour and the
                    ' process is discarded.
                    If Not StarterProcess Is Nothing Then
                        If StarterPath.Trim = "" Then
                            ShowMessage("Starter not specified")
                        Else
                            ShowMessage("Cannot run starter """ & StarterProcess.StartInfo.FileName & """")
                        End If
                        SetBackgroundColor(CommonCode.SolverFailColor)
                        StarterProcess.Dispose()
                        StarterProcess = Nothing
                    Else
                        ShowMessage("Error running starter")
                    End If
                End Try


            End If
        End If
    End Sub

    ''' <summary>
    ''' In asynchronous mode this runs on a background thread. The parameterless WaitForExit also
    ''' waits until the redirected output has been read, so every starter line is delivered before
    ''' disposal. The engine is launched whatever the starter's exit code.
    ''' </summary>
    Sub StarterProcess_Exited(sender As Object, e As EventArgs) Handles StarterProcess.Exited
        If Not StarterProcess Is Nothing Then
            StarterProcess.WaitForExit()
            StarterProcess.Dispose()
            StarterProcess = Nothing
        End If

        ShowProgress("Starter exited")

        ' RunEngine creates a Process and updates the label, so it is marshalled to the UI thread.
        UIControl.Invoke(New DelegateParameterlessSub(AddressOf RunEngine))
    End Sub

    ''' <summary>
    ''' Launches the engine with the same input file, arguments, environment and redirection as the
    ''' starter.
    ''' </summary>
    Private Sub RunEngine()
        Try
            EngineProcess = New Process()
            EngineProcess.StartInfo.FileName = EnginePath
            EngineProcess.StartInfo.WorkingDirectory = WorkingDirectory
            EngineProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            EngineProcess.StartInfo.Arguments = "-i """ & RadFileName & """ -nt " & My.Settings.OpenRadiossThreads.ToString
            EngineProcess.StartInfo.UseShellExecute = False
            EngineProcess.StartInfo.CreateNoWindow = True
            EngineProcess.StartInfo.RedirectStandardOutput = True
            EngineProcess.StartInfo.RedirectStandardError = True
            EngineProcess.StartInfo.RedirectStandardInput = Not Synchronous
            SetEnvVars(EngineProcess)
            EngineProcess.EnableRaisingEvents = Not Synchronous
            EngineProcess.Start()
            EngineProcess.BeginOutputReadLine()
            EngineProcess.BeginErrorReadLine()

            If Synchronous Then
                EngineProcess.WaitForExit()
                EngineProcess_Exited(Nothing, Nothing)
            Else
                ShowMessage("Engine running")
            End If
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is Win32Exception
            If Not EngineProcess Is Nothing Then
                If EnginePath.Trim = "" Then
                    ShowMessage("Engine not specified")
                Else
                    ShowMessage("Cannot run engine """ & EngineProcess.StartInfo.FileName & """")
                End If
                SetBackgroundColor(CommonCode.SolverFailColor)
                EngineProcess.Dispose()
                EngineProcess = Nothing
            Else
                ShowMessage("Error running engine")
            End If
            ' A failed launch ends the run here, because no Exited event will follow.
            Running = False
        End Try
    End Sub

    ''' <summary>
    ''' Each name in the environment setting adds to or overrides that variable in the child
    ''' process's environment; other variables are inherited.
    ''' </summary>
    Private Sub SetEnvVars(process As Process)
        Dim list As New EnvironmentVariableList(My.Settings.OpenRadiossEnvironmentVariables)
        For Each name As String In list.Names()
            process.StartInfo.EnvironmentVariables.Item(name) = list.Value(name)
        Next
    End Sub

    ''' <summary>
    ''' Ends a run: waits for remaining output, picks the success or fail colour, loads the solution
    ''' on the UI thread, relabels the cancel button and tells the details form the solve has
    ''' finished.
    ''' </summary>
    Sub EngineProcess_Exited(sender As Object, e As EventArgs) Handles EngineProcess.Exited
        If Not EngineProcess Is Nothing Then
            EngineProcess.WaitForExit()
            EngineProcess.Dispose()
            EngineProcess = Nothing
        End If
        'This stops an exception being thrown in the call to UIControl.Invoke below
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture

        ' When DetailsForm is Nothing the test yields Nothing, which If treats as False, so the
        ' success colour is used.
        If DetailsForm?.HasError Then
            ShowProgress("Error or warning reported.")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverFailColor)
        Else
            ShowProgress("Engine exited")
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverSucceedColor)
        End If

        UIControl.Invoke(New DelegateParameterlessSub(Sub() LoadSolution()))
        CancelButton.Invoke(Sub() CancelButton.Text = CloseButtonText)
        ' A local copy is used so the form can still be invoked if StopAndClose sets the field to
        ' Nothing meanwhile.
        Dim finishedForm As FrmExternalSolver = DetailsForm
        finishedForm?.Invoke(Sub() finishedForm.SolveFinished())
        Running = False
    End Sub

    ''' <summary>
    ''' Kills only processes that are still running, ignores kill failures, disposes the details
    ''' form and collapses the panel, leaving the runner not running.
    ''' </summary>
    Public Sub StopAndClose()
        Try
            If Not StarterProcess Is Nothing Then
                If Not StarterProcess.HasExited Then
                    StarterProcess.Kill()
                    StarterProcess.Dispose()
                    StarterProcess = Nothing
                End If
            End If
            If Not EngineProcess Is Nothing Then
                If Not EngineProcess.HasExited Then
                    EngineProcess.Kill()
                    EngineProcess.Dispose()
                    EngineProcess = Nothing
                End If
            End If
        Catch ex As Exception When TypeOf ex Is System.ComponentModel.Win32Exception OrElse TypeOf ex Is System.InvalidOperationException

        End Try
        If Not DetailsForm Is Nothing Then
            DetailsForm.Dispose()
            DetailsForm = Nothing
        End If

        Thread.Sleep(100)

        UIControl.Panel2Collapsed = True

        Running = False
    End Sub

    ''' <summary>
    ''' Loads whatever results the solver has written so far, without running the save-on-solve
    ''' exports.
    ''' </summary>
    Private Sub LoadPartialSolution_Click(ByVal sender As Object, ByVal e As EventArgs)
        LoadSolution(True)
    End Sub

    Private Sub LoadSolution(Optional partialSolution As Boolean = False)
        WaitForSlowThread(AddressOf ShowProgress)

        ' An undo point is saved before the configuration's solution is replaced.
        CommonCode.Project.SaveForUndo()
        Try
            Dim speedOfSound As Double?
            SolutionImporter.Read(WorkingDirectory, RunName, SolvingModel, Reinterpretations, ExcludeMacros, NumExtraNodes, speedOfSound)

            If Not speedOfSound Is Nothing Then
                ' speedOfSound is set by the importer; a damping β of 1E-04 s against a value of
                ' 5E-06 adds a warning that shows "5E-06".
                If Reinterpretations.MaxDampBeta > speedOfSound Then
                    SolvingModel.SolutionWarnings.Add(Capitalize(spRayleighDamping.DefaultNameShared) & " β (" & Reinterpretations.MaxDampBeta & " s) is greater than the smallest time step (" & speedOfSound.Value.ToString("G3") & " s) and may be reduced.")
                End If
            End If
        Catch ex As Exception
            ShowMessage("Error reading solution. " & ex.Message)
            UIControl.Invoke(New DelegateSetBackgroundColor(AddressOf SetBackgroundColor), CommonCode.SolverFailColor)
        End Try

        StoreSolverMessages(SolvingModel, SolutionObjects)
        ' The filled copy replaces the solution of the configuration active when Start ran, even
        ' if another configuration is active now.
        CommonCode.Project(ConfigurationBeingSolved) = SolvingModel
        SolvingModel.SetDefaultDeformAmplitude()
        If Not partialSolution Then
            ' Exports run only after a full solve, through the project's solution objects and then
            ' through each saver created in Start.
            SolutionObjects.DoSaveOnSolve(UserPathify, ConfigurationBeingSolved.SolutionModel, AddressOf ShowMessage, ConfNameBeingSolved)
            For Each solutionSaver As SaveSolutionAfterSolve In SolutionSavers
                solutionSaver.LinkNewSolution(ConfigurationBeingSolved.SolutionModel, ConfNameBeingSolved)
                solutionSaver.SaveToFile(Sub(value As String) ShowMessage(value))
            Next
        End If
        frmMain.RemoveTextBoxOverlay()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Public Sub StoreSolverMessages(model As ModelData, solutionObjects As SolutionObjectCollection)
        ' Solver output is kept with the model only when an unsuppressed SolverMessages object
        ' exists and the details form is still alive.
        If solutionObjects.TypeItemsUnsuppressed(Of SolverMessages).Count > 0 AndAlso Not DetailsForm Is Nothing Then
            model.SolverMessages = New SolverMessageData
            model.SolverMessages.Messages = DetailsForm.GetMessagesText()
        End If
    End Sub

    ''' <summary>
    ''' Receives each stdout and stderr line from both processes on background threads; at end of
    ''' stream e.Data is Nothing, so only a line break is appended.
    ''' </summary>
    Private Sub OutputReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles StarterProcess.OutputDataReceived, EngineProcess.OutputDataReceived, StarterProcess.ErrorDataReceived, EngineProcess.ErrorDataReceived
        'This stops an exception being thrown in the call to UIControl.Invoke in AppendMessage
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        AppendMessage(e.Data & vbCrLf)
    End Sub

    ''' <summary>
    ''' Adds the line to the details form, marshalled through Invoke unless synchronous, and ignores
    ''' InvalidOperationException if the form can no longer be invoked.
    ''' </summary>
    Private Sub AppendMessage(ByVal newText As String)
        Try
            Dim form As FrmExternalSolver = DetailsForm
            If Not form Is Nothing Then
                If Synchronous Then
                    form.AppendTextNoGui(newText)
                Else
                    form.Invoke(New DelegateStringSub(AddressOf form.AppendText), newText)
                End If
            End If
        Catch ex As InvalidOperationException

        End Try
        ' For a line such as "CYCLE 120 T= 1.25E-03 DT= 2.0E-06", the text from just after " T="
        ' up to " DT=" is " 1.25E-03", which becomes TimeValue 0.00125.
        Dim startIndex As Integer
        startIndex = newText.IndexOf(" T=")
        If startIndex >= 0 Then
            startIndex += 3
            Dim endIndex As Integer
            endIndex = newText.IndexOf(" DT=")
            If endIndex >= 0 Then
                If startIndex <= newText.Length - 1 Then
                    TimeValue = ValDbl(newText.Substring(startIndex, endIndex - startIndex))
                End If
            End If
        End If
        ShowProgress()
    End Sub

    ''' <summary>
    ''' Builds a label text from the last time, shown with time units, followed by the extra
    ''' message, and marshals it to the UI thread; in synchronous mode nothing is shown.
    ''' </summary>
    Private Sub ShowProgress(Optional additionalMessage As String = "")
        Dim message As String = ""
        If TimeValue > 0.0 Then
            message = "Time " & New UnitClass(QuantityType.Time).MakeString(TimeValue, CommonCode.CompactNumberFormat) & vbCrLf
        End If
        message &= additionalMessage
        If Not String.IsNullOrEmpty(message) AndAlso Not Synchronous Then
            UIControl.Invoke(New DelegateShowMessage(AddressOf ShowMessage), message)
        End If
    End Sub

    Public Delegate Sub DelegateShowMessage(ByVal message As String)

    ''' <summary>
    ''' Shows the details form through the UI state, detaches it from its owner when no solve is
    ''' running, and brings it to the front.
    ''' </summary>
    Public Sub ShowDetailsForm()
        If Not DetailsForm Is Nothing Then
            CommonCode.UIState.ShowForm(DetailsForm, False, Nothing)
            If Not Running Then
                DetailsForm.Owner = Nothing
            End If
            DetailsForm.BringToFront()
        End If
    End Sub

End Class
