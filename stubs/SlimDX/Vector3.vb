' Stand-in for SlimDX.Vector3 (the SlimDX library is not to be had here). The maths is real:
' model geometry, picking and the view transforms compute with it. Row-vector convention of
' Direct3D: a point is transformed as (x, y, z, 1)·M.

''' <summary>
''' A point or direction in 3D, Single precision.
''' </summary>
Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(x As Single, y As Single, z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Shared ReadOnly Property Zero As Vector3
        Get
            Return New Vector3(0, 0, 0)
        End Get
    End Property

    Public Shared ReadOnly Property UnitX As Vector3
        Get
            Return New Vector3(1, 0, 0)
        End Get
    End Property

    Public Function Length() As Single
        Return CSng(Math.Sqrt(CDbl(X) * X + CDbl(Y) * Y + CDbl(Z) * Z))
    End Function

    Public Function LengthSquared() As Single
        Return X * X + Y * Y + Z * Z
    End Function

    ''' <summary>
    ''' Scales this vector to unit length in place. A zero vector stays zero.
    ''' </summary>
    Public Sub Normalize()
        Dim len As Single = Length()
        If len = 0 Then Return
        Dim inv As Single = 1.0F / len
        X *= inv
        Y *= inv
        Z *= inv
    End Sub

    Public Shared Function Normalize(vector As Vector3) As Vector3
        vector.Normalize()
        Return vector
    End Function

    Public Shared Function Add(left As Vector3, right As Vector3) As Vector3
        Return New Vector3(left.X + right.X, left.Y + right.Y, left.Z + right.Z)
    End Function

    Public Shared Function Subtract(left As Vector3, right As Vector3) As Vector3
        Return New Vector3(left.X - right.X, left.Y - right.Y, left.Z - right.Z)
    End Function

    Public Shared Function Multiply(value As Vector3, scale As Single) As Vector3
        Return New Vector3(value.X * scale, value.Y * scale, value.Z * scale)
    End Function

    Public Shared Function Cross(left As Vector3, right As Vector3) As Vector3
        Return New Vector3(left.Y * right.Z - left.Z * right.Y,
                           left.Z * right.X - left.X * right.Z,
                           left.X * right.Y - left.Y * right.X)
    End Function

    Public Shared Function Dot(left As Vector3, right As Vector3) As Single
        Return left.X * right.X + left.Y * right.Y + left.Z * right.Z
    End Function

    Public Shared Function Distance(value1 As Vector3, value2 As Vector3) As Single
        Return Subtract(value1, value2).Length()
    End Function

    ''' <summary>
    ''' Linear interpolation: start at amount 0, [end] at amount 1.
    ''' </summary>
    Public Shared Function Lerp(start As Vector3, [end] As Vector3, amount As Single) As Vector3
        Return New Vector3(start.X + (([end].X - start.X) * amount),
                           start.Y + (([end].Y - start.Y) * amount),
                           start.Z + (([end].Z - start.Z) * amount))
    End Function

    ''' <summary>
    ''' (x, y, z, 1)·M, then divided by the resulting w.
    ''' </summary>
    Public Shared Function TransformCoordinate(coordinate As Vector3, transform As Matrix) As Vector3
        Dim x As Single = coordinate.X * transform.M11 + coordinate.Y * transform.M21 + coordinate.Z * transform.M31 + transform.M41
        Dim y As Single = coordinate.X * transform.M12 + coordinate.Y * transform.M22 + coordinate.Z * transform.M32 + transform.M42
        Dim z As Single = coordinate.X * transform.M13 + coordinate.Y * transform.M23 + coordinate.Z * transform.M33 + transform.M43
        Dim w As Single = coordinate.X * transform.M14 + coordinate.Y * transform.M24 + coordinate.Z * transform.M34 + transform.M44
        Dim invW As Single = 1.0F / w
        Return New Vector3(x * invW, y * invW, z * invW)
    End Function

    Public Shared Function TransformCoordinate(coordinates() As Vector3, ByRef transform As Matrix) As Vector3()
        Dim results(coordinates.Length - 1) As Vector3
        TransformCoordinate(coordinates, transform, results)
        Return results
    End Function

    ''' <summary>
    ''' Element by element into results, which may be the same array as coordinates.
    ''' </summary>
    Public Shared Sub TransformCoordinate(coordinates() As Vector3, ByRef transform As Matrix, results() As Vector3)
        For i As Integer = 0 To coordinates.Length - 1
            results(i) = TransformCoordinate(coordinates(i), transform)
        Next
    End Sub

    ''' <summary>
    ''' (x, y, z, 0)·M: rotates and scales, without the translation row.
    ''' </summary>
    Public Shared Function TransformNormal(normal As Vector3, transform As Matrix) As Vector3
        Return New Vector3(normal.X * transform.M11 + normal.Y * transform.M21 + normal.Z * transform.M31,
                           normal.X * transform.M12 + normal.Y * transform.M22 + normal.Z * transform.M32,
                           normal.X * transform.M13 + normal.Y * transform.M23 + normal.Z * transform.M33)
    End Function

    Public Shared Function TransformNormal(normals() As Vector3, ByRef transform As Matrix) As Vector3()
        Dim results(normals.Length - 1) As Vector3
        For i As Integer = 0 To normals.Length - 1
            results(i) = TransformNormal(normals(i), transform)
        Next
        Return results
    End Function

    ''' <summary>
    ''' Object space to window coordinates of the viewport (x, y, width, height, minZ, maxZ):
    ''' the point goes through worldViewProjection, then clip space x and y in -1..1 map to the
    ''' viewport with y downwards, and z in 0..1 maps to minZ..maxZ.
    ''' </summary>
    Public Shared Function Project(vector As Vector3, x As Single, y As Single, width As Single, height As Single, minZ As Single, maxZ As Single, worldViewProjection As Matrix) As Vector3
        Dim v As Vector3 = TransformCoordinate(vector, worldViewProjection)
        Return New Vector3(x + (1.0F + v.X) * 0.5F * width,
                           y + (1.0F - v.Y) * 0.5F * height,
                           minZ + v.Z * (maxZ - minZ))
    End Function

    ''' <summary>
    ''' The inverse of Project: window coordinates back to object space.
    ''' </summary>
    Public Shared Function Unproject(vector As Vector3, x As Single, y As Single, width As Single, height As Single, minZ As Single, maxZ As Single, worldViewProjection As Matrix) As Vector3
        Dim v As New Vector3((vector.X - x) / width * 2.0F - 1.0F,
                             -((vector.Y - y) / height * 2.0F - 1.0F),
                             (vector.Z - minZ) / (maxZ - minZ))
        Return TransformCoordinate(v, Matrix.Invert(worldViewProjection))
    End Function

    Public Shared Operator +(left As Vector3, right As Vector3) As Vector3
        Return Add(left, right)
    End Operator

    Public Shared Operator -(left As Vector3, right As Vector3) As Vector3
        Return Subtract(left, right)
    End Operator

    Public Shared Operator -(value As Vector3) As Vector3
        Return New Vector3(-value.X, -value.Y, -value.Z)
    End Operator

    Public Shared Operator *(value As Vector3, scale As Single) As Vector3
        Return Multiply(value, scale)
    End Operator

    Public Shared Operator *(scale As Single, value As Vector3) As Vector3
        Return Multiply(value, scale)
    End Operator

    Public Shared Operator /(value As Vector3, scale As Single) As Vector3
        Return New Vector3(value.X / scale, value.Y / scale, value.Z / scale)
    End Operator
End Structure
