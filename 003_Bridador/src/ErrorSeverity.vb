''' <summary>
''' Two severity levels, numbered from 1, so no member has the default value zero.
''' </summary>
Public Enum ErrorSeverity
  Fatal = 1
  Warning = 2
End Enum
