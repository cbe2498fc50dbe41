' Lets the user pick mesh faces inside a screen rectangle or circle, or the nearest node under a
' cursor point. It also builds the manager tree with checks on the analysis settings, and drops
' cached geometry before rendering. Face and node picking project mesh points to screen pixels
' with the current view matrices, then ask IsPointOccluded, which casts a ray from the point
' through a face octree to see whether a visible face hides it. ManagerTreeNodes clears the
' Manager change flags that DoesItNeedToRefreshManager reads, and the import-error setters raise
' them again. PreRenderGraphics reads several change flags and clears caches from topology down to
' deformed coordinates.
Imports System.Drawing.Imaging
Imports Bridador.GeneralTools
Imports SlimDX

Partial Class ModelData
    Inherits ModelDataBase


    'behaviour of managers in general: error checking is done while the manager tree is being built
    'for an analysis settings option that is being error-checked, the ManagerCustomNode has to be passed in and must be fetched beforehand to add error messages

    Public ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Set back to False at the end of every PreRenderGraphics call; no code here sets it to True.
    ''' </summary>
    Private ColoredLinesDone As Boolean
    ''' <summary>
    ''' Discarded whenever InvalidateMeshGeometry runs.
    ''' </summary>
    Private Exploder As ExplodedView
    ''' <summary>
    ''' Built with this model; its search index is invalidated along with the deformed coordinates,
    ''' and it is cleared outright when mesh geometry is invalidated.
    ''' </summary>
    Public ClusterExpander As New NodeClusterExpander(Me)

