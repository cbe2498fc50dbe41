''' <summary>
''' Scales the selected nodes, or a copy of them with their elements, by a factor about a center.
''' </summary>
Partial Friend Class frmScale

    ''' <summary>
    ''' These editors are kept across hides, so the center and factor entered last are still there
    ''' when the form is shown again.
    ''' </summary>
    Private CenterXControl, CenterYControl, CenterZControl, FactorControl As LoadComponentEditorSimple

    Private Sub frmScale_Load(sender As Object, e As EventArgs) Handles Me.Load
        If FactorControl Is Nothing Then
            CommonCode.AddFormulaEditorControl(Controls, CenterXControl, lblX, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterYControl, lblY, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CommonCode.AddFormulaEditorControl(Controls, CenterZControl, lblZ, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            ' The factor starts at 1.0.
            CommonCode.AddFormulaEditorControl(Controls, FactorControl, lblFactor, QuantityType.Dimensionless, 1.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            CenterXControl.lblTitle.Text = "X"
            CenterYControl.lblTitle.Text = "Y"
            CenterZControl.lblTitle.Text = "Z"
            FactorControl.lblTitle.Text = "Factor"
        End If
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        If Not frmRotate.FormulaEditorsValid(FactorControl, CenterXControl, CenterYControl, CenterZControl) Then Return
        Dim factor = FactorControl.NativeValueConstant
        ' Zero would collapse every node onto the center. A negative factor would turn the nodes
        ' through the center.
        If factor <= 0 Then
            MsgBox("The factor must be greater than zero.", MsgBoxStyle.Exclamation)
            Return
        End If
        Dim model = CommonCode.Project.ModelerModel
        ' Only the count is needed here. The list is fetched again below for the actual work.
        If model.SelectedNodes(False, True).Count = 0 Then
            MsgBox("Select nodes or elements first.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        Dim selection As IEnumerable(Of Integer) = model.SelectedNodes(False, True)
        ' With copy, the loop moves only the node ids that CopyMesh returns, so the original nodes
        ' stay where they were.
        If chkCopy.Checked Then selection = MeshTools.CopyMesh(model, model.SelectedNodes(False, True), Nothing)
        Dim center As New VectorDouble(CenterXControl.NativeValueConstant, CenterYControl.NativeValueConstant, CenterZControl.NativeValueConstant)
        For Each nodeId In selection
            ' Each node becomes center + factor × (node − center): with center (1, 0, 0) and
            ' factor 2, node (2, 0, 0) goes to (3, 0, 0).
            model.Mesh.Coordinates(nodeId) = model.Mesh.Coordinates(nodeId).Minus(center).Times(factor).Plus(center)
        Next
        CommonCode.DefaultUnitSystem.SuggestUnits(CenterXControl, CenterYControl, CenterZControl, FactorControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmScale_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
