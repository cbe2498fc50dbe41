''' <summary>
''' Prepares a dialog for coupling degrees of freedom. StartUp fills the master and slave pickers
''' with the same load type names that the model marks useful, clears their text and lists the
''' selected nodes compactly. Picking a specific type in either box turns off the all-pairs option.
''' </summary>
Friend Class frmCoupledDOFEdit

    Public Sub StartUp(ByVal model As ModelData)
        cboDOFM.Items.Clear()
        cboDOFS.Items.Clear()
        chkAllPairs.Enabled = True
        chkAllPairs.Checked = True

        ' The loop runs through MaxTypes itself, because the bounds of a For loop are inclusive.
        For t As PointLoad.PointLoadType = PointLoad.PointLoadType.ForceX To PointLoad.PointLoadType.MaxTypes
            If model.ValidityCoupledDOF(t) = VALID.USEFUL Then
                cboDOFM.Items.Add(PointLoad.TypeToTypeName(t))
                cboDOFS.Items.Add(PointLoad.TypeToTypeName(t))
            End If
        Next
        cboDOFM.SelectedText = ""
        cboDOFS.SelectedText = ""
        cboDOFM.Text = ""
        cboDOFS.Text = ""

        txtNodeS.Text = CommonUtilities.GenerateCompactList(model.SelectedNodes(False, True), 0)
    End Sub

    Private Sub cboDOFM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDOFM.SelectedIndexChanged
        chkAllPairs.Checked = False
    End Sub

    Private Sub cboDOFS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDOFS.SelectedIndexChanged
        chkAllPairs.Checked = False
    End Sub
End Class
