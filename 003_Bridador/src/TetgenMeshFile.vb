' Reads a whitespace-separated mesh text file of vertices, triangles and tetrahedra, then loads it
' into a ModelData. The constructor drops lines starting with "#" and joins the rest into one
' token stream. It checks the four-token header, then moves one shared cursor forward through
' ReadUpTo and ReadNext, so the Vertices, Triangles and Tetrahedra blocks are found only in that
' order. ToModel adds nodes and TET4 elements, groups elements into components by their fifth
' column, and matches each triangle to a tetrahedron face. Each matched face goes into a named
' face selection keyed by the triangle's fourth column. All arrays are 1-based and row 0 is
' unused.
Imports System.IO
Imports System.Text

Friend Class TetgenMeshFile
    ''' <summary>
    ''' Slot 0 is unused; slots 1..n hold vertices, so vertex numbers from the file index this array
    ''' directly.
    ''' </summary>
    Private Vertices() As VectorDouble = New VectorDouble(0) {}
    ''' <summary>
    ''' Columns 1-3 hold vertex numbers and column 4 the boundary id; column 0 stays unused.
    ''' </summary>
    Private Triangles(,) As Integer = New Integer(0, 4) {}
    ''' <summary>
    ''' Columns 1-4 hold corner vertex numbers and column 5 the component id.
    ''' </summary>
    Private Tetrahedra(,) As Integer = New Integer(0, 5) {}

    Public Sub New(fileName As String)
        Dim alllines() As String = IO.File.ReadAllLines(fileName)
        Dim removedcomments As New StringBuilder
        For Each line As String In alllines
            ' Only lines whose very first character is "#" are dropped; a "#" after leading blanks
            ' or later in a line stays in the token stream.
            If line.StartsWith("#") Then Continue For
            ' The tab keeps the last token of one line from fusing with the first token of the
            ' next.
            removedcomments.Append(line & vbTab)
        Next

        Dim items() As String =
            removedcomments.ToString.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        ' On a mismatch the constructor returns with the default one-slot arrays, so ToModel then
        ' adds no nodes or elements. Or evaluates every operand, so a file with fewer than four
        ' tokens throws here.
        If items(0) <> "MeshVersionFormatted" _
                            Or items(1) <> "1" _
                            Or items(2) <> "Dimension" _
                            Or items(3) <> "3" _
                            Then
            Return
        End If

        ' The cursor is never reset between blocks, so a block that appears in the file before an
        ' earlier-read block is not found.
        Dim it As Integer = 0

        If ReadUpTo(items, it, "Vertices") Then
            ' The count follows the keyword: tokens "Vertices 2 0 0 0 1 1 0 0 1" give
            ' Vertices(1)=(0,0,0) and Vertices(2)=(1,0,0).
            Dim nVertices As Integer = ValInt(ReadNext(items, it))
            ReDim Vertices(nVertices)
            For i As Integer = 1 To nVertices
                Dim x As Double 'Our x
                Dim y As Double 'Our y
                Dim z As Double 'Our z
                Dim Usually1 As Double 'Should be 1.  Is this somehow used?
                x = ValDbl(ReadNext(items, it))
                y = ValDbl(ReadNext(items, it))
                z = ValDbl(ReadNext(items, it))
                ' The fourth value is read only to move the cursor past it.
                Usually1 = ValDbl(ReadNext(items, it))


                Vertices(i) = New VectorDouble(x, y, z)
            Next
        End If

        If ReadUpTo(items, it, "Triangles") Then
            Dim nTriangles As Integer = ValInt(ReadNext(items, it))

            ' Each triangle line holds three vertex numbers followed by a boundary id.
            ReDim Triangles(nTriangles, 4)
            For i As Integer = 1 To nTriangles
                Triangles(i, 1) = ValInt(ReadNext(items, it))
                Triangles(i, 2) = ValInt(ReadNext(items, it))
                Triangles(i, 3) = ValInt(ReadNext(items, it))
                Triangles(i, 4) = ValInt(ReadNext(items, it))
            Next
        End If

        If ReadUpTo(items, it, "Tetrahedra") Then
            Dim nTet As Integer = ValInt(ReadNext(items, it))

            ReDim Tetrahedra(nTet, 5)
            For i As Integer = 1 To nTet
                Tetrahedra(i, 1) = ValInt(ReadNext(items, it))
                Tetrahedra(i, 2) = ValInt(ReadNext(items, it))
                Tetrahedra(i, 3) = ValInt(ReadNext(items, it))
                Tetrahedra(i, 4) = ValInt(ReadNext(items, it))
                Tetrahedra(i, 5) = ValInt(ReadNext(items, it))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Leaves index on the matching token and returns True; with no match, index ends one past the
    ''' last token and False is returned.
    ''' </summary>
    Private Function ReadUpTo(items() As String, ByRef index As Integer, searchText As String) As Boolean
        While index <= items.GetUpperBound(0) AndAlso items(index) <> searchText
            index += 1
        End While
        Return index <= items.GetUpperBound(0)
    End Function


    ''' <summary>
    ''' Pre-increments, so after ReadUpTo the first call returns the token following the keyword;
    ''' reading past the end throws.
    ''' </summary>
    Private Function ReadNext(items() As String, ByRef index As Integer) As String
        index += 1
        Return items(index)
    End Function

    Public Sub ToModel(model As ModelData)

        model.ClearMesh()

        ' Nodes are added in file order, and the element connectivity below passes the file's
        ' vertex numbers unchanged.
        For i As Integer = 1 To Vertices.GetUpperBound(0)
            model.AddNode(Vertices(i))
        Next

        ' Maps a file component id to the model's component, created once per distinct id and
        ' named with three digits, e.g. 7 becomes "007".
        Dim components As New Dictionary(Of Integer, Integer)

        For i As Integer = 1 To Tetrahedra.GetUpperBound(0)
            Dim elemid As Integer = model.AddElement(ShapeType.TET4, New Integer() {Tetrahedra(i, 1), Tetrahedra(i, 2), Tetrahedra(i, 3), Tetrahedra(i, 4)})
            Dim tetcomp As Integer = Tetrahedra(i, 5)
            If Not components.ContainsKey(tetcomp) Then
                components(tetcomp) = model.Components.Add(tetcomp.ToString("D3"))
            End If

            model.Element(elemid).ComponentId = components(tetcomp)

            ' Faces below store the tetrahedron index as the element id, so element ids must equal
            ' tetrahedron numbers for those references to be right.
            If elemid <> i Then Throw New Exception("E218661")
        Next

        ' For each vertex, lists the tetrahedra that use it, so face matching only checks
        ' tetrahedra around a triangle's first vertex.
        Dim searchMatrix As List(Of Integer)()
        ReDim searchMatrix(Vertices.GetUpperBound(0))
        For i As Integer = 1 To Vertices.GetUpperBound(0)
            searchMatrix(i) = New List(Of Integer)()
        Next

        For i As Integer = 1 To Tetrahedra.GetUpperBound(0)
            searchMatrix(Tetrahedra(i, 1)).Add(i)
            searchMatrix(Tetrahedra(i, 2)).Add(i)
            searchMatrix(Tetrahedra(i, 3)).Add(i)
            searchMatrix(Tetrahedra(i, 4)).Add(i)
        Next

        Dim Faces(Triangles.GetUpperBound(0)) As AFace
        For i As Integer = 1 To Triangles.GetUpperBound(0)
            Dim vertex1 As Integer = Triangles(i, 1)
            For Each tet As Integer In searchMatrix(vertex1)
                Dim a As Integer = Tetrahedra(tet, 1)
                Dim b As Integer = Tetrahedra(tet, 2)
                Dim c As Integer = Tetrahedra(tet, 3)
                Dim d As Integer = Tetrahedra(tet, 4)
                ' The triangle is taken in reverse vertex order, and its three cyclic rotations
                ' are tested against the four faces (c,b,a), (a,b,d), (b,c,d), (d,c,a). For a
                ' tetrahedron (1,2,3,4), triangle (1,2,3) reverses to (3,2,1), which rotation 1
                ' matches as face 1. If several tests match, the last one wins.
                Dim bface As Integer = Triangles(i, 3)
                Dim cface As Integer = Triangles(i, 2)
                Dim dface As Integer = Triangles(i, 1)

                For face As Integer = 1 To 3
                    Dim A0, B0, C0 As Integer
                    Select Case face
                        Case 1
                            A0 = bface
                            B0 = cface
                            C0 = dface
                        Case 2
                            A0 = cface
                            B0 = dface
                            C0 = bface
                        Case 3
                            A0 = dface
                            B0 = bface
                            C0 = cface
                    End Select
                    If A0 = c And B0 = b And C0 = a Then Faces(i) = New AFace(tet, 1)
                    If A0 = a And B0 = b And C0 = d Then Faces(i) = New AFace(tet, 2)
                    If A0 = b And B0 = c And C0 = d Then Faces(i) = New AFace(tet, 3)
                    If A0 = d And B0 = c And C0 = a Then Faces(i) = New AFace(tet, 4)
                Next
            Next
        Next

        ' One face selection per boundary id, named with three digits like the components.
        Dim NamedFaceSelections As New Dictionary(Of Integer, FaceSelection)

        For i As Integer = 1 To Triangles.GetUpperBound(0)
            Dim bcid As Integer = Triangles(i, 4)
            If Not NamedFaceSelections.ContainsKey(bcid) Then
                NamedFaceSelections(bcid) = model.NamedSelections.AddFaceSelection(bcid.ToString("D3"), False)
            End If
            ' Rejects a triangle for which no tetrahedron face matched.
            If Faces(i).ElemID = 0 Then
                Throw New Exception("E218672")
            End If
            NamedFaceSelections(bcid).ContainsFace(Faces(i)) = True
        Next
        ' Runs only after every element has been assigned to one of the components created above.
        model.DeleteComponent(0)

    End Sub

End Class
