''' <summary>
''' Fills three text boxes with the surrounding and edited text and sets the length unit to mm.
''' </summary>
Friend Class frmGmshEditor

    Public Sub SetupForm(ByVal beforeText As String, ByVal editingText As String, ByVal afterText As String)
        txtBefore.Text = beforeText
        txtText.Text = editingText
        txtAfter.Text = afterText
        txtLengthUnit.Text = "mm"
    End Sub

End Class
