''' <summary>
''' Holds the settings of one element of a structural model. These cover its orientation (way,
''' vectors U and V, angle), node offsets, beam end releases kept as a 12-bit mask, and shell node
''' normals. SetOrientation and the error setters keep the state consistent: choosing the default
''' way, or flagging an orientation or offset error, wipes the stored vectors or offsets. All
''' release queries read one shared mask, where end 2 bits sit six places above end 1 bits.
''' ShellDefiningVector reads the orientation to choose a shell's reference direction.
''' </summary>
Friend Class ElementProperties

    Private _Way As OrientationType = OrientationType.DefaultWay
    Private _U As VectorDouble, _V As VectorDouble, _Angle As Double
    Private _OrientationError As Boolean = False

    ReadOnly Property Way As OrientationType
        Get
            Return _Way
        End Get
    End Property

    ReadOnly Property U As VectorDouble
        Get
            Return _U
        End Get
    End Property

    ReadOnly Property V As VectorDouble
        Get
            Return _V
        End Get
    End Property

    ReadOnly Property Angle As Double
        Get
            Return _Angle
        End Get
    End Property

    ''' <summary>
    ''' In DefaultWay the u, v and angle arguments are discarded, so no stale vectors stay stored
    ''' alongside the default orientation.
    ''' </summary>
    Sub SetOrientation(way As OrientationType, u As VectorDouble, v As VectorDouble, angle As Double)
        _Way = way
        If way = OrientationType.DefaultWay Then
            _U = Nothing
            _V = Nothing
            _Angle = 0
        Else
            _U = u
            _V = v
            _Angle = angle
        End If
    End Sub

    ''' <summary>
    ''' Upper bound 3 gives four slots, so local nodes 0 to 3 can hold an offset.
    ''' </summary>
    Private _OffsetXYZ(3) As VectorDouble
    Property OffsetXYZ(localNode As Object) As VectorDouble
        Get
            Return _OffsetXYZ(localNode)
        End Get
        Set(value As VectorDouble)
            _OffsetXYZ(localNode) = value
        End Set
    End Property

    Private _OffsetUVW As VectorDouble
    Property OffsetUVW As VectorDouble
        Get
            Return _OffsetUVW
        End Get
        Set(value As VectorDouble)
            _OffsetUVW = value
        End Set
    End Property

    <Flags()>
    Enum BeamLocalDofs
        None = 0
        Node1TU = 1 << 0
        Node1TV = 1 << 1
        Node1TW = 1 << 2
        Node1RU = 1 << 3
        Node1RV = 1 << 4
        Node1RW = 1 << 5
        Node2TU = 1 << 6
        Node2TV = 1 << 7
        Node2TW = 1 << 8
        Node2RU = 1 << 9
        Node2RV = 1 << 10
        Node2RW = 1 << 11
    End Enum

    Private BeamReleases As BeamLocalDofs = BeamLocalDofs.None

    ''' <summary>
    ''' None is handled apart because HasFlag(None) is always true; reading DofRelease(None) instead
    ''' asks whether nothing at all is released. Setting None changes nothing, since Or 0 and And
    ''' Not 0 leave the mask unchanged.
    ''' </summary>
    Property DofRelease(dof As BeamLocalDofs) As Boolean
        Get
            If dof = BeamLocalDofs.None Then
                Return BeamReleases = BeamLocalDofs.None
            Else
                ' With a combined dof, HasFlag is true only when every bit of it is set.
                Return BeamReleases.HasFlag(dof)
            End If
        End Get
        Set(value As Boolean)
            If value Then
                BeamReleases = BeamReleases Or dof
            Else
                BeamReleases = BeamReleases And Not dof
            End If
        End Set
    End Property

    <Flags()>
    Enum BeamLocalDofsOneEnd
        None = 0
        TU = 1 << 0
        TV = 1 << 1
        TW = 1 << 2
        RU = 1 << 3
        RV = 1 << 4
        RW = 1 << 5
    End Enum

    ''' <summary>
    ''' True only when the released DOFs of that end match dofs exactly, with none missing and none
    ''' extra. For example, if end 2 has RU and RW released and dofs is RU, then 512 is compared
    ''' with 512 Or 2048 and the result is False. Any endId other than 1 or 2 leaves both values at
    ''' None and returns True.
    ''' </summary>
    ReadOnly Property DofReleaseOnly(endId As Integer, dofs As BeamLocalDofsOneEnd) As Boolean
        Get
            Dim thisEndReleases As ElementProperties.BeamLocalDofs
            Dim dof As ElementProperties.BeamLocalDofs

            Select Case endId
                Case 1
                    thisEndReleases = ElementProperties.BeamLocalDofs.Node1TU Or ElementProperties.BeamLocalDofs.Node1TV Or ElementProperties.BeamLocalDofs.Node1TW Or
                                      ElementProperties.BeamLocalDofs.Node1RU Or ElementProperties.BeamLocalDofs.Node1RV Or ElementProperties.BeamLocalDofs.Node1RW
                    thisEndReleases = BeamReleases And thisEndReleases
                    dof = dofs
                Case 2
                    thisEndReleases = ElementProperties.BeamLocalDofs.Node2TU Or ElementProperties.BeamLocalDofs.Node2TV Or ElementProperties.BeamLocalDofs.Node2TW Or
                                      ElementProperties.BeamLocalDofs.Node2RU Or ElementProperties.BeamLocalDofs.Node2RV Or ElementProperties.BeamLocalDofs.Node2RW
                    thisEndReleases = BeamReleases And thisEndReleases
                    ' Shifting by 6 moves one-end bits onto the Node2 bits, so TV (2) becomes 128,
                    ' which is Node2TV.
                    dof = dofs << 6
            End Select

            Return thisEndReleases = dof
        End Get
    End Property

    ''' <summary>
    ''' Setting True resets the orientation to the default. Setting False clears only the flag and
    ''' restores nothing.
    ''' </summary>
    Property OrientationError As Boolean
        Get
            Return _OrientationError
        End Get
        Set(value As Boolean)
            _OrientationError = value
            If value Then
                _Way = OrientationType.DefaultWay
                _U = Nothing
                _V = Nothing
                _Angle = 0
            End If
        End Set
    End Property

    Private _OffsetError As Boolean = False
    Property OffsetError As Boolean
        Get
            Return _OffsetError
        End Get
        Set(value As Boolean)
            _OffsetError = value
            If value Then
                ' All four node offsets are cleared together with the UVW offset.
                Array.Clear(_OffsetXYZ, 0, _OffsetXYZ.Length)
                _OffsetUVW = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' In DefaultWay the direction runs from the node that QuadraticNode gives for 1 toward the one
    ''' it gives for 2, and is normalized. VectorU returns the stored U unchanged. Any other way
    ''' yields Nothing.
    ''' </summary>
    Function ShellDefiningVector(coordinates As VectorDouble(), shape As ShapeType) As VectorDouble

        Select Case Way
            Case OrientationType.DefaultWay
                Return coordinates(ElementWrapper.QuadraticNode(shape, 2)).Minus(coordinates(ElementWrapper.QuadraticNode(shape, 1))).Normalized
            Case OrientationType.VectorU
                Return U
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Upper bound 8 gives nine normals, indexed 0 to 8.
    ''' </summary>
    Private _ShellNodeNormals(8) As VectorDouble
    Property ShellNormal(localNode As Integer) As VectorDouble
        Get
            Return _ShellNodeNormals(localNode)
        End Get
        Set(value As VectorDouble)
            _ShellNodeNormals(localNode) = value
        End Set
    End Property

End Class
