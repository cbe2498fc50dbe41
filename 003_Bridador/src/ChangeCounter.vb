''' <summary>
''' Tracks a change total. CheckChange returns True and updates the caller's Count snapshot when
''' Increment has run since that snapshot was taken.
''' </summary>
Public Class ChangeCounter
    Public Class Count
        Public Value As Long = 0
    End Class
    Private Value As New Count
    Public Sub Increment()
        Value.Value += 1
    End Sub
    Public Function CheckChange(ByVal previousCount As Count) As Boolean
        If Not Value.Value = previousCount.Value Then
            previousCount.Value = Value.Value
            Return True
        End If
        Return False
    End Function
End Class
