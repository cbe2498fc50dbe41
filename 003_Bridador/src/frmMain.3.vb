' Handles the main window's UI events: creating solution objects, stepping and dragging the time
' cursor, the time graph's context menu and data export, window start-up and shutdown, and
' mouse-down picking in the render panel. Most handlers change the shared Project state, often
' after Project.SaveForUndo, and then call WindowView.RefreshAll to redraw. Mouse-down records the
' click position, the picked entity, node or face, and the triad hit in form-level Click* and
' Drag* fields, which ClickedThingIsSelected and later mouse handlers read. ClearMouseClickInfo
' resets those fields at load. GetDataFromGraph gathers the graph's curves by X value, and both
' the clipboard copy and the CSV export format its result.
Imports Bridador.CommonCode


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one solution object and opens its editor. The undo snapshot is taken before the object
    ''' is added, so undoing removes it. If the user cancels the editor, the object is deleted
    ''' again; if they accept, changed field variables are regenerated and the new object becomes
    ''' the active item. The views are refreshed in both cases.
    ''' </summary>
    Private Sub NewSingleValueHelper(ByVal constructor As DelegateIntegerToISolutionObject)
        Project.SaveForUndo()
        Dim newObj = Project.SolutionObjects.AddObjectWithId(constructor)
        If Not newObj.EditUI(Project.Configurations) Then
            Project.SolutionObjects.Delete(newObj, Project.Configurations)
        Else
            Project.Configurations.GenerateAllChangedFieldVariables(Project.SolutionObjects)
            Project.SolutionObjects.ActiveItem = newObj
        End If
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub btnTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.NewSolutionObjectHelper(New Table(Project.Configurations), "Table")
    End Sub

    Private Sub mnuInterpolate_Click(sender As Object, e As EventArgs)
        UIState.ShowForm(New FrmInterpolate(), True, Nothing)
    End Sub

    Private Sub mnuSweep_Click(sender As Object, e As EventArgs)
        UIState.ShowForm(frmSweep, False, Nothing)
    End Sub

    ''' <summary>
    ''' Marks Left and Right as input keys so they reach the KeyDown handler below rather than being
    ''' used to move focus between controls.
    ''' </summary>
    Private Sub cmdTimeCursor_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        Select Case e.KeyCode
            Case Keys.Left, Keys.Right
                e.IsInputKey = True
        End Select
    End Sub

    Private Sub cmdTimeCursor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' direction stays 0 for any other key, and the block below then does nothing.
        Dim direction As Integer
        Select Case e.KeyCode
            Case Keys.Left : direction = -1
            Case Keys.Right : direction = 1
        End Select

        If direction <> 0 And Project.AModelActive Then
            Dim mm = Project.ActiveModel()
            ' A model with no stored time steps moves by the requested step size, for example an
            ' active time of 2.0 with a step of 0.5 and Left gives 1.5. Otherwise it moves to the
            ' previous or next stored step.
            If mm.TimeSteps.Count = 0 Then
                mm.SetActiveTimeValue(mm.TimeSteps.GetActiveTimeValue + mm.TimeStepSettings.RequestedTimeStepSize.NativeValue * direction)
            Else
                mm.TimeSteps.ChangeActiveTimeStep(direction, mm.TimeStepSettings)
            End If
            ' The timeline is synced from the model's time steps after either branch, so the
            ' cursor and the graph show the same time.
            Project.Timeline.ActiveTimeValue = Project.ActiveModel.TimeSteps.GetActiveTimeValue
            cmdTimeCursor.Refresh()
            WindowView.RefreshAll(False, False, Nothing, True)
        End If
    End Sub

    Private Sub cmdTimeCursor_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Turns the mouse position into a pixel X inside the graph control and then into an
            ' axis value. For example, a cursor at X 100, a mouse offset of 5 and a graph left
            ' edge of 20 give pixel 85, which ReverseTransform maps to a time.
            Project.Timeline.ActiveTimeValue = graphTime.GraphPane.XAxis.Scale.ReverseTransform(Me.cmdTimeCursor.Location.X + e.X - graphTime.Left)
            cmdTimeCursor.Refresh()
            WindowView.RefreshAll(False, False, Nothing, True)
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        e.Graphics.DrawImage(Print_Image, 0, 0)
    End Sub

    Private Sub tmrAnimation_Tick(sender As Object, e As EventArgs)
        ' Animation is paused while a slow background task runs. The timeline animates first, the
        ' UI state is tried only if the timeline reported no change, and the views refresh at most
        ' once per tick.
        If Me.DoingSlowThread = SlowThreadTask.None Then
            If Project.Timeline.AnimateUpdate(-1.0) = True Then
                WindowView.RefreshAll(False, False, Nothing, False)
            ElseIf UIState.AnimateUpdate(-1.0) = True Then
                WindowView.RefreshAll(False, False, Nothing, False)
            End If
        End If
    End Sub

    Private Sub frmMain_FormClosing(eventSender As Object, eventArgs As FormClosingEventArgs)
        Dim Cancel = eventArgs.Cancel
        Dim UnloadMode = eventArgs.CloseReason
        ' A user close is sent to the Exit menu handler and cancelled here, so that handler
        ' decides whether and how the app closes. Window settings are saved only for other close
        ' reasons.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then
            Me.mnuExit_Click(Me.mnuExit, New System.EventArgs())
            Cancel = True
        Else
            ' A minimized window is saved as Normal so the next start is not minimized.
            If WindowState = FormWindowState.Minimized Then
                My.Settings.WindowState = System.Windows.Forms.FormWindowState.Normal
            Else
                My.Settings.WindowState = WindowState
            End If

            If WindowState = FormWindowState.Normal Then
                My.Settings.WindowSize = Size
                My.Settings.WindowLocation = Location
            Else
                My.Settings.WindowSize = RestoreBounds.Size
                My.Settings.WindowLocation = RestoreBounds.Location
            End If
            My.Settings.OutineTreeSize = SplitContainer1.SplitterDistance

            My.Settings.TimeLineVertical = spltGraphicAndTime.Orientation = Orientation.Vertical

            DefaultUnitSystem.SaveToSettings()

            My.Settings.Save()

            ' Releases the 3D mouse device created in frmMain_Load, if it was enabled.
            If SpaceMouse IsNot Nothing Then
                SpaceMouse.Dispose()
                SpaceMouse = Nothing
            End If
        End If
        ' Writes back the Cancel local, which is True only on the user-closing path.
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmMain_Load(eventSender As Object, eventArgs As EventArgs)
        Me.Icon = My.Resources.AppIcon

        Me.splitOutlineAndProgress.Panel2Collapsed = True

        ' The saved bounds are reused only if they overlap the working area of at least one
        ' monitor. This keeps the window from opening off-screen after the display setup changes.
        ' Otherwise Windows picks the default bounds.
        Dim savedBounds As New Rectangle(My.Settings.WindowLocation, My.Settings.WindowSize)
        Dim allScreensContainLocation As Boolean = False
        For Each monitor In System.Windows.Forms.Screen.AllScreens
            If monitor.WorkingArea.IntersectsWith(savedBounds) Then
                allScreensContainLocation = True
            End If
        Next
        If allScreensContainLocation Then
            Me.StartPosition = FormStartPosition.Manual

            Me.Size = My.Settings.WindowSize
            Me.Location = My.Settings.WindowLocation
            Me.WindowState = My.Settings.WindowState
        Else
            Me.StartPosition = FormStartPosition.WindowsDefaultBounds
        End If

        ' With the lower panel collapsed, the splitter is placed so the remaining height fits the
        ' solver size label. It is clamped at 0 for very small heights.
        Me.splitOutlineAndProgress.SplitterDistance = Math.Max(Me.splitOutlineAndProgress.Height - Me.lblSolverSize.Height, 0)

        Me.SplitContainer1.SplitterDistance = Math.Max(My.Settings.OutineTreeSize, 0)
        Me.spltGraphicAndTime.Orientation = If(My.Settings.TimeLineVertical, Orientation.Vertical, Orientation.Horizontal)
        ' Applies the restored timeline orientation to the rest of the layout.
        Me.TimelineOrientationChanged()

        'Set up the graphics areas.
        GraphicsWindow = pnlRender.Handle
        ManualDisplayScaleFactor = Project.DisplayInfo.CommonScaleFactor

        Me.RefreshRecentFileList()

        Me.mnuMeshTools.DropDown.Items.AddRange(Me.MeshToolsMenu(True, True, True).ToArray())
        Me.mnuMeshTools.DropDown.Items.Add(New System.Windows.Forms.ToolStripSeparator())
        Me.mnuMeshTools.DropDown.Items.Add("Node/element li&st", CType(Nothing, System.Drawing.Image), New System.EventHandler(AddressOf mnuNodeElementList_Click))
        Me.mnuMeshTools.DropDown.Items.Add("Node coordinates", My.Resources.node_properties, New System.EventHandler(AddressOf Me.EditNodeCoordinates_Click))
        ' The icon of the item just added is the last one in the list, and Fuchsia pixels in it
        ' are drawn transparent.
        Me.mnuMeshTools.DropDown.Items(Me.mnuMeshTools.DropDown.Items.Count() - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.mnuMeshTools.DropDown.Items.Add("Element properties", My.Resources.element_properties, New System.EventHandler(AddressOf Me.EditSelectedElementProperties_Click))
        Me.mnuMeshTools.DropDown.Items(Me.mnuMeshTools.DropDown.Items.Count() - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia

        mnuShowBothNumbers_Click(Nothing, Nothing)
        mnuShowBothNumbers_Click(Nothing, Nothing)

        PopulateScriptsMenu()
        AutoCloseSolver = False

        Me.DefaultShape = ShapeType.LINE2

        ClearMouseClickInfo()

        'Add the samples and tutorials directories to the open dialog's shortcuts.
        'This makes it easier to find sample files.
        Try
            ' Errors while adding these shortcut folders are swallowed so the form still finishes
            ' loading.
            OpenDialog.CustomPlaces.Add(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Samples")
            OpenDialog.CustomPlaces.Add(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Tutorials")
        Catch
        End Try

        'Redraw the window the app starts with.
        Project.FitToScreen()

        If My.Settings.Enable3dx Then
            ' The 3D mouse is created only when enabled in settings, and is disposed in
            ' frmMain_FormClosing.
            SpaceMouse = New _3dConnexionMouse(Me)
        End If

        ' The animation timer starts last, after the project view and menus are set up.
        tmrAnimation.Start()
    End Sub

    Public Sub EditNodeCoordinates_Click(sender As Object, e As System.EventArgs)
        ' The undo snapshot is taken before the coordinate editor runs, so edits made there can be
        ' undone.
        Dim NodeNumbers = Project.ModelerModel.SelectedNodes(True, True)
        Project.SaveForUndo()
        Project.ModelerModel.EditNodeCoordinates(NodeNumbers)
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Public Sub EditSelectedElementProperties_Click(sender As Object, e As System.EventArgs)
        Dim ElemNos = Project.ModelerModel.SelectedElements(True, True)
        ' Does nothing when no elements are selected. Otherwise the undo snapshot comes first,
        ' then the dialog is loaded with the selected element numbers.
        If ElemNos.Count > 0 Then
            Project.SaveForUndo()
            frmElementProperties.SetValues(Project.ModelerModel, ElemNos)
            UIState.ShowForm(frmElementProperties, True, Nothing)
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Private Sub graphTime_ContextMenuBuilder(ByVal sender As ZedGraph.ZedGraphControl, ByVal menuStrip As System.Windows.Forms.ContextMenuStrip, ByVal mousePt As System.Drawing.Point, ByVal objState As ZedGraph.ZedGraphControl.ContextMenuObjectState)
        ' Removes the listed ZedGraph default items from the menu and then appends this app's own
        ' items.
        Dim kept_menus As New List(Of ToolStripMenuItem)()

        For Each item As ToolStripMenuItem In menuStrip.Items
            If CStr(item.Tag) = "undo_all" Then kept_menus.Add(item)
            If CStr(item.Tag) = "set_default" Then kept_menus.Add(item)
            If CStr(item.Tag) = "unzoom" Then kept_menus.Add(item)
            If CStr(item.Tag) = "show_val" Then kept_menus.Add(item)
            If CStr(item.Tag) = "page_setup" Then kept_menus.Add(item)
            If CStr(item.Tag) = "print" Then kept_menus.Add(item)
            If CStr(item.Tag) = "copy" Then kept_menus.Add(item)
            If CStr(item.Tag) = "save_as" Then kept_menus.Add(item)
        Next

        ' Items are removed in a second loop because changing menuStrip.Items while enumerating it
        ' would throw.
        For Each item As ToolStripMenuItem In kept_menus
            menuStrip.Items.Remove(item)
        Next

        Dim tsmi_ResetZoom = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_ResetZoom.Name = "reset_zoom"
        tsmi_ResetZoom.Tag = "reset_zoom"
        tsmi_ResetZoom.Text = "Reset zoom"
        AddHandler tsmi_ResetZoom.Click, AddressOf ResetGraphZoom_Click
        menuStrip.Items.Add(tsmi_ResetZoom)


        Dim tsmi_GridLines = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_GridLines.Name = "gridlines"
        tsmi_GridLines.Tag = "gridlines"
        tsmi_GridLines.Text = "Grid lines"
        ' The check mark mirrors the saved setting each time the menu is built.
        tsmi_GridLines.Checked = My.Settings.GraphGridLines
        AddHandler tsmi_GridLines.Click, AddressOf ShowHideGridLines_Click
        menuStrip.Items.Add(tsmi_GridLines)

        Dim tsmi_CopyData = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_CopyData.Name = "copydata"
        tsmi_CopyData.Tag = "copydata"
        tsmi_CopyData.Text = "Copy data"
        AddHandler tsmi_CopyData.Click, AddressOf CopyTimeData_Click
        menuStrip.Items.Add(tsmi_CopyData)

        Dim tsmi_Export_to_CSV = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_Export_to_CSV.Name = "export_to_csv"
        tsmi_Export_to_CSV.Tag = "export_to_csv"
        tsmi_Export_to_CSV.Text = "Export to CSV file..."
        AddHandler tsmi_Export_to_CSV.Click, AddressOf ExportTimeDataToCsv_Click
        menuStrip.Items.Add(tsmi_Export_to_CSV)

        Dim tsmi_Export_to_CSV_localized = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_Export_to_CSV_localized.Name = "export_to_csv"
        tsmi_Export_to_CSV_localized.Tag = "export_to_csv"
        tsmi_Export_to_CSV_localized.Text = "Export to CSV file with localized format..."
        AddHandler tsmi_Export_to_CSV_localized.Click, AddressOf ExportTimeDataToCsvLocalized_Click
        menuStrip.Items.Add(tsmi_Export_to_CSV_localized)

        Dim tsmi_ClearGraphs = New System.Windows.Forms.ToolStripMenuItem()
        tsmi_ClearGraphs.Name = "clear_graphs"
        tsmi_ClearGraphs.Tag = "clear_graphs"
        tsmi_ClearGraphs.Text = "Clear"
        ' Clear is enabled only when the timeline holds at least one graph.
        tsmi_ClearGraphs.Enabled = Project.Timeline.Graphs.Count > 0
        AddHandler tsmi_ClearGraphs.Click, AddressOf ClearGraphs_Click
        menuStrip.Items.Add(tsmi_ClearGraphs)

    End Sub

    Private Sub ResetGraphZoom_Click(sender As Object, e As EventArgs)
        WindowView.ResetTimeGraphZoom()
    End Sub

    Private Sub ClearGraphs_Click(sender As Object, e As EventArgs)
        Project.Timeline.Graphs.Clear()
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub ShowHideGridLines_Click(sender As Object, e As EventArgs)
        ' Toggles the saved setting and then applies it to both axes. The graph is redrawn so the
        ' change shows at once.
        My.Settings.GraphGridLines = Not My.Settings.GraphGridLines
        ApplyGraphGridLines()
        graphTime.Refresh()
    End Sub

    Public Sub ApplyGraphGridLines()
        graphTime.GraphPane.XAxis.MajorGrid.IsVisible = My.Settings.GraphGridLines
        graphTime.GraphPane.YAxis.MajorGrid.IsVisible = My.Settings.GraphGridLines
    End Sub

    Private Sub ExportTimeDataToCsv_Click(sender As Object, e As EventArgs)
        ExportTimeDataToCsv(False)
    End Sub

    Private Sub ExportTimeDataToCsvLocalized_Click(sender As Object, e As EventArgs)
        ExportTimeDataToCsv(True)
    End Sub

    Private Sub CopyTimeData_Click(sender As Object, e As EventArgs)
        Dim number As Integer
        Dim data = GetDataFromGraph(number)
        Dim str As New System.Text.StringBuilder()

        ' Writes one tab-separated line per X value: X first, then one column per curve. A curve
        ' with no point at that X leaves its column empty. Formatting uses the current culture.
        For Each d In data.Keys
            Dim line As String = d.ToString()
            For curveIndex As Integer = 0 To number - 1
                line &= vbTab
                If data(d)(curveIndex) IsNot Nothing Then line &= data(d)(curveIndex).Value.ToString()
            Next
            str.AppendLine(line)
        Next

        ' The clipboard is replaced only when at least one line was produced.
        If str.Length Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(str.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Merges all curves into one table keyed by X, sorted in ascending order. Each X maps to an
    ''' array with one slot per curve, and a slot stays Nothing if that curve has no point at that
    ''' X. For example, curve 0 with (0,1) and (1,2) plus curve 1 with (1,5) gives 0→[1, Nothing]
    ''' and 1→[2, 5]. Duplicate X values within one curve keep the last Y. numCurves returns the
    ''' column count, which is 0 for an empty graph.
    ''' </summary>
    Private Function GetDataFromGraph(ByRef numCurves As Integer) As SortedDictionary(Of Double, Double?())
        Dim data As New SortedDictionary(Of Double, Double?())
        numCurves = graphTime.GraphPane.CurveList.Count

        For curves = 0 To graphTime.GraphPane.CurveList.Count - 1
            Dim curve = graphTime.GraphPane.CurveList(curves)
            For i = 0 To curve.Points.Count - 1
                Dim point = curve.Points(i)
                If data.ContainsKey(point.X) = False Then
                    data(point.X) = New Double?(numCurves - 1) {}
                End If
                data(point.X)(curves) = point.Y
            Next
        Next

        Return data
    End Function

    Private Sub ExportTimeDataToCsv(localized As Boolean)
        SaveDialog.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
        If SaveDialog.ShowDialog() = DialogResult.OK Then
            Dim number As Integer
            Dim data = GetDataFromGraph(number)

            ' CreateText overwrites any existing file with the chosen name.
            Using file = System.IO.File.CreateText(SaveDialog.FileName)
                Dim culture As System.Globalization.CultureInfo
                If localized Then
                    culture = CommonCode.UserCulture
                Else
                    'Force to invariant use of decimal separators and list separators.
                    culture = Globalization.CultureInfo.InvariantCulture
                End If

                For Each d In data.Keys
                    Dim line As String = d.ToString(culture)
                    For curveIndex As Integer = 0 To number - 1
                        ' Columns are separated by the culture's list separator plus a space. The
                        ' invariant culture gives ", ", while the user culture may use ";" when
                        ' its decimal separator is a comma.
                        line &= culture.TextInfo.ListSeparator & " "
                        If data(d)(curveIndex) IsNot Nothing Then line &= data(d)(curveIndex).Value.ToString(culture)
                    Next
                    file.WriteLine(line)
                Next
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Resets all click state. The face evaluator is replaced with one that yields Nothing, so
    ''' reading ClickFaceIdLazy.Value never finds an empty evaluator.
    ''' </summary>
    Private Sub ClearMouseClickInfo()
        ClickEntity = Nothing
        ClickNodeId = 0
        ClickFaceIdLazy = New LazyEvaluator(Of AFace?)(Function() Nothing)
        ClickTriadPoint = 0
        ClickShiftPressed = False
        DragHappening = False

        SnappedToNodeId = 0
    End Sub

    ''' <summary>
    ''' Reads or sets whether the clicked item is selected. In geometry mode this is the picked
    ''' entity. In a model, the current selection type decides: a node by ClickNodeId, a face by the
    ''' picked face, or an element by the picked face's ElemID. With nothing applicable clicked, the
    ''' getter returns False and the setter does nothing.
    ''' </summary>
    Private Property ClickedThingIsSelected As Boolean
        Get
            If Project.GeometryActive Then
                If ClickEntity Is Nothing Then
                    Return False
                Else
                    Return ClickEntity.Selected
                End If
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Nodes And ClickNodeId > 0 Then
                Return Project.ActiveModel().NamedSelections(ClickNodeId)
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Faces And ClickFaceIdLazy.Value().HasValue Then
                Return Project.ActiveModel.NamedSelections.CurrentSelectionHasFace(ClickFaceIdLazy.Value().Value)
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Elements And ClickFaceIdLazy.Value().HasValue Then
                Return Project.ActiveModel.NamedSelections.CurrentSelectionHasElement(ClickFaceIdLazy.Value().Value.ElemID)
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Project.GeometryActive Then
                If ClickEntity Is Nothing Then
                    Return
                End If
                ClickEntity.Selected = value
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Nodes And ClickNodeId > 0 Then
                Project.ActiveModel().NamedSelections(ClickNodeId) = value
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Faces And ClickFaceIdLazy.Value().HasValue Then
                Project.ActiveModel.NamedSelections.CurrentSelectionHasFace(ClickFaceIdLazy.Value().Value) = value
            ElseIf Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Elements And ClickFaceIdLazy.Value().HasValue Then
                Project.ActiveModel.NamedSelections.CurrentSelectionHasElement(ClickFaceIdLazy.Value().Value.ElemID) = value
            End If
        End Set
    End Property

    Private Sub pnlRender_Layout(sender As Object, e As LayoutEventArgs)
        ' Skips refreshing while the form is still initializing.
        If Not IsInitializing Then
            WindowView.RefreshAll(True, False, Nothing, True)
        End If
    End Sub

    Private Sub pnlRender_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
        Dim Button = eventArgs.Button
        Dim X = eventArgs.X
        Dim Y = eventArgs.Y
        CurrentMouseLocation = eventArgs.Location
        CurrentMouseButton = Button
        MouseButtonPressed = Button

        'Save info about where the mouse is.
        ClickMouseX = X
        ClickMouseY = Y
        ' The click position is also converted to model coordinates once, here at mouse-down.
        ClickMouseModelCoords = Me.ScreenToModelCoordinates(ClickMouseX, ClickMouseY)

        'Note the time and position for dragging detection later.
        DragDistances = New MovingMean()
        DragTimes = New MovingMean()
        DragPreviousX = X
        DragPreviousY = Y
        StoreDragPoint(X, Y)

        ' Only left and right buttons re-pick what is under the cursor. Other buttons keep the
        ' previous click's pick fields.
        If Button = Windows.Forms.MouseButtons.Left Or Button = Windows.Forms.MouseButtons.Right Then
            ClickNodeId = 0
            ClickFaceIdLazy = New LazyEvaluator(Of AFace?)(Function() Nothing)
            If Project.GeometryActive Then
                ClickEntity = Project.Geometry.PickEntityByPoint(Project.DisplayInfo, X, Y)
                ' Only 0-D geometry entities (points) record a model position and its screen
                ' projection.
                If ClickEntity IsNot Nothing AndAlso TypeOf ClickEntity Is IGeomEntity0D Then
                    ClickItemModel = CType(ClickEntity, IGeomEntity0D).GlobalCoordinates()
                    ClickItemScreen = Project.DisplayInfo.ProjectPoint(ClickItemModel.ToVector3())
                Else
                    ClickItemModel = Nothing
                    ClickItemScreen = Nothing
                End If
            Else
                ClickEntity = Nothing
                ' Nodes are picked when the selection type is Nodes or the tape-measure or
                ' pick-point mode is active. Otherwise a face is picked.
                If Project.ActiveModel.NamedSelections.CurrentType = SelectionType.Nodes Or UIState.MouseMode = MouseModeType.TapeMeasure Or UIState.MouseMode = MouseModeType.PickPoint Then
                    ClickNodeId = Project.ActiveModel.PickNodeByPoint(Project.DisplayInfo, X, Y, False)
                Else
                    ' The face pick is deferred until ClickFaceIdLazy.Value is read. It uses the
                    ' ClickMouseX and ClickMouseY fields, so it picks at this click's position.
                    ClickFaceIdLazy = New LazyEvaluator(Of AFace?)(Function() Project.ActiveModel.PickFaceByPoint(Project.DisplayInfo, ClickMouseX, ClickMouseY))
                End If
                If ClickNodeId > 0 Then
                    ' Deformation is switched on only to read the displayed node position, and is
                    ' restored to its previous state afterwards.
                    Dim wasDeformEnabled = Project.ActiveModel.DeformEnabled
                    Project.ActiveModel.DeformEnabled = True
                    ClickItemModel = Project.ActiveModel.NodeCoordinatesDisplay(ClickNodeId)
                    Project.ActiveModel.DeformEnabled = wasDeformEnabled
                    ClickItemScreen = Project.DisplayInfo.ProjectPoint(ClickItemModel.ToVector3())
                Else
                    ClickItemModel = Nothing
                    ClickItemScreen = Nothing
                End If
            End If
        End If

        ClickTriadPoint = Project.DisplayInfo.TriadHitTest(X, Y)
        ' Shift state is recorded at press time for later handlers.
        ClickShiftPressed = (Control.ModifierKeys And Keys.Shift) <> 0

        DragHappening = False
        DragFirstMove = True

        'Save whether the thing clicked on was selected for drag selection.
        If UIState.MouseActionPressed(Button, "paint") Or UIState.MouseActionPressed(Button, "edgedetect") Then
            ' The selected state is captured before the selection branch below changes it, so a
            ' paint or edge-detect drag can tell whether it is adding or removing items.
            ClickedThingWasSelected = ClickedThingIsSelected
        End If

        'Activate the render control ready for drawing by the user.
        pnlRender.Focus()
        ' Focus moves to the render panel so it receives keyboard input, and any text box overlay
        ' is dismissed.
        RemoveTextBoxOverlay()

        'If this click hits a triad then rotate to an axis plane.
        If UIState.MouseActionPressed(Button, "left") And ClickTriadPoint > ViewSettings.TriadPoints.None Then
            Select Case ClickTriadPoint
                Case ViewSettings.TriadPoints.YZ
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YZ)
                Case ViewSettings.TriadPoints.ZX
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZX)
                Case ViewSettings.TriadPoints.XY
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XY)
                Case ViewSettings.TriadPoints.Iso
                    Project.DisplayInfo.RotatePreset(Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.IsometricFront))
            End Select

        ElseIf UIState.MouseActionPressed(Button, "right") And ClickTriadPoint > ViewSettings.TriadPoints.None Then
            Select Case ClickTriadPoint
                Case ViewSettings.TriadPoints.YZ
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.ZY)
                Case ViewSettings.TriadPoints.ZX
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XZ)
                Case ViewSettings.TriadPoints.XY
                    Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.YX)
                Case ViewSettings.TriadPoints.Iso
                    Project.DisplayInfo.RotatePreset(Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.IsometricBack))
            End Select

        ElseIf (UIState.MouseActionPressed(Button, "rect") Or UIState.MouseActionPressed(Button, "circle") Or UIState.MouseActionPressed(Button, "paint") Or UIState.MouseActionPressed(Button, "geometry")) And Not (Control.ModifierKeys And Keys.Control) <> 0 Then
            If Not ClickedThingIsSelected() Then
                If Project.GeometryActive Then
                    Project.Geometry.DeselectAll()
                Else
                    Project.ActiveModel.ClearSelection()
                End If
            End If
            ClickedThingIsSelected = True

        ElseIf UIState.MouseActionPressed(Button, "edgedetect") And Not (Control.ModifierKeys And Keys.Control) <> 0 And Project.AModelActive() Then
            'Need to clear an old selection before selecting new faces, or deselect all if one face is selected.
            Project.ActiveModel.ClearSelection()

            If ClickFaceIdLazy.Value().HasValue Then
                UIState.PaintFaceSelector = New SelectFacesByAngle(Project.ActiveModel)
                For Each updatedFaceId In UIState.PaintFaceSelector.SelectFaces(ClickFaceIdLazy.Value().Value, UIState.UserEdgeDetectionAngle, 0)
                    Project.ActiveModel.NamedSelections.AddFace(Nothing, updatedFaceId)
                Next
            End If
        End If

        ' The final refresh redraws the view after any rotation or selection change above.
        WindowView.RefreshAll(True, False, Nothing, True)
    End Sub

End Class
