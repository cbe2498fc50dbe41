Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.IO
Imports System.Xml.XPath

''' <summary>
''' The triangles of a CAD part's surfaces, each tagged with its surface number: the preview
''' drawn for the part, picked with the mouse and used to place surface refinements. Surfaces can
''' be selected and highlighted, and triangles nearer the viewer than a cutting depth hidden.
''' </summary>
Friend Class GeometryTriangulation

    ''' <summary>
    ''' One triangle: corners 1 to 3 (model units) and the number of its surface.
    ''' </summary>
    Friend Class TriangulationTriangle
        Private ReadOnly Corners(2) As VectorDouble
        Public ReadOnly SurfaceNumber As Integer
        ''' <summary>
        ''' Hidden by the cutting plane.
        ''' </summary>
        Public Clipped As Boolean

        Public Sub New(corner1 As VectorDouble, corner2 As VectorDouble, corner3 As VectorDouble, surfaceNumber As Integer)
            Corners(0) = corner1
            Corners(1) = corner2
            Corners(2) = corner3
            Me.SurfaceNumber = surfaceNumber
        End Sub

        ''' <summary>
        ''' Corner 1, 2 or 3.
        ''' </summary>
        Default Public ReadOnly Property Item(corner As Integer) As VectorDouble
            Get
                Return Corners(corner - 1)
            End Get
        End Property

        Public ReadOnly Property Area As Double
            Get
                Return Corners(1).Minus(Corners(0)).Cross(Corners(2).Minus(Corners(0))).Magnitude / 2
            End Get
        End Property

        Public ReadOnly Property Centroid As VectorDouble
            Get
                Return Corners(0).Plus(Corners(1)).Plus(Corners(2)).Times(1.0 / 3)
            End Get
        End Property

        ''' <summary>
        ''' Unit normal on the front side, following the corners' order.
        ''' </summary>
        Public ReadOnly Property Normal As VectorDouble
            Get
                Return Corners(1).Minus(Corners(0)).Cross(Corners(2).Minus(Corners(0))).Normalized
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Milliseconds the mesher is given to triangulate a part.
    ''' </summary>
    Public Shared ReadOnly ExtendedTimeOut As Integer = 600000

    Private ReadOnly _Items As New List(Of TriangulationTriangle)
    Private ReadOnly SelectedSurfaces As New HashSet(Of ASurfaceId)
    Private HighlightedSurface As ASurfaceId?
    Private AllHighlighted As Boolean

    Public ReadOnly Property Items As List(Of TriangulationTriangle)
        Get
            Return _Items
        End Get
    End Property

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A copy of existing: the same triangles, selection and highlight.
    ''' </summary>
    Public Sub New(existing As GeometryTriangulation)
        For Each t In existing._Items
            _Items.Add(New TriangulationTriangle(t(1), t(2), t(3), t.SurfaceNumber))
        Next
        SelectedSurfaces.UnionWith(existing.SelectedSurfaces)
        HighlightedSurface = existing.HighlightedSurface
        AllHighlighted = existing.AllHighlighted
    End Sub

#Region "Liml file"
    ''' <summary>
    ''' Reads the triangles from the current element of xpiter (the part's preview element):
    ''' its "triangulation" child holds one "tri" element per triangle, with the surface number in
    ''' attribute "s" and the nine corner coordinates as its text.
    ''' </summary>
    Public Sub New(xpiter As XPathNodeIterator)
        Dim nav = xpiter.Current.Clone()
        If Not nav.MoveToChild("triangulation", "") Then Return
        Dim tris = nav.SelectChildren("tri", "")
        While tris.MoveNext()
            Dim surface = CInt(tris.Current.GetAttribute("s", ""))
            Dim numbers = tris.Current.Value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
            If numbers.Length <> 9 Then Continue While
            _Items.Add(New TriangulationTriangle(New VectorDouble(numbers(0), numbers(1), numbers(2)), New VectorDouble(numbers(3), numbers(4), numbers(5)), New VectorDouble(numbers(6), numbers(7), numbers(8)), surface))
        End While
    End Sub

    Public Sub WriteLimlFile(ByRef writer As System.Xml.XmlWriter)
        writer.WriteStartElement("triangulation")
        For Each t In _Items
            writer.WriteStartElement("tri")
            writer.WriteAttributeString("s", t.SurfaceNumber.ToString(Globalization.CultureInfo.InvariantCulture))
            Dim numbers As New List(Of String)
            For corner = 1 To 3
                For Each value In {t(corner).X, t(corner).Y, t(corner).Z}
                    numbers.Add(value.ToString("R", Globalization.CultureInfo.InvariantCulture))
                Next
            Next
            writer.WriteString(String.Join(" ", numbers))
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub
#End Region

