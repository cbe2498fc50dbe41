''' <summary>
''' Holds the placement data for one element: an orientation mode with optional U and V vectors and
''' an angle, per-node and local offsets, per-node shell normals, and a bitmask of released beam end
''' freedoms. SetOrientation and the two error setters are the only writers of the orientation
''' fields, and setting an error flag to True clears the data it guards. ShellDefiningVector reads
''' the orientation mode to pick either the stored U vector or one derived from node coordinates.
''' </summary>
Friend Class ElementPose
    Private _Way As OrientationType = OrientationType.DefaultWay
    Private _U As VectorDouble
    Private _V As VectorDouble
    Private _Angle As Double
    Private _OrientationError As Boolean = False
    Public ReadOnly Property Way As OrientationType
        Get
            Return _Way
        End Get
    End Property
    Public ReadOnly Property U As VectorDouble
        Get
            Return _U
        End Get
    End Property
    Public ReadOnly Property V As VectorDouble
        Get
            Return _V
        End Get
    End Property
    Public ReadOnly Property Angle As Double
        Get
            Return _Angle
        End Get
    End Property
    ''' <summary>
    ''' In the default mode the supplied u, v and angle are ignored, so U and V read back as Nothing
    ''' and Angle as 0.
    ''' </summary>
    Public Sub SetOrientation(way As OrientationType, u As VectorDouble, v As VectorDouble, angle As Double)
        _Way = way
        If way = OrientationType.DefaultWay Then
            _U = Nothing
            _V = Nothing
            _Angle = Nothing
        Else
            _U = u
            _V = v
            _Angle = angle
        End If
    End Sub

    Private _OffsetXYZ As VectorDouble() = Nothing
    ''' <summary>
    ''' The backing array is created on the first write with indices 0 to 3; before any write every
    ''' index reads Nothing, and afterwards an index above 3 throws.
    ''' </summary>
    Default Public Property OffsetXYZ(localNode As Integer) As VectorDouble
        Get
            If (_OffsetXYZ Is Nothing) Then
                Return Nothing
            Else
                Return _OffsetXYZ(localNode)
            End If
        End Get
        Set(value As VectorDouble)
            If (_OffsetXYZ Is Nothing) Then
                ReDim _OffsetXYZ(3)
            End If
            _OffsetXYZ(localNode) = value
        End Set
    End Property
    Private _OffsetUVW As VectorDouble
    Public Property OffsetUVW As VectorDouble
        Get
            Return _OffsetUVW
        End Get
        Set(value As VectorDouble)
            _OffsetUVW = value
        End Set
    End Property

    Private _OffsetError As Boolean = False

    ''' <summary>
    ''' Twelve bits, six per beam end, combined with Or; None means no freedom is released.
    ''' </summary>
    Private BeamReleases As BeamLocalDofs = BeamLocalDofs.None
    <Flags()>
    Public Enum BeamLocalDofs
        None = 0
        Node1TU = 1
        Node1TV = 2
        Node1TW = 4
        Node1RU = 8
        Node1RV = 16
        Node1RW = 32
        ''' <summary>
        ''' The end 2 flags are the end 1 flags shifted left by 6 bits, and DofReleaseOnly depends
        ''' on this layout.
        ''' </summary>
        Node2TU = 64
        Node2TV = 128
        Node2TW = 256
        Node2RU = 512
        Node2RV = 1024
        Node2RW = 2048
    End Enum
    <Flags()>
    Public Enum BeamLocalDofsOneEnd
        None = 0
        TU = 1
        TV = 2
        TW = 4
        RU = 8
        RV = 16
        RW = 32
    End Enum
    Public ReadOnly Property ReleasedDofs As BeamLocalDofs
        Get
            Return BeamReleases
        End Get
    End Property
    ''' <summary>
    ''' Reading with a combined mask is True only if all its bits are set, and reading None asks
    ''' whether nothing is released; writing sets or clears just the bits in dof.
    ''' </summary>
    Public Property DofRelease(dof As BeamLocalDofs) As Boolean
        Get
            If dof = BeamLocalDofs.None Then
                Return BeamReleases = BeamLocalDofs.None
            End If
            Return BeamReleases.HasFlag(dof)
        End Get
        Set(value As Boolean)
            If value Then
                BeamReleases = BeamReleases Or dof
            Else
                BeamReleases = BeamReleases And Not dof
            End If
        End Set
    End Property
    ''' <summary>
    ''' True only when the releases at that end match dofs exactly, ignoring the other end; for
    ''' example, endId 2 with TU Or RW (1+32) shifts to 64+2048, so a further release at end 2 makes
    ''' it False.
    ''' </summary>
    Public ReadOnly Property DofReleaseOnly(endId As Integer, dofs As BeamLocalDofsOneEnd) As Boolean
        Get
            Dim released As BeamLocalDofs
            Dim asArray As BeamLocalDofs
            Select Case endId
                Case 1
                    released = BeamReleases And (BeamLocalDofs.Node1RU Or BeamLocalDofs.Node1RV Or BeamLocalDofs.Node1RW Or BeamLocalDofs.Node1TU Or BeamLocalDofs.Node1TV Or BeamLocalDofs.Node1TW)
                    asArray = CType(dofs, BeamLocalDofs)
                Case 2
                    released = BeamReleases And (BeamLocalDofs.Node2RU Or BeamLocalDofs.Node2RV Or BeamLocalDofs.Node2RW Or BeamLocalDofs.Node2TU Or BeamLocalDofs.Node2TV Or BeamLocalDofs.Node2TW)
                    asArray = CType(CInt(dofs) << 6, BeamLocalDofs)
            End Select
            Return released = asArray
        End Get
    End Property

    Public Property OrientationError As Boolean
        Get
            Return _OrientationError
        End Get
        Set(value As Boolean)
            _OrientationError = value
            ' Clearing the orientation returns the element to the default mode, as SetOrientation
            ' does for DefaultWay.
            If value Then
                _Way = OrientationType.DefaultWay
                _U = Nothing
                _V = Nothing
                _Angle = Nothing
            End If
        End Set
    End Property
    Public Property OffsetError As Boolean
        Get
            Return _OffsetError
        End Get
        Set(value As Boolean)
            _OffsetError = value
            ' Both offset forms are dropped, so OffsetXYZ reads Nothing for every node again.
            If value Then
                _OffsetXYZ = Nothing
                _OffsetUVW = Nothing
            End If
        End Set
    End Property

    Public Function ShellDefiningVector(coordinates() As VectorDouble, shape As ShapeType) As VectorDouble
        Dim result As VectorDouble
        Select Case Way
            Case OrientationType.DefaultWay
                ' Default mode gives the unit vector from the node at QuadraticNode position 1 to
                ' the one at position 2; coordinates must hold those indices.
                result = coordinates(ElementWrapper.QuadraticNode(shape, 2)).Minus(coordinates(ElementWrapper.QuadraticNode(shape, 1))).Normalized()
            Case OrientationType.VectorU
                ' For any other Way value the result stays Nothing.
                result = U
        End Select
        Return result
    End Function
    Private _ShellNodeNormals As VectorDouble() = Nothing
    Public Property ShellNormal(localNode As Integer) As VectorDouble
        Get
            If (_ShellNodeNormals Is Nothing) Then
                Return Nothing
            Else
                Return _ShellNodeNormals(localNode)
            End If
        End Get
        Set(value As VectorDouble)
            If (_ShellNodeNormals Is Nothing) Then
                ' Nine slots, indices 0 to 8, are allocated on the first write.
                ReDim _ShellNodeNormals(8)
            End If
            _ShellNodeNormals(localNode) = value
        End Set
    End Property
End Class
