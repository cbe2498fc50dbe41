''' <summary>
''' Stores a temperature-dependent property as an interpolation table of (temperature, value) pairs,
''' each axis with its own unit. ReadLimlFile rebuilds the table from repeated child elements and
''' takes its units from the first of them. WriteLimlFile writes one element per pair. ChangeUnits
''' and UpdateUnitSystem move both units to another unit system, and ChangeUnits can optionally
''' convert the stored numbers as well.
''' </summary>
Friend Class TemperatureDependentProperty
    Private Values As New InterpolationTable(0)
    Private TemperatureUnit As New UnitClass(QuantityType.Temperature)
    Private ValueUnit As UnitClass

    Public Sub New(ByVal quantityId As QuantityType)
        Me.ValueUnit = New UnitClass(quantityId)
    End Sub

    Public Function DeepCopy() As TemperatureDependentProperty
        ' The quantity passed here has no effect on the result, because all three fields are
        ' replaced from this instance just below.
        Dim result As New TemperatureDependentProperty(QuantityType.Multiple)
        result.Values = Me.Values.DeepCopy()
        result.TemperatureUnit = Me.TemperatureUnit.DeepCopy()
        result.ValueUnit = Me.ValueUnit.DeepCopy()
        Return result
    End Function

    Public Function Count() As Integer
        Return Me.Values.Count()
    End Function

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal name As String, ByVal fileFormatVersion As LimlFormatVersion)
        For Each tempAndValue As Double() In Me.Values
            Writer.WriteStartElement(name)
            ' The v7 format stores bare numbers in native units. Every other format writes each
            ' number together with its unit through MakeString.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("temp", CStr(Me.TemperatureUnit.ConvertToNative(tempAndValue(0))))
                Writer.WriteAttributeString("value", CStr(Me.ValueUnit.ConvertToNative(tempAndValue(1))))
            Else
                Writer.WriteAttributeString("temp", Me.TemperatureUnit.MakeString(tempAndValue(0), ""))
                Writer.WriteAttributeString("value", Me.ValueUnit.MakeString(tempAndValue(1), ""))
            End If
            Writer.WriteEndElement()
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal name As String, ByVal convertTemperatures As Boolean)
        ' The table is reset first, so an element with no matching children leaves an empty table.
        Me.Values = New InterpolationTable(0)
        If xpiter.Current.MoveToChild(name, "") Then
            Dim valueNative As Double
            Dim tempNative As Double

            ' Keeps working copies of the units as they were before reading, so the loop parses
            ' each row through them while the object's own units are reassigned.
            Dim tempUnit2 As UnitClass = Me.ValueUnit.DeepCopy()
            Dim tempTs As UnitClass = Me.TemperatureUnit.DeepCopy

            ' The object's units are set from the first matching element's attributes, so the
            ' whole table is stored in the units used by that first row.
            Me.TemperatureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("temp", ""), False)
            Me.ValueUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), False)
            Do
                Dim temp As Double = tempTs.ParseStringFromLimlFile(xpiter.Current.GetAttribute("temp", ""), False)
                Dim value As Double = tempUnit2.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), False)
                ' Each row is converted from its parsed unit into the adopted unit before it is
                ' added, so all pairs share one unit per axis.
                tempNative = tempTs.ConvertToOther(temp, Me.TemperatureUnit)
                valueNative = tempUnit2.ConvertToOther(value, Me.ValueUnit)
                Me.Values.AddUnsortedPair(tempNative, valueNative)
            Loop While xpiter.Current.MoveToNext(name, "")
            ' Only following siblings with the same name are read. Moving to the parent then
            ' returns the navigator to the element the caller passed in.
            xpiter.Current.MoveToParent()
        End If
        ' Runs whether or not any pair was read, which closes the unsorted-adding phase in both
        ' cases.
        Me.Values.FinishAddingUnsortedPairs()
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Copies of the units are taken before ChangeUnit is called on the fields, so
        ' Values.ChangeUnits receives the old and the new units as separate objects.
        Dim oldTempUnit As UnitClass = Me.TemperatureUnit.DeepCopy()
        Dim oldValueUnit As UnitClass = Me.ValueUnit.DeepCopy
        Me.TemperatureUnit.ChangeUnit(newSystem)
        Me.ValueUnit.ChangeUnit(newSystem)

        ' When convertValues is False, the stored numbers stay as they are and are read in the new
        ' units from then on.
        If convertValues Then
            Me.Values.ChangeUnits(oldTempUnit, Me.TemperatureUnit, oldValueUnit, Me.ValueUnit)
        End If
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' A table with no pairs keeps its units unchanged.
        If Me.Count() > 0 Then
            Me.TemperatureUnit.UpdateUnitSystem(system)
            Me.ValueUnit.UpdateUnitSystem(system)
        End If
    End Sub

End Class
