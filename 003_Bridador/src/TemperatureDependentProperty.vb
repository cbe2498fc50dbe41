''' <summary>
''' Holds a table of temperature/value pairs, each side with its own unit, and answers interpolated
''' values at a given temperature. Pairs come in through the constructor, the LIML reader or the
''' text-list editor, each as a run of AddUnsortedPair calls closed by one FinishAddingUnsortedPairs
''' call. NativeValueAtTemperature converts the native temperature into the table's temperature
''' unit, interpolates linearly, then converts the result to native. ChangeUnits and
''' UpdateUnitSystem act on the two unit objects, and ChangeUnits can also rescale the stored pairs.
''' </summary>
Class TemperatureDependentProperty
    Private Values As New InterpolationTable(0)
    Private TemperatureUnit As New UnitClass(QuantityType.Temperature)
    Private ValueUnit As UnitClass
    Public Sub New(ByVal quantityId As QuantityType)
        ValueUnit = New UnitClass(quantityId)
    End Sub
    ''' <summary>
    ''' Temperatures and values are paired by index, so newValues needs at least as many items as
    ''' temperatures.
    ''' </summary>
    Public Sub New(ByVal quantityId As QuantityType, ByVal temperatures As IList(Of Double), ByVal newValues As IList(Of Double))
        ValueUnit = New UnitClass(quantityId)
        For i = 0 To temperatures.Count - 1
            Values.AddUnsortedPair(temperatures.Item(i), newValues(i))
        Next
        Values.FinishAddingUnsortedPairs()
    End Sub
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal name As String)
        ' Earlier pairs are dropped, so a missing child element leaves an empty, finished table.
        Values = New InterpolationTable(0)
        If xpiter.Current.MoveToChild(name, "") Then
            Dim nativeT As Double
            Dim nativeV As Double
            Dim tunit As New UnitClass(ValueUnit.Quantity)
            Dim vunit As New UnitClass(TemperatureUnit.Quantity)
            ' The first element's attribute strings set the table's temperature and value units.
            TemperatureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("temp", ""))
            ValueUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
            Do
                ' Each element is parsed into its own working unit and then converted into the
                ' table's units, so later elements may use units that differ from the first.
                Dim t = vunit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("temp", ""))
                Dim v = tunit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                nativeT = vunit.ConvertToOther(t, TemperatureUnit)
                nativeV = tunit.ConvertToOther(v, ValueUnit)
                Values.AddUnsortedPair(nativeT, nativeV)
            Loop While xpiter.Current.MoveToNext(name, "")
            ' Moving back to the parent restores the navigator position for the caller after the
            ' sibling walk.
            xpiter.Current.MoveToParent()
        End If
        Values.FinishAddingUnsortedPairs()
    End Sub
    Public Function DeepCopy() As TemperatureDependentProperty
        ' The quantity passed here is a placeholder, because all three fields are replaced with
        ' copies.
        Return New TemperatureDependentProperty(QuantityType.Multiple) With {
            .Values = Values.DeepCopy(),
            .TemperatureUnit = TemperatureUnit.DeepCopy(),
            .ValueUnit = ValueUnit.DeepCopy()
        }
    End Function
    Public Function Count() As Integer
        Return Values.Count
    End Function
    Public Function UIEditControl() As ListEditorControl
        Dim ctrl As New ListEditorControl
        For Each line In Values
            ' Each pair becomes one "temperature, value" line, the format that UpdateFromUI splits
            ' on commas.
            ctrl.txtList.Text &= CStr(line(0)) & ", " & CStr(line(1)) & vbCrLf
        Next
        ctrl.AddUnitControl(TemperatureUnit.UIEditControl)
        ctrl.AddUnitControl(ValueUnit.UIEditControl)
        Return ctrl
    End Function
    Public Sub UpdateFromUI(ByVal editingControl As ListEditorControl)
        Dim splitStrings() As String
        For i = 0 To editingControl.txtList.Lines.Length - 1
            splitStrings = Split(editingControl.txtList.Lines(i), ",")
            ' Only lines with exactly two comma-separated parts are taken; for example, "20, 1.5"
            ' adds (20, 1.5), while "20" or a blank line is skipped.
            If UBound(splitStrings) = 1 Then
                Values.AddUnsortedPair(CommonUtilities.ValDbl(splitStrings(0)), CommonUtilities.ValDbl(splitStrings(1)))
            End If
        Next
        Values.FinishAddingUnsortedPairs()
        ' Unit controls are read by position, 0 for temperature and 1 for value, matching the
        ' order UIEditControl adds them.
        TemperatureUnit.UpdateFromControl(editingControl.GetUnitControl(0))
        ValueUnit.UpdateFromControl(editingControl.GetUnitControl(1))
    End Sub
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal name As String)
        For Each Item In Values
            Writer.WriteStartElement(name)
            Writer.WriteAttributeString("temp", TemperatureUnit.MakeString(Item(0), ""))
            Writer.WriteAttributeString("value", ValueUnit.MakeString(Item(1), ""))
            Writer.WriteEndElement()
        Next
    End Sub
    Public Function NativeValueAtTemperature(ByVal nativeTemperature As Double) As Double
        Return ValueUnit.ConvertToNative(Values.InterpolateLinear(TemperatureUnit.ConvertToUser(nativeTemperature)))
    End Function
    Public Function NativePairs() As Dictionary(Of Double, Double)
        Dim rtn As New Dictionary(Of Double, Double)
        For Each line In Values
            ' Pairs whose native temperatures are equal collapse into one key, and the later pair
            ' wins.
            rtn(TemperatureUnit.ConvertToNative(line(0))) = ValueUnit.ConvertToNative(line(1))
        Next
        Return rtn
    End Function
    Public Sub ChangeUnits(ByVal newSystem As Bridador.UnitSystem, ByVal convertValues As Boolean)
        ' The copies are taken before ChangeUnit so the old units are still there to convert the
        ' stored pairs.
        Dim oldTemperatureUnit As UnitClass = Me.TemperatureUnit.DeepCopy()
        Dim oldValueUnit As UnitClass = Me.ValueUnit.DeepCopy()
        Me.TemperatureUnit.ChangeUnit(newSystem)
        Me.ValueUnit.ChangeUnit(newSystem)
        If convertValues Then
            Me.Values.ChangeUnits(oldTemperatureUnit, Me.TemperatureUnit, oldValueUnit, Me.ValueUnit)
        End If
    End Sub
    Public Sub UpdateUnitSystem(ByVal system As Bridador.UnitSystem)
        ' An empty table leaves both units unchanged.
        If Me.Count() > 0 Then
            Me.TemperatureUnit.UpdateUnitSystem(system)
            Me.ValueUnit.UpdateUnitSystem(system)
        End If
    End Sub
End Class
