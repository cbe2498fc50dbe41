''' <summary>
''' Elastic support: a foundation modulus in force per length cubed. The same "modulus" attribute
''' name is used for reading and writing.
''' </summary>
Friend Class spElasticSupport
    Inherits SelectionPropertyBase

    ''' <summary>
    ''' Holds the modulus. The constructors create it in ForcePerLengthCubed units, DeepCopyDerived
    ''' deep-copies it, and ChangeUnits replaces it with a new instance rather than changing it in
    ''' place.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal selection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed)
        NamedSelection = selection
    End Sub

    Public Sub New( _
    ByVal xpiter As Xml.XPath.XPathNodeIterator, _
    ByVal namedSelections As NamedSelectionCollection _
    )
        Dim TempString As String

        ' The element's "selection" attribute holds a name, which is resolved against the supplied
        ' collection.
        TempString = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(TempString)

        ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed, xpiter, "modulus")
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Passing Nothing creates a fresh default scalar, which is overwritten two lines later;
        ' this method does not set NamedSelection on the copy.
        Dim copy As New spElasticSupport(Nothing)

        copy.ViewChanges = ViewChanges
        copy.ScalarValue = ScalarValue.DeepCopy
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "elastic support"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "elasticsupport"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile( _
            ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Output is written only for format v8; for any other version this method writes nothing
        ' at all.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            ' The "suppressed" attribute is written only when true, so its absence means not
            ' suppressed.
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "modulus")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The value is rebuilt for the new system; convertValues decides whether the number is
    ''' converted. The manager view is flagged so the displayed value is refreshed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Unlike ChangeUnits, this updates the existing scalar in place, does not raise the manager
    ''' view flag, and offers no choice about converting values.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
End Class
