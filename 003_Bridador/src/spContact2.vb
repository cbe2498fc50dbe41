' Defines a face-to-face contact property between a master and a slave face selection: it stores a
' contact type and five scalar parameters, reads and writes them as XML, edits them in a dialog,
' checks them for the model tree and draws both face sets. For the constraint-equation bonded type
' it also builds multipoint constraints: GenerateMpcs projects each slave node onto the master
' surface, and couple1Dof, coupleDisplacement and coupleRotation write slave degrees of freedom as
' weighted sums of master node values. The projection results (triangle, area coordinates,
' per-vertex shape function values) are passed from GenerateMpcs into those helpers, which share
' no state. The deletion callbacks clear the two selection references when their entries go away.
Imports SlimDX.Direct3D9
Imports System.Xml
Imports SlimDXCommon

Friend Class spContact2 : Inherits SelectionPropertyBase0

    ''' <summary>
    ''' Either selection may be Nothing, so code that walks their faces first checks that both are
    ''' set; FindDuplicateFaces relies on its callers for that check.
    ''' </summary>
    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection

    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Kinds of contact element from older file forms; the XML constructor maps each value other
    ''' than None onto a ContactTypeType and reads that form's own attribute names.
    ''' </summary>
    Public Enum OldContactType As Integer
        None
        BondedContact
        Contact
        ThermalContactConductance
    End Enum

    ''' <summary>
    ''' Only BondedNormal makes GenerateMpcs produce constraints; the other kinds are stored,
    ''' written, checked and shown in the tree. The file string for each kind is fixed by
    ''' WriteLimlFile and the XML constructor, which must agree.
    ''' </summary>
    Public Enum ContactTypeType As Integer
        BondedNormal
        BondedTie
        BondedElastic
        UnilateralElastic
    End Enum
    
    ''' <summary>
    ''' Starts as BondedNormal, the enum's zero value, until a constructor or the dialog sets it; an
    ''' unknown "type" attribute in XML leaves it there.
    ''' </summary>
    Private ContactType As ContactTypeType
    ''' <summary>
    ''' ComponentsByName lists these scalars, ChangeUnits and UpdateUnitSystem convert them, and
    ''' DeepCopyDerivedOnce copies them. Which ones ErrorCheck tests depends on ContactType:
    ''' stiffnesses for the elastic kinds, friction for unilateral, conductance for thermal
    ''' bonded-elastic.
    ''' </summary>
    Private TieTolerance As LoadScalar
    Private NormalStiffness As LoadScalar
    Private TangentialStiffness As LoadScalar
    Private FrictionCoefficientMu As LoadScalar
    Private ConductancePerArea As LoadScalar

    ''' <summary>
    ''' The constraints built here do not depend on time, so the time argument is dropped and the
    ''' call goes straight to ApplyMpcs.
    ''' </summary>
    Public Overrides Sub ApplyMpcsAtTime(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal time As Double,
                                         elementOrientations As List(Of ElementProperties))
        ApplyMpcs(model, target, elementOrientations)
    End Sub

    ''' <summary>
    ''' Passes Nothing for the contact states, so no node is marked closed; the element orientations
    ''' are not used, and each constraint goes into the combiner in the order GenerateMpcs produced
    ''' it.
    ''' </summary>
    Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner,
                                   elementOrientations As List(Of ElementProperties))
        For Each newMpc As MpcLowLevel In GenerateMpcs(model, Nothing)
            target.AddMpc(newMpc)
        Next
    End Sub

    ''' <summary>
    ''' Returns the slave faces that also appear among the master faces, found by loading master
    ''' faces into a dictionary keyed by face and probing it with each slave face. maximum caps the
    ''' work: the master loop stops once the dictionary holds maximum + 1 faces and the slave loop
    ''' after maximum + 1 slave faces, so with 10000 the result is a lower bound. The default,
    ''' Integer.MaxValue, can never be exceeded by a count, so both loops then run to the end.
    ''' </summary>
    Private Function FindDuplicateFaces(Optional maximum As Integer = 2147483647) As IList(Of AFace)
        Dim Result As New List(Of AFace)
        Dim numFacesTotal As Integer
        Dim Master As New Dictionary(Of AFace, Integer)

        For Each masterFace In _MasterNamedSelection.FacesOrdered
            ' The value is unused; the dictionary acts as a set, so a master face listed twice is
            ' stored once, while a slave face listed twice is counted twice.
            Master(masterFace) = 0
            If Master.Count > maximum Then Exit For
        Next

        For Each slaveFace In _SlaveNamedSelection.FacesOrdered
            If Master.ContainsKey(slaveFace) Then Result.Add(slaveFace)
            numFacesTotal += 1
            If numFacesTotal > maximum Then Exit For
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Builds and returns the constraint equations for BondedNormal contact; for any other kind, or
    ''' when either selection is missing, the list is empty. Each slave node that projects onto the
    ''' master surface gets equations whose condensed term is that node's degree of freedom with
    ''' coefficient -1 and whose retained terms are master node values with interpolation weights.
    ''' When contactStates is given, every node that takes part is marked closed at the end.
    ''' </summary>
    Public Function GenerateMpcs(ByVal model As ModelData,
                                 ByVal contactStates As NodeContactState) As IEnumerable(Of MpcLowLevel)

        Dim allMpcs As New List(Of MpcLowLevel)

        If ContactType <> ContactTypeType.BondedNormal Then Return allMpcs
        If _MasterNamedSelection Is Nothing Or _SlaveNamedSelection Is Nothing Then Return allMpcs
        ' Shared faces stop the solve here with an exception, whereas ErrorCheck only warns about
        ' them; no maximum is passed, so the message carries the full count.
        If FindDuplicateFaces.Count > 0 Then Throw New SolverException(FindDuplicateFaces.Count & " " & DefaultName &
                                            " faces are common to both master and slave.")

        'Set up various information, particularly the kdtree.
        Dim faceMap As IDictionary(Of AFace, FaceWrapper) = Nothing
        Dim myKdTree As KDTree = Nothing
        ' Builds the face lookup and the k-d tree for the master selection into faceMap and
        ' myKdTree, which start as Nothing and are read in the node loop. cache holds FaceTriangle
        ' lists per face and is reused across all slave nodes.
        ProjectNodesOntoSurface.PrepareForFindMasterFace(model, _MasterNamedSelection, faceMap, myKdTree)
        'In some cases we need to impose MPCs for rotations.  This requires traversing the
        'connectivity array and so we need some flags to check off which nodes have already been seen
        'Only nodes that are within faces which themselves are part of the named selection, or at least nodes
        'part of such faces as 2D faces, will have the applicable rotational degrees of freedom.
        Dim cache As New Dictionary(Of AFace, IList(Of FaceTriangle))
        ' Used as a set of slave node IDs that receive rotation equations; the stored values are
        ' unused. It is filled only for the structural analysis types tested next, so no other
        ' type ever gets rotation equations.
        Dim faceDone As New Dictionary(Of Integer, Integer)
        ' Rotational coupling is set up for every type that gets displacement equations below.
        If model.AnalysisType = AnalysisTypeType.Static3D OrElse model.AnalysisType = AnalysisTypeType.Nonlinear3D OrElse
            model.AnalysisType = AnalysisTypeType.DynResp3D OrElse model.AnalysisType = AnalysisTypeType.Buckling3D OrElse
            model.AnalysisType = AnalysisTypeType.Eigen3D OrElse model.AnalysisType = AnalysisTypeType.MaxCode Then
            For Each slaveFace As AFace In _SlaveNamedSelection.FacesOrdered
                Dim element As ElementWrapper = model.Element(slaveFace.ElemID)
                ' Takes faces numbered up to 4 of flat elements and faces numbered above 1 of
                ' beams; the nodes of those faces are the ones coupled in rotation. Faces of
                ' elements that are neither flat nor beams add nothing.
                If (element.IsFlat And slaveFace.FaceID <= 4) _
                    Or (element.IsBeam And slaveFace.FaceID > 1) Then
                    For faceNode = 1 To element.Face(slaveFace.FaceID).NumFaceNodes
                        faceDone.Item(element.Face(slaveFace.FaceID).NodeId(faceNode)) = 0
                    Next
                End If
            Next
        End If

        Dim triangle As FaceTriangle
        Dim areaCoords() As Double

        ' Each node of the slave selection is handled once, in the order ToNodeSelection gives.
        For Each slaveNodeId As Integer In _SlaveNamedSelection.ToNodeSelection(model)

            Dim masterFace As FaceWrapper

            ' Finds the master face under the slave node and, through triangle and areaCoords, the
            ' triangle of that face holding the projection and the node's area coordinates in it.
            ' A result of Nothing means no master face was found, and this property then leaves
            ' the node unconstrained.
            masterFace = ProjectNodesOntoSurface.ProjectOntoFace(model.Mesh, model.NodeCoordinates(slaveNodeId), faceMap,
                                                                 triangle, areaCoords, myKdTree, cache)
            If masterFace Is Nothing Then Continue For

            'At this point we have information about which triangle contains the point (vertices, bigS_i, t_i, and
            'position of slave node in triangle (areaCoords)
            'as well as on which face in the named selection the point lies (masterFace).  From this we need to 
            'check if the point lies interiorly to the triangle, or on its periphery or coincides with a vertex.
            'If the latter, we need couplings for the transl/rotl dofs of the master node that the slave node agrees to.

            'We first specify the MPC to equate the translations of the master face to those of the slave node:
            'u_slave = u_master nodes

            'for each of u v w

            Dim nodeWeightsVertex(2)() As Double 'At each vertex, cache array of weights
            ' For each triangle vertex, the master face's shape functions evaluated at that
            ' vertex's face coordinates, indexed from 1 by master node. Mixing them with the area
            ' coordinates interpolates the shape functions at the slave point: area coordinates
            ' (0.2, 0.3, 0.5) give 0.2 × vertex 0 weights + 0.3 × vertex 1 weights + 0.5 × vertex
            ' 2 weights.
            For i As Integer = 0 To 2
                nodeWeightsVertex(i) = triangle.ElementFace.ShapeFunctions(triangle(i), triangle.FaceS(i))
            Next i

            ' When the master-side tree's nearest node to this position is the slave node itself,
            ' the node is also a master-side node and the value equations are skipped; the
            ' rotation equations below are still added.
            If myKdTree.NearestNeighbor(model.NodeCoordinates(slaveNodeId)).NodeId = slaveNodeId Then
                'Don't couple nodes if they are at the same position
            Else
                ' The analysis type decides which field is tied. Static3D gets an
                ' electric-potential equation as well as the three displacement equations; the
                ' other structural types get displacements only, thermal types temperature, DC
                ' current electric potential and Helmholtz acoustics pressure. Any other type adds
                ' nothing for this node.
                Select Case model.AnalysisType
                    Case AnalysisTypeType.Static3D
                        allMpcs.Add(
                            couple1Dof(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords,
                                       PointLoad.PointLoadType.ElectricPotential))
                        allMpcs.AddRange(
                            coupleDisplacement(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords, model))
                    Case AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D,
                        AnalysisTypeType.Buckling3D,
                         AnalysisTypeType.MaxCode
                        allMpcs.AddRange(
                            coupleDisplacement(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords, model))
                    Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                        allMpcs.Add(
                            couple1Dof(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords,
                                       PointLoad.PointLoadType.Temperature))
                    Case AnalysisTypeType.DCCurrent3D
                        allMpcs.Add(
                            couple1Dof(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords,
                                       PointLoad.PointLoadType.ElectricPotential))
                    Case AnalysisTypeType.HelmholtzAcoustic3D
                        allMpcs.Add(
                            couple1Dof(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords,
                                       PointLoad.PointLoadType.Pressure))
                End Select
            End If

            'Then we set up the MPCs for rotations.
            If faceDone.ContainsKey(slaveNodeId) Then
                ' Only nodes collected into faceDone get the three rotation equations, and they
                ' get them even when the value equations were skipped as coincident.
                allMpcs.AddRange(coupleRotation(slaveNodeId, masterFace, nodeWeightsVertex, triangle, areaCoords))
            End If
        Next slaveNodeId

        ' Marks the condensed slave node and every master node with a non-zero weight as closed;
        ' master nodes with zero weight take no part in the equation and keep their state.
        If contactStates IsNot Nothing Then
            For Each mpc In allMpcs
                contactStates.SetState(mpc.CondensedTerm.NodeId, NodeContactState.OpenClosedType.Closed)
                For Each retTerm In mpc.RetainedTerms
                    If retTerm.Value <> 0.0 Then contactStates.SetState(retTerm.NodeId, NodeContactState.OpenClosedType.Closed)
                Next
            Next
        End If

        Return allMpcs

    End Function

    ''' <summary>
    ''' Builds one equation for a scalar degree of freedom: the slave value with coefficient -1 and
    ''' each master node n with weight w_n, the shape function of node n interpolated at the slave
    ''' point. If each vertex's shape function values sum to 1, the weights also sum to 1 because
    ''' the area coordinates do, so a uniform master field is met by the same slave value.
    ''' </summary>
    Private Function couple1Dof(ByVal slaveNodeId As Integer, ByVal masterFace As FaceWrapper,
                        ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle,
                        ByVal areaCoords() As Double, ByVal dof As PointLoad.PointLoadType) _
                        As MpcLowLevel

        'Eliminates the given dof on the slave node
        Dim nodeWeights(masterFace.NumFaceNodes) As Double

        ' The weight array runs from 0 to NumFaceNodes so nodes are indexed from 1; slot 0 stays
        ' zero. Example: area coordinates (1, 0, 0) put the slave on vertex 0, so w_n equals that
        ' vertex's shape function value for node n.
        For n = 1 To masterFace.NumFaceNodes
            For s = 0 To 2
                nodeWeights(n) += nodeWeightsVertex(s)(n) * areaCoords(s)
            Next
        Next

        ' Returned through the function name; this equation passes True to MpcLowLevel, while the
        ' displacement and rotation equations pass False.
        couple1Dof = New MpcLowLevel(True)
        couple1Dof.CondensedTerm = New NodeDofValue(slaveNodeId, dof, -1.0)
        For n = 1 To masterFace.NumFaceNodes
            couple1Dof.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), dof, nodeWeights(n)))
        Next

    End Function

    ''' <summary>
    ''' Builds three equations, one per slave displacement component, each with retained terms on
    ''' all three displacement components of every master node; Coefficients(c)(n) holds the weights
    ''' of node n's X, Y and Z displacements in slave component c. Two parts are summed: the
    ''' interpolated weight on the matching component and, for a slave lying a signed distance tt
    ''' off the triangle's plane, tt times the linearised change of the triangle's unit normal, so
    ''' the slave follows the face as if rigidly offset from it.
    ''' </summary>
    Private Function coupleDisplacement(ByVal slaveNodeId As Integer, ByVal masterFace As FaceWrapper,
                                        ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle,
                                        ByVal areaCoords() As Double, ByVal model As ModelData) _
        As IEnumerable(Of MpcLowLevel)

        Dim t1, t2, Nrl As VectorDouble
        'Calculate the three displacement component MPCs for the node
        Dim tt As Double

        With triangle
            t1 = .VertexPosition(1).Minus(.VertexPosition(0))
            t2 = .VertexPosition(2).Minus(.VertexPosition(0))
            ' tt is the signed distance of the slave node from the triangle's plane along the unit
            ' normal of t1 × t2; when the node lies in the plane it is zero, and the first
            ' coefficient loop then adds nothing.
            tt = model.NodeCoordinates(slaveNodeId).Minus(triangle.VertexPosition(0)).Dot(t1.Cross(t2).NormalizedReally)

            Dim Svector, Nvector, Cvector As VectorDouble

            Dim Coefficients As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
            For Each rotorDisp In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
                Coefficients(rotorDisp) = New VectorDouble(masterFace.NumFaceNodes) {}
            Next

            ' C is the unscaled normal, its length twice the triangle area. Nrl = C × t2 and S =
            ' t1 × C both lie in the plane; dividing (C·δt1) Nrl + (C·δt2) S by |C|^3 gives the
            ' change of C/|C| when edges t1 and t2 move by δt1 and δt2, because in-plane edge
            ' motions change only the length of C.
            Cvector = t1.Cross(t2)
            Nvector = t2.Cross(Cvector)
            Nrl = Nvector.Times(-1.0)
            Svector = t1.Cross(Cvector)

            ' For master node n, δt1 is its weight at vertex 1 minus its weight at vertex 0 and
            ' δt2 uses vertex 2 minus vertex 0, while C(axis) picks the normal part of its
            ' displacement along axis. A node whose weights are equal at all three vertices
            ' contributes nothing here.
            For n = 1 To masterFace.NumFaceNodes
                For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
                    Coefficients(PointLoad.PointLoadType.DisplX)(n)(axis, 0) += Nrl.X * Cvector(axis, 0) * (nodeWeightsVertex(1)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                    Coefficients(PointLoad.PointLoadType.DisplX)(n)(axis, 0) += Svector.X * Cvector(axis, 0) * (nodeWeightsVertex(2)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                    Coefficients(PointLoad.PointLoadType.DisplY)(n)(axis, 0) += Nrl.Y * Cvector(axis, 0) * (nodeWeightsVertex(1)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                    Coefficients(PointLoad.PointLoadType.DisplY)(n)(axis, 0) += Svector.Y * Cvector(axis, 0) * (nodeWeightsVertex(2)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                    Coefficients(PointLoad.PointLoadType.DisplZ)(n)(axis, 0) += Nrl.Z * Cvector(axis, 0) * (nodeWeightsVertex(1)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                    Coefficients(PointLoad.PointLoadType.DisplZ)(n)(axis, 0) += Svector.Z * Cvector(axis, 0) * (nodeWeightsVertex(2)(n) - nodeWeightsVertex(0)(n)) * tt / (t1.Cross(t2)).Magnitude ^ 3
                Next
            Next

            ' Adds the interpolated shape function weight only on the diagonal: slave X takes
            ' master X, slave Y master Y, slave Z master Z, as in couple1Dof.
            For n = 1 To masterFace.NumFaceNodes
                For s = 0 To 2
                    Coefficients(PointLoad.PointLoadType.DisplX)(n).X += nodeWeightsVertex(s)(n) * areaCoords(s)
                    Coefficients(PointLoad.PointLoadType.DisplY)(n).Y += nodeWeightsVertex(s)(n) * areaCoords(s)
                    Coefficients(PointLoad.PointLoadType.DisplZ)(n).Z += nodeWeightsVertex(s)(n) * areaCoords(s)

                Next
            Next

            Dim allMpcs As New List(Of MpcLowLevel)

            ' Each equation gets 3 × NumFaceNodes retained terms, written even when a coefficient
            ' is zero; only the contact-state marking in GenerateMpcs skips zero weights.
            For Each elim In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
                Dim newMpc = New MpcLowLevel(False)
                newMpc.CondensedTerm = New NodeDofValue(slaveNodeId, elim, -1.0)
                For n = 1 To masterFace.NumFaceNodes
                    newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplX, Coefficients(elim)(n).X))
                    newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplY, Coefficients(elim)(n).Y))
                    newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplZ, Coefficients(elim)(n).Z))
                Next
                allMpcs.Add(newMpc)
            Next

            Return allMpcs
        End With

    End Function

    ''' <summary>
    ''' Builds three equations that give the slave node's global rotations from master node
    ''' displacements only; master rotations do not appear. Rotations are first formed in a local
    ''' frame of the projection triangle: about x' as ∂w/∂y', about y' as -∂w/∂x' and about the
    ''' normal as ½(∂v/∂x' - ∂u/∂y'), with u, v and w the local displacement components interpolated
    ''' linearly over the triangle's vertices. The local coefficients are then rotated back to
    ''' global axes.
    ''' </summary>
    Private Function coupleRotation(ByVal slaveNodeId As Integer, ByVal masterFace As FaceWrapper,
                                    ByVal nodeWeightsVertex()() As Double, ByVal triangle As FaceTriangle,
                                    ByVal areaCoords() As Double) As IEnumerable(Of MpcLowLevel)
        'Calculate three rotation component MPCs for the node.

        Dim Transform As New LittleMatrix(3, 3)
        ' Columns are x' along edge 0→1, z' along the triangle normal and y' = z' × edge, each of
        ' unit length; after the transpose these axes are rows, so TimesVector gives local
        ' components and Transform(k, axis) is the global axis component of local axis k.
        With Transform
            'Define x' and z' in terms of x and y and note that x'y'z' coordinate system is right-handed in all cases.
            .ColumnVector(1) = triangle.VertexPosition(1).Minus(triangle.VertexPosition(0)).Normalized
            .ColumnVector(3) = triangle.VertexPosition(1).Minus(triangle.VertexPosition(0)).Cross(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).Normalized
            .ColumnVector(2) = .ColumnVector(3).Cross(triangle.VertexPosition(1).Minus(triangle.VertexPosition(0))).Normalized
            'Invert.  Now it converts global vectors to local x'y'z' vectors.
            Transform = Transform.Transpose
        End With

        Dim Coefficients As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())

        For Each rotorDisp In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Coefficients(rotorDisp) = New VectorDouble(masterFace.NumFaceNodes) {}
        Next

        'Local in-plane coordinates of the triangle vertices; vertex 0 is the origin.
        Dim vertexX(2), vertexY(2) As Double

        ' Vertex 0 is the origin and vertex 1 lies on x', so vertexX(0), vertexY(0) and vertexY(1)
        ' keep their default zero and only three coordinates are set. Example: a triangle at
        ' (0,0), (2,0) and (0,1) in local axes gives vertexX = (0, 2, 0) and vertexY = (0, 0, 1).
        vertexX(1) = Transform.TimesVector(triangle.VertexPosition(1).Minus(triangle.VertexPosition(0))).X
        vertexX(2) = Transform.TimesVector(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).X
        vertexY(2) = Transform.TimesVector(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).Y

        ' Fills the RotZ coefficients before the loops below add to RotX and RotY; all three stay
        ' in local axes until the conversion further down.
        RotationAboutNormal(Coefficients, vertexX, vertexY, Transform, nodeWeightsVertex, masterFace)

        ' Rotation about x' is ∂w/∂y' of the linear interpolation, where w is the normal
        ' component, hence Transform(3, axis). The three factors are the y' derivatives of the
        ' vertex functions; for the example triangle they are -1, 0 and 1, so the rotation is w2 -
        ' w0 over the height 1.
        For n = 1 To masterFace.NumFaceNodes
            For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}

                Coefficients(PointLoad.PointLoadType.RotX)(n)(axis, 0) += (-1.0 / vertexY(2) + vertexX(2) / (vertexX(1) * vertexY(2))) * nodeWeightsVertex(0)(n) * Transform(3, axis)
                Coefficients(PointLoad.PointLoadType.RotX)(n)(axis, 0) += (-vertexX(2) / (vertexX(1) * vertexY(2))) * nodeWeightsVertex(1)(n) * Transform(3, axis)
                Coefficients(PointLoad.PointLoadType.RotX)(n)(axis, 0) += (1.0 / vertexY(2)) * nodeWeightsVertex(2)(n) * Transform(3, axis)
            Next
        Next

        ' Rotation about y' is -∂w/∂x'. The x' derivative of vertex 2's function is zero because
        ' vertex 1 lies on x', so only vertices 0 and 1 appear; the example triangle gives (w0 -
        ' w1) / 2.
        For n = 1 To masterFace.NumFaceNodes
            For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
                Coefficients(PointLoad.PointLoadType.RotY)(n)(axis, 0) += (1.0 / vertexX(1)) * nodeWeightsVertex(0)(n) * Transform(3, axis)
                Coefficients(PointLoad.PointLoadType.RotY)(n)(axis, 0) -= (1.0 / vertexX(1)) * nodeWeightsVertex(1)(n) * Transform(3, axis)
            Next
        Next

        ' For each master node and displacement axis the local coefficients form a vector (θx',
        ' θy', θz') that the transpose of Transform, the local-to-global map, turns into global
        ' rotation coefficients. They go into a separate dictionary so local values are not
        ' overwritten while still being read.
        Dim Coefficients2 As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each rotorDisp In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Coefficients2(rotorDisp) = New VectorDouble(masterFace.NumFaceNodes) {}
        Next

        'Convert the coefficients of the local rotations back to global rotations.
        For n = 1 To masterFace.NumFaceNodes
            For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
                Dim localCoefficients As New VectorDouble(Coefficients(PointLoad.PointLoadType.RotX)(n)(axis, 0),
                                                          Coefficients(PointLoad.PointLoadType.RotY)(n)(axis, 0),
                                                          Coefficients(PointLoad.PointLoadType.RotZ)(n)(axis, 0))
                Dim globalCoefficients As VectorDouble = Transform.Transpose.TimesVector(localCoefficients)
                Coefficients2(PointLoad.PointLoadType.RotX)(n)(axis, 0) = globalCoefficients.X
                Coefficients2(PointLoad.PointLoadType.RotY)(n)(axis, 0) = globalCoefficients.Y
                Coefficients2(PointLoad.PointLoadType.RotZ)(n)(axis, 0) = globalCoefficients.Z
            Next
        Next

        Dim allMpcs As New List(Of MpcLowLevel)

        ' Same layout as the displacement equations: slave RotX, RotY or RotZ condensed with -1,
        ' and retained terms on the three displacement components of every master node.
        For Each elim In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Dim newMpc = New MpcLowLevel(False)
            newMpc.CondensedTerm = New NodeDofValue(slaveNodeId, elim, -1.0)
            For n = 1 To masterFace.NumFaceNodes
                newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplX, Coefficients2(elim)(n).X))
                newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplY, Coefficients2(elim)(n).Y))
                newMpc.AddRetainedTerm(New NodeDofValue(masterFace.NodeId(n), PointLoad.PointLoadType.DisplZ, Coefficients2(elim)(n).Z))
            Next
            allMpcs.Add(newMpc)
        Next

        Return allMpcs

    End Function

    ''' <summary>
    ''' Adds the local rotation about the normal, ½(∂v/∂x' - ∂u/∂y'), to the RotZ coefficients, with
    ''' u and v the x' and y' displacement parts interpolated linearly over the triangle. It forms
    ''' the Jacobian of the linear triangle from the local vertex coordinates, inverts it to get
    ''' each vertex function's x' and y' derivatives, and spreads each vertex's share onto master
    ''' nodes through that vertex's shape function weights.
    ''' </summary>
    Private Sub RotationAboutNormal(coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), vertexX() As Double, vertexY() As Double,
                                    transform As LittleMatrix, nodeWeightsVertex()() As Double, masterFace As FaceWrapper)
        'Rotation about local z', i.e. the normal to the master face, from the master node dofs
        Dim delU(9) As Double 'derivative of the linear triangle shape functions, vertices 1 through 3
        Dim delV(9) As Double 'derivative of the linear triangle shape functions, vertices 1 through 3

        ' Derivatives of the vertex functions 1 - ξ - η, ξ and η with respect to ξ (delU) and η
        ' (delV), indexed 1 to 3 for vertices 0 to 2; the other slots stay zero.
        delU(1) = -1.0
        delU(2) = 1.0
        delU(3) = 0.0
        delV(1) = -1.0
        delV(2) = 0.0
        delV(3) = 1.0

        ' uU is the Jacobian [∂x'/∂ξ, ∂y'/∂ξ; ∂x'/∂η, ∂y'/∂η]; with vertex 1 on x' it is [[x1, 0],
        ' [x2, y2]], so [[2, 0], [0, 1]] for the example triangle. A triangle of zero area makes
        ' it singular.
        Dim uU As New LittleMatrix(2, 2)
        For i As Integer = 1 To 3
            uU(1, 1) += delU(i) * vertexX(i - 1)
            uU(1, 2) += delU(i) * vertexY(i - 1)
            uU(2, 1) += delV(i) * vertexX(i - 1)
            uU(2, 2) += delV(i) * vertexY(i - 1)
        Next
        Dim uUI As LittleMatrix = uU.Inverse()

        ' delvr(i) is ∂N_i/∂x' and delus(i) is ∂N_i/∂y', obtained through the inverse Jacobian.
        ' For the example triangle delvr = (-0.5, 0.5, 0) and delus = (-1, 0, 1).
        Dim delvr(9) As Double
        Dim delus(9) As Double
        For i As Integer = 1 To 3
            delvr(i) = uUI(1, 1) * delU(i) + uUI(1, 2) * delV(i)
            delus(i) = uUI(2, 1) * delU(i) + uUI(2, 2) * delV(i)
        Next

        ' transform(2, axis) and transform(1, axis) pick the y' and x' parts of a global
        ' displacement, so the sum is ½(∂v/∂x' - ∂u/∂y') expressed as coefficients on each master
        ' node's global displacement components.
        For n As Integer = 1 To masterFace.NumFaceNodes
            For i As Integer = 1 To 3
                For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
                    coefficients(PointLoad.PointLoadType.RotZ)(n)(axis, 0) += 0.5 * delvr(i) * transform(2, axis) * nodeWeightsVertex(i - 1)(n)
                    coefficients(PointLoad.PointLoadType.RotZ)(n)(axis, 0) -= 0.5 * delus(i) * transform(1, axis) * nodeWeightsVertex(i - 1)(n)
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Rotation-about-normal term built from the master face's own shape function derivatives
    ''' rather than the linear triangle. The slave point's face coordinates (r, s) are interpolated
    ''' from the triangle vertices with the area coordinates, the face nodes are put in local axes
    ''' to build the Jacobian there, and each face node's x' and y' derivatives feed its RotZ
    ''' coefficient directly, without vertex weights. Arrays of ten slots allow faces of at most
    ''' nine nodes.
    ''' </summary>
    Private Sub RotationAboutNormalWholeFace(coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), transform As LittleMatrix,
                                    nodeWeightsVertex()() As Double, masterFace As FaceWrapper, triangle As FaceTriangle, areaCoords() As Double)
        'Rotation about local z', i.e. the normal to the master face, from the master node dofs
        Dim vertexuv(9) As VectorDouble 'node positions in local coordinates

        For i As Integer = 1 To masterFace.NumFaceNodes
            vertexuv(i) = transform.TimesVector(masterFace.Coordinates(i))
        Next i

        Dim r, s As Double
        For i As Integer = 0 To 2
            ' triangle(i) and triangle.FaceS(i) are vertex i's face coordinates, so this is linear
            ' interpolation; area coordinates (1, 0, 0) put (r, s) at vertex 0's face position.
            r += triangle(i) * areaCoords(i)
            s += triangle.FaceS(i) * areaCoords(i)
        Next

        Dim delU(9) As Double 'shape function derivatives with r
        Dim delV(9) As Double 'shape function derivatives with s
        masterFace.ShapeFunctionDerivatives(r, s, delU, delV)
        Dim uU As New LittleMatrix(2, 2)
        For i As Integer = 1 To masterFace.NumFaceNodes
            uU(1, 1) += delU(i) * vertexuv(i).X
            uU(1, 2) += delU(i) * vertexuv(i).Y
            uU(2, 1) += delV(i) * vertexuv(i).X
            uU(2, 2) += delV(i) * vertexuv(i).Y
        Next
        Dim uUI As LittleMatrix = uU.Inverse()

        Dim delvr(9) As Double
        Dim delus(9) As Double
        For i As Integer = 1 To masterFace.NumFaceNodes
            delvr(i) = uUI(1, 1) * delU(i) + uUI(1, 2) * delV(i)
            delus(i) = uUI(2, 1) * delU(i) + uUI(2, 2) * delV(i)
        Next

        For i As Integer = 1 To masterFace.NumFaceNodes
            For Each axis In {AxisType.X, AxisType.Y, AxisType.Z}
                coefficients(PointLoad.PointLoadType.RotZ)(i)(axis, 0) += 0.5 * delvr(i) * transform(2, axis)
                coefficients(PointLoad.PointLoadType.RotZ)(i)(axis, 0) -= 0.5 * delus(i) * transform(1, axis)
            Next axis
        Next

    End Sub

    ''' <summary>
    ''' Seeds the normal and tangential stiffness from the model when one is given; with Nothing, as
    ''' DeepCopyDerivedOnce passes, only the base constructor runs. The element used is the one
    ''' behind the first face of the current named selection, or element 1 when that yields none and
    ''' the model has any elements.
    ''' </summary>
    Public Sub New(ByVal model As ModelData, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)

        'Defaults.
        Dim elemId As Integer

        If model IsNot Nothing Then
            For Each blah In model.NamedSelections.Current.FacesOrdered
                elemId = blah.ElemID
                Exit For
            Next

            ' elemId stays 0 when the current selection has no faces, because the loop body never
            ' runs.
            If elemId = 0 And model.NumElements >= 1 Then elemId = 1
            If elemId > 0 Then
                ' The default stiffness is ten times the largest of the three Young's moduli,
                ' rounded to one significant digit through the G1 format: E = 2.1e11 gives 2.1e12,
                ' formatted as 2E+12 and parsed back as 2e12. If parsing fails, TryParse leaves ui
                ' at 0.
                Dim Emodulus As Double = Math.Max(model.Element(elemId).Material.CalcProp(MaterialProp.YoungsModulusU),
                                                  model.Element(elemId).Material.CalcProp(MaterialProp.YoungsModulusV))
                Emodulus = Math.Max(model.Element(elemId).Material.CalcProp(MaterialProp.YoungsModulusW), Emodulus)
                Dim ui As Double
                Double.TryParse((Emodulus * 10.0).ToString("G1"), ui)
                NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, ui)
                TangentialStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, ui)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads a contact element from XML; master and slave are looked up by the names in the
    ''' selectionmaster and selectionslave attributes. For an older form, fromOld decides which
    ''' attributes are read and the method returns before the type attribute is examined; otherwise
    ''' that attribute picks the contact kind.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection,
                   ByVal configurations As IConfigurationCollection,
                   ByVal fromOld As OldContactType)
        MyBase.new(configurations)

        'Read XML file.  This constructor directly sets private data rather than deep copying.

        Dim name As String = xpiter.Current.GetAttribute("selectionmaster", "")

        _MasterNamedSelection = namedSelections.GetByName(name)

        name = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(name)

        'from old stuff.  If we read from the older forms of contact element then convert them into the new form.
        If fromOld = OldContactType.BondedContact Then
            ' The later flag wins: tie gives BondedTie, elastic then gives BondedElastic even if
            ' tie was also set, and with neither flag the kind stays BondedNormal.
            ContactType = ContactTypeType.BondedNormal
            If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("tie", "")) Then ContactType = ContactTypeType.BondedTie
            If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("elastic", "")) Then ContactType = ContactTypeType.BondedElastic
            ' If(x, y) keeps the existing component whenever ReadLoadComponent returns Nothing, so
            ' the scalar objects must exist before this body runs. The tangential stiffness is a
            ' DeepCopy of the normal one rather than the same component.
            TieTolerance.Component = If(CommonCode.ReadLoadComponent(QuantityType.First, xpiter, "tolerance"), TieTolerance.Component)
            NormalStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "stiffness"), NormalStiffness.Component)
            TangentialStiffness.Component = NormalStiffness.Component.DeepCopy
            Exit Sub
        ElseIf fromOld = OldContactType.Contact Then
            ' The old contact form becomes UnilateralElastic, with k as the normal stiffness and
            ' stickslope as the tangential stiffness.
            ContactType = ContactTypeType.UnilateralElastic
            NormalStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "k"), NormalStiffness.Component)
            TangentialStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "stickslope"), TangentialStiffness.Component)
            FrictionCoefficientMu.Component = If(CommonCode.ReadLoadComponent(QuantityType.Dimensionless, xpiter, "frictioncoefficient"), FrictionCoefficientMu.Component)
            Exit Sub
        ElseIf fromOld = OldContactType.ThermalContactConductance Then
            ' The old thermal conductance form becomes BondedElastic; only the conductance is
            ' read, so the stiffnesses keep their current values.
            ContactType = ContactTypeType.BondedElastic
            ConductancePerArea.Component = If(CommonCode.ReadLoadComponent(QuantityType.HeatFluxPerUnitTemperature, xpiter, "conductanceperarea"), ConductancePerArea.Component)
            Exit Sub
        End If

        ' These strings must match what WriteLimlFile writes; an unknown or missing value leaves
        ' ContactType unchanged.
        Select Case xpiter.Current.GetAttribute("type", "")
            Case "bondedce"
                ContactType = ContactTypeType.BondedNormal
            Case "bondedtie"
                ContactType = ContactTypeType.BondedTie
            Case "bondedelastic"
                ContactType = ContactTypeType.BondedElastic
            Case "unilateralelastic"
                ContactType = ContactTypeType.UnilateralElastic
        End Select

    End Sub

    ''' <summary>
    ''' Shows the contact dialog filled from the current state and, only when it closes with OK,
    ''' copies everything back and returns True; otherwise all fields stay as they were and the
    ''' result is False.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean,
                                     ByVal namedSelections As NamedSelectionCollection,
                                     ByVal maxNodeId As Integer,
                                     ByVal solver As SolverType,
                                     ByVal analysisType As AnalysisTypeType,
                                     ByVal ic As Boolean) As Boolean

        Dim Result As Boolean 'true if some change is applied.
        Dim scf As New frmContact
        scf.Text = DefaultName

        namedSelections.PopulateComboBox(scf.cboNsMaster, _MasterNamedSelection, AllowedSelectionTypes, DefaultName)
        namedSelections.PopulateComboBox(scf.cboNsSlave, _SlaveNamedSelection, AllowedSelectionTypes, DefaultName, False)
        scf.SetLoadComponents(TieTolerance.Component.UiEditControlSimple("Position tolerance (0 for automatic)"),
                              NormalStiffness.Component.UiEditControlSimple("Normal stiffness per unit area"),
                              TangentialStiffness.Component.UiEditControlSimple("Tangential stiffness per unit area"),
                              FrictionCoefficientMu.Component.UiEditControlSimple("Friction coefficient μ"),
                              ConductancePerArea.Component.UiEditControlSimple("Thermal conductance per unit area"),
                              ContactType,
                              analysisType,
                              solver)
        If CommonCode.UIState.ShowForm(scf) = DialogResult.OK Then

            'At this point we have to assume a change. Future make a check for a change.
            ViewChanges.Manager = True

            SelectionPropertyHelper.ChangeNamedSelections(_MasterNamedSelection, _SlaveNamedSelection,
                                                          namedSelections, scf.cboNsMaster, scf.cboNsSlave)

            ' Each scalar is replaced by a new object built from its dialog control, using the
            ' same quantity types that ComponentsByName lists.
            ContactType = scf.GetContactType
            TieTolerance = New LoadScalar(QuantityType.First, scf.ToleranceControl)
            NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, scf.NormalStiffnessControl)
            TangentialStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, scf.TangentialStiffnessControl)
            FrictionCoefficientMu = New LoadScalar(QuantityType.Dimensionless, scf.FrictionCoefficientControl)
            ConductancePerArea = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, scf.ConductanceControl)

            'Result is true if a change has been made.
            Result = True
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Builds the copy with a Nothing model so no stiffness defaults are computed, then fills every
    ''' field itself: selections through CopyOfMe when set, scalars through DeepCopy.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0

        Dim newOne As New spContact2(Nothing, Nothing)
        newOne.ViewChanges = Me.ViewChanges

        If _MasterNamedSelection IsNot Nothing Then newOne._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        If _SlaveNamedSelection IsNot Nothing Then newOne._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe
        newOne.ContactType = ContactType
        newOne.TieTolerance = TieTolerance.DeepCopy
        newOne.NormalStiffness = NormalStiffness.DeepCopy
        newOne.TangentialStiffness = TangentialStiffness.DeepCopy
        newOne.FrictionCoefficientMu = FrictionCoefficientMu.DeepCopy
        newOne.ConductancePerArea = ConductancePerArea.DeepCopy

        Return newOne
    End Function

    ''' <summary>
    ''' Writes one element named by TypeName holding the two selection names and the type string
    ''' that the XML constructor reads back; WriteLimlFileCommon adds the rest before the element
    ''' closes.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)

        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
        Writer.WriteAttributeString("selectionslave", "", NsNameSlave)

        Dim contactString As String
        Select Case ContactType
            Case ContactTypeType.BondedNormal
                contactString = "bondedce"
            Case ContactTypeType.BondedTie
                contactString = "bondedtie"
            Case ContactTypeType.BondedElastic
                contactString = "bondedelastic"
            Case ContactTypeType.UnilateralElastic
                contactString = "unilateralelastic"
        End Select
        Writer.WriteAttributeString("type", "", contactString)

        WriteLimlFileCommon(Writer)

        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Builds the tree node: an icon chosen from the contact kind, child nodes for whichever
    ''' selections are set, and error reports unless the property is suppressed. The master
    ''' selection is checked with a fixed True flag, the slave one with the result of
    ''' ValidityAnalysisType, which also gates the contact-specific checks in ErrorCheck. It clears
    ''' ViewChanges.Manager, which EditUI and ChangeUnits set.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection,
                                              ByVal allowTimeDependence As Boolean,
                                              ByVal namedSelections As NamedSelectionCollection,
                                              ByVal model As ModelData) _
                                               As Windows.Forms.TreeNode

        Dim imageIndex As Integer
        ' BondedElastic gets a separate icon in thermal analyses; otherwise it shares the icon of
        ' the two bonded kinds, and UnilateralElastic has its own.
        Select Case ContactType
            Case ContactTypeType.BondedNormal, ContactTypeType.BondedTie
                imageIndex = 42
            Case ContactTypeType.BondedElastic
                If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or
                    model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
                    imageIndex = 52 'Conductance
                Else
                    imageIndex = 42
                End If
            Case ContactTypeType.UnilateralElastic
                imageIndex = 43
        End Select

        Dim result As New ManagerCustomTreeNode(DisplayName,
                                                      New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model),
                                                      imageIndex)

        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))

        'First include the named selections used
        If _MasterNamedSelection IsNot Nothing Then
            result.Nodes.Add(_MasterNamedSelection.ManagerTreeNode(model, namedSelections, "Master"))
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            result.Nodes.Add(_SlaveNamedSelection.ManagerTreeNode(model, namedSelections, "Slave"))
        End If

        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes(), _MasterNamedSelection, True,
                                               "No master faces.")
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes(), _SlaveNamedSelection,
                                               ValidityAnalysisType(model.AnalysisType, model.Solver), "No slave faces.")
            If ValidityAnalysisType(model.AnalysisType, model.Solver) Then ErrorCheck(model, result)
        End If

        If ManagerNodeExpanded Then
            result.Expand()
        End If

        ViewChanges.Manager = False

        Return result

    End Function

    ''' <summary>
    ''' Reports problems on the tree node. An invalid combination of contact kind, analysis type and
    ''' solver is reported as fatal and skips the face checks; otherwise, with both selections set,
    ''' it looks at shared faces and at the element kinds behind the faces. The parameter checks,
    ''' the large-displacement warning, the impedance clash and the pyramid checks run in every
    ''' case.
    ''' </summary>
    Private Sub ErrorCheck(ByVal model As ModelData, ByVal result As ManagerCustomTreeNode)

        Dim contactName As String
        Select Case ContactType
            Case ContactTypeType.BondedNormal
                contactName = "Constraint equations"
            Case ContactTypeType.BondedTie
                contactName = "*TIE"
            Case ContactTypeType.BondedElastic
                contactName = "Bonded Elastic"
            Case ContactTypeType.UnilateralElastic
                contactName = "Unilateral"
        End Select

        If Not ValidityContactType(ContactType, model.AnalysisType, model.Solver) Then
            result.ReportError(contactName & " is not allowed with this analysis type and solver.", ErrorSeverity.Fatal)
        ElseIf _MasterNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection IsNot Nothing Then

            'Something wrong if the same named selections are used for both master and slave!
            If _MasterNamedSelection Is _SlaveNamedSelection Then
                result.ReportError("Master and slave face selections are the same.", ErrorSeverity.Warning)
            Else
                ' The 10000 cap makes the count a lower bound, hence "or more" in the message.
                Dim Duplicates As IList(Of AFace) = FindDuplicateFaces(10000)
                If Duplicates.Count > 0 Then result.ReportError(Duplicates.Count & " or more faces are common to both master and slave.", ErrorSeverity.Warning)
            End If

            ' hasSolid is set when any master or slave face lies on an element that is not a
            ' volume; hasEdge marks face 1 of a line element on either side; hasBody is set only
            ' from master faces that fall into neither accepted case below.
            Dim hasSolid As Boolean = False
            Dim hasEdge As Boolean = False
            Dim hasBody As Boolean = False
            For Each blah In _MasterNamedSelection.FacesOrdered
                Dim eshape = model.Mesh.Element(blah.ElemID).Shape
                If Not ElementWrapper.IsVolume(eshape) Then
                    hasSolid = True
                    ' Faces numbered 5 and above on flat elements are accepted as 2D master faces
                    ' and set neither hasEdge nor hasBody.
                    If Not (ElementWrapper.IsFlat(eshape) And blah.FaceID >= 5) Then
                        'Flag covers midplane faces also, that are line and beam body faces 2 or above.
                        If ElementWrapper.IsLine(eshape) And blah.FaceID = 1 Then
                            hasEdge = True
                        Else
                            hasBody = True
                        End If
                    End If
                End If
            Next
            For Each blah In _SlaveNamedSelection.FacesOrdered
                Dim eshape = model.Mesh.Element(blah.ElemID).Shape
                If Not ElementWrapper.IsVolume(eshape) Then
                    hasSolid = True
                    If ElementWrapper.IsLine(eshape) And blah.FaceID = 1 Then
                        hasEdge = True
                    End If
                End If
            Next
            ' With CCX, tie and constraint-equation contact give a fatal error as soon as any face
            ' on either side lies on a non-volume element.
            If (ContactType = ContactTypeType.BondedTie Or ContactType = ContactTypeType.BondedNormal) And
               model.Solver = SolverType.CCX Then
                'Elements in named selections all need to be solid with CCX
                If hasSolid = True Then result.ReportError("Some faces are not on solid elements. Only 3D solid elements are allowed with the CCX solver and " & contactName & ".", ErrorSeverity.Fatal)
            End If
            ' With the internal solver only the master side is restricted; the slave faces may
            ' have any shape.
            If (ContactType = ContactTypeType.BondedNormal) And model.Solver = SolverType.Internal Then
                If hasBody = True Then result.ReportError("Some master faces are not 2D. Only solid element faces and shell surface faces are allowed. Other face shapes can be slave.", ErrorSeverity.Fatal)
            End If
            ' Offsets are checked on the slave selection only, using the element orientations
            ' cached for display.
            If (ContactType = ContactTypeType.BondedNormal) And model.Solver = SolverType.Internal _
                    AndAlso spElementOffset.SelectionHasOffsets(model, _SlaveNamedSelection, model.DisplayCache.ElementOrientations) Then
                result.ReportError("Offset beams and shells are not allowed for slave faces with " & contactName & ".", ErrorSeverity.Fatal)
            End If
            If ContactType = ContactTypeType.BondedElastic Then
                If hasEdge = True Then result.ReportError("Some faces are line element edges. Only the end faces of beams and any faces of solid or shell elements are allowed.", ErrorSeverity.Fatal)
            End If
        End If

        If ContactType = ContactTypeType.BondedNormal Then SelectionPropertyHelper.LargeDisplacementWarning(result, model, False, True)
        ' BondedElastic needs a non-zero conductance in thermal analyses (warning) and positive
        ' normal and tangential stiffness in other analyses (fatal).
        If ContactType = ContactTypeType.BondedElastic Then
            If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or
                model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
                If ConductancePerArea.NativeValueTimeless = 0 Then
                    result.ReportError("Thermal conductance per unit area is zero. It must be strictly positive.", ErrorSeverity.Warning)
                End If
            Else
                If NormalStiffness.NativeValueTimeless <= 0 Then
                    result.ReportError("Normal stiffness per unit area is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
                End If
                If TangentialStiffness.NativeValueTimeless <= 0 Then
                    result.ReportError("Tangential stiffness per unit area is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
                End If
            End If
        End If
        ' A zero friction coefficient turns friction off, so the tangential stiffness is only
        ' checked when μ is non-zero, and then only as a warning.
        If ContactType = ContactTypeType.UnilateralElastic Then
            If NormalStiffness.NativeValueTimeless <= 0 Then
                result.ReportError("Normal stiffness per unit area is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
            End If
            If FrictionCoefficientMu.NativeValueTimeless <> 0 Then 'Otherwise friction is turned off
                If TangentialStiffness.NativeValueTimeless <= 0 Then
                    result.ReportError("Tangential stiffness per unit area is less than or equal to zero. It must be strictly positive for friction to be applied.", ErrorSeverity.Warning)
                End If
            End If
        End If
        ' This contact is refused in Helmholtz analyses, 2D or 3D, whenever the model has any
        ' impedance property.
        If (model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D) AndAlso model.SelectionProperties.HasType(Of spImpedance) Then
            result.ReportError(CommonUtilities.Capitalize(DefaultName) & " can not be used with " & spImpedance.DefaultNameShared & ".", ErrorSeverity.Fatal)
        End If
        SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, _MasterNamedSelection, DefaultName)
        SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, _SlaveNamedSelection, DefaultName)

    End Sub

    ''' <summary>
    ''' Empty string when no master selection is set; this is what WriteLimlFile stores in the
    ''' selectionmaster attribute.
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

    ''' <summary>
    ''' Empty string when no slave selection is set; WriteLimlFile stores it in the selectionslave
    ''' attribute.
    ''' </summary>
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
    ''' Compares by reference, so only the very objects held here are cleared; another selection
    ''' with the same name is not.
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

    ''' <summary>
    ''' Used in error messages and as the dialog title through DefaultName.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "contact"
        End Get
    End Property

    ''' <summary>
    ''' The XML element name written by WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "contact2"
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    ''' <summary>
    ''' Only the internal and CCX solvers are accepted. And binds tighter than Or, so the last
    ''' clause reads (Nonlinear3D And solver = CCX): every other listed type is valid with both
    ''' solvers and Nonlinear3D only with CCX. Example: Nonlinear3D with the internal solver gives
    ''' False, Static3D with it gives True.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType,
                                                ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX
                ValidityAnalysisType = analysisType = AnalysisTypeType.Static3D Or
                                  analysisType = AnalysisTypeType.Eigen3D Or
                                  analysisType = AnalysisTypeType.DynResp3D Or
                                  analysisType = AnalysisTypeType.MaxCode Or
                                  analysisType = AnalysisTypeType.Buckling3D Or
                                  analysisType = AnalysisTypeType.ThermalSteady3D Or
                                  analysisType = AnalysisTypeType.ThermalTransient3D Or
                                  analysisType = AnalysisTypeType.DCCurrent3D Or
                                  analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or
                                  analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' BondedNormal is allowed with any solver, BondedTie only with CCX, BondedElastic with CCX
    ''' except in buckling, and UnilateralElastic only in MaxCode and Nonlinear3D with either
    ''' solver. ErrorCheck calls this only after ValidityAnalysisType has accepted the analysis type
    ''' and solver.
    ''' </summary>
    Public Shared Function ValidityContactType(ByVal contactType As ContactTypeType,
                                               ByVal analysisType As AnalysisTypeType,
                                               ByVal solver As SolverType) As Boolean
        Select Case contactType
            Case ContactTypeType.BondedNormal
                Return True
            Case ContactTypeType.BondedTie
                Return solver = SolverType.CCX
            Case ContactTypeType.BondedElastic
                Return solver = SolverType.CCX And analysisType <> AnalysisTypeType.Buckling3D
            Case ContactTypeType.UnilateralElastic
                Return analysisType = AnalysisTypeType.MaxCode Or analysisType = AnalysisTypeType.Nonlinear3D
        End Select
    End Function

    ''' <summary>
    ''' Removes from the collection only the selections flagged IsDirect; the references held here
    ''' are not cleared.
    ''' </summary>
    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _MasterNamedSelection IsNot Nothing AndAlso _MasterNamedSelection.IsDirect Then _
            namedSelections.Delete(_MasterNamedSelection)
        If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.IsDirect Then _
            namedSelections.Delete(_SlaveNamedSelection)
    End Sub

    ''' <summary>
    ''' Deletes each selection flagged ToBeDeleted from the collection and clears its reference, so
    ''' later methods see Nothing rather than a removed selection.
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
    ''' Replaces each scalar with one built for the new unit system, passing convertValues on, and
    ''' sets ViewChanges.Manager; UpdateUnitSystem instead updates the scalars in place and sets no
    ''' flag.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        TieTolerance = New LoadScalar(TieTolerance, newSystem, convertValues)
        NormalStiffness = New LoadScalar(NormalStiffness, newSystem, convertValues)
        TangentialStiffness = New LoadScalar(TangentialStiffness, newSystem, convertValues)
        FrictionCoefficientMu = New LoadScalar(FrictionCoefficientMu, newSystem, convertValues)
        ConductancePerArea = New LoadScalar(ConductancePerArea, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Draws the master faces and then the slave faces, each with its own texture and with
    ''' ContainsFace of the same selection as the face predicate; a selection that is Nothing is
    ''' skipped. Culling is clockwise for the two draws and turned off afterwards.
    ''' </summary>
    Public Overrides Sub RenderActive(ByRef displayInfo As ViewSettings, ByVal model As ModelData,
                                      ByVal slimDXDevice As Device, ByVal time As Double)

        Dim listVB As New List(Of VertexPositionColor2)

        slimDXDevice.SetRenderState(RenderState.CullMode, Cull.Clockwise)

        If _MasterNamedSelection IsNot Nothing Then
            ElementFacesForRendering.SomeElementFaces(model, displayInfo, slimDXDevice, Nothing,
                                                      New List(Of AFace)(_MasterNamedSelection.Faces),
                                                      Function(theFace As AFace) _MasterNamedSelection.ContainsFace(theFace),
                                                      0, 0, True).RenderWithTexture(SlimDXResources.GetInstance.Tex_Contact_Master, True, 0, -1, False)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            ElementFacesForRendering.SomeElementFaces(model, displayInfo, slimDXDevice, Nothing,
                                                      New List(Of AFace)(_SlaveNamedSelection.Faces),
                                                      Function(theFace As AFace) _SlaveNamedSelection.ContainsFace(theFace),
                                                      0, 0, True).RenderWithTexture(SlimDXResources.GetInstance.Tex_Contact_Slave, True, 0, -1, False)
        End If

        slimDXDevice.SetRenderState(RenderState.CullMode, Cull.None)

    End Sub

    ''' <summary>
    ''' Each of these accessors returns the scalar's NativeValueTimeless, with no dependence on
    ''' time.
    ''' </summary>
    Public ReadOnly Property PositionToleranceNative() As Double
        Get
            Return TieTolerance.NativeValueTimeless
        End Get
    End Property

    Public ReadOnly Property NormalStiffnessNative() As Double
        Get
            Return NormalStiffness.NativeValueTimeless
        End Get
    End Property

    Public ReadOnly Property TangentialStiffnessNative() As Double
        Get
            Return TangentialStiffness.NativeValueTimeless
        End Get
    End Property

    Public ReadOnly Property FrictionCoefficientNative() As Double
        Get
            Return FrictionCoefficientMu.NativeValueTimeless
        End Get
    End Property

    Public ReadOnly Property ConductancePerAreaNative() As Double
        Get
            Return ConductancePerArea.NativeValueTimeless
        End Get
    End Property

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        TieTolerance.UpdateUnitSystem(system)
        NormalStiffness.UpdateUnitSystem(system)
        TangentialStiffness.UpdateUnitSystem(system)
        FrictionCoefficientMu.UpdateUnitSystem(system)
        ConductancePerArea.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' Lists the selections that are set, master first, in a new list on each call.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Dim all As New List(Of INamedSelection)
        If _MasterNamedSelection IsNot Nothing Then all.Add(_MasterNamedSelection)
        If _SlaveNamedSelection IsNot Nothing Then all.Add(_SlaveNamedSelection)
        Return all
    End Function

    ''' <summary>
    ''' Gives each scalar a fresh default object; the XML constructor reads Component from these
    ''' fields and so needs them in place before its body runs.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()

        TieTolerance = New LoadScalar
        NormalStiffness = New LoadScalar
        TangentialStiffness = New LoadScalar
        FrictionCoefficientMu = New LoadScalar
        ConductancePerArea = New LoadScalar

    End Sub

    ''' <summary>
    ''' The names listed here, such as normalstiffness and tangentialstiffness, differ from the
    ''' old-form attribute names the XML constructor reads, such as stiffness, k and stickslope.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName

        Dim obn As New LoadComponentsByName
        obn.AddScalar(TieTolerance, QuantityType.First, "tolerance")
        obn.AddScalar(NormalStiffness, QuantityType.ForcePerLengthCubed, "normalstiffness")
        obn.AddScalar(TangentialStiffness, QuantityType.ForcePerLengthCubed, "tangentialstiffness")
        obn.AddScalar(FrictionCoefficientMu, QuantityType.Dimensionless, "frictioncoefficient")
        obn.AddScalar(ConductancePerArea, QuantityType.HeatFluxPerUnitTemperature, "conductanceperarea")
        Return obn

    End Function

    Public ReadOnly Property GetContactType As ContactTypeType
        Get
            Return ContactType
        End Get
    End Property

End Class
