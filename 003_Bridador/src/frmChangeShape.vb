''' <summary>
''' Changes the order of the selected elements (all if none are selected): linear elements lose
''' their midside nodes, quadratic ones gain straight-sided midside nodes. The caller takes the
''' undo point before showing it.
''' </summary>
Partial Friend Class frmChangeShape

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim model = CommonCode.Project.ModelerModel
        Dim elements = model.SelectedElements(True, True)
        If optLinear.Checked Then
            For Each elemId In elements
                MeshTools.ReduceElementOrder(model, elemId)
            Next
        Else
            MeshTools.ChangeElementOrder(model, elements, True, True, New SlowThreadBgw())
        End If
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        DialogResult = DialogResult.OK
    End Sub
End Class
