Option Strict On

Partial Class frmAbout
    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim version As String = "Mecway version " & 37
        lblVersion.Text = version
        Label1.Text = "© " & CommonCode.BuildDate.Year.ToString & " " & Label1.Text
    End Sub

    Private Sub LnkIntelLicense_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkIntelLicense.LinkClicked
        FrmLicenseText.ShowDialog()
    End Sub

    ''' <summary>
    ''' The modifier mask checks that both Ctrl and Shift are down, so the click still counts if Alt
    ''' is also held.
    ''' </summary>
    Private Sub lblVersion_Click(sender As Object, e As MouseEventArgs) Handles lblVersion.MouseClick
        ' Click on version while pressing Ctrl-Shift to show a secret option
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso
            (Control.ModifierKeys And (Keys.Shift Or Keys.Control)) = (Keys.Shift Or Keys.Control) Then
            MessageBox.Show("Time profiling enabled. Close Mecway to cancel.")
            TimeProfilingEnabled = True
        End If
    End Sub
End Class
