' Handles exceptions raised on the Windows Forms UI thread and turns them into error messages.
' ExceptionHandler takes one of three paths. It drops a NotImplementedException from
' GraphicsPath.IsOutlineVisible. It shows a temp-folder message when a DirectoryNotFoundException
' names CommonCode.TempFolder and that folder is gone. Otherwise it shows a general error dialog.
' Every shown message goes through ShowError, which logs it at Fatal level before displaying
' FrmError.
Imports System.IO
Imports System.Threading

Class CustomExceptionHandler

  Public Sub ExceptionHandler(ByVal sender As Object, ByVal t As ThreadExceptionEventArgs)
    Dim ex As Exception = t.Exception
    ' TargetSite is checked for Nothing before its type and name are read.
    If TypeOf (ex) Is NotImplementedException AndAlso ex.TargetSite IsNot Nothing AndAlso ex.TargetSite.ReflectedType.ToString().StartsWith("System.Drawing.Drawing2D.GraphicsPath") AndAlso ex.TargetSite.Name.StartsWith("IsOutlineVisible") Then
      ' ignore this - ignoring it is the best known solution.
    ElseIf TypeOf (ex) Is DirectoryNotFoundException AndAlso ex.Message.Contains(CommonCode.TempFolder) AndAlso Not Directory.Exists(CommonCode.TempFolder) Then
      ShowTempFolderDialog(ex)
    Else
      ShowErrorDialog(ex, True)
    End If
  End Sub

  Public Sub ShowErrorDialog(ByVal ex As Exception, ByVal hasMainForm As Boolean)
    Dim MyMessage As String = "Error. Please save your work in a different file, close Bridador and report this to support@vendor.example" + vbCrLf + vbCrLf +
                ex.Message + vbCrLf + vbCrLf +
                "Version " + (37).ToString() + vbCrLf +
                ex.GetType().ToString() + vbCrLf +
                CleanStackTrace(ex.StackTrace)

    ShowError(MyMessage, hasMainForm)
  End Sub

  Private Sub ShowTempFolderDialog(ByVal ex As Exception)
    Dim MyMessage As String = "Error. The temporary folder created by Bridador, " + vbCrLf + vbCrLf +
      CommonCode.TempFolder + vbCrLf + vbCrLf +
      "no longer exists. It may have been deleted by another application. Please save your work in a different file and restart Bridador." + vbCrLf + vbCrLf +
      "Version " + (37).ToString() + vbCrLf

    ShowError(MyMessage, True)
  End Sub

  Public Sub ShowError(ByVal errorMessage As String, ByVal hasMainForm As Boolean)
    DebugLog.GetInstance.AppendLine(errorMessage, DebugLog.LogLevel.Fatal)
    Dim errorForm As New FrmError()
    errorForm.TxtMessage.Text = errorMessage
    ' When there is a main form, the form opens through UIState.ShowForm. Without one, it opens as
    ' a standalone modal dialog.
    If hasMainForm Then
      UIState.ShowForm(errorForm, True, Nothing)
    Else
      errorForm.ShowDialog()
    End If
    ' Move the cursor to the top-left corner of the screen.
    System.Windows.Forms.Cursor.Position = New System.Drawing.Point(0, 0)
  End Sub

End Class
