' Mouse, wheel, paint and menu handling for the 3D render panel, plus recent-file and file-opening
' support. The MouseMove and MouseUp handlers share state: press fields such as ClickMouseX/Y,
' ClickNodeId, ClickEntity, ClickFaceId and ClickShiftPressed; the drag flags DragHappening and
' DragFirstMove; and DragPreviousX/Y. MouseMove decides whether a press has become a drag. It then
' moves nodes or geometry, draws a rubber band or tape line, or rotates, pans and zooms the view,
' and it highlights what lies under the cursor when no button is held. MouseUp ends the gesture:
' it shows node info for plain clicks, updates the selection, runs rectangle or circle picks and
' opens the context menu, then resets DragHappening for the next press.
Option Explicit On
Imports SlimDX
Imports SlimDX.Direct3D9
Partial Friend Class frmModel
    Inherits System.Windows.Forms.Form

    'Variables for hit-test
    '   used to see if left click is a click or a drag
    'Variables for click-drag operations, not hit-testing

    Private Sub pnlRender_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseMove
        'check for drag if not currently checking
        UIState.ClearMouseCoordinates()
        ' A press in a select mode counts as a drag only once the pointer moves more than 5 pixels
        ' on either axis from the press point. For example, a press at (100,100) and a move to
        ' (104,106) gives a Y difference of 6, so it is a drag. Smaller jitter leaves it a click,
        ' which MouseUp then handles as a single-item select.
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And (UIState.MouseMode = MouseModeType.SelectRectangle Or UIState.MouseMode = MouseModeType.SelectCircle) Then
            If Math.Abs(eventArgs.X - ClickMouseX) > 5 Or Math.Abs(eventArgs.Y - ClickMouseY) > 5 Then
                Me.DragHappening = True
            End If
        End If
        'If click-dragging, and therefore the click-down is on an item, the first mousemove clears the existing selection, unless the control key is pressed
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And (UIState.MouseMode = MouseModeType.SelectRectangle Or UIState.MouseMode = MouseModeType.SelectCircle) And _
            (Not Project.GeometryActive AndAlso Project.CurrentModel.NamedSelections.CurrentType <> SelectionType.Nodes OrElse ClickShiftPressed) _
            AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso Me.DragFirstMove AndAlso Me.DragHappening Then
            ' This runs once per drag, without Ctrl, when the drag will not move nodes. That is
            ' either model mode with a selection type other than nodes, or Shift held at the
            ' press. Precedence groups the test as (not geometry AndAlso type not nodes) OrElse
            ' Shift. The rubber band then replaces the old selection instead of adding to it.
            If (Project.GeometryActive) Then
                Project.Geometry.DeselectAll()
            Else
                Project.CurrentModel.ClearSelection()
            End If
        End If
        'click-dragging with the Ctrl key pressed causes invertion of selection, rather than always adding
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And (UIState.MouseMode = MouseModeType.SelectRectangle Or UIState.MouseMode = MouseModeType.SelectCircle) And _
            (Project.GeometryActive OrElse Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes) _
            AndAlso ((Control.ModifierKeys And Keys.Control) <> 0) AndAlso Not Me.ClickShiftPressed AndAlso Me.DragFirstMove AndAlso Me.DragHappening Then
            ' When a Ctrl-drag starts in geometry mode or node selection without Shift, the
            ' pressed item is forced to selected. The property setter does nothing if no item was
            ' pressed.
            Me.ClickedThingSelected = True
        End If

        If eventArgs.Button = Windows.Forms.MouseButtons.Left And (UIState.MouseMode = MouseModeType.SelectRectangle Or UIState.MouseMode = MouseModeType.SelectCircle) And Me.DragHappening Then
            'drag first select then find the last coordinates and translate all the nodes previously selected by the screen mouse movement
            If (Project.GeometryActive = False AndAlso Project.PostProActive = False AndAlso Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes AndAlso (ClickNodeId > 0) And Not ClickShiftPressed) Then
                ' This is the node-drag branch: it needs a node under the press and no Shift. The
                ' undo snapshot is taken only on the first drag move, because DragFirstMove is
                ' cleared at the end of this handler, so one drag is one undo step.
                If Me.DragFirstMove Then Project.SaveForUndo()
                Dim PreviousModelPosition As Vector3
                Dim ModelPosition As Vector3
                ' Both the previous and the current screen points are unprojected at depth 0.
                ' Because DragPreviousX/Y is updated after every drag move, each call applies only
                ' the step since the last move, not the total from the press.
                Project.DisplayInfo.UnProject(New Vector3(Me.DragPreviousX, Me.DragPreviousY, 0), PreviousModelPosition)
                Project.DisplayInfo.UnProject(New Vector3(eventArgs.X, eventArgs.Y, 0), ModelPosition)
                Dim Diff As New VectorDouble(Vector3.Subtract(ModelPosition, PreviousModelPosition))
                ' Every selected node gets the same model-space step, so the whole selection moves
                ' rigidly, not only the pressed node.
                For Each NodeId As Integer In Project.MDLModel.SelectedNodes(False, False)
                    'drag' the nodes rather than invert in place
                    MeshTools.MoveNode(Project.MDLModel, NodeId, Diff.X, Diff.Y, Diff.Z)
                Next
                ' The coordinate readout tracks the pressed node's new position, not the cursor.
                UIState.SetMouseModelCoordinates(New VectorDouble(Project.CurrentModel.X(ClickNodeId, False), _
                    Project.CurrentModel.YGlobal(ClickNodeId, False), Project.CurrentModel.ZGlobal(ClickNodeId, False)), False)
            ElseIf Project.GeometryActive And Me.ClickEntity IsNot Nothing And Not ClickShiftPressed Then
                Dim PreviousModelPosition As Vector3
                Dim ModelPosition As Vector3
                Project.DisplayInfo.UnProject(New Vector3(Me.DragPreviousX, Me.DragPreviousY, 0), PreviousModelPosition)
                Project.DisplayInfo.UnProject(New Vector3(eventArgs.X, eventArgs.Y, 0), ModelPosition)
                ' In geometry mode, a press on an entity without Shift moves the line geometry by
                ' the same incremental unprojected step used for nodes.
                Project.Geometry.LineGeometry.Move(New VectorDouble(Vector3.Subtract(ModelPosition, PreviousModelPosition)))
                ' Point entities report their own coordinates in the readout; other entities fall
                ' back to the unprojected cursor position.
                If (TypeOf (Me.ClickEntity) Is IGeomEntity0D) Then
                    UIState.SetMouseModelCoordinates(CType(ClickEntity, IGeomEntity0D).GlobalCoordinates, False)
                Else
                    UIState.SetMouseModelCoordinates(Me.ScreenToModelCoordinates(eventArgs.X, eventArgs.Y, 1.0633823966279327E+37), False)
                End If
            Else
                ' This path covers drags that began on empty space, with Shift held, or with a
                ' non-node selection type in model mode. It only draws the band here; the actual
                ' pick happens in MouseUp with the same geometry.
                If UIState.MouseMode = MouseModeType.SelectRectangle Then
                    UIState.RubberBandShape = RubberBandShape.Rectangle
                    UIState.RubberBandX1 = Me.ClickMouseX
                    UIState.RubberBandY1 = Me.ClickMouseY
                    UIState.RubberBandX2 = eventArgs.X
                    UIState.RubberBandY2 = eventArgs.Y
                Else
                    UIState.RubberBandShape = RubberBandShape.Circle
                    UIState.RubberBandX1 = Me.ClickMouseX
                    UIState.RubberBandY1 = Me.ClickMouseY
                    ' The radius is the pixel distance from the press point, e.g. press (100,100)
                    ' and cursor (103,104) give sqrt(9+16) = 5.
                    UIState.RubberBandRadius = Math.Sqrt( _
                        (eventArgs.X - Me.ClickMouseX) ^ 2 + _
                        (eventArgs.Y - Me.ClickMouseY) ^ 2)
                End If
                UIState.SetMouseModelCoordinates(Me.ScreenToModelCoordinates(eventArgs.X, eventArgs.Y, 1.0633823966279327E+37), False) 'don't snap when hitting border of selection
            End If
        End If
        'Do tape-measure mouseover here
        If UIState.MouseMode = MouseModeType.TapeMeasure And eventArgs.Button = Windows.Forms.MouseButtons.Left And (Me.ClickNodeId > 0 OrElse TypeOf (Me.ClickEntity) Is IGeomEntity0D) Then
            ' Tape measure works only when the press landed on a node or a point entity. It sets
            ' DragHappening so that MouseUp does not treat the release as a click, and the line
            ' runs from the cursor back to the pressed item on screen.
            Me.DragHappening = True
            UIState.RubberBandShape = RubberBandShape.Line
            UIState.RubberBandX1 = eventArgs.X
            UIState.RubberBandY1 = eventArgs.Y
            UIState.RubberBandX2 = Me.ClickItemScreen.X
            UIState.RubberBandY2 = Me.ClickItemScreen.Y
            If Project.GeometryActive Then
                Dim ThePicked As IGeomEntity = Project.Geometry.PickEntityByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y) 'gets every vertex
                ' The pressed entity itself is excluded, so hovering it again shows no zero
                ' distance. When another point is hit, the band's free end snaps to that point's
                ' projected screen position.
                If (ThePicked IsNot Nothing AndAlso ThePicked IsNot Me.ClickEntity) AndAlso TypeOf (ThePicked) Is IGeomEntity0D Then
                    Dim Anchor As SlimDX.Vector3
                    Project.DisplayInfo.ProjectPoint(CType(ThePicked, IGeomEntity0D).GlobalCoordinates.ToVector3, Anchor)
                    UIState.RubberBandX1 = Anchor.X
                    UIState.RubberBandY1 = Anchor.Y
                    Dim Start As VectorDouble = CType(Me.ClickEntity, IGeomEntity0D).GlobalCoordinates
                    Dim Diff As VectorDouble = CType(ThePicked, IGeomEntity0D).GlobalCoordinates() - Start
                    ' The distance is the straight-line magnitude of the model-space difference,
                    ' e.g. (0,0,0) to (3,4,0) gives 5. It is then converted to the user's
                    ' first-quantity unit for display.
                    Dim Distance As Double = Diff.Magnitude
                    Dim DistanceUnit As UnitClass = Project.MDLModel.DefaultUnitSystem(QuantityType.First)
                    UIState.NoteNearMouse = "Distance: " & DistanceUnit.MakeString(DistanceUnit.ConvertToUser(Distance), "")
                Else
                    UIState.NoteNearMouse = ""
                End If
            Else
                ' A picked id above zero means a node was hit; the pressed node is skipped for the
                ' same reason as in geometry mode.
                Dim PickedId As Integer = Project.CurrentModel.PickNodeByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y) 'gets every vertex
                If PickedId > 0 And PickedId <> Me.ClickNodeId Then
                    Dim Anchor As SlimDX.Vector3
                    Project.DisplayInfo.ProjectPoint(Project.CurrentModel.NodeCoordinates(PickedId, True).ToVector3, Anchor)
                    UIState.RubberBandX1 = Anchor.X
                    UIState.RubberBandY1 = Anchor.Y
                    Dim Start As VectorDouble = Project.CurrentModel.NodeCoordinates(Me.ClickNodeId, False)
                    Dim Diff As VectorDouble = Project.CurrentModel.NodeCoordinates(PickedId, False) - Start
                    Dim Distance As Double = Diff.Magnitude
                    Dim DeformedPos As VectorDouble = Project.CurrentModel.Deformed(PickedId)
                    Dim DeformedPos2 As VectorDouble = Project.CurrentModel.Deformed(Me.ClickNodeId)
                    Dim DeformedDistance As Double = (DeformedPos - DeformedPos2).Magnitude()
                    Dim DistanceUnit As UnitClass = Project.CurrentModel.DefaultUnitSystem(QuantityType.First)
                    Dim Text As String = "Distance: " & DistanceUnit.MakeString(DistanceUnit.ConvertToUser(Distance), "")
                    ' Deformed positions are always computed, but the deformed distance is shown
                    ' only when the model holds a solution.
                    If Project.CurrentModel.IsSolution Then
                        UIState.NoteNearMouse = Text & vbCrLf & "Deformed distance: " & DistanceUnit.MakeString(DistanceUnit.ConvertToUser(DeformedDistance), "")
                    Else
                        UIState.NoteNearMouse = Text
                    End If
                Else
                    UIState.NoteNearMouse = ""
                End If
            End If
        End If

        ' Middle-drag, or left-drag in rotate mode, rotates by half the pixel delta since the
        ' previous position. For example, a 10-pixel move right gives Rotate(2, 5). Setting
        ' DragHappening keeps DragPreviousX/Y updating on each move.
        If eventArgs.Button = Windows.Forms.MouseButtons.Middle Or (eventArgs.Button = Windows.Forms.MouseButtons.Left And UIState.MouseMode = MouseModeType.Rotate) Then
            'rotate
            Project.DisplayInfo.Rotate(2, (eventArgs.X - Me.DragPreviousX) / 2, False) 'for left-right rotation, rotate around global z
            Project.DisplayInfo.Rotate(1, (eventArgs.Y - Me.DragPreviousY) / 2, False) 'for up-down rotation, rotate around global x
            Me.DragHappening = True
        End If
        ' Right-drag, or left-drag in pan mode, pans by the raw pixel delta since the last move.
        If eventArgs.Button = Windows.Forms.MouseButtons.Right Or (eventArgs.Button = Windows.Forms.MouseButtons.Left And UIState.MouseMode = MouseModeType.Pan) Then
            'pan
            'in 3D mode, the clicked and dragged center of rotation should not move when a drag to the right turns into viewing from below
            Project.DisplayInfo.PanPixels(eventArgs.X - Me.DragPreviousX, eventArgs.Y - Me.DragPreviousY)
            Me.DragHappening = True
        End If
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And UIState.MouseMode = MouseModeType.Zoom Then

            ' The zoom factor comes from vertical movement. A downward move d gives 1 + d/20, so
            ' 10 pixels gives 1.5. An upward move gives the reciprocal, so -10 gives 1/1.5 ≈
            ' 0.667, and equal up and down moves cancel. No movement falls to the Else branch and
            ' gives 1. The zoom is centred on the press point, not the cursor.
            Dim dist As Double = (eventArgs.Y - Me.DragPreviousY)
            If dist > 0 Then
                dist = dist / 20.0 + 1.0
            Else
                dist = 1 / (-dist / 20.0 + 1.0)
            End If

            'zoom
            Project.DisplayInfo.ZoomScale(CSng(dist), Me.ClickMouseX, Me.ClickMouseY)
            Me.DragHappening = True

        End If

        ' Highlights are cleared on every move and rebuilt only when no button is held, so nothing
        ' stays highlighted during a drag.
        UIState.UnHighlightNode()
        Project.Geometry.UnHighlightAll()
        If eventArgs.Button = Windows.Forms.MouseButtons.None Then
            ' A positive triad hit shows a hand cursor as a cue that the triad can be clicked.
            If Project.DisplayInfo.TriadHitTest(eventArgs.X, eventArgs.Y) > 0 Then
                pnlRender.Cursor = Cursors.Hand
            Else
                pnlRender.Cursor = Cursors.Default
            End If
            ' The unsnapped cursor position is set first. It is overwritten with snapped
            ' coordinates below when a point entity or a node is under the cursor.
            UIState.SetMouseModelCoordinates(Me.ScreenToModelCoordinates(eventArgs.X, eventArgs.Y, 1.0633823966279327E+37), False)
            If Project.GeometryActive Then
                Dim ThePicked As IGeomEntity = Project.Geometry.PickEntityByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y) 'gets every vertex
                If ThePicked IsNot Nothing Then
                    ThePicked.Highlighted = True
                    If TypeOf (ThePicked) Is IGeomEntity0D Then
                        UIState.SetMouseModelCoordinates(CType(ThePicked, IGeomEntity0D).GlobalCoordinates, True)
                    End If
                End If
            Else
                ' Node hover highlighting in model mode happens only in the modes that act on
                ' nodes: node selection, adding elements or nodes, and tape measure.
                If Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes Or UIState.MouseMode = MouseModeType.AddElement Or UIState.MouseMode = MouseModeType.AddNode Or UIState.MouseMode = MouseModeType.TapeMeasure Then

                    Dim PickedId As Integer = Project.CurrentModel.PickNodeByPoint(Project.DisplayInfo, eventArgs.X, eventArgs.Y)
                    If PickedId > 0 Then
                        Dim Anchor As SlimDX.Vector3
                        ' The anchor comes from projecting the node to screen coordinates, so the
                        ' highlight marker sits on the node and not on the cursor.
                        Project.DisplayInfo.ProjectPoint(Project.CurrentModel.NodeCoordinates(PickedId, True).ToVector3, Anchor)
                        UIState.HighlightNode(Anchor.X, Anchor.Y)
                        UIState.SetMouseModelCoordinates(New VectorDouble(Project.CurrentModel.X(PickedId, False), _
                            Project.CurrentModel.YGlobal(PickedId, False), Project.CurrentModel.ZGlobal(PickedId, False)), True)

                    End If
                End If
                ' This runs on every buttonless move in model mode, with the raw cursor position.
                Project.CurrentModel.ActiveFieldValueGroup.GraphicsUnitChanger(eventArgs.X, eventArgs.Y)
            End If
        End If
        ' DragPreviousX/Y moves forward only once a drag is happening, so the 5-pixel threshold
        ' above stays measured from the press point until the drag begins.
        If Me.DragHappening Then
            Me.DragPreviousX = eventArgs.X
            Me.DragPreviousY = eventArgs.Y
        End If
        ' Clearing DragFirstMove after the first real drag move makes the one-time steps (clearing
        ' the selection, forcing the Ctrl select, the undo snapshot) run once per drag.
        If Me.DragHappening Then Me.DragFirstMove = False
        CommonCode.WindowView.RefreshAll()
    End Sub
    Private Sub pnlRender_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseUp
        ' Every release clears the rubber band, whatever mode or button was used.
        UIState.RubberBandShape = RubberBandShape.None 'a bodge, a selection box will be intercapturing the mouse moves that occur while the rectangle is being not used
        'left click must be properly left clicked, starting on the model...
        If Not Project.GeometryActive AndAlso eventArgs.Button = Windows.Forms.MouseButtons.Left AndAlso Me.ClickNodeId > 0 And (UIState.MouseMode = MouseModeType.SelectCircle Or UIState.MouseMode = MouseModeType.SelectRectangle) _
            AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso Not Me.DragHappening Then
            ' This is a plain click on a node in model mode with a select tool and no Ctrl. It
            ' builds a note with the node id and its coordinates in the model's default units,
            ' shown at the press point.
            Dim m As ModelData = Project.CurrentModel()
            Dim UnitSys As UnitClass = m.DefaultUnitSystem(QuantityType.First)
            Dim s As String = "Node  " & Me.ClickNodeId & vbCrLf & "X  " & UnitSys.MakeString(UnitSys.ConvertToUser(m.X(Me.ClickNodeId, False)), MediumNumberFormat) & _
                                    vbCrLf & "Y  " & UnitSys.MakeString(UnitSys.ConvertToUser(m.YGlobal(Me.ClickNodeId, False)), MediumNumberFormat) & _
                                    vbCrLf & "Z  " & UnitSys.MakeString(UnitSys.ConvertToUser(m.ZGlobal(Me.ClickNodeId, False)), MediumNumberFormat) & vbCrLf
            ' Field values are added only when a field type is active (type above zero). The
            ' node's own value prints "n/a" when it equals the marker constant.
            If m.ActiveFieldValueType() > 0 Then
                Dim ActiveUnitSys As UnitClass = m.ActiveFieldValueDisplayUnit(m.ActiveFieldValueType())
                Dim NodeFieldValue As Double = m.ActiveNodeFieldValue(m.ActiveFieldValueType(), Me.ClickNodeId)
                If NodeFieldValue = 1.0633823966279327E+37 Then
                    s = s & FieldValueName(m.ActiveFieldValueType()) & " = n/a" & vbCrLf
                Else
                    s = s & FieldValueName(m.ActiveFieldValueType()) & " = " & ActiveUnitSys.MakeString(ActiveUnitSys.ConvertToUser(NodeFieldValue), MediumNumberFormat) & vbCrLf
                End If
                ' Element field values are stored per corner, so for each element that uses this
                ' node the corners 1 to EType are scanned to find the node's corner. Marker values
                ' are skipped instead of printed.
                For Each ElemN As Integer In m.ElementsConnectedToNode(Me.ClickNodeId)
                    For EdgeCrnr As Integer = 1 To m.Element(ElemN).EType
                        If m.ElementNode(ElemN, EdgeCrnr) = Me.ClickNodeId Then
                            NodeFieldValue = m.ActiveElementFieldValue(m.ActiveFieldValueType(), ElemN, EdgeCrnr)
                            If NodeFieldValue <> 1.0633823966279327E+37 Then
                                s = s & "Element " & ElemN & " " & FieldValueName(m.ActiveFieldValueType()) & " = " & ActiveUnitSys.MakeString(ActiveUnitSys.ConvertToUser(NodeFieldValue), MediumNumberFormat) & vbCrLf
                            End If
                        End If
                    Next
                Next
                m.ShowTimeGraph(Me.ClickNodeId)
            End If
            UIState.NoteNearMouse = s
            UIState.NoteNearMouseX = Me.ClickMouseX
            UIState.NoteNearMouseY = Me.ClickMouseY
        End If
        ' A plain left click without Ctrl, and not on the triad, clears the whole selection and
        ' then selects the pressed item. If nothing was pressed, the setter does nothing, so
        ' clicking empty space just clears. The clear must come before the set.
        If eventArgs.Button = Windows.Forms.MouseButtons.Left And Not (Control.ModifierKeys And Keys.Control) <> 0 And (UIState.MouseMode = MouseModeType.SelectCircle Or UIState.MouseMode = MouseModeType.SelectRectangle) _
            AndAlso Not Me.DragHappening AndAlso Me.ClickTriadPoint = 0 Then
            If (Project.GeometryActive) Then
                Project.Geometry.DeselectAll()
            Else
                Project.CurrentModel.ClearSelection()
            End If
            Me.ClickedThingSelected = True
        End If
        ' A Ctrl-click toggles the pressed item's selection state and leaves the rest of the
        ' selection untouched.
        If eventArgs.Button = Windows.Forms.MouseButtons.Left AndAlso (Control.ModifierKeys And Keys.Control) <> 0 AndAlso (UIState.MouseMode = MouseModeType.SelectCircle Or UIState.MouseMode = MouseModeType.SelectRectangle) AndAlso Not Me.DragHappening AndAlso Me.ClickTriadPoint = 0 Then
            Me.ClickedThingSelected = Not Me.ClickedThingSelected
        End If
        ' A rectangle pick runs after a drag that started on empty space or with Shift, using the
        ' same press and release corners as the drawn band. In geometry mode no pick is made here.
        If (eventArgs.Button = Windows.Forms.MouseButtons.Left) AndAlso (UIState.MouseMode = MouseModeType.SelectRectangle) AndAlso ((Me.ClickEntity Is Nothing) AndAlso (Me.ClickNodeId = 0) OrElse Me.ClickShiftPressed) AndAlso Me.DragHappening Then
            If Not Project.GeometryActive Then
                Project.CurrentModel.NamedSelections.PickByRectangle( _
                    Project.CurrentModel, Project.DisplayInfo, _
                    ClickMouseX, ClickMouseY, eventArgs.X, eventArgs.Y)
            End If
            'drag-clicked so do the internal rubber band pick in model.pickedby... other modes
        End If
        If eventArgs.Button = Windows.Forms.MouseButtons.Left AndAlso (UIState.MouseMode = MouseModeType.SelectCircle) AndAlso ((Me.ClickEntity Is Nothing) AndAlso (Me.ClickNodeId = 0) OrElse Me.ClickShiftPressed) AndAlso Me.DragHappening Then
            ' The circle radius uses the same pixel-distance formula as the band drawn in
            ' MouseMove, so the pick matches what the user saw.
            Dim r As Double = Math.Sqrt( _
                        (eventArgs.X - ClickMouseX) ^ 2 + _
                        (eventArgs.Y - ClickMouseY) ^ 2)
            If Not Project.GeometryActive Then
                Project.CurrentModel.NamedSelections.PickByCircle( _
                    Project.CurrentModel, Project.DisplayInfo, _
                    Me.ClickMouseX, Me.ClickMouseY, r)
            End If
            'drag-clicked so do the internal rubber band pick in model.pickedby... other modes
        End If

        'A context menu for the right-click
        If eventArgs.Button = Windows.Forms.MouseButtons.Right AndAlso Not Me.DragHappening AndAlso (Me.ClickEntity IsNot Nothing OrElse Me.ClickNodeId > 0 OrElse Not Me.ClickFaceId.IsNothing) Then
            ' A right click on an unselected item replaces the selection with that item. On an
            ' already-selected item the existing selection is kept, so the context menu acts on
            ' everything selected.
            If Not Me.ClickedThingSelected Then
                If (Project.GeometryActive) Then
                    Project.Geometry.DeselectAll()
                Else
                    Project.CurrentModel.ClearSelection()
                End If
            End If
            Me.ClickedThingSelected = True
            ' The refresh comes before the menu opens so the updated selection is visible behind
            ' it. The menu provider may return Nothing, in which case no menu is shown.
            CommonCode.WindowView.RefreshAll()
            Dim c As ContextMenuStrip = Project.GraphicsContextMenu()
            If c IsNot Nothing Then
                c.Show(Me.pnlRender, New Drawing.Point(Me.ClickMouseX, Me.ClickMouseY))
            End If
        End If
        ' A right click on empty space while a view tool (rotate, zoom, pan, tape measure) is
        ' active switches back to a select tool.
        If eventArgs.Button = Windows.Forms.MouseButtons.Right AndAlso Not Me.DragHappening AndAlso (Me.ClickEntity Is Nothing) AndAlso (Me.ClickNodeId = 0) AndAlso Me.ClickFaceId.IsNothing AndAlso (Me.ClickTriadPoint = 0) AndAlso (UIState.MouseMode = MouseModeType.Rotate Or UIState.MouseMode = MouseModeType.Zoom Or UIState.MouseMode = MouseModeType.Pan Or UIState.MouseMode = MouseModeType.TapeMeasure) Then
            'right clicks should toggle the same select tool as normal clicks
            UIState.SelectRectangleOrCircle()
        End If
        ' Resetting here makes the next press start as a click until MouseMove sees more than 5
        ' pixels of movement.
        Me.DragHappening = False
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Gets or sets the selected state of whatever the last press hit. The selected state lives in
    ''' a geometry entity, a node, a face or an element, depending on the active mode and selection
    ''' type. Element selection uses the element id carried by ClickFaceId. When no branch matches,
    ''' the getter returns the Boolean default False and the setter ignores the value.
    ''' </summary>
    Private Property ClickedThingSelected() As Boolean
        Get
            If (Project.GeometryActive) Then
                If (Me.ClickEntity IsNot Nothing) Then
                    Return Me.ClickEntity.Selected
                End If
            Else
                If Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes And Me.ClickNodeId > 0 Then
                    Return Project.CurrentModel.NamedSelections(Me.ClickNodeId)
                ElseIf Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Faces And Not Me.ClickFaceId.IsNothing Then
                    Return Project.CurrentModel.NamedSelections.CurrentSelectionHasFace(Me.ClickFaceId)
                ElseIf Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Elements And Not Me.ClickFaceId.IsNothing Then
                    Return Project.CurrentModel.NamedSelections.CurrentSelectionHasElement(Me.ClickFaceId.ElemID)
                End If
            End If
        End Get
        Set(ByVal value As Boolean)
            If (Project.GeometryActive) Then
                If (Me.ClickEntity IsNot Nothing) Then
                    Me.ClickEntity.Selected = value
                End If
            Else
                If Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Nodes And Me.ClickNodeId > 0 Then
                    Project.CurrentModel.NamedSelections(Me.ClickNodeId) = value
                ElseIf Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Faces And Not Me.ClickFaceId.IsNothing Then
                    Project.CurrentModel.NamedSelections.CurrentSelectionHasFace(Me.ClickFaceId) = value
                ElseIf Project.CurrentModel.NamedSelections.CurrentType = SelectionType.Elements And Not Me.ClickFaceId.IsNothing Then
                    Project.CurrentModel.NamedSelections.CurrentSelectionHasElement(Me.ClickFaceId.ElemID) = value
                End If
            End If
        End Set
    End Property

    Private Sub pnlRender_MouseWheel(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseWheel
        ' A forward spin zooms by 1/1.2 around the cursor; a backward spin zooms by 1.2. One notch
        ' each way gives 1.2 × (1/1.2) = 1.
        If eventArgs.Delta > 0 Then 'forwards spin
            UIState.UnHighlightNode()
            Project.DisplayInfo.ZoomScale((1.0F / 1.2F), eventArgs.X, eventArgs.Y)
        Else
            UIState.UnHighlightNode()
            Project.DisplayInfo.ZoomScale((1.2F))
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub


    Private Sub pnlRender_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles pnlRender.Paint
        Try
            ' The device presents its rendered frame on each paint. A SlimDX failure with that one
            ' result code is ignored; every other exception is rethrown.
            If CommonCode.SlimDXDevice IsNot Nothing Then CommonCode.SlimDXDevice.Present()
        Catch ex As SlimDX.SlimDXException
            If ex.ResultCode.Code <> -2005530520 Then Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub MouseMenuItemClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSelectRectangle.Click, mnuSelectCircle.Click, ZoomWind.Click, PanMouse.Click, RotateMouse.Click, mnuTapeMeasure.Click
        ' Each menu item sets its mouse mode directly, except tape measure, which toggles back to
        ' rectangle select when it is already active.
        If eventSender Is ZoomWind Then
            UIState.MouseMode = MouseModeType.Zoom
        ElseIf eventSender Is mnuTapeMeasure Then
            If UIState.MouseMode <> MouseModeType.TapeMeasure Then
                UIState.MouseMode = MouseModeType.TapeMeasure
            Else
                UIState.MouseMode = MouseModeType.SelectRectangle
            End If
        ElseIf eventSender Is mnuSelectCircle Then
            UIState.MouseMode = MouseModeType.SelectCircle
        ElseIf eventSender Is mnuSelectRectangle Then
            UIState.MouseMode = MouseModeType.SelectRectangle
        ElseIf eventSender Is RotateMouse Then
            UIState.MouseMode = MouseModeType.Rotate
        ElseIf eventSender Is PanMouse Then
            UIState.MouseMode = MouseModeType.Pan
        End If
    End Sub

    Public Sub GetRecentFiles()
        Dim AllExisting As New List(Of System.Windows.Forms.ToolStripItem)
        ' Old entries are collected first and removed in a second loop, because removing items
        ' while enumerating DropDownItems would break the enumeration. The "RecentFile" tag marks
        ' only these entries, so a rebuild never removes other menu items.
        For Each v As System.Windows.Forms.ToolStripItem In mnuFile.DropDownItems
            If v.Tag = "RecentFile" Then
                AllExisting.Add(v)
            End If
        Next
        For Each v In AllExisting
            mnuFile.DropDownItems.Remove(v)
        Next
        'Add in recent programs
        For Each ValStr As String In My.Settings.RecentFiles
            ' The menu text is the stored path, which the click handler reads back as the file
            ' name.
            Dim t As ToolStripItem = mnuFile.DropDownItems.Add(ValStr, Nothing, AddressOf mnuRecentFileN_Click)
            t.Tag = "RecentFile"
        Next
    End Sub
    Private Sub mnuRecentFileN_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The file name is taken from the clicked menu item's text.
        OpenFile(CStr(sender.text))
    End Sub
    Public Sub OpenFile(ByVal FileName As String)
        ' The extension test is case-insensitive through ToUpper. CAD files and images are added
        ' to the current project after an undo snapshot. Anything else replaces the project, and
        ' only if PromptSaveChanges returns True.
        If FileName Is Nothing Then Exit Sub
        If FileName.ToUpper.EndsWith(".STEP") Or FileName.ToUpper.EndsWith(".STP") Or _
            FileName.ToUpper.EndsWith(".IGES") Or FileName.ToUpper.EndsWith(".IGS") Then
            'It's a CAD file
            Project.SaveForUndo()
            ' The CAD import gets the folder of the project's save file, along with the model's
            ' units and the display settings.
            Project.Geometry.AddCAD(FileName, IO.Path.GetDirectoryName(Project.SaveFileName), Project.MDLModel.DefaultUnitSystem, Project.DisplayInfo)
            Project.SetGeometryActive()
            CommonCode.WindowView.RefreshAll()
        ElseIf FileName.ToUpper.EndsWith(".BMP") Or FileName.ToUpper.EndsWith(".JPG") Or FileName.ToUpper.EndsWith(".JPEG") Or FileName.ToUpper.EndsWith(".PNG") Then
            'It's a background picture
            Project.SaveForUndo()
            Project.AddBackgroundPictureWithUI(FileName)
            CommonCode.WindowView.RefreshAll()
        Else
            'It's Presumably a Bridador file
            If Project.PromptSaveChanges() Then
                CommonCode.OpenLimlFile(FileName)
                ' The recent-files menu is rebuilt right after opening, since opening a file can
                ' change the stored list.
                GetRecentFiles()
                NewProject()
            End If
        End If
    End Sub
    Private Sub HScrollClip_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ClippingPlaneScrollBar.Scroll
        ' Clipping is applied only when scrolling ends, not on every step of a thumb drag, and not
        ' in geometry mode.
        If e.Type = ScrollEventType.EndScroll AndAlso Not Project.GeometryActive Then
            ' The divisor is the largest value a WinForms scroll bar reaches by scrolling, Maximum
            ' - LargeChange + 1, so the fraction runs from 0 to 1. For example, Maximum 100 and
            ' LargeChange 10 give 91, so NewValue 91 maps to 1.0.
            Project.CurrentModel.ClipPlane(Project.DisplayInfo, e.NewValue / (ClippingPlaneScrollBar.HScrollBarControl.Maximum - ClippingPlaneScrollBar.HScrollBarControl.LargeChange + 1))
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub
End Class
