''' <summary>
''' The project (.liml) file format.
''' </summary>
Friend Module LimlTools

    ''' <summary>
    ''' The format version written into saved files. Reading accepts versions up to this one
    ''' without a warning.
    ''' </summary>
    Public Const VersionCurrent As String = "37"

End Module
