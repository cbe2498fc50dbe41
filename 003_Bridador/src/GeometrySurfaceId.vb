''' <summary>
''' Immutable key joining a geometry id to an ASurfaceId. Two keys are equal only when the geometry
''' ids match and the nested ASurfaceId operator also matches both surface number and face flag.
''' </summary>
Friend Structure GeometrySurfaceId
    Public ReadOnly GeomId As Integer
    Public ReadOnly SurfaceId As ASurfaceId
    Public Sub New(newGeomId As Integer, newSurfaceId As ASurfaceId)
        Me.GeomId = newGeomId
        Me.SurfaceId = newSurfaceId
    End Sub
    Public Shared Operator =(a As GeometrySurfaceId, b As GeometrySurfaceId) As Boolean
        Return (a.GeomId = b.GeomId) And (a.SurfaceId = b.SurfaceId)
    End Operator
    Public Shared Operator <>(a As GeometrySurfaceId, b As GeometrySurfaceId) As Boolean
        Return Not a = b
    End Operator
End Structure
