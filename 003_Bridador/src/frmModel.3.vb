' Event handlers for the main model window's menus and toolbar, plus its load and closing logic.
' Most editing commands follow the same path: call Project.SaveForUndo, then either open a dialog
' through UIState.ShowForm or change Project.MDLModel directly, then redraw with
' WindowView.RefreshAll. A user close is routed through the exit handler, which asks about a
' running solver and unsaved changes. On the later application-initiated close, the window
' placement is written to My.Settings. Load reads that placement back, but only if it still lands
' on a connected screen.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Partial Friend Class frmModel

    Inherits System.Windows.Forms.Form

    Public Sub Aboutbx_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles Aboutbx.Click
        UIState.ShowForm(frmAbout, True)
    End Sub

    Public Sub AddSingleNode_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles AddSingleNode.Click, _
                    BtnNode.Click
        ' The undo snapshot is taken before the dialog opens, so undo returns to the model as it
        ' was before any nodes were added.
        Project.SaveForUndo()
        UIState.ShowForm(frmNewNode, False)
    End Sub

    Public Sub AddSingle_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles AddSingle.Click, _
                    BtnAddElement.Click
        UIState.ShowForm(frmNewElement, False)
    End Sub

    Public Sub Between_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles BtnBetween.Click
        ' An empty selection is rejected before SaveForUndo, so no undo step is recorded when
        ' nothing would change.
        If Project.MDLModel.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes first")
        Else
            Project.SaveForUndo()
            InsertNodeBetween(Project.MDLModel, Project.MDLModel.SelectedNodes(False, True))
            WindowView.RefreshAll()
        End If
    End Sub

    Public Sub Scale_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs)
        Dim sResults() As Double
        Dim ScaleX, ScaleY, ScaleZ As Double
        ' A Nothing result skips everything. Otherwise the array holds the three factors in prompt
        ' order, indices 0 to 2. The defaults of 1 leave an axis unchanged.
        sResults = CustomInputBox("Scale", Nothing, _
            "Scale factor X", 1, QuantityType.Dimensionless, _
            "Scale factor Y", 1, QuantityType.Dimensionless, _
            "Scale factor Z", 1, QuantityType.Dimensionless)
        If sResults IsNot Nothing Then
            Project.SaveForUndo()
            ScaleX = sResults(0)
            ScaleY = sResults(1)
            ScaleZ = sResults(2)
            ' Every selected node gets the same factors. For example, entering 2, 1, 1 changes
            ' only the X scaling.
            For Each n As Integer In Project.MDLModel.SelectedNodes(True, True)
                ScaleNode(Project.MDLModel, n, ScaleX, ScaleY, ScaleZ)
            Next
            WindowView.RefreshAll()
        End If
    End Sub

    Public Sub ChangeTyp_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles BtnChange.Click
        Project.SaveForUndo()
        UIState.ShowForm(frmChangeShape, True)
        ' The view is redrawn once ShowForm returns, so changes made in the dialog appear.
        WindowView.RefreshAll()
    End Sub

    Public Sub ClipCopy_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles ClipCopy.Click
        Dim TempFile As String
        Dim i As System.Drawing.Bitmap
        ' TempFolder is joined by plain concatenation, so it must already end with a path
        ' separator.
        TempFile = TempFolder + "capture.png"
        WindowView.RenderToFile(TempFile)
        WindowView.RefreshAll()
        ' A Bitmap loaded from a file keeps that file locked until it is disposed. That is why
        ' Dispose comes before DeleteFile in the Finally block.
        i = New System.Drawing.Bitmap(TempFile)
        Try
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetImage(i)
        Finally
            i.Dispose()
            My.Computer.FileSystem.DeleteFile(TempFile)
        End Try
    End Sub

    Public Sub CopyMove_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles BtnCopyMove.Click
        Project.SaveForUndo()
        UIState.ShowForm(frmMove, True)
    End Sub

    Public Sub CopyRot_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles BtnCopyRotate.Click
        Project.SaveForUndo()
        UIState.ShowForm(frmRotate, True)
    End Sub

    Public Sub FitSurface_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs)
        UIState.ShowForm(frmSurfaceFit, True)
    End Sub

    Public Sub Delete_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles BtnDelete.Click, mnuDelete.Click
        Project.MDLModel.DeleteSelectedThings_Click()
    End Sub

    Public Sub EraseN_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs)
        Project.SaveForUndo()
        EraseUnusedNodes(Project.MDLModel, Project.MDLModel.SelectedNodes(True, True))
        WindowView.RefreshAll()
    End Sub

    Public Sub Exit_Renamed_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles Exit_Renamed.Click
        Dim AnswerStr As MsgBoxResult
        Dim NoExitReasons As String
        ' Each blocking condition appends one line here. An empty string means nothing is
        ' blocking, so the confirmation prompt is skipped.
        NoExitReasons = ""
        If frmSolver.IsBusy Then
            NoExitReasons += "Solver is running." + vbCrLf
        End If
        If NoExitReasons <> "" Then
            AnswerStr = MsgBox(NoExitReasons + vbCrLf + "Do you really want to quit?", MsgBoxStyle.OkCancel)
        Else
            AnswerStr = MsgBoxResult.Ok
        End If
        If AnswerStr = MsgBoxResult.Ok Then
            ' If PromptSaveChanges returns False, the application keeps running.
            If Project.PromptSaveChanges Then
                Application.Exit()
            End If
        End If
    End Sub

    Private Sub frmModel_FormClosing( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) _
            Handles Me.FormClosing
        With eventArgs
            Select Case .CloseReason
                ' A user close is cancelled and handed to the exit handler. Application.Exit then
                ' raises FormClosing again with a different CloseReason, which falls through to
                ' saving the settings. Without the Cancel, the window would close even when the
                ' user declines to quit.
                Case CloseReason.UserClosing
                    Exit_Renamed_Click(Exit_Renamed, New System.EventArgs())
                    .Cancel = True
                    Exit Sub
            End Select
        End With
        ' A minimized state is stored as Normal, so the next start does not open minimized.
        If Me.WindowState = FormWindowState.Minimized Then
            My.Settings.WindowState = FormWindowState.Normal
        Else
            My.Settings.WindowState = Me.WindowState
        End If
        If Me.WindowState = FormWindowState.Normal Then
            My.Settings.WindowSize = Me.Size
            My.Settings.WindowLocation = Me.Location
        Else
            My.Settings.WindowSize = Me.RestoreBounds.Size
            My.Settings.WindowLocation = Me.RestoreBounds.Location
        End If
        My.Settings.Save()
    End Sub

    Public Sub Fit_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles Fit.Click
        UIState.NoteNearMouse = ""
        Project.FitToScreen()
        WindowView.RefreshAll()
    End Sub

    Private Sub frmModel_Load( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
            Handles MyBase.Load
        Me.Icon = My.Resources.AppIcon
        Dim IfInside As Boolean
        Dim proposedWindowRect As Rectangle
        proposedWindowRect = New Rectangle(My.Settings.WindowLocation, My.Settings.WindowSize)
        IfInside = False
        ' The saved rectangle is kept if it overlaps any screen's working area. Take a saved
        ' location of (3000, 100) after a second monitor is removed, leaving a single screen 1920
        ' pixels wide. Nothing intersects, so the window falls back to default bounds.
        For Each s As Screen In Screen.AllScreens
            If s.WorkingArea.IntersectsWith(proposedWindowRect) Then
                IfInside = True
            End If
        Next
        If IfInside Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Size = My.Settings.WindowSize
            Me.Location = My.Settings.WindowLocation
            Me.WindowState = My.Settings.WindowState
        Else
            Me.StartPosition = FormStartPosition.WindowsDefaultBounds
        End If
        GraphicsWindow = CType(pnlRender.Handle.ToInt32(), IntPtr)
        GetRecentFiles()
        Me.mnuMeshTools.DropDown.Items.AddRange(MeshToolsMenu(True, True, True).ToArray) 'Add the mesh tools into the tool->mesh tools menu.
        Me.mnuMeshTools.DropDown.Items.Add(New ToolStripSeparator)
        ' The node/element list entry is appended after the mesh tools and a separator, so it
        ' always sits at the end of that menu.
        Me.mnuMeshTools.DropDown.Items.Add("Node/element li&st", Nothing, AddressOf Me.NodeElementListToolStripMenuItem_Click)
        AutoCloseSolver = False

        ' The default shape is set before ClearMouseClickInfo.
        DefaultShape = ShapeType.LINE2
        ClearMouseClickInfo()

        Try
            CommonDialog1Open.CustomPlaces.Add(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & "\Samples")
            CommonDialog1Open.CustomPlaces.Add(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & "\Tutorials")
        Catch
            ' I suspect this is the first call to Assembly.GetExecutingAssembly.Location. Calling subroutine in formSplash is ok
            ' but there it may not find the samples folder if it is blocked by folder security
        End Try

        ' The model is fitted to the view before the first redraw, so the initial view shows the
        ' whole model.
        Project.FitToScreen()
        WindowView.RefreshAll()

        Me.mnuLabs.Visible = LabsEnabled
        Me.mnuLineGeometry.Visible = False
        ' The animation timer starts only after the rest of the setup is finished.
        tmrAnimation.Start()
    End Sub

End Class
