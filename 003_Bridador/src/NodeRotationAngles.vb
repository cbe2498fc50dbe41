''' <summary>
''' Holds rotation angles in degrees about X, Y and Z and rotates vectors by them. TransformMatrix
''' builds one rotation per axis and multiplies them as Rx·(Ry·Rz).
''' </summary>
Friend Class NodeRotationAngles
    Public X, Y, Z As Double
    Public NamedSelection As INamedSelection

    Public Function EqualsAngle(ByVal obj As NodeRotationAngles) As Boolean
        ' The three angles are compared exactly, and NamedSelection is not compared.
        Return obj.X = X And obj.Y = Y And obj.Z = Z
    End Function

    Private Function TransformMatrix() As LittleMatrix
        Dim m1 As New LittleMatrix(3, 3)
        m1(1, 1) = 1
        ' With X = 90 this block maps (0,1,0) to about (0,0,1), since the cosine is only near
        ' zero.
        m1(2, 2) = Math.Cos(X * Math.PI / 180)
        m1(2, 3) = -Math.Sin(X * Math.PI / 180)
        m1(3, 2) = Math.Sin(X * Math.PI / 180)
        m1(3, 3) = Math.Cos(X * Math.PI / 180)

        Dim m2 As New LittleMatrix(3, 3)
        m2(1, 1) = Math.Cos(Y * Math.PI / 180)
        m2(1, 3) = Math.Sin(Y * Math.PI / 180)
        m2(2, 2) = 1
        m2(3, 1) = -Math.Sin(Y * Math.PI / 180)
        m2(3, 3) = Math.Cos(Y * Math.PI / 180)

        Dim m3 As New LittleMatrix(3, 3)
        m3(1, 1) = Math.Cos(Z * Math.PI / 180)
        m3(1, 2) = -Math.Sin(Z * Math.PI / 180)
        m3(2, 1) = Math.Sin(Z * Math.PI / 180)
        m3(2, 2) = Math.Cos(Z * Math.PI / 180)
        m3(3, 3) = 1

        Dim tempMatrix As New LittleMatrix(3, 3)

        Dim m As New LittleMatrix(3, 3)

        tempMatrix.MatrixMatrixMultiply(m2, m3, 1, False, False)
        m.MatrixMatrixMultiply(m1, tempMatrix, 1, False, False)

        Return m
    End Function

    Public Sub TransformVector(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
        ' All-zero angles would give the identity matrix, so the vector is returned unchanged
        ' without building it.
        If X = 0 And Y = 0 And Z = 0 Then Exit Sub

        Dim m As LittleMatrix = TransformMatrix()
        m.TimesVector(vecX, vecY, vecZ)
    End Sub

End Class
