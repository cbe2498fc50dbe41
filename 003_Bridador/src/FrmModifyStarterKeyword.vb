''' <summary>
''' Fills a list box with RadiossWriter.AllowedStarterKeywords, preselects a given keyword, sets
''' single or multiple selection and sizes the list to sit above the OK button. SelectedKeyword
''' reads the choice back only from a single-select list.
''' </summary>
Public Class FrmModifyStarterKeyword
    Private Shared Sub PopulateKeywordList(ByVal list As ListBox, ByVal selectedKeyword As String)
        list.Items.Clear()

        For Each keyword As String In RadiossWriter.AllowedStarterKeywords
            list.Items.Add(keyword)
        Next

        ' The first keyword is selected before the lookup, so an unknown keyword, for which
        ' IndexOf gives -1, still leaves a selection.
        list.SelectedIndex = 0
        Dim index As Integer = System.Array.IndexOf(RadiossWriter.AllowedStarterKeywords, selectedKeyword)
        If index >= 0 Then
            list.SelectedIndex = index
        End If
    End Sub

    Public Sub PopulateList(ByVal singleSelect As Boolean, ByVal selectedKeyword As String)
        PopulateKeywordList(LstKeywords, selectedKeyword)

        If singleSelect Then
            LstKeywords.SelectionMode = SelectionMode.One
        Else
            LstKeywords.SelectionMode = SelectionMode.MultiExtended
        End If

        ' Stretches the list down to 5 pixels above the OK button.
        LstKeywords.Height = cmdOK.Top - LstKeywords.Top - 5
    End Sub

    Public Shared Function SelectedKeyword(ByVal list As ListBox) As String
        ' Throws for multi-select lists; otherwise returns Nothing unless exactly one item is
        ' selected.
        If list.SelectionMode <> SelectionMode.One Then
            Throw New Exception("E043428")
        End If
        If list.SelectedItems.Count = 1 Then
            SelectedKeyword = list.SelectedItem.ToString
        Else
            SelectedKeyword = Nothing
        End If
    End Function
End Class
