''' <summary>
''' Configuration without name or model, used on the solution side; DeepCopyOnce hands out one
''' cached new instance until ResetDeepCopy clears it.
''' </summary>
Friend Class ConfigurationForSolution
    Implements IConfiguration

    Private NewCopy As ConfigurationForSolution

    Public Sub ResetDeepCopy()
        NewCopy = Nothing
    End Sub

    Public Function DeepCopyOnce() As ConfigurationForSolution
        If NewCopy Is Nothing Then
            NewCopy = New ConfigurationForSolution()
        End If
        Return NewCopy
    End Function

    Private Function IConfiguration_DeepCopyOnce() As IConfiguration Implements IConfiguration.DeepCopyOnce
        Return DeepCopyOnce()
    End Function
End Class
