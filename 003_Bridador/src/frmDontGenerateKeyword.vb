''' <summary>
''' Chooses a CCX keyword that Bridador should leave out of the input deck.
''' </summary>
Partial Friend Class frmDontGenerateKeyword

    Public Sub PopulateList(singleSelect As Boolean)
        frmModifyKeyword.PopulateKeywordList(lstKeywords, singleSelect, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing when no keyword is selected. Setting it selects that keyword, adding it to the list
    ''' if it is not there.
    ''' </summary>
    Public Property SelectedKeyword As String
        Get
            Return frmModifyKeyword.SelectedKeyword(lstKeywords)
        End Get
        Set(value As String)
            frmModifyKeyword.PopulateKeywordList(lstKeywords, lstKeywords.SelectionMode = SelectionMode.One, value)
        End Set
    End Property
End Class
