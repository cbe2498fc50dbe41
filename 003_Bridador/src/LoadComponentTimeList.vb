Imports System.Xml
Imports System.Xml.XPath
Imports ZedGraph

''' <summary>
''' A load value given as a table of (time, value) pairs, interpolated linearly in time and held
''' at the first and last values outside the table. The table is kept in user units: times in
''' TimeUnit, values in Unit. It does not depend on position.
''' </summary>
Friend Class LoadComponentTimeList
    Implements ILoadComponent

    Private ReadOnly Table As InterpolationTable
    Private ReadOnly _Unit As UnitClass
    Private ReadOnly _TimeUnit As UnitClass

    Private Sub New(table As InterpolationTable, unit As UnitClass, timeUnit As UnitClass)
        Me.Table = table
        _Unit = unit
        _TimeUnit = timeUnit
    End Sub

    Private Shared Function Sorted(pairs As IEnumerable(Of Double())) As InterpolationTable
        Dim table As New InterpolationTable(0)
        For Each p In pairs
            table.AddUnsortedPair(p(0), p(1))
        Next
        table.FinishAddingUnsortedPairs()
        Return table
    End Function

    ''' <summary>
    ''' The lines of an editor, one "time value" pair a line, separated by spaces, tabs or a
    ''' semicolon. Blank lines are skipped; a line that is not two numbers is kept out of the
    ''' table and reported by ErrorMessage.
    ''' </summary>
    Public Sub New(quantity As QuantityType, uiEditData As ILoadComponentEditor)
        Me.New(Sorted(PairsOf(uiEditData.InputText)),
               If(uiEditData.UnitControl Is Nothing, DefaultUnitSystem(quantity).DeepCopy(), uiEditData.UnitControl.GetUnit.DeepCopy()),
               If(uiEditData.TimeUnitControl Is Nothing, DefaultUnitSystem(QuantityType.Time).DeepCopy(), uiEditData.TimeUnitControl.GetUnit.DeepCopy()))
        ParseLines(uiEditData.InputText, BadLines)
    End Sub

    Private BadLines As Integer

    Private Shared Function PairsOf(text As String) As List(Of Double())
        Dim bad As Integer
        Return ParseLines(text, bad)
    End Function

    Private Shared Function ParseLines(text As String, ByRef BadLines As Integer) As List(Of Double())
        Dim pairs As New List(Of Double())
        BadLines = 0
        For Each line In If(text, "").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If line.Trim = "" Then Continue For
            Dim parts = line.Split({" "c, vbTab(0), ";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim t, v As Double
            If parts.Length = 2 AndAlso Double.TryParse(parts(0), t) AndAlso Double.TryParse(parts(1), v) Then
                pairs.Add({t, v})
            Else
                BadLines += 1
            End If
        Next
        Return pairs
    End Function

    ''' <summary>
    ''' Reads consecutive elements named tagName, each like &lt;value time="2 s"&gt;10 N&lt;/value&gt;,
    ''' starting at the one the navigator is on. The first element sets the units. The navigator is
    ''' left on the last of them.
    ''' </summary>
    Public Sub New(quantity As QuantityType, xpiter As XPathNodeIterator, tagName As String)
        Me.New(New InterpolationTable(0), New UnitClass(quantity), New UnitClass(QuantityType.Time))
        _TimeUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("time", ""))
        _Unit.ParseStringFromLimlFile(xpiter.Current.Value)
        Do
            Dim localTimeUnit As New UnitClass(QuantityType.Time)
            Dim localUnit As New UnitClass(quantity)
            Dim time = localTimeUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("time", ""))
            Dim value = localUnit.ParseStringFromLimlFile(xpiter.Current.Value)
            Table.AddUnsortedPair(localTimeUnit.ConvertToOther(time, _TimeUnit), localUnit.ConvertToOther(value, _Unit))
            If Not xpiter.Current.Clone().MoveToNext(tagName, "") Then Exit Do
            xpiter.Current.MoveToNext(tagName, "")
        Loop
        Table.FinishAddingUnsortedPairs()
    End Sub

    ''' <summary>
    ''' A table of native (time, value) rows, in the units of another component.
    ''' </summary>
    Public Sub New(unitsFrom As ILoadComponent, nativeRows As IEnumerable(Of List(Of Double)))
        Me.New(New InterpolationTable(0), unitsFrom.Unit.DeepCopy(), If(unitsFrom.TimeUnit, DefaultUnitSystem(QuantityType.Time)).DeepCopy())
        For Each row In nativeRows
            Table.AddUnsortedPair(_TimeUnit.ConvertToUser(row(0)), _Unit.ConvertToUser(row(1)))
        Next
        Table.FinishAddingUnsortedPairs()
    End Sub

    ''' <summary>
    ''' The pairs as {native time, native value}, in time order.
    ''' </summary>
    Public Function NativePairs() As List(Of Double())
        Dim result As New List(Of Double())
        For Each p In Table
            result.Add({_TimeUnit.ConvertToNative(p(0)), _Unit.ConvertToNative(p(1))})
        Next
        Return result
    End Function

    Public Function DeepCopy() As ILoadComponent Implements ILoadComponent.DeepCopy
        Return New LoadComponentTimeList(Sorted(Table), _Unit.DeepCopy(), _TimeUnit.DeepCopy()) With {.BadLines = BadLines}
    End Function

    Public Function DeepCopy(newSystem As UnitSystem, convertValues As Boolean) As ILoadComponent Implements ILoadComponent.DeepCopy
        Dim unit = _Unit.DeepCopy()
        unit.ChangeUnit(newSystem)
        Dim timeUnit = _TimeUnit.DeepCopy()
        timeUnit.ChangeUnit(newSystem)
        Dim table = Sorted(Me.Table)
        If convertValues Then table.ChangeUnits(_TimeUnit, timeUnit, _Unit, unit)
        Return New LoadComponentTimeList(table, unit, timeUnit) With {.BadLines = BadLines}
    End Function

    Public Function UserValue(nativeTime As Double, nativePosition As VectorDouble) As Double Implements ILoadComponent.UserValue
        Return Table.InterpolateLinear(_TimeUnit.ConvertToUser(nativeTime))
    End Function

    Public Function NativeValue(nativeTime As Double, nativePosition As VectorDouble) As Double Implements ILoadComponent.NativeValue
        Return _Unit.ConvertToNative(UserValue(nativeTime, nativePosition))
    End Function

    ''' <summary>
    ''' At time 0.
    ''' </summary>
    Public Function NativeValue() As Double Implements ILoadComponent.NativeValue
        Return NativeValue(0, Nothing)
    End Function

    Public Function NativeValue(nativeTime As Double) As Double Implements ILoadComponent.NativeValue
        Return NativeValue(nativeTime, Nothing)
    End Function

    Public Function NativeValue(nativePosition As VectorDouble) As Double Implements ILoadComponent.NativeValue
        Return NativeValue(0, nativePosition)
    End Function

    Public Function DependsOnTime() As Boolean Implements ILoadComponent.DependsOnTime
        Return True
    End Function

    Public Function DependsOnPosition() As Boolean Implements ILoadComponent.DependsOnPosition
        Return False
    End Function

    Public Function IsConstantUniform() As Boolean Implements ILoadComponent.IsConstantUniform
        Return False
    End Function

    ''' <summary>
    ''' The editor text: one "time value" line a pair, in user units.
    ''' </summary>
    Public Overloads Function ToString(Optional format As String = Nothing) As String Implements ILoadComponent.ToString
        Dim lines As New List(Of String)
        For Each p In Table
            lines.Add(p(0).ToString(If(format, "")) & " " & p(1).ToString(If(format, "")))
        Next
        Return String.Join(vbCrLf, lines)
    End Function

    Public Overrides Function ToString() As String
        Return ToString(Nothing)
    End Function

    Public Sub WriteLimlFile(writer As XmlWriter, componentName As String) Implements ILoadComponent.WriteLimlFile
        For Each p In Table
            writer.WriteStartElement(componentName)
            writer.WriteAttributeString("time", "", _TimeUnit.MakeString(p(0), ""))
            writer.WriteString(_Unit.MakeString(p(1), ""))
            writer.WriteEndElement()
        Next
    End Sub

    Public Function UiEditControl(componentName As String, allowTimeDependence As Boolean, allowPositionDependence As Boolean) As LoadComponentEditor Implements ILoadComponent.UiEditControl
        Return New LoadComponentEditor(_Unit, ToString(Nothing), componentName, allowTimeDependence, allowPositionDependence, True, _TimeUnit, Nothing)
    End Function

    ''' <summary>
    ''' The simple editor holds one value, so it shows the value at time 0.
    ''' </summary>
    Public Function UiEditControlSimple(componentName As String, allowPositionDependence As Boolean) As LoadComponentEditorSimple Implements ILoadComponent.UiEditControlSimple
        Return New LoadComponentEditorSimple(_Unit, UserValue(0, Nothing).ToString(), componentName, allowPositionDependence)
    End Function

    ''' <summary>
    ''' The table's corners between the two times, plus the values at both ends, in graphUnit.
    ''' </summary>
    Public Function GraphPoints(minNativeTime As Double, maxNativeTime As Double, graphUnit As UnitClass) As PointPairList Implements ILoadComponent.GraphPoints
        Dim points As New PointPairList
        points.Add(minNativeTime, graphUnit.ConvertToUser(NativeValue(minNativeTime)))
        For Each p In NativePairs()
            If p(0) > minNativeTime AndAlso p(0) < maxNativeTime Then points.Add(p(0), graphUnit.ConvertToUser(p(1)))
        Next
        If maxNativeTime > minNativeTime Then points.Add(maxNativeTime, graphUnit.ConvertToUser(NativeValue(maxNativeTime)))
        Return points
    End Function

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ILoadComponent.UpdateUnitSystem
        _Unit.UpdateUnitSystem(system)
        _TimeUnit.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Nothing when the table is usable.
    ''' </summary>
    Public Function ErrorMessage() As String Implements ILoadComponent.ErrorMessage
        If BadLines > 0 Then Return "Lines of the table that are not a time and a value: " & BadLines & "."
        If Table.Count = 0 Then Return "The table is empty."
        Return Nothing
    End Function

    Public Function IsDefault() As Boolean Implements ILoadComponent.IsDefault
        Return False
    End Function

    Public Function MightBeNonZero() As Boolean Implements ILoadComponent.MightBeNonZero
        For Each p In Table
            If p(1) <> 0 Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property Unit As UnitClass Implements ILoadComponent.Unit
        Get
            Return _Unit
        End Get
    End Property

    Public ReadOnly Property TimeUnit As UnitClass Implements ILoadComponent.TimeUnit
        Get
            Return _TimeUnit
        End Get
    End Property

    ''' <summary>
    ''' A table does not depend on position, so it has no position unit.
    ''' </summary>
    Public ReadOnly Property PositionUnit As UnitClass Implements ILoadComponent.PositionUnit
        Get
            Return Nothing
        End Get
    End Property

End Class
