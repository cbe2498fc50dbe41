' Loads a Gmsh ASCII mesh, and optionally its result fields, into a ModelData, and writes a
' ModelData back out as a version 2.2 Gmsh file. Read scans the file in several separate passes,
' each reopening it. The first checks the $MeshFormat header and records the version. The second
' finds the highest element dimension. The third creates nodes and elements and fills dictionaries
' from Gmsh tags to native ids. When solution data is present, later passes use those dictionaries
' to store $NodeData, $ElementData and $ElementNodeData values. CreateElement decides which
' elements are kept and files them into components and face selections, and GmshToNativeNode gives
' the node reordering used for both reading and writing.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Math

''' <summary>
''' Holds only shared members and keeps no state between calls, so each Read call builds its own id
''' maps and dimension count.
''' </summary>
Class GmshFile

    ''' <summary>
    ''' Returns True when the whole file has been loaded. It returns False only when
    ''' GmshReadDataTags reports failure, and it throws for binary or version 1 files. When
    ''' hasSolutionData is True, the solver is set to CCX and every element is kept whatever its
    ''' dimension.
    ''' </summary>
    Public Shared Function Read(FileName As String, linkToGeometry As Boolean, model As ModelData,
                                hasSolutionData As Boolean) As Boolean

        ' Shared by the warning for an unknown version and the error for a version 1 file.
        Const VersionNo As String = "Only versions 2.0, 2.1, 2.2, 4.0, and 4.1 are supported."

        ' Starts at 0 and is raised only by the second pass. CreateElement compares each element
        ' against it to drop lower-dimensional elements.
        Dim highestDimension As Integer
        Dim gmshLine As String
        Dim gmshSplit() As String
        Dim gmshDubs() As Double
        Dim gmshVersion As Double
        ' These are filled ByRef by GmshReadDataTags for each data block and then drive the value
        ' loop that follows, so each block overwrites the previous block's counts.
        Dim timeStep, numberOfComponents, numberOfNodesOrElementsInView As Integer
        Dim fieldVariableIds() As FieldVariableType

        ' Maps a Gmsh geometric entity number to the component created for it, so all volume
        ' elements of one entity share one component.
        Dim componentIds As New Dictionary(Of Integer, Integer)
        If hasSolutionData Then model.Solver = SolverType.CCX

        ' Gmsh tags may be sparse or may not start at 1, so every later lookup of a node or
        ' element goes through these maps rather than using the tag directly.
        Dim gmshToNativeNodeId As Dictionary(Of Integer, Integer)
        Dim gmshToNativeElemId As Dictionary(Of Integer, Integer)

        ' First pass, used only to find the format version. The loop does not stop at $MeshFormat;
        ' it reads to the end of the file so that a $NOD section anywhere is caught.
        Using reader As New StreamReader(FileName)
            reader.DiscardBufferedData()
            While reader.Peek <> -1
                gmshLine = reader.ReadLine
                If gmshLine.StartsWith("$MeshFormat") Then
                    ' The line after $MeshFormat holds the version, then the file type (0 for
                    ' ASCII), then the size of a double.
                    gmshDubs = ReadLineOfNumbers(reader)
                    gmshVersion = gmshDubs(0)
                    ' An exact Double comparison against the listed versions. An unknown version
                    ' only warns and is still parsed. CInt later rounds it, so 4.1 becomes 4 and
                    ' 2.2 becomes 2. If no $MeshFormat is found, the version stays 0 and no later
                    ' Select Case matches, so no nodes or elements are read.
                    If gmshVersion <> 2.0# And gmshVersion <> 2.1 And gmshVersion <> 2.2 And
                            gmshVersion <> 4 And gmshVersion <> 4.1 Then
                        MsgBox("Warning. Gmsh file format version is " & gmshDubs(0) & ". " & VersionNo &
                                           " Errors may occur.")
                    End If
                    ' A non-zero file type means a binary layout that ReadLineOfNumbers cannot
                    ' parse, so loading stops here.
                    If CInt(gmshDubs(1)) <> 0 Then Throw New Exception(
                            "Error. Gmsh file is not in ASCII format.")
                End If
                ' StartsWith is case-sensitive, so "$Nodes" does not match "$NOD" and only a
                ' version 1 header triggers this error.
                If gmshLine.StartsWith("$NOD") Then Throw New Exception(
                    "Error. Gmsh file format version is 1.0. " & VersionNo)
            End While
            reader.Close()
        End Using

        Using reader As New StreamReader(FileName)
            While reader.Peek <> -1
                gmshLine = reader.ReadLine

                ' Second pass: only the element list is examined, and it is fully consumed so that
                ' the line count stays aligned.
                If gmshLine.StartsWith("$Elements") Then
                    'First, determine the highest dimension present in the element list
                    gmshDubs = ReadLineOfNumbers(reader)
                    Select Case CInt(gmshVersion)
                        ' In version 2, each element line reads "id type numTags tags... nodes",
                        ' so the Gmsh type code is at index 1. Types not listed here, such as
                        ' points, leave the dimension unchanged.
                        Case 2
                            For i = 1 To CInt(gmshDubs(0))
                                gmshDubs = ReadLineOfNumbers(reader)
                                Dim elemType As Integer = CInt(gmshDubs(1))

                                Select Case elemType
                                    Case 1, 8
                                        highestDimension = Max(highestDimension, 1)
                                        Continue For
                                    Case 2, 3, 9, 10, 16
                                        highestDimension = Max(highestDimension, 2)
                                        Continue For
                                    Case 4, 5, 6, 7, 11, 17, 18, 19
                                        highestDimension = Max(highestDimension, 3)
                                        Continue For
                                End Select
                            Next i
                        Case 4
                            ' In version 4, the count line starts with the number of entity
                            ' blocks. Each block header gives the entity dimension and the element
                            ' count at index 3, and that many element lines follow and are skipped
                            ' unread.
                            For i = 1 To CInt(gmshDubs(0))
                                gmshDubs = ReadLineOfNumbers(reader)
                                Dim entityDimension As Integer
                                ' Version 4.0 block headers begin "entityTag entityDim" and
                                ' version 4.1 headers begin "entityDim entityTag", which is why
                                ' the index switches.
                                If gmshVersion = 4.0 Then
                                    entityDimension = CInt(gmshDubs(1))
                                Else
                                    entityDimension = CInt(gmshDubs(0))
                                End If
                                Dim numNodes As Integer = CInt(gmshDubs(3))
                                highestDimension = Max(highestDimension, entityDimension)
                                For j = 1 To numNodes
                                    ReadLineOfNumbers(reader)
                                Next j
                            Next i
                    End Select
                End If
            End While
            reader.Close()
        End Using

        ' Third pass: nodes must be created before the elements that refer to them, which holds
        ' when $Nodes comes before $Elements in the file.
        gmshToNativeNodeId = New Dictionary(Of Integer, Integer)
        gmshToNativeElemId = New Dictionary(Of Integer, Integer)
        Using reader As New StreamReader(FileName)

            ' Created once per file, so every flat element on the same geometric entity and side
            ' is added to the same face selection.
            Dim surfaceToNamedSelection As New Dictionary(Of ASurfaceId, INamedSelection)

            While reader.Peek <> -1
                gmshLine = reader.ReadLine
                If gmshLine.StartsWith("$Nodes") Then
                    gmshDubs = ReadLineOfNumbers(reader)
                    Select Case CInt(gmshVersion)
                        Case 2  'Mesh file format version 2.0
                            ' Version 2 node lines are "tag x y z". The native id comes from
                            ' AddNode and is recorded against the Gmsh tag.
                            For i = 1 To CInt(gmshDubs(0))
                                gmshDubs = ReadLineOfNumbers(reader)
                                Dim NodeId As Integer = model.AddNode(gmshDubs(1), gmshDubs(2), gmshDubs(3))
                                gmshToNativeNodeId(CInt(gmshDubs(0))) = NodeId
                            Next i
                        Case 4  'Mesh file format version 4.x
                            For i = 1 To CInt(gmshDubs(0))
                                ' In version 4.0 each block header holds the parametric flag at
                                ' index 2 and the node count at index 3. Each node line carries
                                ' its tag and coordinates, and when the flag is set, two further
                                ' lines per node are read and discarded.
                                If gmshVersion = 4.0 Then
                                    gmshDubs = ReadLineOfNumbers(reader)
                                    Dim parametricCoordinates As Integer = CInt(gmshDubs(2))
                                    Dim numNodes = gmshDubs(3)
                                    For n1 = 1 To numNodes
                                        gmshDubs = ReadLineOfNumbers(reader)
                                        Dim NodeId As Integer = model.AddNode(gmshDubs(1), gmshDubs(2), gmshDubs(3))
                                        gmshToNativeNodeId(CInt(gmshDubs(0))) = NodeId
                                        If Not parametricCoordinates = 0 Then
                                            Dim skippedLine = ReadLineOfNumbers(reader)
                                            skippedLine = ReadLineOfNumbers(reader)
                                        End If
                                    Next n1
                                Else
                                    ' In version 4.1 a block lists all node tags first and then
                                    ' all coordinates. Nodes are therefore added with placeholder
                                    ' coordinates to obtain ids in tag order, and nodeIdList keeps
                                    ' that order for the second loop.
                                    gmshDubs = ReadLineOfNumbers(reader)
                                    Dim entityDimension As Integer = CInt(gmshDubs(0))
                                    Dim parametricCoordinates As Integer = CInt(gmshDubs(2))
                                    Dim numNodes = gmshDubs(3)
                                    Dim nodeIdList As New List(Of Integer)
                                    For n1 = 0 To numNodes - 1
                                        gmshDubs = ReadLineOfNumbers(reader)
                                        Dim NodeId As Integer = model.AddNode(0, 0, 0)
                                        nodeIdList.Add(NodeId)
                                        gmshToNativeNodeId(CInt(gmshDubs(0))) = NodeId
                                    Next n1
                                    For n1 = 0 To numNodes - 1
                                        gmshDubs = ReadLineOfNumbers(reader)
                                        ' The n1-th coordinate line belongs to the n1-th tag read
                                        ' above, so the coordinates overwrite the placeholder of
                                        ' the matching native node.
                                        model.Mesh.Coordinates(nodeIdList(n1)) = New VectorDouble(gmshDubs(0), gmshDubs(1), gmshDubs(2))
                                        ' With the parametric flag set, a block of dimension 1
                                        ' discards one extra line per node and a block of
                                        ' dimension 2 discards two. Dimensions 0 and 3 discard
                                        ' none.
                                        If parametricCoordinates = 1 And (entityDimension = 1 Or entityDimension = 2) Then
                                            Dim skippedLine = ReadLineOfNumbers(reader)
                                        End If
                                        If parametricCoordinates = 1 And entityDimension = 2 Then
                                            Dim skippedLine = ReadLineOfNumbers(reader)
                                        End If
                                    Next n1
                                End If
                            Next i
                    End Select
                End If

                'Checks for elements
                '===================
                If gmshLine.StartsWith("$Elements") Then
                    gmshDubs = ReadLineOfNumbers(reader)

                    ' Reused for every element and indexed from 1, so entries beyond the current
                    ' element's node count keep stale values from earlier elements and are
                    ' ignored.
                    Dim elemLinks(20) As Integer

                    Select Case CInt(gmshVersion)
                        Case 2  'Mesh file format version 2.0
                            For i = 1 To CInt(gmshDubs(0))
                                ' With two or more tags, the second tag (index 4) is the geometric
                                ' entity; otherwise 0 is used. For example, "5 2 2 1 7 10 11 12"
                                ' is element 5, type 2, entity 7, and its node tags 10, 11 and 12
                                ' sit at index 2 + NumTags + j, that is, 5 to 7.
                                gmshDubs = ReadLineOfNumbers(reader)
                                Dim ElemId As Integer = CInt(gmshDubs(0))
                                Dim Etype As ShapeType = TypeEleToShape(CInt(gmshDubs(1)))
                                Dim NumTags As Integer = CInt(gmshDubs(2))
                                Dim geometricEntity As Integer
                                If NumTags >= 2 Then
                                    geometricEntity = CInt(gmshDubs(4)) 'Geometric entity number
                                Else
                                    geometricEntity = 0
                                End If
                                For j = 1 To ElementImplementation.EType(Etype)
                                    elemLinks(j) = CInt(gmshDubs(2 + NumTags + j))
                                Next j
                                CreateElement(Etype, highestDimension, hasSolutionData, elemLinks,
                                              gmshToNativeNodeId, model, gmshToNativeElemId, ElemId, componentIds, geometricEntity, surfaceToNamedSelection, linkToGeometry)
                            Next i
                        Case 4  'Mesh file format version 4.x
                            For i = 1 To CInt(gmshDubs(0))
                                ' Version 4 element block headers give the entity tag (position
                                ' depending on 4.0 or 4.1), the Gmsh type at index 2 and the
                                ' element count at index 3. Each element line that follows is "id
                                ' node1 node2 ...", so node j is at index j.
                                gmshDubs = ReadLineOfNumbers(reader)
                                Dim geometricEntity As Integer
                                If gmshVersion = 4.0 Then
                                    geometricEntity = CInt(gmshDubs(0))
                                Else
                                    geometricEntity = CInt(gmshDubs(1))
                                End If
                                Dim elementShape As Integer = CInt(gmshDubs(2))
                                Dim numElementsInBlock As Integer = CInt(gmshDubs(3))
                                Dim shape = TypeEleToShape(elementShape)
                                For n1 = 1 To numElementsInBlock
                                    gmshDubs = ReadLineOfNumbers(reader)
                                    Dim elementId As Integer = CInt(gmshDubs(0))
                                    For j = 1 To ElementImplementation.EType(shape)
                                        elemLinks(j) = CInt(gmshDubs(j))
                                    Next j
                                    CreateElement(shape, highestDimension, hasSolutionData, elemLinks,
                                                  gmshToNativeNodeId, model, gmshToNativeElemId, elementId, componentIds, geometricEntity, surfaceToNamedSelection, linkToGeometry)
                                Next n1
                            Next i
                    End Select
                End If
            End While
            reader.Close()
        End Using

        ' Runs only after every element and face selection has been created. Without solution
        ' data, the face selections are handed to TransferFaceSelectionsToVolumeElements; with
        ' data, the element node count is fixed before any values are stored.
        If Not hasSolutionData Then
            model.TransferFaceSelectionsToVolumeElements()
        Else
            model.SetMaxElementNodes()

            ' $NodeData pass. Each value line is "nodeTag v1 ... vN", and component j is stored
            ' under fieldVariableIds(j) for the native node. A tag missing from the node map makes
            ' the Dictionary indexer throw.
            Using reader As New StreamReader(FileName)
                While reader.Peek <> -1
                    gmshLine = reader.ReadLine
                    If gmshLine.StartsWith("$NodeData") Then
                        If Not GmshReadDataTags(reader, model, timeStep, numberOfComponents,
                                numberOfNodesOrElementsInView, fieldVariableIds) Then Return False
                        For i = 1 To numberOfNodesOrElementsInView
                            gmshLine = Regex.Replace(reader.ReadLine, "\s+", " ")
                            gmshSplit = Split(gmshLine, " ")
                            Dim n As Integer = gmshToNativeNodeId(ValInt(gmshSplit(0)))
                            For j = 1 To numberOfComponents
                                model.TimeSteps(timeStep, fieldVariableIds(j), n) =
                                    ValDbl(gmshSplit(j))
                            Next j
                        Next i
                    End If
                End While
                reader.Close()
            End Using

            ' $ElementData pass. This prefix does not match "$ElementNodeData", because the two
            ' differ at the eighth character.
            Using reader As New StreamReader(FileName)
                While reader.Peek <> -1
                    gmshLine = reader.ReadLine
                    If gmshLine.StartsWith("$ElementData") Then
                        If Not GmshReadDataTags(reader, model, timeStep, numberOfComponents,
                                numberOfNodesOrElementsInView, fieldVariableIds) Then Return False
                        For i As Integer = 1 To numberOfNodesOrElementsInView
                            gmshLine = Regex.Replace(reader.ReadLine, "\s+", " ")
                            gmshSplit = Split(gmshLine, " ")
                            Dim e As Integer
                            Dim gmshElemId As Integer = ValInt(gmshSplit(0))
                            ' Elements dropped by CreateElement have no native id and their lines
                            ' are skipped. A kept element gets its single value per component
                            ' copied to each of its nodes; for example, a TET4 with one component
                            ' receives the same value at nodes 1 to 4.
                            If gmshToNativeElemId.TryGetValue(key:=gmshElemId, value:=e) Then
                                For j As Integer = 1 To numberOfComponents
                                    For k As Integer = 1 To model.Element(e).Etype
                                        model.TimeSteps.ElementValue(timeStep, fieldVariableIds(j), e, k) = ValDbl(gmshSplit(j))
                                    Next k
                                Next j
                            End If
                        Next i
                    End If
                End While
                reader.Close()
            End Using

            ' $ElementNodeData pass. Each line is "elemTag numValues" followed by the values
            ' grouped node by node, with all components of node 1 first.
            Using reader As New StreamReader(FileName)
                While reader.Peek <> -1
                    gmshLine = reader.ReadLine
                    If gmshLine.StartsWith("$ElementNodeData") Then
                        If Not GmshReadDataTags(reader, model, timeStep, numberOfComponents,
                                numberOfNodesOrElementsInView, fieldVariableIds) Then Return False
                        For i As Integer = 1 To numberOfNodesOrElementsInView
                            gmshLine = Regex.Replace(reader.ReadLine, "\s+", " ")
                            gmshSplit = Split(gmshLine, " ")
                            Dim elemNum As Integer
                            Dim gmshElemId As Integer = ValInt(gmshSplit(0))
                            If Not gmshToNativeElemId.TryGetValue(key:=gmshElemId, value:=elemNum) Then Continue For
                            Dim numberOfValues = ValInt(gmshSplit(1))
                            For j As Integer = 1 To numberOfComponents
                                For k As Integer = 1 To model.Element(elemNum).Etype
                                    ' The value for Gmsh local node k and component j is at index
                                    ' (k - 1) * numberOfComponents + j + 1. For example, with 3
                                    ' components, node 2 component 1 is at index 5. It is stored
                                    ' at the native node position given by GmshToNativeNode.
                                    model.TimeSteps.ElementValue(timeStep, fieldVariableIds(j), elemNum,
                                        GmshToNativeNode(model.Element(elemNum).Shape, k)) =
                                        ValDbl(gmshSplit((k - 1) * numberOfComponents + j + 1))
                                Next k
                            Next j
                        Next i
                    End If
                End While
                reader.Close()
            End Using

            ' Called once, after all three data passes, so the extremes cover every value that was
            ' loaded.
            model.GenerateMaxAndMin()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds one Gmsh element to the model if the dimension filter keeps it, records its native id,
    ''' and places volume elements in a component per geometric entity and flat elements in face
    ''' selections per entity side. gmshLinks holds Gmsh node tags at indices 1 and up.
    ''' </summary>
    Private Shared Sub CreateElement(shape As ShapeType, highestDimension As Integer, hasSolutionData As Boolean,
                                     gmshLinks() As Integer,
                                     gmshToNativeNodeId As Dictionary(Of Integer, Integer), model As ModelData,
                                     gmshToNativeElemId As Dictionary(Of Integer, Integer),
                                     gmshElemId As Integer, componentIds As Dictionary(Of Integer, Integer),
                                     geometricEntity As Integer,
                                     surfaceToNamedSelection As Dictionary(Of ASurfaceId, INamedSelection), linkToGeometry As Boolean)

        ' Unknown Gmsh types map to None in TypeEleToShape and are dropped here before any lookup.
        If shape <= ShapeType.None Then Return
        ' And binds tighter than Or, so an element is kept if it is a line in a line-only mesh, a
        ' non-line in a 2D or 3D mesh, or any element when solution data is loaded. For example,
        ' with highestDimension 3, triangles and tetrahedra are kept and line elements are
        ' dropped.
        If highestDimension = 1 And ElementWrapper.IsLine(shape) Or
                highestDimension > 1 And Not ElementWrapper.IsLine(shape) Or hasSolutionData Then

            ' Zero-based, unlike gmshLinks. Native position p is written to index p - 1, so for a
            ' TRI6 the Gmsh local node 2 maps to native position 3 and lands at index 2.
            Dim elemLinksTemp(20) As Integer

            For j = 1 To ElementImplementation.EType(shape)
                elemLinksTemp(GmshToNativeNode(shape, j) - 1) = gmshToNativeNodeId(gmshLinks(j))
            Next j

            model.AddElement(shape, elemLinksTemp)
            ' The new element's id is taken as model.NumElements, which relies on AddElement
            ' appending the element at the end.
            Dim nativeElemId = model.NumElements
            gmshToNativeElemId(gmshElemId) = nativeElemId

            Dim element = model.Element(nativeElemId)

            If element.IsVolume Then
                ' The component is created the first time an entity appears and is named
                ' "Geometric entity N". Later volume elements of the same entity reuse it.
                If Not componentIds.ContainsKey(geometricEntity) Then _
                    componentIds(geometricEntity) = model.Components.Add("Geometric entity " & geometricEntity)
                element.ComponentId = componentIds(geometricEntity)
            End If

            If element.IsFlat Then
                ' Both sides of each flat element are registered, and the surface key is the
                ' entity number plus one together with the side. Each side gets its own selection,
                ' created on first use: a linked selection when linkToGeometry is set, otherwise a
                ' plain selection named after the entity.
                For Each front As Boolean In {True, False}
                    Dim surfaceRef As New ASurfaceId(geometricEntity + 1, front)
                    If Not surfaceToNamedSelection.ContainsKey(surfaceRef) Then
                        If linkToGeometry Then
                            surfaceToNamedSelection.Add(surfaceRef,
                                model.NamedSelections.MasterLinkedFaceSelection(
                                    New GeometrySurfaceId(-1, surfaceRef)))
                        Else
                            surfaceToNamedSelection.Add(surfaceRef,
                                model.NamedSelections.AddFaceSelection("Geometric entity " & geometricEntity,
                                                                        False))
                        End If
                    End If
                    Dim faceId As Integer
                    ' The front side is recorded as face 5 of the new element and the back side as
                    ' face 6.
                    If surfaceRef.FrontFace Then
                        faceId = 5
                    Else
                        faceId = 6
                    End If
                    model.NamedSelections.AddFace(surfaceToNamedSelection(surfaceRef), New AFace(model.NumElements, faceId))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs of whitespace are collapsed to one space before splitting. Callers index the result
    ''' from 0, so a line must start with a number: a leading blank would produce an empty first
    ''' field and shift every index by one. A trailing blank only adds an extra field at the end.
    ''' </summary>
    Private Shared Function ReadLineOfNumbers(reader As StreamReader) As Double()

        Dim gmshLine = Regex.Replace(reader.ReadLine, "\s+", " ")
        Dim gmshSplit() As String = Split(gmshLine, " ")
        Dim gmshDubs(gmshSplit.GetUpperBound(0)) As Double
        For i As Integer = 0 To gmshSplit.GetUpperBound(0)
            gmshDubs(i) = ValDbl(gmshSplit(i))
        Next i
        Return gmshDubs
    End Function

    ''' <summary>
    ''' Converts a Gmsh element type code to the native ShapeType. Code 17 maps to MaxShape, which
    ''' Write and GmshToNativeNode treat as HEX20. Any code not listed returns None, which
    ''' CreateElement skips.
    ''' </summary>
    Private Shared Function TypeEleToShape(typeEle As Integer) As ShapeType
        Dim out As ShapeType
        Select Case typeEle
            Case 1
                out = ShapeType.LINE2
            Case 8
                out = ShapeType.LINE3
            Case 2
                out = ShapeType.TRI3
            Case 3
                out = ShapeType.QUAD4
            Case 9
                out = ShapeType.TRI6
            Case 10
                out = ShapeType.QUAD8
            Case 16
                out = ShapeType.QUAD8
            Case 4
                out = ShapeType.TET4
            Case 5
                out = ShapeType.HEX8
            Case 6
                out = ShapeType.WEDGE6
            Case 7
                out = ShapeType.PYR5
            Case 11
                out = ShapeType.TET10
            Case 14
                out = ShapeType.PYR13
            Case 17
                out = ShapeType.MaxShape
            Case 18
                out = ShapeType.WEDGE15
            Case 19
                out = ShapeType.PYR13
            Case Else
                out = ShapeType.None
        End Select
        Return out
    End Function

    ''' <summary>
    ''' Stops at the first data section header, so the whole file is read only when it has no
    ''' results. The answer can be passed to Read as hasSolutionData.
    ''' </summary>
    Public Shared Function HasSolutionData(fileName As String) As Boolean
        Dim out As Boolean = False

        Using reader As New StreamReader(fileName)
            Dim gmshLine As String
            While reader.Peek <> -1
                gmshLine = reader.ReadLine
                If gmshLine.StartsWith("$NodeData") Or gmshLine.StartsWith("$ElementData") Or gmshLine.StartsWith("$ElementNodeData") Then
                    out = True
                    Return out
                End If
            End While
        End Using

        Return out
    End Function

    ''' <summary>
    ''' Reads the tag header that follows a data section keyword and leaves the reader on the first
    ''' value line. It sets the time step, component count and value line count ByRef and allocates
    ''' one field variable per component.
    ''' </summary>
    Private Shared Function GmshReadDataTags(
                reader As StreamReader, model As ModelData,
                ByRef timeStep As Integer, ByRef numberOfComponents As Integer,
                ByRef numberOfNodesOrElementsInView As Integer, ByRef fieldVariableIds() As FieldVariableType) As Boolean
        'Reading tags from $NodeData section
        Dim numStringTags As Integer = ValInt(reader.ReadLine)
        ' Only the first string tag is used, as the variable name, with quotes, spaces and tabs
        ' trimmed from both ends. Any further string tags are read and discarded to keep the
        ' reader aligned.
        Dim variableName As String
        For i As Integer = 1 To numStringTags
            Select Case i
                Case 1
                    variableName = Regex.Replace(reader.ReadLine, "\s+", " ").Trim(""""c, " "c, vbTab)
                Case Else
                    reader.ReadLine()
            End Select
        Next i

        ' The first real tag is the time value of the step. Any further real tags are discarded.
        Dim numRealTags As Integer = ValInt(reader.ReadLine)
        Dim NativeTimestepTime As Double
        For i As Integer = 1 To numRealTags
            Select Case i
                Case 1
                    NativeTimestepTime = ValDbl(Regex.Replace(reader.ReadLine, "\s+", " "))
                Case Else
                    reader.ReadLine()
            End Select
        Next i

        ' The integer tags must supply, in order, the time step number, the component count and
        ' the number of value lines. Any tags after the third are discarded.
        Dim numIntegerTags As Integer = ValInt(reader.ReadLine)
        If numIntegerTags < 3 Then Throw New Exception("Error. Number of integer tags is less than 3 in $NodeData section.")
        For i As Integer = 1 To numIntegerTags
            Select Case i
                Case 1 'Time step number
                    timeStep = ValInt(Regex.Replace(reader.ReadLine, "\s+", " "))
                Case 2 'Number of components
                    numberOfComponents = ValInt(Regex.Replace(reader.ReadLine, "\s+", " "))
                Case 3 'Number of nodes in view
                    numberOfNodesOrElementsInView = ValInt(Regex.Replace(reader.ReadLine, "\s+", " "))
                Case Else
                    reader.ReadLine()
            End Select
        Next i

        model.TimeSteps.NativeTimeValue(timeStep) = NativeTimestepTime

        ' Sized one larger than the component count so that it can be indexed from 1, matching the
        ' component loops in Read.
        ReDim fieldVariableIds(numberOfComponents)
        ' Names are derived from the variable name by component count. For example, "Stress" with
        ' 9 components becomes Stress_xx to Stress_zz, with 3 it becomes Stress_x, Stress_y and
        ' Stress_z, and with 6 it becomes Stress_1 to Stress_6.
        Select Case numberOfComponents
            Case 1
                fieldVariableIds(1) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName)
            Case 3
                fieldVariableIds(1) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_x")
                fieldVariableIds(2) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_y")
                fieldVariableIds(3) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_z")
            Case 9
                fieldVariableIds(1) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_xx")
                fieldVariableIds(2) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_xy")
                fieldVariableIds(3) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_xz")
                fieldVariableIds(4) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_yx")
                fieldVariableIds(5) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_yy")
                fieldVariableIds(6) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_yz")
                fieldVariableIds(7) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_zx")
                fieldVariableIds(8) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_zy")
                fieldVariableIds(9) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_zz")
            Case Else
                For i = 1 To numberOfComponents
                    fieldVariableIds(i) = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(variableName & "_" & i)
                Next i
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Gives the native 1-based node position for a Gmsh local node number. The same table is used
    ''' when reading, to place nodes, and when writing, to fetch them. Linear shapes are identity
    ''' maps. A shape or local number with no matching case returns the Integer default of 0.
    ''' </summary>
    Private Shared Function GmshToNativeNode(shape As ShapeType, localNode As Integer) As Integer
        Select Case shape
            Case ShapeType.LINE2, ShapeType.TRI3, ShapeType.QUAD4, ShapeType.TET4, ShapeType.HEX8, ShapeType.WEDGE6, ShapeType.PYR5
                Return localNode
            Case ShapeType.LINE3
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 2
                End Select
            ' Gmsh lists the corner nodes first and then the midside nodes, while the native order
            ' alternates corner and midside. Gmsh corners 1 to 3 therefore go to positions 1, 3
            ' and 5, and midsides 4 to 6 go to positions 2, 4 and 6.
            Case ShapeType.TRI6
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 5
                    Case 4 : Return 2
                    Case 5 : Return 4
                    Case 6 : Return 6
                End Select
            Case ShapeType.QUAD8
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 5
                    Case 4 : Return 7
                    Case 5 : Return 2
                    Case 6 : Return 4
                    Case 7 : Return 6
                    Case 8 : Return 8
                    Case 9 : Return 9 'CENTER
                End Select
            Case ShapeType.TET10
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 8
                    Case 9 : Return 10
                    Case 10 : Return 9
                End Select
            Case ShapeType.MaxShape 'HEX20
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 8
                    Case 9 : Return 9
                    Case 10 : Return 12
                    Case 11 : Return 13
                    Case 12 : Return 10
                    Case 13 : Return 14
                    Case 14 : Return 11
                    Case 15 : Return 15
                    Case 16 : Return 16
                    Case 17 : Return 17
                    Case 18 : Return 20
                    Case 19 : Return 18
                    Case 20 : Return 19
                End Select
            Case ShapeType.WEDGE15
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 9
                    Case 9 : Return 10
                    Case 10 : Return 8
                    Case 11 : Return 11
                    Case 12 : Return 12
                    Case 13 : Return 13
                    Case 14 : Return 15
                    Case 15 : Return 14
                End Select
            Case ShapeType.PYR13
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 9
                    Case 8 : Return 10
                    Case 9 : Return 7
                    Case 10 : Return 11
                    Case 11 : Return 8
                    Case 12 : Return 12
                    Case 13 : Return 13
                End Select
        End Select
    End Function


    ''' <summary>
    ''' Overwrites fileName with an ASCII version 2.2 mesh. Components become 3D physical groups,
    ''' face selections become 2D groups, and faces in selections are written as extra surface
    ''' elements after the model's own elements.
    ''' </summary>
    Shared Sub Write(model As ModelData, fileName As String)
        Using writer As New StreamWriter(fileName, append:=False, encoding:=Encoding.ASCII)

            writer.WriteLine("$MeshFormat")
            writer.WriteLine("2.2 0 8") 'Version 2.2, ascii (0), and size 8 (i.e. 8-byte double for floating point numbers)
            writer.WriteLine("$EndMeshFormat")

            writer.WriteLine("$PhysicalNames")

            Dim dimensions As New List(Of Integer)
            Dim entities As New List(Of Integer)
            Dim identifier As New List(Of String)

            ' Component i is given physical tag i + 1, which matches the tag written on each
            ' element as ComponentId + 1.
            For i = 0 To model.Components.Count - 1
                dimensions.Add(3)
                entities.Add(i + 1)
                identifier.Add(model.Components.Name(i))
            Next i

            ' Selection tags continue after the components and advance for every named selection,
            ' including those that are not face selections. For example, with 2 components and the
            ' items [face A, other B, face C], A gets tag 3 and C gets tag 5.
            Dim namedSelectionId As Integer = model.Components.Count + 1
            For Each namedSelection In model.NamedSelections.Items
                If TypeOf namedSelection Is FaceSelection Then
                    dimensions.Add(2)
                    entities.Add(namedSelectionId)
                    identifier.Add(namedSelection.Name)
                End If
                namedSelectionId += 1
            Next

            writer.WriteLine(dimensions.Count)
            For i = 0 To dimensions.Count - 1
                writer.WriteLine(dimensions(i) & " " & entities(i) & " " & Chr(34) & identifier(i) & Chr(34))
            Next i
            writer.WriteLine("$EndPhysicalNames")

            writer.WriteLine("$Nodes")
            ' Native node ids are written directly as Gmsh tags, so the ids must run from 1 to
            ' NumNodes.
            writer.WriteLine(model.NumNodes)
            'Write coordinates of nodes
            For i = 1 To model.NumNodes
                writer.WriteLine(i & " " & model.Mesh.X(i) & " " & model.Mesh.Y(i) & " " & model.Mesh.Z(i))
            Next i
            writer.WriteLine("$EndNodes")

            writer.WriteLine("$Elements")
            ' This count must use the same shape filter as the face-writing loop below, or the
            ' element total in the header will not match the lines written.
            Dim numFaces As Integer = 0
            For Each NamedSelection In model.NamedSelections.Items
                For Each faceRef In NamedSelection.FacesOrdered
                    Dim shape = model.Element(faceRef.ElemID).Face(faceRef.FaceID).Shape
                    Select Case shape
                        Case FaceShapeType.Tri3, FaceShapeType.Tri6, FaceShapeType.Quad4, FaceShapeType.Quad8 'Only include these shapes as they are the only faces that need to be exported (to be used as boundary conditions).
                            numFaces += 1
                    End Select
                Next
            Next
            writer.WriteLine(model.NumElements + numFaces)
            For i = 1 To model.NumElements
                ' Each element line is "id type 2 tag tag nodes", with both tags set to
                ' ComponentId + 1 and the nodes taken in Gmsh order through GmshToNativeNode.
                Dim element As ElementWrapper = model.Element(i)
                writer.Write(i & " ")
                Select Case element.Shape
                    Case ShapeType.LINE2
                        writer.Write("1")
                    Case ShapeType.LINE3
                        writer.Write("8")
                    Case ShapeType.TRI3
                        writer.Write("2")
                    Case ShapeType.TRI6
                        writer.Write("9")
                    Case ShapeType.QUAD4
                        writer.Write("3")
                    Case ShapeType.QUAD8
                        writer.Write("16")
                    Case ShapeType.TET4
                        writer.Write("4")
                    Case ShapeType.TET10
                        writer.Write("11")
                    Case ShapeType.PYR5
                        writer.Write("7")
                    Case ShapeType.PYR13
                        writer.Write("19")
                    Case ShapeType.WEDGE6
                        writer.Write("6")
                    Case ShapeType.WEDGE15
                        writer.Write("18")
                    Case ShapeType.HEX8
                        writer.Write("5")
                    Case ShapeType.MaxShape 'HEX20
                        writer.Write("17")
                End Select

                writer.Write(" 2")

                Dim groupId As Integer = element.ComponentId + 1
                writer.Write(" " & groupId)
                writer.Write(" " & groupId)
                For j_n = 1 To element.Etype 'Write the nodes
                    writer.Write(" " & element.Node(GmshToNativeNode(element.Shape, j_n)))
                Next j_n

                writer.WriteLine()
            Next i

            ' The physical tag is advanced once per named selection, in the same order and with
            ' the same starting value as in the $PhysicalNames section, so each face is tied to
            ' its selection's name. Face element ids continue after the last model element.
            Dim boundaryConditionElementId As Integer = model.Components.Count + 1
            Dim boundaryConditionGroupId As Integer = model.NumElements + 1

            For Each NamedSelection In model.NamedSelections.Items
                For Each faceRef In NamedSelection.FacesOrdered
                    ' Only triangle and quadrilateral faces are written. Their nodes are reordered
                    ' using the element shape that matches the face shape.
                    Dim face As New FaceWrapper(model, faceRef)
                    Dim gmshFaceType As Integer
                    Dim writeFace As Boolean = True
                    Select Case face.Shape
                        Case FaceShapeType.Tri3
                            gmshFaceType = 2
                        Case FaceShapeType.Tri6
                            gmshFaceType = 9
                        Case FaceShapeType.Quad4
                            gmshFaceType = 3
                        Case FaceShapeType.Quad8
                            gmshFaceType = 16
                        Case Else 'Do not export other faces as they will not be used as boundary conditions
                            writeFace = False
                    End Select
                    If writeFace Then
                        writer.Write(boundaryConditionGroupId & " ")
                        writer.Write(gmshFaceType)
                        writer.Write(" 2")
                        writer.Write(" " & boundaryConditionElementId)
                        writer.Write(" " & boundaryConditionElementId)
                        For j_n = 1 To face.NumFaceNodes
                            writer.Write(" " & face.NodeId(GmshToNativeNode(face.FaceShapeAsElementShape, j_n)))
                        Next j_n
                        writer.WriteLine()
                        boundaryConditionGroupId += 1
                    End If
                Next
                boundaryConditionElementId += 1
            Next
            writer.WriteLine("$EndElements")

            writer.Close()
        End Using
    End Sub

End Class
