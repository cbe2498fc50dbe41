Imports System.Math
Imports CDB.ConversionFactors

''' <summary>
''' Wraps one mesh element and answers geometry, topology and integration questions for its shape.
''' Local node numbers are 1-based throughout, and nodal coordinate arrays are indexed by local
''' node. ShapeType.MaxShape is treated everywhere as the 20-node brick: it is named "hex20", uses
''' FaceNodesHex20, and has 20 nodes in the Node_R/S/T tables.
''' </summary>
Class ElementWrapper
    ''' <summary>
    ''' Holds the element's stored data. Every property in this class reads or writes through this
    ''' one object, so two wrappers built on the same implementation read each other's changes at
    ''' once.
    ''' </summary>
    Private actualElement As ElementImplementation
    ''' <summary>
    ''' Gives access to node coordinates, components, the analysis type, the 2D flag and the
    ''' view-change flags. GetX, GetY and GetZ look positions up here by model node id rather than
    ''' storing them in the element, so coordinates always come from the model.
    ''' </summary>
    Private model As ModelData

    Private _ElemID As Integer

    ''' <summary>
    ''' Face node tables. Row = face id - 1, column = position on the face - 1, and 0 pads unused
    ''' positions. Higher-order rows alternate corner and midside nodes, so their odd columns match
    ''' what FaceCornerNode returns.
    ''' </summary>
    Private Shared FaceNodesLine2(,) As Integer = {{1, 2}, {1, 0}, {2, 0}}
    ''' <summary>
    ''' Face 1 lists both ends with midside node 2 between them. The end faces 2 and 3 hold only
    ''' nodes 1 and 3, because node 2 sits at R = 1/2 and is never an end point.
    ''' </summary>
    Private Shared FaceNodesLine3(,) As Integer = {{1, 2, 3}, {1, 0, 0}, {3, 0, 0}}
    ''' <summary>
    ''' Triangles have no face 4. The row is all zeros to keep face ids aligned with the quad
    ''' tables. Face 5 lists the nodes forward and face 6 lists them reversed.
    ''' </summary>
    Private Shared FaceNodesTri3(,) As Integer = {{1, 2, 0}, {2, 3, 0}, {3, 1, 0}, {0, 0, 0}, {1, 2, 3}, {3, 2, 1}}
    ''' <summary>
    ''' Edge rows read corner, midside, corner. For example, face 2 {3,4,5} runs from corner 3
    ''' through midside 4 to corner 5. Face 6 keeps node 1 first and walks 6, 5, 4, 3, 2, which
    ''' reverses the ring while the corners stay on the odd positions 1, 3 and 5.
    ''' </summary>
    Private Shared FaceNodesTri6(,) As Integer = {{1, 2, 3, 0, 0, 0}, {3, 4, 5, 0, 0, 0}, {5, 6, 1, 0, 0, 0}, {0, 0, 0, 0, 0, 0}, {1, 2, 3, 4, 5, 6}, {1, 6, 5, 4, 3, 2}}
    ''' <summary>
    ''' Each edge face lists its two corners in counterclockwise order, so face 4 {4,1} closes the
    ''' loop. Face 6 {4,3,2,1} is face 5 read backwards, which is exactly what GetFaceNode1 to
    ''' GetFaceNode4 return for face 6.
    ''' </summary>
    Private Shared FaceNodesQuad4(,) As Integer = {{1, 2, 0, 0}, {2, 3, 0, 0}, {3, 4, 0, 0}, {4, 1, 0, 0}, {1, 2, 3, 4}, {4, 3, 2, 1}}
    ''' <summary>
    ''' Edge rows are corner, midside, corner; face 3 {5,6,7}, for example, has corners 5 and 7.
    ''' Face 6 keeps node 1 first and reverses the rest, so corners 1, 7, 5 and 3 still sit on
    ''' positions 1, 3, 5 and 7, matching FaceCornerNode for face 6.
    ''' </summary>
    Private Shared FaceNodesQuad8(,) As Integer = {{1, 2, 3, 0, 0, 0, 0, 0}, {3, 4, 5, 0, 0, 0, 0, 0}, {5, 6, 7, 0, 0, 0, 0, 0}, {7, 8, 1, 0, 0, 0, 0, 0}, {1, 2, 3, 4, 5, 6, 7, 8}, {1, 8, 7, 6, 5, 4, 3, 2}}
    ''' <summary>
    ''' Same rows as the 8-node table, with centre node 9 added as the last entry of faces 5 and 6.
    ''' The edge rows never contain node 9, so edges of QUAD8 and QUAD9 give the same nodes.
    ''' </summary>
    Private Shared FaceNodesQuad9(,) As Integer = {{1, 2, 3, 0, 0, 0, 0, 0, 0}, {3, 4, 5, 0, 0, 0, 0, 0, 0}, {5, 6, 7, 0, 0, 0, 0, 0, 0}, {7, 8, 1, 0, 0, 0, 0, 0, 0}, {1, 2, 3, 4, 5, 6, 7, 8, 9}, {1, 8, 7, 6, 5, 4, 3, 2, 9}}
    ''' <summary>
    ''' For solids, each row runs counterclockwise seen from outside, so the right-hand rule gives
    ''' the outward normal. HEX8 face 1 {1,4,3,2} is the bottom, seen from below.
    ''' </summary>
    Private Shared FaceNodesTet4(,) As Integer = {{1, 3, 2}, {1, 2, 4}, {3, 4, 2}, {1, 4, 3}}
    ''' <summary>
    ''' Each row alternates corner and midside around the matching FaceNodesTet4 face. Row 1
    ''' {1,7,3,6,2,5} goes from 1 to 3 through midside 7, from 3 to 2 through 6, and from 2 back to
    ''' 1 through 5, which agrees with the midside positions in Node_R, Node_S and Node_T.
    ''' </summary>
    Private Shared FaceNodesTet10(,) As Integer = {{1, 7, 3, 6, 2, 5}, {1, 5, 2, 9, 4, 8}, {3, 10, 4, 9, 2, 6}, {1, 8, 4, 10, 3, 7}}
    ''' <summary>
    ''' The four triangular sides use three slots plus a 0 pad, so every row is four wide. Each side
    ''' runs base corner, next base corner, then apex 5, and face 5 is the square base.
    ''' </summary>
    Private Shared FaceNodesPyr5(,) As Integer = {{1, 2, 5, 0}, {2, 3, 5, 0}, {3, 4, 5, 0}, {4, 1, 5, 0}, {1, 4, 3, 2}}
    ''' <summary>
    ''' Side rows hold six nodes and two 0 pads. Face 1 {1,6,2,11,5,10} goes from corner 1 over base
    ''' midside 6 to corner 2, up over 11 to apex 5, and back down over 10 to corner 1. Face 5 is
    ''' the eight-node base, read in the same order as FaceNodesPyr5 row 5.
    ''' </summary>
    Private Shared FaceNodesPyr13(,) As Integer = {{1, 6, 2, 11, 5, 10, 0, 0}, {2, 7, 3, 12, 5, 11, 0, 0}, {3, 8, 4, 13, 5, 12, 0, 0}, {4, 9, 1, 10, 5, 13, 0, 0}, {1, 9, 4, 8, 3, 7, 2, 6}}
    ''' <summary>
    ''' Faces 1 and 2 are the triangles at t = -1 and t = +1 and carry a 0 pad. Faces 3 to 5 are the
    ''' quad sides. Face 1 {1,3,2} runs opposite to face 2 {4,5,6} because the two ends face away
    ''' from each other.
    ''' </summary>
    Private Shared FaceNodesWedge6(,) As Integer = {{1, 3, 2, 0}, {4, 5, 6, 0}, {1, 2, 5, 4}, {2, 3, 6, 5}, {3, 1, 4, 6}}
    ''' <summary>
    ''' Per Node_T, nodes 7 to 9 are bottom-edge midsides, 13 to 15 are top-edge midsides, and 10 to
    ''' 12 are vertical-edge midsides at t = 0. For example, face 3 {1,7,2,11,5,13,4,10} runs along
    ''' the bottom edge, up edge 2-5, back along the top and down edge 4-1.
    ''' </summary>
    Private Shared FaceNodesWedge15(,) As Integer = {{1, 9, 3, 8, 2, 7, 0, 0}, {4, 13, 5, 14, 6, 15, 0, 0}, {1, 7, 2, 11, 5, 13, 4, 10}, {2, 8, 3, 12, 6, 14, 5, 11}, {3, 9, 1, 10, 4, 15, 6, 12}}
    ''' <summary>
    ''' Face 2 {5,6,7,8} is the top. Faces 3 to 6 are the sides: face 3 {1,2,6,5} is the s = -1
    ''' side, and the rest follow around the box to face 6 on r = -1.
    ''' </summary>
    Private Shared FaceNodesHex8(,) As Integer = {{1, 4, 3, 2}, {5, 6, 7, 8}, {1, 2, 6, 5}, {2, 3, 7, 6}, {3, 4, 8, 7}, {4, 1, 5, 8}}
    ''' <summary>
    ''' Each row alternates corner and midside. Positions 1, 3, 5 and 7 give the four corners of the
    ''' matching FaceNodesHex8 row, so face 1 {1,12,4,11,3,10,2,9} keeps the bottom face's order 1,
    ''' 4, 3, 2.
    ''' </summary>
    Private Shared FaceNodesHex20(,) As Integer = {{1, 12, 4, 11, 3, 10, 2, 9}, {5, 17, 6, 18, 7, 19, 8, 20}, {1, 9, 2, 14, 6, 17, 5, 13}, {2, 10, 3, 15, 7, 18, 6, 14}, {3, 11, 4, 16, 8, 19, 7, 15}, {4, 12, 1, 13, 5, 20, 8, 16}}

    ''' <summary>
    ''' Keeps references to the model and the implementation without checking either.
    ''' </summary>
    Public Sub New(ByVal ownerModel As ModelData, ByVal elementImplementation As ElementImplementation, ByVal elemID As Integer)
        actualElement = elementImplementation
        model = ownerModel
        _ElemID = elemID
    End Sub

#Region "General element properties"
    ''' <summary>
    ''' Maps a 1-based local node to its model node id, which GetX, GetY and GetZ use for lookups.
    ''' </summary>
    Public ReadOnly Property Links(ByVal LocalNode As Integer) As Integer
        Get
            ' Every coordinate and displacement lookup in this class passes through this mapping.
            ' A 1-based local number taken from the face tables or from Node_R, Node_S and Node_T
            ' becomes a model node id here.
            Return actualElement.Links(LocalNode)
        End Get
    End Property

    Public ReadOnly Property Links() As Integer()
        Get
            Return actualElement.Links()
        End Get
    End Property
    ''' <summary>
    ''' As the default property, wrapper(i) returns the same model node id as Links(i).
    ''' </summary>
    Default Public ReadOnly Property Node(ByVal LocalNode As Integer) As Integer
        Get
            Return actualElement.Links(LocalNode)
        End Get
    End Property

    Public Property ComponentId() As Integer
        Get
            Return actualElement.ComponentId
        End Get
        Set(ByVal value As Integer)
            ' The flag is raised on every set, even when the value does not change.
            model.ViewChanges.MeshInterior = True
            actualElement.ComponentId = value
        End Set
    End Property
    ''' <summary>
    ''' Looked up from ComponentId on every call and not cached, so it follows any change to
    ''' ComponentId.
    ''' </summary>
    Public Function Material() As MaterialWrapper
        Return model.Components.MaterialWrapper(ComponentId)
    End Function

    ''' <summary>
    ''' Nearly every method below branches on this value on each call. Nothing in this class caches
    ''' it, so a change to the implementation's shape takes effect at once.
    ''' </summary>
    Public ReadOnly Property Shape() As ShapeType
        Get
            Return actualElement.Shape
        End Get
    End Property

    ''' <summary>
    ''' The write-only setters below each change one field of this same orientation object.
    ''' </summary>
    Public ReadOnly Property Orientation() As ElementImplementation.ElemOrientation
        Get
            Return actualElement.Orientation
        End Get
    End Property

    Public WriteOnly Property OrientationWay() As OrientationType
        Set(ByVal value As OrientationType)
            ' Each setter writes a single field of the implementation's orientation, so a full U
            ' or V vector takes three separate assignments.
            actualElement.Orientation.Way = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUX() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorUX = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUY() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorUY = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUZ() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorUZ = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorVX() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorVX = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorVY() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorVY = value
        End Set
    End Property
    Public WriteOnly Property OrientationVectorVZ() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.VectorVZ = value
        End Set
    End Property
    Public WriteOnly Property OrientationAngleDegrees() As Double
        Set(ByVal value As Double)
            actualElement.Orientation.AngleDegrees = value
        End Set
    End Property

    ''' <summary>
    ''' Dofs reads this flag. A truss line element gets no rotational unknowns in the 2D and 3D
    ''' static, eigen and modal cases.
    ''' </summary>
    Public Property Truss() As Boolean
        Get
            Return actualElement.Truss
        End Get
        Set(ByVal value As Boolean)
            actualElement.Truss = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the value as a plain number. Use ShellOffsetWithUnit when the unit is needed.
    ''' </summary>
    Public ReadOnly Property ShellOffset() As Double
        Get
            ' NativeValue is returned exactly as stored, with no unit conversion here.
            Return actualElement.ShellOffset.NativeValue
        End Get
    End Property

    Public ReadOnly Property ShellOffsetWithUnit() As ValueWithUnit
        Get
            ' Keeps the unit together with the number for callers that need to convert it.
            ' ShellOffset drops the unit.
            Return actualElement.ShellOffset
        End Get
    End Property

    Public Property ReleaseRotUNode1() As Boolean
        Get
            Return actualElement.ReleaseRotUNode1
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotUNode1 = value
        End Set
    End Property
    Public Property ReleaseRotVNode1() As Boolean
        Get
            Return actualElement.ReleaseRotVNode1
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotVNode1 = value
        End Set
    End Property
    Public Property ReleaseRotWNode1() As Boolean
        Get
            Return actualElement.ReleaseRotWNode1
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotWNode1 = value
        End Set
    End Property
    Public Property ReleaseRotUNode2() As Boolean
        Get
            Return actualElement.ReleaseRotUNode2
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotUNode2 = value
        End Set
    End Property
    Public Property ReleaseRotVNode2() As Boolean
        Get
            Return actualElement.ReleaseRotVNode2
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotVNode2 = value
        End Set
    End Property
    Public Property ReleaseRotWNode2() As Boolean
        Get
            Return actualElement.ReleaseRotWNode2
        End Get
        Set(ByVal value As Boolean)
            actualElement.ReleaseRotWNode2 = value
        End Set
    End Property
#End Region

#Region "Get nodal coordinates"
    ''' <summary>
    ''' Positions are read from the model by global node id on every call. Elements that share a
    ''' node therefore always see the same coordinate, and nothing is cached here.
    ''' </summary>
    Public Function GetX(ByVal LocalNode As Integer) As Double
        Return model.XGlobal(Links(LocalNode), False)
    End Function
    Public Function GetY(ByVal LocalNode As Integer) As Double
        ' YGlobal and ZGlobal take only the node id; the extra False flag is passed to the X
        ' lookup alone.
        Return model.YGlobal(Links(LocalNode))
    End Function
    Public Function GetZ(ByVal LocalNode As Integer) As Double
        Return model.ZGlobal(Links(LocalNode))
    End Function

    ' Returns 1-based arrays
    Public Function GetAllX() As Double()
        ' The upper bound EType gives EType + 1 slots. Index 0 is unused and stays 0.0.
        Dim array(EType) As Double
        Dim i As Integer
        For i = 1 To EType
            array(i) = GetX(i)
        Next
        ' The array has EType + 1 entries and index 0 is not read. Inverted, Length2D, Length3D,
        ' Area2D, Area3D and Volume3D expect this same 1-based layout for their caller arrays.
        Return array
    End Function
    Public Function GetAllY() As Double()
        Dim array(EType) As Double
        Dim i As Integer
        For i = 1 To EType
            array(i) = GetY(i)
        Next
        Return array
    End Function
    Public Function GetAllZ() As Double()
        Dim array(EType) As Double
        Dim i As Integer
        For i = 1 To EType
            array(i) = GetZ(i)
        Next
        Return array
    End Function
#End Region

