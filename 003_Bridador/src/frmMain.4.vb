' Turns mouse activity over the render panel into selection, node dragging, face painting, tape
' measuring, view rotation, panning and zooming, and hover highlighting. A move goes through
' HandleMouseMove in a fixed order: record the pointer, decide whether a drag has begun, do the
' work for the current mouse mode, apply rotate, pan or zoom, do hover highlighting when no
' registered button is held, store the drag point, then refresh the view. The click fields
' (ClickMouseX/Y, ClickNodeId, ClickEntity, ClickShiftPressed, ClickTriadPoint) are only read
' here. pnlRender_MouseUp settles each press as a click or a drag, then clears DragHappening and
' MouseButtonPressed, which ends the drag. The wheel handler and MouseMoveFake both send the last
' pointer state back through HandleMouseMove.
Imports CodersLab.Windows.Controls
Imports HDF.PInvoke
Imports SlimDX
Imports System.Diagnostics.Eventing.Reader
Imports System.Net.Mail
Imports System.Reflection
Imports System.Runtime.Remoting.Channels
Imports System.Threading
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Xml.Serialization

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the move handling again for the last recorded pointer position and button, so hover,
    ''' highlighting and the refresh catch up after a view change that had no real mouse event.
    ''' </summary>
    Public Sub MouseMoveFake(canReuseRotatableVertexBuffers As Boolean, Optional skipSlowies As Boolean = False)
        ' The click count and delta are zero; the button is whatever the last real event reported,
        ' so a drag in progress is replayed as a drag.
        Dim mouseArgs As New MouseEventArgs(CurrentMouseButton, 0, CurrentMouseLocation.X, CurrentMouseLocation.Y, 0)
        HandleMouseMove(mouseArgs, canReuseRotatableVertexBuffers, skipSlowies)
    End Sub

    ''' <summary>
    ''' Real mouse moves always allow vertex buffers to be reused and never skip slow hover work at
    ''' the start, but rotate and pan below still turn skipSlowies on.
    ''' </summary>
    Private Sub pnlRender_MouseMove(unused As Object, eventArgs As Windows.Forms.MouseEventArgs)
        HandleMouseMove(eventArgs, True, False)
    End Sub

    Private Sub HandleMouseMove(eventArgs As Windows.Forms.MouseEventArgs, canReuseRotatableVertexBuffers As Boolean, skipSlowies As Boolean)
        ' Each move gets a new profiler; the sections opened below are reported near the end only
        ' when time profiling is enabled.
        CommonCode.EventTimer = New TimeProfiler("HandeMouseMove")

        Dim refreshAll As Boolean = False
        CurrentMouseLocation = eventArgs.Location
        CurrentMouseButton = eventArgs.Button

        ' The event's button counts only if it matches MouseButtonPressed, the button recorded
        ' when it was pressed; otherwise the move is treated as buttonless. MouseUp resets
        ' MouseButtonPressed to None, so moves after a release take the hover path further down.
        Dim currentMouseButtonMasked As Windows.Forms.MouseButtons = If(eventArgs.Button = MouseButtonPressed, eventArgs.Button, Windows.Forms.MouseButtons.None)

        Dim model As ModelData
        ' model stays Nothing when no model is active.
        If Project.AModelActive() Then model = Project.ActiveModel()

        ' Cleared on every move so the footer shows only the coordinates this move sets.
        UIState.ClearMouseCoordinates()

        ' The threshold is more than 5 pixels on either axis from the press point. For a click at
        ' (100,100), a move to (104,103) is still a click and a move to (106,100) is a drag. Once
        ' set, DragHappening stays True until MouseUp.
        If (UIState.MouseActionPressed(currentMouseButtonMasked, "rect") Or UIState.MouseActionPressed(currentMouseButtonMasked, "circle") Or UIState.MouseActionPressed(currentMouseButtonMasked, "paint")) AndAlso (Math.Abs(eventArgs.X - ClickMouseX) > 5 Or Math.Abs(eventArgs.Y - ClickMouseY) > 5) Then
            'Has the mouse been moved far enough so we can register it as a drag, not a click?

            DragHappening = True
        End If

        ' On the first move of a selection drag without Ctrl, the old selection is cleared so the
        ' rubber band or brush replaces it. For node selections this happens only with Shift held,
        ' because a plain drag on nodes moves them instead. DragFirstMove is cleared at the end of
        ' this method once a drag is under way, so this clearing runs once per drag.
        If (UIState.MouseActionPressed(currentMouseButtonMasked, "rect") Or UIState.MouseActionPressed(currentMouseButtonMasked, "circle") Or UIState.MouseActionPressed(currentMouseButtonMasked, "paint")) And ((Project.AModelActive() AndAlso model.NamedSelections.CurrentType <> SelectionType.Nodes) Or ClickShiftPressed) And (Control.ModifierKeys And Keys.Control) = 0 And DragFirstMove And DragHappening Then

            'either add to existing face selection or create a new one
            If Project.GeometryActive Then
                Project.Geometry.DeselectAll()
            Else
                model.ClearSelection()
            End If
            refreshAll = True
        End If

        Select Case UIState.MouseMode
            Case MouseModeType.SelectDefault, MouseModeType.SelectCircle

                If UIState.MouseActionPressed(currentMouseButtonMasked, "rect") Or UIState.MouseActionPressed(currentMouseButtonMasked, "circle") Then

                    ' Ctrl-dragging in geometry mode or on nodes marks the clicked item as
                    ' selected on the first drag move.
                    If (Project.GeometryActive OrElse model.NamedSelections.CurrentType = SelectionType.Nodes) And (Control.ModifierKeys And Keys.Control) <> 0 And Not ClickShiftPressed And DragFirstMove And DragHappening Then

                        ClickedThingIsSelected = True

                    End If

                    ' Until the pointer passes the drag threshold, only a refresh is requested.
                    If DragHappening = False Then
                        ' Node-drag branch: it needs an active model outside post-processing, node
                        ' selection, a clicked node, no Shift, and neither open cracks nor
                        ' exploded view.
                        refreshAll = True
                    ElseIf (Project.AModelActive() AndAlso Not Project.PostProActive AndAlso model.NamedSelections.CurrentType = SelectionType.Nodes AndAlso ClickNodeId > 0) And ClickShiftPressed = False And Not (UIState.OpenCracks Or UIState.ExplodedView) Then

                        'I want to keep the displacement distance the same despite the move resulting in a new snapped to point.
                        'In other words, keep all the dragged nodes at the same distance from the snapped-to node as they were from the pointer.

                        If DragFirstMove Then Project.SaveForUndo()

                        'How far were the dragged nodes from the pointer initially?
                        Dim xtol As Single = ClickMouseX - ClickItemScreen.X 'This point will stay the same
                        ' xtol and ytol are the pointer's offset from the clicked node's screen
                        ' position at the press. Subtracting them from the current pointer gives
                        ' where the node itself should now be. For a click at (200,150) on a node
                        ' at (196,152), xtol is 4 and ytol is -2, so a pointer at (260,170) looks
                        ' for a snap node at (256,172).
                        Dim ytol As Single = ClickMouseY - ClickItemScreen.Y

                        'Where is the snapped-to point?
                        Dim newSnappedTo As Integer = model.PickNodeByPoint(Project.DisplayInfo, eventArgs.X - xtol, eventArgs.Y - ytol, True)

                        Dim displacement As VectorDouble
                        Dim newSnappedToCoords As VectorDouble
                        ' When a node is found there, the displacement puts the clicked node
                        ' exactly on it, and SnappedToNodeId records the node so MouseUp can offer
                        ' a merge.
                        If newSnappedTo > 0 Then
                            newSnappedToCoords = model.Mesh.Coordinates(newSnappedTo)
                            displacement = newSnappedToCoords.Minus(model.Mesh.Coordinates(ClickNodeId))
                            SnappedToNodeId = newSnappedTo
                        Else
                            ' With no snap node, the target is unprojected at the clicked point's
                            ' original screen depth, so the node moves in a plane parallel to the
                            ' screen.
                            Dim screenZ As Single = Project.DisplayInfo.ProjectPoint(ClickItemModel.ToVector3).Z
                            Dim newSnappedTo0 As New VectorDouble(Project.DisplayInfo.UnProjectPoint(New Vector3(eventArgs.X - xtol, eventArgs.Y - ytol, screenZ)))
                            ' DeformEnabled is on only around this coordinate read and is switched
                            ' off straight after, the same bracketing used elsewhere in this file.
                            model.DeformEnabled = True
                            Dim ClickNodeCoordinates2 As VectorDouble = model.Mesh.Coordinates(ClickNodeId)
                            model.DeformEnabled = False
                            displacement = newSnappedTo0.Minus(ClickNodeCoordinates2)
                            SnappedToNodeId = 0
                        End If

                        ' Every selected node gets the same displacement, so the selection moves
                        ' as a rigid group.
                        For Each nodeId As Integer In model.SelectedNodes(False, False)
                            model.Mesh.Coordinates(nodeId) = model.Mesh.Coordinates(nodeId).Plus(displacement)
                        Next

                        ' The footer shows the clicked node's new position, not the pointer's.
                        UIState.SetMouseModelCoordinates(model.Mesh.Coordinates(ClickNodeId), Nothing, Nothing, Nothing)

                    ElseIf Project.GeometryActive And ClickEntity IsNot Nothing And ClickShiftPressed = False Then
                        'We are in geometry mode and started off with an entity on the screen at the mouse location

                        Project.DisplayInfo.UnProjectPoint(New Vector3(DragPreviousX, DragPreviousY, 0))
                        Project.DisplayInfo.UnProjectPoint(New Vector3(eventArgs.X, eventArgs.Y, 0))

                        ' Over a point entity, the footer shows the entity's exact coordinates
                        ' instead of the pointer's.
                        If TypeOf ClickEntity Is IGeomEntity0D Then
                            'If 'clicked on node', display coordinates of node
                            UIState.SetMouseModelCoordinates(CType(ClickEntity, IGeomEntity0D).GlobalCoordinates, Nothing, Nothing, Nothing)
                        Else
                            UIState.SetMouseModelCoordinates(ScreenToModelCoordinates(eventArgs.X, eventArgs.Y), Nothing, Nothing, Nothing)
                            'end of display current mouse coordinates

                        End If

                    Else
                        ' Rubber-band branch. The anchor is the press point's model coordinates
                        ' projected back to the screen on each move, so it stays on the same model
                        ' location.
                        refreshAll = True

                        Dim clickMouseScreen As Vector3 = Project.DisplayInfo.ProjectPoint(ClickMouseModelCoords.ToVector3)

                        UIState.RubberBandX1 = clickMouseScreen.X
                        UIState.RubberBandY1 = clickMouseScreen.Y

                        If UIState.MouseActionPressed(currentMouseButtonMasked, "rect") Then
                            UIState.RubberBandShape = RubberBandShape.Rectangle
                            UIState.RubberBandX2 = eventArgs.X
                            UIState.RubberBandY2 = eventArgs.Y

                        ElseIf UIState.MouseActionPressed(currentMouseButtonMasked, "circle") Then
                            UIState.RubberBandShape = RubberBandShape.Circle
                            ' The circle radius is the straight-line pixel distance from the
                            ' anchor. An anchor at (100,100) and a pointer at (103,104) give a
                            ' radius of 5.
                            UIState.RubberBandRadius = Math.Sqrt(Math.Pow(eventArgs.X - clickMouseScreen.X, 2) + Math.Pow(eventArgs.Y - clickMouseScreen.Y, 2))

                        End If

                        UIState.SetMouseModelCoordinates(ScreenToModelCoordinates(eventArgs.X, eventArgs.Y), Nothing, Nothing, Nothing)

                    End If

                End If

            Case MouseModeType.SelectPaint
                refreshAll = True
                ' Paint mode draws a 20-pixel brush circle centred on the pointer. Faces are
                ' picked only once the drag threshold has been passed.
                If UIState.MouseActionPressed(currentMouseButtonMasked, "paint") AndAlso Project.AModelActive And DragHappening Then
                    Dim faceId As AFace? = model.PickFaceByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y)
                    ' Built once per stroke and reused on later moves; MouseUp sets it back to
                    ' Nothing so the next stroke starts with a new one.
                    If UIState.PaintFaceSelector Is Nothing Then UIState.PaintFaceSelector = New SelectFacesByAngle(model)

                    Dim brushScreenRadius As Double = 20

                    UIState.RubberBandShape = RubberBandShape.Circle
                    UIState.RubberBandX1 = eventArgs.X
                    UIState.RubberBandY1 = eventArgs.Y
                    UIState.RubberBandRadius = brushScreenRadius

                    If faceId.HasValue Then
                        ' The brush radius is turned into model units by dividing by the zoom and
                        ' the common scale. With zoom 2 and scale 0.5, 20 pixels becomes 20 model
                        ' units.
                        Dim newFaces As IEnumerable(Of AFace) = UIState.PaintFaceSelector.SelectFaces(faceId.Value, UIState.UserEdgeDetectionAngle, brushScreenRadius / Project.DisplayInfo.ZoomFactor / Project.DisplayInfo.CommonScaleFactor)

                        ' With Ctrl held and the clicked face already selected, the brush removes
                        ' faces; otherwise it adds them.
                        If (Control.ModifierKeys And Keys.Control) <> 0 And ClickedThingWasSelected Then
                            For Each newFace As AFace In newFaces
                                model.NamedSelections.CurrentSelectionHasFace(newFace) = False
                            Next
                        Else
                            For Each newFace As AFace In newFaces
                                model.NamedSelections.AddFace(Nothing, newFace) 'faceIds are component-aware; so whatever component is the active geometry component, the selected face will be for that component
                            Next
                        End If
                    End If
                End If

            Case MouseModeType.TapeMeasure
                refreshAll = True
                ' Tape measure draws a line from the pointer to the clicked item's screen
                ' position, but only when the press landed on a node.
                If UIState.MouseActionPressed(currentMouseButtonMasked, "tapemeasure") And ClickNodeId > 0 Then
                    DragHappening = True
                    UIState.RubberBandShape = RubberBandShape.Line
                    UIState.RubberBandX1 = eventArgs.X
                    UIState.RubberBandY1 = eventArgs.Y
                    UIState.RubberBandX2 = Project.DisplayInfo.ProjectPoint(ClickItemModel.ToVector3).X
                    UIState.RubberBandY2 = Project.DisplayInfo.ProjectPoint(ClickItemModel.ToVector3).Y

                    'Display distance between node clicked on and node moused over.
                    If Project.AModelActive AndAlso Not skipSlowies Then

                        'Is there a nearby node?
                        Dim moveNodeId As Integer = Project.ActiveModel.PickNodeByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y, False)

                        ' A positive id means a node other than the start node is under the
                        ' pointer. The line's free end then jumps to that node's displayed
                        ' position and the distance overlay updates; otherwise the overlay is
                        ' removed.
                        If moveNodeId > 0 And moveNodeId <> ClickNodeId Then
                            Project.ActiveModel.DeformEnabled = True
                            Dim nodeMoveScreenCoords As Vector3 = Project.DisplayInfo.ProjectPoint(Project.ActiveModel.NodeCoordinatesDisplay(moveNodeId).ToVector3)
                            Project.ActiveModel.DeformEnabled = False

                            UIState.RubberBandX1 = nodeMoveScreenCoords.X
                            UIState.RubberBandY1 = nodeMoveScreenCoords.Y

                            ShowTapeMeasure(ClickNodeId, moveNodeId, eventArgs.Location)
                        Else
                            RemoveTextBoxOverlay()
                        End If
                        'end display distance between node clicked on and node moused over.

                    End If
                End If

        End Select

        If UIState.MouseActionPressed(currentMouseButtonMasked, "rotate") Then
            refreshAll = True

            ' Rotation is half a degree per pixel, converted to radians: vertical movement feeds
            ' the first component and horizontal movement the second. A 10-pixel move to the right
            ' gives 5 degrees, about 0.0873 rad. skipSlowies is set so the hover node search and
            ' the refresh detail are reduced while the view moves.
            Project.DisplayInfo.RotateByVector(New VectorDouble((eventArgs.Y - DragPreviousY) / 2, (eventArgs.X - DragPreviousX) / 2, 0).Times(Math.PI / 180), False)
            Project.DisplayInfo.ShowCenterOfRotation = True
            skipSlowies = True
            DragHappening = True
        End If

        If UIState.MouseActionPressed(currentMouseButtonMasked, "pan") Then
            refreshAll = True
            ' Pans by the pixel movement since the last stored drag point, which StoreDragPoint
            ' keeps up to date.
            Project.DisplayInfo.PanPixels(eventArgs.X - DragPreviousX, eventArgs.Y - DragPreviousY)
            skipSlowies = True
            DragHappening = True
        End If

        If UIState.MouseActionPressed(currentMouseButtonMasked, "zoom") Then
            ' A move of m pixels gives a scale factor of m/20+1 when positive and 1/(|m|/20+1)
            ' when negative, so equal up and down moves cancel out. 20 pixels gives 2, -20 gives
            ' 0.5, and 0 gives 1. Zoom is anchored at the press point, not the current pointer.
            Dim mouseMove As Single = eventArgs.Y - DragPreviousY
            If My.Settings.ReverseMouseWheelZoom Then mouseMove *= -1
            If mouseMove > 0 Then
                mouseMove = (mouseMove / 20) + 1
            Else
                mouseMove = 1 / ((-mouseMove / 20) + 1)
            End If

            Project.DisplayInfo.ZoomScale(mouseMove, ClickMouseX, ClickMouseY)
            DragHappening = True
        End If


        'Display current mouse coordinates in footer.
        UIState.UnHighlightNode()
        ' Highlights are cleared on every move and set again only by the hover branch below, so
        ' they disappear during drags.
        Project.Geometry.UnHighlightAll()

        ' The hover branch runs only when no registered button is held.
        If currentMouseButtonMasked = 0 Then
            CommonCode.EventTimer?.BeginSection("Mouseover")

            refreshAll = True
            ' A positive triad hit means the pointer is over the orientation triad; the cursor
            ' becomes a hand and that triad part is highlighted.
            Dim x As Integer = Project.DisplayInfo.TriadHitTest(eventArgs.X, eventArgs.Y)
            SetGraphicsAreaCursor(x > 0)
            Project.DisplayInfo.HighlightTriad(x)

            UIState.SetMouseModelCoordinates(ScreenToModelCoordinates(eventArgs.X, eventArgs.Y), Nothing, Nothing, Nothing)

            If Project.GeometryActive Then
                Dim highlightedEntity As IGeomEntity = Project.Geometry.PickEntityByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y)
                If highlightedEntity IsNot Nothing Then
                    highlightedEntity.Highlighted = True
                    If TypeOf highlightedEntity Is IGeomEntity0D Then
                        UIState.SetMouseModelCoordinates(CType(highlightedEntity, IGeomEntity0D).GlobalCoordinates, Nothing, Nothing, Nothing)
                    End If
                End If
            Else
                ' The node search runs only for node selection, PickPoint or TapeMeasure mode, and
                ' is skipped whenever skipSlowies is set.
                If Not skipSlowies AndAlso ((model.NamedSelections.CurrentType = SelectionType.Nodes) Or UIState.MouseMode = MouseModeType.PickPoint Or UIState.MouseMode = MouseModeType.TapeMeasure) Then
                    'If nothing being moved, find nearby node

                    'This bit can really slow things down; if we're taking too long then just skip it
                    Dim newCandidate As Integer = model.PickNodeByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y, False)

                    CommonCode.EventTimer?.BeginSection("cluster expander")
                    ' Records whether a cluster expander was showing before this move. If one
                    ' opens or closes during this move, refreshAll is turned off and no node is
                    ' highlighted.
                    Dim expanderWasActive As Boolean = model.ClusterExpander.Has

                    If model.ClusterExpander.Has Then
                        'End of existing cluster expander
                        CommonCode.EventTimer?.BeginSection("has")

                        ' An open expander is cleared only when MouseOut reports that the pointer
                        ' has left it. No new cluster is searched for while one is open.
                        If model.ClusterExpander.MouseOut(eventArgs.X, eventArgs.Y, Project.DisplayInfo) Then
                            model.ClusterExpander.Clear()
                        End If
                        CommonCode.EventTimer?.EndSection()
                    ElseIf newCandidate > 0 AndAlso My.Settings.ExpandNodeClusters Then
                        'Find and display nearby node cluster
                        model.ClusterExpander.FindCluster(newCandidate, Project.DisplayInfo)
                        'End of find nearby node cluster
                    End If 'End of existing cluster expander

                    If model.ClusterExpander.Has <> expanderWasActive Then refreshAll = False
                    CommonCode.EventTimer?.EndSection()

                    CommonCode.EventTimer?.BeginSection("highlight")
                    If model.ClusterExpander.Has = expanderWasActive AndAlso newCandidate > 0 Then
                        Project.ActiveModel.DeformEnabled = True
                        ' The highlight marker goes at the node's displayed (deformed) screen
                        ' position. The footer gets the mesh coordinates plus the active field
                        ' values for that node.
                        Dim scr As Vector3 = Project.DisplayInfo.ProjectPoint(model.NodeCoordinatesDisplay(newCandidate).ToVector3)
                        Project.ActiveModel.DeformEnabled = False
                        UIState.HighlightNode(scr.X, scr.Y)

                        UIState.SetMouseModelCoordinates(model.Mesh.Coordinates(newCandidate), Project.SolutionObjects.ActiveFieldMacro, Project.ActiveModel().FieldVariableGroup.ActiveFieldVariables, newCandidate)
                    End If
                    CommonCode.EventTimer?.EndSection()
                End If

                Project.SolutionObjects.GraphicsUnitChanger(eventArgs.X, eventArgs.Y)
                ' The graphics unit chooser is removed on every hover outside post-processing.
                If Not Project.PostProActive Then RemoveGraphicsUnitChooser()
            End If
            CommonCode.EventTimer?.EndSection()
        End If

        ' This must happen on every drag move, because rotate, pan and zoom measure their movement
        ' from DragPreviousX/Y. Clearing DragFirstMove afterwards limits the first-move actions
        ' above to one move per drag.
        If DragHappening Then StoreDragPoint(eventArgs.X, eventArgs.Y)
        If DragHappening Then DragFirstMove = False

        If CommonCode.TimeProfilingEnabled Then CommonCode.EventTimer?.Report()

        ' No refresh happens while a post-processing animation is running. When slow work is
        ' skipped and NavigationDetail is 3 or less, the sample size is detail²/4: detail 2 gives
        ' 1 and detail 3 gives 2.25. Otherwise it stays Nothing.
        If Not (Project.PostProActive AndAlso UIState.IsAnimating) Then
            Dim desiredSampleSize As Double? = Nothing
            If skipSlowies AndAlso My.Settings.NavigationDetail <= 3 Then

                Dim navigationDetail As Integer? = My.Settings.NavigationDetail
                If navigationDetail.HasValue Then desiredSampleSize = navigationDetail.Value ^ 2 / 4
            End If
            ' Buffers are reused only when a full refresh was requested and the caller allows
            ' reuse.
            CommonCode.WindowView.RefreshAll(refreshAll And canReuseRotatableVertexBuffers, False, desiredSampleSize, True)
        End If


    End Sub

    ''' <summary>
    ''' True if mouse is over a part of the graphics panel that would get the mouse to return to 
    ''' </summary>
    Private Sub SetGraphicsAreaCursor(onTriad As Boolean)
        ' Static locals keep the tape measure cursor and its source resource across calls. The
        ' cursor is built from the resource's handle once, and the resource stays referenced for
        ' as long as the cursor.
        Static tapeMeasureCursorSource As Object
        Static tapeMeasureCursor As Cursor
        ' The triad takes priority over the mouse mode.
        If onTriad Then
            pnlRender.Cursor = Cursors.Hand
            Exit Sub
        End If

        Select Case UIState.MouseMode
            Case = MouseModeType.TapeMeasure
                If tapeMeasureCursor Is Nothing Then
                    Dim source = My.Resources.tapemeasurecursor
                    tapeMeasureCursorSource = source
                    tapeMeasureCursor = New Cursor(source.Handle)
                End If
                pnlRender.Cursor = tapeMeasureCursor
            Case Else
                pnlRender.Cursor = Cursors.Default 'default cursor
        End Select
    End Sub

    ''' <summary>
    ''' Keeps running averages of the pixel distance and the time between drag points. The first
    ''' call records a time of 0 because no stopwatch exists yet; after that, the stopwatch is
    ''' restarted on each call so it times the gap to the next point.
    ''' </summary>
    Private Sub StoreDragPoint(x As Single, y As Single)
        If DragDistances Is Nothing Then DragDistances = New MovingMean
        DragDistances.AddValue(New VectorDouble(DragPreviousX, DragPreviousY, 0).DistanceFrom(New VectorDouble(x, y, 0)))
        DragPreviousX = x
        DragPreviousY = y

        If DragTimes Is Nothing Then DragTimes = New MovingMean
        If DragTime IsNot Nothing Then
            DragTimes.AddValue(DragTime.Elapsed.TotalSeconds)
        Else
            DragTimes.AddValue(0)
        End If
        DragTime = New Stopwatch
        DragTime.Start()

    End Sub

    ''' <summary>
    ''' Takes the overlay off the panel and forgets it; calling it again with no overlay does
    ''' nothing.
    ''' </summary>
    Public Sub RemoveTextBoxOverlay()
        If OverlaidTextBox Is Nothing Then Exit Sub 'If we've not already created an overlaid textbox
        pnlRender.Controls.Remove(OverlaidTextBox)
        OverlaidTextBox = Nothing

    End Sub

    ''' <summary>
    ''' Only one overlay exists at a time. An existing tape measure display is reused, and any other
    ''' kind is replaced. The control is added to the panel only when newly created, so it is never
    ''' added twice.
    ''' </summary>
    Private Sub ShowTapeMeasure(firstNodeId As Integer, secondNodeId As Integer, location As Point)
        Dim needsAdding As Boolean
        If OverlaidTextBox Is Nothing OrElse Not TypeOf OverlaidTextBox Is TapeMeasureDisplay Then
            RemoveTextBoxOverlay()
            OverlaidTextBox = New TapeMeasureDisplay
            needsAdding = True
        End If

        Dim tmDisplay As TapeMeasureDisplay = OverlaidTextBox
        tmDisplay.Position = location

        tmDisplay.SetData(firstNodeId, secondNodeId, Project.PostProActive)

        If needsAdding Then pnlRender.Controls.Add(tmDisplay)

    End Sub

    ''' <summary>
    ''' Uses the same pattern as ShowTapeMeasure, but for the node information overlay.
    ''' </summary>
    Private Sub ShowNodeInfo(nodeId As Integer, location As Point)
        Dim needsAdding As Boolean
        If OverlaidTextBox Is Nothing OrElse Not TypeOf OverlaidTextBox Is NodeInfoDisplay Then
            RemoveTextBoxOverlay()
            OverlaidTextBox = New NodeInfoDisplay
            needsAdding = True
        End If

        Dim infoDisplay As NodeInfoDisplay = OverlaidTextBox
        infoDisplay.SetData(nodeId, location)

        If needsAdding Then pnlRender.Controls.Add(infoDisplay)

    End Sub

    Public Sub RefreshOverlaidTextBox()
        If OverlaidTextBox IsNot Nothing Then OverlaidTextBox.Display()
    End Sub

    ''' <summary>
    ''' Each block below checks the button's action, Ctrl, DragHappening, and ClickTriadPoint = 0
    ''' (press not on the triad). refreshGeometry starts True and is set False by any block that
    ''' handles the release; refreshAll is cleared only when a merge runs.
    ''' </summary>
    Private Sub pnlRender_MouseUp(eventSender As Object, eventArgs As Windows.Forms.MouseEventArgs)
        Dim refreshGeometry As Boolean = True
        Dim refreshAll As Boolean = True

        CurrentMouseLocation = eventArgs.Location
        CurrentMouseButton = eventArgs.Button

        UIState.RubberBandShape = RubberBandShape.None

        Dim model As ModelData

        ' A plain click on a node with a selection action shows the node's time graph when a field
        ' macro is active, then the node information overlay.
        If Project.AModelActive And (UIState.MouseActionPressed(eventArgs.Button, "circle") Or UIState.MouseActionPressed(eventArgs.Button, "rect")) AndAlso ClickNodeId > 0 AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso ClickTriadPoint = 0 AndAlso DragHappening = False Then

            model = Project.ActiveModel
            Dim fieldMacro As ISolutionVariableMacro = Project.SolutionObjects.ActiveFieldMacro

            If fieldMacro IsNot Nothing Then
                model.TimeSteps.ShowTimeGraph(Project.Configurations.ActiveConfiguration, ClickNodeId, fieldMacro(model.FieldVariableGroup.ActiveFieldVariables), fieldMacro)
            End If

            ShowNodeInfo(ClickNodeId, eventArgs.Location)
            refreshGeometry = False
        End If

        ' A plain click without Ctrl clears the old selection before marking the clicked item, so
        ' it replaces the selection rather than adding to it.
        If (UIState.MouseActionPressed(eventArgs.Button, "rect") Or UIState.MouseActionPressed(eventArgs.Button, "circle") Or UIState.MouseActionPressed(eventArgs.Button, "paint") Or UIState.MouseActionPressed(eventArgs.Button, "geometry")) AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso DragHappening = False AndAlso ClickTriadPoint = 0 Then

            If Project.GeometryActive Then
                Project.Geometry.DeselectAll()
            Else
                Project.ActiveModel.ClearSelection()
            End If
            ClickedThingIsSelected = True
            refreshGeometry = False
        End If

        ' A Ctrl-click toggles the clicked item's selected state.
        If (UIState.MouseActionPressed(eventArgs.Button, "rect") Or UIState.MouseActionPressed(eventArgs.Button, "circle") Or UIState.MouseActionPressed(eventArgs.Button, "paint") Or UIState.MouseActionPressed(eventArgs.Button, "geometry")) AndAlso (Control.ModifierKeys And Keys.Control) <> 0 AndAlso DragHappening = False AndAlso ClickTriadPoint = 0 Then

            ClickedThingIsSelected = Not ClickedThingIsSelected
            refreshGeometry = False
        End If

        ' A Ctrl edge-detect click spreads from the clicked face by the user's edge angle with a
        ' brush radius of 0. It removes the faces if the clicked face was selected and adds them
        ' otherwise.
        If Project.AModelActive() AndAlso UIState.MouseActionPressed(eventArgs.Button, "edgedetect") AndAlso (Control.ModifierKeys And Keys.Control) <> 0 AndAlso DragHappening = False AndAlso ClickTriadPoint = 0 Then

            If ClickFaceIdLazy.Value().HasValue Then

                UIState.PaintFaceSelector = New SelectFacesByAngle(Project.ActiveModel) 'Deals with patch erased since last time
                Dim newFaces As IEnumerable(Of AFace) = UIState.PaintFaceSelector.SelectFaces(ClickFaceIdLazy.Value().Value, UIState.UserEdgeDetectionAngle, 0)

                For Each newFace As AFace In newFaces
                    If ClickedThingWasSelected Then
                        Project.ActiveModel.NamedSelections.CurrentSelectionHasFace(newFace) = False
                    Else
                        Project.ActiveModel.NamedSelections.AddFace(Nothing, newFace) 'NB face IDs are currently in terms of the active geometry component
                    End If
                Next
            End If
            refreshGeometry = False
        End If

        ' And binds tighter than Or here: the rectangle pick runs after a drag that started on
        ' empty space, or after any drag with Shift held. It uses the last band corners drawn
        ' during the move.
        If UIState.MouseActionPressed(eventArgs.Button, "rect") AndAlso (ClickEntity Is Nothing AndAlso ClickNodeId = 0 Or ClickShiftPressed) AndAlso DragHappening Then
            If Project.AModelActive Then
                Project.ActiveModel.DeformEnabled = True
                Project.ActiveModel.NamedSelections.PickByRectangle(Project.ActiveModel, Project.DisplayInfo, UIState.RubberBandX1, UIState.RubberBandY1, UIState.RubberBandX2, UIState.RubberBandY2)
                Project.ActiveModel.DeformEnabled = False
            End If
            refreshGeometry = False
        End If

        ' The circle pick follows the same rule, centred on the band anchor with the last drawn
        ' radius.
        If UIState.MouseActionPressed(eventArgs.Button, "circle") AndAlso (ClickEntity Is Nothing AndAlso ClickNodeId = 0 Or ClickShiftPressed) AndAlso DragHappening Then
            If Project.AModelActive Then
                Dim radius As Single = UIState.RubberBandRadius
                Project.ActiveModel.DeformEnabled = True
                Project.ActiveModel.NamedSelections.PickByCircle(Project.ActiveModel, Project.DisplayInfo, UIState.RubberBandX1, UIState.RubberBandY1, radius)
                Project.ActiveModel.DeformEnabled = False
            End If
            refreshGeometry = False
        End If


        ' A right click on an item selects that item alone unless it was already selected. The
        ' view is refreshed at once so the context menu opens over the updated selection, at the
        ' press position.
        If UIState.MouseActionPressed(eventArgs.Button, "right") AndAlso Not DragHappening AndAlso ClickTriadPoint = 0 Then
            If ClickEntity IsNot Nothing OrElse ClickNodeId > 0 OrElse ClickFaceIdLazy.Value.HasValue Then

                If Not ClickedThingIsSelected Then
                    If Project.GeometryActive Then
                        Project.Geometry.DeselectAll()
                    Else
                        Project.ActiveModel.ClearSelection()
                    End If
                End If
                ClickedThingIsSelected = True
                CommonCode.WindowView.RefreshAll(True, True, Nothing, True)
                Dim gcm As ContextMenuStrip = Project.GraphicsContextMenu()
                If gcm IsNot Nothing Then gcm.Show(pnlRender, New Point(ClickMouseX, ClickMouseY))
                refreshGeometry = False
            End If
        End If

        ' A right click on empty space, with no face under it, in tape measure mode calls
        ' SelectRectangleOrCircle(True).
        If UIState.MouseActionPressed(eventArgs.Button, "right") AndAlso Not DragHappening AndAlso ClickEntity Is Nothing AndAlso ClickNodeId = 0 AndAlso ClickTriadPoint = 0 Then

            If Not ClickFaceIdLazy.Value.HasValue Then
                If UIState.MouseMode = MouseModeType.TapeMeasure Then
                    UIState.SelectRectangleOrCircle(True)
                End If
                refreshGeometry = False
            End If
        End If

        ' The pick handler receives node id 0 and the pointer's model position at the press, or
        ' the clicked node's id and its mesh coordinates.
        If UIState.MouseActionPressed(eventArgs.Button, "pickpoint") Then
            Dim pointCoords As VectorDouble
            If ClickNodeId = 0 Then
                pointCoords = ClickMouseModelCoords
            Else
                pointCoords = Project.ModelerModel.Mesh.Coordinates(ClickNodeId)
            End If
            UIState.PickPointHandler.Invoke(ClickNodeId, pointCoords)
        End If

        ' After a node drag that ended on a snap node, the user is asked whether to merge. If yes,
        ' the selected nodes are merged using the model's auto-merge tolerance, and the final
        ' refresh skips the full redraw.
        If SnappedToNodeId > 0 And Project.AModelActive() Then
            If MsgBox("Merge nodes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                refreshAll = False
                MeshTools.MergeNearbyNodes(Project.ActiveModel(), Project.ActiveModel.AutoMergeTolerance, Project.ActiveModel.SelectedNodes(False, False), False, True, New SlowThreadBgw)
            End If
        End If
        ' Reset on every release so the merge question is asked once per snap.
        SnappedToNodeId = 0

        If UIState.MouseActionPressed(eventArgs.Button, "setcenter") AndAlso ClickTriadPoint = 0 AndAlso Not DragHappening Then
            Project.DisplayInfo.ShowCenterOfRotation = True
            ' The rotation centre moves to the picked triangle point, or to the centre of the
            ' bounding points when nothing is under the pointer.
            Dim triHit As TriangleIntersection = Project.PickTriangleByPoint(eventArgs.X, eventArgs.Y)
            If triHit Is Nothing Then
                Project.DisplayInfo.CenterOfRotation = ViewSettings.CenterOfBoundingPoints(Project.BoundingPoints(False))
            Else
                Project.DisplayInfo.CenterOfRotation = New VectorDouble(triHit.PointGlobalCoordinates())
            End If
            refreshGeometry = False
        Else
            ' Any other release hides the centre marker that rotating turned on.
            Project.DisplayInfo.ShowCenterOfRotation = False 'Cancel the temporary setting of center of rotation used for zoom
        End If

        ' End-of-stroke reset: the paint selector is dropped, the drag ends, and
        ' MouseButtonPressed becomes None so later moves are treated as hover.
        UIState.PaintFaceSelector = Nothing

        DragHappening = False
        MouseButtonPressed = Windows.Forms.MouseButtons.None

        CommonCode.WindowView.RefreshAll(refreshAll, refreshGeometry, Nothing, True)

    End Sub

    Private Sub pnlRender_MouseWheel(eventSender As Object, eventArgs As Windows.Forms.MouseEventArgs)
        ' The wheel acts only when the wheel setting is "zoom". Each notch changes the scale by a
        ' factor of 1.2. Zooming in uses 1/1.2 anchored at the pointer, while zooming out uses 1.2
        ' with no anchor. A delta of 0 counts as zooming out unless the direction is reversed.
        If My.Settings.MouseWheel = "zoom" Then
            CurrentMouseLocation = eventArgs.Location

            Dim zoomIn As Boolean
            If My.Settings.ReverseMouseWheelZoom Then
                zoomIn = eventArgs.Delta < 0
            Else
                zoomIn = eventArgs.Delta > 0
            End If

            If zoomIn Then
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(1 / 1.2, eventArgs.X, eventArgs.Y)
            Else
                UIState.UnHighlightNode()
                Project.DisplayInfo.ZoomScale(1.2)
            End If

            ' Replays the pointer so hover and highlighting match the new scale; passing False
            ' makes the refresh's first argument False.
            MouseMoveFake(False, False)
        End If
    End Sub

    Private Sub pnlRender_Paint(eventSender As Object, eventArgs As PaintEventArgs)
        Try
            ' Nothing is presented until a SlimDX device exists.
            If SlimDXDevice IsNot Nothing Then SlimDXDevice.Present()
        Catch ex As SlimDX.SlimDXException
            ' Only this one result code is ignored; every other SlimDX error and any other
            ' exception is thrown again.
            If ex.ResultCode.Code = -2005530520 Then 'Sometimes says "d3d11 device allocated to a thread other the thread on which presentation is occurring" when maximizing
            Else
                Throw ex
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

End Class
