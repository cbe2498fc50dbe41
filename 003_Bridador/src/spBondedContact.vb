''' <summary>
''' Bonds a slave face selection to a master face selection by building multipoint constraints, and
''' also edits, saves, validates and draws that bond. GenerateMpcs projects each slave node onto a
''' master face. It interpolates the master shape-function values over the projected triangle using
''' area coordinates, then passes the weights to couple1Dof, coupleDisplacement or coupleRotation
''' according to the analysis type; ApplyMpcs feeds the result to the combiner. The bond mode and
''' the tolerance and stiffness scalars are shared state. The XML constructor or EditUI sets them,
''' and WriteLimlFile, ErrorCheck and Render read them. ChangeNamedSelections, BeingDeleted and
''' NodesOrElementsWereDeleted remove the selections this property drops or loses from the shared
''' collection.
''' </summary>
Friend Class spBondedContact
    Inherits SelectionPropertyBase0

    '**NamedSelection are recognised
    Private _MasterNamedSelection As INamedSelection
    ''' <summary>
    ''' Either selection may be Nothing; GenerateMpcs then returns an empty list and Render draws
    ''' nothing. Both fields are compared by reference in NamedSelectionWasDeleted and ErrorCheck,
    ''' so one object used for both roles is cleared from both.
    ''' </summary>
    Private _SlaveNamedSelection As INamedSelection

    ''' <summary>
    ''' Makes EditUI force its allowTimeDependence argument to False; ApplyMpcsAtTime likewise
    ''' ignores its time, so the constraints never vary over time.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False

    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Holds one mode at a time. When both the tie and elastic flags are set, in XML or in the
    ''' dialog, Elastic wins because it is assigned second.
    ''' </summary>
    Private contactType As bondType

    ''' <summary>
    ''' Both scalars are created by InstantiateValues and replaced by EditUI and ChangeUnits; only
    ''' their timeless native values are read here. A zero stiffness with Elastic is reported as
    ''' fatal by ErrorCheck, and the dialog labels a zero tolerance as automatic.
    ''' </summary>
    Private TieTolerance As LoadScalar
    Private ContactStiffness As LoadScalar

    'LimlToSolverInterface
    Public Overrides Sub ApplyMpcsAtTime(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal time As Double)
        ' The time argument is dropped; the same constraint set is produced at every time.
        ApplyMpcs(model, target)
    End Sub

    Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner)
        ' GenerateMpcs rebuilds the whole constraint set on each call, including the master face
        ' search structures, so nothing is cached between calls.
        For Each mpc In GenerateMpcs(model)
            target.AddMpc(mpc)
        Next
    End Sub

    ''' <summary>
    ''' Returns the slave faces that also occur in the master selection, in slave order. At most
    ''' maximum+1 faces are read from each selection. For example, with maximum = 2 the first loop
    ''' stops after the third distinct master face, and the second loop stops after checking the
    ''' third slave face. The default Integer.MaxValue effectively removes the limit; ErrorCheck
    ''' passes 10000 to keep the check cheap.
    ''' </summary>
    Private Function FindDuplicateFaces(Optional ByVal maximum As Integer = Integer.MaxValue) As IList(Of AFace)
        Dim count As Integer
        Dim FaceList As New List(Of AFace)
        Dim MasterFaces As New Dictionary(Of AFace, Integer)
        For Each element In _MasterNamedSelection.FacesOrdered
            ' The dictionary works as a set of master faces; the stored value 0 is never read.
            ' Repeated master faces only overwrite and do not raise the count.
            MasterFaces(element) = 0
            If MasterFaces.Count > maximum Then
                Exit For
            End If
        Next
        For Each element In _SlaveNamedSelection.FacesOrdered
            If MasterFaces.ContainsKey(element) Then
                FaceList.Add(element)
            End If
            ' The count includes slave faces that are not shared, so the limit caps work done, not
            ' the number of matches returned.
            count += 1
            If count > maximum Then
                Exit For
            End If
        Next
        Return FaceList
    End Function

    ''' <summary>
    ''' Slave faces will be projected onto their closest corresponding face on the master surface. Displacement Mpcs are defined accordingly.
    ''' </summary>
    ''' <param name="model">The model being referenced to construct the Mpcs.</param>
    Public Function GenerateMpcs(ByVal model As ModelData) As IEnumerable(Of MpcLowLevel)
        ' For each slave node, returns the constraints that tie its DOFs to the nodes of the
        ' master face it projects onto. Slave nodes with no master face found get no constraint at
        ' all.
        Dim resultMpcs As New List(Of MpcLowLevel)
        If _MasterNamedSelection IsNot Nothing And _SlaveNamedSelection IsNot Nothing Then
            ' Any face shared by master and slave aborts generation with a SolverException whose
            ' message gives the number of shared faces.
            If FindDuplicateFaces().Count > 0 Then
                Throw New SolverException(FindDuplicateFaces.Count & " " & DefaultName & " faces are common to both master and slave.")
            End If
            Dim ListOfMasterFaces As IDictionary(Of AFace, FaceWrapper) = Nothing
            Dim MasterFaceMesh As KDTree = Nothing
            ' Fills ListOfMasterFaces and MasterFaceMesh, which start as Nothing; ProjectOntoFace
            ' and the nearest-neighbour test below both need them filled first.
            ProjectNodesOntoSurface.PrepareForFindMasterFace(model, _MasterNamedSelection, ListOfMasterFaces, MasterFaceMesh)
            ' This cache starts empty and is passed to every projection in the loop, so work done
            ' for one slave node is available to the next.
            Dim AdjacentTriangles As New Dictionary(Of AFace, IList(Of FaceTriangle))
            ' Used as a set of slave node ids that also get rotational constraints; the value 0 is
            ' never read.
            Dim rotationalEdgeNodes As New Dictionary(Of Integer, Integer)
            ' Only the four 3D structural analysis types collect such nodes, so thermal, current
            ' and acoustic analyses never produce rotation constraints.
            Select Case model.AnalysisType
                Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D
                    'For rotational degree of freedom coupling in 3D
                    'If the slave face is not a solid face or an end of a beam then we can't
                    'Make MPCs to account for the rotational degrees of freedom as the normal information is unavaliable for the pertinent nodes.
                    'Nodes which have their normal information are kept in the NodesWithRotDof dictionary.
                    'If the node is on the edge of a shell and is a slave node then there shouldn't be an MPC assigned to it since it can be coupled to a master node.
                    For Each face In _SlaveNamedSelection.FacesOrdered
                        Dim element = model.Element(face.ElemID)
                        ' A slave face qualifies if it is face 1 to 4 of a flat element or a face
                        ' above 1 of a beam element; every node of a qualifying face is recorded.
                        If (element.IsFlat And face.FaceID <= 4) Or (element.IsBeam And face.FaceID > 1) Then
                            For i As Integer = 1 To element.Face(face.FaceID).NumFaceNodes
                                rotationalEdgeNodes(element.Face(face.FaceID).NodeId(i)) = 0
                            Next
                        End If
                    Next
            End Select
            For Each index As Integer In _SlaveNamedSelection.ToNodeSelection(model)
                Dim FoundFace As FaceWrapper 'Holds the master face that the chosen slave node is coupled to.
                Dim projectedTriangle As FaceTriangle 'The face triangle which holds the global slave node coordinates.
                Dim parameterCoords() As Double ' In the dimension order of the element that the slave node is on.
                ' projectedTriangle and parameterCoords are outputs: the triangle of the master
                ' face that holds the projection, and the slave node's area coordinates on it.
                FoundFace = ProjectNodesOntoSurface.ProjectOntoFace(model.Mesh, model.NodeCoordinates(index), ListOfMasterFaces, projectedTriangle, parameterCoords, MasterFaceMesh, AdjacentTriangles)
                If FoundFace IsNot Nothing Then
                    Dim masterCoordinates(2)() As Double ' Parameter coordinates of the master face
                    ' masterCoordinates(i) is the 1-indexed array of master-node shape-function
                    ' values at triangle vertex i, found from that vertex's parametric pair. For
                    ' example, if vertex 0 coincides with master node 2, then masterCoordinates(0)
                    ' is 1 at index 2 and 0 elsewhere for a nodal shape basis.
                    For i As Integer = 0 To 2
                        masterCoordinates(i) = projectedTriangle.ElementFace.ShapeFunctions(projectedTriangle(i), projectedTriangle.FaceS(i))
                    Next
                    ' Translational or scalar coupling is skipped when the nearest master mesh
                    ' point is this same node, i.e. a node shared by both surfaces. The rotation
                    ' coupling below is still applied to such a node.
                    If DirectCast(MasterFaceMesh.NearestNeighbor(model.NodeCoordinates(index)), KDTreePointNode).NodeId <> index Then
                        Select Case model.AnalysisType
                            ' Static3D adds one potential constraint and three displacement
                            ' constraints per slave node, so four in total.
                            Case AnalysisTypeType.Static3D
                                resultMpcs.Add(couple1Dof(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, PointLoad.PointLoadType.ElectricPotential))
                                resultMpcs.AddRange(coupleDisplacement(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, model))
                            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D
                                resultMpcs.AddRange(coupleDisplacement(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, model))
                            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                                resultMpcs.Add(couple1Dof(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, PointLoad.PointLoadType.Temperature))
                            Case AnalysisTypeType.DCCurrent3D
                                resultMpcs.Add(couple1Dof(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, PointLoad.PointLoadType.ElectricPotential))
                            Case AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.AcousticModalResponse3D
                                resultMpcs.Add(couple1Dof(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords, PointLoad.PointLoadType.Pressure))
                            ' Any other analysis type, such as Nonlinear3D or MaxCode, adds no
                            ' constraint here.
                            Case Else
                        End Select
                    End If

                    If rotationalEdgeNodes.ContainsKey(index) Then
                        ' Adds three more constraints, one for each slave rotation, expressed
                        ' through master translations only.
                        resultMpcs.AddRange(coupleRotation(index, FoundFace, masterCoordinates, projectedTriangle, parameterCoords))
                    End If
                End If
            Next
        End If
        Return resultMpcs
    End Function

    ''' <summary>
    ''' Builds one constraint for a single scalar DOF. The slave value carries coefficient -1, and
    ''' each master node carries its shape value interpolated at the projected point: weight(i) =
    ''' sum over vertices j of N_i(vertex j) * areaCoords(j). Example: with area coordinates (0.5,
    ''' 0.5, 0) and node 1 having shape values 1 and 0 at vertices 0 and 1, node 1 gets weight 0.5.
    ''' The triangle argument is not read.
    ''' </summary>
    Private Function couple1Dof(ByVal slaveNodeId As Integer, masterFace As FaceWrapper, ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle, ByVal areaCoords() As Double, ByVal dof As PointLoad.PointLoadType) As MpcLowLevel
        ' The upper bound equals NumFaceNodes, so the array holds indices 0 to NumFaceNodes. Index
        ' 0 stays unused so that i lines up with masterFace.NodeId(i).
        Dim nodeWeights(masterFace.NumFaceNodes) As Double '1-indexed
        For i As Integer = 1 To masterFace.NumFaceNodes
            For j As Integer = 0 To 2
                nodeWeights(i) += nodeWeightsVertex(j)(i) * areaCoords(j)
            Next
        Next
        Dim result As New MpcLowLevel(True)
        result.CondensedTerm = New NodeDofValue(slaveNodeId, dof, -1)
        For i As Integer = 1 To masterFace.NumFaceNodes
            result.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(i), dof, nodeWeights(i)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns three constraints, for slave DisplX, DisplY and DisplZ. Each one couples all three
    ''' master displacement directions at every master face node. The in-plane part is the same
    ''' interpolation as in couple1Dof. An extra term scales with the slave node's distance from the
    ''' triangle plane, so that an offset slave follows the triangle as it tilts.
    ''' </summary>
    Private Function coupleDisplacement(ByVal slaveNodeId As Integer, masterFace As FaceWrapper, ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle, ByVal areaCoords() As Double, ByVal model As ModelData) As IEnumerable(Of MpcLowLevel)
        Dim a As VectorDouble = triangle.VertexPosition(1) - triangle.VertexPosition(0)
        Dim b As VectorDouble = triangle.VertexPosition(2) - triangle.VertexPosition(0)
        Dim p As VectorDouble = model.NodeCoordinates(slaveNodeId) - triangle.VertexPosition(0)
        ' t is the signed distance of the slave node from the triangle plane, measured along the
        ' unit normal of a x b. When t is 0 the first weight loop adds nothing, and the
        ' constraints reduce to plain interpolation in each direction.
        Dim t As Double = p.Dot(a.Cross(b).NormalizedReally)
        Dim dispMpcWeights As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dof As PointLoad.PointLoadType In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
            dispMpcWeights(dof) = New VectorDouble(masterFace.NumFaceNodes) {}
        Next
        ' Despite its name, pCrossA holds the unnormalised normal n = a x b. The next two vectors
        ' are n x b and a x n. These are the changes of n per unit move of vertex 1 and vertex 2,
        ' in the forms the loop uses.
        Dim pCrossA As VectorDouble = a.Cross(b)
        Dim aCrossPCrossA As VectorDouble = b.Cross(pCrossA).Times(-1)
        Dim bCrossPCrossA As VectorDouble = a.Cross(pCrossA)
        ' For each master node i and master displacement axis dof, the weight of the slave
        ' direction uses the shape-value difference between vertex 1 or vertex 2 and vertex 0. The
        ' constant vertex-0 part cancels out of any normal change. The divisor is |a x b| cubed,
        ' where |a x b| is twice the triangle area.
        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                dispMpcWeights(PointLoad.PointLoadType.DisplX)(i)(dof, 0) += aCrossPCrossA.X * pCrossA(dof, 0) * (nodeWeightsVertex(1)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
                dispMpcWeights(PointLoad.PointLoadType.DisplX)(i)(dof, 0) += bCrossPCrossA.X * pCrossA(dof, 0) * (nodeWeightsVertex(2)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
                dispMpcWeights(PointLoad.PointLoadType.DisplY)(i)(dof, 0) += aCrossPCrossA.Y * pCrossA(dof, 0) * (nodeWeightsVertex(1)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
                dispMpcWeights(PointLoad.PointLoadType.DisplY)(i)(dof, 0) += bCrossPCrossA.Y * pCrossA(dof, 0) * (nodeWeightsVertex(2)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
                dispMpcWeights(PointLoad.PointLoadType.DisplZ)(i)(dof, 0) += aCrossPCrossA.Z * pCrossA(dof, 0) * (nodeWeightsVertex(1)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
                dispMpcWeights(PointLoad.PointLoadType.DisplZ)(i)(dof, 0) += bCrossPCrossA.Z * pCrossA(dof, 0) * (nodeWeightsVertex(2)(i) - nodeWeightsVertex(0)(i)) * t / (a.Cross(b).Magnitude ^ 3)
            Next
        Next
        ' Adds the interpolated shape value on the diagonal only: slave X follows master X, Y
        ' follows Y, Z follows Z. The off-diagonal entries hold only the offset term.
        For i As Integer = 1 To masterFace.NumFaceNodes
            For j As Integer = 0 To 2
                dispMpcWeights(PointLoad.PointLoadType.DisplX)(i).X += nodeWeightsVertex(j)(i) * areaCoords(j)
                dispMpcWeights(PointLoad.PointLoadType.DisplY)(i).Y += nodeWeightsVertex(j)(i) * areaCoords(j)
                dispMpcWeights(PointLoad.PointLoadType.DisplZ)(i).Z += nodeWeightsVertex(j)(i) * areaCoords(j)
            Next
        Next
        Dim mpcList As New List(Of MpcLowLevel)
        ' The slave DOF enters each constraint with coefficient -1, matching couple1Dof. The
        ' retained terms always name master DisplX, DisplY and DisplZ, whichever slave direction
        ' the constraint is for.
        For Each dof As PointLoad.PointLoadType In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
            Dim mpc As New MpcLowLevel(False)
            mpc.CondensedTerm = New NodeDofValue(slaveNodeId, dof, -1)
            For j As Integer = 1 To masterFace.NumFaceNodes
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplX, dispMpcWeights(dof)(j).X))
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplY, dispMpcWeights(dof)(j).Y))
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplZ, dispMpcWeights(dof)(j).Z))
            Next
            mpcList.Add(mpc)
        Next
        Return mpcList
    End Function

    ''' <summary>
    ''' Returns three constraints linking the slave RotX, RotY and RotZ to master translations. The
    ''' rotation is computed in a local frame of the projected triangle as derivatives of master
    ''' displacement. Each derivative is then rotated back to global axes.
    ''' </summary>
    Private Function coupleRotation(ByVal slaveNodeId As Integer, masterFace As FaceWrapper, ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle, ByVal areaCoords() As Double) As IEnumerable(Of MpcLowLevel)
        'Matrix change from x-y-z global coordinates to cartesian normal tangent and binormal coordinates.
        Dim transform As New LittleMatrix(3, 3)
        ' Builds the frame columns: unit edge a as local x, the unit triangle normal as local z,
        ' and local y as the normalised cross product of the normal and a. The transpose has these
        ' vectors as rows, so transform.Times(v) gives local components.
        transform.ColumnVector(1) = (triangle.VertexPosition(1) - triangle.VertexPosition(0)).Normalized
        transform.ColumnVector(3) = ((triangle.VertexPosition(1) - triangle.VertexPosition(0)).Cross(triangle.VertexPosition(2) - triangle.VertexPosition(0))).Normalized
        transform.ColumnVector(2) = (transform.ColumnVector(3).Cross(triangle.VertexPosition(1) - triangle.VertexPosition(0))).Normalized
        transform = transform.Transpose

        Dim displacementMpcWeights As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dof As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            displacementMpcWeights(dof) = New VectorDouble(masterFace.NumFaceNodes) {}
        Next
        ' In the local frame vertex 0 sits at the origin and vertex 1 lies on the x axis. So only
        ' x1, x2 and y2 are nonzero, and cartVertexY(1) is left at 0.
        Dim cartVertexX(2) As Double
        Dim cartVertexY(2) As Double
        cartVertexX(1) = transform.Times(triangle.VertexPosition(1) - triangle.VertexPosition(0)).X
        cartVertexX(2) = transform.Times(triangle.VertexPosition(2) - triangle.VertexPosition(0)).X
        cartVertexY(2) = transform.Times(triangle.VertexPosition(2) - triangle.VertexPosition(0)).Y
        ' Fills the RotZ weights, for rotation about the normal, from in-plane displacement
        ' derivatives; this must run before the RotX and RotY loops so the three weight sets are
        ' complete before the rotation back to global axes.
        RotationAboutNormal(displacementMpcWeights, cartVertexX, cartVertexY, transform, nodeWeightsVertex, masterFace)

        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' Local RotX is the y derivative of normal displacement, with normal displacement
                ' taken from row 3 of transform. The factors are the y derivatives of linear
                ' triangle shape functions: vertex 0 gives -1/y2 + x2/(x1*y2), vertex 1 gives
                ' -x2/(x1*y2), vertex 2 gives 1/y2. Example: x1 = 2, x2 = 1, y2 = 2 gives -0.25,
                ' -0.25 and 0.5, which sum to 0.
                displacementMpcWeights(PointLoad.PointLoadType.RotX)(i)(dof, 0) += (-1.0 / cartVertexY(2) + cartVertexX(2) / (cartVertexX(1) * cartVertexY(2))) * nodeWeightsVertex(0)(i) * transform(3, dof)
                displacementMpcWeights(PointLoad.PointLoadType.RotX)(i)(dof, 0) += -cartVertexX(2) / (cartVertexX(1) * cartVertexY(2)) * nodeWeightsVertex(1)(i) * transform(3, dof)
                displacementMpcWeights(PointLoad.PointLoadType.RotX)(i)(dof, 0) += 1 / cartVertexY(2) * nodeWeightsVertex(2)(i) * transform(3, dof)
            Next
        Next

        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' Local RotY is the negative x derivative of normal displacement. The linear x
                ' derivatives are -1/x1 at vertex 0, 1/x1 at vertex 1 and 0 at vertex 2, hence
                ' +1/x1 and -1/x1 here.
                displacementMpcWeights(PointLoad.PointLoadType.RotY)(i)(dof, 0) += 1 / cartVertexX(1) * nodeWeightsVertex(0)(i) * transform(3, dof)
                displacementMpcWeights(PointLoad.PointLoadType.RotY)(i)(dof, 0) -= 1 / cartVertexX(1) * nodeWeightsVertex(1)(i) * transform(3, dof)
            Next
        Next

        Dim rotMpcWeights As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dof As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            rotMpcWeights(dof) = New VectorDouble(masterFace.NumFaceNodes) {}
        Next
        ' For each master node and master displacement axis, the local (RotX, RotY, RotZ) weight
        ' triple is mapped back to global rotation components. The transpose of the
        ' global-to-local matrix is used, which is its inverse for this orthonormal frame.
        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                Dim rotated As VectorDouble = transform.Transpose.Times(New VectorDouble(displacementMpcWeights(PointLoad.PointLoadType.RotX)(i)(dof, 0), displacementMpcWeights(PointLoad.PointLoadType.RotY)(i)(dof, 0), displacementMpcWeights(PointLoad.PointLoadType.RotZ)(i)(dof, 0)))
                rotMpcWeights(PointLoad.PointLoadType.RotX)(i)(dof, 0) = rotated.X
                rotMpcWeights(PointLoad.PointLoadType.RotY)(i)(dof, 0) = rotated.Y
                rotMpcWeights(PointLoad.PointLoadType.RotZ)(i)(dof, 0) = rotated.Z
            Next
        Next

        Dim mpcList As New List(Of MpcLowLevel)
        For Each dof As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Dim mpc As New MpcLowLevel(False)
            mpc.CondensedTerm = New NodeDofValue(slaveNodeId, dof, -1)
            For j As Integer = 1 To masterFace.NumFaceNodes
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplX, rotMpcWeights(dof)(j).X))
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplY, rotMpcWeights(dof)(j).Y))
                mpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(j), PointLoad.PointLoadType.DisplZ, rotMpcWeights(dof)(j).Z))
            Next
            mpcList.Add(mpc)
        Next
        Return mpcList
    End Function

    ''' <summary>
    ''' Adds to the RotZ weights half of (dv/dx - du/dy): the in-plane rotation of a linear
    ''' triangle. u and v are the local x and y displacements, taken from rows 1 and 2 of transform.
    ''' Each vertex derivative is spread to master node i through that node's shape value at the
    ''' vertex.
    ''' </summary>
    Private Sub RotationAboutNormal(ByVal coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), vertexX() As Double, vertexY() As Double, transform As LittleMatrix, nodeWeightsVertex()() As Double, masterFace As FaceWrapper)
        ' transform is the matrix that changes global coordinates to the basis of normal, tangent, binormal.

        'Point X,Y in a triangle in parametric coordinates (-1 -1, 1 -1, -1 1) called dX, dY.
        Dim dX(9), dY(9) As Double
        ' These are twice the parametric derivatives of linear shape functions on the reference
        ' triangle (-1,-1), (1,-1), (-1,1). The factor of two also appears in A and cancels once A
        ' is inverted. Only indices 1 to 3 are used.
        dX(1) = -1
        dX(2) = 1
        dX(3) = 0
        dY(1) = -1
        dY(2) = 0
        dY(3) = 1

        ' A contains: dx/dX, dx/dY, dy/dX, dy/dY calculated from the triangle.
        Dim A As New LittleMatrix(2, 2)
        ' A(1,1) and A(1,2) are dx/dX and dy/dX, while A(2,1) and A(2,2) are dx/dY and dy/dY.
        ' Vertex j of the triangle uses index j-1 of the local coordinate arrays.
        For i As Integer = 1 To 3
            A(1, 1) += dX(i) * vertexX(i - 1)
            A(1, 2) += dX(i) * vertexY(i - 1)
            A(2, 1) += dY(i) * vertexX(i - 1)
            A(2, 2) += dY(i) * vertexY(i - 1)
        Next
        'Finding the derivatives of the charactering function for the nodes on the master face.
        Dim Ainv As LittleMatrix = A.Inverse
        Dim dNdx(9), dNdy(9) As Double
        For i As Integer = 1 To 3
            ' Solves for x and y derivatives from parametric ones. Example: local vertices (0,0),
            ' (2,0), (1,2) give A = [[2,0],[1,2]] and Ainv = [[0.5,0],[-0.25,0.5]], so vertex 1
            ' gets dNdx = -0.5 and dNdy = -0.25, matching -1/x1 and the RotX factor above.
            dNdx(i) = Ainv(1, 1) * dX(i) + Ainv(1, 2) * dY(i)
            dNdy(i) = Ainv(2, 1) * dX(i) + Ainv(2, 2) * dY(i)
        Next
        For i As Integer = 1 To masterFace.NumFaceNodes
            For j As Integer = 1 To 3
                For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                    coefficients(PointLoad.PointLoadType.RotZ)(i)(dof, 0) += 0.5 * dNdx(j) * transform(2, dof) * nodeWeightsVertex(j - 1)(i)
                    coefficients(PointLoad.PointLoadType.RotZ)(i)(dof, 0) -= 0.5 * dNdy(j) * transform(1, dof) * nodeWeightsVertex(j - 1)(i)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes the same RotZ weights as RotationAboutNormal, but from the master face's own
    ''' shape-function derivatives at the projected point, not from a linear triangle. Because those
    ''' derivatives already belong to the master nodes, no vertex-to-node spreading is needed.
    ''' </summary>
    Private Sub RotationAboutNormalWholeFace(ByVal coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), transform As LittleMatrix, nodeWeightsVertex()() As Double, masterFace As FaceWrapper, triangle As FaceTriangle, ByVal areaCoords() As Double)
        ' transform is the matrix that changes global coordinates to the basis of normal, tangent, binormal.

        'Take p to be the position of the slave node in the triangle in parametric coordinates by the area coordinates.
        Dim projedtVertex(9) As VectorDouble ' takes with it the master vertices (up to the  number of master nodes) answered in local coordinates.
        For i As Integer = 1 To masterFace.NumFaceNodes
            ' Master node positions are taken into the local frame. Only their x and y components
            ' enter the Jacobian below.
            projedtVertex(i) = transform.Times(masterFace.Coordinates(i))
        Next
        Dim p As Double, q As Double
        For i As Integer = 0 To 2
            ' The projected point's face parameters are the area-coordinate blend of the three
            ' triangle vertices' parameter pairs.
            p += triangle(i) * areaCoords(i)
            q += triangle.FaceS(i) * areaCoords(i)
        Next
        Dim dNdp(9) As Double
        Dim dNdq(9) As Double
        ' The derivative of the shape function in terms of p and q.
        masterFace.ShapeFunctionDerivatives(p, q, dNdp, dNdq)
        ' Same row layout as the Jacobian in RotationAboutNormal, summed over every master face
        ' node instead of three vertices.
        Dim A As New LittleMatrix(2, 2)
        For i As Integer = 1 To masterFace.NumFaceNodes
            A(1, 1) += dNdp(i) * projedtVertex(i).X
            A(1, 2) += dNdp(i) * projedtVertex(i).Y
            A(2, 1) += dNdq(i) * projedtVertex(i).X
            A(2, 2) += dNdq(i) * projedtVertex(i).Y
        Next

        'Finding the derivatives of the charactering function for the nodes on the master face.
        Dim Ainv As LittleMatrix = A.Inverse
        Dim dNdx(9), dNdy(9) As Double
        For i As Integer = 1 To masterFace.NumFaceNodes
            dNdx(i) = Ainv(1, 1) * dNdp(i) + Ainv(1, 2) * dNdq(i)
            dNdy(i) = Ainv(2, 1) * dNdp(i) + Ainv(2, 2) * dNdq(i)
        Next
        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each dof As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                coefficients(PointLoad.PointLoadType.RotZ)(i)(dof, 0) += 0.5 * dNdx(i) * transform(2, dof)
                coefficients(PointLoad.PointLoadType.RotZ)(i)(dof, 0) -= 0.5 * dNdy(i) * transform(1, dof)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Leaves both selections Nothing and the mode at its default Normal; DeepCopyDerivedOnce
    ''' starts from this constructor.
    ''' </summary>
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        Me.New(configurations)
        Dim storeword As String
        ' Selections are looked up by name from the collection; the attribute names match the ones
        ' WriteLimlFile writes.
        storeword = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(storeword)
        storeword = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(storeword)

        contactType = bondType.Normal
        ' The comparison binds before Not, so Tie is set exactly when the attribute reads as true.
        ' The elastic check comes next and overrides it when both are true.
        If Not CommonUtilities.WordToBool(xpiter.Current.GetAttribute("tie", "")) = False Then
            contactType = bondType.Tie
        End If
        If Not CommonUtilities.WordToBool(xpiter.Current.GetAttribute("elastic", "")) = False Then
            contactType = bondType.Elastic
        End If
    End Sub

    ''' <summary>
    ''' Shows the contact dialog and, on OK, stores the chosen selections, mode and scalars and
    ''' returns True; on cancel nothing changes and it returns False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean

        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence

        Dim dr As New frmContact

        namedSelections.PopulateComboBox(dr.cboNsMaster, _MasterNamedSelection, AllowedSelectionTypes(), DefaultName, True)
        namedSelections.PopulateComboBox(dr.cboNsSlave, _SlaveNamedSelection, AllowedSelectionTypes(), DefaultName, False)

        ' The tie and elastic panels are enabled with the CCX solver, or when this property
        ' already uses that mode or holds a nonzero value for it. Otherwise the option cannot be
        ' turned on from the dialog.
        Dim bIsTied As Boolean = (solver = SolverType.CCX) Or (contactType = bondType.Tie) Or (TieTolerance.NativeValueTimeless <> 0)
        Dim bIsElastic As Boolean = (solver = SolverType.CCX) Or (contactType = bondType.Elastic) Or (ContactStiffness.NativeValueTimeless <> 0)

        dr.pnlTied.Visible = True
        dr.pnlTied.Enabled = bIsTied
        dr.chkTied.Checked = (contactType = bondType.Tie)
        dr.pnlElastic.Visible = True
        dr.pnlElastic.Enabled = bIsElastic
        dr.chkElastic.Checked = (contactType = bondType.Elastic)
        ' The tolerance control is passed first and the stiffness control second; LoadControls(0)
        ' and LoadControls(1) are read back in that order.
        dr.SetBondedContactComponents(TieTolerance.Component.UiEditControlSimple("Position tolerance (0 for automatic)", False), _
                                      ContactStiffness.Component.UiEditControlSimple("Stiffness per unit area", False))
        dr.SetPicture(My.Resources.bondedcontactsprings)
        If CommonCode.UIState.ShowForm(dr, True) = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True

            ' Must run before the mode is reset, and it also deletes replaced direct selections
            ' from the collection.
            ChangeNamedSelections(_MasterNamedSelection, _SlaveNamedSelection, namedSelections, dr.cboNsMaster, dr.cboNsSlave)

            ' The mode is rebuilt from the checkboxes only for enabled panels. Elastic is applied
            ' last and wins if both are checked.
            contactType = bondType.Normal
            If bIsTied Then
                If dr.chkTied.Checked Then
                    contactType = bondType.Tie
                End If
                ' A scalar is replaced only when its panel was enabled, so a disabled panel keeps
                ' the previous value.
                TieTolerance = New LoadScalar(QuantityType.First, dr.LoadControls(0), Nothing)
            End If
            If bIsElastic Then
                If dr.chkElastic.Checked Then
                    contactType = bondType.Elastic
                End If
                ContactStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, dr.LoadControls(1), Nothing)
            End If

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Takes the new selections from the combo boxes. An old selection is deleted from the
    ''' collection only if it was direct and neither new choice refers to it. For example, swapping
    ''' master and slave deletes nothing.
    ''' </summary>
    Public Shared Sub ChangeNamedSelections(ByRef namedSelection1 As INamedSelection, ByRef namedSelection2 As INamedSelection, ByVal namedSelections As NamedSelectionCollection, _
                                            ByVal combo1 As ComboBox, ByVal combo2 As ComboBox)
        'Changes the two named selections taking care of the named selection collection minutia
        Dim toDelete1 As INamedSelection = namedSelection1
        Dim toDelete2 As INamedSelection = namedSelection2

        namedSelection1 = DirectCast(combo1.SelectedItem, NamedSelectionProvider).GetIt()
        namedSelection2 = DirectCast(combo2.SelectedItem, NamedSelectionProvider).GetIt()
        ' AndAlso guards IsDirect against Nothing, while the plain And terms are reference
        ' comparisons that are safe on Nothing.
        If ((toDelete1 IsNot Nothing) AndAlso (toDelete1.IsDirect)) And (namedSelection1 IsNot toDelete1) And (namedSelection2 IsNot toDelete1) Then
            namedSelections.Delete(toDelete1)
        End If
        If ((toDelete2 IsNot Nothing) AndAlso (toDelete2.IsDirect)) And (namedSelection1 IsNot toDelete2) And (namedSelection2 IsNot toDelete2) Then
            namedSelections.Delete(toDelete2)
        End If
    End Sub

    ''' <summary>
    ''' Copies the selections with CopyOfMe and the scalars with DeepCopy, so the copy is built from
    ''' separate objects.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim dr As New spBondedContact(Nothing)
        If _MasterNamedSelection IsNot Nothing Then
            dr._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            dr._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe
        End If
        dr.contactType = contactType

        dr.TieTolerance = TieTolerance.DeepCopy
        dr.ContactStiffness = ContactStiffness.DeepCopy

        Return dr
    End Function

    ''' <summary>
    ''' Writes an element named "contact" with both selection names, empty when unset. At most one
    ''' flag is written, and Normal writes neither, which the XML constructor reads back as Normal.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
        Writer.WriteAttributeString("selectionslave", "", NsNameSlave)

        If contactType = bondType.Tie Then
            Writer.WriteAttributeString("tie", "", CommonUtilities.BoolToWord(True))
        ElseIf contactType = bondType.Elastic Then
            Writer.WriteAttributeString("elastic", "", CommonUtilities.BoolToWord(True))
        End If

        WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Builds the tree node with Master and Slave children for whichever selections exist.
    ''' Validation runs only when the property is not suppressed.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim result As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), IconMecheAssignments16Pressure, "")
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))

        If Not (_MasterNamedSelection Is Nothing) Then
            result.Nodes.Add(_MasterNamedSelection.ManagerTreeNode(model, namedSelections, "Master"))
        End If
        If Not (_SlaveNamedSelection Is Nothing) Then
            result.Nodes.Add(_SlaveNamedSelection.ManagerTreeNode(model, namedSelections, "Slave"))
        End If

        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(result, AllowedSelectionTypes(), _MasterNamedSelection, True)
            ' The master is always checked as valid for the analysis, while the slave's validity
            ' depends on ValidityAnalysisType.
            SelectionPropertyHelper.ErrorCheck(result, AllowedSelectionTypes(), _SlaveNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver))
            ErrorCheck(model, result)
        End If

        If ManagerNodeExpanded Then
            result.Expand()
        End If
        ' Clears the redraw flag that EditUI and ChangeUnits set once the tree node has been
        ' rebuilt.
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' Adds fatal or ignored errors to the tree node, based on the selections, the face kinds and
    ''' the mode-solver combination.
    ''' </summary>
    Private Sub ErrorCheck(ByVal model As ModelData, ByVal result As ManagerCustomTreeNode)
        Dim NonSolidFaces As Boolean = False
        Dim NonSolidMasterFaces As Boolean = False
        Dim NonBeamSlaveFaces As Boolean = False
        If _MasterNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection IsNot Nothing Then
            ' When the same object is used for both, the duplicate face search is skipped; every
            ' face would match.
            If _MasterNamedSelection Is _SlaveNamedSelection Then
                result.ReportError("Master and slave face selections are the same.", ErrorType.Fatal)
            Else
                Dim elems As IList(Of AFace)
                ' The search is capped at 10000, hence the "or more" wording; only one such error
                ' is reported.
                elems = FindDuplicateFaces(10000)
                If elems.Count > 0 Then 'Max of one error
                    result.ReportError(elems.Count & " or more faces are common to both master and slave.", ErrorType.Fatal)
                End If
            End If

            For Each elem In _MasterNamedSelection.FacesOrdered
                If Not ElementWrapper.IsVolume(model.Mesh.Element(elem.ElemID).Shape) Then
                    NonSolidFaces = True '2D elements are not solid elements
                    ' A non-volume master face counts as acceptable only when it is face 5 or
                    ' above of a flat element; any other face of a non-volume element sets the
                    ' master flag.
                    If Not (ElementWrapper.IsFlat(model.Mesh.Element(elem.ElemID).Shape) And elem.FaceID >= 5) Then
                        NonSolidMasterFaces = True ' Beam faces on the masters face
                    End If
                End If
            Next
            For Each elem In _SlaveNamedSelection.FacesOrdered
                If Not ElementWrapper.IsVolume(model.Mesh.Element(elem.ElemID).Shape) Then
                    NonSolidFaces = True
                    ' A slave face is flagged when it is face 1 of a line element, which
                    ' GenerateMpcs also excludes from rotation coupling.
                    If ElementWrapper.IsLine(model.Mesh.Element(elem.ElemID).Shape) And elem.FaceID = 1 Then
                        NonBeamSlaveFaces = True
                    End If
                End If
            Next
        End If
        If model.Solver = SolverType.CCX Then
            ' With CCX, Tie and Normal need every face to be on a volume element; only Elastic may
            ' use other faces.
            If (contactType = bondType.Tie) Or (contactType = bondType.Normal) Then
                If NonSolidFaces Then
                    result.ReportError("Some faces are not on solid elements. Only 3D solid elements are allowed with the CCX solver unless the elastic option is turned on.", ErrorType.Fatal)
                End If
            End If
            Select Case contactType
                Case bondType.Normal
                    ' With CCX, Normal mode under Nonlinear3D or MaxCode is reported but not
                    ' fatal.
                    If model.AnalysisType = AnalysisTypeType.Nonlinear3D Or model.AnalysisType = AnalysisTypeType.MaxCode Then
                        result.ReportError("*TIE and Elastic are both turned off. One must be turned on with this analysis type.", ErrorType.Ignored)

                    End If
                Case bondType.Elastic
                    ' Only exactly zero is caught here; the check reads the timeless native value.
                    If ContactStiffness.NativeValueTimeless = 0 Then
                        result.ReportError("Stiffness per unit area is zero. It must be strictly positive.", ErrorType.Fatal)
                    End If
                    If Not (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D _
                            Or model.AnalysisType = AnalysisTypeType.Nonlinear3D Or model.AnalysisType = AnalysisTypeType.MaxCode) Then
                        result.ReportError("Elastic is not allowed with this analysis type.", ErrorType.Ignored)

                    End If
                    If NonSolidMasterFaces Then
                        result.ReportError("Some master faces are not 2D. Only solid element faces and shell surface faces are allowed. Shell edges can be slave faces.", ErrorType.Ignored)
                    End If
                    If NonBeamSlaveFaces Then
                        result.ReportError("Some slave faces are beam edges. Only the end faces of beams are allowed.", ErrorType.Ignored)

                    End If

            End Select
        Else
            ' With other solvers, Tie and Elastic are always reported; only Normal checks the
            ' master face kinds.
            Select Case contactType
                Case bondType.Normal
                    'elastic allowed (as nonzero not allowed).
                    If NonSolidMasterFaces Then
                        result.ReportError("Some master faces are not 2D. Only solid element faces and shell surface faces are allowed. Any face shape can be a slave.", ErrorType.Ignored)
                    End If
                Case bondType.Tie
                    result.ReportError("*TIE is not allowed with this solver. Use the CCX solver.", ErrorType.Ignored)
                Case bondType.Elastic
                    result.ReportError("Elastic is not allowed with this solver. Use the CCX solver.", ErrorType.Ignored)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string rather than Nothing so WriteLimlFile can write it as an attribute.
    ''' </summary>
    Public ReadOnly Property NsNameMaster() As String
        Get
            If _MasterNamedSelection Is Nothing Then
                Return ""
            Else
                Return _MasterNamedSelection.Name
            End If

        End Get
    End Property

    Public ReadOnly Property NsNameSlave() As String
        Get
            If _SlaveNamedSelection Is Nothing Then
                Return ""
            Else
                Return _SlaveNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Compares by reference, so a selection used for both roles clears both fields.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        If _MasterNamedSelection Is deletedNamedSelection Then
            _MasterNamedSelection = Nothing
        End If
        If _SlaveNamedSelection Is deletedNamedSelection Then
            _SlaveNamedSelection = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "bonded contact"
        End Get
    End Property

    ''' <summary>
    ''' Used as the XML element name in WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "contact"
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Nonlinear3D is valid only with the CCX solver; every other listed type is valid with any
    ''' solver.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D _
            Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.MaxCode Or analysisType = AnalysisTypeType.Buckling3D _
             Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D Or analysisType = AnalysisTypeType.DCCurrent3D _
             Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or analysisType = AnalysisTypeType.AcousticModalResponse3D _
             Or (analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX)

    End Function

    ''' <summary>
    ''' Removes only direct selections from the collection; the fields are not cleared here.
    ''' </summary>
    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing AndAlso _MasterNamedSelection.IsDirect Then
            namedSelections.Delete(_MasterNamedSelection)
        End If

        If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.IsDirect Then
            namedSelections.Delete(_SlaveNamedSelection)
        End If
    End Sub

    ''' <summary>
    ''' Unlike BeingDeleted, this deletes any selection marked ToBeDeleted, direct or not, and
    ''' clears the field.
    ''' </summary>
    Public Overrides Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing AndAlso _MasterNamedSelection.ToBeDeleted Then
            namedSelections.Delete(_MasterNamedSelection)
            _MasterNamedSelection = Nothing
        End If

        If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.ToBeDeleted Then
            namedSelections.Delete(_SlaveNamedSelection)
            _SlaveNamedSelection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both scalars in the new unit system, with convertValues deciding whether their
    ''' values are converted, and flags the manager view for redraw.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        TieTolerance = New LoadScalar(TieTolerance, newSystem, convertValues)
        ContactStiffness = New LoadScalar(ContactStiffness, newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Draws nothing unless active with both selections set. Tie and Elastic draw circles on the
    ''' master (blue) and slave (black) faces. Normal draws a line from each visible slave node to
    ''' its projection on a visible master face, plus a circle at each projection.
    ''' </summary>
    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)

        Dim vPosCol2() As SlimDXCommon.VertexPositionColor2
        Dim vPosColList As New List(Of SlimDXCommon.VertexPositionColor2)

        Dim vpc2v As SlimDXCommon.VertexPositionColor2

        Dim ProjectedSlaveNodes As New List(Of VectorDouble)

        Dim tempBool As Boolean

        'Named selections must exist
        If (isActive) And (_MasterNamedSelection IsNot Nothing) And (_SlaveNamedSelection IsNot Nothing) Then
            If contactType = bondType.Tie Or contactType = bondType.Elastic Then 'Tie/Elastic word just shows circles, not projected lines.
                If _MasterNamedSelection.MatchesType(SelectionType.Faces) Then
                    VertexBufferCircles(Display, model, slimDXDevice, _MasterNamedSelection, Nothing, 4, System.Drawing.Color.Blue.ToArgb).Render(True)
                End If
                If _SlaveNamedSelection.MatchesType(SelectionType.Faces) Then
                    VertexBufferCircles(Display, model, slimDXDevice, _SlaveNamedSelection, Nothing, 4, System.Drawing.Color.Black.ToArgb).Render(True)

                End If
            Else

                'Used to find the projected nodes on the master faces in the named selection.
                Dim ListOfMasterFaces As IDictionary(Of AFace, FaceWrapper) = Nothing
                Dim MasterFaceMesh As KDTree = Nothing

                ' Deformation is switched off while the master search structures are built and
                ' while each projection runs, and the saved state is restored after each step.
                tempBool = model.DeformEnabled
                model.DeformEnabled = False
                ProjectNodesOntoSurface.PrepareForFindMasterFace(model, _MasterNamedSelection, ListOfMasterFaces, MasterFaceMesh)
                model.DeformEnabled = tempBool
                Dim AdjacentTriangles As New Dictionary(Of AFace, IList(Of FaceTriangle))

                For Each index As Integer In _SlaveNamedSelection.ToNodeSelection(model)
                    Dim FoundFace As FaceWrapper 'Holds the master face that the chosen slave node is coupled to
                    Dim projectedTriangle As FaceTriangle 'Hold the triangle related to the parametric coordinates
                    Dim parameterCoords() As Double 'Parametric coordinates used.
                    model.DeformEnabled = False

                    FoundFace = ProjectNodesOntoSurface.ProjectOntoFace(model.Mesh, model.NodeCoordinates(index), ListOfMasterFaces, projectedTriangle, parameterCoords, MasterFaceMesh, AdjacentTriangles)
                    model.DeformEnabled = tempBool

                    ' Slave nodes whose master face is not found or is hidden, or which are
                    ' themselves hidden, are left out of both the lines and the circles.
                    If FoundFace IsNot Nothing AndAlso FoundFace.Visible AndAlso model.NodeVisible(index) Then
                        vpc2v = Nothing
                        vpc2v.Position = model.NodeCoordinates(index).ToVector3
                        vpc2v.Color = System.Drawing.Color.Blue.ToArgb
                        vPosColList.Add(vpc2v)

                        ' The triangle's positions are refreshed from its parametric data first,
                        ' then parameterCoords are mapped to the global projected point.
                        projectedTriangle.FindPositionsFromRS()
                        Dim tempVector As VectorDouble
                        tempVector = projectedTriangle.LocalToGlobalCoordinates(parameterCoords)

                        ProjectedSlaveNodes.Add(tempVector)

                        vpc2v.Position = tempVector.ToVector3
                        vpc2v.Color = System.Drawing.Color.Blue.ToArgb
                        vPosColList.Add(vpc2v)
                    End If
                Next

                Dim vos As VertexBufferWrapper
                vPosCol2 = vPosColList.ToArray
                ' Vertices were added in pairs, slave position then projected point, so a line
                ' list draws one segment per slave node.
                vos = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, vPosCol2)
                vos.Render(True)

                VertexBufferCircles(Display, model, slimDXDevice, Nothing, ProjectedSlaveNodes, 4, System.Drawing.Color.Blue.ToArgb).Render(True)
            End If
        End If
    End Sub


    Public ReadOnly Property Tie() As Boolean
        Get
            Return contactType = bondType.Tie
        End Get
    End Property

    Public ReadOnly Property Elastic() As Boolean
        Get
            Return contactType = bondType.Elastic
        End Get
    End Property

    ''' <summary>
    ''' Exposes the stored tolerance in native units; zero is not replaced by an automatic value
    ''' here.
    ''' </summary>
    Public ReadOnly Property PositionToleranceNative() As Double
        Get
            Return TieTolerance.NativeValueTimeless
        End Get
    End Property

    Public ReadOnly Property ContactStiffnessNative() As Double
        Get
            Return ContactStiffness.NativeValueTimeless
        End Get
    End Property

    ''' <summary>
    ''' Updates the scalars in place, unlike ChangeUnits, which builds new scalars.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        TieTolerance.UpdateUnitSystem(system)
        ContactStiffness.UpdateUnitSystem(system)
    End Sub


    'ANamedSelectionMethods
    Public Overrides Function NamedSelections() As List(Of INamedSelection)

        ' Returns zero, one or two selections, master first, skipping whichever is Nothing.
        Dim result As New List(Of INamedSelection)

        If _MasterNamedSelection IsNot Nothing Then result.Add(_MasterNamedSelection)
        If _SlaveNamedSelection IsNot Nothing Then result.Add(_SlaveNamedSelection)

        Return result

    End Function

    'ASelectionPropertyMethods


    Private Enum bondType
        ''' <summary>
        ''' Normal means neither tie nor elastic; it is the default set by the XML constructor and
        ''' restored at the start of EditUI's OK branch.
        ''' </summary>
        Normal
        Tie
        Elastic
    End Enum

    ''' <summary>
    ''' Creates the two scalars so EditUI, ChangeUnits and ErrorCheck can read them before any value
    ''' is set.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        'Set defaults for the values which do not depend on named selections or analysis type.

        TieTolerance = New LoadScalar

        ContactStiffness = New LoadScalar
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim result As New LoadComponentsByName

        ' Registers the scalars under the names "tolerance" and "stiffness" with the same quantity
        ' types EditUI uses when building them.
        result.AddScalar(TieTolerance, QuantityType.First, "tolerance")
        result.AddScalar(ContactStiffness, QuantityType.ForcePerLengthCubed, "stiffness")

        Return result
    End Function

End Class
