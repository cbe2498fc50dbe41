''' <summary>
''' Writes models in the MED file format.
''' </summary>
''' <remarks>
''' Files are written as MED 4.1 files.
''' </remarks>
Friend Class MedFile

#Region "MED constants"

    Private Const MedMajor = 4
    Private Const MedMinor = 1
    Private Const MedRelease = 0

    Private Const MED_COMMENT_SIZE = 200
    Private Const MED_NAME_SIZE = 64
    Private Const MED_SNAME_SIZE = 16
    Private Const MED_LNAME_SIZE = 80

    ''' <summary>
    ''' Maximum allowed length of a MED group name.
    ''' </summary>
    Private Const MaxGroupNameLength = 24

    ''' <summary>
    ''' Used to indicate that a step has no time stamp.
    ''' </summary>
    Private Const MED_NO_DT = -1

    ''' <summary>
    ''' Used to indicate that a step number is not yet known, which is true for all steps in the files
    ''' that we currently write.
    ''' </summary>
    Private Const MED_NO_IT = -1

    ''' <summary>
    ''' Used to indicate that the nodes or cells are not grouped by profile.
    ''' </summary>
    Private Const MED_NO_PROFILE_INTERNAL = "MED_NO_PROFILE_INTERNAL"

    Private Const CoordinateUnit = "m"

#End Region

#Region "MED Geometry info"
    Private Class MedGeometry
        ''' <summary>
        ''' The last two digits equal the node count, which AddCellWithNumber and WriteCells
        ''' rely on. For example, 208 has 8 entries in its node list.
        ''' </summary>
        Public ReadOnly TypeNumber As Integer

        ''' <summary>
        ''' Primitive name for this element shape.
        ''' </summary>
        Public ReadOnly InternalName As String

        ''' <summary>
        ''' Physical dimension of an element with this shape.
        ''' </summary>
        Public ReadOnly Dimension As Integer

        Public ReadOnly NativeLocalNodes As Integer()

        Public ReadOnly Property NumNodes As Integer
            Get
                Return NativeLocalNodes.Length
            End Get
        End Property

        Public Sub New(number As Integer, name As String, dims As Integer, localNodes As Integer())
            TypeNumber = number
            InternalName = name
            Dimension = dims
            NativeLocalNodes = localNodes
        End Sub
    End Class

    Private Shared Function GeometryOf(shape As ShapeType) As MedGeometry
        Select Case shape
            Case ShapeType.LINE2 : Return New MedGeometry(102, "SE2", 1, New Integer() {1, 2})
            Case ShapeType.LINE3 : Return New MedGeometry(103, "SE3", 1, New Integer() {1, 3, 2})
            Case ShapeType.TRI3 : Return New MedGeometry(203, "TR3", 2, New Integer() {1, 2, 3})
            Case ShapeType.TRI6 : Return New MedGeometry(206, "TR6", 2, New Integer() {1, 3, 5, 2, 4, 6})
            Case ShapeType.QUAD4 : Return New MedGeometry(204, "QU4", 2, New Integer() {1, 2, 3, 4})
            Case ShapeType.QUAD8 : Return New MedGeometry(208, "QU8", 2, New Integer() {1, 3, 5, 7, 2, 4, 6, 8})
            Case ShapeType.TET4 : Return New MedGeometry(304, "TE4", 3, New Integer() {1, 3, 2, 4})
            Case ShapeType.TET10 : Return New MedGeometry(310, "T10", 3, New Integer() {1, 3, 2, 4, 7, 6, 5, 8, 10, 9})
            Case ShapeType.PYR5 : Return New MedGeometry(305, "PY5", 3, New Integer() {1, 4, 3, 2, 5})
            Case ShapeType.PYR13 : Return New MedGeometry(313, "P13", 3, New Integer() {1, 4, 3, 2, 5, 9, 8, 7, 6, 10, 13, 12, 11})
            Case ShapeType.WEDGE6 : Return New MedGeometry(306, "PE6", 3, New Integer() {1, 3, 2, 4, 6, 5})
            Case ShapeType.WEDGE15 : Return New MedGeometry(315, "P15", 3, New Integer() {1, 3, 2, 4, 6, 5, 9, 8, 7, 15, 14, 13, 10, 12, 11})
            Case ShapeType.HEX8 : Return New MedGeometry(308, "HE8", 3, New Integer() {1, 4, 3, 2, 5, 8, 7, 6})
            Case ShapeType.MaxShape : Return New MedGeometry(320, "H20", 3, New Integer() {1, 4, 3, 2, 5, 8, 7, 6, 12, 11, 10, 9, 20, 19, 18, 17, 13, 16, 15, 14})
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns False for an unknown type number, which AddCellWithNumber uses to reject a cell.
    ''' </summary>
    Private Shared Function GeometryNameOf(medTypeNumber As Integer, ByRef internalName As String, ByRef dimension As Integer) As Boolean
        Select Case medTypeNumber
            Case 1 : internalName = "PO1" : dimension = 0
            Case 102 : internalName = "SE2" : dimension = 1
            Case 103 : internalName = "SE3" : dimension = 1
            Case 203 : internalName = "TR3" : dimension = 2
            Case 206 : internalName = "TR6" : dimension = 2
            Case 204 : internalName = "QU4" : dimension = 2
            Case 208 : internalName = "QU8" : dimension = 2
            Case 304 : internalName = "TE4" : dimension = 3
            Case 310 : internalName = "T10" : dimension = 3
            Case 305 : internalName = "PY5" : dimension = 3
            Case 313 : internalName = "P13" : dimension = 3
            Case 306 : internalName = "PE6" : dimension = 3
            Case 315 : internalName = "P15" : dimension = 3
            Case 308 : internalName = "HE8" : dimension = 3
            Case 320 : internalName = "H20" : dimension = 3
            Case Else : Return False
        End Select
        Return True
    End Function

