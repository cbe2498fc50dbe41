' Answers model-level questions for solver setup, display and picking: which element shapes a
' solver accepts, which nodes are shown, where the model's extent lies and which element faces lie
' on the outside. The outside-face lists are computed once from element adjacency and cached in
' the fields below, and FacesToRender, PickFaceByPoint and BuildFaceOctree all build on them.
' ClearSolution sets those caches back to Nothing, so they are rebuilt on next use. Picking checks
' each face against a bounding sphere cached per face before it tests the face's triangles against
' the ray.
Imports System.Text
Imports System.Runtime.InteropServices

Partial Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Cached outside faces of only the visible elements; built on first call of
    ''' OutsideFacesConsideringHidden and reset by ClearSolution.
    ''' </summary>
    Private OutsideFaceListConsideringHidden As List(Of AFace)
    ''' <summary>
    ''' Cached outside faces with every element counted as present; built by OutsideFacesWholeModel
    ''' and reset by ClearSolution.
    ''' </summary>
    Private OutsideFaceListWholeModel As List(Of AFace)
    ''' <summary>
    ''' Octree of outside faces, built lazily by the FaceTree property through BuildFaceOctree.
    ''' </summary>
    Private _FaceTree As Octree
    ''' <summary>
    ''' Picking spheres keyed by face, filled on the first PickFaceByPoint call from that call's
    ''' face list; a later face with no entry makes picking throw.
    ''' </summary>
    Private FaceSpheres As Dictionary(Of AFace, FaceSphere)

#Region "Solution related"
    ''' <summary>Returns whether the named solver (including internal) supports the given shape for the current analysis type</summary>
    Public Function ShapeAllowed(ShapeID As ShapeType) As Boolean

        ' A solver/analysis pair with no matching case falls through every Select and reaches the
        ' final Return False.
        Select Case Solver()
            Case SolverType.Internal
                'Internal is old code, leave it as is
                Select Case AnalysisType
                    Case AnalysisTypeType.DynResp2D, AnalysisTypeType.MinCode
                        If ShapeID = ShapeType.LINE2 Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                    Case AnalysisTypeType.DynRespAxi, AnalysisTypeType.StaticAxi, AnalysisTypeType.HelmholtzAcoustic2D
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                    Case AnalysisTypeType.Buckling3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Static3D, AnalysisTypeType.DCCurrent3D
                        'simplify shape functions to truss before adding quadratic beam
                        If ShapeID = ShapeType.LINE2 Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                    Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                        If ElementWrapper.IsLine(ShapeID) Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                    Case AnalysisTypeType.HelmholtzAcoustic3D
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                    Case AnalysisTypeType.Nonlinear3D
                        If ShapeID = ShapeType.LINE2 Then Return True
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                End Select

            Case SolverType.CCX
                Select Case AnalysisType
                    Case AnalysisTypeType.DynResp2D, AnalysisTypeType.MinCode
                        If ShapeID = ShapeType.LINE2 Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                    Case AnalysisTypeType.DynRespAxi, AnalysisTypeType.StaticAxi
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                    Case AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Static3D
                        If ElementWrapper.IsLine(ShapeID) Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                    Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                        If ShapeID = ShapeType.LINE3 Then Return True
                        If ElementWrapper.IsFlat(ShapeID) Then Return True
                        If ElementWrapper.IsVolume(ShapeID) Then Return True
                End Select

            Case SolverType.Radioss
                Select Case AnalysisType
                    Case AnalysisTypeType.NonlinearDynResp3D
                        ' Radioss accepts only this fixed list of shapes, and only for nonlinear
                        ' dynamic response.
                        If (ShapeID = ShapeType.LINE2) Or (ShapeID = ShapeType.TRI3) Or (ShapeID = ShapeType.QUAD4) Or (ShapeID = ShapeType.TET4) Or (ShapeID = ShapeType.PYR5) Or (ShapeID = ShapeType.WEDGE6) Or (ShapeID = ShapeType.HEX8) Or (ShapeID = ShapeType.TET10) Or (ShapeID = ShapeType.TET10Advanced) Then Return True
                End Select

            Case SolverType.Mystran
                Select Case AnalysisType
                    Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Buckling3D
                        If (ShapeID = ShapeType.LINE2) Or (ShapeID = ShapeType.TRI3) Or (ShapeID = ShapeType.QUAD4) Or (ShapeID = ShapeType.TET4) Or (ShapeID = ShapeType.TET10) Or (ShapeID = ShapeType.WEDGE6) Or (ShapeID = ShapeType.WEDGE15) Or (ShapeID = ShapeType.HEX8) Or (ShapeID = ShapeType.TET10Advanced) Then Return True
                End Select
            Case SolverType.CodeAster
                Select Case AnalysisType
                    Case AnalysisTypeType.Nonlinear3D
                        If (ShapeID = ShapeType.LINE2) Or (ShapeID = ShapeType.TRI6) Or (ShapeID = ShapeType.QUAD8) Then Return True
                End Select
        End Select

        Return False

    End Function

    Public Function AutoMergeTolerance() As Double
        ' The tolerance is relative to model size. For example, a bounding-box diagonal of 10
        ' gives a merge tolerance of 1e-6.
        Dim Tolerance As Double = 0.0000001
        Return LongestDimension() * Tolerance
    End Function
    Public Function LongestDimension() As Double
        ' Passing True includes invisible nodes, so the result does not change when items are
        ' hidden. The coordinates come from NodeCoordinatesDisplay, the display positions.
        Return BoundingBox(True).DiagonalSize
    End Function

    Public Function NodeAndPointCoordinates(includeInvisible As Boolean) As IList(Of VectorDouble)
        ' Each BeginSection needs a matching EndSection on the same timer; the null-conditional
        ' calls make timing optional.
        CommonCode.GraphicsTimer?.BeginSection("NodeAndPointCoordinates")

        Dim nodeCoords As List(Of VectorDouble) = New List(Of VectorDouble)(NumNodes)

        CommonCode.GraphicsTimer?.BeginSection("Visibility")
        Dim visibilities() As Byte = Nothing
        ' The visibility array is only needed when hidden nodes are filtered out, so it is skipped
        ' otherwise.
        If Not includeInvisible Then visibilities = NodeVisibilityStates()
        CommonCode.GraphicsTimer?.EndSection()

        CommonCode.GraphicsTimer?.BeginSection("Node loop")
        For node = 1 To NumNodes
            ' The Byte is used as a Boolean: states 1 (unused) and 2 (on a visible element) count
            ' as shown, and 0 counts as hidden.
            If includeInvisible OrElse visibilities(node) Then
                nodeCoords.Add(NodeCoordinatesDisplay(node))
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()

        CommonCode.GraphicsTimer?.EndSection()

        Return nodeCoords
    End Function

    ''' <summary>
    ''' Works in two passes. The first marks every node of each element; the second resolves those
    ''' marks against each node's own clipped flag, producing 0, 1 or 2 per node.
    ''' </summary>
    Public Function NodeVisibilityStates() As Byte()

        'nodeShow(), indexed from 1
        '     0) Node is only on hidden elements or is hidden itself (don't show it)
        '     1) Node is not used by any element and is not hidden itself
        '     2) Node is on a visible element and not hidden itself

        Dim nodeShow(NumNodes()) As Byte

        ' State 3 is temporary and means the node has so far been seen only on clipped or hidden
        ' elements. A visible element always overwrites it with 2, so the order of elements does
        ' not matter.
        For ElemIndex = 1 To NumElements
            Dim Elem As ElementImplementation = Mesh.Element(ElemIndex)

            If Not Elem.Clipped AndAlso Components.Visible(Elem.ComponentId) Then
                ' Elem.EType is used as the number of nodes on the element, and Elem(Node) gives
                ' the global node number.
                For Node = 1 To Elem.EType
                    nodeShow(Elem(Node)) = 2
                Next
            Else
                For Node = 1 To Elem.EType
                    Select Case nodeShow(Elem(Node))
                        Case 0
                            nodeShow(Elem(Node)) = 3
                        Case 2, 3
                            'Unchanged
                    End Select
                Next
            End If
        Next

        'Hidden nodes and nodes only on hidden elements are hidden, unused nodes are visible unless hidden themselves
        For Node = 1 To NumNodes
            ' For example, a node touched only by a hidden component ends at 3 and becomes 0,
            ' while a node touched by nothing stays 0 and becomes 1 unless it is clipped.
            Select Case nodeShow(Node)
                Case 2
                    If Mesh.Clipped(Node) Then nodeShow(Node) = 0
                Case 3
                    nodeShow(Node) = 0
                Case Else
                    nodeShow(Node) = If(Mesh.Clipped(Node), CByte(0), CByte(1))
            End Select
        Next

        Return nodeShow
    End Function

    Public Function BoundingBox(includeInvisible As Boolean, Optional allNodesNeverDeformed As Boolean = False) As AxisAlignedBoundingBox
        ' This branch uses the undeformed mesh coordinates of all node ids and ignores
        ' includeInvisible.
        If allNodesNeverDeformed Then
            Dim box As New AxisAlignedBoundingBox
            For Each Node In AllNodeIds()
                box.AddPoint(Mesh.Coordinates(Node))
            Next
            Return box

        Else
            ' The default branch measures displayed coordinates, limited to visible nodes unless
            ' includeInvisible is True.
            Return CommonUtilities.BoundingBox(NodeAndPointCoordinates(includeInvisible))
        End If
    End Function

    Public Function OutsideFacesConsideringHidden() As List(Of AFace)
        ' An element hidden here does not shield its neighbours' faces, so faces next to hidden
        ' elements count as outside.
        If OutsideFaceListConsideringHidden Is Nothing Then
            'Consider only the visible elements for checking to see whether a face is outside or internal
            Dim ElementVisible As New ArrayDictionary(Of Boolean)(NumElements)
            For Elem = 1 To NumElements
                ElementVisible(Elem) = Element(Elem).Visible
            Next
            OutsideFaceListConsideringHidden = FindOutSideFaces(ElementVisible)
        End If
        Return OutsideFaceListConsideringHidden
    End Function

    ''' <summary>List of faces to render, either only those on line elements or only those on the other elements, counting their facets and vertices</summary>
    Public Function FacesToRender(displayInfo As ViewSettings, beams As Boolean, ByRef numberOfFacets As Integer, Optional ByRef numberOfVertices As Integer = Nothing) As List(Of AFace)
        ' Faces arrive grouped by element because FindOutSideFaces adds them element by element.
        ' This lets the loop below fetch the element only when the element id changes.
        Dim FacesOneList As List(Of AFace) = OutsideFacesConsideringHidden()

        numberOfFacets = 0
        numberOfVertices = 0
        Dim FacesInThisGroup As New List(Of AFace)

        Dim Elem As ElementWrapper = Nothing
        'Degenerate flat element thickness
        Dim DegenerateThickness As Double

        For Each Face In FacesOneList
            If Elem Is Nothing OrElse Elem.ElemId <> Face.ElemID Then
                Elem = Element(Face.ElemID)
                ' The rendered thickness is only meaningful for flat elements; other shapes use 0,
                ' which the skip test below does not read for them.
                DegenerateThickness = If(Elem.IsFlat, Elem.RenderedThickness(displayInfo, False), 0)
            End If
            ' For a flat element rendered with zero thickness, faces numbered below 5 are left out
            ' of both lists and are not counted.
            If Elem.IsFlat AndAlso Face.FaceID < 5 AndAlso DegenerateThickness = 0 Then Continue For

            ' A beam face can render as several facets; its vertices are counted only when element
            ' surfaces are shown.
            If beams And Elem.IsLine Then
                Dim Facets = BeamSection.NumberOfFacetsOnFace(Elem, Face.FaceID)
                numberOfFacets += Facets
                If displayInfo.ShowElementSurfaces Then numberOfVertices += ElementFacesForRendering.VerticesOnBeamFace(Elem, Face.FaceID, Facets)

                FacesInThisGroup.Add(Face)
                Continue For
            End If
            ' Non-line faces count as exactly one facet each, and each adds its face vertex count.
            If Not beams And Not Elem.IsLine Then
                numberOfFacets += 1
                numberOfVertices += ElementFacesForRendering.VerticesOnFace(Elem, Face.FaceID)

                FacesInThisGroup.Add(Face)
            End If
        Next
        Return FacesInThisGroup
    End Function

    Public Function OutsideFacesWholeModel() As List(Of AFace)
        If OutsideFaceListWholeModel Is Nothing Then
            ' Marking every element allowed makes the adjacency test count every neighbour, so
            ' only the outer skin of the whole mesh remains.
            Dim allElementsVisible As New ArrayDictionary(Of Boolean)(NumElements)
            For Elem = 1 To NumElements
                allElementsVisible(Elem) = True
            Next
            OutsideFaceListWholeModel = FindOutSideFaces(allElementsVisible)
        End If
        Return OutsideFaceListWholeModel
    End Function

    ''' <summary>
    ''' A face of a volume element is outside when no other allowed element shares it. Flat and line
    ''' elements contribute all of their faces. Elements not allowed contribute nothing and, through
    ''' HasAdjacentElements, do not cover their neighbours' faces.
    ''' </summary>
    Public Function FindOutSideFaces(allowedElements As ArrayDictionary(Of Boolean)) As List(Of AFace)
        Dim FacesInModel As New List(Of AFace)

        For Elem = 1 To NumElements
            If allowedElements(Elem) Then
                Dim NewElem As ElementWrapper = Element(Elem)
                If NewElem.IsVolume Then
                    For Each Face In NewElem.FaceIDs
                        'If this face has an adjacent element then do not add it and look for another face
                        If Not HasAdjacentElements(New AFace(Elem, Face), allowedElements) Then FacesInModel.Add(New AFace(Elem, Face))
                    Next
                Else
                    'If elem is not a volume then we know it doesn't have any adjacent elements
                    For Each Face In Element(Elem).FaceIDs
                        FacesInModel.Add(New AFace(Elem, Face))
                    Next
                End If
            End If
        Next

        Return FacesInModel

    End Function

    ''' <summary>
    ''' Returns True on the first matching neighbour. Adjacent faces that belong to the same
    ''' element, or to an element not allowed, are ignored.
    ''' </summary>
    Public Function HasAdjacentElements(givenFace As AFace, allowedElements As ArrayDictionary(Of Boolean)) As Boolean

        Dim Result As Boolean = False
        For Each AdjacentFace In Mesh.AdjacentFaces(givenFace, False)
            If AdjacentFace.ElemID <> givenFace.ElemID AndAlso allowedElements(AdjacentFace.ElemID) Then
                Result = True
                Exit For
            End If
        Next

        Return Result

    End Function

    ''' <summary>
    ''' Builds a text report of differences between this model's solution and TrialModel's. Field
    ''' variables, modes and time steps each append their own differences, separated by Spacer.
    ''' </summary>
    Public Function CompareSolution(TrialModel As ModelData, ByRef CorrectMatch As Boolean) As String

        Dim RB As New StringBuilder
        Dim Spacer As String = vbNewLine + vbTab

        RB.Append(FieldVariables.CompareSolution(TrialModel.FieldVariables, Spacer, False))
        RB.Append(Modes.CompareSolution(TrialModel.Modes, Spacer, HasCyclicSymmetry))

        RB.Append(TimeSteps.CompareSolution(TrialModel.TimeSteps, NumNodes, Spacer))
        ' An empty mesh is reported as text, so it counts as a mismatch below.
        If NumNodes = 0 Or NumElements = 0 Then RB.Append("  No nodes and elements")

        ' A report that is empty, or whose first text after leading whitespace is a "Solving time"
        ' line, counts as a match. CorrectMatch is only ever set to False here, so the caller must
        ' pass it in as True.
        If RB.Length = 0 Or RB.ToString.TrimStart.StartsWith("Solving time") Then
            RB.Append("  OK")
        Else
            CorrectMatch = False
        End If

        Return RB.ToString

    End Function

    ' Computes the signed volume of the tet passed, positive if node 4 is "behind" the face 123, i.e. face 123 is pointing outwards.
    ' Negative tet volume happens for solid elements when solving nodes are in the wrong order - do TetMesh before solving.
    Private Function SignedVolumeTet(Node1 As Integer, Node2 As Integer, Node3 As Integer, Node4 As Integer) As Double

        ' Each column holds one node as homogeneous coordinates (x, y, z, 1). The determinant of
        ' that matrix is six times the signed tetrahedron volume, so dividing by 6 gives the
        ' volume, and the minus sign sets the sign convention described above.
        Dim Mat As New SlimDX.Matrix
        Mat.M11 = Mesh.X(Node1)
        Mat.M21 = Mesh.Y(Node1)
        Mat.M31 = Mesh.Z(Node1)
        Mat.M41 = 1

        Mat.M12 = Mesh.X(Node2)
        Mat.M22 = Mesh.Y(Node2)
        Mat.M32 = Mesh.Z(Node2)
        Mat.M42 = 1

        Mat.M13 = Mesh.X(Node3)
        Mat.M23 = Mesh.Y(Node3)
        Mat.M33 = Mesh.Z(Node3)
        Mat.M43 = 1

        Mat.M14 = Mesh.X(Node4)
        Mat.M24 = Mesh.Y(Node4)
        Mat.M34 = Mesh.Z(Node4)
        Mat.M44 = 1

        Return -Mat.Determinant / 6

    End Function

    Public Sub ClearSolution()
        ' The outside-face caches must be dropped here so they are rebuilt for the new mesh.
        OutsideFaceListConsideringHidden = Nothing
        OutsideFaceListWholeModel = Nothing
        _FieldVariableGroup = Nothing

        InstantiateSolutionVariables()

        SolverMessages = Nothing

        SelectionProperties.Clear()
        InitialConditions.Clear()

        'NamedSelections.Clear deletes everything named. NamedSelecitons.ClearCurrent only resets the current children.
        NamedSelections.ClearCurrent()

        'NamedSelections.Clear also clears all registered named selections
        NamedSelections.Clear()

        SolutionWarnings.Clear()
        ' The mesh is cleared before the components are deleted.
        ClearMesh()

        ' Always deletes index 0, once per component present at the start, so the loop stays valid
        ' as the list shrinks.
        For CompID = 0 To Components.Count - 1
            DeleteComponent(0)
        Next

        Materials = New MaterialCollection

        ' After the model data is emptied, the overlays and labels are removed and every view is
        ' refreshed.
        frmMain.RemoveTextBoxOverlay()
        GraphicsLabels.Clear()
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)

    End Sub
