' Part of the stand-in for HDF.PInvoke (not served; see H5.vb): H5F, HDF5 files.
Public NotInheritable Class H5F
    Public Const ACC_RDONLY As UInteger = 0
    Public Const ACC_TRUNC As UInteger = 2

    ''' <summary>
    ''' Holds V18 alone, unlike the library's libver_t with EARLIEST, V110, LATEST.
    ''' </summary>
    Public Enum libver_t
        V18 = 1
    End Enum

    Private Sub New()
    End Sub

    <DllImport(H5.Library, EntryPoint:="H5Fcreate")>
    Public Shared Function create(filename As String, flags As UInteger, create_plist As Long, access_plist As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Fopen")>
    Public Shared Function open(filename As String, flags As UInteger, plist As Long) As Long
    End Function

    <DllImport(H5.Library, EntryPoint:="H5Fclose")>
    Public Shared Function close(file_id As Long) As Integer
    End Function
End Class
