''' <summary>
''' Shows the licence text of the bundled math library, as held in the program's resources.
''' </summary>
Partial Friend Class FrmLicenseText

    Private Sub FrmLicenseText_Load(sender As Object, e As EventArgs) Handles Me.Load
        TxtLicense.Text = My.Resources.MklLicenseCopy
        TxtLicense.Select(0, 0)
    End Sub
End Class
