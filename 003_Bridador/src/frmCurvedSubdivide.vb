''' <summary>
''' Saves an undo snapshot, then refines the model's selected elements using the three text-box
''' counts and redraws all views. Option buttons set each axis factor to zero, ln 3 or −ln 3, with
''' the negative one applied last. The other button closes the form.
''' </summary>
Public Class frmCurvedSubdivide

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Project.SaveForUndo()

        Dim K(2) As Double

        If optLx.Checked Then K(0) = Math.Log(3)
        If optLy.Checked Then K(1) = Math.Log(3)
        If optLz.Checked Then K(2) = Math.Log(3)

        If optIx.Checked Then K(0) = -Math.Log(3)
        If optIy.Checked Then K(1) = -Math.Log(3)
        If optIz.Checked Then K(2) = -Math.Log(3)

        MeshTools.RefineCustom(Project.MDLModel, Project.MDLModel.SelectedElements(True, True), ValInt(txtNx.Text), ValInt(txtNy.Text), ValInt(txtNz.Text), K(0), K(1), K(2))


        WindowView.RefreshAll()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
