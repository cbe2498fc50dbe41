''' <summary>
''' Chooses which CCX element type name is written for the elements of one shape in a selection.
''' </summary>
Partial Friend Class frmCustomElementType

    ''' <summary>
    ''' The type name is written into the input deck, so it cannot be blank or hold spaces or commas.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim name = txtTypeName.Text.Trim
        If name = "" OrElse name.IndexOfAny({" "c, ","c}) >= 0 Then
            MsgBox("Enter the CCX element type, for example C3D8I.", MsgBoxStyle.Exclamation)
            txtTypeName.Focus()
            Return
        End If
        txtTypeName.Text = name
        DialogResult = DialogResult.OK
    End Sub
End Class
