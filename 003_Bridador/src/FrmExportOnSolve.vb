''' <summary>
''' Chooses the file a matrix or vector is exported to after solving, and its format.
''' </summary>
Partial Friend Class FrmExportOnSolve

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Using dialog As New SaveFileDialog
            dialog.FileName = TxtPath.Text
            dialog.OverwritePrompt = False
            If dialog.ShowDialog(Me) = DialogResult.OK Then TxtPath.Text = dialog.FileName
        End Using
    End Sub

    ''' <summary>
    ''' The export needs a file name.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If TxtPath.Text.Trim = "" Then
            MsgBox("Enter the file to export to.", MsgBoxStyle.Exclamation)
            TxtPath.Focus()
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
