''' <summary>
''' Runs a long task on a BackgroundWorker while the main form's UI is locked. Run builds a
''' SlowThread whose constructor locks the UI, resets the shared SlowThreadFinished signal and
''' starts the worker. DoWork runs the task with the invariant culture and gives it a SlowThreadBgw
''' for reporting progress. Progress events update frmMain's progress bar. On completion the UI is
''' unlocked, any task error is rethrown, views are rebuilt and the optional onExit callback runs.
''' SlowThreadBgw scales per-stage fractions into overall percentages and throttles reports; its
''' parameterless form ignores every call.
''' </summary>
Friend Class SlowThread

    Shared Sub Run(ByVal task As DelegateBackgroundworkerTask, Optional ByVal onExit As DelegateParameterlessSub = Nothing, Optional ByVal savingFile As Boolean = False)
        ' The instance is not kept; its constructor starts the work, and the worker's event
        ' handlers carry it on from there.
        Dim worker As New SlowThread(task, onExit, savingFile)
    End Sub

    Private Task As DelegateBackgroundworkerTask
    Private OnExit As DelegateParameterlessSub
    Private WithEvents Bgw As System.ComponentModel.BackgroundWorker
    Private StartProgress As New Stopwatch

    Private Sub New(ByVal task As DelegateBackgroundworkerTask, ByVal onExit As DelegateParameterlessSub, ByVal savingFile As Boolean)
        Me.Task = task
        Me.OnExit = onExit
        frmMain.LockUI(If(savingFile, frmMain.SlowThreadTask.SavingFile, frmMain.SlowThreadTask.SomethingElse))
        StartProgress.Start()
        Bgw = New System.ComponentModel.BackgroundWorker
        Bgw.WorkerReportsProgress = True
        ' Reset before starting so anything waiting on the signal blocks until this run's DoWork
        ' finishes, not an earlier one.
        SlowThreadFinished.Reset()
        Bgw.RunWorkerAsync()
    End Sub

    Private Sub Bgw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Bgw.DoWork

        Try
            ' Applies only to the worker thread, so number formatting and parsing inside the task
            ' use the invariant culture whatever the user's settings are.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
            Task(New SlowThreadBgw(Bgw))
        Finally
            ' Set in Finally so waiters are released even when the task throws.
            SlowThreadFinished.Set()
        End Try

    End Sub

    Private Sub Bgw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Bgw.RunWorkerCompleted
        ' The UI is unlocked before the error check, so a failed task does not leave it locked; on
        ' error the refresh and OnExit below are skipped.
        frmMain.ProgressBar.Visible = False
        frmMain.UnlockUI()
        If (e.Error IsNot Nothing) Then
            ' Wraps the worker's exception as the inner exception and rethrows it from the
            ' completion handler.
            Throw New Exception(e.Error.Message, e.Error)
        End If

        WindowView.RefreshAll(False, True, , True)     ' Force a complete display rebuild.

        If OnExit IsNot Nothing Then
            OnExit()
        End If

    End Sub

    Private Delegate Sub ChangeProgressBarHandler(ByVal progressPercentage As Integer)
    Private Sub ChangeProgressBar(ByVal progressPercentage As Integer)
        frmMain.ProgressBar.Value = Math.Min(progressPercentage, 100)
        ' The bar appears only after 500 ms, so quick tasks never show it.
        If StartProgress.ElapsedMilliseconds > 500 Then
            frmMain.ProgressBar.Visible = True
        End If
    End Sub

    Private Sub BackgroundSolver_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Bgw.ProgressChanged
        ' Invoke runs ChangeProgressBar on frmMain's thread and waits for it to finish.
        frmMain.Invoke(New ChangeProgressBarHandler(AddressOf ChangeProgressBar), e.ProgressPercentage)
    End Sub
End Class
Friend Class SlowThreadBgw

    Private Bgw As System.ComponentModel.BackgroundWorker
    Private PreviousFraction As Double
    ''' <summary>
    ''' Tasks set this before reporting; each stage then covers 1/NumStages of the bar.
    ''' </summary>
    Public NumStages As Integer = 1
    Private CurrentStage As Integer = 1
    Private Dummy As Boolean

    Public Sub New(ByVal bgw As System.ComponentModel.BackgroundWorker)
        Me.Bgw = bgw
        Me.Dummy = False
    End Sub

    ''' <summary>
    ''' Dummy instance with no worker; NextStage and ReportProgress do nothing, for callers such as
    ''' the STL readers that have no progress bar.
    ''' </summary>
    Public Sub New()
        Me.Dummy = True
    End Sub

    Public Sub NextStage()
        If Not Dummy Then
            CurrentStage += 1
            If CurrentStage > NumStages Then CurrentStage = NumStages
            ' Reports the start of the new stage; staying on the last stage does not move progress
            ' back.
            ReportProgress(0.0)
        End If
    End Sub

    Public Sub ReportProgress(ByVal progressFraction As Double)
        If Not Dummy Then
            ' For example, NumStages 4, stage 2 and fraction 0.5 give 0.25 + 0.125 = 0.375, which
            ' is reported as 37.
            Dim frac As Double = (CurrentStage - 1) / NumStages + progressFraction / NumStages
            ' Reports only when progress has grown by more than one percentage point since the
            ' last report, so small steps and backward moves are dropped.
            If frac > PreviousFraction + 0.01 Then
                Bgw.ReportProgress(CInt(frac * 100))
                PreviousFraction = frac
            End If
        End If
    End Sub

End Class
