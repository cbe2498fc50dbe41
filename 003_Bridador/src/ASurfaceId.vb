''' <summary>
''' Immutable value pairing a surface number with a front-or-back face flag. Two values are equal
''' only when both the number and the face flag match, and inequality is the negation of that test.
''' </summary>
Friend Structure ASurfaceId
    Public ReadOnly SurfaceNumber As Integer
    Public ReadOnly FrontFace As Boolean
    Public Sub New(newSurfaceNumber As Integer, isFrontFace As Boolean)
        Me.SurfaceNumber = newSurfaceNumber
        Me.FrontFace = isFrontFace
    End Sub
    Public Shared Operator =(a As ASurfaceId, b As ASurfaceId) As Boolean
        Return (a.SurfaceNumber = b.SurfaceNumber) And (a.FrontFace = b.FrontFace)
    End Operator
    Public Shared Operator <>(a As ASurfaceId, b As ASurfaceId) As Boolean
        Return Not a = b
    End Operator
End Structure
