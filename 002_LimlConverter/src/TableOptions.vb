''' <summary>
''' Holds the settings of one result table and carries them to and from LIML XML. Modes, load cases,
''' components and named selections are kept as dictionary keys, so each is stored once, and each
''' field value maps to a unit. WriteLimlFile emits one child element per entry or set option.
''' ReadLimlFile walks the children of the current element and sends each one, by element name, into
''' the same Add methods and fields, so it mirrors what the writer produces.
''' </summary>
Friend Class TableOptions
    Public ElementValues As Boolean
    Public ShowMaterials As Boolean
    Public ShowNodeCoordinates As Boolean
    ''' <summary>
    ''' This dictionary works as a set: only its keys matter and every value is 0. The component and
    ''' named-selection dictionaries follow the same pattern.
    ''' </summary>
    Private Modes As New Dictionary(Of Integer, Integer)()
    Private LoadCases As New Dictionary(Of String, Integer)()
    Public StartTime As Double
    Public EndTime As Double
    Private ComponentNames As New Dictionary(Of String, Integer)()
    Private NamedSelectionNames As New Dictionary(Of String, Integer)()
    Private FieldValues As New Dictionary(Of FieldValueType, UnitClass)()
    Public SaveOnSolveFileName As String
    Private ElementNodes As New Dictionary(Of Integer, SortedList(Of Integer, Integer))()
    Private Nodes As New SortedList(Of Integer, Integer)()

    Public Sub AddMode(ByVal modeNo As Integer)
        ' Assigning through the indexer does not throw on a repeated mode number, unlike
        ' Dictionary.Add. A duplicate just writes 0 to the same key again.
        Me.Modes(modeNo) = 0
    End Sub

    Public Sub AddLoadCase(ByVal loadCase As String)
        Me.LoadCases(loadCase) = 0
    End Sub

    Public Sub AddComponent(ByVal name As String)
        Me.ComponentNames(name) = 0
    End Sub

    Public Sub AddNamedSelection(ByVal name As String)
        Me.NamedSelectionNames(name) = 0
    End Sub

    Public Sub AddFieldValue(ByVal fieldValueId As FieldValueType, ByVal unit As UnitClass)
        ' Stores the result of DeepCopy rather than the caller's instance. A second call for the
        ' same field value replaces the earlier unit.
        Me.FieldValues(fieldValueId) = unit.DeepCopy()
    End Sub

    Public Function FieldValueUnit(ByVal fieldValueId As FieldValueType) As UnitClass
        If Me.FieldValues.ContainsKey(fieldValueId) Then
            Return Me.FieldValues(fieldValueId).DeepCopy()
        Else
            ' Asking for a field value that was never added fails with this exception.
            ' WriteLimlFile only asks for keys it is enumerating, so it never reaches this branch.
            Throw New Exception("E236343")
        End If
    End Function

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each modeNo As Integer In Me.Modes.Keys
            ' <mode>modeNo</mode>
            Writer.WriteElementString("mode", CStr(modeNo))
        Next
        For Each loadCase As String In Me.LoadCases.Keys
            Writer.WriteElementString("loadcase", loadCase)
        Next
        ' Zero counts as unset and is left out. When timefrom is absent, reading leaves StartTime
        ' at its default of 0.
        If Me.StartTime <> 0 Then
            Writer.WriteElementString("timefrom", CStr(Me.StartTime))
        End If
        If Me.EndTime <> 0 Then
            ' NoValue is written as an empty timeto element, which ReadLimlFile turns back into
            ' NoValue. Zero is omitted entirely, so EndTime has three distinct written forms.
            If Me.EndTime = NoValue Then
                Writer.WriteElementString("timeto", "")
            Else
                Writer.WriteElementString("timeto", CStr(Me.EndTime))
            End If
        End If
        For Each comp As String In Me.ComponentNames.Keys
            Writer.WriteElementString("component", comp)
        Next
        For Each ns As String In Me.NamedSelectionNames.Keys
            Writer.WriteElementString("namedselection", ns)
        Next
        For Each fieldValue As FieldValueType In Me.FieldValues.Keys
            Writer.WriteStartElement("fieldvalue")
            ' The unit goes into an attribute and the short name into the element text. The
            ' attribute is written before WriteString, because XmlWriter accepts attributes only
            ' before an element's content.
            Writer.WriteAttributeString("unit", "", Me.FieldValueUnit(fieldValue).ToString())
            Writer.WriteString(CommonCode.FieldValueShortName(fieldValue))
            Writer.WriteEndElement()
        Next
        ' The three flags are written as empty marker elements. ReadLimlFile only checks that the
        ' element is present and sets the flag to True.
        If Me.ElementValues Then
            Writer.WriteElementString("elementvalues", "")
        End If
        If Me.ShowMaterials Then
            Writer.WriteElementString("materials", "")
        End If
        If Me.ShowNodeCoordinates Then
            Writer.WriteElementString("coordinates", "")
        End If
        ' In Visual Basic a Nothing string compares equal to "", so an unset file name also skips
        ' the element.
        If Me.SaveOnSolveFileName <> "" Then
            Writer.WriteStartElement("saveonsolve", "")
            Writer.WriteAttributeString("filename", "", Me.SaveOnSolveFileName)
            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        ' Visits every child of the current <table> element in document order. Any element name
        ' not matched below is skipped without error.
        If xpiter.Current.MoveToFirstChild() Then
            Do
                Dim nodeName As String = xpiter.Current.Name
                If nodeName = "mode" Then
                    Me.AddMode(CommonUtilities.ValInt(xpiter.Current.Value))
                ElseIf nodeName = "loadcase" Then
                    Me.AddLoadCase(xpiter.Current.Value)
                ElseIf nodeName = "timefrom" Then
                    Me.StartTime = CommonUtilities.ValDbl(xpiter.Current.Value)
                ElseIf nodeName = "timeto" Then
                    ' An empty timeto is the marker that WriteLimlFile writes for NoValue.
                    If xpiter.Current.Value = "" Then
                        Me.EndTime = NoValue
                    Else
                        Me.EndTime = CommonUtilities.ValDbl(xpiter.Current.Value)
                    End If
                ElseIf nodeName = "component" Then
                    Me.AddComponent(xpiter.Current.Value)
                ElseIf nodeName = "namedselection" Then
                    Me.AddNamedSelection(xpiter.Current.Value)
                ElseIf nodeName = "fieldvalue" Then
                    Dim fvid As FieldValueType = CommonCode.FieldValueFromShortName(xpiter.Current.Value)
                    ' The unit starts as the default for the field value's quantity, and it keeps
                    ' that default when the unit attribute is missing or empty.
                    Dim unit As New UnitClass(CommonCode.FieldValueQuantity(fvid))
                    If xpiter.Current.GetAttribute("unit", "") <> "" Then
                        ' Prefixing "1 " gives the parser a number-and-unit string, so an
                        ' attribute u is parsed as "1 u". The returned number is not used.
                        unit.ParseStringFromLimlFile("1 " & xpiter.Current.GetAttribute("unit", ""), False)
                    End If
                    Me.AddFieldValue(fvid, unit)
                ElseIf nodeName = "elementvalues" Then
                    Me.ElementValues = True
                ElseIf nodeName = "materials" Then
                    Me.ShowMaterials = True
                ElseIf nodeName = "coordinates" Then
                    Me.ShowNodeCoordinates = True
                ElseIf nodeName = "saveonsolve" Then
                    Me.SaveOnSolveFileName = xpiter.Current.GetAttribute("filename", "")
                End If
            Loop While xpiter.Current.MoveToNext
            ' Moves the navigator from the last child back to the <table> element, so the caller's
            ' own MoveToParent returns to where it started.
            xpiter.Current.MoveToParent()
        End If
    End Sub

End Class
