''' <summary>
''' One load case: node temperatures, selection properties and result field values.
''' </summary>
Friend Class LoadCase
    ''' <summary>
    ''' Public so callers can edit loads directly; the read and write methods below go through this
    ''' same instance, so replacing it swaps what gets saved.
    ''' </summary>
    Public NodeTemperatures As NodeTemperatureCollection
    Public SelectionProperties As SelectionPropertyCollection
    ''' <summary>
    ''' Kept private: results are reached only through the indexed properties and delegating methods
    ''' of this class.
    ''' </summary>
    Private FieldValues As FieldValueCollection
    ''' <summary>
    ''' A value-type field, so it exists as soon as the object does and its Manager flag can be set
    ''' without creating it first.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private ManagerNodeExpanded As Boolean = True
    Private ManagerNodeWithFieldValuesExpanded As Boolean = False

    Public Sub New()
        NodeTemperatures = New NodeTemperatureCollection
        SelectionProperties = New SelectionPropertyCollection
        ' A new load case starts with the manager-tree update flag raised, the same state
        ' ReadLimlFile leaves after loading data.
        ViewChanges.Manager = True
        FieldValues = New FieldValueCollection
    End Sub
    ''' <summary>
    ''' As the default property, a call like lc(type, 12) returns the node-based result of that type
    ''' at node 12 straight from FieldValues.
    ''' </summary>
    Default Public ReadOnly Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            Return FieldValues(fieldValue, NodeID)
        End Get
    End Property
    ''' <summary>
    ''' Element results are keyed by element and by the node's local position within that element,
    ''' so the same global node can hold different values per element.
    ''' </summary>
    Public ReadOnly Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            Return FieldValues.ElementValue(fieldValue, elemID, localNode)
        End Get
    End Property
    ''' <summary>
    ''' The id attribute is written only for v7; name is always written. Only field values go
    ''' inside.
    ''' </summary>
    Public Sub WriteLimlFileWithFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal LCname As String, ByVal legacyID As Integer, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
        Writer.WriteStartElement("loadcase")
        If fileFormatVersion = LimlFormatVersion.v7 Then Writer.WriteAttributeString("id", CStr(legacyID))
        ' The three-argument overload with an empty namespace writes a plain unqualified name
        ' attribute.
        Writer.WriteAttributeString("name", "", LCname)
        FieldValues.WriteLimlFile(Writer, model, False)
        ' Closes the loadcase element opened above, so the field values written by FieldValues
        ' stay nested inside it.
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Writes loads and conditions without results. No id attribute is written in any format
    ''' version.
    ''' </summary>
    Public Sub WriteLimlFileWithoutFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal LCname As String, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)

        Writer.WriteStartElement("loadcase")
        'in L8 id is not used anymore
        Writer.WriteAttributeString("name", "", LCname)

        ' Selection properties are written before node temperatures, which fixes their order
        ' inside the loadcase element.
        SelectionProperties.WriteLimlFile(Writer, model, fileFormatVersion, True, False)
        NodeTemperatures.WriteLimlFile(Writer, fileFormatVersion, True, False)
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' All three collections read from the same current loadcase element.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
        ' Each collection reads from the iterator's current loadcase node, so the caller must have
        ' the iterator positioned there before calling.
        NodeTemperatures.ReadLimlFile(xpiter, False, False, fileFormatVersion, True)
        SelectionProperties.ReadLimlFile(xpiter, 0, namedSelections, model, False, fileFormatVersion, False)
        FieldValues.ReadLimlFile(xpiter, False, False)
        ' Marks the manager tree for update after new data arrives.
        ViewChanges.Manager = True
    End Sub
    Public ReadOnly Property FieldValueTypes() As IEnumerable(Of FieldValueType)
        Get
            Return FieldValues.FieldValueTypes
        End Get
    End Property
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double
        Return FieldValues.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    End Function
    Public Function ActiveFieldValueType() As FieldValueType
        Return FieldValues.ActiveFieldValueType()
    End Function


    ''' <summary>
    ''' The convertValues flag is passed on unchanged, so all three collections follow the same
    ''' choice for one unit switch.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        SelectionProperties.ChangeUnits(newSystem, convertValues)
        NodeTemperatures.ChangeUnits(newSystem, convertValues)
        FieldValues.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        NodeTemperatures.UpdateUnitSystem(system)
        SelectionProperties.UpdateUnitSystem(system)
        FieldValues.UpdateUnitSystem(system)
    End Sub

    Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass
        Return FieldValues.DisplayUnit(fieldValueId)
    End Function

    Private Structure ViewNotificationType
        Public Manager As Boolean      'tree on lft side of window
    End Structure

    ''' <summary>
    ''' The check is delegated entirely to the selection properties, with the model passed on for
    ''' the shell lookup.
    ''' </summary>
    Public Function LookForForcesOnShellFaces(ByVal model As ModelData) As Boolean
        Return SelectionProperties.LookForForcesOnShellFaces(model)
    End Function

End Class
