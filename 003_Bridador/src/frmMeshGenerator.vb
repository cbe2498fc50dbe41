' Builds a small parametric plate or sphere patch in a scratch model and merges one to four copies
' of it into the project's modeler model. Each shape function lays out the points and bounding
' lines of one first-quadrant or first-octant piece. It does so either as a vertex and line table
' passed to the GeometryLines constructor or as explicit GeomPoint, GeomLine and GeomArea
' entities. cmdApply_Click picks the function from the lstShapes index, meshes the result with
' GenerateMesh, and pulls sphere nodes back onto the sphere. It then merges and mirrors a copy for
' each checked quadrant box, and finally merges, selects and zooms to the new elements.
' Common_Changed uses the same index to enable the second size editor.
Option Explicit On

Imports System.Collections.Generic
Imports Bridador.Common
Imports System.Linq

''' <summary>
''' List indices 0–6 map to CirclePlate, CircularPlateConcentric, OctagonPlate,
''' SquarePlateCircleHole, SquarePlateOctagonHole, Sphere and SphereWithHole in cmdApply_Click, and
''' Common_Changed relies on the same numbering.
''' </summary>
Class frmMeshGenerator

    ''' <summary>
    ''' Returns Nothing when radius is not positive, which cmdApply_Click checks before meshing. In
    ''' the table form, vertices is an 8×3 array of x, y, z rows, and each lineVertices row holds
    ''' two vertex indices, a third index and a subdivision count. The Double array gives one angle
    ''' per row, and the entries of the last integer array add up to the row count (4 + 4 + 4 = 12).
    ''' </summary>
    Private Function CirclePlate(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal radius As Double) As GeometryLines
        If radius > 0 Then
            Dim vertices(7, 2) As Double
            ' Points 0 and 1 lie on the x axis at r/2 and r, and points 3 and 4 lie on the y axis.
            ' Point 2 is at distance r on the 45° line, and point 5 is at half of point 2's
            ' position. Unset entries stay 0, so point 6 is the origin and point 7 becomes (0, 0,
            ' 1) below.
            vertices(0, 0) = radius / 2
            vertices(1, 0) = radius
            vertices(2, 0) = radius / Math.Sqrt(2)
            vertices(2, 1) = radius / Math.Sqrt(2)
            vertices(3, 1) = radius
            vertices(4, 1) = radius / 2
            vertices(5, 0) = radius / Math.Sqrt(8)
            vertices(5, 1) = radius / Math.Sqrt(8)

            vertices(7, 2) = 1

            ' Only rows 1 and 5 have a nonzero third index (point 7, above the origin), and they
            ' are also the only rows given a nonzero angle, π/4, in the array passed below.
            Dim lineVertices(,) As Integer = { _
                {0, 1, 0, subDivisionsU}, _
                {6, 1, 7, 0}, _
                {2, 5, 0, 0}, _
                {5, 0, 0, subDivisionsV}, _
            {5, 2, 0, subDivisionsU}, _
           {6, 2, 7, 0}, _
           {3, 4, 0, 0}, _
              {4, 5, 0, subDivisionsV}, _
            {6, 0, 0, subDivisionsV}, _
            {0, 5, 0, 0}, _
            {5, 4, 0, 0}, _
           {4, 6, 0, subDivisionsV}}
            Return New GeometryLines(vertices, lineVertices, New Double() {0, Math.PI / 4, 0, 0, 0, Math.PI / 4, 0, 0, 0, 0, 0, 0}, New Integer() {4, 4, 4})
        End If
    End Function

    ''' <summary>
    ''' Builds the first-quadrant plate as explicit entities: four quadrilateral areas in a ring
    ''' between the inner quadrilateral 6–0–5–4 and the outer octagon boundary, plus that inner
    ''' quadrilateral. Unlike CirclePlate, it returns an empty GeometryLines rather than Nothing for
    ''' a non-positive radius, so cmdApply_Click still calls GenerateMesh on it.
    ''' </summary>
    Private Function OctagonPlate(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal radius As Double) As GeometryLines
        Dim entities As New GeometryLines
        If radius > 0 Then
            Dim vertices As New List(Of GeomPoint)
            Dim surfaceLines As New List(Of IGeomEntity1D)

            vertices.Add(New GeomPoint(New VectorDouble(radius / 2, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(radius, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(radius / Math.Sqrt(2), radius / Math.Sqrt(2), 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, radius, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, radius / 2, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(radius / Math.Sqrt(8), radius / Math.Sqrt(8), 0)))

            vertices.Add(New GeomPoint(New VectorDouble(0, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, 0, 1)))
            ' Points 8 and 9 sit at (r, r(√2−1)) and (r(√2−1), r), and their midpoint is (r/√2,
            ' r/√2), which is point 2. So 8–2–9 is one straight octagon side whose middle is at
            ' distance r; for r = 1 the ends are at 0.414.
            vertices.Add(New GeomPoint(New VectorDouble(radius, radius * (Math.Sqrt(2) - 1), 0)))
            vertices.Add(New GeomPoint(New VectorDouble(radius * (Math.Sqrt(2) - 1), radius, 0)))
            ' Point 10 is the midpoint of points 4 and 5, and point 11 is the midpoint of points 0
            ' and 5. For r = 1 they are (0.177, 0.427) and (0.427, 0.177).
            vertices.Add(New GeomPoint(New VectorDouble(radius * 0.5 / Math.Sqrt(8), radius * (0.5 + 1 / Math.Sqrt(8)) / 2, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(radius * (0.5 + 1 / Math.Sqrt(8)) / 2, radius * 0.5 / Math.Sqrt(8), 0)))
            For Each point In vertices
                entities.AddEntity(point)
            Next


            ' Each area takes its four lines as a closed loop. In the ring areas only the first
            ' line gets subDivisionsU and only the last gets subDivisionsV, while the other two
            ' get 0. A shared edge such as 8–11 is created again, reversed, for the neighbouring
            ' area rather than reused.
            surfaceLines.Add(New GeomLine(vertices(0), vertices(1), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(1), vertices(8), 0))
            surfaceLines.Add(New GeomLine(vertices(8), vertices(11), 0))
            surfaceLines.Add(New GeomLine(vertices(11), vertices(0), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next

            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))
            ' The area just added holds its own array of the four lines, so clearing the list only
            ' readies it for the next loop.
            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(11), vertices(8), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(8), vertices(2), 0))
            surfaceLines.Add(New GeomLine(vertices(2), vertices(5), 0))
            surfaceLines.Add(New GeomLine(vertices(5), vertices(11), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(5), vertices(2), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(2), vertices(9), 0))
            surfaceLines.Add(New GeomLine(vertices(9), vertices(10), 0))
            surfaceLines.Add(New GeomLine(vertices(10), vertices(5), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(10), vertices(9), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(9), vertices(3), 0))
            surfaceLines.Add(New GeomLine(vertices(3), vertices(4), 0))
            surfaceLines.Add(New GeomLine(vertices(4), vertices(10), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

            surfaceLines.Clear()
            ' The inner quadrilateral uses 2 × subDivisionsV on 6–0 and 4–6 because its edge 0–5
            ' is also covered by two ring areas, along 11–0 and 5–11, with V each. For V = 3 both
            ' totals come to 6.
            surfaceLines.Add(New GeomLine(vertices(6), vertices(0), subDivisionsV * 2))
            surfaceLines.Add(New GeomLine(vertices(0), vertices(5), 0))
            surfaceLines.Add(New GeomLine(vertices(5), vertices(4), 0))
            surfaceLines.Add(New GeomLine(vertices(4), vertices(6), subDivisionsV * 2))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

        End If
        Return entities
    End Function


    ''' <summary>
    ''' Describes a quarter of a square plate of half-width halfWidth around a hole whose points 0,
    ''' 5 and 4 lie at distance radius from the origin. It uses two four-line groups ({4, 4}) that
    ''' meet along the diagonal 2–5, and returns Nothing unless both sizes are positive.
    ''' </summary>
    Private Function SquarePlateCircleHole(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal halfWidth As Double, ByVal radius As Double) As GeometryLines
        If halfWidth > 0 And radius > 0 Then
            Dim vertices(7, 2) As Double
            vertices(0, 0) = radius
            vertices(1, 0) = halfWidth
            vertices(2, 0) = halfWidth
            vertices(2, 1) = halfWidth
            vertices(3, 1) = halfWidth
            vertices(4, 1) = radius
            ' radius * 2 / √8 equals radius / √2, so point 5 lies at distance radius on the 45°
            ' line, like points 0 and 4 on the axes.
            vertices(5, 0) = radius * 2 / Math.Sqrt(8)
            vertices(5, 1) = radius * 2 / Math.Sqrt(8)

            vertices(7, 2) = 1

            ' As in CirclePlate, only the rows with third index 7 (rows 3 and 7) carry nonzero
            ' angles, here −π/4.
            Dim lineVertices(,) As Integer = { _
                {0, 1, 0, subDivisionsU}, _
                {1, 2, 0, subDivisionsV}, _
                {2, 5, 0, 0}, _
                {6, 5, 7, 0}, _
                {5, 2, 0, subDivisionsU}, _
                {2, 3, 0, subDivisionsV}, _
                {3, 4, 0, 0}, _
                {6, 4, 7, 0}}
            Dim meshDirections As Integer() = {4, 4}
            Return New GeometryLines(vertices, lineVertices, New Double() {0, 0, 0, -Math.PI / 4, 0, 0, 0, -Math.PI / 4}, meshDirections)
        End If
    End Function

    ''' <summary>
    ''' Entity form of the square plate with an octagonal hole, where octHalfWidth is the distance
    ''' from the origin to the hole sides through points 0 and 4. The four areas fill the ring out
    ''' to the square, and an empty GeometryLines is returned when either size is not positive.
    ''' </summary>
    Private Function SquarePlateOctagonHole(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal squareHalfWidth As Double, ByVal octHalfWidth As Double) As GeometryLines
        Dim entities As New GeometryLines
        If squareHalfWidth > 0 And octHalfWidth > 0 Then
            Dim vertices As New List(Of GeomPoint)
            Dim surfaceLines As New List(Of IGeomEntity1D)

            vertices.Add(New GeomPoint(New VectorDouble(octHalfWidth, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(squareHalfWidth, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(squareHalfWidth, squareHalfWidth, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, squareHalfWidth, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, octHalfWidth, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(octHalfWidth * 2 / Math.Sqrt(8), octHalfWidth * 2 / Math.Sqrt(8), 0)))

            vertices.Add(New GeomPoint(New VectorDouble(0, 0, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(0, 0, 1)))
            ' Points 8 and 9 are the midpoints of the square's right and top edges, splitting the
            ' outer boundary so each ring area has one outer side.
            vertices.Add(New GeomPoint(New VectorDouble(squareHalfWidth, squareHalfWidth / 2, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(squareHalfWidth / 2, squareHalfWidth, 0)))
            ' (o(√2−1), o) and (o, o(√2−1)) average to (o/√2, o/√2), which is point 5, so 11–5–10
            ' is one straight hole side; with o = 1 its ends are at 0.414.
            vertices.Add(New GeomPoint(New VectorDouble(octHalfWidth * (Math.Sqrt(2) - 1), octHalfWidth, 0)))
            vertices.Add(New GeomPoint(New VectorDouble(octHalfWidth, octHalfWidth * (Math.Sqrt(2) - 1), 0)))

            For Each point In vertices
                entities.AddEntity(point)
            Next

            surfaceLines.Add(New GeomLine(vertices(0), vertices(1), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(1), vertices(8), 0))
            surfaceLines.Add(New GeomLine(vertices(8), vertices(11), 0))
            surfaceLines.Add(New GeomLine(vertices(11), vertices(0), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next

            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))
            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(11), vertices(8), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(8), vertices(2), 0))
            surfaceLines.Add(New GeomLine(vertices(2), vertices(5), 0))
            surfaceLines.Add(New GeomLine(vertices(5), vertices(11), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(5), vertices(2), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(2), vertices(9), 0))
            surfaceLines.Add(New GeomLine(vertices(9), vertices(10), 0))
            surfaceLines.Add(New GeomLine(vertices(10), vertices(5), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

            surfaceLines.Clear()
            surfaceLines.Add(New GeomLine(vertices(10), vertices(9), subDivisionsU))
            surfaceLines.Add(New GeomLine(vertices(9), vertices(3), 0))
            surfaceLines.Add(New GeomLine(vertices(3), vertices(4), 0))
            surfaceLines.Add(New GeomLine(vertices(4), vertices(10), subDivisionsV))
            For Each line In surfaceLines
                entities.AddEntity(line)
            Next
            entities.AddEntity(New GeomArea(New IGeomEntity1D() {surfaceLines(0), surfaceLines(1), surfaceLines(2), surfaceLines(3)}))

        End If
        Return entities
    End Function

    ''' <summary>
    ''' Describes a three-line region: the x axis from the origin to point 1, a row from 0 to 1
    ''' using point 3 with angle π/2, and the segment from point 2 on the y axis back to the origin.
    ''' Returns Nothing for a non-positive radius.
    ''' </summary>
    Private Function CircularPlateConcentric(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal radius As Double) As GeometryLines
        If radius > 0 Then
            Dim vertices(3, 2) As Double
            vertices(1, 0) = radius
            vertices(2, 1) = radius
            vertices(3, 2) = 1

            Dim lineVertices(,) As Integer = { _
                {0, 1, 0, subDivisionsU}, _
                {0, 1, 3, subDivisionsV}, _
                {2, 0, 0, 0}}
            Return New GeometryLines(vertices, lineVertices, New Double() {0, Math.PI / 2, 0}, New Integer() {3})
        End If
    End Function

    ''' <summary>
    ''' Describes one octant of a sphere surface from the equator at points 0 and 1 up to the rim of
    ''' a hole around the z axis, as a single four-line group. Returns Nothing when radius is not
    ''' positive.
    ''' </summary>
    Private Function SphereWithHole(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal radius As Double) As GeometryLines
        If radius > 0 Then
            Dim holeHalfAngle As Double = Math.PI / 10
            ' With the half-angle π/10 (18°), the rim sits at height r·cos 18° ≈ 0.951r with
            ' radius r·sin 18° ≈ 0.309r. Points 2 and 3 therefore lie on the sphere, since 0.309²
            ' + 0.951² ≈ 1, and point 6 is the rim centre.
            Dim holeAtZ As Double = radius * Math.Cos(holeHalfAngle)
            Dim holeR As Double = radius * Math.Sin(holeHalfAngle)

            Dim vertices(6, 2) As Double
            vertices(0, 0) = radius
            vertices(1, 1) = radius
            vertices(2, 1) = holeR
            vertices(2, 2) = holeAtZ
            vertices(3, 0) = holeR
            vertices(3, 2) = holeAtZ

            vertices(5, 2) = 1
            vertices(6, 2) = holeAtZ

            Dim lineVertices(,) As Integer = { _
                {4, 0, 5, subDivisionsV}, _
                {4, 1, 0, subDivisionsU}, _
                {6, 2, 4, subDivisionsV}, _
                {4, 3, 1, subDivisionsU}}

            ' The subdivisionsV rows get π/2, while the subdivisionsU rows get π/2 − 18° = 72°,
            ' the angle at the centre between the equator and the hole rim.
            Return New GeometryLines(vertices, lineVertices, New Double() {Math.PI / 2, Math.PI / 2 - holeHalfAngle, Math.PI / 2, Math.PI / 2 - holeHalfAngle}, New Integer() {4})
        End If
    End Function

    ''' <summary>
    ''' Describes one octant of a sphere surface as three rows, each with angle π/2, joining axis
    ''' points 1, 2 and 3 (all at distance radius) around the origin. Returns Nothing for a
    ''' non-positive radius, and cmdApply_Click later moves the mesh nodes onto the sphere.
    ''' </summary>
    Private Function Sphere(ByVal subDivisionsU As Integer, ByVal subDivisionsV As Integer, ByVal radius As Double) As GeometryLines
        If radius > 0 Then
            Dim vertices(3, 2) As Double
            vertices(1, 0) = radius
            vertices(2, 1) = radius
            vertices(3, 2) = radius

            Dim lineVertices(,) As Integer = { _
                {0, 3, 2, subDivisionsU}, _
                {0, 1, 3, subDivisionsV}, _
                {0, 2, 1, subDivisionsU}}
            Return New GeometryLines(vertices, lineVertices, New Double() {Math.PI / 2, Math.PI / 2, Math.PI / 2}, New Integer() {3})
        End If
    End Function

    ''' <summary>
    ''' Only the two square plates with holes (indices 3 and 4) read Value2Control in
    ''' cmdApply_Click, so the editor is enabled just for them. An index of −1 matches no case and
    ''' leaves the state as it was.
    ''' </summary>
    Private Sub Common_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstShapes.SelectedIndexChanged
        Select Case lstShapes.SelectedIndex
            Case 0, 1, 2, 5, 6
                Value2Control.Enabled = False
            Case 3, 4
                Value2Control.Enabled = True
        End Select

    End Sub

    Private Sub frmMeshGenerator_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Indices 5 and 6 exist only when ExtraPlateMeshes is set, so Sphere and SphereWithHole
        ' cannot be chosen otherwise.
        If ExtraPlateMeshes Then

            lstShapes.Items.Add("Sphere")
            lstShapes.Items.Add("Sphere with 18 degree hole")

        End If

        ' Defaults are 1.0 for the first size and 0.5 for the second, so the square plates start
        ' with a hole size half of the plate half-width.
        AddFormulaEditorControl(Controls, Value1Control, txtParam1Locator, QuantityType.First, 1.0, LoadComponentEditorSimple.StyleType.ValueEditor)
        AddFormulaEditorControl(Controls, Value2Control, txtParam2Locator, QuantityType.First, 0.5, LoadComponentEditorSimple.StyleType.ValueEditor)

        ' Setting the index raises SelectedIndexChanged, so Common_Changed runs and disables
        ' Value2Control for the first shape. It comes after both editors are added because
        ' Common_Changed uses Value2Control.
        lstShapes.SelectedIndex = 0

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub


    Private WithEvents Value1Control As LoadComponentEditorSimple
    Private WithEvents Value2Control As LoadComponentEditorSimple

    Private Sub cmdApply_Click(sender As Object, e As System.EventArgs) Handles cmdApply.Click

        ' The undo snapshot is taken before the merges below change Project.ModelerModel.
        Project.SaveForUndo()

        Dim result As ModelData
        Dim model As ModelData
        Dim numNodesBefore As Integer
        Dim numElementsBefore As Integer
        Dim subDivisionsU As Integer = Convert.ToInt32(numSubDivU.Value)
        Dim subDivisionsV As Integer = Convert.ToInt32(numSubDivV.Value)
        model = Project.ModelerModel
        Dim meshGeom As GeometryLines
        ' An index with no case leaves meshGeom as Nothing, as does a table-based shape function
        ' given a non-positive size, and the check below then skips meshing.
        Select Case lstShapes.SelectedIndex
            Case 0
                meshGeom = CirclePlate(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant)
            Case 1
                meshGeom = CircularPlateConcentric(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant)
            Case 2
                meshGeom = OctagonPlate(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant)
            Case 3
                meshGeom = SquarePlateCircleHole(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant, Value2Control.NativeValueConstant)
            Case 4

                meshGeom = SquarePlateOctagonHole(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant, Value2Control.NativeValueConstant)
            Case 5
                meshGeom = Sphere(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant)
            Case 6
                meshGeom = SphereWithHole(subDivisionsU, subDivisionsV, Value1Control.NativeValueConstant)
        End Select

        ' The shape is meshed into a fresh model, and that model's mesh is then copied into the
        ' project model once per checked quadrant.
        result = Project.CreateNewModel
        If meshGeom IsNot Nothing Then
            meshGeom.GenerateMesh(chkQuadraticElements.Checked, result)
        End If


        If lstShapes.SelectedIndex = 5 Or lstShapes.SelectedIndex = 6 Then
            For i As Integer = 1 To result.NumNodes
                ' For a sphere of radius R, the ring through a node at height z has radius √(R² −
                ' z²); for example, R = 1 and z = 0.6 give 0.8. Math.Abs keeps the root real if
                ' |z| slightly exceeds R, and node i (numbered from 1) is then fitted to that
                ' radius about the Z axis through the origin.
                Dim radius As Double = Math.Sqrt(Math.Abs(Math.Pow(Value1Control.NativeValueConstant, 2) - Math.Pow(result.Mesh.Z(i), 2)))
                FitToCylinderRadial(result, i, radius, VectorDouble.UnitAxis(AxisType.Z), New VectorDouble)
            Next
        End If

        ' These counts mark where the new nodes and elements begin, and they drive the zoom
        ' points, MergeByElements and the final selection.
        numNodesBefore = model.Mesh.NumberOfNodes
        numElementsBefore = model.Mesh.NumberOfElements

        ' Each checked box merges another full copy of result.Mesh. With no box checked nothing is
        ' added, and the zoom below is skipped.
        If chkQuadrant1.Checked Then
            model.Mesh.MergeFrom(result.Mesh, Nothing)
        End If

        If chkQuadrant2.Checked Then
            Dim nodesInList As New List(Of Integer)
            ' The numbers the copy will receive are computed before MergeFrom raises the count;
            ' for example, a model with 100 nodes and a 40-node result gives 101–140. Only those
            ' nodes are passed to MirrorAboutPlane.
            For nodeNum As Integer = model.NumNodes + 1 To model.NumNodes + result.NumNodes
                nodesInList.Add(nodeNum)
            Next
            model.Mesh.MergeFrom(result.Mesh, Nothing)
            MirrorAboutPlane(model, AxisType.X, nodesInList, New VectorDouble, False, False)
        End If

        If chkQuadrant3.Checked Then
            Dim nodesInList As New List(Of Integer)
            For nodeNum As Integer = model.NumNodes + 1 To model.NumNodes + result.NumNodes
                nodesInList.Add(nodeNum)
            Next
            model.Mesh.MergeFrom(result.Mesh, Nothing)
            ' This copy is mirrored about both axes in turn, while quadrants 2 and 4 each use a
            ' single axis.
            MirrorAboutPlane(model, AxisType.X, nodesInList, New VectorDouble, False, False)
            MirrorAboutPlane(model, AxisType.Y, nodesInList, New VectorDouble, False, False)
        End If

        If chkQuadrant4.Checked Then
            Dim nodesInList As New List(Of Integer)
            For nodeNum As Integer = model.NumNodes + 1 To model.NumNodes + result.NumNodes
                nodesInList.Add(nodeNum)
            Next
            model.Mesh.MergeFrom(result.Mesh, Nothing)
            MirrorAboutPlane(model, AxisType.Y, nodesInList, New VectorDouble, False, False)
        End If

        Dim createdCoords As New List(Of VectorDouble)
        ' Coordinates of every node added by the merges are gathered before MergeByElements runs.
        For nodeNum As Integer = numNodesBefore + 1 To model.Mesh.NumberOfNodes
            createdCoords.Add(model.Mesh.Coordinates(nodeNum))
        Next

        MeshTools.MergeByElements(model, New List(Of Integer), numElementsBefore, New SlowThreadBgw)
        If createdCoords.Count > 0 Then
            Project.DisplayInfo.FitPointsToScreen(createdCoords)
        End If

        DefaultUnitSystem.SuggestUnits(Value1Control, Value2Control)

        ' Enumerable.Range(start, count) selects elements numElementsBefore + 1 through
        ' model.NumElements; for example, 50 before and 90 after selects 51–90.
        model.NamedSelections.SelectElementsOrNodes(model, Enumerable.Range(numElementsBefore + 1, model.NumElements - numElementsBefore))

        ' The redraw comes last, after the merges, the zoom and the selection are done.
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

 
End Class
