' Lets the user choose an installation directory and link it by running that directory's COM
' registration batch file with elevation. On load, the combo box is filled with HomeDirectory
' values read from one machine-wide registry key per installed version, and the OK button gets the
' UAC shield. Any text change re-checks whether OK is enabled. OK saves the directory to settings
' only when the batch exits with code zero.
Imports Microsoft.Win32

Public Class FrmLinkRenvonix
    Private Sub FrmLinkRenvonix_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Stretches the combo box down to the top of Label1.
        CboRenvonixDirectory.Height = Label1.Top - CboRenvonixDirectory.Top
        CboRenvonixDirectory.Text = My.Settings.RenvonixDirectory

        Dim renvonixSubKey = "SOFTWARE\Renvonix, Inc.\Renvonix Design"
        Using renvonixKey = Registry.LocalMachine.OpenSubKey(renvonixSubKey)
            If renvonixKey IsNot Nothing Then
                For Each versionSubKey In renvonixKey.GetSubKeyNames
                    Using versionKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(renvonixSubKey & "\" & versionSubKey)
                        ' CStr of a missing value yields Nothing, so versions without
                        ' HomeDirectory add no entry.
                        Dim version As String = CStr(versionKey.GetValue("HomeDirectory"))
                        If version IsNot Nothing Then CboRenvonixDirectory.Items.Add(version)
                    End Using
                Next
            End If
        End Using
        ' Disabling the box keeps the placeholder message from being chosen as a directory.
        If CboRenvonixDirectory.Items.Count = 0 Then 'Renvonix is not installed
            CboRenvonixDirectory.Items.Add(RenvonixInterface.RenvonixName & " is not installed.")
            CboRenvonixDirectory.Enabled = False
        End If

        AddUACShield()
        UpdateEnabledNess()
    End Sub

#Region "Add UAC shield icon to button"
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage", SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Private Sub AddUACShield()
        ' Enable the shield icon for the OK button
        cmdOK.FlatStyle = Windows.Forms.FlatStyle.System
        ' Button message that shows the shield when lParam is nonzero; it needs the System flat
        ' style set above.
        Const BCM_SETSHIELD As Integer = &H160C
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(cmdOK.Handle, BCM_SETSHIELD, CType(0, IntPtr), CType(-1, IntPtr))
    End Sub
#End Region

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const subFolder = "Program"
        Const REGISTRATION_BAT = "registerCOMdlls.BAT"

        Dim directory = CboRenvonixDirectory.Text.Trim
        Dim programDir = IO.Path.Combine(directory, subFolder)
        Dim registerBAT As String = IO.Path.Combine(programDir, REGISTRATION_BAT)

        Dim success As Boolean = False
        Try
            Using myProcess As New Process
                myProcess.StartInfo.WorkingDirectory = programDir
                myProcess.StartInfo.FileName = "cmd.exe"
                ' cmd strips one outer quote pair, so for example /C ""C:\A
                ' B\Program\registerCOMdlls.BAT"" still runs a path containing spaces.
                myProcess.StartInfo.Arguments = "/C """"" + registerBAT + """"""
                myProcess.StartInfo.Verb = "runas"
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myProcess.Start()
                myProcess.WaitForExit()

                ' A nonzero exit is turned into an exception, so a failed batch and a failed
                ' start, such as declined elevation, get the same message.
                If (myProcess.ExitCode <> 0) Then
                    Throw New Exception("Exit code not zero.")
                End If
                success = True
            End Using
        Catch
            MsgBox("Error running " & registerBAT & " as administrator.")
        End Try
        If success Then
            ' Read before the setting is overwritten, so the restart notice appears only when
            ' replacing an earlier link after the interface was already created.
            Dim alreadyLinked As Boolean = Not String.IsNullOrEmpty(My.Settings.RenvonixDirectory)
            My.Settings.RenvonixDirectory = directory
            If alreadyLinked And RenvonixInterface.Instantiated Then
                MsgBox("Completed. Exit and restart Bridador for the change to take effect.")
            End If
        End If
    End Sub

    Private Sub CboRenvonixDirectory_TextChanged(sender As Object, e As EventArgs) Handles CboRenvonixDirectory.TextChanged
        UpdateEnabledNess()
    End Sub

    Private Sub UpdateEnabledNess()
        cmdOK.Enabled = CboRenvonixDirectory.Text.Trim() <> ""
    End Sub

End Class
