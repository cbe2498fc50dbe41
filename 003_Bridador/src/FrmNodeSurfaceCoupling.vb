''' <summary>
''' Couples a node to a surface rigidly or by distributing its load. Surface rotations can only be
''' coupled with the distributing (RBE3) type.
''' </summary>
Partial Friend Class FrmNodeSurfaceCoupling

    Public Sub UpdateDetails()
        ChkSurfaceRotDofs.Enabled = OptRbe3.Checked
    End Sub

    Private Sub Type_CheckedChanged(sender As Object, e As EventArgs) Handles OptRigidBody.CheckedChanged, OptRbe3.CheckedChanged, OptKinematic.CheckedChanged, OptDistributing.CheckedChanged
        UpdateDetails()
    End Sub
End Class
