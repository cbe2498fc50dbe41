' Event handlers of the main model window, which turn menu, toolbar, keyboard and tree-view input
' into calls on the shared Project, UIState, MeshTools, AutoMesh and WindowView objects. Handlers
' that change the mesh call Project.SaveForUndo before they modify Project.MDLModel, and almost
' all of them end with WindowView.RefreshAll so the view shows the new state. Several tools first
' gather the current selection and pass it to a dialog form, which does the actual work when shown
' through UIState.ShowForm. Form-level fields carry state between calls:
' PreventTreeNodeActivation, the remesh parameter objects, and the display settings saved while
' cracks are open.
Imports SlimDX

Partial Friend Class frmModel
    Inherits System.Windows.Forms.Form

    'Set to prevent triggering of TreeNode selection actions, when doing it programmatically.
    '(Is set to False by default)

    'Stored parameters for remeshing (to remember from last time)

#Region "Model Splitting wrappers"

    ''' <summary>
    ''' Gathers the selected faces and hands them to the extrude dialog, which performs the
    ''' operation. The undo snapshot is taken before the empty-selection check, so one is saved even
    ''' when the message box ends the handler.
    ''' </summary>
    Private Sub ExtrudeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExtrude.Click
        Dim cf As AFace

        Project.SaveForUndo()
        ' A separate list is built so the dialog receives a fixed set of faces rather than the
        ' live SelectedFaces() result.
        Dim face_copy As New ArrayList

        For Each cf In Project.MDLModel.SelectedFaces()
            face_copy.Add(cf)
        Next

        If face_copy.Count = 0 Then
            MsgBox("Select faces before using Extrude")
            Exit Sub
        End If

        frmExtrude.SetupForm(face_copy)
        UIState.ShowForm(frmExtrude, True)

    End Sub

    ''' <summary>
    ''' Works the same way as Extrude but opens the revolve dialog.
    ''' </summary>
    Private Sub RevolveaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRevolve.Click
        Dim cf As AFace

        Project.SaveForUndo()
        Dim face_copy As New ArrayList

        For Each cf In Project.MDLModel.SelectedFaces()
            face_copy.Add(cf)
        Next

        If face_copy.Count = 0 Then
            MsgBox("Select faces before using Revolve")
            Exit Sub
        End If

        frmRevolve.SetupForm(face_copy)
        UIState.ShowForm(frmRevolve, True)

    End Sub

    ''' <summary>
    ''' Calls MeshTools.FixIfCollapsed on each selected element, deletes any selected element whose
    ''' nodes all coincide, and then reports the counts.
    ''' </summary>
    Public Sub FixCollapsedElementsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ce As Integer

        ' Although declared as ShapeType, this array is used as counters. Slot 0 counts deletions,
        ' and each other slot counts elements whose shape changed to the ShapeType with that
        ' numeric value.
        Dim count(0 To 15) As ShapeType
        ' Counts the elements for which FixIfCollapsed returned False.
        Dim bad_count As Integer

        Project.SaveForUndo()
        For Each ce In Project.MDLModel.SelectedElements
            Dim old_shape As ShapeType = Project.MDLModel.element(ce).Shape
            If Not MeshTools.FixIfCollapsed(Project.MDLModel, ce) Then
                bad_count += 1
            End If
            ' The shape is compared before and after the call, so only elements that actually
            ' changed type are counted, indexed by their new shape.
            If old_shape <> Project.MDLModel.element(ce).Shape Then
                count(Project.MDLModel.element(ce).Shape) += 1
            End If
        Next
        Dim m As Integer
        ' The element numbers are sorted and then reversed so they are visited from highest to
        ' lowest. If deleting an element renumbers the ones after it, the numbers still to be
        ' visited stay valid. For example, with 3, 7 and 12 selected, 12 is checked first.
        Dim sel_els = New List(Of Integer)
        sel_els.AddRange(Project.MDLModel.SelectedElements)
        sel_els.Sort()
        sel_els.Reverse()
        'delete elements with all nodes the same
        For i = 0 To sel_els.Count - 1
            Dim same_nodes As Boolean = True
            ' Compares nodes 2 to EType with node 1. The element is marked for deletion only if
            ' every one of those nodes equals node 1.
            For m = 2 To Project.MDLModel.element(sel_els(i)).EType
                If Project.MDLModel.element(sel_els(i))(m) <> Project.MDLModel.element(sel_els(i))(1) Then
                    same_nodes = False
                End If
            Next
            If same_nodes Then
                'delete this element
                count(0) += 1
                Project.MDLModel.DeleteElement(sel_els(i))
            End If
        Next
        WindowView.RefreshAll()
        ' Only the slots listed here are reported. Slot 0 holds the deletions and the rest hold
        ' the new shapes.
        MsgBox(count(0) & " elements were deleted" & vbCrLf &
               count(1) & " were changed to LINE2" & vbCrLf &
               count(2) & " were changed to LINE3" & vbCrLf &
                count(3) & " were changed to TRI3" & vbCrLf &
                count(4) & " were changed to TRI6" & vbCrLf &
                count(5) & " were changed to QUAD4" & vbCrLf &
                count(6) & " were changed to QUAD8" & vbCrLf &
                count(8) & " were changed to TET4" & vbCrLf &
                count(10) & " were changed to PYR5" & vbCrLf &
                count(12) & " were changed to WEDGE6" & vbCrLf &
                bad_count & " collapsed elements could not be corrected" & vbCrLf &
                "Deleted any face loads, convections, radiations or Robin boundary conditions on the changed elements.")
    End Sub

