''' <summary>
''' Fills a list box with NastranWriter's allowed entry names, preselects a requested name, sets
''' single or multiple selection, and reads back the single chosen name.
''' </summary>
Public Class FrmModifyBulkDataEntry
    Private Shared Sub PopulateEntryNameList(ByVal list As ListBox, ByVal selectedEntryName As String)
        Dim i As Integer

        list.Items.Clear()
        For Each name As String In NastranWriter.AllowedEntryNames
            list.Items.Add(name)
        Next
        ' Defaults to the first name; if IndexOf finds no match it returns -1, so this default
        ' stays.
        list.SelectedIndex=0

        i=Array.IndexOf(NastranWriter.AllowedEntryNames, selectedEntryName)
        If i >= 0 Then
            list.SelectedIndex=i
        End If
    End Sub

    Public Sub PopulateList(ByVal singleSelect As Boolean, ByVal selectedEntryName As String)
        PopulateEntryNameList(lstEntryNames, selectedEntryName)

        If singleSelect Then
            lstEntryNames.SelectionMode = SelectionMode.One
        Else
            lstEntryNames.SelectionMode = SelectionMode.MultiExtended
        End If

        ' Stretches the list down to 5 pixels above the OK button.
        lstEntryNames.Height = cmdOK.Top - lstEntryNames.Top - 5
    End Sub

    Public Shared Function SelectedEntryName(ByVal list As ListBox) As String
        Dim ret As String

        ' Reading one name only fits single-select mode, so other modes throw.
        If (list.SelectionMode <> SelectionMode.One) Then
            Throw New Exception("E043427")
        End If

        If list.SelectedItems.Count = 1 Then
            ret = list.SelectedItem.ToString()
        Else
            ' With no selection, Nothing is returned for the caller to check.
            ret = Nothing
        End If

        SelectedEntryName = ret
   End Function
End Class
