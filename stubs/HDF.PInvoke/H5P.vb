' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5P, property lists. The
' property list classes are the library's own global ids, read when this class is first used.
Public NotInheritable Class H5P
    Public Const [DEFAULT] As Long = 0
    Public Const CRT_ORDER_TRACKED As UInteger = 1
    Public Const CRT_ORDER_INDEXED As UInteger = 2

    Public Shared ReadOnly FILE_ACCESS As Long = H5.GlobalId("H5P_CLS_FILE_ACCESS_ID_g")
    Public Shared ReadOnly GROUP_CREATE As Long = H5.GlobalId("H5P_CLS_GROUP_CREATE_ID_g")

    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Pcreate")>
    Public Shared Function create(cls_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Pset_libver_bounds")>
    Public Shared Function set_libver_bounds(plist_id As Long, low As H5F.libver_t, high As H5F.libver_t) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Pset_link_creation_order")>
    Public Shared Function set_link_creation_order(plist_id As Long, crt_order_flags As UInteger) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Pset_link_phase_change")>
    Public Shared Function set_link_phase_change(plist_id As Long, max_compact As UInteger, min_dense As UInteger) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Pclose")>
    Public Shared Function close(plist_id As Long) As Integer
    End Function
End Class
