''' <summary>
''' Keeps the model's load cases by name and tracks the active one, answering field-value queries
''' for the display through it. A list of names in insertion order sits beside the dictionary. It
''' fixes the write order and turns the 1-based ids of format version 7 files into names.
''' ViewChanges flags record that the mesh, graphics or manager view needs refreshing after a load
''' case is added or the active case changes.
''' </summary>
Friend Class LoadCaseCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Position i holds the name of the load case with legacy id i+1; entries are only appended, so
    ''' ids stay stable.
    ''' </summary>
    Private legacyIDsToNames As New List(Of String)
    Private Items As New Dictionary(Of String, LoadCase)

    Public ManagerNodeExpanded As Boolean = True

    Private LoadCaseForIterator As String = ""
    Private _ActiveLCname As String = ""

    Public Structure ViewNotificationType
        Public Mesh As Boolean
        Public Graphics As Boolean
        Public Manager As Boolean
    End Structure
    ''' <summary>
    ''' All three flags start True in New; Mesh is cleared by RebuiltMesh.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    Public Sub New()
        ViewChanges.Graphics = True
        ViewChanges.Manager = True
        ViewChanges.Mesh = True
    End Sub
    Public Function Add(ByVal lcName As String) As String
        ViewChanges.Manager = True
        ' The dictionary key and the list entry are the same fixed name, keeping the two
        ' collections in step.
        Dim newName As String = FixName(lcName)
        Items.Add(newName, New LoadCase)
        legacyIDsToNames.Add(newName)
        Return newName
    End Function
    Private Function FixName(ByVal candidateName As String) As String
        If candidateName.Trim = "" Then
            ' A blank name becomes "Load Case N", where N is one more than the current count, e.g.
            ' "Load Case 3" when two exist, before the uniqueness pass.
            candidateName = "Load Case " & legacyIDsToNames.Count + 1
        End If
        Return CommonUtilities.UniqueName(candidateName, legacyIDsToNames)
    End Function
    Public Function Count() As Integer
        Return Items.Count
    End Function
    Public Sub WriteLimlFileWithoutFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
        For x As Integer = 1 To legacyIDsToNames.Count
            Dim lcName As String = legacyIDsToNames.Item(x - 1)
            Items(lcName).WriteLimlFileWithoutFieldValues(Writer, lcName, model, fileFormatVersion)
        Next
    End Sub

    Public Sub WriteLimlFileWithFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
        For x As Integer = 1 To legacyIDsToNames.Count
            Dim lcName As String = legacyIDsToNames.Item(x - 1)
            ' x is passed as the load case's 1-based id, matching the version 7 numbering used
            ' when reading.
            Items(lcName).WriteLimlFileWithFieldValues(Writer, lcName, x, model, fileFormatVersion)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
        If xpiter.Current.MoveToChild("loadcase", "") Then
            Dim ID As Integer, key As String
            Do
                ID = CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", ""))
                key = xpiter.Current.GetAttribute("name", "")
                ' For version 7, a nonzero id names a case already in the list at id-1, and id 0
                ' creates one with a default name. For version 8, an unknown non-empty name
                ' creates a case. In every version Items(key) must exist by the time it is read.
                If fileFormatVersion = 7 Then
                    If ID <> 0 Then
                        key = legacyIDsToNames.Item(ID - 1)
                    Else
                        key = Add("")
                    End If
                ElseIf fileFormatVersion = 8 Then
                    If key <> String.Empty Then
                        If Not Items.ContainsKey(key) Then
                            Add(key)
                        End If
                    End If
                End If
                Items(key).ReadLimlFile(xpiter, namedSelections, model, fileFormatVersion)
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Property ActiveLCname() As String
        Get
            Return _ActiveLCname
        End Get
        Set(ByVal Value As String)
            ' Only a real change of active case marks the graphics and mesh as stale.
            If _ActiveLCname <> Value Then
                ViewChanges.Graphics = True
                ViewChanges.Mesh = True
            End If
            _ActiveLCname = Value
        End Set
    End Property
    Public Function FieldValueTypes() As IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
        ' Used as a set: each type seen in any load case becomes a key once, however many cases
        ' carry it.
        Dim ValueTypes As New Dictionary(Of FieldValueType, Integer)
        For Each scenario As LoadCase In Items.Values
            For Each FieldValueType As FieldValueType In scenario.FieldValueTypes
                ValueTypes(FieldValueType) = 0
            Next
        Next
        Return ValueTypes.Keys
    End Function

    Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
        ' When the active name is not a key, such as the initial empty name, NoValue is returned
        ' instead of throwing.
        If Items.ContainsKey(ActiveLCname) Then 'some times ActiveLCname does note exist in items
            Return Items(ActiveLCname).NodeFieldValue(fieldValue, nodeId)
        Else
            Return NoValue
        End If
    End Function
    Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
        If Items.ContainsKey(ActiveLCname) Then
            Return Items(ActiveLCname).ElementFieldValue(fieldValue, elemId, localNode)
        Else
            Return NoValue
        End If
    End Function

    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
        ' The mesh is rebuilt only for a deformed view, and only after a change not yet
        ' acknowledged by RebuiltMesh.
        Return ViewChanges.Mesh And isDeformed
    End Function

    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
        ViewChanges.Mesh = False
    End Sub

    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
        If Items.ContainsKey(ActiveLCname) Then
            Return Items(ActiveLCname).MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
        Else
            Return 0
        End If
    End Function
    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
        If Items.ContainsKey(ActiveLCname) Then
            Return Items(ActiveLCname).ActiveFieldValueType()
        Else
            Return Nothing
        End If
    End Function


    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        For Each lc As LoadCase In Items.Values
            lc.ChangeUnits(newSystem, convertValues)
        Next
    End Sub
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each lc As LoadCase In Items.Values
            lc.UpdateUnitSystem(system)
        Next
    End Sub
    Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass Implements IFieldValueGroup.DisplayUnit
        If Items.ContainsKey(ActiveLCname) Then
            Return Items(ActiveLCname).DisplayUnit(fieldValueId)
        Else
            ' With no active case, a unit is built from the quantity of the field value type.
            Return New UnitClass(CommonCode.FieldValueQuantity(fieldValueId))
        End If
    End Function

    Public Function LookForForcesOnShellFaces(ByVal model As ModelData) As Boolean
        ' Stops at the first load case that reports forces on shell faces.
        For Each lc As LoadCase In Items.Values
            If lc.LookForForcesOnShellFaces(model) Then Return True
        Next
        Return False
    End Function
End Class
