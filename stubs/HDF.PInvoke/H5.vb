' Stand-in for HDF.PInvoke (not served): a thin P/Invoke layer over the HDF5 1.10 C library,
' holding only the members the program calls (it writes Code_Aster .med meshes and reads .rmed
' results). Types follow HDF5: hid_t = Long, herr_t and htri_t = Integer, hsize_t = ULong,
' size_t and ssize_t = IntPtr. The library is Debian's serial HDF5 (package libhdf5-103-1).
' This file: H5, the library as a whole, and the reading of the library's global ids.
Public NotInheritable Class H5
    Friend Const Library As String = "libhdf5_serial.so.103"

    Public Enum index_t
        NAME = 0
    End Enum

    Public Enum iter_order_t
        INC = 0
    End Enum

    Private Sub New()
    End Sub

    <DllImport(Library, EntryPoint:="H5open")>
    Public Shared Function open() As Integer
    End Function

    Private Const RTLD_NOW As Integer = 2

    <DllImport("libdl.so.2")>
    Private Shared Function dlopen(fileName As String, flags As Integer) As IntPtr
    End Function

    <DllImport("libdl.so.2")>
    Private Shared Function dlsym(handle As IntPtr, symbol As String) As IntPtr
    End Function

    ''' <summary>
    ''' Reads one of the library's global hid_t variables (such as H5T_NATIVE_INT_g). H5open sets
    ''' them, so it is called first.
    ''' </summary>
    Friend Shared Function GlobalId(name As String) As Long
        open()
        Dim handle = dlopen(Library, RTLD_NOW)
        If handle = IntPtr.Zero Then Throw New DllNotFoundException(Library)
        Dim address = dlsym(handle, name)
        If address = IntPtr.Zero Then Throw New EntryPointNotFoundException(name)
        Return Marshal.ReadInt64(address)
    End Function
End Class
