Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Drawing.Imaging

''' <summary>
''' The main window's view: the 3D render panel with its Direct3D device, and the time graph
''' beside it. RefreshAll brings the controls, the outline tree and the picture up to date with
''' the project.
''' </summary>
Friend Class ViewPort

    ''' <summary>
    ''' Redraws the view. reuseVertexBuffers keeps the cached load symbols (only the view
    ''' changed); otherwise they are rebuilt from the model. updateCenterOfRotation lets the centre
    ''' of rotation follow the model. detailFactor asks for a coarser picture while the view is
    ''' being dragged. refreshControls also brings the outline tree, toolbars and time graph up to
    ''' date (left out during animation).
    ''' </summary>
    Public Sub RefreshAll(Optional reuseVertexBuffers As Boolean = False, Optional updateCenterOfRotation As Boolean = True, Optional detailFactor As Double? = Nothing, Optional refreshControls As Boolean = True)
        If CommonCode.Project Is Nothing Then Return
        Dim form As frmMain = frmMain
        If form Is Nothing OrElse form.IsDisposed Then Return

        If Not reuseVertexBuffers Then
            CommonCode.Project.ModelerModel?.DisplayCache.DisposeRotatableLoads()
            For Each config As ConfigurationClass In CommonCode.Project.Configurations.Configurations
                config.SolutionModel?.DisplayCache.DisposeRotatableLoads()
            Next
        End If

        If refreshControls Then
            If CommonCode.Project.DoesItNeedToRefreshManager() Then RefreshManager(form)
            CommonCode.Project.RenderControls(form, form.graphTime)
            CommonCode.UIState?.RenderControls(form)
        End If

        RenderFrame(form, updateCenterOfRotation, detailFactor)
    End Sub

    ''' <summary>
    ''' Replaces the outline tree's nodes by the project's.
    ''' </summary>
    Private Sub RefreshManager(form As frmMain)
        Dim tree = form.tvManager
        tree.BeginUpdate()
        tree.Nodes.Clear()
        tree.Nodes.AddRange(CommonCode.Project.ManagerTreeNodes().ToArray())
        tree.EndUpdate()
    End Sub

    ''' <summary>
    ''' Makes the device for the render panel on first use, and keeps its back buffer and the
    ''' graphics size in step with the panel's size. Returns the device, or Nothing while the
    ''' panel has no area.
    ''' </summary>
    Private Function EnsureDevice(form As frmMain) As Device
        Dim panel = form.pnlRender
        Dim width = panel.ClientSize.Width
        Dim height = panel.ClientSize.Height
        If width <= 0 OrElse height <= 0 Then Return Nothing
        Dim parameters As New PresentParameters With {.BackBufferWidth = width, .BackBufferHeight = height, .Windowed = True, .DeviceWindowHandle = panel.Handle}
        If CommonCode.SlimDXDevice Is Nothing Then
            Dim resources = SlimDXResources.GetInstance()
            If resources.Direct3DObject Is Nothing Then resources.Direct3DObject = New Direct3D()
            CommonCode.GraphicsWindow = panel.Handle
            CommonCode.SlimDXDevice = New Device(resources.Direct3DObject, 0, DeviceType.Hardware, panel.Handle, CreateFlags.HardwareVertexProcessing, parameters)
            CreateTextures(CommonCode.SlimDXDevice)
            CommonCode.SetGraphicsSize(width, height, CommonCode.Project)
        ElseIf width <> CommonCode.GraphicsWidth OrElse height <> CommonCode.GraphicsHeight Then
            CommonCode.SlimDXDevice.Reset(parameters)
            CommonCode.SetGraphicsSize(width, height, CommonCode.Project)
        End If
        Return CommonCode.SlimDXDevice
    End Function

    ''' <summary>
    ''' Draws one frame: clears to the background colour, draws the project and the pointer
    ''' feedback, and shows the result.
    ''' </summary>
    Private Sub RenderFrame(form As frmMain, updateCenterOfRotation As Boolean, detailFactor As Double?)
        Dim device = EnsureDevice(form)
        If device Is Nothing Then Return
        Dim background As Color = If(CommonCode.Project.PostProActive, My.Settings.BackgroundColorSolution, My.Settings.BackgroundColor)
        Dim resources = SlimDXResources.GetInstance()
        resources.BackgroundColor = New Color4(background)
        form.pnlRender.BackColor = background

        device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, resources.BackgroundColor, 1.0F, 0)
        device.BeginScene()
        Dim phase As Double = If(CommonCode.UIState IsNot Nothing, CommonCode.UIState.PhaseAngle, 0)
        CommonCode.Project.RenderGraphics(device, updateCenterOfRotation, detailFactor, phase)
        CommonCode.UIState?.RenderGraphics(device)
        device.EndScene()
        device.Present()
        form.pnlRender.Invalidate()
    End Sub

