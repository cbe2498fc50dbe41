' Dialog for offline activation or deactivation. The constructor builds the designer controls.
' SetupOptions then enables the save button and sets the title, the button caption and the step 1
' and step 3 instructions for the chosen mode, with True meaning activation and False meaning
' deactivation.
Partial Friend Class frmActivationFile
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetupOptions(ByVal activate As Boolean)
        cmdSave.Enabled = True
        If activate Then
            Me.Text = "Offline Activation"
            cmdSave.Text = "Save activation request file"
            Label1.Text = "Step 1) Save the activation request file to a convenient location."
            Label3.Text = "Step 3) You will receive a response with a file attachment within 2 working days. Open this file according to instructions in the email to complete the activation."
        Else
            Me.Text = "Offline Deactivation"
            cmdSave.Text = "Save deactivation request file"
            Label1.Text = "Step 1) Save the deactivation request file to a convenient location."
            Label3.Text = "Step 3) You will receive a response within 2 working days after deactivation is complete."
        End If
    End Sub
End Class
