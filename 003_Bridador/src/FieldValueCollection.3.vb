' Turns the active field's results into drawing data for Direct3D: line-list arrows for vector
' fields, per-face contour textures, and the textured draw of the shared surface buffer.
' CreateVectorFieldArrows scales each visible node's vector by the legend maximum, then builds,
' sizes, rotates, moves and colours one arrow per node. CreateTextures walks the model's outside
' faces twice, first to count facets and size the 256x256 textures, then to fill one shared pixel
' array through shape-specific helpers that pass a by-reference facet counter down to
' MakeFacetTexture. ThickShellFaceTexture builds shell faces from three related field values.
' RenderContourPlot only draws what SlimDXResources already holds, so its textures, vertex buffer
' and vertex ranges must be stored there first.
Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Returns Nothing when ZoomFactor is 0, because arrow sizes are later divided by it. Arrows
    ''' are built only when the active field value is the magnitude entry of its own vector group.
    ''' In that case the three component entries give the direction and the magnitude entry sets the
    ''' colour and the visibility range.
    ''' </summary>
    Private Function CreateVectorFieldArrows(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal sourceOfMinAndMax As FieldValueCollection) As VertexBufferWrapper
        ' Indexed by node number 1 to NNGESGlobal, so index 0 is never used. Each entry holds a
        ' node's vector divided by the legend maximum. Nodes that are hidden or have no set
        ' component stay at zero length and get no arrow.
        Dim NarrowHead(Model.NNGESGlobal) As SlimDX.Vector3
        If Display.ZoomFactor = 0 Then
            Return Nothing
        End If
        Dim Angle As Double, maxVectorMag As Double
        Dim Mat As SlimDX.Matrix
        Dim NumberOfVertices As Integer = 0
        Dim ArrayCounter As Integer = 0
        Dim i As Integer
        Dim P As SlimDXCommon.VertexPositionColor2()
        Dim NewVertices As Integer
        Dim A As SlimDX.Vector3, B As SlimDX.Vector3
        Dim Component1ID As FieldValueType, Component2ID As FieldValueType, Component3ID As FieldValueType
        Dim VectorMagID As FieldValueType
        Dim node As Integer
        Dim Component1Val As Double, component2Val As Double, component3Val As Double
        Dim j As Integer
        Dim col As Integer
        If VectorMag(ActiveFieldValue) = ActiveFieldValue Then

            Component1ID = VectorXComponent(ActiveFieldValue)
            Component2ID = VectorYComponent(ActiveFieldValue)
            Component3ID = VectorZComponent(ActiveFieldValue)
            VectorMagID = VectorMag(ActiveFieldValue)
            Dim minOfVectorMag As Double
            ' The range comes from sourceOfMinAndMax, not from Me, so arrows from several
            ' collections can share one legend scale and colour range.
            sourceOfMinAndMax.RangeOfFieldValues(Display, minOfVectorMag, maxVectorMag)

            ' Worked example: with min 0 and max 10, legendRange is 10, min becomes -0.01 and
            ' legendRange becomes 10.02. The padded range runs from -0.01 to 10.01, so magnitude
            ' 10 maps to colour fraction (10 + 0.01) / 10.02, about 0.999, and magnitude 0 maps to
            ' about 0.001.
            Dim legendRange As Double = maxVectorMag - minOfVectorMag
            'offset the minimum a little to avoid having a zero length vector which has no direction and is ugly
            minOfVectorMag -= legendRange * 0.001
            'increase the legendRange a little to allow for the offset
            legendRange *= 1.002
            For node = 1 To Model.NNGESGlobal
                ' A node qualifies if it is visible and at least one of its three components is
                ' set. Unset components are treated as 0 below, so a node with only X set still
                ' gets an arrow along X.
                If Model.NodeVisible(node) AndAlso (Me(Component1ID, node) <> NoValue Or Me(Component2ID, node) <> NoValue Or Me(Component3ID, node) <> NoValue) Then
                    Component1Val = Me(Component1ID, node)
                    component2Val = Me(Component2ID, node)
                    component3Val = Me(Component3ID, node)
                    'make it so that an unset value looks like 0
                    If Component1Val = NoValue Then Component1Val = 0
                    If component2Val = NoValue Then component2Val = 0
                    If component3Val = NoValue Then component3Val = 0
                    ' Example: components (3, 4, 0) with max 10 give (0.3, 0.4, 0), length 0.5.
                    ' The arrow is later drawn at half the length of an arrow at the maximum.
                    NarrowHead(node).X = CSng(Component1Val / maxVectorMag)
                    NarrowHead(node).Y = CSng(component2Val / maxVectorMag)
                    NarrowHead(node).Z = CSng(component3Val / maxVectorMag)
                End If
            Next
            ' Reserves 8 vertex slots for every visible node, including nodes that get no arrow.
            ' Those slots keep their default zero position and colour.
            For node = 1 To Model.NNGESGlobal
                If Model.NodeVisible(node) Then
                    NumberOfVertices += 8
                End If
            Next
            ' P starts as Nothing, so this simply allocates it. With no visible nodes the bound is
            ' -1, which gives an empty array.
            ReDim Preserve P(NumberOfVertices - 1)
            ' When min and max are equal, no arrows are placed. The colour fraction divides by
            ' legendRange, so it must be greater than 0.
            If legendRange > 0 Then
                For j = 1 To Model.NNGESGlobal
                    If NarrowHead(j).Length <> 0 Then
                        ' The helper writes an arrow template into P at ArrayCounter and returns
                        ' how many vertices it added. The loops below treat the NewVertices
                        ' entries just before ArrayCounter as the new arrow, so they rely on the
                        ' call having moved ArrayCounter past them.
                        NewVertices = SlimDXCommon.MakeFaceLoadArrow(P, ArrayCounter)
                        For i = ArrayCounter - NewVertices To (ArrayCounter - 1)
                            'Use VertexPositionColor2 so this can be mixed with Vertex3 data types in Model Renderer
                            P(i).Position.X = 18 - P(i).Position.X
                            ' Sizes are divided by ZoomFactor, so arrows keep about the same size
                            ' on screen as the view zooms. X is stretched by 3 and Y and Z by 1.6.
                            ' Example: template X 0 becomes 18, and at zoom 2 that gives 18 / 2 *
                            ' 2 * 1.5 = 27.
                            P(i).Position.X = CSng((P(i).Position.X / Display.ZoomFactor * 2 * 1.5))
                            P(i).Position.Y = CSng((P(i).Position.Y / Display.ZoomFactor * 2 * 0.8))
                            P(i).Position.Z = CSng((P(i).Position.Z / Display.ZoomFactor * 2 * 0.8))
                        Next
                        For i = ArrayCounter - NewVertices To (ArrayCounter - 1)
                            ' Scales the arrow by the normalised length, so a node at half the
                            ' maximum magnitude gets an arrow half as long.
                            P(i).Position.X *= NarrowHead(j).Length
                            P(i).Position.Y *= NarrowHead(j).Length
                            P(i).Position.Z *= NarrowHead(j).Length
                            ' A magnitude outside the padded legend range collapses every vertex
                            ' to the origin. After the move to the node below, that leaves a
                            ' zero-size arrow at the node.
                            If Me(VectorMagID, j) > maxVectorMag Or Me(VectorMagID, j) < minOfVectorMag Then
                                P(i).Position.X = 0
                                P(i).Position.Y = 0
                                P(i).Position.Z = 0
                            End If
                        Next
                        ' Builds a rotation that turns the +X axis onto the node's vector. The
                        ' axis is X cross v and the angle is arccos of (X dot v / |v|). Example: v
                        ' = (0, 0.5, 0) gives axis (0, 0, 0.5) and angle pi/2, which turns X onto
                        ' Y.
                        B.X = 1
                        B.Y = 0
                        B.Z = 0
                        A = SlimDX.Vector3.Cross(B, NarrowHead(j))
                        ' When v is parallel to X the cross product is zero and has no direction,
                        ' so Y is used as the axis instead. For v = (-0.5, 0, 0) the angle is pi,
                        ' so the arrow flips to -X. For +X the angle is 0 and nothing changes.
                        If A.LengthSquared() = 0 Then
                            A.Y = 1
                        End If
                        A.Normalize()
                        Angle = CommonUtilities.ArcCos(SlimDX.Vector3.Dot(B, NarrowHead(j)) / NarrowHead(j).Length)
                        Mat = SlimDX.Matrix.RotationAxis(A, CSng(Angle))
                        For i = ArrayCounter - NewVertices To (ArrayCounter - 1)
                            P(i).Position = SlimDX.Vector3.TransformCoordinate(P(i).Position, Mat)
                        Next

                        ' Maps the magnitude into 0 to 1 over the padded range. With the earlier
                        ' example, magnitude 5 gives (5 + 0.01) / 10.02 = 0.5.
                        If legendRange > 0 Then
                            col = Display.ColorOf(((Me(VectorMagID, j) - minOfVectorMag) / legendRange), True)
                        End If
                        For i = ArrayCounter - NewVertices To (ArrayCounter - 1)
                            ' Moves the rotated arrow onto node j. The default indexer of Model
                            ' supplies the X offset, alongside YGlobal and ZGlobal for Y and Z.
                            P(i).Position.X += Model(j, False)
                            P(i).Position.Y += Model.YGlobal(j, False)
                            P(i).Position.Z += Model.ZGlobal(j, False)
                            P(i).Color = col
                        Next
                    End If
                Next
            End If
        End If
        ' LineList means Direct3D reads the vertices in pairs, each pair forming one segment.
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, CType(P, SlimDXCommon.VertexPositionColor2()), False)
    End Function
    ''' <summary>
    ''' Draws the shared surface vertex buffer once per contour texture, each time over that
    ''' texture's own block of vertices. Nothing is drawn if the textures or the buffer are missing,
    ''' or if the buffer has no vertices.
    ''' </summary>
    Private Sub RenderContourPlot(ByRef Display As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device)
        If SlimDXResources.GetInstance().ContourPlotTextures Is Nothing OrElse SlimDXResources.GetInstance().VB_Surfaces Is Nothing OrElse SlimDXResources.GetInstance().VB_Surfaces.NumberOfVertices <= 0 Then
            Return
        End If

        Display.ElementFacesAreVisible = True

        Dim i As Integer
        ' FirstVertexInTexture holds one start index per texture plus a final end entry, so the
        ' loop stops one short of its upper bound. Example: {0, 600, 900} draws vertices 0 to 599
        ' with texture 0 and 600 to 899 with texture 1.
        For i = 0 To UBound(SlimDXResources.GetInstance().FirstVertexInTexture) - 1
            SlimDXResources.GetInstance.VB_Surfaces.RenderWithTexture(SlimDXResources.GetInstance.ContourPlotTextures(i), False, SlimDXResources.GetInstance().FirstVertexInTexture(i), SlimDXResources.GetInstance().FirstVertexInTexture(i + 1) - 1, False)
        Next
    End Sub

    ''' <summary>
    ''' Returns the contour textures for every outside face, packed as square tiles of ContourRes
    ''' pixels into 256x256 textures. minValue and maxValue are passed to every tile builder, so
    ''' they set the colour scale.
    ''' </summary>
    Private Function CreateTextures(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal fieldValueSingle As FieldValueClass, ByVal BeamPoints As Boolean, ByVal minValue As Double, ByVal maxValue As Double) As SlimDX.Direct3D9.Texture()
        Dim an As System.Collections.ArrayList = model.OutsideFaces()
        Dim myFace As AFace
        Dim ContourRes As Integer = ElementFacesForRendering.TexSideRes(displayInfo.ContourRes, model)
        Dim NumberOfFacets As Integer = 0
        Dim NumberOfTextures As Integer
        Dim TexCount As Integer = 0
        Dim TexNum As Integer
        Dim RenderingElem As ElementWrapper
        Dim Lock As SlimDX.DataRectangle
        Dim ConvArray() As Byte
        Dim FacetCount As Integer
        Dim CurrentFacet As AFace

        ' First pass: count the facets only. The skip test for flat elements must match the second
        ' pass, so that the number of textures covers every facet that gets written.
        For Each CurrentFacet In an
            'First check if this is part of a flat face which should be invisible
            If model.element(CurrentFacet.ElemID).IsFlat AndAlso CurrentFacet.FaceID < 5 AndAlso model.element(CurrentFacet.ElemID).RenderedThickness(displayInfo) = 0 Then
                'in other words, don't count the current face
            Else
                NumberOfFacets += ElementFacesForRendering.NumberOfFacetsOnFace(model.element(CurrentFacet.ElemID), CurrentFacet.FaceID, model.element(CurrentFacet.ElemID).Material())
            End If
        Next CurrentFacet

        ' Example: ContourRes 32 gives 256 \ 32 = 8 tiles per side, so 64 facets fit in one
        ' texture.
        Dim FacesPerTexture As Integer = CInt((256 \ ContourRes) ^ 2)
        ' This is ceiling division: 130 facets at 64 per texture give 129 \ 64 + 1 = 3 textures.
        ' Zero facets still give (-1) \ 64 + 1 = 1 texture, because integer division truncates
        ' toward zero.
        NumberOfTextures = (NumberOfFacets - 1) \ FacesPerTexture + 1
        ' Holds all the textures' pixels back to back, 65536 pixels per texture, in the order the
        ' tiles are written.
        Dim TexU(NumberOfTextures * 256 * 256 - 1) As UInt32
        FacetCount = 0  ' The number of facets in each Tex, plus 1, or in other words the vertex index of the next facet

        ' Second pass: fill the tiles. TexCount is passed by reference through each helper as the
        ' running facet slot in TexU.
        For Each CurrentFacet In an
            myFace = CurrentFacet

            'First check if this is part of a flat face which should be invisible
            If model.element(myFace.ElemID).IsFlat AndAlso myFace.FaceID < 5 AndAlso model.element(myFace.ElemID).RenderedThickness(displayInfo) = 0 Then
                'in other words, don't do anything for the current face
            Else
                RenderingElem = model.element(myFace.ElemID)

                ' Line elements take the field's values at element positions 1 and 2, plus
                ' BeamPoints. Shell shapes get no fieldValueSingle, because ThickShellFaceTexture
                ' reads the shell front, middle and back entries itself. Every other shape takes
                ' its face node values from fieldValueSingle.
                Select Case RenderingElem.Shape
                    Case ShapeType.LINE2, ShapeType.LINE3
                        SolidBeamFaceTexture(model, myFace.ElemID, displayInfo, ContourRes, TexCount, TexU, myFace.FaceID, minValue, maxValue, fieldValueSingle.Value(model, myFace.ElemID, 1), fieldValueSingle.Value(model, myFace.ElemID, 2), BeamPoints, RenderingElem.Material())

                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        ThickShellFaceTexture(model, myFace.ElemID, displayInfo, ContourRes, TexCount, TexU, myFace.FaceID, minValue, maxValue)
                        'put the result into the face texture
                    Case Else
                        OrdinaryFaceTexture(model, displayInfo, fieldValueSingle, minValue, maxValue, RenderingElem, myFace, ContourRes, TexCount, TexU)
                        'put the result into the face texture
                End Select
            End If
        Next CurrentFacet
        ' Reinterprets each UInt32 pixel as 4 bytes in machine byte order. This matches the
        ' in-memory layout that A8R8G8B8 textures use.
        ReDim ConvArray(TexU.Length * 4 - 1)
        Buffer.BlockCopy(TexU, 0, ConvArray, 0, TexU.Length * 4)
        Dim textures(NumberOfTextures - 1) As SlimDX.Direct3D9.Texture
        For TexNum = 0 To NumberOfTextures - 1
            ' Each texture is 256x256 with one level in the managed pool. Level 0 is locked and
            ' given its own 262144-byte slice of ConvArray, starting at TexNum times that size,
            ' written as one contiguous block.
            textures(TexNum) = New SlimDX.Direct3D9.Texture(slimDXDevice, 256, 256, 1, SlimDX.Direct3D9.Usage.None, SlimDX.Direct3D9.Format.A8R8G8B8, SlimDX.Direct3D9.Pool.Managed)
            Lock = textures(TexNum).LockRectangle(0, SlimDX.Direct3D9.LockFlags.None)
            Lock.Data.Write(ConvArray, 256 * 256 * 4 * TexNum, 256 * 256 * 4)
            textures(TexNum).UnlockRectangle(0)
        Next TexNum

        Return textures
    End Function

    ''' <summary>
    ''' Reads the field's values at the face's nodes and passes them to MakeFacetTexture, padded
    ''' with zeros to 8 slots, along with the face's node count. Tri3 and Quad4 list the nodes in
    ''' reverse. Tri6 and Quad8 keep node 1 first and then go backwards. Quad9 faces are treated as
    ''' Quad8, so the ninth node is not passed. Any other face shape makes no call.
    ''' </summary>
    Private Sub OrdinaryFaceTexture(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal fieldValueSingle As FieldValueClass, ByVal minValue As Double, ByVal maxValue As Double, ByVal thisElement As ElementWrapper, ByVal faceThing As AFace, ByVal contourRes As Integer, ByRef faceNo As Integer, ByVal texUArray() As UInt32)
        Select Case thisElement.FaceShape(faceThing.FaceID)
            Case FaceShapeType.Tri3
                MakeFacetTexture(displayInfo, 3, faceNo, texUArray, contourRes, minValue, maxValue, {fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), 0, 0, 0, 0, 0})


            Case FaceShapeType.Tri6
                MakeFacetTexture(displayInfo, 6, faceNo, texUArray, contourRes, minValue, maxValue, {fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)),
                                                  0, 0})

            Case FaceShapeType.Quad4
                MakeFacetTexture(displayInfo, 4, faceNo, texUArray, contourRes, minValue, maxValue, {fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)), 0, 0, 0, 0})

            Case FaceShapeType.Quad8, FaceShapeType.Quad9
                MakeFacetTexture(displayInfo, 8, faceNo, texUArray, contourRes, minValue, maxValue, {fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(8, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(7, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID)),
                                                  fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))})

        End Select
    End Sub

    ''' <summary>
    ''' Builds a shell face tile from three entries of Items: the ShellFrontFieldValue,
    ''' ShellMiddleFieldValue and ShellBackFieldValue of the active value. Faces 1 to 4 are edge
    ''' strips crossing the thickness, face 5 takes front values in reverse order, and face 6 takes
    ''' back values in forward order. Face IDs not listed below make no call.
    ''' </summary>
    Private Sub ThickShellFaceTexture(ByVal Model As ModelData, ByVal Elem As Integer, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As UInt32, ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double)
        'Deals with things which are not straightforward
        Dim ElemWrapper As ElementWrapper = Model.element(Elem)

        Dim thisValue As FieldValueClass = Items(CInt(ShellFrontFieldValue(ActiveFieldValue)))
        Dim middleValue As FieldValueClass = Items(CInt(ShellMiddleFieldValue(ActiveFieldValue)))
        Dim thickValue As FieldValueClass = Items(CInt(ShellBackFieldValue(ActiveFieldValue)))
        Dim i As Integer
        ' These arrays use slots 1 to EType, so they fit up to 9 node values. Slot 0 is left at 0.
        Dim thisValue_valuesOnNodeOfThisElement(9) As Double
        Dim middleValue_valuesOnNodeOfThisElement(9) As Double
        Dim thickValue_valuesOnNodeOfThisElement(9) As Double
        For i = 1 To ElemWrapper.EType
            thisValue_valuesOnNodeOfThisElement(i) = thisValue.Value(Model, Elem, i)
        Next
        For i = 1 To ElemWrapper.EType
            middleValue_valuesOnNodeOfThisElement(i) = middleValue.Value(Model, Elem, i)
        Next
        For i = 1 To ElemWrapper.EType
            thickValue_valuesOnNodeOfThisElement(i) = thickValue.Value(Model, Elem, i)
        Next
        Select Case ElemWrapper.Shape
            Case ShapeType.TRI3
                Select Case faceID
                    Case 1
                        ' Linear edge faces are built as an 8-value patch. Back, middle and front
                        ' at the first node come first, then front at the second node, middle and
                        ' back there. The midpoints along the edge are averages of the corner
                        ' values, e.g. front values 2 and 6 give 4.
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1),
                                                          thisValue_valuesOnNodeOfThisElement(1), (thisValue_valuesOnNodeOfThisElement(1) + thisValue_valuesOnNodeOfThisElement(2)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(2), middleValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(2), (thickValue_valuesOnNodeOfThisElement(1) + thickValue_valuesOnNodeOfThisElement(2)) / 2})
                    Case 2
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(2), middleValue_valuesOnNodeOfThisElement(2),
                                                          thisValue_valuesOnNodeOfThisElement(2), (thisValue_valuesOnNodeOfThisElement(2) + thisValue_valuesOnNodeOfThisElement(3)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(3), (thickValue_valuesOnNodeOfThisElement(2) + thickValue_valuesOnNodeOfThisElement(3)) / 2})
                    Case 3
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3),
                                                          thisValue_valuesOnNodeOfThisElement(3), (thisValue_valuesOnNodeOfThisElement(3) + thisValue_valuesOnNodeOfThisElement(1)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(1), (thickValue_valuesOnNodeOfThisElement(3) + thickValue_valuesOnNodeOfThisElement(1)) / 2})
                    Case 5
                        MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thisValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(2), thisValue_valuesOnNodeOfThisElement(1), 0, 0, 0, 0, 0})
                    Case 6
                        MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(3), 0, 0, 0, 0, 0})
                End Select
            Case ShapeType.TRI6
                Select Case faceID
                    Case 1
                        ' Quadratic edge faces use the element's own mid-edge node. Here the
                        ' sequence is back 3, 2, 1, middle 1, front 1, 2, 3, middle 3, so the
                        ' mid-edge node 2 supplies the midpoints directly instead of an average.
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(1),
                                                          middleValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(2),
                                                          thisValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3)})
                    Case 2
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(5), thickValue_valuesOnNodeOfThisElement(4), thickValue_valuesOnNodeOfThisElement(3),
                                                          middleValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(4),
                                                          thisValue_valuesOnNodeOfThisElement(5), middleValue_valuesOnNodeOfThisElement(5)})
                    Case 3
                        ' The last edge wraps back to node 1, pairing corner 5 with corner 1
                        ' through mid-edge node 6.
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(6), thickValue_valuesOnNodeOfThisElement(5),
                                                          middleValue_valuesOnNodeOfThisElement(5), thisValue_valuesOnNodeOfThisElement(5), thisValue_valuesOnNodeOfThisElement(6),
                                                          thisValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1)})
                    Case 5
                        MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thisValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(6),
                                                          thisValue_valuesOnNodeOfThisElement(5), thisValue_valuesOnNodeOfThisElement(4), thisValue_valuesOnNodeOfThisElement(3),
                                                          thisValue_valuesOnNodeOfThisElement(2), 0, 0})
                    Case 6
                        MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(3),
                                                          thickValue_valuesOnNodeOfThisElement(4), thickValue_valuesOnNodeOfThisElement(5), thickValue_valuesOnNodeOfThisElement(6), 0, 0})

                End Select
            Case ShapeType.QUAD4
                Select Case faceID
                    Case 1
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1),
                                                          thisValue_valuesOnNodeOfThisElement(1), (thisValue_valuesOnNodeOfThisElement(1) + thisValue_valuesOnNodeOfThisElement(2)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(2), middleValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(2), (thickValue_valuesOnNodeOfThisElement(1) + thickValue_valuesOnNodeOfThisElement(2)) / 2})
                    Case 2
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(2), middleValue_valuesOnNodeOfThisElement(2),
                                                          thisValue_valuesOnNodeOfThisElement(2), (thisValue_valuesOnNodeOfThisElement(2) + thisValue_valuesOnNodeOfThisElement(3)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(3), (thickValue_valuesOnNodeOfThisElement(2) + thickValue_valuesOnNodeOfThisElement(3)) / 2})
                    Case 3
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3),
                                                          thisValue_valuesOnNodeOfThisElement(3), (thisValue_valuesOnNodeOfThisElement(3) + thisValue_valuesOnNodeOfThisElement(4)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(4), middleValue_valuesOnNodeOfThisElement(4), thickValue_valuesOnNodeOfThisElement(4), (thickValue_valuesOnNodeOfThisElement(3) + thickValue_valuesOnNodeOfThisElement(4)) / 2})
                    Case 4
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(4), middleValue_valuesOnNodeOfThisElement(4),
                                                          thisValue_valuesOnNodeOfThisElement(4), (thisValue_valuesOnNodeOfThisElement(4) + thisValue_valuesOnNodeOfThisElement(1)) / 2,
                                                          thisValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(1), (thickValue_valuesOnNodeOfThisElement(4) + thickValue_valuesOnNodeOfThisElement(1)) / 2})
                    Case 5
                        ' Front and back faces of a linear quad shell use 4 values. The front
                        ' lists nodes 4 to 1 and the back lists nodes 1 to 4.
                        MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thisValue_valuesOnNodeOfThisElement(4), thisValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(2), thisValue_valuesOnNodeOfThisElement(1), 0, 0, 0, 0})
                    Case 6
                        MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(4), 0, 0, 0, 0})
                End Select
            Case ShapeType.QUAD9, ShapeType.QUAD8
                Select Case faceID
                    Case 1
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(2), thickValue_valuesOnNodeOfThisElement(1),
                                                          middleValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(2),
                                                          thisValue_valuesOnNodeOfThisElement(3), middleValue_valuesOnNodeOfThisElement(3)})
                    Case 2
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(5), thickValue_valuesOnNodeOfThisElement(4), thickValue_valuesOnNodeOfThisElement(3),
                                                          middleValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(4),
                                                          thisValue_valuesOnNodeOfThisElement(5), middleValue_valuesOnNodeOfThisElement(5)})
                    Case 3
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(7), thickValue_valuesOnNodeOfThisElement(6), thickValue_valuesOnNodeOfThisElement(5),
                                                          middleValue_valuesOnNodeOfThisElement(5), thisValue_valuesOnNodeOfThisElement(5), thisValue_valuesOnNodeOfThisElement(6),
                                                          thisValue_valuesOnNodeOfThisElement(7), middleValue_valuesOnNodeOfThisElement(7)})

                    Case 4
                        ' The fourth edge of an 8-node quad wraps from corner 7 through mid-edge
                        ' node 8 to node 1.
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(8), thickValue_valuesOnNodeOfThisElement(7),
                                                          middleValue_valuesOnNodeOfThisElement(7), thisValue_valuesOnNodeOfThisElement(7), thisValue_valuesOnNodeOfThisElement(8),
                                                          thisValue_valuesOnNodeOfThisElement(1), middleValue_valuesOnNodeOfThisElement(1)})
                    Case 5
                        ' QUAD9 shares this branch with QUAD8, so only slots 1 to 8 reach the tile
                        ' and the ninth value is read but not used.
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thisValue_valuesOnNodeOfThisElement(1), thisValue_valuesOnNodeOfThisElement(8),
                                                          thisValue_valuesOnNodeOfThisElement(7), thisValue_valuesOnNodeOfThisElement(6), thisValue_valuesOnNodeOfThisElement(5),
                                                          thisValue_valuesOnNodeOfThisElement(4), thisValue_valuesOnNodeOfThisElement(3), thisValue_valuesOnNodeOfThisElement(2)})
                    Case 6
                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, minValue, maxValue, {thickValue_valuesOnNodeOfThisElement(1), thickValue_valuesOnNodeOfThisElement(2),
                                                          thickValue_valuesOnNodeOfThisElement(3), thickValue_valuesOnNodeOfThisElement(4), thickValue_valuesOnNodeOfThisElement(5),
                                                          thickValue_valuesOnNodeOfThisElement(6), thickValue_valuesOnNodeOfThisElement(7), thickValue_valuesOnNodeOfThisElement(8)})

                End Select
        End Select
    End Sub

End Class