#Region "Textures"
    ''' <summary>
    ''' The textures the drawing code takes from SlimDXResources: the fonts, drawn here in the
    ''' layout SlimDXCommon.MakeScreenText reads, and the symbol pictures from the resources.
    ''' </summary>
    Private Shared Sub CreateTextures(device As Device)
        Dim resources = SlimDXResources.GetInstance()
        resources.Tex_FontBlack = FontTexture(device, Color.Black, False)
        resources.Tex_FontBoldBlack = FontTexture(device, Color.Black, True)
        resources.Tex_FontWhite = FontTexture(device, Color.White, False)
        resources.Tex_FontBoldWhite = FontTexture(device, Color.White, True)
        resources.Tex_SelectedNode = ResourceTexture(device, "nodedotcurrentselection")
        resources.Tex_NodeHighlight = ResourceTexture(device, "nodedotnamedselection")
        resources.Tex_CenterOfRotationDot = ResourceTexture(device, "CenterOfRotationDot")
        resources.Tex_NodeDotGraph = ResourceTexture(device, "nodedotgraph")
        resources.Tex_ElementError = ResourceTexture(device, "ElementShapeErrorIcon")
        resources.Tex_PointDot = ResourceTexture(device, "pointdot")
        resources.Tex_LineDot = ResourceTexture(device, "linedot")
        resources.Tex_Contact_Master = ResourceTexture(device, "contact_master")
        resources.Tex_Contact_Slave = ResourceTexture(device, "contact_slave")
    End Sub

    ''' <summary>
    ''' The characters of SlimDXCommon.FontCharacters drawn in the given colour on a transparent
    ''' background, one per cell from the top left of each cell.
    ''' </summary>
    Private Shared Function FontTexture(device As Device, textColor As Color, bold As Boolean) As Texture
        Dim size = SlimDXCommon.FontTextureSize
        Dim cellsPerRow = size \ SlimDXCommon.FontCellSize
        Using bmp As New Bitmap(size, size, PixelFormat.Format32bppArgb)
            Using g = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericMonospace, 8.0F, If(bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point), brush As New SolidBrush(textColor)
                g.Clear(Color.Transparent)
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
                For cell = 0 To SlimDXCommon.FontCharacters.Length - 1
                    Dim x = (cell Mod cellsPerRow) * SlimDXCommon.FontCellSize
                    Dim y = (cell \ cellsPerRow) * SlimDXCommon.FontCellSize
                    g.DrawString(SlimDXCommon.FontCharacters(cell), font, brush, x - 1, y)
                Next
            End Using
            Return BitmapTexture(device, bmp)
        End Using
    End Function

    ''' <summary>
    ''' The named picture of the resources as a texture, or Nothing when the resources don't
    ''' hold it.
    ''' </summary>
    Private Shared Function ResourceTexture(device As Device, name As String) As Texture
        Dim picture As Bitmap
        Try
            picture = TryCast(My.Resources.ResourceManager.GetObject(name, My.Resources.Culture), Bitmap)
        Catch ex As System.Resources.MissingManifestResourceException
            Return Nothing
        End Try
        If picture Is Nothing Then Return Nothing
        Return BitmapTexture(device, picture)
    End Function

    ''' <summary>
    ''' A texture holding the pixels of picture (A8R8G8B8).
    ''' </summary>
    Private Shared Function BitmapTexture(device As Device, picture As Bitmap) As Texture
        Dim texture As New Texture(device, picture.Width, picture.Height, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
        Dim rect = New Rectangle(0, 0, picture.Width, picture.Height)
        Dim bits = picture.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Try
            Dim row(picture.Width * 4 - 1) As Byte
            Dim locked = texture.LockRectangle(0, LockFlags.None)
            For y = 0 To picture.Height - 1
                System.Runtime.InteropServices.Marshal.Copy(bits.Scan0 + y * bits.Stride, row, 0, row.Length)
                locked.Data.Position = y * locked.Pitch
                locked.Data.Write(row, 0, row.Length)
            Next
            texture.UnlockRectangle(0)
        Finally
            picture.UnlockBits(bits)
        End Try
        Return texture
    End Function
#End Region

    ''' <summary>
    ''' Draws the view and saves it as a picture (PNG, or BMP, JPEG or GIF by the file's
    ''' extension): the render panel as shown, with what lies over it. Returns False when the
    ''' picture could not be made or saved.
    ''' </summary>
    Public Function RenderToFile(fileName As String) As Boolean
        Try
            Dim form As frmMain = frmMain
            RefreshAll(True, False, Nothing, False)
            Dim panel = form.pnlRender
            If panel.ClientSize.Width <= 0 OrElse panel.ClientSize.Height <= 0 Then Return False
            Using bmp As New Bitmap(panel.ClientSize.Width, panel.ClientSize.Height, PixelFormat.Format32bppArgb)
                panel.DrawToBitmap(bmp, New Rectangle(Point.Empty, panel.ClientSize))
                Dim format As ImageFormat
                Select Case System.IO.Path.GetExtension(fileName).ToLowerInvariant()
                    Case ".bmp" : format = ImageFormat.Bmp
                    Case ".jpg", ".jpeg" : format = ImageFormat.Jpeg
                    Case ".gif" : format = ImageFormat.Gif
                    Case Else : format = ImageFormat.Png
                End Select
                bmp.Save(fileName, format)
            End Using
            Return True
        Catch ex As Exception
            DebugLog.GetInstance.AppendLine("RenderToFile " & fileName & ": " & ex.Message, DebugLog.LogLevel.Info)
            Return False
        End Try
    End Function

