Namespace Api

    ''' <summary>
    ''' A point or direction for scripts, e.g. Vector(1.0, 2.0, 0.0).
    ''' </summary>
    Public Class Vector
        Public ReadOnly x, y, z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
    End Class

End Namespace
