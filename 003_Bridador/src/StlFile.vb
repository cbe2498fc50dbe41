''' <summary>
''' Reads and writes STL triangle meshes in binary and ASCII form. Each reader adds three new nodes
''' and one TRI3 element per facet. Reading therefore duplicates shared corners at first, so it ends
''' with MergeNearbyNodes. The binary reader merges with AutoMergeTolerance, and the ASCII reader
''' merges with zero tolerance. Each writer first converts a ModelData built from the model to TRI3
''' elements. It then writes each element's approximate normal from Face(5) and its three undeformed
''' corners, converted with lengthUnit.ConvertToUser. The readers apply no unit conversion. The
''' binary layout is an 80-byte header, a 4-byte facet count and 50 bytes per facet (twelve
''' single-precision floats plus 2 attribute bytes).
''' </summary>
Friend Class StlFile

    Public Shared Function ReadSTLBinaryFile(ByVal FileName As String, ByVal configurations As ConfigurationCollection) As ModelData
        Dim modelData = New ModelData(configurations)
        Dim fileContents() As Byte = My.Computer.FileSystem.ReadAllBytes(FileName)

        modelData.AnalysisType = AnalysisTypeType.Static3D
        For ii As Integer = 0 To 79
            If fileContents(ii) < 32 And fileContents(ii) <> 9 And fileContents(ii) <> 10 And fileContents(ii) <> 13 Then fileContents(ii) = 32
        Next
        ' The count sits right after the 80-byte header; facets start at byte 84.
        Dim numFaces As UInt32 = BitConverter.ToUInt32(fileContents, 80)
        Dim filePointer As Integer = 80 + 4
        For I As Integer = 1 To numFaces
            ' The three new nodes are numbered NumNodes-2, NumNodes-1 and NumNodes, which the
            ' following lines fill.
            modelData.AddNode(0.0, 0.0, 0.0)
            modelData.AddNode(0.0, 0.0, 0.0)
            modelData.AddNode(0.0, 0.0, 0.0)
            ' The facet normal at offsets 0 to 11 is skipped; the vertices start at +12, +24 and
            ' +36, so for the first facet the first X is at byte 96.
            modelData.Mesh.X(modelData.NumNodes - 2) = BitConverter.ToSingle(fileContents, filePointer + 12)
            modelData.Mesh.Y(modelData.NumNodes - 2) = BitConverter.ToSingle(fileContents, filePointer + 16)
            modelData.Mesh.Z(modelData.NumNodes - 2) = BitConverter.ToSingle(fileContents, filePointer + 20)
            modelData.Mesh.X(modelData.NumNodes - 1) = BitConverter.ToSingle(fileContents, filePointer + 24)
            modelData.Mesh.Y(modelData.NumNodes - 1) = BitConverter.ToSingle(fileContents, filePointer + 28)
            modelData.Mesh.Z(modelData.NumNodes - 1) = BitConverter.ToSingle(fileContents, filePointer + 32)
            modelData.Mesh.X(modelData.NumNodes - 0) = BitConverter.ToSingle(fileContents, filePointer + 36)
            modelData.Mesh.Y(modelData.NumNodes - 0) = BitConverter.ToSingle(fileContents, filePointer + 40)
            modelData.Mesh.Z(modelData.NumNodes - 0) = BitConverter.ToSingle(fileContents, filePointer + 44)
            modelData.AddElement(ShapeType.TRI3, modelData.NumNodes - 2, modelData.NumNodes - 1, modelData.NumNodes - 0)
            BitConverter.ToUInt16(fileContents, filePointer + 48)
            ' 48 bytes of floats plus 2 attribute bytes per facet.
            filePointer = filePointer + 50
        Next
        Dim tol As Double = modelData.AutoMergeTolerance() ' useful tolerance for merging nodes, seems to work better than one based on radius.
        ' A dummy SlowThreadBgw is passed because this reader reports no progress.
        MeshTools.MergeNearbyNodes(modelData, tol, modelData.AllNodeIds(), False, False, New SlowThreadBgw())

        Return modelData
    End Function

    Public Shared Function ReadSTLasciiFile(ByVal FileName As String, ByVal configurations As ConfigurationCollection) As ModelData
        Dim S As String
        Dim s1() As String
        Dim Words As New List(Of String)
        Dim i, J As Integer
        Dim modelData = New ModelData(configurations)

        Using file = New System.IO.StreamReader(FileName, System.Text.Encoding.ASCII)
            ' Skips the "solid" line; the loop then runs while the next line, trimmed and
            ' lowercased, begins with "facet", so "endsolid" ends it.
            file.ReadLine()
            S = file.ReadLine()
            Do While S.Trim.ToLower.StartsWith("facet")
                file.ReadLine() ' Say "outer loop"
                For i = 1 To 3
                    S = file.ReadLine()
                    Words.Clear()
                    ' Splitting on single spaces and dropping the empty pieces copes with runs of
                    ' spaces; Words(0) is "vertex" and Words(1) to Words(3) are the coordinates.
                    s1 = Split(S, " ")
                    For J = 0 To UBound(s1)
                        If s1(J).Trim.Length > 0 Then
                            Words.Add(s1(J))
                        End If
                    Next
                    modelData.AddNode(ValDbl(Words(1)), ValDbl(Words(2)), ValDbl(Words(3)))
                Next
                file.ReadLine() ' Say "endloop"
                file.ReadLine() ' Say "endfacet"
                S = file.ReadLine() ' Say "facet normal"
                ' The element uses the three nodes just added for this facet.
                modelData.AddElement(ShapeType.TRI3, modelData.NumNodes - 2, modelData.NumNodes - 1, modelData.NumNodes - 0)
            Loop
        End Using

        ' Merge nodes that are identical (or very close).
        MeshTools.MergeNearbyNodes(modelData, 0.0, modelData.AllNodeIds(), False, False, New SlowThreadBgw())

        Return modelData
    End Function

    Public Shared Sub WriteSTLBinaryFile(ByVal model As ModelData, ByVal FileName As String, ByVal lengthUnit As UnitClass)

        ' ConvertAllToTri3 runs on a new ModelData built from model, not on model itself.
        Dim onlyTriangles = New ModelData(model)
        ConvertAllToTri3(onlyTriangles)

        Dim numFaces As UInt32 = onlyTriangles.NumElements
        ' The upper bound 83 + 50n gives 84 + 50n bytes; for example, 2 triangles give 184 bytes.
        Dim fileContents(83 + 50 * numFaces) As Byte
        Dim header As String = ""
        For I As Integer = 0 To header.Length - 1
            ' Only the first 80 characters fit in the header; the remaining bytes stay zero.
            If I < 80 Then
                fileContents(I) = System.Text.Encoding.ASCII.GetBytes(CStr(header(I)))(0)
            End If
        Next

        ' The count's four bytes go to bytes 80 to 83 in BitConverter's order.
        fileContents(80) = BitConverter.GetBytes(numFaces)(0)
        fileContents(81) = BitConverter.GetBytes(numFaces)(1)
        fileContents(82) = BitConverter.GetBytes(numFaces)(2)
        fileContents(83) = BitConverter.GetBytes(numFaces)(3)
        Dim filePointer As Integer = 84
        For ie As Integer = 1 To onlyTriangles.NumElements
            Dim n As VectorDouble = onlyTriangles.Element(ie).Face(5).NormalApprox
            ' Each AppendNumber advances filePointer by 4, so a normal and three vertices take 48
            ' bytes.
            AppendNumber(n.X, fileContents, filePointer)
            AppendNumber(n.Y, fileContents, filePointer)
            AppendNumber(n.Z, fileContents, filePointer)
            For iV As Integer = 1 To 3
                Dim coord As VectorDouble = onlyTriangles.Element(ie).GetCoordinatesNonDeformed(iV)
                ' Only positions are converted to the user's length unit; the normal is a
                ' direction and is written as it is.
                coord.X = lengthUnit.ConvertToUser(coord.X)
                coord.Y = lengthUnit.ConvertToUser(coord.Y)
                coord.Z = lengthUnit.ConvertToUser(coord.Z)
                AppendNumber(coord.X, fileContents, filePointer)
                AppendNumber(coord.Y, fileContents, filePointer)
                AppendNumber(coord.Z, fileContents, filePointer)
            Next
            ' Skips the 2 attribute bytes, which stay zero, completing the 50-byte facet record.
            filePointer = filePointer + 2
        Next
        My.Computer.FileSystem.WriteAllBytes(FileName, fileContents, False)
    End Sub

    Private Shared Sub AppendNumber(ByVal value As Double, ByVal fileContents() As Byte, ByRef filePointer As Integer)
        ' Narrowed to Single because binary STL stores 4-byte floats.
        Dim x() As Byte = BitConverter.GetBytes(CSng(value))
        fileContents(filePointer + 0) = x(0)
        fileContents(filePointer + 1) = x(1)
        fileContents(filePointer + 2) = x(2)
        fileContents(filePointer + 3) = x(3)
        filePointer = filePointer + 4
    End Sub

    Public Shared Sub WriteSTLasciiFile(ByVal model As ModelData, ByVal FileName As String, ByVal lengthUnit As UnitClass)
        Dim onlyTriangles = New ModelData(model)
        ConvertAllToTri3(onlyTriangles)
        ' Closed explicitly at the end rather than by a Using block.
        Dim file As New System.IO.StreamWriter(FileName, False, System.Text.Encoding.ASCII)
        file.WriteLine("solid ")
        For ie As Integer = 1 To onlyTriangles.NumElements
            Dim n As VectorDouble = onlyTriangles.Element(ie).Face(5).NormalApprox
            ' The "e" format gives six decimals in scientific notation, and its decimal separator
            ' is the invariant culture's point.
            file.WriteLine(" facet normal " & CType(n.X, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture) & " " & CType(n.Y, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture) & " " & CType(n.Z, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture))
            file.WriteLine("  outer loop")
            For iV As Integer = 1 To 3
                Dim coord As VectorDouble = onlyTriangles.Element(ie).GetCoordinatesNonDeformed(iV)
                coord.X = lengthUnit.ConvertToUser(coord.X)
                coord.Y = lengthUnit.ConvertToUser(coord.Y)
                coord.Z = lengthUnit.ConvertToUser(coord.Z)
                ' Coordinates are converted to user units and written in the same "e" format as
                ' the normal.
                file.WriteLine("   vertex " & CType(coord.X, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture) & " " & CType(coord.Y, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture) & " " & CType(coord.Z, Single).ToString("e", System.Globalization.CultureInfo.InvariantCulture))
            Next
            file.WriteLine("  endloop")
            file.WriteLine(" endfacet")
        Next
        file.WriteLine("endsolid ")
        file.Close()
    End Sub
End Class