#End Region

#Region "Construction"

    Public Sub New(model As ModelData, Optional meshName As String = "mesh", Optional spaceDimension As Integer = 3)
        If (spaceDimension <> 2) And (spaceDimension <> 3) Then
            Throw New ArgumentException("Space dimension must be 2 or 3.")
        End If
        _spaceDimension = spaceDimension
        _meshName = CleanFixedString(meshName, MED_NAME_SIZE)
        ' A name that is empty after cleaning falls back to "mesh".
        If _meshName.Length = 0 Then _meshName = "mesh"

        ' Nativise the nodes.
        For i = 1 To model.NumNodes
            ' Model node i becomes MED node i because nodes are added in order from 1, so
            ' element node numbers are copied unchanged.
            NodeX.Add(model.Mesh.X(i))
            NodeY.Add(model.Mesh.Y(i))
            NodeZ.Add(model.Mesh.Z(i))
        Next

        ' Assign groups to the element components.
        Dim componentGroupNumbers = New Integer(model.Components.Count - 1) {}
        For ci = 0 To model.Components.Count - 1
            ' Component groups are created before any user group, so they take indices 0 to
            ' Count-1. A user group with a clashing name gets the numeric suffix instead.
            componentGroupNumbers(ci) = AddGroup(model.Components.Name(ci))
        Next

        ' Nativise the elements.
        For ei = 1 To model.NumElements
            Dim element = model.Element(ei)
            Dim geo = GeometryOf(element.Shape)
            ' One shape without a MED mapping aborts the whole construction.
            If geo Is Nothing Then Throw New InvalidOperationException("Element " & ei & " has a shape that can't be written to a MED file.")
            Dim nativeNodes = New Integer(geo.NumNodes - 1) {}
            For j = 0 To geo.NumNodes - 1
                ' Entry j of NativeLocalNodes is the 1-based model-local node that fills MED
                ' slot j. For TRI6, MED slots 0 to 5 take the model's local nodes 1,3,5,2,4,6.
                nativeNodes(j) = element(geo.NativeLocalNodes(j))
            Next
            Dim groups As Integer()
            ' An element whose ComponentId is out of range gets no groups and so lands in
            ' family 0.
            If element.ComponentId >= 0 And element.ComponentId < componentGroupNumbers.Length Then
                groups = {componentGroupNumbers(element.ComponentId)}
            Else
                groups = {}
            End If

            AddCellWithNumber(geo.TypeNumber, ei, nativeNodes, groups)
        Next

        ' Start user-generated numbering after all our auto-generated numbering.
        _NextCellNumber = model.NumElements + 1
    End Sub

    ''' <summary>
    ''' Set this to make the description in the MED file something informative;
    ''' the software name and version should probably always be included.
    ''' </summary>
    Public Property Description As String = "Mesh exported from Bridador"

#End Region

