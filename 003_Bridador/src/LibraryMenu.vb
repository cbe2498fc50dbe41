''' <summary>
''' Class used to generate dropdown menu listing library components.
''' </summary>
''' <remarks></remarks>
Class LibraryMenu

    ' the root folder for the library
    Private RootPath As String

    ' subroutine called when a file is selected 
    Private FileSelectHandler As DelegateStringSub

    ''' <summary>
    ''' Only stores the root folder and the callback; nothing is read from disk until GenerateMenu
    ''' is called.
    ''' </summary>
    Sub New(path As String, fileSelectHandler As DelegateStringSub)
        RootPath = path
        Me.FileSelectHandler = fileSelectHandler
    End Sub

    Public Sub GenerateMenu(menuContents As ToolStripItemCollection)
        ' The populate call clears the collection first, so "[Empty]" appears only when the root
        ' has no folders or files, or cannot be listed.
        If Not PopulateOneImportLibraryMenu(menuContents, RootPath) Then
            menuContents.Add("[Empty]")
        End If
        menuContents.Add(New ToolStripSeparator)
        ' This handler changes only the saved setting, not RootPath of this instance.
        menuContents.Add("Set library location...", Nothing, AddressOf SetLibraryLocation_Click)
    End Sub

    ''' <summary>
    ''' Lists subfolders first, then files, each group sorted by full path. Returns True once at
    ''' least one item is added, so a failed or empty listing returns False.
    ''' </summary>
    Private Function PopulateOneImportLibraryMenu(menu As ToolStripItemCollection, path As String) As Boolean
        menu.Clear()
        Dim objectsList As String()
        Dim ReturnValue As Boolean = False

        Try
            objectsList = IO.Directory.GetDirectories(path)
        Catch ex As Exception
            objectsList = Nothing
        End Try
        If Not objectsList Is Nothing Then
            Array.Sort(objectsList)
            For Each item In objectsList
                Dim filename As String = IO.Path.GetFileName(item)
                Dim thisMenuItem As New ToolStripMenuItem(filename)
                ' Tag keeps the full path, which the click and opening handlers read back.
                thisMenuItem.Tag = item
                menu.Add(thisMenuItem)
                ReturnValue = True

                thisMenuItem.Image = My.Resources.Folder

                ' A blank placeholder gives the folder its submenu arrow. Opening the submenu
                ' clears it and lists that folder, so subfolders load one level at a time.
                thisMenuItem.DropDownItems.Add("")
                AddHandler thisMenuItem.DropDownOpening, AddressOf LibrarySubmenu_Click
            Next
        End If
        Try
            ' Files are listed even if the folder listing failed.
            objectsList = IO.Directory.GetFiles(path)
        Catch ex As Exception
            objectsList = Nothing
        End Try
        If Not objectsList Is Nothing Then
            Array.Sort(objectsList)
            For Each item In objectsList
                Dim filename As String = IO.Path.GetFileName(item)
                Dim thisMenuItem As New ToolStripMenuItem(filename)
                thisMenuItem.Tag = item
                menu.Add(thisMenuItem)
                ReturnValue = True

                AddHandler thisMenuItem.Click, AddressOf LibraryFile_Click
            Next
        End If
        Return (ReturnValue)
    End Function

    Private Sub LibraryFile_Click(sender As ToolStripMenuItem, e As EventArgs)
        Dim path As String = CType(sender.Tag, String)
        FileSelectHandler(path)
    End Sub

    Private Sub LibrarySubmenu_Click(sender As ToolStripMenuItem, e As EventArgs)
        Dim path As String = CType(sender.Tag, String)
        ' Runs on every opening, so the submenu shows the folder as it is on disk at that moment.
        PopulateOneImportLibraryMenu(sender.DropDownItems, path)
    End Sub

    Private Sub SetLibraryLocation_Click(sender As ToolStripMenuItem, e As EventArgs)
        Dim OpenFolderDialog As New FolderBrowserDialog
        ' The dialog starts in the currently saved library folder.
        OpenFolderDialog.SelectedPath = My.Settings.LibraryPath
        If OpenFolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            My.Settings.LibraryPath = OpenFolderDialog.SelectedPath
        End If
    End Sub

End Class
