' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5T, datatypes. The predefined
' types are the library's own global ids, read when this class is first used.
Public NotInheritable Class H5T
    Public Shared ReadOnly NATIVE_INT As Long = H5.GlobalId("H5T_NATIVE_INT_g")
    Public Shared ReadOnly NATIVE_DOUBLE As Long = H5.GlobalId("H5T_NATIVE_DOUBLE_g")
    Public Shared ReadOnly NATIVE_SCHAR As Long = H5.GlobalId("H5T_NATIVE_SCHAR_g")
    Public Shared ReadOnly C_S1 As Long = H5.GlobalId("H5T_C_S1_g")

    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Tcopy")>
    Public Shared Function copy(type_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Tset_size")>
    Public Shared Function set_size(type_id As Long, size As IntPtr) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Tget_size")>
    Public Shared Function get_size(type_id As Long) As IntPtr
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Tarray_create2")>
    Public Shared Function array_create(base_id As Long, ndims As UInteger, dims As ULong()) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Tclose")>
    Public Shared Function close(type_id As Long) As Integer
    End Function
End Class
