''' <summary>
''' Writes elements to two ASCII text files, one line per element in each: vertex coordinates go to
''' the element file, and the upper triangle of the element's matrix goes to the matrix file. The
''' constructor opens both writers, and Dispose closes them.
''' </summary>
Friend Class ElementExporter
    Implements IDisposable

    Public Sub New(elementFileName As String, matrixFileName As String)
        ElementFile = My.Computer.FileSystem.OpenTextFileWriter(elementFileName, False, System.Text.Encoding.ASCII)
        Try
            ' If opening the matrix file fails, the already opened element file is closed before
            ' rethrowing.
            MatrixFile = My.Computer.FileSystem.OpenTextFileWriter(matrixFileName, False, System.Text.Encoding.ASCII)
        Catch
            ElementFile.Close()
            Throw
        End Try
    End Sub

    Public Sub ExportElement(etype As Integer, coordinates As VectorDouble(), matrix As LittleMatrix)

        ' Reads coordinates from index 1 through etype, skipping index 0, so the array needs at
        ' least etype+1 entries.
        For counter = 1 To etype
            Dim position As VectorDouble = coordinates(counter)
            ElementFile.Write(position.X & " " & position.Y & " " & position.Z & " ")
        Next
        ElementFile.WriteLine()

        For row = 1 To matrix.NumRows
            ' Starting at the diagonal writes only the upper triangle, so a 3x3 matrix gives six
            ' values.
            For column = row To matrix.NumColumns
                MatrixFile.Write(matrix(row, column) & " ")
            Next
        Next
        MatrixFile.WriteLine()

    End Sub

    Private disposedValue As Boolean ' To detect redundant calls
    Private ElementFile As System.IO.StreamWriter
    Private MatrixFile As System.IO.StreamWriter

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' This guard makes repeated Dispose calls harmless.
        If Not Me.disposedValue Then
            If disposing Then
                ElementFile?.Close()
                MatrixFile?.Close()
            End If
            Me.disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
