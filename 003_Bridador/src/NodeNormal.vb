''' <summary>
''' Stores per-node direction data: up to four normals and up to six rotation axes, each read and
''' written by index, with Normal as shorthand for slot 0. A slot counts as present when its vector
''' has a nonzero magnitude, so a zero vector means the slot is unset.
''' </summary>
Friend Class NodeNormal
    ''' <summary>
    ''' The bounds are upper indices, giving four normal slots (0 to 3) and six axis slots (0 to 5),
    ''' and any index outside them throws.
    ''' </summary>
    Private Normals(3) As VectorDouble
    Private RotationAxes(5) As VectorDouble
    Public HasTangents As Boolean

    Default Public ReadOnly Property HasRotationAxis(ByVal index As Integer) As Boolean
        Get
            Return RotationAxes(index).Magnitude() <> 0
        End Get
    End Property

    Public Property RotationAxisByIndex(ByVal index As Integer) As VectorDouble
        Get
            Return RotationAxes(index)
        End Get
        Set(ByVal value As VectorDouble)
            RotationAxes(index) = value
        End Set
    End Property

    Public ReadOnly Property HasNormal(ByVal index As Integer) As Boolean
        Get
            Return Normals(index).Magnitude() <> 0
        End Get
    End Property

    Public Property NormalByIndex(ByVal index As Integer) As VectorDouble
        Get
            Return Normals(index)
        End Get
        Set(ByVal value As VectorDouble)
            Normals(index) = value
        End Set
    End Property

    Public Property Normal() As VectorDouble
        Get
            Return Normals(0)
        End Get
        Set(ByVal value As VectorDouble)
            Normals(0) = value
        End Set
    End Property

End Class
