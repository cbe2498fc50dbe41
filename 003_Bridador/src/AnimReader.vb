''' <summary>
''' Parses one time step of a big-endian binary animation result file into node coordinates, 1D, 2D
''' and 3D element connectivity, per-node and per-element scalar, vector and tensor results,
''' optional masses and user numbering. Read is the only public method, and it walks the file
''' strictly in order through a BinaryReaderBigEndian. Every block it does not keep, such as titles,
''' material data and the page table, must still be consumed so later offsets stay aligned. Before
''' each variable-size block CheckCount compares the declared count with the bytes left, so a
''' corrupt header fails rather than causing a huge allocation. ReadString decodes the fixed-width
''' text fields, and sections absent from the file leave their fields as empty arrays.
''' </summary>
Class AnimReader
    Public Time As Double
    Public Nodes As VectorDouble()

    ''' <summary>
    ''' Maps a position in Nodes to the user node number, either read from the file or made up as
    ''' position plus one.
    ''' </summary>
    Public ToUserNode() As Integer = {}
    Public Elements1D(,) As Integer = {} ' {elem, nodeIndex (0-based)}
    Public Elements2D(,) As Integer = {} ' ditto
    Public Elements3D(,) As Integer = {} ' ditto

    Public ToUserElem1D() As Integer = {}
    Public ToUserElem2D() As Integer = {}
    Public ToUserElem3D() As Integer = {}

    ''' <summary>
    ''' Node and element mass arrays stay empty unless the file's mass flag is set.
    ''' </summary>
    Public NodeMass() As Double = {}
    Public NodeScalarNames() As String = {}
    ''' <summary>
    ''' Indexed (scalar variable, node), with the first index matching NodeScalarNames.
    ''' </summary>
    Public NodeScalarValues(,) As Double = {}
    Public NodeVectorNames() As String = {}
    ''' <summary>
    ''' Indexed (vector variable, node), with the first index matching NodeVectorNames.
    ''' </summary>
    Public NodeVectorValues(,) As VectorDouble = {}

    Public ElementMass1D() As Double = {}
    Public ElementScalar1DNames() As String = {}
    Public ElementScalar1DValues(,) As Double = {}

    Public ElementTensor1DNames() As String = {}
    ''' <summary>
    ''' 1D tensors keep nine raw components per element in the third dimension, at indexes 0 to 8.
    ''' </summary>
    Public ElementTensor1DValues(,,) As Double = {}

    Public ElementMass2D() As Double = {}
    Public ElementScalar2DNames() As String = {}
    Public ElementScalar2DValues(,) As Double = {}
    Public ElementTensor2DNames() As String = {}
    ''' <summary>
    ''' Only the XX, YY and XY parts of each Vector6 are filled for 2D elements.
    ''' </summary>
    Public ElementTensor2DValues(,) As Vector6 = {}

    Public ElementMass3D() As Double = {}
    Public ElementScalar3DNames() As String = {}
    Public ElementScalar3DValues(,) As Double = {}

    Public ElementTensor3DNames() As String = {}
    ''' <summary>
    ''' All six components are filled, through Vector6's 1-based indexer.
    ''' </summary>
    Public ElementTensor3DValues(,) As Vector6 = {}

    ''' <summary>
    ''' Returns a filled reader, or Nothing with errorMessage set when the format tag is wrong or
    ''' element numbering is missing; any exception during reading, including CheckCount's, also
    ''' yields Nothing.
    ''' </summary>
    Public Shared Function Read(ByVal fileName As String, ByRef errorMessage As String) As AnimReader
        errorMessage = Nothing

        Try
            Dim r As AnimReader = New AnimReader

            ' FileShare.ReadWrite lets the file be opened while another process still has it open
            ' for writing.
            Using stream As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Using reader As BinaryReaderBigEndian = New BinaryReaderBigEndian(stream)

                    Dim magic As Integer = reader.ReadInt32
                    ' The first integer must equal a fixed format tag, and any other value is
                    ' rejected before anything is allocated.
                    If magic <> &H542C Then
                        errorMessage = "Unrecognized file format. Magic number " & magic.ToString("X8") & "."
                        Return Nothing
                    End If

                    ' Time is stored on disk as a single-precision float and widened to Double
                    ' here.
                    r.Time = reader.ReadSingle

                    ' The three text fields are 81 bytes wide, the same width used for every
                    ' result name below.
                    reader.ReadBytes(81) ' file
                    reader.ReadBytes(81) ' version
                    reader.ReadBytes(81) ' header

                    ' These flags decide which optional blocks follow later, and any nonzero value
                    ' counts as true; hasUserNodeNum governs element numbering as well as node
                    ' numbering.
                    Dim hasMass As Boolean = reader.ReadInt32 <> 0
                    Dim hasUserNodeNum As Boolean = reader.ReadInt32 <> 0
                    Dim hasElement3D As Boolean = reader.ReadInt32 <> 0
                    Dim hasElement1D As Boolean = reader.ReadInt32 <> 0
                    Dim hasBeamMatID As Boolean = reader.ReadInt32 <> 0

                    ' These five integers are read only to move past them.
                    reader.ReadInt32() ' time (discrete)
                    reader.ReadInt32() ' num dofs
                    reader.ReadInt32() ' num seq terms
                    reader.ReadInt32() ' displacement pid
                    reader.ReadInt32() ' Number of ranks

                    Dim numNodes As Integer = reader.ReadInt32
                    Dim numElem2D As Integer = reader.ReadInt32
                    Dim numMats As Integer = reader.ReadInt32
                    Dim numNodeScalar As Integer = reader.ReadInt32
                    Dim numElem2DScalar As Integer = reader.ReadInt32
                    Dim numNodeVector As Integer = reader.ReadInt32
                    Dim numElem2DTensor As Integer = reader.ReadInt32

                    ' Each page table entry is six 16-bit values, so 12 bytes are skipped per
                    ' entry.
                    Dim pageTableCount As Integer = reader.ReadInt32
                    For i As Integer = 0 To pageTableCount - 1
                        For cnt As Integer = 0 To 5
                            reader.ReadUint16()
                        Next
                    Next
                    ' A node is three 4-byte floats, so at most remaining \ 12 nodes fit; for
                    ' example, 120 bytes left allows 10 nodes and a count of 11 throws.
                    CheckCount(stream, numNodes, 12)
                    ReDim r.Nodes(numNodes - 1)
                    For i As Integer = 0 To numNodes - 1
                        r.Nodes(i) = New VectorDouble(reader.ReadSingle, reader.ReadSingle, reader.ReadSingle)
                    Next

                    ' Each 2D element has four 4-byte node references, which are stored as read
                    ' without a range check against Nodes.
                    CheckCount(stream, numElem2D, 16)
                    ReDim r.Elements2D(numElem2D - 1, 3)
                    For i As Integer = 0 To numElem2D - 1
                        For iNode As Integer = 0 To 3
                            r.Elements2D(i, iNode) = reader.ReadInt32
                        Next
                    Next

                    ' One byte per 2D element is skipped here.
                    reader.ReadBytes(numElem2D)

                    ' Material block: numMats integers, then numMats 50-byte names, all discarded.
                    For i As Integer = 0 To numMats - 1
                        reader.ReadInt32()
                    Next
                    For i As Integer = 0 To numMats - 1
                        ReadString(reader, 50)
                    Next
                    ' Three 16-bit values per node are skipped.
                    For i As Integer = 0 To numNodes - 1
                        reader.ReadUint16()
                        reader.ReadUint16()
                        reader.ReadUint16()
                    Next

                    CheckCount(stream, numNodeScalar, 81)
                    ReDim r.NodeScalarNames(numNodeScalar - 1)
                    For i As Integer = 0 To numNodeScalar - 1
                        r.NodeScalarNames(i) = ReadString(reader, 81)
                    Next

                    CheckCount(stream, numElem2DScalar, 81)
                    ReDim r.ElementScalar2DNames(numElem2DScalar - 1)
                    For i As Integer = 0 To numElem2DScalar - 1
                        r.ElementScalar2DNames(i) = ReadString(reader, 81)
                    Next

                    ' Here one item is a whole result row, so bytesPerItem is numNodes * 4,
                    ' computed as Long to avoid Integer overflow; when numNodes is 0 the size test
                    ' is skipped and only a negative count fails.
                    CheckCount(stream, numNodeScalar, CLng(numNodes) * 4)
                    ReDim r.NodeScalarValues(numNodeScalar - 1, numNodes - 1)
                    For i As Integer = 0 To numNodeScalar - 1
                        For j As Integer = 0 To numNodes - 1
                            r.NodeScalarValues(i, j) = reader.ReadSingle
                        Next
                    Next

                    CheckCount(stream, numElem2DScalar, CLng(numElem2D) * 4)
                    ReDim r.ElementScalar2DValues(numElem2DScalar - 1, numElem2D - 1)
                    For i As Integer = 0 To numElem2DScalar - 1
                        For j As Integer = 0 To numElem2D - 1
                            r.ElementScalar2DValues(i, j) = reader.ReadSingle
                        Next
                    Next

                    CheckCount(stream, numNodeVector, 81)
                    ReDim r.NodeVectorNames(numNodeVector - 1)
                    For i As Integer = 0 To numNodeVector - 1
                        r.NodeVectorNames(i) = ReadString(reader, 81)
                    Next

                    ' A vector row takes 12 bytes per node.
                    CheckCount(stream, numNodeVector, CLng(numNodes) * 12)
                    ReDim r.NodeVectorValues(numNodeVector - 1, numNodes - 1)
                    For i As Integer = 0 To numNodeVector - 1
                        For j As Integer = 0 To numNodes - 1
                            r.NodeVectorValues(i, j) = New VectorDouble(reader.ReadSingle, reader.ReadSingle, reader.ReadSingle)
                        Next
                    Next

                    CheckCount(stream, numElem2DTensor, 81)
                    ReDim r.ElementTensor2DNames(numElem2DTensor - 1)
                    For i As Integer = 0 To numElem2DTensor - 1
                        r.ElementTensor2DNames(i) = ReadString(reader, 81)
                    Next

                    ' A 2D tensor takes three floats, or 12 bytes, per element.
                    CheckCount(stream, numElem2DTensor, CLng(numElem2D) * 12)
                    ReDim r.ElementTensor2DValues(numElem2DTensor - 1, numElem2D - 1)
                    For i As Integer = 0 To numElem2DTensor - 1
                        For j As Integer = 0 To numElem2D - 1
                            r.ElementTensor2DValues(i, j).XX = reader.ReadSingle
                            r.ElementTensor2DValues(i, j).YY = reader.ReadSingle
                            r.ElementTensor2DValues(i, j).XY = reader.ReadSingle
                        Next
                    Next

                    ' When the mass flag is set, the 2D element masses come before the node
                    ' masses, at one float each.
                    If hasMass Then
                        ReDim r.ElementMass2D(numElem2D - 1)
                        For i As Integer = 0 To numElem2D - 1
                            r.ElementMass2D(i) = reader.ReadSingle
                        Next

                        ReDim r.NodeMass(numNodes - 1)
                        For i As Integer = 0 To numNodes - 1
                            r.NodeMass(i) = reader.ReadSingle
                        Next
                    End If

                    ' Without user numbers, node i gets number i + 1, so the first entry of Nodes
                    ' becomes user node 1.
                    ReDim r.ToUserNode(numNodes - 1)
                    If hasUserNodeNum Then
                        For i As Integer = 0 To numNodes - 1
                            r.ToUserNode(i) = reader.ReadInt32
                        Next
                    Else
                        For i As Integer = 0 To numNodes - 1
                            r.ToUserNode(i) = i + 1
                        Next
                    End If

                    ' 2D element numbers use the same flag as node numbers; without it a file with
                    ' no 2D elements is still accepted, but any 2D elements make Read fail.
                    ReDim r.ToUserElem2D(numElem2D - 1)
                    If hasUserNodeNum Then
                        For i As Integer = 0 To numElem2D - 1
                            r.ToUserElem2D(i) = reader.ReadInt32
                        Next
                    ElseIf numElem2D > 0 Then
                        errorMessage = "No 2D element numbering present."
                        Return Nothing
                    End If

                    ' With the material ID flag, three integer arrays of numMats entries each are
                    ' skipped.
                    If hasBeamMatID Then
                        For i As Integer = 0 To numMats - 1
                            reader.ReadInt32()
                        Next
                        For i As Integer = 0 To numMats - 1
                            reader.ReadInt32()
                        Next
                        For i As Integer = 0 To numMats - 1
                            reader.ReadInt32()
                        Next
                    End If

                    ' The 3D section has its own four-count header and repeats the 2D layout:
                    ' connectivity, one byte per element, materials, scalars, tensors, masses,
                    ' user numbers and material IDs.
                    If hasElement3D Then
                        Dim numElements3D As Integer = reader.ReadInt32
                        Dim numElem3DMats As Integer = reader.ReadInt32
                        Dim numElem3DScalar As Integer = reader.ReadInt32
                        Dim numElem3DTensor As Integer = reader.ReadInt32

                        ' Eight node references per 3D element make 32 bytes.
                        CheckCount(stream, numElements3D, 32)
                        ReDim r.Elements3D(numElements3D - 1, 7)
                        For i As Integer = 0 To numElements3D - 1
                            For iNode As Integer = 0 To 7
                                r.Elements3D(i, iNode) = reader.ReadInt32
                            Next
                        Next

                        reader.ReadBytes(numElements3D)

                        For i As Integer = 0 To numElem3DMats - 1
                            reader.ReadInt32()
                        Next
                        For i As Integer = 0 To numElem3DMats - 1
                            ReadString(reader, 50)
                        Next

                        CheckCount(stream, numElem3DScalar, 81)
                        ReDim r.ElementScalar3DNames(numElem3DScalar - 1)
                        For i As Integer = 0 To numElem3DScalar - 1
                            r.ElementScalar3DNames(i) = ReadString(reader, 81)
                        Next

                        CheckCount(stream, numElem3DScalar, CLng(numElements3D) * 4)
                        ReDim r.ElementScalar3DValues(numElem3DScalar - 1, numElements3D - 1)
                        For i As Integer = 0 To numElem3DScalar - 1
                            For j As Integer = 0 To numElements3D - 1
                                r.ElementScalar3DValues(i, j) = reader.ReadSingle
                            Next
                        Next

                        CheckCount(stream, numElem3DTensor, 81)
                        ReDim r.ElementTensor3DNames(numElem3DTensor - 1)
                        For i As Integer = 0 To numElem3DTensor - 1
                            r.ElementTensor3DNames(i) = ReadString(reader, 81)
                        Next

                        ' Six floats per element make 24 bytes.
                        CheckCount(stream, numElem3DTensor, CLng(numElements3D) * 24)
                        ReDim r.ElementTensor3DValues(numElem3DTensor - 1, numElements3D - 1)
                        For i As Integer = 0 To numElem3DTensor - 1
                            For j As Integer = 0 To numElements3D - 1
                                For iComp As Integer = 0 To 5
                                    ' The Vector6 indexer starts at 1, hence iComp + 1.
                                    r.ElementTensor3DValues(i, j)(iComp + 1) = reader.ReadSingle
                                Next

                                'Assumed that the First 6 columns are for 3D tensor.
                            Next
                        Next

                        If hasMass Then
                            ReDim r.ElementMass3D(numElements3D - 1)
                            For i As Integer = 0 To numElements3D - 1
                                r.ElementMass3D(i) = reader.ReadSingle
                            Next
                        End If

                        ' As with 2D elements, missing numbering fails only when 3D elements
                        ' exist.
                        ReDim r.ToUserElem3D(numElements3D - 1)
                        If hasUserNodeNum Then
                            For i As Integer = 0 To numElements3D - 1
                                r.ToUserElem3D(i) = reader.ReadInt32
                            Next
                        ElseIf numElements3D > 0 Then
                            errorMessage = "No 3D element numbering present."
                            Return Nothing
                        End If

                        If hasBeamMatID Then
                            For i As Integer = 0 To numElem3DMats - 1
                                reader.ReadInt32()
                            Next
                            For i As Integer = 0 To numElem3DMats - 1
                                reader.ReadInt32()
                            Next
                            For i As Integer = 0 To numElem3DMats - 1
                                reader.ReadInt32()
                            Next
                        End If
                    End If

                    ' The 1D section follows the 3D section and adds a rotation flag to its
                    ' header.
                    If hasElement1D Then
                        Dim numElements1D As Integer = reader.ReadInt32
                        Dim numElem1DMats As Integer = reader.ReadInt32
                        Dim numElem1DScalar As Integer = reader.ReadInt32
                        Dim numElem1DTensor As Integer = reader.ReadInt32
                        Dim hasRotation As Boolean = reader.ReadInt32 <> 0

                        ' Two node references per 1D element make 8 bytes.
                        CheckCount(stream, numElements1D, 8)
                        ReDim r.Elements1D(numElements1D - 1, 1)
                        For i As Integer = 0 To numElements1D - 1
                            For n As Integer = 0 To 1
                                r.Elements1D(i, n) = reader.ReadInt32
                            Next
                        Next
                        reader.ReadBytes(numElements1D)

                        For i As Integer = 0 To numElem1DMats - 1
                            reader.ReadInt32()
                        Next
                        For i As Integer = 0 To numElem1DMats - 1
                            ReadString(reader, 50) ' name of material
                        Next

                        CheckCount(stream, numElem1DScalar, 81)
                        ReDim r.ElementScalar1DNames(numElem1DScalar - 1)
                        For i As Integer = 0 To numElem1DScalar - 1
                            r.ElementScalar1DNames(i) = ReadString(reader, 81)
                        Next

                        CheckCount(stream, numElem1DScalar, CLng(numElements1D) * 4)
                        ReDim r.ElementScalar1DValues(numElem1DScalar - 1, numElements1D - 1)
                        For i As Integer = 0 To numElem1DScalar - 1
                            For j As Integer = 0 To numElements1D - 1
                                r.ElementScalar1DValues(i, j) = reader.ReadSingle
                            Next
                        Next

                        CheckCount(stream, numElem1DTensor, 81)
                        ReDim r.ElementTensor1DNames(numElem1DTensor - 1)
                        For i As Integer = 0 To numElem1DTensor - 1
                            r.ElementTensor1DNames(i) = ReadString(reader, 81)
                        Next

                        ' Nine floats per element make 36 bytes, stored as a raw array rather than
                        ' a Vector6.
                        CheckCount(stream, numElem1DTensor, CLng(numElements1D) * 36)
                        ReDim r.ElementTensor1DValues(numElem1DTensor - 1, numElements1D - 1, 8)
                        For i As Integer = 0 To numElem1DTensor - 1
                            For j As Integer = 0 To numElements1D - 1
                                For iComp As Integer = 0 To 8
                                    r.ElementTensor1DValues(i, j, iComp) = reader.ReadSingle
                                Next
                            Next
                        Next

                        'Reading rotation (if present)
                        If hasRotation Then
                            ' One integer per 1D element is skipped.
                            For j As Integer = 0 To numElements1D - 1
                                reader.ReadInt32()
                            Next
                        End If

                        If hasMass Then
                            ReDim r.ElementMass1D(numElements1D - 1)
                            For i As Integer = 0 To numElements1D - 1
                                r.ElementMass1D(i) = reader.ReadSingle
                            Next
                        End If

                        ReDim r.ToUserElem1D(numElements1D - 1)
                        If hasUserNodeNum Then
                            For i As Integer = 0 To numElements1D - 1
                                r.ToUserElem1D(i) = reader.ReadInt32
                            Next
                        ElseIf numElements1D > 0 Then
                            errorMessage = "No 1D element numbering present."
                            Return Nothing
                        End If

                        If hasBeamMatID Then
                            For i As Integer = 0 To numElem1DMats - 1
                                reader.ReadInt32()
                            Next
                            For i As Integer = 0 To numElem1DMats - 1
                                reader.ReadInt32()
                            Next
                            For i As Integer = 0 To numElem1DMats - 1
                                reader.ReadInt32()
                            Next
                        End If
                    End If

                End Using
            End Using

            ' Reaching this point means every enabled section was consumed; any trailing bytes are
            ' not checked.
            Return r
        Catch ex As Exception
            ' Reading past the end or a CheckCount failure lands here, and errorMessage stays
            ' Nothing in that case.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Throws InvalidDataException for a negative count or for more items than the remaining bytes
    ''' can hold. Dividing remaining by bytesPerItem, rather than multiplying count by it, keeps the
    ''' test free of overflow, and a bytesPerItem of 0 skips the size test.
    ''' </summary>
    Private Shared Sub CheckCount(stream As System.IO.Stream, count As Long, bytesPerItem As Long)
        Dim remaining As Long = stream.Length - stream.Position
        If count < 0 OrElse (bytesPerItem > 0 AndAlso count > remaining \ bytesPerItem) Then
            Throw New System.IO.InvalidDataException("Item count " & count.ToString() & " exceeds the remaining file size.")
        End If
    End Sub

    ''' <summary>
    ''' Always consumes exactly byteCount bytes, so the stream moves by the full field width even
    ''' for short text. Returns the ASCII text before the first zero byte, or the whole field if
    ''' there is none; for example, "ABC" followed by a zero gives "ABC".
    ''' </summary>
    Private Shared Function ReadString(reader As BinaryReaderBigEndian, byteCount As Integer) As String
        Dim bytes() As Byte = reader.ReadBytes(byteCount)
        Dim nullTermination As Integer = Array.FindIndex(bytes, Function(testByte As Byte) testByte = 0)

        If nullTermination = -1 Then nullTermination = byteCount

        Return System.Text.Encoding.ASCII.GetString(bytes, 0, nullTermination)
    End Function

End Class
