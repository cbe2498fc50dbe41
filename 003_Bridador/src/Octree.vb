Imports SlimDX

''' <summary>
''' A cube of space that holds the things (IOctreeGeometricThing) lying in it, split into eight
''' smaller cubes where many things are held, so that the things along a ray are found without
''' testing them all.
''' </summary>
Friend Class Octree

    ''' <summary>
    ''' A cube holding more things than this is split, unless it is already this many levels
    ''' below the root.
    ''' </summary>
    Private Const MaxThingsPerNode As Integer = 16
    Private Const MaxDepth As Integer = 10

    Private ReadOnly Center As Vector3
    Private ReadOnly HalfWidth As Single
    Private ReadOnly Depth As Integer
    Private ReadOnly Things As New List(Of IOctreeGeometricThing)
    Private Children() As Octree

    ''' <summary>
    ''' The cube about center reaching halfLength along each axis.
    ''' </summary>
    Public Sub New(center As Vector3, halfLength As Single)
        Me.New(center, halfLength, 0)
    End Sub

    Private Sub New(center As Vector3, halfLength As Single, depth As Integer)
        Me.Center = center
        Me.HalfWidth = halfLength
        Me.Depth = depth
    End Sub

    ''' <summary>
    ''' Side length of the cube.
    ''' </summary>
    Public ReadOnly Property OverallWidth As Single
        Get
            Return 2 * HalfWidth
        End Get
    End Property

    ''' <summary>
    ''' Keeps thing if any of it lies in the cube, and tells whether it was kept.
    ''' </summary>
    Public Function TestAndAdd(thing As IOctreeGeometricThing) As Boolean
        If Not thing.ExistsInNode(Center, OverallWidth) Then Return False
        Things.Add(thing)
        Return True
    End Function

    ''' <summary>
    ''' Splits a crowded cube into eight: each thing lying wholly in one of them moves into it,
    ''' things across their borders stay here. The smaller cubes are split in turn.
    ''' </summary>
    Public Sub Split()
        If Things.Count <= MaxThingsPerNode OrElse Depth >= MaxDepth Then Return
        Dim quarter = HalfWidth / 2
        Dim newChildren(7) As Octree
        For i = 0 To 7
            Dim offset As New Vector3(If((i And 1) = 0, -quarter, quarter), If((i And 2) = 0, -quarter, quarter), If((i And 4) = 0, -quarter, quarter))
            newChildren(i) = New Octree(Center + offset, quarter, Depth + 1)
        Next
        Dim staying As New List(Of IOctreeGeometricThing)
        Dim moved As Boolean = False
        For Each thing In Things
            Dim home As Octree = Nothing
            For Each child In newChildren
                If thing.FullyWithinNode(child.Center, child.OverallWidth) Then
                    home = child
                    Exit For
                End If
            Next
            If home Is Nothing Then
                staying.Add(thing)
            Else
                home.Things.Add(thing)
                moved = True
            End If
        Next
        ' Nothing fits a smaller cube, so splitting would only add empty cubes.
        If Not moved Then Return
        Things.Clear()
        Things.AddRange(staying)
        Children = newChildren
        For Each child In Children
            child.Split()
        Next
    End Sub

    ''' <summary>
    ''' The things held in every cube that the ray from origin along direction passes through.
    ''' These include every thing the ray hits, and may include some it misses.
    ''' </summary>
    Public Function RayIntersection(origin As Vector3, direction As Vector3) As List(Of IOctreeGeometricThing)
        Dim result As New List(Of IOctreeGeometricThing)
        CollectAlongRay(origin, direction, result)
        Return result
    End Function

    Private Sub CollectAlongRay(origin As Vector3, direction As Vector3, result As List(Of IOctreeGeometricThing))
        Dim half As New Vector3(HalfWidth, HalfWidth, HalfWidth)
        If Not RayHitsBox(origin, direction, Center - half, Center + half) Then Return
        result.AddRange(Things)
        If Children IsNot Nothing Then
            For Each child In Children
                child.CollectAlongRay(origin, direction, result)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Whether the ray from origin along direction (the half line, origin included) meets the
    ''' axis-aligned box from boxMin to boxMax, edges included.
    ''' </summary>
    Public Shared Function RayHitsBox(origin As Vector3, direction As Vector3, boxMin As Vector3, boxMax As Vector3) As Boolean
        Dim tNear As Double = 0
        Dim tFar As Double = Double.PositiveInfinity
        Dim o = {origin.X, origin.Y, origin.Z}
        Dim d = {direction.X, direction.Y, direction.Z}
        Dim lo = {boxMin.X, boxMin.Y, boxMin.Z}
        Dim hi = {boxMax.X, boxMax.Y, boxMax.Z}
        For axis = 0 To 2
            If d(axis) = 0 Then
                ' Parallel to these faces: inside the slab or never.
                If o(axis) < lo(axis) OrElse o(axis) > hi(axis) Then Return False
            Else
                Dim t1 = (CDbl(lo(axis)) - o(axis)) / d(axis)
                Dim t2 = (CDbl(hi(axis)) - o(axis)) / d(axis)
                tNear = Math.Max(tNear, Math.Min(t1, t2))
                tFar = Math.Min(tFar, Math.Max(t1, t2))
                If tNear > tFar Then Return False
            End If
        Next
        Return True
    End Function

End Class
