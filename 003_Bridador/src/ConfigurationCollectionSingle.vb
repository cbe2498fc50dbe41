''' <summary>
''' Wraps one ConfigurationForSolution as a collection, for solution copies that carry only the
''' active configuration. It reports that configuration as active, lists it as the only member, and
''' answers True to any Contains query. DeepCopyOnce caches one copy per reset and copies the
''' wrapped configuration through that configuration's own cache. ResetDeepCopy clears both caches.
''' </summary>
Friend Class ConfigurationCollectionSingle
    Implements IConfigurationCollection

    Private NewCopy As ConfigurationCollectionSingle
    Private OnlyConfiguration As ConfigurationForSolution

    Public Sub New()
        OnlyConfiguration = New ConfigurationForSolution()
    End Sub

    Public Sub New(onlyConfiguration As ConfigurationForSolution)
        Me.OnlyConfiguration = onlyConfiguration
    End Sub

    Public ReadOnly Property ActiveConfiguration() As IConfiguration Implements IConfigurationCollection.ActiveConfiguration
        Get
            Return OnlyConfiguration
        End Get
    End Property

    Public Function Contains(conf As IConfiguration) As Boolean Implements IConfigurationCollection.Contains
        Return True
    End Function

    Private Function IConfigurationCollection_DeepCopyOnce() As IConfigurationCollection Implements IConfigurationCollection.DeepCopyOnce
        If NewCopy Is Nothing Then
            NewCopy = New ConfigurationCollectionSingle()
            NewCopy.OnlyConfiguration = OnlyConfiguration.DeepCopyOnce()
        End If
        Return NewCopy
    End Function

    Public Sub ResetDeepCopy()
        NewCopy = Nothing
        OnlyConfiguration.ResetDeepCopy()
    End Sub

    Public Function Configurations() As List(Of IConfiguration) Implements IConfigurationCollection.Configurations
        Dim conf(0) As IConfiguration
        conf(0) = OnlyConfiguration
        Return New List(Of IConfiguration)(conf)
    End Function

End Class
