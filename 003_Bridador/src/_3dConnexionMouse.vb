''' <summary>
''' Connects the main form's window to a 3D mouse through the _3Dconnexion SiApp library and turns
''' its events into view changes. The constructor initialises the library and opens the device,
''' falling back to the older open call when the extended entry point is missing. TrackMouseEvents
''' skips other messages. Motion events pan, zoom and rotate by amounts scaled by the time since the
''' previous motion, capped at 500 ms; command events fit, set preset views or zoom. A zero event
''' starts a 50 ms timer that hides the centre of rotation unless motion follows. Dispose closes
''' what was opened.
''' </summary>
Class _3dConnexionMouse
  Implements IDisposable

  Private ReadOnly hWnd As IntPtr = IntPtr.Zero
  Private devHdl As IntPtr = IntPtr.Zero
  Private res As _3Dconnexion.SiApp.SpwRetVal
  Private TheMainForm As frmMain

  Private ZeroTimer As New Timer
  Private MotionHappened As Boolean = False
  Private TimeSinceLastMotion As Stopwatch = Nothing

  Friend Sub New(ByVal mainForm As frmMain)
    TheMainForm = mainForm
    hWnd = mainForm.Handle

    res = _3Dconnexion.SiApp.SiInitialize()

    If res = _3Dconnexion.SiApp.SpwRetVal.SPW_NO_ERROR Then
      Try
        '"3.4.0" is an example on how to pass in a version number.

        'This will open your device with RawData and DominantMode functionality.
        'pDoHdl No longer needs to be passed to the SiOpenDataEx function.

        Dim pData As New _3Dconnexion.SiApp.SiOpenDataEx()
        _3Dconnexion.SiApp.SiOpenWinInitEx(pData, hWnd)
        _3Dconnexion.SiApp.SiOpenWinAddHintBoolEnum(pData, _3Dconnexion.SiApp.SiHintEnum.SI_UISHOW_ALL_MSGS, 1)
        _3Dconnexion.SiApp.SiOpenWinAddHintStringEnum(pData, _3Dconnexion.SiApp.SiHintEnum.SI_HINT_APP_VERSION, "3.4.0")

        devHdl = _3Dconnexion.SiApp.SiOpenEx(My.Application.Info.Title, -1, IntPtr.Zero, 1, pData)
      Catch ex As EntryPointNotFoundException
        'the user probable still has the old openprofile.dll in the bin directory
        Dim pData As New _3Dconnexion.SiApp.SiOpenData()
        _3Dconnexion.SiApp.SiOpenWinInit(pData, hWnd)
        devHdl = _3Dconnexion.SiApp.SiOpen(My.Application.Info.Title, -1, IntPtr.Zero, 1, pData)
      End Try
    End If

    AddHandler ZeroTimer.Tick, AddressOf ZeroTimerEventHandler
  End Sub

  Private Sub ZeroTimerEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ZeroTimer.Stop()
    If Not MotionHappened Then
      TimeSinceLastMotion = Nothing
      CommonCode.Project.DisplayInfo.ShowCenterOfRotation = False
      CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End If
  End Sub

  Friend Sub TrackMouseEvents(ByVal msg As Message)
    'Track mouse events, e.g. 3D Mouse
    If Not _3Dconnexion.SiApp.IsSpaceMouseMessage(msg.Msg) Then Exit Sub
    Dim SendingDeviceHandle As New _3Dconnexion.SiApp.SiGetEventData
    _3Dconnexion.SiApp.SiGetEventWinInit(SendingDeviceHandle, msg.Msg, msg.WParam, msg.LParam)

    Dim pureResult As New _3Dconnexion.SiApp.SiSpwEvent
    If _3Dconnexion.SiApp.SiGetEvent(devHdl, 1, SendingDeviceHandle, pureResult) <> _3Dconnexion.SiApp.SpwRetVal.SI_IS_EVENT Then Exit Sub 'anything else is an error

    Select Case pureResult.type
      Case _3Dconnexion.SiApp.SiEventType.SI_MOTION_EVENT
        'Handle motion events here

        'Calculate dt of motion. Initial period measured by OS is unreliable.
        Dim dtMs As Integer
        If TimeSinceLastMotion Is Nothing Then
          dtMs = pureResult.spwData.period
        Else
          dtMs = CInt(TimeSinceLastMotion.ElapsedMilliseconds)
          dtMs = Math.Min(dtMs, 500)
        End If
        TimeSinceLastMotion = New Stopwatch()
        TimeSinceLastMotion.Start()

        Dim translationX, translationY, translationZ, rX, rY, rZ As Integer
        With pureResult.spwData
          translationX = .mData(0)
          translationY = .mData(1)
          translationZ = .mData(2)

          rX = .mData(3)
          rY = .mData(4)
          rZ = .mData(5)
        End With

        Dim Responsiveness As Double = 0.008 * dtMs / 1000.0
        Dim widthOfWorldScreen As Double = 1.0
        Dim worldUnitsPerPixel As Double = CommonCode.Project.DisplayInfo.WorldUnitsPerPixel
        Dim fov As Double = 2.0 * Math.Atan(worldUnitsPerPixel * CommonCode.GraphicsWidth / (2.0 * widthOfWorldScreen))

        'Pan
        Dim PanVector As VectorDouble = (New VectorDouble(translationX * Math.Tan(fov / 2.0), translationY * Math.Tan(fov / 2.0), CDbl(translationZ))).Times(widthOfWorldScreen * Responsiveness)
        CommonCode.Project.DisplayInfo.PanPixels(CSng(PanVector.X / worldUnitsPerPixel), CSng(-PanVector.Y / worldUnitsPerPixel))

        'Zoom
        Dim newFov As Double = 2.0 * Math.Atan(Math.Tan(fov / 2.0) * Math.Exp(translationZ * Responsiveness))
        Dim newWorldUnitsPerPixel As Double = 2.0 * widthOfWorldScreen * Math.Tan(newFov / 2.0) / CommonCode.GraphicsWidth
        CommonCode.Project.DisplayInfo.ZoomSet(CSng(newWorldUnitsPerPixel))

        'Rotate
        Dim RotateVector As VectorDouble = (New VectorDouble(CDbl(rX), CDbl(rY), CDbl(-rZ))).Times(Responsiveness)
        CommonCode.Project.DisplayInfo.RotateByVector(RotateVector, False)
        CommonCode.Project.DisplayInfo.ShowCenterOfRotation = True
        MotionHappened = True
        TheMainForm.MouseMoveFake(False, True)


      Case _3Dconnexion.SiApp.SiEventType.SI_ZERO_EVENT
        'Handle zero/center events here
        'Wait and see if it's a button press

        MotionHappened = False
        ZeroTimer.Interval = 50
        ZeroTimer.Start()

      Case _3Dconnexion.SiApp.SiEventType.SI_CMD_EVENT
        'Handle command events here
        Select Case pureResult.cmdEventData.functionNumber
          Case 9
          Case 10
          Case 12
          Case 2 'Fit
            CommonCode.Project.FitToScreen()
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 3 'Top View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Top))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 4 'Left View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Left))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 5 'Right View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Right))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 6 'Front View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Front))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 7 'Bottom View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Bottom))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 8 'Back View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.Back))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 11 'Iso View
            CommonCode.Project.DisplayInfo.RotatePreset(CommonCode.Project.DisplayInfo.PresetRotationNameToAxes(ViewSettings.PresetRotationsByName.IsometricFront))
            CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
          Case 48 'Zoom In
            If pureResult.cmdEventData.pressed <> 0 Then
              Dim location As Point = TheMainForm.pnlRender.PointToClient(System.Windows.Forms.Cursor.Position)
              CommonCode.Project.DisplayInfo.ZoomScale(0.1F, CSng(location.X), CSng(location.Y))
              CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
            End If
          Case 49 'Zoom Out
            If pureResult.cmdEventData.pressed <> 0 Then
              CommonCode.Project.DisplayInfo.ZoomScale(10.0F)
              CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
            End If
        End Select
    End Select
  End Sub

  Private Function PtrToStructure(Of T As Structure)(ByVal ptr As IntPtr) As T
    Return CType(Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(T)), T)
  End Function

  Private Sub CloseSiApp()
    ' Closing depends on a device handle having been obtained; terminating depends on a successful initialisation.
    If devHdl <> IntPtr.Zero Then
      _3Dconnexion.SiApp.SiClose(devHdl)
    End If
    If res = _3Dconnexion.SiApp.SpwRetVal.SPW_NO_ERROR Then
      _3Dconnexion.SiApp.SiTerminate()
    End If
  End Sub

  Private disposedValue As Boolean

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      CloseSiApp()
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
