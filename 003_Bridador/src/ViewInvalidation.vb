Friend Structure ViewInvalidation
  ''' <summary>
  ''' Each flag widens what must be refreshed. Leaving the graphics flags false when only the
  ''' controls or the manager changed avoids a redraw.
  ''' </summary>
  Public Controls, Manager, LightGraphics, HeavyGraphics, MeshInterior As Boolean
  'controls - Toolbar or Ribbon or combo lists
  'manager-- Manager tree or property sheets
  'graphics-- anything needing redraw
  'note: for performance, graphics should be completely avoided if the invalidation is limited to controls and/or manager
End Structure

Enum PropID
  TimePeriod = 1
  NumberOfModes
  ConvergenceTolerance
  TimeStep
  AutomaticTimeStepping
  EigenShiftPoint
  ModalResponse
  MaxAndMinTimeStep
  KeepEveryNthTimeStep
  RegularTimePoints
  ListOfTimePoints
  ''' <summary>
  ''' New settings go before ListOfTimePoints, or MAX must move to the new final member.
  ''' </summary>
  MAX = ListOfTimePoints
End Enum
