Imports System.Xml
Imports System.Xml.XPath
Imports ZedGraph

''' <summary>
''' A load value given as a number or as a formula in t (time) and x, y, z (position), e.g.
''' "10" or "2*t+0.5*x". The formula is in user units: t in TimeUnit, x, y, z in PositionUnit and the
''' result in Unit.
''' </summary>
Friend Class LoadComponentFormula
    Implements ILoadComponent

    Private ReadOnly Text As String
    Private ReadOnly _Unit As UnitClass
    Private ReadOnly _TimeUnit As UnitClass
    Private ReadOnly _PositionUnit As UnitClass
    Private ReadOnly Expression As MathExpression

    ''' <summary>
    ''' A blank text counts as 0.
    ''' </summary>
    Private Sub New(text As String, unit As UnitClass, timeUnit As UnitClass, positionUnit As UnitClass)
        Me.Text = If(text Is Nothing OrElse text.Trim = "", "0", text.Trim)
        _Unit = unit
        _TimeUnit = If(timeUnit, DefaultUnitSystem(QuantityType.Time).DeepCopy())
        _PositionUnit = If(positionUnit, DefaultUnitSystem(QuantityType.First).DeepCopy())
        Expression = New MathExpression(Me.Text, LoadComponentEditorSimple.VariableNames)
    End Sub

    Private Shared Function NumberText(userValue As Double) As String
        Return userValue.ToString("R", Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Zero, in the default unit of the quantity.
    ''' </summary>
    Public Sub New(quantity As QuantityType)
        Me.New(quantity, 0.0)
    End Sub

    ''' <summary>
    ''' A constant given in native units, shown in the default unit of the quantity.
    ''' </summary>
    Public Sub New(quantity As QuantityType, nativeValue As Double)
        Me.New(quantity, nativeValue, Nothing)
    End Sub

    Public Sub New(quantity As QuantityType, nativeValue As Double, positionUnit As UnitClass)
        Me.New(NumberText(DefaultUnitSystem(quantity).ConvertToUser(nativeValue)), DefaultUnitSystem(quantity).DeepCopy(), Nothing, If(positionUnit Is Nothing, Nothing, positionUnit.DeepCopy()))
    End Sub

    ''' <summary>
    ''' A constant given in the unit passed.
    ''' </summary>
    Public Sub New(userValue As Double, unit As UnitClass)
        Me.New(NumberText(userValue), unit.DeepCopy(), Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A constant (native value) in the units of another component, e.g. to replace its value.
    ''' </summary>
    Public Sub New(unitsFrom As ILoadComponent, nativeValue As Double)
        Me.New(NumberText(unitsFrom.Unit.ConvertToUser(nativeValue)), unitsFrom.Unit.DeepCopy(), unitsFrom.TimeUnit?.DeepCopy(), unitsFrom.PositionUnit?.DeepCopy())
    End Sub

    ''' <summary>
    ''' What the user typed in an editor. otherPositionUnitControl, when given, holds the unit of x,
    ''' y and z instead of the editor's own.
    ''' </summary>
    Public Sub New(quantity As QuantityType, uiEditData As ILoadComponentEditor, Optional otherPositionUnitControl As UnitChooserControl = Nothing)
        Me.New(uiEditData.InputText,
               If(uiEditData.UnitControl Is Nothing, DefaultUnitSystem(quantity).DeepCopy(), uiEditData.UnitControl.GetUnit.DeepCopy()),
               If(uiEditData.TimeUnitControl Is Nothing, Nothing, uiEditData.TimeUnitControl.GetUnit.DeepCopy()),
               If(otherPositionUnitControl IsNot Nothing, otherPositionUnitControl.GetUnit.DeepCopy(),
                  If(uiEditData.PositionUnitControl Is Nothing, Nothing, uiEditData.PositionUnitControl.GetUnit.DeepCopy())))
    End Sub

    ''' <summary>
    ''' Reads the element the navigator is on: either "number unit" (e.g. "10 N"), or a formula with
    ''' its units in the attributes unit, timeunit and positionunit. The navigator is not moved.
    ''' </summary>
    Public Sub New(quantity As QuantityType, xpiter As XPathNodeIterator)
        Me.New(ReadText(quantity, xpiter), ReadUnit(quantity, xpiter, "unit", Nothing), ReadUnit(QuantityType.Time, xpiter, "timeunit", Nothing), ReadUnit(QuantityType.First, xpiter, "positionunit", Nothing))
    End Sub

    Private Shared Function ReadText(quantity As QuantityType, xpiter As XPathNodeIterator) As String
        If xpiter.Current.GetAttribute("unit", "") <> "" Then Return xpiter.Current.Value
        Dim unit As New UnitClass(quantity)
        Return NumberText(unit.ParseStringFromLimlFile(xpiter.Current.Value))
    End Function

    Private Shared Function ReadUnit(quantity As QuantityType, xpiter As XPathNodeIterator, attribute As String, fallback As UnitClass) As UnitClass
        Dim unit As New UnitClass(quantity)
        If attribute = "unit" AndAlso xpiter.Current.GetAttribute("unit", "") = "" Then
            ' A plain "number unit" carries its unit in the text.
            unit.ParseStringFromLimlFile(xpiter.Current.Value)
            Return unit
        End If
        Dim symbol = xpiter.Current.GetAttribute(attribute, "")
        If symbol = "" Then Return fallback
        unit.SetFromFileString(symbol)
        Return unit
    End Function

    Public Function DeepCopy() As ILoadComponent Implements ILoadComponent.DeepCopy
        Return New LoadComponentFormula(Text, _Unit.DeepCopy(), _TimeUnit.DeepCopy(), _PositionUnit.DeepCopy())
    End Function

    ''' <summary>
    ''' The units become those of newSystem. With convertValues a number is converted so the
    ''' quantity stays the same; a formula keeps its own units, since its terms can't be converted
    ''' one by one. Without convertValues the number is kept as typed.
    ''' </summary>
    Public Function DeepCopy(newSystem As UnitSystem, convertValues As Boolean) As ILoadComponent Implements ILoadComponent.DeepCopy
        If convertValues AndAlso Not IsSimpleNumber Then Return DeepCopy()
        Dim unit = _Unit.DeepCopy()
        unit.ChangeUnit(newSystem)
        Dim timeUnit = _TimeUnit.DeepCopy()
        timeUnit.ChangeUnit(newSystem)
        Dim positionUnit = _PositionUnit.DeepCopy()
        positionUnit.ChangeUnit(newSystem)
        Dim newText = Text
        If convertValues Then newText = NumberText(_Unit.ConvertToOther(UserValue(0, Nothing), unit))
        Return New LoadComponentFormula(newText, unit, timeUnit, positionUnit)
    End Function

    Public ReadOnly Property IsSimpleNumber As Boolean
        Get
            Return Expression.IsSimpleNumber AndAlso Not Expression.HasError
        End Get
    End Property

    ''' <summary>
    ''' The value in the formula's own unit. A formula with an error gives 0.
    ''' </summary>
    Public Function UserValue(nativeTime As Double, nativePosition As VectorDouble) As Double Implements ILoadComponent.UserValue
        If Expression.HasError Then Return 0
        ' VectorDouble is a structure, so a position passed as Nothing is the origin.
        Dim x = _PositionUnit.ConvertToUser(nativePosition.X)
        Dim y = _PositionUnit.ConvertToUser(nativePosition.Y)
        Dim z = _PositionUnit.ConvertToUser(nativePosition.Z)
        Return Expression.Evaluate(_TimeUnit.ConvertToUser(nativeTime), x, y, z)
    End Function

    Public Function NativeValue(nativeTime As Double, nativePosition As VectorDouble) As Double Implements ILoadComponent.NativeValue
        Return _Unit.ConvertToNative(UserValue(nativeTime, nativePosition))
    End Function

    ''' <summary>
    ''' At time 0 and the origin.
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
        Return Not Expression.HasError AndAlso Expression.HasVariable(1)
    End Function

    Public Function DependsOnPosition() As Boolean Implements ILoadComponent.DependsOnPosition
        Return Not Expression.HasError AndAlso (Expression.HasVariable(2) Or Expression.HasVariable(3) Or Expression.HasVariable(4))
    End Function

    Public Function IsConstantUniform() As Boolean Implements ILoadComponent.IsConstantUniform
        Return Not DependsOnTime() AndAlso Not DependsOnPosition()
    End Function

    ''' <summary>
    ''' A number with its unit ("10 N"), or the formula followed by its unit ("2*t N").
    ''' </summary>
    Public Overloads Function ToString(Optional format As String = Nothing) As String Implements ILoadComponent.ToString
        If IsSimpleNumber Then Return _Unit.MakeString(UserValue(0, Nothing), If(format, ""))
        Return (Text & " " & _Unit.ToString()).TrimEnd
    End Function

    Public Overrides Function ToString() As String
        Return ToString(Nothing)
    End Function

    ''' <summary>
    ''' The short form shown in the manager tree: the number with 4 significant digits, or the
    ''' formula.
    ''' </summary>
    Public Function ShortStringForManager() As String
        If IsSimpleNumber Then Return _Unit.PrettyString(UserValue(0, Nothing), 4)
        Return ToString(Nothing)
    End Function

    Public Sub WriteLimlFile(writer As XmlWriter, componentName As String) Implements ILoadComponent.WriteLimlFile
        writer.WriteStartElement(componentName)
        If IsSimpleNumber Then
            writer.WriteString(_Unit.MakeString(UserValue(0, Nothing), ""))
        Else
            writer.WriteAttributeString("unit", _Unit.ToString())
            If DependsOnTime() Then writer.WriteAttributeString("timeunit", _TimeUnit.ToString())
            If DependsOnPosition() Then writer.WriteAttributeString("positionunit", _PositionUnit.ToString())
            writer.WriteString(Text)
        End If
        writer.WriteEndElement()
    End Sub

    Public Function UiEditControl(componentName As String, allowTimeDependence As Boolean, allowPositionDependence As Boolean) As LoadComponentEditor Implements ILoadComponent.UiEditControl
        Return New LoadComponentEditor(_Unit, Text, componentName, allowTimeDependence, allowPositionDependence, False, _TimeUnit, _PositionUnit)
    End Function

    Public Function UiEditControlSimple(componentName As String, allowPositionDependence As Boolean) As LoadComponentEditorSimple Implements ILoadComponent.UiEditControlSimple
        Return New LoadComponentEditorSimple(_Unit, Text, componentName, allowPositionDependence)
    End Function

    ''' <summary>
    ''' The value at the origin against native time, in graphUnit: the two ends for a value that
    ''' does not change with time, otherwise 200 samples.
    ''' </summary>
    Public Function GraphPoints(minNativeTime As Double, maxNativeTime As Double, graphUnit As UnitClass) As PointPairList Implements ILoadComponent.GraphPoints
        Dim points As New PointPairList
        Dim samples As Integer = If(DependsOnTime() AndAlso maxNativeTime > minNativeTime, 200, 1)
        For i = 0 To samples
            Dim t = minNativeTime + (maxNativeTime - minNativeTime) * i / samples
            points.Add(t, graphUnit.ConvertToUser(NativeValue(t)))
        Next
        Return points
    End Function

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ILoadComponent.UpdateUnitSystem
        _Unit.UpdateUnitSystem(system)
        If DependsOnTime() Then _TimeUnit.UpdateUnitSystem(system)
        If DependsOnPosition() Then _PositionUnit.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Nothing when the formula is valid.
    ''' </summary>
    Public Function ErrorMessage() As String Implements ILoadComponent.ErrorMessage
        If Expression.HasError Then Return "Error in formula """ & Text & """."
        Return Nothing
    End Function

    ''' <summary>
    ''' A constant zero, the value a new load starts with.
    ''' </summary>
    Public Function IsDefault() As Boolean Implements ILoadComponent.IsDefault
        Return IsSimpleNumber AndAlso UserValue(0, Nothing) = 0
    End Function

    Public Function MightBeNonZero() As Boolean Implements ILoadComponent.MightBeNonZero
        Return Not IsDefault()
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

    Public ReadOnly Property PositionUnit As UnitClass Implements ILoadComponent.PositionUnit
        Get
            Return _PositionUnit
        End Get
    End Property

    Public Function GetPositionUnit() As UnitClass
        Return _PositionUnit
    End Function

End Class
