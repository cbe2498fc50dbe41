' Shows the console output of an external finite-element solver run (CCX, OpenRadioss, Mystran or
' code_aster) in a monitor window and pulls error and warning messages out of that output. Output
' arrives through AppendText, or AppendTextNoGui when no display is wanted. Every chunk is
' buffered, and AppendText also runs a per-solver line parser whose state is kept in ErrorLine and
' ErrorMessage between calls. A completed message goes through FinishErrorMessage into the errors
' box, and for CCX the element and node ids found in it feed the two select buttons. In active
' mode for CCX, a file watcher drives the load-solution button and a timer with growing intervals
' rereads the convergence file into the graph. SolveFinished, which may be called off the UI
' thread, then freezes that state, while the other constructor builds a saved view with these
' features switched off.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports Bridador.CommonCode
Imports ZedGraph

Friend Class FrmExternalSolver
    ''' <summary>
    ''' Chooses the window title, the line parser in AppendText, the editor and extension for the
    ''' input copy, and whether the convergence graph is used.
    ''' </summary>
    Private Solver As SolverType

    ''' <summary>
    ''' The row an error is displayed on
    ''' </summary>
    ''' <remarks></remarks>
    Dim ErrorLine As Integer = 0

    ''' <summary>
    ''' Was the graph initialized?
    ''' </summary>
    ''' <remarks></remarks>
    Dim GraphInitialized As Boolean = False

    ''' <summary>
    ''' Text of the message currently being collected; it persists across AppendText calls so one
    ''' message can span several chunks, and is cleared by FinishErrorMessage or after a code_aster
    ''' alarm.
    ''' </summary>
    Dim ErrorMessage As String
    ''' <summary>
    ''' Filled only by FinishErrorMessage for CCX; duplicates are kept and the lists are never
    ''' cleared in this form.
    ''' </summary>
    Public ReadOnly ErrorNodeIds As New List(Of Integer)
    Public ReadOnly ErrorElemIds As New List(Of Integer)
    ''' <summary>
    ''' Set by FinishErrorMessage for any solver and never reset here.
    ''' </summary>
    Private _HasError As Boolean = False
    ''' <summary>
    ''' Raised by AppendTextNoGui on the raw chunk, independently of the line parser, so it is set
    ''' even when no error box is completed.
    ''' </summary>
    Private _HasCcxCascadeError As Boolean = False

    ''' <summary>
    ''' If code_aster is asked to stop on a non-alarm, the message is reported with a <A> code instead of a <F> code.
    ''' Mark these messages so we can avoid reporting UI error messages for them. Track across lines of the message.
    ''' </summary>
    Private CodeAsterMessageIsAlarm As Boolean = False
    ''' <summary>
    ''' Set by AppendError, so code_aster alarm warnings set this without setting HasError.
    ''' </summary>
    Public HasErrorOrWarningMessages As Boolean = False
    ''' <summary>
    ''' True only when built by the constructor that receives the working directory; it gates the
    ''' file watcher, both timers and the load button.
    ''' </summary>
    Private ReadOnly ActiveMode As Boolean
    ''' <summary>
    ''' Once SolveFinished sets this, UpdatePartialSolutionButton always disables the load button.
    ''' </summary>
    Private Finished As Boolean = False

    Private WorkingDirectory As String
    Private InputFileName As String
    ''' <summary>
    ''' The convergence, result and .12d file names are stored only for CCX and stay Nothing for
    ''' other solvers.
    ''' </summary>
    Private CvgFileName As String
    Private FrdFileNameOnly As String
    Private _12dFileName As String
    ''' <summary>
    ''' Exists only in active mode, which is why TmrElapsedTime_Tick checks ActiveMode before
    ''' reading it.
    ''' </summary>
    Private WallClockTimer As Stopwatch
    Private FrdWatcher As FileSystemWatcher

    ''' <summary>
    ''' All solver output received so far
    ''' </summary>
    Private MessageBuffer As StringBuilder

    ''' <summary>
    ''' Saved-monitor constructor: there is no working directory or timer, so every button that
    ''' needs them is disabled and ActiveMode stays False.
    ''' </summary>
    Public Sub New(solver As SolverType)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MessageBuffer = New StringBuilder()

        ActiveMode = False
        Me.Solver = solver
        SetTitle("Saved monitor - ")
        cmdOpenWorkingDir.Enabled = False
        cmdLoadSolution.Enabled = False
        cmdInputFile.Enabled = False
        cmdCancelSolve.Enabled = False

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Active-monitor constructor for a running solve; the CCX-only file names are ignored for
    ''' other solvers.
    ''' </summary>
    Public Sub New(solver As SolverType, workingDirectory As String, inputFileName As String, cvgFileName As String, frdFileNameOnly As String, _12dFileName As String)
        InitializeComponent()
        MessageBuffer = New StringBuilder()
        ActiveMode = True
        Me.Solver = solver
        SetTitle("Monitor - ")
        Me.WorkingDirectory = workingDirectory
        Me.InputFileName = inputFileName

        If solver = SolverType.CCX Then
            Me.CvgFileName = cvgFileName
            Me.FrdFileNameOnly = frdFileNameOnly
            Me._12dFileName = _12dFileName
        End If

        ' Wall-clock time is measured from construction, not from when the form is first shown.
        Me.WallClockTimer = Stopwatch.StartNew()
    End Sub

    ''' <summary>
    ''' Any solver value without a case leaves the form title unchanged.
    ''' </summary>
    Private Sub SetTitle(prefix As String)
        Select Case Me.Solver
            Case SolverType.CCX
                Me.Text = prefix + "CCX"
            Case SolverType.Radioss
                Me.Text = prefix + "OpenRadioss"
            Case SolverType.Mystran
                Me.Text = prefix + "Mystran"
            Case SolverType.CodeAster
                Me.Text = prefix + "code_aster"
            Case SolverType.Internal
                Me.Text = prefix + "Internal Solver"
        End Select
    End Sub

    Private Sub frmExternalSolver_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.AppIcon
        Select Case Me.Solver
            Case SolverType.CCX
                InitializeGraph()

                If ActiveMode Then
                    FrdWatcher = New FileSystemWatcher()
                    FrdWatcher.Path = WorkingDirectory
                    FrdWatcher.Filter = FrdFileNameOnly
                    ' Marshals watcher events onto the UI thread so the handlers can change
                    ' cmdLoadSolution directly.
                    FrdWatcher.SynchronizingObject = Me
                    ' Both Created and Changed re-run the check, because the result file may
                    ' appear empty and only later pass the size test.
                    AddHandler FrdWatcher.Created, Sub(a, b) UpdatePartialSolutionButton()
                    AddHandler FrdWatcher.Changed, Sub(a, b) UpdatePartialSolutionButton()
                    FrdWatcher.EnableRaisingEvents = True
                End If
            ' Solvers without a convergence file hide the graph and its label, and the Internal
            ' solver falls through with no layout change.
            Case SolverType.Radioss, SolverType.CodeAster, SolverType.Mystran
                LblConvergence.Visible = False
                graphConvergence.Visible = False
                Width = 10
        End Select

        UpdatePartialSolutionButton()
        If ActiveMode Then
            ' Runs the tick once at load so the elapsed-time box is filled before the timer first
            ' fires.
            TmrElapsedTime_Tick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sets the load button from the current state: in saved mode or after Finished it is always
    ''' off, Radioss is always on while running, and CCX needs an existing result file.
    ''' </summary>
    Private Sub UpdatePartialSolutionButton()
        Dim enabled As Boolean = False
        If ActiveMode And Not Finished Then
            Select Case Solver
                Case SolverType.CCX
                    Dim FileName As String = Path.Combine(WorkingDirectory, FrdFileNameOnly)
                    If My.Computer.FileSystem.FileExists(FileName) Then
                        'Deleting me.frdFileName in cleanup may introduce a race condition, where 
                        ' we try to load before cleanup, so allow the load button to be enabled
                        'before the solver actually finishes
                        Try
                            Dim finfo As New FileInfo(FileName)
                            ' A result file of 20 bytes or less does not enable loading; an
                            ' exception while reading its size simply leaves the button disabled.
                            If finfo.Length > 20 Then
                                enabled = True
                            End If
                        Catch ex As Exception
                            'A busy file
                        End Try
                    End If

                Case SolverType.Radioss
                    enabled = True
                Case SolverType.Mystran
                    enabled = False
                Case SolverType.CodeAster
                    enabled = False
            End Select
        End If
        cmdLoadSolution.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Add text to the output text box
    ''' </summary>
    Public Sub AppendTextNoGui(newText As String)
        ' Everything is buffered before any parsing, so GetMessagesText returns the complete raw
        ' output.
        MessageBuffer.Append(newText)

        If Solver = SolverType.CCX AndAlso newText.Contains("*WARNING in cascade: zero coefficient on the") Then
            _HasCcxCascadeError = True
        End If

    End Sub

    Public Sub AppendText(newText As String)

        ' Each call is parsed line by line, with ErrorLine > 0 meaning a message is open; it
        ' touches txtOutput, so it must run on the UI thread.
        AppendTextNoGui(newText)

        txtOutput.AppendText(newText)

        'Split lines
        If Not newText.EndsWith(vbCrLf & vbCrLf) Then
            ' Trailing line breaks are stripped unless the chunk ends in a blank line: "abc" &
            ' vbCrLf becomes the single line "abc", while "abc" & vbCrLf & vbCrLf splits into
            ' "abc", "", "" so the empty entries act as the blank line that closes a CCX message.
            newText = newText.TrimEnd(ControlChars.Cr, ControlChars.Lf)
        End If
        Dim lines() As String = newText.Split(New String() {ControlChars.CrLf}, StringSplitOptions.None)
        For Each aLine In lines
            Select Case Me.Solver
                Case SolverType.CCX
                    'Error handling
                    If ErrorLine > 0 Then 'If we are in the middle of a reporting an error
                        ' For CCX a blank line ends the open message and closes the parsing state.
                        If aLine.Trim = "" Then 'Blank line signals end of error
                            FinishErrorMessage()
                            ErrorLine = 0
                        End If
                        ' A new *ERROR or *WARNING line flushes the previous message, but
                        ' ErrorLine stays above zero, so the new line is collected as the start of
                        ' the next message.
                        If aLine.Contains("*ERROR") Or aLine.Contains("*WARNING") Then 'We are already in the process of reporting an error, so start a new one
                            FinishErrorMessage()
                        End If
                    End If
                    ' Only *ERROR lines and the cascade warning open a message; other *WARNING
                    ' lines are collected only while a message is already open.
                    If aLine.Contains("*ERROR") Then
                        ErrorLine += 1
                    ElseIf aLine.Contains("*WARNING in cascade: zero coefficient on the") Then
                        ErrorLine += 1
                    End If
                    If ErrorLine > 0 Then
                        ErrorMessage += aLine.TrimStart & " "
                    End If
                Case SolverType.Radioss
                    Dim startofline = aLine.Trim
                    ' Header lines ("WARNING ID :", "ERROR ID :") set ErrorLine to 1, so the
                    ' header and the following line form one message; "**" lines set 2 and finish
                    ' on that line alone.
                    If startofline.StartsWith("WARNING ID :") Then ErrorLine = 1
                    If startofline.StartsWith("ERROR ID :") Then ErrorLine = 1
                    If aLine.Contains("** WARNING") Then ErrorLine = 2

                    If aLine.Contains("** ERROR") Or aLine.Contains("**ERROR") Then ErrorLine = 2
                    If ErrorLine > 0 Then
                        ErrorMessage += aLine.Trim & " "
                        If ErrorLine >= 2 Then
                            FinishErrorMessage()
                            ErrorLine = 0
                        Else
                            ErrorLine += 1
                        End If
                    End If

                    ' An "ERROR TERMINATION" line with nothing reported yet still flags HasError,
                    ' although the message it flushes holds no collected text and adds only a line
                    ' break to the errors box.
                    If ErrorLine = 0 And Not _HasError Then
                        If aLine.Contains("ERROR TERMINATION") Then
                            FinishErrorMessage()
                        End If
                    End If

                Case SolverType.CodeAster
                    Dim trimmedLine As String = aLine.Trim
                    ' code_aster frames messages with "!" or "║" lines; "!---", "╔" and "╚" are
                    ' border lines that never carry message text.
                    Dim failureStartLine = trimmedLine.StartsWith("!") OrElse trimmedLine.StartsWith("║")
                    Dim failureStartOrEndLine = trimmedLine.StartsWith("!---") OrElse trimmedLine.StartsWith("╚") OrElse trimmedLine.StartsWith("╔")
                    ' A message opens only on a body line whose text starts with a severity code:
                    ' <F>, <E>, <S> and <EXCEPTION> are errors and <A> is an alarm; body lines
                    ' with other text are ignored.
                    If ErrorLine = 0 AndAlso failureStartLine AndAlso Not failureStartOrEndLine Then 'New error starts
                        Dim content = trimmedLine.Trim("!"c, "║"c).Trim
                        If content.StartsWith("<F>") Or content.StartsWith("<E>") Or content.StartsWith("<S>") Or content.StartsWith("<EXCEPTION>") Then
                            ErrorLine = 1
                            CodeAsterMessageIsAlarm = False
                        ElseIf content.StartsWith("<A>") Then
                            ErrorLine = 1
                            CodeAsterMessageIsAlarm = True
                        End If
                    End If

                    If ErrorLine > 0 Then
                        ' A border or any line without a frame character closes the message. For
                        ' example, "║ <A> text ║" followed by "╚═══" adds "Warning: <A> text" to
                        ' the errors box without setting HasError.
                        If failureStartOrEndLine OrElse Not failureStartLine Then
                            'The message box ends here
                            If CodeAsterMessageIsAlarm Then
                                'An alarm message is reported as a warning without flagging an error
                                AppendError("Warning: " + ErrorMessage + vbCrLf)
                                ErrorMessage = ""
                            Else
                                FinishErrorMessage()
                            End If
                            ErrorLine = 0
                        Else
                            ' Frame characters are stripped from both ends before the spaces, and
                            ' empty body lines add nothing to the message.
                            Dim content = trimmedLine.Trim("!"c, "║"c).Trim
                            If content <> "" Then
                                ErrorMessage += content & " "
                            End If
                            ErrorLine += 1

                        End If
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Completes the collected message for every solver; for CCX it first scans the words for
    ''' element and node ids that the select buttons use.
    ''' </summary>
    Private Sub FinishErrorMessage()
        Select Case Solver
            Case SolverType.CCX
                'get element and node ids, to select faulty elements or nodes.
                Dim words() As String = ErrorMessage.Split(New String() {" ", ":"}, StringSplitOptions.RemoveEmptyEntries)
                ' The loop stops one word early so that words(i + 1) always exists, which means a
                ' keyword that is the last word is ignored.
                For i As Integer = 0 To words.GetUpperBound(0) - 1
                    Select Case words(i).ToLower
                        Case "element"
                            Dim elemId = ValInt(words(i + 1))
                            ' Only a ValInt result above zero is recorded, and it also enables the
                            ' matching select button.
                            If elemId > 0 Then
                                ErrorElemIds.Add(elemId)
                                CmdSelectElements.Enabled = True
                            End If
                        Case "node"
                            Dim nodeId = ValInt(words(i + 1))
                            If nodeId > 0 Then
                                ErrorNodeIds.Add(nodeId)
                                CmdSelectNodes.Enabled = True
                            End If
                    End Select
                Next
        End Select

        ' Each message ends with a line break in the errors box and marks the run as having an
        ' error.
        ErrorMessage += vbCrLf
        AppendError(ErrorMessage)
        _HasError = True
        ErrorMessage = ""
    End Sub

    ''' <summary>
    ''' Append an error message to the Errors textbox
    ''' </summary>
    Public Sub AppendError(message As String)
        ' Also used directly for code_aster alarms, so it marks that messages exist but never sets
        ' HasError.
        txtErrors.AppendText(message)
        HasErrorOrWarningMessages = True
    End Sub

    ''' <summary>
    ''' Event handler to open the input file with the user's default editor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdInputFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInputFile.Click
        Dim exe As String
        Dim extension As String
        Select Case Solver
            Case SolverType.CCX
                exe = My.Settings.CCXEditorPath
                extension = "inp"
            Case SolverType.Radioss
                exe = My.Settings.RadEditorPath
                extension = "rad"
            Case SolverType.Mystran
                exe = My.Settings.BdfEditorPath
                extension = "bdf"
            Case SolverType.CodeAster
                exe = My.Settings.CommEditorPath
                extension = "comm"
        End Select


        ' The editor opens a copy, not the solver input itself: for example "job.inp" gives
        ' "job.copy.inp".
        Dim newFileName As String = Path.ChangeExtension(InputFileName, "copy." & extension)
        FileCopy(InputFileName, newFileName)

        Try
            ' The path is quoted so file names containing spaces reach the editor as one argument;
            ' a missing editor executable shows the system message together with the configured
            ' path.
            Process.Start(exe, """" & newFileName & """")
        Catch ex As Win32Exception
            MsgBox(ex.Message & vbCrLf & exe)
        End Try
    End Sub

    Private Sub cmdHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHide.Click
        Hide()
    End Sub

    Private Sub frmMain_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close only hides the window, so the buffered output and collected ids survive and
        ' the window can be shown again; other close reasons close it.
        If eventArgs.CloseReason = CloseReason.UserClosing = True Then
            cmdHide_Click(Nothing, Nothing)
            eventArgs.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Set up the convergence graph
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeGraph()

        Dim myPane As GraphPane = graphConvergence.GraphPane

        With myPane
            .Title.IsVisible = False    'Leave a bit more vertical space
            CType(.XAxis.Title, Label).Text = "Iteration"
            CType(.YAxis.Title, Label).IsVisible = False    'Leave a bit more area available for the graph

            ' AddGraphPoint addresses the curves by position, so the order in which these five
            ' curves are added (displacement, force, temperature, flux, contact) must not change.
            Dim Corr_Displacement_List As New PointPairList
            Dim myCurve As LineItem = myPane.AddCurve( _
                                                      "Displacement correction (%)", _
                                                      Corr_Displacement_List, _
                                                      Color.Red, _
                                                      ZedGraph.SymbolType.None)
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 1.0!
            ' All curves start hidden; AddGraphPoint reveals a curve and its legend entry the
            ' first time its value is nonzero.
            myCurve.IsVisible = False           'Invisibility is associated with having no distinct data
            myCurve.Label.IsVisible = False

            Dim Force_List As New PointPairList
            myCurve = myPane.AddCurve( _
                                      "Residual force (%)", _
                                      Force_List, _
                                      Color.Green, _
                                      ZedGraph.SymbolType.None)
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 1.0!
            myCurve.IsVisible = False  'Invisibility is associated with having no distinct data
            myCurve.Label.IsVisible = False

            Dim Corr_Temperature_List As New PointPairList
            myCurve = myPane.AddCurve( _
                                      "Temperature correction (%)", _
                                      Corr_Temperature_List, _
                                      Color.Red, _
                                      ZedGraph.SymbolType.None)
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 1.0!
            myCurve.IsVisible = False           'Invisibility is associated with having no distinct data
            myCurve.Label.IsVisible = False

            Dim Flux_List As New PointPairList
            myCurve = myPane.AddCurve( _
                                      "Residual flux (%)", _
                                      Flux_List, _
                                      Color.Green, _
                                      ZedGraph.SymbolType.None)
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 1.0!
            myCurve.IsVisible = False  'Invisibility is associated with having no distinct data
            myCurve.Label.IsVisible = False

            Dim Contact_List As New PointPairList
            myCurve = myPane.AddCurve( _
                                      "Contact elements", _
                                      Contact_List, _
                                      Color.Purple, _
                                      ZedGraph.SymbolType.None)
            ' The contact-element count is drawn against the second Y axis, separate from the
            ' logarithmic percentage axis.
            myCurve.IsY2Axis = True
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 1.0!
            myCurve.IsVisible = False  'Invisibility is associated with having no distinct data
            myCurve.Label.IsVisible = False

            .XAxis.Scale.MinAuto = True
            .XAxis.Scale.MaxAuto = True
            .XAxis.Scale.MajorStepAuto = True
            .XAxis.Scale.MinorStepAuto = True
            .XAxis.CrossAuto = True
            .XAxis.Scale.MagAuto = True
            .XAxis.Scale.FormatAuto = True

            .YAxis.IsVisible = False    'Leave a bit more area available for the graph
            ' Percentages use a logarithmic scale so corrections that shrink by orders of
            ' magnitude stay readable.
            .YAxis.Type = ZedGraph.AxisType.Log
            .YAxis.MinorTic.IsAllTics = False
            .YAxis.Scale.MinAuto = True
            .YAxis.Scale.MaxAuto = True
            .YAxis.Scale.MajorStepAuto = True
            .YAxis.Scale.MinorStepAuto = True
            .YAxis.CrossAuto = True
            .YAxis.Scale.MagAuto = True
            .YAxis.Scale.FormatAuto = True
            .YAxis.MinorTic.IsOpposite = False
            CType(.YAxis.MajorTic, MinorTic).IsOpposite = False

            .Y2Axis.IsVisible = False    'Leave a bit more area available for the graph
            .Y2Axis.MinorTic.IsAllTics = False
            .Y2Axis.Scale.MinAuto = True
            .Y2Axis.Scale.MaxAuto = True
            .Y2Axis.Scale.MajorStepAuto = True
            .Y2Axis.Scale.MinorStepAuto = True
            .Y2Axis.CrossAuto = True
            .Y2Axis.Scale.MagAuto = True
            .Y2Axis.Scale.FormatAuto = True
            .Y2Axis.MinorTic.IsOpposite = False
            CType(.Y2Axis.MajorTic, MinorTic).IsOpposite = False
        End With

        ' Tell ZedGraph to calculate the axis ranges
        graphConvergence.AxisChange()
        ' Make sure the Graph gets redrawn
        graphConvergence.Refresh()

        ' Reload the graph data soon
        TmrGraphRefresh.Interval = 200
        ' Refresh ticks do nothing until this flag is set, and it is only set for CCX.
        GraphInitialized = True

    End Sub

    ''' <summary>
    ''' Adds one record at x = iterationNo to all five curves. A curve is revealed once by a nonzero
    ''' value and is never hidden again here, even when later refreshes clear its points.
    ''' </summary>
    Private Sub AddGraphPoint(iterationNo As Integer, point As CvgFile.CvgRecord)
        Dim myPane As GraphPane = graphConvergence.GraphPane
        If point.CorrDisplacement <> 0 Then
            myPane.CurveList(0).IsVisible = True
            myPane.CurveList(0).Label.IsVisible = True
            myPane.YAxis.IsVisible = True
        End If
        If point.ResidualForce <> 0 Then
            myPane.CurveList(1).IsVisible = True
            myPane.CurveList(1).Label.IsVisible = True
            myPane.YAxis.IsVisible = True
        End If
        If point.CorrTemperature <> 0 Then
            myPane.CurveList(2).IsVisible = True
            myPane.CurveList(2).Label.IsVisible = True
            myPane.YAxis.IsVisible = True
        End If
        If point.ResidualFlux <> 0 Then
            myPane.CurveList(3).IsVisible = True
            myPane.CurveList(3).Label.IsVisible = True
            myPane.YAxis.IsVisible = True
        End If
        If point.NumContactElements <> 0 Then
            myPane.CurveList(4).IsVisible = True
            myPane.CurveList(4).Label.IsVisible = True
            myPane.Y2Axis.IsVisible = True
        End If
        ' Values below 1e-18, including negatives, are plotted as 0; this runs after the
        ' visibility checks, so a value of 1e-20 still reveals its curve but is drawn at zero.
        If point.CorrDisplacement < 0.000000000000000001 Then
            point.CorrDisplacement = 0
        End If
        If point.ResidualForce < 0.000000000000000001 Then
            point.ResidualForce = 0
        End If
        If point.CorrTemperature < 0.000000000000000001 Then
            point.CorrTemperature = 0
        End If
        If point.ResidualFlux < 0.000000000000000001 Then
            point.ResidualFlux = 0
        End If
        If point.NumContactElements < 0.000000000000000001 Then
            point.NumContactElements = 0
        End If

        myPane.CurveList(0).AddPoint(New PointPair(iterationNo, point.CorrDisplacement))
        myPane.CurveList(1).AddPoint(New PointPair(iterationNo, point.ResidualForce))
        myPane.CurveList(2).AddPoint(New PointPair(iterationNo, point.CorrTemperature))
        myPane.CurveList(3).AddPoint(New PointPair(iterationNo, point.ResidualFlux))
        myPane.CurveList(4).AddPoint(New PointPair(iterationNo, point.NumContactElements))
    End Sub

    Private Sub TmrGraphRefresh_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TmrGraphRefresh.Tick
        ' Refreshes continue after SolveFinished, because only GraphInitialized and ActiveMode are
        ' checked.
        If GraphInitialized And ActiveMode Then
            'Load latest data
            TmrGraphRefresh.Interval = CInt(Math.Min(TmrGraphRefresh.Interval * 1.1, 5000))

            ' The whole convergence file is reread on each tick and every curve is rebuilt; an
            ' empty file leaves the previous graph in place.
            Dim cvg As New CvgFile(CvgFileName)
            If cvg.Records.Count > 0 Then
                Dim myPane As GraphPane = graphConvergence.GraphPane
                For Each curve In myPane.CurveList
                    curve.Clear()
                Next
                For i As Integer = 0 To cvg.Records.Count - 1
                    'Add in new data points
                    AddGraphPoint(i, cvg.Records(i))
                Next

                ' Tell ZedGraph to calculate the axis ranges
                graphConvergence.AxisChange()
                ' Make sure the Graph gets redrawn
                graphConvergence.Refresh()
            End If
        End If
    End Sub

    Private Sub frmExternalSolver_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Select Case Solver
            Case SolverType.CCX
                If ActiveMode Then
                    ' The watcher exists only for CCX in active mode, because only that case
                    ' creates it in the Load handler.
                    FrdWatcher.Dispose()
                    FrdWatcher = Nothing

                End If
        End Select
    End Sub

    ''' <remarks>Called by main from non gui thread</remarks>
    Public Sub SolveFinished()
        ' Callers on other threads are redirected through a synchronous Invoke that re-enters this
        ' method on the UI thread.
        If InvokeRequired Then
            Invoke(New MethodInvoker(AddressOf SolveFinished))
            Return
        End If
        Finished = True
        cmdCancelSolve.Enabled = False
        ' Stopping the watcher first keeps a late file event from re-enabling the load button that
        ' the next call turns off.
        If FrdWatcher IsNot Nothing Then FrdWatcher.EnableRaisingEvents = False
        UpdatePartialSolutionButton()
        WallClockTimer.Stop()
        ' Detaching the owner means the window no longer minimizes or stays in front together with
        ' the main form.
        Me.Owner = Nothing
    End Sub

    Private Sub CmdSelectElements_Click(sender As Object, e As EventArgs) Handles CmdSelectElements.Click
        ' Replaces the current selection with the reported elements; ids above the model's element
        ' count are skipped.
        Project.ModelerModel.NamedSelections.CurrentType = SelectionType.Elements
        Project.ModelerModel.NamedSelections.ClearCurrent()

        For Each elemId In ErrorElemIds
            If elemId <= Project.ModelerModel.NumElements Then Project.ModelerModel.NamedSelections.CurrentSelectionHasElement(elemId) = True
        Next
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub CmdSelectNodes_Click(sender As Object, e As EventArgs) Handles CmdSelectNodes.Click
        Dim frd12DFile As Ccx12dFile
        ' The .12d file is only available in active mode; in saved mode the lookup below yields
        ' Nothing and every id above the node count counts as a failure.
        If ActiveMode Then
            frd12DFile = New Ccx12dFile(_12dFileName)
        End If
        Project.ModelerModel.NamedSelections.CurrentType = SelectionType.Nodes
        Project.ModelerModel.NamedSelections.ClearCurrent()

        Dim anyFailures As Boolean = False
        For Each nodeId In ErrorNodeIds
            Dim originalId As Integer
            ' Ids within the model's node count are used as they are, and larger ids are mapped
            ' through the .12d file. For example, with 100 nodes, id 150 is looked up and is
            ' skipped if the result is 0.
            If nodeId <= Project.ModelerModel.NumNodes Then
                originalId = nodeId
            Else
                originalId = If(frd12DFile?.OriginalNodeId(nodeId), 0)
                If originalId = 0 Then anyFailures = True
            End If

            If originalId > 0 Then
                Project.ModelerModel.NamedSelections(originalId) = True
            End If
        Next
        ' One message is shown after the loop, however many ids could not be mapped.
        If anyFailures Then
            MsgBox("Error converting expanded element node numbers to shell/beam node numbers using .12d file. Those nodes are not selected.")
        End If
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' True once any message has gone through FinishErrorMessage.
    ''' </summary>
    Public ReadOnly Property HasError As Boolean
        Get
            Return _HasError
        End Get
    End Property

    ''' <summary>
    ''' True once any CCX chunk contained the cascade zero-coefficient warning.
    ''' </summary>
    Public ReadOnly Property HasCcxCascadeError As Boolean
        Get
            Return _HasCcxCascadeError
        End Get
    End Property

    Private Sub TmrElapsedTime_Tick(sender As Object, e As EventArgs) Handles TmrElapsedTime.Tick
        If ActiveMode Then
            Dim elapsedTime As TimeSpan = WallClockTimer.Elapsed
            Dim timeText As String = ""
            ' The day count appears only when it is above zero: 1 day 2 h 3 min 4 s shows as
            ' "1:02:03:04", and under a day as "02:03:04".
            If elapsedTime.Days > 0 Then timeText = elapsedTime.Days.ToString("0") & ":"

            txtElapsedTime.Text = timeText & elapsedTime.Hours.ToString("00") & ":" & elapsedTime.Minutes.ToString("00") & ":" & elapsedTime.Seconds.ToString("00")
        End If
    End Sub

    Private Sub CmdOpenWorkingDir_Click(sender As Object, e As EventArgs) Handles CmdOpenWorkingDir.Click
        ' Starting a process with a directory path lets the shell open the folder.
        System.Diagnostics.Process.Start(WorkingDirectory)
    End Sub

    Public Function GetMessagesText() As String
        ' Includes text passed only to AppendTextNoGui, which is never parsed or shown.
        Return MessageBuffer.ToString
    End Function

End Class
