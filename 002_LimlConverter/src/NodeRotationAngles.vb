''' <summary>
''' Holds rotation angles in degrees about X, Y and Z, plus a linked selection, and rotates a
''' three-component vector in place. TransformVector asks TransformMatrix for one combined 3x3
''' matrix, built by combining R_Y with R_Z and then R_X with that product, and passes the caller's
''' variables to it by reference so they receive the rotated result.
''' </summary>
Friend Class NodeRotationAngles

    Public X As Double
    Public Y As Double
    Public Z As Double
    Public NamedSelection As INamedSelection

    Public Function EqualsAngle(ByVal obj As NodeRotationAngles) As Boolean
        ' The three angles must match exactly as doubles, and NamedSelection is ignored, so the
        ' same angles on different selections still count as equal.
        Return obj.X = X And obj.Y = Y And obj.Z = Z
    End Function

    Private Function TransformMatrix() As LittleMatrix
        Dim TranSI As LittleMatrix

        Dim R_X As New LittleMatrix(3, 3)

        R_X(1, 1) = 1.0#
        ' Angles are stored in degrees, and each trig call converts them with PI/180; for example,
        ' X = 90 gives cos 0 and sin 1.
        R_X(2, 2) = Math.Cos(X * Math.PI / 180.0#)
        R_X(2, 3) = -Math.Sin(X * Math.PI / 180.0#)
        R_X(3, 2) = Math.Sin(X * Math.PI / 180.0#)
        R_X(3, 3) = Math.Cos(X * Math.PI / 180.0#)

        Dim R_Y As New LittleMatrix(3, 3)

        R_Y(1, 1) = Math.Cos(Y * Math.PI / 180.0#)
        R_Y(1, 3) = Math.Sin(Y * Math.PI / 180.0#)
        R_Y(2, 2) = 1.0#
        R_Y(3, 1) = -Math.Sin(Y * Math.PI / 180.0#)
        R_Y(3, 3) = Math.Cos(Y * Math.PI / 180.0#)

        Dim R_Z As New LittleMatrix(3, 3)

        R_Z(1, 1) = Math.Cos(Z * Math.PI / 180.0#)
        R_Z(1, 2) = -Math.Sin(Z * Math.PI / 180.0#)
        R_Z(2, 1) = Math.Sin(Z * Math.PI / 180.0#)
        R_Z(2, 2) = Math.Cos(Z * Math.PI / 180.0#)
        R_Z(3, 3) = 1.0#

        Dim Tran As New LittleMatrix(3, 3)

        TranSI = New LittleMatrix(3, 3)

        Tran.MatrixMatrixMultiply(R_Y, R_Z, 1.0#, False, False)
        TranSI.MatrixMatrixMultiply(R_X, Tran, 1.0#, False, False)

        Return TranSI
    End Function

    Public Sub TransformVector(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
        Dim transMatrix As LittleMatrix

        ' All-zero angles leave the vector unchanged without building a matrix, but any nonzero
        ' angle, however small, goes through the full product.
        If X = 0 And Y = 0 And Z = 0 Then Return

        transMatrix = TransformMatrix()

        'Now multiply it by the vector
        transMatrix.MatrixVectorMultiply(vecX, vecY, vecZ)
    End Sub

End Class
