Imports System.Globalization
Imports System.Threading

Public Module MainInterface

    '__________________________________________________________________________________________
    '
    '       File operations
    '__________________________________________________________________________________________

    ''' <summary>
    ''' Opens a project file.
    ''' </summary>
    ''' <param name="FileName">Name and path of the file.</param>
    ''' <param name="silent">If true, execute the solver automatically in restricted mode, and open the file in the UI (then exits automatically).
    ''' If false, execute the solver in full mode, and open the file in the solver UI.</param>
    ''' <remarks>Changes the thread culture to the invariant culture (so inputs can be parsed correctly independently of the user preferences)</remarks>
    Public Sub OpenFile(ByVal FileName As String, ByVal silent As Boolean)

        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture

        If FileName IsNot Nothing Then
            Try

                CommonCode.AutoCloseSolver = silent
                CommonCode.Project = New ProjectClass(FileName)

            Catch ex As Exception
                If Not silent Then MsgBox("Error opening file " & FileName & Chr(13) + Chr(10) + Chr(13) + Chr(10) + ex.Message)
            End Try
            If Not silent AndAlso CommonCode.Project IsNot Nothing AndAlso CommonCode.Project.CameFromV78File Then
                Dim myDialog As New frmImportv78
                myDialog.ShowDialog()
            End If

        End If
    End Sub

    Public Sub SaveBridador(ByVal fileName As String)
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        CommonCode.Project.SaveToFile(fileName, True, LimlFormatVersion.v8)
    End Sub
    Public Sub SaveLISA(ByVal fileName As String)
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        CommonCode.Project.SaveToFile(fileName, True, LimlFormatVersion.v7)
    End Sub

End Module
