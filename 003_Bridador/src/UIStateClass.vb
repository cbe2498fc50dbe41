' Holds the main window's interactive state and draws its screen-space overlay: the mouse mode and
' how buttons map to actions, the rubber-band selection shape, the hovered-node highlight, view
' toggles, graphics errors and the deformation animation. Most setters raise flags on ViewChanges
' (Controls, LightGraphics or HeavyGraphics) instead of redrawing. RenderGraphics draws the rubber
' band and the node highlight, then clears both graphics flags. Several options read and write
' My.Settings, and their getters return False unless LabsEnabled is set. ShowForm runs on the main
' window's thread, keeps dialogs on screen and remembers where the user last left them, relative
' to the main window.
Imports SlimDX.Direct3D9

Class UIStateClass

    ''' <summary>
    ''' Signature of the callback stored by SetPickPoint in PickPointHandler.
    ''' </summary>
    Public Delegate Sub DelegateIntegerVectorSub(ByVal intParameter As Integer, ByVal vectorParameter As VectorDouble)

    Private _MouseMode As MouseModeType

    Private _RubberBandShape As RubberBandShape
    ''' <summary>
    ''' The moving corner of the rectangle or the end of the line. Its setters flag LightGraphics so
    ''' the overlay redraws while the mouse drags.
    ''' </summary>
    Private _RubberBandX2, _RubberBandY2 As Single
    Private _RubberBandRadius As Double
    Private _OpenCracks As Boolean
    Private _ExplodedView As Boolean
    ''' <summary>
    ''' Clamped to 0..200 by its property setter and reset to 100 each time exploded view is
    ''' switched on.
    ''' </summary>
    Private _ExplodedViewFactor As Integer
    ''' <summary>
    ''' Full exception texts in the order they were added; GraphicsError returns only the last one.
    ''' </summary>
    Private GraphicsErrors As New List(Of String)

    ''' <summary>
    ''' Screen pixel position of the highlighted node, with the origin at the top-left and Y
    ''' pointing down. RenderNodeHighlight converts it to centred coordinates.
    ''' </summary>
    Private NodeHighlightX As Double
    Private NodeHighlightY As Double
    Private NodeHighlightOn As Boolean

    Public ViewChanges As ViewInvalidation

    Public PaintFaceSelector As SelectFacesByAngle
    Public PickPointHandler As DelegateIntegerVectorSub

    ' animation
    Private AnimationPreviousRealTime As Date
    ''' <summary>
    ''' Seconds per full animation cycle. AnimationTime accepts a new value only when
    ''' CommonUtilities.NonZero passes, since AnimateUpdate divides by this.
    ''' </summary>
    Private AnimationCycleTime As Double = 1
    ''' <summary>
    ''' Position within the cycle. While driven by the clock it stays in [0, 1) through the Mod 1 in
    ''' AnimateUpdate.
    ''' </summary>
    Private AnimationPercent As Double
    Private _PhaseAngle As Double
    Private _IsAnimating As Boolean


    Public ReadOnly Property GmshEnabled As Boolean
        Get
            ' True whenever a Gmsh path has been stored in settings, whether or not the file
            ' exists.
            Return Not String.IsNullOrEmpty(My.Settings.GmshPath)
        End Get
    End Property


    Private _Perspective As Boolean
    Public UserEdgeDetectionAngle As Integer = 20

    Public Property CouplingOptions As Boolean
        Get
            ' The same pattern is used by the options below: the getter hides the stored setting
            ' behind LabsEnabled, while the setter always stores it and flags Controls so menus
            ' and toolbars refresh.
            If LabsEnabled Then Return My.Settings.CouplingOptions Else : Return False
        End Get
        Set(ByVal value As Boolean)
            My.Settings.CouplingOptions = value
            ViewChanges.Controls = True
        End Set
    End Property

    Public Property FoSMax As Double
        Get
            Return My.Settings.FoSMax
        End Get
        Set(ByVal value As Double)
            My.Settings.FoSMax = value
            ViewChanges.HeavyGraphics = True
        End Set
    End Property

    Public Property Perspective As Boolean
        Get
            If LabsEnabled Then Return _Perspective Else : Return False
        End Get
        Set(ByVal value As Boolean)
            _Perspective = value
            ViewChanges.Controls = True
        End Set
    End Property

    Public Property InitialDisplacement As Boolean
        Get
            If LabsEnabled Then Return My.Settings.InitialDisplacement Else : Return False
        End Get
        Set(ByVal value As Boolean)
            My.Settings.InitialDisplacement = value
            ViewChanges.Controls = True
        End Set
    End Property

    ''' <summary>
    ''' Always False; there is no backing state.
    ''' </summary>
    Public ReadOnly Property CavityRadiation As Boolean
        Get
            Return False
        End Get
    End Property


    Public Property PhaseAngle As Double
        Get
            Return _PhaseAngle
        End Get
        Set(ByVal value As Double)
            _PhaseAngle = value
        End Set
    End Property

    Public Property ComplexAnimation As Boolean
        Get
            If LabsEnabled Then Return My.Settings.ComplexAnimation Else : Return False
        End Get
        Set(ByVal value As Boolean)
            My.Settings.ComplexAnimation = value
            ViewChanges.Controls = True
        End Set
    End Property

    Public Property PreserveFrdNodeNumbering As Boolean
        Get
            Dim default_ As Boolean = False
            If LabsEnabled Then Return default_ Else : Return False
        End Get
        Set(ByVal value As Boolean)
            My.Settings.PreserveFrdNodeNumbering = value
            ViewChanges.Controls = True
        End Set
    End Property

    Public Property FemasterEnabled As Boolean
        Get
            If LabsEnabled Then Return My.Settings.FemasterEnabled Else : Return False
        End Get
        Set(ByVal value As Boolean)
            My.Settings.FemasterEnabled = value
            ViewChanges.Controls = True
        End Set
    End Property

    ''' <summary>
    ''' Builds the status bar text: the coordinates are converted to user units with the first
    ''' quantity of the default unit system, formatted as G5 (3.14159265 becomes "3.1416") and
    ''' followed by that unit's text. If the macro yields a field variable, its display name and its
    ''' value at nodeId are appended. The text is shown only when RenderControls runs.
    ''' </summary>
    Public Sub SetMouseModelCoordinates(ByVal coordinates As VectorDouble, ByVal fieldMacro As ISolutionVariableMacro, ByVal fieldVariables As SolutionVariableCollection, ByVal nodeId As Integer)
        Dim format As String = "G5"
        With CommonCode.DefaultUnitSystem(QuantityType.First)
            StatusBarMouseInfo = "(" & .ConvertToUser(coordinates.X).ToString(format) & ", " & .ConvertToUser(coordinates.Y).ToString(format) & ", " & .ConvertToUser(coordinates.Z).ToString(format) & ") " & .ToString
        End With
        Dim scalar As FieldVariableType = FieldVariableType.None
        If fieldMacro IsNot Nothing Then
            ' The macro is invoked as its default member to pick the field variable. A Nothing
            ' macro leaves scalar at None, so only the coordinates are shown.
            scalar = fieldMacro(fieldVariables)
        End If
        If scalar <> FieldVariableType.None Then
            Dim unit As UnitClass = fieldMacro.DisplayUnit(scalar)
            Dim value As Double = fieldVariables.NodeValue(scalar, nodeId)
            StatusBarMouseInfo &= "      " & fieldMacro.ActiveCombinedNameSubNameForDisplay(fieldVariables) & ": "
            ' NoValue marks a node with no result, which is shown as "n/a" instead of a converted
            ' number.
            If value = NoValue Then
                StatusBarMouseInfo &= "n/a"
            Else
                StatusBarMouseInfo &= unit.MakeString(unit.ConvertToUser(value), format)
            End If
        End If
    End Sub

    Public Sub ClearMouseCoordinates()
        StatusBarMouseInfo = ""
    End Sub


    ''' <summary>
    ''' Copies the text built by SetMouseModelCoordinates or ClearMouseCoordinates to the label.
    ''' </summary>
    Public Sub RenderControls(ByVal modelerForm As frmMain)
        modelerForm.lblMouseCoordinates.Text = StatusBarMouseInfo
    End Sub

    ''' <summary>
    ''' Runs ShowForm3 through Invoke on MainWindow, or on the default frmMain instance when
    ''' MainWindow is Nothing, so forms are created and shown on the UI thread. The boxed result is
    ''' cast back. Modal calls return the dialog's result; modeless calls return None at once.
    ''' </summary>
    Public Function ShowForm(ByVal formToShow As Form, Optional ByVal modal As Boolean = True, Optional ByVal preferredLocation As Point? = Nothing) As DialogResult
        Return CType(If(MainWindow, frmMain).Invoke(Function() ShowForm3(formToShow, modal, preferredLocation)), DialogResult)
    End Function

    Private Function ShowForm3(ByVal formToShow As Form, ByVal modal As Boolean, Optional ByVal preferredLocation As Point? = Nothing) As DialogResult

        Dim formLocation As Point

        ' DefaultFormLocation is stored relative to the main window while that window is visible.
        ' For example, a default of (100,120) with the main window at (300,200) opens at
        ' (400,320).
        If preferredLocation.HasValue Then
            formLocation = preferredLocation.Value
        Else
            formLocation = DefaultFormLocation
            If frmMain.Visible Then formLocation.Offset(frmMain.Location)
        End If

        ' Screen.FromPoint returns the nearest screen for a point that lies off every screen, so
        ' Contains fails for any corner that would fall outside the display.
        Dim cornerA As Point = New Point(formLocation.X, formLocation.Y)
        Dim cornerB As Point = New Point(formLocation.X + formToShow.Width, formLocation.Y)
        Dim cornerC As Point = New Point(formLocation.X + formToShow.Width, formLocation.Y + formToShow.Height)
        Dim cornerD As Point = New Point(formLocation.X, formLocation.Y + formToShow.Height)

        If Not (Screen.FromPoint(cornerA).Bounds.Contains(cornerA) And Screen.FromPoint(cornerB).Bounds.Contains(cornerB) And Screen.FromPoint(cornerC).Bounds.Contains(cornerC) And Screen.FromPoint(cornerD).Bounds.Contains(cornerD)) Then
            ' the form won't be on screen, reposition it.

            Dim screenArea As Rectangle

            ' Centres the form on the working area of the screen holding the main window, or on
            ' the primary screen when the main window is hidden or minimised. A 1920x1080 area and
            ' a 400x300 form give (760, 390).
            If frmMain.Visible And frmMain.WindowState <> FormWindowState.Minimized Then
                screenArea = Screen.GetWorkingArea(frmMain)
            Else
                screenArea = Screen.PrimaryScreen.Bounds
            End If

            formLocation.X = (screenArea.Left + screenArea.Right) \ 2 - formToShow.Width \ 2
            formLocation.Y = (screenArea.Top + screenArea.Bottom) \ 2 - formToShow.Height \ 2
        End If

        ' StartPosition must be Manual before ShowDialog, or the location set here would be
        ' ignored. Both branches add the remember-location handler only for default placement, so
        ' an explicit preferredLocation never overwrites the stored default.
        If modal Then
            formToShow.StartPosition = FormStartPosition.Manual
            formToShow.Location = formLocation
            If preferredLocation Is Nothing Then AddHandler formToShow.FormClosing, AddressOf SaveDefaultLocation
            Return formToShow.ShowDialog
        Else
            formToShow.Owner = frmMain
            formToShow.Show()
            formToShow.BringToFront()
            If preferredLocation Is Nothing Then AddHandler formToShow.FormClosing, AddressOf SaveDefaultLocation
            ' For modeless forms the location is applied after Show.
            formToShow.Location = formLocation
            Return DialogResult.None
        End If
    End Function

    ''' <summary>
    ''' Stores where the closing form was, made relative to the main window when that window is
    ''' visible, to match the offset applied in ShowForm3. A form closed at (450,330) with the main
    ''' window at (300,200) stores (150,130).
    ''' </summary>
    Private Sub SaveDefaultLocation(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        If TypeOf eventSender Is Form Then
            DefaultFormLocation = DirectCast(eventSender, Form).Location
            If frmMain.Visible Then DefaultFormLocation.Offset(New Point(-frmMain.Left, -frmMain.Top))
        End If
    End Sub

    ''' <summary>
    ''' Initial default position, used before any dialog has been closed.
    ''' </summary>
    Private DefaultFormLocation As Point = New Point(100, 120)
    Private StatusBarMouseInfo As String


    ''' <summary>
    ''' Flags Controls only on a real change, but refreshes every view on each assignment.
    ''' Edge-detect and paint modes copy UserEdgeDetectionAngle into the trackbar, clamped to its
    ''' range; with a range of 0..10, 20 becomes 10.
    ''' </summary>
    Public Property MouseMode As MouseModeType
        Get
            Return _MouseMode
        End Get
        Set(ByVal value As MouseModeType)
            If _MouseMode <> value Then ViewChanges.Controls = True
            _MouseMode = value
            If value = MouseModeType.SelectEdgeDetecting Or value = MouseModeType.SelectPaint Then
                frmMain.TrkEdgeAngle.Value = Math.Min(Math.Max(UserEdgeDetectionAngle, frmMain.TrkEdgeAngle.Minimum), frmMain.TrkEdgeAngle.Maximum)
                frmMain.UpdateEdgeAngleFromTrackbar()
            End If
            WindowView.RefreshAll(False, True, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' The mode is set first, and its setter refreshes the views; the handler is stored after that.
    ''' </summary>
    Public Sub SetPickPoint(ByVal handler As DelegateIntegerVectorSub)
        MouseMode = MouseModeType.PickPoint
        PickPointHandler = handler
    End Sub

    ''' <summary>
    ''' Always True, so HighlightNode always records the position.
    ''' </summary>
    Public ReadOnly Property ShowNodeHighlight As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Maps an action name to a button check. Mode actions need the matching MouseMode plus the
    ''' left button alone with Alt up and any Shift state. "geometry" needs active project geometry.
    ''' Pan, rotate and zoom OR together every user-configurable binding in My.Settings whose value
    ''' equals the action name. An unknown name returns False.
    ''' </summary>
    Public Function MouseActionPressed(ByVal buttons As MouseButtons, ByVal mouseAction As String) As Boolean
        MouseActionPressed = False
        Select Case mouseAction
            Case "rect"
                MouseActionPressed = (MouseMode = MouseModeType.SelectRectangle And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "circle"
                MouseActionPressed = (MouseMode = MouseModeType.SelectCircle And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "paint"
                MouseActionPressed = (MouseMode = MouseModeType.SelectPaint And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "edgedetect"
                MouseActionPressed = (MouseMode = MouseModeType.SelectEdgeDetecting And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "tapemeasure"
                MouseActionPressed = (MouseMode = MouseModeType.TapeMeasure And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "pickpoint"
                MouseActionPressed = (MouseMode = MouseModeType.PickPoint And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "geometry"
                MouseActionPressed = (CommonCode.Project.GeometryActive And ButtonsPressed(buttons, False, Nothing, MouseButtons.Left))
            Case "setcenter"
                ' Middle button alone, or any rotate binding other than plain right button. For
                ' example, if Alt+left is bound to rotate, Alt+left also sets the centre.
                MouseActionPressed = ButtonsPressed(buttons, False, False, MouseButtons.Middle) Or (MouseActionPressed(buttons, "rotate") And Not ButtonsPressed(buttons, False, False, MouseButtons.Right))
            Case "left"
                MouseActionPressed = ButtonsPressed(buttons, False, Nothing, MouseButtons.Left)
            Case "right"
                MouseActionPressed = ButtonsPressed(buttons, False, False, MouseButtons.Right)
            Case "pan", "rotate", "zoom"
                'interactive, panning
                If My.Settings.MouseMiddle = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, False, False, MouseButtons.Middle)
                If My.Settings.MouseRight = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, False, False, MouseButtons.Right)
                If My.Settings.MouseAltLeft = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, True, False, MouseButtons.Left)
                If My.Settings.MouseAltMiddle = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, True, False, MouseButtons.Middle)
                If My.Settings.MouseAltRight = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, True, False, MouseButtons.Right)
                If My.Settings.MouseShiftMiddle = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, False, True, MouseButtons.Middle)
                If My.Settings.MouseShiftRight = mouseAction Then MouseActionPressed = MouseActionPressed Or ButtonsPressed(buttons, False, True, MouseButtons.Right)
        End Select
    End Function

    ''' <summary>
    ''' True only when pressedButtons equals requiredButtons exactly (extra held buttons fail), the
    ''' Alt key state equals alt, and, when shift has a value, the Shift state matches; a Nothing
    ''' shift ignores Shift. Modifiers are read from the live keyboard state. Example: Left, alt
    ''' False, shift Nothing gives True with Alt up and False with Alt down.
    ''' </summary>
    Private Shared Function ButtonsPressed(ByVal pressedButtons As MouseButtons, ByVal alt As Boolean, ByVal shift As Boolean?, ByVal requiredButtons As MouseButtons) As Boolean
        Dim result As Boolean?
        result = If(shift.HasValue, ((Control.ModifierKeys And Keys.Shift) <> Keys.None) = shift, New Boolean?(True))
        result = If(pressedButtons = requiredButtons And ((Control.ModifierKeys And Keys.Alt) <> Keys.None) = alt, result, New Boolean?(False))
        Return result.Value
    End Function

    ''' <summary>
    ''' Switches to rectangle selection unless already in rectangle or circle mode, or, when orPaint
    ''' is True, in paint or edge-detect mode; otherwise it only refreshes. Mode PickPoint becomes
    ''' Rectangle. SelectPaint becomes Rectangle when orPaint is False but stays when it is True.
    ''' </summary>
    Public Sub SelectRectangleOrCircle(ByVal orPaint As Boolean)
        If MouseMode <> MouseModeType.SelectCircle And MouseMode <> MouseModeType.SelectRectangle And (MouseMode <> MouseModeType.SelectPaint Or Not orPaint) And (MouseMode <> MouseModeType.SelectEdgeDetecting Or Not orPaint) Then
            MouseMode = MouseModeType.SelectRectangle
        Else
            WindowView.RefreshAll(True, False, Nothing, True)
        End If
    End Sub

    Public Sub ClearGraphicsErrors()
        GraphicsErrors.Clear()
    End Sub

    ''' <summary>
    ''' Logs the error and keeps its text for GraphicsError; nothing is removed until
    ''' ClearGraphicsErrors.
    ''' </summary>
    Public Sub AddGraphicsError(ByVal e As Exception)
        DebugLog.GetInstance.AppendLine("Graphics error. " & e.ToString, DebugLog.LogLevel.Error)
        GraphicsErrors.Add(e.ToString)
    End Sub

    ''' <summary>
    ''' Returns the most recent error, or an empty string when none are stored.
    ''' </summary>
    Public Function GraphicsError() As String
        If GraphicsErrors.Count > 0 Then
            Return GraphicsErrors(GraphicsErrors.Count - 1)
        Else
            Return ""
        End If
    End Function

    Public Property RubberBandShape As RubberBandShape
        Get
            Return _RubberBandShape
        End Get
        Set(ByVal value As RubberBandShape)
            ' Changing the shape alone is enough to redraw or hide the overlay.
            _RubberBandShape = value
            ViewChanges.LightGraphics = True
        End Set
    End Property

    ''' <summary>
    ''' Anchor corner of the rectangle, start of the line, or centre of the circle. These setters
    ''' raise no flag, so the anchor can be placed without a redraw.
    ''' </summary>
    Private _RubberBandX1, _RubberBandY1 As Single


    Public Property RubberBandX1 As Single
        Get
            Return _RubberBandX1
        End Get
        Set(ByVal value As Single)
            _RubberBandX1 = value
        End Set
    End Property

    Public Property RubberBandY1 As Single
        Get
            Return _RubberBandY1
        End Get
        Set(ByVal value As Single)
            _RubberBandY1 = value
        End Set
    End Property

    Public Property RubberBandX2 As Single
        Get
            Return _RubberBandX2
        End Get
        Set(ByVal value As Single)
            _RubberBandX2 = value
            ViewChanges.LightGraphics = True
        End Set
    End Property

    Public Property RubberBandY2 As Single
        Get
            Return _RubberBandY2
        End Get
        Set(ByVal value As Single)
            _RubberBandY2 = value
            ViewChanges.LightGraphics = True
        End Set
    End Property

    Public Property RubberBandRadius As Double
        Get
            Return _RubberBandRadius
        End Get
        Set(ByVal value As Double)
            _RubberBandRadius = value
            ViewChanges.LightGraphics = True
        End Set
    End Property

    Public Property OpenCracks As Boolean
        Get
            Return _OpenCracks
        End Get
        Set(ByVal value As Boolean)
            ' Flags are raised only on a real change. Turning cracks on clears _ExplodedView
            ' directly, so the two views are never both on.
            If _OpenCracks <> value Then
                ViewChanges.Controls = True
                ViewChanges.HeavyGraphics = True
            End If
            _OpenCracks = value
            If _OpenCracks Then _ExplodedView = False
        End Set
    End Property

    Public Property ExplodedView As Boolean
        Get
            Return _ExplodedView
        End Get
        Set(ByVal value As Boolean)
            ' Switching exploded view on resets the factor to 100 and syncs the trackbar. Turning
            ' it on also clears _OpenCracks through the backing field, bypassing that property's
            ' flags.
            If _ExplodedView <> value Then
                ViewChanges.Controls = True
                ViewChanges.HeavyGraphics = True
                If value Then
                    ExplodedViewFactor = 100
                    frmMain.TrkExplode.Value = ExplodedViewFactor
                End If
            End If
            _ExplodedView = value
            If _ExplodedView Then _OpenCracks = False
        End Set
    End Property

    Public Property ExplodedViewFactor As Integer
        Get
            Return _ExplodedViewFactor
        End Get
        Set(ByVal value As Integer)
            ' Keeps the factor within 0..200: 250 becomes 200 and -5 becomes 0.
            _ExplodedViewFactor = Math.Max(Math.Min(value, 200), 0)
        End Set
    End Property

    Public Sub HighlightNode(ByVal screenX As Double, ByVal screenY As Double)
        If ShowNodeHighlight Then
            NodeHighlightOn = True
            NodeHighlightX = screenX
            NodeHighlightY = screenY
            ViewChanges.LightGraphics = True
        End If
    End Sub

    ''' <summary>
    ''' Flags a redraw only if a highlight was actually showing, so repeated calls cost nothing.
    ''' </summary>
    Public Sub UnHighlightNode()
        If NodeHighlightOn Then
            NodeHighlightOn = False
            ViewChanges.LightGraphics = True
        End If
    End Sub

    ''' <summary>
    ''' Only LightGraphics is checked; HeavyGraphics on its own does not make this True.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If ViewChanges.LightGraphics Then Return True Else : Return False
    End Function

    ''' <summary>
    ''' Draws the rubber band, then the node highlight, then clears both graphics flags, so nothing
    ''' is redrawn until a setter raises a flag again.
    ''' </summary>
    Public Sub RenderGraphics(ByVal slimDXDevice As Device)
        RenderRubberBand(slimDXDevice)
        RenderNodeHighlight(slimDXDevice)
        ViewChanges.LightGraphics = False
        ViewChanges.HeavyGraphics = False
    End Sub

    Public Function GraphicsWidthScaled() As Integer
        ' CInt rounds half to even after scaling.
        Return CInt(GraphicsWidth * CommonCode.Project.DisplayInfo.CommonScaleFactor)
    End Function

    Public Function GraphicsHeightScaled() As Integer
        Return CInt(GraphicsHeight * CommonCode.Project.DisplayInfo.CommonScaleFactor)
    End Function

    ''' <summary>
    ''' Builds line-list vertices for the current shape in screen pixels (origin top-left, Y down)
    ''' and moves them into centred, Y-up coordinates for an orthographic projection. With an
    ''' 800x600 view, the point (100,50) becomes (-300,250).
    ''' </summary>
    Public Sub RenderRubberBand(ByVal slimDXDevice As Device)


        Dim Vertices() As SlimDXCommon.VertexPositionColor2 = Nothing
        Dim LineCount As Integer = 0
        Dim VertexIndex As Integer = 0

        If CommonCode.UIState.RubberBandShape <> Bridador.RubberBandShape.None Then

            If CommonCode.UIState.RubberBandShape = Bridador.RubberBandShape.Rectangle Then
                ' Eight vertices make the rectangle's four two-vertex line segments. The circle
                ' gets 1000 slots for MakeBigCircle to fill, and the line needs two.
                ReDim Vertices(7)
                LineCount = MakeRubberBandRectangle(Vertices, VertexIndex)
            ElseIf CommonCode.UIState.RubberBandShape = Bridador.RubberBandShape.Circle Then
                ReDim Vertices(999)
                LineCount = SlimDXCommon.MakeBigCircle(Vertices, VertexIndex, Me.RubberBandX1, Me.RubberBandY1, 0, Me.RubberBandRadius, 500)
            ElseIf CommonCode.UIState.RubberBandShape = Bridador.RubberBandShape.Line Then
                ReDim Vertices(1)
                LineCount = MakeRubberBandLine(Vertices, VertexIndex)
            End If

            ' LineCount is the count of vertices written, so it bounds the loop. Z -0.1 sits
            ' inside the 0..4000 depth range of the projection set below; the colour is opaque.
            For index As Integer = 0 To LineCount - 1
                Vertices(index).Position.Z = -0.1F
                Vertices(index).Position.X -= GraphicsWidthScaled() \ 2
                Vertices(index).Position.Y = GraphicsHeightScaled() \ 2 - Vertices(index).Position.Y
                Vertices(index).Color = &HFF888800
            Next

        End If

        Dim vertexBuffer As VertexBufferWrapper = New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, Vertices, False)

        slimDXDevice.SetTransform(TransformState.World, SlimDX.Matrix.Identity)
        slimDXDevice.SetTransform(TransformState.View, SlimDX.Matrix.Identity)
        ' Identity world and view transforms with a pixel-sized orthographic projection map vertex
        ' units one-to-one onto screen pixels. Depth testing is off, so the band draws over the
        ' model, and it is restored afterwards for later draws.
        slimDXDevice.SetTransform(TransformState.Projection, SlimDX.Matrix.OrthoRH(GraphicsWidthScaled(), GraphicsHeightScaled(), 0, 4000))
        slimDXDevice.SetRenderState(RenderState.ZEnable, False)
        vertexBuffer.Render(True, False)
        slimDXDevice.SetRenderState(RenderState.ZEnable, True)

    End Sub

    ''' <summary>
    ''' Uses the same centring as the rubber band. The billboard is 32 pixels times the common scale
    ''' and symbol size factors; for example, scale 1.5 and factor 1 give 48.
    ''' </summary>
    Private Sub RenderNodeHighlight(ByVal slimDXDevice As Device)
        If NodeHighlightOn Then
            Dim position As SlimDX.Vector3 = Nothing
            position.X = -GraphicsWidthScaled() \ 2 + CSng(NodeHighlightX)
            position.Y = GraphicsHeightScaled() \ 2 - CSng(NodeHighlightY)
            position.Z = 0

            Dim vertices() As SlimDXCommon.VertexPositionNormalColorTexture2 = SlimDXCommon.MakeBillBoardVertices(CSng(32.0F * CommonCode.Project.DisplayInfo.CommonScaleFactor * CommonCode.Project.DisplayInfo.GraphicsSymbolSizeFactor), -0.1F, position)
            Dim vertexBuffer As VertexBufferWrapper = New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, vertices, True)

            SlimDXCommon.RenderForegroundSprite(slimDXDevice, CommonCode.Project.DisplayInfo, vertexBuffer, SlimDXResources.GetInstance.Tex_NodeHighlight, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Slot 0 of points is unused. The corners (X1,Y1), (X1,Y2), (X2,Y2), (X2,Y1) are written as
    ''' four line-list pairs, the last closing back to the start. VertexIndex advances by 8 and 8 is
    ''' returned as the count of vertices.
    ''' </summary>
    Private Function MakeRubberBandRectangle(ByRef Vertices() As SlimDXCommon.VertexPositionColor2, ByRef VertexIndex As Integer) As Integer

        Dim points(4) As SlimDXCommon.VertexPositionColor2
        points(1).Position.X = CommonCode.UIState.RubberBandX1
        points(1).Position.Y = CommonCode.UIState.RubberBandY1
        points(2).Position.X = CommonCode.UIState.RubberBandX1
        points(2).Position.Y = CommonCode.UIState.RubberBandY2
        points(3).Position.X = CommonCode.UIState.RubberBandX2
        points(3).Position.Y = CommonCode.UIState.RubberBandY2
        points(4).Position.X = CommonCode.UIState.RubberBandX2
        points(4).Position.Y = CommonCode.UIState.RubberBandY1
        Vertices(VertexIndex + 0) = points(1)
        Vertices(VertexIndex + 1) = points(2)
        Vertices(VertexIndex + 2) = points(2)
        Vertices(VertexIndex + 3) = points(3)
        Vertices(VertexIndex + 4) = points(3)
        Vertices(VertexIndex + 5) = points(4)
        Vertices(VertexIndex + 6) = points(4)
        Vertices(VertexIndex + 7) = points(1)
        VertexIndex += 8
        Return 8

    End Function

    ''' <summary>
    ''' One line-list pair from the anchor to the moving point; VertexIndex advances by 2 and 2 is
    ''' returned.
    ''' </summary>
    Private Function MakeRubberBandLine(ByRef Vertices() As SlimDXCommon.VertexPositionColor2, ByRef VertexIndex As Integer) As Integer

        Dim points(2) As SlimDXCommon.VertexPositionColor2
        points(1).Position.X = CommonCode.UIState.RubberBandX1
        points(1).Position.Y = CommonCode.UIState.RubberBandY1
        points(2).Position.X = CommonCode.UIState.RubberBandX2
        points(2).Position.Y = CommonCode.UIState.RubberBandY2
        Vertices(VertexIndex + 0) = points(1)
        Vertices(VertexIndex + 1) = points(2)
        VertexIndex += 2
        Return 2

    End Function

    ''' <summary>
    ''' Does nothing and returns False unless animating. Otherwise the percent advances by elapsed
    ''' seconds divided by the cycle time and wraps; a cycle of 2 s, a percent of 0.9 and 0.5 s
    ''' elapsed give 0.15. A non-negative forcedPercent replaces the clock.
    ''' </summary>
    Public Function AnimateUpdate(Optional ByVal forcedPercent As Double = -1) As Boolean
        If _IsAnimating Then
            Dim cycles As Double
            If forcedPercent < 0 Then
                Dim realTime As Date = Now
                cycles = realTime.Subtract(AnimationPreviousRealTime).TotalSeconds / AnimationCycleTime
                AnimationPreviousRealTime = realTime
                AnimationPercent = (AnimationPercent + cycles) Mod 1
            Else
                AnimationPercent = forcedPercent
            End If
            Dim IsVibrational As Boolean = False
            ' Only the first mode number is checked: a native frequency means vibration modes. An
            ' empty list leaves the static branch.
            For Each modeNumber As Integer In CommonCode.Project.ActiveSolutionModel.Modes.ModesNumbers
                IsVibrational = CommonCode.Project.ActiveSolutionModel.Modes.NativeFrequency(modeNumber).HasValue
                Exit For
            Next
            If IsVibrational Then
                'vibration modes
                PhaseAngle = 2 * Math.PI * AnimationPercent - Math.PI * 0.5
                CommonCode.Project.ActiveSolutionModel.DeformFactor = CommonCode.Project.ActiveSolutionModel.DeformAmplitude * Math.Cos(PhaseAngle)
                If ComplexAnimation Then
                    CommonCode.Project.ActiveSolutionModel.DeformFactorImaginary = CommonCode.Project.ActiveSolutionModel.DeformAmplitude * -Math.Sin(PhaseAngle)
                End If
            Else
                'static modes
                If AnimationPercent < 0.5 Then
                    CommonCode.Project.ActiveSolutionModel.DeformFactor = CommonCode.Project.ActiveSolutionModel.DeformAmplitude * AnimationPercent * 2
                Else
                    CommonCode.Project.ActiveSolutionModel.DeformFactor = 2 * CommonCode.Project.ActiveSolutionModel.DeformAmplitude - CommonCode.Project.ActiveSolutionModel.DeformAmplitude * AnimationPercent * 2
                End If
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Public Property IsAnimating As Boolean
        Get
            Return _IsAnimating
        End Get
        Set(ByVal value As Boolean)
            ' Controls are flagged only on a real change, so toolbar state refreshes once per
            ' toggle.
            If value <> _IsAnimating Then
                ViewChanges.Controls = True
                _IsAnimating = value
            End If
        End Set
    End Property

    Public Property AnimationTime As Double
        Get
            Return AnimationCycleTime
        End Get
        Set(ByVal value As Double)
            ' Values rejected by CommonUtilities.NonZero are ignored and the previous cycle time
            ' stays.
            If CommonUtilities.NonZero(value) Then AnimationCycleTime = value
        End Set
    End Property

End Class
