' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5A, attributes.
Public NotInheritable Class H5A
    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Acreate2")>
    Public Shared Function create(loc_id As Long, attr_name As String, type_id As Long, space_id As Long, acpl_id As Long, aapl_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Aopen")>
    Public Shared Function open(obj_id As Long, attr_name As String, Optional aapl_id As Long = H5P.DEFAULT) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Aexists")>
    Public Shared Function exists(obj_id As Long, attr_name As String) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Aread")>
    Public Shared Function read(attr_id As Long, type_id As Long, buf As IntPtr) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Awrite")>
    Public Shared Function write(attr_id As Long, type_id As Long, buf As IntPtr) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Aget_type")>
    Public Shared Function get_type(attr_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Aclose")>
    Public Shared Function close(attr_id As Long) As Integer
    End Function
End Class
