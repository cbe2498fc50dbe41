' Stand-in for SlimDX.Matrix (the SlimDX library is not to be had here). The maths is real: the
' view and projection transforms, picking and tet volumes rest on it. Direct3D conventions: row
' vectors (a point is transformed as v·M, so the translation sits in row 4), right-handed view
' and projection helpers, angles in radians.

''' <summary>
''' A 4x4 matrix of Singles, MRowColumn. New Matrix() is all zeros.
''' </summary>
Public Structure Matrix
    Public M11 As Single
    Public M12 As Single
    Public M13 As Single
    Public M14 As Single
    Public M21 As Single
    Public M22 As Single
    Public M23 As Single
    Public M24 As Single
    Public M31 As Single
    Public M32 As Single
    Public M33 As Single
    Public M34 As Single
    Public M41 As Single
    Public M42 As Single
    Public M43 As Single
    Public M44 As Single

    Public Shared ReadOnly Property Identity As Matrix
        Get
            Dim result As New Matrix()
            result.M11 = 1
            result.M22 = 1
            result.M33 = 1
            result.M44 = 1
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Row row (0 to 3) as (Mr1, Mr2, Mr3, Mr4).
    ''' </summary>
    Public Property Rows(row As Integer) As Vector4
        Get
            Select Case row
                Case 0 : Return New Vector4(M11, M12, M13, M14)
                Case 1 : Return New Vector4(M21, M22, M23, M24)
                Case 2 : Return New Vector4(M31, M32, M33, M34)
                Case 3 : Return New Vector4(M41, M42, M43, M44)
            End Select
            Throw New ArgumentOutOfRangeException(NameOf(row), "Rows and columns for matrices run from 0 to 3, inclusive.")
        End Get
        Set(value As Vector4)
            Select Case row
                Case 0 : M11 = value.X : M12 = value.Y : M13 = value.Z : M14 = value.W
                Case 1 : M21 = value.X : M22 = value.Y : M23 = value.Z : M24 = value.W
                Case 2 : M31 = value.X : M32 = value.Y : M33 = value.Z : M34 = value.W
                Case 3 : M41 = value.X : M42 = value.Y : M43 = value.Z : M44 = value.W
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(row), "Rows and columns for matrices run from 0 to 3, inclusive.")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Column column (0 to 3) as (M1c, M2c, M3c, M4c).
    ''' </summary>
    Public Property Columns(column As Integer) As Vector4
        Get
            Select Case column
                Case 0 : Return New Vector4(M11, M21, M31, M41)
                Case 1 : Return New Vector4(M12, M22, M32, M42)
                Case 2 : Return New Vector4(M13, M23, M33, M43)
                Case 3 : Return New Vector4(M14, M24, M34, M44)
            End Select
            Throw New ArgumentOutOfRangeException(NameOf(column), "Rows and columns for matrices run from 0 to 3, inclusive.")
        End Get
        Set(value As Vector4)
            Select Case column
                Case 0 : M11 = value.X : M21 = value.Y : M31 = value.Z : M41 = value.W
                Case 1 : M12 = value.X : M22 = value.Y : M32 = value.Z : M42 = value.W
                Case 2 : M13 = value.X : M23 = value.Y : M33 = value.Z : M43 = value.W
                Case 3 : M14 = value.X : M24 = value.Y : M34 = value.Z : M44 = value.W
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(column), "Rows and columns for matrices run from 0 to 3, inclusive.")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The full 4x4 determinant, worked in Double and rounded once at the end.
    ''' </summary>
    Public Function Determinant() As Single
        Dim a = ToArray()
        ' Expansion along the first two rows by their 2x2 minors.
        Dim s0 = a(0, 0) * a(1, 1) - a(1, 0) * a(0, 1)
        Dim s1 = a(0, 0) * a(1, 2) - a(1, 0) * a(0, 2)
        Dim s2 = a(0, 0) * a(1, 3) - a(1, 0) * a(0, 3)
        Dim s3 = a(0, 1) * a(1, 2) - a(1, 1) * a(0, 2)
        Dim s4 = a(0, 1) * a(1, 3) - a(1, 1) * a(0, 3)
        Dim s5 = a(0, 2) * a(1, 3) - a(1, 2) * a(0, 3)
        Dim c5 = a(2, 2) * a(3, 3) - a(3, 2) * a(2, 3)
        Dim c4 = a(2, 1) * a(3, 3) - a(3, 1) * a(2, 3)
        Dim c3 = a(2, 1) * a(3, 2) - a(3, 1) * a(2, 2)
        Dim c2 = a(2, 0) * a(3, 3) - a(3, 0) * a(2, 3)
        Dim c1 = a(2, 0) * a(3, 2) - a(3, 0) * a(2, 2)
        Dim c0 = a(2, 0) * a(3, 1) - a(3, 0) * a(2, 1)
        Return CSng(s0 * c5 - s1 * c4 + s2 * c3 + s3 * c2 - s4 * c1 + s5 * c0)
    End Function

    ''' <summary>
    ''' Inverts this matrix in place. A singular matrix is left as it is.
    ''' </summary>
    Public Sub Invert()
        Dim inverse = Invert(Me)
        M11 = inverse.M11 : M12 = inverse.M12 : M13 = inverse.M13 : M14 = inverse.M14
        M21 = inverse.M21 : M22 = inverse.M22 : M23 = inverse.M23 : M24 = inverse.M24
        M31 = inverse.M31 : M32 = inverse.M32 : M33 = inverse.M33 : M34 = inverse.M34
        M41 = inverse.M41 : M42 = inverse.M42 : M43 = inverse.M43 : M44 = inverse.M44
    End Sub

    ''' <summary>
    ''' The inverse, from the adjugate over the determinant, worked in Double. A singular matrix
    ''' has no inverse and is given back unchanged.
    ''' </summary>
    Public Shared Function Invert(matrix As Matrix) As Matrix
        Dim a = matrix.ToArray()
        Dim s0 = a(0, 0) * a(1, 1) - a(1, 0) * a(0, 1)
        Dim s1 = a(0, 0) * a(1, 2) - a(1, 0) * a(0, 2)
        Dim s2 = a(0, 0) * a(1, 3) - a(1, 0) * a(0, 3)
        Dim s3 = a(0, 1) * a(1, 2) - a(1, 1) * a(0, 2)
        Dim s4 = a(0, 1) * a(1, 3) - a(1, 1) * a(0, 3)
        Dim s5 = a(0, 2) * a(1, 3) - a(1, 2) * a(0, 3)
        Dim c5 = a(2, 2) * a(3, 3) - a(3, 2) * a(2, 3)
        Dim c4 = a(2, 1) * a(3, 3) - a(3, 1) * a(2, 3)
        Dim c3 = a(2, 1) * a(3, 2) - a(3, 1) * a(2, 2)
        Dim c2 = a(2, 0) * a(3, 3) - a(3, 0) * a(2, 3)
        Dim c1 = a(2, 0) * a(3, 2) - a(3, 0) * a(2, 2)
        Dim c0 = a(2, 0) * a(3, 1) - a(3, 0) * a(2, 1)
        Dim det = s0 * c5 - s1 * c4 + s2 * c3 + s3 * c2 - s4 * c1 + s5 * c0
        If det = 0 Then Return matrix
        Dim inv = 1.0 / det
        Dim b(3, 3) As Double
        b(0, 0) = (a(1, 1) * c5 - a(1, 2) * c4 + a(1, 3) * c3) * inv
        b(0, 1) = (-a(0, 1) * c5 + a(0, 2) * c4 - a(0, 3) * c3) * inv
        b(0, 2) = (a(3, 1) * s5 - a(3, 2) * s4 + a(3, 3) * s3) * inv
        b(0, 3) = (-a(2, 1) * s5 + a(2, 2) * s4 - a(2, 3) * s3) * inv
        b(1, 0) = (-a(1, 0) * c5 + a(1, 2) * c2 - a(1, 3) * c1) * inv
        b(1, 1) = (a(0, 0) * c5 - a(0, 2) * c2 + a(0, 3) * c1) * inv
        b(1, 2) = (-a(3, 0) * s5 + a(3, 2) * s2 - a(3, 3) * s1) * inv
        b(1, 3) = (a(2, 0) * s5 - a(2, 2) * s2 + a(2, 3) * s1) * inv
        b(2, 0) = (a(1, 0) * c4 - a(1, 1) * c2 + a(1, 3) * c0) * inv
        b(2, 1) = (-a(0, 0) * c4 + a(0, 1) * c2 - a(0, 3) * c0) * inv
        b(2, 2) = (a(3, 0) * s4 - a(3, 1) * s2 + a(3, 3) * s0) * inv
        b(2, 3) = (-a(2, 0) * s4 + a(2, 1) * s2 - a(2, 3) * s0) * inv
        b(3, 0) = (-a(1, 0) * c3 + a(1, 1) * c1 - a(1, 2) * c0) * inv
        b(3, 1) = (a(0, 0) * c3 - a(0, 1) * c1 + a(0, 2) * c0) * inv
        b(3, 2) = (-a(3, 0) * s3 + a(3, 1) * s1 - a(3, 2) * s0) * inv
        b(3, 3) = (a(2, 0) * s3 - a(2, 1) * s1 + a(2, 2) * s0) * inv
        Return FromArray(b)
    End Function

    ''' <summary>
    ''' Splits an affine matrix into scale (lengths of rows 1 to 3), rotation (those rows made
    ''' unit length) and translation (row 4). False, with no rotation, when a scale is zero.
    ''' </summary>
    Public Function Decompose(ByRef scale As Vector3, ByRef rotation As Quaternion, ByRef translation As Vector3) As Boolean
        translation = New Vector3(M41, M42, M43)
        scale = New Vector3(New Vector3(M11, M12, M13).Length(), New Vector3(M21, M22, M23).Length(), New Vector3(M31, M32, M33).Length())
        If scale.X = 0 OrElse scale.Y = 0 OrElse scale.Z = 0 Then
            rotation = New Quaternion(0, 0, 0, 1)
            Return False
        End If
        Dim r11 As Double = M11 / scale.X, r12 As Double = M12 / scale.X, r13 As Double = M13 / scale.X
        Dim r21 As Double = M21 / scale.Y, r22 As Double = M22 / scale.Y, r23 As Double = M23 / scale.Y
        Dim r31 As Double = M31 / scale.Z, r32 As Double = M32 / scale.Z, r33 As Double = M33 / scale.Z
        ' Rotation matrix to quaternion, for the row-vector form in which
        ' r12 - r21 = 4zw, r31 - r13 = 4yw, r23 - r32 = 4xw. The branch with the largest diagonal
        ' term keeps the square root well away from zero.
        Dim trace = r11 + r22 + r33
        Dim x, y, z, w As Double
        If trace > 0 Then
            Dim s = Math.Sqrt(trace + 1) * 2
            w = s / 4 : x = (r23 - r32) / s : y = (r31 - r13) / s : z = (r12 - r21) / s
        ElseIf r11 >= r22 AndAlso r11 >= r33 Then
            Dim s = Math.Sqrt(1 + r11 - r22 - r33) * 2
            x = s / 4 : w = (r23 - r32) / s : y = (r12 + r21) / s : z = (r13 + r31) / s
        ElseIf r22 >= r33 Then
            Dim s = Math.Sqrt(1 + r22 - r11 - r33) * 2
            y = s / 4 : w = (r31 - r13) / s : x = (r12 + r21) / s : z = (r23 + r32) / s
        Else
            Dim s = Math.Sqrt(1 + r33 - r11 - r22) * 2
            z = s / 4 : w = (r12 - r21) / s : x = (r13 + r31) / s : y = (r23 + r32) / s
        End If
        rotation = New Quaternion(CSng(x), CSng(y), CSng(z), CSng(w))
        Return True
    End Function

    ''' <summary>
    ''' The product left·right: a point goes through left first, then right.
    ''' </summary>
    Public Shared Function Multiply(left As Matrix, right As Matrix) As Matrix
        Dim a = left.ToArray(), b = right.ToArray()
        Dim c(3, 3) As Double
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                c(i, j) = a(i, 0) * b(0, j) + a(i, 1) * b(1, j) + a(i, 2) * b(2, j) + a(i, 3) * b(3, j)
            Next
        Next
        Return FromArray(c)
    End Function

    ''' <summary>
    ''' Right-handed view matrix: the camera at eye looks at target, with up towards up. The view
    ''' looks down -Z.
    ''' </summary>
    Public Shared Function LookAtRH(eye As Vector3, target As Vector3, up As Vector3) As Matrix
        Dim zAxis = Vector3.Normalize(Vector3.Subtract(eye, target))
        Dim xAxis = Vector3.Normalize(Vector3.Cross(up, zAxis))
        Dim yAxis = Vector3.Cross(zAxis, xAxis)
        Dim result = Identity
        result.M11 = xAxis.X : result.M12 = yAxis.X : result.M13 = zAxis.X
        result.M21 = xAxis.Y : result.M22 = yAxis.Y : result.M23 = zAxis.Y
        result.M31 = xAxis.Z : result.M32 = yAxis.Z : result.M33 = zAxis.Z
        result.M41 = -Vector3.Dot(xAxis, eye)
        result.M42 = -Vector3.Dot(yAxis, eye)
        result.M43 = -Vector3.Dot(zAxis, eye)
        Return result
    End Function

    ''' <summary>
    ''' Right-handed perspective projection with a view volume width by height at the near plane
    ''' znear; depth maps to 0 at znear and 1 at zfar.
    ''' </summary>
    Public Shared Function PerspectiveRH(width As Single, height As Single, znear As Single, zfar As Single) As Matrix
        Dim result As New Matrix()
        result.M11 = 2 * znear / width
        result.M22 = 2 * znear / height
        result.M33 = zfar / (znear - zfar)
        result.M34 = -1
        result.M43 = znear * zfar / (znear - zfar)
        Return result
    End Function

    ''' <summary>
    ''' Right-handed orthographic projection of a view volume width by height; depth maps to 0
    ''' at znear and 1 at zfar.
    ''' </summary>
    Public Shared Function OrthoRH(width As Single, height As Single, znear As Single, zfar As Single) As Matrix
        Dim result = Identity
        result.M11 = 2 / width
        result.M22 = 2 / height
        result.M33 = 1 / (znear - zfar)
        result.M43 = znear / (znear - zfar)
        Return result
    End Function

    ''' <summary>
    ''' Rotation by angle (radians) about axis, counterclockwise looking down the axis towards
    ''' the origin in a right-handed frame.
    ''' </summary>
    Public Shared Function RotationAxis(axis As Vector3, angle As Single) As Matrix
        Dim n = Vector3.Normalize(axis)
        Dim x As Double = n.X, y As Double = n.Y, z As Double = n.Z
        Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
        Dim r(3, 3) As Double
        r(0, 0) = x * x * t + c : r(0, 1) = x * y * t + z * s : r(0, 2) = x * z * t - y * s
        r(1, 0) = x * y * t - z * s : r(1, 1) = y * y * t + c : r(1, 2) = y * z * t + x * s
        r(2, 0) = x * z * t + y * s : r(2, 1) = y * z * t - x * s : r(2, 2) = z * z * t + c
        r(3, 3) = 1
        Return FromArray(r)
    End Function

    ''' <summary>
    ''' Roll about Z first, then pitch about X, then yaw about Y (radians).
    ''' </summary>
    Public Shared Function RotationYawPitchRoll(yaw As Single, pitch As Single, roll As Single) As Matrix
        Return Multiply(Multiply(RotationAxis(New Vector3(0, 0, 1), roll), RotationAxis(New Vector3(1, 0, 0), pitch)), RotationAxis(New Vector3(0, 1, 0), yaw))
    End Function

    Private Function ToArray() As Double(,)
        Return New Double(3, 3) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
    End Function

    Private Shared Function FromArray(a As Double(,)) As Matrix
        Dim result As New Matrix()
        result.M11 = CSng(a(0, 0)) : result.M12 = CSng(a(0, 1)) : result.M13 = CSng(a(0, 2)) : result.M14 = CSng(a(0, 3))
        result.M21 = CSng(a(1, 0)) : result.M22 = CSng(a(1, 1)) : result.M23 = CSng(a(1, 2)) : result.M24 = CSng(a(1, 3))
        result.M31 = CSng(a(2, 0)) : result.M32 = CSng(a(2, 1)) : result.M33 = CSng(a(2, 2)) : result.M34 = CSng(a(2, 3))
        result.M41 = CSng(a(3, 0)) : result.M42 = CSng(a(3, 1)) : result.M43 = CSng(a(3, 2)) : result.M44 = CSng(a(3, 3))
        Return result
    End Function
End Structure
