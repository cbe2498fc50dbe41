Partial Class ProjectClass

    ''' <summary>
    ''' File → Open: reads fileName into a new project (any format the project constructor reads),
    ''' adds it to the recent files and makes it the program's project, which disposes this one.
    ''' When the file can't be read, OpenAFile has shown the error (unless silent) and this project
    ''' stays.
    ''' </summary>
    Public Sub OpenProjectFile(fileName As String, silent As Boolean)
        Dim opened As ProjectClass = CommonCode.OpenAFile(fileName, True, silent)
        If opened Is Nothing Then Return
        CommonCode.Project = opened
        frmMain.NewProject()
        CommonCode.WindowView?.RefreshAll()
    End Sub

End Class