#Region "Making with the mesher"
    ''' <summary>
    ''' Triangulates the surfaces of a CAD file (millimetres) with the Netgen mesher, taking the
    ''' surface numbers from it. deflection is the largest gap allowed between a curved surface and
    ''' its triangles, relative to the curvature radius. The points are turned to model units and
    ''' moved by transform when one is given. Returns Nothing when the mesher fails or takes longer
    ''' than timeOut milliseconds.
    ''' </summary>
    Public Shared Function MakeTriangulationWithNetgen(fileName As String, timeOut As Integer, deflection As Double, transform As LittleMatrix, inverseTransform As LittleMatrix) As GeometryTriangulation
        Dim volFileName = CommonCode.TempFolder & "ngmeshed.vol"
        Dim settingsFileName = CommonCode.TempFolder & "meshparameters.txt"
        If File.Exists(volFileName) Then File.Delete(volFileName)

        ' A surface mesh only, first order triangles, with as many elements per radian of
        ' curvature as keep the chord within the deflection.
        Dim elementsPerCurve = 1 / (2 * Math.Acos(1 - Math.Min(Math.Max(deflection, 0.000001), 1)))
        Using stw = New StreamWriter(settingsFileName)
            For Each value In New Object() {1, 1.23E+125, 0, 0.5, 0.3, 1, elementsPerCurve, 0, 2.0, 0, 0, 1, 0, 3, 3, 0}
                stw.WriteLine(CStr(value))
            Next
        End Using

        Try
            Using mesher As New Process()
                mesher.StartInfo.FileName = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & CommonCode.NetGenPath
                mesher.StartInfo.Arguments = Chr(34) & fileName & Chr(34) & " " & Chr(34) & settingsFileName & Chr(34)
                mesher.StartInfo.WorkingDirectory = CommonCode.TempFolder
                mesher.StartInfo.UseShellExecute = False
                mesher.StartInfo.CreateNoWindow = True
                mesher.Start()
                If Not mesher.WaitForExit(timeOut) Then
                    mesher.Kill()
                    Return Nothing
                End If
                If mesher.ExitCode <> 0 Then Return Nothing
            End Using
        Catch ex As Exception
            DebugLog.GetInstance.AppendLine("Triangulation of " & fileName & " failed: " & ex.Message, DebugLog.LogLevel.Warn)
            Return Nothing
        End Try
        If Not File.Exists(volFileName) Then Return Nothing

        Dim volFile As New NetgenVolFile(volFileName)
        Dim points As New List(Of VectorDouble)
        points.Add(New VectorDouble)   'points are numbered from 1
        For i = 1 To volFile.NumberOfPoints
            points.Add(New VectorDouble(volFile(i).X / 1000, volFile(i).Y / 1000, volFile(i).Z / 1000))
        Next
        CommonUtilities.TransformPoints(volFile.NumberOfPoints, Function(i) points(i), Sub(i As Integer, v As VectorDouble) points(i) = v, transform)

        Dim result As New GeometryTriangulation
        For i = 1 To volFile.NumberOfSurfaceElements
            Dim links As Integer() = volFile.SurfaceElementLinks(i)
            If volFile.SurfaceElementNumLinks(i) < 3 Then Continue For
            result._Items.Add(New TriangulationTriangle(points(links(0)), points(links(1)), points(links(2)), volFile.SurfaceNumber(i)))
        Next
        Return result
    End Function
#End Region

#Region "Surfaces"
    Public Function TrianglesInSurface(surfaceNumber As Integer) As List(Of TriangulationTriangle)
        Return _Items.Where(Function(t) t.SurfaceNumber = surfaceNumber).ToList()
    End Function

    ''' <summary>
    ''' The surface numbers, in increasing order.
    ''' </summary>
    Public Function SurfaceNumbers() As List(Of Integer)
        Return _Items.Select(Function(t) t.SurfaceNumber).Distinct().OrderBy(Function(n) n).ToList()
    End Function

    ''' <summary>
    ''' The front side of every surface.
    ''' </summary>
    Public Function SurfaceIds() As List(Of ASurfaceId)
        Return SurfaceNumbers().Select(Function(n) New ASurfaceId(n, True)).ToList()
    End Function

    Public Function BoundingBox() As AxisAlignedBoundingBox
        Dim box As New AxisAlignedBoundingBox
        For Each t In _Items
            For corner = 1 To 3
                box.AddPoint(t(corner))
            Next
        Next
        Return box
    End Function

    Public Sub SelectSurface(surfaceId As ASurfaceId)
        SelectedSurfaces.Add(surfaceId)
    End Sub

    Public Sub DeSelectSurface(surfaceId As ASurfaceId)
        SelectedSurfaces.Remove(surfaceId)
    End Sub

    Public Sub DeSelectAll()
        SelectedSurfaces.Clear()
    End Sub

    ''' <summary>
    ''' Highlights one surface, or none when surfaceId is Nothing.
    ''' </summary>
    Public Sub HighlightSurface(surfaceId As ASurfaceId?)
        HighlightedSurface = surfaceId
        AllHighlighted = False
    End Sub

    Public Sub HighlightAll()
        AllHighlighted = True
    End Sub

    ''' <summary>
    ''' Hides the triangles nearer the viewer than the cutting depth: fraction 0 hides none, 1
    ''' all but the farthest, between them the cut moves evenly through the part's depth.
    ''' </summary>
    Public Sub ClipPlane(ByRef display As ViewSettings, ByRef fraction As Double)
        If _Items.Count = 0 Then Return
        Dim towardsViewer = New VectorDouble(display.UnProjectNormal(New Vector3(0, 0, 1)))
        Dim nearest = Double.MinValue, farthest = Double.MaxValue
        For Each t In _Items
            For corner = 1 To 3
                Dim depth = towardsViewer.Dot(t(corner))
                nearest = Math.Max(nearest, depth)
                farthest = Math.Min(farthest, depth)
            Next
        Next
        Dim cut = nearest - fraction * (nearest - farthest)
        For Each t In _Items
            t.Clipped = towardsViewer.Dot(t.Centroid) > cut
        Next
    End Sub
