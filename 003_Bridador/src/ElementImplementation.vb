''' <summary>
''' Holds one mesh element: its shape, its 1-based local node links, component, truss and clipping
''' flags, a per-element orientation and a shell offset, plus lazily built lists of faces adjacent
''' to each of its faces. Face queries are all driven by the current shape. FaceIDs gives the valid
''' face numbers, FaceShape and NumFaceNodes describe one face, and FaceAnyNode maps a face-local
''' node to an element-local node through the static face tables; that number can then be passed to
''' Link. Changes that affect drawing are reported through the invalidator given to the constructor:
''' orientation and geometry changes invalidate poses, and topology-error changes invalidate the
''' bad-element list.
''' </summary>
Friend Class ElementImplementation

    Public Clipped As Boolean
    Private ReadOnly _DisplayInvalidator As Bridador.IDisplayDataInvalidator
    Private _Shape As ShapeType = ShapeType.None
    ''' <summary>
    ''' Slots 1 to 20 hold the nodes for local nodes 1..20, matching the 1-based numbers in the face
    ''' tables; slot 0 exists but DeepCopy does not copy it.
    ''' </summary>
    Private ReadOnly _Links(20) As Integer
    Public ComponentId As Integer
    Private _TopologyError As Boolean?
    Public Truss As Boolean
    Private _Orientation As New Bridador.ElemOrientation
    Public ShellOffset As ValueWithUnit = New ValueWithUnit(QuantityType.First)


    ''' <summary>
    ''' MaxShape is handled as the 20-node solid: EType gives 20 for it and FaceAnyNode reads
    ''' FaceNodesHex20 for it. None is not in this list.
    ''' </summary>
    Public Shared ReadOnly AllShapes As ShapeType() = {  ShapeType.LINE2, ShapeType.LINE3, _
                                          ShapeType.TRI3, ShapeType.TRI6, _
                                          ShapeType.QUAD4, ShapeType.QUAD8, _
                                          ShapeType.TET4, _
                                          ShapeType.TET10, _
                                          ShapeType.PYR5, _
                                          ShapeType.PYR13, ShapeType.WEDGE6, _
                                          ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.MaxShape}


    'face nodes for each element type
    'each face is an array of nodes, with node number =1,2,3, ... , 0
    'rows are faces, columns are local nodes
    Private Shared ReadOnly FaceNodesLine2 As Integer(,) _
        = {{1, 2}, _
           {1, 0}, _
           {2, 0}}
    Private Shared ReadOnly FaceNodesLine3 As Integer(,) _
        = {{1, 2, 3}, _
           {1, 0, 0}, _
           {3, 0, 0}}

    ''' <summary>
    ''' Rows 1-3 are the edges and row 4 is an all-zero placeholder that FaceIDs never returns. Rows
    ''' 5 and 6 are the same surface with opposite node order, one row per side.
    ''' </summary>
    Private Shared ReadOnly FaceNodesTri3 As Integer(,) = _
        {{1, 2, 0}, _
         {2, 3, 0}, _
         {3, 1, 0}, _
         {0, 0, 0}, _
         {1, 2, 3}, _
         {3, 2, 1}}

    ''' <summary>
    ''' Edges run end, middle, end (face 1 is nodes 1, 2, 3 with ends 1 and 3), so local nodes go
    ''' round the perimeter. Row 6 reverses row 5 but keeps node 1 first.
    ''' </summary>
    Private Shared ReadOnly FaceNodesTri6 As Integer(,) = _
        {{1, 2, 3, 0, 0, 0}, _
         {3, 4, 5, 0, 0, 0}, _
         {5, 6, 1, 0, 0, 0}, _
         {0, 0, 0, 0, 0, 0}, _
         {1, 2, 3, 4, 5, 6}, _
         {1, 6, 5, 4, 3, 2}}

    ''' <summary>
    ''' The four edges fill rows 1-4, so unlike the triangle tables there is no placeholder row.
    ''' </summary>
    Private Shared ReadOnly FaceNodesQuad4 As Integer(,) = _
        {{1, 2, 0, 0}, _
         {2, 3, 0, 0}, _
         {3, 4, 0, 0}, _
         {4, 1, 0, 0}, _
         {1, 2, 3, 4}, _
         {4, 3, 2, 1}}

    Private Shared ReadOnly FaceNodesQuad8 As Integer(,) = _
        {{1, 2, 3, 0, 0, 0, 0, 0}, _
         {3, 4, 5, 0, 0, 0, 0, 0}, _
         {5, 6, 7, 0, 0, 0, 0, 0}, _
         {7, 8, 1, 0, 0, 0, 0, 0}, _
         {1, 2, 3, 4, 5, 6, 7, 8}, _
         {1, 8, 7, 6, 5, 4, 3, 2}}

    Private Shared ReadOnly FaceNodesTet4 As Integer(,) = _
        {{1, 3, 2}, _
         {1, 2, 4}, _
         {3, 4, 2}, _
         {1, 4, 3}}

    ''' <summary>
    ''' Each six-node face alternates corner and midside nodes, with corners numbered 1-4 and
    ''' midside nodes 5-10. The corners follow the same order as the matching FaceNodesTet4 row.
    ''' </summary>
    Private Shared ReadOnly FaceNodesTet10 As Integer(,) = _
        {{1, 7, 3, 6, 2, 5}, _
         {1, 5, 2, 9, 4, 8}, _
         {3, 10, 4, 9, 2, 6}, _
         {1, 8, 4, 10, 3, 7}}


    ''' <summary>
    ''' Rows 1-4 are triangles padded with one zero; row 5 is the four-node base, which sets the
    ''' column count.
    ''' </summary>
    Private Shared ReadOnly FaceNodesPyr5 As Integer(,) = _
        {{1, 2, 5, 0}, _
         {2, 3, 5, 0}, _
         {3, 4, 5, 0}, _
         {4, 1, 5, 0}, _
         {1, 4, 3, 2}}

    Private Shared ReadOnly FaceNodesPyr13 As Integer(,) = _
        {{1, 6, 2, 11, 5, 10, 0, 0}, _
         {2, 7, 3, 12, 5, 11, 0, 0}, _
         {3, 8, 4, 13, 5, 12, 0, 0}, _
         {4, 9, 1, 10, 5, 13, 0, 0}, _
         {1, 9, 4, 8, 3, 7, 2, 6}}

    ''' <summary>
    ''' Rows 1-2 are the triangular ends padded with one zero; rows 3-5 are the quadrilateral sides.
    ''' </summary>
    Private Shared ReadOnly FaceNodesWedge6 As Integer(,) = _
        {{1, 3, 2, 0}, _
         {4, 5, 6, 0}, _
         {1, 2, 5, 4}, _
         {2, 3, 6, 5}, _
         {3, 1, 4, 6}}

    Private Shared ReadOnly FaceNodesWedge15 As Integer(,) = _
        {{1, 9, 3, 8, 2, 7, 0, 0}, _
         {4, 13, 5, 14, 6, 15, 0, 0}, _
         {1, 7, 2, 11, 5, 13, 4, 10}, _
         {2, 8, 3, 12, 6, 14, 5, 11}, _
         {3, 9, 1, 10, 4, 15, 6, 12}}

    Private Shared ReadOnly FaceNodesHex8 As Integer(,) = _
        {{1, 4, 3, 2}, _
         {5, 6, 7, 8}, _
         {1, 2, 6, 5}, _
         {2, 3, 7, 6}, _
         {3, 4, 8, 7}, _
         {4, 1, 5, 8}}

    ''' <summary>
    ''' Read only for ShapeType.MaxShape.
    ''' </summary>
    Private Shared ReadOnly FaceNodesHex20 As Integer(,) = _
        {{1, 12, 4, 11, 3, 10, 2, 9}, _
         {5, 17, 6, 18, 7, 19, 8, 20}, _
         {1, 9, 2, 14, 6, 17, 5, 13}, _
         {2, 10, 3, 15, 7, 18, 6, 14}, _
         {3, 11, 4, 16, 8, 19, 7, 15}, _
         {4, 12, 1, 13, 5, 20, 8, 16}}


    ''' <summary>
    ''' The invalidator is kept for the element's lifetime. A new element starts with shape None and
    ''' all links zero.
    ''' </summary>
    Public Sub New(displayInvalidator As IDisplayDataInvalidator)
        _DisplayInvalidator = displayInvalidator
    End Sub


    Public Function DeepCopy(displayInvalidator As IDisplayDataInvalidator) As Bridador.ElementImplementation

        Dim newElem As New Bridador.ElementImplementation(displayInvalidator)
        newElem._Shape = _Shape
        ' Only local nodes 1..20 are copied; slot 0 stays zero in the copy.
        For N As Integer = 1 To 20
            newElem._Links(N) = _Links(N)
        Next

        newElem.ComponentId = ComponentId
        ' This goes through the TopologyError setter, so the new invalidator always gets
        ' InvalidateBadElemIds. The copy's stored value starts as Nothing, which either differs
        ' from a known source value or is itself Nothing.
        newElem.TopologyError = TopologyError
        newElem.Truss = Truss
        ' Orientation and offset are taken through their DeepCopy methods instead of assigning the
        ' source's instances.
        newElem._Orientation = _Orientation.DeepCopy
        newElem.ShellOffset = ShellOffset.DeepCopy
        newElem.Clipped = Clipped

        ' AdjacentFaces is not copied; the copy builds an empty list the first time it is read.
        Return newElem

    End Function

    Private _AdjacentFaces As AdjacentFaceLists
    Public ReadOnly Property AdjacentFaces() As AdjacentFaceLists
        Get
            ' Created on first access, so elements whose adjacency is never queried carry no list.
            If _AdjacentFaces Is Nothing Then
                _AdjacentFaces = New AdjacentFaceLists
            End If

            Return _AdjacentFaces
        End Get
    End Property


    ''' <summary>
    ''' Reads or writes the stored node for a 1-based local node; an index outside 0..20 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Link(ByVal LocalNode As Integer) As Integer
        Get
            Return _Links(LocalNode)
        End Get
        Set(value As Integer)
            _Links(LocalNode) = value
        End Set
    End Property

    Public ReadOnly Property LinksCopy As Integer()
        Get
            ' Returns a clone of all 21 slots, including slot 0, so callers can change the array
            ' without touching this element.
            Return DirectCast(_Links.Clone(), Integer())
        End Get
    End Property

    ''' <summary>
    ''' Integer used to record element type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EType As Integer
        Get
            Return ElementImplementation.EType(Shape)
        End Get
    End Property
    ''' <summary>
    ''' Returns the node count of the shape, so values repeat across shapes: LINE3 and TRI3 both
    ''' give 3, and QUAD8 and HEX8 both give 8. An unlisted shape falls out of the Select and yields
    ''' the Integer default 0.
    ''' </summary>
    Public Shared ReadOnly Property EType(ByVal Shape As ShapeType) As Integer
        Get
            Select Case Shape
                Case ShapeType.None : Return 0
                Case ShapeType.LINE2 : Return 2
                Case ShapeType.LINE3 : Return 3

                Case ShapeType.TRI3 : Return 3
                Case ShapeType.TRI6 : Return 6


                Case ShapeType.QUAD4 : Return 4
                Case ShapeType.QUAD8 : Return 8

                Case ShapeType.TET4 : Return 4
                Case ShapeType.TET10 : Return 10

                Case ShapeType.PYR5 : Return 5
                Case ShapeType.PYR13 : Return 13

                Case ShapeType.WEDGE6 : Return 6
                Case ShapeType.WEDGE15 : Return 15

                Case ShapeType.HEX8 : Return 8

                Case ShapeType.MaxShape : Return 20

            End Select
        End Get
    End Property

    ''' <summary>
    ''' With lengthsOnly set, only ShellOffset is converted and the orientation keeps its unit
    ''' system. UpdateUnitSystem below always updates both.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, Optional lengthsOnly As Boolean = False)
        ShellOffset.ChangeUnits(newSystem, convertValues)
        If Not lengthsOnly Then
            _Orientation.ChangeUnits(newSystem, convertValues)
        End If
    End Sub


    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ShellOffset.UpdateUnitSystem(system)
        _Orientation.UpdateUnitSystem(system)
    End Sub


    'Element Faces Logic
    Public Function NumFaceNodes(ByVal FaceID As Integer) As Integer
        ' The count comes from the face's shape, not the padded table width. A QUAD8 edge face is
        ' Line3, so it has 3 nodes even though its row has 8 columns. An unlisted face shape
        ' returns the Integer default 0.
        Select Case FaceShape(FaceID)
            Case FaceShapeType.Point : Return 1
            Case FaceShapeType.Line2 : Return 2
            Case FaceShapeType.Line3 : Return 3
            Case FaceShapeType.Tri3 : Return 3
            Case FaceShapeType.Tri6 : Return 6
            Case FaceShapeType.Quad4 : Return 4
            Case FaceShapeType.Quad8 : Return 8
        End Select
    End Function

    ''' <summary>
    ''' Maps a 1-based node of a 1-based face to the element's local node. Example: for QUAD8, face
    ''' 2, node 3 reads FaceNodesQuad8(1, 2) = 5. Positions past NumFaceNodes return the zero
    ''' padding, indexes past the table throw IndexOutOfRangeException, and shape None returns 0.
    ''' </summary>
    Public Function FaceAnyNode(ByVal faceNode As Integer, ByVal faceID As Integer) As Integer
        Select Case _Shape
            Case ShapeType.LINE2 : Return FaceNodesLine2(faceID - 1, faceNode - 1)
            Case ShapeType.LINE3 : Return FaceNodesLine3(faceID - 1, faceNode - 1)

            Case ShapeType.TRI3 : Return FaceNodesTri3(faceID - 1, faceNode - 1)
            Case ShapeType.TRI6 : Return FaceNodesTri6(faceID - 1, faceNode - 1)


            Case ShapeType.QUAD4 : Return FaceNodesQuad4(faceID - 1, faceNode - 1)
            Case ShapeType.QUAD8 : Return FaceNodesQuad8(faceID - 1, faceNode - 1)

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

    ''' <summary>
    ''' Face numbers match the rows of the face tables. Tet and hex shapes return their face type
    ''' for any FaceID with no range check. The other shapes fall through to the exception when
    ''' FaceID is outside their cases, and shape None always throws.
    ''' </summary>
    Public Function FaceShape(ByVal FaceID As Integer) As FaceShapeType
        Select Case _Shape

            Case ShapeType.LINE2
                If FaceID = 1 Then Return FaceShapeType.Line2
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point

            Case ShapeType.LINE3
                If FaceID = 1 Then Return FaceShapeType.Line3
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point

            Case ShapeType.TRI3
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Then Return FaceShapeType.Line2
                ' Face 4 is the empty placeholder row of the triangle tables; FaceIDs does not
                ' return it.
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

            Case ShapeType.TET4
                Return FaceShapeType.Tri3
            Case ShapeType.TET10
                Return FaceShapeType.Tri6


            Case ShapeType.PYR5
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri3
                If FaceID = 5 Then Return FaceShapeType.Quad4

            Case ShapeType.PYR13
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri6
                If FaceID = 5 Then Return FaceShapeType.Quad8

            Case ShapeType.WEDGE6
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri3
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad4

            Case ShapeType.WEDGE15
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri6
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad8

            Case ShapeType.HEX8
                Return FaceShapeType.Quad4
            Case ShapeType.MaxShape
                Return FaceShapeType.Quad8

        End Select

        ' Reached for shape None, for an unlisted shape, or for a FaceID with no matching case.
        Throw New Exception("E487251")
    End Function

    Public Function FaceIDs() As Integer()
        Return ElementImplementation.FaceIDs(_Shape)
    End Function

    ''' <summary>
    ''' Triangles skip 4 because that row of their tables is empty. None gives an empty array, so
    ''' loops over its faces do nothing, while any unlisted shape throws.
    ''' </summary>
    Public Shared Function FaceIDs(ByVal shape As ShapeType) As Integer()
        Select Case shape
            Case ShapeType.None : Return {}

            Case ShapeType.LINE2,
                 ShapeType.LINE3
                Return {1, 2, 3}

            Case ShapeType.TRI3,
                 ShapeType.TRI6
                Return {1, 2, 3, 5, 6}

            Case ShapeType.QUAD4,
                 ShapeType.QUAD8
                Return {1, 2, 3, 4, 5, 6}

            Case ShapeType.TET4,
                 ShapeType.TET10
                Return {1, 2, 3, 4}

            Case ShapeType.PYR5,
                 ShapeType.PYR13,
                 ShapeType.WEDGE6,
                 ShapeType.WEDGE15
                Return {1, 2, 3, 4, 5}

            Case ShapeType.HEX8,
                 ShapeType.MaxShape
                Return {1, 2, 3, 4, 5, 6}

            Case Else
                Throw New Exception("E913134")
        End Select

    End Function


    Public Property Shape As ShapeType
        Get
            Return _Shape
        End Get
        Set(value As ShapeType)
            _Shape = value
        End Set
    End Property

    Public ReadOnly Property PerElementOrientation() As Bridador.ElemOrientation
        Get
            Return _Orientation
        End Get
    End Property

    ''' <summary>
    ''' Poses are invalidated only after the orientation is updated, so a redraw sees the new
    ''' values.
    ''' </summary>
    Public Sub SetPerElementOrientation(way As OrientationType, u As VectorDouble, v As VectorDouble, Optional angleWithUnit As ValueWithUnit = Nothing)
        _Orientation.SetOrientation(way, u, v, angleWithUnit)
        _DisplayInvalidator.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' Setting True resets TopologyError to Nothing, which the setter always reports through
    ''' InvalidateBadElemIds, then invalidates poses. Setting False does nothing.
    ''' </summary>
    Public WriteOnly Property GeometryChanged As Boolean
        Set(value As Boolean)
            If value Then
                Me.TopologyError = Nothing
                _DisplayInvalidator.InvalidatePoses()
            End If
        End Set
    End Property


    Public Property TopologyError As Boolean?
        Get
            Return _TopologyError
        End Get
        Set(value As Boolean?)
            ' Equals treats an unknown stored value as different from True or False, and the
            ' HasValue check is what makes setting Nothing always invalidate the bad-element display.
            If Not value.Equals(_TopologyError) OrElse Not value.HasValue Then _DisplayInvalidator.InvalidateBadElemIds()
            _TopologyError = value
        End Set
    End Property


    ''' <summary>
    ''' Stores the faces adjacent to each of up to six faces in one flat array made of rows of
    ''' MaxFaces entries. Row 0 holds one counter per face, with the count kept in ElemID; row k
    ''' holds the k-th adjacent face of every face.
    ''' </summary>
    Public Class AdjacentFaceLists

        Private Const MaxFaces As Integer = 6
        ''' <summary>
        ''' This is a field rather than a constant because Add doubles it when a face outgrows the
        ''' rows.
        ''' </summary>
        Private MaxAdjacentFaces As Integer = 5
        Private AdjacentFaces(0 To MaxFaces * (MaxAdjacentFaces + 1) - 1) As AFace

        Default Public Property Item(ByVal myFace As Integer, ByVal adjacentIndex As Integer) As AFace
            Get
                ' The index is adjacentIndex * 6 + myFace - 1. adjacentIndex 0 returns the counter
                ' entry, and entries 1..Count(myFace) are the adjacent faces.
                Return AdjacentFaces(adjacentIndex * MaxFaces + myFace - 1)
            End Get
            Set(value As AFace)
                AdjacentFaces(adjacentIndex * MaxFaces + myFace - 1) = value
            End Set
        End Property

        Public Sub Add(ByVal myFace As Integer, ByVal adjacentFace As AFace)
            ' N is the new count for this face, read from its counter in row 0; it is 0 before the
            ' first Add.
            Dim N As Integer = AdjacentFaces(myFace - 1).ElemID + 1

            AdjacentFaces(myFace - 1) = New AFace(N, 1)

            If N > MaxAdjacentFaces Then
                Dim newMaxA = MaxAdjacentFaces * 2
                ' Growing only adds rows, and the row width stays MaxFaces, so ReDim Preserve
                ' keeps every existing entry at the same index. Example: the sixth face added to
                ' face 3 gives N = 6 > 5, so the limit becomes 10, the array grows to 6 * 11 = 66
                ' entries, and the entry goes to 6 * 6 + 2 = 38.
                ReDim Preserve AdjacentFaces(0 To MaxFaces * (newMaxA + 1) - 1)
                MaxAdjacentFaces = newMaxA
            End If

            AdjacentFaces(N * MaxFaces + myFace - 1) = adjacentFace

        End Sub

        ''' <summary>
        ''' Reads the row-0 counter; it is 0 before any Add and after Clear.
        ''' </summary>
        Public Function Count(ByVal myFace As Integer) As Integer
            Return AdjacentFaces(myFace - 1).ElemID
        End Function

        Public Sub Clear()
            ' Zeroes every counter and entry but keeps any grown size and the current
            ' MaxAdjacentFaces.
            Array.Clear(AdjacentFaces, 0, AdjacentFaces.Length)
        End Sub

    End Class


End Class