#Region "Fields"

    Private ReadOnly _meshName As String
    Private ReadOnly _spaceDimension As Integer

    ' All node and cell numbers are 1-based.
    Private ReadOnly NodeX As New List(Of Double)
    Private ReadOnly NodeY As New List(Of Double)
    Private ReadOnly NodeZ As New List(Of Double)
    ''' <summary>
    ''' Sorted so that cell types are written in ascending type-number order.
    ''' </summary>
    Private ReadOnly CellsByType As New SortedDictionary(Of Integer, List(Of MedCell))
    Private ReadOnly CellsByNumber As New Dictionary(Of Integer, MedCell)
    ''' <summary>
    ''' GroupNames and IsNodeGroup are parallel lists indexed by the 0-based group number.
    ''' </summary>
    Private ReadOnly GroupNames As New List(Of String)
    Private ReadOnly IsNodeGroup As New List(Of Boolean)
    ''' <summary>
    ''' Keyed by 1-based node number. Nodes with no entry belong to no node group.
    ''' </summary>
    Private ReadOnly NodeGroups As New Dictionary(Of Integer, Integer())

    Private Class MedCell
        Public Number As Integer
        Public Nodes As Integer()
        Public Groups As Integer()
    End Class

#End Region

#Region "Model Construction"

    ''' <summary>
    ''' The constructor overwrites the initial 1 with model.NumElements + 1.
    ''' </summary>
    Public ReadOnly Property NextCellNumber As Integer = 1

    ''' <summary>
    ''' Add a new group containing no nodes or cells.
    ''' </summary>
    ''' <param name="name">The name to use for this group. It will be made valid automatically.</param>
    ''' <returns>Group number, used by other functions to add nodes or cells to the group.</returns>
    Public Function AddGroup(name As String) As Integer
        GroupNames.Add(UniqueGroupName(name))
        IsNodeGroup.Add(False)
        Return GroupNames.Count - 1
    End Function

    ''' <summary>
    ''' Add a new group containing no nodes or cells.
    ''' </summary>
    ''' <param name="name">The name to use for this group. It will be made valid automatically.</param>
    ''' <returns>Group number, used by other functions to add nodes to the group.</returns>
    Public Function AddNodeGroup(name As String) As Integer
        GroupNames.Add(UniqueGroupName(name))
        IsNodeGroup.Add(True)
        Return GroupNames.Count - 1
    End Function


    ''' <summary>
    ''' Add one or more existing nodes to one or more existing groups.
    ''' </summary>
    ''' <param name="nodeId">A node index.</param>
    ''' <param name="groups">Any number of group indices.</param>
    Public Sub AddNodeToGroups(nodeId As Integer, ParamArray groups As Integer())
        ' Node numbers are 1-based, so valid ones run from 1 to the node count.
        If nodeId < 1 Or nodeId > NodeX.Count Then Throw New ArgumentException("Node " & nodeId & " doesn't exist.")
        For Each g In If(groups, {})
            ' Only groups made by AddNodeGroup are accepted here. Groups from AddGroup are for
            ' cells only.
            If g < 0 Or g >= GroupNames.Count OrElse Not IsNodeGroup(g) Then Throw New ArgumentException("Node group " & g & " doesn't exist.")
        Next
        Dim old As Integer() = Nothing
        If Not NodeGroups.TryGetValue(nodeId, old) Then
            old = {}
        End If
        ' Union drops repeated indices, and sorting keeps the FamilyKey form stable.
        Dim newGroups = old.Union(If(groups, {})).ToArray()
        Array.Sort(newGroups)
        NodeGroups(nodeId) = newGroups
    End Sub

    ''' <summary>
    ''' Adds a node at the indicated position. The node is not added to any group.
    ''' </summary>
    ''' <param name="position">Values for all coordinate axes.</param>
    ''' <returns>The 1-based node index.</returns>
    Public Function AddNode(position As VectorDouble) As Integer
        NodeX.Add(position.X)
        NodeY.Add(position.Y)
        NodeZ.Add(position.Z)
        Return NodeX.Count
    End Function

    ''' <summary>
    ''' Adds a single cell.
    ''' </summary>
    ''' <param name="medTypeNumber">The shape.</param>
    ''' <param name="nodes">The node numbers. The first half of the array shall be the corners of the shape
    ''' and each must be connected to all its neighbours on the shape, such as the four corners of a quadrilateral.
    ''' The second half of the array, if any, shall be the mid-point nodes such that the Nth mid-point node is
    ''' between the Nth corner node and one other corner node.</param>
    ''' <param name="groups">Any number of 0-based group indices.</param>
    ''' <returns>The 1-based index of this cell in the file.</returns>
    Public Function AddCell(medTypeNumber As Integer, nodes As Integer(), ParamArray groups As Integer()) As Integer
        ' The counter advances only after AddCellWithNumber succeeds, so a rejected cell does
        ' not use up a number.
        Dim cellNumber = _NextCellNumber
        AddCellWithNumber(medTypeNumber, cellNumber, nodes, groups)
        _NextCellNumber += 1
        Return cellNumber
    End Function

    Private Sub AddCellWithNumber(medTypeNumber As Integer, cellNumber As Integer, nodes As Integer(), groups As Integer())

        Dim geoName As String = Nothing, dummy As Integer
        If Not GeometryNameOf(medTypeNumber, geoName, dummy) Then Throw New ArgumentException("Unsupported MED geometry type " & medTypeNumber & ".")
        ' The node count of a type is its number Mod 100. For example, 310 needs 10 nodes, 320
        ' needs 20, and 1 (PO1) needs 1.
        If medTypeNumber Mod 100 <> nodes.Length Then Throw New ArgumentException("MED geometry type " & medTypeNumber & " needs " & (medTypeNumber Mod 100) & " nodes.")

        For Each n In nodes
            If n < 1 Or n > NodeX.Count Then Throw New ArgumentException("Node " & n & " doesn't exist.")
        Next
        ' Duplicates are removed and the result sorted so that FamilyKey gives one key per
        ' distinct set of groups.
        Dim newGroups As Integer() = If(groups, {}).Distinct().ToArray()
        Array.Sort(newGroups)
        For Each g In newGroups
            ' Only groups made by AddGroup are accepted for cells. Node groups are refused.
            If g < 0 Or g >= GroupNames.Count OrElse IsNodeGroup(g) Then Throw New ArgumentException("Cell group " & g & " doesn't exist.")
        Next
        If Not CellsByType.ContainsKey(medTypeNumber) Then
            CellsByType(medTypeNumber) = New List(Of MedCell)
        End If
        Dim cell As New MedCell With {
            .Number = cellNumber,
            .Nodes = CType(nodes.Clone(), Integer()),
            .Groups = newGroups
        }
        CellsByType(medTypeNumber).Add(cell)
        ' Cell numbers must be unique, since Dictionary.Add throws on a repeated key.
        CellsByNumber.Add(cellNumber, cell)
    End Sub

    ''' <summary>
    ''' Adds cells that already exist to one or more groups.
    ''' </summary>
    ''' <param name="cellNumber">The 1-based index of the cell in the file.</param>
    ''' <param name="groups">Any number of 0-based group indices returned by <see cref="AddGroup"/>.</param>
    Public Sub AddCellToGroups(cellNumber As Integer, ParamArray groups As Integer())
        Dim old As MedCell = Nothing
        If Not CellsByNumber.TryGetValue(cellNumber, old) Then Throw New ArgumentException("Cell " & cellNumber & " doesn't exist.")
        For Each g In If(groups, {})
            If g < 0 Or g >= GroupNames.Count OrElse IsNodeGroup(g) Then Throw New ArgumentException("Cell group " & g & " doesn't exist.")
        Next
        Dim newGroups As Integer() = old.Groups.Union(If(groups, {})).ToArray()
        ' The result must stay sorted for FamilyKey to match cells with the same groups.
        Array.Sort(newGroups)
        old.Groups = newGroups
    End Sub

    Default Public ReadOnly Property GroupName(groupIndex As Integer) As String
        Get
            Return GroupNames(groupIndex)
        End Get
    End Property

    Private Function UniqueGroupName(name As String) As String
        ' Build an all-ASCII name that is just letters digits and underscores.
        Dim sb As New Text.StringBuilder
        For Each c As Char In If(name, "")
            If (c >= "A"c And c <= "Z"c) Or (c >= "a"c And c <= "z"c) Or (c >= "0"c And c <= "9"c) Or c = "_"c Then
                sb.Append(c)
            Else
                sb.Append("_"c)
            End If
        Next
        Dim validName = sb.ToString()

        ' Ensure it starts with a letter.
        If validName.Length = 0 OrElse Not Char.IsLetter(validName(0)) Then
            ' An empty name, or one starting with a digit or underscore, gets the "G_" prefix.
            ' This can take it past the limit, which the next step cuts back.
            validName = "G_" & validName
        End If

        ' Ensure it has no more letters than is allowed.
        If validName.Length > MaxGroupNameLength Then
            validName = validName.Substring(0, MaxGroupNameLength)
        End If

        ' Ensure it's unique among the set of created group names.
        Dim uniqueName = validName
        Dim k = 1
        ' Names are compared ignoring case, so "Steel" and "STEEL" count as duplicates.
        ' Clashes get _2, _3, ... and the base is shortened to keep within 24 characters. A
        ' 24-character name becomes its first 22 characters plus "_2".
        While GroupNames.Exists(Function(existing As String) String.Equals(existing, uniqueName, StringComparison.OrdinalIgnoreCase))
            k += 1
            Dim kStr = "_" & k
            uniqueName = validName.Substring(0, Math.Min(validName.Length, MaxGroupNameLength - kStr.Length)) & kStr
        End While

        Return uniqueName
    End Function

    Private Shared Function CleanFixedString(text As String, maxLength As Integer) As String
        Dim sb As New Text.StringBuilder

        ' Make all the characters valid
        For Each ch As Char In If(text, "")
            ' Only printable ASCII, codes 32 to 126, is kept, and every other character
            ' becomes an underscore.
            If ch >= " "c And ch < ChrW(127) Then
                sb.Append(ch)
            Else
                sb.Append("_"c)
            End If
        Next

        ' Limit the length
        Dim t = sb.ToString()
        If t.Length > maxLength Then t = t.Substring(0, maxLength)

        ' Remove extra space on end
        Return t.TrimEnd({" "c})
    End Function

    Private Shared Function PaddedFields(width As Integer, ParamArray fields As String()) As String
        Dim sb As New Text.StringBuilder

        For Each f In fields
            ' Each field is cut to the width before padding, so every field takes exactly
            ' width characters.
            Dim s = CleanFixedString(f, width)
            sb.Append(s.PadRight(width, " "c))
        Next

        Return sb.ToString()
    End Function

#End Region

#Region "Writing"

    Public Sub Write(fileName As String)
        ' A file needs at least one node, but zero cells is allowed.
        If NodeX.Count = 0 Then Throw New InvalidOperationException("There are no nodes to write.")

        ' The mesh dimension is the highest dimension of any cell.
        Dim meshDimension = 0
        ' Every key passed validation in AddCellWithNumber, so the lookup always succeeds.
        For Each t In CellsByType.Keys
            Dim dummyName As String = Nothing, d As Integer
            GeometryNameOf(t, dummyName, d)
            meshDimension = Math.Max(meshDimension, d)
        Next
        ' This also applies when the only cells are PO1 (dimension 0).
        If meshDimension = 0 Then meshDimension = 3 ' Arbitrary. This means no elements or no elements we can make.

        ' Create a list of all the different groups used by elements.
        ' Use a dictionary, from a "key" derived from the array of group indices used by an element,
        ' to the array of group indices themselves, plus the associated family number.
        Dim familyNumbers As New Dictionary(Of String, Integer)
        Dim familyGroups As New List(Of Integer())
        For Each geometryCells In CellsByType.Values
            For Each cell In geometryCells
                If cell.Groups.Length > 0 Then
                    ' The key is only stable because every stored group array is sorted and
                    ' free of duplicates. The sets {5,2} and {2,5} both become "2,5" and so
                    ' share one family.
                    Dim groupsKey = FamilyKey(cell.Groups)
                    If Not familyNumbers.ContainsKey(groupsKey) Then
                        Call familyGroups.Add(cell.Groups)
                        familyNumbers(groupsKey) = -familyGroups.Count
                    End If
                End If
            Next
        Next

        ' Create a list of all the different groups used by nodes.
        ' Use a dictionary, from a "key" derived from the array of group indices used by a node,
        ' to the array of group indices themselves, plus the associated family number.
        Dim nodeFamilyNumbers As New Dictionary(Of String, Integer)
        Dim nodeFamilyGroups As New List(Of Integer())
        For n = 1 To NodeX.Count
            Dim groupsForThisNode As Integer() = Nothing
            If NodeGroups.TryGetValue(n, groupsForThisNode) AndAlso groupsForThisNode.Length > 0 Then
                Dim groupsKey = FamilyKey(groupsForThisNode)
                If Not nodeFamilyNumbers.ContainsKey(groupsKey) Then
                    Call nodeFamilyGroups.Add(groupsForThisNode)
                    nodeFamilyNumbers(groupsKey) = nodeFamilyGroups.Count
                End If
            End If
        Next

        ' Open the file.
        Call HDF.PInvoke.H5.open()
        Dim fileAccessPlist As Long = -1
        Dim fileId As Long = -1
        Try

            ' Create the HDF5 file access property list.
            fileAccessPlist = Check(HDF.PInvoke.H5P.create(HDF.PInvoke.H5P.FILE_ACCESS), "create file access property list")
            ' Both bounds are V18, which keeps all objects in HDF5 1.8 formats.
            Call Check(HDF.PInvoke.H5P.set_libver_bounds(fileAccessPlist, HDF.PInvoke.H5F.libver_t.V18, HDF.PInvoke.H5F.libver_t.V18), "set library version bounds")

            ' Create the file.
            fileId = Check(HDF.PInvoke.H5F.create(fileName, HDF.PInvoke.H5F.ACC_TRUNC, 0, fileAccessPlist), "create file " & fileName)

            WriteFileInfo(fileId)

            WriteMesh(fileId, meshDimension, familyNumbers, nodeFamilyNumbers)

            WriteFamilies(fileId, familyGroups, nodeFamilyGroups)

        Finally
            ' Each handle is closed only if it was created, since -1 marks one that was never
            ' opened.
            If fileId >= 0 Then Call HDF.PInvoke.H5F.close(fileId)
            If fileAccessPlist >= 0 Then Call HDF.PInvoke.H5P.close(fileAccessPlist)
        End Try
    End Sub

    Private Shared Function FamilyKey(groups As Integer()) As String
        Return String.Join(",", groups)
    End Function

    Private Shared Sub WriteFileInfo(fileId As Long)
        Call WriteStringAttribute(fileId, "descripteur de fichier", "MED file written by Bridador", MED_COMMENT_SIZE)

        Dim geninfo = CreateGroup(fileId, "INFOS_GENERALES")
        Try

            Call WriteIntAttribute(geninfo, "MAJ", MedMajor)
            Call WriteIntAttribute(geninfo, "MIN", MedMinor)
            Call WriteIntAttribute(geninfo, "REL", MedRelease)

        Finally
            Call HDF.PInvoke.H5G.close(geninfo)
        End Try
    End Sub

    Private Sub WriteMesh(fileId As Long, meshDimension As Integer, familyNumbers As Dictionary(Of String, Integer), nodeFamilyNumbers As Dictionary(Of String, Integer))

        Dim defaultCoordinateAxes = {"X", "Y", "Z"}
        ' In 2D only X and Y are named.
        Dim axisNames As String() = defaultCoordinateAxes.Take(_spaceDimension).ToArray()
        Dim axisUnits As String() = Enumerable.Repeat(CoordinateUnit, _spaceDimension).ToArray()

        ' Create the mesh group.
        Dim allMeshes = CreateGroup(fileId, "ENS_MAA")
        Try
            Dim mesh = CreateGroup(allMeshes, _meshName)
            Try

                Call WriteIntAttribute(mesh, "ESP", _spaceDimension)
                Call WriteIntAttribute(mesh, "DIM", meshDimension)
                Call WriteIntAttribute(mesh, "TYP", 0) ' Nodal mesh.
                ' CleanFixedString treats Nothing as empty, so a null Description writes an
                ' empty string.
                Call WriteStringAttribute(mesh, "DES", CleanFixedString(Description, MED_COMMENT_SIZE), MED_COMMENT_SIZE)
                Call WriteStringAttribute(mesh, "UNT", "", MED_SNAME_SIZE)
                Call WriteIntAttribute(mesh, "SRT", 0)
                Call WriteIntAttribute(mesh, "REP", 0) ' Cartesian co-ordinates.
                ' The length is one 16-character field per axis, so 48 characters in 3D and 32
                ' in 2D.
                Call WriteStringAttribute(mesh, "NOM", PaddedFields(MED_SNAME_SIZE, axisNames), _spaceDimension * MED_SNAME_SIZE)
                Call WriteStringAttribute(mesh, "UNI", PaddedFields(MED_SNAME_SIZE, axisUnits), _spaceDimension * MED_SNAME_SIZE)
                Call WriteIntAttribute(mesh, "NXT", MED_NO_IT) ' Not a time-series.
                Call WriteIntAttribute(mesh, "NXI", MED_NO_IT) ' Not an iterative series.

                ' Actually write the mesh in a single store whose step number and time are undefined.
                Dim computationStep = CreateGroup(mesh, ComputationStepName(MED_NO_DT, MED_NO_IT))
                Try

                    Call WriteIntAttribute(computationStep, "NXT", MED_NO_IT)
                    Call WriteIntAttribute(computationStep, "NXI", MED_NO_IT)
                    Call WriteIntAttribute(computationStep, "PVT", MED_NO_IT)
                    Call WriteIntAttribute(computationStep, "PVI", MED_NO_IT)
                    Call WriteIntAttribute(computationStep, "NDT", MED_NO_DT)
                    Call WriteDoubleAttribute(computationStep, "PDT", 0.0R)
                    Call WriteIntAttribute(computationStep, "NOR", MED_NO_DT)
                    Call WriteIntAttribute(computationStep, "CGT", 1) ' Nodal coordinates.

                    Call WriteNodes(computationStep, nodeFamilyNumbers)

                    Call WriteCells(computationStep, familyNumbers)

                Finally
                    Call HDF.PInvoke.H5G.close(computationStep)
                End Try
            Finally
                Call HDF.PInvoke.H5G.close(mesh)
            End Try
        Finally
            Call HDF.PInvoke.H5G.close(allMeshes)
        End Try

    End Sub

    Private Shared Function ComputationStepName(numdt As Integer, numit As Integer) As String
        Return FormatStepNumber(numdt) & FormatStepNumber(numit)
    End Function

    Private Shared Function FormatStepNumber(value As Integer) As String
        If value < 0 Then
            ' Each part is 20 characters wide, so the step name is 40 characters. MED_NO_DT
            ' (-1) becomes "-" followed by 19 digits ending in 1. Negating as a Long avoids
            ' overflow for Integer.MinValue.
            Return "-" & CStr(-CLng(value)).PadLeft(19, "0"c)
        End If
        Return CStr(value).PadLeft(20, "0"c)
    End Function

    Private Sub WriteNodes(stepGroup As Long, nodeFamilyNumbers As Dictionary(Of String, Integer))

        Dim nodeCount = NodeX.Count
        Dim nodeGroup = CreateGroup(stepGroup, "NOE")
        Try
            Call WriteIntAttribute(nodeGroup, "CGT", 1)
            Call WriteIntAttribute(nodeGroup, "CGS", 1)
            Call WriteStringAttribute(nodeGroup, "PFL", MED_NO_PROFILE_INTERNAL, MED_NAME_SIZE)

            ' Coordinates are stored as a full X block, then Y, then Z. With 3 nodes in 3D, X
            ' fills 0-2, Y fills 3-5 and Z fills 6-8. In 2D the Z values are dropped.
            Dim coords = New Double(_spaceDimension * nodeCount - 1) {}
            NodeX.CopyTo(coords, 0)
            NodeY.CopyTo(coords, nodeCount)
            If _spaceDimension = 3 Then NodeZ.CopyTo(coords, 2 * nodeCount)
            Call WriteDataset(nodeGroup, "COO", coords, nodeCount)

            Dim ids = New Integer(nodeCount - 1) {}
            For i = 0 To nodeCount - 1
                ids(i) = i + 1
            Next
            Call WriteDataset(nodeGroup, "NUM", ids, nodeCount)

            Dim nodeFamilies = New Integer(nodeCount - 1) {}
            For Each entry In NodeGroups
                ' Node numbers are 1-based, hence Key - 1. Nodes with no groups keep the
                ' default 0, which is FAMILLE_ZERO.
                If entry.Value.Length > 0 Then nodeFamilies(entry.Key - 1) = nodeFamilyNumbers(FamilyKey(entry.Value))
            Next
            Call WriteDataset(nodeGroup, "FAM", nodeFamilies, nodeCount)

        Finally
            Call HDF.PInvoke.H5G.close(nodeGroup)
        End Try
    End Sub

    Private Sub WriteCells(stepGroup As Long, familyNumbers As Dictionary(Of String, Integer))

        ' Write the cells, grouped by geometry type.
        Dim cellTypesGroup = CreateGroup(stepGroup, "MAI")
        Try
            Call WriteIntAttribute(cellTypesGroup, "CGT", 1)

            For Each typeGroup In CellsByType
                Dim medTypeNumber = typeGroup.Key
                Dim cells = typeGroup.Value
                Dim geoName As String = Nothing, dimension As Integer
                GeometryNameOf(medTypeNumber, geoName, dimension)

                Dim cellCount = cells.Count
                ' This must match the per-cell array length enforced in AddCellWithNumber.
                Dim nodeSlotsPerCell = medTypeNumber Mod 100
                Dim cellGroupNodes = New Integer(cellCount * nodeSlotsPerCell - 1) {}
                Dim cellGroupIds = New Integer(cellCount - 1) {}
                Dim cellGroupNumbers = New Integer(cellCount - 1) {}

                ' Collapse the list of cells into MED's column major order so that
                ' each column in the array is one cell, and the numbers are contiguous.
                For c = 0 To cellCount - 1
                    Dim cell = cells(c)
                    For i = 0 To nodeSlotsPerCell - 1
                        ' Slot i of cell c goes to i * cellCount + c. With two TR3 cells, cell
                        ' 0 uses indices 0, 2 and 4, and cell 1 uses 1, 3 and 5.
                        cellGroupNodes(i * cellCount + c) = cell.Nodes(i)
                    Next
                    cellGroupIds(c) = cell.Number
                    If cell.Groups.Length > 0 Then
                        ' Cells with no groups keep the default 0, which is FAMILLE_ZERO.
                        cellGroupNumbers(c) = familyNumbers(FamilyKey(cell.Groups))
                    End If
                Next

                Dim cellGroup = CreateGroup(cellTypesGroup, geoName)
                Try
                    Call WriteIntAttribute(cellGroup, "CGT", 1)
                    Call WriteIntAttribute(cellGroup, "CGS", 1)
                    Call WriteIntAttribute(cellGroup, "GEO", medTypeNumber)
                    Call WriteStringAttribute(cellGroup, "PFL", MED_NO_PROFILE_INTERNAL, MED_NAME_SIZE)

                    Call WriteDataset(cellGroup, "NOD", cellGroupNodes, cellCount)
                    Call WriteDataset(cellGroup, "NUM", cellGroupIds, cellCount)
                    Call WriteDataset(cellGroup, "FAM", cellGroupNumbers, cellCount)

                Finally
                    Call HDF.PInvoke.H5G.close(cellGroup)
                End Try
            Next
        Finally
            Call HDF.PInvoke.H5G.close(cellTypesGroup)
        End Try
    End Sub

    Private Sub WriteFamilies(fileId As Long, familyGroups As List(Of Integer()), nodeFamilyGroups As List(Of Integer()))

        Dim fasId As Long = -1, meshFamiliesId As Long = -1, familyZeroId As Long = -1
        Try
            fasId = CreateGroup(fileId, "FAS")
            meshFamiliesId = CreateGroup(fasId, _meshName)
            ' Family 0 covers every node and cell that belongs to no group, so it is always
            ' written.
            familyZeroId = CreateOrderedGroup(meshFamiliesId, "FAMILLE_ZERO")
            Call WriteIntAttribute(familyZeroId, "NUM", 0)
            Call WriteFamilyKind(meshFamiliesId, "ELEME", familyGroups, -1)
            Call WriteFamilyKind(meshFamiliesId, "NOEUD", nodeFamilyGroups, 1)

        Finally
            If familyZeroId >= 0 Then Call HDF.PInvoke.H5G.close(familyZeroId)
            If meshFamiliesId >= 0 Then Call HDF.PInvoke.H5G.close(meshFamiliesId)
            If fasId >= 0 Then Call HDF.PInvoke.H5G.close(fasId)
        End Try
    End Sub

    Private Sub WriteFamilyKind(meshFamilies As Long, kindName As String, familyGroups As List(Of Integer()), numberSign As Integer)
        ' No ELEME or NOEUD group is written when that kind has no families.
        If familyGroups.Count = 0 Then Return ' Don't bother writing empty groups.

        Dim kindGroup = CreateOrderedGroup(meshFamilies, kindName)
        Try
            For i = 0 To familyGroups.Count - 1
                ' This reproduces the family number assigned in Write: -(i+1) for cells and
                ' i+1 for nodes.
                Dim familyNumber = numberSign * (i + 1)
                Dim familyGroups_ = familyGroups(i)
                Dim familyName = "FAM_" & familyNumber
                For Each gr In familyGroups_
                    familyName = familyName & "_" & GroupNames(gr)
                Next
                ' The "FAM_" plus number prefix is never longer than 64 characters, so names
                ' stay distinct after truncation.
                If familyName.Length > MED_NAME_SIZE Then
                    familyName = familyName.Substring(0, MED_NAME_SIZE)
                End If

                Dim famId = CreateGroup(kindGroup, familyName)
                Try
                    ' Yes, store the sign on the family number.
                    Call WriteIntAttribute(famId, "NUM", familyNumber)
                    Dim groId = CreateGroup(famId, "GRO")
                    Try
                        Call WriteIntAttribute(groId, "NBR", familyGroups_.Length)
                        Dim familyGroupNames As New List(Of String)
                        For Each gr In familyGroups_
                            familyGroupNames.Add(GroupNames(gr))
                        Next
                        Call WriteNameDataset(groId, "NOM", familyGroupNames, MED_LNAME_SIZE)
                    Finally
                        Call HDF.PInvoke.H5G.close(groId)
                    End Try
                Finally
                    Call HDF.PInvoke.H5G.close(famId)
                End Try
            Next
        Finally
            Call HDF.PInvoke.H5G.close(kindGroup)
        End Try
    End Sub

#End Region

#Region "HDF Utility Functions"

    ''' <summary>
    ''' HDF5 returns a negative value on failure. This overload takes Long identifiers.
    ''' </summary>
    Private Shared Function Check(result As Long, action As String) As Long
        If result < 0 Then
            Throw New IO.IOException("HDF5 error writing MED file: Could not " & action & ".")
        End If
        Return result
    End Function

    ''' <summary>
    ''' This overload takes Integer status codes.
    ''' </summary>
    Private Shared Function Check(result As Integer, action As String) As Integer
        If result < 0 Then
            Throw New IO.IOException("HDF5 error writing MED file: Could not " & action & ".")
        End If
        Return result
    End Function

    Private Shared Function CreateGroup(parent As Long, name As String) As Long
        Return Check(HDF.PInvoke.H5G.create(parent, name, 0, 0, 0), "create group " & name)
    End Function

    ''' <summary>
    ''' Creates a group in such a way that iterating over it will happen in the order that members were created.
    ''' </summary>
    Private Shared Function CreateOrderedGroup(parent As Long, name As String) As Long
        Dim gcpl = Check(HDF.PInvoke.H5P.create(HDF.PInvoke.H5P.GROUP_CREATE), "create group property list")
        Try
            ' Creation order is both tracked and indexed so members can be iterated in the
            ' order they were written.
            Call Check(HDF.PInvoke.H5P.set_link_creation_order(gcpl, HDF.PInvoke.H5P.CRT_ORDER_TRACKED Or HDF.PInvoke.H5P.CRT_ORDER_INDEXED), "set link creation order")
            ' Passing 0 and 0 makes the group use dense link storage from its first member.
            Call Check(HDF.PInvoke.H5P.set_link_phase_change(gcpl, 0, 0), "set link phase change")
            Return Check(HDF.PInvoke.H5G.create(parent, name, 0, gcpl, 0), "create group " & name)
        Finally
            Call HDF.PInvoke.H5P.close(gcpl)
        End Try
    End Function

    Private Shared Sub WriteIntAttribute(location As Long, name As String, value As Integer)
        Call WriteScalarAttribute(location, name, HDF.PInvoke.H5T.NATIVE_INT, New Integer() {value})
    End Sub

    Private Shared Sub WriteDoubleAttribute(location As Long, name As String, value As Double)
        Call WriteScalarAttribute(location, name, HDF.PInvoke.H5T.NATIVE_DOUBLE, New Double() {value})
    End Sub

    Private Shared Sub WriteScalarAttribute(location As Long, name As String, dataType As Long, value As Array)
        Dim dataSpace = Check(HDF.PInvoke.H5S.create(HDF.PInvoke.H5S.class_t.SCALAR), "create dataspace")
        Dim attribute As Long = -1
        ' The array is pinned so that the native write reads from an address the garbage
        ' collector can't move.
        Dim pinned = Runtime.InteropServices.GCHandle.Alloc(value, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            attribute = Check(HDF.PInvoke.H5A.create(location, name, dataType, dataSpace, 0, 0), "create attribute " & name)
            Call Check(HDF.PInvoke.H5A.write(attribute, dataType, pinned.AddrOfPinnedObject()), "write attribute " & name)
        Finally
            pinned.Free()
            If attribute >= 0 Then Call HDF.PInvoke.H5A.close(attribute)
            Call HDF.PInvoke.H5S.close(dataSpace)
        End Try
    End Sub

    Private Shared Sub WriteStringAttribute(location As Long, name As String, value As String, maxLength As Integer)
        ' Truncation happens before the terminator is appended.
        If value.Length > maxLength Then value = value.Substring(0, maxLength)

        ' The terminator is counted in the string size, so a value cut to maxLength is stored
        ' in maxLength + 1 bytes. For example, "m" becomes 2 bytes.
        Dim bytes = System.Text.Encoding.ASCII.GetBytes((value) & vbNullChar)
        Dim stringType As Long = Check(HDF.PInvoke.H5T.copy(HDF.PInvoke.H5T.C_S1), "create string type")
        Dim dataSpace As Long = -1
        Dim attribute As Long = -1
        Dim pinned = Runtime.InteropServices.GCHandle.Alloc(bytes, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            Call Check(HDF.PInvoke.H5T.set_size(stringType, New IntPtr(bytes.Length)), "set string size")
            dataSpace = Check(HDF.PInvoke.H5S.create(HDF.PInvoke.H5S.class_t.SCALAR), "create dataspace")
            attribute = Check(HDF.PInvoke.H5A.create(location, name, stringType, dataSpace, 0, 0), "create attribute " & name)
            Call Check(HDF.PInvoke.H5A.write(attribute, stringType, pinned.AddrOfPinnedObject()), "write attribute " & name)
        Finally
            pinned.Free()
            If attribute >= 0 Then Call HDF.PInvoke.H5A.close(attribute)
            If dataSpace >= 0 Then Call HDF.PInvoke.H5S.close(dataSpace)
            Call HDF.PInvoke.H5T.close(stringType)
        End Try
    End Sub

    Private Shared Sub WriteDataset(location As Long, name As String, values As Integer(), numEntities As Integer)
        Call WriteDatasetRaw(location, name, HDF.PInvoke.H5T.NATIVE_INT, values, values.Length, numEntities)
    End Sub

    Private Shared Sub WriteDataset(location As Long, name As String, values As Double(), numEntities As Integer)
        Call WriteDatasetRaw(location, name, HDF.PInvoke.H5T.NATIVE_DOUBLE, values, values.Length, numEntities)
    End Sub

    Private Shared Sub WriteNameDataset(location As Long, name As String, names As List(Of String), nameLength As Integer)
        ' Convert and pad the names into a byte array.
        Dim values = New Byte(names.Count * nameLength - 1) {}
        For i = 0 To names.Count - 1
            Dim padded = CleanFixedString(names(i), nameLength).PadRight(nameLength, " "c)
            ' CleanFixedString leaves only characters 32 to 126, so each char is exactly one
            ' ASCII byte. The padded string is therefore exactly nameLength bytes and fills
            ' its slot.
            System.Text.Encoding.ASCII.GetBytes(padded, 0, nameLength, values, i * nameLength)
        Next

        ' Create a known-length string type of the correct length.
        Dim nameType = Check(HDF.PInvoke.H5T.array_create(HDF.PInvoke.H5T.NATIVE_SCHAR, 1, New ULong() {CULng(nameLength)}), "create name type")
        Try

            ' Write the array of names into a single-dimension dataset in which each entry is a string is the correct length.
            Call WriteDatasetRaw(location, name, nameType, values, names.Count, names.Count)
        Finally
            Call HDF.PInvoke.H5T.close(nameType)
        End Try

    End Sub

    Private Shared Sub WriteDatasetRaw(location As Long, name As String, dataType As Long, values As Array, length As Integer, numEntities As Integer)
        Dim dataSpace As Long
        ' An empty array gets a NULL dataspace and the write below is skipped. NBR is still
        ' written, with the value 0.
        If length = 0 Then
            ' A zero-length dataset must have no actual size.
            dataSpace = Check(HDF.PInvoke.H5S.create(HDF.PInvoke.H5S.class_t.NULL), "create dataspace")
        Else
            ' One-dimensional dataspace of known length.
            Dim dims = New ULong() {CULng(length)}
            dataSpace = Check(HDF.PInvoke.H5S.create_simple(1, dims, dims), "create dataspace")
        End If
        Dim dataSet As Long = -1
        Dim pinned = Runtime.InteropServices.GCHandle.Alloc(values, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            dataSet = Check(HDF.PInvoke.H5D.create(location, name, dataType, dataSpace, 0, 0, 0), "create dataset " & name)
            If length > 0 Then
                Call Check(HDF.PInvoke.H5D.write(dataSet, dataType, 0, 0, 0, pinned.AddrOfPinnedObject()), "write dataset " & name)
            End If
            ' NBR holds the entity count, not the array length. For COO it is nodeCount while
            ' the array holds _spaceDimension * nodeCount values, and for NOD it is cellCount
            ' while the array holds cellCount * nodes-per-cell.
            Call WriteIntAttribute(dataSet, "NBR", numEntities)
            Call WriteIntAttribute(dataSet, "CGT", 1)
        Finally
            pinned.Free()
            If dataSet >= 0 Then Call HDF.PInvoke.H5D.close(dataSet)
            Call HDF.PInvoke.H5S.close(dataSpace)
        End Try
    End Sub

#End Region

End Class
