''' <summary>
''' Tracks the running maximum and minimum of the values passed to AddingValue, skipping NaN and
''' NoValue. AutoMax starts at Double.MinValue and AutoMin at Double.MaxValue, so the first accepted
''' value sets both. User limits and the auto-mode flag are stored alongside, DeepCopy duplicates
''' all of this state, and ChangeUnits rewrites the four bounds into native units.
''' </summary>
Class MaxAndMinClass
  Public ViewChanges As Boolean
  Private AutoMode As Boolean
  Private UserMax As Double
  Private UserMin As Double
  Private _AutoMax As Double = Double.MinValue
  Private _AutoMin As Double = Double.MaxValue

  Public Sub New()
    AutoMode = True
  End Sub

  Public Function DeepCopy() As MaxAndMinClass
    Dim newValue As New MaxAndMinClass
    newValue._AutoMax = _AutoMax
    newValue._AutoMin = _AutoMin
    newValue.AutoMode = AutoMode
    newValue.UserMax = UserMax
    newValue.UserMin = UserMin
    newValue.ViewChanges = ViewChanges
    Return newValue
  End Function

  Public ReadOnly Property AutoMax() As Double
    Get
      Return _AutoMax
    End Get
  End Property

  Public ReadOnly Property AutoMin() As Double
    Get
      Return _AutoMin
    End Get
  End Property

  Public Sub AddingValue(ByVal value As Double)
    ' The view flag is raised even when the value is then rejected.
    ViewChanges = True
    If Not Double.IsNaN(value) And value <> NoValue Then
      _AutoMax = Math.Max(_AutoMax, value)
      _AutoMin = Math.Min(_AutoMin, value)
    End If
  End Sub

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal quantityId As QuantityType)
    ' Only when values are not being converted, each stored bound is treated as a number in
    ' newSystem's unit and rewritten as native; with convertValues True nothing changes.
    If Not convertValues Then
      _AutoMax = newSystem.UnitOf(quantityId).ConvertToNative(_AutoMax)
      _AutoMin = newSystem.UnitOf(quantityId).ConvertToNative(_AutoMin)
      UserMax = newSystem.UnitOf(quantityId).ConvertToNative(UserMax)
      UserMin = newSystem.UnitOf(quantityId).ConvertToNative(UserMin)

    End If
  End Sub

End Class
