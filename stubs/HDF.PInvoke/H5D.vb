' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5D, datasets.
Public NotInheritable Class H5D
    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Dcreate2")>
    Public Shared Function create(loc_id As Long, name As String, type_id As Long, space_id As Long, lcpl_id As Long, dcpl_id As Long, dapl_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Dopen2")>
    Public Shared Function open(loc_id As Long, name As String, Optional dapl_id As Long = H5P.DEFAULT) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Dread")>
    Public Shared Function read(dset_id As Long, mem_type_id As Long, mem_space_id As Long, file_space_id As Long, plist_id As Long, buf As IntPtr) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Dwrite")>
    Public Shared Function write(dset_id As Long, mem_type_id As Long, mem_space_id As Long, file_space_id As Long, plist_id As Long, buf As IntPtr) As Integer
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Dget_space")>
    Public Shared Function get_space(dset_id As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Dclose")>
    Public Shared Function close(dset_id As Long) As Integer
    End Function
End Class
