Partial Class MeshTools

#Region "Sweep"

    ''' <summary>
    ''' Sweeps the profile faces along the path, a chain of line elements: one layer of elements
    ''' per path element, as Extrude builds them. The profile keeps its place relative to the
    ''' path: it moves with the path and turns with the path's direction. When a guide path with
    ''' as many elements is given, the profile also turns about the path so that it keeps facing
    ''' the guide path. The path starts at its end nearest the profile; the guide path at its end
    ''' nearest the path's start.
    ''' </summary>
    Public Shared Sub Sweep(model As ModelData, profileFaces As List(Of AFace), pathFaces As List(Of AFace), guidePathFaces As List(Of AFace))
        Dim originatingFaceList As New List(Of AFace)(profileFaces)
        ExtrudeRemoveUnusableFaces(model, originatingFaceList, False)
        Dim originatingNodes = ExtrudeFindNodesFromFaces(model, originatingFaceList)
        If originatingNodes.Count = 0 Then Return

        Dim profileCenter As New VectorDouble(0, 0, 0)
        For Each nodeId In originatingNodes.Keys
            profileCenter = profileCenter.Plus(model.Mesh.Coordinates(nodeId))
        Next
        profileCenter = profileCenter.Times(1.0 / originatingNodes.Count)

        Dim path = SweepStations(model, pathFaces, profileCenter)
        If path Is Nothing Then
            ShowMsgBox("The path must be one unbranched chain of line elements.", vbOKOnly)
            Return
        End If
        Dim guide As List(Of VectorDouble) = Nothing
        If guidePathFaces IsNot Nothing AndAlso guidePathFaces.Count > 0 Then
            guide = SweepStations(model, guidePathFaces, path(0))
            If guide Is Nothing OrElse guide.Count <> path.Count Then
                ShowMsgBox("The guide path must be one unbranched chain of as many line elements as the path.", vbOKOnly)
                Return
            End If
        End If
        Dim numberOfElements = (path.Count - 1) \ 2

        ' A frame (tangent, up, side) at every half station. Up follows the guide path, or else is
        ' carried along the path by the smallest turn at each station.
        Dim tangents = SweepTangents(path)
        Dim ups As New List(Of VectorDouble)
        For station = 0 To path.Count - 1
            Dim up As VectorDouble
            If guide IsNot Nothing Then
                up = guide(station).Minus(path(station))
            ElseIf station = 0 Then
                up = ArbitraryOrthogonalVector(tangents(0))
            Else
                up = ups(station - 1)
            End If
            up = up.Minus(tangents(station).Times(up.Dot(tangents(station))))
            ' A guide point on the path's tangent line gives no direction; the last one is kept.
            If up.Magnitude = 0 Then up = If(station = 0, ArbitraryOrthogonalVector(tangents(0)), ups(station - 1))
            ups.Add(up.Normalized)
        Next

        For Each nodeId In originatingNodes.Keys
            Dim properties = originatingNodes(nodeId)
            ExtrudeCreateNodes(model, properties, numberOfElements)
            ' The node's place in the first frame.
            Dim offset = model.Mesh.Coordinates(nodeId).Minus(path(0))
            Dim side0 = tangents(0).Cross(ups(0))
            Dim a = offset.Dot(tangents(0)), b = offset.Dot(ups(0)), c = offset.Dot(side0)
            ' Quadratic nodes get a node at every half station, linear ones at whole stations.
            Dim stationStep = If(properties.Quadratic, 1, 2)
            For j = 1 To properties.NumberOfNewNodes
                Dim station = j * stationStep
                Dim side = tangents(station).Cross(ups(station))
                model.Mesh.Coordinates(properties.FirstNewNode + j - 1) = path(station).Plus(tangents(station).Times(a)).Plus(ups(station).Times(b)).Plus(side.Times(c))
            Next
        Next

        ExtrudeCreateElementsFromFaces(model, originatingFaceList, originatingNodes, 0, numberOfElements, True, False)
        ExtrudeDeleteOriginatingElements(model, originatingFaceList)
        CorrectCollapsed(model)
    End Sub

    ''' <summary>
    ''' The points of a chain of line elements at every half station, from the chain end nearest
    ''' startNear: corners at even indices, midside points (the LINE3 middle node, or halfway) at
    ''' odd ones. Nothing when the elements don't form one unbranched chain.
    ''' </summary>
    Private Shared Function SweepStations(model As ModelData, faces As IEnumerable(Of AFace), startNear As VectorDouble) As List(Of VectorDouble)
        ' Each segment: first corner, last corner, and middle node (0 for LINE2).
        Dim segments As New List(Of Integer())
        For Each elemId In faces.Select(Function(f) f.ElemID).Distinct
            Dim elem = model.Element(elemId)
            Select Case elem.Shape
                Case ShapeType.LINE2 : segments.Add({elem.Node(1), elem.Node(2), 0})
                Case ShapeType.LINE3 : segments.Add({elem.Node(1), elem.Node(3), elem.Node(2)})
            End Select
        Next
        If segments.Count = 0 Then Return Nothing

        Dim ends As New Dictionary(Of Integer, Integer)
        For Each s In segments
            For k = 0 To 1
                ends(s(k)) = If(ends.ContainsKey(s(k)), ends(s(k)), 0) + 1
            Next
        Next
        If ends.Values.Any(Function(count) count > 2) Then Return Nothing
        Dim chainEnds = ends.Where(Function(pair) pair.Value = 1).Select(Function(pair) pair.Key).ToList
        If chainEnds.Count <> 2 Then Return Nothing
        Dim current = If(model.Mesh.Coordinates(chainEnds(0)).DistanceFrom(startNear) <= model.Mesh.Coordinates(chainEnds(1)).DistanceFrom(startNear), chainEnds(0), chainEnds(1))

        Dim result As New List(Of VectorDouble) From {model.Mesh.Coordinates(current)}
        Dim unused As New List(Of Integer())(segments)
        While unused.Count > 0
            Dim s = unused.FirstOrDefault(Function(seg) seg(0) = current OrElse seg(1) = current)
            If s Is Nothing Then Return Nothing
            unused.Remove(s)
            Dim nextNode = If(s(0) = current, s(1), s(0))
            If s(2) > 0 Then
                result.Add(model.Mesh.Coordinates(s(2)))
            Else
                result.Add(model.Mesh.Coordinates(current).Plus(model.Mesh.Coordinates(nextNode)).Times(0.5))
            End If
            result.Add(model.Mesh.Coordinates(nextNode))
            current = nextNode
        End While
        Return result
    End Function

    ''' <summary>
    ''' Unit directions of the path at every half station: along the segment at the ends and the
    ''' midsides, the mean of the two segments at inner corners.
    ''' </summary>
    Private Shared Function SweepTangents(path As List(Of VectorDouble)) As List(Of VectorDouble)
        Dim numberOfSegments = (path.Count - 1) \ 2
        Dim segmentDirections As New List(Of VectorDouble)
        For s = 0 To numberOfSegments - 1
            segmentDirections.Add(path(2 * s + 2).Minus(path(2 * s)).Normalized)
        Next
        Dim result As New List(Of VectorDouble)
        For station = 0 To path.Count - 1
            Dim s = station \ 2
            If station Mod 2 = 1 Then
                result.Add(segmentDirections(s))
            ElseIf s = 0 Then
                result.Add(segmentDirections(0))
            ElseIf s = numberOfSegments Then
                result.Add(segmentDirections(numberOfSegments - 1))
            Else
                result.Add(segmentDirections(s - 1).Plus(segmentDirections(s)).Normalized)
            End If
        Next
        Return result
    End Function

#End Region

End Class
