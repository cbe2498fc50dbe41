''' <summary>
''' A load component editor that raises InputChanged, exposes its text and its formula or time-list
''' mode, and holds the value, time and position unit choosers.
''' </summary>
Friend Interface ILoadComponentEditor

  Event InputChanged As EventHandler

  ReadOnly Property IsFormula As Boolean
  ReadOnly Property IsTimeList As Boolean

  Property UnitControl As UnitChooserControl
  Property TimeUnitControl As UnitChooserControl
  Property PositionUnitControl As UnitChooserControl

  ReadOnly Property InputText As String

  Property Enabled As Boolean

End Interface