#Region "Shapes and shape-related functions"
    ''' <summary>
    ''' Case and surrounding spaces are ignored. A name that is not recognised silently becomes
    ''' LINE2. A Nothing name throws on ToLower.
    ''' </summary>
    Public Shared Function ShapeByName(ByVal ShapeName As String) As ShapeType
        Select Case ShapeName.ToLower.Trim
            Case "line2" : Return ShapeType.LINE2
            Case "line3" : Return ShapeType.LINE3
            Case "tri3" : Return ShapeType.TRI3
            Case "tri6" : Return ShapeType.TRI6
            Case "quad4" : Return ShapeType.QUAD4
            Case "quad8" : Return ShapeType.QUAD8
            Case "quad9" : Return ShapeType.QUAD9
            Case "quad12" : Return ShapeType.QUAD12
            Case "tet4" : Return ShapeType.TET4
            Case "tet10" : Return ShapeType.TET10
            Case "pyr5" : Return ShapeType.PYR5
            Case "pyr13" : Return ShapeType.PYR13
            Case "wedge6" : Return ShapeType.WEDGE6
            Case "wedge15" : Return ShapeType.WEDGE15
            Case "hex8" : Return ShapeType.HEX8
            ' "hex20" maps to MaxShape, and ShapeName maps it back, so the two functions
            ' round-trip for every listed name.
            Case "hex20" : Return ShapeType.MaxShape
        End Select
        Return ShapeType.LINE2 'default
    End Function

    ''' <summary>
    ''' Returns the lower-case names that ShapeByName accepts.
    ''' </summary>
    Public Shared Function ShapeName(ByVal Shape As ShapeType) As String
        Select Case Shape
            Case ShapeType.LINE2 : Return "line2"
            Case ShapeType.LINE3 : Return "line3"
            Case ShapeType.TRI3 : Return "tri3"
            Case ShapeType.TRI6 : Return "tri6"
            Case ShapeType.QUAD4 : Return "quad4"
            Case ShapeType.QUAD8 : Return "quad8"
            Case ShapeType.QUAD9 : Return "quad9"
            Case ShapeType.QUAD12 : Return "quad12"
            Case ShapeType.TET4 : Return "tet4"
            Case ShapeType.TET10 : Return "tet10"
            Case ShapeType.PYR5 : Return "pyr5"
            Case ShapeType.PYR13 : Return "pyr13"
            Case ShapeType.WEDGE6 : Return "wedge6"
            Case ShapeType.WEDGE15 : Return "wedge15"
            Case ShapeType.HEX8 : Return "hex8"
            Case ShapeType.MaxShape : Return "hex20"
        End Select
        ' Unlike ShapeByName, an unmapped shape throws here instead of defaulting.
        Throw New System.Exception("E890802")
    End Function

    ' Returns the number of nodes of each element
    Public ReadOnly Property EType() As Integer
        Get
            ' Loops over local nodes run from 1 to EType, and nodal arrays are sized EType + 1.
            ' This count is therefore expected to match the shape's node tables, for example 8 for
            ' HEX8 and 20 for MaxShape.
            Return actualElement.EType
        End Get
    End Property

    ''' <summary>
    ''' Line face 1 is the whole line, and faces 2 and 3 are its end points. Flat faces 1 to 4 are
    ''' edges, and faces 5 and 6 are the two sides.
    ''' </summary>
    Public Function FaceShape(ByVal FaceID As Integer) As FaceShapeType
        Select Case Shape
            Case ShapeType.LINE2
                ' Face 1 of a line is the whole element, so its face shape has the same node count
                ' as the element itself.
                If FaceID = 1 Then Return FaceShapeType.Line2
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point
            Case ShapeType.LINE3
                If FaceID = 1 Then Return FaceShapeType.Line3
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point

            Case ShapeType.TRI3
                ' The three edges of a triangle are line faces. Faces 5 and 6 are the two sides of
                ' the surface, so both have the full triangle shape.
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Then Return FaceShapeType.Line2
                ' Triangle face 4 does not exist. The 0 returned here is what makes NumFaceNodes
                ' return 0 for it.
                If FaceID = 4 Then Return 0
                If FaceID = 5 Then Return FaceShapeType.Tri3
                If FaceID = 6 Then Return FaceShapeType.Tri3
            Case ShapeType.TRI6
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Then Return FaceShapeType.Line3
                If FaceID = 4 Then Return 0
                If FaceID = 5 Then Return FaceShapeType.Tri6
                If FaceID = 6 Then Return FaceShapeType.Tri6
            Case ShapeType.QUAD4
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line2
                If FaceID = 5 Then Return FaceShapeType.Quad4
                If FaceID = 6 Then Return FaceShapeType.Quad4
            Case ShapeType.QUAD8
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line3
                If FaceID = 5 Then Return FaceShapeType.Quad8
                If FaceID = 6 Then Return FaceShapeType.Quad8
            Case ShapeType.QUAD9
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line3
                If FaceID = 5 Then Return FaceShapeType.Quad9
                If FaceID = 6 Then Return FaceShapeType.Quad9

            ' All faces of a tetrahedron share one shape, so FaceID is not range-checked here.
            Case ShapeType.TET4 : Return FaceShapeType.Tri3
            Case ShapeType.TET10 : Return FaceShapeType.Tri6

            Case ShapeType.PYR5
                ' Faces 1 to 4 are the triangular sides meeting at apex 5, and face 5 is the
                ' square base. This matches the row widths in FaceNodesPyr5, where the side rows
                ' end in a 0 pad.
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri3
                If FaceID = 5 Then Return FaceShapeType.Quad4
            Case ShapeType.PYR13
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri6
                If FaceID = 5 Then Return FaceShapeType.Quad8

            Case ShapeType.WEDGE6
                ' Faces 1 and 2 are the triangular ends and faces 3 to 5 are the quad sides. A
                ' FaceID of 6 matches neither check and falls through to the throw.
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri3
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad4
            Case ShapeType.WEDGE15
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri6
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad8

            Case ShapeType.HEX8 : Return FaceShapeType.Quad4
            ' The 20-node brick's faces have no centre node, so they are Quad8 rather than Quad9.
            ' This is why the FaceNodesHex20 rows are eight wide.
            Case ShapeType.MaxShape : Return FaceShapeType.Quad8
        End Select
        ' Reached when a shape's face id falls outside its listed faces. TET and HEX shapes return
        ' before this regardless of FaceID.
        Throw New System.Exception("E487251")
    End Function

#Region "Nodes on faces"
    ''' <summary>
    ''' Must stay in step with the FaceNodes tables. For example, TRI6 face 6 gives corners 1, 5, 3,
    ''' which matches the table row {1,6,5,4,3,2}.
    ''' </summary>
    Private Function GetFaceNode1(ByVal FaceID As Integer) As Integer
        If Shape = ShapeType.LINE2 Then
            ' On the whole line (face 1) and on the first end (face 2), the first corner is node
            ' 1. The far end (face 3) is node 2 for LINE2 and node 3 for LINE3, which skips the
            ' midside node.
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 2
        End If
        If Shape = ShapeType.LINE3 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 3
        End If

        ' TRI3 has no face 4 branch, so asking for it falls through every block and reaches the
        ' throw. This agrees with FaceShape returning 0 and with the all-zero table row.
        If Shape = ShapeType.TRI3 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 3
        End If
        ' Corner numbers here are odd because TRI6 numbers its ring corner, midside, corner. Face
        ' 2 therefore starts at corner 3 and face 3 at corner 5.
        If Shape = ShapeType.TRI6 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 5
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 1
        End If
        If Shape = ShapeType.QUAD4 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 4
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 4
        End If
        ' QUAD8 and QUAD9 share one branch because node 9 is never a face corner.
        If Shape = ShapeType.QUAD8 Or Shape = ShapeType.QUAD9 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 7
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 1
        End If

        ' TET4 and TET10 use the same corner numbers 1 to 4, so one branch serves both. The same
        ' holds for each linear and quadratic pair below.
        If Shape = ShapeType.TET4 Or Shape = ShapeType.TET10 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 1
        End If

        ' Base corners 1 to 4 start faces 1 to 4 in turn. The base face 5 starts at node 1 and
        ' continues 4, 3, 2, as in the table row.
        If Shape = ShapeType.PYR5 Or Shape = ShapeType.PYR13 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 4
            If FaceID = 5 Then Return 1
        End If


        ' The top face 2 starts at node 4, and the quad sides, faces 3 to 5, start at nodes 1, 2
        ' and 3 in turn.
        If Shape = ShapeType.WEDGE6 Or Shape = ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 4
            If FaceID = 3 Then Return 1
            If FaceID = 4 Then Return 2
            If FaceID = 5 Then Return 3
        End If

        ' HEX8 and MaxShape share corners 1 to 8, so the 20-node brick reuses this branch and its
        ' midside nodes never appear here.
        If Shape = ShapeType.HEX8 Or Shape = ShapeType.MaxShape Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 1
            If FaceID = 4 Then Return 2
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 4
        End If
        ' Reached for any shape and face pair with no branch above, such as a line asked for
        ' FaceID 4.
        Throw New System.Exception("E238970")
    End Function
    ''' <summary>
    ''' Returns the second corner in the same walk as the FaceNodes rows. The point faces 2 and 3 of
    ''' a line have no second corner, so they reach the throw.
    ''' </summary>
    Private Function GetFaceNode2(ByVal FaceID As Integer) As Integer
        If Shape = ShapeType.LINE2 Then
            If FaceID = 1 Then Return 2
        End If
        If Shape = ShapeType.LINE3 Then
            If FaceID = 1 Then Return 3
        End If
        ' For TRI3 faces 5 and 6 the second corner is node 2 in both directions, because reversing
        ' {1,2,3} to {3,2,1} leaves the middle node in place.
        If Shape = ShapeType.TRI3 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 1
            If FaceID = 5 Then Return 2
            If FaceID = 6 Then Return 2
        End If
        If Shape = ShapeType.TRI6 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 1
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 5
        End If
        If Shape = ShapeType.QUAD4 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 2
            If FaceID = 6 Then Return 3
        End If
        If Shape = ShapeType.QUAD8 Or Shape = ShapeType.QUAD9 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 7
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 7
        End If

        If Shape = ShapeType.TET4 Or Shape = ShapeType.TET10 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 4
        End If
        If Shape = ShapeType.PYR5 Or Shape = ShapeType.PYR13 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 4
        End If

        If Shape = ShapeType.WEDGE6 Or Shape = ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
            If FaceID = 5 Then Return 1
        End If
        If Shape = ShapeType.HEX8 Or Shape = ShapeType.MaxShape Then
            If FaceID = 1 Then Return 4
            If FaceID = 2 Then Return 6
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
            If FaceID = 5 Then Return 4
            If FaceID = 6 Then Return 1
        End If
        Throw New System.Exception("E238971")
    End Function
    ''' <summary>
    ''' Only faces with at least three corners have a third corner. Line shapes and the edge faces 1
    ''' to 4 of flat shapes have no branch here, so they throw.
    ''' </summary>
    Private Function GetFaceNode3(ByVal FaceID As Integer) As Integer
        If Shape = ShapeType.TRI3 Then
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 1
        End If
        If Shape = ShapeType.TRI6 Then
            If FaceID = 5 Then Return 5
            If FaceID = 6 Then Return 3
        End If
        If Shape = ShapeType.QUAD4 Then
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 2
        End If
        If Shape = ShapeType.QUAD8 Or Shape = ShapeType.QUAD9 Then
            If FaceID = 5 Then Return 5
            If FaceID = 6 Then Return 5
        End If

        ' Each tet face is a triangle, so its third corner closes the face. Face 3, for example,
        ' runs 3, 4, 2 and ends at node 2.
        If Shape = ShapeType.TET4 Or Shape = ShapeType.TET10 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 4
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
        End If
        If Shape = ShapeType.PYR5 Or Shape = ShapeType.PYR13 Then
            If FaceID = 1 Then Return 5
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 5
            If FaceID = 5 Then Return 3
        End If

        If Shape = ShapeType.WEDGE6 Or Shape = ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 6
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 6
            If FaceID = 5 Then Return 4
        End If
        If Shape = ShapeType.HEX8 Or Shape = ShapeType.MaxShape Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 7
            If FaceID = 3 Then Return 6
            If FaceID = 4 Then Return 7
            If FaceID = 5 Then Return 8
            If FaceID = 6 Then Return 5
        End If
        Throw New System.Exception("E238972")
    End Function
    ''' <summary>
    ''' Only quadrilateral faces have a fourth corner. For pyramids that is face 5 only, for wedges
    ''' faces 3 to 5, and for bricks every face. Triangles, tets and line faces throw.
    ''' </summary>
    Private Function GetFaceNode4(ByVal FaceID As Integer) As Integer
        If Shape = ShapeType.QUAD4 Then
            If FaceID = 5 Then Return 4
            If FaceID = 6 Then Return 1
        End If
        If Shape = ShapeType.QUAD8 Or Shape = ShapeType.QUAD9 Then
            If FaceID = 5 Then Return 7
            If FaceID = 6 Then Return 3
        End If
        If Shape = ShapeType.PYR5 Or Shape = ShapeType.PYR13 Then
            If FaceID = 5 Then Return 2
        End If

        If Shape = ShapeType.WEDGE6 Or Shape = ShapeType.WEDGE15 Then
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 5
            If FaceID = 5 Then Return 6
        End If
        ' The fourth corner completes each brick face in the order of FaceNodesHex8; bottom face
        ' 1, for example, ends 1, 4, 3, 2.
        If Shape = ShapeType.HEX8 Or Shape = ShapeType.MaxShape Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 8
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 6
            If FaceID = 5 Then Return 7
            If FaceID = 6 Then Return 8
        End If
        Throw New System.Exception("E238973")
    End Function
    ''' <summary>
    ''' Returns the corner node at position 1 to 4 of a face. Any other FaceNode matches no case and
    ''' returns 0. The GetFaceNodeN functions throw when the shape has no such corner on that face;
    ''' for example, a line's end point has only corner 1.
    ''' </summary>
    Public Function FaceCornerNode(ByVal FaceNode As Integer, ByVal FaceID As Integer) As Integer
        Select Case FaceNode
            Case 1 : Return GetFaceNode1(FaceID)
            Case 2 : Return GetFaceNode2(FaceID)
            Case 3 : Return GetFaceNode3(FaceID)
            Case 4 : Return GetFaceNode4(FaceID)
        End Select
    End Function

    ''' <summary>
    ''' Returns any node, corner or midside, at a face position. Padding positions return 0, and ids
    ''' beyond the table bounds throw IndexOutOfRangeException.
    ''' </summary>
    Public Function FaceAnyNode(ByVal faceNode As Integer, ByVal faceID As Integer) As Integer
        ' faceID selects the row and faceNode the column, both turned from 1-based into 0-based
        ' indexes. ThicknessOfEdge walks positions 1 to NumFaceNodes, so it never reaches the
        ' padding. A shape with no case below returns the Integer default 0.
        Select Case Shape
            Case ShapeType.LINE2 : Return FaceNodesLine2(faceID - 1, faceNode - 1)
            Case ShapeType.LINE3 : Return FaceNodesLine3(faceID - 1, faceNode - 1)

            Case ShapeType.TRI3 : Return FaceNodesTri3(faceID - 1, faceNode - 1)
            Case ShapeType.TRI6 : Return FaceNodesTri6(faceID - 1, faceNode - 1)
            Case ShapeType.QUAD4 : Return FaceNodesQuad4(faceID - 1, faceNode - 1)
            Case ShapeType.QUAD8 : Return FaceNodesQuad8(faceID - 1, faceNode - 1)
            Case ShapeType.QUAD9 : Return FaceNodesQuad9(faceID - 1, faceNode - 1)

            Case ShapeType.TET4 : Return FaceNodesTet4(faceID - 1, faceNode - 1)
            Case ShapeType.TET10 : Return FaceNodesTet10(faceID - 1, faceNode - 1)

            Case ShapeType.PYR5 : Return FaceNodesPyr5(faceID - 1, faceNode - 1)
            Case ShapeType.PYR13 : Return FaceNodesPyr13(faceID - 1, faceNode - 1)

            Case ShapeType.WEDGE6 : Return FaceNodesWedge6(faceID - 1, faceNode - 1)
            Case ShapeType.WEDGE15 : Return FaceNodesWedge15(faceID - 1, faceNode - 1)

            Case ShapeType.HEX8 : Return FaceNodesHex8(faceID - 1, faceNode - 1)
            Case ShapeType.MaxShape : Return FaceNodesHex20(faceID - 1, faceNode - 1)
        End Select
    End Function
#End Region

    ' Returns the normal unit vector at the given local node and face in the physical element (not the parent element!)
    ' It is assumed that the element has already been validated - that the normals point in proper directions
    Public Sub FaceNormalAtNode(ByVal faceId As Integer, ByVal localNode As Integer, ByRef nX As Double, ByRef nY As Double, ByRef nZ As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double)
        ' The cross products below give the outward normal only because FactorsForFaceNormal pairs
        ' each face with tangent directions in a fixed order. If you change a face's node order,
        ' or add a shape, update both places together.
        Dim j As Integer, k As Integer, i As Integer, Inode As Integer
        Dim Factor1 As Double, Factor2 As Double
        ' These arrays hold 21 slots because a shape has at most 20 nodes.
        ' ShapeFunctionDerivatives writes only the entries its shape uses, and fresh arrays keep
        ' every other entry at zero.
        Dim IA(20) As Double, Ib(20) As Double, IC(20) As Double
        ' A, B and C are used from index 1 to 3. They start at zero, and the += sums below depend
        ' on that.
        Dim A(3) As Double, B(3) As Double, C(3) As Double
        Dim Distance As Double
        ' The derivatives are taken at the node's own parent coordinates, so the normal belongs to
        ' that node and not to the face centre. On curved higher-order faces, two nodes of the
        ' same face can get different normals.
        ShapeFunctionDerivatives(Node_R(localNode), Node_S(localNode), Node_T(localNode), IA, Ib, IC)

        ' For solids, A and B are the two surface tangents of the face. For flat elements, on
        ' every face id, this first pass yields the shell normal, because faces 1 to 5 use the
        ' same factors (NR, NS) as face 5.
        If IsVolume() OrElse IsFlat() Then
            ' Each node adds its coordinates weighted by the two factors. A and B therefore become
            ' the two tangent vectors, built from the shape-function derivatives taken at the
            ' chosen node.
            For j = 1 To EType
                FactorsForFaceNormal(faceId, IA(j), Ib(j), IC(j), Factor1, Factor2)
                A(1) += Factor1 * X(j)
                A(2) += Factor1 * Y(j)
                A(3) += Factor1 * Z(j)

                B(1) += Factor2 * X(j)
                B(2) += Factor2 * Y(j)
                B(3) += Factor2 * Z(j)
            Next
            ' Worked example on a HEX8 unit cube at a top node, face 2: the factors NR then NS
            ' give A = (0.5, 0, 0) and B = (0, 0.5, 0), so C = (0, 0, 0.25). After normalising
            ' this is (0, 0, 1), pointing out of the top.
            CommonUtilities.CrossProduct(A(1), A(2), A(3), B(1), B(2), B(3), C(1), C(2), C(3))
        ElseIf IsLine() Then
            ' For lines, C is dx/dr, scaled by -1 on face 2 and +1 on face 3. At either end it
            ' therefore points away from the element.
            For k = 1 To EType
                ' Only Factor1 is used for lines. On face 1 it is 0, so C collects nothing from
                ' any node.
                FactorsForFaceNormal(faceId, IA(k), Ib(k), IC(k), Factor1, Factor2)
                C(1) += Factor1 * X(k)
                C(2) += Factor1 * Y(k)
                C(3) += Factor1 * Z(k)
            Next
        End If


        ' Faces 1 to 4 of a flat element are its edges. The edge normal lies in the shell plane,
        ' so it is built as (edge tangent) x (shell normal). This relies on C still holding the
        ' shell normal from the pass above.
        If IsFlat() AndAlso faceId < 5 Then
            ' A still holds the shell tangent from the first pass. It must be zeroed before the
            ' edge tangent is summed into it.
            Array.Clear(A, 0, A.Length)
            ' Factor1 is chosen per node from the same derivative arrays, according to the edge.
            ' Factor2 from the first pass is not used in this loop.
            For i = 1 To EType
                Select Case Shape
                    Case ShapeType.TRI3, ShapeType.TRI6
                        Select Case faceId
                            ' The tangent runs along each edge in node order. TRI3 face 1 goes +r
                            ' from node 1 to 2. Face 2 goes from (1,0) to (0,1), which is d/ds -
                            ' d/dr. Face 3 goes -s back to node 1.
                            Case 1 : Factor1 = IA(i)
                            ' Worked example for TRI3 face 2 with nodes (0,0), (1,0), (0,1): NS -
                            ' NR is (0, -1, 1), so A = node 3 - node 2 = (-1, 1, 0). Crossing it
                            ' with the shell normal (0, 0, 1) gives (1, 1, 0), which points out of
                            ' the slanted edge.
                            Case 2 : Factor1 = Ib(i) - IA(i)
                            Case 3 : Factor1 = -Ib(i)
                        End Select
                    Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Select Case faceId
                            ' QUAD edges walk the unit square counterclockwise: +r, +s, -r, -s for
                            ' faces 1 to 4.
                            Case 1 : Factor1 = IA(i)
                            Case 2 : Factor1 = Ib(i)
                            Case 3 : Factor1 = -IA(i)
                            Case 4 : Factor1 = -Ib(i)
                        End Select
                End Select
                ' Worked example for a QUAD4 unit square in the XY plane, at node 1 on face 1: NR
                ' = (-1, 1, 0, 0), so A = (1, 0, 0). With shell normal B = (0, 0, 1), the cross
                ' product A x B = (0, -1, 0) points out of the bottom edge.
                A(1) += Factor1 * X(i)
                A(2) += Factor1 * Y(i)
                A(3) += Factor1 * Z(i)
            Next
            ' The shell normal is moved into B before C is overwritten, because CrossProduct
            ' writes its result into C.
            B(1) = C(1)
            B(2) = C(2)
            B(3) = C(3)
            CommonUtilities.CrossProduct(A(1), A(2), A(3), B(1), B(2), B(3), C(1), C(2), C(3))
        End If

        ' Distance is the length of the raw vector. Dividing by it makes n a unit vector. The raw
        ' length scales with element size and is not kept.
        Distance = CommonUtilities.VectorMagnitude(C)
        C(1) /= Distance
        C(2) /= Distance
        C(3) /= Distance
        ' Results come back only through nX, nY and nZ. X, Y and Z are read but never written,
        ' although they are passed ByRef.
        nX = C(1)
        nY = C(2)
        nZ = C(3)
    End Sub
    ''' <summary>
    ''' Returns the multipliers that turn the shape-function derivatives at a node into the face's
    ''' two tangent vectors. Their cross product (factor1 tangent x factor2 tangent) points outward.
    ''' Only factor1 is set for lines.
    ''' </summary>
    Private Sub FactorsForFaceNormal(ByVal faceId As Integer, ByVal NR As Double, ByVal NS As Double, ByVal NT As Double, ByRef factor1 As Double, ByRef factor2 As Double)
        Select Case Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                Select Case faceId
                    ' Line face 1 is the line itself and gets no tangent factor. Only the end
                    ' faces 2 and 3 carry a direction.
                    Case 1 : factor1 = 0
                    Case 2 : factor1 = -NR
                    Case 3 : factor1 = NR
                End Select
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                Select Case faceId
                    Case 1, 2, 3, 4, 5
                        factor1 = NR : factor2 = NS
                    ' Face 6 is the back of a flat element. Swapping the factors flips the cross
                    ' product, so the normal comes out opposite to face 5.
                    Case 6
                        factor1 = NS : factor2 = NR
                End Select
            Case ShapeType.TET4, ShapeType.TET10
                Select Case faceId
                    ' Face 1 is the tet base at t = 0, listed {1,3,2}. Here e_s x e_r = -e_t,
                    ' which points away from node 4.
                    Case 1 : factor1 = NS : factor2 = NR
                    ' Face 2 {1,2,4} lies on s = 0. Here e_r x e_t = -e_s, which is outward.
                    Case 2 : factor1 = NR : factor2 = NT
                    ' TET face 3 is the slanted face r+s+t = 1. Here (e_r - e_t) x (e_s - e_t) =
                    ' (1,1,1), which points outward from the parent tetrahedron.
                    Case 3 : factor1 = NR - NT : factor2 = NS - NT
                    ' Face 4 {1,4,3} lies on r = 0. Here e_t x e_s = -e_r, which is outward.
                    Case 4 : factor1 = NT : factor2 = NS
                End Select
            Case ShapeType.PYR5, ShapeType.PYR13
                Select Case faceId
                    ' PYR face 1 lies on the s = +1 side and slopes to the apex. Here (e_t - e_s)
                    ' x e_r = (0,1,1), which is outward.
                    Case 1 : factor1 = NT - NS : factor2 = NR
                    ' Face 2 {2,3,5} is the r = -1 side. Here (e_t + e_r) x e_s = (-1, 0, 1),
                    ' which leans outward and up toward the apex.
                    Case 2 : factor1 = NT + NR : factor2 = NS
                    ' Face 3 {3,4,5} is the s = -1 side. Here e_r x (e_t + e_s) = (0, -1, 1).
                    Case 3 : factor1 = NR : factor2 = NT + NS
                    ' Face 4 {4,1,5} is the r = +1 side. Here e_s x (e_t - e_r) = (1, 0, 1).
                    Case 4 : factor1 = NS : factor2 = NT - NR
                    ' Face 5 is the base at t = 0. Here e_s x e_r = -e_t, which points away from
                    ' the apex.
                    Case 5 : factor1 = NS : factor2 = NR
                End Select
            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                Select Case faceId
                    ' Face 1 is the t = -1 end, so e_s x e_r = -e_t. Face 2 at t = +1 swaps the
                    ' order to give +e_t.
                    Case 1 : factor1 = NS : factor2 = NR
                    Case 2 : factor1 = NR : factor2 = NS
                    ' Face 3 {1,2,5,4} lies on s = 0. Here e_r x e_t = -e_s.
                    Case 3 : factor1 = NR : factor2 = NT
                    ' WEDGE face 4 is the slanted side r+s = 1. Here e_t x (e_r - e_s) = (1,1,0).
                    Case 4 : factor1 = NT : factor2 = NR - NS
                    ' Face 5 {3,1,4,6} lies on r = 0. Here e_t x e_s = -e_r.
                    Case 5 : factor1 = NT : factor2 = NS
                End Select
            Case ShapeType.HEX8, ShapeType.MaxShape
                Select Case faceId
                    ' HEX face 1 is the bottom, t = -1. Here d/ds x d/dr = -t, which is outward.
                    ' The other hex faces follow the same rule: face 2 is r x s = +t, and face 4
                    ' is s x t = +r.
                    Case 1 : factor1 = NS : factor2 = NR
                    Case 2 : factor1 = NR : factor2 = NS
                    ' Face 3 is s = -1, where e_r x e_t = -e_s. Face 5 (s = +1) reverses this to
                    ' e_t x e_r = +e_s, and face 6 (r = -1) uses e_t x e_s = -e_r.
                    Case 3 : factor1 = NR : factor2 = NT
                    Case 4 : factor1 = NS : factor2 = NT
                    Case 5 : factor1 = NT : factor2 = NR
                    Case 6 : factor1 = NT : factor2 = NS
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' These three groups are disjoint. QUAD12 belongs to none of them.
    ''' </summary>
    Public Function IsLine() As Boolean
        Return Shape = ShapeType.LINE2 Or Shape = ShapeType.LINE3
    End Function
    Public Function IsFlat() As Boolean
        Return Shape = ShapeType.TRI3 Or Shape = ShapeType.TRI6 _
            Or Shape = ShapeType.QUAD4 Or Shape = ShapeType.QUAD8 Or Shape = ShapeType.QUAD9
    End Function
    Public Function IsVolume() As Boolean
        ' MaxShape is counted here with the other solids, so FaceNormalAtNode treats it as a
        ' volume.
        Return Shape = ShapeType.PYR5 Or Shape = ShapeType.PYR13 _
            Or Shape = ShapeType.TET4 Or Shape = ShapeType.TET10 _
            Or Shape = ShapeType.WEDGE6 Or Shape = ShapeType.WEDGE15 _
            Or Shape = ShapeType.HEX8 Or Shape = ShapeType.MaxShape
    End Function

    ' Returns the face IDs for this element
    Public Function FaceIDs() As IEnumerable(Of Integer)
        ' Face ids are not contiguous for triangles, which skip 4. Loop over this list rather than
        ' over a 1-to-N count.
        Dim faceIdList As New List(Of Integer)
        Select Case Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3)
            Case ShapeType.TRI3, ShapeType.TRI6
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3) : faceIdList.Add(5) : faceIdList.Add(6)
            Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3) : faceIdList.Add(4) : faceIdList.Add(5) : faceIdList.Add(6)

            Case ShapeType.TET4, ShapeType.TET10
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3) : faceIdList.Add(4)

            ' Pyramids and wedges both have five faces, but their face shapes differ: a pyramid
            ' has four triangles and one quad, and a wedge has two triangles and three quads.
            Case ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3) : faceIdList.Add(4) : faceIdList.Add(5)

            Case ShapeType.HEX8, ShapeType.MaxShape
                faceIdList.Add(1) : faceIdList.Add(2) : faceIdList.Add(3) : faceIdList.Add(4) : faceIdList.Add(5) : faceIdList.Add(6)
        End Select
        ' A new list is built on each call, so a caller can change the returned list without
        ' affecting later calls.
        Return faceIdList
    End Function
