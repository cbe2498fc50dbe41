''' <summary>
''' Subdivides each selected element (or all, with none selected) into a given number of elements
''' along its local r, s and t directions.
''' </summary>
Partial Friend Class frmRefineCustom

    ''' <summary>
    ''' Each number of divisions must be a whole number of at least 1.
    ''' </summary>
    Private Function Divisions(box As TextBox, name As String, ByRef value As Integer) As Boolean
        If Not Integer.TryParse(box.Text.Trim, value) OrElse value < 1 Then
            MsgBox("Divisions in " & name & " must be a whole number of at least 1.", MsgBoxStyle.Exclamation)
            box.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Dim nr, ns, nt As Integer
        If Not Divisions(txtR, "r", nr) OrElse Not Divisions(txtS, "s", ns) OrElse Not Divisions(txtT, "t", nt) Then Return
        Dim model = CommonCode.Project.ModelerModel
        Dim elements = model.SelectedElements(True, True)
        If elements.Count = 0 Then
            MsgBox("There are no elements to refine.")
            Return
        End If
        CommonCode.Project.SaveForUndo()
        MeshTools.RefineCustom(model, elements, nr, ns, nt)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    Private Sub frmRefineCustom_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Hide()
    End Sub
End Class
