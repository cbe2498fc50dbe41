''' <summary>
''' Turns finite-element geometry into triangle-list vertices: solid beams from cross-section
''' outlines, thick shells from offset layers, plain element faces, and line elements as
''' screen-facing quads carrying spring, damper, gap and other symbols. Every face path ends in
''' MakeFacet, which triangulates a point set through FacetTriangles, writes colour, averaged
''' normals and contour texture coordinates, and advances a shared ByRef vertex position.
''' ElementFaceCache carries per-element beam points, shell points, material and a scratch buffer
''' between face calls until the element id changes. Line symbols pass through
''' TransformSpecialLinePoints and then ThickLine. SomeElementFaces drives all of this for a face
''' list and wraps the result in a vertex buffer.
''' </summary>
Friend Class ElementFacesForRendering
    Public Const ExtraThickness As Double = 10
    Public Const NormalThickness As Double = 3

    ''' <summary>
    ''' Selects what MakeSpecialLineElement draws for a line element: Plain and Plain3 draw only the
    ''' line, Truss and Truss3 add an octagon at each end, and the remaining values draw a named
    ''' symbol shape on or beside the line.
    ''' </summary>
    Private Enum SpecialLineSymbol
        Resistor
        Spring
        Damper
        Gap
        Truss
        Truss3
        Plain
        Plain3
        SixDofSpring
        Cbush
    End Enum

    ''' <summary>
    ''' Triangulations indexed by facet shape, the number of points in a polygon handed to
    ''' MakeFacet. Each triple lists indices into that point array, and the array length is the
    ''' triangle-list vertex count: 3, 6, 12, 18 and 24 for shapes 3, 4, 6, 8 and 9. Nothing entries
    ''' mark shapes with no triangulation. In shapes 6, 8 and 9 the even positions are corner tips,
    ''' each cut off by one triangle, while the odd positions form an inner polygon that shape 6
    ''' fills with one triangle, shape 8 with two, and shape 9 by fanning around centre point 8.
    ''' </summary>
    Private Shared ReadOnly FacetTriangles As Integer()() =
            {Nothing, Nothing, Nothing, New Integer() {2, 1, 0}, New Integer() {3, 1, 0, 3, 2, 1},
             Nothing, New Integer() {5, 1, 0, 4, 3, 5, 3, 2, 1, 5, 3, 1},
             Nothing, New Integer() {7, 1, 0, 3, 2, 1, 5, 4, 3, 7, 6, 5, 7, 5, 1, 5, 3, 1},
             New Integer() {1, 7, 0, 3, 1, 2, 5, 3, 4, 7, 5, 6, 7, 1, 8, 1, 3, 8, 3, 5, 8, 5, 7, 8}}

    ''' <summary>
    ''' Facet point lists for a TRI3 shell drawn with thickness, indexed by faceID and pointing into
    ''' the 1-based array built by ThickShellPoints. Faces 1 to 3 are side walls that pair
    ''' first-layer points (1-3) with the matching second-layer points (4-6). Face 5 is the second
    ''' layer in reverse order and face 6 is the first layer. Index 4 is Nothing because a triangle
    ''' has only three sides. The length of each list becomes the facet shape passed to MakeFacet.
    ''' </summary>
    Private Shared ReadOnly ThickShellFacetsTri3 As Integer()() =
            {Nothing, New Integer() {1, 4, 5, 2}, New Integer() {2, 5, 6, 3}, New Integer() {3, 6, 4, 1},
             Nothing, New Integer() {6, 5, 4}, New Integer() {1, 2, 3}}
    ''' <summary>
    ''' TRI6 counterpart. Side faces are eight-point facets running corner, midside, corner on the
    ''' first layer (1-3, 7-9), then through the mid-surface corner points (10-12) and the second
    ''' layer (4-6, 13-15), so a curved side wall is drawn with shape 8. Faces 5 and 6 are six-point
    ''' facets on the two layers.
    ''' </summary>
    Private Shared ReadOnly ThickShellFacetsTri6 As Integer()() =
            {Nothing, New Integer() {2, 7, 1, 10, 4, 13, 5, 11}, New Integer() {3, 8, 2, 11, 5, 14, 6, 12},
             New Integer() {1, 9, 3, 12, 6, 15, 4, 10}, Nothing, New Integer() {4, 15, 6, 14, 5, 13},
             New Integer() {1, 7, 2, 8, 3, 9}}
    ''' <summary>
    ''' QUAD4 counterpart. Faces 1 to 4 are four-point side walls joining first-layer points 1-4
    ''' with second-layer points 5-8. Face 5 is the second layer listed in reverse and face 6 is the
    ''' first layer.
    ''' </summary>
    Private Shared ReadOnly ThickShellFacetsQuad4 As Integer()() =
            {Nothing, New Integer() {1, 5, 6, 2}, New Integer() {2, 6, 7, 3}, New Integer() {3, 7, 8, 4},
             New Integer() {4, 8, 5, 1}, New Integer() {8, 7, 6, 5}, New Integer() {1, 2, 3, 4}}
    ''' <summary>
    ''' QUAD8 counterpart. Side walls are eight-point facets, as for TRI6, built from first-layer
    ''' corners 1-4 and midsides 9-12, mid-surface corners 13-16, and second-layer corners 5-8 and
    ''' midsides 17-20. Faces 5 and 6 have nine points, ending with the layer's centre point 22 or
    ''' 21, so they use the shape-9 triangulation with its centre fan.
    ''' </summary>
    Private Shared ReadOnly ThickShellFacetsQuad8 As Integer()() = {Nothing,
                                                                    New Integer() {2, 9, 1, 13, 5, 17, 6, 14},
                                                                    New Integer() {3, 10, 2, 14, 6, 18, 7, 15},
                                                                    New Integer() {4, 11, 3, 15, 7, 19, 8, 16},
                                                                    New Integer() {1, 12, 4, 16, 8, 20, 5, 13},
                                                                    New Integer() {5, 17, 6, 18, 7, 19, 8, 20, 22},
                                                                    New Integer() {1, 12, 4, 11, 3, 10, 2, 9, 21}}

    ''' <summary>
    ''' Writes one triangle into three consecutive slots starting at VertexIndex, all in the same
    ''' colour. With calcNormals, the flat normal from TriangleNormal is copied to all three;
    ''' otherwise the slots keep whatever normals they already held. The array is not grown here, so
    ''' the caller must ensure VertexIndex + 2 is in range; MakeFacet does this before its loop.
    ''' </summary>
    Public Shared Sub MakeTriangleWithVectors(ByRef Pt1 As SlimDX.Vector3, ByRef Pt2 As SlimDX.Vector3, ByRef Pt3 As SlimDX.Vector3, ByRef blankColor As Integer, ByRef Vertices As SlimDXCommon.VertexPositionNormalColorTexture2(), VertexIndex As Integer, calcNormals As Boolean)
        If calcNormals Then
            Dim N As SlimDX.Vector3 = TriangleNormal(Pt1, Pt2, Pt3)
            Vertices(VertexIndex + 0).normal = N
            Vertices(VertexIndex + 1).normal = N
            Vertices(VertexIndex + 2).normal = N
        End If
        Vertices(VertexIndex + 0).position = Pt1
        Vertices(VertexIndex + 1).position = Pt2
        Vertices(VertexIndex + 2).position = Pt3
        Vertices(VertexIndex + 0).color = blankColor
        Vertices(VertexIndex + 1).color = blankColor
        Vertices(VertexIndex + 2).color = blankColor
    End Sub

    ''' <summary>
    ''' Face normal from the cross product of (Pt3 − Pt2) and (Pt3 − Pt1). Example: Pt1 (0,0,0), Pt2
    ''' (1,0,0) and Pt3 (0,1,0) give (−1,1,0) × (0,1,0) = (0,0,−1). Points listed anticlockwise when
    ''' seen from +Z therefore yield a normal toward −Z, and swapping any two points flips the sign.
    ''' </summary>
    Private Shared Function TriangleNormal(ByRef Pt1 As SlimDX.Vector3, ByRef Pt2 As SlimDX.Vector3, ByRef Pt3 As SlimDX.Vector3) As SlimDX.Vector3
        Dim V1 As SlimDX.Vector3 = SlimDX.Vector3.Subtract(Pt3, Pt2)
        Dim V2 As SlimDX.Vector3 = SlimDX.Vector3.Subtract(Pt3, Pt1)
        Dim N As SlimDX.Vector3 = SlimDX.Vector3.Cross(V1, V2)
        'Fix for very small normal vectors
        If Math.Abs(N.X) < 1 And Math.Abs(N.Y) < 1 And Math.Abs(N.Z) < 1 Then N = SlimDX.Vector3.Multiply(N, 1.0E+12F)
        ' The scale-up above triggers only when every component is below 1. It leaves the
        ' direction unchanged, so the unit result equals that of normalising the raw product. A
        ' cross product of exactly zero stays zero.
        Return SlimDX.Vector3.Normalize(N)
    End Function

    ''' <summary>
    ''' Number of triangle-list vertices MakeFacet writes for a facet shape, three per triangle in
    ''' FacetTriangles; shape 4 gives 6 and shape 9 gives 24. Out-of-range shapes and those with no
    ''' triangulation (0, 1, 2, 5, 7) return 0, which callers treat as nothing to draw.
    ''' </summary>
    Public Shared Function VerticesInFacet(facetShape As Integer) As Integer
        If 0 <= facetShape AndAlso facetShape < FacetTriangles.Length AndAlso FacetTriangles(facetShape) IsNot Nothing Then
            Return FacetTriangles(facetShape).Length
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Core emitter that every face path ends in. It takes the polygon points P in the order
    ''' FacetTriangles expects, writes VerticesInFacet(FaceShape) vertices at VertexIndex, and
    ''' advances VertexIndex by that count. Vertices is ByRef because the array may be reallocated
    ''' here. FaceNo is ByRef because each textured facet consumes the next cell of the contour
    ''' texture. P may be a longer scratch array; only the indices the triangulation names are read.
    ''' </summary>
    Private Shared Sub MakeFacet(ByRef blankColor As Integer, ByRef Vertices As SlimDXCommon.VertexPositionNormalColorTexture2(), ByRef VertexIndex As Integer, ByRef FaceShape As Integer, ByRef FaceNo As Integer, ContourRes As Integer, FirstVertexInTexture As Integer(), calcNormals As Boolean, ParamArray P As SlimDX.Vector3())
        'ContourRes is the resolution of the contour texture
        'if ContourRes>1 then spacing for texture coordinates is 1/ContourRes
        'if ContourRes=0 then solid texture is assumed, so tvs are all either 0 or 1
        Dim Spacing As Integer
        ' Example: ContourRes 64 gives Spacing 4 (integer division, 256 \ 64), so a block holds 16
        ' cells, each 0.25 wide in tu and tv. Any non-positive value falls back to a single cell.
        If ContourRes > 0 Then
            Spacing = 256 \ ContourRes
        Else
            Spacing = 1
        End If
        Dim NumVerticesInFacet As Integer = VerticesInFacet(FaceShape)
        'is bounds checking (required to avoid exceptions) really neccessary for performance, as accuracy checking of tex coords are valuable for testing
        If VertexIndex + NumVerticesInFacet > Vertices.Length Then
            ' Grows the caller's array to twice its length or to the exact size needed, whichever
            ' is larger. ReDim takes an upper bound, so the new length is one more than that
            ' value. Because Vertices is ByRef, the caller sees the new array.
            ReDim Preserve Vertices(Math.Max(Vertices.Length * 2, VertexIndex + NumVerticesInFacet))
        End If
        ' Each triangle is first written with calcNormals False. When normals are wanted, the
        ' per-triangle unit normals are summed instead, and one shared normal is applied to the
        ' whole facet afterwards, so a curved facet is shaded as a single patch rather than per
        ' triangle.
        If NumVerticesInFacet > 0 Then
            Dim triangles As Integer() = FacetTriangles(FaceShape)
            Dim Normal As New SlimDX.Vector3
            ' Step 3 walks the triangulation one triple at a time; n is also the offset of that
            ' triangle's first vertex, so vertex order matches the table exactly.
            For n As Integer = 0 To NumVerticesInFacet - 1 Step 3
                Dim Pt1 As SlimDX.Vector3 = P(triangles(n))
                Dim Pt2 As SlimDX.Vector3 = P(triangles(n + 1))
                Dim Pt3 As SlimDX.Vector3 = P(triangles(n + 2))
                MakeTriangleWithVectors(Pt1, Pt2, Pt3, blankColor, Vertices, VertexIndex + n, False)
                If calcNormals Then Normal += TriangleNormal(Pt1, Pt2, Pt3)
            Next
            If calcNormals Then
                ' 3 / NumVerticesInFacet is one over the triangle count, so this is the mean of
                ' the triangle normals; a quad (6 vertices, 2 triangles) is scaled by 0.5. The
                ' mean is not renormalised, so its length is below 1 when the triangles are not
                ' coplanar.
                Dim averageNormal = SlimDX.Vector3.Multiply(Normal, CSng(3 / NumVerticesInFacet))
                For n = VertexIndex To VertexIndex + NumVerticesInFacet - 1
                    Vertices(n).normal = averageNormal
                Next
            End If
        End If

        Dim Refnode As Integer
        Dim tu, tv As Integer
        ' Texture coordinates are written only when a FirstVertexInTexture array is supplied;
        ' without it, tu and tv are left untouched and FaceNo does not advance. FaceNo is split
        ' into a block and a cell: Refnode = FaceNo \ Spacing², and the remainder gives tu and tv.
        ' Example with Spacing 4: FaceNo 21 gives Refnode 1 and remainder 5, so tu 1 and tv 1, and
        ' the facet samples the cell from 0.25 to 0.5 in both directions.
        If FirstVertexInTexture IsNot Nothing Then
            Dim FacetsPerFace As Integer = Spacing * Spacing
            Refnode = FaceNo \ FacetsPerFace
            tu = (FaceNo Mod FacetsPerFace) \ Spacing
            tv = FaceNo Mod FacetsPerFace Mod Spacing
            ' The first cell of each block (tu = 0 and tv = 0) records where that block's vertices
            ' start, provided the array is long enough for Refnode. Later facets in the same block
            ' are not recorded. With Spacing 1, every facet is the first cell of its own block.
            If FirstVertexInTexture IsNot Nothing AndAlso
               UBound(FirstVertexInTexture) >= Refnode AndAlso
               tu = 0 And tv = 0 Then 'keep track of where node starts in the texture
                'Note firstVertexInThisTexture is reset for each plot - in Render() call
                FirstVertexInTexture(Refnode) = VertexIndex
            End If
            ' Advancing the shared counter makes the next MakeFacet call, possibly for another
            ' face or another section piece, sample the next cell.
            FaceNo += 1

            ' Each case gives every triangle-list vertex the texture corner matching its polygon
            ' point, so a point gets the same coordinate in every triangle it belongs to. For
            ' shape 4 this works out as P0 → (tu, tv+1), P1 → (tu, tv), P2 → (tu+1, tv) and P3 →
            ' (tu+1, tv+1), all divided by Spacing. The vertex order in each case must follow
            ' FacetTriangles exactly; changing one table without the other scrambles the contour.
            Select Case FaceShape
                Case 3
                    Vertices(VertexIndex + 0).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 1).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 2).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 0).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 1).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 2).tv = CSng(tv / Spacing)
                Case 4
                    Vertices(VertexIndex + 0).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 1).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 2).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 3).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 4).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 5).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 0).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 1).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 2).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 3).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 4).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 5).tv = CSng(tv / Spacing)
                ' Six-point triangle: corners P0, P2 and P4 map to (tu, tv), (tu+1, tv) and (tu,
                ' tv+1), and midpoints P1, P3 and P5 map to the halfway points between them, so
                ' the triangle covers half of its cell.
                Case 6
                    Vertices(VertexIndex + 0).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 1).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 2).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 3).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 4).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 5).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 6).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 7).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 8).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 9).tu = CSng((tu + 0) / Spacing)
                    Vertices(VertexIndex + 10).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 11).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 0).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 1).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 2).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 3).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 4).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 5).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 6).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 7).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 8).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 9).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 10).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 11).tv = CSng(tv / Spacing)
                ' Eight-point facet: corners P0, P2, P4 and P6 go to the four cell corners (P0 →
                ' (tu, tv+1), P2 → (tu, tv), P4 → (tu+1, tv), P6 → (tu+1, tv+1)), and the odd
                ' points go to the edge midpoints between them, matching the six triangles of
                ' FacetTriangles(8).
                Case 8
                    Vertices(VertexIndex + 0).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 1).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 2).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 3).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 4).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 5).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 6).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 7).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 8).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 9).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 10).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 11).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 12).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 13).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 14).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 15).tu = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 16).tu = CSng((tu + 0.5) / Spacing)
                    Vertices(VertexIndex + 17).tu = CSng(tu / Spacing)
                    Vertices(VertexIndex + 0).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 1).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 2).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 3).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 4).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 5).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 6).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 7).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 8).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 9).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 10).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 11).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 12).tv = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 13).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 14).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 15).tv = CSng((tv + 0.5) / Spacing)
                    Vertices(VertexIndex + 16).tv = CSng(tv / Spacing)
                    Vertices(VertexIndex + 17).tv = CSng((tv + 0.5) / Spacing)
                ' Nine-point facet: T9U1 to T9U3 and T9V1 to T9V3 are the cell's start, middle and
                ' end in each direction. Corners take start or end values, edge midpoints take one
                ' middle value, and centre point P8 takes the middle in both. Example: vertex 14,
                ' the third point of triangle (7, 1, 8), gets (T9U2, T9V2).
                Case 9
                    Dim T9U1 As Single = CSng(tu / Spacing)
                    Dim T9U2 As Single = CSng((tu + 0.5) / Spacing)
                    Dim T9U3 As Single = CSng((tu + 1) / Spacing)
                    Vertices(VertexIndex + 0).tu = T9U2
                    Vertices(VertexIndex + 1).tu = T9U1
                    Vertices(VertexIndex + 2).tu = T9U1
                    Vertices(VertexIndex + 3).tu = T9U3
                    Vertices(VertexIndex + 4).tu = T9U2
                    Vertices(VertexIndex + 5).tu = T9U3
                    Vertices(VertexIndex + 6).tu = T9U2
                    Vertices(VertexIndex + 7).tu = T9U3
                    Vertices(VertexIndex + 8).tu = T9U3
                    Vertices(VertexIndex + 9).tu = T9U1
                    Vertices(VertexIndex + 10).tu = T9U2
                    Vertices(VertexIndex + 11).tu = T9U1
                    Vertices(VertexIndex + 12).tu = T9U1
                    Vertices(VertexIndex + 13).tu = T9U2
                    Vertices(VertexIndex + 14).tu = T9U2
                    Vertices(VertexIndex + 15).tu = T9U2
                    Vertices(VertexIndex + 16).tu = T9U3
                    Vertices(VertexIndex + 17).tu = T9U2
                    Vertices(VertexIndex + 18).tu = T9U3
                    Vertices(VertexIndex + 19).tu = T9U2
                    Vertices(VertexIndex + 20).tu = T9U2
                    Vertices(VertexIndex + 21).tu = T9U2
                    Vertices(VertexIndex + 22).tu = T9U1
                    Vertices(VertexIndex + 23).tu = T9U2
                    Dim T9V1 As Single = CSng(tv / Spacing)
                    Dim T9V2 As Single = CSng((tv + 0.5) / Spacing)
                    Dim T9V3 As Single = CSng((tv + 1) / Spacing)
                    Vertices(VertexIndex + 0).tv = T9V3
                    Vertices(VertexIndex + 1).tv = T9V2
                    Vertices(VertexIndex + 2).tv = T9V3
                    Vertices(VertexIndex + 3).tv = T9V2
                    Vertices(VertexIndex + 4).tv = T9V3
                    Vertices(VertexIndex + 5).tv = T9V3
                    Vertices(VertexIndex + 6).tv = T9V1
                    Vertices(VertexIndex + 7).tv = T9V2
                    Vertices(VertexIndex + 8).tv = T9V1
                    Vertices(VertexIndex + 9).tv = T9V2
                    Vertices(VertexIndex + 10).tv = T9V1
                    Vertices(VertexIndex + 11).tv = T9V1
                    Vertices(VertexIndex + 12).tv = T9V2
                    Vertices(VertexIndex + 13).tv = T9V3
                    Vertices(VertexIndex + 14).tv = T9V2
                    Vertices(VertexIndex + 15).tv = T9V3
                    Vertices(VertexIndex + 16).tv = T9V2
                    Vertices(VertexIndex + 17).tv = T9V2
                    Vertices(VertexIndex + 18).tv = T9V2
                    Vertices(VertexIndex + 19).tv = T9V1
                    Vertices(VertexIndex + 20).tv = T9V2
                    Vertices(VertexIndex + 21).tv = T9V1
                    Vertices(VertexIndex + 22).tv = T9V2
                    Vertices(VertexIndex + 23).tv = T9V2
            End Select
        End If
        ' Advances even when no texture coordinates were written, and by 0 for shapes without a
        ' triangulation, so callers can compare positions before and after to tell whether
        ' anything was drawn.
        VertexIndex += NumVerticesInFacet
    End Sub

    ''' <summary>
    ''' Draws one face of a line element as a solid beam built from its cross-section outline.
    ''' faceID 1 is the side wall along the length, 2 is the cap at the first node, 3 is the cap at
    ''' the far end, and any other value draws nothing. Outline points come from SolidBeamPoints
    ''' through the cache, so later faces of the same element reuse them.
    ''' </summary>
    Private Shared Sub SolidBeamFace(Model As ModelData, thisElement As ElementWrapper, ByRef VertexPos As Integer, ContourRes As Integer, FirstVertexInTexture As Integer(), ByRef FaceNo As Integer, faceID As Integer, ByRef TextureVertices As SlimDXCommon.VertexPositionNormalColorTexture2(), blankColor As Integer, material As MaterialProperties, calcNormals As Boolean, pose As ElementPose, cache As ElementFaceCache)
        If pose Is Nothing Then Return ' Node not solved

        ' Cache fields are passed ByRef, so the arrays SolidBeamPoints allocates land directly in
        ' the cache. The flag then stops faces 2 and 3 of the same element from rebuilding them.
        If Not cache.HaveBeamPoints Then
            SolidBeamPoints(Model, thisElement, cache.BeamCoordsN1, cache.BeamCoordsEnd, cache.BeamCoordsMidside, material, pose)
            cache.HaveBeamPoints = True
        End If

        Dim BeamCoordsN1 As SlimDX.Vector3() = cache.BeamCoordsN1
        Dim BeamCoordsEnd As SlimDX.Vector3() = cache.BeamCoordsEnd
        Dim BeamCoordsMidside As SlimDX.Vector3() = cache.BeamCoordsMidside

        ' Only these ten section types produce vertices; for any other type the outline is still
        ' prepared above, but nothing is added.
        If material.GeometricType = MaterialTypeType.CSection _
        Or material.GeometricType = MaterialTypeType.TSection _
        Or material.GeometricType = MaterialTypeType.LSection _
        Or material.GeometricType = MaterialTypeType.LSectionAxisAligned _
        Or material.GeometricType = MaterialTypeType.ISection _
        Or material.GeometricType = MaterialTypeType.RectangularBar _
        Or material.GeometricType = MaterialTypeType.RectangularTube _
        Or material.GeometricType = MaterialTypeType.CircularBar _
        Or material.GeometricType = MaterialTypeType.CircularTube _
        Or material.GeometricType = MaterialTypeType.UniformGeneralSection Then
            Dim numFaces As Integer = cache.BeamNumFaces
            ' A negative count is the cache's reset marker. The count comes from the section; only
            ' the return value of BeamCornersStressPoints is kept, and the filled 26-entry array
            ' is discarded.
            If numFaces < 0 Then
                Dim cornerPointNumbers = New Integer(25) {}
                Dim beamSection As New BeamSection(material)
                numFaces = beamSection.BeamCornersStressPoints(cornerPointNumbers)
                cache.BeamNumFaces = numFaces
            End If

            Dim scratch = cache.Scratch

            ' Side wall: one facet per outline edge from point n−1 to point n, for n = 1 to
            ' numFaces, so the outline arrays need at least numFaces + 1 points. Each facet
            ' consumes one FaceNo cell.
            If faceID = 1 Then 'USE NUMBERS AS SHORT CIRCUITS
                For n As Integer = 1 To numFaces
                    ' Three-node beams run each edge strip through the midside outline. Corners
                    ' N1(n−1), End(n−1), End(n) and N1(n) sit at the even positions of the
                    ' eight-point facet, and the midside outline points sit at positions 1 and 5.
                    ' Positions 3 and 7 are averages of the two outline points at each end, for
                    ' example (End(n−1) + End(n)) / 2.
                    If thisElement.Shape = ShapeType.LINE3 Then
                        'since there are 1+numfaces*2 points, 3 faces are made, from the 3 end face points (n, n+numfaces, and n+1+numfaces)
                        'and the first face is between the 2 lines along one edge with face between end points being triangles (in the same 3-face beam)!
                        scratch(0) = BeamCoordsN1(n - 1 + 0)
                        scratch(1) = BeamCoordsMidside(n - 1 + 0)
                        scratch(2) = BeamCoordsEnd(n - 1 + 0)
                        scratch(3) = (BeamCoordsEnd(n - 1 + 0) + BeamCoordsEnd(n - 1 + 1)) / 2
                        scratch(4) = BeamCoordsEnd(n - 1 + 1)
                        scratch(5) = BeamCoordsMidside(n - 1 + 1)
                        scratch(6) = BeamCoordsN1(n - 1 + 1)
                        scratch(7) = (BeamCoordsN1(n - 1 + 0) + BeamCoordsN1(n - 1 + 1)) / 2
                        MakeFacet(blankColor, TextureVertices, VertexPos, 8, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, scratch)
                    Else
                        ' Two-node beams use a plain quad End(n−1), End(n), N1(n), N1(n−1) per
                        ' edge, reusing the cache's scratch buffer for the four points.
                        scratch(0) = BeamCoordsEnd(n - 1 + 0)
                        scratch(1) = BeamCoordsEnd(n - 1 + 1)
                        scratch(2) = BeamCoordsN1(n - 1 + 1)
                        scratch(3) = BeamCoordsN1(n - 1 + 0)
                        MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, scratch)
                    End If
                Next
            Else

                ' Caps split each section outline into quads by listing outline indices directly,
                ' so these lists depend on the point order GraphicsCorners returns for each
                ' section type. Tubes pair opposite points: CircularTube quads join k and k+1 with
                ' 24−k and 25−k for k = 0 to 11, treating its 26 points as two facing rows of 13.
                ' CircularBar does the same with 12 points in two rows of 6, giving five quads.
                Select Case faceID
                    Case 2
                        'the CSection, TSectionCSection have 4 corners and the edge and end points can use the same contour and material numbers
                        Select Case material.GeometricType
                            Case MaterialTypeType.CSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(3))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(8), BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(7))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(4), BeamCoordsN1(5), BeamCoordsN1(6), BeamCoordsN1(7))
                            Case MaterialTypeType.TSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(7))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(6), BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(5))
                            Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(3))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(6), BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(5))
                            Case MaterialTypeType.ISection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(11))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(10), BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(9))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(8), BeamCoordsN1(5), BeamCoordsN1(6), BeamCoordsN1(7))
                            Case MaterialTypeType.RectangularBar, MaterialTypeType.UniformGeneralSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(3))
                            Case MaterialTypeType.RectangularTube
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(8), BeamCoordsN1(9))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(7), BeamCoordsN1(8))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(2), BeamCoordsN1(3), BeamCoordsN1(6), BeamCoordsN1(7))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(4), BeamCoordsN1(5), BeamCoordsN1(6), BeamCoordsN1(3))
                            Case MaterialTypeType.CircularBar
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(10), BeamCoordsN1(11))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(9), BeamCoordsN1(10))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(2), BeamCoordsN1(3), BeamCoordsN1(8), BeamCoordsN1(9))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(7), BeamCoordsN1(8))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(4), BeamCoordsN1(5), BeamCoordsN1(6), BeamCoordsN1(7))
                            Case MaterialTypeType.CircularTube
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(0), BeamCoordsN1(1), BeamCoordsN1(24), BeamCoordsN1(25))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(1), BeamCoordsN1(2), BeamCoordsN1(23), BeamCoordsN1(24))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(2), BeamCoordsN1(3), BeamCoordsN1(22), BeamCoordsN1(23))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(3), BeamCoordsN1(4), BeamCoordsN1(21), BeamCoordsN1(22))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(4), BeamCoordsN1(5), BeamCoordsN1(20), BeamCoordsN1(21))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(5), BeamCoordsN1(6), BeamCoordsN1(19), BeamCoordsN1(20))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(6), BeamCoordsN1(7), BeamCoordsN1(18), BeamCoordsN1(19))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(7), BeamCoordsN1(8), BeamCoordsN1(17), BeamCoordsN1(18))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(8), BeamCoordsN1(9), BeamCoordsN1(16), BeamCoordsN1(17))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(9), BeamCoordsN1(10), BeamCoordsN1(15), BeamCoordsN1(16))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(10), BeamCoordsN1(11), BeamCoordsN1(14), BeamCoordsN1(15))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsN1(11), BeamCoordsN1(12), BeamCoordsN1(13), BeamCoordsN1(14))
                        End Select
                    ' The far-end cap lists the same outline points as face 2 but in reverse
                    ' order; for example, RectangularBar uses (3, 2, 1, 0) where the first-node
                    ' cap uses (0, 1, 2, 3). The two caps are therefore wound in opposite
                    ' directions, and their triangle normals point roughly opposite ways along the
                    ' beam.
                    Case 3
                        Select Case material.GeometricType
                            Case MaterialTypeType.CSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(3), BeamCoordsEnd(2), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(4), BeamCoordsEnd(3), BeamCoordsEnd(8))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(6), BeamCoordsEnd(5), BeamCoordsEnd(4))
                            Case MaterialTypeType.TSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(2), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(5), BeamCoordsEnd(4), BeamCoordsEnd(3), BeamCoordsEnd(6))
                            Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(3), BeamCoordsEnd(2), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(5), BeamCoordsEnd(4), BeamCoordsEnd(3), BeamCoordsEnd(6))
                            Case MaterialTypeType.ISection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(11), BeamCoordsEnd(2), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(9), BeamCoordsEnd(4), BeamCoordsEnd(3), BeamCoordsEnd(10))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(6), BeamCoordsEnd(5), BeamCoordsEnd(8))
                            Case MaterialTypeType.RectangularBar, MaterialTypeType.UniformGeneralSection
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(3), BeamCoordsEnd(2), BeamCoordsEnd(1), BeamCoordsEnd(0))
                            Case MaterialTypeType.RectangularTube
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(9), BeamCoordsEnd(8), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(8), BeamCoordsEnd(7), BeamCoordsEnd(2), BeamCoordsEnd(1))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(6), BeamCoordsEnd(3), BeamCoordsEnd(2))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(3), BeamCoordsEnd(6), BeamCoordsEnd(5), BeamCoordsEnd(4))
                            Case MaterialTypeType.CircularBar
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(11), BeamCoordsEnd(10), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(10), BeamCoordsEnd(9), BeamCoordsEnd(2), BeamCoordsEnd(1))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(9), BeamCoordsEnd(8), BeamCoordsEnd(3), BeamCoordsEnd(2))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(8), BeamCoordsEnd(7), BeamCoordsEnd(4), BeamCoordsEnd(3))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(7), BeamCoordsEnd(6), BeamCoordsEnd(5), BeamCoordsEnd(4))
                            Case MaterialTypeType.CircularTube
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(25), BeamCoordsEnd(24), BeamCoordsEnd(1), BeamCoordsEnd(0))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(24), BeamCoordsEnd(23), BeamCoordsEnd(2), BeamCoordsEnd(1))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(23), BeamCoordsEnd(22), BeamCoordsEnd(3), BeamCoordsEnd(2))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(22), BeamCoordsEnd(21), BeamCoordsEnd(4), BeamCoordsEnd(3))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(21), BeamCoordsEnd(20), BeamCoordsEnd(5), BeamCoordsEnd(4))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(20), BeamCoordsEnd(19), BeamCoordsEnd(6), BeamCoordsEnd(5))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(19), BeamCoordsEnd(18), BeamCoordsEnd(7), BeamCoordsEnd(6))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(18), BeamCoordsEnd(17), BeamCoordsEnd(8), BeamCoordsEnd(7))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(17), BeamCoordsEnd(16), BeamCoordsEnd(9), BeamCoordsEnd(8))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(16), BeamCoordsEnd(15), BeamCoordsEnd(10), BeamCoordsEnd(9))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(15), BeamCoordsEnd(14), BeamCoordsEnd(11), BeamCoordsEnd(10))
                                MakeFacet(blankColor, TextureVertices, VertexPos, 4, FaceNo, ContourRes, FirstVertexInTexture, calcNormals, BeamCoordsEnd(14), BeamCoordsEnd(13), BeamCoordsEnd(12), BeamCoordsEnd(11))
                        End Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry point for one face of one element. It routes line elements to SolidBeamFace,
    ''' TRI3/TRI6/QUAD4/QUAD8 to the thick-shell path, and everything else to MakeSimpleFace,
    ''' writing into TextureVertices at VertexPos. Returns True only when VertexPos advanced, that
    ''' is, when something was drawn. Passing the same cache for consecutive faces of one element
    ''' shares its beam points, material, shell thickness and shell points.
    ''' </summary>
    Public Shared Function MakeAnElementFace(Model As ModelData, displayInfo As ViewSettings, thisElement As ElementWrapper, pose As ElementPose, ByRef VertexPos As Integer, ContourRes As Integer, FirstVertexInTexture2 As Integer(), ByRef FaceNo As Integer, blankColor As Integer, faceID As Integer, ByRef TextureVertices As SlimDXCommon.VertexPositionNormalColorTexture2(), nodeCoords As SlimDX.Vector3(), Optional calcNormals As Boolean = True, Optional forceSurfaces As Boolean = False, Optional cache As ElementFaceCache = Nothing) As Boolean
        Dim OldVertexPos As Integer = VertexPos

        If cache Is Nothing Then cache = New ElementFaceCache ' No-value for caching - work without cache data
        Dim arbitraryElementNumberForKnowingWhenToInvalidateCash As Integer = thisElement.ElemId
        ' UseElement compares the id with the last one seen and clears every cached result when it
        ' changes. A cache can therefore be reused across elements, but results are shared only
        ' between calls for the same element.
        cache.UseElement(arbitraryElementNumberForKnowingWhenToInvalidateCash)

        Select Case thisElement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                ' Beams get solid surfaces only when surfaces are shown or forced. Otherwise
                ' nothing is added and the function returns False, which SomeElementFaces uses to
                ' draw a thick line instead.
                If displayInfo.ShowElementSurfaces Or forceSurfaces Then
                    If cache.Material Is Nothing Then cache.Material = thisElement.MaterialNeverNone
                    SolidBeamFace(Model, thisElement, VertexPos, ContourRes, FirstVertexInTexture2, FaceNo, faceID, TextureVertices, blankColor, cache.Material, calcNormals, pose, cache)
                End If
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                ' The rendered thickness depends on the view settings and forceSurfaces, yet it is
                ' cached per element, so changing either between calls with the same cache and
                ' element keeps the first value.
                If Not cache.HaveShellThickness Then
                    cache.ShellThickness = CSng(thisElement.RenderedThickness(displayInfo, forceSurfaces))
                    cache.HaveShellThickness = True
                End If
                MakeThickShellFaceCurved(thisElement, VertexPos, ContourRes, FirstVertexInTexture2, FaceNo, blankColor, cache.ShellThickness, faceID, TextureVertices, nodeCoords, calcNormals, pose, cache)
            ' All other shapes use the face's own node coordinates with no thickness or pose; only
            ' the scratch buffer is taken from the cache.
            Case Else
                MakeSimpleFace(thisElement, VertexPos, ContourRes, FirstVertexInTexture2, FaceNo, blankColor, faceID, TextureVertices, nodeCoords, calcNormals, cache.Scratch)
        End Select

        Return VertexPos > OldVertexPos
    End Function

    ''' <summary>
    ''' Predicts how many vertices MakeAnElementFace writes for a face, without drawing anything.
    ''' Flat elements look up the thick-shell facet list: a QUAD4 side face (4 points) gives 6, and
    ''' a QUAD8 top face (9 points) gives 24. This count comes from the table alone, while
    ''' MakeThickShellFaceCurved also skips side faces when the thickness is zero.
    ''' </summary>
    Public Shared Function VerticesOnFace(thisElement As ElementWrapper, faceID As Integer) As Integer
        If thisElement.IsFlat() Then
            Dim facetShape As Integer
            If ThickShellFacetPoints(thisElement.Shape, faceID, facetShape) Is Nothing Then
                Return 0
            Else
                Return VerticesInFacet(facetShape)
            End If
        Else
            Select Case thisElement.FaceShape(faceID)
                Case FaceShapeType.Tri3
                    Return VerticesInFacet(3)
                Case FaceShapeType.Tri6
                    Return VerticesInFacet(6)
                Case FaceShapeType.Quad4
                    Return VerticesInFacet(4)
                ' Quad8 counts as shape 9 because MakeSimpleFace appends a centre point, giving 24
                ' vertices; face shapes not listed here count 0.
                Case FaceShapeType.Quad8
                    Return VerticesInFacet(9)
                Case Else
                    Return 0
            End Select
        End If
    End Function


    ''' <summary>
    ''' Vertex count for numberOfFacets beam facets: 18 each for the side wall of a three-node beam
    ''' (shape 8) and 6 each otherwise (quads). Example: a LINE3 side wall with 4 outline edges
    ''' gives 72.
    ''' </summary>
    Public Shared Function VerticesOnBeamFace(thisElement As ElementWrapper, faceID As Integer, numberOfFacets As Integer) As Integer
        If faceID = 1 AndAlso thisElement.Shape = ShapeType.LINE3 Then
            Return numberOfFacets * VerticesInFacet(8)
        Else
            Return numberOfFacets * VerticesInFacet(4)
        End If
    End Function

    ''' <summary>
    ''' Picks the facet table for the shell shape, returns the point list for faceID and sets
    ''' facetShape to its length (3, 4, 6, 8 or 9). Returns Nothing for other shapes, out-of-range
    ''' ids and table gaps such as face 4 of a triangle; in those cases facetShape is left
    ''' unchanged.
    ''' </summary>
    Private Shared Function ThickShellFacetPoints(shape As ShapeType, faceID As Integer, ByRef facetShape As Integer) As Integer()
        Dim FacetsList As Integer()()
        Select Case shape
            Case ShapeType.TRI3
                FacetsList = ThickShellFacetsTri3
            Case ShapeType.TRI6
                FacetsList = ThickShellFacetsTri6
            Case ShapeType.QUAD4
                FacetsList = ThickShellFacetsQuad4
            Case ShapeType.QUAD8
                FacetsList = ThickShellFacetsQuad8
            Case Else
                Return Nothing
        End Select

        If faceID < 0 OrElse faceID >= FacetsList.Length OrElse FacetsList(faceID) Is Nothing Then
            Return Nothing
        Else
            facetShape = FacetsList(faceID).Length
            Return FacetsList(faceID)
        End If
    End Function


    ''' <summary>
    ''' Draws one face of a shell as a solid of the given thickness. Shell points for the element
    ''' are computed once and cached, then the points named by the facet list are copied into
    ''' scratch in order and handed to MakeFacet. With zero thickness, faces 1 to 4 are skipped
    ''' while faces 5 and 6 still pass through, both lying on the same surface.
    ''' </summary>
    Private Shared Sub MakeThickShellFaceCurved(thisElement As ElementWrapper, ByRef VertexPos As Integer, ContourRes As Integer, FirstVertexInTexture2 As Integer(), ByRef FaceNo As Integer, blankColor As Integer, thickness As Single, faceID As Integer, ByRef TextureVertices As SlimDXCommon.VertexPositionNormalColorTexture2(), nodeCoords As SlimDX.Vector3(), calcNormals As Boolean, pose As ElementPose, cache As ElementFaceCache)
        If thickness = 0 And faceID <= 4 Then Return 'No point doing upper and lower faces if no thickness - actually now if there is zero thickness there is nothing to display
        Dim facetShape As Integer
        Dim triangles = ThickShellFacetPoints(thisElement.Shape, faceID, facetShape)
        If triangles Is Nothing Then Return 'single face element (0 thickness) or should not be displayed
        ' The points depend on thickness, pose and node coordinates, but they are cached by
        ' element id only, so all faces of one element must be built from the same inputs for the
        ' cached points to match.
        If cache.ShellPoints Is Nothing Then cache.ShellPoints = ThickShellPoints(thisElement, thickness, nodeCoords, pose)
        Dim P = cache.Scratch
        ' Scratch has nine slots, enough for the longest list (QUAD8 faces 5 and 6).
        For n As Integer = 0 To triangles.Length - 1
            P(n) = cache.ShellPoints(triangles(n))
        Next
        MakeFacet(blankColor, TextureVertices, VertexPos, facetShape, FaceNo, ContourRes, FirstVertexInTexture2, calcNormals, P)
    End Sub

    ''' <summary>
    ''' Builds the 1-based point array for a thick shell. Each node is pushed along its shell normal
    ''' to three depths: offset − thickness/2 (first layer), offset (mid-surface) and offset +
    ''' thickness/2 (second layer), where offset is pose.OffsetUVW.Z. Example: thickness 2 and
    ''' offset 0.5 put the layers at −0.5 and +1.5 along the normal and the mid-surface at 0.5. Only
    ''' the points named by the facet tables are filled, and index 0 is unused.
    ''' </summary>
    Private Shared Function ThickShellPoints(thisElement As ElementWrapper, thickness As Single, nodeCoords As SlimDX.Vector3(), pose As ElementPose) As SlimDX.Vector3()
        Dim Points As SlimDX.Vector3() = New SlimDX.Vector3(22) {}
        Dim CornerCoords As SlimDX.Vector3() = New SlimDX.Vector3(9) {}
        Dim isQuad8Flat As Boolean = thisElement.Shape = ShapeType.QUAD8

        ' CornerCoords is indexed by element-local node number; thisElement(n) gives the model
        ' node whose coordinate is used.
        For n = 1 To thisElement.Etype
            CornerCoords(n) = nodeCoords(thisElement(n))
        Next
        ' QUAD8 faces 5 and 6 need a centre point, taken as the surface point at (0.5, 0.5) of
        ' face 5 and stored in the spare slot 9.
        If isQuad8Flat Then
            CornerCoords(9) = thisElement.Face(5).TransformRStoXYZ(0.5, 0.5, True).ToVector3
        End If

        Dim deltaToNode1 = CSng(pose.OffsetUVW.Z)

        Dim DeltaToNode1PlaneVectors = New SlimDX.Vector3(9) {}
        Dim SurfaceNormalVectors = New SlimDX.Vector3(9) {}
        Dim DeltaToNode2PlaneVectors = New SlimDX.Vector3(9) {}


        ' When both thickness and offset are zero, the three offset arrays stay zero, so every
        ' layer sits on the nodes themselves and no normals are read.
        If thickness <> 0 Or deltaToNode1 <> 0 Then
            Dim InPlaneVectors(9) As SlimDX.Vector3
            ' Corner nodes take their normal from the pose. This loop must run before the midside
            ' loop, which averages the corner results.
            For n = 1 To thisElement.Etype
                If thisElement.IsCorner(n) Then
                    InPlaneVectors(n) = pose.ShellNormal(n).ToVector3
                    DeltaToNode1PlaneVectors(n) = SlimDX.Vector3.Multiply(InPlaneVectors(n), deltaToNode1 - thickness / 2)
                    SurfaceNormalVectors(n) = SlimDX.Vector3.Multiply(InPlaneVectors(n), deltaToNode1)
                    DeltaToNode2PlaneVectors(n) = SlimDX.Vector3.Multiply(InPlaneVectors(n), deltaToNode1 + thickness / 2)

                End If
            Next
            ' Midside nodes use the normalised mean of their two corner normals, so the layers
            ' follow a curved edge. Example: corner normals (0,0,1) and (1,0,0) average to
            ' (0.5,0,0.5), which normalises to about (0.707,0,0.707).
            For n = 1 To thisElement.Etype
                Dim v1 As Integer, v2 As Integer
                If thisElement.CornerNodesOfMidsideNode(n, v1, v2) Then
                    Dim average = (InPlaneVectors(v1) + InPlaneVectors(v2)) / 2
                    average.Normalize()
                    DeltaToNode1PlaneVectors(n) = SlimDX.Vector3.Multiply(average, deltaToNode1 - thickness / 2)
                    SurfaceNormalVectors(n) = SlimDX.Vector3.Multiply(average, deltaToNode1)
                    DeltaToNode2PlaneVectors(n) = SlimDX.Vector3.Multiply(average, deltaToNode1 + thickness / 2)
                End If
            Next

            ' The QUAD8 centre uses face 5's approximate normal rather than an average of node
            ' normals.
            If isQuad8Flat Then
                Dim normal = thisElement.Face(5).NormalApprox(Nothing).ToVector3
                DeltaToNode1PlaneVectors(9) = SlimDX.Vector3.Multiply(normal, deltaToNode1 - thickness / 2)
                SurfaceNormalVectors(9) = SlimDX.Vector3.Multiply(normal, deltaToNode1)
                DeltaToNode2PlaneVectors(9) = SlimDX.Vector3.Multiply(normal, deltaToNode1 + thickness / 2)
            End If
        End If

        ' Corner points are numbered first, then midsides, then mid-surface points, and this
        ' numbering is what the ThickShellFacets tables refer to. Element nodes run corner,
        ' midside, corner, so TRI6 corners come from nodes 1, 3 and 5 and its midsides from nodes
        ' 2, 4 and 6.
        Select Case thisElement.Shape
            Case ShapeType.TRI3
                Points(1) = CornerCoords(1) + DeltaToNode1PlaneVectors(1)
                Points(2) = CornerCoords(2) + DeltaToNode1PlaneVectors(2)
                Points(3) = CornerCoords(3) + DeltaToNode1PlaneVectors(3)
                Points(4) = CornerCoords(1) + DeltaToNode2PlaneVectors(1)
                Points(5) = CornerCoords(2) + DeltaToNode2PlaneVectors(2)
                Points(6) = CornerCoords(3) + DeltaToNode2PlaneVectors(3)
            Case ShapeType.TRI6
                Points(1) = CornerCoords(1) + DeltaToNode1PlaneVectors(1)
                Points(2) = CornerCoords(3) + DeltaToNode1PlaneVectors(3)
                Points(3) = CornerCoords(5) + DeltaToNode1PlaneVectors(5)
                Points(4) = CornerCoords(1) + DeltaToNode2PlaneVectors(1)
                Points(5) = CornerCoords(3) + DeltaToNode2PlaneVectors(3)
                Points(6) = CornerCoords(5) + DeltaToNode2PlaneVectors(5)
                Points(7) = CornerCoords(2) + DeltaToNode1PlaneVectors(2)
                Points(8) = CornerCoords(4) + DeltaToNode1PlaneVectors(4)
                Points(9) = CornerCoords(6) + DeltaToNode1PlaneVectors(6)
                Points(10) = CornerCoords(1) + SurfaceNormalVectors(1)
                Points(11) = CornerCoords(3) + SurfaceNormalVectors(3)
                Points(12) = CornerCoords(5) + SurfaceNormalVectors(5)
                Points(13) = CornerCoords(2) + DeltaToNode2PlaneVectors(2)
                Points(14) = CornerCoords(4) + DeltaToNode2PlaneVectors(4)
                Points(15) = CornerCoords(6) + DeltaToNode2PlaneVectors(6)
            Case ShapeType.QUAD4
                Points(1) = CornerCoords(1) + DeltaToNode1PlaneVectors(1)
                Points(2) = CornerCoords(2) + DeltaToNode1PlaneVectors(2)
                Points(3) = CornerCoords(3) + DeltaToNode1PlaneVectors(3)
                Points(4) = CornerCoords(4) + DeltaToNode1PlaneVectors(4)
                Points(5) = CornerCoords(1) + DeltaToNode2PlaneVectors(1)
                Points(6) = CornerCoords(2) + DeltaToNode2PlaneVectors(2)
                Points(7) = CornerCoords(3) + DeltaToNode2PlaneVectors(3)
                Points(8) = CornerCoords(4) + DeltaToNode2PlaneVectors(4)
            ' QUAD8 adds mid-surface corner points 13 to 16, used by the side walls, and the
            ' centre point on both layers: 21 on the first and 22 on the second.
            Case ShapeType.QUAD8
                Points(1) = CornerCoords(1) + DeltaToNode1PlaneVectors(1)
                Points(2) = CornerCoords(3) + DeltaToNode1PlaneVectors(3)
                Points(3) = CornerCoords(5) + DeltaToNode1PlaneVectors(5)
                Points(4) = CornerCoords(7) + DeltaToNode1PlaneVectors(7)
                Points(5) = CornerCoords(1) + DeltaToNode2PlaneVectors(1)
                Points(6) = CornerCoords(3) + DeltaToNode2PlaneVectors(3)
                Points(7) = CornerCoords(5) + DeltaToNode2PlaneVectors(5)
                Points(8) = CornerCoords(7) + DeltaToNode2PlaneVectors(7)
                Points(9) = CornerCoords(2) + DeltaToNode1PlaneVectors(2)
                Points(10) = CornerCoords(4) + DeltaToNode1PlaneVectors(4)
                Points(11) = CornerCoords(6) + DeltaToNode1PlaneVectors(6)
                Points(12) = CornerCoords(8) + DeltaToNode1PlaneVectors(8)
                Points(13) = CornerCoords(1) + SurfaceNormalVectors(1)
                Points(14) = CornerCoords(3) + SurfaceNormalVectors(3)
                Points(15) = CornerCoords(5) + SurfaceNormalVectors(5)
                Points(16) = CornerCoords(7) + SurfaceNormalVectors(7)
                Points(17) = CornerCoords(2) + DeltaToNode2PlaneVectors(2)
                Points(18) = CornerCoords(4) + DeltaToNode2PlaneVectors(4)
                Points(19) = CornerCoords(6) + DeltaToNode2PlaneVectors(6)
                Points(20) = CornerCoords(8) + DeltaToNode2PlaneVectors(8)
                Points(21) = CornerCoords(9) + DeltaToNode1PlaneVectors(9)
                Points(22) = CornerCoords(9) + DeltaToNode2PlaneVectors(9)
        End Select
        Return Points
    End Function

    ''' <summary>
    ''' Draws a face with no thickness straight from node coordinates, writing the face's points
    ''' into scratch in the order the matching FacetTriangles entry expects. Tri3 and Quad4 list
    ''' face nodes in reverse; Tri6 starts at node 1 and walks backwards (1, 6, 5, 4, 3, 2); Quad8
    ''' goes forward and appends the face centre at (0.5, 0.5). Changing an order changes the
    ''' winding and so flips the computed normals. Other face shapes draw nothing.
    ''' </summary>
    Private Shared Sub MakeSimpleFace(thisElement As ElementWrapper, ByRef VertexPos As Integer, ContourRes As Integer, FirstVertexInTexture2 As Integer(), ByRef FaceNo As Integer, blankColor As Integer, faceID As Integer, ByRef TextureVertices As SlimDXCommon.VertexPositionNormalColorTexture2(), nodeCoords As SlimDX.Vector3(), calcNormals As Boolean, scratch As SlimDX.Vector3())
        Dim FaceShape As Integer
        Select Case thisElement.FaceShape(faceID)
            Case FaceShapeType.Tri3
                FaceShape = 3
                scratch(0) = FaceNodeCoordinates(thisElement, 3, faceID, nodeCoords)
                scratch(1) = FaceNodeCoordinates(thisElement, 2, faceID, nodeCoords)
                scratch(2) = FaceNodeCoordinates(thisElement, 1, faceID, nodeCoords)
            Case FaceShapeType.Tri6
                FaceShape = 6
                scratch(0) = FaceNodeCoordinates(thisElement, 1, faceID, nodeCoords)
                scratch(1) = FaceNodeCoordinates(thisElement, 6, faceID, nodeCoords)
                scratch(2) = FaceNodeCoordinates(thisElement, 5, faceID, nodeCoords)
                scratch(3) = FaceNodeCoordinates(thisElement, 4, faceID, nodeCoords)
                scratch(4) = FaceNodeCoordinates(thisElement, 3, faceID, nodeCoords)
                scratch(5) = FaceNodeCoordinates(thisElement, 2, faceID, nodeCoords)
            Case FaceShapeType.Quad4
                FaceShape = 4
                scratch(0) = FaceNodeCoordinates(thisElement, 4, faceID, nodeCoords)
                scratch(1) = FaceNodeCoordinates(thisElement, 3, faceID, nodeCoords)
                scratch(2) = FaceNodeCoordinates(thisElement, 2, faceID, nodeCoords)
                scratch(3) = FaceNodeCoordinates(thisElement, 1, faceID, nodeCoords)
            Case FaceShapeType.Quad8
                FaceShape = 9
                For n As Integer = 1 To 8
                    scratch(n - 1) = FaceNodeCoordinates(thisElement, n, faceID, nodeCoords)
                Next
                scratch(8) = thisElement.Face(faceID).TransformRStoXYZ(0.5, 0.5, True).ToVector3
            Case Else
                Return
        End Select
        MakeFacet(blankColor, TextureVertices, VertexPos, FaceShape, FaceNo, ContourRes, FirstVertexInTexture2, calcNormals, scratch)
    End Sub

    ''' <summary>
    ''' Chains three lookups: face-local node number to element-local node (FaceAnyNode),
    ''' element-local node to model node (the element's indexer), then that node's coordinate.
    ''' </summary>
    Private Shared Function FaceNodeCoordinates(thisElement As ElementWrapper, faceNode As Integer, faceID As Integer, nodeCoords As SlimDX.Vector3()) As SlimDX.Vector3
        Return nodeCoords(thisElement(thisElement.FaceAnyNode(faceNode, faceID)))
    End Function


    ''' <summary>
    ''' Builds the beam's cross-section outline in world space at the first node (GlobalCoordsN1),
    ''' at the first node of face 3 (GlobalCoordsEnd) and, for LINE3, at node 2
    ''' (GlobalCoordsMidside). The outline from GraphicsCorners is rotated by the element's
    ''' orientation matrix, for LINE2 also by each node's offset rotation, then translated to the
    ''' node positions. When material is Nothing or its section type is not listed, the arrays are
    ''' left untouched.
    ''' </summary>
    Private Shared Sub SolidBeamPoints(Model As ModelData, thisElement As ElementWrapper, ByRef GlobalCoordsN1 As SlimDX.Vector3(), ByRef GlobalCoordsEnd As SlimDX.Vector3(), ByRef GlobalCoordsMidside As SlimDX.Vector3(), material As MaterialProperties, pose As ElementPose)
        'coords passed as arguments are corners of appropriate cross-section
        'return new coords

        Dim deltaNode As Integer = thisElement.FaceAnyNode(1, 3)
        ' Each flag is Nothing when material is Nothing; the Or chain then yields Nothing as well,
        ' which the If treats as False.
        Dim boolCSection As Boolean? = material?.GeometricType = MaterialTypeType.CSection
        Dim boolTSection As Boolean? = material?.GeometricType = MaterialTypeType.TSection
        Dim boolLSection = material?.GeometricType = MaterialTypeType.LSection
        Dim boolLSectionAxisAligned = material?.GeometricType = MaterialTypeType.LSectionAxisAligned
        Dim boolIsection As Boolean? = material?.GeometricType = MaterialTypeType.ISection
        Dim boolRect As Boolean? = material?.GeometricType = MaterialTypeType.RectangularBar
        Dim boolRect_Tube As Boolean? = material?.GeometricType = MaterialTypeType.RectangularTube
        Dim boolCirc As Boolean? = material?.GeometricType = MaterialTypeType.CircularBar
        Dim boolCirc_Tube As Boolean? = material?.GeometricType = MaterialTypeType.CircularTube
        Dim boolUniformGeneralSection As Boolean? = material?.GeometricType = MaterialTypeType.UniformGeneralSection

        If (boolCSection Or boolTSection Or boolLSection Or boolLSectionAxisAligned Or boolIsection Or boolRect Or boolRect_Tube Or boolCirc Or boolCirc_Tube Or boolUniformGeneralSection) Then
            'Get End Points
            Dim BeamCoordsE = New BeamSection(material).GraphicsCorners()

            ' Outline sizes differ per section (CircularTube caps index up to 25), so every later
            ' loop runs to this bound.
            Dim maxPt As Integer = BeamCoordsE.GetUpperBound(0)

            Dim OrientMatrix As LittleMatrix = ElementMatrices.OrientationTransformMatrixLine(thisElement, Model.Is3D(), pose)
            ' In 2D models, a C-section has RowVector(2) replaced by the negated RowVector(3), and
            ' RowVector(3) replaced by the old RowVector(2). For two perpendicular axes, this
            ' turns the outline a quarter turn within their plane.
            If Model.Is2D() And material.GeometricType = MaterialTypeType.CSection Then
                Dim tmp = OrientMatrix.RowVector(2)
                OrientMatrix.RowVector(2) = OrientMatrix.RowVector(3).Times(-1)
                OrientMatrix.RowVector(3) = tmp
            End If

            ' Transforms the outline in place, giving the oriented outline relative to a node; it
            ' is translated to the nodes below.
            SlimDX.Vector3.TransformCoordinate(BeamCoordsE, OrientMatrix.ToD3DMatrix, BeamCoordsE)

            ReDim GlobalCoordsN1(maxPt)
            ReDim GlobalCoordsEnd(maxPt)
            ReDim GlobalCoordsMidside(maxPt)

            Dim OffsetPt As SlimDX.Vector3
            ' All three outlines start from the same oriented shape. GlobalCoordsMidside stays all
            ' zero for LINE2, because ReDim clears it and only LINE3 fills it.
            For CornPt = 0 To maxPt
                OffsetPt = BeamCoordsE(CornPt)
                GlobalCoordsN1(CornPt) = OffsetPt
                GlobalCoordsEnd(CornPt) = OffsetPt
                If thisElement.Shape = ShapeType.LINE3 Then GlobalCoordsMidside(CornPt) = OffsetPt
            Next

            Dim deltaN1 As VectorDouble() = Nothing
            Dim deltaRot As VectorDouble() = Nothing
            Dim OffsetBeamRot = thisElement.Shape = ShapeType.LINE2

            ' Per-node rotations apply to LINE2 beams. Each outline is rotated with yaw from the
            ' rotation's Y component, pitch from X and roll from Z, using node 1's rotation for
            ' the first outline and deltaNode's for the far end.
            If OffsetBeamRot Then
                deltaN1 = Model.OffsetBeamDeltaDueToRotation(thisElement, True, deltaRot)

                Dim deltaNodeRot As SlimDX.Vector3() = New SlimDX.Vector3(3) {}
                For n = 1 To thisElement.Etype
                    deltaNodeRot(n) = deltaRot(n).ToVector3
                Next

                Dim MatrixRotOffsetN1 = SlimDX.Matrix.RotationYawPitchRoll(deltaNodeRot(1).Y, deltaNodeRot(1).X, deltaNodeRot(1).Z)
                SlimDX.Vector3.TransformCoordinate(GlobalCoordsN1, MatrixRotOffsetN1, GlobalCoordsN1)

                Dim MatrixRotOffsetN2 = SlimDX.Matrix.RotationYawPitchRoll(deltaNodeRot(deltaNode).Y, deltaNodeRot(deltaNode).X, deltaNodeRot(deltaNode).Z)
                SlimDX.Vector3.TransformCoordinate(GlobalCoordsEnd, MatrixRotOffsetN2, GlobalCoordsEnd)

                If thisElement.Shape = ShapeType.LINE3 Then
                    Dim MatrixRotOffsetMid = SlimDX.Matrix.RotationYawPitchRoll(deltaNodeRot(2).Y, deltaNodeRot(2).X, deltaNodeRot(2).Z)
                    SlimDX.Vector3.TransformCoordinate(GlobalCoordsMidside, MatrixRotOffsetMid, GlobalCoordsMidside)
                End If
            End If

            ' Translates each outline to the display position of node 1, the far-end node and, for
            ' LINE3, node 2. NMid stays zero for LINE2, so its midside outline is not moved.
            Dim deltaNodes As VectorDouble() = thisElement.GetAllCoordinatesForDisplay(Nothing)

            Dim N1 As SlimDX.Vector3 = deltaNodes(1).ToVector3
            Dim N2 As SlimDX.Vector3 = deltaNodes(deltaNode).ToVector3
            Dim NMid As SlimDX.Vector3 = New SlimDX.Vector3
            If thisElement.Shape = ShapeType.LINE3 Then NMid = deltaNodes(2).ToVector3

            For CornPt = 0 To maxPt
                GlobalCoordsN1(CornPt) += N1
                GlobalCoordsEnd(CornPt) += N2
                If thisElement.Shape = ShapeType.LINE3 Then GlobalCoordsMidside(CornPt) += NMid
            Next

            ' LINE2 outlines are moved again by each node's pose vector plus the offset shift from
            ' OffsetBeamDeltaDueToRotation, so a LINE2 end lands at display position + pose(n) +
            ' deltaN1(n).
            If thisElement.Shape = ShapeType.LINE2 Then
                Dim NN1 As SlimDX.Vector3 = pose(1).ToVector3
                Dim NN2 As SlimDX.Vector3 = pose(deltaNode).ToVector3
                NN1 += deltaN1(1).ToVector3
                NN2 += deltaN1(deltaNode).ToVector3
                For CornPt = 0 To maxPt
                    GlobalCoordsN1(CornPt) += NN1
                    GlobalCoordsEnd(CornPt) += NN2
                Next
            End If

            ' A NaN X in the first-node outline zeroes that outline point in all three arrays, so
            ' the point is drawn at the origin rather than passed on as NaN.
            For crnPt = 0 To maxPt
                If Single.IsNaN(GlobalCoordsN1(crnPt).X) Then
                    GlobalCoordsN1(crnPt) = New SlimDX.Vector3(0, 0, 0)
                    GlobalCoordsEnd(crnPt) = New SlimDX.Vector3(0, 0, 0)
                    GlobalCoordsMidside(crnPt) = New SlimDX.Vector3(0, 0, 0)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Derives the half-dimensions of an equivalent rectangle from area and second moments, with
    ''' dimB / dimA = √(Iyy / Izz) and 2·dimA × 2·dimB = area. Example: area 16, Iyy 4 and Izz 1
    ''' give dimB = √(4 × 2) ≈ 2.83 and dimA = 16 / (4 × 2.83) ≈ 1.41. If either moment is zero, the
    ''' section is treated as square, and area 16 gives dimA = dimB = 2. Results are rounded to
    ''' Single precision before being stored.
    ''' </summary>
    Public Shared Sub GeneralBeamSectionSides(area As Double, Iyy As Double, Izz As Double, ByRef dimA As Double, ByRef dimB As Double)
        If CommonUtilities.NonZero(Iyy) And CommonUtilities.NonZero(Izz) Then
            dimB = CSng(Math.Sqrt((area / 4) * Math.Sqrt(Iyy / Izz))) 'long side
            dimA = CSng(area / (4 * dimB)) 'short side
        Else
            dimA = CSng(Math.Sqrt(area) / 2)
            dimB = dimA
        End If
    End Sub

    ''' <summary>
    ''' Chooses a power-of-two texture side from the element mix. Elements that are neither flat nor
    ''' lines count as count^0.8 × 2 facets, each flat element as 2 and each beam as 8. approxSize =
    ''' ResolutionFactor × 40 / √facets is then rounded to the nearest power of two on a log scale.
    ''' Example: 50 flat elements with factor 1 give 100 facets, size 4 and side 4. The result is
    ''' clamped to 1..128 and then raised to minResolution, which can exceed 128. An empty model
    ''' gives 128.
    ''' </summary>
    Public Shared Function TexSideRes(ResolutionFactor As Double, Model As ModelData, minResolution As Integer) As Integer
        Dim MaxSide As Integer
        If Model.NumElements > 0 Then
            Dim flats As Integer = 0
            Dim beams As Integer = 0
            For i As Integer = 1 To Model.NumElements
                If ElementWrapper.IsFlat(Model.Mesh.Element(i).Shape) Then
                    flats += 1
                ElseIf ElementWrapper.IsLine(Model.Mesh.Element(i).Shape) Then
                    beams += 1
                End If
            Next
            Dim approxNumberOfFacets As Double = Math.Pow(Model.NumElements - flats - beams, 0.8) * 2 + flats * 2 + beams * 8
            Dim approxSize As Double = ResolutionFactor * 40.0 / Math.Sqrt(approxNumberOfFacets)
            ' Math.Round without a mode rounds halves to even, so a log₂ of exactly 1.5 gives 2
            ' and one of 0.5 gives 0.
            MaxSide = CInt(Math.Pow(2, Math.Round(Math.Log(approxSize) / Math.Log(2), 0)))
        Else
            MaxSide = 128
        End If
        If MaxSide < 1 Then MaxSide = 1
        If MaxSide > 128 Then MaxSide = 128
        MaxSide = Math.Max(MaxSide, minResolution)
        Return MaxSide
    End Function


    ''' <summary>
    ''' Draws a line-type face as screen-facing thick lines, picking the symbol by the first
    ''' matching test. Springs, dampers, gaps and six-DOF springs are drawn in mechanical models,
    ''' resistors in DC current 3D models, then truss and plain lines. Line2 or Line3 faces of other
    ''' elements get plain ThickLine segments coloured by valueToColor(0), 3 pixels wide unless
    ''' thickness is given. Other face shapes draw nothing.
    ''' </summary>
    Public Shared Sub MakeElementEdgeWithThickLine(model As ModelData, displayInfo As ViewSettings, vertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), faceId As AFace, valueToColor As DelegateDoubleToInteger, value1 As Double, value2 As Double, valueMid As Double, thickness As Double?)
        Dim thisElement As ElementWrapper = model.Element(faceId.ElemID)
        Dim isLine2 = thisElement.FaceShape(faceId.FaceID) = FaceShapeType.Line2
        Dim isLine3 = thisElement.FaceShape(faceId.FaceID) = FaceShapeType.Line3
        Dim isLine = thisElement.IsLine()
        Dim isMech = model.IsMechanical()
        Dim node1 = thisElement(thisElement.FaceAnyNode(1, faceId.FaceID))
        Dim node2 = thisElement(thisElement.FaceAnyNode(2, faceId.FaceID))
        ' A missing midside node becomes 0, which MakeSpecialLineElement reads as "no midside
        ' node".
        Dim midNode = If(isLine3, thisElement(thisElement.FaceAnyNode(3, faceId.FaceID)), Nothing)

        ' The test order matters: an element that is both a spring and a truss gets the spring
        ' symbol, and the damper and resistor symbols require Line2 faces.
        If isLine And isMech And thisElement.IsSpring Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Spring, thickness)
        ElseIf isLine And isMech And isLine2 And thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.Damper Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Damper, thickness)
        ElseIf isLine And isMech And thisElement.IsGap Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Gap, thickness)
        ElseIf isLine And isMech And thisElement.IsSixDofSpring Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.SixDofSpring, thickness)
        ElseIf isLine And model.AnalysisType = AnalysisTypeType.DCCurrent3D And isLine2 And thisElement.MaterialNeverNone.EMType = MaterialTypeType.Resistor Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Resistor, thickness)
        ElseIf isLine And isMech And isLine3 AndAlso thisElement.Truss Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, midNode, node2, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Truss3, thickness)
        ElseIf isLine And isMech And isLine2 AndAlso thisElement.Truss Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Truss, thickness)
        ElseIf isLine And isLine2 Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, node2, 0, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Plain, thickness)
        ElseIf isLine And isLine3 Then
            MakeSpecialLineElement(model, displayInfo, vertices, node1, midNode, node2, thisElement, valueToColor, value1, value2, valueMid, SpecialLineSymbol.Plain3, thickness)
        ElseIf isLine2 Then
            Dim point1 = model.NodeCoordinatesDisplay(node1).ToVector3
            Dim point2 = model.NodeCoordinatesDisplay(node2).ToVector3
            Dim color = valueToColor.Invoke(0)
            ThickLine(point1, point2, vertices, displayInfo, color, color, If(thickness, 3), 1)
        ElseIf isLine3 Then
            Dim point1 = model.NodeCoordinatesDisplay(node1).ToVector3
            Dim point2 = model.NodeCoordinatesDisplay(node2).ToVector3
            Dim point3 = model.NodeCoordinatesDisplay(midNode).ToVector3
            Dim color = valueToColor.Invoke(0)
            ' The two segments run from node1 to node2 and from node2 to the midside node, each a
            ' straight piece in one colour.
            ThickLine(point1, point2, vertices, displayInfo, color, color, If(thickness, 3), 1)
            ThickLine(point2, point3, vertices, displayInfo, color, color, If(thickness, 3), 1)
        End If

    End Sub

    ''' <summary>
    ''' Builds line-element geometry into vertices in two passes over symbol. The first pass draws
    ''' end octagons for Spring, Damper, Truss and Truss3 and sets newX1 and newX2; the second draws
    ''' the body. Spring, Damper and Truss bodies attach to newX1(0) and newX2(0), so the first
    ''' Select must run before the second. Symbol sizes scale with the undeformed length, while
    ''' positions use display coordinates.
    ''' </summary>
    Private Shared Sub MakeSpecialLineElement(model As ModelData, displayInfo As ViewSettings, vertices As List(Of SlimDXCommon.VertexPositionNormalColorTexture2), node1 As Integer, node2 As Integer, nodeMid As Integer, thisElement As ElementWrapper, valueToColor As DelegateDoubleToInteger, value1 As Double, value2 As Double, valueMid As Double, symbol As SpecialLineSymbol, thickness As Double?)
        Dim lineStart = model.NodeCoordinatesDisplay(node1).ToVector3
        Dim lineEnd = model.NodeCoordinatesDisplay(node2).ToVector3
        Dim DeltaZ = lineStart - lineEnd
        Dim BeamLenDef = DeltaZ.Length
        Dim newX1 As SlimDX.Vector3(), newX2 As SlimDX.Vector3()
        Dim lineStartUndeformed = model.Mesh.Coordinates(node1).ToVector3
        Dim lineEndUndeformed = model.Mesh.Coordinates(node2).ToVector3
        DeltaZ = lineStartUndeformed - lineEndUndeformed
        Dim BeamLen_Defined = DeltaZ.Length
        ' One symbol unit is 5% of the undeformed length before clamping; a 200-unit element gives
        ' 10 world units per symbol unit, reduced in TransformSpecialLinePoints if that exceeds
        ' the on-screen limit.
        Dim DynSymSize = 0.05F
        Dim DynSymThick = DynSymSize * BeamLen_Defined
        Dim lineThickness As Double = 0
        ' If either end value is NoValue, all three values become NoValue, so both ends and the
        ' midside are coloured alike.
        If value1 = NoValue Or value2 = NoValue Then
            value1 = NoValue
            value2 = NoValue
            valueMid = NoValue
        End If
        Dim ElColor1 As Integer = valueToColor.Invoke(value1)
        Dim ElColor2 As Integer = valueToColor.Invoke(value2)

        Select Case symbol
            ' End octagon: eight points with coordinates ±0.8 and ±0.8(√2 − 1) ≈ ±0.33, traced
            ' 1→2→…→8→1. Point 0 at (0.8, 0) lies on the edge between points 8 and 1, on the axis
            ' toward the direction point, and is where the element line attaches.
            Case SpecialLineSymbol.Spring, SpecialLineSymbol.Damper, SpecialLineSymbol.Truss, SpecialLineSymbol.Truss3
                Dim rSize = CSng(0.8 * (Math.Sqrt(2) - 1))
                Dim rOut = 0.8F
                Dim dirPoints = New SlimDX.Vector3(8) {}
                dirPoints(0).X = rOut : dirPoints(0).Y = 0
                dirPoints(1).X = rOut : dirPoints(1).Y = rSize

                dirPoints(2).X = rSize : dirPoints(2).Y = rOut

                dirPoints(3).X = -rSize : dirPoints(3).Y = rOut
                dirPoints(4).X = -rOut : dirPoints(4).Y = rSize

                dirPoints(5).X = -rOut : dirPoints(5).Y = -rSize
                dirPoints(6).X = -rSize : dirPoints(6).Y = -rOut

                dirPoints(7).X = rSize : dirPoints(7).Y = -rOut
                dirPoints(8).X = rOut : dirPoints(8).Y = -rSize

                ' Dir is the point the first octagon faces: lineEnd for two-node symbols and the
                ' midside node for Truss3. translateFromNode 1 with zero offset centres it on
                ' lineStart.
                Dim Dir As SlimDX.Vector3 = If(nodeMid = 0, lineEnd, model.NodeCoordinatesDisplay(nodeMid).ToVector3)
                newX1 = TransformSpecialLinePoints(lineStart, lineEnd, Dir, displayInfo, dirPoints, DynSymSize * BeamLen_Defined, DynSymThick, DynSymThick, 1, 0, lineThickness, thickness)
                ThickLine(newX1(1), newX1(2), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(2), newX1(3), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(3), newX1(4), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(4), newX1(5), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(5), newX1(6), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(6), newX1(7), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(7), newX1(8), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(8), newX1(1), vertices, displayInfo, ElColor1, ElColor1, lineThickness)

                ' The far-end octagon is centred on lineEnd (translateFromNode 2) and faces
                ' lineStart or the midside node, so newX2(0) is its rim point toward the element.
                Dim Dir2 = If(nodeMid = 0, lineStart, model.NodeCoordinatesDisplay(nodeMid).ToVector3)
                newX2 = TransformSpecialLinePoints(lineStart, lineEnd, Dir2, displayInfo, dirPoints, DynSymSize * BeamLen_Defined, DynSymThick, DynSymThick, 2, 0, lineThickness, thickness)
                ThickLine(newX2(1), newX2(2), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(2), newX2(3), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(3), newX2(4), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(4), newX2(5), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(5), newX2(6), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(6), newX2(7), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(7), newX2(8), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2(8), newX2(1), vertices, displayInfo, ElColor2, ElColor2, lineThickness)

        End Select

        Select Case symbol
            ' Resistor: a 6 × 2 rectangle centred on the element's midpoint, with leads from each
            ' node to the middle of the near short side (points 1 and 4). The long sides blend
            ' from the first node's colour to the second's. Example: a 100-unit element gives 5
            ' world units per symbol unit, so the box is 30 by 10 before clamping.
            Case SpecialLineSymbol.Resistor
                Dim dirPoints = New SlimDX.Vector3(5) {}
                dirPoints(0).X = -3 : dirPoints(0).Y = 1
                dirPoints(1).X = -3 : dirPoints(1).Y = 0
                dirPoints(2).X = -3 : dirPoints(2).Y = -1
                dirPoints(3).X = 3 : dirPoints(3).Y = -1
                dirPoints(4).X = 3 : dirPoints(4).Y = 0
                dirPoints(5).X = 3 : dirPoints(5).Y = 1
                newX1 = TransformSpecialLinePoints(lineStart, lineEnd, lineEnd, displayInfo, dirPoints, DynSymSize * BeamLen_Defined, DynSymThick, DynSymThick, 0, 0, lineThickness, thickness)
                ThickLine(lineStart, newX1(1), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(0), newX1(2), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(2), newX1(3), vertices, displayInfo, ElColor1, ElColor2, lineThickness)
                ThickLine(newX1(3), newX1(5), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX1(5), newX1(0), vertices, displayInfo, ElColor2, ElColor1, lineThickness)
                ThickLine(newX1(4), lineEnd, vertices, displayInfo, ElColor2, ElColor2, lineThickness)
            ' Spring: a zigzag from X −2 to 2, centred at the midpoint and sized by the deformed
            ' length (BeamLenDef) rather than the undeformed one. Each joint's colour is
            ' interpolated between the end values; for example, X = −1 gives fraction 0.25, so
            ' values 0 and 100 colour that joint as 25. The leads start at the octagon rims
            ' newX1(0) and newX2(0) from the first pass.
            Case SpecialLineSymbol.Spring
                Dim dirPoints = New SlimDX.Vector3(7) {}
                dirPoints(0).X = -2 : dirPoints(0).Y = 0
                dirPoints(1).X = -2 / 1.2F : dirPoints(1).Y = 1
                dirPoints(2).X = -1 : dirPoints(2).Y = -1
                dirPoints(3).X = -1 / 3 : dirPoints(3).Y = 1
                dirPoints(4).X = 1 / 3 : dirPoints(4).Y = -1
                dirPoints(5).X = 1 : dirPoints(5).Y = 1
                dirPoints(6).X = 2 / 1.2F : dirPoints(6).Y = -1
                dirPoints(7).X = 2 : dirPoints(7).Y = 0
                Dim ColorArray = New Integer(7) {}
                Dim fraction As Double
                For i = 0 To 7
                    fraction = (dirPoints(i).X + 2) / 4
                    ColorArray(i) = valueToColor.Invoke(value1 * (1 - fraction) + value2 * fraction)
                Next
                dirPoints = TransformSpecialLinePoints(lineStart, lineEnd, lineEnd, displayInfo, dirPoints, DynSymSize * BeamLenDef, DynSymThick, DynSymThick, 0, 0, lineThickness, thickness)
                ThickLine(newX1(0), dirPoints(0), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(dirPoints(0), dirPoints(1), vertices, displayInfo, ColorArray(0), ColorArray(1), lineThickness)
                ThickLine(dirPoints(1), dirPoints(2), vertices, displayInfo, ColorArray(1), ColorArray(2), lineThickness)
                ThickLine(dirPoints(2), dirPoints(3), vertices, displayInfo, ColorArray(2), ColorArray(3), lineThickness)
                ThickLine(dirPoints(3), dirPoints(4), vertices, displayInfo, ColorArray(3), ColorArray(4), lineThickness)
                ThickLine(dirPoints(4), dirPoints(5), vertices, displayInfo, ColorArray(4), ColorArray(5), lineThickness)
                ThickLine(dirPoints(5), dirPoints(6), vertices, displayInfo, ColorArray(5), ColorArray(6), lineThickness)
                ThickLine(dirPoints(6), dirPoints(7), vertices, displayInfo, ColorArray(6), ColorArray(7), lineThickness)
                ThickLine(dirPoints(7), newX2(0), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
            ' Damper: a cup opening toward the far node, centred half the undeformed length from
            ' lineStart along the element (translateOffset L/2). A plunger bar sits the same
            ' distance back from lineEnd, with a stem to the far octagon. Example: an undeformed
            ' length of 100 centres both parts 50 units from their own node.
            Case SpecialLineSymbol.Damper
                Dim dirPoints = New SlimDX.Vector3(4) {}
                dirPoints(0).X = -3 : dirPoints(0).Y = 1
                dirPoints(1).X = -3 : dirPoints(1).Y = 0
                dirPoints(2).X = -3 : dirPoints(2).Y = -1
                dirPoints(3).X = +3 : dirPoints(3).Y = -1
                dirPoints(4).X = +3 : dirPoints(4).Y = +1
                dirPoints = TransformSpecialLinePoints(lineStart, lineEnd, lineEnd, displayInfo, dirPoints, DynSymSize * BeamLen_Defined, DynSymThick, DynSymThick, 1, BeamLen_Defined / 2, lineThickness, thickness)
                ThickLine(newX1(0), dirPoints(1), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(dirPoints(0), dirPoints(2), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(dirPoints(2), dirPoints(3), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(dirPoints(0), dirPoints(4), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                Dim newX2_90deg_left = New SlimDX.Vector3(2) {}
                newX2_90deg_left(0).X = 0 : newX2_90deg_left(0).Y = 1
                newX2_90deg_left(1).X = 0 : newX2_90deg_left(1).Y = 0
                newX2_90deg_left(2).X = 0 : newX2_90deg_left(2).Y = -1
                newX2_90deg_left = TransformSpecialLinePoints(lineStart, lineEnd, lineStart, displayInfo, newX2_90deg_left, DynSymSize * BeamLen_Defined, DynSymThick, DynSymThick, 2, BeamLen_Defined / 2, lineThickness, thickness)
                ThickLine(newX2_90deg_left(0), newX2_90deg_left(2), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(newX2_90deg_left(1), newX2(0), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
            ' Gap: two bars perpendicular to the gap direction. The clearance is the undeformed
            ' node separation measured along GapDirection minus the material's initial clearance.
            ' Each bar is pushed clearance/2 from its own node, the first along the gap direction
            ' and the second against it. Example with a unit direction: nodes 10 apart along it
            ' and an initial clearance of 4 give clearance 6, so each bar sits 3 from its node.
            ' Bar length uses Single.MaxValue, clamped to the on-screen limit.
            Case SpecialLineSymbol.Gap
                Dim clearanceVector = thisElement.GapDirection(model.DisplayCache.Pose(thisElement.ElemId)).ToVector3
                Dim clearance = SlimDX.Vector3.Dot(lineEndUndeformed - lineStartUndeformed, clearanceVector)
                clearance = CSng(clearance - thisElement.MaterialNeverNone().Prop(MaterialProp.InitialClearance))

                'If clearance=0 then lines looks odd.
                'newX1

                Dim dirPoints = New SlimDX.Vector3(2) {}
                dirPoints(0).X = 0 : dirPoints(0).Y = 1
                dirPoints(1).X = 0 : dirPoints(1).Y = 0
                dirPoints(2).X = 0 : dirPoints(2).Y = -1
                Dim newTarget = lineStart + clearanceVector
                newX1 = TransformSpecialLinePoints(lineStart, lineEnd, newTarget, displayInfo, dirPoints, DynSymSize * BeamLen_Defined, Single.MaxValue, DynSymThick, 1, clearance / 2, lineThickness, thickness)
                ThickLine(lineStart, newX1(1), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(newX1(0), newX1(2), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                'newX2
                Dim NewX2DirPoints = New SlimDX.Vector3(2) {}
                NewX2DirPoints(0).X = 0 : NewX2DirPoints(0).Y = 1
                NewX2DirPoints(1).X = 0 : NewX2DirPoints(1).Y = 0
                NewX2DirPoints(2).X = 0 : NewX2DirPoints(2).Y = -1
                Dim newTargetNewX2 = lineEnd - clearanceVector
                NewX2DirPoints = TransformSpecialLinePoints(lineStart, lineEnd, newTargetNewX2, displayInfo, NewX2DirPoints, DynSymSize * BeamLen_Defined, Single.MaxValue, DynSymThick, 2, clearance / 2, lineThickness, thickness)
                ThickLine(NewX2DirPoints(0), NewX2DirPoints(2), vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(NewX2DirPoints(1), lineEnd, vertices, displayInfo, ElColor2, ElColor2, lineThickness)
            ' Six-DOF spring: the element is drawn as one line blending its end colours, plus a
            ' zigzag centred on the midpoint in the average colour. All scales are
            ' Single.MaxValue, so the zigzag takes the clamped on-screen size regardless of
            ' element length. thickness:=1 sets lineThickness to 1 for every segment here,
            ' including the main line.
            Case SpecialLineSymbol.SixDofSpring
                Dim Size = 1.0F
                Dim dirPoints(5) As SlimDX.Vector3
                dirPoints(0).X = -Size : dirPoints(0).Y = 0
                dirPoints(1).X = -0.7F : dirPoints(1).Y = 0

                dirPoints(2).X = -0.35F : dirPoints(2).Y = 0.8F
                dirPoints(3).X = 0.35F : dirPoints(3).Y = -0.8F
                dirPoints(4).X = 0.7F : dirPoints(4).Y = 0
                dirPoints(5).X = Size : dirPoints(5).Y = 0
                ' The zigzag axis runs from the midpoint toward lineStart shifted by the
                ' unprojected (1, 0, 0) vector; translateFromNode 1 with zero offset from midV
                ' centres the symbol on the midpoint.
                Dim axisVector = lineStart + displayInfo.UnProjectNormal(New SlimDX.Vector3(1, 0, 0))
                Dim midV As SlimDX.Vector3 = (lineStart + lineEnd) / 2
                dirPoints = TransformSpecialLinePoints(midV, midV, axisVector, displayInfo, dirPoints, Single.MaxValue, Single.MaxValue, Single.MaxValue, 1, 0, lineThickness, thickness:=1)
                Dim color As Integer = valueToColor.Invoke((value1 + value2) / 2)
                ThickLine(lineStart, lineEnd, vertices, displayInfo, ElColor1, ElColor2, lineThickness)
                ThickLine(dirPoints(0), dirPoints(1), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(1), dirPoints(2), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(2), dirPoints(3), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(3), dirPoints(4), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(4), dirPoints(5), vertices, displayInfo, color, color, lineThickness)

            ' Cbush: an octagon of half-size 1 around the midpoint plus the same zigzag as the
            ' six-DOF spring, oriented and sized the same way. The element line is split at the
            ' symbol's centre point 0, and each half is drawn in its own end colour.
            Case SpecialLineSymbol.Cbush
                Dim rSize = Math.Sqrt(2) - 1
                Dim Size = 1.0F
                Dim dirPoints(14) As SlimDX.Vector3
                dirPoints(0).X = 0 : dirPoints(0).Y = 0

                dirPoints(1).X = Size : dirPoints(1).Y = rSize
                dirPoints(2).X = rSize : dirPoints(2).Y = Size

                dirPoints(3).X = -rSize : dirPoints(3).Y = Size
                dirPoints(4).X = -Size : dirPoints(4).Y = rSize

                dirPoints(5).X = -Size : dirPoints(5).Y = -rSize
                dirPoints(6).X = -rSize : dirPoints(6).Y = -Size

                dirPoints(7).X = rSize : dirPoints(7).Y = -Size
                dirPoints(8).X = Size : dirPoints(8).Y = -rSize

                dirPoints(9).X = -Size : dirPoints(9).Y = 0
                dirPoints(10).X = -0.7F : dirPoints(10).Y = 0

                dirPoints(11).X = -0.35F : dirPoints(11).Y = 0.8F
                dirPoints(12).X = 0.35F : dirPoints(12).Y = -0.8F
                dirPoints(13).X = 0.7F : dirPoints(13).Y = 0
                dirPoints(14).X = Size : dirPoints(14).Y = 0
                Dim axisVector = lineStart + displayInfo.UnProjectNormal(New SlimDX.Vector3(1, 0, 0))
                Dim midV As SlimDX.Vector3 = (lineStart + lineEnd) / 2
                dirPoints = TransformSpecialLinePoints(midV, midV, axisVector, displayInfo, dirPoints, Single.MaxValue, Single.MaxValue, Single.MaxValue, 1, 0, lineThickness, thickness:=1)
                Dim color As Integer = valueToColor.Invoke((value1 + value2) / 2)
                ThickLine(lineStart, dirPoints(0), vertices, displayInfo, ElColor1, ElColor1, lineThickness)
                ThickLine(dirPoints(0), lineEnd, vertices, displayInfo, ElColor2, ElColor2, lineThickness)
                ThickLine(dirPoints(1), dirPoints(2), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(2), dirPoints(3), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(3), dirPoints(4), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(4), dirPoints(5), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(5), dirPoints(6), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(6), dirPoints(7), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(7), dirPoints(8), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(8), dirPoints(1), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(9), dirPoints(10), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(10), dirPoints(11), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(11), dirPoints(12), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(12), dirPoints(13), vertices, displayInfo, color, color, lineThickness)
                ThickLine(dirPoints(13), dirPoints(14), vertices, displayInfo, color, color, lineThickness)

            ' Truss and Plain call TransformSpecialLinePoints with no points only to set
            ' lineThickness. Truss runs between the octagon rims and Plain between the nodes, both
            ' blending the two end colours.
            Case SpecialLineSymbol.Truss
                TransformSpecialLinePoints(Nothing, Nothing, Nothing, displayInfo, Nothing, 0, DynSymThick, DynSymThick, 0, 0, lineThickness, thickness)
                ThickLine(newX1(0), newX2(0), vertices, displayInfo, ElColor1, ElColor2, lineThickness)
            Case SpecialLineSymbol.Plain
                TransformSpecialLinePoints(Nothing, Nothing, Nothing, displayInfo, Nothing, 0, DynSymThick, DynSymThick, 0, 0, lineThickness, thickness)
                ThickLine(lineStart, lineEnd, vertices, displayInfo, ElColor1, ElColor2, lineThickness)
            ' Curved three-node lines are approximated by i straight segments through points at
            ' natural coordinate f = j/i, each coloured by interpolating the three values. Truss3
            ' starts and ends at the octagon rims, Plain3 at the nodes.
            Case SpecialLineSymbol.Truss3, SpecialLineSymbol.Plain3
                Dim point2 As SlimDX.Vector3
                Dim newStart As SlimDX.Vector3
                Dim newEnd As SlimDX.Vector3
                TransformSpecialLinePoints(Nothing, Nothing, Nothing, displayInfo, Nothing, 0, DynSymThick, DynSymThick, 0, 0, lineThickness, thickness)
                ' Segment count i = 2 × clamp(1000 \ NumElements, 2, 10): 50 elements give 20
                ' segments, 200 give 10, and 1000 or more give 4.
                Dim i As Integer = Math.Max(Math.Min(1000 \ model.NumElements, 10), 2) * 2 'we want the total number of lines used to represent a curved line to be approximately a constant.

                Select Case symbol
                    Case SpecialLineSymbol.Truss3
                        newStart = newX1(0)
                    Case SpecialLineSymbol.Plain3
                        newStart = lineStart
                End Select
                Dim color1 As Integer = valueToColor.Invoke(value1)
                Dim newColor1 As Integer
                Dim thisElementGeom As VectorDouble()
                thisElementGeom = thisElement.GetAllCoordinatesForDisplay(Nothing)
                Dim f As Double
                ' point2 comes from the element's own interpolation at r = f on the display
                ' geometry, so the segments follow the curve through the midside node. Each
                ' segment's start colour is the previous segment's end colour.
                For j = 1 To i - 1
                    f = j / CDbl(i)
                    point2 = thisElement.TransformRSTtoXYZ(New VectorDouble(f, 0, 0), thisElementGeom).ToVector3
                    Dim value = thisElement.InterpolateLine3(f, value1, valueMid, value2)
                    newColor1 = valueToColor.Invoke(value)
                    ThickLine(newStart, point2, vertices, displayInfo, color1, newColor1, lineThickness)
                    newStart = point2
                    color1 = newColor1
                Next
                Select Case symbol
                    Case SpecialLineSymbol.Truss3
                        newEnd = newX2(0)
                    Case SpecialLineSymbol.Plain3
                        newEnd = lineEnd
                End Select
                ' The last segment runs from the final interpolated point to the end point,
                ' coloured to value2.
                ThickLine(newStart, newEnd, vertices, displayInfo, color1, valueToColor.Invoke(value2), lineThickness)
        End Select
    End Sub


    ''' <summary>
    ''' Maps symbol points given in symbol units into world space and reports the line width in
    ''' pixels. X runs along the unit direction from the chosen node toward directionPoint, and Y
    ''' along the axis perpendicular to both that direction and the view depth. The result is offset
    ''' to the element midpoint (translateFromNode 0), or by translateOffset along the direction
    ''' from node 1 or node 2. With points Nothing, only lineThicknessOut is set and Nothing is
    ''' returned.
    ''' </summary>
    Private Shared Function TransformSpecialLinePoints(deformedNode1 As SlimDX.Vector3, deformedNode2 As SlimDX.Vector3, directionPoint As SlimDX.Vector3, displayInfo As ViewSettings, points As SlimDX.Vector3(), scaleFactorX As Single, scaleFactorY As Single, scaleFactorT As Single, translateFromNode As Integer, translateOffset As Single, ByRef lineThicknessOut As Double, thickness As Double?) As SlimDX.Vector3()
        Dim direction, otherAxis, thirdAxis, offset As SlimDX.Vector3
        ' Symbol scales are capped at ten pixels' worth of world units times the common and symbol
        ' size factors; X is capped in both signs, while Y and the thickness scale are capped only
        ' from above. Example: 0.02 world units per pixel with both factors at 1 gives a limit of
        ' 0.2.
        Dim absoluteScaleLimit = displayInfo.WorldUnitsPerPixel * 10 * displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor
        scaleFactorX = CSng(Math.Max(Math.Min(scaleFactorX, absoluteScaleLimit), -absoluteScaleLimit))
        scaleFactorY = CSng(Math.Min(scaleFactorY, absoluteScaleLimit))
        scaleFactorT = CSng(Math.Min(scaleFactorT, absoluteScaleLimit))
        ' An explicit thickness takes precedence. Otherwise the width is 3 pixels when
        ' scaleFactorT reaches the limit and shrinks in proportion below it, never under 1 pixel;
        ' scaleFactorT at half the limit gives 1.5 pixels.
        If thickness IsNot Nothing Then
            lineThicknessOut = thickness.Value
        Else
            lineThicknessOut = Math.Max(3 * scaleFactorT / absoluteScaleLimit, 1)
        End If
        If points IsNot Nothing Then
            'set up transformations
            Select Case translateFromNode
                Case 0, 1
                    direction = directionPoint - deformedNode1
                Case 2
                    direction = directionPoint - deformedNode2
            End Select
            direction.Normalize()
            ' otherAxis lies in the screen plane, perpendicular to the symbol axis, so Y offsets
            ' appear sideways on screen. thirdAxis completes the frame, but symbol points have Z =
            ' 0, so it does not move them.
            otherAxis = SlimDX.Vector3.Cross(displayInfo.UnProjectNormal(New SlimDX.Vector3(0, 0, -1)), direction)
            otherAxis.Normalize()
            thirdAxis = SlimDX.Vector3.Cross(direction, otherAxis)

            Select Case translateFromNode
                Case 0
                    offset = SlimDX.Vector3.Lerp(deformedNode1, deformedNode2, 0.5F)
                Case 1
                    offset = deformedNode1 + direction * translateOffset
                Case 2
                    offset = deformedNode2 + direction * translateOffset
            End Select

            ' SlimDX uses row vectors, so a point (x, y, z) maps to x·scaleX·direction +
            ' y·scaleY·otherAxis + z·thirdAxis + offset. Example: with scaleFactorX 5, the
            ' resistor's point (3, 0) lands 15 units from the midpoint along the element
            ' direction.
            Dim TransformMatrix As New SlimDX.Matrix
            TransformMatrix.Rows(0) = New SlimDX.Vector4(direction * scaleFactorX, 0)
            TransformMatrix.Rows(1) = New SlimDX.Vector4(otherAxis * scaleFactorY, 0)
            TransformMatrix.Rows(2) = New SlimDX.Vector4(thirdAxis, 0)
            TransformMatrix.Rows(3) = New SlimDX.Vector4(offset, 1)
            Return SlimDX.Vector3.TransformCoordinate(points, TransformMatrix)
        End If
        Return points
    End Function

    ''' <summary>
    ''' Appends one segment as a flat quad of six triangle-list vertices, lineThickness pixels wide
    ''' and turned toward the viewer. The width runs across the segment perpendicular to the view
    ''' depth. The end1 corners get color1 and the end2 corners color2, so the colour blends along
    ''' the length, and every vertex gets the view depth as its normal.
    ''' </summary>
    Public Shared Sub ThickLine(end1 As SlimDX.Vector3, end2 As SlimDX.Vector3, vertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), display As ViewSettings, color1 As Integer, color2 As Integer, Optional lineThickness As Double = 3, Optional offsetFactor As Double = 1)
        ' Converts pixels to world units: 3 pixels at 0.01 world units per pixel make the quad
        ' 0.03 wide, 0.015 on either side of the line.
        lineThickness *= display.WorldUnitsPerPixel

        Dim depthVect = New SlimDX.Vector3(0, 0, -1)
        depthVect = display.UnProjectNormal(depthVect)
        depthVect.Normalize()
        ' A segment pointing straight along the view depth gives a zero cross product here,
        ' leaving no usable width direction.
        Dim normVect = SlimDX.Vector3.Cross(depthVect, end2 - end1)
        normVect.Normalize()

        ' Every corner is shifted by the same amount, DepthBias × ClipDistance × offsetFactor,
        ' along the view depth axis, which moves the whole quad in depth without changing its
        ' screen shape.
        Dim adjust = depthVect
        adjust *= CSng(display.DepthBias * display.ClipDistance * offsetFactor)

        Dim t2 = end1 + normVect * CSng(lineThickness / 2) - adjust
        Dim t1 = end2 + normVect * CSng(lineThickness / 2) - adjust
        Dim t3 = end2 - normVect * CSng(lineThickness / 2) - adjust
        Dim b0 = end1 - normVect * CSng(lineThickness / 2) - adjust

        Dim vertex As New SlimDXCommon.VertexPositionNormalColorTexture2
        vertex.normal = depthVect

        ' The triangles are (t1, b0, t2) and (b0, t1, t3), sharing the diagonal from b0 to t1;
        ' each Add stores the position and colour set just before it.
        vertex.position = t1
        vertex.color = color2
        vertices.Add(vertex)
        vertex.position = b0
        vertex.color = color1
        vertices.Add(vertex)
        vertex.position = t2
        vertex.color = color1
        vertices.Add(vertex)
        vertex.position = b0
        vertex.color = color1
        vertices.Add(vertex)
        vertex.position = t1
        vertex.color = color2
        vertices.Add(vertex)
        vertex.position = t3
        vertex.color = color2
        vertices.Add(vertex)

    End Sub

    ''' <summary>
    ''' Per-element memo shared between successive MakeAnElementFace calls. It holds the resolved
    ''' material, the beam outlines and their face count, the rendered shell thickness and shell
    ''' points, plus a reusable nine-point scratch array. UseElement must be called before reading
    ''' any field for a new element; MakeAnElementFace does this on entry.
    ''' </summary>
    Public Class ElementFaceCache

        Private ElemId As Integer = -1
        Friend Material As MaterialProperties
        Friend HaveBeamPoints, HaveShellThickness As Boolean
        Friend BeamCoordsN1, BeamCoordsEnd, BeamCoordsMidside As SlimDX.Vector3()
        Friend BeamNumFaces As Integer = -1 ' Comes from material, so constant per element.
        Friend ShellThickness As Single
        Friend ShellPoints As SlimDX.Vector3()
        Friend ReadOnly Scratch(8) As SlimDX.Vector3 ' Should be enough space

        ''' <summary>
        ''' ElemId starts at −1, so the first call clears the fields, and later calls with the same
        ''' id keep everything. Scratch is not cleared, because each user overwrites the slots it
        ''' reads.
        ''' </summary>
        Friend Sub UseElement(newElemId As Integer)
            If newElemId <> Me.ElemId Then
                Me.ElemId = newElemId
                Material = Nothing
                HaveBeamPoints = False
                BeamCoordsN1 = Nothing
                BeamCoordsEnd = Nothing
                BeamCoordsMidside = Nothing
                BeamNumFaces = -1
                HaveShellThickness = False
                ShellThickness = 0
                ShellPoints = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Builds one vertex buffer for a list of faces. Each visible element face is drawn through
    ''' MakeAnElementFace, optionally followed by a reversed copy in backColor for the back side.
    ''' Line faces that produced no surfaces are drawn as thick lines, collected separately and
    ''' appended at the end. No cache is passed, so each face gets a fresh one and beam or shell
    ''' points are recomputed per face.
    ''' </summary>
    Public Shared Function SomeElementFaces(Model As ModelData, displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, randomMax As Integer?, faces As IList(Of AFace), containsFace As DelegateAfaceToBoolean, frontColor As Integer, backColor As Integer, textured As Boolean) As VertexBufferWrapper
        Dim blankColor As Integer = frontColor
        Dim nodeCoords As SlimDX.Vector3() = Model.AllNodeCoordinatesSingle


        ' Starts with 10001 slots; MakeFacet and the check below grow the array, and it is cut to
        ' the exact size before the buffer is built.
        Dim TextureVertices As SlimDXCommon.VertexPositionNormalColorTexture2() = New SlimDXCommon.VertexPositionNormalColorTexture2(10000) {}
        Dim LineVertices = New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

        ' When textured, a one-element array switches on texture coordinates in MakeFacet. With
        ' ContourRes 0 and refFace reset to 0 for each face, every facet spans the full 0 to 1
        ' texture range.
        Dim firstVertexInElementFacesDummy As Integer() = If(textured, New Integer(0) {}, Nothing)

        Dim VertexPos As Integer = 0
        For Each face In faces
            Dim thisElement As ElementWrapper = Model.Element(face.ElemID)

            ' With randomMax set, each face is kept with probability randomMax / faces.Count:
            ' randomMax 500 over 2000 faces keeps about a quarter, and values at or above the
            ' count keep every face.
            If randomMax Is Nothing OrElse
               CommonCode.Randomizer.NextDouble < randomMax / faces.Count Then 'Randomly skip elements - to improve performance
                If thisElement.Visible Then
                    Dim previousVertexPos = VertexPos
                    Dim refFace As Integer = 0
                    ' forceSurfaces is set to textured, so textured output always includes beam
                    ' surfaces; normals are always calculated.
                    Dim contoursYN As Boolean = MakeAnElementFace(Model, displayInfo, thisElement, Model.DisplayCache.Pose(face.ElemID), VertexPos, 0, firstVertexInElementFacesDummy, refFace, blankColor, face.FaceID, TextureVertices, nodeCoords, True, textured)

                    Dim previousVertexPos1 = VertexPos - 1
                    ' A back copy is added when textured, or when surfaces are hidden, except for
                    ' face 5 or 6 of a flat element whose faces 5 and 6 are both in the set.
                    If textured Or (Not displayInfo.ShowElementSurfaces And
                       (Not (thisElement.IsFlat And face.FaceID >= 5) OrElse Not containsFace(New AFace(face.ElemID, 5)) OrElse Not containsFace(New AFace(face.ElemID, 6)))) Then
                        ' Doubles the array when fewer than 500 slots remain before the copy.
                        If VertexPos > TextureVertices.Length - 500 Then ReDim Preserve TextureVertices(TextureVertices.Length * 2)
                        Dim previousVertexPosCopy As Integer = previousVertexPos1
                        ' Copies the face's vertices in reverse order, last to first. Reversing a
                        ' triangle list reverses each triangle's winding, and together with the
                        ' negated normal and backColor this produces the face's back side. If the
                        ' face wrote nothing, the bound is −1 and the loop does not run.
                        For n = 0 To previousVertexPosCopy - previousVertexPos
                            TextureVertices(VertexPos) = TextureVertices(previousVertexPos1 - n)
                            TextureVertices(VertexPos).color = backColor
                            TextureVertices(VertexPos).normal *= -1
                            VertexPos += 1
                        Next
                    End If

                    ' A line face that produced no surfaces, because beam surfaces are hidden, is
                    ' drawn as a plain 3-pixel line in blankColor and collected in LineVertices.
                    If Not contoursYN And Not textured And (thisElement.FaceShape(face.FaceID) = FaceShapeType.Line2 Or thisElement.FaceShape(face.FaceID) = FaceShapeType.Line3) Then
                        MakeElementEdgeWithThickLine(Model, displayInfo, LineVertices, face, Function(x) blankColor, 0, 0, 0, 3)
                    End If
                End If
            End If
        Next
        ' Trims the array to exactly the face vertices plus the line vertices, then appends the
        ' lines after all faces. With nothing drawn at all, the upper bound is −1, giving an empty
        ' array.
        ReDim Preserve TextureVertices(VertexPos - 1 + LineVertices.Count)
        For Each v In LineVertices
            TextureVertices(VertexPos) = v
            VertexPos += 1
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, TextureVertices, True)
    End Function


End Class