#End Region

#Region "Drawing and picking"
    ''' <summary>
    ''' Draws the visible triangles in color, selected surfaces in the selection colour and
    ''' highlighted ones in the highlight colour, moved by offset. Nothing is drawn when hidden.
    ''' </summary>
    Public Sub RenderGraphics(ByRef display As ViewSettings, slimDXDevice As Device, detailFactor As Double?, hidden As Boolean, color As Color, offset As VectorDouble)
        If hidden Then Return
        Dim vertices As New List(Of SlimDXCommon.VertexPositionNormalColor2)
        For Each t In _Items
            If t.Clipped Then Continue For
            Dim front As New ASurfaceId(t.SurfaceNumber, True)
            Dim shade As Integer = color.ToArgb()
            If AllHighlighted OrElse (HighlightedSurface.HasValue AndAlso HighlightedSurface.Value.SurfaceNumber = t.SurfaceNumber) Then
                shade = CommonCode.HighlightColor
            ElseIf SelectedSurfaces.Contains(front) OrElse SelectedSurfaces.Contains(New ASurfaceId(t.SurfaceNumber, False)) Then
                shade = CommonCode.CurrentSelectionColor
            End If
            Dim normal = t.Normal.ToVector3
            For corner = 1 To 3
                Dim v As SlimDXCommon.VertexPositionNormalColor2
                v.Position = t(corner).Plus(offset).ToVector3
                v.Normal = normal
                v.Color = shade
                vertices.Add(v)
            Next
        Next
        Dim buffer As New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, vertices.ToArray(), False)
        buffer.Render(True, True)
    End Sub

    ''' <summary>
    ''' The surface under the screen point (X, Y), nearest the viewer, among the triangles not
    ''' cut away, moved by offset. surfaceId tells which side of it faces the viewer; depth grows
    ''' towards the viewer. Returns False when the point is over no triangle.
    ''' </summary>
    Public Function FindSurfaceByPoint(displayInfo As ViewSettings, X As Single, Y As Single, ByRef depth As Single, ByRef surfaceId As ASurfaceId, offset As VectorDouble, Optional ByRef triangle As TriangleIntersection = Nothing) As Boolean
        Dim origin = displayInfo.UnProjectPoint(X, Y, 0.0F)
        Dim towardsViewer = displayInfo.UnProjectNormal(New Vector3(0, 0, 1))
        Dim found = False
        Dim best = Single.MinValue
        For Each t In _Items
            If t.Clipped Then Continue For
            Dim p0 = t(1).Plus(offset).ToVector3, p1 = t(2).Plus(offset).ToVector3, p2 = t(3).Plus(offset).ToVector3
            Dim u, v, distance As Single
            If CommonCode.RayTriangleIntersect(origin, towardsViewer, p0, p1, p2, u, v, distance) AndAlso distance > best Then
                best = distance
                found = True
                ' The front side faces the viewer when its normal points towards the viewer.
                surfaceId = New ASurfaceId(t.SurfaceNumber, CommonCode.FrontFacingTriangle(p0, p1, p2, towardsViewer))
                triangle = New TriangleIntersection
                triangle.Vertices(0) = p0
                triangle.Vertices(1) = p1
                triangle.Vertices(2) = p2
                triangle.U = u
                triangle.V = v
            End If
        Next
        If found Then depth = best
        Return found
    End Function
#End Region

End Class
