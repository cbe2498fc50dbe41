' Part of the main model form that exports an animation as an MPEG video, adds sample geometry and
' opens analysis dialogs. Video export renders each animation step to a temporary PNG, hands it to
' an MPEGFunctions encoder that gathers frame data in memory, then writes header, frame data and
' end marker to the chosen file. Geometry commands save an undo state, add entities to the line
' geometry, make the geometry active and refresh the view.
Imports Mecwayf
Imports SlimDX
Imports Bridador.MPEG
Imports System.IO

Partial Friend Class frmModel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' timeLineAnimation picks the timeline duration and flag, otherwise the UI state's; frames are
    ''' sampled at 30 per second.
    ''' </summary>
    Private Sub SaveVideoToFile(ByVal timeLineAnimation As Boolean)
        Dim MovieFilename As String
        Dim frameBitmap As Bitmap
        Dim fp As String
        Dim k As New MPEGFunctions
        Dim FrameWidth As Integer = 0
        Dim FrameHeight As Integer = 0
        Dim NumberFrames As Integer
        Dim Started As Date = Date.Now

        CommonDialog1Save.FileName = Project.SaveFileName
        CommonDialog1Save.Filter = "MPEG files|*.mpeg;*.mpg"
        CommonDialog1Save.FilterIndex = 1
        CommonDialog1Save.FileName = ""
        If CommonDialog1Save.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            fp = CommonDialog1Save.FileName
            MovieFilename = TempFolder & "capture.png"
            If timeLineAnimation Then
                ' For example, a 2.5 second duration gives 75 frames.
                NumberFrames = CInt(Project.Timeline.AnimationDuration * 30)
                Project.Timeline.IsAnimating = True
            Else
                NumberFrames = CInt(UIState.AnimationTime * 30)
                UIState.IsAnimating = True
            End If
            For i As Integer = 0 To NumberFrames - 1
                ' The fraction runs from 0 on the first frame to exactly 1 on the last; with 75
                ' frames frame 37 gets 0.5. The timeline is tried first and the UI state only when
                ' the timeline reports no update, and the view is refreshed only after an update.
                If Project.Timeline.AnimateUpdate(i / (NumberFrames - 1)) Then
                    WindowView.RefreshAll()
                ElseIf UIState.AnimateUpdate(i / (NumberFrames - 1)) Then
                    WindowView.RefreshAll()
                End If

                Status.Text = "Saving video frame " & (i + 1).ToString & "/" & NumberFrames.ToString
                Refresh()
                ' Every frame overwrites the same temporary PNG. The bitmap is disposed after
                ' encoding because a Bitmap loaded from a file keeps it locked, which would block
                ' the next render.
                WindowView.RenderToFile(MovieFilename)
                frameBitmap = New Bitmap(MovieFilename)

                ' Only the last frame's size reaches the header, so all frames are expected to
                ' share one size.
                FrameWidth = frameBitmap.Width
                FrameHeight = frameBitmap.Height

                k.MpegMakeFrame(frameBitmap, i)
                frameBitmap.Dispose()
            Next i
            ' The encoder holds all frames in memory until the loop ends, because the header needs
            ' the total byte count first.
            Dim movieStream As MemoryStream = k.getMS
            Dim stringbits As Byte() = movieStream.ToArray

            Dim br As New BinaryWriter(File.Create(fp))
            ' The header gets the average bytes per frame by integer division and the frame size
            ' rounded down to multiples of 16, e.g. 1000x750 becomes 992x736. Header, data and end
            ' marker must be written in this order.
            k.MpegWriteHeader(stringbits.Length \ NumberFrames, br, FrameWidth \ 16 * 16, FrameHeight \ 16 * 16)
            br.Write(stringbits)
            k.MpegWriteEnd(br)

            ' Clears the flag set before the loop so the display leaves animation mode.
            If timeLineAnimation Then
                Project.Timeline.IsAnimating = False
            Else
                UIState.IsAnimating = False
            End If
            WindowView.RefreshAll()
        End If
    End Sub

    Private Sub NewPointToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewPointToolStripMenuItem.Click
        Dim Pos As Double()

        ' Returns the three coordinates, or Nothing on cancel, in which case no undo state is
        ' saved and nothing changes.
        Pos = CustomInputBox("New point", Nothing, _
                             "X", 0, QuantityType.First, _
                             "Y", 0, QuantityType.First, _
                             "Z", 0, QuantityType.First)
        If Pos IsNot Nothing Then
            Project.SaveForUndo()
            Dim Loc As New VectorDouble(Pos(0), Pos(1), Pos(2))
            Project.Geometry.LineGeometry.AddEntity(New GeomPoint(Loc))
            Project.SetGeometryActive()
            WindowView.RefreshAll()
        End If
    End Sub

    Private Sub NewLineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewLineToolStripMenuItem.Click
        ' Both points are added before the line that references them.
        Project.SaveForUndo()
        Dim Loc As New VectorDouble(0, 0, 0)
        Dim p1 As New GeomPoint(Loc)
        Project.Geometry.LineGeometry.AddEntity(p1)
        Loc = New VectorDouble(1, 2, 3)
        Dim p2 As New GeomPoint(Loc)
        Project.Geometry.LineGeometry.AddEntity(p2)
        Project.Geometry.LineGeometry.AddEntity(New GeomLine(p1, p2))
        Project.SetGeometryActive()
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Points come first, then the two arcs and two lines built from them, then the area from those
    ''' four edges, so every entity is added after what it refers to.
    ''' </summary>
    Private Sub NewAreaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewAreaToolStripMenuItem.Click
        Project.SaveForUndo()
        Dim Loc As New VectorDouble(0, 0, 0)

        Dim p5 As New GeomPoint(Loc)
        Loc = New VectorDouble(2, 0, 0)
        Dim p6 As New GeomPoint(Loc)
        Loc = New VectorDouble(3, 2, 0)
        Dim p7 As New GeomPoint(Loc)
        Loc = New VectorDouble(0, 2, 0)
        Dim p8 As New GeomPoint(Loc)
        Loc = New VectorDouble(1, 0, 0)
        Dim p1 As New GeomPoint(Loc)
        Loc = New VectorDouble(1.5, 2, 0)
        Dim p2 As New GeomPoint(Loc)
        Loc = New VectorDouble(1, 0, -1)
        Dim p3 As New GeomPoint(Loc)
        Loc = New VectorDouble(1, 1, 0)
        Dim p4 As New GeomPoint(Loc)
        Project.Geometry.LineGeometry.AddEntity(p5)
        Project.Geometry.LineGeometry.AddEntity(p6)
        Project.Geometry.LineGeometry.AddEntity(p7)
        Project.Geometry.LineGeometry.AddEntity(p8)
        Project.Geometry.LineGeometry.AddEntity(p1)
        Project.Geometry.LineGeometry.AddEntity(p2)
        Project.Geometry.LineGeometry.AddEntity(p3)
        Project.Geometry.LineGeometry.AddEntity(p4)
        Dim s1, s2, s3, s4 As IGeomEntity1D
        s1 = New GeomArc(p1, p5, p3, Math.PI)
        s2 = New GeomLine(p6, p7)
        s3 = New GeomArc(p2, p7, p4, Math.PI)
        s4 = New GeomLine(p8, p5)
        Project.Geometry.LineGeometry.AddEntity(s1)
        Project.Geometry.LineGeometry.AddEntity(s2)
        Project.Geometry.LineGeometry.AddEntity(s3)
        Project.Geometry.LineGeometry.AddEntity(s4)

        Project.Geometry.LineGeometry.AddEntity(New GeomArea(s1, s2, s3, s4))
        Project.SetGeometryActive()
        WindowView.RefreshAll()
    End Sub

    Private Sub mnuStressLinearization_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStressLinearization.Click
        CommonCode.UIState.ShowForm(frmStressLinearization, True)
    End Sub

    Private Sub mnuVolumeIntegral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVolumeIntegral.Click
        ' One integral form serves both commands; MeanMode must be set before the form is shown.
        frmIntegral.MeanMode = False
        CommonCode.UIState.ShowForm(frmIntegral, True)
    End Sub

    Private Sub mnuMean_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMean.Click
        frmIntegral.MeanMode = True
        CommonCode.UIState.ShowForm(frmIntegral, True)
    End Sub

    Private Sub SweepToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSweep.Click
        CommonCode.UIState.ShowForm(frmSweep, False)
    End Sub
End Class
