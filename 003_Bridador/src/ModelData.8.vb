' Builds and caches per-element geometric data for a finite element model, and answers a few
' questions about solver and topology. ElementPoses creates one pose per element and fills it in
' fixed stages: offsets, orientations, released DOFs, then shell normals. In the offset and
' orientation stages, per-element mesh values are applied before selection-based properties, so a
' property that reaches an already-set element is reported as a conflict instead of overriding it.
' ElementMass, AABBs and InternalEdgeFace read the mesh through the Element wrapper. NodeEdgeSet
' is a compact linked-list set of undirected node pairs.
Imports SlimDX
Imports SlimDX.Direct3D11

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>Returns spatially position-dependent element properties, including offset and orientation.</summary>
    ''' <remarks>If orientationConflicts is provided, it is cleared and the orientation properties that conflict with
    ''' per-element orientations are added to it. Likewise for offsetConflicts.</remarks>
    Public Function ElementPoses(Optional orientationConflicts As List(Of spElementOrientation) = Nothing,
                                 Optional offsetConflicts As List(Of spElementOffset) = Nothing) As List(Of ElementPose)
        '
        CommonCode.GraphicsTimer?.BeginSection("Allocate poses")
        '
        Dim result As List(Of ElementPose)
        ' Capacity is NumElements + 1 because slot 0 holds Nothing, so result(elemId) indexes
        ' directly by the 1-based element ID.
        result = New List(Of ElementPose)(NumElements + 1)
        result.Add(Nothing)
        For elemId As Integer = 1 To NumElements
            result.Add(New ElementPose())
        Next
        '
        CommonCode.GraphicsTimer?.EndSection()
        '
        '--- offset ---
        '
        If offsetConflicts IsNot Nothing Then offsetConflicts.Clear()
        ' Used as a set of element IDs that already have an offset; the stored value 0 carries no
        ' meaning.
        Dim offsetDone As New Dictionary(Of Integer, Integer)
        '
        '--- shell offsets above node ---
        '
        CommonCode.GraphicsTimer?.BeginSection("Per-element shell offsets")
        ' Per-element shell offsets run first, so any later offset property touching the same
        ' element is treated as a conflict and does not replace this value.
        For elemId As Integer = 1 To NumElements
            Dim offsetUVW As Double = Mesh.Element(elemId).ShellOffset.NativeValue
            If offsetUVW <> 0.0 AndAlso Element(elemId).IsShell() Then
                result(elemId).OffsetUVW = New VectorDouble(0.0, 0.0, offsetUVW)
                offsetDone(elemId) = 0
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        '--- offset properties ---
        '
        CommonCode.GraphicsTimer?.BeginSection("Offset properties")
        ' Each unsuppressed offset property is applied to every element of its named selection, in
        ' collection order.
        For Each offset As spElementOffset In SelectionProperties.UnsuppressedItems(Of spElementOffset)()
            Dim conflict As Boolean = False
            '
            If offset.CoordSystem = spElementOffset.CoordinatesType.Global Then
                ' And binds tighter than Or here, so this reads as (Static3D And Internal) Or
                ' Mystran; with Mystran, global offsets apply whatever the analysis type.
                If AnalysisType = Bridador.AnalysisTypeType.Static3D And Solver = Bridador.SolverType.Internal Or
                   Solver = Bridador.SolverType.Mystran Then
                    For Each elemId As Integer In NamedSelections.ElementsInSelection(Me, False, offset.GetNamedSelection)
                        Dim elem As ElementWrapper = [Element](elemId)
                        ' Only two-node beam elements take global offsets; each end node's
                        ' undeformed coordinate is passed through the property's Offset to give
                        ' that end's offset.
                        If elem.Shape = Bridador.ShapeType.LINE2 AndAlso elem.IsBeam() Then
                            ' The first property to reach an element wins. A later one sets
                            ' OffsetError, and once OffsetError is true every further attempt also
                            ' conflicts. Example: element 7 has a shell offset of 0.2 from the
                            ' mesh, and an element-coordinate property also selects it; the
                            ' property is flagged and element 7 keeps 0.2.
                            If Not offsetDone.ContainsKey(elemId) And Not result(elemId).OffsetError Then
                                result(elemId)(1) = offset.Offset(elem.GetCoordinatesNonDeformed(1, Nothing))
                                result(elemId)(2) = offset.Offset(elem.GetCoordinatesNonDeformed(2, Nothing))
                                offsetDone(elemId) = 0
                            Else
                                conflict = True
                                result(elemId).OffsetError = True
                            End If
                        End If
                    Next
                End If
                '
            ElseIf offset.CoordSystem = spElementOffset.CoordinatesType.Element Then
                For Each elemId As Integer In NamedSelections.ElementsInSelection(Me, False, offset.GetNamedSelection)
                    If [Element](elemId).IsShell() Then
                        ' Only the Z component of the property's offset is used, stored as an
                        ' offset along the shell's W direction, matching the per-element case
                        ' above.
                        Dim offsetUVW As Double = offset.Offset(Nothing).Z
                        If Not offsetDone.ContainsKey(elemId) And Not result(elemId).OffsetError Then
                            result(elemId).OffsetUVW = New VectorDouble(0.0, 0.0, offsetUVW)
                            offsetDone(elemId) = 0
                        Else
                            conflict = True
                            result(elemId).OffsetError = True
                        End If
                    End If
                Next
            End If
            '
            If conflict And offsetConflicts IsNot Nothing Then
                offsetConflicts.Add(offset)
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        '--- orientation  ---
        '
        If orientationConflicts IsNot Nothing Then orientationConflicts.Clear()
        '
        CommonCode.GraphicsTimer?.BeginSection("Per-element orientations")
        ' Per-element mesh orientations are set before orientation properties, so a property
        ' reaching an element whose Way is no longer DefaultWay counts as a conflict.
        For elemId As Integer = 1 To NumElements
            Dim elemOri As ElemOrientation = Mesh.Element(elemId).PerElementOrientation
            If elemOri.OrientationWay <> OrientationType.DefaultWay Then
                result(elemId).SetOrientation(elemOri.OrientationWay, elemOri.VectorU, elemOri.VectorV,
                                              elemOri.AngleWithUnit.NativeValue)
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        CommonCode.GraphicsTimer?.BeginSection("Orientation properties")
        For Each ori As spElementOrientation In SelectionProperties.UnsuppressedItems(Of spElementOrientation)()
            Dim conflict As Boolean = False
            For Each elemId As Integer In NamedSelections.ElementsInSelection(Me, False, ori.GetNamedSelection)
                Dim elem As ElementWrapper = [Element](elemId)
                ' An element counts as free only while its Way is still DefaultWay and it has no
                ' earlier orientation error; the first property to reach it sets the orientation.
                If result(elemId).Way = OrientationType.DefaultWay And Not result(elemId).OrientationError Then
                    ' The current pose is passed in, so the property can base its orientation on
                    ' offsets already applied above.
                    Dim orient As ElementPose = ori.GetOrientation(elem, result(elemId))
                    result(elemId).SetOrientation(orient.Way, orient.U, orient.V, orient.Angle)
                Else
                    conflict = True
                    result(elemId).OrientationError = True
                End If
            Next
            If conflict And orientationConflicts IsNot Nothing Then
                orientationConflicts.Add(ori)
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        '--- release DOFs ----------------
        '
        CommonCode.GraphicsTimer?.BeginSection("DOF releases")
        ' Released DOFs are applied after offsets and orientations, with each flexible joint
        ' writing into the shared result list in collection order.
        For Each flexibleJoint As spFlexibleJoint In SelectionProperties.UnsuppressedItems(Of spFlexibleJoint)()
            flexibleJoint.ApplyReleasedDofs(Me, result)
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        '--- shell normals ----------------
        '
        CommonCode.GraphicsTimer?.BeginSection("Shell normals")
        ' Despite the variable name, this holds every element ID; shells are picked out by the
        ' IsFlat test on each shape.
        Dim shellElemIds As Integer() = AllElementIds()
        For Each elemId As Integer In shellElemIds
            If ElementWrapper.IsFlat(Mesh.Element(elemId).Shape) Then
                Dim element As ElementWrapper = Me.Element(elemId)
                ' In 3D, normals come from the element geometry or from the model's preset, one
                ' per vertex. In 2D, every vertex gets the unit Z axis.
                If Is3D() Then
                    If ShellNormalPreset = ShellNormalPresetType.Default Then
                        Dim normals As VectorDouble()
                        ' normals starts unassigned and is filled by DefaultNormals; it is read
                        ' from index 1 up to the vertex count.
                        CurvedShell.DefaultNormals(element, normals)
                        For vert As Integer = 1 To element.Etype
                            result(elemId).ShellNormal(vert) = normals(vert)
                        Next
                    Else
                        For vert As Integer = 1 To element.Etype
                            result(elemId).ShellNormal(vert) =
                                CurvedShell.NormalPreset(element.GetCoordinatesNonDeformed(vert, Nothing),
                                                         ShellNormalPreset)
                        Next
                    End If
                Else
                    For vert As Integer = 1 To element.Etype
                        result(elemId).ShellNormal(vert) = VectorDouble.UnitAxis(Bridador.AxisType.Z)
                        ' Shell normals do not matter for 2D elements
                    Next
                End If
            End If
        Next
        CommonCode.GraphicsTimer?.EndSection()
        '
        Return result
    End Function ' ElementPoses

    Public ReadOnly Property InitialConditionsActive() As Boolean
        Get
            Return _InitialConditionsActive
        End Get
    End Property

    ''' <summary>
    ''' Shell mass comes from a CurvedShell built from the pose, which the Using block disposes. For
    ''' other elements, simple density gives volume times rho, a Mass material gives its fixed mass,
    ''' and any other density type falls through to 0.
    ''' </summary>
    Public Function ElementMass(elemId As Integer, pose As ElementPose) As Double
        Dim mat As MaterialProperties = [Element](elemId).MaterialNeverNone()
        If [Element](elemId).IsShell() Then
            Using shell As CurvedShell = CurvedShell.Create(Element(elemId), pose, Nothing)
                Return shell.Mass
            End Using
        Else
            Select Case mat.DensityType()
                Case MaterialTypeType.SimpleDensity
                    Dim rho As Double = mat.Prop(MaterialProp.FirstDensity)
                    Return ElementVolume(elemId, pose, False) * rho
                Case MaterialTypeType.Mass
                    Return mat.Prop(MaterialProp.Mass)
            End Select
        End If
        Return 0.0
    End Function

    ''' <summary>
    ''' Lazily built cache indexed by element ID, with slot 0 unused; once filled, this method never
    ''' rebuilds it.
    ''' </summary>
    Dim _AABBs() As AxisAlignedBoundingBox
    Public Function AABBs() As AxisAlignedBoundingBox()
        ' Boxes are only available on solution models; any other model throws.
        If Not IsSolution Then Throw New Exception("E102324")
        If _AABBs Is Nothing Then
            ReDim _AABBs(Mesh.NumberOfElements)
            For elemId As Integer = 1 To Mesh.NumberOfElements
                _AABBs(elemId) = New AxisAlignedBoundingBox
                ' scale node coords in case there are imperfections
                Dim element As New ElementWrapper(Mesh, elemId, Nothing)
                For vert As Integer = 1 To element.Etype
                    _AABBs(elemId).AddPoint(element.GetCoordinatesNonDeformed(vert, Nothing))
                Next
                ' The 1.5 scale is applied after every vertex has been added, so it enlarges the
                ' finished box rather than individual points.
                _AABBs(elemId).Scale(1.5)
            Next
        End If
        Return _AABBs
    End Function

    Private Structure FaceSphere
        Dim Center As SlimDX.Vector3
        Dim RadiusSquared As Single
    End Structure ' FaceSphere

    ''' <summary>
    ''' Fast method to determine in a face separates two solid elements.
    ''' </summary>
    ''' <returns>
    ''' True if there is a neighbour to the face.  False if this is a surface face or a solid model has a gap in this
    ''' area.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function InternalEdgeFace(faceId As AFace) As Boolean
        ' Only faces with ID below 5 on flat elements are examined; any other face returns False
        ' immediately, even if another element shares it.
        If faceId.FaceID < 5 AndAlso [Element](faceId.ElemID).IsFlat() Then
            ' Quick test for most common case of a face with only one edge
            For Each adjacentFace As AFace In Mesh.AdjacentFaces(faceId, False)
                ' Faces of the same element are skipped so that an element never counts as its own
                ' neighbour.
                If adjacentFace.ElemID = faceId.ElemID Then Continue For
                ' AndAlso binds tighter than OrElse. A neighbour therefore counts if it is face 5
                ' or 6 of a flat element, or any face of a volume element.
                If (adjacentFace.FaceID = 5 Or adjacentFace.FaceID = 6) AndAlso [Element](adjacentFace.ElemID).IsFlat() _
                    OrElse [Element](adjacentFace.ElemID).IsVolume Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Sub SetColoredLinesDone()
        ColoredLinesDone = True
    End Sub

    Public Sub SetActiveTimeValue(timeNative As Double)
        TimeSteps.ActiveTimeValue(TimeStepSettings) = timeNative
    End Sub

    ''' <summary>
    ''' Called after all elements have been defined in FEResults.
    ''' Sets the maximum nodes per element in this model's field variables and results
    ''' collections.
    ''' </summary>
    Public Sub SetMaxElementNodes()
        ' Starting at 0 means a model with no real elements passes 0 to all three collections.
        Dim maxEtype As Integer = 0
        For Each elemId As Integer In AllRealElementIds()
            maxEtype = Math.Max(maxEtype, [Element](elemId).Etype)
        Next
        ' The same maximum is pushed to field variables, time steps and modes so that their
        ' per-element node storage agrees.
        FieldVariables.SetMaxElementNodes(maxEtype)
        TimeSteps.SetMaxElementNodes(maxEtype)
        Modes.SetMaxElementNodes(maxEtype)
    End Sub

    ''' <summary>Mystran and Radioss don't support the shell thickness model used by Internal, CCX and CodeAster.
    ''' If SuperThickShells is false, then Mystran and Radioss behavior is used.</summary>
    Public ReadOnly Property SuperThickShells() As Boolean
        Get
            ' Solvers not listed here fall through to False, the same behaviour as Mystran and
            ' Radioss.
            Select Case Solver
                Case SolverType.Internal
                    Return True
                Case SolverType.CCX
                    Return True
                Case SolverType.CodeAster
                    Return True
                Case SolverType.Mystran
                    Return False
                Case SolverType.Radioss
                    Return False
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Edges are stored as singly linked lists in parallel arrays, keyed by the smaller node of
    ''' each pair. Index 0 acts as the list terminator, so entries start at 1.
    ''' </summary>
    Private Class NodeEdgeSet
        ' a set of edges that definitely belongs to the same FaceEdgeGroup, so there's no need to 
        ' track adjacent element with each node

        ' num nodes could go over 1M, so Dictionary is too costly in time and storage
        ' assume max possible node number is known, enabling arrays

        Private ReadOnly Head() As Integer ' index to first entry for each node, 1-indexed like nodes, zero if node not used

        Private OtherNode() As Integer ' index to other node
        Private NextEntry() As Integer ' index to next entry for this node

        Private Count As Integer ' number of entries stored so far

        ''' <summary>
        ''' Head gets an upper bound of maxNodeId, so node IDs up to maxNodeId index it directly; a
        ''' larger node ID fails with an out-of-range index.
        ''' </summary>
        Public Sub New(maxNodeId As Integer, initialCapacity As Integer)
            ReDim Head(maxNodeId)
            ReDim OtherNode(initialCapacity)
            ReDim NextEntry(initialCapacity)
        End Sub

        ''' <summary>
        ''' Returns True when the edge is new and False when it is already present. Both
        ''' orientations map to the same key, so Add(5,2) files node 5 under Head(2), and a later
        ''' Add(2,5) finds it and returns False.
        ''' </summary>
        Public Function Add(node1 As Integer, node2 As Integer) As Boolean
            Dim smallNode As Integer
            Dim largeNode As Integer

            If node1 < node2 Then
                smallNode = node1
                largeNode = node2
            Else
                smallNode = node2
                largeNode = node1
            End If

            ' search edge
            Dim nextPos As Integer
            nextPos = Head(smallNode)
            Do While nextPos <> 0
                If OtherNode(nextPos) = largeNode Then
                    Return False
                End If
                nextPos = NextEntry(nextPos)
            Loop

            ' add edge
            Count += 1
            ' Arrays grow by doubling past the current count. Example: with initialCapacity 4, the
            ' fifth edge makes Count 5, and both arrays are resized to an upper bound of 10.
            If Count > OtherNode.GetUpperBound(0) Then
                ReDim Preserve OtherNode(Count * 2)
                ReDim Preserve NextEntry(Count * 2)
            End If
            OtherNode(Count) = largeNode
            ' The new entry is pushed onto the front of the small node's list, so lookups scan the
            ' newest edges first.
            NextEntry(Count) = Head(smallNode)
            Head(smallNode) = Count
            Return True
        End Function
    End Class
End Class ' ModelData