#End Region

#Region "Refine menu items"

    ''' <summary>
    ''' Refines the selected elements in place, with an undo snapshot saved first.
    ''' </summary>
    Public Sub RefineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRefine.Click
        Project.SaveForUndo()
        MeshTools.Refine(Project.MDLModel, Project.MDLModel.SelectedElements(True, True))
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Opens the custom subdivision form non-modally and saves no undo snapshot here.
    ''' </summary>
    Public Sub RefineCustomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UIState.ShowForm(frmCurvedSubdivide, False)
    End Sub

#End Region

#Region "Various Key Presses (Not handled by menu shortcuts)"

    ''' <summary>
    ''' Keyboard navigation for the render panel. Arrow keys pan, Alt+Left/Right rotates about the
    ''' point under the panel centre, Alt+Up/Down and F4/F5 rotate, and PageUp/PageDown zoom. Every
    ''' handled key also clears the node highlight and refreshes the view.
    ''' </summary>
    Private Sub pnlRender_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles pnlRender.PreviewKeyDown
        ' PanAmount is in pixels and RotateAmount is passed as the rotation angle. ZoomFactor 1.5
        ' means PageUp scales by 1/1.5 (about 0.667) and PageDown by 1.5.
        Dim PanAmount As Double = 20
        Dim RotateAmount As Double = 15
        Dim ZoomFactor As Double = 1.5
        Dim center_screen As New Vector3

        ' Marking the key as an input key makes WinForms deliver arrows and similar keys to the
        ' panel's key handling instead of using them for focus navigation. The Case Else branch
        ' sets this back to False for keys not handled here.
        e.IsInputKey = True
        UIState.NoteNearMouse = ""

        Select Case e.KeyCode
            Case Keys.Escape
                UIState.MouseMode = MouseModeType.SelectRectangle
                'close any open cracks
                If UIState.OpenCracks Then
                    OpenCracksToolStripMenuItem_Click(Nothing, Nothing)
                End If

            Case Keys.PageUp
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(CSng(1 / ZoomFactor))
                WindowView.RefreshAll()
            Case Keys.PageDown
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(CSng(ZoomFactor))
                WindowView.RefreshAll()
            Case Keys.Right
                If (Control.ModifierKeys And Keys.Alt) <> 0 Then
                    ' Projects the panel centre at depth 0 back into model space to get the pivot
                    ' point. For an 800x600 panel this is pixel (400, 300).
                    Project.DisplayInfo.UnProject(pnlRender.ClientSize.Width / 2, pnlRender.ClientSize.Height / 2, 0, center_screen)
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.RotateAboutPoint(3, -RotateAmount, center_screen.X, center_screen.Y, center_screen.Z, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(PanAmount, 0)
                End If
                WindowView.RefreshAll()
            Case Keys.Left
                If (Control.ModifierKeys And Keys.Alt) <> 0 Then
                    Project.DisplayInfo.UnProject(pnlRender.ClientSize.Width / 2, pnlRender.ClientSize.Height / 2, 0, center_screen)
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.RotateAboutPoint(3, RotateAmount, center_screen.X, center_screen.Y, center_screen.Z, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(-PanAmount, 0)
                End If
                WindowView.RefreshAll()
            Case Keys.Up
                If (Control.ModifierKeys And Keys.Alt) <> 0 Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(1, -RotateAmount, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(0, -PanAmount)
                End If
                WindowView.RefreshAll()
            Case Keys.Down
                If (Control.ModifierKeys And Keys.Alt) <> 0 Then
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.Rotate(1, RotateAmount, False)
                Else
                    UIState.UnHighlightNode()
                    Project.DisplayInfo.PanPixels(0, PanAmount)
                End If
                WindowView.RefreshAll()

            Case Keys.F4
                UIState.UnHighlightNode()
                Project.DisplayInfo.Rotate(2, -RotateAmount, False)
                WindowView.RefreshAll()
            Case Keys.F5
                UIState.UnHighlightNode()
                Project.DisplayInfo.Rotate(2, RotateAmount, False)
                WindowView.RefreshAll()

            Case Else
                e.IsInputKey = False
        End Select

    End Sub

#End Region

#Region "CreateMenu Menu Commands"

#Region "Invert"

    Public Sub InvertToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Dim el As Integer
        Project.SaveForUndo()
        For Each el In Project.MDLModel.SelectedElements(True, True)
            MeshTools.Invert(Project.MDLModel, el)
        Next
        WindowView.RefreshAll()

    End Sub

#End Region

#End Region

#Region "Main Toolbar"

    ''' <summary>
    ''' Flips the UI animation flag. The actual frame stepping happens in tmrAnimation_Tick.
    ''' </summary>
    Private Sub btnAnimate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnimate.ButtonClick
        UIState.IsAnimating = Not UIState.IsAnimating
        WindowView.RefreshAll()

    End Sub

    Private Sub btnVectorArrows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVectorArrows.Click
        Project.DisplayInfo.VectorField = Not Project.DisplayInfo.VectorField
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Both buttons share this handler, and the sender's Name decides the action. Undeflected turns
    ''' off deformed display and zeroes the deform factor. Deflected refreshes the deformed-shape
    ''' dialog before showing it.
    ''' </summary>
    Private Sub Toolbar2_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UndeflectedButton.Click, DeflectedButton.Click
        Dim Button As System.Windows.Forms.ToolStripButton = CType(eventSender, System.Windows.Forms.ToolStripButton)
        Select Case Button.Name
            Case UndeflectedButton.Name
                Project.DisplayInfo.DefUnDef = False
                Project.GPHModel.DeformFactor = 0
                WindowView.RefreshAll()
            Case DeflectedButton.Name
                frmDeformed.RefreshForm()
                UIState.ShowForm(frmDeformed, True)
        End Select
    End Sub

    Private Sub btnDefUnDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefUnDef.Click
        Project.DisplayInfo.DefUnDef = Not Project.DisplayInfo.DefUnDef
        WindowView.RefreshAll()
    End Sub

#End Region

#Region "View Menu"
    ''' <summary>
    ''' The file name is passed straight to WindowView.RenderToFile.
    ''' </summary>
    Public Sub SavePicture(ByRef CaptureFile As String)
        WindowView.RenderToFile(CaptureFile)
    End Sub


    Private Sub XYOrientationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XYOrientationToolStripMenuItem.Click
        Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ2D)
        WindowView.RefreshAll()
    End Sub

    Private Sub IsometricToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IsometricToolStripMenuItem.Click
        Project.DisplayInfo.RotatePreset(ViewSettings.PresetRotations.XYplusZ3D)
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Toggles open-crack display. On entry it saves HiddenLine and ThickShells and forces them to
    ''' True and False.
    ''' </summary>
    Private Sub OpenCracksToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenCracksToolStripMenuItem.Click
        UIState.OpenCracks = Not UIState.OpenCracks
        If UIState.OpenCracks Then
            'Get current values, and force them to visible
            PreviousHiddenLine = Project.DisplayInfo.HiddenLine
            PreviousThickShells = Project.DisplayInfo.ThickShells
            Project.DisplayInfo.HiddenLine = True
            Project.DisplayInfo.ThickShells = False
        Else
            'Restore previous values
            If Project.DisplayInfo.HiddenLine Then Project.DisplayInfo.HiddenLine = PreviousHiddenLine
            If Not Project.DisplayInfo.ThickShells Then Project.DisplayInfo.ThickShells = PreviousThickShells
        End If
        WindowView.RefreshAll()
    End Sub

