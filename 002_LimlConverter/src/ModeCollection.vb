''' <summary>
''' Keeps result modes keyed by mode number and answers IFieldValueGroup queries from the mode
''' numbered _ActiveModeNo. _ActiveModeNo starts at 0, and every query first checks that key exists.
''' Otherwise it falls back to NoValue, 0, FieldValueType.None, or a new unit for the field's
''' quantity. Reading creates modes on demand from each mode element's id, and writing emits each
''' mode with its key as the id. Unit changes and unit-system updates reach every mode.
''' </summary>
Class ModeCollection
  Implements IFieldValueGroup
  Private Items As New Dictionary(Of Integer, Mode)
  Public ManagerNodeExpanded As Boolean = True
  Private _ActiveModeNo As Integer
  Public Structure ViewNotificationType
    Public Graphics As Boolean
    Public Mesh As Boolean
  End Structure
  Private ViewChanges As New ViewNotificationType

  Public Sub New()
    ViewChanges.Graphics = True
    ViewChanges.Mesh = True
  End Sub

  Public Function Count() As Integer
    Return Items.Count
  End Function

#Region "Item collection stuff"

  ''' <summary>
  ''' Repeated ids in a file share one Mode, so a later element with the same id is read into the
  ''' same object.
  ''' </summary>
  Private Sub CreateModeIfNotPresent(ByVal modeNo As Integer)
    If Not Items.ContainsKey(modeNo) Then
      Items.Add(modeNo, New Mode())
    End If
  End Sub

#End Region 'Item collection stuff

  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, _
                           ByVal fileFormatVersion As LimlFormatVersion)
    ' Modes are written in dictionary enumeration order, each passing its key as the id attribute.
    For Each modeNo As Integer In Items.Keys
      Items.Item(modeNo).WriteLimlFile(Writer, modeNo, model, fileFormatVersion)
    Next
  End Sub

  Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
    If xpiter.Current.MoveToChild("mode", "") Then
      Do
        ' The id attribute becomes the dictionary key, so it must be unique per mode to keep modes
        ' apart.
        Dim modeNo As Integer = ValInt(xpiter.Current.GetAttribute("id", ""))
        CreateModeIfNotPresent(modeNo)
        Items.Item(modeNo).ReadLimlFile(xpiter)
      Loop While xpiter.Current.MoveToNext("mode", "")
      xpiter.Current.MoveToParent()
    End If
  End Sub

  Public Function FieldValueTypes() As IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
    ' The dictionary acts as a set to merge types across modes, and its values are unused: {Ux,
    ' Uy} and {Uy, Uz} give Ux, Uy and Uz.
    Dim aDictionary As New Dictionary(Of FieldValueType, Integer)
    For Each mode As Mode In Items.Values
      For Each fieldValueId As FieldValueType In mode.FieldValueTypes
        aDictionary(fieldValueId) = 0
      Next
    Next
    Return aDictionary.Keys
  End Function

  Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, _
       ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
    If Items.ContainsKey(_ActiveModeNo) Then
      Return Items.Item(_ActiveModeNo).NodeFieldValue(fieldValue, nodeId)
    Else
      Return NoValue
    End If
  End Function

  Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, _
                             ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
    If Items.ContainsKey(_ActiveModeNo) Then
      Return Items.Item(_ActiveModeNo).ElementFieldValue(fieldValue, elemId, localNode)
    Else
      Return NoValue
    End If
  End Function

  Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
    ' A rebuild is asked for only while the Mesh flag is still set and a deformed view is wanted.
    ' Callers rebuild and then call RebuiltMesh to clear the flag.
    Return ViewChanges.Mesh And isDeformed
  End Function

  Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
    ViewChanges.Mesh = False
  End Sub

  Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, _
                                      ByVal YFieldValue As FieldValueType, _
                                      ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
    If Items.ContainsKey(_ActiveModeNo) Then
      Return Items.Item(_ActiveModeNo).MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    Else
      Return 0
    End If
  End Function

  Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
    If Items.ContainsKey(_ActiveModeNo) Then
      Return Items.Item(_ActiveModeNo).ActiveFieldValueType
    Else
      Return FieldValueType.None
    End If
  End Function

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    For Each mode As Mode In Items.Values
      mode.ChangeUnits(newSystem, convertValues)
    Next
  End Sub

  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
    For Each mode As Mode In Items.Values
      mode.UpdateUnitSystem(system)
    Next
  End Sub

  Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass Implements IFieldValueGroup.DisplayUnit
    If Items.ContainsKey(_ActiveModeNo) Then
      Return Items(_ActiveModeNo).DisplayUnit(fieldValueId)
    Else
      ' With no active mode, a default unit for the field's quantity is returned so callers always
      ' get a unit object.
      Return New UnitClass(FieldValueQuantity(fieldValueId))
    End If
  End Function

End Class
