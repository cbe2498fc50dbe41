''' <summary>
''' Mirrors the selected nodes, or a copy of them with their elements, in a plane normal to X, Y
''' or Z. The mirrored elements are inverted so they are not turned inside out.
''' </summary>
Partial Friend Class frmMirror

    Private PositionControl As LoadComponentEditorSimple

    Private Sub frmMirror_Load(sender As Object, e As EventArgs) Handles Me.Load
        If PositionControl Is Nothing Then
            CommonCode.AddFormulaEditorControl(Controls, PositionControl, lblPosition, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            PositionControl.lblTitle.Text = "Position"
        End If
    End Sub

    Private Function Normal() As AxisType
        If optY.Checked Then Return AxisType.Y
        If optZ.Checked Then Return AxisType.Z
        Return AxisType.X
    End Function

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        If Not frmRotate.FormulaEditorsValid(PositionControl) Then Return
        Dim model = CommonCode.Project.ModelerModel
        If model.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes or elements first.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        ' The plane lies at the position on the normal axis.
        Dim origin As New VectorDouble
        origin(Normal()) = PositionControl.NativeValueConstant
        MirrorAboutPlane(model, Normal(), model.SelectedNodes(False, True), origin, chkCopy.Checked, False)
        CommonCode.DefaultUnitSystem.SuggestUnits(PositionControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmMirror_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
