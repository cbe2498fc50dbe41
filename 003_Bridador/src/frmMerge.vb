' Merges nodes that lie close together among the modeler's selected nodes, using a tolerance the
' user enters, after saving an undo point. The merge runs on a background thread. The checkbox
' both picks the example picture and is passed to the merge, and a user close only hides the
' dialog.
Option Strict On
Option Explicit On 

Friend Class frmMerge
    Private ToleranceControl As LoadComponentEditorSimple


    Private Sub frmMerge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AddFormulaEditorControl(Controls, ToleranceControl, txtTolerance, QuantityType.First, 0.0, LoadComponentEditorSimple.StyleType.ValueEditor)
        ' Called directly so the example picture matches the checkbox's starting state.
        chkDontMove_CheckedChanged(Nothing, Nothing)
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Project.SaveForUndo()
        DefaultUnitSystem.SuggestUnits(ToleranceControl)
        ' Tolerance and checkbox are read here, on the UI thread, before the lambda runs on the
        ' worker.
        Dim tolerance = ToleranceControl.NativeValueConstant
        Dim dontMove = chkDontMove.Checked
        SlowThread.Run(Sub(bgw)
                           Bridador.MeshTools.MergeNearbyNodes(Project.ModelerModel, tolerance, Project.ModelerModel.SelectedNodes(True, True), dontMove, False, bgw)
                       End Sub, Nothing, False)
    End Sub
    Private Sub chkDontMove_CheckedChanged(sender As Object, e As EventArgs) Handles chkDontMove.CheckedChanged
        If chkDontMove.Checked Then
            picExample.Image = My.Resources.mergeB
        Else
            picExample.Image = My.Resources.mergeA
        End If
    End Sub

    Private Sub frmMerge_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Cancelling and hiding keeps this form instance alive instead of disposing it.
            e.Cancel = True
            cmdClose_Click(Nothing, Nothing)
        End If
    End Sub


    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub



End Class
