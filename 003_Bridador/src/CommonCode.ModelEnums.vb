Partial Module CommonCode

    ''' <summary>
    ''' The axes by their bare names, for files that import this class and write X, Y and Z.
    ''' </summary>
    Friend NotInheritable Class ModelEnums
        Public Const X As AxisType = AxisType.X
        Public Const Y As AxisType = AxisType.Y
        Public Const Z As AxisType = AxisType.Z
    End Class

End Module
