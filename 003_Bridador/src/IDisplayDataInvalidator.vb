''' <summary>
''' Callers use its three methods to mark kinds of display data as out of date.
''' </summary>
Friend Interface IDisplayDataInvalidator

  Sub InvalidateBadElemIds()
  Sub InvalidatePoses()
  Sub InvalidateRotatableLoads()

End Interface
