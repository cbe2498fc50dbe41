''' <summary>
''' Issues positive IDs. GetNew returns the lowest unused ID, starting at 1. SetUsed reserves an ID,
''' throws on duplicates or non-positive values, and moves FirstFreeID past IDs already taken.
''' </summary>
Friend Class UniqueIdGenerator
    Private FirstFreeID As Integer = 1
    Private UsedIds As New Dictionary(Of Integer, Integer)

    Function GetNew() As Integer
        Dim newone As Integer = FirstFreeID
        SetUsed(newone)
        Return newone
    End Function

    Sub SetUsed(ByVal id As Integer)
        If UsedIds.ContainsKey(id) Or id <= 0 Then Throw New Exception("E257235 ID conflict " & id & " " & FirstFreeID & ".")
        UsedIds(id) = 0
        While UsedIds.ContainsKey(FirstFreeID)
            FirstFreeID += 1
        End While
    End Sub

End Class
