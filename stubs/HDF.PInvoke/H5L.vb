' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5L, links.
Public NotInheritable Class H5L
    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Lexists")>
    Public Shared Function exists(loc_id As Long, name As String, Optional lapl_id As Long = H5P.DEFAULT) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Lget_name_by_idx")>
    Public Shared Function get_name_by_idx(loc_id As Long, group_name As String, idx_type As H5.index_t, order As H5.iter_order_t, n As ULong, name As StringBuilder, size As IntPtr, Optional lapl_id As Long = H5P.DEFAULT) As IntPtr
    End Function
End Class
