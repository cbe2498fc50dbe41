''' <summary>
''' Shows an error message in a box the user can read in full and copy.
''' </summary>
Partial Friend Class FrmError

    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        If TxtMessage.Text <> "" Then Clipboard.SetText(TxtMessage.Text)
    End Sub
End Class
