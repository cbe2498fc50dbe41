' Runs a model solve on a BackgroundWorker while showing a timestamped progress log and a
' convergence graph. Load captures the active configuration, builds a ModelData, copies the
' solution objects and starts the worker. The worker's progress messages reach ChangeProgressBar,
' which only updates a text buffer or the graph series and sets a flag; a timer then pushes those
' changes to the controls. On completion, a successful solution goes to each save-on-solve saver
' and back into the UI configuration, and closing the form while the worker is busy requests
' cancellation instead of closing.
Imports System.ComponentModel
Imports System.Text
Imports ZedGraph

Partial Friend Class frmSolver

    ''' <summary>
    ''' Metric values below this threshold are plotted as zero, and a tolerance below it hides the
    ''' tolerance line.
    ''' </summary>
    Private Const minimumAllowableGraphValue As Double = 1.0E-18

    ''' <summary>
    ''' Set just before the worker starts; every log line is prefixed with the time elapsed since
    ''' this moment.
    ''' </summary>
    Private SolutionStartTime As Date
    ''' <summary>
    ''' Set when the user closes the form while the worker is busy; RunWorkerCompleted checks it to
    ''' close the form once the worker stops.
    ''' </summary>
    Private _SolverCanceled As Boolean

    Private SolvingModel As ModelData

    Public Function IsBusy() As Boolean
        Return BackgroundSolver.IsBusy
    End Function

    ''' <summary>
    ''' Holds the whole log text. ChangeProgressBar writes it, the timer copies it to the text box
    ''' and StoreSolverMessages saves it into the model.
    ''' </summary>
    Private MessageBuffer As New StringBuilder
    ''' <summary>
    ''' The last message that started with "Warning:"; it is put back into the buffer after a CLEAR
    ''' so the warning stays visible.
    ''' </summary>
    Private WarningMessage As String

    ''' <summary>
    ''' Set on every progress message and cleared by the timer, so the controls redraw at most once
    ''' per tick however many messages arrive.
    ''' </summary>
    Private NeedsToRefresh As Boolean

    ''' <summary>
    ''' Written by DoWork on the worker thread and read in RunWorkerCompleted after the worker has
    ''' finished.
    ''' </summary>
    Public SolverSucceeded As Boolean

    ''' <summary>
    ''' One saver per unsuppressed spSaveOnSolve item, built in Load and used only when the solve
    ''' succeeds.
    ''' </summary>
    Private SolutionSavers As List(Of SaveSolutionAfterSolve)

    '''<summary>The current configuration in the UI when the solver was started.  We will first solve the 
    '''underlying configuration model and then, at the end, look for this configuration in the UI and,
    '''if found, update that as well, checking if the the current UI configuration is still the same as
    '''the one we started with and, if it is, also updating the solution status in the UI.</summary>
    Public ConfigurationBeingSolved As ConfigurationClass

    '''<summary>The name of the configuration we were when we started solving (and which we will still
    '''be when we're done, since we don't allow the user to change configurations while the solver 
    '''is running).  Used to to index into the Configurations object from the solver thread.</summary>
    Private ConfNameBeingSolved As String

    ''' <summary>
    ''' The copy passed to the worker; StoreSolverMessages also checks it for SolverMessages items.
    ''' </summary>
    Private SolutionObjects As SolutionObjectCollection

    Private Delegate Sub ChangeProgressBarHandler(ByVal newPoint As SolverProgressMessage)

    Public ReadOnly Property SolverCanceled As Boolean
        Get
            Return _SolverCanceled
        End Get
    End Property

    ''' <summary>
    ''' Only closes requested by the user are intercepted. While the worker runs, the close is
    ''' refused and cancellation is requested; RunWorkerCompleted then closes the form because
    ''' _SolverCanceled is set. Other close reasons keep the Cancel value they arrived with.
    ''' </summary>
    Private Sub frmSolver_FormClosing(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim cancel As Boolean = EventArgs.Cancel

        If EventArgs.CloseReason = CloseReason.UserClosing Then
            If BackgroundSolver.IsBusy Then
                _SolverCanceled = True
                ' The caption follows the button label, which Load sets to "Stop" for iterative
                ' analyses.
                If cmdCancel.Text = "Stop" Then
                    Text = "Stopping..."
                Else
                    Text = "Cancelling..."
                End If
                cmdCancel.Enabled = False
                BackgroundSolver.CancelAsync()
                cancel = True
            Else
                cancel = False
            End If
        End If

        EventArgs.Cancel = cancel
    End Sub

    ''' <summary>
    ''' Order matters here: the active configuration is captured before ResetDeepCopy, and the
    ''' ModelData is built only after it so that it reflects the refreshed configurations.
    ''' </summary>
    Private Sub frmSolver_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SolverSucceeded = False
        _SolverCanceled = False

        ConfigurationBeingSolved = Project.Configurations.ActiveConfiguration
        ConfNameBeingSolved = ConfigurationBeingSolved.Name

        Project.Timeline.IsAnimating = False
        UIState.IsAnimating = False

        Autosave()

        'Update the configurations to make sure they're the same as the UI version. (From here on we should use
        'values from the non-display version of the configurations.)
        Project.Configurations.ResetDeepCopy(True)

        SolvingModel = New ModelData(Project.ModelerModel, True, False)

        ' The configuration's old solution is cleared before solving; on failure nothing replaces
        ' it, so it stays empty.
        ConfigurationBeingSolved.SolutionModel.ClearSolution()

        SolutionSavers = New List(Of SaveSolutionAfterSolve)
        For Each ModelSave As spSaveOnSolve In SolvingModel.SelectionProperties.UnsuppressedItems(Of spSaveOnSolve)()
            SolutionSavers.Add(New SaveSolutionAfterSolve(Project, ModelSave.Path))
        Next

        Me.Icon = My.Resources.AppIcon

        'Collapse the monitor so only the progress bar is showing
        'and expand it once the solver starts
        SplitContainer1.Panel2Collapsed = True
        ' With F the label height and S the splitter height, this works out to S \ 2 + (F - S):
        ' the space outside the splitter plus half the splitter. For F = 500 and S = 400 the form
        ' is 200 + 100 = 300 high until the graph is shown.
        Me.Height = (Me.lblFullHeight.Height - (Me.lblFullHeight.Height - SplitContainer1.Height)) \ 2 + (Me.lblFullHeight.Height - SplitContainer1.Height)

        WarningMessage = Nothing
        txtMonitor.Clear()
        txtMonitor.BackColor = SolverRunningColor
        ' And binds tighter than Or, so this reads (Static3D And RequiresIterations) Or
        ' Nonlinear3D; And does not short-circuit, so RequiresIterations is called even for other
        ' analysis types.
        If SolvingModel.AnalysisType = AnalysisTypeType.Static3D And SolvingModel.RequiresIterations() Or _
                SolvingModel.AnalysisType = AnalysisTypeType.Nonlinear3D Then
            cmdCancel.Text = "Stop"
        End If

        ' Stamped after autosave and setup, so the elapsed times in the log count only the solve
        ' itself.
        SolutionStartTime = Date.Now

        ' The worker gets the result of DeepCopy rather than the project's own collection.
        SolutionObjects = Project.SolutionObjects.DeepCopy

        ' Everything the worker needs travels in the argument, so DoWork reads nothing from
        ' Project.
        BackgroundSolver.RunWorkerAsync(New SolverArguments(SolvingModel, SolutionObjects, Project.UserPathify(), ConfNameBeingSolved))

    End Sub

    ''' <summary>
    ''' Carries the inputs from Load to DoWork across the thread boundary; all fields except
    ''' UserPathify are read-only.
    ''' </summary>
    Private Class SolverArguments
        Public ReadOnly Model As ModelData
        Public ReadOnly SolutionObjects As SolutionObjectCollection
        Public UserPathify As DelegateStringToString
        Public ReadOnly ConfigurationName As String
        Public Sub New(ByVal model As ModelData, ByVal solutionObjects As SolutionObjectCollection, _
                       ByVal userPathify As DelegateStringToString, ByVal configurationName As String)
            Me.Model = model
            Me.SolutionObjects = solutionObjects
            Me.UserPathify = userPathify
            Me.ConfigurationName = configurationName
        End Sub
    End Class

    ''' <summary>
    ''' Runs on the worker thread. The progress reporter wraps BackgroundSolver, so the solver's
    ''' reports come back through ProgressChanged.
    ''' </summary>
    Private Sub BackgroundSolver_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundSolver.DoWork
        Dim args As SolverArguments = e.Argument

        'Run the solver and let it know how to report progress
        Dim ProgressReporter As New SolverProgressWindow(BackgroundSolver)
        SolverSucceeded = args.Model.Solve(ProgressReporter, args.SolutionObjects, args.UserPathify, args.ConfigurationName)

        ' "Done" is logged only when WaitForSlowThread returns True.
        If WaitForSlowThread(AddressOf ProgressReporter.AddMessage) Then
            'Finished happily
            ProgressReporter.AddMessage("Done")
        End If
    End Sub

    ''' <summary>
    ''' The buffer text is stored only when at least one unsuppressed SolverMessages item exists;
    ''' otherwise the model's SolverMessages is left as it was.
    ''' </summary>
    Public Sub StoreSolverMessages(ByVal model As ModelData, ByVal solutionObjects As SolutionObjectCollection)
        If solutionObjects.TypeItemsUnsuppressed(Of SolverMessages).Count > 0 Then
            model.SolverMessages = New SolverMessageData
            model.SolverMessages.Messages = MessageBuffer.ToString
        End If
    End Sub

    ''' <summary>
    ''' A message with text is a log entry, and one with empty text carries convergence metrics for
    ''' the graph. Neither path touches the text box directly; the timer shows the result.
    ''' </summary>
    Private Sub ChangeProgressBar(ByVal message As SolverProgressMessage)
        If Not String.IsNullOrEmpty(message.Text) Then
            ' CLEAR empties the log but keeps the most recent warning at the top.
            If message.Text = "CLEAR" Then
                MessageBuffer.Length = 0

                If Not String.IsNullOrEmpty(WarningMessage) Then
                    MessageBuffer.Append(WarningMessage)
                End If
            ElseIf message.Text.StartsWith("+") Then
                MessageBuffer.Append(" .")
            Else
                ' The prefix uses only the Hours, Minutes and Seconds components: 1 h 2 min 5 s
                ' gives "01:02:05", tab, text, and 2 min 5 s gives "02:05", tab, text.
                Dim elapsed As TimeSpan = Date.Now.Subtract(SolutionStartTime)
                If MessageBuffer.Length > 0 Then
                    MessageBuffer.Append(vbNewLine)
                End If
                If elapsed.Hours > 0 Then
                    MessageBuffer.Append(CStr(elapsed.Hours).PadLeft(2, "0"c))
                    MessageBuffer.Append(":")
                End If
                MessageBuffer.Append(CStr(elapsed.Minutes).PadLeft(2, "0"c))
                MessageBuffer.Append(":")
                MessageBuffer.Append(CStr(elapsed.Seconds).PadLeft(2, "0"c))
                MessageBuffer.Append(vbTab)
                MessageBuffer.Append(message.Text)
            End If
            ' Recorded after being appended, so the warning shows now and is also replayed after
            ' the next CLEAR.
            If message.Text.StartsWith("Warning:") Then
                WarningMessage = message.Text
            End If
            ' Only the exact text "Failed" switches the monitor to the failure color.
            If message.Text = "Failed" Then
                txtMonitor.BackColor = SolverFailColor
            End If
        Else
            Dim pane As GraphPane = graphConvergence.GraphPane
            ' The graph is built on the first metric message. Curves are added in a fixed order,
            ' and the indexes 0 to 4 used below depend on that order.
            If pane.CurveList.Count = 0 Then
                pane.Title.Text = "Convergence"
                pane.XAxis.Title.Text = "Iteration"
                pane.YAxis.Title.IsVisible = False

                pane.GraphObjList.Clear()

                'Add a tolerance line
                Dim toleranceLine As New LineObj
                ' The tag is how this line is found again, both later in this method and in the
                ' timer.
                toleranceLine.Tag = "tolerance"
                ' X is a fraction of the chart and Y is in axis units, so width 1 and height 0
                ' draw a horizontal line across the whole chart at a Y value set later.
                toleranceLine.Location.CoordinateFrame = CoordType.XChartFractionYScale
                toleranceLine.Location.Height = 0
                toleranceLine.Location.Width = 1
                toleranceLine.Line.Style = Drawing2D.DashStyle.Dash
                toleranceLine.Line.IsAntiAlias = False
                toleranceLine.ZOrder = ZOrder.D_BehindAxis
                pane.GraphObjList.Add(toleranceLine)

                'Add curves for stress / strain / displacement / reaction.  They will be shown/hidden appropriately
                Dim list As New PointPairList
                Dim convergenceCurve As LineItem = pane.AddCurve("Displacement error", list, Color.Red, SymbolType.None)
                convergenceCurve.Line.IsAntiAlias = True
                convergenceCurve.Line.Width = 1
                convergenceCurve.IsVisible = False
                convergenceCurve.Label.IsVisible = False

                list = New PointPairList
                convergenceCurve = pane.AddCurve("Force error", list, Color.Green, SymbolType.None)
                convergenceCurve.Line.IsAntiAlias = True
                convergenceCurve.Line.Width = 1
                convergenceCurve.IsVisible = False
                convergenceCurve.Label.IsVisible = False

                list = New PointPairList
                convergenceCurve = pane.AddCurve("Work error", list, Color.Blue, SymbolType.None)
                convergenceCurve.Line.IsAntiAlias = True
                convergenceCurve.Line.Width = 1
                convergenceCurve.IsVisible = False
                convergenceCurve.Label.IsVisible = False

                list = New PointPairList
                convergenceCurve = pane.AddCurve("Temperature error", list, Color.Red, SymbolType.None)
                convergenceCurve.Line.IsAntiAlias = True
                convergenceCurve.Line.Width = 1
                convergenceCurve.IsVisible = False
                convergenceCurve.Label.IsVisible = False

                list = New PointPairList
                convergenceCurve = pane.AddCurve("Changed contacts", list, Color.DarkCyan, SymbolType.None)
                ' Contact counts go on the secondary axis so they do not share a scale with the
                ' error curves.
                convergenceCurve.IsY2Axis = True
                convergenceCurve.Line.IsAntiAlias = True
                convergenceCurve.Line.Width = 1
                convergenceCurve.IsVisible = False
                convergenceCurve.Label.IsVisible = False

                'Make both X and Y axes automatic rather than using the default magnitude and precision
                pane.XAxis.Scale.MinAuto = True
                pane.XAxis.Scale.MaxAuto = True
                pane.XAxis.Scale.MajorStepAuto = True
                pane.XAxis.Scale.MinorStepAuto = True
                pane.XAxis.CrossAuto = True
                pane.XAxis.Scale.MagAuto = True
                pane.XAxis.Scale.FormatAuto = True

                pane.YAxis.IsVisible = False
                ' The error curves use a logarithmic axis, which stays hidden until a curve on it
                ' receives a point.
                pane.YAxis.Type = ZedGraph.AxisType.Log
                pane.YAxis.MinorTic.IsAllTics = False
                pane.YAxis.Scale.MinAuto = True
                pane.YAxis.Scale.MaxAuto = True
                pane.YAxis.Scale.MajorStepAuto = True
                pane.YAxis.Scale.MinorStepAuto = True
                pane.YAxis.CrossAuto = True
                pane.YAxis.Scale.MagAuto = True
                pane.YAxis.Scale.FormatAuto = True
                pane.YAxis.MinorTic.IsOpposite = False
                pane.YAxis.MajorTic.IsOpposite = False

                pane.Y2Axis.IsVisible = False
                pane.Y2Axis.MinorTic.IsAllTics = False
                pane.Y2Axis.Type = ZedGraph.AxisType.Log
                ' A fixed minimum of 0.9 keeps a count of 1 above the floor of the log axis, and
                ' F0 gives whole-number labels.
                pane.Y2Axis.Scale.MinAuto = False
                pane.Y2Axis.Scale.Min = 0.9
                pane.Y2Axis.Scale.IsUseTenPower = False
                pane.Y2Axis.Scale.MaxAuto = True
                pane.Y2Axis.Scale.MajorStepAuto = True
                pane.Y2Axis.Scale.MinorStepAuto = True
                pane.Y2Axis.CrossAuto = True
                pane.Y2Axis.Scale.MagAuto = True
                pane.Y2Axis.Scale.Format = "F0"
                pane.Y2Axis.MinorTic.IsOpposite = False
                pane.Y2Axis.MajorTic.IsOpposite = False

                'Show the convergence window and resize it to the full size
                SplitContainer1.Panel2Collapsed = False
                Me.Height = Me.lblFullHeight.Height
                Me.Refresh()
            End If
            Dim displacement As Double? = message.DisplacementMetric
            Dim force As Double? = message.ForceMetric
            Dim work As Double? = message.WorkMetric
            Dim temperature As Double? = message.TemperatureMetric
            If displacement.HasValue Then
                pane.CurveList(0).IsVisible = True
                pane.CurveList(0).Label.IsVisible = True
                pane.YAxis.IsVisible = True
                ' Values under the threshold are stored as 0 rather than as tiny magnitudes; the X
                ' value is the iteration number.
                If displacement < minimumAllowableGraphValue Then displacement = 0
                pane.CurveList(0).AddPoint(New ZedGraph.PointPair(message.IterationNo, displacement.Value))
            End If
            If force.HasValue Then
                pane.CurveList(1).IsVisible = True
                pane.CurveList(1).Label.IsVisible = True
                pane.YAxis.IsVisible = True
                If force < minimumAllowableGraphValue Then force = 0
                pane.CurveList(1).AddPoint(New ZedGraph.PointPair(message.IterationNo, force.Value))
            End If
            If work.HasValue Then
                pane.CurveList(2).IsVisible = True
                pane.CurveList(2).Label.IsVisible = True
                pane.YAxis.IsVisible = True
                If work < minimumAllowableGraphValue Then work = 0
                pane.CurveList(2).AddPoint(New ZedGraph.PointPair(message.IterationNo, work.Value))
            End If
            If temperature.HasValue Then
                pane.CurveList(3).IsVisible = True
                pane.CurveList(3).Label.IsVisible = True
                pane.YAxis.IsVisible = True
                If temperature < minimumAllowableGraphValue Then temperature = 0
                pane.CurveList(3).AddPoint(New ZedGraph.PointPair(message.IterationNo, temperature.Value))
            End If
            If message.NumberOfChangedContacts.HasValue Then
                pane.CurveList(4).IsVisible = True
                pane.CurveList(4).Label.IsVisible = True
                pane.Y2Axis.IsVisible = True
                pane.CurveList(4).AddPoint(New ZedGraph.PointPair(message.IterationNo, message.NumberOfChangedContacts.Value))
            End If
            ' The line moves to the reported tolerance when that value reaches the threshold;
            ' otherwise it is hidden.
            If message.Tolerance >= minimumAllowableGraphValue Then
                pane.GraphObjList("tolerance").Location.Y = message.Tolerance
                pane.GraphObjList("tolerance").IsVisible = True
            Else
                pane.GraphObjList("tolerance").IsVisible = False
            End If
        End If

        ' Only the flag is set here; tmrRefresh_Tick does the redraw.
        NeedsToRefresh = True
    End Sub

    Private Sub BackgroundSolver_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles BackgroundSolver.ProgressChanged
        ' Invoke runs ChangeProgressBar on the form's thread and waits until it finishes.
        Me.Invoke(New ChangeProgressBarHandler(AddressOf ChangeProgressBar), New Object() {CType(e.UserState, SolverProgressMessage)})
    End Sub

    ''' <summary>
    ''' Solver messages are stored whether or not the solve succeeded. On success, each saver links
    ''' and writes the new solution before the UI configuration is updated.
    ''' </summary>
    Private Sub BackgroundSolver_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundSolver.RunWorkerCompleted
        StoreSolverMessages(SolvingModel, SolutionObjects)
        If SolverSucceeded Then
            For Each solutionSaver As SaveSolutionAfterSolve In SolutionSavers
                solutionSaver.LinkNewSolution(SolvingModel, ConfNameBeingSolved)
                ' Messages from the saver go through ChangeProgressBar as text entries, so they
                ' appear in the log with timestamps.
                solutionSaver.SaveToFile(Sub(message As String) ChangeProgressBar(New SolverProgressMessage(message)))
            Next

            'Now update the solution in the UI version of the configuration
            Project(ConfigurationBeingSolved, True) = Me.SolvingModel

            WindowView.RefreshAll(False, True, Nothing, True)

            Me.txtMonitor.BackColor = SolverSucceedColor

            'The refresh is needed at least for the selection properties box
            Me.Refresh()
        Else
            'Else the solution wasn't valid
            SolvingModel = Nothing
        End If

        ' The worker is no longer busy at this point, so the Close call passes through FormClosing
        ' without being refused.
        Me.Owner = Nothing
        If AutoCloseSolver Or _SolverCanceled Then Me.Close()

        ' From here on, clicking the button simply closes the form.
        cmdCancel.Text = "Close"
    End Sub

    ''' <summary>
    ''' While the worker runs, this Close is turned into a cancellation request by
    ''' frmSolver_FormClosing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the buffered log into the text box, then recalculates the graph's axes, at most once
    ''' per tick.
    ''' </summary>
    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRefresh.Tick
        If NeedsToRefresh Then
            txtMonitor.Text = MessageBuffer.ToString

            'Scroll to display latest results
            txtMonitor.Select(txtMonitor.Text.Length, 0)
            txtMonitor.ScrollToCaret()

            graphConvergence.AxisChange()
            ' The GraphObjList is empty until the first metric message builds the graph, which is
            ' why it is checked before the lookup.
            If graphConvergence.GraphPane.GraphObjList.Count > 0 AndAlso _
                    graphConvergence.GraphPane.GraphObjList("tolerance").IsVisible Then
                ' AxisChange recalculates the axis range from the data, so the Y minimum is then
                ' lowered to a tenth of the tolerance when that is lower. For a tolerance of 1e-6
                ' and an automatic minimum of 1e-5, the minimum becomes 1e-7 and the tolerance
                ' line stays inside the plot.
                graphConvergence.GraphPane.YAxis.Scale.Min = Math.Min( _
                            graphConvergence.GraphPane.GraphObjList("tolerance").Location.Y / 10, _
                            graphConvergence.GraphPane.YAxis.Scale.Min)
            End If
            graphConvergence.Refresh()
            NeedsToRefresh = False
        End If
    End Sub

End Class