#End Region

#Region "Number of Gaussian points"
    ''' <summary>
    ''' Weights are given in each shape's parent domain, so for the standard rules the weights sum
    ''' to the parent size. That size is 1/2 for the triangle, 1 for the unit square, 1/6 for the
    ''' tetrahedron, 4/3 for the pyramid, 1 for the wedge and 8 for the brick. Pass the same reduced
    ''' and extended flags here as to GP_R, GP_S, GP_T and NumberOfGaussianPoints. A point number
    ''' outside the rule matches no case and returns 0.0.
    ''' </summary>
    Public Function GaussWeight(ByRef Gaussint As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        ' c1, c2, c3, a1 and a2 are set only in the PYR13 and MaxShape branches, where each point
        ' weight is a product of one weight per direction.
        Dim c1, c2, c3, a1, a2 As Double
        Select Case Shape
            Case ShapeType.TRI3
                ' TRI3 reacts only to extended. Without it, the rule is one centroid point
                ' carrying the whole triangle area.
                If extended Then
                    Select Case Gaussint
                        ' This is the 4-point triangle rule with one negative weight: -27/96 + 3 x
                        ' 25/96 = 48/96 = 1/2. TRI6 uses this same rule when reduced.
                        Case 1 : Return -27.0 / 48.0 / 2.0
                        Case 2 : Return 25.0 / 48.0 / 2.0
                        Case 3 : Return 25.0 / 48.0 / 2.0
                        Case 4 : Return 25.0 / 48.0 / 2.0
                        Case Else
                    End Select
                Else
                    ' One point with the full parent area 1/2, for any point number.
                    Return 1 / 2.0
                End If
            Case ShapeType.TRI6
                ' TRI6 reacts only to reduced, and extended is ignored. The reduced case reuses
                ' the 4-point rule from TRI3 extended.
                If reduced Then
                    Select Case Gaussint
                        Case 1 : Return -27.0 / 48.0 / 2.0
                        Case 2 : Return 25.0 / 48.0 / 2.0
                        Case 3 : Return 25.0 / 48.0 / 2.0
                        Case 4 : Return 25.0 / 48.0 / 2.0
                        Case Else
                    End Select
                Else
                    Select Case Gaussint
                        ' Seven-point rule. It sums to 0.1125 + 3 x 0.0662 + 3 x 0.0630, which is
                        ' about 0.5.
                        Case 1 : Return 9.0 / 80.0
                        Case 2 : Return 0.0661970764
                        Case 3 : Return 0.0661970764
                        Case 4 : Return 0.0661970764
                        Case 5 : Return 0.0629695903
                        Case 6 : Return 0.0629695903
                        Case 7 : Return 0.0629695903
                    End Select
                End If
            Case ShapeType.QUAD4
                If reduced Then
                    ' One point at the centre of the unit square, carrying the whole area of 1.
                    Return 1
                Else
                    ' Four points, each carrying a quarter of the unit square's area.
                    Return 1 / 4.0
                End If
            Case ShapeType.QUAD8, ShapeType.QUAD9
                If reduced Then
                    ' For QUAD8 and QUAD9 the reduced rule is the 2x2 rule: four points of weight
                    ' 1/4, summing to 1.
                    Return 1.0 / 4.0
                Else
                    Select Case Gaussint
                        ' 3x3 product rule on [0,1]^2. The 1D weights are 5/18 and 8/18, giving
                        ' 25/324 at corners, 40/324 at edge points and 64/324 at the centre.
                        ' Together these sum to 324/324 = 1.
                        Case 1 : Return 0.07716049382716049
                        Case 2 : Return 0.12345679012345678
                        Case 3 : Return 0.07716049382716049
                        Case 4 : Return 0.12345679012345678
                        Case 5 : Return 0.19753086419753085
                        Case 6 : Return 0.12345679012345678
                        Case 7 : Return 0.07716049382716049
                        Case 8 : Return 0.12345679012345678
                        Case 9 : Return 0.07716049382716049
                    End Select
                End If
            Case ShapeType.TET4
                ' TET4 reacts only to extended. Without it, the rule is a single centroid point.
                If extended Then
                    Select Case Gaussint
                        ' Five-point tet rule, also the default for TET10: -2/15 + 4 x 3/40 = 1/6.
                        ' The first weight is negative.
                        Case 1 : Return -0.13333333333336
                        Case 2 : Return 0.075000000000015
                        Case 3 : Return 0.075000000000015
                        Case 4 : Return 0.075000000000015
                        Case 5 : Return 0.075000000000015
                        Case Else
                    End Select
                Else
                    ' One centroid point carrying the whole parent volume; 0.1666666666667 is 1/6
                    ' rounded.
                    Return 0.1666666666667
                End If
            Case ShapeType.TET10
                ' With extended, TET10 uses the 14-point rule. Otherwise it uses the 5-point rule
                ' from the TET4 extended branch, so TET10 never drops to a single point.
                If extended Then
                    Select Case Gaussint
                        ' Fourteen points summing to 6 x 0.00709 + 4 x 0.01878 + 4 x 0.01225,
                        ' which is about 1/6.
                        Case 1 : Return 0.007091003462847
                        Case 2 : Return 0.007091003462847
                        Case 3 : Return 0.007091003462847
                        Case 4 : Return 0.007091003462847
                        Case 5 : Return 0.007091003462847
                        Case 6 : Return 0.007091003462847
                        Case 7 : Return 0.018781320953003
                        Case 8 : Return 0.018781320953003
                        Case 9 : Return 0.018781320953003
                        Case 10 : Return 0.018781320953003
                        Case 11 : Return 0.012248840519394
                        Case 12 : Return 0.012248840519394
                        Case 13 : Return 0.012248840519394
                        Case 14 : Return 0.012248840519394
                        Case Else
                    End Select
                Else
                    Select Case Gaussint
                        Case 1 : Return -0.13333333333336
                        Case 2 : Return 0.075000000000015
                        Case 3 : Return 0.075000000000015
                        Case 4 : Return 0.075000000000015
                        Case 5 : Return 0.075000000000015

                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                Select Case Gaussint
                    ' Two layers of four points each: 4 x 0.1008 + 4 x 0.2325, which is about 4/3.
                    Case 1, 2, 3, 4 : Return 0.100785882079825
                    Case 5, 6, 7, 8 : Return 0.232547451253508
                    Case Else
                End Select
            Case ShapeType.PYR13
                ' Here c1 is the off-centre 1D weight and c2 the centre one. This is the reverse
                ' of MaxShape below. The layer weights a1, a2 and c3 sum to 1/3, and the 3x3
                ' in-plane sum is (c1 + c2 + c1)^2 = 4, so the total is 4/3.
                c1 = 0.555555555555556 : c2 = 0.888888888888889
                ' a1 weights the top layer (points 1 to 9, at GP_T 0.705), a2 the middle layer
                ' (0.347) and c3 the bottom layer (0.073). The layer weights grow toward the base,
                ' from about 0.030 to 0.157.
                a1 = 0.029950703008581
                a2 = 0.146246269259866
                c3 = 0.157136361064887
                Select Case Gaussint
                    ' Within each 9-point layer, R changes slowest and S fastest. Points 1, 3, 7
                    ' and 9 sit at (±, ±), where both 1D weights are c1.
                    Case 1, 3, 7, 9 : Return a1 * c1 * c1 '- Corners
                    Case 2, 4, 6, 8 : Return a1 * c1 * c2 '- Mid

                    Case 5 : Return a1 * c2 * c2 '- Center

                    Case 10, 12, 16, 18 : Return a2 * c1 * c1 '- Corners
                    Case 11, 13, 15, 17 : Return a2 * c1 * c2 '- Mid
                    Case 14 : Return a2 * c2 * c2 '- Center

                    Case 19, 21, 25, 27 : Return c3 * c1 * c1 '- Corners
                    Case 20, 22, 24, 26 : Return c3 * c1 * c2 '- Mid
                    Case 23 : Return c3 * c2 * c2 '- Center
                    Case Else
                End Select
            Case ShapeType.WEDGE6
                Select Case Gaussint
                    ' Three triangle points of weight 1/6, times the 3-point rule in T: 5/54 for
                    ' the end layers and 8/54 for the middle layer. These sum to 54/54 = 1.
                    Case 1, 2, 3, 7, 8, 9 : Return 0.092592592592593
                    Case 4, 5, 6 : Return 0.148148148148148
                    Case Else
                End Select
            Case ShapeType.WEDGE15
                Select Case Gaussint
                    ' Layer sums are 3/12 + 3/108 = 5/18 for each end layer and 3 x 2/15 + 3 x
                    ' 2/135 = 4/9 for the middle layer. The total is 1.
                    Case 1, 2, 3, 13, 14, 15 : Return 0.083333333333333
                    ' Dividing the end-layer weights by 5/9 gives in-plane weights of 0.15 and
                    ' 1/60. Three of each sum to 0.45 + 0.05 = 0.5, the triangle area. The middle
                    ' layer gives the same after dividing by 8/9.
                    Case 4, 5, 6, 16, 17, 18 : Return 0.009259259259259
                    Case 7, 8, 9 : Return 0.133333333333333
                    Case 10, 11, 12 : Return 0.014814814814815
                    Case Else
                End Select
            Case ShapeType.HEX8
                ' This is the 2x2x2 rule with unit weights, covering the volume 8 of the [-1,1]
                ' cube.
                Return 1.0
            Case ShapeType.MaxShape
                ' Here c1 is the centre weight and c2 the off-centre weight, the reverse of PYR13
                ' above. The total is (c2 + c1 + c2)^3 = 8.
                c1 = 0.888888888888889 : c2 = 0.555555555555555
                Select Case Gaussint
                    ' Worked values: a corner point such as point 1 gets 0.5556^3, about 0.1715,
                    ' and the centre point 14 gets 0.8889^3, about 0.7023.
                    Case 1 : Return c2 * c2 * c2
                    Case 2 : Return c1 * c2 * c2
                    Case 3 : Return c2 * c2 * c2
                    Case 4 : Return c1 * c2 * c2
                    Case 5 : Return c1 * c1 * c2
                    Case 6 : Return c1 * c2 * c2
                    Case 7 : Return c2 * c2 * c2
                    Case 8 : Return c1 * c2 * c2
                    Case 9 : Return c2 * c2 * c2
                    Case 10 : Return c1 * c2 * c2
                    Case 11 : Return c1 * c1 * c2
                    Case 12 : Return c1 * c2 * c2
                    Case 13 : Return c1 * c1 * c2
                    Case 14 : Return c1 * c1 * c1
                    ' Point 15 is (+0.7746, 0, 0). The product c1 * c2 * c1 equals the c1 * c1 *
                    ' c2 used for the other face-centre points.
                    Case 15 : Return c1 * c2 * c1
                    Case 16 : Return c1 * c2 * c2
                    Case 17 : Return c1 * c1 * c2
                    Case 18 : Return c1 * c2 * c2
                    Case 19 : Return c2 * c2 * c2
                    Case 20 : Return c1 * c2 * c2
                    Case 21 : Return c2 * c2 * c2
                    Case 22 : Return c1 * c2 * c2
                    Case 23 : Return c1 * c1 * c2
                    Case 24 : Return c1 * c2 * c2
                    Case 25 : Return c2 * c2 * c2
                    Case 26 : Return c1 * c2 * c2
                    Case 27 : Return c2 * c2 * c2
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Parent coordinate ranges: lines, triangles and quads (apart from QUAD9's internal remap) use
    ''' [0,1], tets use the unit simplex, pyramids use a [-1,1] base with the apex at t = 1, wedges
    ''' use r, s in [0,1] and t in [-1,1], and bricks use [-1,1]^3.
    ''' </summary>
    Public Function GP_R(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    Select Case GaussianPointNumber
                        ' The extended TRI3 rule puts point 1 at the centroid and, read together
                        ' with GP_S, points 2 to 4 at (1/5, 3/5), (1/5, 1/5) and (3/5, 1/5).
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 1.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 3.0 / 5.0
                        Case Else
                    End Select
                Else
                    ' The default TRI3 rule is one point at the centroid (1/3, 1/3), whatever
                    ' GaussianPointNumber is.
                    Return 1.0 / 3.0
                End If
            Case ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 1.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 3.0 / 5.0
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        ' Points 2 to 4 are permutations of the barycentric triple (0.4701,
                        ' 0.4701, 0.0597), and points 5 to 7 are permutations of (0.1013, 0.1013,
                        ' 0.7974). Point 2, for example, is (0.4701, 0.4701) with third coordinate
                        ' 1 - R - S = 0.0597.
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.059715872
                        Case 4 : Return 0.470142064
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.797426985
                        Case 7 : Return 0.101286507
                    End Select
                End If

            Case ShapeType.QUAD4
                ' The reduced QUAD4 point is the centre (1/2, 1/2). This early return ignores
                ' GaussianPointNumber.
                If reduced Then Return 1.0 / 2.0
                Select Case GaussianPointNumber
                    ' QUAD4 points go row by row, not around the element: (a,a), (b,a), (a,b),
                    ' (b,b), where a = 0.2113 and b = 0.7887. Point 3 is therefore nearest node 4.
                    Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                    Case 2 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                    Case 3 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                    Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                End Select
            Case ShapeType.QUAD8, ShapeType.QUAD9
                If reduced Then
                    Select Case GaussianPointNumber
                        ' The reduced 2x2 points for QUAD8 and QUAD9 follow the same row-by-row
                        ' order as the QUAD4 full rule.
                        Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                        Case 2 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                        Case 3 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                        Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' 0.5 ± 0.5 * Sqrt(3/5) gives 0.1127 and 0.8873. R changes fastest, and
                        ' point 5 is the centre.
                        Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 1.0 / 2.0 + 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                        Case 4 : Return 1.0 / 2.0 - 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                        Case 5 : Return 1.0 / 2.0
                        Case 6 : Return 1.0 / 2.0 + 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                        Case 7 : Return 1.0 / 2.0 - 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                        Case 8 : Return 1.0 / 2.0
                        Case 9 : Return 1.0 / 2.0 + 1.0 / 2.0 * Sqrt(3.0 / 5.0)
                    End Select
                End If
            Case ShapeType.TET4
                If extended Then
                    Select Case GaussianPointNumber
                        ' Extended tet points: the centroid, then three points at 1/2 along each
                        ' axis, then (1/6, 1/6, 1/6). 0.16666667 is 1/6 rounded.
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 0.16666667
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    ' The default TET4 point is the centroid (1/4, 1/4, 1/4) for any point number.
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    Select Case GaussianPointNumber
                        ' The 14 points permute barycentric values, where the fourth coordinate is
                        ' 1 - R - S - T. Points 1 to 6 use two coordinates of 0.4545 and two of
                        ' 0.0455. Points 7 to 10 use three of 0.3109 and one of 0.0673. Points 11
                        ' to 14 use three of 0.0927 and one of 0.7218. Point 1, for example, is
                        ' (0.4545, 0.4545, 0.0455), with fourth coordinate 0.0455.
                        Case 1 : Return 0.45449629587435
                        Case 2 : Return 0.45449629587435
                        Case 3 : Return 0.45449629587435
                        Case 4 : Return 0.04550370412565
                        Case 5 : Return 0.04550370412565
                        Case 6 : Return 0.04550370412565
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.067342242210098
                        Case 9 : Return 0.310885919263301
                        Case 10 : Return 0.310885919263301
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.721794249067326
                        Case 13 : Return 0.092735250310891
                        Case 14 : Return 0.092735250310891
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' Without extended, TET10 uses the same five points as the TET4 extended
                        ' rule.
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 1.0 / 2.0
                        Case 3 : Return 0.16666667
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                Select Case GaussianPointNumber
                    ' In-plane points shrink with height: 0.2632 is about 0.5774 x (1 - 0.5442),
                    ' and 0.5066 is about 0.5774 x (1 - 0.1225). This keeps them inside the
                    ' pyramid cross-section.
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return 0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return -0.26318405556971386
                    ' Points 1 to 4 form the upper layer at t = 0.544 and, read with GP_S, go
                    ' around as (+,+), (+,-), (-,-), (-,+). Points 5 to 8 repeat this pattern
                    ' lower down, at t = 0.1225.
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return 0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return -0.5066163033497878
                End Select
            Case ShapeType.PYR13
                Select Case GaussianPointNumber
                    ' Each layer scales the 3-point abscissa by (1 - t). For example, 0.7746 x (1
                    ' - 0.7050) is about 0.2285.
                    Case 1, 2, 3 : Return -0.22850430565396754
                    ' Points 4 to 6, 13 to 15 and 22 to 24 sit on R = 0, the centre row of each
                    ' layer.
                    Case 4, 5, 6 : Return 0.0
                    Case 7, 8, 9 : Return 0.22850430565396754

                    Case 10, 11, 12 : Return -0.5058087078539246
                    Case 13, 14, 15 : Return 0.0
                    Case 16, 17, 18 : Return 0.5058087078539246

                    Case 19, 20, 21 : Return -0.7180557413198884
                    Case 22, 23, 24 : Return 0.0
                    Case 25, 26, 27 : Return 0.7180557413198884
                End Select

            Case ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    ' The three in-plane points are (1/6, 1/6), (2/3, 1/6) and (1/6, 2/3), read
                    ' with GP_S. They repeat in each of the three T layers from GP_T.
                    Case 1 : Return 1.0 / 6.0
                    Case 2 : Return 2.0 / 3.0
                    Case 3 : Return 1.0 / 6.0
                    Case 4 : Return 1.0 / 6.0
                    Case 5 : Return 2.0 / 3.0
                    Case 6 : Return 1.0 / 6.0
                    Case 7 : Return 1.0 / 6.0
                    Case 8 : Return 2.0 / 3.0
                    Case 9 : Return 1.0 / 6.0
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1.0 / 6.0
                            Case 2 : Return 2.0 / 3.0
                            Case 3 : Return 1.0 / 6.0
                            Case 4 : Return 1.0 / 6.0
                            Case 5 : Return 2.0 / 3.0
                            Case 6 : Return 1.0 / 6.0
                        End Select
                End Select
            Case ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    ' Within each layer, points 1 to 3 are (1/6, 1/6), (1/6, 2/3) and (2/3, 1/6),
                    ' and points 4 to 6 are the edge midpoints (0, 1/2), (1/2, 0) and (1/2, 1/2).
                    ' Points 7 to 12 and 13 to 18 repeat the pattern.
                    Case 1, 2, 7, 8, 13, 14 : Return 0.166666666666667
                    Case 3, 9, 15 : Return 0.666666666666667
                    Case 4, 10, 16 : Return 0.0
                    Case 5, 6, 11, 12, 17, 18 : Return 1.0 / 2.0
                    Case Else
                End Select
            Case ShapeType.HEX8
                Select Case GaussianPointNumber
                    ' The eight points follow HEX8 corner order: point k lies nearest node k,
                    ' because the signs of GP_R, GP_S and GP_T match Node_R, Node_S and Node_T.
                    ' Point 1, for example, is (-0.5774, -0.5774, -0.5774).
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return 0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return -0.577350269189626
                End Select
            Case ShapeType.MaxShape
                Select Case GaussianPointNumber
                    ' The brick's 27 points run with R fastest, then S, then T, matching the
                    ' weight table above.
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return 0.0
                    Case 3 : Return 0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return 0.0
                    Case 6 : Return 0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return 0.0
                    Case 9 : Return 0.774596669241483
                    Case 10 : Return -0.774596669241483
                    Case 11 : Return 0.0
                    Case 12 : Return 0.774596669241483
                    Case 13 : Return -0.774596669241483
                    Case 14 : Return 0.0
                    Case 15 : Return 0.774596669241483
                    Case 16 : Return -0.774596669241483
                    Case 17 : Return 0.0
                    Case 18 : Return 0.774596669241483
                    Case 19 : Return -0.774596669241483
                    Case 20 : Return 0.0
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return -0.774596669241483
                    Case 23 : Return 0.0
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return -0.774596669241483
                    Case 26 : Return 0.0
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function
    Public Function GP_S(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 3.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 1.0 / 5.0
                        Case Else
                    End Select
                Else
                    Return 1.0 / 3.0
                End If
            Case ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 3.0 / 5.0
                        Case 3 : Return 1.0 / 5.0
                        Case 4 : Return 1.0 / 5.0
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 3.0
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.470142064
                        Case 4 : Return 0.059715872
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.101286507
                        Case 7 : Return 0.797426985
                    End Select
                End If

            Case ShapeType.QUAD4
                If reduced Then Return 1.0 / 2.0
                Select Case GaussianPointNumber
                    Case 1 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                    Case 2 : Return 1.0 / 2.0 - 1.0 / 2.0 / Sqrt(3.0)
                    Case 3 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                    Case 4 : Return 1.0 / 2.0 + 1.0 / 2.0 / Sqrt(3.0)
                End Select

            Case ShapeType.QUAD8, ShapeType.QUAD9
                If reduced Then
                    Select Case GaussianPointNumber
                        ' 0.211325 and 0.788675 are 0.5 ∓ 0.5/Sqrt(3) rounded to six places, while
                        ' GP_R computes the same points in full precision.
                        Case 1 : Return 0.211325
                        Case 2 : Return 0.211325
                        Case 3 : Return 0.788675
                        Case 4 : Return 0.788675
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        ' 0.1127016654 and 0.8872983346 are 0.5 ∓ 0.5 * Sqrt(3/5) to ten places. S
                        ' stays fixed across each run of three points while R steps through its
                        ' three values.
                        Case 1 : Return 0.1127016654
                        Case 2 : Return 0.1127016654
                        Case 3 : Return 0.1127016654
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 1.0 / 2.0
                        Case 6 : Return 1.0 / 2.0
                        Case 7 : Return 0.8872983346
                        Case 8 : Return 0.8872983346
                        Case 9 : Return 0.8872983346
                    End Select
                End If
            Case ShapeType.TET4
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 1.0 / 2.0
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.45449629587435
                        Case 2 : Return 0.04550370412565
                        Case 3 : Return 0.04550370412565
                        Case 4 : Return 0.45449629587435
                        Case 5 : Return 0.45449629587435
                        Case 6 : Return 0.04550370412565
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.310885919263301
                        Case 9 : Return 0.067342242210098
                        Case 10 : Return 0.310885919263301
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.092735250310891
                        Case 13 : Return 0.721794249067326
                        Case 14 : Return 0.092735250310891
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 1.0 / 2.0
                        Case 4 : Return 0.16666667
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                End If
            Case ShapeType.PYR5
                Select Case GaussianPointNumber
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return -0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return 0.26318405556971386
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return -0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return 0.5066163033497878
                End Select

            Case ShapeType.PYR13
                Select Case GaussianPointNumber
                    Case 1, 4, 7 : Return -0.22850430565396754
                    Case 2, 5, 8 : Return 0.0
                    Case 3, 6, 9 : Return 0.22850430565396754

                    Case 10, 13, 16 : Return -0.5058087078539246
                    Case 11, 14, 17 : Return 0.0
                    Case 12, 15, 18 : Return 0.5058087078539246

                    Case 19, 22, 25 : Return -0.7180557413198884
                    Case 20, 23, 26 : Return 0.0
                    Case 21, 24, 27 : Return 0.7180557413198884
                End Select


            Case ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    Case 1 : Return 1.0 / 6.0
                    Case 2 : Return 1.0 / 6.0
                    Case 3 : Return 2.0 / 3.0
                    Case 4 : Return 1.0 / 6.0
                    Case 5 : Return 1.0 / 6.0
                    Case 6 : Return 2.0 / 3.0
                    Case 7 : Return 1.0 / 6.0
                    Case 8 : Return 1.0 / 6.0
                    Case 9 : Return 2.0 / 3.0
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1.0 / 6.0
                            Case 2 : Return 1.0 / 6.0
                            Case 3 : Return 2.0 / 3.0
                            Case 4 : Return 1.0 / 6.0
                            Case 5 : Return 1.0 / 6.0
                            Case 6 : Return 2.0 / 3.0
                        End Select
                End Select
            Case ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    Case 1, 3, 7, 9, 13, 15 : Return 0.166666666666667
                    Case 2, 8, 14 : Return 0.666666666666667
                    Case 4, 6, 10, 12, 16, 18 : Return 1.0 / 2.0
                    Case 5, 11, 17 : Return 0.0
                    Case Else
                End Select
            Case ShapeType.HEX8
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return 0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return -0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            Case ShapeType.MaxShape
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.774596669241483
                    Case 8 : Return 0.774596669241483
                    Case 9 : Return 0.774596669241483
                    Case 10 : Return -0.774596669241483
                    Case 11 : Return -0.774596669241483
                    Case 12 : Return -0.774596669241483
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.774596669241483
                    Case 17 : Return 0.774596669241483
                    Case 18 : Return 0.774596669241483
                    Case 19 : Return -0.774596669241483
                    Case 20 : Return -0.774596669241483
                    Case 21 : Return -0.774596669241483
                    Case 22 : Return 0.0
                    Case 23 : Return 0.0
                    Case 24 : Return 0.0
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function
    Public Function GP_T(ByVal GaussianPointNumber As Integer, Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Double
        Select Case Shape
            ' Flat shapes lie in the t = 0 plane. QUAD9 and the line shapes have no case and fall
            ' through to the default return of 0.0.
            Case ShapeType.TRI3 : Return 0.0
            Case ShapeType.TRI6 : Return 0.0
            Case ShapeType.QUAD4 : Return 0.0
            Case ShapeType.QUAD8 : Return 0.0
            ' The T values complete the extended TET4 points: point 4 is the one at T = 1/2, and
            ' point 5 sits at (1/6, 1/6, 1/6).
            Case ShapeType.TET4
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 0.16666667
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 0.16666667
                        Case Else
                    End Select
                Else
                    Return 1.0 / 4.0
                End If
            Case ShapeType.TET10
                If extended Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.04550370412565
                        Case 2 : Return 0.45449629587435
                        Case 3 : Return 0.04550370412565
                        Case 4 : Return 0.45449629587435
                        Case 5 : Return 0.04550370412565
                        Case 6 : Return 0.45449629587435
                        Case 7 : Return 0.310885919263301
                        Case 8 : Return 0.310885919263301
                        Case 9 : Return 0.310885919263301
                        Case 10 : Return 0.067342242210098
                        Case 11 : Return 0.092735250310891
                        Case 12 : Return 0.092735250310891
                        Case 13 : Return 0.092735250310891
                        Case 14 : Return 0.721794249067326
                        Case Else
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1.0 / 4.0
                        Case 2 : Return 0.16666667
                        Case 3 : Return 0.16666667
                        Case 4 : Return 1.0 / 2.0
                        Case 5 : Return 0.16666667
                    End Select
                End If
            Case ShapeType.PYR5
                Select Case GaussianPointNumber
                    ' The upper layer at t = 0.544 carries the smaller GaussWeight of 0.1008, and
                    ' the lower layer at 0.1225 carries the larger 0.2325.
                    Case 1, 2, 3, 4 : Return 0.544151844011225
                    Case 5, 6, 7, 8 : Return 0.122514822655441
                End Select
            Case ShapeType.PYR13
                Select Case GaussianPointNumber
                    ' From top to bottom, points 1 to 9 sit at t = 0.705, points 10 to 18 at 0.347
                    ' and points 19 to 27 at 0.073.
                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9 : Return 0.705002209888498
                    Case 10, 11, 12, 13, 14, 15, 16, 17, 18 : Return 0.347003766038352
                    Case 19, 20, 21, 22, 23, 24, 25, 26, 27 : Return 0.07299402407315
                End Select

            Case ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    ' WEDGE6 uses three T layers at -0.7746, 0 and +0.7746, each holding the same
                    ' three triangle points.
                    Case 1, 2, 3 : Return -0.774596669241483
                    Case 4, 5, 6 : Return 0.0
                    Case 7, 8, 9 : Return 0.774596669241483
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3 : Return -0.5773502691896257
                            Case 4, 5, 6 : Return 0.5773502691896257
                        End Select
                End Select
            Case ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    ' Each T layer holds six triangle points. This abscissa carries more digits
                    ' than the 0.774596669241483 used by WEDGE6 and the brick.
                    Case 1, 2, 3, 4, 5, 6 : Return -0.7745966692414834
                    Case 7, 8, 9, 10, 11, 12 : Return 0.0
                    Case 13, 14, 15, 16, 17, 18 : Return 0.7745966692414834
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3, 4, 5, 6, 7 : Return -0.7745966692414834
                            Case 8, 9, 10, 11, 12, 13, 14 : Return 0.0
                            Case 15, 16, 17, 18, 19, 20, 21 : Return 0.7745966692414834
                        End Select
                End Select
            Case ShapeType.HEX8
                Select Case GaussianPointNumber
                    ' The lower four points, at t = -0.5774, sit under corners 1 to 4, and the
                    ' upper four sit under corners 5 to 8.
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return -0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return 0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            Case ShapeType.MaxShape
                Select Case GaussianPointNumber
                    ' T changes slowest for the 27-point brick, so points 1 to 9 form the bottom
                    ' layer.
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return -0.774596669241483
                    Case 6 : Return -0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return -0.774596669241483
                    Case 9 : Return -0.774596669241483
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 0.0
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.0
                    Case 17 : Return 0.0
                    Case 18 : Return 0.0
                    Case 19 : Return 0.774596669241483
                    Case 20 : Return 0.774596669241483
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return 0.774596669241483
                    Case 23 : Return 0.774596669241483
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Parent coordinates of each local node. When overrideShape is 0, the element's own shape is
    ''' used, so a ShapeType whose value is 0 cannot be requested as an override. An unlisted node
    ''' number returns 0.0; an unlisted shape throws.
    ''' </summary>
    Public Function Node_R(ByVal NodeNo As Integer, Optional ByVal overrideShape As ShapeType = 0) As Double
        If overrideShape = 0 Then overrideShape = Shape
        Select Case overrideShape
            Case ShapeType.LINE2
                Select Case NodeNo
                    ' Lines run along R from 0 at node 1 to 1 at the far end, and LINE3 places its
                    ' midside node 2 at 1/2.
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                End Select
            Case ShapeType.LINE3
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                End Select
            Case ShapeType.TRI3
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                End Select
            Case ShapeType.TRI6
                Select Case NodeNo
                    Case 1 : Return 0.0
                    ' TRI6 midside nodes sit halfway along the edges: node 2 at (1/2, 0), node 4
                    ' at (1/2, 1/2) and node 6 at (0, 1/2).
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                End Select
            Case ShapeType.QUAD4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    ' QUAD4 nodes run counterclockwise around the unit square: (0,0), (1,0),
                    ' (1,1), (0,1).
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0

                End Select
            ' In 8- and 9-node quads, corners are the odd nodes 1, 3, 5 and 7, with midsides
            ' between them and node 9 at the centre. In QUAD4, the corners are 1 to 4. TRI6
            ' follows the same pattern, with corners at 1, 3 and 5.
            Case ShapeType.QUAD8, ShapeType.QUAD9
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0 / 2.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    ' Node 9 is the centre (1/2, 1/2). ShapeFunctions and ShapeFunctionDerivatives
                    ' turn it into (0, 0) after their [-1,1] remap.
                    Case 9 : Return 1.0 / 2.0
                End Select
            Case ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                End Select
            Case ShapeType.TET10
                Select Case NodeNo
                    ' TET corners sit at the origin and the three unit points: node 2 on R, node 3
                    ' on S and node 4 on T. Midsides 5 to 10 sit halfway along the six edges.
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0 / 2.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 0.0
                End Select

            ' The base runs (1,1), (-1,1), (-1,-1), (1,-1), counterclockwise seen from the apex,
            ' and node 5 is the apex at t = 1.
            Case ShapeType.PYR5
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                End Select
            Case ShapeType.PYR13
                Select Case NodeNo
                    ' Midsides 6 to 9 sit on the base edges. Midsides 10 to 13 sit halfway up the
                    ' slanted edges, at t = 1/2 with r and s at ±1/2.
                    Case 1 : Return 1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return -1.0
                    Case 8 : Return 0.0
                    Case 9 : Return 1.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return -1.0 / 2.0
                    Case 12 : Return -1.0 / 2.0
                    Case 13 : Return 1.0 / 2.0


                End Select

            Case ShapeType.WEDGE6
                Select Case NodeNo
                    ' R and S follow TRI3 at both ends, so nodes 1 to 3 and nodes 4 to 6 each
                    ' repeat (0,0), (1,0), (0,1).
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                End Select
            Case ShapeType.WEDGE15
                Select Case NodeNo
                    ' Nodes 7 to 9 and 13 to 15 reuse the same in-plane midside positions at the
                    ' two ends, and nodes 10 to 12 repeat the corner positions at t = 0.
                    Case 1 : Return 0.0
                    Case 2 : Return 1.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                    Case 7 : Return 1.0 / 2.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 0.0
                    Case 10 : Return 0.0
                    Case 11 : Return 1.0
                    Case 12 : Return 0.0
                    Case 13 : Return 1.0 / 2.0
                    Case 14 : Return 1.0 / 2.0
                    Case 15 : Return 0.0
                End Select

            Case ShapeType.HEX8
                Select Case NodeNo
                    ' HEX8 corners follow the [-1,1] cube, bottom face first. Nodes 1 to 4 lie at
                    ' t = -1, counterclockwise seen from above, and nodes 5 to 8 lie directly
                    ' above them.
                    Case 1 : Return -1.0
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return -1.0
                    Case 5 : Return -1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return -1.0
                End Select
            Case ShapeType.MaxShape
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return 1.0
                    Case 3 : Return 1.0
                    Case 4 : Return -1.0
                    Case 5 : Return -1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return -1.0
                    ' In the 20-node brick, nodes 9 to 12 are bottom-edge midsides, 13 to 16 are
                    ' vertical-edge midsides at t = 0, and 17 to 20 are top-edge midsides.
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0
                    Case 11 : Return 0.0
                    Case 12 : Return -1.0
                    Case 13 : Return -1.0
                    Case 14 : Return 1.0
                    Case 15 : Return 1.0
                    Case 16 : Return -1.0
                    Case 17 : Return 0.0
                    Case 18 : Return 1.0
                    Case 19 : Return 0.0
                    Case 20 : Return -1.0
                End Select
            Case Else
                Throw New System.Exception("E315192")
        End Select
    End Function
    Public Function Node_S(ByVal NodeNo As Integer, Optional ByVal overrideShape As ShapeType = 0) As Double
        If overrideShape = 0 Then overrideShape = Shape
        Select Case overrideShape
            ' Lines have no S extent, so every node returns 0 whatever NodeNo is.
            Case ShapeType.LINE2 : Return 0.0
            Case ShapeType.LINE3 : Return 0.0
            Case ShapeType.TRI3
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                End Select
            Case ShapeType.TRI6
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0 / 2.0
                End Select
            Case ShapeType.QUAD4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                End Select
            Case ShapeType.QUAD8, ShapeType.QUAD9
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0 / 2.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                End Select
            Case ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                End Select
            Case ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0 / 2.0
                    Case 7 : Return 1.0 / 2.0
                    Case 8 : Return 0.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                End Select
            Case ShapeType.PYR5
                Select Case NodeNo
                    ' Base nodes 1 and 2 sit on s = +1 and nodes 3 and 4 on s = -1. Face 1 {1,2,5}
                    ' is therefore the s = +1 side handled in FactorsForFaceNormal.
                    Case 1 : Return 1.0
                    Case 2 : Return 1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 0.0
                End Select
            Case ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 1.0
                    Case 2 : Return 1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                    Case 7 : Return 0.0
                    Case 8 : Return -1.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return 1.0 / 2.0
                    Case 12 : Return -1.0 / 2.0
                    Case 13 : Return -1.0 / 2.0
                End Select

            Case ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                End Select
            Case ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 1.0
                    Case 4 : Return 0.0
                    Case 5 : Return 0.0
                    Case 6 : Return 1.0
                    Case 7 : Return 0.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 1.0
                    Case 13 : Return 0.0
                    Case 14 : Return 1.0 / 2.0
                    Case 15 : Return 1.0 / 2.0
                End Select

            Case ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return -1.0
                    Case 6 : Return -1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                End Select
            Case ShapeType.MaxShape
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return 1.0
                    Case 4 : Return 1.0
                    Case 5 : Return -1.0
                    Case 6 : Return -1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                    Case 9 : Return -1.0
                    Case 10 : Return 0.0
                    Case 11 : Return 1.0
                    Case 12 : Return 0.0
                    Case 13 : Return -1.0
                    Case 14 : Return -1.0
                    Case 15 : Return 1.0
                    Case 16 : Return 1.0
                    Case 17 : Return -1.0
                    Case 18 : Return 0.0
                    Case 19 : Return 1.0
                    Case 20 : Return 0.0
                End Select
            Case Else
                Throw New System.Exception("E315193")
        End Select
    End Function
    ''' <summary>
    ''' Unlike Node_R and Node_S, this has no overrideShape, so it always follows the element's own
    ''' shape.
    ''' </summary>
    Public Function Node_T(ByVal NodeNo As Integer) As Double
        ' Lines and all flat shapes, QUAD9 included, lie in t = 0, so they return 0.0 without
        ' checking NodeNo.
        Select Case Shape
            Case ShapeType.LINE2 : Return 0.0
            Case ShapeType.LINE3 : Return 0.0
            Case ShapeType.TRI3 : Return 0.0
            Case ShapeType.TRI6 : Return 0.0
            Case ShapeType.QUAD4 : Return 0.0
            Case ShapeType.QUAD8 : Return 0.0
            Case ShapeType.QUAD9 : Return 0.0
            Case ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0
                End Select
            Case ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 1.0
                    Case 5 : Return 0.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.0
                    Case 8 : Return 1.0 / 2.0
                    Case 9 : Return 1.0 / 2.0
                    Case 10 : Return 1.0 / 2.0
                End Select

            Case ShapeType.PYR5
                Select Case NodeNo
                    ' Base corners lie at t = 0 and the apex at t = 1, the value at which the
                    ' pyramid routines switch to their apex branch.
                    Case 1, 2, 3, 4 : Return 0.0
                    Case 5 : Return 1.0
                End Select
            Case ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 0.0
                    Case 2 : Return 0.0
                    Case 3 : Return 0.0
                    Case 4 : Return 0.0
                    Case 5 : Return 1.0
                    Case 6 : Return 0.0
                    Case 7 : Return 0.0
                    Case 8 : Return 0.0
                    Case 9 : Return 0.0
                    Case 10 : Return 1.0 / 2.0
                    Case 11 : Return 1.0 / 2.0
                    Case 12 : Return 1.0 / 2.0
                    Case 13 : Return 1.0 / 2.0
                End Select

            Case ShapeType.WEDGE6
                Select Case NodeNo
                    ' WEDGE nodes 1 to 3 form the end at t = -1 and nodes 4 to 6 the end at t =
                    ' +1.
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                End Select
            Case ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return 1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return -1.0
                    Case 8 : Return -1.0
                    Case 9 : Return -1.0
                    Case 10 : Return 0.0
                    Case 11 : Return 0.0
                    Case 12 : Return 0.0
                    Case 13 : Return 1.0
                    Case 14 : Return 1.0
                    Case 15 : Return 1.0
                End Select

            Case ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                End Select
            Case ShapeType.MaxShape
                Select Case NodeNo
                    Case 1 : Return -1.0
                    Case 2 : Return -1.0
                    Case 3 : Return -1.0
                    Case 4 : Return -1.0
                    Case 5 : Return 1.0
                    Case 6 : Return 1.0
                    Case 7 : Return 1.0
                    Case 8 : Return 1.0
                    Case 9 : Return -1.0
                    Case 10 : Return -1.0
                    Case 11 : Return -1.0
                    Case 12 : Return -1.0
                    Case 13 : Return 0.0
                    Case 14 : Return 0.0
                    Case 15 : Return 0.0
                    Case 16 : Return 0.0
                    Case 17 : Return 1.0
                    Case 18 : Return 1.0
                    Case 19 : Return 1.0
                    Case 20 : Return 1.0
                End Select
            Case Else
                Throw New System.Exception("E315194")
        End Select
    End Function
    ''' <summary>
    ''' Must agree with the case lists in GaussWeight and GP_R/S/T for the same flags. TRI3 and TET4
    ''' react only to extended, and TRI6, QUAD4 and QUAD8/9 react only to reduced. Line shapes are
    ''' not listed and get 0.
    ''' </summary>
    Public Function NumberOfGaussianPoints(Optional ByVal reduced As Boolean = False, Optional ByVal extended As Boolean = False) As Integer
        Select Case Shape
            Case ShapeType.TRI3
                If extended Then
                    Return 4
                Else
                    Return 1
                End If
            Case ShapeType.TRI6
                If reduced Then Return 4
                Return 7
            Case ShapeType.QUAD4
                If reduced Then Return 1
                Return 4
            Case ShapeType.QUAD8
                If reduced Then Return 4
                Return 9
            Case ShapeType.QUAD9
                If reduced Then Return 4
                Return 9
            Case ShapeType.TET4
                If extended Then
                    Return 5
                Else
                    Return 1
                End If
            Case ShapeType.TET10
                If extended Then
                    Return 14
                Else
                    Return 5
                End If
            Case ShapeType.PYR5 : Return 8
            ' 27 is three layers of nine (see GP_T). WEDGE15's 18 is three layers of six, and
            ' WEDGE6's 9 is three layers of three.
            Case ShapeType.PYR13 : Return 27
            Case ShapeType.WEDGE6 : Return 9
            Case ShapeType.WEDGE15 : Return 18
            Case ShapeType.HEX8 : Return 8
            Case ShapeType.MaxShape : Return 27
        End Select
    End Function
#End Region

#Region "Shape functions"
    ''' <summary>
    ''' Writes dN/dR, dN/dS and dN/dT for each local node into 1-based arrays of at least EType + 1
    ''' entries. Only the entries and directions the shape uses are written: lines leave NS and NT
    ''' alone, and flat shapes leave NT alone. Reused arrays keep stale values in the rest. NT is
    ''' declared ByVal, but as an array reference the writes into it still reach the caller's array.
    ''' </summary>
    Public Sub ShapeFunctionDerivatives(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef NR() As Double, ByRef NS() As Double, ByVal NT() As Double, Optional ByVal overrideShape As ShapeType = 0)
        If overrideShape = 0 Then overrideShape = Shape
        ' overrideShape lets a caller evaluate another shape's derivatives into its own arrays.
        ' The arrays must then have room for that shape's node count.
        Select Case overrideShape
            Case ShapeType.LINE2
                ' Linear and quadratic lines use only R, with nodes at R = 0, 1/2 and 1.
                NR(1) = -1.0
                ' LINE2 derivatives are constant, so dx/dR is simply X(2) - X(1).
                NR(2) = 1.0
            Case ShapeType.LINE3
                ' Worked example at R = 0: the derivatives are (-3, 4, -1). With evenly spaced
                ' nodes at x = 0, 1, 2 this gives dx/dR = 4 - 2 = 2, the element length, because R
                ' runs over [0,1].
                NR(1) = 4.0 * R - 3.0
                NR(2) = 4.0 - 8.0 * R
                NR(3) = 4.0 * R - 1.0
            Case ShapeType.TRI3
                ' TRI3 derivatives are constant, from N = (1 - R - S, R, S).
                NR(1) = -1.0
                NR(2) = 1.0
                NR(3) = 0.0
                NS(1) = -1.0
                NS(2) = 0.0
                NS(3) = 1.0
            Case ShapeType.TRI6
                ' These follow the node order used in ShapeFunctions: odd entries are corners and
                ' even entries are midsides.
                NR(1) = -3.0 + 4.0 * R + 4.0 * S
                NR(2) = 4.0 - 8.0 * R - 4.0 * S
                NR(3) = 4.0 * R - 1.0
                NR(4) = 4.0 * S
                NR(5) = 0.0
                NR(6) = -4.0 * S
                ' This simplifies to 4R + 4S - 3, equal to NR(1), since corner function 1 is
                ' symmetric in R and S.
                NS(1) = -(1.0 - R - S + (1.0 - R - S) - 1.0) - 2.0 * (1.0 - R - S)
                NS(2) = -4.0 * R
                NS(3) = 0.0
                NS(4) = 4.0 * R
                ' This simplifies to 4S - 1, the S-derivative of N(5) = S(2S - 1).
                NS(5) = S + S - 1.0 + 2.0 * S
                NS(6) = 4.0 * (1.0 - R - S) - 4.0 * S

            Case ShapeType.QUAD4
                ' These are derivatives of the bilinear functions on [0,1]^2. At node 1 (0,0), NR
                ' = (-1, 1, 0, 0) and NS = (-1, 0, 0, 1).
                NR(1) = (S - 1.0)
                NR(2) = (1.0 - S)
                NR(3) = (S)
                NR(4) = (-S)
                NS(1) = (R - 1.0)
                NS(2) = (-R)
                NS(3) = (R)
                NS(4) = (1.0 - R)
            Case ShapeType.QUAD8

                ' a and b are 1 - R and 1 - S. c, d, e and f are the third factors of the corner
                ' functions N(1), N(3), N(5) and N(7) in ShapeFunctions, so each corner derivative
                ' below is the product rule applied to them.
                Dim a As Double = 1.0 - R
                Dim b As Double = 1.0 - S
                Dim c As Double = 1.0 - (2.0 * R + 2.0 * S)
                Dim d As Double = 1.0 - (2.0 * R - 2.0 * S)
                Dim e As Double = 3.0 - (2.0 * R + 2.0 * S)
                Dim f As Double = 1.0 + (2.0 * R - 2.0 * S)


                ' For example, N(1) = a * b * c, so dN1/dR = -b * c - 2 * a * b = -b * (c + 2a).
                NR(1) = -b * (c + 2.0 * a)
                NR(3) = -b * (d - 2.0 * R)
                NR(5) = -S * (e - 2.0 * R)
                NR(7) = -S * (2.0 * a - f)

                ' Midside example: N(2) = 4R * b * a, so its R-derivative is 4b(a - R).
                NR(2) = 4.0 * b * (a - R)
                NR(4) = 4.0 * S * b
                NR(6) = 4.0 * S * (a - R)
                NR(8) = -4.0 * S * b


                NS(1) = -a * (c + 2.0 * b)
                NS(3) = -R * (2.0 * b - d)
                NS(5) = -R * (e - 2.0 * S)
                NS(7) = -a * (f - 2.0 * S)

                NS(2) = -4.0 * R * a
                NS(4) = 4.0 * R * (b - S)
                NS(6) = 4.0 * R * a
                NS(8) = 4.0 * a * (b - S)

            Case ShapeType.QUAD9
                ' QUAD9 is evaluated in [-1,1] coordinates, while every other flat shape uses
                ' [0,1]. R = 0.5 maps to 0, and R = 1 maps to 1. R and S are ByVal, so the
                ' caller's values are unchanged.
                R = 2.0 * R - 1.0
                S = 2.0 * S - 1.0
                Dim RR As Double, RS As Double
                Dim RSS As Double, RRS As Double
                Dim SS As Double, RSS2 As Double
                Dim R2 As Double, RS2 As Double
                Dim S2 As Double, RRS2 As Double

                RR = R ^ 2
                RS = S * R
                RSS = R * S ^ 2
                RRS = R ^ 2 * S
                SS = S ^ 2
                RSS2 = R * S ^ 2 * 2.0
                R2 = R * 2.0
                RS2 = S * R * 2.0
                S2 = S * 2.0
                RRS2 = R ^ 2 * S * 2.0

                NR(1) = (0.25 * (RSS2 - RS2 - SS + S))
                NR(2) = (-RSS + RS)
                NR(3) = (0.25 * (RSS2 - RS2 + SS - S))
                NR(4) = (0.5 * (R2 - RSS2 + 1.0 - SS))
                NR(5) = (0.25 * (RSS2 + RS2 + SS + S))
                NR(6) = (-RSS - RS)
                NR(7) = (0.25 * (RSS2 + RS2 - SS - S))
                NR(8) = (0.5 * (R2 - RSS2 - 1.0 + SS))
                NR(9) = (RSS2 - R2)

                NS(1) = (0.25 * (RRS2 - RR - RS2 + R))
                NS(2) = (0.5 * (S2 - RRS2 - 1.0 + RR))
                NS(3) = (0.25 * (RRS2 - RR + RS2 - R))
                NS(4) = (-RRS - RS)
                NS(5) = (0.25 * (RRS2 + RR + RS2 + R))
                NS(6) = (0.5 * (S2 - RRS2 + 1.0 - RR))
                NS(7) = (0.25 * (RRS2 + RR - RS2 - R))
                NS(8) = (RS - RRS)
                NS(9) = (RRS2 - S2)

                ' Chain rule for the remap above: d/dR = 2 d/dxi. Without this factor, QUAD9
                ' Jacobians and areas would come out at half scale per direction.
                For i As Integer = 1 To 9
                    NR(i) *= 2.0
                    NS(i) *= 2.0
                Next i


            Case ShapeType.TET4
                ' These are constant derivatives of N = (1 - R - S - T, R, S, T). Each derivative
                ' array sums to zero over the nodes, because the functions always sum to 1.
                NR(1) = -1.0
                NR(2) = 1.0
                NR(3) = 0.0
                NR(4) = 0.0
                NS(1) = -1.0
                NS(2) = 0.0
                NS(3) = 1.0
                NS(4) = 0.0
                NT(1) = -1.0
                NT(2) = 0.0
                NT(3) = 0.0
                NT(4) = 1.0

            Case ShapeType.TET10
                Dim _4R As Double, _4S As Double, _4T As Double
                _4R = 4.0 * R
                _4S = 4.0 * S
                _4T = 4.0 * T

                ' Worked example at node 1 (0,0,0): NR = (-3, -1, 0, 0, 4, 0, 0, 0, 0, 0), which
                ' also sums to zero.
                NR(1) = _4R + _4S + _4T - 3.0
                NR(2) = _4R - 1.0
                NR(3) = 0.0
                NR(4) = 0.0
                NR(5) = 4.0 - 2.0 * _4R - _4S - _4T
                NR(6) = _4S
                NR(7) = -_4S
                NR(8) = -_4T
                NR(9) = _4T
                NR(10) = 0.0

                NS(1) = _4S + _4R + _4T - 3.0
                NS(2) = 0.0
                NS(3) = _4S - 1.0
                NS(4) = 0.0
                NS(5) = -_4R
                NS(6) = _4R
                NS(7) = 4.0 - _4R - 2.0 * _4S - _4T
                NS(8) = -_4T
                NS(9) = 0.0
                NS(10) = _4T

                NT(1) = _4T + _4R + _4S - 3.0
                NT(2) = 0.0
                NT(3) = 0.0
                NT(4) = _4T - 1.0
                NT(5) = -_4R
                NT(6) = 0.0
                NT(7) = -_4S
                NT(8) = 4.0 - _4R - _4S - 2.0 * _4T
                NT(9) = _4R
                NT(10) = _4S

            Case ShapeType.PYR5
                ' The general pyramid formulas divide by (1 - T). At the apex, T = 1, so fixed
                ' derivative values are used instead. Only T exactly equal to 1.0 takes this
                ' branch; values just below 1 still divide by a small number.
                If T = 1.0 Then
                    ' At the apex, each base corner gets ±1/4 in R and S and -1/4 in T, while N(5)
                    ' = T keeps its T-derivative of 1.
                    NR(1) = 1.0 / 4.0
                    NR(2) = -1.0 / 4.0
                    NR(3) = -1.0 / 4.0
                    NR(4) = 1.0 / 4.0
                    NR(5) = 0.0

                    NS(1) = 1.0 / 4.0
                    NS(2) = 1.0 / 4.0
                    NS(3) = -1.0 / 4.0
                    NS(4) = -1.0 / 4.0
                    NS(5) = 0.0

                    NT(1) = -1.0 / 4.0
                    NT(2) = -1.0 / 4.0
                    NT(3) = -1.0 / 4.0
                    NT(4) = -1.0 / 4.0
                    NT(5) = 1.0
                Else
                    ' Away from the apex, the S * T / (1 - T) terms come from differentiating the
                    ' R * S * T / (1 - T) part of N(1) to N(4) with respect to R.
                    NR(1) = 1.0 / 4.0 * (1.0 + S + S * T / (1.0 - T))
                    NR(2) = 1.0 / 4.0 * (-1.0 * (1.0 + S) - S * T / (1.0 - T))
                    NR(3) = 1.0 / 4.0 * (-1.0 * (1.0 - S) + S * T / (1.0 - T))
                    NR(4) = 1.0 / 4.0 * (1.0 - S - S * T / (1.0 - T))
                    NR(5) = 0.0

                    NS(1) = 1.0 / 4.0 * ((1.0 + R) * 1.0 + R * T / (1.0 - T))
                    NS(2) = 1.0 / 4.0 * ((1.0 - R) * 1.0 - R * T / (1.0 - T))
                    NS(3) = 1.0 / 4.0 * ((1.0 - R) * -1.0 + R * T / (1.0 - T))
                    NS(4) = 1.0 / 4.0 * ((1.0 + R) * -1.0 - R * T / (1.0 - T))
                    NS(5) = 0.0

                    ' The squared denominator appears because d/dT of T / (1 - T) is 1 / (1 -
                    ' T)^2.
                    NT(1) = 1.0 / 4.0 * (-1.0 + (R * S) / ((1.0 - T) ^ 2))
                    NT(2) = 1.0 / 4.0 * (-1.0 - (R * S) / ((1.0 - T) ^ 2))
                    NT(3) = 1.0 / 4.0 * (-1.0 + (R * S) / ((1.0 - T) ^ 2))
                    NT(4) = 1.0 / 4.0 * (-1.0 - (R * S) / ((1.0 - T) ^ 2))
                    ' N(5) = T, so its T-derivative is 1 and its R and S derivatives are 0 at
                    ' every point.
                    NT(5) = 1.0
                End If

            Case ShapeType.PYR13
                ' This is the same apex guard for the 13-node pyramid. None of the PYR13 Gauss
                ' points reach T = 1; the highest layer is at 0.705.
                If T = 1.0 Then
                    NR(1) = (-1.0 / 4.0)
                    NR(2) = (1.0 / 4.0)
                    NR(3) = (1.0 / 4.0)
                    NR(4) = (-1.0 / 4.0)
                    NR(5) = (0.0)
                    NR(6) = (0.0)
                    NR(7) = (0.0)
                    NR(8) = (0.0)
                    NR(9) = (0.0)
                    NR(10) = (1.0)
                    NR(11) = (-1.0)
                    NR(12) = (-1.0)
                    NR(13) = (1.0)

                    NS(1) = (-1.0 / 4.0)
                    NS(2) = (-1.0 / 4.0)
                    NS(3) = (1.0 / 4.0)
                    NS(4) = (1.0 / 4.0)
                    NS(5) = (0.0)
                    NS(6) = (0.0)
                    NS(7) = (0.0)
                    NS(8) = (0.0)
                    NS(9) = (0.0)
                    NS(10) = (1.0)
                    NS(11) = (1.0)
                    NS(12) = (-1.0)
                    NS(13) = (-1.0)

                    NT(1) = (1.0 / 4.0)
                    NT(2) = (1.0 / 4.0)
                    NT(3) = (1.0 / 4.0)
                    NT(4) = (1.0 / 4.0)
                    ' NT(5) = 3 matches the general formula 4T - 1 at T = 1.
                    NT(5) = (3.0)
                    NT(6) = (0.0)
                    NT(7) = (0.0)
                    NT(8) = (0.0)
                    NT(9) = (0.0)
                    NT(10) = (-1.0)
                    NT(11) = (-1.0)
                    NT(12) = (-1.0)
                    NT(13) = (-1.0)
                Else
                    Dim Xp As Double, Xm As Double, Yp As Double, Ym As Double, Zp As Double, Zm As Double
                    ' Every rational term below divides by 1 - T, held in Zm. The apex branch
                    ' above is what keeps T = 1 exactly from reaching these lines.
                    Xp = (1.0 + R)
                    Xm = (1.0 - R)
                    Yp = (1.0 + S)
                    Ym = (1.0 - S)
                    Zp = (1.0 + T)
                    Zm = (1.0 - T)

                    NR(1) = 1.0 / 4.0 * (Xp * Yp - T + R * S * T / (Zm)) + 1.0 / 4.0 * (Yp + S * T / (Zm)) * (R + S - 1.0)
                    NR(2) = -1.0 / 4.0 * (Xm * Yp - T - R * S * T / (Zm)) + 1.0 / 4.0 * (-Yp - S * T / (Zm)) * (-R + S - 1.0)
                    NR(3) = -1.0 / 4.0 * (Xm * Ym - T + R * S * T / (Zm)) + 1.0 / 4.0 * (-Ym + S * T / (Zm)) * (-R - S - 1.0)
                    NR(4) = 1.0 / 4.0 * (Xp * Ym - T - R * S * T / (Zm)) + 1.0 / 4.0 * (Ym - S * T / (Zm)) * (R - S - 1.0)
                    NR(5) = 0.0
                    NR(6) = (Zm + S) / (2.0 * Zm) * (Zm - R - (Zm + R))
                    NR(7) = -(Zm + S) * (Zm - S) / (2.0 * Zm)
                    NR(8) = (Zm - S) / (2.0 * Zm) * (Zm - R - (Zm + R))
                    NR(9) = (Zm + S) * (Zm - S) / (2.0 * Zm)
                    NR(10) = T * (Zm + S) / Zm
                    NR(11) = -T * (Zm + S) / Zm
                    NR(12) = -T * (Zm - S) / Zm
                    NR(13) = T * (Zm - S) / Zm

                    NS(1) = 1.0 / 4.0 * (Xp * Yp - T + R * S * T / (Zm)) + 1.0 / 4.0 * (Xp + R * T / (Zm)) * (R + S - 1.0)
                    NS(2) = 1.0 / 4.0 * (Xm * Yp - T - R * S * T / (Zm)) + 1.0 / 4.0 * (Xm - R * T / (Zm)) * (-R + S - 1.0)
                    NS(3) = -1.0 / 4.0 * (Xm * Ym - T + R * S * T / (Zm)) + 1.0 / 4.0 * (-Xm + R * T / (Zm)) * (-R - S - 1.0)
                    NS(4) = -1.0 / 4.0 * (Xp * Ym - T - R * S * T / (Zm)) + 1.0 / 4.0 * (-Xp - R * T / (Zm)) * (R - S - 1.0)
                    NS(5) = 0.0
                    NS(6) = (Zm + R) * (Zm - R) / (2.0 * Zm)
                    NS(7) = (Zm - R) / (2.0 * Zm) * (Zm - S - (Zm + S))
                    NS(8) = -(Zm + R) * (Zm - R) / (2.0 * Zm)
                    NS(9) = (Zm + R) / (2.0 * Zm) * (Zm - S - (Zm + S))
                    NS(10) = T * (Zm + R) / Zm
                    NS(11) = T * (Zm - R) / Zm
                    NS(12) = -T * (Zm - R) / Zm
                    NS(13) = -T * (Zm + R) / Zm

                    NT(1) = 1.0 / 4.0 * (R + S - 1.0) * (-1.0 + (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(2) = 1.0 / 4.0 * (-R + S - 1.0) * (-1.0 - (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(3) = 1.0 / 4.0 * (-R - S - 1.0) * (-1.0 + (R * S * Zm + R * S * T) / (Zm ^ 2))
                    NT(4) = 1.0 / 4.0 * (R - S - 1.0) * (-1.0 - (R * S * Zm + R * S * T) / (Zm ^ 2))
                    ' N(5) = T(2T - 1), so dN5/dT = 4T - 1, and the apex node has no R or S
                    ' derivative.
                    NT(5) = 4.0 * T - 1.0
                    NT(6) = (((-2.0 + 2.0 * T) * (Zm + S) - (Zm + R) * (Zm - R)) * 2.0 * Zm + 2.0 * (Zm + R) * (Zm - R) * (Zm + S)) / (4.0 * Zm ^ 2)
                    NT(7) = (((-2.0 + 2.0 * T) * (Zm - R) - (Zm + S) * (Zm - S)) * 2.0 * Zm + 2.0 * (Zm + S) * (Zm - S) * (Zm - R)) / (4.0 * Zm ^ 2)
                    NT(8) = (((-2.0 + 2.0 * T) * (Zm - S) - (Zm + R) * (Zm - R)) * 2.0 * Zm + 2.0 * (Zm + R) * (Zm - R) * (Zm - S)) / (4.0 * Zm ^ 2)
                    NT(9) = (((-2.0 + 2.0 * T) * (Zm + R) - (Zm + S) * (Zm - S)) * 2.0 * Zm + 2.0 * (Zm + S) * (Zm - S) * (Zm + R)) / (4.0 * Zm ^ 2)
                    NT(10) = (((1.0 + R - 2.0 * T) * (Zm + S) - T - R * T + (T ^ 2)) * Zm + T * (Zm + R) * (Zm + S)) / (Zm ^ 2)
                    NT(11) = (((1.0 - R - 2.0 * T) * (Zm + S) - T + R * T + (T ^ 2)) * Zm + T * (Zm - R) * (Zm + S)) / (Zm ^ 2)
                    NT(12) = (((1.0 - R - 2.0 * T) * (Zm - S) - T + R * T + (T ^ 2)) * Zm + T * (Zm - R) * (Zm - S)) / (Zm ^ 2)
                    NT(13) = (((1.0 + R - 2.0 * T) * (Zm - S) - T - R * T + (T ^ 2)) * Zm + T * (Zm + R) * (Zm - S)) / (Zm ^ 2)

                End If
            Case ShapeType.WEDGE6
                ' The wedge is the triangle functions times linear functions in t. Nodes 1 to 3
                ' sit at t = -1 and nodes 4 to 6 at t = +1.
                NR(1) = -0.5 * (1.0 - T)
                NR(2) = 0.5 * (1.0 - T)
                NR(3) = 0.0
                NR(4) = -0.5 * (1.0 + T)
                NR(5) = 0.5 * (1.0 + T)
                NR(6) = 0.0
                NS(1) = -0.5 * (1.0 - T)
                NS(2) = 0.0
                NS(3) = 0.5 * (1.0 - T)
                NS(4) = -0.5 * (1.0 + T)
                NS(5) = 0.0
                NS(6) = 0.5 * (1.0 + T)
                ' Each bottom node pairs with its top twin: NT(4) = -NT(1), because N(1) and N(4)
                ' differ only in (1 - T) versus (1 + T).
                NT(1) = -(1.0 - R - S) / 2.0
                NT(2) = -R / 2.0
                NT(3) = -S / 2.0
                NT(4) = (1.0 - R - S) / 2.0
                NT(5) = R / 2.0
                NT(6) = S / 2.0

            Case ShapeType.WEDGE15
                ' NR(3), NR(6) and NR(12) are zero because N(3), N(6) and N(12) depend only on S
                ' and T. Likewise NS(2), NS(5) and NS(11) below are zero because those functions
                ' have no S.
                NR(1) = -0.5 * (1.0 - T) * (-T - 2.0 * R - 2.0 * S) - (1.0 - R - S) * (1.0 - T)
                NR(2) = 0.5 * (1.0 - T) * (-T + 2.0 * R - 2.0) + R * (1.0 - T)
                NR(3) = 0.0
                NR(4) = 0.5 * (1.0 + T) * (4.0 * R + 4.0 * S - T - 2.0)
                NR(5) = 0.5 * (1.0 + T) * (T + 2.0 * R - 2.0) + R * (1.0 + T)
                NR(6) = 0.0
                NR(7) = 2.0 * (1.0 - R - S) * (1.0 - T) - 2.0 * R * (1.0 - T)
                NR(8) = 2.0 * S * (1.0 - T)
                NR(9) = -2.0 * S * (1.0 - T)
                NR(10) = -(1.0 - T ^ 2)
                NR(11) = 1.0 - T ^ 2
                NR(12) = 0.0
                NR(13) = 2.0 * (1.0 - R - S) * (1.0 + T) - 2.0 * R * (1.0 + T)
                NR(14) = 2.0 * S * (1.0 + T)
                NR(15) = -2.0 * S * (1.0 + T)


                NS(1) = -0.5 * (1.0 - T) * (-T - 2.0 * R - 2.0 * S) - (1.0 - T) * (1.0 - R - S)
                NS(2) = 0.0
                NS(3) = 0.5 * (1.0 - T) * (-T + 2.0 * S - 2.0) + S * (1.0 - T)
                NS(4) = -0.5 * (1.0 + T) * (T - 2.0 * R - 2.0 * S) - (1.0 - R - S) * (1.0 + T)
                NS(5) = 0.0
                NS(6) = 0.5 * (1.0 + T) * (T + 2.0 * S - 2.0) + S * (1.0 + T)

                NS(7) = -2.0 * R * (1.0 - T)
                NS(8) = 2.0 * R * (1.0 - T)
                NS(9) = 2.0 * (1.0 - T) * (1.0 - R - S) - 2.0 * S * (1.0 - T)
                NS(10) = -(1.0 - T ^ 2)
                NS(11) = 0.0
                NS(12) = 1.0 - T ^ 2
                NS(13) = -2.0 * R * (1.0 + T)
                NS(14) = 2.0 * R * (1.0 + T)
                NS(15) = 2.0 * (1.0 + T) * (1.0 - R - S) - 2.0 * S * (1.0 + T)

                NT(1) = -0.5 * (1.0 - R - S) * (-T - 2.0 * R - 2.0 * S) - 0.5 * (1.0 - R - S) * (1.0 - T)
                NT(2) = -0.5 * R * (-T + 2.0 * R - 2.0) - 0.5 * R * (1.0 - T)
                NT(3) = -0.5 * S * (-T + 2.0 * S - 2.0) - 0.5 * S * (1.0 - T)
                NT(4) = 0.5 * (1.0 - R - S) * (T - 2.0 * R - 2.0 * S) + 0.5 * (1.0 - R - S) * (1.0 + T)
                NT(5) = 0.5 * R * (T + 2.0 * R - 2.0) + 0.5 * R * (1.0 + T)
                ' Written out term by term, this is -S/2 + S*T + S^2, the same pattern NT(5) gives
                ' in R: R*T + R^2 - R/2.
                NT(6) = -0.5 * S + 0.5 * S * 2.0 * T + S ^ 2

                NT(7) = -2.0 * R * (1.0 - R - S)
                NT(8) = -2.0 * R * S
                NT(9) = -2.0 * S * (1.0 - R - S)
                ' NT(10) to NT(12) come from the (1 - T^2) factor of the vertical-edge midsides,
                ' giving -2T times the in-plane coordinate.
                NT(10) = -2.0 * T * (1.0 - R - S)
                NT(11) = -2.0 * T * R
                NT(12) = -2.0 * T * S
                NT(13) = 2.0 * R * (1.0 - R - S)
                NT(14) = 2.0 * R * S
                NT(15) = 2.0 * S * (1.0 - R - S)

            Case ShapeType.HEX8
                ' Each term is ±1/8 times the product of (1 ± s) and (1 ± t). The signs match the
                ' node corner coordinates in Node_R, Node_S and Node_T.
                NR(1) = -0.125 * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                NR(2) = 0.125 * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                NR(3) = 0.125 * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                NR(4) = -0.125 * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                NR(5) = -0.125 * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                NR(6) = 0.125 * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                NR(7) = 0.125 * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                NR(8) = -0.125 * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                NS(1) = 0.125 * (1.0 + R * -1.0) * -1.0 * (1.0 + T * -1.0)
                NS(2) = 0.125 * (1.0 + R * 1.0) * -1.0 * (1.0 + T * -1.0)
                NS(3) = 0.125 * (1.0 + R * 1.0) * 1.0 * (1.0 + T * -1.0)
                NS(4) = 0.125 * (1.0 + R * -1.0) * 1.0 * (1.0 + T * -1.0)
                NS(5) = 0.125 * (1.0 + R * -1.0) * -1.0 * (1.0 + T * 1.0)
                NS(6) = 0.125 * (1.0 + R * 1.0) * -1.0 * (1.0 + T * 1.0)
                NS(7) = 0.125 * (1.0 + R * 1.0) * 1.0 * (1.0 + T * 1.0)
                NS(8) = 0.125 * (1.0 + R * -1.0) * 1.0 * (1.0 + T * 1.0)
                NT(1) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * -1.0
                NT(2) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * -1.0
                NT(3) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * -1.0
                NT(4) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * -1.0
                NT(5) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * 1.0
                NT(6) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * 1.0
                NT(7) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * 1.0
                NT(8) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * 1.0

            Case ShapeType.MaxShape
                Dim XR As Double, XRm As Double, XS As Double, XSm As Double, XT As Double, XTm As Double
                Dim RR As Double, SS As Double, TT As Double
                Dim XR2 As Double, XS2 As Double, XT2 As Double

                ' The three -2 terms are the derivatives of the 1 - R^2, 1 - S^2 and 1 - T^2
                ' factors. They are how the midside derivatives below are formed.
                XR = 1.0 + R
                XRm = 1.0 - R
                XS = 1.0 + S
                XSm = 1.0 - S
                XT = 1.0 + T
                XTm = 1.0 - T
                RR = 1.0 - (R * R)
                SS = 1.0 - (S * S)
                TT = 1.0 - (T * T)
                XR2 = -2.0 * R
                XS2 = -2.0 * S
                XT2 = -2.0 * T

                NR(1) = (0.125 * (-XSm * XTm + SS * XTm - XR2 * XSm * XTm + XSm * TT))
                NR(2) = (0.125 * (XSm * XTm - XR2 * XSm * XTm - SS * XTm - XSm * TT))
                NR(3) = (0.125 * (XS * XTm - XR2 * XS * XTm - SS * XTm - XS * TT))
                NR(4) = (0.125 * (-XS * XTm - XR2 * XS * XTm + SS * XTm + XS * TT))
                NR(5) = (0.125 * (-XSm * XT + SS * XT - XR2 * XSm * XT + XSm * TT))
                NR(6) = (0.125 * (XSm * XT - XR2 * XSm * XT - SS * XT - XSm * TT))
                NR(7) = (0.125 * (XS * XT - XR2 * XS * XT - SS * XT - XS * TT))
                NR(8) = (0.125 * (-XS * XT - XR2 * XS * XT + SS * XT + XS * TT))
                ' Worked example at node 9 (0, -1, -1): the R-derivative of N(9) is 0.25 x 0 x 2 x
                ' 2 = 0, the peak of its quadratic bump along R.
                NR(9) = (0.25 * (XR2 * XSm * XTm))
                NR(10) = (0.25 * (SS * XTm))
                NR(11) = (0.25 * (XR2 * XS * XTm))
                NR(12) = (0.25 * (-SS * XTm))
                NR(13) = (0.25 * (-XSm * TT))
                NR(14) = (0.25 * (XSm * TT))
                NR(15) = (0.25 * (XS * TT))
                NR(16) = (0.25 * (-XS * TT))
                NR(17) = (0.25 * (XR2 * XSm * XT))
                NR(18) = (0.25 * (SS * XT))
                NR(19) = (0.25 * (XR2 * XS * XT))
                NR(20) = (0.25 * (-SS * XT))

                ' NS and NT entries are written in a different node order from NR, grouped by
                ' face. Each index from 1 to 20 is still assigned exactly once.
                NS(7) = (0.125 * (XR * XT - RR * XT - XR * XS2 * XT - XR * TT))
                NS(8) = (0.125 * (XRm * XT - RR * XT - XRm * XS2 * XT - XRm * TT))
                NS(5) = (0.125 * (-XRm * XT - XRm * XS2 * XT + RR * XT + XRm * TT))
                NS(6) = (0.125 * (-XR * XT + RR * XT - XR * XS2 * XT + XR * TT))

                NS(3) = (0.125 * (XR * XTm - RR * XTm - XR * XS2 * XTm - XR * TT))
                NS(4) = (0.125 * (XRm * XTm - RR * XTm - XRm * XS2 * XTm - XRm * TT))
                NS(1) = (0.125 * (-XRm * XTm - XRm * XS2 * XTm + RR * XTm + XRm * TT))
                NS(2) = (0.125 * (-XR * XTm + RR * XTm - XR * XS2 * XTm + XR * TT))

                NS(19) = (0.25 * (RR * XT))
                NS(20) = (0.25 * (XRm * XS2 * XT))
                NS(17) = (0.25 * (-RR * XT))
                NS(18) = (0.25 * (XR * XS2 * XT))

                NS(11) = (0.25 * (RR * XTm))
                NS(12) = (0.25 * (XRm * XS2 * XTm))
                NS(9) = (0.25 * (-RR * XTm))
                NS(10) = (0.25 * (XR * XS2 * XTm))

                NS(15) = (0.25 * (XR * TT))
                NS(16) = (0.25 * (XRm * TT))
                NS(13) = (0.25 * (-XRm * TT))
                NS(14) = (0.25 * (-XR * TT))

                NT(7) = (0.125 * (XR * XS - RR * XS - XR * SS - XR * XS * XT2))
                NT(8) = (0.125 * (XRm * XS - RR * XS - XRm * SS - XRm * XS * XT2))

                NT(5) = (0.125 * (XRm * XSm - XRm * SS - RR * XSm - XRm * XSm * XT2))
                NT(6) = (0.125 * (XR * XSm - RR * XSm - XR * SS - XR * XSm * XT2))
                NT(3) = (0.125 * (-XR * XS + RR * XS + XR * SS - XR * XS * XT2))
                NT(4) = (0.125 * (-XRm * XS + RR * XS + XRm * SS - XRm * XS * XT2))

                NT(1) = (0.125 * (-XRm * XSm + XRm * SS + RR * XSm - XRm * XSm * XT2))
                NT(2) = (0.125 * (-XR * XSm + RR * XSm + XR * SS - XR * XSm * XT2))
                NT(19) = (0.25 * (RR * XS))
                NT(20) = (0.25 * (XRm * SS))

                NT(17) = (0.25 * (RR * XSm))
                NT(18) = (0.25 * (XR * SS))

                NT(11) = (0.25 * (-RR * XS))
                NT(12) = (0.25 * (-XRm * SS))

                NT(9) = (0.25 * (-RR * XSm))
                NT(10) = (0.25 * (-XR * SS))

                NT(15) = (0.25 * (XR * XS * XT2))
                NT(16) = (0.25 * (XRm * XS * XT2))

                NT(13) = (0.25 * (XRm * XSm * XT2))
                NT(14) = (0.25 * (XR * XSm * XT2))
        End Select


    End Sub
    ''' <summary>
    ''' Writes shape-function values into a 1-based N of at least EType + 1 entries. At any point
    ''' the values sum to 1. At the centre of HEX8, for example, each of the 8 values is 0.125.
    ''' </summary>
    Public Sub ShapeFunctions(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef N() As Double, Optional ByVal overrideShape As ShapeType = 0)
        If overrideShape = 0 Then overrideShape = Shape
        Select Case overrideShape
            Case ShapeType.LINE2
                ' At R = 0.25, N = (0.75, 0.25), a linear split between the two ends.
                N(1) = 1.0 - R
                N(2) = R

            Case ShapeType.LINE3
                ' At R = 1/2 the values are (0, 1, 0), so the midside node 2 alone fixes the
                ' middle point.
                N(1) = (1.0 - R) * (1.0 - 2.0 * R)
                N(2) = 4.0 * R * (1.0 - R)
                N(3) = -R * (1.0 - 2.0 * R)

            Case ShapeType.TRI3
                N(1) = 1.0 - R - S
                N(2) = R
                N(3) = S

            Case ShapeType.TRI6
                ' Corner functions go to the odd slots 1, 3 and 5, and edge functions to 2, 4 and
                ' 6, following the node numbering.
                N(1) = (1.0 - R - S) * (1.0 - R - S - R - S)
                ' Worked example at the centroid (1/3, 1/3): each corner value is -1/9 and each
                ' midside value 4/9, summing to 3 x (-1/9) + 3 x 4/9 = 1.
                N(3) = R * (R + R - 1.0)
                N(5) = S * (S + S - 1.0)
                N(2) = 4.0 * (1.0 - R - S) * R
                N(4) = 4.0 * R * S
                N(6) = 4.0 * S * (1.0 - R - S)

            Case ShapeType.QUAD4
                ' At the centre (1/2, 1/2) each of the four values is 1/4.
                N(1) = (1.0 - R) * (1.0 - S)
                N(2) = R * (1.0 - S)
                N(3) = R * S
                N(4) = S * (1.0 - R)

            Case ShapeType.QUAD8
                ' Each corner function has a third linear factor that is zero at the two
                ' neighbouring midsides. At the centre, each corner gets -1/4 and each midside
                ' 1/2, summing to 1.
                N(1) = (1.0 - R) * (1.0 - S) * (1.0 - 2.0 * R - 2.0 * S)
                N(2) = 4.0 * R * (1.0 - S) * (1.0 - R)
                N(3) = -R * (1.0 - S) * (1.0 - 2.0 * R + 2.0 * S)
                N(4) = 4.0 * R * S * (1.0 - S)
                N(5) = -R * S * (3.0 - 2.0 * R - 2.0 * S)
                N(6) = 4.0 * R * S * (1.0 - R)
                N(7) = -S * (1.0 - R) * (1.0 + 2.0 * R - 2.0 * S)
                N(8) = 4.0 * S * (1.0 - R) * (1.0 - S)

            Case ShapeType.QUAD9
                ' Same [0,1] to [-1,1] remap as in the derivative routine. Values need no
                ' rescaling.
                R = 2.0 * R - 1.0
                S = 2.0 * S - 1.0
                ' Worked example: node 9 at (1/2, 1/2) maps to (0, 0), where N(9) = 1 and every
                ' other function is 0.
                N(1) = 0.25 * (R ^ 2 * S ^ 2 - S * R ^ 2 - R * S ^ 2 + R * S)
                N(2) = 0.5 * (S ^ 2 - R ^ 2 * S ^ 2 - S + S * R ^ 2)
                N(3) = 0.25 * (R ^ 2 * S ^ 2 - S * R ^ 2 + R * S ^ 2 - R * S)
                N(4) = 0.5 * (R * R - R ^ 2 * S ^ 2 + R - R * S ^ 2)
                N(5) = 0.25 * (R ^ 2 * S ^ 2 + S * R ^ 2 + R * S ^ 2 + R * S)
                N(6) = 0.5 * (S ^ 2 - R ^ 2 * S ^ 2 + S - S * R ^ 2)
                N(7) = 0.25 * (R ^ 2 * S ^ 2 + S * R ^ 2 - R * S ^ 2 - R * S)
                N(8) = 0.5 * (R * R - R ^ 2 * S ^ 2 - R + R * S ^ 2)
                N(9) = 1.0 - S ^ 2 - R * R + R ^ 2 * S ^ 2

            Case ShapeType.TET4
                ' These are barycentric values. At the centroid (1/4, 1/4, 1/4), all four are 1/4.
                N(1) = 1.0 - R - S - T
                N(2) = R
                N(3) = S
                N(4) = T

            Case ShapeType.TET10
                Dim _4R As Double, _4S As Double, _4T As Double
                _4R = 4.0 * R
                _4S = 4.0 * S
                _4T = 4.0 * T
                ' N(1) is L(2L - 1) written out, with L = 1 - R - S - T. It is 1 at node 1 and 0
                ' at the other three corners.
                N(1) = 2.0 * R ^ 2 + 2.0 * S ^ 2 + 2.0 * T ^ 2 + 4.0 * R * S + 4.0 * R * T + 4.0 * S * T - 3.0 * R - 3.0 * S - 3.0 * T + 1.0
                N(2) = 2.0 * R ^ 2 - R
                N(3) = 2.0 * S ^ 2 - S
                N(4) = 2.0 * T ^ 2 - T
                N(5) = _4R * (1.0 - R - S - T)
                N(6) = 4.0 * R * S
                N(7) = _4S * (1.0 - R - S - T)
                N(8) = _4T * (1.0 - R - S - T)
                N(9) = 4.0 * R * T
                N(10) = 4.0 * S * T


            Case ShapeType.PYR5
                ' This has no apex branch, unlike the derivative routine. At T = 1, the R*S*T/(1 -
                ' T) term divides by zero, so callers must keep T below 1.
                N(1) = 1.0 / 4.0 * ((1.0 + R) * (1.0 + S) - T + R * S * T / (1.0 - T))
                N(2) = 1.0 / 4.0 * ((1.0 - R) * (1.0 + S) - T - R * S * T / (1.0 - T))
                N(3) = 1.0 / 4.0 * ((1.0 - R) * (1.0 - S) - T + R * S * T / (1.0 - T))
                N(4) = 1.0 / 4.0 * ((1.0 + R) * (1.0 - S) - T - R * S * T / (1.0 - T))
                ' Worked example at the mid-height point (0, 0, 1/2): N(1) to N(4) are each 1/8
                ' and N(5) is 1/2, summing to 1.
                N(5) = T

            Case ShapeType.PYR13
                ' Each corner function multiplies the PYR5 corner form by a linear factor, such as
                ' R + S - 1, that is zero at that corner's three neighbouring midsides (6, 9 and
                ' 10 for node 1). As in PYR5, the 1 - T denominators have no apex branch.
                N(1) = 1.0 / 4.0 * (R + S - 1.0) * ((1.0 + R) * (1.0 + S) - T + R * S * T / (1.0 - T))
                N(2) = 1.0 / 4.0 * (-R + S - 1.0) * ((1.0 - R) * (1.0 + S) - T - R * S * T / (1.0 - T))
                N(3) = 1.0 / 4.0 * (-R - S - 1.0) * ((1.0 - R) * (1.0 - S) - T + R * S * T / (1.0 - T))
                N(4) = 1.0 / 4.0 * (R - S - 1.0) * ((1.0 + R) * (1.0 - S) - T - R * S * T / (1.0 - T))
                ' N(5) = T(2T - 1) is 1 at the apex and 0 both on the base and at t = 1/2, where
                ' midsides 10 to 13 sit.
                N(5) = T * (2.0 * T - 1.0)
                N(6) = (1.0 + R - T) * (1.0 - R - T) * (1.0 + S - T) / (2.0 * (1.0 - T))
                N(7) = (1.0 + S - T) * (1.0 - S - T) * (1.0 - R - T) / (2.0 * (1.0 - T))
                N(8) = (1.0 + R - T) * (1.0 - R - T) * (1.0 - S - T) / (2.0 * (1.0 - T))
                N(9) = (1.0 + S - T) * (1.0 - S - T) * (1.0 + R - T) / (2.0 * (1.0 - T))
                N(10) = T * (1.0 + R - T) * (1.0 + S - T) / (1.0 - T)
                N(11) = T * (1.0 - R - T) * (1.0 + S - T) / (1.0 - T)
                N(12) = T * (1.0 - R - T) * (1.0 - S - T) / (1.0 - T)
                N(13) = T * (1.0 + R - T) * (1.0 - S - T) / (1.0 - T)


            Case ShapeType.WEDGE6
                ' Each value is a TRI3 function times (1 ∓ T) / 2, so nodes 1 to 3 vanish on the t
                ' = +1 end and nodes 4 to 6 on the t = -1 end.
                N(1) = (1.0 - R - S) / 2.0 * (1.0 - T)
                N(2) = R / 2.0 * (1.0 - T)
                N(3) = S / 2.0 * (1.0 - T)
                N(4) = (1.0 - R - S) / 2.0 * (1.0 + T)
                N(5) = R / 2.0 * (1.0 + T)
                N(6) = S / 2.0 * (1.0 + T)

            Case ShapeType.WEDGE15
                Dim RS As Double
                ' RS holds the third triangle coordinate, so N(1) and N(4) use it in the same way
                ' that N(2) and N(5) use R.
                RS = (1.0 - S - R)
                ' Worked check at node 1 (0, 0, -1): RS = 1, so N(1) = -1 - 0.5 + 1 + 0.5 + 1 = 1.
                N(1) = -RS + 0.5 * RS * T + (RS ^ 2) + 0.5 * RS * (T ^ 2) - (RS ^ 2) * T
                N(2) = -R + 0.5 * R * T + (R ^ 2) + 0.5 * R * (T ^ 2) - (R ^ 2) * T
                N(3) = -S + 0.5 * S * T + (S ^ 2) + 0.5 * S * (T ^ 2) - (S ^ 2) * T
                N(4) = -RS - 0.5 * RS * T + (RS ^ 2) + 0.5 * RS * (T ^ 2) + (RS ^ 2) * T
                N(5) = -R - 0.5 * R * T + (R ^ 2) + 0.5 * R * (T ^ 2) + (R ^ 2) * T
                N(6) = -S - 0.5 * S * T + (S ^ 2) + 0.5 * S * (T ^ 2) + (S ^ 2) * T
                N(7) = R - S + RS - R * T + S * T - RS * T - (R ^ 2) + (S ^ 2) - (RS ^ 2) + (R ^ 2) * T - (S ^ 2) * T + (RS ^ 2) * T
                N(8) = R + S - RS - R * T - S * T + RS * T - (R ^ 2) - (S ^ 2) + (RS ^ 2) + (R ^ 2) * T + (S ^ 2) * T - (RS ^ 2) * T
                N(9) = -R + S + RS + R * T - S * T - RS * T + (R ^ 2) - (S ^ 2) - (RS ^ 2) - (R ^ 2) * T + (S ^ 2) * T + (RS ^ 2) * T
                ' Vertical-edge midsides 10 to 12 are a triangle coordinate times (1 - T^2), which
                ' is 1 at t = 0 and 0 on both ends.
                N(10) = RS - RS * (T ^ 2)
                N(11) = R - R * (T ^ 2)
                N(12) = S - S * (T ^ 2)
                N(13) = R - S + RS + R * T - S * T + RS * T - (R ^ 2) + (S ^ 2) - (RS ^ 2) - (R ^ 2) * T + (S ^ 2) * T - (RS ^ 2) * T
                N(14) = R + S - RS + R * T + S * T - RS * T - (R ^ 2) - (S ^ 2) + (RS ^ 2) - (R ^ 2) * T - (S ^ 2) * T + (RS ^ 2) * T
                N(15) = -R + S + RS - R * T + S * T + RS * T + (R ^ 2) - (S ^ 2) - (RS ^ 2) + (R ^ 2) * T - (S ^ 2) * T - (RS ^ 2) * T

            Case ShapeType.HEX8
                N(1) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                N(2) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * (1.0 + T * -1.0)
                N(3) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                N(4) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * (1.0 + T * -1.0)
                N(5) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                N(6) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * -1.0) * (1.0 + T * 1.0)
                N(7) = 0.125 * (1.0 + R * 1.0) * (1.0 + S * 1.0) * (1.0 + T * 1.0)
                N(8) = 0.125 * (1.0 + R * -1.0) * (1.0 + S * 1.0) * (1.0 + T * 1.0)


            Case ShapeType.MaxShape
                Dim RR As Double, SS As Double, TT As Double
                Dim RM As Double, RP As Double
                Dim SM As Double, SP As Double
                Dim TM As Double, TP As Double

                RP = (1.0 + R)
                RM = (1.0 - R)
                SP = (1.0 + S)
                SM = (1.0 - S)
                TP = (1.0 + T)
                TM = (1.0 - T)
                RR = (1.0 - R * R)
                SS = (1.0 - S * S)
                TT = (1.0 - T * T)

                Dim R2 As Double, S2 As Double, T2 As Double

                R2 = -2.0 * R
                S2 = -2.0 * S
                T2 = -2.0 * T

                ' Corner check: at node 1, (-1,-1,-1), RM = SM = TM = 2 and RR = SS = TT = 0, so
                ' N(1) = 0.125 x 8 = 1.
                N(7) = 0.125 * (RP * SP * TP - RR * SP * TP - RP * SS * TP - RP * SP * TT)
                N(8) = 0.125 * (RM * SP * TP - RR * SP * TP - RM * SS * TP - RM * SP * TT)
                N(5) = 0.125 * (RM * SM * TP - RM * SS * TP - RR * SM * TP - RM * SM * TT)
                N(6) = 0.125 * (RP * SM * TP - RR * SM * TP - RP * SS * TP - RP * SM * TT)

                N(3) = 0.125 * (RP * SP * TM - RR * SP * TM - RP * SS * TM - RP * SP * TT)
                N(4) = 0.125 * (RM * SP * TM - RR * SP * TM - RM * SS * TM - RM * SP * TT)
                N(1) = 0.125 * (RM * SM * TM - RM * SS * TM - RR * SM * TM - RM * SM * TT)
                N(2) = 0.125 * (RP * SM * TM - RR * SM * TM - RP * SS * TM - RP * SM * TT)

                N(19) = 0.25 * RR * SP * TP
                N(20) = 0.25 * RM * SS * TP
                N(17) = 0.25 * RR * SM * TP
                N(18) = 0.25 * RP * SS * TP

                N(11) = 0.25 * RR * SP * TM
                N(12) = 0.25 * RM * SS * TM
                ' Midside check at node 9 (0, -1, -1): RR = 1, SM = 2 and TM = 2, so N(9) = 0.25 x
                ' 4 = 1.
                N(9) = 0.25 * RR * SM * TM
                N(10) = 0.25 * RP * SS * TM

                N(15) = 0.25 * RP * SP * TT
                N(16) = 0.25 * RM * SP * TT
                N(13) = 0.25 * RM * SM * TT
                N(14) = 0.25 * RP * SM * TT
        End Select

    End Sub
    ' Inverts the node values for the given shape (i.e., counterclockwise to clockwise or vice versa)
    Public Sub InvertNodeValues(ByRef nodeValues() As Double, Optional ByVal overrideShape As ShapeType = 0)
        ' Reverses the node order of a flat element's nodal values, which flips its orientation.
        ' Any other shape leaves nodeValues untouched.
        Dim N(20) As Double
        ' shiftArray records whether the shape has a mapping. Case Else clears it, so the caller's
        ' array is left as it was.
        Dim shiftArray As Boolean = True
        If overrideShape = 0 Then overrideShape = Shape
        Select Case overrideShape
            Case ShapeType.TRI3
                ' TRI3 swaps nodes 1 and 2. Walking 2-1-3 reverses the direction around the
                ' triangle. QUAD4 swaps 1-2 and 3-4 in the same way.
                N(1) = nodeValues(2) : N(2) = nodeValues(1) : N(3) = nodeValues(3)
            Case ShapeType.TRI6
                ' Corners 1 and 3 swap and corner 5 stays put, and each midside follows its edge.
                ' For example, new node 4 lies on the edge between new corners 3 (old 1) and 5
                ' (old 5), so it takes old 6, which lay on that same edge.
                N(1) = nodeValues(3) : N(2) = nodeValues(2) : N(3) = nodeValues(1)
                N(4) = nodeValues(6) : N(5) = nodeValues(5) : N(6) = nodeValues(4)

            Case ShapeType.QUAD4
                ' QUAD4 reads the ring as 2, 1, 4, 3, which is 1, 4, 3, 2 started at node 2, so
                ' every edge keeps its two nodes.
                N(1) = nodeValues(2) : N(2) = nodeValues(1) : N(3) = nodeValues(4)
                N(4) = nodeValues(3)
            Case ShapeType.QUAD8
                ' Higher-order shapes keep corner/midside alternation: the ring is read backwards
                ' starting at corner 3. QUAD9 keeps the centre node 9 in place.
                N(1) = nodeValues(3) : N(2) = nodeValues(2) : N(3) = nodeValues(1)
                N(4) = nodeValues(8) : N(5) = nodeValues(7) : N(6) = nodeValues(6)
                N(7) = nodeValues(5) : N(8) = nodeValues(4)
            Case ShapeType.QUAD9
                N(1) = nodeValues(3) : N(2) = nodeValues(2) : N(3) = nodeValues(1)
                N(4) = nodeValues(8) : N(5) = nodeValues(7) : N(6) = nodeValues(6)
                ' Worked example: new corner 5 is old 7, and new midside 4 is old 8, which lies
                ' between old 1 and old 7, now corners 3 and 5.
                N(7) = nodeValues(5) : N(8) = nodeValues(4) : N(9) = nodeValues(9)
            Case Else
                shiftArray = False
        End Select
        If shiftArray Then
            ' N has 21 slots, so nodeValues may hold at most 21 entries or Array.Copy throws.
            ' Index 0, and any slot past the shape's node count, is overwritten with 0.
            Array.Copy(N, nodeValues, nodeValues.Length)
        End If
    End Sub

    ' Returns whether or not the element is inverted
    Public Function Inverted(Optional ByVal x() As Double = Nothing, Optional ByVal y() As Double = Nothing) As Boolean
        ' Uses the in-plane Jacobian at the first Gauss point of the default rule, taking X and Y
        ' only, and reports a negative determinant. A determinant of exactly zero, as for any line
        ' shape where NS stays zero, returns False. If x is supplied, y must be supplied too.
        Dim i As Integer
        Dim detJac As Double
        Dim jacobianMatrix(2, 2) As Double
        ' Each array is sized EType + 1 so the derivative routine can write 1-based entries. Only
        ' NR and NS enter the Jacobian below.
        Dim NR(EType), NS(EType), NT(EType) As Double
        Dim NX As Double, NY As Double
        ' Point 1 of the default rule is used, because GP_R, GP_S and GP_T are called without
        ' reduced or extended.
        Dim gaussianNumber As Integer = 1
        ' The point is the centroid for TRI3 and TET4. For QUAD4 it is (0.2113, 0.2113), next to
        ' node 1.
        ShapeFunctionDerivatives(GP_R(gaussianNumber), GP_S(gaussianNumber), GP_T(gaussianNumber), NR, NS, NT)

        Array.Clear(jacobianMatrix, 0, jacobianMatrix.Length)
        For i = 1 To EType
            If x Is Nothing Then
                NX = GetX(i)
                NY = GetY(i)
            Else
                ' Caller arrays are indexed 1 to EType, like those from GetAllX and GetAllY.
                NX = x(i)
                NY = y(i)
            End If
            ' Row 1 holds the X and Y derivatives along R, and row 2 holds them along S. Index 0
            ' of the array is not read.
            jacobianMatrix(1, 1) += NR(i) * NX
            jacobianMatrix(2, 1) += NS(i) * NX
            jacobianMatrix(1, 2) += NR(i) * NY
            jacobianMatrix(2, 2) += NS(i) * NY
        Next
        ' Worked example: a unit-square QUAD4 numbered clockwise, (0,0), (0,1), (1,1), (1,0),
        ' gives dX/dR = 0, dY/dR = 1, dX/dS = 1 and dY/dS = 0 at point 1. The determinant is 0 x 0
        ' - 1 x 1 = -1, so it counts as inverted. Counterclockwise order gives +1.
        detJac = jacobianMatrix(1, 1) * jacobianMatrix(2, 2) - jacobianMatrix(1, 2) * jacobianMatrix(2, 1)
        ' A determinant of exactly zero counts as not inverted.
        Return detJac < 0.0
    End Function

    Public Function NumFaceNodes(ByVal FaceID As Integer) As Integer
        ' A FaceShape of 0, which is triangle face 4, matches no case and yields 0.
        Select Case FaceShape(FaceID)
            Case FaceShapeType.Point : Return 1
            Case FaceShapeType.Line2 : Return 2
            Case FaceShapeType.Line3 : Return 3
            Case FaceShapeType.Tri3 : Return 3
            Case FaceShapeType.Tri6 : Return 6
            Case FaceShapeType.Quad4 : Return 4
            Case FaceShapeType.Quad8 : Return 8
            Case FaceShapeType.Quad9 : Return 9
        End Select
    End Function
#End Region

#Region "Geometry"
    ''' <summary>
    ''' Uses LINE2 endpoints in the XY plane only; Z is not considered.
    ''' </summary>
    Public Function Length2D(ByVal X() As Double, ByVal Y() As Double) As Double
        Select Case Shape
            Case ShapeType.LINE2
                ' Example: the nodes (0,0) and (3,4) give a length of 5.
                Return Sqrt((X(2) - X(1)) ^ 2 + (Y(2) - Y(1)) ^ 2)
            Case Else
                Throw New System.Exception("E572253")
        End Select
    End Function
    Public Function Length3D() As Double
        Select Case Shape
            Case ShapeType.LINE2
                ' Reads coordinates from the model through GetX, GetY and GetZ. The overload below
                ' uses caller arrays instead, such as the deformed positions from
                ' DeformedCoordiantes.
                Return Sqrt((GetX(2) - GetX(1)) ^ 2 + (GetY(2) - GetY(1)) ^ 2 + (GetZ(2) - GetZ(1)) ^ 2)
            Case ShapeType.LINE3
                ' For LINE3, this is the sum of the straight segments 1-2 and 2-3 through the
                ' midside node. For example, (0,0,0), (1,1,0), (2,0,0) gives 2 x Sqrt(2), about
                ' 2.83.
                Return Sqrt((GetX(2) - GetX(1)) ^ 2 + (GetY(2) - GetY(1)) ^ 2 + (GetZ(2) - GetZ(1)) ^ 2) + Sqrt((GetX(3) - GetX(2)) ^ 2 + (GetY(3) - GetY(2)) ^ 2 + (GetZ(3) - GetZ(2)) ^ 2)
            Case Else
                Throw New System.Exception("E572252")
        End Select
    End Function
    Public Function Length3D(ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As Double

        Select Case Shape

            Case ShapeType.LINE2
                Return Sqrt((X(2) - X(1)) ^ 2 + (Y(2) - Y(1)) ^ 2 + (Z(2) - Z(1)) ^ 2)
            Case ShapeType.LINE3
                Return Sqrt((X(2) - X(1)) ^ 2 + (Y(2) - Y(1)) ^ 2 + (Z(2) - Z(1)) ^ 2) + Sqrt((X(3) - X(2)) ^ 2 + (Y(3) - Y(2)) ^ 2 + (Z(3) - Z(2)) ^ 2)
            Case Else
                Throw New System.Exception("E572253")
        End Select
    End Function


    ''' <summary>
    ''' Every case takes absolute values and uses corner nodes only, so the result does not depend
    ''' on node winding and midside nodes never enter.
    ''' </summary>
    Public Function Area2D(ByVal X() As Double, ByVal Y() As Double) As Double
        Dim Area As Double, Area1 As Double, Area2 As Double
        Dim C As Double, D As Double, E As Double, F As Double
        Select Case Shape
            Case ShapeType.TRI3
                ' Half the absolute cross product of edges 1-2 and 2-3. For (0,0), (1,0), (0,1),
                ' C*F - D*E = 1, so the area is 0.5.
                C = X(1) - X(2)
                E = Y(1) - Y(2)

                D = X(2) - X(3)
                F = Y(2) - Y(3)
                Return 0.5 * Abs(C * F - D * E)

            Case ShapeType.TRI6
                ' Only corners 1, 3 and 5 are used, so the result is the straight-sided triangle
                ' area and midside nodes do not change it.
                C = X(1) - X(3)
                E = Y(1) - Y(3)

                D = X(3) - X(5)
                F = Y(3) - Y(5)
                Return 0.5 * Abs(C * F - D * E)

            Case ShapeType.QUAD4
                ' The quad is split into triangles 1-2-3 and 3-4-1. Each half is made positive
                ' separately.
                C = X(1) - X(2)
                E = Y(1) - Y(2)

                D = X(2) - X(3)
                F = Y(2) - Y(3)

                Area1 = 0.5 * Abs(C * F - D * E)

                C = X(3) - X(4)
                E = Y(3) - Y(4)

                D = X(4) - X(1)
                F = Y(4) - Y(1)

                Area2 = 0.5 * Abs(C * F - D * E)
                ' Worked example: the unit square (0,0), (1,0), (1,1), (0,1) gives 0.5 + 0.5 = 1.
                Return Area1 + Area2

            Case ShapeType.QUAD8, ShapeType.QUAD9
                ' Only corners 1, 3, 5 and 7 are used, split into triangles 1-3-5 and 5-7-1 in the
                ' same way as QUAD4.
                C = X(1) - X(3)
                E = Y(1) - Y(3)

                D = X(3) - X(5)
                F = Y(3) - Y(5)

                Area1 = 0.5 * Abs(C * F - D * E)

                C = X(5) - X(7)
                E = Y(5) - Y(7)

                D = X(7) - X(1)
                F = Y(7) - Y(1)

                Area2 = 0.5 * Abs(C * F - D * E)
                Return Area1 + Area2

            Case Else
                Throw New System.Exception("E697123")
        End Select

    End Function
    Public Function Area3D(ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As Double
        Dim Area As Double, Area1 As Double, Area2 As Double
        Dim AX As Double, AY As Double, AZ As Double
        Dim C As Double, D As Double, E As Double, F As Double, G As Double, H As Double, J As Double, K As Double, L As Double
        Select Case Shape
            Case ShapeType.TRI3
                ' AX, AY and AZ are the components of the doubled normal vector, so half of their
                ' magnitude is the triangle area in any orientation.
                AX = X(1) * (Y(2) - Y(3)) - X(2) * (Y(1) - Y(3)) + X(3) * (Y(1) - Y(2))
                AY = Y(1) * (Z(2) - Z(3)) - Y(2) * (Z(1) - Z(3)) + Y(3) * (Z(1) - Z(2))
                AZ = Z(1) * (X(2) - X(3)) - Z(2) * (X(1) - X(3)) + Z(3) * (X(1) - X(2))
                ' Worked example: (0,0,0), (1,0,0), (0,1,0) give AX = 1 and AY = AZ = 0, so the
                ' area is 0.5.
                Return 0.5 * Sqrt(AX ^ 2 + AY ^ 2 + AZ ^ 2)

            Case ShapeType.QUAD4
                ' need to rotate everything first
                Dim shellOrientationMatrix(3, 3) As Double
                ' SH_TRANSFM receives these local copies, sized for up to 20 nodes, and not the
                ' caller's X, Y and Z.
                Dim rotatedX(20), rotatedY(20), rotatedZ(20) As Double
                ' The matrix from OrientationTransformMatrixShell is passed to SH_TRANSFM together
                ' with the copies. Only entries 1 to EType are filled, and the rest stay 0.
                ElementMatrices.OrientationTransformMatrixShell(Me, shellOrientationMatrix)
                For i As Integer = 1 To EType
                    rotatedX(i) = X(i)
                    rotatedY(i) = Y(i)
                    rotatedZ(i) = Z(i)
                Next
                ElementMatrices.SH_TRANSFM(Me, rotatedX, rotatedY, rotatedZ, shellOrientationMatrix)

                ' After rotation into the shell frame, only the X and Y of the rotated nodes enter
                ' the area, so any remaining out-of-plane spread is dropped.
                C = rotatedX(1) - rotatedX(2)
                E = rotatedY(1) - rotatedY(2)

                D = rotatedX(2) - rotatedX(3)
                F = rotatedY(2) - rotatedY(3)
                Area1 = 0.5 * Abs(C * F - D * E)

                C = rotatedX(3) - rotatedX(4)
                E = rotatedY(3) - rotatedY(4)

                D = rotatedX(4) - rotatedX(1)
                F = rotatedY(4) - rotatedY(1)
                Area2 = 0.5 * Abs(C * F - D * E)

                Return Area1 + Area2

            Case ShapeType.TRI6
                ' Only corners 1, 3 and 5 are used, so curved midside positions do not change the
                ' result.
                AX = X(1) * (Y(3) - Y(5)) - X(3) * (Y(1) - Y(5)) + X(5) * (Y(1) - Y(3))
                AY = Y(1) * (Z(3) - Z(5)) - Y(3) * (Z(1) - Z(5)) + Y(5) * (Z(1) - Z(3))
                AZ = Z(1) * (X(3) - X(5)) - Z(3) * (X(1) - X(5)) + Z(5) * (X(1) - X(3))
                Return 0.5 * Sqrt(AX ^ 2 + AY ^ 2 + AZ ^ 2)

            Case ShapeType.QUAD8, ShapeType.QUAD9
                ' need to rotate everything first
                Dim shellOrientationMatrix(3, 3) As Double
                Dim rotatedX(20), rotatedY(20), rotatedZ(20) As Double
                ElementMatrices.OrientationTransformMatrixShell(Me, shellOrientationMatrix)
                For i As Integer = 1 To EType
                    rotatedX(i) = X(i)
                    rotatedY(i) = Y(i)
                    rotatedZ(i) = Z(i)
                Next
                ElementMatrices.SH_TRANSFM(Me, rotatedX, rotatedY, rotatedZ, shellOrientationMatrix)

                ' Only corners 1, 3, 5 and 7 are used, split as in Area2D after the rotation.
                C = rotatedX(1) - rotatedX(3)
                E = rotatedY(1) - rotatedY(3)

                D = rotatedX(3) - rotatedX(5)
                F = rotatedY(3) - rotatedY(5)
                Area1 = 0.5 * Abs(C * F - D * E)

                C = rotatedX(5) - rotatedX(7)
                E = rotatedY(5) - rotatedY(7)

                D = rotatedX(7) - rotatedX(1)
                F = rotatedY(7) - rotatedY(1)
                Area2 = 0.5 * Abs(C * F - D * E)

                Return Area1 + Area2
            Case Else
                Throw New System.Exception("E697127")
        End Select
    End Function
    Public Function Volume3D(ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As Double
        ' sixVol is filled from index 1 only, so row 0 and column 0 are never set.
        Dim sixVol(4, 4) As Double
        Dim Volume As Double, Volume1 As Double, Volume2 As Double, Area1 As Double, Area2 As Double

        Select Case Shape
            Case ShapeType.TET4, ShapeType.TET10
                ' Each row is [1 x y z], and the determinant equals 6 times the signed tet volume.
                ' Example: (0,0,0), (1,0,0), (0,1,0), (0,0,1) gives |det| = 1, so the volume is
                ' 1/6. Only corners 1 to 4 are used, so TET10 midside nodes are ignored.
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(2)
                sixVol(2, 3) = Y(2)
                sixVol(2, 4) = Z(2)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(3)
                sixVol(3, 3) = Y(3)
                sixVol(3, 4) = Z(3)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(4)
                sixVol(4, 3) = Y(4)
                sixVol(4, 4) = Z(4)
                Return Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

            Case ShapeType.PYR5, ShapeType.PYR13
                ' Tet 1245
                sixVol(1, 1) = 1
                ' The pyramid base is split along diagonal 2-4 into tets 1-2-4-5 and 2-3-4-5. Abs
                ' makes the sum independent of the node winding.
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(2)
                sixVol(2, 3) = Y(2)
                sixVol(2, 4) = Z(2)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(4)
                sixVol(3, 3) = Y(4)
                sixVol(3, 4) = Z(4)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(5)
                sixVol(4, 3) = Y(5)
                sixVol(4, 4) = Z(5)
                Volume1 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)
                ' Tet 2345
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(2)
                sixVol(1, 3) = Y(2)
                sixVol(1, 4) = Z(2)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(3)
                sixVol(2, 3) = Y(3)
                sixVol(2, 4) = Z(3)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(4)
                sixVol(3, 3) = Y(4)
                sixVol(3, 4) = Z(4)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(5)
                sixVol(4, 3) = Y(5)
                sixVol(4, 4) = Z(5)
                Volume2 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)
                ' Worked example: base corners at (±1, ±1, 0) with the apex at (0, 0, 1) give two
                ' tets of 2/3 each, for a total of 4/3.
                Return Volume1 + Volume2

            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                ' Tet 1236
                sixVol(1, 1) = 1
                ' The prism is split into three tets, 1-2-3-6, 4-6-5-2 and 1-4-2-6, using corners
                ' only, so WEDGE15 midside nodes are ignored.
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(2)
                sixVol(2, 3) = Y(2)
                sixVol(2, 4) = Z(2)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(3)
                sixVol(3, 3) = Y(3)
                sixVol(3, 4) = Z(3)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(6)
                sixVol(4, 3) = Y(6)
                sixVol(4, 4) = Z(6)
                Volume = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                ' Tet 4652
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(4)
                sixVol(1, 3) = Y(4)
                sixVol(1, 4) = Z(4)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(6)
                sixVol(2, 3) = Y(6)
                sixVol(2, 4) = Z(6)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(5)
                sixVol(3, 3) = Y(5)
                sixVol(3, 4) = Z(5)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(2)
                sixVol(4, 3) = Y(2)
                sixVol(4, 4) = Z(2)
                Volume1 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                ' Tet 1426
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(4)
                sixVol(2, 3) = Y(4)
                sixVol(2, 4) = Z(4)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(2)
                sixVol(3, 3) = Y(2)
                sixVol(3, 4) = Z(2)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(6)
                sixVol(4, 3) = Y(6)
                sixVol(4, 4) = Z(6)
                Volume2 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)
                ' Worked example: a right prism over (0,0), (1,0), (0,1) with height 1 gives three
                ' tets of 1/6 each, for a total of 1/2.
                Return Volume + Volume1 + Volume2

            Case ShapeType.HEX8, ShapeType.MaxShape
                ' Tet 1685
                sixVol(1, 1) = 1
                ' The corner box is split into five tetrahedra: four corner tets and a central tet
                ' 1-6-3-8. For a unit cube, the four corner tets give 1/6 each and the central tet
                ' gives 1/3, a total of 1. Midside nodes of MaxShape are ignored, so edges count
                ' as straight.
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(6)
                sixVol(2, 3) = Y(6)
                sixVol(2, 4) = Z(6)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(8)
                sixVol(3, 3) = Y(8)
                sixVol(3, 4) = Z(8)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(5)
                sixVol(4, 3) = Y(5)
                sixVol(4, 4) = Z(5)
                Volume = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                ' Tet 1348
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(3)
                sixVol(2, 3) = Y(3)
                sixVol(2, 4) = Z(3)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(4)
                sixVol(3, 3) = Y(4)
                sixVol(3, 4) = Z(4)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(8)
                sixVol(4, 3) = Y(8)
                sixVol(4, 4) = Z(8)
                Volume1 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)


                ' Tet 6378
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(6)
                sixVol(1, 3) = Y(6)
                sixVol(1, 4) = Z(6)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(3)
                sixVol(2, 3) = Y(3)
                sixVol(2, 4) = Z(3)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(7)
                sixVol(3, 3) = Y(7)
                sixVol(3, 4) = Z(7)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(8)
                sixVol(4, 3) = Y(8)
                sixVol(4, 4) = Z(8)
                Volume2 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                ' Tet 1638
                sixVol(1, 1) = 1
                sixVol(1, 2) = X(1)
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 1) = 1
                sixVol(2, 2) = X(6)
                sixVol(2, 3) = Y(6)
                sixVol(2, 4) = Z(6)
                sixVol(3, 1) = 1
                sixVol(3, 2) = X(3)
                sixVol(3, 3) = Y(3)
                sixVol(3, 4) = Z(3)
                sixVol(4, 1) = 1
                sixVol(4, 2) = X(8)
                sixVol(4, 3) = Y(8)
                sixVol(4, 4) = Z(8)
                ' Area1 and Area2 are reused here to hold the last two tet volumes.
                Area1 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                ' Tet 1236
                sixVol(1, 2) = X(1)
                ' Column 1 still holds 1 from the blocks above, so only the coordinate columns are
                ' refilled.
                sixVol(1, 3) = Y(1)
                sixVol(1, 4) = Z(1)
                sixVol(2, 2) = X(2)
                sixVol(2, 3) = Y(2)
                sixVol(2, 4) = Z(2)
                sixVol(3, 2) = X(3)
                sixVol(3, 3) = Y(3)
                sixVol(3, 4) = Z(3)
                sixVol(4, 2) = X(6)
                sixVol(4, 3) = Y(6)
                sixVol(4, 4) = Z(6)
                Area2 = Abs(CommonUtilities.Determinant4x4(sixVol) / 6)

                Return Volume + Volume1 + Volume2 + Area1 + Area2
            Case Else
                Throw New System.Exception("E611034")
        End Select
    End Function
    Public Function AreaOfFace(ByVal faceId As Integer, ByVal isAxi As Boolean, Optional ByVal deformedX() As Double = Nothing, Optional ByVal deformedY() As Double = Nothing, Optional ByVal deformedZ() As Double = Nothing) As Double
        ' The area comes back through combinedEdgeArea. The call passes all-zero nodal pressures.
        Dim nodalPressures(EType) As Double
        Dim combinedEdgeArea As Double
        Dim crossSectionArea As Double
        Dim wettedPerimeter As Double
        Dim edgeThickness As Double
        ' Because of the ElseIf, a line element never gets an edge thickness, even though face 1
        ' of a line has a Line2 or Line3 face shape.
        If Shape = ShapeType.LINE2 Or Shape = ShapeType.LINE3 Then
            ' Cross-section and perimeter apply only to line elements. Edge thickness applies only
            ' to the edges of flat elements. Everything else passes zeros.
            crossSectionArea = Material.CalcArea1
            wettedPerimeter = Material.CalcPerimeter1
        ElseIf FaceShape(faceId) = FaceShapeType.Line2 Or FaceShape(faceId) = FaceShapeType.Line3 Then
            edgeThickness = ThicknessOfEdge(faceId, isAxi)
        End If
        ' The model's 2D flag and any deformed coordinates are passed straight through.
        ElementMatrices.RobinBoundaryGeneral(Me, faceId, nodalPressures, edgeThickness, crossSectionArea, wettedPerimeter, 0, 0, model.Is2D, combinedEdgeArea, deformedX, deformedY, deformedZ)
        Return combinedEdgeArea
    End Function
    Public Function ThicknessOfEdge(ByVal faceId As Integer, ByVal isAxi As Boolean) As Double
        ' Returns 0 for these analysis types regardless of face or axisymmetry.
        If model.AnalysisType = AnalysisTypeType.NavierStokes2D _
           Or model.AnalysisType = AnalysisTypeType.MagnetoStatic2D _
           Or model.AnalysisType = AnalysisTypeType.NonNewtonianVelocity _
           Or model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Then Return 0
        ' Only Line2 and Line3 faces, which are the edges of flat elements, get a thickness. Any
        ' other face returns 0 below.
        If FaceShape(faceId) = FaceShapeType.Line2 Or FaceShape(faceId) = FaceShapeType.Line3 Then
            If isAxi Then
                ' Axisymmetric edges use 2π times the mean radius, where the radius is the X
                ' coordinate. For example, edge nodes at X = 1 and X = 3 give 2 x 2π, about 12.57.
                ' Undeformed coordinates are used.
                Dim thickness As Double = 0
                For i As Integer = 1 To NumFaceNodes(faceId)
                    ' FaceAnyNode turns each face position into a local node, and GetX reads that
                    ' node's undeformed X. NumFaceNodes is evaluated again on each pass.
                    thickness += GetX(FaceAnyNode(i, faceId)) / NumFaceNodes(faceId)
                Next
                Return thickness * 2 * Math.PI
            Else
                ' Plane edges take their thickness from the material, which is looked up again on
                ' each call.
                Return Material.CalcThickNess
            End If
        End If
        Return 0
    End Function
#End Region

#Region "Results"
    Public Function Dofs() As IEnumerable(Of PointLoad.PointLoadType)
        ' Returns the nodal unknowns of this element for the model's analysis type. An analysis
        ' type that is not listed throws.
        Dim pointLoadTypeList As New List(Of PointLoad.PointLoadType)
        Select Case model.AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.Eigen2D, AnalysisTypeType.Modal2D
                ' Worked example: in Static2D, a LINE2 beam that is neither truss nor
                ' spring-damper gets DisplX, DisplY and RotZ, while a TRI3 gets only DisplX and
                ' DisplY.
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                ' VB's And and Or evaluate every operand, so Material() is called for every
                ' element here, whether it is a line or not.
                If IsLine() And Not Truss And Not Material.MechanicalType = MechanicalPropertiesType.SpringDamper Then pointLoadTypeList.Add(PointLoad.PointLoadType.RotZ)
            Case AnalysisTypeType.StaticAxi
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
            Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Modal3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplZ)
                ' In 3D, shells, and beams that are neither truss nor spring-damper, add three
                ' rotations.
                If IsFlat() Or (IsLine() And Not Truss And Not Material.MechanicalType = MechanicalPropertiesType.SpringDamper) Then
                    ' Each added type is one unknown per node, so a 3D shell node has six and a 3D
                    ' solid node three.
                    pointLoadTypeList.Add(PointLoad.PointLoadType.RotX) : pointLoadTypeList.Add(PointLoad.PointLoadType.RotY) : pointLoadTypeList.Add(PointLoad.PointLoadType.RotZ)
                End If
            Case AnalysisTypeType.DynResp2D
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
            Case AnalysisTypeType.BucklingBeam2D
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                ' BucklingBeam2D adds RotZ for every element, without checking the shape or the
                ' truss flag.
                pointLoadTypeList.Add(PointLoad.PointLoadType.RotZ)
            Case AnalysisTypeType.DynResp3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplZ)
            Case AnalysisTypeType.Buckling3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplZ)
                ' In 3D buckling, only flat elements get rotations; line elements keep
                ' translations only.
                If IsFlat() Then
                    pointLoadTypeList.Add(PointLoad.PointLoadType.RotX) : pointLoadTypeList.Add(PointLoad.PointLoadType.RotY) : pointLoadTypeList.Add(PointLoad.PointLoadType.RotZ)
                End If
            Case AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.AcousticModalResponse3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.Pressure)
            Case AnalysisTypeType.HelmholtzMembrane
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplZ)
            Case AnalysisTypeType.DynRespAxi
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.Temperature)
            Case AnalysisTypeType.PotentialFlow2D, AnalysisTypeType.PotentialFlow3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.VelocityPotential)
            Case AnalysisTypeType.NavierStokes2D, AnalysisTypeType.NavierStokesAxi
                pointLoadTypeList.Add(PointLoad.PointLoadType.VelX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.VelY)
                pointLoadTypeList.Add(PointLoad.PointLoadType.Pressure)
            Case AnalysisTypeType.NonNewtonianVelocity
                pointLoadTypeList.Add(PointLoad.PointLoadType.VelZ)
            Case AnalysisTypeType.DCCurrent3D, AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.ElectroStatic3D
                pointLoadTypeList.Add(PointLoad.PointLoadType.Voltage)
            Case AnalysisTypeType.MagnetoStatic2D
                pointLoadTypeList.Add(PointLoad.PointLoadType.MagneticPotential)
            Case AnalysisTypeType.MaxCode
                ' MaxCode gets three translations, the same list as DynResp3D.
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplX)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplY)
                pointLoadTypeList.Add(PointLoad.PointLoadType.DisplZ)
            Case Else
                ' New analysis types must be added here, or every call for them throws.
                Throw New System.Exception("E235253")
        End Select

        ' The list keeps the order in which types were added: translations first, then rotations.
        Return pointLoadTypeList
    End Function

    Public Sub DeformedCoordiantes(ByVal displacements As IGlobalVector, ByRef deformedX() As Double, ByRef deformedY() As Double, ByRef deformedZ() As Double)
        ' Returns fresh arrays taken from the undeformed coordinates, indexed 1 to EType. With no
        ' displacements, they are returned unchanged.
        deformedX = GetAllX()
        deformedY = GetAllY()
        deformedZ = GetAllZ()
        If displacements IsNot Nothing Then
            For i As Integer = 1 To EType
                ' Displacements are looked up by model node id through Links, so they are the
                ' shared global nodal values and not values held by this element.
                deformedX(i) += displacements.Value(Links(i), PointLoad.PointLoadType.DisplX)
                deformedY(i) += displacements.Value(Links(i), PointLoad.PointLoadType.DisplY)
                ' DisplZ is added even for 2D models.
                deformedZ(i) += displacements.Value(Links(i), PointLoad.PointLoadType.DisplZ)
            Next
        End If
    End Sub
#End Region

End Class
