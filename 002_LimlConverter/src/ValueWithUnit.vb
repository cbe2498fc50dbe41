' Pairs one number with a UnitClass: the number is stored in the user unit, and NativeValue
' converts through that unit on every get and set, so ToString and FromLimlFileString work with
' the stored figure directly.
Option Explicit On

Class ValueWithUnit
    Private _UserValue As Double 'Stored in the unit system it is written into
    Private ReadOnly Unit As UnitClass

    Public Sub New(ByVal quantity As QuantityType)
        Unit = New UnitClass(quantity)
    End Sub

    Public Sub New(ByVal unit As UnitClass)
        Me.Unit = unit.DeepCopy
    End Sub

    Public Function DeepCopy() As ValueWithUnit
        Dim newVWU As New ValueWithUnit(Unit)
        newVWU._UserValue = _UserValue
        Return newVWU
    End Function

    Public Property NativeValue() As Double
        Get
            Return Unit.ConvertToNative(_UserValue)
        End Get
        Set(ByVal Value As Double)
            _UserValue = Unit.ConvertToUser(Value)
        End Set
    End Property

    Public ReadOnly Property UserValue() As Double
        Get
            Return _UserValue
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Unit.MakeString(_UserValue, "")
    End Function

    Public Sub FromLimlFileString(ByVal textValue As String, Optional ByVal defaultToMillimeterOrDegrees As Boolean = False)
        _UserValue = Unit.ParseStringFromLimlFile(textValue, defaultToMillimeterOrDegrees)
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' The old unit is copied before ChangeUnit so ConvertToOther still has the previous unit
        ' to convert from; with convertValues False the stored number is kept and simply read in
        ' the new unit.
        Dim oldUnit As UnitClass = Unit.DeepCopy
        Unit.ChangeUnit(newSystem)
        If convertValues Then
            _UserValue = oldUnit.ConvertToOther(_UserValue, Unit)
        End If
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' A value of zero leaves the unit untouched.
        If NativeValue <> 0 Then
            Unit.UpdateUnitSystem(system)
        End If
    End Sub


End Class
