''' <summary>
''' Requirement levels from REQD at 1 to NOTALLOWED at 4, so 0 matches none.
''' </summary>
Public Enum VALID
  REQD = 1
  USEFUL
  IGNORED
  NOTALLOWED
End Enum
