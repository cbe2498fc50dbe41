' Colours beam faces and draws the screen-space overlays for the active field value, using results
' that this partial class keeps in Items keyed by field value type. SolidBeamFaceTexture chooses
' corner values for each facet of a beam's end, upper and lower faces and passes them to
' MakeFacetTexture. MakeFacetTexture writes one ContourRes-square block of colour texels into a
' shared texture array, at the slot FaceNo selects, and then advances FaceNo. Each overlay routine
' sets an identity world and view with a pixel-sized orthographic projection, turns depth testing
' off, draws, and turns it back on. RangeOfFieldValues gives grouped fields one colour scale, and
' the table, displacement, active-item and unit members answer IFieldValueGroup queries from
' Items.
Option Strict On
Imports SlimDX
Imports SlimDX.Direct3D9

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Emits the facets of one beam face into TexUArray. Face 1 gives one quad facet per pair of
    ''' neighbouring stress points. Any other faceID takes the upper/lower path, where only 2 and 3
    ''' draw, each with HT uniform facets. Each MakeFacetTexture call uses one texture slot through
    ''' FaceNo, so the number of calls made here decides where every later facet's block lands.
    ''' </summary>
    Private Sub SolidBeamFaceTexture(ByVal Model As ModelData, ByVal Elem As Integer, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As UInteger, ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal fvNode1 As Double, ByVal fvNode2 As Double, ByVal beamPoints As Boolean, ByVal material As MaterialWrapper)
        'constant declarations for i.e. HT_CSection number of points to evaluate line stresses (points to do the colors, edge nodes do not need to be included)
        Const HT_CSection As Integer = 3
        Const HT_TSection As Integer = 2
        Const HT_LSection As Integer = 2                                           ' has to be an integer so only longitudinal stresses can be evaluated in this case
        Const HT_ISection As Integer = 3
        Const HT_Rectangular As Integer = 1
        Const HT_Square As Integer = 4
        ' Sizes the local point arrays. The end-face loop reads FacePointTypes up to index
        ' FacePointCount, so the count returned below must stay below this size.
        Const kFacePointsMaxMember As Integer = 26
        Dim LineStressPointA1, LineStressPointA2, LineStressPointB1, LineStressPointB2 As Double
        Dim LineStressPointK, LineStressPointM As Double
        Dim yCoords(kFacePointsMaxMember - 1) As Vector3
        Dim FacePointTypes(kFacePointsMaxMember - 1) As Integer
        Dim FacePointCount As Integer

        ' Only these section types are textured. For any other type the method returns without
        ' touching FaceNo or TexUArray.
        If material.GeometricType = GeometricPropertiesType.CSection Or material.GeometricType = GeometricPropertiesType.TSection Or material.GeometricType = GeometricPropertiesType.LSection Or material.GeometricType = GeometricPropertiesType.ISection Or material.GeometricType = GeometricPropertiesType.RectangularBar Or material.GeometricType = GeometricPropertiesType.RectangularTube Or material.GeometricType = GeometricPropertiesType.CircularBar Or material.GeometricType = GeometricPropertiesType.UniformCircularTube Or material.GeometricType = GeometricPropertiesType.UniformGeneralSection Or material.GeometricType = GeometricPropertiesType.Plate Then

            ' Fills FacePointTypes with one code per point and returns how many points there are.
            ' Codes 1 to 4 select a longitudinal stress point, and 0 marks a point with no stress
            ' value of its own.
            FacePointCount = ElementFacesForRendering.BeamCornersStressPoints(FacePointTypes, material)

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Select Case faceID

                ' End face: iteration k builds the facet between point k-1 and point k, so
                ' FacePointCount points give FacePointCount facets, and the last facet reads the
                ' entry at index FacePointCount.
                Case 1
                    'first end faceID
                    For k = 1 To FacePointCount
                        'get the values of the elements requested of the green, yellow and purple arrows.
                        'then pass this along to MakeFacetTexture to get the texture for the end face
                        ' line stress points are taken as the captured stress value
                        If beamPoints Then
                            ' Point k-1 supplies corners A1 and B1, reading the same stress item
                            ' with last argument 2 for A and 1 for B. With no Case Else, an
                            ' unknown code keeps the values from the previous iteration, or zero
                            ' on the first.
                            Select Case FacePointTypes(k - 1 + 0)
                                ' Both corners on this side become NoValue. MakeFacetTexture then
                                ' finds ShapeVal(1) and ShapeVal(4) both missing, copies in A2 and
                                ' B2, and flags the facet as constant along U.
                                Case 0
                                    ' what should be the value for node stress here?
                                    LineStressPointA1 = NoValue
                                    LineStressPointB1 = NoValue
                                Case 1
                                    LineStressPointA1 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 2)
                                    LineStressPointB1 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 1)
                                Case 2
                                    LineStressPointA1 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 2)
                                    LineStressPointB1 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 1)
                                Case 3
                                    LineStressPointA1 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 2)
                                    LineStressPointB1 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 1)
                                Case 4
                                    LineStressPointA1 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 2)
                                    LineStressPointB1 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 1)
                            End Select
                            ' Point k supplies A2 and B2. An unmatched code here also keeps the
                            ' previous values.
                            Select Case FacePointTypes(k - 1 + 1)
                                ' Here ShapeVal(2) and ShapeVal(3) become NoValue, which
                                ' MakeFacetTexture treats as the constant-V case by copying A1 and
                                ' B1 across.
                                Case 0
                                    ' what should be the value for node stress here?
                                    LineStressPointA2 = NoValue
                                    LineStressPointB2 = NoValue
                                Case 1
                                    LineStressPointA2 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 2)
                                    LineStressPointB2 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 1)
                                Case 2
                                    LineStressPointA2 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 2)
                                    LineStressPointB2 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 1)
                                Case 3
                                    LineStressPointA2 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 2)
                                    LineStressPointB2 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 1)
                                Case 4
                                    LineStressPointA2 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 2)
                                    LineStressPointB2 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 1)
                                Case Else
                            End Select
                        Else
                            ' Without per-point stresses, the facet runs linearly from the node 2
                            ' value on its A edge to the node 1 value on its B edge, the same for
                            ' every k.
                            LineStressPointA1 = fvNode2
                            LineStressPointA2 = fvNode2
                            LineStressPointB2 = fvNode1
                            LineStressPointB1 = fvNode1
                        End If
                        ' Corners are passed as A1, A2, B2, B1, so they land in ShapeVal(1) to
                        ' ShapeVal(4) in that order. The four trailing zeros fill the ParamArray
                        ' but are never read for a 4-sided facet.
                        MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, _
                                         LineStressPointA1, LineStressPointA2, LineStressPointB2, LineStressPointB1, _
                                         0, 0, 0, 0)
                    Next k
                ' Upper (2) and lower (3) faces: each facet is one flat value. With beamPoints all
                ' four corners are NoValue, so every texel ends up as Col(NumberOfColors), the
                ' out-of-range colour. Otherwise face 2 uses fvNode1 and face 3 uses fvNode2.
                Case Else
                    'upper face of the beam case
                    ' line stress points are taken as the captured stress value
                    If beamPoints Then
                        LineStressPointK = NoValue
                        LineStressPointM = NoValue
                    Else
                        LineStressPointK = fvNode1
                        LineStressPointM = fvNode2
                    End If
                    ' HT is the number of facets drawn on faces 2 and 3 for the section type,
                    ' taken from the constants at the top. Plate passes the outer If but has no
                    ' case here, so HT stays 0 and a plate's faces 2 and 3 use no texture slots.
                    Dim HT As Integer
                    Select Case material.GeometricType
                        Case GeometricPropertiesType.CSection
                            HT = HT_CSection
                        Case GeometricPropertiesType.TSection
                            HT = HT_TSection
                        Case GeometricPropertiesType.LSection
                            HT = HT_LSection
                        Case GeometricPropertiesType.ISection
                            HT = HT_ISection
                        Case GeometricPropertiesType.RectangularBar
                            HT = HT_Rectangular
                        Case GeometricPropertiesType.UniformGeneralSection
                            HT = HT_Rectangular
                        Case GeometricPropertiesType.RectangularTube
                            HT = HT_Square
                        Case GeometricPropertiesType.CircularBar
                            ' CircularBar gets 1 + 4 = 5 facets, and UniformCircularTube below
                            ' gets 3 * 4 = 12.
                            HT = HT_Rectangular + HT_Square
                        Case GeometricPropertiesType.UniformCircularTube                       'hopefully this works......
                            HT = 3 * HT_Square                                                    'I am not sure this is the number of points, it is more like the number of rows of points to make the circle...
                    End Select
                    ' Any faceID other than 2 or 3 reaches this Select without a match and emits
                    ' nothing.
                    Select Case faceID
                        Case 2
                            For j = 1 To HT
                                MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, _
                                                 LineStressPointK, LineStressPointK, LineStressPointK, LineStressPointK, _
                                                 0, 0, 0, 0)
                            Next j
                        Case 3
                            For i = 1 To HT                                                                   ' face 3 lower surface
                                MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, _
                                                 LineStressPointM, LineStressPointM, LineStressPointM, LineStressPointM, _
                                                 0, 0, 0, 0)
                            Next i

                    End Select

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Paints one facet into TexUArray. It normalises the first FaceShape values to 0..1 over
    ''' minValue..maxValue and evaluates the matching shape functions at the centre of each cell of
    ''' a ContourRes by ContourRes grid. Each result is mapped to a colour band and stored. The
    ''' texture is addressed as rows of 256 texels, and FaceNo picks the block. A FaceShape other
    ''' than 3, 4, 6 or 8 still uses a slot but writes nothing.
    ''' </summary>
    Private Shared Sub MakeFacetTexture(ByRef Display As ViewSettings, ByRef FaceShape As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As UInteger, ByVal ContourRes As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal ParamArray Value() As Double)
        ' Copy colour spectrum into texture
        Dim udim As Integer
        Dim vol As Integer
        Dim V1 As Single
        Dim V2 As Single
        Dim V3 As Single
        Dim V4 As Single
        Dim V5 As Single
        Dim V6 As Single
        Dim V7 As Single
        Dim V8 As Single
        Dim V9 As Single
        Dim V10 As Single
        Dim u As Integer
        Dim Col() As UInteger
        Dim ii As Integer
        Dim Cr As Integer
        Dim Volgres As Integer
        ' Volgres first holds how many ContourRes-wide blocks fit across 256 texels, e.g. 256 \ 16
        ' = 16. Later the same variable is reused as the colour index.
        If ContourRes > 0 Then
            Volgres = 256 \ ContourRes
        Else
            Volgres = 1
        End If
        Dim ShapeVal(8) As Single                             ' array old nodal values
        Dim FullConstantOpposingVertices As Integer
        ' One entry per colour band plus one more at index NumberOfColors. Every missing or
        ' out-of-range value is clamped to that last entry.
        ReDim Col(Display.NumberOfColors)
        ' Fill in texture colours.
        For i = 0 To Display.NumberOfColors - 1
            ' Each band takes the colour at its midpoint: with 10 colours, band 0 uses
            ' ColorOf(0.05) and band 9 uses ColorOf(0.95).
            Col(i) = CUInt(Display.ColorOf((i + 0.5) / Display.NumberOfColors))
        Next i

        ' In ARGB this is opaque black, the colour every clamped index shows.
        Col(Display.NumberOfColors) = &HFF000000UI                     ' just for out of range elements


        Dim temporary As Single
        ' allocate nodal values to array
        For i = 1 To FaceShape
            ' ShapeVal is 1-based to match the node numbering in the shape functions below. Index
            ' 0 is never used, and only the first FaceShape arguments are read.
            ShapeVal(i) = CSng(Value(i - 1))
        Next i

        ' check to see if edge values are constant , need to change element quads/triangles into stronger elements (less constant
        FullConstantOpposingVertices = 0
        ' When a pair of opposite corners both lack a value, the other pair is copied in, so the
        ' facet does not vary along that direction, and the flag later blanks part of the quad. If
        ' both pairs are missing, the second test sees the already-copied NoValue values and the
        ' flag ends at 2.
        If (ShapeVal(1) = NoValue And ShapeVal(4) = NoValue) Then
            ' constant U direction
            ShapeVal(1) = ShapeVal(2)
            ShapeVal(4) = ShapeVal(3)
            FullConstantOpposingVertices = 1
        End If
        If (ShapeVal(2) = NoValue And ShapeVal(3) = NoValue) Then
            ' constant V direction
            ShapeVal(2) = ShapeVal(1)
            ShapeVal(3) = ShapeVal(4)
            FullConstantOpposingVertices = 2
        End If

        ' Copy stresses into an array
        ' test for and set maxvalue and Min Values
        temporary = CSng(maxValue - minValue)
        ' The range is widened by 0.1% on each side so exact extremes fall inside the first and
        ' last band. With minValue 0 and maxValue 100, minValue becomes -0.1, the span becomes
        ' 100.2, and 100 maps to 100.1 / 100.2 ≈ 0.999.
        minValue = minValue - temporary * 0.001
        temporary = CSng(temporary * 1.002)

        For i = 1 To FaceShape                ' go trough the shape nodes
            ' A missing value becomes -100, far below 0, so texels dominated by it get a negative
            ' index and the out-of-range colour. A zero span sends every present value to 0.5, the
            ' middle of the scale.
            If ShapeVal(i) = NoValue Then
                ShapeVal(i) = -100
            ElseIf NonZero(temporary) Then
                ShapeVal(i) = CSng((ShapeVal(i) - minValue) / temporary)
            Else
                ShapeVal(i) = 0.5!
            End If
        Next i

        ' 0 1 to 0 255/Volgres

        udim = CInt(FaceNo \ CLng(Math.Pow(Volgres, 2)))                               ' rounded to an integer value (is this needed ?)
        vol = CInt(CLng(FaceNo Mod Math.Pow(Volgres, 2)) \ Volgres)
        u = CInt(FaceNo Mod Math.Pow(Volgres, 2) Mod Volgres)

        ' FaceNo is split into a 256-row page (udim), a block column (vol) and a block row (u)
        ' within a Volgres by Volgres grid. With ContourRes 16, Volgres is 16, and FaceNo 37 gives
        ' udim 0, vol 2, u 5. That makes Cr = 5*256*16 + 2*16 = 20512, the texel at row 80, column
        ' 32.
        Cr = udim * 256 * 256 + u * 256 * ContourRes + vol * ContourRes
        ' FaceNo is incremented before drawing, so every call takes a slot even when FaceShape
        ' matches no branch.
        FaceNo += 1

        ' Linear triangle with barycentric weights. The inner bound ContourRes-1-increaseU fills
        ' only the cells on one side of the block's diagonal and leaves the rest of the block
        ' untouched.
        If FaceShape = 3 Then

            ' Make 3-sided element (triangle facet)
            For increaseU = 0 To ContourRes - 1
                V2 = CSng((increaseU + 0.5) / ContourRes)
                ii = Cr + increaseU * 256
                V6 = ShapeVal(3) * V2
                For increaseV = 0 To ContourRes - 1 - increaseU
                    V1 = CSng((increaseV + 0.5) / ContourRes)
                    ' V2 runs down the block's rows and V1 across its columns. With ContourRes 4,
                    ' the first cell samples V1 = V2 = 0.125, giving weights 0.75, 0.125 and
                    ' 0.125.
                    V4 = ShapeVal(1) * (1 - V2 - V1)
                    V5 = ShapeVal(2) * V1
                    V9 = V4 + V5 + V6                                                                     ' average value
                    ' CInt rounds to nearest, with ties to even, so V9*NumberOfColors - 0.5 lands
                    ' on the band that contains V9. With 10 colours, V9 = 0.27 gives CInt(2.2) =
                    ' 2. A negative index and one past the last band both select
                    ' Col(NumberOfColors).
                    Volgres = CInt(V9 * Display.NumberOfColors - 0.5)                                     ' Real to integer conversion
                    If Volgres < 0 Then Volgres = Display.NumberOfColors
                    If Volgres > Display.NumberOfColors Then Volgres = Display.NumberOfColors
                    TexUArray(ii + increaseV) = Col(Volgres)
                Next increaseV
            Next increaseU

        ElseIf FaceShape = 4 Then

            ' Make 4-sided element (quad facet)
            For increaseU = 0 To ContourRes - 1
                ' Bilinear quad: ShapeVal(2) sits at the (0,0) corner, ShapeVal(1) at U=1,
                ' ShapeVal(3) at V=1 and ShapeVal(4) at (1,1), with U down the rows and V across
                ' the columns.
                V2 = CSng((increaseU + 0.5) / ContourRes)
                ii = Cr + increaseU * 256
                For increaseV = 0 To ContourRes - 1
                    ' After a pair was filled by copying, only part of the quad keeps its
                    ' interpolated colour. Flag 1 keeps rows with increaseU up to a quarter of
                    ' ContourRes, and flag 2 keeps rows from three quarters on. Every other row is
                    ' set to -100 and gets the out-of-range colour. With ContourRes 16, flag 1
                    ' keeps rows 0 to 4 and flag 2 keeps rows 12 to 15.
                    If FullConstantOpposingVertices = 1 And increaseU > 0.25 * ContourRes Then
                        V9 = -100                                                                   ' what about the no value when I am rendering half the new element?
                    ElseIf FullConstantOpposingVertices = 2 And increaseU < 0.75 * ContourRes Then
                        V9 = -100                                                                                  ' what about the no value when I am rendering half the new element?
                    Else
                        V1 = CSng((increaseV + 0.5) / ContourRes)
                        V4 = ShapeVal(1) * V2 * (1 - V1)
                        V5 = ShapeVal(2) * (1 - V2) * (1 - V1)
                        V6 = ShapeVal(3) * V1 * (1 - V2)
                        V7 = ShapeVal(4) * V2 * V1
                        V9 = V4 + V5 + V6 + V7                                                       ' average value
                    End If
                    Volgres = CInt(V9 * Display.NumberOfColors - 0.5)                                ' Real to integer conversion
                    If Volgres < 0 Then Volgres = Display.NumberOfColors
                    If Volgres > Display.NumberOfColors Then Volgres = Display.NumberOfColors
                    TexUArray(ii + increaseV) = Col(Volgres)
                Next increaseV
            Next increaseU

        ElseIf FaceShape = 6 Then

            ' Make 6-sided element (quadratic triangle)
            For increaseU = 0 To ContourRes - 1
                ' Six-node quadratic triangle. Nodes 1, 3 and 5 are the corners, each weighted
                ' L(2L-1), and nodes 2, 4 and 6 are the mid-sides, each weighted 4·La·Lb. As in
                ' the linear triangle, only the cells on one side of the diagonal are written.
                V2 = CSng((increaseU + 0.5) / ContourRes)
                ii = Cr + increaseU * 256
                V3 = ShapeVal(5) * V2 * (V2 + V2 - 1)                                                                  ' coverage outside left and right
                For increaseV = 0 To ContourRes - 1 - increaseU
                    V1 = CSng((increaseV + 0.5) / ContourRes)
                    V4 = ShapeVal(1) * (1 - V2 - V1) * (1 - V2 - V1 + (1 - V2 - V1) - 1)
                    V5 = ShapeVal(2) * 4 * V1 * (1 - V2 - V1)
                    V6 = ShapeVal(3) * V1 * (V1 + V1 - 1)
                    V7 = ShapeVal(4) * 4 * V2 * V1
                    V8 = ShapeVal(6) * 4 * (1 - V2 - V1) * V2
                    V9 = V4 + V5 + V6 + V7 + V3 + V8                   ' average value
                    Volgres = CInt(V9 * Display.NumberOfColors - 0.5)  ' Real to integer conversion
                    If Volgres < 0 Then Volgres = Display.NumberOfColors
                    If Volgres > Display.NumberOfColors Then Volgres = Display.NumberOfColors
                    TexUArray(ii + increaseV) = Col(Volgres)
                Next increaseV
            Next increaseU

        ElseIf FaceShape = 8 Then

            ' Make 8-sided element (Serendipity quad facet)
            For increaseU = 0 To ContourRes - 1
                ' Eight-node quad with corner nodes 1, 3, 5 and 7 and mid-side nodes 2, 4, 6 and
                ' 8. V9 first holds the node 6 term, and the summing line reads it before
                ' reassigning V9 to the total.
                V2 = CSng((increaseU + 0.5) / ContourRes)
                ii = Cr + increaseU * 256
                For increaseV = 0 To ContourRes - 1
                    V1 = CSng((increaseV + 0.5) / ContourRes)
                    V4 = ShapeVal(1) * (-V2) * (1 - V1) * (1 - 2 * (V2 - V1))
                    V5 = ShapeVal(2) * 4 * V2 * (1 - V2) * (1 - V1)
                    V6 = ShapeVal(3) * (1 - V2) * (1 - V1) * (1 - 2 * (V2 + V1))
                    V7 = ShapeVal(4) * 4 * V1 * (1 - V2) * (1 - V1)
                    V8 = ShapeVal(5) * (-V1) * (1 - V2) * (1 + 2 * (V2 - V1))
                    V9 = ShapeVal(6) * 4 * V2 * V1 * (1 - V2)
                    V3 = ShapeVal(7) * (-V2) * V1 * (3 - 2 * (V2 + V1))
                    V10 = ShapeVal(8) * 4 * V2 * V1 * (1 - V1)
                    V9 = V4 + V5 + V6 + V7 + V8 + V9 + V3 + V10       ' average value
                    Volgres = CInt(V9 * Display.NumberOfColors - 0.5)
                    If Volgres < 0 Then Volgres = Display.NumberOfColors
                    If Volgres > Display.NumberOfColors Then Volgres = Display.NumberOfColors
                    TexUArray(ii + increaseV) = Col(Volgres)
                Next increaseV
            Next increaseU

        End If
    End Sub

    ''' <summary>
    ''' Draws the colour key as NumberOfColors stacked swatches, 30 by 19 pixels, near the top-left
    ''' of the view, with the lowest band at the bottom. It then draws the value labels for the
    ''' range from RangeOfFieldValues. Nothing is drawn unless Items holds the active field value.
    ''' </summary>
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device)
        If Items.ContainsKey(ActiveFieldValue) Then
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.World, SlimDX.Matrix.Identity)
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.View, SlimDX.Matrix.Identity)
            ' An identity world and view with an OrthoRH of GraphicsWidth by GraphicsHeight put
            ' vertex coordinates in pixels, with the origin at the centre of the view.
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.Projection, Matrix.OrthoRH(CSng(GraphicsWidth), CSng(GraphicsHeight), 0.0F, 4000.0F))

            ' Depth testing is switched off so the overlay draws over the model, and light 0 is
            ' swapped for light 1. Both changes are undone at the end of the method.
            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, False)
            slimDXDevice.EnableLight(0, False)
            slimDXDevice.EnableLight(1, True)

            ' Each band is two triangles, vertices 0-1-2 and 3-4-5, covering one rectangle. Band i
            ' has its lower edge at GraphicsHeight/2 - 50 - 20*(NumberOfColors-1-i) and its top 19
            ' pixels higher, leaving a 1-pixel gap. With 10 colours the top band spans
            ' GraphicsHeight/2 - 50 to GraphicsHeight/2 - 31.
            Dim verts(6 * Display.NumberOfColors - 1) As VertexPositionNormalColor2                  ' six vertices per data
            For increaseI = 0 To Display.NumberOfColors - 1
                verts(increaseI * 6 + 0).position.x = CSng(-GraphicsWidth / 2 + 50)
                verts(increaseI * 6 + 0).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI)))
                verts(increaseI * 6 + 0).position.z = CSng(-0.1)
                verts(increaseI * 6 + 0).normal.z = CSng(-1)
                ' Uses the same midpoint colours as the texture table in MakeFacetTexture, so
                ' swatch i matches texture band i.
                verts(increaseI * 6 + 0).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)

                verts(increaseI * 6 + 1).position.x = CSng(-GraphicsWidth / 2 + 50 + 30)
                verts(increaseI * 6 + 1).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI)))
                verts(increaseI * 6 + 1).position.z = CSng(-0.1)
                verts(increaseI * 6 + 1).normal.z = CSng(-1)
                verts(increaseI * 6 + 1).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)

                verts(increaseI * 6 + 2).position.x = CSng(-GraphicsWidth / 2 + 50 + 30)
                verts(increaseI * 6 + 2).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI) - 19))
                verts(increaseI * 6 + 2).position.z = CSng(-0.1)
                verts(increaseI * 6 + 2).normal.z = CSng(-1)
                verts(increaseI * 6 + 2).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)


                verts(increaseI * 6 + 3).position.x = CSng(-GraphicsWidth / 2 + 50)
                verts(increaseI * 6 + 3).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI)))
                verts(increaseI * 6 + 3).position.z = CSng(-0.1)
                verts(increaseI * 6 + 3).normal.z = CSng(-1)
                verts(increaseI * 6 + 3).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)

                verts(increaseI * 6 + 4).position.x = CSng(-GraphicsWidth / 2 + 50 + 30)
                verts(increaseI * 6 + 4).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI) - 19))
                verts(increaseI * 6 + 4).position.z = CSng(-0.1)
                verts(increaseI * 6 + 4).normal.z = CSng(-1)
                verts(increaseI * 6 + 4).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)

                verts(increaseI * 6 + 5).position.x = CSng(-GraphicsWidth / 2 + 50)
                verts(increaseI * 6 + 5).position.y = CSng(GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - increaseI) - 19))
                verts(increaseI * 6 + 5).position.z = CSng(-0.1)
                verts(increaseI * 6 + 5).normal.z = CSng(-1)
                verts(increaseI * 6 + 5).color = Display.ColorOf((increaseI + 0.5) / Display.NumberOfColors)

            Next increaseI

            ' render the colour key
            Dim vertexBuffer As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, CType(verts, Object), False)
            vertexBuffer.Render(True)

            Dim valMin As Double
            Dim valMax As Double
            ' Labels cover the merged range of the grouped fields. MakeFieldValues builds them for
            ' the active field's name, and they are drawn with the shared font texture.
            RangeOfFieldValues(Display, valMin, valMax)
            Items(ActiveFieldValue).MakeFieldValues(Display, slimDXDevice, valMin, valMax, FieldValueName(ActiveFieldValue)).RenderWithTexture(SlimDXResources.GetInstance.Tex_Font, True)

            ' Enable lighting.
            slimDXDevice.EnableLight(0, True)
            slimDXDevice.EnableLight(1, False)
            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, True)

        End If
    End Sub


    ''' <summary>
    ''' Draws the X, Y and Z reaction sums as text near the bottom-left of the view. Units come from
    ''' sourceOfUnits, which defaults to this collection. When the active field is not a reaction,
    ''' MakeReactionSumText returns an empty buffer and nothing appears.
    ''' </summary>
    Public Sub RenderReactionSums(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, Optional ByVal sourceOfUnits As IFieldValueGroup = Nothing)
        If sourceOfUnits Is Nothing Then
            sourceOfUnits = Me
        End If
        If Items.ContainsKey(ActiveFieldValue) Then
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.World, SlimDX.Matrix.Identity)
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.View, SlimDX.Matrix.Identity)
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.Projection, Matrix.OrthoRH(CSng(GraphicsWidth), CSng(GraphicsHeight), 0.0F, 4000.0F))

            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, False)


            ' Draw the reactions' summation
            MakeReactionSumText(Display, slimDXDevice, sourceOfUnits).RenderWithTexture(SlimDXResources.GetInstance.Tex_Font, True)


            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, True)

        End If

    End Sub

    ''' <summary>
    ''' Draws up to two extra lines of text below the colour key. An empty string leaves its line
    ''' blank.
    ''' </summary>
    Public Sub RenderBottomText(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, Optional ByVal bottomText1 As String = "", Optional ByVal bottomText2 As String = "")
        If Items.ContainsKey(ActiveFieldValue) Then
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.World, SlimDX.Matrix.Identity)
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.View, SlimDX.Matrix.Identity)
            slimDXDevice.SetTransform(SlimDX.Direct3D9.TransformState.Projection, Matrix.OrthoRH(CSng(GraphicsWidth), CSng(GraphicsHeight), 0.0F, 4000.0F))

            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, False)


            MakeBottomText(Display, slimDXDevice, bottomText1, bottomText2).RenderWithTexture(SlimDXResources.GetInstance.Tex_Font, True)


            slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.ZEnable, True)

        End If

    End Sub

    Private Function MakeBottomText(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal bottomText1 As String, ByVal bottomText2 As String) As VertexBufferWrapper


        Dim VLetter() As VertexPositionNormalColorTexture2

        ' Note that maximum number of letters is 240...

        Dim indexInBigArrayOfAllRows As Integer                                'is used to show which row of letters this is (in the large array of all lines of text) (counted from bottom = 0)
        ' verts holds two fixed slots of TextSlotVertices vertices: row 0 for bottomText1 and row
        ' 1 for bottomText2. A slot whose string is empty stays zero-filled, so nothing is drawn
        ' there.
        indexInBigArrayOfAllRows = 0
        Dim verts(TextSlotVertices * 2 - 1) As VertexPositionNormalColorTexture2
        If bottomText1 <> "" Then
            VLetter = MakeUntransformedText(bottomText1)
            ' Copies every element of VLetter except the last and flips the text's y. It shifts
            ' row 0 down by 50 + 20*(NumberOfColors+1) pixels from the top of the view, past the
            ' colour key's rows.
            For increaseJ = 0 To UBound(VLetter) - 1
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.x = CSng(VLetter(increaseJ).position.x - GraphicsWidth / 2 + 50)
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.y = CSng(-VLetter(increaseJ).position.y + GraphicsHeight / 2 - 50 - 20 * (Display.NumberOfColors + 1))
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.z = CSng(-0.1)
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).tu = VLetter(increaseJ).tu
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).tv = VLetter(increaseJ).tv
            Next increaseJ

        End If
        indexInBigArrayOfAllRows += 1
        If bottomText2 <> "" Then
            VLetter = MakeUntransformedText(bottomText2)
            For increaseJ = 0 To UBound(VLetter) - 1
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.x = CSng(VLetter(increaseJ).position.x - GraphicsWidth / 2 + 50)
                ' Row 1 is placed a further 20 pixels lower.
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.y = CSng(-VLetter(increaseJ).position.y + GraphicsHeight / 2 - 50 - 20 * (Display.NumberOfColors + 2))
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).position.z = CSng(-0.1)
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).tu = VLetter(increaseJ).tu
                verts(indexInBigArrayOfAllRows * TextSlotVertices + increaseJ).tv = VLetter(increaseJ).tv
            Next increaseJ

        End If
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, CType(verts, Object), True)

    End Function


    ''' <summary>
    ''' Builds three text lines, Σ of the X, Y and Z components of the active reaction, as one
    ''' vertex buffer. A component missing from Items counts as 0. Every sum is converted with the
    ''' display unit of ActiveFieldValue, not that of the component.
    ''' </summary>
    Private Function MakeReactionSumText(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal sourceOfUnits As IFieldValueGroup) As VertexBufferWrapper
        ' find the string for sums and convert the values to the user display
        If Items.ContainsKey(ActiveFieldValue) Then
            If Items(ActiveFieldValue).IsReaction Then
                ' put the text into arrays
                Dim SumOfString(3) As String                                                          ' always contains the sum of reaction nodes for a specified reaction
                ' Indices 1 to 3 hold X, Y and Z. Index 0 of both arrays is unused.
                Dim FVReaction(3) As FieldValueType
                Dim SumOf As Double
                ' Where to save the corresponding x, y and z sum of reactions
                FVReaction(1) = VectorXComponent(ActiveFieldValue)
                FVReaction(2) = VectorYComponent(ActiveFieldValue)
                FVReaction(3) = VectorZComponent(ActiveFieldValue)

                ' put the value string in array order 
                For i As Integer = 1 To 3
                    ' A component field that was never stored gives a sum of 0.0, which still gets
                    ' a line.
                    If (Items.ContainsKey(FVReaction(i))) Then
                        SumOf = Items(FVReaction(i)).Sum
                    Else
                        SumOf = 0.0
                    End If
                    SumOf = sourceOfUnits.DisplayUnit(ActiveFieldValue).ConvertToUser(SumOf)
                    SumOfString(i) = "Σ " + FieldValueName(FVReaction(i)) + " " + SumOf.ToString(MediumNumberFormat)

                Next i

                Dim VLetter() As VertexPositionNormalColorTexture2
                ' Note that maximum number of letters is 240...

                Dim VNumericText(TextSlotVertices * 3 - 1) As VertexPositionNormalColorTexture2
                ' Row 0 (X) sits 60 pixels above the bottom edge, row 1 (Y) at 40 and row 2 (Z) at
                ' 20, each in its own TextSlotVertices slot.
                For indexInSmallArrayOfAllRows = 0 To 2
                    VLetter = MakeUntransformedText(SumOfString(indexInSmallArrayOfAllRows + 1))             ' creates vertex buffer from string
                    For increaseJ = 0 To UBound(VLetter) - 1
                        VNumericText(indexInSmallArrayOfAllRows * TextSlotVertices + increaseJ).position.x = CSng(VLetter(increaseJ).position.x - GraphicsWidth / 2 + 50)
                        VNumericText(indexInSmallArrayOfAllRows * TextSlotVertices + increaseJ).position.y = CSng(-VLetter(increaseJ).position.y - GraphicsHeight / 2 + 20 * (3 - indexInSmallArrayOfAllRows))
                        VNumericText(indexInSmallArrayOfAllRows * TextSlotVertices + increaseJ).position.z = CSng(-0.1)
                        VNumericText(indexInSmallArrayOfAllRows * TextSlotVertices + increaseJ).tu = VLetter(increaseJ).tu
                        VNumericText(indexInSmallArrayOfAllRows * TextSlotVertices + increaseJ).tv = VLetter(increaseJ).tv
                    Next increaseJ
                Next indexInSmallArrayOfAllRows

                Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, CType(VNumericText, Object), True)
            Else
                ' An empty wrapper lets RenderReactionSums call RenderWithTexture without checking
                ' the field type.
                Return New VertexBufferWrapper(slimDXDevice)
            End If

        Else
            Return New VertexBufferWrapper(slimDXDevice)
        End If

    End Function

    ''' <summary>
    ''' Returns one colour range shared by related fields so they are coloured on a single scale.
    ''' When a longitudinal stress point is active, the range is the union of all four points.
    ''' Otherwise it is the union of the front, back and middle variants of the active field. Each
    ''' item is read straight from Items without a ContainsKey check, so all of them must be
    ''' present. Point ranges -5..2 and -1..8 give -5..8.
    ''' </summary>
    Public Sub RangeOfFieldValues(ByVal display As ViewSettings, ByRef minimum As Double, ByRef maximum As Double)
        If (ActiveFieldValue = FieldValueType.StressLongitudinalPoint1 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint2 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint3 Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint4) Then
            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint1).Minimum, Items(FieldValueType.StressLongitudinalPoint2).Minimum)
            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint3).Minimum, minimum)
            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint4).Minimum, minimum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint1).Maximum, Items(FieldValueType.StressLongitudinalPoint2).Maximum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint3).Maximum, maximum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint4).Maximum, maximum)
        Else
            ' The front, back and middle variants share one scale: minima of -3, -7 and -1 give
            ' -7.
            minimum = Math.Min(Items(ShellFrontFieldValue(ActiveFieldValue)).Minimum, Items(ShellBackFieldValue(ActiveFieldValue)).Minimum)
            minimum = Math.Min(Items(ShellMiddleFieldValue(ActiveFieldValue)).Minimum, minimum)
            maximum = Math.Max(Items(ShellFrontFieldValue(ActiveFieldValue)).Maximum, Items(ShellBackFieldValue(ActiveFieldValue)).Maximum)
            maximum = Math.Max(Items(ShellMiddleFieldValue(ActiveFieldValue)).Maximum, maximum)
        End If
    End Sub


    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' Always False whatever isDeformed is, so this group never asks for a mesh rebuild.
    ''' RebuiltMesh below does nothing in return.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
        Return False
    End Function

    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh

    End Sub


    ''' <summary>
    ''' Appends one column per field value requested in table.Options, starting at columnOffset + 1,
    ''' with the field name as header. Data rows start at firstRow, the row after those already in
    ''' the table. Fields absent from Items get NoValue in each of NumberOfAnyNodes rows. Returns 1
    ''' however many columns were written.
    ''' </summary>
    Public Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer Implements IFieldValueGroup.FillTable
        Dim columnNumber As Integer = columnOffset

        ' Table layout
        ' -------------------------------
        '  | FV_X |  FV_Y  |  FV_Z  | ...
        '  | node |  node  |  node  | ...
        '  |  val |   val  |   val  | ...
        '  |  ... |   ...  |   ...  | ...
        ' -------------------------------

        Dim firstRow As Integer = table.NumberOfRows + 1
        ' Columns follow the order GetFieldValues returns. A field listed twice gets two columns.
        For Each fvid In table.Options.GetFieldValues
            columnNumber += 1
            table(columnNumber) = FieldValueName(fvid)

            If Items.ContainsKey(fvid) Then
                'If active then fill data
                Items(fvid).FillTable(table, columnNumber, firstRow, fvid)
            Else
                'Fill with blank/no value
                For i = 1 To table.Options.NumberOfAnyNodes
                    ' Row i of this block is i + firstRow - 1, matching where stored items start
                    ' writing.
                    table.ValueAt(i + firstRow - 1, columnNumber) = NoValue
                Next i
            End If
        Next fvid

        'Blank table is filled with empty string, but sums at the bottom are filled with zeros.
        If columnNumber = columnOffset AndAlso table.Options.NumberOfAnyNodes > 0 Then
            ' Only reached when no column was added. The row is firstRow + NumberOfAnyNodes - 1,
            ' the last node row, since nothing has been written to the table yet.
            table.ValueAt(table.Options.NumberOfAnyNodes + table.NumberOfRows, 1) = 0.0
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Takes the largest absolute value over whichever of the three component fields exist,
    ''' starting from 0, so the result is never negative and is 0 when none exist. It is the largest
    ''' single component, not a vector length: component maxima of 3 and 4 give 4, not 5.
    ''' </summary>
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
        Dim answer As Double
        If Items.ContainsKey(XFieldValue) Then answer = Math.Max(Items(XFieldValue).MaxAbsoluteValue, answer)
        If Items.ContainsKey(YFieldValue) Then answer = Math.Max(Items(YFieldValue).MaxAbsoluteValue, answer)
        If Items.ContainsKey(ZFieldValue) Then answer = Math.Max(Items(ZFieldValue).MaxAbsoluteValue, answer)
        Return answer
    End Function

    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
        Return ActiveFieldValue
    End Function

    ''' <summary>
    ''' Variants of one quantity share a selection. Setting any longitudinal point, von Mises,
    ''' principal 1 or principal 2 variant sets ActiveThing on every variant of that group that
    ''' Items holds. Any other field sets only itself, and only if it is stored.
    ''' </summary>
    Public Sub SetActiveThing(ByVal fieldValue As FieldValueType, ByVal thingId As Integer)
        If (fieldValue = FieldValueType.StressLongitudinalPoint1 Or fieldValue = FieldValueType.StressLongitudinalPoint2 Or fieldValue = FieldValueType.StressLongitudinalPoint3 Or fieldValue = FieldValueType.StressLongitudinalPoint4) Then
            If Items.ContainsKey(FieldValueType.StressLongitudinalPoint1) Then Items(FieldValueType.StressLongitudinalPoint1).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressLongitudinalPoint2) Then Items(FieldValueType.StressLongitudinalPoint2).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressLongitudinalPoint3) Then Items(FieldValueType.StressLongitudinalPoint3).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressLongitudinalPoint4) Then Items(FieldValueType.StressLongitudinalPoint4).ActiveThing = thingId
        ElseIf (fieldValue = FieldValueType.StressVonMisesBottom Or fieldValue = FieldValueType.StressVonMisesMembrane Or fieldValue = FieldValueType.StressVonMisesUpper) Then
            If Items.ContainsKey(FieldValueType.StressVonMisesBottom) Then Items(FieldValueType.StressVonMisesBottom).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressVonMisesUpper) Then Items(FieldValueType.StressVonMisesUpper).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressVonMisesMembrane) Then Items(FieldValueType.StressVonMisesMembrane).ActiveThing = thingId
        ElseIf (fieldValue = FieldValueType.StressPrincipal1US Or fieldValue = FieldValueType.StressPrincipal1Membrane Or fieldValue = FieldValueType.StressPrincipal1BS) Then
            If Items.ContainsKey(FieldValueType.StressPrincipal1US) Then Items(FieldValueType.StressPrincipal1US).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressPrincipal1BS) Then Items(FieldValueType.StressPrincipal1BS).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressPrincipal1Membrane) Then Items(FieldValueType.StressPrincipal1Membrane).ActiveThing = thingId
        ElseIf (fieldValue = FieldValueType.StressPrincipal2US Or fieldValue = FieldValueType.StressPrincipal2Membrane Or fieldValue = FieldValueType.StressPrincipal2BS) Then
            If Items.ContainsKey(FieldValueType.StressPrincipal2US) Then Items(FieldValueType.StressPrincipal2US).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressPrincipal2BS) Then Items(FieldValueType.StressPrincipal2BS).ActiveThing = thingId
            If Items.ContainsKey(FieldValueType.StressPrincipal2Membrane) Then Items(FieldValueType.StressPrincipal2Membrane).ActiveThing = thingId
        Else
            If Items.ContainsKey(fieldValue) Then Items(fieldValue).ActiveThing = thingId
        End If
    End Sub


    ''' <summary>
    ''' Returns the stored item's copy of its display unit. For a field not in Items it returns a
    ''' new unit built from the field's quantity, so every field value gets a unit.
    ''' </summary>
    Public Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass Implements IFieldValueGroup.DisplayUnit
        If Items.ContainsKey(fieldValueId) Then
            Return Items(fieldValueId).CopyOfDisplayUnit
        Else
            Return New UnitClass(Bridador.FieldValueQuantity(fieldValueId))
        End If
    End Function

End Class
