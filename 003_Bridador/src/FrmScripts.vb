''' <summary>
''' Chooses the Python scripts listed in the Tools menu. The list is kept in My.Settings.Scripts.
''' </summary>
Partial Friend Class FrmScripts

    ''' <summary>
    ''' The listed scripts, sorted by file name as they appear in the menu.
    ''' </summary>
    Public Shared ReadOnly Property SortedPaths As List(Of String)
        Get
            ' Settings entries are copied into a new list, so sorting never reorders the stored
            ' collection. When no setting exists, the result is empty.
            Dim result As New List(Of String)
            If My.Settings.Scripts IsNot Nothing Then
                For Each path In My.Settings.Scripts
                    result.Add(path)
                Next
            End If
            ' Sorting uses only the file name, ignoring case: "D:\x\Alpha.py" comes before
            ' "C:\a\beta.py". OrderBy is stable, so equal names in different folders keep their
            ' stored order.
            Return result.OrderBy(Function(p) IO.Path.GetFileName(p), StringComparer.CurrentCultureIgnoreCase).ToList
        End Get
    End Property

    Private Sub FrmScripts_Load(sender As Object, e As EventArgs) Handles Me.Load
        RefreshList()
    End Sub

    Private Sub RefreshList()
        lstScripts.Items.Clear()
        lstScripts.Items.AddRange(SortedPaths.ToArray)
        ' Remove is enabled only when at least one script is listed.
        cmdRemove.Enabled = lstScripts.Items.Count > 0
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Using dialog As New OpenFileDialog
            dialog.Filter = "Python scripts (*.py)|*.py|All files (*.*)|*.*"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The collection is created on first use. Contains compares strings exactly, so paths
            ' differing only in case are both added.
            If My.Settings.Scripts Is Nothing Then My.Settings.Scripts = New Specialized.StringCollection
            If Not My.Settings.Scripts.Contains(dialog.FileName) Then My.Settings.Scripts.Add(dialog.FileName)
        End Using
        RefreshList()
    End Sub

    Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click
        ' With nothing selected, the user is told to select a script and nothing is removed.
        If lstScripts.SelectedItem Is Nothing Then
            MsgBox("Select a script to remove.")
            Return
        End If
        ' The list shows the stored path strings unchanged, so the selected item matches its entry
        ' in settings.
        My.Settings.Scripts.Remove(CStr(lstScripts.SelectedItem))
        RefreshList()
    End Sub
End Class
