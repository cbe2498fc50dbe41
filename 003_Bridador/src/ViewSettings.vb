' Holds the display state for a 3D model viewport drawn with SlimDX Direct3D9: camera matrices,
' zoom, pan, clip depths, rotation presets, contour options and visibility toggles, many of them
' saved in My.Settings. Rotation lives in _MatWorld, pan in ViewXWorld/ViewYWorld, zoom in
' _WorldUnitsPerPixel and the depth range in the near/far clip values. Every change to these goes
' through BuildMatrices, which rebuilds the view, projection and combined WorldViewProj matrices
' that the projection helpers use. Setters raise flags in ViewChanges to mark which cached drawing
' must be redone, and RenderControls clears the Controls flag once the menus and buttons match. A
' separate orientation triad, with its own fixed view and projection, is built, drawn and
' hit-tested in a corner of the screen.
Option Explicit On
Imports SlimDX
Imports SlimDX.Direct3D9
Imports ViewportD3d = SlimDX.Direct3D9.Viewport
Friend Class ViewSettings
    ''' <summary>
    ''' Camera orientations applied by RotatePreset. XY leaves the world matrix at identity, so
    ''' model X points right and Y points up. The others are rotations from that start, and the four
    ''' isometric entries add a 45° turn and a 35.26° tilt.
    ''' </summary>
    Enum PresetRotations
        XY
        YX
        ZY
        YZ
        ZX
        XZ
        IsometricXYZ
        IsometricZYX
        IsometricXZMinusY
        IsometricMinusYZX
    End Enum
    ''' <summary>
    ''' View names chosen in the UI. PresetRotationNameToAxes turns each into a PresetRotations
    ''' value, using a different table depending on whether Z or Y points up.
    ''' </summary>
    Enum PresetRotationsByName
        Top
        Left
        Right
        Front
        Bottom
        Back
        IsometricFront
        IsometricBack
    End Enum
    Public Property OrientationVectors As Boolean
    Public Property ShowCenterOfRotation As Boolean
    Private _ShowElementSurfaces As Boolean
    Private _DefUnDef As Boolean
    Private _DefUnDefElementEdges As Boolean
    Private _ShowLoads As Boolean
    ''' <summary>
    ''' Rotation of the model only. It is replaced only through SetMatWorld, which also calls
    ''' BuildMatrices, and RotateByVector multiplies each new rotation onto it.
    ''' </summary>
    Private _MatWorld As Matrix
    Private _MatView As Matrix
    Private _MatProj As Matrix
    ''' <summary>
    ''' Kept in step with _MatWorld by BuildMatrices. UnProjectNormal and FindClipDistances use it
    ''' to turn a screen direction into a model direction.
    ''' </summary>
    Private _MatWorldInverse As Matrix
    ''' <summary>
    ''' World × View × Proj in SlimDX's row-vector order, so points are rotated first, then moved
    ''' into camera space, then projected. ProjectPoint and UnProjectPoint rely on it being current.
    ''' </summary>
    Private _WorldViewProj As Matrix
    ''' <summary>
    ''' World units covered by one screen pixel, the inverse of ZoomFactor. ZoomSet keeps it between
    ''' 1e-18 and 1e10.
    ''' </summary>
    Private _WorldUnitsPerPixel As Single
    ''' <summary>
    ''' Camera position in the rotated world frame. The camera sits at (ViewXWorld, ViewYWorld,
    ''' NearClipZWorld) looking toward FarClipZWorld, so changing these pans without touching the
    ''' rotation.
    ''' </summary>
    Private ViewXWorld As Double
    Private ViewYWorld As Double
    ''' <summary>
    ''' Depth limits in world Z. NearClipZWorld is the larger value because the camera looks down
    ''' negative Z, and their difference is ClipDistance, the depth span of both projections.
    ''' </summary>
    Private FarClipZWorld As Single
    Private NearClipZWorld As Single
    ''' <summary>
    ''' Point in model coordinates that RotateByVector keeps at the same pixel while the model
    ''' turns. SetCenterOfRotation sets it and RenderCenterOfRotation draws it.
    ''' </summary>
    Public CenterOfRotation As VectorDouble
    Private _ThickShells As Boolean
    Private _WireFrame As Boolean
    Private _ModelEdges As Boolean
    Private _ShowNodeNumbers As Boolean
    Private _ShowElementNumbers As Boolean
    ''' <summary>
    ''' Dirty flags read by the drawing code. Code here only ever sets them to True, except
    ''' RenderControls, which clears Controls.
    ''' </summary>
    Public ViewChanges As ViewInvalidation
    Public ElementFacesAreVisible As Boolean
    Public CommonScaleFactor As Single
    ''' <summary>
    ''' Order matters here: zoom and clip depths get values before SetMatWorld calls BuildMatrices,
    ''' and _ViewZTop is loaded before RotatePreset picks the starting view. Several properties
    ''' assigned here write their value back into My.Settings.
    ''' </summary>
    Public Sub New()
        ViewChanges.HeavyGraphics = True
        ViewChanges.LightGraphics = True
        ViewChanges.MeshInterior = True
        _WorldUnitsPerPixel = 1
        ViewXWorld = 0
        ViewYWorld = 0
        ' The initial depth range is 20 world units, from 10 down to -10, until FindClipDistances
        ' fits it to a model.
        NearClipZWorld = 10
        FarClipZWorld = -10
        WireFrame = True
        ShowAxes = My.Settings.ShowOrigin
        ShowLoads = True
        ContourPlotColors = New ColorScale
        NumberOfColors = My.Settings.NumberOfColors
        ' Symbols, labels and the colour key are sized in pixels at 96 DPI and scaled by the screen's DPI.
        Using screen = Graphics.FromHwnd(IntPtr.Zero)
            ' For example, a 120 DPI screen gives 1.25 and a 144 DPI screen gives 1.5.
            CommonScaleFactor = screen.DpiX / 96
        End Using
        ContourRes = My.Settings.ContourPlotResolution
        ' The two stored flags select one of three contour styles. SmoothContours wins if both are
        ' set.
        If My.Settings.SmoothContours Then
            ContourOption = ContourType.Smooth
        ElseIf My.Settings.CenterBanded Then
            ContourOption = ContourType.LegacyBanded
        Else
            ContourOption = ContourType.Banded
        End If
        ModelEdges = My.Settings.ShowModelEdges
        OrientationVectors = False
        ThickShells = True
        SetMatWorld(Matrix.Identity)
        ' Assigns the field rather than the property, so start-up neither raises
        ' ViewChanges.Controls nor writes the same value back to My.Settings.
        _ViewZTop = My.Settings.ViewZTop
        ShowElementSurfaces = False
        ThickShells = True
        ShowLoads = True
        ' The starting view is isometric, using the Z-up variant when the Z-top setting is on.
        If ViewZTop Then
            RotatePreset(PresetRotations.IsometricXZMinusY)
        Else
            RotatePreset(PresetRotations.IsometricXYZ)
        End If
    End Sub
    Private _ViewZTop As Boolean
    ''' <summary>
    ''' Flipping the up axis changes the preset tables in PresetRotationNameToAxes and where the
    ''' triad ball is drawn and hit-tested. A real change raises Controls, and the value is always
    ''' written to My.Settings.
    ''' </summary>
    Public Property ViewZTop As Boolean
        Get
            Return _ViewZTop
        End Get
        Set(value As Boolean)
            If value <> _ViewZTop Then
                ViewChanges.Controls = True
            End If
            My.Settings.ViewZTop = value
            _ViewZTop = value
        End Set
    End Property
    Private _NumberOfColors As Integer
    Public Property NumberOfColors As Integer
        Get
            Return _NumberOfColors
        End Get
        Set(value As Integer)
            ' A different colour count means contour colours must be rebuilt, so HeavyGraphics is
            ' raised. The value is saved even when unchanged.
            If value <> _NumberOfColors Then ViewChanges.HeavyGraphics = True
            My.Settings.NumberOfColors = value
            _NumberOfColors = value
        End Set
    End Property
    Private _ContourRes As Integer
    Public Property ContourRes As Integer
        Get
            Return _ContourRes
        End Get
        Set(value As Integer)
            ' The stored value is clamped to 1..256, so 0 becomes 1 and 1000 becomes 256. The
            ' comparison uses the requested value, so asking for 1000 again while 256 is stored
            ' raises HeavyGraphics again.
            If _ContourRes <> value Then
                ViewChanges.HeavyGraphics = True
                _ContourRes = Math.Min(Math.Max(1, value), 256)
                My.Settings.ContourPlotResolution = _ContourRes
            End If
        End Set
    End Property
    ''' <summary>
    ''' Cache of My.Settings.MinBeamResolution. Nothing means the next Get reloads it from settings.
    ''' </summary>
    Private _MinBeamRes As Integer?
    Public Property MinBeamRes As Integer
        Get
            If Not _MinBeamRes.HasValue Then
                _MinBeamRes = My.Settings.MinBeamResolution
            End If
            Return _MinBeamRes
        End Get
        Set(value As Integer)
            ' The setter saves the value clamped to 1..16 and clears the cache instead of storing
            ' it. The getter therefore returns what settings hold: setting 40 reads back as 16.
            If (Not _MinBeamRes.HasValue) OrElse (_MinBeamRes.Value <> value) Then
                ViewChanges.HeavyGraphics = True
                Dim NewRes = CInt(2 ^ Math.Round(Math.Log(value) / Math.Log(2)))
                My.Settings.MinBeamResolution = Math.Min(Math.Max(1, value), 16)
                _MinBeamRes = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Current contour style, mirrored in My.Settings as the SmoothContours and CenterBanded flags
    ''' by the three Set...Contours methods.
    ''' </summary>
    Private ContourOption As ContourType
    Private Enum ContourType
        Banded
        Smooth
        LegacyBanded
    End Enum
    Public ReadOnly Property SmoothContours() As Boolean
        Get
            Return ContourOption = ContourType.Smooth
        End Get
    End Property
    Public ReadOnly Property LegacyBanded() As Boolean
        Get
            Return ContourOption = ContourType.LegacyBanded
        End Get
    End Property
    ''' <summary>
    ''' Each of the three setters writes both settings flags, so New can read back exactly one
    ''' style. Each raises HeavyGraphics only on an actual change.
    ''' </summary>
    Public Sub SetSmoothContours()
        If ContourOption <> ContourType.Smooth Then ViewChanges.HeavyGraphics = True
        My.Settings.SmoothContours = True
        My.Settings.CenterBanded = False
        ContourOption = ContourType.Smooth
    End Sub
    Public Sub SetBandedContours()
        If ContourOption <> ContourType.Banded Then ViewChanges.HeavyGraphics = True
        My.Settings.SmoothContours = False
        My.Settings.CenterBanded = False
        ContourOption = ContourType.Banded
    End Sub
    Public Sub SetLegacyBandedContours()
        If ContourOption <> ContourType.LegacyBanded Then
            ViewChanges.HeavyGraphics = True
        End If
        My.Settings.SmoothContours = False
        My.Settings.CenterBanded = True
        ContourOption = ContourType.LegacyBanded
    End Sub
    ''' <summary>
    ''' Lazy cache of My.Settings.GraphicsSymbolSize, a percentage. The setter clears it so the next
    ''' read reloads the saved value.
    ''' </summary>
    Private _GraphicsSymbolSizePercent As Integer?
    Public Property GraphicsSymbolSizePercent As Integer
        Get
            If Not _GraphicsSymbolSizePercent.HasValue Then
                _GraphicsSymbolSizePercent = My.Settings.GraphicsSymbolSize
            End If
            Return _GraphicsSymbolSizePercent
        End Get
        Set(value As Integer)
            ' Symbols change size but the mesh does not, so only LightGraphics is raised.
            If ((Not _GraphicsSymbolSizePercent.HasValue) OrElse (_GraphicsSymbolSizePercent.Value <> value)) Then
                ViewChanges.LightGraphics = True
                My.Settings.GraphicsSymbolSize = value
                _GraphicsSymbolSizePercent = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Percentage as a multiplier, so 150 gives 1.5. The cache is loaded first so the nullable
    ''' division has a value to return.
    ''' </summary>
    Public ReadOnly Property GraphicsSymbolSizeFactor As Double
        Get
            If Not _GraphicsSymbolSizePercent.HasValue Then
                _GraphicsSymbolSizePercent = My.Settings.GraphicsSymbolSize
            End If

            Dim GraphicsSymbolSizeFactorNullable = _GraphicsSymbolSizePercent / 100.0
            Return GraphicsSymbolSizeFactorNullable.Value

        End Get
    End Property
    ''' <summary>
    ''' Plain flag: unlike ModelEdges it is not saved and raises no ViewChanges flag.
    ''' </summary>
    Public Property ShowLoads As Boolean
        Get
            Return _ShowLoads
        End Get
        Set(value As Boolean)
            _ShowLoads = value
        End Set
    End Property
    ''' <summary>
    ''' The triad turns with the model but stays at its own origin. In SlimDX's row-vector layout
    ''' M41 to M43 hold translation and M14 to M34 the projective column, so clearing them leaves
    ''' only the 3×3 rotation.
    ''' </summary>
    Public Function GetMatWorldTriad() As Matrix
        'Translation for triad is eliminated
        Dim ret As Matrix = _MatWorld
        ret.M14 = 0
        ret.M24 = 0
        ret.M34 = 0
        ret.M44 = 1
        ret.M41 = 0
        ret.M42 = 0
        ret.M43 = 0
        Return ret
    End Function
    ''' <summary>
    ''' One triad unit spans three pixels, because GetMatProjTriad divides the screen by 3. The eye
    ''' sits off centre by (-W/2+60, H/2-55) pixels and looks straight down Z, so the triad origin
    ''' lands 60 pixels from the right edge and 55 pixels above the bottom.
    ''' </summary>
    Public Function GetMatViewTriad() As Matrix
        Dim TriadViewEye, TriadViewAt, TriadViewUp As Vector3
        TriadViewEye.X = (-GraphicsWidth / 2 + 60) / 3.0R
        TriadViewEye.Y = (GraphicsHeight / 2 - 55) / 3.0R
        TriadViewEye.Z = 2000 / 3.0R
        TriadViewAt.X = TriadViewEye.X
        TriadViewAt.Y = TriadViewEye.Y
        TriadViewAt.Z = 0
        TriadViewUp.Y = 1
        Return Matrix.LookAtRH(TriadViewEye, TriadViewAt, TriadViewUp)
    End Function
    ''' <summary>
    ''' The depth window runs from about 616.7 to 1333.3 units in front of the eye, which sits at Z
    ''' 666.7. That leaves room for triad geometry up to 50 units toward the viewer from its origin.
    ''' </summary>
    Public Function GetMatProjTriad() As Matrix
        Return Matrix.OrthoRH(GraphicsWidth / triadZoomFactor, GraphicsHeight / triadZoomFactor, 2000 / triadZoomFactor - 50, 4000 / triadZoomFactor)
    End Function
    Private Sub SetMatWorld(value As Matrix)
        _MatWorld = value
        BuildMatrices()
    End Sub
    Public Function GetMatWorld() As Matrix
        Return _MatWorld
    End Function
    Public Function GetMatView() As Matrix
        Return _MatView
    End Function
    Public Function GetMatProj() As Matrix
        Return _MatProj
    End Function
    Public Function GetMatWorldInverse() As Matrix
        Return _MatWorldInverse
    End Function
    ''' <summary>
    ''' Recomputed by BuildMatrices; it gets smaller when zoomed in or when the clip range is deep.
    ''' </summary>
    Public DepthBias As Single
    ''' <summary>
    ''' SetMatWorld, ZoomSet, PanToPoint and FindClipDistances call this after changing their state.
    ''' A change to GraphicsWidth, GraphicsHeight or UIState.Perspective needs an explicit call
    ''' before the matrices reflect it.
    ''' </summary>
    Public Sub BuildMatrices()
        ' Clamped to 0.00002..0.001. For example, 0.001 units per pixel (ZoomFactor 1000) with a
        ' 20-unit clip distance gives 1/20000 = 0.00005, inside the range.
        DepthBias = CSng(Math.Min(Math.Max(1 / (ZoomFactor * ClipDistance), 0.00002), 0.001))

        ' Invert works in place on this copy, leaving _MatWorld untouched.
        _MatWorldInverse = _MatWorld
        _MatWorldInverse.Invert()

        ' UIState may be Nothing during start-up, and then the view is orthographic. The
        ' projection width is units per pixel times the window width, so the visible area matches
        ' the pixel count exactly, and the depth span equals ClipDistance.
        If UIState IsNot Nothing AndAlso UIState.Perspective Then
            _MatProj = Matrix.PerspectiveRH(_WorldUnitsPerPixel * GraphicsWidth, _WorldUnitsPerPixel * GraphicsHeight, NearClipZWorld / 2, NearClipZWorld - FarClipZWorld)
        Else
            _MatProj = Matrix.OrthoRH(_WorldUnitsPerPixel * GraphicsWidth, _WorldUnitsPerPixel * GraphicsHeight, 0, NearClipZWorld - FarClipZWorld)
        End If
        ' The eye sits on the near clip plane and looks along negative Z with Y up. Camera-space X
        ' and Y are therefore world X and Y minus the pan offset.
        _MatView = Matrix.LookAtRH(New Vector3(ViewXWorld, ViewYWorld, NearClipZWorld), New Vector3(ViewXWorld, ViewYWorld, FarClipZWorld), New Vector3(0, 1, 0))
        _WorldViewProj = Matrix.Multiply(_MatWorld, Matrix.Multiply(_MatView, _MatProj))
    End Sub
    ''' <summary>
    ''' Converts degrees to radians and scales the unit axis by the result, giving the rotation
    ''' vector that RotateByVector expects. With reset, rotation starts from the identity
    ''' orientation.
    ''' </summary>
    Public Sub Rotate(axis As AxisType, ByRef angleDegrees As Double, Optional reset As Boolean = False)
        RotateByVector(VectorDouble.UnitAxis(axis).Times(angleDegrees * Math.PI / 180), reset)
    End Sub
    ''' <summary>
    ''' The rotation vector's length is the angle in radians and its direction is the axis. The
    ''' centre of rotation is held still on screen: its world position before the call is compared
    ''' with where the rotation puts it, and the view is panned by the X and Y difference.
    ''' </summary>
    Public Sub RotateByVector(ByVal rotationVector As VectorDouble, Optional reset As Boolean = False)
        Dim angle As Double
        angle = rotationVector.Magnitude
        Dim StartPoint = Vector3.TransformCoordinate(CenterOfRotation.ToVector3(), _MatWorld)
        ' With reset, the world matrix returns to identity before rotating. StartPoint still holds
        ' the position under the old orientation, so the centre stays where it was on screen.
        If reset Then
            SetMatWorld(Matrix.Identity)
        End If
        Dim OldCenterWorld = Vector3.TransformCoordinate(CenterOfRotation.ToVector3(), _MatWorld)

        Dim AxisX = rotationVector.Normalized().X
        Dim AxisY = rotationVector.Normalized().Y
        Dim AxisZ = rotationVector.Normalized().Z
        ' Axis-angle (Rodrigues) terms. For 90° about Z, C = 0, S = 1 and A = 1, and the row
        ' vector (1,0,0) maps to (0,1,0).
        Dim A = 1 - Math.Cos(angle)
        Dim C = Math.Cos(angle)
        Dim S = Math.Sin(angle)

        Dim Rot As New Matrix()
        Rot.Columns(0) = New Vector4(AxisX * AxisX * A + C, AxisY * AxisX * A - AxisZ * S, AxisZ * AxisX * A + AxisY * S, 0)
        Rot.Columns(1) = New Vector4(AxisX * AxisY * A + AxisZ * S, AxisY * AxisY * A + C, AxisZ * AxisY * A - AxisX * S, 0)
        Rot.Columns(2) = New Vector4(AxisX * AxisZ * A - AxisY * S, AxisY * AxisZ * A + AxisX * S, AxisZ * AxisZ * A + C, 0)
        Rot.Columns(3) = New Vector4(0, 0, 0, 1)
        ' The new rotation is applied after the existing one. It therefore turns about the
        ' screen-aligned world axes, since the view matrix adds no rotation, and not about the
        ' model's own axes.
        SetMatWorld(Matrix.Multiply(_MatWorld, Rot))

        ' Where the centre ends up after the new rotation, equal to the centre transformed by the
        ' updated world matrix.
        Dim worldPoint = Vector3.TransformCoordinate(OldCenterWorld, Rot)

        ' Moving the camera by the centre's X/Y drift keeps the centre at the same pixel; any
        ' change in its depth is not compensated.
        PanToPoint(ViewXWorld + Vector3.Subtract(worldPoint, StartPoint).X, ViewYWorld + Vector3.Subtract(worldPoint, StartPoint).Y)
    End Sub
    ''' <summary>
    ''' Returns a boxed PresetRotations value. With Z up, the Top view is XY (identity); with Y up,
    ''' the Front view is. Any name not in the tables reaches the exception.
    ''' </summary>
    Public Function PresetRotationNameToAxes(direction As PresetRotationsByName) As Object
        If ViewZTop Then
            Select Case direction
                Case PresetRotationsByName.Top
                    Return PresetRotations.XY
                Case PresetRotationsByName.Left
                    Return PresetRotations.ZY
                Case PresetRotationsByName.Right
                    Return PresetRotations.YZ
                Case PresetRotationsByName.Front
                    Return PresetRotations.XZ
                Case PresetRotationsByName.Back
                    Return PresetRotations.ZX
                Case PresetRotationsByName.Bottom
                    Return PresetRotations.YX
                Case PresetRotationsByName.IsometricFront
                    Return PresetRotations.IsometricXZMinusY
                Case PresetRotationsByName.IsometricBack
                    Return PresetRotations.IsometricMinusYZX
            End Select
        Else
            Select Case direction
                Case PresetRotationsByName.Top
                    Return PresetRotations.ZX
                Case PresetRotationsByName.Left
                    Return PresetRotations.ZY
                Case PresetRotationsByName.Right
                    Return PresetRotations.YZ
                Case PresetRotationsByName.Front
                    Return PresetRotations.XY
                Case PresetRotationsByName.Back
                    Return PresetRotations.YX
                Case PresetRotationsByName.Bottom
                    Return PresetRotations.XZ
                Case PresetRotationsByName.IsometricFront
                    Return PresetRotations.IsometricXYZ
                Case PresetRotationsByName.IsometricBack
                    Return PresetRotations.IsometricZYX
            End Select
        End If
        Throw New Exception("E213456")
    End Function
    ''' <summary>
    ''' Clears any node highlight, then rebuilds the orientation from scratch, because the first
    ''' Rotate call in each case passes reset.
    ''' </summary>
    Public Sub RotatePreset(direction As PresetRotations)
        If UIState IsNot Nothing Then
            UIState.UnHighlightNode()
        End If
        Select Case direction
            Case PresetRotations.XY
                Rotate(AxisType.X, 0, True)

            Case PresetRotations.YX
                Rotate(AxisType.Y, 180, True)
                If ViewZTop Then
                    Rotate(AxisType.Z, 180)
                End If
            Case PresetRotations.ZY
                Rotate(AxisType.Y, 90, True)
                If ViewZTop Then
                    Rotate(AxisType.Z, 90)
                End If
            Case PresetRotations.YZ
                Rotate(AxisType.Y, -90, True)
                If ViewZTop Then
                    Rotate(AxisType.Z, -90)
                End If
            Case PresetRotations.ZX
                Rotate(AxisType.X, 90, True)
                If ViewZTop Then
                    Rotate(AxisType.Z, 180)
                End If
            Case PresetRotations.XZ
                Rotate(AxisType.X, -90, True)
            Case PresetRotations.IsometricXYZ
                ' Turning 45° about Y and then atan(sin 45°) ≈ 35.26° about X tilts the view so
                ' that all three model axes appear equally foreshortened.
                Rotate(AxisType.X, 0, True)
                Rotate(AxisType.Y, -45)
                Rotate(AxisType.X, Math.Atan(Math.Sin(Math.PI / 4)) * 180 / Math.PI)
            Case PresetRotations.IsometricZYX
                Rotate(AxisType.X, 0, True)
                Rotate(AxisType.Y, 135)
                Rotate(AxisType.X, -Math.Atan(Math.Sin(Math.PI / 4)) * 180 / Math.PI)
            Case PresetRotations.IsometricXZMinusY
                ' Z-up variant: a −90° turn about X comes before the same two isometric turns.
                Rotate(AxisType.X, -90, True)
                Rotate(AxisType.Y, -45)
                Rotate(AxisType.X, Math.Atan(Math.Sin(Math.PI / 4)) * 180 / Math.PI)
            Case PresetRotations.IsometricMinusYZX
                Rotate(AxisType.X, -90, True)
                Rotate(AxisType.Y, 135)
                Rotate(AxisType.X, -Math.Atan(Math.Sin(Math.PI / 4)) * 180 / Math.PI)
        End Select
    End Sub
    ''' <summary>
    ''' Returns 0 when no Direct3D device exists yet.
    ''' </summary>
    Public Function TriadHitTest(ByVal WindowX As Double, ByVal WindowY As Double) As Integer
        If SlimDXDevice IsNot Nothing Then
            Return TriadHitTest(WindowX, WindowY, SlimDXDevice)
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Projects four reference points through the triad matrices and accepts a click within ±6
    ''' pixels, exclusive, of each one. When several match, the one with the smaller projected
    ''' depth, nearer the viewer, wins.
    ''' </summary>
    Private Function TriadHitTest(ByVal WindowX As Double, ByVal WindowY As Double, slimDXDevice As SlimDX.Direct3D9.Device) As Integer
        'Returns 1-3 for arrows, 4 for ball, and 0 if no hit
        Dim Query As Vector3
        Dim QueryHit As Integer
        Dim HitDistance As Double
        Dim Tolerance As Double
        Tolerance = 6
        QueryHit = 0
        ' 11 units along the axis falls on the arrow cone, which runs from 9 to the tip at 13 in
        ' MakeTriadArrow.
        Query = Vector3.Project(New Vector3(11, 0, 0), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatWorldTriad(), Matrix.Multiply(GetMatViewTriad(), GetMatProjTriad())))
        If (WindowX > Query.X - Tolerance And WindowX < Query.X + Tolerance And WindowY > Query.Y - Tolerance And WindowY < Query.Y + Tolerance) Then
            HitDistance = Query.Z
            QueryHit = 1
        End If
        Query = Vector3.Project(New Vector3(0, 11, 0), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatWorldTriad(), Matrix.Multiply(GetMatViewTriad(), GetMatProjTriad())))
        If (WindowX > Query.X - Tolerance And WindowX < Query.X + Tolerance And WindowY > Query.Y - Tolerance And WindowY < Query.Y + Tolerance) Then
            ' HitDistance is only meaningful once QueryHit is nonzero, which is why a first hit is
            ' accepted regardless of depth.
            If (QueryHit = 0) Or (Query.Z < HitDistance) Then
                HitDistance = Query.Z
                QueryHit = 2
            End If
        End If
        Query = Vector3.Project(New Vector3(0, 0, 11), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatWorldTriad(), Matrix.Multiply(GetMatViewTriad(), GetMatProjTriad())))
        If (WindowX > Query.X - Tolerance And WindowX < Query.X + Tolerance And WindowY > Query.Y - Tolerance And WindowY < Query.Y + Tolerance) Then
            If (QueryHit = 0) Or (Query.Z < HitDistance) Then
                HitDistance = Query.Z
                QueryHit = 3
            End If
        End If
        ' The ball centre matches the (5, ±5, 5) offset that RenderTriad gives the sphere, so
        ' clicks line up with what is drawn.
        Dim RotationBall As Vector3
        If ViewZTop Then
            RotationBall = New Vector3(5, -5, 5)
        Else
            RotationBall = New Vector3(5, 5, 5)
        End If
        Query = Vector3.Project(RotationBall, slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatWorldTriad(), Matrix.Multiply(GetMatViewTriad(), GetMatProjTriad())))
        ' The ball test is last, so it does not need to update HitDistance.
        If (WindowX > Query.X - Tolerance And WindowX < Query.X + Tolerance And WindowY > Query.Y - Tolerance And WindowY < Query.Y + Tolerance) Then
            If (QueryHit = 0) Or (Query.Z < HitDistance) Then
                QueryHit = 4
            End If
        End If
        Return QueryHit
    End Function
    ''' <summary>
    ''' Uses the codes returned by TriadHitTest: 1 to 3 for the arrows, 4 for the ball. RenderTriad
    ''' draws that part in a lighter colour.
    ''' </summary>
    Private HighlightedArrow As Integer
    Public Sub HighlightTriad(ByVal arrowNumber As Integer)
        HighlightedArrow = arrowNumber
    End Sub
    Public ReadOnly Property ZoomFactor As Double
        Get
            Return 1 / _WorldUnitsPerPixel
        End Get
    End Property
    Public ReadOnly Property WorldUnitsPerPixel As Single
        Get
            Return _WorldUnitsPerPixel
        End Get
    End Property
    ''' <summary>
    ''' Zero or negative requests become 1e-18, so ZoomFactor never divides by zero. Very large
    ''' requests stop at 1e10.
    ''' </summary>
    Public Sub ZoomSet(ByVal NewWorldUnitsPerPixel As Single)
        If (NewWorldUnitsPerPixel > 1.0E+10) Then
            _WorldUnitsPerPixel = 1.0E+10
        ElseIf (NewWorldUnitsPerPixel < 0.000000000000000001) Then
            _WorldUnitsPerPixel = 0.000000000000000001
        Else
            _WorldUnitsPerPixel = NewWorldUnitsPerPixel
        End If
        BuildMatrices()
    End Sub
    ''' <summary>
    ''' A factor below 1 zooms in: 0.5 halves the units per pixel and doubles the on-screen size.
    ''' The main form's text box overlay is removed first.
    ''' </summary>
    Public Sub ZoomScale(AdjustFactor As Single)
        frmMain.RemoveTextBoxOverlay()
        ZoomSet(_WorldUnitsPerPixel * AdjustFactor)
    End Sub
    Public Sub ZoomScale(ByVal AdjustFactor As Single, ByVal centerXPixel As Single, ByVal centerYPixel As Single)
        If SlimDXDevice IsNot Nothing Then
            ZoomScale(AdjustFactor, centerXPixel, centerYPixel, SlimDXDevice)
        End If
    End Sub
    ''' <summary>
    ''' Zooms about the cursor. The pixel is unprojected at depth 0 with View×Proj only (no world
    ''' matrix), so worldPt is in the rotated world frame. After zooming, the point is projected
    ''' again and the view is panned by the pixel difference to bring it back under the cursor.
    ''' </summary>
    Private Sub ZoomScale(ByVal AdjustFactor As Single, ByVal centerXPixel As Single, ByVal centerYPixel As Single, ByVal slimDXDevice As SlimDX.Direct3D9.Device)
        Dim worldPt As Vector3 = Vector3.Unproject(New Vector3(centerXPixel, centerYPixel, 0), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatView(), GetMatProj()))
        ZoomScale(AdjustFactor)
        Dim Tmp As Vector3 = Vector3.Project(worldPt, slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatView(), GetMatProj()))
        PanPixels(centerXPixel - Tmp.X, centerYPixel - Tmp.Y, slimDXDevice)
    End Sub
    Public Function GetPanX() As Double
        Return ViewXWorld
    End Function
    Public Function GetPanY() As Double
        Return ViewYWorld
    End Function
    ''' <summary>
    ''' Sets the camera's X/Y in the world frame as absolute values. RotateByVector and
    ''' FitPointsToScreen both rely on that.
    ''' </summary>
    Public Sub PanToPoint(worldX As Double, worldY As Double)
        ViewXWorld = worldX
        ViewYWorld = worldY
        BuildMatrices()
    End Sub
    Public Sub PanPixels(deltaX As Single, deltaY As Single)
        If SlimDXDevice IsNot Nothing Then
            PanPixels(deltaX, deltaY, SlimDXDevice)
        End If
    End Sub
    ''' <summary>
    ''' Converts a pixel delta to world units by unprojecting pixel (0,0) and (deltaX, deltaY) and
    ''' subtracting. The camera moves the opposite way so the scene follows the drag: at 0.01 units
    ''' per pixel, a 100-pixel drag right lowers ViewXWorld by 1.
    ''' </summary>
    Private Sub PanPixels(deltaX As Single, deltaY As Single, slimDXDevice As Device)
        Dim start, movePoint As Vector3
        start = Vector3.Unproject(New Vector3(0, 0, 0), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatView(), GetMatProj()))
        movePoint = Vector3.Unproject(New Vector3(deltaX, deltaY, 0), slimDXDevice.Viewport.X, slimDXDevice.Viewport.Y, slimDXDevice.Viewport.Width, slimDXDevice.Viewport.Height, slimDXDevice.Viewport.MinZ, slimDXDevice.Viewport.MaxZ, Matrix.Multiply(GetMatView(), GetMatProj()))
        PanToPoint(ViewXWorld - (movePoint.X - start.X), ViewYWorld - (movePoint.Y - start.Y))
    End Sub
    ''' <summary>
    ''' Fits the depth range to the points. Each point's depth along the screen Z axis is its dot
    ''' product with that axis expressed in model coordinates, and the model origin is included too.
    ''' The range is widened on both sides by twice its span, or at least minPadding, 40 pixels'
    ''' worth of world units, and 1e-7. For example, depths −3..5 give padding 16, so far is −19 and
    ''' near is 21.
    ''' </summary>
    Friend Sub FindClipDistances(points As IEnumerable(Of VectorDouble), minPadding As Double)
        'Find clip distances
        Dim MdlVector, ScnVector As Vector3
        ' Starting from the extreme Single values lets the origin's depth replace them straight
        ' away.
        Dim NewFarClipZWorld As Single = Single.MaxValue
        Dim NewNearClipZWorld As Single = Single.MinValue
        MdlVector = Vector3.TransformCoordinate(New Vector3(0, 0, 0), GetMatWorld())
        NewNearClipZWorld = Math.Max(NewNearClipZWorld, MdlVector.Z)
        NewFarClipZWorld = Math.Min(NewFarClipZWorld, MdlVector.Z)
        Dim NewPaddingZ As Single

        ' The inverse world matrix turns screen Z into the model direction that maps onto it.
        Dim upVector As Vector3 = UnProjectNormal(New Vector3(0, 0, 1))
        Dim papUnitVector = New VectorDouble(upVector)
        GraphicsTimer?.BeginSection("FindClipDistances point loop")
        For Each PointMdlCoords In points
            Dim CandidateNewNearClipZWorld As Single = papUnitVector.Dot(PointMdlCoords)
            NewNearClipZWorld = Math.Max(NewNearClipZWorld, CandidateNewNearClipZWorld)
            NewFarClipZWorld = Math.Min(NewFarClipZWorld, CandidateNewNearClipZWorld)
        Next
        GraphicsTimer?.EndSection()
        NewPaddingZ = 2 * (NewNearClipZWorld - NewFarClipZWorld)
        NewPaddingZ = Math.Max(NewPaddingZ, CSng(minPadding))
        NewPaddingZ = Math.Max(NewPaddingZ, WorldUnitsPerPixel * 40)
        NewPaddingZ = Math.Max(NewPaddingZ, 1.0E-07F)
        FarClipZWorld = NewFarClipZWorld - NewPaddingZ
        NearClipZWorld = NewNearClipZWorld + NewPaddingZ
        BuildMatrices()
    End Sub
    Public Property WireFrame As Boolean
        Get
            Return _WireFrame
        End Get
        Set(value As Boolean)
            _WireFrame = value
        End Set
    End Property
    Public Property ModelEdges As Boolean
        Get
            Return _ModelEdges
        End Get
        Set(value As Boolean)
            ' A change raises LightGraphics; the value is saved to settings even when unchanged.
            If value <> _ModelEdges Then
                ViewChanges.LightGraphics = True
            End If
            My.Settings.ShowModelEdges = value
            _ModelEdges = value
        End Set
    End Property
    Public Property ThickShells As Boolean
        Get
            Return _ThickShells
        End Get
        Set(value As Boolean)
            ' Thickness changes the interior geometry, so a change raises MeshInterior and drops
            ' the cached contour plot textures.
            If _ThickShells <> value Then
                ViewChanges.MeshInterior = True
                InvalidateContourPlotTextures()
            End If
            _ThickShells = value
        End Set
    End Property

    Public Property ShowElementSurfaces As Boolean
        Get
            Return _ShowElementSurfaces
        End Get
        Set(value As Boolean)
            _ShowElementSurfaces = value
        End Set
    End Property

    Private _ShowAxes As Boolean
    ''' <summary>
    ''' Saved to settings but raises no ViewChanges flag; RenderAxes reads it on each call.
    ''' </summary>
    Public Property ShowAxes As Boolean
        Get
            Return _ShowAxes
        End Get
        Set(value As Boolean)
            _ShowAxes = value
            My.Settings.ShowOrigin = value
        End Set
    End Property
    Public Property ShowNodeNumbers As Boolean
        Get
            Return _ShowNodeNumbers
        End Get
        Set(value As Boolean)
            ' Only Controls is raised, because these flags feed the menu checks set in
            ' RenderControls.
            If _ShowNodeNumbers <> value Then
                ViewChanges.Controls = True
            End If
            _ShowNodeNumbers = value
        End Set
    End Property
    Public Property ShowElementNumbers As Boolean
        Get
            Return _ShowElementNumbers
        End Get
        Set(value As Boolean)
            If _ShowElementNumbers <> value Then
                ViewChanges.Controls = True
            End If
            _ShowElementNumbers = value
        End Set
    End Property
    Public Property UndeformedOutline As Boolean
        Get
            Return _DefUnDef
        End Get
        Set(value As Boolean)
            ' The outline is light geometry, so only LightGraphics is raised.
            If value <> _DefUnDef Then
                ViewChanges.LightGraphics = True
            End If
            _DefUnDef = value
        End Set
    End Property
    Public Property UndeformedElementEdges As Boolean
        Get
            Return _DefUnDefElementEdges
        End Get
        Set(value As Boolean)
            _DefUnDefElementEdges = value
        End Set
    End Property
    Public ReadOnly Property WorldViewProj As Matrix
        Get
            Return _WorldViewProj
        End Get
    End Property
    ''' <summary>
    ''' Returns a zero vector when there is no device, because ScnVector is a structure left at its
    ''' default.
    ''' </summary>
    Public Function ProjectPoint(ByVal MdlVector As Vector3) As Vector3
        Dim ScnVector As Vector3
        If SlimDXDevice IsNot Nothing Then
            Dim VP = SlimDXDevice.Viewport
            ScnVector = ProjectPoint(MdlVector, VP)
        End If
        Return ScnVector
    End Function
    ''' <summary>
    ''' Maps a model point to window pixels plus depth, using the viewport's offset and depth range.
    ''' It is correct only if BuildMatrices has run since the last camera change.
    ''' </summary>
    Public Function ProjectPoint(MdlVector As Vector3, vp As ViewportD3d) As Vector3
        Return Vector3.Project(MdlVector, vp.X, vp.Y, vp.Width, vp.Height, vp.MinZ, vp.MaxZ, _WorldViewProj)
    End Function
    Public Function UnProjectPoint(ByVal ScnX As Single, ByVal ScnY As Single, ByVal ScnZ As Single) As Vector3
        Return UnProjectPoint(New Vector3(ScnX, ScnY, ScnZ))
    End Function
    ''' <summary>
    ''' Inverse of ProjectPoint. The Z of the screen vector picks the depth within the viewport's
    ''' MinZ..MaxZ, so MinZ lies on the near clip plane. Returns a zero vector without a device.
    ''' </summary>
    Public Function UnProjectPoint(ByVal ScnVector As Vector3) As Vector3
        Dim MdlVector As Vector3
        If SlimDXDevice IsNot Nothing Then
            Dim VP = SlimDXDevice.Viewport
            MdlVector = Vector3.Unproject(ScnVector, VP.X, VP.Y, VP.Width, VP.Height, VP.MinZ, VP.MaxZ, _WorldViewProj)
        End If
        Return MdlVector
    End Function
    ''' <summary>
    ''' Uses only the rotation part of the inverse, so it suits directions, not positions.
    ''' </summary>
    Public Function UnProjectNormal(screenVector As Vector3) As Vector3
        Return Vector3.TransformNormal(screenVector, _MatWorldInverse)
    End Function
    Public Function ProjectVector(mdlVector As Vector3) As Vector3 'A point is translated and rotated but a vector is only rotated.
        Return ProjectPoint(mdlVector) - ProjectPoint(New Vector3(0, 0, 0))
    End Function
    Public Function UnProjectVector(screenVector As Vector3) As Vector3 'A point is translated and rotated but a vector is only rotated.
        Return UnProjectPoint(screenVector) - UnProjectPoint(New Vector3(0, 0, 0))
    End Function
    ''' <summary>
    ''' With the start-up values of 10 and −10, this is 20.
    ''' </summary>
    Public ReadOnly Property ClipDistance As Single
        Get
            Return NearClipZWorld - FarClipZWorld
        End Get
    End Property
    ''' <summary>
    ''' Banded colouring is used whenever smooth contours are off. The LegacyBanded flag and the
    ''' colour count are passed along so ColorScale can pick the band.
    ''' </summary>
    Public Function ColorOf(ByVal Fraction As Double, ByVal invertColorsVar As FieldVariableType) As Integer
        Return ContourPlotColors.ColorOf(Fraction, Not SmoothContours, invertColorsVar, LegacyBanded, NumberOfColors)
    End Function
    Dim ContourPlotColors As ColorScale
    Public Property ColorSpectrum As Integer
        Get
            Return ContourPlotColors.ColorSpectrum
        End Get
        Set(value As Integer)
            ContourPlotColors.ColorSpectrum = value
        End Set
    End Property
    Public Property CustomColors As ColorList
        Get
            Return ContourPlotColors.CustomColors
        End Get
        Set(value As ColorList)
            ContourPlotColors.CustomColors = value
        End Set
    End Property
    ''' <summary>
    ''' Pushes the current toggles into the main form's menu items and buttons, then clears
    ''' ViewChanges.Controls. Number display is a three-way choice — node only, element only, or
    ''' both — each shown by its own pair of items.
    ''' </summary>
    Public Sub RenderControls()
        frmMain.btnShowLoads.Checked = ShowLoads
        frmMain.mnuShowLoadsAndConstraints.Checked = ShowLoads
        frmMain.mnuShowNodeNumbers.Checked = ShowNodeNumbers And Not ShowElementNumbers
        frmMain.mnuShowNodeNumbersMainMenu.Checked = ShowNodeNumbers And Not ShowElementNumbers
        frmMain.mnuShowElementNumbers.Checked = Not ShowNodeNumbers And ShowElementNumbers
        frmMain.mnuShowElementNumbersMainMenu.Checked = Not ShowNodeNumbers And ShowElementNumbers
        frmMain.mnuShowBothNumbers.Checked = ShowNodeNumbers And ShowElementNumbers
        frmMain.mnuShowBothNumbersMainMenu.Checked = ShowNodeNumbers And ShowElementNumbers
        frmMain.btnElementAxes.Checked = OrientationVectors
        frmMain.mnuShowElementAxes.Checked = OrientationVectors
        frmMain.btnThickShells.Checked = ThickShells
        ' Thickness only matters when surfaces are drawn, so its controls are disabled otherwise.
        frmMain.btnThickShells.Enabled = ShowElementSurfaces
        frmMain.mnuShowElementThickness.Checked = ThickShells
        frmMain.mnuShowElementThickness.Enabled = ShowElementSurfaces
        frmMain.btnHiddenLine.Checked = ShowElementSurfaces
        frmMain.mnuShowElementSurfaces.Checked = ShowElementSurfaces
        frmMain.btnModelEdges.Checked = ModelEdges
        frmMain.mnuShowModelEdges.Checked = ModelEdges
        frmMain.btnWireFrame.Checked = WireFrame
        frmMain.mnuShowElementEdges.Checked = WireFrame
        frmMain.btnUndeformedOutline.Checked = UndeformedOutline
        ViewChanges.Controls = False
    End Sub
    ''' <summary>
    ''' Pans to the origin first, so the view matrix adds only a Z offset and camera-space X/Y equal
    ''' world X/Y. It then measures the points' extents and picks the units per pixel with a 20%
    ''' margin on the tighter axis.
    ''' </summary>
    Public Sub FitPointsToScreen(points As IEnumerable(Of VectorDouble))
        PanToPoint(0, 0)
        Dim Left As Single
        Dim Right As Single
        Dim Bottom As Single
        Dim Top As Single
        Dim ScnVector As Vector3
        Dim firstPoint = True
        For Each item In points
            ScnVector = Vector3.TransformCoordinate(item.ToVector3(), GetMatWorld())
            ScnVector = Vector3.TransformCoordinate(ScnVector, GetMatView())
            ' Left gathers the largest X and Right the smallest; Bottom gathers the largest Y and
            ' Top the smallest. Left − Right and Bottom − Top are therefore non-negative spans.
            If firstPoint Then
                Left = ScnVector.X
                Right = ScnVector.X
                Bottom = ScnVector.Y
                Top = ScnVector.Y
            Else
                If ScnVector.X < Right Then Right = ScnVector.X
                If ScnVector.X > Left Then Left = ScnVector.X
                If ScnVector.Y < Top Then Top = ScnVector.Y
                If ScnVector.Y > Bottom Then Bottom = ScnVector.Y
            End If
            firstPoint = False
        Next
        ' A single point or an empty set gives zero spans and a fixed 0.01 units per pixel.
        ' Otherwise, spans of 100 by 50 in a 1000×800 window give ratios 0.1 and 0.0625, so X
        ' decides and the zoom is 0.12 units per pixel.
        If (Left = Right And Bottom = Top) Then
            ZoomSet(0.01F)
        ElseIf ((Left - Right) / GraphicsWidth > (Bottom - Top) / GraphicsHeight) Then
            ZoomSet(1.2F * (Left - Right) / GraphicsWidth)
        Else
            ZoomSet(1.2F * (Bottom - Top) / GraphicsHeight)
        End If
        ' Centres the camera on the middle of the extents.
        PanToPoint((Left + Right) / 2, (Bottom + Top) / 2)
    End Sub

    ''' <summary>
    ''' Picks the point RotateByVector keeps fixed. The bounding-box centre is used unless a box
    ''' corner lies too far off screen; in that case the model point under the window centre is
    ''' used, if there is one.
    ''' </summary>
    Public Sub SetCenterOfRotation(points As IEnumerable(Of VectorDouble))
        'Set point to be rotated about.
        Dim rotationPointIsPoorChoice As Boolean
        rotationPointIsPoorChoice = False

        Dim bb As AxisAlignedBoundingBox = BoundingBox(points)
        If bb.Exists Then
            'Try the center of the bounding box.
            'Test whether any part of the bounding box is off the screen.
            For Each X In {bb.Min.X, bb.Max.X}
                For Each Y In {bb.Min.Y, bb.Max.Y}
                    For Each Z In {bb.Min.Z, bb.Max.Z}
                        Dim scr As Vector3
                        scr = ProjectPoint(New Vector3(X, Y, Z))
                        ' Corners are pulled 20% toward the window centre before testing. A corner
                        ' therefore counts as off screen only beyond 125% of the half-size, e.g.
                        ' past x = 1125 in a 1000-pixel-wide window.
                        scr.X = (scr.X - GraphicsWidth / 2) * 0.8 + GraphicsWidth / 2
                        scr.Y = (scr.Y - GraphicsHeight / 2) * 0.8 + GraphicsHeight / 2
                        If (scr.X < 0 Or scr.Y < 0 Or scr.X > GraphicsWidth Or scr.Y > GraphicsHeight) Then
                            'Somewhat conservatively check if any part of the bounding box is outside the part of the screen without the side menu.
                            rotationPointIsPoorChoice = True
                        End If
                    Next
                Next
            Next

            If rotationPointIsPoorChoice Then
                Dim tpick As TriangleIntersection
                tpick = Project.PickTriangleByPoint(CInt(GraphicsWidth / 2), CInt(GraphicsHeight / 2))
                ' If no triangle lies under the window centre, the previous centre of rotation is
                ' kept.
                If Not tpick Is Nothing Then
                    CenterOfRotation = New VectorDouble(tpick.PointGlobalCoordinates)
                End If
            Else
                CenterOfRotation = CenterOfBoundingPoints(points)
            End If
        Else
            ' With no bounding box, the centre resets to a default-constructed VectorDouble.
            CenterOfRotation = New VectorDouble()
        End If
    End Sub

    ''' <summary>
    ''' Takes the midpoint of the per-axis minimum and maximum, not an average: points (0,0,0),
    ''' (1,0,0) and (10,2,0) give (5,1,0).
    ''' </summary>
    Public Shared Function CenterOfBoundingPoints(points As IEnumerable(Of VectorDouble)) As VectorDouble
        Dim minBB, maxBB As VectorDouble
        Dim firstPoint = True
        For Each item In points
            If firstPoint Then
                minBB = item
                maxBB = item
            Else
                minBB.X = Math.Min(minBB.X, item.X)
                minBB.Y = Math.Min(minBB.Y, item.Y)
                minBB.Z = Math.Min(minBB.Z, item.Z)
                maxBB.X = Math.Max(maxBB.X, item.X)
                maxBB.Y = Math.Max(maxBB.Y, item.Y)
                maxBB.Z = Math.Max(maxBB.Z, item.Z)
            End If
            firstPoint = False
        Next
        Return New VectorDouble((minBB.X + maxBB.X) / 2, (minBB.Y + maxBB.Y) / 2, (minBB.Z + maxBB.Z) / 2)
    End Function
    ''' <summary>
    ''' Draws three black line segments through the model origin, each reaching 40 pixels each way
    ''' via ZoomFactor; at 0.5 units per pixel the X axis runs from −20 to 20. In 2D the Z axis is a
    ''' quarter length, and for axisymmetric models negative X is shortened too. A new vertex buffer
    ''' is built on each call.
    ''' </summary>
    Public Sub RenderAxes(slimDXDevice As Device, is2D As Boolean, isAxi As Boolean)
        If ShowAxes Then
            Dim Vertices(5) As VertexPositionColor2
            If is2D Then
                Vertices(0).Position.X = -40 / ZoomFactor
                Vertices(1).Position.X = 40 / ZoomFactor
                Vertices(2).Position.Y = -40 / ZoomFactor
                Vertices(3).Position.Y = 40 / ZoomFactor
                Vertices(4).Position.Z = -40 / ZoomFactor / 4
                Vertices(5).Position.Z = 40 / ZoomFactor / 4
            ElseIf isAxi Then
                Vertices(0).Position.X = -40 / ZoomFactor / 4
                Vertices(1).Position.X = 40 / ZoomFactor
                Vertices(2).Position.Y = -40 / ZoomFactor
                Vertices(3).Position.Y = 40 / ZoomFactor
                Vertices(4).Position.Z = -40 / ZoomFactor / 4
                Vertices(5).Position.Z = 40 / ZoomFactor / 4
            Else
                Vertices(0).Position.X = -40 / ZoomFactor
                Vertices(1).Position.X = 40 / ZoomFactor
                Vertices(2).Position.Y = -40 / ZoomFactor
                Vertices(3).Position.Y = 40 / ZoomFactor
                Vertices(4).Position.Z = -40 / ZoomFactor
                Vertices(5).Position.Z = 40 / ZoomFactor
            End If
            Vertices(0).Color = Color.Black.ToArgb
            Vertices(1).Color = Color.Black.ToArgb
            Vertices(2).Color = Color.Black.ToArgb
            Vertices(3).Color = Color.Black.ToArgb
            Vertices(4).Color = Color.Black.ToArgb
            Vertices(5).Color = Color.Black.ToArgb
            Dim axesLineList = New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, Vertices, False)
            axesLineList.Render(True, False)
        End If
    End Sub
    ''' <summary>
    ''' Projects the centre to pixels, moves the origin to the window centre and flips Y so it grows
    ''' upward, then builds a billboard 10 pixels across scaled by DPI and the symbol size
    ''' percentage.
    ''' </summary>
    Public Sub RenderCenterOfRotation(slimDxDevice As Device)
        If ShowCenterOfRotation Then
            Dim screenPoint = ProjectPoint(CenterOfRotation.ToVector3())
            screenPoint.X = -UIState.GraphicsWidthScaled() / 2 + screenPoint.X
            screenPoint.Y = UIState.GraphicsHeightScaled() / 2 - screenPoint.Y
            screenPoint.Z = 0
            Dim vertices = SlimDXCommon.MakeBillBoardVertices(10 * Project.DisplayInfo.CommonScaleFactor * Project.DisplayInfo.GraphicsSymbolSizeFactor, -0.1, screenPoint)
            Dim symbolList = New VertexBufferWrapper(slimDxDevice, PrimitiveType.TriangleList, vertices, True)
            SlimDXCommon.RenderForegroundSprite(slimDxDevice, Project.DisplayInfo, symbolList, SlimDXResources.GetInstance().Tex_CenterOfRotationDot, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Pixels per triad unit, used by GetMatProjTriad; it also appears as the division by 3.0 in
    ''' GetMatViewTriad.
    ''' </summary>
    Private Const triadZoomFactor As Single = 3
    ''' <summary>
    ''' Packs the whole triad into one vertex array drawn as a single triangle list: three arrows,
    ''' the ball and three letters. Each Make function writes at MeshStartIndex, advances it through
    ''' ByRef and returns how many vertices it wrote, so each loop walks back over just those
    ''' vertices.
    ''' </summary>
    Public Sub RenderTriad(slimDXDevice As Device)
        'Render triad with arrows and ball

        'Colors
        Dim ArrowColorX As Integer
        Dim ArrowColorY As Integer
        Dim ArrowColorZ As Integer
        Dim StripColorX As Integer
        ArrowColorX = Color.Red.ToArgb
        ArrowColorY = Color.Lime.ToArgb
        ArrowColorZ = Color.Blue.ToArgb
        StripColorX = Color.Cyan.ToArgb
        ' The highlight codes follow the return values of TriadHitTest.
        If HighlightedArrow = 1 Then ArrowColorX = Color.HotPink.ToArgb
        If HighlightedArrow = 2 Then ArrowColorY = &HFF55FF55
        If HighlightedArrow = 3 Then ArrowColorZ = &HFF3344FF
        If HighlightedArrow = 4 Then StripColorX = &HFF55FFFF

        Dim matWorldTriadInverse As Matrix
        Dim MeshStartIndex, VertexIndex As Integer
        MeshStartIndex = 0
        ' The 504 slots must hold all seven parts: the three arrows take 360 vertices and the
        ' letters 48, leaving 96 for MakeSphere.
        Const maxRes = 504
        Dim Vertices(maxRes - 1) As VertexPositionNormalColor2
        VertexIndex = MakeTriadArrow(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Vertices(MeshIndex).color = ArrowColorX
        Next
        ' The Y arrow is the X arrow with X and Y swapped in both positions and normals.
        VertexIndex = MakeTriadArrow(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Dim TempSingle As Single
            TempSingle = Vertices(MeshIndex).position.Y
            Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.X
            Vertices(MeshIndex).position.X = TempSingle
            TempSingle = Vertices(MeshIndex).normal.Y
            Vertices(MeshIndex).normal.Y = Vertices(MeshIndex).normal.X
            Vertices(MeshIndex).normal.X = TempSingle
            Vertices(MeshIndex).color = ArrowColorY
        Next
        ' The Z arrow is the X arrow with X and Z swapped in both positions and normals.
        VertexIndex = MakeTriadArrow(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Dim TempSingle As Single
            TempSingle = Vertices(MeshIndex).position.Z
            Vertices(MeshIndex).position.Z = Vertices(MeshIndex).position.X
            Vertices(MeshIndex).position.X = TempSingle
            TempSingle = Vertices(MeshIndex).normal.Z
            Vertices(MeshIndex).normal.Z = Vertices(MeshIndex).normal.X
            Vertices(MeshIndex).normal.X = TempSingle
            Vertices(MeshIndex).color = ArrowColorZ
        Next
        ' The sphere is doubled in size and centred at (5, ±5, 5), with Y negative under ViewZTop
        ' to match TriadHitTest.
        VertexIndex = MakeSphere(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Vertices(MeshIndex).position.X = Vertices(MeshIndex).position.X * 2.0F + 5
            If ViewZTop Then
                Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.Y * 2.0F - 5
            Else
                Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.Y * 2.0F + 5
            End If
            Vertices(MeshIndex).position.Z = Vertices(MeshIndex).position.Z * 2.0F + 5
            Vertices(MeshIndex).color = StripColorX
        Next
        ' Letters are built flat, facing −Z. Passing them through the inverse triad rotation
        ' cancels the world rotation applied at draw time, so they always face the viewer, while
        ' their offset of 15 along the axis still turns with the model.
        matWorldTriadInverse = Matrix.Invert(GetMatWorldTriad())
        VertexIndex = MakeLetterX(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Vertices(MeshIndex).normal = New Vector3(0, 0, -1)
            Vertices(MeshIndex).position = Vector3.TransformCoordinate(Vertices(MeshIndex).position, matWorldTriadInverse)
            Vertices(MeshIndex).normal = Vector3.TransformNormal(Vertices(MeshIndex).normal, matWorldTriadInverse)
            Vertices(MeshIndex).position.X = Vertices(MeshIndex).position.X * 1.5F + 15
            Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.Y * 1.5F
            Vertices(MeshIndex).position.Z = Vertices(MeshIndex).position.Z * 1.5F
            Vertices(MeshIndex).color = ArrowColorX
        Next
        VertexIndex = MakeLetterY(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Vertices(MeshIndex).normal = New Vector3(0, 0, -1)
            Vertices(MeshIndex).position = Vector3.TransformCoordinate(Vertices(MeshIndex).position, matWorldTriadInverse)
            Vertices(MeshIndex).normal = Vector3.TransformNormal(Vertices(MeshIndex).normal, matWorldTriadInverse)
            Vertices(MeshIndex).position.X = Vertices(MeshIndex).position.X * 1.5F
            Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.Y * 1.5F + 15
            Vertices(MeshIndex).position.Z = Vertices(MeshIndex).position.Z * 1.5F
            Vertices(MeshIndex).color = ArrowColorY
        Next
        VertexIndex = MakeLetterZ(Vertices, MeshStartIndex)
        For MeshIndex = MeshStartIndex - VertexIndex To MeshStartIndex - 1
            Vertices(MeshIndex).normal = New Vector3(0, 0, -1)
            Vertices(MeshIndex).position = Vector3.TransformCoordinate(Vertices(MeshIndex).position, matWorldTriadInverse)
            Vertices(MeshIndex).normal = Vector3.TransformNormal(Vertices(MeshIndex).normal, matWorldTriadInverse)
            Vertices(MeshIndex).position.X = Vertices(MeshIndex).position.X * 1.5F
            Vertices(MeshIndex).position.Y = Vertices(MeshIndex).position.Y * 1.5F
            Vertices(MeshIndex).position.Z = Vertices(MeshIndex).position.Z * 1.5F + 15
            Vertices(MeshIndex).color = ArrowColorZ
        Next
        'Set Matricies
        slimDXDevice.SetTransform(TransformState.World, GetMatWorldTriad())
        ' These calls replace the device's world, view and projection transforms, so whatever is
        ' drawn next must set its own.
        slimDXDevice.SetTransform(TransformState.View, GetMatViewTriad())
        slimDXDevice.SetTransform(TransformState.Projection, GetMatProjTriad())
        'Render
        Dim TriadList = New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, Vertices, False)
        TriadList.Render(True, False)
    End Sub
    ''' <summary>
    ''' Builds one arrow along +X: an octagonal shaft of radius 0.8 from x = 0 to 9, a flat ring at
    ''' x = 9 out to radius 2, and a cone to the tip at x = 13. Forty MakeLittleTriangle calls at
    ''' three vertices each give the 120 returned. Index 0 is unused, and 0.56568545 and 1.4142135
    ''' are 0.8·sin 45° and 2·sin 45°.
    ''' </summary>
    Private Function MakeTriadArrow(ByRef Vertices() As VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
        MakeTriadArrow = 120 'This many little triangles
        Dim TriadVertices(25) As VertexPositionNormalColor2
        Dim TriadVerticesNormal As Vector3
        TriadVertices(1).position.X = 0.0F
        TriadVertices(1).position.Y = 0.8F
        TriadVertices(1).position.Z = 0.0F
        TriadVertices(2).position.X = 0.0F
        TriadVertices(2).position.Y = 0.56568545F
        TriadVertices(2).position.Z = 0.56568545F
        TriadVertices(3).position.X = 0.0F
        TriadVertices(3).position.Y = 0.0F
        TriadVertices(3).position.Z = 0.8F
        TriadVertices(4).position.X = 0.0F
        TriadVertices(4).position.Y = -0.56568545F
        TriadVertices(4).position.Z = 0.56568545F
        TriadVertices(5).position.X = 0.0F
        TriadVertices(5).position.Y = -0.8F
        TriadVertices(5).position.Z = 0.0F
        TriadVertices(6).position.X = 0.0F
        TriadVertices(6).position.Y = -0.56568545F
        TriadVertices(6).position.Z = -0.56568545F
        TriadVertices(7).position.X = 0.0F
        TriadVertices(7).position.Y = 0.0F
        TriadVertices(7).position.Z = -0.8F
        TriadVertices(8).position.X = 0.0F
        TriadVertices(8).position.Y = 0.56568545F
        TriadVertices(8).position.Z = -0.56568545F
        TriadVertices(9).position.X = 9.0F
        TriadVertices(9).position.Y = 0.8F
        TriadVertices(9).position.Z = 0.0F
        TriadVertices(10).position.X = 9.0F
        TriadVertices(10).position.Y = 0.56568545F
        TriadVertices(10).position.Z = 0.56568545F
        TriadVertices(11).position.X = 9.0F
        TriadVertices(11).position.Y = 0.0F
        TriadVertices(11).position.Z = 0.8F
        TriadVertices(12).position.X = 9.0F
        TriadVertices(12).position.Y = -0.56568545F
        TriadVertices(12).position.Z = 0.56568545F
        TriadVertices(13).position.X = 9.0F
        TriadVertices(13).position.Y = -0.8F
        TriadVertices(13).position.Z = 0.0F
        TriadVertices(14).position.X = 9.0F
        TriadVertices(14).position.Y = -0.56568545F
        TriadVertices(14).position.Z = -0.56568545F
        TriadVertices(15).position.X = 9.0F
        TriadVertices(15).position.Y = 0.0F
        TriadVertices(15).position.Z = -0.8F
        TriadVertices(16).position.X = 9.0F
        TriadVertices(16).position.Y = 0.56568545F
        TriadVertices(16).position.Z = -0.56568545F
        TriadVertices(17).position.X = 9.0F
        TriadVertices(17).position.Y = 2.0F
        TriadVertices(17).position.Z = 0.0F
        TriadVertices(18).position.X = 9.0F
        TriadVertices(18).position.Y = 1.4142135F
        TriadVertices(18).position.Z = 1.4142135F
        TriadVertices(19).position.X = 9.0F
        TriadVertices(19).position.Y = 0.0F
        TriadVertices(19).position.Z = 2.0F
        TriadVertices(20).position.X = 9.0F
        TriadVertices(20).position.Y = -1.4142135F
        TriadVertices(20).position.Z = 1.4142135F
        TriadVertices(21).position.X = 9.0F
        TriadVertices(21).position.Y = -2.0F
        TriadVertices(21).position.Z = 0.0F
        TriadVertices(22).position.X = 9.0F
        TriadVertices(22).position.Y = -1.4142135F
        TriadVertices(22).position.Z = -1.4142135F
        TriadVertices(23).position.X = 9.0F
        TriadVertices(23).position.Y = 0.0F
        TriadVertices(23).position.Z = -2.0F
        TriadVertices(24).position.X = 9.0F
        TriadVertices(24).position.Y = 1.4142135F
        TriadVertices(24).position.Z = -1.4142135F
        TriadVertices(25).position.X = 13.0F
        TriadVertices(25).position.Y = 0.0F
        TriadVertices(25).position.Z = 0.0F
        For Index = 1 To 16
            TriadVerticesNormal.X = 0
            TriadVerticesNormal.Y = -TriadVertices(Index).position.Y
            TriadVerticesNormal.Z = -TriadVertices(Index).position.Z
            Vector3.Normalize(TriadVerticesNormal)
            TriadVertices(Index).normal = TriadVerticesNormal
        Next
        For Index = 17 To 24
            TriadVerticesNormal.X = -1
            TriadVerticesNormal.Y = -TriadVertices(Index).position.Y
            TriadVerticesNormal.Z = -TriadVertices(Index).position.Z
            Vector3.Normalize(TriadVerticesNormal)
            TriadVertices(Index).normal = TriadVerticesNormal
        Next
        ' Shaft sides: sixteen triangles joining ring 1–8 at x = 0 to ring 9–16 at x = 9.
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(1), TriadVertices(9), TriadVertices(2))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(2), TriadVertices(9), TriadVertices(10))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(2), TriadVertices(10), TriadVertices(3))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(3), TriadVertices(10), TriadVertices(11))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(3), TriadVertices(11), TriadVertices(4))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(4), TriadVertices(11), TriadVertices(12))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(4), TriadVertices(12), TriadVertices(5))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(5), TriadVertices(12), TriadVertices(13))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(5), TriadVertices(13), TriadVertices(6))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(6), TriadVertices(13), TriadVertices(14))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(6), TriadVertices(14), TriadVertices(7))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(7), TriadVertices(14), TriadVertices(15))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(7), TriadVertices(15), TriadVertices(8))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(8), TriadVertices(15), TriadVertices(16))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(8), TriadVertices(16), TriadVertices(1))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(1), TriadVertices(16), TriadVertices(9))
        ' Sixteen triangles fill the flat ring at x = 9 between radius 0.8 and 2.
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(9), TriadVertices(17), TriadVertices(10))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(10), TriadVertices(17), TriadVertices(18))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(10), TriadVertices(18), TriadVertices(11))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(11), TriadVertices(18), TriadVertices(19))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(11), TriadVertices(19), TriadVertices(12))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(12), TriadVertices(19), TriadVertices(20))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(12), TriadVertices(20), TriadVertices(13))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(13), TriadVertices(20), TriadVertices(21))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(13), TriadVertices(21), TriadVertices(14))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(14), TriadVertices(21), TriadVertices(22))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(14), TriadVertices(22), TriadVertices(15))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(15), TriadVertices(22), TriadVertices(23))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(15), TriadVertices(23), TriadVertices(16))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(16), TriadVertices(23), TriadVertices(24))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(16), TriadVertices(24), TriadVertices(9))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(9), TriadVertices(24), TriadVertices(17))
        ' Overwrites the normals of those sixteen ring triangles (48 vertices) with (1, 0, 0).
        For MeshIndex = VertexIndex - 8 * 6 To VertexIndex - 1
            Vertices(MeshIndex).normal.X = 1
            Vertices(MeshIndex).normal.Y = 0
            Vertices(MeshIndex).normal.Z = 0
        Next
        ' Eight cone triangles, each with the tip (index 25) passed as the second vertex.
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(17), TriadVertices(25), TriadVertices(18))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(18), TriadVertices(25), TriadVertices(19))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(19), TriadVertices(25), TriadVertices(20))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(20), TriadVertices(25), TriadVertices(21))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(21), TriadVertices(25), TriadVertices(22))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(22), TriadVertices(25), TriadVertices(23))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(23), TriadVertices(25), TriadVertices(24))
        MakeLittleTriangle(Vertices, VertexIndex, TriadVertices(24), TriadVertices(25), TriadVertices(17))
        ' Offsets 1, 4, … 22 of the last 24 vertices pick one vertex per cone triangle, the second
        ' of its three, and give each a hand-set normal such as (−1, −√3, −1), with √3 ≈
        ' 1.7320508.
        Vertices(VertexIndex + 1 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 4 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 7 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 10 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 13 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 16 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 19 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 22 - 3 * 8).normal.X = -1
        Vertices(VertexIndex + 1 - 3 * 8).normal.Y = -1.7320508F
        Vertices(VertexIndex + 4 - 3 * 8).normal.Y = -1.0F
        Vertices(VertexIndex + 7 - 3 * 8).normal.Y = 1.0F
        Vertices(VertexIndex + 10 - 3 * 8).normal.Y = 1.7320508F
        Vertices(VertexIndex + 13 - 3 * 8).normal.Y = 1.7320508F
        Vertices(VertexIndex + 16 - 3 * 8).normal.Y = 1.0F
        Vertices(VertexIndex + 19 - 3 * 8).normal.Y = -1.0F
        Vertices(VertexIndex + 22 - 3 * 8).normal.Y = -1.7320508F
        Vertices(VertexIndex + 1 - 3 * 8).normal.Z = -1.0F
        Vertices(VertexIndex + 4 - 3 * 8).normal.Z = -1.7320508F
        Vertices(VertexIndex + 7 - 3 * 8).normal.Z = -1.7320508F
        Vertices(VertexIndex + 10 - 3 * 8).normal.Z = -1.0F
        Vertices(VertexIndex + 13 - 3 * 8).normal.Z = 1.0F
        Vertices(VertexIndex + 16 - 3 * 8).normal.Z = 1.7320508F
        Vertices(VertexIndex + 19 - 3 * 8).normal.Z = 1.7320508F
        Vertices(VertexIndex + 22 - 3 * 8).normal.Z = 1.0F
    End Function
    ''' <summary>
    ''' Letter X from four triangles (twelve vertices): two diagonal strokes across the square from
    ''' −1 to 1, each split into two triangles.
    ''' </summary>
    Private Function MakeLetterX(ByRef Vertices() As VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
        MakeLetterX = 12 'This many little triangles
        Dim Letter(8) As VertexPositionNormalColor2
        Letter(1).position.X = -1.0F
        Letter(1).position.Y = 1.0F
        Letter(1).position.Z = 0.0F
        Letter(2).position.X = -0.5F
        Letter(2).position.Y = 1.0F
        Letter(2).position.Z = 0.0F
        Letter(3).position.X = 0.5F
        Letter(3).position.Y = 1.0F
        Letter(3).position.Z = 0.0F
        Letter(4).position.X = 1.0F
        Letter(4).position.Y = 1.0F
        Letter(4).position.Z = 0.0F
        Letter(5).position.X = 1.0F
        Letter(5).position.Y = -1.0F
        Letter(5).position.Z = 0.0F
        Letter(6).position.X = 0.5F
        Letter(6).position.Y = -1.0F
        Letter(6).position.Z = 0.0F
        Letter(7).position.X = -0.5F
        Letter(7).position.Y = -1.0F
        Letter(7).position.Z = 0.0F
        Letter(8).position.X = -1.0F
        Letter(8).position.Y = -1.0F
        Letter(8).position.Z = 0.0F
        MakeLittleTriangle(Vertices, VertexIndex, Letter(1), Letter(2), Letter(6))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(3), Letter(4), Letter(7))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(5), Letter(6), Letter(2))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(7), Letter(8), Letter(3))
    End Function
    ''' <summary>
    ''' Letter Y from six triangles: two arms from the top corners meet a stem top at y = −0.2, and
    ''' a stem 0.5 wide runs down to y = −1.
    ''' </summary>
    Private Function MakeLetterY(ByRef Vertices() As VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
        MakeLetterY = 18 'This many little triangles
        Dim Letter(8) As VertexPositionNormalColor2
        Letter(1).position.X = -1.0F
        Letter(1).position.Y = 1.0F
        Letter(1).position.Z = 0.0F
        Letter(2).position.X = -0.5F
        Letter(2).position.Y = 1.0F
        Letter(2).position.Z = 0.0F
        Letter(3).position.X = 0.5F
        Letter(3).position.Y = 1.0F
        Letter(3).position.Z = 0.0F
        Letter(4).position.X = 1.0F
        Letter(4).position.Y = 1.0F
        Letter(4).position.Z = 0.0F
        Letter(5).position.X = 0.25F
        Letter(5).position.Y = -1.0F
        Letter(5).position.Z = 0.0F
        Letter(6).position.X = -0.25F
        Letter(6).position.Y = -1.0F
        Letter(6).position.Z = 0.0F
        Letter(7).position.X = -0.25F
        Letter(7).position.Y = -0.2F
        Letter(7).position.Z = 0.0F
        Letter(8).position.X = 0.25F
        Letter(8).position.Y = -0.2F
        Letter(8).position.Z = 0.0F
        MakeLittleTriangle(Vertices, VertexIndex, Letter(1), Letter(2), Letter(7))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(2), Letter(8), Letter(7))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(3), Letter(4), Letter(8))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(3), Letter(8), Letter(7))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(7), Letter(8), Letter(5))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(7), Letter(5), Letter(6))
    End Function
    ''' <summary>
    ''' Letter Z from six triangles: a diagonal from top right to bottom left, plus top and bottom
    ''' bars 0.5 high.
    ''' </summary>
    Private Function MakeLetterZ(ByRef Vertices() As VertexPositionNormalColor2, ByRef VertexIndex As Integer) As Integer
        MakeLetterZ = 18 'This many little triangles
        Dim Letter(10) As VertexPositionNormalColor2
        Letter(1).position.X = 0.5F
        Letter(1).position.Y = 1.0F
        Letter(1).position.Z = 0.0F
        Letter(2).position.X = 1.0F
        Letter(2).position.Y = 1.0F
        Letter(2).position.Z = 0.0F
        Letter(3).position.X = -0.5F
        Letter(3).position.Y = -1.0F
        Letter(3).position.Z = 0.0F
        Letter(4).position.X = -1.0F
        Letter(4).position.Y = -1.0F
        Letter(4).position.Z = 0.0F
        Letter(5).position.X = -1.0F
        Letter(5).position.Y = 1.0F
        Letter(5).position.Z = 0.0F
        Letter(6).position.X = 0.5F
        Letter(6).position.Y = 0.5F
        Letter(6).position.Z = 0.0F
        Letter(7).position.X = -1.0F
        Letter(7).position.Y = 0.5F
        Letter(7).position.Z = 0.0F
        Letter(8).position.X = 1.0F
        Letter(8).position.Y = -1.0F
        Letter(8).position.Z = 0.0F
        Letter(9).position.X = -0.5F
        Letter(9).position.Y = -0.5F
        Letter(9).position.Z = 0.0F
        Letter(10).position.X = 1.0F
        Letter(10).position.Y = -0.5F
        Letter(10).position.Z = 0.0F
        MakeLittleTriangle(Vertices, VertexIndex, Letter(1), Letter(2), Letter(4))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(2), Letter(3), Letter(4))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(5), Letter(1), Letter(6))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(6), Letter(7), Letter(5))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(8), Letter(3), Letter(9))
        MakeLittleTriangle(Vertices, VertexIndex, Letter(9), Letter(10), Letter(8))
    End Function

    ''' <summary>
    ''' Turns a size in symbol units into world units so the symbol shows at a fixed pixel size. For
    ''' example, factor 10 at 100% symbol size and 0.02 units per pixel scales the position by 0.2.
    ''' </summary>
    Public Sub ScaleSymbolToScreen(ByRef position As Vector3, factor As Single)
        position = position * (factor * GraphicsSymbolSizeFactor / ZoomFactor)
    End Sub

End Class
