' Handles the main form's keyboard, tree-view and menu plumbing around the 3D render panel. Arrow,
' function and page keys pan, rotate or zoom the view through Project.DisplayInfo, and each such
' step clears node highlighting and then calls MouseMoveFake so hover state follows the moved
' view. Project reset, file opening, solver shutdown and video export reset shared UIState and
' Project state and finish with WindowView.RefreshAll. The contour color-key slider is created
' lazily, sized from the display's color count and wired to MaxAndMinForSliders, which
' UpdateColorKeyRangeAdjuster must set before the slider's change handler can act.
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Math
Imports SlimDX

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Winforms Controls"

    Public WithEvents mnuFile As ToolStripMenuItem

#Region "tab configurations"

#End Region

#Region "tree"


#End Region

#End Region

#Region "3d graphics"

    Private Sub pnlRender_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ' Marking the key as an input key stops WinForms from using arrows and similar keys for
        ' focus navigation, so they reach the panel's KeyDown; Case Else resets it for keys not
        ' handled here.
        e.IsInputKey = True  'tell the system to bypass all preprocessing
        'Clean up overlay first
        RemoveTextBoxOverlay()

        'other preprocessing here
        If e.KeyCode <> Keys.ControlKey Then UIState.PaintFaceSelector = Nothing
        ' Every handled view key clears node highlighting before moving the view and then fakes a
        ' mouse move, so the hover highlight is recomputed for the new view.
        Select Case e.KeyCode
            Case Keys.Escape

                'Switching to primary mouse mode by removing modifier keys and 'escape'
                UIState.MouseMode = MouseModeType.SelectRectangle

                ' Each mode is turned off through the same menu handler the user would click, and
                ' only while the mode is on.
                If UIState.OpenCracks Then
                    mnuOpenCracks_Click(Nothing, Nothing)
                End If
                If UIState.ExplodedView Then
                    MnuExplodedView_Click(Nothing, Nothing)
                End If

                ' Restores the cursor for the primary rectangle-select mouse mode set above.
                SetGraphicsAreaCursor(False)

            Case Keys.Left
                ' ModifierKeys And Alt is nonzero only while Alt is held, so Alt+Left rotates
                ' about z by a step of 5 and plain Left pans 20 pixels.
                If (Control.ModifierKeys And Keys.Alt) Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(AxisType.z, 5, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(-20, 0)
                End If
                MouseMoveFake(True, False)

            Case Keys.Right
                If (Control.ModifierKeys And Keys.Alt) Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(AxisType.z, -5, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(20, 0)
                End If
                ' Pan and rotate call MouseMoveFake with True as the first argument; the zoom
                ' cases pass False.
                MouseMoveFake(True, False)

            Case Keys.Up
                ' Up and Down follow the same pattern as Left and Right, rotating about x with Alt
                ' and panning vertically by 20 pixels without it.
                If (Control.ModifierKeys And Keys.Alt) Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(AxisType.x, -5, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(0, -20)
                End If
                MouseMoveFake(True, False)

            Case Keys.Down
                If (Control.ModifierKeys And Keys.Alt) Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(AxisType.x, 5, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(0, 20)
                End If
                MouseMoveFake(True, False)

            ' F4 and F5 rotate about y in opposite directions by the same step, with no modifier
            ' check.
            Case Keys.F4
                UIState.UnHighlightNode()
                Project.DisplayInfo.Rotate(AxisType.y, -5, False)
                MouseMoveFake(True, False)

            Case Keys.F5
                UIState.UnHighlightNode()
                Project.DisplayInfo.Rotate(AxisType.y, 5, False)
                MouseMoveFake(True, False)

            ' The two zoom factors are reciprocal, so one step each way restores the scale: (1 /
            ' 1.5) * 1.5 = 1.
            Case Keys.PageUp, Keys.Add, Keys.Oemplus
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(1 / 1.5)
                MouseMoveFake(False, False)

            ' Keys.Next is the Page Down key.
            Case Keys.Next, Keys.Subtract, Keys.OemMinus
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(1.5)
                MouseMoveFake(False, False)

            Case Else
                'special keys that cause win forms
                'to lose events unless pre-emted
                e.IsInputKey = False
        End Select

    End Sub


    Private Sub pnlRender_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Single letters switch the selection type by reusing the toolbar button handlers.
        Select Case e.KeyCode
            Case Keys.F
                btnSelectFaces_Click(Nothing, Nothing)

            Case Keys.E
                btnSelectElements_Click(Nothing, Nothing)

            Case Keys.N
                btnSelectNodes_Click(Nothing, Nothing)

        End Select

    End Sub



    ''' <summary>
    ''' Resets UI modes, closes every other open form, clears automesh parameters and the default
    ''' component name, then refits and redraws the view and configuration tabs.
    ''' </summary>
    Public Sub NewProject()
        UIState.ExplodedView = False
        UIState.OpenCracks = False
        ClearMouseClickInfo()
        RemoveTextBoxOverlay()

        ' Forms are gathered into a list first because closing a form while enumerating
        ' Application.OpenForms changes that collection.
        Dim FormsToClose As New List(Of Form)
        For Each openForm As Form In Application.OpenForms
            If openForm IsNot Me Then
                FormsToClose.Add(openForm)
            End If
        Next


        For i = 0 To FormsToClose.Count - 1
            FormsToClose(i).Close()
        Next
        Automesh2dParameters = Nothing
        Automesh3dParameters = Nothing
        DefaultComponentName = ""

        ' The view is refit and the graph and configuration tab controls rebuilt before the final
        ' full refresh.
        Project.FitToScreen()
        WindowView.InitializeGraph()
        Project.Configurations.RenderControls(tabConfigurations)
        WindowView.RefreshAll(False, True, Nothing, True)

    End Sub

    ''' <summary>
    ''' Projects the model origin to get its screen depth, then unprojects the screen point at that
    ''' depth, so the result lies on the plane through the origin parallel to the screen.
    ''' </summary>
    Private Function ScreenToModelCoordinates(ByVal screenX As Single, ByVal screenY As Single) As VectorDouble
        'unproject on screen plane at zero model z
        'std use is for graphics scale...so don't use modelscale here

        Dim Zc As Vector3 = Project.DisplayInfo.ProjectPoint(Vector3.Zero)
        Return New VectorDouble(Project.DisplayInfo.UnProjectPoint(screenX, screenY, Zc.Z))
    End Function


#End Region

#Region "The Main Menu"

    ''' <summary>
    ''' Rebuilds the recent-file entries in the File menu from My.Settings.RecentFiles, telling them
    ''' apart from other items by the "RecentFile" tag.
    ''' </summary>
    Private Sub RefreshRecentFileList()
        Dim MenuToRemove As New List(Of ToolStripItem)
        For Each item As ToolStripItem In mnuFile.DropDownItems
            ' Items without a tag compare unequal to "RecentFile" and are kept.
            If DirectCast(item.Tag, String) = "RecentFile" Then MenuToRemove.Add(item)
        Next
        ' Removal happens in a second pass because the drop-down collection can't be changed while
        ' it is being enumerated.
        For Each item As ToolStripItem In MenuToRemove
            mnuFile.DropDownItems.Remove(item)
        Next
        For Each RecentFileName As String In My.Settings.RecentFiles
            ' New entries are appended at the end of the File drop-down in settings order, all
            ' sharing one click handler.
            Dim item = mnuFile.DropDownItems.Add(RecentFileName, Nothing, AddressOf mnuRecentFile_Click)
            item.Tag = "RecentFile"
        Next
    End Sub

#End Region

#Region "The dock panel"

    'solvers

#End Region

#Region "Form close handler"
    ''' <summary>
    ''' Closes the solver form only while it reports busy, then stops each solver object that
    ''' exists; the null-conditional calls skip solvers that were never created.
    ''' </summary>
    Public Sub StopSolver()
        If frmSolver.IsBusy Then
            frmSolver.Close()
        End If
        CcxSolverObject?.StopAndClose()
        RadiossSolverObject?.StopAndClose()
        NastranSolverObject?.StopAndClose()
        CodeAsterSolverObject?.StopAndClose()
    End Sub
#End Region

#Region "The start page buttons"

    Private Sub OpenFile(ByVal FileName As String)
        If FileName IsNot Nothing Then
            ' Script files are handled by ExecuteIfScript, and a True result ends here without
            ' touching the project.
            If ExecuteIfScript(FileName, True, True) Then Exit Sub
            ' The open is passed as a callback, so it runs through PromptSaveChanges rather than
            ' before the unsaved-changes prompt.
            Project.PromptSaveChanges(Sub()

                                          Project.OpenProjectFile(FileName, False)
                                      End Sub)
        End If
    End Sub

#End Region


#Region "Save Movie"
    Public Sub SavePicture(ByRef CaptureFile As String)
        ' RenderToFile returns a Boolean, which is discarded here.
        WindowView.RenderToFile(CaptureFile)
    End Sub
#End Region

#Region "Right-click menu options from main menu, toolbar and right-click rendering window"

    ''' <summary>
    ''' Builds a new list of menu items on each call; the three flags say which kinds of entity are
    ''' selected and decide which commands are enabled.
    ''' </summary>
    Public Function MeshToolsMenu(ByVal nodes As Boolean, ByVal faces As Boolean, ByVal elements As Boolean) As List(Of ToolStripItem)
        'Returns a standard right-click menu for any of "Mesh Tools"
        'in a rendering window, toolbar or main menu
        Dim Menu = New List(Of ToolStripItem) From
        {
            New ToolStripMenuItem("&Move/copy...", My.Resources.Copy_and_move, AddressOf mnuMoveCopy_Click),
            New ToolStripMenuItem("&Rotate/copy...", My.Resources.Copy_and_rotate, AddressOf mnuRotateCopy_Click),
            New ToolStripMenuItem("M&irror/copy...", My.Resources.mirror, AddressOf mnuMirrorCopy_Click),
            New ToolStripMenuItem("Sc&ale/copy...", My.Resources.scale, AddressOf mnuScaleCopy_Click),
            New ToolStripMenuItem("Project onto surface...", My.Resources.project_onto_surface, AddressOf mnuFitSurface_Click),
            New ToolStripMenuItem("Transfer displacements from solution...", Nothing, AddressOf mnuTransferDisplacements_Click),
            New ToolStripSeparator(),
            New ToolStripMenuItem("E&xtrude...", My.Resources.extrude, AddressOf mnuExtrude_Click)
        }
        ' Menu(Menu.Count - 1) is always the item just added; here it is Extrude, the last entry
        ' of the initializer, enabled when nodes or faces are selected.
        Menu(Menu.Count - 1).Enabled = nodes Or faces

        Menu.Add(New ToolStripMenuItem("Re&volve...", My.Resources.Revolve, AddressOf mnuRevolve_Click))
        Menu(Menu.Count - 1).Enabled = nodes Or faces

        Menu.Add(New ToolStripMenuItem("S&weep...", My.Resources.SweepIcon, AddressOf mnuSweep_Click))
        ' Sweep and Loft need faces, Hole needs nodes, Hollow needs elements or nodes, and
        ' Disconnect needs elements; items with no Enabled line stay enabled.
        Menu(Menu.Count - 1).Enabled = faces

        Menu.Add(New ToolStripMenuItem("&Loft...", Nothing, AddressOf mnuLoft_Click))
        Menu(Menu.Count - 1).Enabled = faces

        Menu.Add(New ToolStripMenuItem("&Hole...", My.Resources.hole, AddressOf mnuHole_Click))
        Menu(Menu.Count - 1).Enabled = nodes

        Menu.Add(New ToolStripSeparator())

        Menu.Add(New ToolStripMenuItem("&Hollow", Nothing, AddressOf mnuHollow_Click))
        Menu(Menu.Count - 1).Enabled = elements Or nodes

        Menu.Add(New ToolStripMenuItem("&Disconnect elements", My.Resources.disconnect_elements, AddressOf mnuDisconnect_Click))
        Menu(Menu.Count - 1).Enabled = elements

        Menu.Add(New ToolStripMenuItem("M&erge nearby nodes...", My.Resources.nodes_merge, AddressOf mnuMerge_Click))

        Menu.Add(New ToolStripMenuItem("Insert node &between", My.Resources.nodes_between, AddressOf mnuInsertBetween_Click))
        ' The chosen color is drawn transparent in that item's icon, Silver here and Fuchsia for
        ' Change element shape.
        Menu(Menu.Count - 1).ImageTransparentColor = Color.Silver

        Menu.Add(New ToolStripMenuItem("Delete &unused nodes", Nothing, AddressOf mnuDeleteUnused_Click))

        Menu.Add(New ToolStripSeparator())

        Menu.Add(New ToolStripMenuItem("Change element sha&pe...", My.Resources.ChangeType, AddressOf mnuChangeShape_Click))
        Menu(Menu.Count - 1).ImageTransparentColor = Color.Fuchsia

        Menu.Add(New ToolStripMenuItem("I&nvert", Nothing, AddressOf mnuInvert_Click))

        ' Refine is a submenu whose four entries each have their own handler.
        Dim accessRefine As New ToolStripMenuItem("Re&fine")
        Menu.Add(accessRefine)
        accessRefine.DropDown.Items.Add(New ToolStripMenuItem("x2", My.Resources.Refine, AddressOf mnuRefineX2_Click))
        accessRefine.DropDown.Items.Add(New ToolStripMenuItem("x3 (1D/2D elements only)", Nothing, AddressOf mnuRefineQuadX3_Click))
        accessRefine.DropDown.Items.Add(New ToolStripMenuItem("Custom...", Nothing, AddressOf mnuRefineCustom_Click))
        accessRefine.DropDown.Items.Add(New ToolStripMenuItem("Unrefine x2", My.Resources.unrefine, AddressOf mnuUnrefineX2_Click))

        Menu.Add(New ToolStripMenuItem("Smoo&th", Nothing, AddressOf mnuSmooth_Click))
        Menu.Add(New ToolStripMenuItem("Automesh &2D...", Nothing, AddressOf mnuAutomesh2D_Click))
        Menu.Add(New ToolStripMenuItem("Automesh &3D...", Nothing, AddressOf mnuAutomesh3D_Click))

        Return Menu
    End Function

#End Region


#Region "Graphics Unit Chooser Control"

    ''' <summary>
    ''' Adds the unit's edit control to the render panel at the given position and hooks the
    ''' caller's handler; while a chooser already exists the call is ignored, whatever unit or
    ''' handler is passed.
    ''' </summary>
    Public Sub AddGraphicsUnitChooser(ByVal locationX As Integer, ByVal locationY As Integer, ByVal unit As UnitClass, ByVal clickHandler As EventHandler)

        If GraphicsUnitChooser IsNot Nothing Then Exit Sub
        GraphicsUnitChooser = unit.UIEditControl
        GraphicsUnitChooser.Left = locationX
        GraphicsUnitChooser.Top = locationY
        AddHandler GraphicsUnitChooser.SelectedIndexChanged, clickHandler
        pnlRender.Controls.Add(GraphicsUnitChooser)
        ' Brought to front so it draws over the render panel's other content.
        GraphicsUnitChooser.BringToFront()
    End Sub

    ''' <summary>
    ''' Clearing the field lets the next AddGraphicsUnitChooser call create a chooser again.
    ''' </summary>
    Public Sub RemoveGraphicsUnitChooser()
        If GraphicsUnitChooser IsNot Nothing Then
            pnlRender.Controls.Remove(GraphicsUnitChooser)
            GraphicsUnitChooser = Nothing
        End If
    End Sub

#End Region

#Region "upper and lower bounds slider control for husk and contour plots"

    ''' <summary>
    ''' Creates the slider on first access, so any caller, including the Else branch of
    ''' UpdateColorKeyRangeAdjuster, can cause it to be built and added hidden.
    ''' </summary>
    Public ReadOnly Property ColorKeyRangeAdjuster As DoubleTrackBar
        Get
            If _ColorKeyRangeAdjuster Is Nothing Then
                _ColorKeyRangeAdjuster = New DoubleTrackBar(Project.DisplayInfo.CommonScaleFactor)
                ' Change events start disabled so the setup values below don't reach the handler;
                ' UpdateColorKeyRangeAdjuster enables them once real ranges are loaded.
                _ColorKeyRangeAdjuster.ChangeEventsDisabled = True
                _ColorKeyRangeAdjuster.Minimum = 0
                _ColorKeyRangeAdjuster.Maximum = 100
                _ColorKeyRangeAdjuster.ValueLeft = 0
                _ColorKeyRangeAdjuster.ValueRight = 0
                _ColorKeyRangeAdjuster.Name = "ColorKeyRangeAdjuster2"
                _ColorKeyRangeAdjuster.Visible = False     'otherwise it shows vertical wiggle when opening 'paint face'
                ' The slider sits in the first panel of the graphics/time splitter, in front of
                ' the other controls there.
                _spltGraphicAndTime.Panel1.Controls.Add(_ColorKeyRangeAdjuster)
                _ColorKeyRangeAdjuster.BringToFront()
                AddHandler _ColorKeyRangeAdjuster.ValueChanged, New EventHandler(AddressOf ColorKeyRangeAdjusterHandler)
            End If
            Return _ColorKeyRangeAdjuster
        End Get
    End Property

    ''' <summary>
    ''' Does nothing until UpdateColorKeyRangeAdjuster has set MaxAndMinForSliders; otherwise it
    ''' passes the right thumb value first and the left second to SetUserRange, then redraws.
    ''' </summary>
    Public Sub ColorKeyRangeAdjusterHandler(sender As Object, e As EventArgs)
        If MaxAndMinForSliders IsNot Nothing Then
            Dim TrackBar = DirectCast(sender, DoubleTrackBar)
            MaxAndMinForSliders.SetUserRange(TrackBar.ValueRightDouble, TrackBar.ValueLeftDouble)
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    Public Sub UpdateColorKeyRangeAdjuster(ByVal display As ViewSettings, ByVal model As ModelData)
        ' A Nothing result means the active solution has no range to show, and the slider is
        ' hidden.
        MaxAndMinForSliders = Project.SolutionObjects.ActiveMaxAndMin(model)
        If MaxAndMinForSliders IsNot Nothing Then
            ' Events stay off while bounds and thumbs are set in code, so these assignments don't
            ' feed back into SetUserRange.
            ColorKeyRangeAdjuster.ChangeEventsDisabled = True
            ColorKeyRangeAdjuster.BackColor = My.Settings.BackgroundColorSolution
            ColorKeyRangeAdjuster.DoubleMinimum = MaxAndMinForSliders.DisplayRangeMin
            ColorKeyRangeAdjuster.DoubleMaximum = MaxAndMinForSliders.DisplayRangeMax
            ColorKeyRangeAdjuster.ValueLeftDouble = MaxAndMinForSliders.DisplaySetMin(model.Components)
            ColorKeyRangeAdjuster.ValueRightDouble = MaxAndMinForSliders.DisplaySetMax(model.Components)

            'number of colors
            Dim keyRect = New Rectangle(CInt(display.CommonScaleFactor * 25), CInt(display.CommonScaleFactor * 31), CInt(display.CommonScaleFactor * 25), CInt(display.CommonScaleFactor * ((20 * display.NumberOfColors - 1))))
            ' Worked example with scale 1 and 10 colors: the key rectangle is (25, 31, 25, 199)
            ' and inflating by 8 gives top 23 and height 215.
            keyRect.Inflate(0, CInt(display.CommonScaleFactor * 8)) 'because underlap of 20 diams
            ColorKeyRangeAdjuster.Location = keyRect.Location
            ColorKeyRangeAdjuster.Size = keyRect.Size
            ' Same example: track top is 31 - 23 = 8 and track height is 20 * 10 - 2 = 198, so the
            ' thumbs line up with the drawn color bands.
            ColorKeyRangeAdjuster.EffectiveTrackTop = CInt(display.CommonScaleFactor * 31 - keyRect.Top)
            ColorKeyRangeAdjuster.EffectiveTrackHeight = CInt(display.CommonScaleFactor * (20 * display.NumberOfColors) - 2)

            Dim cms = New ContextMenuStrip
            cms.Items.Add("Max/min...", Nothing, AddressOf mnuColorKeyMinMax_Click)
            NamedSelectionCollection.AddFitContourScaleToSelectionMenuItem(cms, Project.ActiveSolutionModel)
            cms.Items.Add("Contour plot options...", Nothing, AddressOf mnuColorKeyColors_Click)
            ' The old menu is disposed only after the new one is attached, so the control never
            ' points at a disposed menu.
            Dim oldCms = ColorKeyRangeAdjuster.ContextMenuStrip
            ColorKeyRangeAdjuster.ContextMenuStrip = cms
            oldCms?.Dispose()

            ColorKeyRangeAdjuster.Visible = True
            ' Events are re-enabled only after all values are set, then Refresh repaints the
            ' slider at once.
            ColorKeyRangeAdjuster.ChangeEventsDisabled = False

            ColorKeyRangeAdjuster.Refresh()
        Else
            ColorKeyRangeAdjuster.Visible = False
        End If

    End Sub

#End Region

#Region "Solver and post-processing"

    'files

    Private Sub SaveVideoToFile(ByVal timeLineAnimation As Boolean)

        'Create a little MPEG video
        'It arbitrates size via a global object
        'It should be sized one time only before compression start

        Dim mpg As New MPEGFunctions
        ' The video is assembled in memory by MPEGFunctions, and the header is written only after
        ' all frames are known.
        Dim index As Integer
        Dim Duration As Integer
        Dim FrameHeight As Integer = 0
        Dim FrameWidth As Integer = 0
        Dim t0 As Date = Date.Now

        '' commence video capture ...
        SaveDialog.Filter = "MPEG files|*.mpeg;*.mpg"
        ' Cancelling the save dialog leaves before any animation flag is set.
        SaveDialog.FilterIndex = 1
        SaveDialog.FileName = ""
        If SaveDialog.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Dim VideoFileName = SaveDialog.FileName
        Dim bmpFile As String = CommonCode.TempFolder & "capture.png"

        If timeLineAnimation Then
            ' The frame count is 30 times the duration; for example, a duration of 2 gives 60
            ' frames.
            Duration = CInt(Project.Timeline.AnimationDuration * 30)
            Project.Timeline.IsAnimating = True
        Else
            Duration = CInt(UIState.AnimationTime * 30)
            UIState.IsAnimating = True
        End If
        For index = 0 To Duration - 1

            ' Frame fractions run from 0 to 1 inclusive; with 60 frames they are 0, 1/59 through
            ' 59/59. The timeline is asked first, and the UI animation only when the timeline
            ' reports no update.
            If Project.Timeline.AnimateUpdate(index / (Duration - 1)) Then
                WindowView.RefreshAll(False, True, Nothing, True)
            ElseIf UIState.AnimateUpdate(index / (Duration - 1)) Then
                WindowView.RefreshAll(False, True, Nothing, True)
            End If

            Status.Text = "Saving video frame " & (index + 1).ToString & "/" & Duration.ToString
            ' Repainting here shows the frame counter while the loop keeps the UI thread busy.
            Refresh()

            ' Each frame is rendered to the same temp PNG and read back; a failed render ends the
            ' capture early.
            If Not WindowView.RenderToFile(bmpFile) Then Exit For

            Dim bmp = New Bitmap(bmpFile)
            FrameWidth = bmp.Width
            FrameHeight = bmp.Height
            mpg.MpegMakeFrame(bmp, index)
            ' Disposing the bitmap releases its lock on the temp file so the next frame can
            ' overwrite it.
            bmp.Dispose()
        Next
        Dim arr() As Byte = mpg.getMS().ToArray
        Dim wr As New BinaryWriter(File.Create(VideoFileName))
        ' Passes the average bytes per frame and the last frame size rounded down to a multiple of
        ' 16, so 1023x767 becomes 1008x752.
        mpg.MpegWriteHeader(arr.Length \ Duration, wr, (FrameWidth \ 16) * 16, (FrameHeight \ 16) * 16)
        wr.Write(arr)
        mpg.MpegWriteEnd(wr)

        ' The animating flag set before the loop is cleared, then the view is redrawn.
        If timeLineAnimation Then
            Project.Timeline.IsAnimating = False
        Else
            UIState.IsAnimating = False
        End If

        WindowView.RefreshAll(False, True, Nothing, True)
        '' ... complete video capture

    End Sub

#End Region


    ''' <summary>
    ''' Ctrl is honored only for mouse activation; keyboard activation always acts as if Ctrl were
    ''' up.
    ''' </summary>
    Private Sub ActivateTreeNode(ByVal byMouse As Boolean, ByVal node As ManagerCustomTreeNode)
        Dim IsControlDown As Boolean
        If byMouse Then
            IsControlDown = (Control.ModifierKeys And Keys.Control) <> 0
        Else
            IsControlDown = False
        End If
        node.AfterSelect(IsControlDown)
    End Sub




    Private Sub tvManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter and F2 act only when exactly one node is selected.
                If tvManager.SelectedNodes.Count <> 1 Then Exit Sub
                DirectCast(tvManager.SelectedNodes(0), ManagerCustomTreeNode).DoDefaultAction()

            Case Keys.Apps
                If tvManager.SelectedNodes.Count <= 0 Then Exit Sub
                Dim node = tvManager.SelectedNodes(0)
                ' The context-menu key opens the menu for the first selected node at its left
                ' edge, centered vertically; with Top 40 and Bottom 56 that is y = 48.
                ShowManagerContextMenu(node.Bounds.Left, (node.Bounds.Top + node.Bounds.Bottom) \ 2)

            Case Keys.F2
                If tvManager.SelectedNodes.Count <> 1 Then Exit Sub
                DirectCast(tvManager.SelectedNodes(0), ManagerCustomTreeNode).Rename()

            Case Keys.Up, Keys.Down
                If tvManager.SelectedNodes.Count <> 1 Then Exit Sub
                ' Up and Down activate the selected node without Ctrl when exactly one node is
                ' selected.
                ActivateTreeNode(False, DirectCast(tvManager.SelectedNodes(0), ManagerCustomTreeNode))

        End Select
    End Sub

    Private Sub tvManager_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If tvManager.SelectedNodes.Count <> 1 Then Exit Sub
        ' With one node selected, the Return character is marked handled so the tree does no
        ' default processing of the Enter press already acted on in KeyDown.
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
        End If
    End Sub

    Private Sub tvManager_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowManagerContextMenu(e.X, e.Y)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            Dim point = New Point(e.X, e.Y)
            Dim node = tvManager.GetNodeAt(point)
            ' A left click activates a node only if it is already among the selected nodes.
            If node IsNot Nothing AndAlso tvManager.SelectedNodes.Contains(node) Then
                ActivateTreeNode(True, DirectCast(node, ManagerCustomTreeNode))
            End If
        End If
    End Sub

    Private Sub tvManager_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If tvManager.SelectedNodes.Count = 1 Then
            DirectCast(tvManager.SelectedNodes(0), ManagerCustomTreeNode).DoDefaultAction()
        End If
    End Sub

    Private Sub tvManager_SelectionsChanged(ByVal sender As Object, e As System.EventArgs)
        ' Sync is skipped while the right button is down, so a right-click for the context menu
        ' doesn't push the tree selection to the model; a True result from the sync triggers a
        ' redraw.
        If Not ((sender.MouseButtons And System.Windows.Forms.MouseButtons.Right) <> 0) AndAlso ComponentOperations.SyncWithTreeSelection(tvManager.SelectedNodes, (Control.ModifierKeys And Keys.Control) <> 0) Then
            WindowView.RefreshAll(False, True, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Expanding and collapsing both store the node's state, so it can be restored later.
    ''' </summary>
    Private Sub tvManagerExpandCollapse(eventSender As Object, eventArgs As TreeViewEventArgs)
        Select Case eventArgs.Action
            Case TreeViewAction.Expand
                DirectCast(eventArgs.Node, ManagerCustomTreeNode).StoreExpandedState()

            Case TreeViewAction.Collapse
                DirectCast(eventArgs.Node, ManagerCustomTreeNode).StoreExpandedState()

        End Select
    End Sub

    Private Sub tvManager_BeforeExpandCollapse(sender As Object, e As TreeViewCancelEventArgs)
        'prevent expand when user sets a check box
        'this can be disabled by registry settings so make sure it is actually clicking a check box
        If e.Action = TreeViewAction.ByMouse Then
            ' The node rectangle is widened leftward by the image width plus 4 to cover the icon
            ' and check box; with 16-pixel images, bounds at x 100 and width 60 become x 80 and
            ' width 80.
            Dim imageWidth = tvManager.ImageList.ImageSize.Width + 4
            Dim clientPosition = tvManager.PointToClient(Control.MousePosition)
            Dim node As TreeNode = tvManager.GetNodeAt(clientPosition)
            If node IsNot Nothing Then
                Dim nodeRectangle = node.Bounds
                nodeRectangle.Location = New Point(nodeRectangle.Location.X - imageWidth, nodeRectangle.Location.Y)
                nodeRectangle.Width = nodeRectangle.Width + imageWidth
                ' A click inside that widened area cancels the expand or collapse, so only clicks
                ' outside it, such as on the expand glyph, change the tree.
                If nodeRectangle.Contains(clientPosition) Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub
End Class
