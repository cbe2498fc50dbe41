' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5G, groups.
Public NotInheritable Class H5G
    ''' <summary>H5G_info_t.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure info_t
        Public storage_type As Integer
        Public nlinks As ULong
        Public max_corder As Long
        <MarshalAs(UnmanagedType.U1)> Public mounted As Boolean
    End Structure

    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Gcreate2")>
    Public Shared Function create(loc_id As Long, name As String, lcpl_id As Long, gcpl_id As Long, gapl_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Gopen2")>
    Public Shared Function open(loc_id As Long, name As String, Optional gapl_id As Long = H5P.DEFAULT) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Gget_info")>
    Public Shared Function get_info(loc_id As Long, ByRef ginfo As info_t) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Gclose")>
    Public Shared Function close(group_id As Long) As Integer
    End Function
End Class
