' Stand-in for SlimDX.DataStream and SlimDX.DataRectangle (the SlimDX library is not to be had
' here). In SlimDX a DataStream reads and writes locked Direct3D memory; here it reads and
' writes the byte array that the stand-in texture or vertex buffer keeps, so what is written
' is really stored.

Imports System.Runtime.InteropServices

''' <summary>
''' A fixed-length stream over a part of a byte array.
''' </summary>
Public Class DataStream
    Inherits Stream

    Private ReadOnly _Buffer As Byte()
    Private ReadOnly _Offset As Integer
    Private ReadOnly _Length As Integer
    Private _Position As Long

    ''' <summary>
    ''' A stream over length bytes of buffer, starting at offset.
    ''' </summary>
    Public Sub New(buffer As Byte(), offset As Integer, length As Integer)
        _Buffer = buffer
        _Offset = offset
        _Length = length
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            Return _Length
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return _Position
        End Get
        Set(value As Long)
            Seek(value, SeekOrigin.Begin)
        End Set
    End Property

    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Dim target As Long
        Select Case origin
            Case SeekOrigin.Begin : target = offset
            Case SeekOrigin.Current : target = _Position + offset
            Case Else : target = _Length + offset
        End Select
        If target < 0 OrElse target > _Length Then Throw New ArgumentOutOfRangeException(NameOf(offset), "The position is outside the stream.")
        _Position = target
        Return _Position
    End Function

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Dim n = CInt(Math.Min(count, _Length - _Position))
        Array.Copy(_Buffer, _Offset + _Position, buffer, offset, n)
        _Position += n
        Return n
    End Function

    ''' <summary>
    ''' Writes count bytes of buffer from offset. Writing past the end of the stream fails, as
    ''' locked Direct3D memory has a fixed size.
    ''' </summary>
    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        If count > _Length - _Position Then Throw New EndOfStreamException("Cannot write beyond the end of the stream.")
        Array.Copy(buffer, offset, _Buffer, _Offset + _Position, count)
        _Position += count
    End Sub

    ''' <summary>
    ''' Writes one value of a plain structure (such as a vertex) in its in-memory layout.
    ''' </summary>
    Public Overloads Sub Write(Of T As Structure)(value As T)
        WriteRange(New T() {value})
    End Sub

    ''' <summary>
    ''' Writes an array of plain structures (such as vertices) in their in-memory layout.
    ''' </summary>
    Public Sub WriteRange(Of T As Structure)(data As T())
        Dim bytes(Marshal.SizeOf(GetType(T)) * data.Length - 1) As Byte
        Dim handle = GCHandle.Alloc(data, GCHandleType.Pinned)
        Try
            Marshal.Copy(handle.AddrOfPinnedObject(), bytes, 0, bytes.Length)
        Finally
            handle.Free()
        End Try
        Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Reads count plain structures (such as vertices) back from their in-memory layout.
    ''' </summary>
    Public Function ReadRange(Of T As Structure)(count As Integer) As T()
        Dim result(count - 1) As T
        Dim bytes(Marshal.SizeOf(GetType(T)) * count - 1) As Byte
        If Read(bytes, 0, bytes.Length) < bytes.Length Then Throw New EndOfStreamException("Cannot read beyond the end of the stream.")
        Dim handle = GCHandle.Alloc(result, GCHandleType.Pinned)
        Try
            Marshal.Copy(bytes, 0, handle.AddrOfPinnedObject(), bytes.Length)
        Finally
            handle.Free()
        End Try
        Return result
    End Function

    Public Overrides Sub Flush()
    End Sub

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException("A DataStream has a fixed length.")
    End Sub
End Class

''' <summary>
''' A locked rectangle of texture memory: Data holds the rows, each Pitch bytes long.
''' </summary>
Public Class DataRectangle
    Public ReadOnly Property Pitch As Integer
    Public ReadOnly Property Data As DataStream

    Public Sub New(pitch As Integer, data As DataStream)
        _Pitch = pitch
        _Data = data
    End Sub
End Class
