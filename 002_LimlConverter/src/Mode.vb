''' <summary>
''' Represents one result mode holding either a frequency with a unit or a buckling factor, plus its
''' node and element field values. Assigning BucklingFactor switches the mode to buckling, after
''' which the frequency accessors return NoValue. Field values, maximum displacement, display units
''' and unit changes are forwarded to the FieldValueCollection. The XML form of the frequency
''' depends on the file format version being written.
''' </summary>
Class Mode
  Private FieldValues As FieldValueCollection
  Private FrequencyWithUnit As New ValueWithUnit(QuantityType.Frequency)
  Private _BucklingFactor As Double
  Private IsBuckling As Boolean
  Public Structure ViewNotificationType
    Dim Manager As Boolean
  End Structure
  Private ViewChanges As ViewNotificationType
  Private ManagerNodeExpanded As Boolean

#Region "Constructors"

  Public Sub New()
    ViewChanges.Manager = True
    FieldValues = New FieldValueCollection()
  End Sub

#End Region 'Constructors

#Region "Properties passed through from FieldValueCollection"

  Public ReadOnly Property FieldValueTypes() As IEnumerable(Of FieldValueType)
    Get
      Return FieldValues.FieldValueTypes
    End Get
  End Property

  Default Public ReadOnly Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
    Get
      Return FieldValues(fieldValue, NodeID)
    End Get
  End Property

  Public ReadOnly Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
    Get
      Return FieldValues.ElementValue(fieldValue, elemID, localNode)
    End Get
  End Property

#End Region 'Properties passed through from FieldValueCollection

#Region "Frequency and buckling factor stuff"

  ''' <summary>
  ''' The native frequency is multiplied by 2π, so a native value of 50 gives about 314.16.
  ''' </summary>
  Private ReadOnly Property AngularFrequency() As Double
    Get
      If IsBuckling Then
        Return NoValue
      Else
        Return FrequencyWithUnit.NativeValue * 2 * Math.PI
      End If
    End Get
  End Property

  Public ReadOnly Property NativeFrequency() As Double
    Get
      If IsBuckling Then
        Return NoValue
      Else
        Return FrequencyWithUnit.NativeValue
      End If
    End Get
  End Property

  ''' <summary>
  ''' The getter returns NoValue until a factor has been assigned. Assigning any value, including 0,
  ''' marks the mode as buckling, and nothing shown here clears that flag.
  ''' </summary>
  Public Property BucklingFactor() As Double
    Get
      If IsBuckling Then
        Return _BucklingFactor
      Else
        Return NoValue
      End If
    End Get
    Set(ByVal value As Double)
      _BucklingFactor = value
      IsBuckling = True
      ViewChanges.Manager = True
    End Set
  End Property

#End Region 'Frequency and buckling factor stuff

#Region "Other methods"

  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal modeNo As Integer, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
    Writer.WriteStartElement("mode")
    Writer.WriteAttributeString("id", modeNo)
    ' Buckling modes write only the factor. v7 files get bare native numbers for both angular and
    ' plain frequency. Later formats write the frequency with its unit text.
    If IsBuckling Then
      Writer.WriteAttributeString("bucklingfactor", BucklingFactor)
    ElseIf fileFormatVersion = LimlFormatVersion.v7 Then
      Writer.WriteAttributeString("angularfrequency", AngularFrequency)
      Writer.WriteAttributeString("frequency", NativeFrequency)
    Else
      Writer.WriteAttributeString("frequency", FrequencyWithUnit.ToString)
    End If
    FieldValues.WriteLimlFile(Writer, model, False)
    Writer.WriteEndElement()

  End Sub

  Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
    ' If both attributes are present, the buckling factor wins. If neither is present the mode
    ' stays a frequency mode with the default value, and field values are still read from the same
    ' element.
    If xpiter.Current.GetAttribute("bucklingfactor", "") <> String.Empty Then
      BucklingFactor = ValDbl(xpiter.Current.GetAttribute("bucklingfactor", ""))
    ElseIf xpiter.Current.GetAttribute("frequency", "") <> String.Empty Then
      FrequencyWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("frequency", ""), False)
    End If
    FieldValues.ReadLimlFile(xpiter, False, False)
  End Sub

  Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, _
                                      ByVal YFieldValue As FieldValueType, _
                                      ByVal ZFieldValue As FieldValueType) As Double
    Return FieldValues.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
  End Function

  Public Function ActiveFieldValueType() As FieldValueType
    Return FieldValues.ActiveFieldValueType
  End Function

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    FieldValues.ChangeUnits(newSystem, convertValues)
    ' The frequency is converted only for frequency modes; a buckling factor is left as stored.
    If Not IsBuckling Then _
    FrequencyWithUnit.ChangeUnits(newSystem, convertValues)
  End Sub

  Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass
    Return FieldValues.DisplayUnit(fieldValueId)
  End Function

  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
    FieldValues.UpdateUnitSystem(system)
  End Sub

#End Region 'Other methods

End Class
