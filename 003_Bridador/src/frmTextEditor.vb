' Fills a reusable text editing dialog with a caller's title, introduction, starting text, an
' optional field guide and an optional unit note.
Imports System.Windows.Forms

Friend Class frmTextEditor
    Public Sub SetupForm(ByVal title As String, ByVal introduction As String,
                         ByVal initialText As String, ByVal fieldGuide As String,
                         ByVal unitNote As Boolean)
        Me.Text = title
        lblIntroduction.Text = introduction
        Label1.Visible = unitNote
        txtText.Text = initialText
        ' With no field guide, the guide box is hidden and the text box grows down to the guide's
        ' bottom edge to use its space.
        If String.IsNullOrEmpty(fieldGuide) Then
            TxtFieldGuide.Visible = False
            txtText.Height = TxtFieldGuide.Bottom - txtText.Top
        Else
            TxtFieldGuide.Visible = True
            TxtFieldGuide.Text = fieldGuide
        End If
    End Sub

End Class
