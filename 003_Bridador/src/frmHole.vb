''' <summary>
''' Cuts a round hole of a given radius through the mesh, centered on the one selected node and
''' along an axis parallel to X, Y or Z.
''' </summary>
Partial Friend Class frmHole

    ''' <summary>
    ''' Created on Load the first time, while still Nothing.
    ''' </summary>
    Private RadiusControl As LoadComponentEditorSimple

    Private Sub frmHole_Load(sender As Object, e As EventArgs) Handles Me.Load
        If RadiusControl Is Nothing Then
            ' The radius editor is placed at lblRadius, in the first quantity type and starting at
            ' 0.
            CommonCode.AddFormulaEditorControl(Controls, RadiusControl, lblRadius, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.HalfTitle)
            RadiusControl.lblTitle.Text = "Radius"
        End If
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        If Not frmRotate.FormulaEditorsValid(RadiusControl) Then Return
        Dim radius = RadiusControl.NativeValueConstant
        ' A radius of 0 passes formula validation but is refused here.
        If radius <= 0 Then
            MsgBox("Radius must be greater than zero.", MsgBoxStyle.Exclamation)
            Return
        End If
        Dim model = CommonCode.Project.ModelerModel
        Dim nodes = model.SelectedNodes(False, False)
        ' Both checks come before SaveForUndo, so a refused attempt leaves no undo point.
        If nodes.Count <> 1 Then
            MsgBox("Select one node at the center of the hole.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        ' The axis is Z when neither X nor Y is checked.
        Dim axis = VectorDouble.UnitAxis(If(optX.Checked, AxisType.X, If(optY.Checked, AxisType.Y, AxisType.Z)))
        MeshTools.Hole(model, nodes(0), axis, radius)
        CommonCode.DefaultUnitSystem.SuggestUnits(RadiusControl)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmHole_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        ' Hiding keeps the form and its radius for more holes.
        Hide()
    End Sub
End Class
