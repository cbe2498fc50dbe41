''' <summary>
''' Three error severities numbered from 1, so no member equals the default value zero.
''' </summary>
Public Enum ErrorType
    Warning = 1
    Ignored = 2
    Fatal = 3
End Enum
