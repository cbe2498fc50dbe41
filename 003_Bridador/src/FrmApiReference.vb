''' <summary>
''' Shows the reference of the scripting API (mw and solution), generated from the API classes.
''' </summary>
Partial Friend Class FrmApiReference

    Private Sub FrmApiReference_Load(sender As Object, e As EventArgs) Handles Me.Load
        rtbReference.Rtf = DocGenerator.Generate(True)
    End Sub
End Class
