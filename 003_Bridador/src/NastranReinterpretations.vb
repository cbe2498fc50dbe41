''' <summary>
''' This class holds the special Nastran-specific concepts
''' needed to interpret the model and solutions correctly,
''' like displacement coordinate systems.
''' </summary>
Class NastranReinterpretations
    Public ExcludeMacros As New List(Of FieldVariableType)

    Private DisplacementCoordinateSystems As New Dictionary(Of Integer, ModelToInpConverter.TransformAxes)
    Private ShellElementFromMaterialAngles As New Dictionary(Of Integer, Double())
    Private SolidCoordinateSystems As New Dictionary(Of Integer, ModelToInpConverter.TransformAxes)
    ''' <summary>
    ''' Stays 0 until SetPointNumberMap is called, so before that GidToNodeId returns Nothing for
    ''' every positive gid.
    ''' </summary>
    Private MaxNodeId As Integer = 0
    Public ReadOnly ContactStates As New NodeContactState
    Public OutputContactState As Boolean = False

    Private ElasticSupportPoints As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Values are nullable, so a key can be stored holding Nothing, and reading it back looks the
    ''' same as a key that was never set.
    ''' </summary>
    Private ElemIdDofsToEids As New Dictionary(Of (Integer, Integer), Integer?)

    Public Sub SetDisplacementCoordinateSystem(nodeId As Integer, value As ModelToInpConverter.TransformAxes)
        DisplacementCoordinateSystems(nodeId) = value
    End Sub

    ''' <summary>Transform from displacement coordinate systems to global.</summary>
    Public Function TransformDisplacementToBasic(nodeId As Integer, vector As VectorDouble) As VectorDouble
        ' Multiplies by the node's axes matrix, or by the identity when the node has no
        ' displacement system, so such vectors come back unchanged.
        Return DisplacementTransformMatrix(nodeId).Times(vector)
    End Function

    ''' <summary>Transform from global to displacement coordinate systems.</summary>
    Public Function TransformBasicToDisplacement(nodeId As Integer, vector As VectorDouble) As VectorDouble
        ' Applies the transpose of the same matrix; for an orthonormal axes matrix this undoes
        ' TransformDisplacementToBasic.
        Return DisplacementTransformMatrix(nodeId).TransposeTimes(vector)
    End Function

    ''' <summary>Transform from displacement coordinate systems to global or global to displacement coordinate systems.</summary>
    Private Function DisplacementTransformMatrix(nodeId As Integer) As LittleMatrix
        Dim axes As ModelToInpConverter.TransformAxes = Nothing
        If DisplacementCoordinateSystems.TryGetValue(nodeId, axes) Then
            Return axes.TransformMatrix()
        End If
        ' Nodes without a registered system fall back to a 3x3 identity rather than failing.
        Return LittleMatrix.Identity(3)
    End Function

    ''' <summary>
    ''' Default property, so an instance indexed by a node id, as in reinterpretations(5), tells
    ''' whether that node has a displacement system.
    ''' </summary>
    Default Public ReadOnly Property HasDisplacementTransform(nodeId As Integer) As Boolean
        Get
            Return DisplacementCoordinateSystems.ContainsKey(nodeId)
        End Get
    End Property


    Public Sub SetShellMaterialFromElementAngles(elemId As Integer, angles As Double())
        ShellElementFromMaterialAngles(elemId) = angles
    End Sub

    Public Function TransformShellVector6ToMaterial(elemId As Integer, corner As Integer, vector As Vector6, Optional shear2 As Boolean = False) As Vector6
        Dim angles As Double() = Nothing
        If ShellElementFromMaterialAngles.TryGetValue(elemId, angles) Then
            ' Rotates about the element Z axis by minus the angle stored for this corner; corner
            ' must be a valid index into the array passed to SetShellMaterialFromElementAngles.
            Dim lit = LittleMatrix.RotationMatrixAxisAngle(VectorDouble.UnitAxis(AxisType.Z), -angles(corner))
            ' The second argument is 2 when shear2 is set and 1 otherwise; the third is always
            ' False here.
            Return vector.Transform(lit, If(shear2, 2, 1), False)
        End If
        ' Elements with no stored angles get a fixed vector whose six 1-based components all hold
        ' the same large constant, not the input.
        Return CType(Vector6.From1BasedArray({0, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37}), Vector6)
    End Function

    ''' <summary>
    ''' Returns the stored array itself, not a copy, so changes by the caller affect later
    ''' transforms.
    ''' </summary>
    Public Function ShellAngles(elemId As Integer) As Double()
        If ShellElementFromMaterialAngles.ContainsKey(elemId) Then
            Return ShellElementFromMaterialAngles(elemId)
        End If
        Return Nothing
    End Function

    Public Sub SetSolidCoordinateSystem(elemid As Integer, value As ModelToInpConverter.TransformAxes)
        SolidCoordinateSystems(elemid) = value
    End Sub

    Public Function TransformSolidVector6ToGlobal(elemId As Integer, vector As Vector6, Optional shear2 As Boolean = False) As Vector6
        Dim value As ModelToInpConverter.TransformAxes = Nothing
        If SolidCoordinateSystems.TryGetValue(elemId, value) Then
            Return vector.Transform(value.TransformMatrix(), If(shear2, 2, 1), False)
        End If
        ' Same fixed fallback vector as the shell transform when the element has no solid
        ' coordinate system.
        Return CType(Vector6.From1BasedArray({0, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37, 1.0633823966279327E+37}), Vector6)
    End Function

    Public Sub SetPointNumberMap(maxNodeId As Integer)
        Me.MaxNodeId = maxNodeId
    End Sub

    ''' <summary>
    ''' With MaxNodeId 100, gid 100 returns 100 and gid 101 returns Nothing; zero and negative gids
    ''' are passed through unchanged.
    ''' </summary>
    Public Function GidToNodeId(gid As Integer) As Integer?
        Select Case gid
            Case Is > MaxNodeId
                Return Nothing
            Case Else
                Return gid
        End Select
    End Function

    Public Sub SetElasticSupportPoint(gid As Integer, nodeId As Integer)
        ElasticSupportPoints(gid) = nodeId
    End Sub

    Public Function ElasticSupportGidToNodeId(gid As Integer) As Integer?
        ' Starts at 0; the Nothing result below is used only when the gid is not registered.
        Dim pid As Integer = Nothing
        If ElasticSupportPoints.TryGetValue(gid, pid) Then
            Return pid
        End If
        Return Nothing
    End Function

    Public Property SixDofSpringEid(elemId As Integer, dof As Integer) As Integer?
        Get
            ' Returns Nothing when the (element, dof) pair was never set.
            SixDofSpringEid = Nothing
            ElemIdDofsToEids.TryGetValue((elemId, dof), SixDofSpringEid)
        End Get
        Set(value As Integer?)
            ElemIdDofsToEids((elemId, dof)) = value
        End Set
    End Property
End Class