#Region "Time graph"
    ''' <summary>
    ''' Sets up the time graph for a new project: no curves, time along the bottom.
    ''' </summary>
    Public Sub InitializeGraph()
        Dim form As frmMain = frmMain
        Dim pane = form.graphTime.GraphPane
        pane.CurveList.Clear()
        pane.ZoomStack.Clear()
        pane.Title.IsVisible = False
        pane.XAxis.Title.Text = "Time (" & CommonCode.DefaultUnitSystem(QuantityType.Time).ToString & ")"
        pane.YAxis.Title.Text = ""
        pane.Y2Axis.Title.Text = ""
        For Each ax As ZedGraph.Axis In {pane.XAxis, pane.YAxis, pane.Y2Axis}
            SetAxisAutoScale(ax)
        Next
        form.ApplyGraphGridLines()
        pane.AxisChange()
        form.graphTime.Refresh()
    End Sub

    ''' <summary>
    ''' Lets ZedGraph choose the axis range and steps from the curves.
    ''' </summary>
    Public Shared Sub SetAxisAutoScale(ax As ZedGraph.Axis)
        ax.Scale.MinAuto = True
        ax.Scale.MaxAuto = True
        ax.Scale.MajorStepAuto = True
        ax.Scale.MinorStepAuto = True
    End Sub

    ''' <summary>
    ''' Undoes all zooming of the time graph.
    ''' </summary>
    Public Sub ResetTimeGraphZoom()
        Dim form As frmMain = frmMain
        Dim pane = form.graphTime.GraphPane
        pane.ZoomStack.Clear()
        For Each ax As ZedGraph.Axis In {pane.XAxis, pane.YAxis, pane.Y2Axis}
            SetAxisAutoScale(ax)
        Next
        pane.AxisChange()
        form.graphTime.Refresh()
    End Sub

    ''' <summary>
    ''' The latest time worth graphing (native units): the model's time period when it has one,
    ''' otherwise the end of the time graph's axis.
    ''' </summary>
    Public Function GraphMaxTime() As Double
        Dim settings = CommonCode.Project?.Timeline.PreProcessorTimeStepSettings
        If settings IsNot Nothing AndAlso settings.HasTimePeriod Then Return settings.TimePeriod
        Dim form As frmMain = frmMain
        Return form.graphTime.GraphPane.XAxis.Scale.Max
    End Function

    ''' <summary>
    ''' Shows one graph of curves against time on the time graph, replacing any graph shown
    ''' before for the same owner and configuration. labelsAndPoints holds, for each curve, its
    ''' label and then its points (ZedGraph.PointPairList), in unit.
    ''' </summary>
    Public Sub AddTimeGraphCurve(owner As Object, configuration As ConfigurationClass, unit As UnitClass, ParamArray labelsAndPoints() As Object)
        Dim curves As New List(Of TimelineCurve)
        For i = 0 To labelsAndPoints.Length - 2 Step 2
            curves.Add(New TimelineCurve(CStr(labelsAndPoints(i)), CType(labelsAndPoints(i + 1), ZedGraph.PointPairList)))
        Next
        Dim identity = Tuple.Create(Of String, ConfigurationClass, Object)("owner", configuration, owner)
        CommonCode.Project.Timeline.Graphs.Add(curves, unit, CommonCode.MediumNumberFormat, identity)
        CommonCode.Project.Timeline.RenderControls(frmMain.graphTime)
    End Sub
#End Region

End Class
