''' <summary>
''' Wraps a BinaryReader to read big-endian values: each value's bytes are fetched one at a time,
''' reversed and decoded with BitConverter. Disposing it disposes the inner BinaryReader.
''' </summary>
Class BinaryReaderBigEndian
    Implements IDisposable

    Private LEReader As System.IO.BinaryReader
    Sub New(stream As System.IO.Stream)
        LEReader = New System.IO.BinaryReader(stream)
    End Sub

    Function ReadBytes(count As Integer) As Byte()
        ' A count of 0 gives an empty array, and running out of data throws EndOfStreamException
        ' from ReadByte rather than returning a short array.
        Dim bytes(count - 1) As Byte
        For i As Integer = 0 To count - 1
            bytes(i) = LEReader.ReadByte()
        Next

        Return bytes
    End Function
    Function ReadUint16() As UShort
        Dim bytes() As Byte = ReadBytes(2)
        ' Reversing puts the big-endian bytes in the order BitConverter expects on a little-endian
        ' machine.
        Array.Reverse(bytes)
        Return BitConverter.ToUInt16(bytes, 0)
    End Function

    Function ReadInt32(Optional ByVal tracer As String = Nothing) As Integer
        Dim bytes() As Byte = ReadBytes(4)
        Array.Reverse(bytes)
        Return BitConverter.ToInt32(bytes, 0)
    End Function

    Function ReadSingle(Optional ByVal tracer As String = Nothing) As Single
        Dim bytes() As Byte = ReadBytes(4)
        Array.Reverse(bytes)
        Return BitConverter.ToSingle(bytes, 0)
    End Function

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                LEReader.Dispose()
            End If
            disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