#Region "Picking"
    ''' <summary>
    ''' For a circle, (X1, Y1) is the centre and X2 the radius in pixels, and Y2 is ignored; for a
    ''' rectangle, the four values are its bounds. A face is picked only when every front-facing
    ''' projected vertex lies inside the shape and the visibility rule for its shape passes; the
    ''' result then goes through RemoveInconvenientShellEdges.
    ''' </summary>
    Public Function PickFacesByShape(displayInfo As ViewSettings, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single, isCircle As Boolean, allowInternalFaces As Boolean) As FaceSelection


        ' Each buffer has 1001 slots (indexes 0 to 1000); MakeFaceForPicking fills
        ' ScreenCoordinates for one face, and PickCoords1 receives only that face's front-facing
        ' triangles.
        Dim ScreenCoordinates(1000) As SlimDXCommon.VertexPositionNormalColorTexture2
        Dim PickCoords1(1000) As SlimDXCommon.VertexPositionNormalColorTexture2
        Dim NumVertices As Integer
        Dim theEnd As Boolean
        Dim StartCoordinate As Vector3
        Dim ScreenCoordinate As Vector3
        Dim Result As FaceSelection = New FaceSelection()
        Dim theElement As ElementWrapper
        Dim TheFace As Integer
        Dim VectorFromCameraToNode As Vector3
        Dim NodeCoordinates() As Vector3

        ' Unprojecting the screen origin at depth -1000 gives a reference direction; once
        ' normalised, it serves as the viewing direction in the front-facing test below.
        StartCoordinate = displayInfo.UnProjectPoint(0, 0, -1000)

        ' Because this is False, the test below reduces to Not allowInternalFaces, and occlusion
        ' tests treat faces as opaque only when the view shows element faces.
        Const includeMidsurfaceQuads As Boolean = False

        'Work out which faces to consider
        Dim FacesToConsider As IList(Of AFace)
        ' When internal faces are not allowed, only outside faces are tried; otherwise every face
        ' of every visible element is a candidate.
        If Not allowInternalFaces Or includeMidsurfaceQuads Then
            FacesToConsider = OutsideFacesConsideringHidden()
        Else
            FacesToConsider = New List(Of AFace)()
            For elementId = 1 To NumElements
                If Element(elementId).Visible Then
                    For Each TheFace In Element(elementId).FaceIDs()
                        FacesToConsider.Add(New AFace(elementId, TheFace))
                    Next
                End If
            Next
        End If

        'exclude internal faces of shell elements by default so that we know which ones have been added when this method exits - we want to unselect the grouped internal faces that were added automatically 
        Dim selectedFaces As New List(Of AFace)
        For Each currentFace In FacesToConsider
            ' Faces that InternalEdgeFace reports are never candidates, whichever list they came
            ' from.
            If Not InternalEdgeFace(currentFace) Then
                selectedFaces.Add(currentFace)
            End If
        Next

        ' Fetched once outside the loop so that every face projects from the same coordinate
        ' array.
        NodeCoordinates = AllNodeCoordinatesSingle()

        'Go through each face
        For Each face In selectedFaces
            theElement = Element(face.ElemID)
            'Get vertex coordinates
            If theElement.Visible Then
                theEnd = False
                NumVertices = 0
                Dim trianglecount = 0
                ' Fills ScreenCoordinates with a flat triangle list for this face and sets
                ' NumVertices to its length.
                MakeFaceForPicking(displayInfo, face, NumVertices, ScreenCoordinates, theElement, NodeCoordinates, False)

                ' Integer division drops any leftover vertices; for example, 7 vertices give 2
                ' triangles.
                Dim NumTriangles = NumVertices \ 3
                For TriangleNum = 0 To NumTriangles - 1
                    Dim VectorV = Vector3.Subtract(ScreenCoordinates(TriangleNum * 3 + 1).position, ScreenCoordinates(TriangleNum * 3 + 0).position)
                    Dim VectorW = Vector3.Subtract(ScreenCoordinates(TriangleNum * 3 + 2).position, ScreenCoordinates(TriangleNum * 3 + 0).position)
                    ' The cross product of two edges gives the triangle normal, and its sign
                    ' depends on vertex winding order.
                    Dim VectorAcrossPoly = Vector3.Cross(VectorV, VectorW)
                    VectorAcrossPoly.Normalize()

                    ' A dot product above 0.001 keeps triangles that face the viewer; back-facing
                    ' triangles, and triangles almost edge-on (dot within 0.001 of zero), are left
                    ' out.
                    If Vector3.Dot(VectorAcrossPoly, Vector3.Normalize(StartCoordinate)) > 0.001 Then
                        'Piece on the screen facing towards us
                        PickCoords1(trianglecount + 0) = ScreenCoordinates(TriangleNum * 3 + 0)
                        PickCoords1(trianglecount + 1) = ScreenCoordinates(TriangleNum * 3 + 1)
                        PickCoords1(trianglecount + 2) = ScreenCoordinates(TriangleNum * 3 + 2)
                        trianglecount += 3
                    End If
                Next
                ' If no triangle faces the viewer, the whole face is skipped.
                If trianglecount = 0 Then
                    theEnd = True
                End If

                'All vertices for this face
                If Not theEnd Then
                    For k = 0 To trianglecount - 1
                        ' Converts each kept vertex back to screen pixels so it can be compared
                        ' with the pick shape.
                        ScreenCoordinate = displayInfo.ProjectPoint(PickCoords1(k).position)
                        If isCircle Then
                            ' Example: with centre (100, 100) and radius 20, a vertex at (112,
                            ' 116) is sqrt(144 + 256) = 20 pixels away and counts as inside,
                            ' because the test is <=.
                            If Math.Sqrt(Math.Pow(ScreenCoordinate.X - X1, 2) + Math.Pow(ScreenCoordinate.Y - Y1, 2)) <= X2 Then
                                'OK
                            Else
                                theEnd = True
                                Exit For
                            End If
                        Else
                            ' This assumes X1 <= X2 and Y1 <= Y2; if X1 > X2, every vertex fails
                            ' the test and no face is picked.
                            If ScreenCoordinate.X < X1 Or ScreenCoordinate.X > X2 Or ScreenCoordinate.Y < Y1 Or ScreenCoordinate.Y > Y2 Then
                                theEnd = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If Not theEnd Then
                    ' For two-node line elements, the face is kept once 5 vertices in a row are
                    ' unoccluded; any occluded vertex resets the run to zero.
                    If theElement.Shape = ShapeType.LINE2 Then
                        Dim NumVisible = 0
                        theEnd = True
                        For k = 0 To trianglecount - 1
                            If Not IsPointOccluded(displayInfo, PickCoords1(k).position.X, PickCoords1(k).position.Y, PickCoords1(k).position.Z, includeMidsurfaceQuads) Then
                                NumVisible += 1
                            Else
                                NumVisible = 0
                            End If
                            If NumVisible >= 5 Then
                                theEnd = False
                                Exit For
                            End If
                        Next
                    ElseIf theElement.FaceShape(face.FaceID) = FaceShapeType.Line2 Then
                        ' Even-index and odd-index visible vertices are counted separately and
                        ' never reset; 3 in either group is enough to keep the face.
                        Dim NumVisibleA = 0
                        Dim NumVisibleB = 0
                        theEnd = True
                        For k = 0 To trianglecount - 1
                            If Not IsPointOccluded(displayInfo, PickCoords1(k).position.X, PickCoords1(k).position.Y, PickCoords1(k).position.Z, includeMidsurfaceQuads) Then
                                If k Mod 2 = 0 Then
                                    NumVisibleB += 1
                                Else
                                    NumVisibleA += 1
                                End If
                            End If
                            If NumVisibleB >= 3 Or NumVisibleA >= 3 Then
                                theEnd = False
                                Exit For
                            End If
                        Next
                    ElseIf theElement.FaceShape(face.FaceID) = FaceShapeType.Line3 Then
                        ' For three-node line faces, 6 unoccluded vertices in total are needed,
                        ' and they need not be consecutive.
                        Dim NumVisible = 0
                        theEnd = True
                        For k = 0 To trianglecount - 1
                            If Not IsPointOccluded(displayInfo, PickCoords1(k).position.X, PickCoords1(k).position.Y, PickCoords1(k).position.Z, includeMidsurfaceQuads) Then
                                NumVisible += 1
                            End If
                            If NumVisible >= 6 Then
                                theEnd = False
                                Exit For
                            End If
                        Next
                    Else
                        ' For all other faces, a single occluded vertex rejects the face.
                        For k = 0 To trianglecount - 1
                            If IsPointOccluded(displayInfo, PickCoords1(k).position.X, PickCoords1(k).position.Y, PickCoords1(k).position.Z, includeMidsurfaceQuads) Then
                                theEnd = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If Not theEnd Then
                    Result.Add(face)
                End If
            End If
        Next

        Result.RemoveInconvenientShellEdges(Me)

        Return Result

    End Function

    ''' <summary>
    ''' Uses display coordinates and does not assume faces are opaque, so the result is False
    ''' whenever the view hides element faces.
    ''' </summary>
    Public Function IsNodeOccluded(displayInfo As ViewSettings, nodeId As Integer) As Boolean
        Dim pos = NodeCoordinatesDisplay(nodeId).ToVector3
        Return IsPointOccluded(displayInfo, pos.X, pos.Y, pos.Z, False)
    End Function

    ''' <summary>
    ''' Casts a ray from the point along the view direction, unprojected from screen +Z, and reports
    ''' whether it hits a triangle of a visible element further than a small tolerance away. If
    ''' faces are hidden and not assumed opaque, it returns False straight away.
    ''' </summary>
    Private Function IsPointOccluded(displayInfo As ViewSettings, x As Single, y As Single, z As Single, assumeFacesAreOpaque As Boolean) As Boolean
        If displayInfo.ElementFacesAreVisible OrElse assumeFacesAreOpaque Then
            Dim pos As Vector3
            pos.X = x
            pos.Y = y
            pos.Z = z
            Dim dir = displayInfo.UnProjectNormal(New Vector3(0, 0, 1))
            Dim rayIntersects As New List(Of OctreeGeometricThingFace)()
            ' Octree candidates are copied into a list before the per-triangle tests.
            For Each thing As OctreeGeometricThingFace In FaceTree(displayInfo).RayIntersection(pos, dir)
                rayIntersects.Add(thing)
            Next
            Dim isoccluded As Boolean = False
            For Each face In rayIntersects
                ' Faces of hidden elements never block a point.
                If Not Element(face.FaceId.ElemID).Visible Then
                    Continue For
                End If
                ' A ray test against the face's bounding box comes first, so most candidates are
                ' ruled out before any triangle test.
                If face.RayAabbIntersection(pos, dir) Then
                    Dim Vertices = face.Vertices
                    For triangleindex As Integer = 0 To Vertices.Length \ 3 - 1
                        Dim triangle0 = Vertices(triangleindex * 3 + 0).position
                        Dim triangle1 = Vertices(triangleindex * 3 + 1).position
                        Dim triangle2 = Vertices(triangleindex * 3 + 2).position
                        Dim temp1 As Single = 0
                        Dim temp2 As Single = 0
                        Dim distance As Single
                        If CommonCode.RayTriangleIntersect(pos, dir, triangle0, triangle1, triangle2, temp1, temp2, distance) Then
                            'we only need to check the q > 0 criterion as u and v are already known to fall within the triangle for it to intersect.
                            'means the face is between the camera and the point, blocking it.
                            'we are only considering meshes that fit within the settings of the SlimDX single-precision floating point format, which supports numbers of relative size (maximum to minimum) of up to 10^8 before lower order bits begin to fail.
                            'Multiply the maximum distance by this number to estimate the minimum distance to accept as a false positive (e.g. rounding/tolerance issue) if points are too close to each other to be represented individually at the displayed size.
                            Dim tol = FaceTree(displayInfo).OverallWidth * 0.00000001
                            ' Example: an overall width of 1000 gives a tolerance of 1e-5. Hits
                            ' closer than this are ignored, so a vertex that lies on its own face
                            ' (distance near zero) is not reported as hidden by that face.
                            If distance > tol Then
                                isoccluded = True
                                Exit For
                            End If
                        End If
                    Next
                    If isoccluded Then
                        Exit For
                    End If
                End If
            Next
            Return isoccluded
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the id of the nearest visible, unoccluded node within PointPickRadius pixels of (X,
    ''' Y), or 0 if none is found or there is no graphics device.
    ''' </summary>
    Public Function PickNodeByPoint(displayInfo As ViewSettings, X As Single, Y As Single, Optional onlyDeselectedNodes As Boolean = False) As Integer

        CommonCode.EventTimer?.BeginSection("PickNodeByPoint")

        Dim bestdistance As Single 'Find a node that has coordinates that match the numbers passed in. PointPickRadius is the maximum deviation in pixels from the start point. If nothing found, returns zero
        ' The best distance starts at the squared radius and a node must be strictly closer.
        ' Example: with a radius of 5, a node 3 pixels across and 4 down scores 25 and is not
        ' picked; one at (3, 3) scores 18 and is picked.
        bestdistance = CSng(Math.Pow(CommonCode.PointPickRadius, 2))
        PickNodeByPoint = 0

        ' Held True only while nodes are scanned and set back to False before the method returns.
        DeformEnabled = True

        If CommonCode.SlimDXDevice IsNot Nothing Then

            Dim viewport = CommonCode.SlimDXDevice.Viewport
            Dim NodeCoordinates = AllNodeCoordinatesSingle()
            Dim viewmatrix = displayInfo.WorldViewProj

            Dim widtho2 = viewport.Width * 0.5F
            Dim heighto2 = viewport.Height * 0.5F
            Dim coordx As Single = viewport.X
            Dim coordy As Single = viewport.Y

            For i = 1 To NumNodes
                Dim coord = NodeCoordinates(i)

                'Equivalent to SlimDX.Vector3.TransformCoordinate(coord, viewmatrix)
                Dim ww = 1.0F / (coord.X * viewmatrix.M14 + coord.Y * viewmatrix.M24 + coord.Z * viewmatrix.M34 + viewmatrix.M44)
                ' Projects to normalised device X and maps the range -1..1 onto the viewport.
                ' Example: with a width of 800, NDC 0 lands at pixel 400 plus the viewport's X
                ' offset.
                Dim DisplayX = (1.0F + (coord.X * viewmatrix.M11 + coord.Y * viewmatrix.M21 + coord.Z * viewmatrix.M31 + viewmatrix.M41) * ww) * widtho2 + coordx

                ' X is checked before Y is computed, so most nodes fail the cheap square test; the
                ' exact circular distance is only worked out for nodes inside the square.
                If Math.Abs(DisplayX - X) <= CommonCode.PointPickRadius Then
                    ' Y is flipped (1 - y) because device Y points up and screen pixels count
                    ' down.
                    Dim DisplayY = (1.0F - (coord.X * viewmatrix.M12 + coord.Y * viewmatrix.M22 + coord.Z * viewmatrix.M32 + viewmatrix.M42) * ww) * heighto2 + coordy
                    If Math.Abs(DisplayY - Y) <= CommonCode.PointPickRadius Then
                        Dim distance As Single = (DisplayX - X) * (DisplayX - X) + (DisplayY - Y) * (DisplayY - Y)
                        If distance < bestdistance Then
                            ' The costly occlusion ray test runs last, only for nodes that already
                            ' beat the current best distance.
                            If onlyDeselectedNodes AndAlso NodeSelected(i) Then
                                'skip this one
                            ElseIf NodeVisible(i) AndAlso Not IsNodeOccluded(displayInfo, i) Then
                                bestdistance = distance
                                PickNodeByPoint = i
                            End If
                        End If
                    End If
                End If
            Next
        End If
        DeformEnabled = False

        CommonCode.EventTimer?.EndSection()
    End Function

#End Region

    ''' <summary>
    ''' For a model, the root's children are returned; for a solution, the root node itself is
    ''' returned. Each section checks its own errors as it is built, and the method ends by clearing
    ''' the Manager change flags.
    ''' </summary>
    Public Function ManagerTreeNodes(theProject As ProjectClass) As List(Of TreeNode)

        'CodersLab Treeview node structure result
        Dim managerNode As ManagerCustomTreeNode

        'MAIN MODEL NODE
        '---------------

        'Make node with model name
        managerNode = New ManagerCustomTreeNode("", New ModelOperations(Me), "")
        If IsSolution Then
            managerNode.Text = "Solution"
            managerNode.ImageIndex = 14
            managerNode.SelectedImageIndex = 14
        Else
            managerNode.Text = "Model"
            managerNode.ImageIndex = 0
            managerNode.SelectedImageIndex = 0
        End If

        Dim subNode As ManagerCustomTreeNode
        ' Computed in both cases, but only a model attaches these nodes and tags them
        ' "beforegeometry".
        Dim SetupSymmetrySettingsAsSelection As List(Of TreeNode) = SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.RootTop)
        If Not IsSolution Then
            managerNode.Nodes.AddRange(SetupSymmetrySettingsAsSelection.ToArray)
            For Each z In SetupSymmetrySettingsAsSelection
                z.Tag = "beforegeometry"
            Next
        End If
        'ANALYSIS SETTINGS NODE
        '----------------------

        subNode = New ManagerCustomTreeNode("Analysis <" & ModelDataBase.AnalysisTypeName(AnalysisType) & ">", New AnalysisSettingsOperations(Me, theProject), 17, "")
        subNode.Tag = "beforegeometry"

        ' Import errors are reported on the analysis node even for a solution, although only a
        ' model attaches that node to the tree.
        If FileImportErrors.Count > 0 Then
            subNode.ReportErrorList(FileImportErrors, Me)
        End If

        If Not IsSolution Then
            managerNode.Nodes.Add(subNode)
            ' Analysis settings are checked only for a model, after the node is in the tree.
            ErrorCheckAnalysisSettings(subNode)
        End If

        'COMPONENTS NODE
        '---------------

        subNode = Components.ManagerNode(theProject, Me)
        managerNode.Nodes.Add(subNode)

        'MATERIALS NODE
        '--------------

        If Not IsSolution AndAlso My.Settings.MaterialsBranch Then
            managerNode.Nodes.AddRange(Materials.ManagerNodes(theProject, Me, False).ToArray)
        End If

        'WELDS NODE
        '--------------

        If IsSolution Then managerNode.Nodes.AddRange(theProject.SolutionObjects.ManagerTreeNodes(Me).ToArray) 'done by Model when not a solution

        'INITIAL CONDITIONS NODE
        '-----------------------

        If Not IsSolution Then managerNode.Nodes.AddRange(InitialConditions.ManagerTreeNodes(Me).ToArray) Else InitialConditions.ManagerTreeNodes(Me)

        'LOADS AND CONSTRAINTS NODE
        '--------------------------

        'Make node with icon and linked to first function in menu list
        Dim loadsNode As ManagerCustomTreeNode = New ManagerCustomTreeNode("Loads & Constraints", New LoadsAndConstraintsOperations(theProject, Me), 16, "")
        ' Whether this node is expanded follows SelectionProperties.ManagerNodeExpanded.
        If SelectionProperties.ManagerNodeExpanded Then
            loadsNode.Expand()
        End If

        loadsNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.LoadsAndConstraints).ToArray)

        If Not IsSolution Then managerNode.Nodes.Add(loadsNode)

        'NAMED SELECTIONS NODE
        '---------------------

        subNode = NamedSelections.ManagerTreeNode(theProject, Me)
        If Not IsSolution Then managerNode.Nodes.Add(subNode)
        'CCX NODE
        '---------------------

        Dim ccxNode As ManagerCustomTreeNode = New ManagerCustomTreeNode("CCX", New CcxOperations(Me), 29, "")
        If SelectionProperties.ManagerNodeExpandedCCX Then ccxNode.Expand()
        ccxNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.CCX).ToArray)

        ' Each solver-specific node is shown for a model when it belongs to the chosen solver or
        ' has child nodes of its own; Or evaluates both sides.
        If Not IsSolution AndAlso (Solver = SolverType.CCX Or ccxNode.Nodes.Count > 0) Then managerNode.Nodes.Add(ccxNode)
        'Radioss NODE
        '---------------------

        Dim radiossNode As ManagerCustomTreeNode = New ManagerCustomTreeNode("OpenRadioss", New RadiossOperations(Me), 90, "")
        If SelectionProperties.ManagerNodeExpandedRadioss Then radiossNode.Expand()
        radiossNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.Radioss).ToArray)

        If Not IsSolution AndAlso (Solver = SolverType.Radioss Or radiossNode.Nodes.Count > 0) Then managerNode.Nodes.Add(radiossNode)
        'MYSTRAN NODE
        '---------------------

        Dim mystranNode As ManagerCustomTreeNode = New ManagerCustomTreeNode("Mystran", New NastranOperations(Me), 97, "")
        If SelectionProperties.ManagerNodeExpandedNastran Then mystranNode.Expand()
        mystranNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.Nastran).ToArray)

        If Not IsSolution AndAlso (Solver = SolverType.Mystran Or mystranNode.Nodes.Count > 0) Then managerNode.Nodes.Add(mystranNode)
        'SECONDARY ANALYSIS SETTINGS

        Dim unanchoredNodes As List(Of TreeNode) = SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, SelectionPropertyCollection.SelectionPropertyTreeLocation.Root)
        If Not IsSolution Then managerNode.Nodes.AddRange(unanchoredNodes.ToArray)

        ' Read from the project's modeler model, not from this instance, so a solution tree uses
        ' the modeler's elastic supports.
        Dim hasElasticSupports = CommonCode.Project.ModelerModel.SelectionProperties.UnsuppressedItems(Of spElasticSupport)().Count > 0

        'SOLUTION OBJECTS NODES

        'FIELD VARIABLES
        '----------------------
        If TypeOf Me.FieldVariableGroup Is SolutionVariableGroupSimple And IsSolution Then
            ' The node is added only for a solution whose field variable group is the simple type;
            ' And evaluates both sides.
            managerNode.Nodes.AddRange(theProject.SolutionObjects.ManagerTreeNodesFieldMacros(FieldVariables, Me, theProject.ModelerModel, theProject.ModelerModel.StressStiffnessApply, hasElasticSupports).ToArray)
        End If

        'TIME STEPS
        '----------------------
        managerNode.Nodes.AddRange(TimeSteps.ManagerTreeNodes(Me, theProject.SolutionObjects, FieldVariableGroup Is TimeSteps, theProject.ModelerModel, theProject.ModelerModel.StressStiffnessApply, hasElasticSupports).ToArray)

        'MODES 
        '----------------------
        managerNode.Nodes.AddRange(Modes.ManagerTreeNodes(Me, theProject.SolutionObjects, theProject.ModelerModel, theProject.ModelerModel.StressStiffnessApply, hasElasticSupports).ToArray)

        ' A warning is raised only for a solution that has no nodes while the modeler uses this
        ' solver; it names the candidate fields missing from the macros the solver will generate.
        If IsSolution And theProject.ModelerModel.Solver = SolverType.CCX And NumNodes = 0 Then
            Dim macros = theProject.SolutionObjects.MacrosForSolverToGenerate(theProject.ModelerModel, True)

            'fetch list of macro fields
            Dim fieldsToReport = New List(Of FieldVariableType)
            For Each fieldType In {FieldVariableType.DisplacementMag, FieldVariableType.StressXX, FieldVariableType.ExternalForceMag, FieldVariableType.Temperature}
                ' Stress is left out for 3D eigen analyses, and temperature for mechanical ones.
                If (theProject.ModelerModel.AnalysisType = AnalysisTypeType.Eigen3D And fieldType = FieldVariableType.StressXX) OrElse
                   (theProject.ModelerModel.IsMechanical And fieldType = FieldVariableType.Temperature) Then
                    Continue For
                End If
                ' A field is reported only if its macro is valid for this analysis type and solver
                ' and the solver will not generate it.
                If SolutionObjectCollection.MacroValidity(fieldType, theProject.ModelerModel.AnalysisType, theProject.ModelerModel.Solver) Then
                    If Not macros.Contains(fieldType) Then
                        fieldsToReport.Add(fieldType)
                    End If
                End If
            Next

            Dim fieldListString As String = Nothing

            ' Joins the names with commas and uses "or" before the last one. Example: three fields
            ' give "A, B or C", two give "A or B", one gives "A".
            For Each fieldType In fieldsToReport
                If Not String.IsNullOrEmpty(fieldListString) Then
                    If fieldType = fieldsToReport(fieldsToReport.Count - 1) Then
                        fieldListString &= " or "
                    Else
                        fieldListString &= ", "
                    End If
                End If
                fieldListString &= SolutionObjectCollection.MacroDisplayName(fieldType)
            Next
            If fieldsToReport.Count > 0 Then
                managerNode.ReportError("Warning: The solver will not generate " & fieldListString & ".", ErrorSeverity.Warning)
            End If
        End If

        If IsSolution Then
            ' Each stored solution warning goes onto the root node as a warning.
            For Each warning In SolutionWarnings
                managerNode.ReportError(warning, ErrorSeverity.Warning)
            Next
        End If

        If ManagerNodeExpanded Then
            managerNode.Expand()
        End If

        Dim treeNodeList As New List(Of TreeNode)()
        If IsSolution Then
            treeNodeList.Add(managerNode)
        Else
            For Each childNode As TreeNode In managerNode.Nodes
                treeNodeList.Add(childNode)
            Next
        End If

        ' Clearing both flags means DoesItNeedToRefreshManager stays False until something else
        ' raises one of them.
        ViewChanges.Manager = False
        Mesh.ViewChanges.Manager = False
        Return treeNodeList

    End Function

    ''' <summary>
    ''' Raising the Manager flag makes the tree rebuild without the cleared errors.
    ''' </summary>
    Public Sub ClearFileImportErrorList()
        FileImportErrors.Clear()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' A Nothing argument just empties the list; either way, the Manager flag is raised so the tree
    ''' rebuilds.
    ''' </summary>
    Public Sub SetFileImportErrorList(errorMessages As IEnumerable(Of String))
        FileImportErrors.Clear()
        If errorMessages IsNot Nothing Then
            FileImportErrors.AddRange(errorMessages)
        End If
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Adds messages to the analysis node: Fatal for settings that are missing or invalid for this
    ''' solver and analysis type, and Warning for settings that are present but disallowed, or
    ''' doubtful.
    ''' </summary>
    Private Sub ErrorCheckAnalysisSettings(outlineNode As ManagerCustomTreeNode)

        If Not AnalysisTypeValidity.Useful(Solver, AnalysisType) Then
            outlineNode.ReportError("The " & SolverName(Solver) & " solver does not support this analysis type.", ErrorSeverity.Fatal)
        End If

        ' A required value that is missing is fatal; a value that is given where it is not allowed
        ' only gives a warning.
        If GlobalPropertyValidity.Required(PropID.TimePeriod, AnalysisType, Solver) Then
            If Not TimeStepSettings.HasTimePeriod Then
                outlineNode.ReportError("Time period is not specified.", ErrorSeverity.Fatal)
            End If
        ElseIf Not GlobalPropertyValidity.Allowed(PropID.TimePeriod, AnalysisType, Solver) Then
            If TimeStepSettings.HasTimePeriod Then
                outlineNode.ReportError("Time period is not allowed.", ErrorSeverity.Warning)
            End If
        End If

        If GlobalPropertyValidity.Useful(PropID.TimePeriod, AnalysisType, Solver) And _
           GlobalPropertyValidity.Useful(PropID.TimeStep, AnalysisType, Solver) Then
            ' And evaluates both sides, so TimePeriod is read even when no time period is set.
            If TimeStepSettings.HasTimePeriod And TimeStepSize > TimeStepSettings.TimePeriod Then
                outlineNode.ReportError("Time step is greater than time period.", ErrorSeverity.Fatal)
            End If
        End If

        ' Modes are also required for 2D or 3D dynamic response that uses modal response, even
        ' where the property table does not demand them.
        If GlobalPropertyValidity.Required(PropID.NumberOfModes, AnalysisType, Solver) Or ((AnalysisType = AnalysisTypeType.DynResp2D Or AnalysisType = AnalysisTypeType.DynResp3D) And ModalResponse) Then
            If NumberOfModes < 1 Then
                outlineNode.ReportError("Number of modes is not specified.", ErrorSeverity.Fatal)
            End If
        End If
        If GlobalPropertyValidity.Required(PropID.TimeStep, AnalysisType, Solver) Then
            If TimeStepSize = 0.0 Then
                outlineNode.ReportError("Time step size is not specified.", ErrorSeverity.Fatal)
            End If
        ElseIf Not GlobalPropertyValidity.Allowed(PropID.TimeStep, AnalysisType, Solver) Then
            If TimeStepSize > 0.0 Then
                outlineNode.ReportError("Time step size is not allowed.", ErrorSeverity.Warning)
            End If
        End If

        If GlobalPropertyValidity.Required(PropID.AutomaticTimeStepping, AnalysisType, Solver) And TimeStepSettings.HasTimePeriod AndAlso Not TimeStepSettings.AutomaticIncrementation Then
            outlineNode.ReportError("Automatic time stepping must be turned on.", ErrorSeverity.Fatal)
        End If
        If (AnalysisType = AnalysisTypeType.DynResp2D Or AnalysisType = AnalysisTypeType.DynResp3D Or AnalysisType = AnalysisTypeType.DynRespAxi) And Solver = SolverType.CCX And ModalResponse Then
            If TimeStepSettings.AutomaticIncrementation Then
                outlineNode.ReportError("Automatic time stepping is not allowed with mode superposition.", ErrorSeverity.Warning)
            End If
        End If

        If Not GlobalPropertyValidity.Allowed(PropID.KeepEveryNthTimeStep, AnalysisType, Solver) AndAlso CInt(TimeStepSettings.OutputTimes) = 0 Then
            outlineNode.ReportError("Generate solution at every n time steps is not allowed.", ErrorSeverity.Fatal)
        End If
        If Not GlobalPropertyValidity.Allowed(PropID.MAX, AnalysisType, Solver) AndAlso TimeStepSettings.OutputTimes = TimeStepSettingsClass.OutputTimesType.List Then
            outlineNode.ReportError("List of time points is not allowed.", ErrorSeverity.Fatal)
        End If

        If Not GlobalPropertyValidity.Allowed(PropID.ConvergenceTolerance, AnalysisType, Solver) Then
            If Not IsToleranceDefault() Then
                outlineNode.ReportError("Convergence tolerance is not allowed.", ErrorSeverity.Warning)
            End If
        End If

        If GlobalPropertyValidity.Required(PropID.EigenShiftPoint, AnalysisType, Solver) AndAlso EigenShiftPoint = 0 Then
            outlineNode.ReportError("Shift point is zero. It must be set to a value between zero and the lowest buckling factor.", ErrorSeverity.Fatal)
        End If

        ' Above 1e-6, a warning is given, but only for analyses that need iterations.
        If GlobalPropertyValidity.Allowed(PropID.ConvergenceTolerance, AnalysisType, Solver) AndAlso ConvergenceTolerance > 0.000001 AndAlso RequiresIterations() Then
            outlineNode.ReportError("Convergence tolerance of " & ConvergenceTolerance & " is high. Solution may be inaccurate. Default is " & DefaultConvergenceTolerance & ".", ErrorSeverity.Warning)
        End If

        If Femaster Then
            outlineNode.ReportError("Bridador may not work properly with the FEMaster solver.", ErrorSeverity.Warning)
        End If

        If Solver = SolverType.CodeAster Then
            outlineNode.ReportError("Code_aster is a new solver for Bridador and its behavior may change in subsequent versions.", ErrorSeverity.Warning)
        End If

    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean
        ' Or evaluates every operand, so every child's DoesItNeedToRefreshManager is called on
        ' each check.
        Return ViewChanges.Manager Or _
               Mesh.ViewChanges.Manager Or _
            NamedSelections.DoesItNeedToRefreshManager Or _
            SelectionProperties.DoesItNeedToRefreshManager Or _
            Materials.DoesItNeedToRefreshManager Or
            Components.DoesItNeedToRefreshManager Or
            InitialConditions.DoesItNeedToRefreshManager
    End Function

    Public Function GraphicsContextMenu() As ContextMenuStrip
        Return NamedSelections.ContextMenu(Me)
    End Function

    ''' <summary>
    ''' An undo snapshot is saved first. Selected nodes are deleted, then selected elements, and the
    ''' whole view is refreshed; solutions are never edited.
    ''' </summary>
    Public Sub DeleteSelectedThings_Click(sender As Object, e As EventArgs)
        If IsSolution Then Exit Sub
        CommonCode.Project.SaveForUndo()
        MeshTools.DeleteNodes(Me, SelectedNodes(False, False))
        DeleteElements(SelectedElements(False, True), True)

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Like the method above, but it deletes no nodes and passes False as DeleteElements' second
    ''' argument.
    ''' </summary>
    Public Sub DeleteSelectedElementsAndRetainNodes()
        If IsSolution Then Exit Sub
        CommonCode.Project.SaveForUndo()
        DeleteElements(SelectedElements(False, True), False)

        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' Drops the deformed and undeformed coordinate caches and the face octree that IsPointOccluded
    ''' queries, so none of them is reused after coordinates change.
    ''' </summary>
    Public Sub InvalidateDeformedCoordinates()
        DeformedCoordinates = Nothing
        DeformedCoordinatesSingle = Nothing
        UnDeformedCoordinatesSingle = Nothing
        _FaceTree = Nothing
        ClusterExpander?.InvalidateSearchIndex()
        InvalidateFaceSpheres()
    End Sub

    ''' <summary>
    ''' Geometry invalidation always includes the coordinate caches; the exploded view is discarded,
    ''' clusters are cleared, and a current element selection must recompute the faces it renders.
    ''' </summary>
    Public Sub InvalidateMeshGeometry()
        InvalidateDeformedCoordinates()

        Exploder = Nothing
        ClusterExpander.Clear()
        If NamedSelections.Current IsNot Nothing AndAlso TypeOf NamedSelections.Current Is ElementSelection Then
            CType(NamedSelections.Current, ElementSelection).InvalidateFacesToRender()
        End If
    End Sub

    ''' <summary>
    ''' Topology changes drop the model edges, both cached outside-face lists, and the contour
    ''' textures.
    ''' </summary>
    Public Sub InvalidateMeshTopology()
        DisplayCache.InvalidateModelEdges()
        OutsideFaceListConsideringHidden = Nothing
        OutsideFaceListWholeModel = Nothing
        SlimDXCommon.InvalidateContourPlotTextures()
    End Sub

    ''' <summary>
    ''' Invalidation runs in order when any model, mesh, view, material, component or field-variable
    ''' flag asks for it: topology first (only if the mesh interior changed), then geometry, then
    ''' material and component graphics. RebuiltMesh and the reset of ColoredLinesDone run on every
    ''' call.
    ''' </summary>
    Public Sub PreRenderGraphics(displayInfo As ViewSettings)
        If ViewChanges.HeavyGraphics Or ViewChanges.MeshInterior Or Mesh.ViewChanges.MeshInterior Or displayInfo.ViewChanges.HeavyGraphics Or displayInfo.ViewChanges.MeshInterior Or
           Materials.DoesItNeedToRenderGraphics Or Components.DoesItNeedToRenderGraphics Or FieldVariableGroup.DoesItNeedToRebuildMesh(IsDeformed) Or Components.DoesItNeedToRebuidMeshInterior() Then

            If displayInfo.ViewChanges.MeshInterior Or ViewChanges.MeshInterior Or Mesh.ViewChanges.MeshInterior Or Materials.DoesItNeedToRenderGraphics Or Components.DoesItNeedToRebuidMeshInterior() Then
                InvalidateMeshTopology()
                ' The mesh-interior flags on the view, model and mesh are cleared only here, once
                ' topology has been invalidated.
                displayInfo.ViewChanges.MeshInterior = False
                ViewChanges.MeshInterior = False
                Mesh.ViewChanges.MeshInterior = False
                Components.RebuiltMeshInterior()
            End If

            SlimDXCommon.InvalidateMeshGeometry()
            InvalidateMeshGeometry()
            Materials.RenderGraphics()
            Components.RenderGraphics()

            ' Only the model's HeavyGraphics flag is cleared here; the flag on
            ' displayInfo.ViewChanges is left as it is.
            ViewChanges.HeavyGraphics = False
        End If
        FieldVariableGroup.RebuiltMesh()
        ColoredLinesDone = False
    End Sub

End Class
