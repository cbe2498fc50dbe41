' Computes one translation vector per part so parts can be drawn apart in an exploded view. Parts
' come either from mesh connectivity or from each existing geometry bounding box. Each constructor
' fills PartAABBs and MaxPartId and then runs ExplodeDense, which pads the boxes and repeatedly
' nudges overlapping pairs apart. NodeVector and GeomVector map an id through its part number to
' the stored vector.
Imports System.xml
Imports System.xml.schema
Imports System.Drawing.Drawing2D
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization.CultureInfo
Imports System.Windows.Forms

Class ExplodedView
    Dim NodeIdToPartId() As Integer
    Dim GeomIdToPartId As Dictionary(Of Integer, Integer)
    Dim MaxPartId As Integer
    Dim PartAABBs() As AxisAlignedBoundingBox
    Dim PartVectors() As VectorDouble 'vectors from mesh part bounding box min to exploeded bounding box min
    ''' <summary>
    ''' The explosion leaves gaps between parts.
    ''' Make it an 'explosion in a magazine rack' instead.
    ''' </summary>
    Private Sub ExplodeDense()

        'pad the bounding boxes
        ' Loop to jiggle to non-intersection
        ' Remember distances jiggled
        ' Find the centre as a volume-weighted tally

        For i = 1 To MaxPartId
            ' Each axis is padded by 20% of the smaller of the two sizes read for it, or of the
            ' larger when the smaller is under a tenth of it: sizes 5 and 1 pad 0.2, and sizes 20
            ' and 1 pad 4.
            Dim ax As VectorDouble
            For Each axis In CommonCode.AllAxes
                Dim a As Double = PartAABBs(i).Size()(axis, 1)
                Dim b As Double = PartAABBs(i).Size()(axis, 2)
                Dim major As Double = Math.Max(a, b)
                Dim minor As Double = Math.Min(a, b)
                If minor > (major / 10.0) Then
                    ax(axis, 0) = 0.2 * minor
                Else
                    ax(axis, 0) = 0.2 * major
                End If
            Next
            PartAABBs(i).AxisPad(ax)
        Next

        Dim centroid As New VectorDouble
        Dim totalVolumeForCentroid As Double = 0.0
        ' The centroid is the volume-weighted mean of the padded box centres; later moves are
        ' judged by distance from it.
        For i = 1 To MaxPartId
            Dim volume As Double = PartAABBs(i).Volume
            totalVolumeForCentroid += volume
            centroid = centroid.Plus(PartAABBs(i).Center.Times(volume))
        Next
        centroid = centroid.Times(1.0 / totalVolumeForCentroid)
        ' orgs(i) is only ever replaced by a new box and never altered in place, so PartAABBs
        ' keeps the padded starting boxes that the final vectors are measured from.
        Dim orgs() As AxisAlignedBoundingBox = CType(PartAABBs.Clone, AxisAlignedBoundingBox())
        Dim outerIterations As Integer = 0
        Dim maxP As Integer
        ' Passes repeat until one finds no intersecting pair, counted in maxP, or until 100 passes
        ' have run, so some overlap may remain.
        Do ' loop to stop intersections
            outerIterations += 1
            maxP = 0
            ' Displacements are gathered for the whole pass and applied only after all pairs are
            ' tested, so every pair in a pass sees the same boxes.
            Dim pads(MaxPartId) As VectorDouble
            For i = 1 To MaxPartId
                For j = i + 1 To MaxPartId
                    If orgs(i).Intersects(orgs(j)) Then
                        Dim vx, vy As Double
                        ' dir points from box i's centre to box j's; the per-axis depth is the
                        ' overlap on the side dir faces, and its dot product with dir gives the
                        ' overlap along dir.
                        Dim dir As VectorDouble = orgs(j).Center.Minus(orgs(i).Center).NormalizedReally()
                        Dim depth As New VectorDouble
                        For Each axis In CommonCode.AllAxes
                            If dir(axis, 0) > 0 Then
                                depth(axis, 0) = orgs(i).Max()(axis, 0) - orgs(j).Min()(axis, 0)
                            Else
                                depth(axis, 0) = orgs(i).Min()(axis, 0) - orgs(j).Max()(axis, 0)
                            End If
                        Next
                        Dim sep As Double = depth.Dot(dir)
                        ' Each step is a tenth of that overlap but at least 1% of the smaller
                        ' diagonal: an overlap of 2 with a smaller diagonal of 50 gives max(0.2,
                        ' 0.5) = 0.5.
                        sep *= 0.1
                        sep = Math.Max(sep, 0.01 * Math.Min(orgs(i).DiagonalSize, orgs(j).DiagonalSize))
                        Dim dist1 As Double = orgs(i).Center.Plus(dir.Times(-sep)).Minus(centroid).Magnitude
                        Dim dist2 As Double = orgs(j).Center.Plus(dir.Times(sep)).Minus(centroid).Magnitude

                        ' Only one part of the pair moves: the one whose move would leave it
                        ' farther from the centroid, so parts are pushed outward; on a tie, part j
                        ' moves.
                        If dist1 > dist2 Then
                            vx = sep
                            vy = 0.0
                        Else
                            vx = 0.0
                            vy = sep
                        End If
                        Dim vi As VectorDouble = dir.Times(-vx)
                        Dim vj As VectorDouble = dir.Times(vy)
                        pads(i) = pads(i).Plus(vi)
                        pads(j) = pads(j).Plus(vj)
                        maxP += 1
                    End If
                Next
            Next
            For i = 1 To MaxPartId ' pad under-extent in direction of vector
                Dim pp As VectorDouble = pads(i)
                Dim pbox As New AxisAlignedBoundingBox
                pbox.AddPoint(orgs(i).Min.Plus(pp))
                pbox.AddPoint(orgs(i).Max.Plus(pp))
                orgs(i) = pbox
            Next
        Loop Until maxP = 0 Or outerIterations >= 100

        ReDim PartVectors(MaxPartId)
        For i = 1 To MaxPartId 'Set vectors to the pad that fixed intersections, not any centroid-isation
            PartVectors(i) = orgs(i).Min.Minus(PartAABBs(i).Min)
        Next
    End Sub

    Public Function NodeVector(nodeId As Integer) As VectorDouble
        ' Nodes touching no element keep part 0, whose slot in PartVectors is never assigned.
        Return PartVectors(NodeIdToPartId(nodeId))
    End Function
    Public Function GeomVector(geomId As Integer) As VectorDouble
        If GeomIdToPartId.ContainsKey(geomId) Then
            Return PartVectors(GeomIdToPartId(geomId))
        Else
            Return Nothing
        End If
    End Function
    Public Sub New(mesh As MeshClass, model As ModelData)
        NodeIdToPartId = IdentifyParts(mesh, model)

        MaxPartId = 0
        For Each x In NodeIdToPartId
            MaxPartId = Math.Max(MaxPartId, x)
        Next

        Dim PartNodeIds(0 To MaxPartId) As List(Of Integer)

        ' Part numbers run consecutively from 1, so every PartNodeIds(i) with i >= 1 holds at
        ' least its seed node; index 0 gathers the nodes that have no elements.
        For nid = 1 To mesh.NumberOfNodes
            Dim m As Integer = NodeIdToPartId(nid)
            If PartNodeIds(m) Is Nothing Then
                PartNodeIds(m) = New List(Of Integer)
            End If
            PartNodeIds(m).Add(nid)
        Next
        ReDim PartAABBs(MaxPartId)
        For i = 1 To MaxPartId
            Dim nids As List(Of Integer) = PartNodeIds(i)
            Dim locs(0 To nids.Count - 1) As VectorDouble
            For j = 0 To nids.Count - 1
                locs(j) = mesh.Coordinates(nids(j))
            Next
            PartAABBs(i) = CommonUtilities.BoundingBox(locs)
        Next

        ExplodeDense()
    End Sub
    Public Sub New(geometryAabbs As Dictionary(Of Integer, AxisAlignedBoundingBox))
        GeomIdToPartId = New Dictionary(Of Integer, Integer)
        ' Only boxes that exist get part numbers, assigned 1, 2, ... in dictionary order; trailing
        ' slots stay unused when some boxes do not exist.
        ReDim PartAABBs(geometryAabbs.Count)
        Dim part As Integer = 0
        MaxPartId = 0
        For Each gid In geometryAabbs.Keys
            Dim bbox As AxisAlignedBoundingBox = geometryAabbs(gid)
            If bbox.Exists Then
                part += 1
                MaxPartId = part
                GeomIdToPartId(gid) = part
                PartAABBs(part) = bbox
            End If
        Next
        ExplodeDense()
    End Sub
    ''' <summary>
    ''' return each node's part
    ''' </summary>
    Private Function IdentifyParts(mesh As MeshClass, model As ModelData) As Integer()
        Dim part(0 To mesh.NumberOfNodes) As Integer
        Dim lastPart As Integer = 0
        ' Depth-first flood fill with an explicit stack: each unlabelled node that has elements
        ' seeds a new part number, and every node reached through a followed element takes that
        ' number.
        For nid = 1 To mesh.NumberOfNodes
            If part(nid) = 0 AndAlso mesh.ElementsConnectedToNode(nid).Count > 0 Then
                lastPart += 1
                Dim unexpanded As New Stack(Of Integer)
                part(nid) = lastPart
                unexpanded.Push(nid)
                While unexpanded.Count > 0
                    Dim current As Integer = unexpanded.Pop
                    For Each el In mesh.ElementsConnectedToNode(current)
                        ' Two-node elements whose material reports IsSpring6DofSpringDamperGap or
                        ' a Resistor EMType are not followed, so parts joined only by such
                        ' elements stay separate.
                        If mesh.Element(el).Shape = ShapeType.LINE2 Then
                            Dim med As MaterialProperties = model.Element(el).MaterialNeverNone
                            If med.IsSpring6DofSpringDamperGap Or med.EMType = MaterialTypeType.Resistor Then
                                Continue For
                            End If
                        End If
                        For p = 1 To mesh.Element(el).EType
                            Dim node As Integer = mesh.Element(el)(p)
                            If part(node) = 0 Then
                                part(node) = lastPart
                                unexpanded.Push(node)
                            End If
                        Next
                    Next
                End While
            End If
        Next
        Return part
    End Function
End Class
