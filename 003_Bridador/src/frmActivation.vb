' Shows whether the product is activated and lets the user activate it with a product key or
' deactivate it. Each button handler ends by calling RefreshInfo, which reruns the licence check
' and sets the text box colour, its message and the enabled state of the two buttons, so that
' exactly one button is usable.
Partial Class frmActivation

    Private Sub RefreshInfo()
        Dim L As New ALicense
        Dim sStatus As String = Nothing, sDetail As String = Nothing
        Dim bUnlimitedStudent As Boolean = Nothing, bUseExpiry As Boolean = Nothing
        Dim dExpiry As Date = Nothing

        ' When the check passes, only the detail text is shown. When it fails, the status text
        ' comes first. The expiry and student flags are not used here.
        If L.MasterCheck(bUnlimitedStudent, bUseExpiry, dExpiry, sStatus, sDetail) Then
            txtUnlocked.BackColor = Color.LightGreen
            cmdActivate.Enabled = False
            cmdDeactivate.Enabled = True
            txtUnlocked.Text = sDetail
        Else
            txtUnlocked.BackColor = Color.Salmon
            cmdActivate.Enabled = True
            cmdDeactivate.Enabled = False
            txtUnlocked.Text = sStatus & vbCrLf & vbCrLf & sDetail
        End If
    End Sub

    Private Sub frmActivation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshInfo()
    End Sub

    Private Sub cmdDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeactivate.Click
        ' Both No and Cancel abort. Only Yes deletes the licence.
        If MsgBox("Are you sure you want to deactivate Bridador on this computer? You will need your product key to activate it again.", _
                    MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then Exit Sub

        Dim L As ALicense = New ALicense
        L.Delete()
        RefreshInfo()
    End Sub

    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click
        Dim sKey As String = InputBox("Enter product key")
        Dim u As String = Nothing
        If Not String.IsNullOrEmpty(sKey) Then
            Dim L As New ALicense(sKey)
            ' Only the status message is captured. The key is saved only if it passes the check;
            ' otherwise the status is shown and nothing is written.
            If L.MasterCheck(Nothing, Nothing, Nothing, u, Nothing) Then
                L.Save()
            Else
                MsgBox(u)
            End If
        End If
        ' Also runs after a cancelled or empty input, so the display always matches the stored
        ' licence.
        RefreshInfo()

    End Sub
End Class
