' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5S, dataspaces.
Public NotInheritable Class H5S
    Public Const ALL As Long = 0

    ''' <summary>
    ''' Unlike the library's class_t, this lacks SIMPLE (1) and NO_CLASS (-1).
    ''' </summary>
    Public Enum class_t
        SCALAR = 0
        NULL = 2
    End Enum

    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Screate")>
    Public Shared Function create(type As class_t) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Screate_simple")>
    Public Shared Function create_simple(rank As Integer, dims As ULong(), maxdims As ULong()) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Sget_simple_extent_npoints")>
    Public Shared Function get_simple_extent_npoints(space_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Sclose")>
    Public Shared Function close(space_id As Long) As Integer
    End Function
End Class