#End Region

#Region "Picking"
    'Looks for the closest element face to the camera that is being displayed at the given screen point.
    Public Function PickFaceByPoint(displayInfo As ViewSettings, X As Single, Y As Single, Optional ByRef triangle As TriangleIntersection = Nothing) As AFace?
        ' Fixed vertex buffer of 1001 entries; MakeFaceForPicking enlarges it when a face needs
        ' more.
        Dim VertIndex As Integer = 0
        Dim Vertexes(1000) As SlimDXCommon.VertexPositionNormalColorTexture2

        ' The hit with the greatest _Dist wins. _Dist is measured along Normal, which points
        ' opposite to depth, so a greater value is nearer the camera.
        Dim BestDepth As Single = Single.MinValue
        Dim BestFace As AFace? = Nothing

        Dim faceList As New List(Of AFace)
        For Each Face In OutsideFacesConsideringHidden()
            ' Faces for which InternalEdgeFace returns True are left out before the spheres are
            ' built and before any ray test.
            If Not InternalEdgeFace(Face) Then faceList.Add(Face)
        Next

        ' Deformation is switched on only for the duration of picking, so the spheres and
        ' triangles use deformed positions; it is switched off again before returning.
        DeformEnabled = True

        If FaceSpheres Is Nothing Then
            FaceSpheres = New Dictionary(Of AFace, FaceSphere)
            For Each Face In faceList
                Dim Elem = Element(Face.ElemID)

                'Calculate the spheres needed to be able to pick the faces quickly
                Dim faceSphereSquared As FaceSphere = Nothing

                Dim FaceStuffForPicking = Elem.Face(Face.FaceID)
                ' The sphere is centred on the first face node. Its radius is the greatest
                ' distance from that node to any other face node.
                Dim Center = FaceStuffForPicking.Coordinates(1, True)
                Dim Radius As Double = 0

                For Point = 2 To FaceStuffForPicking.NumFaceNodes
                    Radius = Math.Max(Radius, FaceStuffForPicking.Coordinates(Point, True).DistanceFrom(Center))
                Next
                If Elem.IsFlat Then
                    Dim thickness As Double = Elem.MaterialNeverNone().CalcProp(MaterialProp.thickness)
                    ' Flat elements grow the sphere by the absolute offset from the pose plus half
                    ' the material thickness, so the drawn slab stays inside it.
                    Radius += Math.Abs(DisplayCache.Pose(Face.ElemID).OffsetUVW.Z) + (thickness / 2)
                ElseIf Elem.IsLine Then
                    Dim BeamRadius = (New BeamSection(Elem.MaterialNeverNone)).MaximumRadius
                    Radius += BeamRadius
                    ' Beam faces grow the sphere by the section's maximum radius plus the larger
                    ' of the first two pose vectors' magnitudes.
                    Radius += Math.Max(DisplayCache.Pose(Face.ElemID)(1).Magnitude, DisplayCache.Pose(Face.ElemID)(2).Magnitude)
                End If

                faceSphereSquared.Center = Center.ToVector3
                faceSphereSquared.RadiusSquared = CSng(Math.Pow(Radius, 2))
                FaceSpheres(Face) = faceSphereSquared
            Next
        End If


        'grab the coordinates of the nodes. Takes time to recalculate them (for beams which is the dominate element), therefore, vector is passed into the Make face function
        Dim nodeCoords As SlimDX.Vector3() = AllNodeCoordinatesSingle()

        ' Unprojects the screen point at depth 0 as the ray origin, and unprojects the screen
        ' depth axis as the ray direction.
        Dim unprojectPoint As SlimDX.Vector3 = displayInfo.UnProjectPoint(X, Y, 0.0F)
        'This is the reverse depth direction
        Dim Normal As SlimDX.Vector3 = displayInfo.UnProjectNormal(New SlimDX.Vector3(0, 0, 1))

        For Each Face In faceList
            Dim Elem = Element(Face.ElemID)

            If Not Elem.Visible Then Continue For

            Dim faceSphereSquared As FaceSphere
            Dim faceVisibleToCamera As Boolean
            If FaceSpheres.TryGetValue(Face, faceSphereSquared) Then
                'Check if the picking ray passes through the face sphere as well
                faceVisibleToCamera = SlimDX.Vector3.Cross(Normal, unprojectPoint - faceSphereSquared.Center).LengthSquared / Normal.LengthSquared < faceSphereSquared.RadiusSquared
            Else
                Throw New Exception("E239834 " & CStr(Face.ElemID) & " " & CStr(Face.FaceID))
            End If

            If Not faceVisibleToCamera Then Continue For

            'Get the faces coordinates
            VertIndex = 0
            MakeFaceForPicking(displayInfo, Face, VertIndex, Vertexes, Elem, nodeCoords, True)

            'Check each triangle on a face
            For faceFacet = 0 To VertIndex \ 3 - 1
                Dim U, V, _Dist As Single
                If CommonCode.RayTriangleIntersect(unprojectPoint, Normal, Vertexes(faceFacet * 3 + 0).position, Vertexes(faceFacet * 3 + 1).position, Vertexes(faceFacet * 3 + 2).position, U, V, _Dist) Then
                    ' Only triangles facing the ray direction count, so back faces of a hit
                    ' element are not picked.
                    If CommonCode.FrontFacingTriangle(Vertexes(faceFacet * 3 + 0).position, Vertexes(faceFacet * 3 + 1).position, Vertexes(faceFacet * 3 + 2).position, Normal) Then
                        'We've found an intersected triangle
                        If _Dist > BestDepth Then
                            BestDepth = _Dist
                            BestFace = Face
                            ' Keeps the triangle's vertices and the barycentric U and V of the
                            ' best hit for the caller.
                            triangle = New TriangleIntersection
                            triangle.Vertices(0) = Vertexes(faceFacet * 3 + 0).position
                            triangle.Vertices(1) = Vertexes(faceFacet * 3 + 1).position
                            triangle.Vertices(2) = Vertexes(faceFacet * 3 + 2).position
                            triangle.U = U
                            triangle.V = V
                        End If
                    End If
                End If
            Next

        Next

        DeformEnabled = False

        Return BestFace
    End Function

    Private ReadOnly Property FaceTree(displayInfo As ViewSettings) As Octree
        Get
            ' The tree is built once, using the displayInfo of the first access; later calls
            ' return it whatever view settings they pass.
            If _FaceTree Is Nothing Then BuildFaceOctree(displayInfo)
            Return _FaceTree
        End Get
    End Property

    Private Sub BuildFaceOctree(displayInfo As ViewSettings)
        Dim VertIndex As Integer
        Dim Vertexes(1000) As SlimDXCommon.VertexPositionNormalColorTexture2
        Dim faceList As List(Of AFace) = OutsideFacesConsideringHidden()

        Dim nodeCoords As SlimDX.Vector3() = AllNodeCoordinatesSingle()

        'Find the bounding box for the octree
        Dim MinX As Double = Single.MaxValue
        Dim MinY As Double = Single.MaxValue
        Dim MinZ As Double = Single.MaxValue

        Dim MaxX As Double = Single.MinValue
        Dim MaxY As Double = Single.MinValue
        Dim MaxZ As Double = Single.MinValue

        For Each Face In faceList
            Dim Elem = Element(Face.ElemID)
            VertIndex = 0
            ' Beam faces are drawn only when surfaces are shown; otherwise they produce no
            ' vertices and do not affect the bounds.
            If displayInfo.ShowElementSurfaces Or Not (Elem.Shape = ShapeType.LINE2 Or Elem.Shape = ShapeType.LINE3) Then
                'Grab the coordinates of the nodes. Takes time to recalculate them (for beams which is the dominate element),
                'therefore, vector is passed into the Make face function
                ElementFacesForRendering.MakeAnElementFace(Me, displayInfo, Elem, DisplayCache.Pose(Face.ElemID), VertIndex, 0, Nothing, Nothing, 0, Face.FaceID, Vertexes, nodeCoords, False, False, Nothing)
            End If
            For vertex = 0 To VertIndex - 1
                Dim vert = Vertexes(vertex).position
                MinX = Math.Min(MinX, vert.X)
                MinY = Math.Min(MinY, vert.Y)
                MinZ = Math.Min(MinZ, vert.Z)

                MaxX = Math.Max(MaxX, vert.X)
                MaxY = Math.Max(MaxY, vert.Y)
                MaxZ = Math.Max(MaxZ, vert.Z)
            Next
        Next

        'Make octree bounding box 
        Dim halfLength As Single = CSng(Math.Max(Math.Max(MaxX - MinX, MaxY - MinY), MaxZ - MinZ))
        Dim Center As New SlimDX.Vector3(CSng((MaxX + MinX) / 2), CSng((MaxY + MinY) / 2), CSng((MaxZ + MinZ) / 2))
        _FaceTree = New Octree(Center, halfLength)

        For Each Face In faceList
            Dim Elem = Element(Face.ElemID)
            VertIndex = 0
            If displayInfo.ShowElementSurfaces Or Not (Elem.Shape = ShapeType.LINE2 Or Elem.Shape = ShapeType.LINE3) Then
                ElementFacesForRendering.MakeAnElementFace(Me, displayInfo, Elem, DisplayCache.Pose(Face.ElemID), VertIndex, 0, Nothing, Nothing, 0, Face.FaceID, Vertexes, nodeCoords, False, False, Nothing)
            End If


            ' Every face is added, including beam faces that have zero vertices when surfaces are
            ' hidden; VertIndex limits how much of the shared buffer each face reads.
            _FaceTree.TestAndAdd(New OctreeGeometricThingFace(Face, Vertexes, VertIndex))
        Next
        ' Split is called once, after every face has been added.
        _FaceTree.Split()
    End Sub

    Private Sub MakeFaceForPicking(displayInfo As ViewSettings, theFace As AFace, ByRef vertexIndex As Integer, ByRef faceVertices() As SlimDXCommon.VertexPositionNormalColorTexture2,
                                   thisElement As ElementWrapper, nodeCoords As SlimDX.Vector3(), extraThick As Boolean)
        ' Holds thick-line edge vertices. MakeAnElementFace writes straight into faceVertices, and
        ' this list is appended after them.
        Dim faceVertices_ As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)

        ' For beams, surfaces are drawn only when element surfaces are shown, and a 10-wide edge
        ' line is added only for face 1 when wireframe or model edges are on.
        If thisElement.Shape = ShapeType.LINE2 Or thisElement.Shape = ShapeType.LINE3 Then
            If displayInfo.ShowElementSurfaces Then
                Dim Facets As Integer
                ElementFacesForRendering.MakeAnElementFace(Me, displayInfo, thisElement, DisplayCache.Pose(thisElement.ElemId), vertexIndex, 0, Nothing, Facets, 0, theFace.FaceID, faceVertices, nodeCoords, False, False, Nothing)
            End If
            If displayInfo.WireFrame Or displayInfo.ModelEdges Then
                If theFace.FaceID = 1 Then
                    ElementFacesForRendering.MakeElementEdgeWithThickLine(Me, displayInfo, faceVertices_, theFace, Function() 0, 0, 0, 0, 10)
                End If
            End If

        Else
            Dim Facets As Integer
            ' When MakeAnElementFace returns False for a face whose shape is a line, the face
            ' falls back to a 10-wide edge line so it can still be hit.
            If Not ElementFacesForRendering.MakeAnElementFace(Me, displayInfo, thisElement, DisplayCache.Pose(thisElement.ElemId), vertexIndex, 0, Nothing, Facets, 0, theFace.FaceID, faceVertices, nodeCoords, False, False, Nothing) And (thisElement.FaceShape(theFace.FaceID) = FaceShapeType.Line2 Or thisElement.FaceShape(theFace.FaceID) = FaceShapeType.Line3) Then
                ElementFacesForRendering.MakeElementEdgeWithThickLine(Me, displayInfo, faceVertices_, theFace, Function() 0, 0, 0, 0, 10)
            End If
        End If

        ' Grows the array when the extra vertices would not fit. For example, length 1001,
        ' vertexIndex 990 and 30 extra vertices gives 990 > 971, so the upper bound becomes 2062.
        If vertexIndex > faceVertices.Length - faceVertices_.Count Then ReDim Preserve faceVertices((faceVertices.Length + faceVertices_.Count) * 2)

        ' Appends the edge-line vertices after the face vertices and advances vertexIndex past
        ' them for the caller.
        For Each vertex In faceVertices_
            faceVertices(vertexIndex) = vertex
            vertexIndex += 1
        Next
    End Sub
#End Region

End Class
