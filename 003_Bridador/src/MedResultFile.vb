Imports System.IO
Imports System.Text
Imports HDF.PInvoke

''' <summary>
''' Reads nodal and element results from a MED (Model Engineering Data) file.
''' </summary>
Friend NotInheritable Class MedResultFile
    'MED_NAME_SIZE is defined in med.h. See
    'http://www.code-aster.org/outils/med/html/med__dataitf_8h_source.html
    Private Const MED_NAME_SIZE As Integer = 64

    'MED_SNAME_SIZE is defined in med.h
    Private Const MED_SNAME_SIZE As Integer = 16

    'All nodal degrees of freedom are in one group in the file, and identifiable with this name.
    'Source: MED spec: "The group "NOE" is a special one: it contains all the nodes of the mesh. It can be used to refer to all the mesh nodes."
    Private Const NodeEntityGroup As String = "NOE"
    Private Const NoProfile As String = "MED_NO_PROFILE_INTERNAL"

    'Private constructor prevents this class from being created.
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens a MED file and reads all frames for the named nodal field.
    ''' </summary>
    Public Shared Function ReadNodalField(ByVal fileName As String, ByVal fieldName As String) As List(Of NodalStep)
        ' Returns steps sorted by StepNumber, or an empty list when the file has no /CHA group or
        ' no group for this field.
        Dim steps As New List(Of NodalStep)
        H5.open()

        'Enter HDF world. From page 35 onwards, most HDF functions and the constants they use
        'are in the HDF library.

        Dim plate As Long = Check(H5F.open(fileName, H5F.ACC_RDONLY, H5P.DEFAULT), "open file " + fileName)  'returns int64 ID.
        ' Try/Finally closes the file on every exit, including the early return and any
        ' IOException thrown below.
        Try
            Dim fieldGroupPath As String = "/CHA/" + fieldName
            ' Both levels are tested. A zero or negative answer from H5L.exists counts as absent,
            ' so a missing field gives an empty list, not an exception.
            If Not LinkExists(plate, "/CHA") OrElse Not LinkExists(plate, fieldGroupPath) Then
                Return steps            'File contains no nodal results
            End If
            'Open group /CHA/<field>/ in current file
            Dim locationGroup As Long = Check(H5G.open(plate, fieldGroupPath), "open field " + fieldName)
            Try
                ' Read once per field and used to check and lay out every values dataset below.
                Dim componentCount As Integer = ReadIntAttribute(locationGroup, "NCO")   'eg 3 for 3D
                'Get names of components.
                Dim componentNames As String() = SplitFixedNames(ReadStringAttribute(locationGroup, "NOM"), MED_SNAME_SIZE, componentCount)
                'Iterate groups whose name is the number of the time step.
                For Each stepIndex As String In ChildNames(locationGroup)
                    Dim stepGroup As Long = Check(H5G.open(locationGroup, stepIndex), "open step " + stepIndex)
                    Try
                        If Not LinkExists(stepGroup, NodeEntityGroup) Then
                            Continue For 'No nodes have results in this step
                        End If
                        Dim stepNumber As Integer = ReadIntAttribute(stepGroup, "NDT")
                        Dim stepTime As Double = ReadDoubleAttribute(stepGroup, "PDT")

                        Dim valueGroup As Long = Check(H5G.open(stepGroup, NodeEntityGroup), "open nodal values of step " + stepIndex)
                        Try
                            For Each profile As String In ChildNames(valueGroup)
                                ' Values are stored component-major: all nodes of component 0,
                                ' then all nodes of component 1, and so on. NodalStep.Value relies
                                ' on this order.
                                Dim allValues As Double() = ReadDoubleDataset(valueGroup, profile + "/CO")
                                'If the dataset length isn't a multiple of the number of components,
                                'we don't know how to assign the values to nodes and components, so abort.
                                If componentCount <= 0 OrElse allValues.Length Mod componentCount <> 0 Then
                                    ' A count of zero or less also ends here, which keeps the
                                    ' division below from dividing by zero.
                                    Throw New IOException("MED field " + fieldName + " has " + allValues.Length.ToString + " values, which isn't a multiple of its " + componentCount.ToString + " components.")
                                End If
                                'Work out the number of nodes.
                                Dim nodeCount As Integer = allValues.Length \ componentCount
                                'Get the node numbers specifying the subset of nodes that have results.
                                Dim nodePositions As Integer()
                                If profile = NoProfile Then
                                    ' With no profile, every node from 1 to nodeCount has a value,
                                    ' numbered from one. For example, 4 nodes give {1, 2, 3, 4}.
                                    nodePositions = Enumerable.ToArray(Enumerable.Range(1, nodeCount))
                                Else
                                    'Open group /PROFILS/123/ and read the node numbers array from it
                                    nodePositions = ReadIntDataset(plate, "/PROFILS/" + profile + "/PFL")
                                    ' Profiles are read from the file root, not from the field
                                    ' group. The profile length must equal the node count derived
                                    ' from the values, or positions and values would not line up.
                                    If nodePositions.Length <> nodeCount Then
                                        Throw New IOException("MED profile " + profile + " has " + nodePositions.Length.ToString + " nodes but field " + fieldName + " has values for " + nodeCount.ToString + ".")
                                    End If
                                End If
                                ' One entry is added per profile, so a single time step can add
                                ' several entries with the same StepNumber.
                                steps.Add(New NodalStep(stepNumber, stepTime, nodePositions, componentNames, allValues))
                            Next
                        Finally
                            H5G.close(valueGroup)
                        End Try
                    Finally
                        H5G.close(stepGroup)
                    End Try
                Next
            Finally
                H5G.close(locationGroup)
            End Try
        Finally
            H5F.close(plate)
        End Try
        ' List.Sort is not stable, so entries sharing a StepNumber can end up in any order.
        steps.Sort(Function(a, b) a.StepNumber.CompareTo(b.StepNumber))
        Return steps
    End Function

    ''' <summary>
    ''' Opens a MED file and reads all frames for the named element-node field.
    ''' Compared to nodal fields, there may be more than one number of points per
    ''' element, and one element group for each.
    ''' </summary>
    Public Shared Function ReadElementNodeField(ByVal fileName As String, ByVal fieldName As String, ByVal geometryName As String) As List(Of ElementNodeStep)
        Dim steps As New List(Of ElementNodeStep)
        H5.open()

        'Enter HDF world. From page 35 onwards, most HDF functions and the constants they use
        'are in the HDF library.

        Dim plate As Long = Check(H5F.open(fileName, H5F.ACC_RDONLY, H5P.DEFAULT), "open file " + fileName)  'returns int64 ID.
        Try
            Dim fieldGroupPath As String = "/CHA/" + fieldName
            If Not LinkExists(plate, "/CHA") OrElse Not LinkExists(plate, fieldGroupPath) Then
                Return steps            'File contains no results on this element type
            End If
            'Open group /CHA/<field>/ in current file
            Dim locationGroup As Long = Check(H5G.open(plate, fieldGroupPath), "open field " + fieldName)
            Try
                Dim componentCount As Integer = ReadIntAttribute(locationGroup, "NCO")   'eg 3 for 3D
                'Get names of components.
                Dim componentNames As String() = SplitFixedNames(ReadStringAttribute(locationGroup, "NOM"), MED_SNAME_SIZE, componentCount)
                'Iterate groups whose name is the number of the time step.
                For Each stepIndex As String In ChildNames(locationGroup)
                    Dim stepGroup As Long = Check(H5G.open(locationGroup, stepIndex), "open step " + stepIndex)
                    Try
                        'Element types and cell profiles have "names" that aren't identifiers, so we
                        'find the one that ends with the geometry name, and ignore others.
                        Dim entityName As String = ChildNames(stepGroup).Find(Function(name) name.EndsWith("." + geometryName, StringComparison.Ordinal))
                        ' Only the first child whose name ends in "." plus geometryName is used.
                        ' The match is ordinal, so it is case-sensitive.
                        If entityName Is Nothing Then
                            Continue For 'Nothing on this geometry group has results in this step
                        End If
                        ' NDT and PDT are read only after a matching entity is found, so steps
                        ' without this geometry are skipped before any attribute read.
                        Dim stepNumber As Integer = ReadIntAttribute(stepGroup, "NDT")
                        Dim stepTime As Double = ReadDoubleAttribute(stepGroup, "PDT")

                        Dim valueGroup As Long = Check(H5G.open(stepGroup, entityName), "open " + entityName + " values of step " + stepIndex)
                        Try
                            For Each profile As String In ChildNames(valueGroup)
                                Dim profileGroup As Long = Check(H5G.open(valueGroup, profile), "open profile " + profile + " of step " + stepIndex)
                                Try
                                    Dim allValues As Double() = ReadDoubleDataset(profileGroup, "CO")

                                    Dim cellPositions As Integer()
                                    If profile = NoProfile Then
                                        ' Without a profile, NBR is the only source of the cell
                                        ' count. Without it, values cannot be mapped to cells.
                                        If Not AttributeExists(profileGroup, "NBR") Then
                                            Throw New IOException("MED field " + fieldName + " doesn't say how many cells have values.")
                                        End If
                                        cellPositions = Enumerable.ToArray(Enumerable.Range(1, ReadIntAttribute(profileGroup, "NBR")))
                                    Else
                                        cellPositions = ReadIntDataset(plate, "/PROFILS/" + profile + "/PFL")
                                    End If
                                    'Get the number of cells. Probably equal to allValues.Length \ componentCount unless something went wrong.
                                    Dim cellCount As Integer = cellPositions.Length

                                    'Test files produced by Code_Aster 7.4 from a first order tetrahedron model
                                    'are missing the number of nodes per cell.
                                    'One workaround would be if NativeValues.Length = componentCount * nGA * cellCount then calculate it.
                                    Dim pointsPerCell As Integer
                                    ' NGA is preferred. Otherwise the value is derived: 120
                                    ' values, 3 components and 10 cells give 4 points per cell. If
                                    ' either count is zero, pointsPerCell stays 0 and the check
                                    ' below throws.
                                    If AttributeExists(profileGroup, "NGA") Then
                                        pointsPerCell = ReadIntAttribute(profileGroup, "NGA")
                                    ElseIf cellCount > 0 AndAlso componentCount > 0 Then
                                        pointsPerCell = allValues.Length \ (componentCount * cellCount)
                                    End If
                                    'This check doesn't detect the problem if the number of components isn't 3, e.g. most ASCII MED files store
                                    'fewer components than they should in a mesh of 3D elements.
                                    If componentCount <= 0 OrElse pointsPerCell <= 0 OrElse allValues.Length <> componentCount * cellCount * pointsPerCell Then
                                        ' This also catches a remainder lost by the integer
                                        ' division above: 121 values would give 4 points, but 3 *
                                        ' 10 * 4 = 120, not 121.
                                        Throw New IOException("MED field " + fieldName + " has " + allValues.Length.ToString + " values on " + geometryName + " cells, which doesn't match its " + componentCount.ToString + " components on " + cellCount.ToString + " cells with " + pointsPerCell.ToString + " points each.")
                                    End If
                                    ' Values are laid out as ((component * cellCount + cell) *
                                    ' pointsPerCell + point), which ElementNodeStep.Value relies
                                    ' on.
                                    steps.Add(New ElementNodeStep(stepNumber, stepTime, cellPositions, pointsPerCell, componentNames, allValues))
                                Finally
                                    H5G.close(profileGroup)
                                End Try
                            Next
                        Finally
                            H5G.close(valueGroup)
                        End Try
                    Finally
                        H5G.close(stepGroup)
                    End Try
                Next
            Finally
                H5G.close(locationGroup)
            End Try
        Finally
            H5F.close(plate)
        End Try
        ' As for nodal fields, the sort is not stable for equal StepNumbers.
        steps.Sort(Function(a, b) a.StepNumber.CompareTo(b.StepNumber))
        Return steps
    End Function

    ''' <summary>
    ''' HDF5 returns a negative ID on failure. This turns that into an IOException naming the
    ''' action, and passes valid IDs through.
    ''' </summary>
    Private Shared Function Check(ByVal result As Long, ByVal action As String) As Long
        If result < 0 Then
            Throw New IOException("HDF5 error reading MED file: Could not " + action + ".")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Overload for integer status codes, where negative also means failure.
    ''' </summary>
    Private Shared Function Check(ByVal result As Integer, ByVal action As String) As Integer
        If result < 0 Then
            Throw New IOException("HDF5 error reading MED file: Could not " + action + ".")
        End If
        Return result
    End Function

    Private Shared Function LinkExists(ByVal location As Long, ByVal path As String) As Boolean
        ' Positive means the link exists, zero means it does not, and negative means an error,
        ' which is treated as absent.
        Return H5L.exists(location, path) > 0
    End Function

    Private Shared Function AttributeExists(ByVal location As Long, ByVal name As String) As Boolean
        ' Same three-way result as LinkExists, applied to attributes.
        Return H5A.exists(location, name) > 0
    End Function

    'Page 33 "Dans les deux cas, les groupes vont d'abord contenir les indexes de pas de temps"
    'Page 34 Utilisation du type GROUPE HDF5, de nature coquille [clam shell], conforme a cette recommandation HDF"
    'Page 34 "The number of the step is in the object's name itself, but it is not added as an attribute, unlike the other groups below."
    'Page 35 "Chaque pas de temps (sous-groupes indexes par un nom egal a l'indice du pas de temps)."
    'Page 35 "Each time step (sub-group indexed by a name, which is equal to the number of the time-step) is represented by a HDF5 group. Each time step (sub-group indexed by a name equal to the index of time) is represented by a HDF5 group."
    'Page 37 "Structure de la donnee"
    'Page 38 All groups are represented by a ‘HDF5 Group’ , conforming to this recommendation.
    'Page 39 See section 11.2 for the exact type of groups /CHA/COORDONNEE, /CHA/COORDONNEE/<digit> and /PROFILS/<PROFIL_NAME>."
    Private Shared Function ChildNames(ByVal group As Long) As List(Of String)
        Dim groupInfo As New H5G.info_t
        Check(H5G.get_info(group, groupInfo), "get group info")
        'Qu'un nombre de pas de temps est stocke comme sous-groupe direct de /CHAM/CHAMP/, avec un nom (un entier pour MED 2.1)
        Dim names As New List(Of String)
        ' nlinks is unsigned, so nlinks - 1 on an empty group would wrap to the largest ULong. The
        ' early return prevents that.
        If groupInfo.nlinks = 0 Then Return names

        For i1 As ULong = 0 To groupInfo.nlinks - 1
            ' The size passed is this capacity, including the NUL. Longer names come back cut to
            ' 128 characters.
            Dim entity_name As New StringBuilder(129)   'Maximum size of path name plus terminating NUL
            ' Links are listed by name in increasing order, so step groups arrive in text order
            ' ("10" before "2"). The final sort by NDT restores numeric order.
            Check(H5L.get_name_by_idx(group, ".", H5.index_t.NAME, H5.iter_order_t.INC, i1, entity_name, New IntPtr(entity_name.Capacity)).ToInt64, "get link name")
            names.Add(entity_name.ToString())
        Next
        Return names
    End Function

    ''' <summary>Reads an int attribute of any object (group, dataset etc.) in
    ''' an HDF5 file.</summary>
    Private Shared Function ReadIntAttribute(ByVal location As Long, ByVal name As String) As Integer
        ' A one-element array is used because ReadAttribute pins an Array. Only scalar attributes
        ' fit this buffer.
        Dim buffer(0 To 0) As Integer
        ReadAttribute(location, name, H5T.NATIVE_INT, buffer)
        Return buffer(0)
    End Function

    ''' <summary>Reads a double attribute of any object (group, dataset etc.) in
    ''' an HDF5 file.</summary>
    Private Shared Function ReadDoubleAttribute(ByVal location As Long, ByVal name As String) As Double
        Dim buffer(0 To 0) As Double
        ReadAttribute(location, name, H5T.NATIVE_DOUBLE, buffer)
        Return buffer(0)
    End Function

    ''' <summary>Reads a scalar attribute of any object (group, dataset etc.) in
    ''' an HDF5 file.</summary>
    Private Shared Sub ReadAttribute(ByVal location As Long, ByVal name As String, ByVal memoryType As Long, ByVal value As Array)
        'Open an attribute. Page 18.
        Dim att As Long = Check(H5A.open(location, name), "open attribute " + name)
        ' Pinned so the garbage collector cannot move the buffer while native code writes into it.
        Dim valueHandle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(value, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            Check(H5A.read(att, memoryType, valueHandle.AddrOfPinnedObject), "read attribute " + name)
        Finally
            'Free the buffer and close the attribute. Page 18.
            valueHandle.Free()
            H5A.close(att)
        End Try
    End Sub

    ''' <summary>Reads a string attribute of any object (group, dataset etc.) in
    ''' an HDF5 file. MED uses this to store component and time step names,
    ''' and spacings.</summary>
    Private Shared Function ReadStringAttribute(ByVal location As Long, ByVal name As String) As String
        'Open a string attribute, whose type may be either fixed or dynamic
        'length. Only fixed length attributes are implemented. Page 18.
        Dim att As Long = Check(H5A.open(location, name), "open attribute " + name)
        ' -1 marks a type ID that was never obtained, so the Finally block closes only a real one.
        Dim memoryType As Long = -1
        Try
            'Get attribute's type of data elements.
            memoryType = Check(H5A.get_type(att), "get type of attribute " + name)

            'Allocate a buffer of the string's size and read the string to it.
            Dim buffer(0 To System.Math.Max(H5T.get_size(memoryType).ToInt32(), 1) - 1) As Byte
            Dim handle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(buffer, Runtime.InteropServices.GCHandleType.Pinned)
            Try
                ' Reading with the attribute's own type copies the raw fixed-length bytes without
                ' conversion.
                Check(H5A.read(att, memoryType, handle.AddrOfPinnedObject), "read attribute " + name)
            Finally
                handle.Free()
            End Try

            'Convert to a string, remove any trailing nulls.
            Dim rString As String = Encoding.ASCII.GetString(buffer)
            ' Text from the first NUL onward is dropped. Trailing spaces are kept here and trimmed
            ' later by SplitFixedNames.
            Dim nullIndex As Integer = rString.IndexOf(ControlChars.NullChar)
            If nullIndex >= 0 Then
                rString = rString.Substring(0, nullIndex)
            End If
            Return rString
        Finally
            If memoryType >= 0 Then
                H5T.close(memoryType)
            End If
            H5A.close(att)
        End Try
    End Function

    ''' <summary>
    ''' Splits a MED string of fixed-width names with no spaces separating
    ''' the items (as aligned columns would) into an array of names with
    ''' trailing spaces removed.
    ''' </summary>
    Private Shared Function SplitFixedNames(ByVal text As String, ByVal width As Integer, ByVal count As Integer) As String()
        ' Always returns exactly count names. Slots past the end of the text become "". For
        ' example, width 16, count 3 and 40 characters: the third name is characters 32 to 39,
        ' trimmed.
        Dim names As String() = New String(count - 1) {}
        For i As Integer = 0 To count - 1
            Dim start As Integer = i * width
            If start >= text.Length Then
                names(i) = ""
            Else
                names(i) = text.Substring(start, System.Math.Min(width, text.Length - start)).Trim
            End If
        Next
        Return names
    End Function

    ''' <summary>Reads a dataset, specified by location and path, to an array of double.</summary>
    Private Shared Function ReadDoubleDataset(ByVal location As Long, ByVal path As String) As Double()
        ' makeArray receives the number of values in the dataset.
        Return DirectCast(ReadDataset(location, path, H5T.NATIVE_DOUBLE, Function(n) New Double(n - 1) {}), Double())
    End Function

    ''' <summary>Reads a dataset, specified by location and path, to an array of integer.</summary>
    Private Shared Function ReadIntDataset(ByVal location As Long, ByVal path As String) As Integer()
        Return DirectCast(ReadDataset(location, path, H5T.NATIVE_INT, Function(n) New Integer(n - 1) {}), Integer())
    End Function

    ''' <summary>Reads a dataset, specified by location and path, to an array created by makeArray(numel).</summary>
    Private Shared Function ReadDataset(ByVal location As Long, ByVal path As String, ByVal memoryType As Long, ByVal makeArray As Func(Of Integer, Array)) As Array
        'Open a dataset using its path name. Page 29.
        Dim data As Long = Check(H5D.open(location, path), "open dataset " + path)
        Dim dataSpace As Long = -1
        Try
            'Get its dataspace ID. Page 30.
            dataSpace = Check(H5D.get_space(data), "get dataspace of " + path)

            'Get number of values in its dataspace. Page 31.
            Dim nativeCount As Integer = CInt(H5S.get_simple_extent_npoints(dataSpace))

            'Allocate a buffer and fill it. Page 32.
            Dim values As Array = makeArray.Invoke(nativeCount)
            ' An empty dataset returns a zero-length array without pinning or reading. A dataset
            ' of more than Int32.MaxValue points makes CInt above throw OverflowException.
            If nativeCount > 0 Then
                Dim handle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(values, Runtime.InteropServices.GCHandleType.Pinned)
                Try
                    ' H5S.ALL reads the whole dataset, converted to memoryType.
                    Check(H5D.read(data, memoryType, H5S.ALL, H5S.ALL, H5P.DEFAULT, handle.AddrOfPinnedObject), "read dataset " + path)
                Finally
                    handle.Free()
                End Try
            End If
            Return values
        Finally
            'Close the dataspace (page 30), then close the dataset (page 29).
            If dataSpace >= 0 Then H5S.close(dataSpace)
            H5D.close(data)
        End Try
    End Function

    ''' <summary>
    ''' One time step of one profile. Value indices run over NodePositions, not over node numbers.
    ''' </summary>
    Public Class NodalStep
        Public ReadOnly StepNumber As Integer
        Public ReadOnly Time As Double
        Public ReadOnly NodePositions As Integer()
        Private ReadOnly ComponentNames As String()
        Private ReadOnly Values As Double()

        Friend Sub New(ByVal stepNumber As Integer, ByVal time As Double, ByVal nodePositions As Integer(), ByVal componentNames As String(), ByVal values As Double())
            Me.StepNumber = stepNumber
            Me.Time = time
            Me.NodePositions = nodePositions
            Me.ComponentNames = componentNames
            Me.Values = values
        End Sub

        ''' <summary>
        ''' Returns -1 when no component has exactly this name.
        ''' </summary>
        Public Function ComponentIndex(ByVal componentName As String) As Integer
            Return Array.IndexOf(ComponentNames, componentName)
        End Function

        ''' <summary>
        ''' nodeIndex is a zero-based position in NodePositions. With 4 nodes, component 1 of
        ''' position 2 is Values(1 * 4 + 2) = Values(6).
        ''' </summary>
        Public Function Value(ByVal componentIndex As Integer, ByVal nodeIndex As Integer) As Double
            Return Values(componentIndex * NodePositions.Length + nodeIndex)
        End Function
    End Class

    Public Class ElementNodeStep
        Public ReadOnly StepNumber As Integer
        Public ReadOnly Time As Double
        Public ReadOnly CellPositions As Integer()
        Public ReadOnly PointsPerCell As Integer
        Private ReadOnly ComponentNames As String()
        Private ReadOnly Values As Double()

        Friend Sub New(ByVal stepNumber As Integer, ByVal time As Double, ByVal cellPositions As Integer(), ByVal pointsPerCell As Integer, ByVal componentNames As String(), ByVal values As Double())
            Me.StepNumber = stepNumber
            Me.Time = time
            Me.CellPositions = cellPositions
            Me.PointsPerCell = pointsPerCell
            Me.ComponentNames = componentNames
            Me.Values = values
        End Sub

        '''<summary>Returns the (zero-based) index of the component in this field which has the given name.</summary>
        Public Function ComponentIndex(ByVal componentName As String) As Integer
            Return Array.IndexOf(ComponentNames, componentName)
        End Function

        ''' <summary>
        ''' With 10 cells and 4 points, component 1, cell 3, point 2 is Values((1 * 10 + 3) * 4 + 2)
        ''' = Values(54). cellIndex is a zero-based position in CellPositions.
        ''' </summary>
        Public Function Value(ByVal componentIndex As Integer, ByVal cellIndex As Integer, ByVal point As Integer) As Double
            Return Values((componentIndex * CellPositions.Length + cellIndex) * PointsPerCell + point)
        End Function
    End Class
End Class