#End Region

#Region "Insert Menu"

#Region "Others"

    ''' <summary>
    ''' The undo snapshot is taken before the dialog opens, because the dialog adds geometry to the
    ''' model.
    ''' </summary>
    Private Sub EquationBasedCurveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EquationBasedCurveToolStripMenuItem.Click
        Project.SaveForUndo()
        UIState.ShowForm(frmEquationCurve, True)
        WindowView.RefreshAll()
    End Sub

#End Region

#End Region

#Region "Tools Menu commands"

    ''' <summary>
    ''' Routes the toolbar button through the same path as the tape-measure menu item.
    ''' </summary>
    Private Sub btnTapeMeasure_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTapeMeasure.Click
        MouseMenuItemClick(mnuTapeMeasure, Nothing)
    End Sub

    ''' <summary>
    ''' Remeshes the selected 2D elements. Remesh2dParameters is a form field, so the values entered
    ''' last time are offered again. It is created lazily on first use and converted to the model's
    ''' default unit system.
    ''' </summary>
    Public Sub Remesh2DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim res As DialogResult
        'dummy object to store settings
        If Remesh2dParameters Is Nothing Then
            Remesh2dParameters = New MesherParameters
            Remesh2dParameters.ChangeUnits(Project.MDLModel.DefaultUnitSystem, False)
        End If

        Dim remesh_form As frmCADmesher = New frmCADmesher()

        remesh_form.SetValues("2d", Remesh2dParameters)
        res = UIState.ShowForm(remesh_form, True)
        If res = DialogResult.OK Then
            ' The snapshot is saved only after the user confirms, so cancelling the dialog leaves
            ' the undo history unchanged.
            Project.SaveForUndo()
            'get new settings
            Remesh2dParameters = remesh_form.GetValues()


            AutoMesh.Remesh2D(Project.MDLModel, Project.MDLModel.SelectedElements(True, True), Remesh2dParameters)

            ' UpdateUnitSystem runs between StartSuggestingUnits and FinishSuggestingUnits, so the
            ' remesh parameters can feed unit suggestions back into the model's unit system.
            Project.MDLModel.DefaultUnitSystem.StartSuggestingUnits(False)
            Remesh2dParameters.UpdateUnitSystem(Project.MDLModel.DefaultUnitSystem)
            Project.MDLModel.DefaultUnitSystem.FinishSuggestingUnits()
            WindowView.RefreshAll()
        End If
    End Sub

    ''' <summary>
    ''' Converts the selected elements to shells only when SelectedFaces() is empty. Otherwise it
    ''' shows the message box and changes nothing.
    ''' </summary>
    Public Sub ConvertVolumeToSurfaceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Project.MDLModel.SelectedFaces().Count = 0 Then
            Project.SaveForUndo()
            MeshTools.ConvertVolumesToShells(Project.MDLModel, Project.MDLModel.SelectedElements(True, True))
            WindowView.RefreshAll()
        Else
            MsgBox("Select elements first")
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as the 2D remesh but keeps its own Remesh3dParameters and calls
    ''' AutoMesh.Remesh3D. The view is refreshed only when Remesh3D reports success, while the
    ''' unit-system update runs either way.
    ''' </summary>
    Public Sub MeshClosedSurfaceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim res As DialogResult

        Dim remesh_form As New frmCADmesher()


        If Remesh3dParameters Is Nothing Then
            Remesh3dParameters = New MesherParameters
            Remesh3dParameters.ChangeUnits(Project.MDLModel.DefaultUnitSystem, False)
        End If

        ' "dummy.stl" is passed where the 2D path passes "2d".
        remesh_form.SetValues("dummy.stl", Remesh3dParameters)
        res = UIState.ShowForm(remesh_form, True)
        If res = DialogResult.OK Then
            Project.SaveForUndo()
            'get new settings
            Remesh3dParameters = remesh_form.GetValues()

            Dim done As Boolean = AutoMesh.Remesh3D(Project.MDLModel, Project.MDLModel.SelectedElements(True, True), Remesh3dParameters)

            If done Then
                WindowView.RefreshAll()
            End If

            Project.MDLModel.DefaultUnitSystem.StartSuggestingUnits(False)
            Remesh3dParameters.UpdateUnitSystem(Project.MDLModel.DefaultUnitSystem)
            Project.MDLModel.DefaultUnitSystem.FinishSuggestingUnits()

        End If
    End Sub

    ''' <summary>
    ''' Delegates to the node's own AfterSelect unless the selection was set programmatically with
    ''' PreventTreeNodeActivation raised.
    ''' </summary>
    Private Sub tvManager_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvManager.AfterSelect
        If PreventTreeNodeActivation Then Exit Sub

        CType(tvManager.SelectedNode, ManagerCustomTreeNode).AfterSelect()
    End Sub

    Private Sub tvManager_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tvManager.KeyDown
        If tvManager.SelectedNode Is Nothing Then Exit Sub

        ' Return runs the node's default action. The Apps (context-menu) key opens the node's menu
        ' at its left edge, halfway down. For Bounds.Top 40 and Bottom 58, the point is (Left,
        ' 49).
        Select Case e.KeyCode
            Case Keys.Return
                CType(tvManager.SelectedNode, ManagerCustomTreeNode).DoDefaultAction()

            Case Keys.Apps
                CType(tvManager.SelectedNode, ManagerCustomTreeNode).ShowContextMenu(New Point(tvManager.SelectedNode.Bounds.Left, CInt((tvManager.SelectedNode.Bounds.Top + tvManager.SelectedNode.Bounds.Bottom) / 2)))


        End Select
    End Sub

    ''' <summary>
    ''' Marks Return as handled in KeyPress so no further default processing happens. The action
    ''' itself already ran in KeyDown.
    ''' </summary>
    Private Sub tvManager_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tvManager.KeyPress
        If tvManager.SelectedNode Is Nothing Then Exit Sub

        If e.KeyChar = Chr(Keys.Return) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A right-click selects the node under the mouse without running its AfterSelect action. The
    ''' flag is raised only around the assignment, so the AfterSelect handler exits early for this
    ''' one change.
    ''' </summary>
    Private Sub tvManager_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tvManager.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub

        Dim pt As New Point(e.X, e.Y)
        Dim ClickedNode As ManagerCustomTreeNode = CType(tvManager.GetNodeAt(pt), ManagerCustomTreeNode)
        If ClickedNode Is Nothing Then Exit Sub

        PreventTreeNodeActivation = True
        tvManager.SelectedNode = ClickedNode
        PreventTreeNodeActivation = False
    End Sub

    ''' <summary>
    ''' A right-click shows the menu of the node selected in MouseDown.
    ''' </summary>
    Private Sub tvManager_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvManager.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If tvManager.SelectedNode IsNot Nothing Then
                CType(tvManager.SelectedNode, ManagerCustomTreeNode).ShowContextMenu(New Point(e.X, e.Y))
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            'Clicking stops edit state. However
            'if you click the selected node, that gives edit state
            'so selecting a node hasn't previously initiated edit
            'so need to force selected node code here.
            Dim pt As New Point(e.X, e.Y)
            ' Clicking the node that is already selected raises no AfterSelect event, so its
            ' AfterSelect is called directly here.
            Dim clickedNode As TreeNode = tvManager.GetNodeAt(pt)
            If clickedNode IsNot Nothing Then
                If clickedNode.Equals(tvManager.SelectedNode) Then
                    CType(tvManager.SelectedNode, ManagerCustomTreeNode).AfterSelect()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click runs the same default action as pressing Return.
    ''' </summary>
    Private Sub tvManager_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tvManager.DoubleClick
        If tvManager.SelectedNode Is Nothing Then Exit Sub

        CType(tvManager.SelectedNode, ManagerCustomTreeNode).DoDefaultAction()
    End Sub

    ''' <summary>
    ''' Both expand and collapse make the node record its current expanded state.
    ''' </summary>
    Private Sub tvManagerExpandCollapse(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvManager.AfterCollapse, tvManager.AfterExpand
        Select Case eventArgs.Action
            Case TreeViewAction.Expand
                CType(eventArgs.Node, ManagerCustomTreeNode).StoreExpandedState()
            Case TreeViewAction.Collapse
                CType(eventArgs.Node, ManagerCustomTreeNode).StoreExpandedState()
        End Select
    End Sub

    ''' <summary>
    ''' Cancels expand/collapse when the mouse is over the node's label or icon, so a click there
    ''' does not toggle the node. Only the area to the left, such as the plus/minus glyph, toggles
    ''' it.
    ''' </summary>
    Private Sub tvManager_BeforeExpandCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvManager.BeforeCollapse, tvManager.BeforeExpand
        'Don't allow context menu and expand-collapse on same click
        'Get the clicked node
        Dim ImageWidth As Integer = tvManager.ImageList.ImageSize.Width + 4
        Dim CPnt As System.Drawing.Point = tvManager.PointToClient(MousePosition)
        Dim CNode As TreeNode = tvManager.GetNodeAt(CPnt)
        'Exit if no node is hit
        If CNode Is Nothing Then Exit Sub
        'compute the rectangle, representing the clickable zone,
        'to expand/collapse the node: include the image too
        Dim NodeRect As Rectangle = CNode.Bounds
        ' Widens the node bounds leftward by the image width plus 4 pixels. With 16-pixel images
        ' and bounds at X=50, width 80, the zone becomes X=30, width 100.
        NodeRect.Location = New Point(NodeRect.Location.X - ImageWidth, NodeRect.Location.Y)
        NodeRect.Width += ImageWidth
        'if the click was inside that zone, then cancel the event
        If NodeRect.Contains(CPnt) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Disconnects the selected elements. It requires at least one element and saves an undo
    ''' snapshot before changing the mesh.
    ''' </summary>
    Private Sub DisconnectToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Project.MDLModel.SelectedElements(False, False).Count > 0 Then
            Project.SaveForUndo()
            MeshTools.DisconnectElements(Project.MDLModel, Project.MDLModel.SelectedElements(False, False))
            WindowView.RefreshAll()
        Else
            MsgBox("Select elements first")
        End If

    End Sub

    Private Sub cmdPlayPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPlayPause.Click
        Project.Timeline.IsAnimating = Not Project.Timeline.IsAnimating
    End Sub

    ''' <summary>
    ''' Advances the timeline first. The UI animation is stepped only if the timeline reports no
    ''' change, because ElseIf skips the second call. A refresh happens whenever either call returns
    ''' True.
    ''' </summary>
    Private Sub tmrAnimation_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnimation.Tick
        If Project.Timeline.AnimateUpdate(-1) Then
            WindowView.RefreshAll()
        ElseIf UIState.AnimateUpdate(-1) Then
            WindowView.RefreshAll()
        End If
    End Sub


    ''' <summary>
    ''' An empty reply, which includes pressing Cancel, leaves the duration unchanged. Otherwise the
    ''' text is parsed with ValDbl.
    ''' </summary>
    Private Sub mnuAnimationDuration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAnimationDuration.Click
        Dim ret As String = InputBox("Cycle time (s)", "", CStr(Project.Timeline.AnimationDuration))
        If ret = "" Then Exit Sub
        Project.Timeline.AnimationDuration = ValDbl(ret)
    End Sub

    ''' <summary>
    ''' Keeps the menu check mark in step with the ShowAxes flag after toggling it.
    ''' </summary>
    Private Sub mnuShowOrigin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ShowOriginToolStripMenuItem.Click
        Project.DisplayInfo.ShowAxes = Not Project.DisplayInfo.ShowAxes
        ShowOriginToolStripMenuItem.Checked = Project.DisplayInfo.ShowAxes
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Loads the current display settings into the colour dialog before showing it, then refreshes.
    ''' </summary>
    Private Sub ColorsAndColorPlotToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorsToolStripMenuItem.Click
        frmSetCo.LoadSettings(Project.DisplayInfo)
        UIState.ShowForm(frmSetCo, True)
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Lofts from the selected faces. The undo snapshot is saved only after a face selection exists
    ''' and the input dialog has been confirmed.
    ''' </summary>
    Private Sub LoftToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cf As AFace

        Dim face_copy As New ArrayList

        For Each cf In Project.MDLModel.SelectedFaces()
            face_copy.Add(cf)
        Next

        If face_copy.Count = 0 Then
            MsgBox("Error: No faces selected. First select the faces to loft from, then use the Loft tool again.")
            Exit Sub
        End If

        ' Returns three numbers: the subdivision count, a node in the selected faces, and the node
        ' it corresponds to. A Nothing result means the dialog was cancelled.
        Dim ret As Double() = CustomInputBox("Loft", Nothing, "Number of subdivisions", 1, QuantityType.Dimensionless, "A node in selected faces", 1, QuantityType.Dimensionless, "The corresponding node", 1, QuantityType.Dimensionless)

        If ret Is Nothing Then
            Exit Sub
        End If

        Project.SaveForUndo()
        ' The loft receives the node-number offset, not the two nodes. For example, node 10 paired
        ' with node 25 gives 15.
        MeshTools.Loft(Project.MDLModel, face_copy, CInt(ret(0)), CInt(ret(2) - ret(1)))

        WindowView.RefreshAll()

    End Sub

#End Region

#Region "Select Menu"


    ''' <summary>
    ''' The three selection buttons set the selection type on the current model and switch to
    ''' rectangle-or-circle picking. All three do nothing while geometry is active.
    ''' </summary>
    Private Sub btnSelectNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectNodes.Click, mnuSelectNodes.Click
        If Project.GeometryActive Then Exit Sub
        Project.CurrentModel.NamedSelections.CurrentType(Project.CurrentModel) = SelectionType.Nodes
        UIState.SelectRectangleOrCircle()
    End Sub


    Private Sub btnSelectFaces_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFaces.Click, mnuSelectFaces.Click
        If Project.GeometryActive Then Exit Sub
        Project.CurrentModel.NamedSelections.CurrentType(Project.CurrentModel) = SelectionType.Faces
        UIState.SelectRectangleOrCircle()
    End Sub

    Private Sub btnSelectElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectElements.Click, mnuSelectElements.Click
        If Project.GeometryActive Then Exit Sub
        Project.CurrentModel.NamedSelections.CurrentType(Project.CurrentModel) = SelectionType.Elements
        UIState.SelectRectangleOrCircle()
    End Sub

    ''' <summary>
    ''' After QuickQuad, an element count of 1 is taken as a newly created model, so the view is
    ''' fitted to it.
    ''' </summary>
    Private Sub QuickQuadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuickQuadToolStripMenuItem.Click
        Project.SaveForUndo()
        MeshTools.QuickQuad(Project.MDLModel)
        If Project.MDLModel.NEGESGlobal = 1 Then
            'this is the creation of a struct model, so fit to screen
            Project.FitToScreen()
        End If
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Works the same way as QuickQuad but builds hex elements.
    ''' </summary>
    Private Sub QuickHexToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuickHexToolStripMenuItem.Click
        Project.SaveForUndo()
        MeshTools.QuickHex(Project.MDLModel)
        If Project.MDLModel.NEGESGlobal = 1 Then
            'this is the creation of a struct model, so fit to screen
            Project.FitToScreen()
        End If
        WindowView.RefreshAll()
    End Sub

    Private Sub InvertSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvertSelectionToolStripMenuItem.Click
        Project.MDLModel.NamedSelections.InvertSelection(Project.MDLModel)
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Selects everything by clearing the current selection and then inverting it.
    ''' </summary>
    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        If Project.GeometryActive Then Exit Sub
        Project.CurrentModel.NamedSelections.ClearCurrent()
        Project.CurrentModel.NamedSelections.InvertSelection(Project.CurrentModel)
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Pre-fills the input box with the current element selection as a compact list. It then
    ''' replaces the selection with the parsed numbers, skipping any outside 1 to NEGESGlobal. For
    ''' example, "1-5,10" on a 7-element model selects 1 to 5.
    ''' </summary>
    Private Sub mnuSelectElementsByNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectElementsByNumber.Click
        If Project.GeometryActive Then Exit Sub

        Dim defa As String = GenerateCompactList(Project.CurrentModel.SelectedElements(False, False), 0)
        Dim ret As String = InputBox("Enter element numbers eg: 1-5,10", "Select Elements", defa)

        If ret = "" Then Exit Sub

        ' The old selection is cleared before the type is switched, so no entries of another type
        ' remain.
        Project.CurrentModel.ClearSelection()
        Project.CurrentModel.NamedSelections.CurrentType(Project.CurrentModel) = SelectionType.Elements

        Dim els As IEnumerable(Of Integer) = ParseCompactList(ret)
        For Each el As Integer In els
            If el <= Project.CurrentModel.NEGESGlobal And el >= 1 Then Project.CurrentModel.NamedSelections.AddElement(Nothing, el)
        Next

        WindowView.RefreshAll()

    End Sub


    ''' <summary>
    ''' The three shell menu items share frmComp and differ only in the shape name passed to
    ''' SetupForm. Each saves an undo snapshot first and fits the view after the dialog closes.
    ''' </summary>
    Private Sub SemiellipsoidalShellToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SemiellipsoidalShellToolStripMenuItem.Click
        Project.SaveForUndo()
        frmComp.SetupForm("Semi Ellipsoid")
        UIState.ShowForm(frmComp, True)
        Project.FitToScreen()
        WindowView.RefreshAll()
    End Sub

    Private Sub TorisphericalShellToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TorisphericalShellToolStripMenuItem.Click
        Project.SaveForUndo()
        frmComp.SetupForm("Torisphere")
        UIState.ShowForm(frmComp, True)
        Project.FitToScreen()
        WindowView.RefreshAll()
    End Sub

    Private Sub SphericalShellToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SphericalShellToolStripMenuItem.Click
        Project.SaveForUndo()
        frmComp.SetupForm("Sphere")
        UIState.ShowForm(frmComp, True)
        Project.FitToScreen()
        WindowView.RefreshAll()
    End Sub

#End Region

End Class
