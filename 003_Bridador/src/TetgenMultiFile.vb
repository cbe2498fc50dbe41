' Reads a mesh split across sibling files that share a base name: ".node" for points and ".ele"
' for tetrahedra. The constructor reads the points and then the elements, stores both by the
' numbers written in the files, and records problems in ErrorMessage instead of throwing. ToModel
' refuses to build when ErrorMessage is set and shows it in a message box. Otherwise it clears the
' model mesh, adds the nodes, and adds 4- or 10-node tetrahedra with components taken from the
' element attribute.
Imports System.IO

Friend Class TetgenMultiFile
    ''' <summary>
    ''' Indexed by the point number from the file; slot 0 is unused.
    ''' </summary>
    Private Points() As VectorDouble = New VectorDouble(0) {}
    ''' <summary>
    ''' Column 0 holds the element attribute; columns 1..NodesPerTet hold point numbers.
    ''' </summary>
    Private Tetrahedra(,) As Integer = New Integer(0, 10) {}
    ''' <summary>
    ''' Set from the .ele header; ToModel handles 4 and 10.
    ''' </summary>
    Private NodesPerTet As Integer = 0
    Private ErrorMessage As String = Nothing

    Sub New(fileName As String)
        Dim directory As String = Path.GetDirectoryName(fileName)
        Dim basename As String = Path.GetFileNameWithoutExtension(fileName)
        Dim pointfilename As String = Path.Combine(directory, basename & ".node")
        Dim tetrasfilename As String = Path.Combine(directory, basename & ".ele")
        Dim FaceFilename As String = Path.Combine(directory, basename & ".face")

        Dim lines As IList(Of String) = File.ReadAllLines(pointfilename)

        'First read in the nodes
        lines = CleanFile(lines)
        Dim lineno As Integer = 0
        Dim items() As String = ParseNextLine(lines, lineno)
        ' The header's first value is the point count, giving Points(1..nPoints); the header must
        ' have at least four tokens.
        Dim nPoints As Integer = ValInt(items(0))
        Dim nPointAttributes As Integer = ValInt(items(1))
        Dim hasbm As Integer = ValInt(items(2))
        Dim useGlobIdx As Integer = ValInt(items(3))
        ReDim Points(nPoints)
        For i As Integer = 1 To nPoints
            items = ParseNextLine(lines, lineno)
            Dim pnum As Integer = ValInt(items(0))
            ' A zero point number stops reading, and the set ErrorMessage makes ToModel return
            ' False.
            If pnum = 0 Then
                ErrorMessage = "Point number = 0 found. Point numbers starting from 0 zero are not supported."
                Return
            End If

            Dim x As Double = ValDbl(items(1))
            Dim y As Double = ValDbl(items(2))
            Dim z As Double = ValDbl(items(3))
            ' Stored at its own number rather than the loop index, so a number above nPoints
            ' throws and an unfilled slot stays Nothing.
            Points(pnum) = New VectorDouble(x, y, z)
        Next

        'Next, read the elements
        Try
            ' lines is cleared first, so a missing or unreadable .ele file leaves it Nothing and
            ' only the points are loaded; the exception is swallowed.
            lines = Nothing
            lines = File.ReadAllLines(tetrasfilename)
        Catch ex As Exception
        End Try

        If Not lines Is Nothing Then

            'Next, read the elements
            lines = CleanFile(lines)
            lineno = 0
            If lines.Count > 0 Then
                items = ParseNextLine(lines, lineno)
                Dim nTets As Integer = ValInt(items(0))
                NodesPerTet = ValInt(items(1))
                Dim nAttributes As Integer = ValInt(items(2))
                ReDim Tetrahedra(nTets, NodesPerTet)
                For i As Integer = 1 To nTets
                    items = ParseNextLine(lines, lineno)
                    Dim tetnum As Integer = ValInt(items(0))
                    For nodeidx As Integer = 1 To NodesPerTet
                        Dim pointnum As Integer = ValInt(items(nodeidx))
                        ' The message is recorded but reading continues, so only the last bad node
                        ' is reported.
                        If pointnum <= 0 Then
                            ErrorMessage = "Node " & nodeidx & " is " & pointnum & " in tetrahedron number " & tetnum & "."
                        End If
                        Tetrahedra(tetnum, nodeidx) = pointnum

                    Next
                    ' Only a single attribute is read; otherwise column 0 stays 0 and every
                    ' element lands in component "000".
                    If nAttributes = 1 Then
                        Tetrahedra(tetnum, 0) = ValInt(items(NodesPerTet + 1))
                    End If
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims each line, then keeps it only if it is non-empty and does not start with "#".
    ''' </summary>
    Private Shared Function CleanFile(lines As IList(Of String)) As List(Of String)
        Dim newLines As New List(Of String)
        For Each line As String In lines
            line = line.Trim
            If Not line.StartsWith("#") And line.Length > 0 Then
                newLines.Add(line)
            End If
        Next
        Return newLines
    End Function

    ''' <summary>
    ''' Returns the tokens of line lineNo (0-based) and advances it; tokens are split on spaces
    ''' only, so tab-separated values stay joined.
    ''' </summary>
    Private Function ParseNextLine(lines As IList(Of String), ByRef lineNo As Integer) As String()
        lineNo += 1
        Return lines(lineNo - 1).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function ToModel(model As ModelData) As Boolean
        If Not String.IsNullOrEmpty(ErrorMessage) Then
            MsgBox("Error opening Tetgen file: " & ErrorMessage)
            Return False
        End If
        model.ClearMesh()

        For i As Integer = 1 To Points.GetUpperBound(0)
            model.AddNode(Points(i))
        Next

        Dim components As New Dictionary(Of Integer, Integer)

        Dim elemShapeType As ShapeType

        ' Any other count leaves elemShapeType at its default value.
        Select Case NodesPerTet
            Case 4
                elemShapeType = ShapeType.TET4
            Case 10
                elemShapeType = ShapeType.TET10
        End Select

        For tetNum As Integer = 1 To Tetrahedra.GetUpperBound(0)
            Dim corners(NodesPerTet - 1) As Integer
            corners(0) = Tetrahedra(tetNum, 1)
            corners(1) = Tetrahedra(tetNum, 2)
            corners(2) = Tetrahedra(tetNum, 3)
            corners(3) = Tetrahedra(tetNum, 4)
            ' Reorders the six edge nodes: model positions 4-9 take file columns 7, 8, 10, 6, 9,
            ' 5.
            If NodesPerTet = 10 Then
                corners(4) = Tetrahedra(tetNum, 7)
                corners(5) = Tetrahedra(tetNum, 8)
                corners(6) = Tetrahedra(tetNum, 10)
                corners(7) = Tetrahedra(tetNum, 6)
                corners(8) = Tetrahedra(tetNum, 9)
                corners(9) = Tetrahedra(tetNum, 5)
            End If

            Dim elemid As Integer = model.AddElement(elemShapeType, corners)
            Dim tetcomp As Integer = Tetrahedra(tetNum, 0)
            If Not components.ContainsKey(tetcomp) Then
                components(tetcomp) = model.Components.Add(tetcomp.ToString("D3"))
            End If
            model.Element(elemid).ComponentId = components(tetcomp)

            ' Requires tetrahedra numbered 1..n without gaps, so each element id matches its file
            ' number.
            If elemid <> tetNum Then Throw New Exception("E218662")

        Next

        Return True

    End Function
End Class
