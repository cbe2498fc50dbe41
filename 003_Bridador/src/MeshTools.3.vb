' Splits each chosen mesh element into smaller elements by adding nodes between pairs of its
' nodes, and returns the nodes that the new elements use. RefineX2Simple makes two passes over a
' sorted list of element ids that has no duplicates. The first pass calls AddBetween for every
' node pair a shape needs and records the results in one NodePair dictionary shared by all
' candidates. The second pass appends copies of each parent with AddDuplicateElement and rewires
' every copy's node slots through SetLinks, which reads that same dictionary; it then moves face
' membership in named selections over to the children. The parents are deleted only after both
' passes, highest id first, and progress is reported in two halves, one per pass.
Imports Bridador.Graphics
Imports SlimDX
Imports System.Runtime.InteropServices.Marshal

Partial Class MeshTools
    ''' <summary>
    ''' OrigElems lists the element ids to split; an id listed twice is split once, because the ids
    ''' are folded into a sorted key list first. The result holds each distinct node id referenced
    ''' by any element appended during the call. That includes the parents' own corner nodes that
    ''' the children reuse, not only freshly added nodes. When the call returns, the parents are
    ''' gone from the model and the children remain. The silent flag only decides whether
    ''' WarnTrussyElements is called; the refinement itself does not depend on it.
    ''' </summary>
    Public Shared Function RefineX2Simple(ByVal model As ModelData, ByVal OrigElems As IList(Of Integer), ByVal bgw As SlowThreadBgw, Optional ByVal silent As Boolean = False) As IEnumerable(Of Integer)
        ' AddDuplicateElement appends, so every element numbered from here up to NumElements at
        ' the end of the second pass is a child made by this call, and the final node sweep relies
        ' on that range. Example: a model with 100 elements gives 101, and splitting one QUAD4
        ' leaves children 101 to 104.
        Dim firstNewE As Integer = model.NumElements + 1

        ' Holds the node returned by the first AddBetween of a linked group, so that the calls
        ' after it in the group are bound to that node instead of making their own. It is
        ' reassigned before each group and carries nothing between elements. The newNodes
        ' dictionary below is filled completely in the first pass and only read by SetLinks in the
        ' second.
        Dim newNode As Integer
        'major nodes are the original nodes and new nodes on the edges of existing ones 
        'minor nodes are the nodes placed in the middle of an element and don't need to be tracked
        Dim newNodes As New Dictionary(Of NodePair, Integer)

        ' The keys are the ids to split and the value 0 is only a placeholder. Assigning through
        ' the indexer instead of calling Add means a repeated id just overwrites its own entry, so
        ' no parent gets two sets of children. The SortedList hands the ids back in ascending
        ' order to both passes. An empty OrigElems leaves the list empty: both passes do nothing,
        ' nothing is deleted and the call returns an empty key set.
        Dim refineCandidates As New SortedList(Of Integer, Integer)
        For Each item In OrigElems
            refineCandidates(item) = 0
        Next

        ' The warning runs before any node or element is added, so it sees the model exactly as it
        ' was passed in.
        If Not silent Then
            WarnTrussyElements(model, refineCandidates)
        End If

        ' First pass: create every in-between node for all candidates before any element is split.
        ' SetLinks in the second pass looks nodes up by pair for several children of one parent.
        ' Because one dictionary serves every candidate, a pair that neighbouring parents share
        ' can resolve to a single node, so the dictionary must be complete before any lookup.
        For i = 1 To refineCandidates.Keys.Count
            ' The counter runs from 1 to Count so that the progress fraction reaches its end
            ' exactly on the last element, while Keys is zero-based; hence the minus one.
            Dim elem As Integer = refineCandidates.Keys(i - 1)
            ' The first pass fills the first half of the progress range: with four candidates it
            ' reports 0.125, 0.25, 0.375 and 0.5.
            bgw.ReportProgress(0.5 * i / refineCandidates.Count)

            ' Each Case lists the local node pairs whose in-between nodes that shape's children
            ' will need. A plain call stands alone. A call that also receives newNode binds its
            ' pair to the node the call before it returned, which is done wherever two or more
            ' pairs meet at one point. A shape not named here gets no pairs in this pass.
            Select Case model.Element(elem).Shape
                ' A two-node line needs one node between its ends; in the second pass that node
                ' becomes the shared end of the two halves.
                Case ShapeType.LINE2
                    AddBetween(model, elem, 1, 2, newNodes)
                ' The three-node line is walked as 1, 2, 3 in order with node 2 in the middle.
                ' Each half gets its own in-between node, so both children in the second pass are
                ' again three-node lines with a middle slot.
                Case ShapeType.LINE3
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                ' One node per edge is enough here. The middle child in the second pass is made
                ' only of the three edge nodes, so nothing is needed inside the triangle.
                Case ShapeType.TRI3
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 1, newNodes)
                ' The second pass shows the corners at 1, 3 and 5 and the midside nodes at 2, 4
                ' and 6. The six perimeter pairs therefore split each half-edge, which gives every
                ' child edge on the boundary its own midside node.
                Case ShapeType.TRI6
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 4, 5, newNodes)
                    AddBetween(model, elem, 5, 6, newNodes)
                    AddBetween(model, elem, 6, 1, newNodes)
                    ' These three pairs join the midside nodes 6-2, 2-4 and 4-6 across the inside
                    ' of the triangle. They are the edges of the middle child, which needs a
                    ' midside node on each of them.
                    AddBetween(model, elem, 6, 2, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes)
                    AddBetween(model, elem, 4, 6, newNodes)
                ' The four edges, then one node where the diagonals cross.
                Case ShapeType.QUAD4
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 4, 1, newNodes)

                    ' The diagonals 1-3 and 2-4 meet at a single point, so the node made for 1-3
                    ' is handed to the 2-4 call. The second pass reads the centre as (1,3) for the
                    ' child at corner 1 and as (2,4) for the child at corner 2. Both lookups must
                    ' land on one node for the four quarters to share their inner corner.
                    newNode = AddBetween(model, elem, 1, 3, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)
                ' The eight nodes run around the boundary with corners at 1, 3, 5 and 7 and
                ' midside nodes at 2, 4, 6 and 8. The first eight calls split each half-edge.
                Case ShapeType.QUAD8
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 4, 5, newNodes)
                    AddBetween(model, elem, 5, 6, newNodes)
                    AddBetween(model, elem, 6, 7, newNodes)
                    AddBetween(model, elem, 7, 8, newNodes)
                    AddBetween(model, elem, 8, 1, newNodes)

                    ' Each following pair of calls names two segments whose midpoints coincide.
                    ' Put nodes 1 to 8 of a unit square at (0,0), (0.5,0), (1,0), (1,0.5), (1,1),
                    ' (0.5,1), (0,1), (0,0.5). Then segments 1-5 and 3-7 share the centre
                    ' (0.5,0.5), and 1-6 with 2-7 share (0.25,0.5). The other three groups give
                    ' (0.5,0.25), (0.75,0.5) and (0.5,0.75): the points halfway from each midside
                    ' node to the centre.
                    newNode = AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 3, 7, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 6, newNodes)
                    AddBetween(model, elem, 2, 7, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 4, newNodes)
                    AddBetween(model, elem, 3, 8, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 6, newNodes)
                    AddBetween(model, elem, 5, 2, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 8, newNodes)
                    AddBetween(model, elem, 7, 4, newNodes, newNode)
                ' The six edges of the tetrahedron: three around face 1-2-3, then one from each of
                ' those corners to node 4. Every child in the second pass is spanned by corners
                ' and edge nodes only, so no interior node is made.
                Case ShapeType.TET4
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 1, newNodes)

                    AddBetween(model, elem, 1, 4, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                ' In the second pass the corner child at node 1 is built on parent nodes 1, 5, 7
                ' and 8, and the pairs among those nodes are its edges. So node 5 lies on edge
                ' 1-2, 7 on 3-1 and 8 on 1-4; by the same reading 6 is on 2-3, 9 on 2-4 and 10 on
                ' 3-4. The calls come in groups of six, one group per corner child, each listing
                ' that small tetrahedron's edges.
                Case ShapeType.TET10
                    AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 5, 7, newNodes)
                    AddBetween(model, elem, 7, 1, newNodes)
                    AddBetween(model, elem, 1, 8, newNodes)
                    AddBetween(model, elem, 5, 8, newNodes)
                    AddBetween(model, elem, 7, 8, newNodes)

                    AddBetween(model, elem, 2, 6, newNodes)
                    AddBetween(model, elem, 6, 5, newNodes)
                    AddBetween(model, elem, 5, 2, newNodes)
                    AddBetween(model, elem, 2, 9, newNodes)
                    AddBetween(model, elem, 6, 9, newNodes)
                    AddBetween(model, elem, 5, 9, newNodes)

                    AddBetween(model, elem, 3, 7, newNodes)
                    AddBetween(model, elem, 7, 6, newNodes)
                    AddBetween(model, elem, 6, 3, newNodes)
                    AddBetween(model, elem, 3, 10, newNodes)
                    AddBetween(model, elem, 7, 10, newNodes)
                    AddBetween(model, elem, 6, 10, newNodes)

                    AddBetween(model, elem, 8, 9, newNodes)
                    AddBetween(model, elem, 9, 10, newNodes)
                    AddBetween(model, elem, 10, 8, newNodes)
                    AddBetween(model, elem, 8, 4, newNodes)
                    AddBetween(model, elem, 9, 4, newNodes)
                    AddBetween(model, elem, 10, 4, newNodes)

                    ' This is the one pair that is not on a parent face. Midside nodes 5 and 10
                    ' lie on the opposite edges 1-2 and 3-4. All four middle children in the
                    ' second pass contain both of them, so the inner octahedron is cut along this
                    ' segment, and the segment needs its own midside node.
                    AddBetween(model, elem, 5, 10, newNodes)
                ' The four base edges, the four edges up to apex 5, then the shared base centre.
                ' The lateral faces are triangles, so they need no centre node.
                Case ShapeType.PYR5
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 4, 1, newNodes)

                    AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 2, 5, newNodes)
                    AddBetween(model, elem, 3, 5, newNodes)
                    AddBetween(model, elem, 4, 5, newNodes)

                    ' The base diagonals are bound to one node. The second pass reads it as (1,3)
                    ' for the child at base corner 1, and as (2,4) for the apex of the inverted
                    ' pyramid and for all four tetrahedra.
                    newNode = AddBetween(model, elem, 1, 3, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)
                ' The second pass shows the base midside nodes as 6 on 1-2, 7 on 2-3, 8 on 3-4 and
                ' 9 on 4-1. Nodes 10 to 13 lie on the edges from corners 1 to 4 up to apex 5. Each
                ' group below lists the pairs that one child will read.
                Case ShapeType.PYR13
                    'Corners
                    AddBetween(model, elem, 1, 6, newNodes)
                    ' Pairs bound in twos are the quarter points of the square base. Put 1 to 4 at
                    ' (0,0), (1,0), (1,1), (0,1) with 6 to 9 at the edge midpoints. Then segments
                    ' 1-7 and 2-9 both have midpoint (0.5,0.25), and 4-6 with 1-8 both have
                    ' (0.25,0.5); the groups bound later give (0.75,0.5) and (0.5,0.75). Each
                    ' point lies on two segments, which is why each is registered as a bound pair.
                    newNode = AddBetween(model, elem, 1, 7, newNodes)
                    AddBetween(model, elem, 2, 9, newNodes, newNode)

                    newNode = AddBetween(model, elem, 4, 6, newNodes)
                    AddBetween(model, elem, 1, 8, newNodes, newNode)

                    ' The other pairs in this group are the ones the corner child at node 1 reads
                    ' in the second pass, for instance 6-10 for its slot 11 and 9-10 for its slot
                    ' 13.
                    AddBetween(model, elem, 1, 9, newNodes)
                    AddBetween(model, elem, 1, 10, newNodes)
                    AddBetween(model, elem, 6, 10, newNodes)

                    AddBetween(model, elem, 1, 12, newNodes)
                    AddBetween(model, elem, 9, 10, newNodes)

                    AddBetween(model, elem, 2, 7, newNodes)
                    newNode = AddBetween(model, elem, 2, 8, newNodes)
                    AddBetween(model, elem, 3, 6, newNodes, newNode)

                    newNode = AddBetween(model, elem, 1, 7, newNodes)
                    AddBetween(model, elem, 2, 9, newNodes, newNode)

                    AddBetween(model, elem, 2, 6, newNodes)
                    AddBetween(model, elem, 2, 11, newNodes)
                    AddBetween(model, elem, 7, 11, newNodes)

                    AddBetween(model, elem, 2, 13, newNodes)
                    AddBetween(model, elem, 6, 11, newNodes)

                    AddBetween(model, elem, 3, 8, newNodes)
                    newNode = AddBetween(model, elem, 3, 9, newNodes)
                    AddBetween(model, elem, 4, 7, newNodes, newNode)

                    newNode = AddBetween(model, elem, 2, 8, newNodes)
                    AddBetween(model, elem, 3, 6, newNodes, newNode)

                    AddBetween(model, elem, 3, 7, newNodes)
                    AddBetween(model, elem, 3, 12, newNodes)
                    AddBetween(model, elem, 8, 12, newNodes)

                    AddBetween(model, elem, 3, 10, newNodes)
                    AddBetween(model, elem, 7, 12, newNodes)

                    AddBetween(model, elem, 4, 9, newNodes)
                    newNode = AddBetween(model, elem, 4, 6, newNodes)
                    AddBetween(model, elem, 1, 8, newNodes, newNode)

                    newNode = AddBetween(model, elem, 3, 9, newNodes)
                    AddBetween(model, elem, 4, 7, newNodes, newNode)

                    AddBetween(model, elem, 4, 8, newNodes)
                    AddBetween(model, elem, 4, 13, newNodes)
                    AddBetween(model, elem, 9, 13, newNodes)

                    AddBetween(model, elem, 4, 11, newNodes)
                    AddBetween(model, elem, 8, 13, newNodes)

                    ' The ring 10-11-12-13 at mid height and the four segments from it up to apex
                    ' 5 supply the midside nodes of the top pyramid child. The second pass reads
                    ' them as that child's slots 6 to 13.
                    AddBetween(model, elem, 10, 11, newNodes)
                    AddBetween(model, elem, 11, 12, newNodes)
                    AddBetween(model, elem, 12, 13, newNodes)
                    AddBetween(model, elem, 13, 10, newNodes)

                    AddBetween(model, elem, 10, 5, newNodes)
                    AddBetween(model, elem, 11, 5, newNodes)
                    AddBetween(model, elem, 12, 5, newNodes)
                    AddBetween(model, elem, 13, 5, newNodes)

                    'Sides
                    newNode = AddBetween(model, elem, 1, 3, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)
                ' The three edges of triangle 1-2-3, the three of triangle 4-5-6 and the vertical
                ' edges 1-4, 2-5 and 3-6, then one centre for each quadrilateral side.
                Case ShapeType.WEDGE6
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 1, newNodes)

                    AddBetween(model, elem, 4, 5, newNodes)
                    AddBetween(model, elem, 5, 6, newNodes)
                    AddBetween(model, elem, 6, 4, newNodes)

                    AddBetween(model, elem, 1, 4, newNodes)
                    AddBetween(model, elem, 2, 5, newNodes)
                    AddBetween(model, elem, 3, 6, newNodes)

                    ' The diagonals of each quadrilateral side cross at one point, so the two
                    ' diagonal pairs of a side are bound together: 1-5 with 2-4 for side 1-2-5-4,
                    ' 2-6 with 3-5 for side 2-3-6-5, and 3-4 with 1-6 for side 3-1-4-6. The
                    ' triangular ends get no centre.
                    newNode = AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 6, newNodes)
                    AddBetween(model, elem, 3, 5, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 1, 6, newNodes, newNode)
                ' The second pass reads 7, 8 and 9 as the midside nodes of 1-2, 2-3 and 3-1, and
                ' 13, 14 and 15 as those of 4-5, 5-6 and 6-4. It reads 10, 11 and 12 as those of
                ' the vertical edges 1-4, 2-5 and 3-6. The first twelve calls split each of these
                ' half-edges.
                Case ShapeType.WEDGE15
                    'Corners
                    AddBetween(model, elem, 1, 7, newNodes)
                    AddBetween(model, elem, 7, 2, newNodes)

                    AddBetween(model, elem, 2, 8, newNodes)
                    AddBetween(model, elem, 8, 3, newNodes)

                    AddBetween(model, elem, 3, 9, newNodes)
                    AddBetween(model, elem, 9, 1, newNodes)

                    AddBetween(model, elem, 4, 13, newNodes)
                    AddBetween(model, elem, 13, 5, newNodes)

                    AddBetween(model, elem, 5, 14, newNodes)
                    AddBetween(model, elem, 14, 6, newNodes)

                    AddBetween(model, elem, 6, 15, newNodes)
                    AddBetween(model, elem, 15, 4, newNodes)

                    AddBetween(model, elem, 1, 10, newNodes)
                    AddBetween(model, elem, 10, 4, newNodes)

                    AddBetween(model, elem, 2, 11, newNodes)
                    AddBetween(model, elem, 11, 5, newNodes)

                    AddBetween(model, elem, 3, 12, newNodes)
                    AddBetween(model, elem, 12, 6, newNodes)

                    'Sides
                    newNode = AddBetween(model, elem, 7, 3, newNodes)
                    AddBetween(model, elem, 8, 9, newNodes, newNode)
                    newNode = AddBetween(model, elem, 8, 1, newNodes)
                    AddBetween(model, elem, 7, 9, newNodes, newNode)
                    newNode = AddBetween(model, elem, 9, 2, newNodes)
                    AddBetween(model, elem, 7, 8, newNodes, newNode)

                    ' The same three bound pairs for the top triangle 4-5-6 with midside nodes 13,
                    ' 14 and 15. The three before them did this for the bottom triangle: with 1,
                    ' 2, 3 at (0,0), (1,0), (0,1), segments 7-3 and 8-9 both have midpoint
                    ' (0.25,0.5), 8-1 and 7-9 both (0.25,0.25), and 9-2 and 7-8 both (0.5,0.25).
                    newNode = AddBetween(model, elem, 13, 6, newNodes)
                    AddBetween(model, elem, 14, 15, newNodes, newNode)
                    newNode = AddBetween(model, elem, 14, 4, newNodes)
                    AddBetween(model, elem, 13, 15, newNodes, newNode)
                    newNode = AddBetween(model, elem, 15, 5, newNodes)
                    AddBetween(model, elem, 13, 14, newNodes, newNode)

                    ' Side 1-2-5-4 gets its centre (1-5 with 2-4) and four quarter points. With 1,
                    ' 2, 5, 4 at (0,0), (1,0), (1,1), (0,1), the bound pairs meet as follows: 1-11
                    ' with 2-10 at (0.5,0.25), 1-13 with 4-7 at (0.25,0.5), 4-11 with 5-10 at
                    ' (0.5,0.75), and 5-7 with 2-13 at (0.75,0.5).
                    newNode = AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 11, newNodes)
                    AddBetween(model, elem, 2, 10, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 13, newNodes)
                    AddBetween(model, elem, 4, 7, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 11, newNodes)
                    AddBetween(model, elem, 5, 10, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 7, newNodes)
                    AddBetween(model, elem, 2, 13, newNodes, newNode)

                    ' The same five points for side 2-3-6-5; the group after it does side 3-1-4-6
                    ' in the same order.
                    newNode = AddBetween(model, elem, 2, 6, newNodes)
                    AddBetween(model, elem, 3, 5, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 12, newNodes)
                    AddBetween(model, elem, 3, 11, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 14, newNodes)
                    AddBetween(model, elem, 5, 8, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 12, newNodes)
                    AddBetween(model, elem, 6, 11, newNodes, newNode)
                    newNode = AddBetween(model, elem, 6, 8, newNodes)
                    AddBetween(model, elem, 3, 14, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 1, 6, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 10, newNodes)
                    AddBetween(model, elem, 1, 12, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 15, newNodes)
                    AddBetween(model, elem, 6, 9, newNodes, newNode)
                    newNode = AddBetween(model, elem, 6, 10, newNodes)
                    AddBetween(model, elem, 4, 12, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 9, newNodes)
                    AddBetween(model, elem, 1, 15, newNodes, newNode)
                    ' The last three groups each bind a bottom corner and the opposite top midside
                    ' node to a top corner and the opposite bottom midside node, as in 1-14 with
                    ' 4-8. These segments cross inside the wedge at mid height and give three
                    ' interior nodes.
                    newNode = AddBetween(model, elem, 1, 14, newNodes)
                    AddBetween(model, elem, 4, 8, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 15, newNodes)
                    AddBetween(model, elem, 5, 9, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 13, newNodes)
                    AddBetween(model, elem, 6, 7, newNodes, newNode)
                ' The twelve edges (bottom ring, top ring, verticals), then the six face centres
                ' and the body centre.
                Case ShapeType.HEX8
                    AddBetween(model, elem, 1, 2, newNodes)
                    AddBetween(model, elem, 2, 3, newNodes)
                    AddBetween(model, elem, 3, 4, newNodes)
                    AddBetween(model, elem, 4, 1, newNodes)
                    AddBetween(model, elem, 5, 6, newNodes)
                    AddBetween(model, elem, 6, 7, newNodes)
                    AddBetween(model, elem, 7, 8, newNodes)
                    AddBetween(model, elem, 8, 5, newNodes)
                    AddBetween(model, elem, 1, 5, newNodes)
                    AddBetween(model, elem, 2, 6, newNodes)
                    AddBetween(model, elem, 3, 7, newNodes)
                    AddBetween(model, elem, 4, 8, newNodes)

                    ' Each face gets one node bound to both of its diagonals. Around the sides
                    ' these are 1-6 with 2-5, 2-7 with 3-6, 3-8 with 4-7 and 4-5 with 1-8. The
                    ' bottom uses 1-3 with 2-4 and the top uses 5-7 with 6-8.
                    newNode = AddBetween(model, elem, 1, 6, newNodes)
                    AddBetween(model, elem, 2, 5, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 7, newNodes)
                    AddBetween(model, elem, 3, 6, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 8, newNodes)
                    AddBetween(model, elem, 4, 7, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 5, newNodes)
                    AddBetween(model, elem, 1, 8, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 3, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)

                    newNode = AddBetween(model, elem, 5, 7, newNodes)
                    AddBetween(model, elem, 6, 8, newNodes, newNode)
                    ' The four body diagonals 1-7, 2-8, 3-5 and 4-6 all pass through the centre,
                    ' so the three later calls reuse the node from 1-7. In the second pass every
                    ' corner child reaches the centre through its own diagonal: the child at
                    ' corner 3 uses (3,5) and the one at corner 6 uses (6,4).
                    newNode = AddBetween(model, elem, 1, 7, newNodes)
                    AddBetween(model, elem, 2, 8, newNodes, newNode)
                    AddBetween(model, elem, 3, 5, newNodes, newNode)
                    AddBetween(model, elem, 4, 6, newNodes, newNode)
                ' This shape has twenty node slots. The first pass treats 1 to 8 as corners and 9
                ' to 12 as the midside nodes of bottom edges 1-2, 2-3, 3-4 and 4-1. It treats 17
                ' to 20 as those of top edges 5-6, 6-7, 7-8 and 8-5, and 13 to 16 as those of the
                ' verticals 1-5 to 4-8. Every half-edge is split first.
                Case ShapeType.MaxShape
                    AddBetween(model, elem, 1, 9, newNodes)
                    AddBetween(model, elem, 9, 2, newNodes)

                    AddBetween(model, elem, 2, 10, newNodes)
                    AddBetween(model, elem, 10, 3, newNodes)

                    AddBetween(model, elem, 3, 11, newNodes)
                    AddBetween(model, elem, 11, 4, newNodes)

                    AddBetween(model, elem, 4, 12, newNodes)
                    AddBetween(model, elem, 12, 1, newNodes)

                    AddBetween(model, elem, 5, 17, newNodes)
                    AddBetween(model, elem, 17, 6, newNodes)

                    AddBetween(model, elem, 6, 18, newNodes)
                    AddBetween(model, elem, 18, 7, newNodes)

                    AddBetween(model, elem, 7, 19, newNodes)
                    AddBetween(model, elem, 19, 8, newNodes)

                    AddBetween(model, elem, 8, 20, newNodes)
                    AddBetween(model, elem, 20, 5, newNodes)

                    AddBetween(model, elem, 1, 13, newNodes)
                    AddBetween(model, elem, 13, 5, newNodes)

                    AddBetween(model, elem, 2, 14, newNodes)
                    AddBetween(model, elem, 14, 6, newNodes)

                    AddBetween(model, elem, 3, 15, newNodes)
                    AddBetween(model, elem, 15, 7, newNodes)

                    AddBetween(model, elem, 4, 16, newNodes)
                    AddBetween(model, elem, 16, 8, newNodes)

                    ' Next come the face centres and quarter points, each bound to crossing
                    ' segments as for the eight-node quadrilateral: the bottom face first, then
                    ' the top, then the four sides in turn. For the bottom, with 1 to 4 on a unit
                    ' square, 1-10 and 2-12 both have midpoint (0.5,0.25).
                    newNode = AddBetween(model, elem, 1, 3, newNodes)
                    AddBetween(model, elem, 2, 4, newNodes, newNode)

                    newNode = AddBetween(model, elem, 1, 10, newNodes)
                    AddBetween(model, elem, 2, 12, newNodes, newNode)

                    newNode = AddBetween(model, elem, 2, 11, newNodes)
                    AddBetween(model, elem, 3, 9, newNodes, newNode)

                    newNode = AddBetween(model, elem, 3, 12, newNodes)
                    AddBetween(model, elem, 4, 10, newNodes, newNode)

                    newNode = AddBetween(model, elem, 4, 9, newNodes)
                    AddBetween(model, elem, 1, 11, newNodes, newNode)


                    newNode = AddBetween(model, elem, 5, 7, newNodes)
                    AddBetween(model, elem, 6, 8, newNodes, newNode)

                    newNode = AddBetween(model, elem, 5, 18, newNodes)
                    AddBetween(model, elem, 6, 20, newNodes, newNode)
                    newNode = AddBetween(model, elem, 6, 19, newNodes)
                    AddBetween(model, elem, 7, 17, newNodes, newNode)
                    newNode = AddBetween(model, elem, 7, 20, newNodes)
                    AddBetween(model, elem, 8, 18, newNodes, newNode)
                    newNode = AddBetween(model, elem, 8, 17, newNodes)
                    AddBetween(model, elem, 5, 19, newNodes, newNode)

                    ' Each side face gets its centre and four quarter points. For side 1-2-6-5 the
                    ' groups are 1-6 with 2-5, 1-14 with 2-13, 2-17 with 6-9, 6-13 with 5-14, and
                    ' 5-9 with 1-17.
                    newNode = AddBetween(model, elem, 1, 6, newNodes)
                    AddBetween(model, elem, 2, 5, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 14, newNodes)
                    AddBetween(model, elem, 2, 13, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 17, newNodes)
                    AddBetween(model, elem, 6, 9, newNodes, newNode)
                    newNode = AddBetween(model, elem, 6, 13, newNodes)
                    AddBetween(model, elem, 5, 14, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 9, newNodes)
                    AddBetween(model, elem, 1, 17, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 7, newNodes)
                    AddBetween(model, elem, 3, 6, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 15, newNodes)
                    AddBetween(model, elem, 3, 14, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 18, newNodes)
                    AddBetween(model, elem, 7, 10, newNodes, newNode)
                    newNode = AddBetween(model, elem, 7, 14, newNodes)
                    AddBetween(model, elem, 6, 15, newNodes, newNode)
                    newNode = AddBetween(model, elem, 6, 10, newNodes)
                    AddBetween(model, elem, 2, 18, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 8, newNodes)
                    AddBetween(model, elem, 7, 4, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 16, newNodes)
                    AddBetween(model, elem, 4, 15, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 19, newNodes)
                    AddBetween(model, elem, 8, 11, newNodes, newNode)
                    newNode = AddBetween(model, elem, 8, 15, newNodes)
                    AddBetween(model, elem, 7, 16, newNodes, newNode)
                    newNode = AddBetween(model, elem, 7, 11, newNodes)
                    AddBetween(model, elem, 3, 19, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 5, newNodes)
                    AddBetween(model, elem, 1, 8, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 13, newNodes)
                    AddBetween(model, elem, 1, 16, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 20, newNodes)
                    AddBetween(model, elem, 8, 12, newNodes, newNode)
                    newNode = AddBetween(model, elem, 8, 13, newNodes)
                    AddBetween(model, elem, 5, 16, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 12, newNodes)
                    AddBetween(model, elem, 1, 20, newNodes, newNode)

                    ' Each of these groups binds four segments through one interior point. The
                    ' first is the body centre on the four corner diagonals. The other six lie
                    ' halfway between the body centre and a face centre. For example, on a unit
                    ' cube with 1 at the origin and 5 above it, 1-15, 2-16, 3-13 and 4-14 all have
                    ' midpoint (0.5,0.5,0.25).
                    newNode = AddBetween(model, elem, 1, 7, newNodes)
                    AddBetween(model, elem, 2, 8, newNodes, newNode)
                    AddBetween(model, elem, 3, 5, newNodes, newNode)
                    AddBetween(model, elem, 4, 6, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 15, newNodes)
                    AddBetween(model, elem, 2, 16, newNodes, newNode)
                    AddBetween(model, elem, 3, 13, newNodes, newNode)
                    AddBetween(model, elem, 4, 14, newNodes, newNode)
                    newNode = AddBetween(model, elem, 5, 15, newNodes)
                    AddBetween(model, elem, 6, 16, newNodes, newNode)
                    AddBetween(model, elem, 7, 13, newNodes, newNode)
                    AddBetween(model, elem, 8, 14, newNodes, newNode)
                    newNode = AddBetween(model, elem, 1, 18, newNodes)
                    AddBetween(model, elem, 2, 20, newNodes, newNode)
                    AddBetween(model, elem, 6, 12, newNodes, newNode)
                    AddBetween(model, elem, 5, 10, newNodes, newNode)
                    newNode = AddBetween(model, elem, 2, 19, newNodes)
                    AddBetween(model, elem, 3, 17, newNodes, newNode)
                    AddBetween(model, elem, 7, 9, newNodes, newNode)
                    AddBetween(model, elem, 6, 11, newNodes, newNode)
                    newNode = AddBetween(model, elem, 3, 20, newNodes)
                    AddBetween(model, elem, 4, 18, newNodes, newNode)
                    AddBetween(model, elem, 8, 10, newNodes, newNode)
                    AddBetween(model, elem, 7, 12, newNodes, newNode)
                    newNode = AddBetween(model, elem, 4, 17, newNodes)
                    AddBetween(model, elem, 1, 19, newNodes, newNode)
                    AddBetween(model, elem, 5, 11, newNodes, newNode)
                    AddBetween(model, elem, 8, 9, newNodes, newNode)
            End Select
        Next

        ' Second pass: for each parent, append copies with AddDuplicateElement and rewrite every
        ' copy's node slots. The copies are relied on to keep the parent's shape, since only the
        ' tetrahedra cut from pyramids are re-typed. Each Case adds all its copies before any
        ' SetLinks call, so NumElements - k names the copy k places from the end of this parent's
        ' run. These offsets must change together with the number of copies.
        For i = 1 To refineCandidates.Keys.Count
            ' This pass reports the second half of the range: with four candidates it reports
            ' 0.625, 0.75, 0.875 and 1.
            Dim elem As Integer = refineCandidates.Keys(i - 1)
            'Signal progress
            bgw.ReportProgress(0.5 + 0.5 * i / refineCandidates.Count)

            Dim elems As New List(Of AFace)
            ' The parent is read here and in every SetLinks call below, so it must still be in the
            ' model; deletion waits until both passes are done.
            Select Case model.Element(elem).Shape
                'New elements on the edges of the old elements (on top faces and connecting to bottom faces)
                Case ShapeType.LINE2
                    ' SetLinks takes the target element, the target slot, the parent, then a pair
                    ' of parent local nodes. A second index of 0 takes the parent node itself, as
                    ' (1,0) does for the first child's start. Any other pair reads the node the
                    ' first pass recorded for it, here (1,2) for the shared middle. Pairs also
                    ' appear reversed, such as (2,1) after (1,2) was registered, so the lookup is
                    ' relied on to ignore order.
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 1, 2)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 0)
                ' Child one runs from parent node 1 through the node between 1 and 2 to parent
                ' node 2. Child two runs from 2 through the node between 2 and 3 to parent node 3.
                ' The parent's middle node becomes the shared end.
                Case ShapeType.LINE3
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 2, 0)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 3, 0)
                ' Four copies: corner triangles at 1, 2 and 3, and a middle one made only of edge
                ' nodes. The middle child lists them as 1-3, 1-2, 2-3, a cyclic rotation of 1-2,
                ' 2-3, 3-1, so it keeps the parent's winding like the corner children do.
                Case ShapeType.TRI3
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 1, 3)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 2, 3)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 3, 0)

                    'Middle 
                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 2, 3)

                ' Corner children sit at parent corners 1, 3 and 5, and a middle child sits on the
                ' midside nodes 6, 2 and 4. Each child's midside slots read the half-edge pairs
                ' from the first pass. Example: the first child is 1, (1,2), 2, (2,6), 6, (6,1),
                ' with parent midside nodes 2 and 6 as its corners.
                Case ShapeType.TRI6
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 6, 1)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 4, 2)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 6, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 5, 6)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 6, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 4, 6)
                ' Child k sits at parent corner k. Its slot j gets the node between parent nodes k
                ' and j, and slot k gets (k,0), the corner itself. The child at corner 3, for
                ' instance, gets the shared centre through (3,1), edge nodes through (3,2) and
                ' (3,4), and parent node 3. Slot order follows the parent.
                Case ShapeType.QUAD4
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 1, 4)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 2, 4)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 3, 4)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 4, 1)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 4, 0)

                ' On the unit square used in the first pass, the first child's slots 1 to 8 fall
                ' at (0,0), (0.25,0), (0.5,0), (0.5,0.25), (0.5,0.5), (0.25,0.5), (0,0.5),
                ' (0,0.25). That is the lower-left quarter in the parent's own order, with parent
                ' nodes 2 and 8 now serving as its corners 3 and 7.
                Case ShapeType.QUAD8
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 1, 8)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 3, 6)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 3, 7)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 3, 8)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 5, 1)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 5, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 5, 6)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 5, 8)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 7, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 7, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 7, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 7, 6)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 7, 8)

                ' Eight copies: four corner tetrahedra, then four that fill the octahedron left in
                ' the middle. All four middle children contain the nodes for pairs (1,2) and
                ' (3,4), so the octahedron is cut along the segment that joins those two edge
                ' nodes.
                Case ShapeType.TET4
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' The corner children follow the same rule as the quadrilateral: child k at
                    ' parent corner k takes (k,j) in slot j and (k,0) in slot k.
                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 1, 4)

                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 2, 4)

                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 3, 4)

                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 4, 1)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 4, 0)

                    'Middle
                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 2, 4)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 4, 2)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 4, 1)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 3, 4)

                ' Eight ten-node children laid out like the four-node case, except that the
                ' parent's midside nodes become child corners. The corner child at 1 is 1, 5, 7,
                ' 8, and each of its slots from 5 to 10 reads a pair that the first pass
                ' registered as one of its edges.
                Case ShapeType.TET10
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    'Corners 

                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 5, 7)
                    SetLinks(model, newNodes, model.NumElements - 7, 7, elem, 7, 1)
                    SetLinks(model, newNodes, model.NumElements - 7, 8, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 7, 9, elem, 5, 8)
                    SetLinks(model, newNodes, model.NumElements - 7, 10, elem, 7, 8)

                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 7, elem, 6, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 8, elem, 5, 9)
                    SetLinks(model, newNodes, model.NumElements - 6, 9, elem, 2, 9)
                    SetLinks(model, newNodes, model.NumElements - 6, 10, elem, 6, 9)


                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 7, 6)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 6, 3)
                    SetLinks(model, newNodes, model.NumElements - 5, 7, elem, 3, 7)
                    SetLinks(model, newNodes, model.NumElements - 5, 8, elem, 7, 10)
                    SetLinks(model, newNodes, model.NumElements - 5, 9, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 5, 10, elem, 3, 10)

                    ' The last corner child sits at node 4 on corners 8, 9 and 10. The four
                    ' children after it are the middle ones, and each lists 5 and 10 among its
                    ' corners, matching the 5-10 pair registered last in the first pass.
                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 8, 9)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 9, 10)
                    SetLinks(model, newNodes, model.NumElements - 4, 7, elem, 10, 8)
                    SetLinks(model, newNodes, model.NumElements - 4, 8, elem, 8, 4)
                    SetLinks(model, newNodes, model.NumElements - 4, 9, elem, 9, 4)
                    SetLinks(model, newNodes, model.NumElements - 4, 10, elem, 10, 4)

                    'Middle 

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 8, 5)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 5, 10)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 10, 8)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 8, 9)
                    SetLinks(model, newNodes, model.NumElements - 3, 9, elem, 5, 9)
                    SetLinks(model, newNodes, model.NumElements - 3, 10, elem, 10, 9)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 5, 6)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 10, 5)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 5, 9)
                    SetLinks(model, newNodes, model.NumElements - 2, 9, elem, 6, 9)
                    SetLinks(model, newNodes, model.NumElements - 2, 10, elem, 10, 9)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 5, 7)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 5, 10)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 7, 10)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 7, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 9, elem, 5, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 10, elem, 10, 8)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 5, 6)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 6, 7)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 7, 5)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 5, 10)
                    SetLinks(model, newNodes, model.NumElements - 0, 9, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 0, 10, elem, 7, 10)


                ' Ten copies: five corner pyramids (one per base corner, one at the apex), an
                ' inverted pyramid in the middle, and four tetrahedra that fill the space left.
                Case ShapeType.PYR5
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' The corner pyramids use the (k,j) rule. The base-corner children reach the
                    ' base centre through (1,3), (2,4), (3,1) and (4,2), and the apex child's base
                    ' is the four lateral edge nodes.
                    SetLinks(model, newNodes, model.NumElements - 9, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 9, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 9, 3, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 9, 4, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 9, 5, elem, 1, 5)

                    SetLinks(model, newNodes, model.NumElements - 8, 1, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 8, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 8, 3, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 8, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 8, 5, elem, 2, 5)

                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 3, 5)

                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 4, 1)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 4, 5)

                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 5, 1)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 5, 3)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 5, 4)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 5, 0)

                    ' The inverted pyramid's base is the square of lateral edge nodes, listed 4,
                    ' 3, 2, 1, the reverse of the parent's base order. Its apex slot takes the
                    ' base centre (2,4), so its tip lies in the parent's base.
                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 3, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 2, 4)

                    ' The last four copies are re-typed as TET4 before their slots are set, and
                    ' only their first four slots are written. Each sits below one lateral face.
                    ' This one uses the lateral edge nodes of 1-5 and 2-5, the base edge node of
                    ' 1-2, and the base centre.
                    model.ElementShape(model.NumElements - 3) = ShapeType.TET4

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 2, 4)

                    model.ElementShape(model.NumElements - 2) = ShapeType.TET4
                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 3, 5)

                    model.ElementShape(model.NumElements - 1) = ShapeType.TET4
                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 5, 3)

                    model.ElementShape(model.NumElements - 0) = ShapeType.TET4
                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 5, 1)

                ' The same ten-child layout as the five-node pyramid, with thirteen-node pyramids
                ' and TET10 children. The corner child at 1 has 1, 6, the base centre (2,4), 9 and
                ' 10 as corners. Its slots 7 and 8 read (1,7) and (1,8), which the first pass
                ' bound to base quarter points.
                Case ShapeType.PYR13
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    'Corners

                    SetLinks(model, newNodes, model.NumElements - 9, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 9, 2, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 9, 3, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 9, 4, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 9, 5, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 9, 6, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 9, 7, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 9, 8, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 9, 9, elem, 1, 9)
                    SetLinks(model, newNodes, model.NumElements - 9, 10, elem, 1, 10)
                    SetLinks(model, newNodes, model.NumElements - 9, 11, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 9, 12, elem, 1, 12)
                    SetLinks(model, newNodes, model.NumElements - 9, 13, elem, 9, 10)


                    SetLinks(model, newNodes, model.NumElements - 8, 1, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 8, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 8, 3, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 8, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 8, 5, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 8, 6, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 8, 7, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 8, 8, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 8, 9, elem, 2, 9)
                    SetLinks(model, newNodes, model.NumElements - 8, 10, elem, 6, 11)
                    SetLinks(model, newNodes, model.NumElements - 8, 11, elem, 2, 11)
                    SetLinks(model, newNodes, model.NumElements - 8, 12, elem, 7, 11)
                    SetLinks(model, newNodes, model.NumElements - 8, 13, elem, 2, 13)


                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 3, 6)
                    SetLinks(model, newNodes, model.NumElements - 7, 7, elem, 3, 7)
                    SetLinks(model, newNodes, model.NumElements - 7, 8, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 7, 9, elem, 3, 9)
                    SetLinks(model, newNodes, model.NumElements - 7, 10, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 7, 11, elem, 7, 12)
                    SetLinks(model, newNodes, model.NumElements - 7, 12, elem, 3, 12)
                    SetLinks(model, newNodes, model.NumElements - 7, 13, elem, 8, 12)


                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 4, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 7, elem, 4, 7)
                    SetLinks(model, newNodes, model.NumElements - 6, 8, elem, 4, 8)
                    SetLinks(model, newNodes, model.NumElements - 6, 9, elem, 4, 9)
                    SetLinks(model, newNodes, model.NumElements - 6, 10, elem, 9, 13)
                    SetLinks(model, newNodes, model.NumElements - 6, 11, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 6, 12, elem, 8, 13)
                    SetLinks(model, newNodes, model.NumElements - 6, 13, elem, 4, 13)


                    ' The apex child has the four lateral edge nodes 10 to 13 plus apex 5 as
                    ' corners. Its slots read the ring pairs and the pairs up to the apex set up
                    ' in the first pass.
                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 10, 11)
                    SetLinks(model, newNodes, model.NumElements - 5, 7, elem, 11, 12)
                    SetLinks(model, newNodes, model.NumElements - 5, 8, elem, 12, 13)
                    SetLinks(model, newNodes, model.NumElements - 5, 9, elem, 13, 10)
                    SetLinks(model, newNodes, model.NumElements - 5, 10, elem, 10, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 11, elem, 11, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 12, elem, 12, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 13, elem, 13, 5)

                    'Middle
                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 10, 0)
                    ' Slot 5 of the inverted pyramid takes the base centre, and its base is the
                    ' mid-height ring in the order 13, 12, 11, 10. Its slots 10 to 13 read
                    ' crossing pairs. For example, with the edge nodes at midpoints, segment 4-11
                    ' has the same midpoint as the segment from 13 to the base centre, which is
                    ' the child's edge from slot 1 to slot 5.
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 13, 12)
                    SetLinks(model, newNodes, model.NumElements - 4, 7, elem, 12, 11)
                    SetLinks(model, newNodes, model.NumElements - 4, 8, elem, 11, 10)
                    SetLinks(model, newNodes, model.NumElements - 4, 9, elem, 10, 13)
                    SetLinks(model, newNodes, model.NumElements - 4, 10, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 4, 11, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 4, 12, elem, 2, 13)
                    SetLinks(model, newNodes, model.NumElements - 4, 13, elem, 1, 12)

                    ' Re-typed to TET10 before any slot is written. These four fill the gaps below
                    ' the lateral faces; the first has corners 10, 11, 6 and the base centre.
                    model.ElementShape(model.NumElements - 3) = ShapeType.TET10

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 10, 11)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 11, 6)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 1, 12)
                    SetLinks(model, newNodes, model.NumElements - 3, 9, elem, 2, 13)
                    SetLinks(model, newNodes, model.NumElements - 3, 10, elem, 2, 9)

                    model.ElementShape(model.NumElements - 2) = ShapeType.TET10
                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 11, 7)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 2, 13)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 11, 12)
                    SetLinks(model, newNodes, model.NumElements - 2, 9, elem, 7, 12)
                    SetLinks(model, newNodes, model.NumElements - 2, 10, elem, 3, 10)

                    model.ElementShape(model.NumElements - 1) = ShapeType.TET10
                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 4, 7)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 8, 13)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 1, 9, elem, 8, 12)
                    SetLinks(model, newNodes, model.NumElements - 1, 10, elem, 13, 12)

                    model.ElementShape(model.NumElements - 0) = ShapeType.TET10
                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 4, 6)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 9, 13)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 9, 10)
                    SetLinks(model, newNodes, model.NumElements - 0, 9, elem, 1, 12)
                    SetLinks(model, newNodes, model.NumElements - 0, 10, elem, 10, 13)


                ' Eight six-node children: two central wedges stacked one above the other, then
                ' one corner wedge for each of the six parent corners.
                Case ShapeType.WEDGE6
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' The lower central wedge has the triangle of bottom edge nodes 1-2, 2-3, 3-1
                    ' as its bottom. Its top is the three side centres at mid height, read through
                    ' (1,5), (2,6) and (3,4).
                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 3, 4)

                    ' The upper central wedge runs from those same side centres up to the top edge
                    ' nodes 4-5, 5-6 and 6-4.
                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 5, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 6, 4)

                    ' The corner wedges use the (k,j) rule. The child at corner 1 gets 1, edge
                    ' nodes (1,2), (1,3) and (1,4), and side centres (1,5) and (1,6). The last
                    ' three children do the same from the top corners 4, 5 and 6.
                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 1, 6)

                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 2, 6)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 3, 5)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 3, 6)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 4, 1)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 4, 6)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 5, 1)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 5, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 5, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 5, 6)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 6, 1)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 6, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 6, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 6, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 6, 5)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 6, 0)

                ' The same eight-child layout as the six-node wedge, with fifteen-node children.
                ' Their midside slots read the quarter points, triangle points and interior points
                ' made in the first pass.
                Case ShapeType.WEDGE15
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' The lower central child has corners 7, 8 and 9 below and the side centres
                    ' above. Its slot 10 uses (1,11), the quarter point of side 1-2-5-4 at
                    ' (0.5,0.25) in the face coordinates used in the first pass, which lies
                    ' halfway between edge node 7 and that side's centre.
                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 7, 7, elem, 7, 8)
                    SetLinks(model, newNodes, model.NumElements - 7, 8, elem, 8, 9)
                    SetLinks(model, newNodes, model.NumElements - 7, 9, elem, 7, 9)
                    SetLinks(model, newNodes, model.NumElements - 7, 10, elem, 1, 11)
                    SetLinks(model, newNodes, model.NumElements - 7, 11, elem, 2, 12)
                    SetLinks(model, newNodes, model.NumElements - 7, 12, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 7, 13, elem, 2, 15)
                    SetLinks(model, newNodes, model.NumElements - 7, 14, elem, 3, 13)
                    SetLinks(model, newNodes, model.NumElements - 7, 15, elem, 1, 14)

                    ' The upper central child runs from the side centres up to the top edge nodes
                    ' 13, 14 and 15. Its slots 13 to 15 read the top-triangle points bound in the
                    ' first pass.
                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 14, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 15, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 7, elem, 2, 15)
                    SetLinks(model, newNodes, model.NumElements - 6, 8, elem, 3, 13)
                    SetLinks(model, newNodes, model.NumElements - 6, 9, elem, 1, 14)
                    SetLinks(model, newNodes, model.NumElements - 6, 10, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 6, 11, elem, 5, 12)
                    SetLinks(model, newNodes, model.NumElements - 6, 12, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 6, 13, elem, 13, 14)
                    SetLinks(model, newNodes, model.NumElements - 6, 14, elem, 14, 15)
                    SetLinks(model, newNodes, model.NumElements - 6, 15, elem, 13, 15)

                    ' The corner child at 1 has corners 1, 7 and 9 below and 10 and the centres
                    ' (1,5) and (1,6) above. Each midside slot j reads (1,j), except its edge
                    ' between new nodes 7 and 9, which reads the bound pair 7-9.
                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 5, 7, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 5, 8, elem, 7, 9)
                    SetLinks(model, newNodes, model.NumElements - 5, 9, elem, 1, 9)
                    SetLinks(model, newNodes, model.NumElements - 5, 10, elem, 1, 10)
                    SetLinks(model, newNodes, model.NumElements - 5, 11, elem, 1, 11)
                    SetLinks(model, newNodes, model.NumElements - 5, 12, elem, 1, 12)
                    SetLinks(model, newNodes, model.NumElements - 5, 13, elem, 1, 13)
                    SetLinks(model, newNodes, model.NumElements - 5, 14, elem, 1, 14)
                    SetLinks(model, newNodes, model.NumElements - 5, 15, elem, 1, 15)

                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 4, 7, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 4, 8, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 4, 9, elem, 7, 8)
                    SetLinks(model, newNodes, model.NumElements - 4, 10, elem, 2, 10)
                    SetLinks(model, newNodes, model.NumElements - 4, 11, elem, 2, 11)
                    SetLinks(model, newNodes, model.NumElements - 4, 12, elem, 2, 12)
                    SetLinks(model, newNodes, model.NumElements - 4, 13, elem, 2, 13)
                    SetLinks(model, newNodes, model.NumElements - 4, 14, elem, 2, 14)
                    SetLinks(model, newNodes, model.NumElements - 4, 15, elem, 2, 15)


                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 3, 5)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 8, 9)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 3, 9, elem, 3, 9)
                    SetLinks(model, newNodes, model.NumElements - 3, 10, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 3, 11, elem, 3, 11)
                    SetLinks(model, newNodes, model.NumElements - 3, 12, elem, 3, 12)
                    SetLinks(model, newNodes, model.NumElements - 3, 13, elem, 3, 13)
                    SetLinks(model, newNodes, model.NumElements - 3, 14, elem, 3, 14)
                    SetLinks(model, newNodes, model.NumElements - 3, 15, elem, 3, 15)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 15, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 4, 7)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 4, 8)
                    SetLinks(model, newNodes, model.NumElements - 2, 9, elem, 4, 9)
                    SetLinks(model, newNodes, model.NumElements - 2, 10, elem, 4, 10)
                    SetLinks(model, newNodes, model.NumElements - 2, 11, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 2, 12, elem, 4, 12)
                    SetLinks(model, newNodes, model.NumElements - 2, 13, elem, 4, 13)
                    SetLinks(model, newNodes, model.NumElements - 2, 14, elem, 13, 15)
                    SetLinks(model, newNodes, model.NumElements - 2, 15, elem, 4, 15)


                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 5, 1)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 5, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 14, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 5, 7)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 5, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 9, elem, 5, 9)
                    SetLinks(model, newNodes, model.NumElements - 1, 10, elem, 5, 10)
                    SetLinks(model, newNodes, model.NumElements - 1, 11, elem, 5, 11)
                    SetLinks(model, newNodes, model.NumElements - 1, 12, elem, 5, 12)
                    SetLinks(model, newNodes, model.NumElements - 1, 13, elem, 5, 13)
                    SetLinks(model, newNodes, model.NumElements - 1, 14, elem, 5, 14)
                    SetLinks(model, newNodes, model.NumElements - 1, 15, elem, 13, 14)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 6, 1)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 6, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 15, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 14, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 6, 7)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 6, 8)
                    SetLinks(model, newNodes, model.NumElements - 0, 9, elem, 6, 9)
                    SetLinks(model, newNodes, model.NumElements - 0, 10, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 0, 11, elem, 6, 11)
                    SetLinks(model, newNodes, model.NumElements - 0, 12, elem, 6, 12)
                    SetLinks(model, newNodes, model.NumElements - 0, 13, elem, 14, 15)
                    SetLinks(model, newNodes, model.NumElements - 0, 14, elem, 6, 14)
                    SetLinks(model, newNodes, model.NumElements - 0, 15, elem, 6, 15)

                ' Eight corner children and no others; each child k follows the (k,j) rule across
                ' all eight slots.
                Case ShapeType.HEX8
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' The child at corner 1 gets the edge nodes of 1-2, 1-4 and 1-5 in slots 2, 4
                    ' and 5. Slots 3, 6 and 8 get the centres of the three faces at node 1 through
                    ' (1,3), (1,6) and (1,8), and slot 7 gets the body centre through (1,7).
                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 1, 2)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 1, 4)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 1, 5)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 7, 7, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 7, 8, elem, 1, 8)

                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 2, 1)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 2, 3)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 2, 6)
                    SetLinks(model, newNodes, model.NumElements - 6, 7, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 6, 8, elem, 2, 8)

                    ' The child at corner 3 reaches the same kinds of points through other pairs.
                    ' (3,1) resolves to the bottom centre bound with (1,3), and (3,5) to the body
                    ' centre bound with (1,7). (3,6) and (3,8) resolve to the side centres bound
                    ' with (2,7) and (4,7).
                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 3, 1)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 3, 2)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 3, 4)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 3, 5)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 3, 6)
                    SetLinks(model, newNodes, model.NumElements - 5, 7, elem, 3, 7)
                    SetLinks(model, newNodes, model.NumElements - 5, 8, elem, 3, 8)

                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 4, 1)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 4, 2)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 4, 3)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 4, 5)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 4, 6)
                    SetLinks(model, newNodes, model.NumElements - 4, 7, elem, 4, 7)
                    SetLinks(model, newNodes, model.NumElements - 4, 8, elem, 4, 8)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 5, 1)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 5, 2)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 5, 3)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 5, 4)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 5, 6)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 5, 7)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 5, 8)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 6, 1)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 6, 2)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 6, 3)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 6, 4)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 6, 5)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 6, 7)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 6, 8)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 7, 1)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 7, 2)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 7, 3)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 7, 4)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 7, 5)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 7, 6)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 7, 8)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 8, 1)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 8, 2)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 8, 3)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 8, 4)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 8, 5)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 8, 6)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 8, 7)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 8, 0)

                ' Eight twenty-node children, placed like the corner children of the eight-node
                ' hexahedron.
                Case ShapeType.MaxShape
                    ' OK, so the maxshape is not pretty for refinement. Could be improved. But maxshape use is to test for performance
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)
                    model.AddDuplicateElement(elem)

                    ' Slots 1 to 8 of each child are set to parent nodes, edge nodes and centres.
                    ' Slots 9 to 20 of the child at parent corner k read (k,9) to (k,20); for the
                    ' first child, (1,14) is the node bound in the first pass to (2,13).
                    SetLinks(model, newNodes, model.NumElements - 7, 1, elem, 1, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 2, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 3, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 7, 4, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 5, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 7, 6, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 7, 7, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 7, 8, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 7, 9, elem, 1, 9)
                    SetLinks(model, newNodes, model.NumElements - 7, 10, elem, 1, 10)
                    SetLinks(model, newNodes, model.NumElements - 7, 11, elem, 1, 11)
                    SetLinks(model, newNodes, model.NumElements - 7, 12, elem, 1, 12)
                    SetLinks(model, newNodes, model.NumElements - 7, 13, elem, 1, 13)
                    SetLinks(model, newNodes, model.NumElements - 7, 14, elem, 1, 14)
                    SetLinks(model, newNodes, model.NumElements - 7, 15, elem, 1, 15)
                    SetLinks(model, newNodes, model.NumElements - 7, 16, elem, 1, 16)
                    SetLinks(model, newNodes, model.NumElements - 7, 17, elem, 1, 17)
                    SetLinks(model, newNodes, model.NumElements - 7, 18, elem, 1, 18)
                    SetLinks(model, newNodes, model.NumElements - 7, 19, elem, 1, 19)
                    SetLinks(model, newNodes, model.NumElements - 7, 20, elem, 1, 20)

                    SetLinks(model, newNodes, model.NumElements - 6, 1, elem, 9, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 2, elem, 2, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 3, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 4, elem, 2, 4)
                    SetLinks(model, newNodes, model.NumElements - 6, 5, elem, 2, 5)
                    SetLinks(model, newNodes, model.NumElements - 6, 6, elem, 14, 0)
                    SetLinks(model, newNodes, model.NumElements - 6, 7, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 6, 8, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 6, 9, elem, 2, 9)
                    SetLinks(model, newNodes, model.NumElements - 6, 10, elem, 2, 10)
                    SetLinks(model, newNodes, model.NumElements - 6, 11, elem, 2, 11)
                    SetLinks(model, newNodes, model.NumElements - 6, 12, elem, 2, 12)
                    SetLinks(model, newNodes, model.NumElements - 6, 13, elem, 2, 13)
                    SetLinks(model, newNodes, model.NumElements - 6, 14, elem, 2, 14)
                    SetLinks(model, newNodes, model.NumElements - 6, 15, elem, 2, 15)
                    SetLinks(model, newNodes, model.NumElements - 6, 16, elem, 2, 16)
                    SetLinks(model, newNodes, model.NumElements - 6, 17, elem, 2, 17)
                    SetLinks(model, newNodes, model.NumElements - 6, 18, elem, 2, 18)
                    SetLinks(model, newNodes, model.NumElements - 6, 19, elem, 2, 19)
                    SetLinks(model, newNodes, model.NumElements - 6, 20, elem, 2, 20)

                    SetLinks(model, newNodes, model.NumElements - 5, 1, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 5, 2, elem, 10, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 3, elem, 3, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 4, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 5, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 5, 6, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 5, 7, elem, 15, 0)
                    SetLinks(model, newNodes, model.NumElements - 5, 8, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 5, 9, elem, 3, 9)
                    SetLinks(model, newNodes, model.NumElements - 5, 10, elem, 3, 10)
                    SetLinks(model, newNodes, model.NumElements - 5, 11, elem, 3, 11)
                    SetLinks(model, newNodes, model.NumElements - 5, 12, elem, 3, 12)
                    SetLinks(model, newNodes, model.NumElements - 5, 13, elem, 3, 13)
                    SetLinks(model, newNodes, model.NumElements - 5, 14, elem, 3, 14)
                    SetLinks(model, newNodes, model.NumElements - 5, 15, elem, 3, 15)
                    SetLinks(model, newNodes, model.NumElements - 5, 16, elem, 3, 16)
                    SetLinks(model, newNodes, model.NumElements - 5, 17, elem, 3, 17)
                    SetLinks(model, newNodes, model.NumElements - 5, 18, elem, 3, 18)
                    SetLinks(model, newNodes, model.NumElements - 5, 19, elem, 3, 19)
                    SetLinks(model, newNodes, model.NumElements - 5, 20, elem, 3, 20)

                    SetLinks(model, newNodes, model.NumElements - 4, 1, elem, 12, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 2, elem, 1, 3)
                    SetLinks(model, newNodes, model.NumElements - 4, 3, elem, 11, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 4, elem, 4, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 5, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 4, 6, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 4, 7, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 4, 8, elem, 16, 0)
                    SetLinks(model, newNodes, model.NumElements - 4, 9, elem, 4, 9)
                    SetLinks(model, newNodes, model.NumElements - 4, 10, elem, 4, 10)
                    SetLinks(model, newNodes, model.NumElements - 4, 11, elem, 4, 11)
                    SetLinks(model, newNodes, model.NumElements - 4, 12, elem, 4, 12)
                    SetLinks(model, newNodes, model.NumElements - 4, 13, elem, 4, 13)
                    SetLinks(model, newNodes, model.NumElements - 4, 14, elem, 4, 14)
                    SetLinks(model, newNodes, model.NumElements - 4, 15, elem, 4, 15)
                    SetLinks(model, newNodes, model.NumElements - 4, 16, elem, 4, 16)
                    SetLinks(model, newNodes, model.NumElements - 4, 17, elem, 4, 17)
                    SetLinks(model, newNodes, model.NumElements - 4, 18, elem, 4, 18)
                    SetLinks(model, newNodes, model.NumElements - 4, 19, elem, 4, 19)
                    SetLinks(model, newNodes, model.NumElements - 4, 20, elem, 4, 20)

                    SetLinks(model, newNodes, model.NumElements - 3, 1, elem, 13, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 2, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 3, 3, elem, 1, 7)
                    SetLinks(model, newNodes, model.NumElements - 3, 4, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 3, 5, elem, 5, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 6, elem, 17, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 7, elem, 6, 8)
                    SetLinks(model, newNodes, model.NumElements - 3, 8, elem, 20, 0)
                    SetLinks(model, newNodes, model.NumElements - 3, 9, elem, 5, 9)
                    SetLinks(model, newNodes, model.NumElements - 3, 10, elem, 5, 10)
                    SetLinks(model, newNodes, model.NumElements - 3, 11, elem, 5, 11)
                    SetLinks(model, newNodes, model.NumElements - 3, 12, elem, 5, 12)
                    SetLinks(model, newNodes, model.NumElements - 3, 13, elem, 5, 13)
                    SetLinks(model, newNodes, model.NumElements - 3, 14, elem, 5, 14)
                    SetLinks(model, newNodes, model.NumElements - 3, 15, elem, 5, 15)
                    SetLinks(model, newNodes, model.NumElements - 3, 16, elem, 5, 16)
                    SetLinks(model, newNodes, model.NumElements - 3, 17, elem, 5, 17)
                    SetLinks(model, newNodes, model.NumElements - 3, 18, elem, 5, 18)
                    SetLinks(model, newNodes, model.NumElements - 3, 19, elem, 5, 19)
                    SetLinks(model, newNodes, model.NumElements - 3, 20, elem, 5, 20)

                    SetLinks(model, newNodes, model.NumElements - 2, 1, elem, 1, 6)
                    SetLinks(model, newNodes, model.NumElements - 2, 2, elem, 14, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 3, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 2, 4, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 2, 5, elem, 17, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 6, elem, 6, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 7, elem, 18, 0)
                    SetLinks(model, newNodes, model.NumElements - 2, 8, elem, 6, 8)
                    SetLinks(model, newNodes, model.NumElements - 2, 9, elem, 6, 9)
                    SetLinks(model, newNodes, model.NumElements - 2, 10, elem, 6, 10)
                    SetLinks(model, newNodes, model.NumElements - 2, 11, elem, 6, 11)
                    SetLinks(model, newNodes, model.NumElements - 2, 12, elem, 6, 12)
                    SetLinks(model, newNodes, model.NumElements - 2, 13, elem, 6, 13)
                    SetLinks(model, newNodes, model.NumElements - 2, 14, elem, 6, 14)
                    SetLinks(model, newNodes, model.NumElements - 2, 15, elem, 6, 15)
                    SetLinks(model, newNodes, model.NumElements - 2, 16, elem, 6, 16)
                    SetLinks(model, newNodes, model.NumElements - 2, 17, elem, 6, 17)
                    SetLinks(model, newNodes, model.NumElements - 2, 18, elem, 6, 18)
                    SetLinks(model, newNodes, model.NumElements - 2, 19, elem, 6, 19)
                    SetLinks(model, newNodes, model.NumElements - 2, 20, elem, 6, 20)

                    SetLinks(model, newNodes, model.NumElements - 1, 1, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 2, elem, 2, 7)
                    SetLinks(model, newNodes, model.NumElements - 1, 3, elem, 15, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 4, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 5, elem, 6, 8)
                    SetLinks(model, newNodes, model.NumElements - 1, 6, elem, 18, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 7, elem, 7, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 8, elem, 19, 0)
                    SetLinks(model, newNodes, model.NumElements - 1, 9, elem, 7, 9)
                    SetLinks(model, newNodes, model.NumElements - 1, 10, elem, 7, 10)
                    SetLinks(model, newNodes, model.NumElements - 1, 11, elem, 7, 11)
                    SetLinks(model, newNodes, model.NumElements - 1, 12, elem, 7, 12)
                    SetLinks(model, newNodes, model.NumElements - 1, 13, elem, 7, 13)
                    SetLinks(model, newNodes, model.NumElements - 1, 14, elem, 7, 14)
                    SetLinks(model, newNodes, model.NumElements - 1, 15, elem, 7, 15)
                    SetLinks(model, newNodes, model.NumElements - 1, 16, elem, 7, 16)
                    SetLinks(model, newNodes, model.NumElements - 1, 17, elem, 7, 17)
                    SetLinks(model, newNodes, model.NumElements - 1, 18, elem, 7, 18)
                    SetLinks(model, newNodes, model.NumElements - 1, 19, elem, 7, 19)
                    SetLinks(model, newNodes, model.NumElements - 1, 20, elem, 7, 20)

                    SetLinks(model, newNodes, model.NumElements - 0, 1, elem, 1, 8)
                    SetLinks(model, newNodes, model.NumElements - 0, 2, elem, 2, 8)
                    SetLinks(model, newNodes, model.NumElements - 0, 3, elem, 3, 8)
                    SetLinks(model, newNodes, model.NumElements - 0, 4, elem, 16, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 5, elem, 20, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 6, elem, 6, 8)
                    SetLinks(model, newNodes, model.NumElements - 0, 7, elem, 19, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 8, elem, 8, 0)
                    SetLinks(model, newNodes, model.NumElements - 0, 9, elem, 8, 9)
                    SetLinks(model, newNodes, model.NumElements - 0, 10, elem, 8, 10)
                    SetLinks(model, newNodes, model.NumElements - 0, 11, elem, 8, 11)
                    SetLinks(model, newNodes, model.NumElements - 0, 12, elem, 8, 12)
                    SetLinks(model, newNodes, model.NumElements - 0, 13, elem, 8, 13)
                    SetLinks(model, newNodes, model.NumElements - 0, 14, elem, 8, 14)
                    SetLinks(model, newNodes, model.NumElements - 0, 15, elem, 8, 15)
                    SetLinks(model, newNodes, model.NumElements - 0, 16, elem, 8, 16)
                    SetLinks(model, newNodes, model.NumElements - 0, 17, elem, 8, 17)
                    SetLinks(model, newNodes, model.NumElements - 0, 18, elem, 8, 18)
                    SetLinks(model, newNodes, model.NumElements - 0, 19, elem, 8, 19)
                    SetLinks(model, newNodes, model.NumElements - 0, 20, elem, 8, 20)

            End Select
            'Refine the surface faces
            For Each face In model.Element(elem).FaceIDs
                ' RefineFaceList receives the parent's shape, one face id and the current
                ' NumElements. At this point NumElements is the last child of this parent, so
                ' children can be named by counting back, as the Cases above do. This is why the
                ' call runs here, before the next parent appends more copies.
                elems = RefineFaceList(model.Element(elem).Shape, face, model.NumElements)

                For Each elem2 In elems
                    ' The parent face is described by the parent's own id, which is still valid
                    ' because deletion waits until both passes end. Each returned child face is
                    ' handed to the named selections together with that parent face, once through
                    ' each of the two calls.
                    model.NamedSelections.IfHasAllFacesThenAddFace(elem2, New AFace() {New AFace(elem, face)})
                    model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(elem, face), elem2)
                Next
            Next
        Next

        ' Collects every node id used by any appended child. The keys remove nodes shared by
        ' neighbouring children, and the value 0 is only a placeholder. Parent corner nodes that
        ' children reuse are included along with the new nodes.
        Dim NewNodesList As New Dictionary(Of Integer, Integer)
        ' This runs before the deletion below, while firstNewE through NumElements still covers
        ' exactly the children. With no candidates, firstNewE is NumElements + 1 and the loop does
        ' not run.
        For i = firstNewE To model.NumElements
            ' Reads node slots 1 to Etype of each child, with Element(i)(j) giving the node id in
            ' slot j.
            For j = 1 To model.Element(i).Etype
                NewNodesList(model.Element(i)(j)) = 0
            Next
        Next

        'Delete original elements
        Dim elmsList As New List(Of Integer)
        ' Sorted and then reversed, so parents are deleted from the highest id to the lowest.
        ' Children were appended after every parent and so have higher ids. If a deletion shifts
        ' later ids down, the ids still to be deleted are all lower and are not affected.
        elmsList.InsertRange(0, refineCandidates.Keys)
        elmsList.Sort()
        elmsList.Reverse()
        For i = 0 To elmsList.Count - 1
            Call model.DeleteElement(elmsList.Item(i))
        Next

        ' Returns the dictionary's key collection, so each node appears once. The nodes belong to
        ' the children, which remain in the model after their parents are removed.
        Return NewNodesList.Keys
    End Function

End Class
