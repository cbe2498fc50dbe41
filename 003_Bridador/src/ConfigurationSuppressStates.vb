' Records the configurations in which an object is suppressed and answers for the collection's
' active configuration. Before the getter reads the list, Update drops references the collection
' no longer contains, so deleted configurations are forgotten lazily. DeepCopyOnce copies the
' collection and each listed configuration through their copy caches, so a ResetDeepCopy on the
' collection must come first for the copies to line up. In the liml file, a single-configuration
' project stores one suppressed attribute, while several configurations are stored as named
' suppressed elements.
Option Explicit On
Option Infer On
Friend Class ConfigurationSuppressStates

    Private ReadOnly Configurations As IConfigurationCollection
    Private SuppressedIn As New List(Of IConfiguration)

    Public Sub New(configurations As IConfigurationCollection)
        Me.Configurations = configurations
    End Sub

    Public Function DeepCopyOnce() As ConfigurationSuppressStates
        ' Because copies are cached per reset, c.DeepCopyOnce() returns the same object as the
        ' matching item in the copied collection.
        Dim Result As New ConfigurationSuppressStates(Configurations.DeepCopyOnce())
        For Each c As IConfiguration In SuppressedIn
            Result.SuppressedIn.Add(c.DeepCopyOnce())
        Next
        Return Result
    End Function

    Private Sub Update()
        Dim Removed As New List(Of IConfiguration)
        For Each conf As IConfiguration In SuppressedIn
            If Not Configurations.Contains(conf) Then
                Removed.Add(conf)
            End If
        Next
        For Each conf As IConfiguration In Removed
            SuppressedIn.Remove(conf)
        Next
    End Sub

    ''' <summary>
    ''' Setting True adds the active configuration at most once; setting False removes it if
    ''' present. The setter does not call Update.
    ''' </summary>
    Public Property Suppressed() As Boolean
        Get
            Update()
            Return SuppressedIn.Contains(Configurations.ActiveConfiguration)
        End Get
        Set(value As Boolean)
            If value Then
                If Not SuppressedIn.Contains(Configurations.ActiveConfiguration) Then
                    SuppressedIn.Add(Configurations.ActiveConfiguration)
                End If
            Else
                SuppressedIn.Remove(Configurations.ActiveConfiguration)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True lists every current configuration, and False clears the list.
    ''' </summary>
    Public WriteOnly Property SuppressedInAll() As Boolean
        Set(value As Boolean)
            SuppressedIn.Clear()
            If value Then
                For Each conf As IConfiguration In Configurations.Configurations()
                    SuppressedIn.Add(conf)
                Next
            End If
        End Set
    End Property

    Public Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        ' With one configuration, the attribute is written only when it is suppressed; otherwise
        ' nothing is written.
        If Configurations.Configurations().Count = 1 Then
            If SuppressedIn.Contains(Configurations.Configurations()(0)) Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If

        ElseIf TypeOf Configurations Is ConfigurationCollection Then
            For Each conf As IConfiguration In SuppressedIn
                Writer.WriteStartElement("suppressed")
                Writer.WriteAttributeString("configuration", DirectCast(conf, ConfigurationClass).Name)
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator)
        ' The attribute marks the object suppressed in every configuration. Otherwise each
        ' suppressed child names one configuration, and names not found are reported as read
        ' errors. Named elements need a full ConfigurationCollection and throw otherwise.
        If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("suppressed", "")) Then
            'adds all configurations to the suppressed in list
            For Each conf As IConfiguration In Configurations.Configurations
                SuppressedIn.Add(conf)
            Next
        ElseIf xpiter.Current.MoveToChild("suppressed", "") Then
            'Finds suppressed elements
            'Adds each named configuration to suppressed in list
            Do
                If TypeOf Configurations Is ConfigurationCollection Then
                    Dim conf As IConfiguration = CType(Configurations, ConfigurationCollection).GetByName(xpiter.Current.GetAttribute("configuration", ""))
                    If conf IsNot Nothing Then
                        SuppressedIn.Add(conf)
                    Else
                        CommonCode.FileReadError("Configuration is not defined.")
                    End If
                Else
                    Throw New Exception("E238245")
                End If
            Loop While xpiter.Current.MoveToNext("suppressed", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

End Class
