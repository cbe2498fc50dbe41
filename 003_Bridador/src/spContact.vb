''' <summary>
''' Defines one contact pair between a master and a slave face named selection. It holds the contact
''' type, tolerance and stiffness settings, reads and writes them as XML, edits them through a
''' dialog, draws the faces, and builds the manager tree node with its validation errors. For
''' constraint-equation contact, GenerateMpcs projects each slave node onto the master faces through
''' a KD tree. It then emits linear constraints tying the slave node's degrees of freedom to the
''' master face nodes, with couple1Dof for scalar fields, coupleDisplacement for translations, and
''' coupleRotation with RotationAboutNormal for shell and beam edge rotations. ApplyMpcs feeds those
''' constraints into an MpcCombiner, and the same list can mark nodes closed in a NodeContactState.
''' The two named selection fields are shared by all of this, while ErrorCheck applies the solver
''' and analysis-type rules of ValidityContactType and ValidityAnalysisType.
''' </summary>
Class spContact
    Inherits SelectionPropertyBase0

    ''' <summary>
    ''' Written and read as the words automatic, infinite and userdefined; GenerateMpcs and
    ''' ErrorCheck require Infinite for constraint-equation contact.
    ''' </summary>
    Enum ToleranceTypeType ' Controls how the position tolerance is determined.
        Automatic
        Infinite
        UserDefined
    End Enum
    ''' <summary>
    ''' Each member maps to one "type" attribute word in the file: bondedce, bondedtie,
    ''' bondedelastic, unilateralelastic. BondedNormal is the zero value, so ContactType holds it
    ''' whenever no constructor branch sets a type.
    ''' </summary>
    Enum ContactTypeType
        BondedNormal
        BondedTie
        BondedElastic
        UnilateralElastic
    End Enum
    ''' <summary>
    ''' Selects the legacy parsing branch in the XML constructor; None falls through to the current
    ''' contact2 format.
    ''' </summary>
    Enum OldContactType
        None
        BondedContact
        Contact
        ThermalContactConductance
    End Enum

    ''' <summary>
    ''' Either selection may be Nothing, for example after NamedSelectionWasDeleted;
    ''' FindDuplicateFaces dereferences both, so its callers test both first.
    ''' </summary>
    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Defaults to BondedNormal; GenerateMpcs emits constraints only for that value.
    ''' </summary>
    Dim ContactType As ContactTypeType
    ''' <summary>
    ''' Set only from the file or the dialog; ErrorCheck allows it only with unilateral contact and
    ''' an empty slave selection.
    ''' </summary>
    Private _SelfContact As Boolean
    Public ToleranceType As ToleranceTypeType
    Dim TieTolerance As LoadScalar ' used when ToleranceType = ToleranceTypeType.UserDefined; Native is a distance.
    ''' <summary>
    ''' Written to the file only when True; on load, a missing element leaves the value it already
    ''' had.
    ''' </summary>
    Public AutomaticStiffness As Boolean
    Dim StiffnessFactor As LoadScalar ' used when AutomaticStiffness is true.
    Dim NormalStiffness As LoadScalar ' used when AutomaticStiffness is false
    Dim TangentialStiffness As LoadScalar ' used when AutomaticStiffness is false
    Dim FrictionCoefficientMu As LoadScalar ' used when AutomaticStiffness is false
    Dim ConductancePerArea As LoadScalar ' used when AutomaticStiffness is false

    Public ReadOnly Property SelfContact As Boolean
        Get
            Return _SelfContact
        End Get
    End Property
    ''' <summary>
    ''' Time and poses are not used, because the bonded constraints come only from the current mesh
    ''' and selections.
    ''' </summary>
    Public Overrides Sub ApplyMpcsAtTime(model As Bridador.ModelData, target As Bridador.MpcCombiner, time As Double, poses As List(Of ElementPose))
        ApplyMpcs(model, target, poses)
    End Sub
    ''' <summary>
    ''' Passes Nothing for contactStates, so GenerateMpcs reports no node states on this path.
    ''' </summary>
    Public Overrides Sub ApplyMpcs(model As Bridador.ModelData, target As Bridador.MpcCombiner, poses As List(Of ElementPose))
        For Each mpc As MpcLowLevel In GenerateMpcs(model, Nothing)
            target.AddMpc(mpc)
        Next
    End Sub

    ''' <summary>
    ''' Collects faces present in both selections, using a dictionary of master faces as a set. The
    ''' master scan stops once more than maximum distinct faces are stored, and the slave scan stops
    ''' after more than maximum slave faces, so with a cap the count is a lower bound. A face
    ''' repeated in the slave selection is added once for each occurrence.
    ''' </summary>
    Private Function FindDuplicateFaces(Optional maximum As Integer = Integer.MaxValue) As System.Collections.Generic.IList(Of Bridador.AFace)
        ' Find faces that are common to both master and slave.
        Dim commonFaces As New List(Of AFace)
        Dim knownFaces As New Dictionary(Of AFace, Integer)
        For Each face As AFace In _MasterNamedSelection.FacesOrdered
            ' Add all master faces.
            knownFaces(face) = 0
            ' With maximum = 10000, the loop stops right after the 10001st distinct master face is
            ' stored.
            If knownFaces.Count > maximum Then
                Exit For
            End If
        Next
        Dim commonFacesCount As Integer = 0
        For Each face As AFace In _SlaveNamedSelection.FacesOrdered
            ' Check the slave faces for duplicates.
            If knownFaces.ContainsKey(face) Then
                commonFaces.Add(face)
            End If
            ' Counts slave faces scanned, not matches, so the cap limits the time spent rather
            ' than the size of the result.
            commonFacesCount += 1
            If commonFacesCount > maximum Then
                Exit For
            End If
        Next
        Return commonFaces
    End Function
    ''' <summary> Return mpcs for drawing purposes and for Solver output. </summary>
    ''' <param name="contactStates">This is set to be unspecified in the incoming call to this function.
    ''' Use it to report data back to the caller about which degrees of freedom are active for each node.</param>
    Public Function GenerateMpcs(model As ModelData, contactStates As NodeContactState) As System.Collections.Generic.IEnumerable(Of MpcLowLevel)
        ' Returns an empty list unless ContactType is BondedNormal and both selections are set.
        ' The steps run in order: validate, build the master search structures, find shell and
        ' beam edge nodes, couple each projectable slave node, then report closed nodes. A slave
        ' node can add one scalar constraint, three displacement constraints and three rotation
        ' constraints, depending on the analysis type.
        Dim MpcBuilder As New List(Of MpcLowLevel)

        ' Everything is established as bonded contact in this method.
        If (ContactType = ContactTypeType.BondedNormal) AndAlso (_MasterNamedSelection IsNot Nothing And _SlaveNamedSelection IsNot Nothing) Then
            ' Any face in both selections aborts generation with a SolverException carrying the
            ' count; ErrorCheck reports the same condition only as a warning.
            If FindDuplicateFaces().Count > 0 Then
                Throw New SolverException(FindDuplicateFaces().Count & " " & DefaultName & " faces are common to both master and slave.")
            End If
            ' Only Infinite tolerance is accepted here; ErrorCheck reports the same rule as a
            ' fatal error before solving.
            If ToleranceType <> ToleranceTypeType.Infinite Then
                Throw New SolverException("Contact position tolerance is invalid.")
            End If

            Dim triangleCache As IDictionary(Of AFace, FaceWrapper) = Nothing
            Dim treeMaster As KDTree = Nothing
            ' Fills triangleCache and treeMaster, which ProjectOntoFace and NearestNeighbor read
            ' below, so this must run before the slave loop.
            ProjectNodesOntoSurface.PrepareForFindMasterFace(model, _MasterNamedSelection, triangleCache, treeMaster) ' Collect master NS into a KD tree of triangles.
            ' Shared by every projection call in the loop below.
            Dim cacheMulti As New Dictionary(Of AFace, IList(Of FaceTriangle))


            ' Used as a set of node ids; the stored value 0 carries no meaning. It stays empty for
            ' analysis types outside the four tested next, so those get no rotation coupling, for
            ' example Nonlinear3D.
            Dim SlaveNodesOnEdgeOfShell As New Dictionary(Of Integer, Integer)
            If (model.AnalysisType = AnalysisTypeType.Static3D) OrElse (model.AnalysisType = AnalysisTypeType.Eigen3D) OrElse (model.AnalysisType = AnalysisTypeType.DynResp3D) OrElse (model.AnalysisType = AnalysisTypeType.Buckling3D) Then
                For Each SlaveFace As Bridador.AFace In _SlaveNamedSelection.FacesOrdered()
                    Dim SlaveElement As Bridador.ElementWrapper = model.Element(SlaveFace.ElemID)

                    ' ErrorCheck treats faces 5 and up of a flat element as surface faces, so this
                    ' test picks a shell's other faces and every face after face 1 of a beam.
                    If (SlaveElement.IsFlat AndAlso SlaveFace.FaceID <= 4) OrElse (SlaveElement.IsBeam AndAlso SlaveFace.FaceID > 1) Then
                        ' Find nodes on the boundary between bending surface and its parent membrane surface when AnalysisType is Static3D or eigenmodes.
                        For FaceNode As Integer = 1 To SlaveElement.Face(SlaveFace.FaceID).NumFaceNodes
                            SlaveNodesOnEdgeOfShell(SlaveElement.Face(SlaveFace.FaceID).NodeId(FaceNode)) = 0
                        Next
                    End If
                Next
            End If

            ' Each slave node is handled on its own; a node that projects onto no master face gets
            ' no constraint.
            For Each nodeId As Integer In _SlaveNamedSelection.ToNodeSelection(model)
                ' Project this slave node onto the nearest master face.
                Dim MasterFaceOrientation As FaceTriangle
                Dim AreaCoords As Double()
                Dim masterFace As FaceWrapper
                ' MasterFaceOrientation and AreaCoords are read only when a face comes back;
                ' AreaCoords supplies the three corner weights of the projection point within the
                ' master triangle.
                masterFace = Bridador.ProjectNodesOntoSurface.ProjectOntoFace(model.Mesh, model.Mesh.Coordinates(nodeId), triangleCache, MasterFaceOrientation, AreaCoords, treeMaster, cacheMulti, Nothing, Nothing)
                If Not (masterFace Is Nothing) Then
                    ' Coordinates with respect to a slave face's vertex displacements.
                    Dim nodeWeightsMasterNodes(2)() As Double
                    ' Each entry is an array over the master face's nodes, indexed from 1, holding
                    ' every node's shape function value at one triangle corner; the coupling
                    ' functions combine these with AreaCoords to get weights at the projection
                    ' point.
                    For vertexId As Integer = 0 To 2
                        nodeWeightsMasterNodes(vertexId) = MasterFaceOrientation.ElementFace.ShapeFunctions(MasterFaceOrientation(vertexId), MasterFaceOrientation.FaceS(vertexId))
                    Next
                    ' If this node is not the nearest to itself, then if conditions allow contact and a master node is found connect it to the slave node of interest.
                    ' Prevents coupling of a slave node to a node on the same slave face.


                    If CType(treeMaster.NearestNeighbor(model.Mesh.Coordinates(nodeId)), KDTreePointNode).NodeId <> nodeId Then
                        ' Static3D couples electric potential and the three displacements, and the
                        ' other structural types couple displacements only. Thermal, current and
                        ' acoustic types couple their one scalar field. Any other analysis type
                        ' adds nothing here.
                        Select Case model.AnalysisType
                            Case AnalysisTypeType.Static3D
                                MpcBuilder.Add(couple1Dof(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, PointLoad.PointLoadType.ElectricPotential))
                                MpcBuilder.AddRange(coupleDisplacement(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, model))
                            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                                MpcBuilder.AddRange(coupleDisplacement(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, model))
                            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                                MpcBuilder.Add(couple1Dof(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, PointLoad.PointLoadType.Temperature))
                            Case AnalysisTypeType.DCCurrent3D
                                MpcBuilder.Add(couple1Dof(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, PointLoad.PointLoadType.ElectricPotential))
                            Case AnalysisTypeType.HelmholtzAcoustic3D
                                MpcBuilder.Add(couple1Dof(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords, PointLoad.PointLoadType.Pressure))
                            Case Else
                        End Select
                    End If

                    ' This test sits outside the nearest-neighbour check, so an edge node gets
                    ' rotation coupling even when its translational coupling was skipped.
                    If SlaveNodesOnEdgeOfShell.ContainsKey(nodeId) Then
                        ' Introduce rotation coupling if the slave node is on the edge between a bending surface and its parent membrane surface.
                        MpcBuilder.AddRange(coupleRotation(nodeId, masterFace, nodeWeightsMasterNodes, MasterFaceOrientation, AreaCoords))
                    End If
                End If
            Next

            ' Runs after every constraint exists, so nodes are marked from the final list.
            If contactStates IsNot Nothing Then
                ' The nodes and dof's coupled by a contact constraint are closed.
                For Each mpc As MpcLowLevel In MpcBuilder
                    contactStates.SetState(mpc.CondensedTerm.NodeId, Bridador.NodeContactState.OpenClosedType.Closed)
                    For Each x As NodeDofValue In mpc.RetainedTerms
                        ' A retained term with coefficient 0, for example a master node whose
                        ' shape function is zero at the projection point, does not close that
                        ' node.
                        If x.Value <> 0.0 Then
                            contactStates.SetState(x.NodeId, Bridador.NodeContactState.OpenClosedType.Closed)
                        End If
                    Next
                Next
            End If
        End If
        Return MpcBuilder
    End Function


    ''' <summary>
    ''' Builds one constraint for a scalar degree of freedom. Each master node's weight is the sum,
    ''' over the three triangle corners, of that node's shape value at the corner times the corner's
    ''' area coordinate. Example: a projection at the centroid, with area coordinates (1/3, 1/3,
    ''' 1/3), on a three-node face whose corners coincide with its nodes gives each node 1/3. The
    ''' array is indexed from 1, so slot 0 stays unused.
    ''' </summary>
    Private Function couple1Dof(slaveNodeId As Integer, masterFace As FaceWrapper, nodeWeightsVertex As Double()(), triangle As FaceTriangle, areaCoords As Double(), dof As PointLoad.PointLoadType) As MpcLowLevel
        Dim RetainedCoefficients(masterFace.NumFaceNodes) As Double
        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For index As Integer = 0 To 2
                RetainedCoefficients(AliasNumber) += nodeWeightsVertex(index)(AliasNumber) * areaCoords(index)
            Next
        Next
        ' The slave term carries -1 and the master terms carry their weights, balancing the slave
        ' value against the value interpolated from the master face.
        Dim OneDofRef As New MpcLowLevel(True)
        OneDofRef.CondensedTerm = New Bridador.NodeDofValue(slaveNodeId, dof, -1.0)
        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            OneDofRef.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), dof, RetainedCoefficients(AliasNumber)))
        Next
        Return OneDofRef
    End Function

    ''' <summary>
    ''' Builds three constraints, one per slave translation, each in terms of all three translations
    ''' of every master face node. Besides the interpolation weights, it adds terms built from the
    ''' triangle normal and edges. These are scaled by the slave node's signed distance from the
    ''' master triangle's plane.
    ''' </summary>
    Private Function coupleDisplacement(slaveNodeId As Integer, masterFace As FaceWrapper, nodeWeightsVertex As Double()(), triangle As FaceTriangle, areaCoords As Double(), model As ModelData) As System.Collections.Generic.IEnumerable(Of MpcLowLevel)

        ' u and v are the edges from corner 0 to corners 1 and 2.
        Dim u As VectorDouble = triangle.VertexPosition(1).Minus(triangle.VertexPosition(0))
        Dim v As VectorDouble = triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))
        ' Distance of normal line from the master face.
        Dim distanceNormalFromFace As Double = model.Mesh.Coordinates(slaveNodeId).Minus(triangle.VertexPosition(0)).Dot(u.Cross(v).NormalizedReally)

        ' Keyed by slave translation. Each array is indexed by master node from 1, and each
        ' VectorDouble holds the coefficients on that node's X, Y and Z displacements.
        Dim RetainedCoefficients As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dir As PointLoad.PointLoadType In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
            Dim DispCoefficient(masterFace.NumFaceNodes) As VectorDouble
            RetainedCoefficients(dir) = DispCoefficient
        Next
        ' nInPlane1 is u × v, the unscaled triangle normal. nNormal1 equals nInPlane1 × v and
        ' nNormal2 equals u × nInPlane1, both lying in the triangle's plane and perpendicular to v
        ' and u respectively.
        Dim nInPlane1 = u.Cross(v)
        Dim nNormal1 = v.Cross(nInPlane1).Times(-1.0)
        Dim nNormal2 = u.Cross(nInPlane1)
        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' For master node k, the distance terms scale by k's weight difference between
                ' corner 1 and corner 0 (or corner 2 and corner 0) and divide by |u × v| cubed, so
                ' the triangle must have nonzero area.
                RetainedCoefficients(PointLoad.PointLoadType.DisplX)(AliasNumber)(axis) += nNormal1.X * nInPlane1(axis) * (nodeWeightsVertex(1)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)
                RetainedCoefficients(PointLoad.PointLoadType.DisplX)(AliasNumber)(axis) += nNormal2.X * nInPlane1(axis) * (nodeWeightsVertex(2)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)

                RetainedCoefficients(PointLoad.PointLoadType.DisplY)(AliasNumber)(axis) += nNormal1.Y * nInPlane1(axis) * (nodeWeightsVertex(1)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)
                RetainedCoefficients(PointLoad.PointLoadType.DisplY)(AliasNumber)(axis) += nNormal2.Y * nInPlane1(axis) * (nodeWeightsVertex(2)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)

                RetainedCoefficients(PointLoad.PointLoadType.DisplZ)(AliasNumber)(axis) += nNormal1.Z * nInPlane1(axis) * (nodeWeightsVertex(1)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)
                RetainedCoefficients(PointLoad.PointLoadType.DisplZ)(AliasNumber)(axis) += nNormal2.Z * nInPlane1(axis) * (nodeWeightsVertex(2)(AliasNumber) - nodeWeightsVertex(0)(AliasNumber)) * distanceNormalFromFace / (u.Cross(v).Magnitude ^ 3)
            Next
        Next
        ' Adds the plain interpolation weight, as in couple1Dof, only on the matching component:
        ' the X constraint gets it on master X displacements, and so on. When the distance is 0,
        ' this loop alone sets the coefficients.
        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For index As Integer = 0 To 2
                RetainedCoefficients(PointLoad.PointLoadType.DisplX)(AliasNumber).X += nodeWeightsVertex(index)(AliasNumber) * areaCoords(index)
                RetainedCoefficients(PointLoad.PointLoadType.DisplY)(AliasNumber).Y += nodeWeightsVertex(index)(AliasNumber) * areaCoords(index)
                RetainedCoefficients(PointLoad.PointLoadType.DisplZ)(AliasNumber).Z += nodeWeightsVertex(index)(AliasNumber) * areaCoords(index)
            Next
        Next

        Dim ListOfCoupling As New List(Of MpcLowLevel)
        For Each dir As PointLoad.PointLoadType In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
            ' Each constraint keeps three retained terms per master node, so an 8-node master face
            ' gives 24.
            Dim DisplacementReflect As New MpcLowLevel(False)
            DisplacementReflect.CondensedTerm = New Bridador.NodeDofValue(slaveNodeId, dir, -1.0)
            For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplX, RetainedCoefficients(dir)(AliasNumber).X))
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplY, RetainedCoefficients(dir)(AliasNumber).Y))
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplZ, RetainedCoefficients(dir)(AliasNumber).Z))
            Next
            ListOfCoupling.Add(DisplacementReflect)
        Next
        Return ListOfCoupling
    End Function


    ''' <summary>
    ''' Builds three constraints tying the slave node's rotations to the master face node
    ''' displacements, using linear-triangle slopes over the master triangle. In the local frame,
    ''' rotation about x is the slope of normal displacement along y, and rotation about y is minus
    ''' its slope along x. RotationAboutNormal adds the rotation about the normal, and the local
    ''' result is turned back to global axes.
    ''' </summary>
    Private Function coupleRotation(slaveNodeId As Integer, masterFace As FaceWrapper, nodeWeightsVertex As Double()(), triangle As FaceTriangle, areaCoords As Double()) As System.Collections.Generic.IEnumerable(Of MpcLowLevel)
        ' Build the local frame of the master triangle; the first edge is the 1 direction.
        Dim transform As New LittleMatrix(3, 3)
        ' Column 1 is the unit first edge, column 3 the unit normal, and column 2 the normal
        ' crossed with that edge, completing a right-handed frame.
        transform.ColumnVector(1) = triangle.VertexPosition(1).Minus(triangle.VertexPosition(0)).Normalized
        transform.ColumnVector(3) = triangle.VertexPosition(1).Minus(triangle.VertexPosition(0)).Cross(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).Normalized
        transform.ColumnVector(2) = transform.ColumnVector(3).Cross(triangle.VertexPosition(1).Minus(triangle.VertexPosition(0))).Normalized
        ' After the transpose the axes are rows, so Times maps a global vector into local
        ' coordinates, and transform(3, axis) is the normal's global component.
        transform = transform.Transpose()

        Dim RetainedCoefficients As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dir As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Dim DispCoefficient(masterFace.NumFaceNodes) As VectorDouble
            RetainedCoefficients(dir) = DispCoefficient
        Next

        ' Vertex coordinates of the triangle in its local frame.
        Dim CT1(2), CT2(2) As Double
        ' Corner 0 sits at the local origin and corner 1 on the local x axis, so only corner 1's x
        ' and corner 2's x and y are nonzero. The other slots keep their zero defaults, which are
        ' exact. CT1 holds x values and CT2 holds y values.
        CT1(1) = transform.Times(triangle.VertexPosition(1).Minus(triangle.VertexPosition(0))).X
        CT1(2) = transform.Times(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).X
        CT2(2) = transform.Times(triangle.VertexPosition(2).Minus(triangle.VertexPosition(0))).Y


        ' Fills only the RotZ key, while the loops below fill RotX and RotY, so the order of these
        ' steps does not change the result.
        RotationAboutNormal(RetainedCoefficients, CT1, CT2, transform, nodeWeightsVertex, masterFace)

        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' Slope of normal displacement along local y for a linear triangle with corners
                ' (0,0), (x1,0) and (x2,y2). Example: x1 = 1, x2 = 0, y2 = 1 gives corner factors
                ' -1, 0 and 1, so RotX follows corner 2's normal displacement minus corner 0's. It
                ' needs x1 and y2 to be nonzero.
                RetainedCoefficients(PointLoad.PointLoadType.RotX)(AliasNumber)(axis) += ((-1 / CT2(2)) + (CT1(2) / (CT1(1) * CT2(2)))) * nodeWeightsVertex(0)(AliasNumber) * transform(3, axis)
                RetainedCoefficients(PointLoad.PointLoadType.RotX)(AliasNumber)(axis) += (-(CT1(2)) / (CT1(1) * CT2(2))) * nodeWeightsVertex(1)(AliasNumber) * transform(3, axis)
                RetainedCoefficients(PointLoad.PointLoadType.RotX)(AliasNumber)(axis) += (1.0 / CT2(2)) * nodeWeightsVertex(2)(AliasNumber) * transform(3, axis)
            Next
        Next

        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' Minus the slope along local x, that is (corner 0 − corner 1) / x1, where each
                ' corner value is the master nodes' normal displacement weighted by their shape
                ' values there.
                RetainedCoefficients(PointLoad.PointLoadType.RotY)(AliasNumber)(axis) += (1.0 / CT1(1)) * nodeWeightsVertex(0)(AliasNumber) * transform(3, axis)
                RetainedCoefficients(PointLoad.PointLoadType.RotY)(AliasNumber)(axis) -= (1.0 / CT1(1)) * nodeWeightsVertex(1)(AliasNumber) * transform(3, axis)
            Next
        Next

        ' A separate output dictionary, so all local coefficients are read before any global ones
        ' are written.
        Dim RotationCommand As New Dictionary(Of PointLoad.PointLoadType, VectorDouble())
        For Each dir As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Dim DispCoefficient(masterFace.NumFaceNodes) As VectorDouble
            RotationCommand(dir) = DispCoefficient
        Next

        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' t holds the three local rotation coefficients for one master node's displacement
                ' along one global axis; the transpose of transform maps them back to global
                ' rotation axes in CG.
                Dim t As New VectorDouble(RetainedCoefficients(PointLoad.PointLoadType.RotX)(AliasNumber)(axis),
                                          RetainedCoefficients(PointLoad.PointLoadType.RotY)(AliasNumber)(axis),
                                          RetainedCoefficients(PointLoad.PointLoadType.RotZ)(AliasNumber)(axis))
                Dim CG As VectorDouble = transform.Transpose().Times(t)
                RotationCommand(PointLoad.PointLoadType.RotX)(AliasNumber)(axis) = CG.X
                RotationCommand(PointLoad.PointLoadType.RotY)(AliasNumber)(axis) = CG.Y
                RotationCommand(PointLoad.PointLoadType.RotZ)(AliasNumber)(axis) = CG.Z
            Next
        Next

        Dim ListOfCoupling As New List(Of MpcLowLevel)
        ' Each constraint retains only master displacements, three per master node; master node
        ' rotations do not appear.
        For Each dir As PointLoad.PointLoadType In {PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
            Dim DisplacementReflect As New MpcLowLevel(False)
            DisplacementReflect.CondensedTerm = New Bridador.NodeDofValue(slaveNodeId, dir, -1.0)
            For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplX, RotationCommand(dir)(AliasNumber).X))
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplY, RotationCommand(dir)(AliasNumber).Y))
                DisplacementReflect.AddRetainedTerm(New Bridador.NodeDofValue(masterFace.NodeId(AliasNumber), PointLoad.PointLoadType.DisplZ, RotationCommand(dir)(AliasNumber).Z))
            Next
            ListOfCoupling.Add(DisplacementReflect)
        Next
        Return ListOfCoupling
    End Function

    ''' <summary>
    ''' Adds the in-plane twist, half of (∂v/∂x − ∂u/∂y) in the local frame, to the RotZ
    ''' coefficients. a and b are the corner derivatives of linear triangle shape functions with
    ''' respect to the two natural coordinates. The Jacobian built from the local corner positions
    ''' is inverted to turn them into the x and y derivatives aX and aY. Only slots 1 to 3 are used.
    ''' </summary>
    Private Sub RotationAboutNormal(coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), vertexX As Double(), vertexY As Double(), transform As LittleMatrix, nodeWeightsVertex As Double()(), masterFace As FaceWrapper)
        Dim a(9), b(9) As Double
        a(1) = -1.0
        a(2) = 1.0
        a(3) = 0.0
        b(1) = -1.0
        b(2) = 0.0
        b(3) = 1.0
        ' Build Jacobian matrix
        Dim JacobianMatrix As New LittleMatrix(2, 2)
        ' Example: corners (0,0), (1,0) and (0,1) give the identity Jacobian, so aX = a = (-1, 1,
        ' 0) and aY = b = (-1, 0, 1).
        For LiteralNumber As Integer = 1 To 3
            JacobianMatrix(1, 1) += a(LiteralNumber) * vertexX(LiteralNumber - 1)
            JacobianMatrix(1, 2) += a(LiteralNumber) * vertexY(LiteralNumber - 1)
            JacobianMatrix(2, 1) += b(LiteralNumber) * vertexX(LiteralNumber - 1)
            JacobianMatrix(2, 2) += b(LiteralNumber) * vertexY(LiteralNumber - 1)
        Next

        Dim InvJacobianMatrix As LittleMatrix = JacobianMatrix.Inverse(False, False)

        Dim aX(9), aY(9) As Double
        For LiteralNumber As Integer = 1 To 3
            aX(LiteralNumber) = InvJacobianMatrix(1, 1) * a(LiteralNumber) + InvJacobianMatrix(1, 2) * b(LiteralNumber)
            aY(LiteralNumber) = InvJacobianMatrix(2, 1) * a(LiteralNumber) + InvJacobianMatrix(2, 2) * b(LiteralNumber)
        Next

        For AliasNumber As Integer = 1 To masterFace.NumFaceNodes
            For LiteralNumber As Integer = 1 To 3
                For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                    ' transform(2, axis) projects a master node's displacement onto local y and
                    ' transform(1, axis) onto local x, each weighted by that node's shape value at
                    ' corner LiteralNumber − 1.
                    coefficients(PointLoad.PointLoadType.RotZ)(AliasNumber)(axis) += 0.5 * aX(LiteralNumber) * transform(2, axis) * nodeWeightsVertex(LiteralNumber - 1)(AliasNumber)
                    coefficients(PointLoad.PointLoadType.RotZ)(AliasNumber)(axis) -= 0.5 * aY(LiteralNumber) * transform(1, axis) * nodeWeightsVertex(LiteralNumber - 1)(AliasNumber)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes the same twist as RotationAboutNormal, but with the master face's own shape
    ''' function derivatives at the projection point instead of a linear triangle. Each face node
    ''' therefore enters through its own derivative rather than through corner weights. The fixed
    ''' arrays hold at most nine face nodes.
    ''' </summary>
    Private Sub RotationAboutNormalWholeFace(coefficients As Dictionary(Of PointLoad.PointLoadType, VectorDouble()), transform As LittleMatrix, nodeWeightsVertex As Double()(), masterFace As FaceWrapper, triangle As FaceTriangle, areaCoords As Double())
        Dim PatchVerticesCS(9) As VectorDouble ' 1<=i<=masterFace.NumFaceNodes.
        For aliasNumber As Integer = 1 To masterFace.NumFaceNodes
            ' Face node coordinates in the triangle's local frame; only the first two components
            ' feed the Jacobian.
            PatchVerticesCS(aliasNumber) = transform.Times(masterFace.Coordinates(aliasNumber, True))
        Next


        Dim rayEtaAlpha, raySEtaAlpha As Double
        ' Interpolates the face's two natural coordinates at the projection point from the
        ' triangle corners' face coordinates, weighted by the area coordinates.
        For corner As Integer = 0 To 2
            rayEtaAlpha += triangle(corner) * areaCoords(corner)
            raySEtaAlpha += triangle.FaceS(corner) * areaCoords(corner)
        Next

        Dim dErayphiNodal(9), dEraySphiNodal(9) As Double
        ' The two derivative arrays are then read from slot 1 up to NumFaceNodes, matching the
        ' node arrays.
        masterFace.ShapeFunctionDerivatives(rayEtaAlpha, raySEtaAlpha, dErayphiNodal, dEraySphiNodal)

        ' Build Jacobian matrix.
        Dim JacobianMatrix As New LittleMatrix(2, 2)
        For aliasNumber As Integer = 1 To masterFace.NumFaceNodes
            JacobianMatrix(1, 1) += dErayphiNodal(aliasNumber) * PatchVerticesCS(aliasNumber).X
            JacobianMatrix(1, 2) += dErayphiNodal(aliasNumber) * PatchVerticesCS(aliasNumber).Y
            JacobianMatrix(2, 1) += dEraySphiNodal(aliasNumber) * PatchVerticesCS(aliasNumber).X
            JacobianMatrix(2, 2) += dEraySphiNodal(aliasNumber) * PatchVerticesCS(aliasNumber).Y
        Next
        Dim InvJacobianMatrix As LittleMatrix = JacobianMatrix.Inverse(False, False)
        Dim dXraynodal(9), dYraynodal(9) As Double

        ' The chain rule through the inverse Jacobian turns natural-coordinate derivatives into
        ' local x and y derivatives for each face node.
        For alpha As Integer = 1 To masterFace.NumFaceNodes
            dXraynodal(alpha) = InvJacobianMatrix(1, 1) * dErayphiNodal(alpha) + InvJacobianMatrix(1, 2) * dEraySphiNodal(alpha)
            dYraynodal(alpha) = InvJacobianMatrix(2, 1) * dErayphiNodal(alpha) + InvJacobianMatrix(2, 2) * dEraySphiNodal(alpha)
        Next

        For kHat As Integer = 1 To masterFace.NumFaceNodes
            For Each axis As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                coefficients(PointLoad.PointLoadType.RotZ)(kHat)(axis) += 0.5 * dXraynodal(kHat) * transform(2, axis)
                coefficients(PointLoad.PointLoadType.RotZ)(kHat)(axis) -= 0.5 * dYraynodal(kHat) * transform(1, axis)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Builds a contact with defaults chosen from the model's solver. With model Nothing, as
    ''' DeepCopyDerivedOnce passes, every setting is left for the caller to fill.
    ''' </summary>
    Sub New(model As ModelData, configurations As IConfigurationCollection)
        MyBase.New(configurations)
        If model Is Nothing Then
        Else
            ' Solvers not listed here leave ContactType at its zero value, BondedNormal.
            Select Case model.Solver
                Case SolverType.Internal, SolverType.CCX
                    ContactType = ContactTypeType.BondedNormal
                Case SolverType.Radioss
                    ContactType = ContactTypeType.BondedTie
                Case Else
            End Select
            _SelfContact = False
            ToleranceType = ToleranceTypeType.Infinite

            SetDefaultStiffnessFactor()
            ' Only SolverType.CCX and SolverType.Radioss set AutomaticStiffness; other solvers
            ' leave it at the value it had when this runs.
            Select Case model.Solver
                Case SolverType.CCX
                    AutomaticStiffness = False
                Case SolverType.Radioss
                    AutomaticStiffness = True
                Case Else
            End Select
            If Not AutomaticStiffness Then
                ' Set a default stiffness per unit area equal to ten times the highest modulus of the first element's material.
                Dim elemId As Integer = 0
                ' Takes the element of the first face in the current named selection; the loop
                ' exits after one face.
                For Each face As Bridador.AFace In model.NamedSelections.Current.FacesOrdered
                    elemId = face.ElemID
                    Exit For
                Next
                ' Use first element with lowest id if NS is empty.
                If elemId = 0 And model.NumElements() >= 1 Then
                    elemId = 1
                End If
                If elemId > 0 Then
                    ' The largest of the material's E, G and B values.
                    Dim highestStiffness As Double = Math.Max(model.Element(elemId).MaterialNeverNone.CalcProp(Bridador.MaterialProp.stiffness_E, False), model.Element(elemId).MaterialNeverNone.CalcProp(Bridador.MaterialProp.stiffness_G, False))
                    highestStiffness = Math.Max(model.Element(elemId).MaterialNeverNone.CalcProp(Bridador.MaterialProp.stiffness_B, False), highestStiffness)
                    Dim defaultStiffness As Double
                    ' Rounds to one significant digit through the G1 format. Example: a highest
                    ' modulus of 210000 gives 2100000, formatted as "2E+06" and parsed as 2000000.
                    ' If parsing fails, defaultStiffness becomes 0.
                    Double.TryParse((highestStiffness * 10).ToString("G1"), defaultStiffness)
                    ' Normal and tangential stiffness get the same default, stored as a
                    ' per-unit-area stiffness in force per length cubed.
                    NormalStiffness = New Bridador.LoadScalar(QuantityType.ForcePerLengthCubed, defaultStiffness)
                    TangentialStiffness = New Bridador.LoadScalar(QuantityType.ForcePerLengthCubed, defaultStiffness)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads one contact from XML, with fromOld selecting a legacy layout. Each legacy branch sets
    ''' ContactType before calling SetToleranceTypeFromOld. That call switches on the type and reads
    ''' TieTolerance, so both must be set first.
    ''' </summary>
    Sub New(xpiter As System.Xml.XPath.XPathNodeIterator, namedSelections As NamedSelectionCollection, configurations As IConfigurationCollection, fromOld As OldContactType, fileFormatVersion As Integer)
        MyBase.New(configurations)
        Dim masterNsName As String
        masterNsName = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(masterNsName)
        masterNsName = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(masterNsName)

        If fromOld = OldContactType.BondedContact Then
            ContactType = ContactTypeType.BondedNormal
            ' Later flags win: elastic overrides tie, and with neither set the type stays
            ' BondedNormal.
            If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("tie", "")) Then
                ContactType = ContactTypeType.BondedTie
            End If
            If CommonUtilities.WordToBool(xpiter.Current.GetAttribute("elastic", "")) Then
                ContactType = ContactTypeType.BondedElastic
            End If
            ' Older files store the tolerance value directly.
            TieTolerance.Component = If(CommonCode.ReadLoadComponent(QuantityType.First, xpiter, "tolerance"), TieTolerance.Component)
            SetToleranceTypeFromOld()

            NormalStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "stiffness"), NormalStiffness.Component)
            ' Legacy bonded files carry one stiffness, and the tangential value is taken from it.
            TangentialStiffness.Component = NormalStiffness.Component.DeepCopy()
            AutomaticStiffness = False
        ElseIf fromOld = OldContactType.Contact Then
            ContactType = ContactTypeType.UnilateralElastic
            SetToleranceTypeFromOld()
            ' Legacy unilateral contact stores normal stiffness under "k" and tangential stiffness
            ' under "stickslope".
            NormalStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "k"), NormalStiffness.Component)
            TangentialStiffness.Component = If(CommonCode.ReadLoadComponent(QuantityType.ForcePerLengthCubed, xpiter, "stickslope"), TangentialStiffness.Component)
            FrictionCoefficientMu.Component = If(CommonCode.ReadLoadComponent(QuantityType.Dimensionless, xpiter, "frictioncoefficient"), FrictionCoefficientMu.Component)
            AutomaticStiffness = False
        ElseIf fromOld = OldContactType.ThermalContactConductance Then
            ' Legacy thermal contact conductance becomes BondedElastic carrying only a conductance
            ' per area.
            ContactType = ContactTypeType.BondedElastic
            SetToleranceTypeFromOld()
            ConductancePerArea.Component = If(CommonCode.ReadLoadComponent(QuantityType.HeatFluxPerUnitTemperature, xpiter, "conductanceperarea"), ConductancePerArea.Component)
            AutomaticStiffness = False

        Else
            ' Load current contact format.
            Select Case xpiter.Current.GetAttribute("type", "")
                Case "bondedce"
                    ContactType = ContactTypeType.BondedNormal
                Case "bondedtie"
                    ContactType = ContactTypeType.BondedTie
                Case "bondedelastic"
                    ContactType = ContactTypeType.BondedElastic
                Case "unilateralelastic"
                    ContactType = ContactTypeType.UnilateralElastic
                ' An unrecognized word leaves ContactType at its current value.
                Case Else

            End Select
            _SelfContact = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("selfcontact", ""))

            ' Infinite is the fallback when the child element is missing or holds an unknown word.
            ToleranceType = ToleranceTypeType.Infinite
            If xpiter.Current.MoveToChild("tolerancetype", "") Then
                Select Case xpiter.Current.Value
                    Case "automatic"
                        ToleranceType = ToleranceTypeType.Automatic
                    Case "infinite"
                        ToleranceType = ToleranceTypeType.Infinite
                    Case "userdefined"
                        ToleranceType = ToleranceTypeType.UserDefined
                    Case Else

                End Select
                ' Returns the navigator to the contact element, so later child lookups start from
                ' it.
                xpiter.Current.MoveToParent()
            End If
            ' For format versions 27 and below, the tolerance type is recomputed from the stored
            ' value, replacing whatever tolerancetype gave above.
            If fileFormatVersion <= 27 Then
                ' Older files store the tolerance value directly.
                TieTolerance.Component = If(CommonCode.ReadLoadComponent(QuantityType.First, xpiter, "tolerance"), TieTolerance.Component)
                SetToleranceTypeFromOld()
            End If

            ' When the element is absent, AutomaticStiffness keeps its value, in line with
            ' WriteLimlFile writing it only when True.
            If xpiter.Current.MoveToChild("automaticstiffness", "") Then
                AutomaticStiffness = CommonUtilities.WordToBool(xpiter.Current.Value)
                xpiter.Current.MoveToParent()
            End If
        End If
        ' Runs last, so StiffnessFactor is 1 after loading whatever value it held before.
        SetDefaultStiffnessFactor()
    End Sub
    ''' <summary>
    ''' Derives the tolerance type from ContactType and, for ties, from the tie tolerance value.
    ''' Example: a tie with tolerance 0.5 becomes UserDefined, and one with 0 becomes Automatic.
    ''' Unilateral contact always becomes Automatic.
    ''' </summary>
    Private Sub SetToleranceTypeFromOld()
        Select Case ContactType
            Case ContactTypeType.BondedNormal    ' Constraint equations
                ToleranceType = ToleranceTypeType.Infinite
            Case ContactTypeType.BondedTie       ' Tie
                If TieTolerance.Component.NativeValue() = 0 Then
                    ToleranceType = ToleranceTypeType.Automatic
                Else
                    ToleranceType = ToleranceTypeType.UserDefined
                End If
            Case ContactTypeType.BondedElastic   ' Bonded elastic
                ToleranceType = ToleranceTypeType.Infinite
            Case Else
                ToleranceType = ToleranceTypeType.Automatic
        End Select
    End Sub

    Private Sub SetDefaultStiffnessFactor()
        ' A dimensionless formula component with value 1.
        StiffnessFactor.Component = New Bridador.LoadComponentFormula(QuantityType.Dimensionless, 1.0, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the contact dialog loaded with the current settings. On OK, it copies every setting
    ''' back and returns True; otherwise nothing changes and it returns False.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As Bridador.NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Dim form As New frmContact

        form.Text = DefaultName
        ' Both lists offer only face selections, per AllowedSelectionTypes.
        namedSelections.PopulateComboBox(form.cboNsMaster, _MasterNamedSelection, AllowedSelectionTypes(), DefaultName, True, False)
        namedSelections.PopulateComboBox(form.cboNsSlave, _SlaveNamedSelection, AllowedSelectionTypes(), DefaultName, False, True)

        form.SetLoadComponents(TieTolerance.Component.UiEditControlSimple("", False),
                               StiffnessFactor.Component.UiEditControlSimple("Stiffness factor", False),
                               NormalStiffness.Component.UiEditControlSimple("Normal stiffness per unit area", False),
                               TangentialStiffness.Component.UiEditControlSimple("Tangential stiffness per unit area", False),
                               FrictionCoefficientMu.Component.UiEditControlSimple("Friction coefficient μ", False),
                               ConductancePerArea.Component.UiEditControlSimple("Thermal conductance per unit area", False),
                               ContactType, _SelfContact, AutomaticStiffness, ToleranceType, analysisType, solver)

        ' Only an OK result applies changes.
        If CommonCode.UIState.ShowForm(form, True, Nothing) = DialogResult.OK Then
            ' Sets the manager flag that ManagerTreeNode clears when it builds the node.
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelections(_MasterNamedSelection, _SlaveNamedSelection, namedSelections, form.cboNsMaster, form.cboNsSlave)

            ContactType = form.GetContactType()
            _SelfContact = form.ChkSelfContact.Checked
            ' The three option checks run in turn, so the last checked one wins; if none is
            ' checked, ToleranceType keeps its old value.
            If form.OptAutomaticTolerance.Checked() Then
                ToleranceType = ToleranceTypeType.Automatic
            End If
            If form.OptInfiniteTolerance.Checked() Then
                ToleranceType = ToleranceTypeType.Infinite
            End If
            If form.OptUserTolerance.Checked() Then
                ToleranceType = ToleranceTypeType.UserDefined
            End If
            ' Every LoadScalar is replaced with one built from its dialog control, including those
            ' the chosen contact type does not use.
            TieTolerance = New LoadScalar(QuantityType.First, form.ToleranceControl(), Nothing)
            AutomaticStiffness = form.OptAutomaticStiffness.Checked
            StiffnessFactor = New LoadScalar(QuantityType.Dimensionless, form.StiffnessFactorControl(), Nothing)

            NormalStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, form.NormalStiffnessControl(), Nothing)
            TangentialStiffness = New LoadScalar(QuantityType.ForcePerLengthCubed, form.TangentialStiffnessControl(), Nothing)
            FrictionCoefficientMu = New LoadScalar(QuantityType.Dimensionless, form.FrictionCoefficientControl(), Nothing)
            ConductancePerArea = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, form.ConductanceControl(), Nothing)

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Creates an instance through the constructor with model Nothing, so no solver defaults are
    ''' computed, then copies every setting. Selections go through CopyOfMe and each LoadScalar
    ''' through DeepCopy.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim newObject As New spContact(CType(Nothing, ModelData), CType(Nothing, IConfigurationCollection))

        newObject.ViewChanges = Me.ViewChanges
        If _MasterNamedSelection IsNot Nothing Then newObject._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        If _SlaveNamedSelection IsNot Nothing Then newObject._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe

        newObject.ContactType = Me.ContactType
        newObject._SelfContact = Me._SelfContact
        newObject.ToleranceType = Me.ToleranceType
        newObject.TieTolerance = Me.TieTolerance.DeepCopy()
        newObject.AutomaticStiffness = Me.AutomaticStiffness
        newObject.StiffnessFactor = Me.StiffnessFactor.DeepCopy()
        newObject.NormalStiffness = Me.NormalStiffness.DeepCopy()
        newObject.TangentialStiffness = Me.TangentialStiffness.DeepCopy()
        newObject.FrictionCoefficientMu = Me.FrictionCoefficientMu.DeepCopy()
        newObject.ConductancePerArea = Me.ConductancePerArea.DeepCopy()
        Return newObject
    End Function
    ''' <summary>
    ''' Writes the contact2 layout that the XML constructor's current-format branch reads back. The
    ''' type and selfcontact go out as attributes, shared content comes from WriteLimlFileCommon,
    ''' and tolerancetype follows as a child element. automaticstiffness is written only when True.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        ' A missing selection is written as an empty name, via NsNameMaster and NsNameSlave.
        Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
        Writer.WriteAttributeString("selectionslave", "", NsNameSlave)
        Dim s As String
        ' Each ContactType member maps to the word that the XML constructor's type Select reads
        ' back.
        Select Case ContactType
            Case ContactTypeType.BondedNormal
                s = "bondedce"
            Case ContactTypeType.BondedTie
                s = "bondedtie"
            Case ContactTypeType.BondedElastic
                s = "bondedelastic"
            Case ContactTypeType.UnilateralElastic
                s = "unilateralelastic"
            Case Else
        End Select
        Writer.WriteAttributeString("type", "", s)
        Writer.WriteAttributeString("selfcontact", "", CommonUtilities.BoolToWord(_SelfContact))

        WriteLimlFileCommon(Writer)
        Dim tolerance As String
        Select Case ToleranceType
            Case ToleranceTypeType.Automatic
                tolerance = "automatic"
            Case ToleranceTypeType.Infinite
                tolerance = "infinite"
            Case ToleranceTypeType.UserDefined
                tolerance = "userdefined"
        End Select
        Writer.WriteElementString("tolerancetype", tolerance)
        If AutomaticStiffness Then
            Writer.WriteElementString("automaticstiffness", CommonUtilities.BoolToWord(AutomaticStiffness))
        End If


        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Builds the tree node. It picks an icon index and a summary from the contact type and adds
    ''' the master and slave selections as children. Validation runs only when the contact is not
    ''' suppressed, and ViewChanges.Manager is cleared at the end.
    ''' </summary>
    Public Overrides Function ManagerTreeNode(container As Bridador.SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As Bridador.NamedSelectionCollection, model As Bridador.ModelData) As System.Windows.Forms.TreeNode
        Dim imageType As Integer

        ' Thermal analyses give bonded elastic contact a different icon than mechanical ones.
        Select Case ContactType
            Case ContactTypeType.BondedNormal, ContactTypeType.BondedTie
                imageType = 42
            Case ContactTypeType.BondedElastic
                ' This can be for stiffness or conductance.
                If (model.AnalysisType = AnalysisTypeType.ThermalSteady3D) Or (model.AnalysisType = AnalysisTypeType.ThermalTransient3D) Then
                    imageType = 52
                Else
                    imageType = 42
                End If
            Case ContactTypeType.UnilateralElastic
                imageType = 43
        End Select
        Dim typeSummary As String = ""
        Select Case ContactType
            Case ContactTypeType.BondedNormal
                typeSummary = " <Constraint equations>"
            Case ContactTypeType.BondedTie
                typeSummary = " <Tie>"
            ' Elastic types summarize the stiffness factor when stiffness is automatic; otherwise
            ' they show conductance for thermal analyses and normal stiffness for the rest.
            Case ContactTypeType.BondedElastic, ContactTypeType.UnilateralElastic
                If AutomaticStiffness Then
                    typeSummary = StiffnessFactor.SummaryForManager()
                Else
                    If (model.AnalysisType = AnalysisTypeType.ThermalSteady3D) Or (model.AnalysisType = AnalysisTypeType.ThermalTransient3D) Then
                        typeSummary = ConductancePerArea.SummaryForManager()
                    Else
                        typeSummary = NormalStiffness.SummaryForManager()
                    End If
                End If
                If SelfContact And ContactType = ContactTypeType.UnilateralElastic Then
                    ' Inserts after the first "<". Example: " <x>" has "<" at index 1, so the text
                    ' becomes " <Self, x>". With no "<", IndexOf gives -1 and the insertion goes
                    ' at the start.
                    Dim InsertionPoint As Integer = typeSummary.IndexOf("<") + 1
                    typeSummary = typeSummary.Insert(InsertionPoint, "Self, ")
                End If
        End Select
        Dim result As New Bridador.ManagerCustomTreeNode(DisplayName & typeSummary, New Bridador.SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), imageType, "")

        ' Show suppression state.
        SelectionPropertyHelper.ShowSuppressState(result, SuppressedSomehow(container))

        If _MasterNamedSelection IsNot Nothing Then
            result.Nodes.Add(_MasterNamedSelection.ManagerTreeNode(model, namedSelections, "Master"))
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            result.Nodes.Add(_SlaveNamedSelection.ManagerTreeNode(model, namedSelections, "Slave"))
        End If

        If Not SuppressedSomehow(container) Then
            ' The master check passes True, while the slave check passes whether the analysis type
            ' is valid; with self contact the slave is not checked here.
            SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes(), _MasterNamedSelection, True, "No master faces.")
            If Not _SelfContact Then
                SelectionPropertyHelper.ErrorCheck(model, result, AllowedSelectionTypes(), _SlaveNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), "No slave faces.")
            End If
            ' The detailed rules run only for analysis types the solver accepts for contact.
            If ValidityAnalysisType(model.AnalysisType, model.Solver) Then
                ErrorCheck(model, result)
            End If
        End If

        If ManagerNodeExpanded Then
            result.Expand()
        End If
        ViewChanges.Manager = False
        Return result
    End Function

    ''' <summary>
    ''' Reports fatal errors and warnings on the tree node. If the contact type is not allowed for
    ''' the analysis and solver, the main block gives only that error. Otherwise it checks face
    ''' shapes, self-contact rules and tolerance rules. The stiffness, conductance, large
    ''' displacement, acoustic and pyramid checks after the block run in both cases.
    ''' </summary>
    Private Sub ErrorCheck(model As ModelData, result As ManagerCustomTreeNode)
        Dim contactName As String
        Select Case ContactType
            Case ContactTypeType.BondedNormal
                contactName = "Constraint equations"
            Case ContactTypeType.BondedTie
                contactName = "Tie"
            Case ContactTypeType.BondedElastic
                contactName = "Bonded Elastic"
            Case ContactTypeType.UnilateralElastic
                contactName = "Unilateral"
        End Select

        If Not ValidityContactType(ContactType, model.AnalysisType, model.Solver) Then
            result.ReportError(contactName & " is not allowed with this analysis type and solver.", ErrorSeverity.Fatal)
        Else

            If _MasterNamedSelection IsNot Nothing Then
                If Not _SelfContact Then
                    If _MasterNamedSelection Is _SlaveNamedSelection Then
                        result.ReportError("Master and slave face selections are the same.", ErrorSeverity.Warning)
                    ElseIf _SlaveNamedSelection IsNot Nothing Then
                        ' Capped at 10000, so the message says "or more": when the scan stops
                        ' early, the true count can be higher.
                        Dim commonFaces As IList(Of AFace) = FindDuplicateFaces(10000)
                        If commonFaces.Count > 0 Then
                            result.ReportError(commonFaces.Count & " or more faces are common to both master and slave.", ErrorSeverity.Warning)
                        End If
                    End If
                End If

                ' Any non-volume element sets the first flag. Faces other than a flat element's
                ' faces 5 and up count as not 2D. Face 1 of a line element also sets the second
                ' flag, which the bonded elastic check reports as a line element edge.
                Dim foundNonVolumeMaster As Boolean = False
                Dim foundWayNonVolumeMaster As Boolean = False
                Dim foundNonFace2DMaster As Boolean = False
                For Each face In _MasterNamedSelection.FacesOrdered()
                    Dim shape As ShapeType = model.Mesh.Element(face.ElemID).Shape
                    If Not Bridador.ElementWrapper.IsVolume(shape) Then
                        foundNonVolumeMaster = True
                        If Not ((Bridador.ElementWrapper.IsFlat(shape) AndAlso face.FaceID >= 5)) Then
                            If Bridador.ElementWrapper.IsLine(shape) AndAlso face.FaceID = 1 Then
                                foundWayNonVolumeMaster = True
                                foundNonFace2DMaster = True
                            Else
                                foundNonFace2DMaster = True
                            End If
                        End If
                    End If
                Next

                ' The slave scan sets the same shared flags as the master scan, plus its own
                ' not-2D flag.
                Dim foundNonFace2DSlave As Boolean = False
                If _SlaveNamedSelection IsNot Nothing Then
                    For Each face In _SlaveNamedSelection.FacesOrdered()
                        Dim shape As ShapeType = model.Mesh.Element(face.ElemID).Shape
                        If Not Bridador.ElementWrapper.IsVolume(shape) Then
                            foundNonVolumeMaster = True
                            If Not ((Bridador.ElementWrapper.IsFlat(shape) AndAlso face.FaceID >= 5)) Then
                                If Bridador.ElementWrapper.IsLine(shape) AndAlso face.FaceID = 1 Then
                                    foundWayNonVolumeMaster = True
                                    foundNonFace2DSlave = True
                                Else
                                    foundNonFace2DSlave = True
                                End If
                            End If
                        End If
                    Next
                End If

                ' With SolverType.CCX, constraint-equation and tie contact give a fatal error when
                ' any scanned face, master or slave, is on a non-volume element.
                If (ContactType = ContactTypeType.BondedTie OrElse ContactType = ContactTypeType.BondedNormal) AndAlso model.Solver = SolverType.CCX Then
                    If foundNonVolumeMaster Then
                        result.ReportError("Some faces are not on solid elements. Only 3D solid elements are allowed with the CCX solver and " & contactName & ".", ErrorSeverity.Fatal)
                    End If
                End If
                If (ContactType = ContactTypeType.BondedNormal AndAlso (model.Solver = SolverType.Internal OrElse model.Solver = SolverType.Mystran)) OrElse (ContactType = ContactTypeType.BondedTie AndAlso model.Solver = SolverType.Radioss) Then
                    If foundNonFace2DMaster Then
                        result.ReportError("Some master faces are not 2D. Only solid element faces and shell surface faces are allowed. Other face shapes can be slave.", ErrorSeverity.Fatal)
                    End If
                End If

                ' Offset checking uses the poses held in the display cache.
                If ((ContactType = ContactTypeType.BondedNormal) AndAlso (model.Solver = SolverType.Internal OrElse model.Solver = SolverType.Mystran)) AndAlso spElementOffset.SelectionHasOffsets(model, _SlaveNamedSelection, model.DisplayCache.Poses()) Then
                    result.ReportError("Offset beams and shells are not allowed for slave faces with " & contactName & ".", ErrorSeverity.Fatal)
                End If

                If ContactType = ContactTypeType.BondedElastic Then
                    If foundWayNonVolumeMaster Then
                        result.ReportError("Some faces are line element edges. Only the end faces of beams and any faces of solid or shell elements are allowed.", ErrorSeverity.Fatal)
                    End If
                End If

                If (ContactType = ContactTypeType.BondedElastic OrElse ContactType = ContactTypeType.UnilateralElastic) AndAlso model.Solver = SolverType.Radioss Then
                    If foundNonFace2DMaster OrElse foundNonFace2DSlave Then
                        result.ReportError("Some faces are not 2D. Only solid element faces and shell surface faces are allowed.", ErrorSeverity.Fatal)
                    End If
                End If

            End If

            ' Self contact needs the unilateral type and an empty slave selection; with
            ' SolverType.CCX it also gets a warning.
            If _SelfContact Then
                If ContactType <> ContactTypeType.UnilateralElastic Then
                    result.ReportError("Self contact is only allowed with the unilateral type.", ErrorSeverity.Fatal)
                End If
                If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.Count() > 0 Then
                    result.ReportError("Slave faces are defined for self contact. There must be none.", ErrorSeverity.Fatal)
                End If
                If model.Solver = SolverType.CCX Then
                    result.ReportError("Self contact may miss some nodes with the " & ModelData.SolverName(SolverType.CCX) & " solver.", ErrorSeverity.Warning)
                End If
            End If

            ' Constraint-equation contact, and bonded elastic contact with SolverType.CCX, need
            ' Infinite tolerance, matching the check in GenerateMpcs.
            If ContactType = ContactTypeType.BondedNormal OrElse (model.Solver = SolverType.CCX AndAlso ContactType = ContactTypeType.BondedElastic) Then
                If ToleranceType <> ToleranceTypeType.Infinite Then
                    result.ReportError("Position tolerance is invalid. It must be set to Infinite.", ErrorSeverity.Fatal)
                End If
            End If

            If ContactType = ContactTypeType.BondedTie OrElse (ContactType = ContactTypeType.BondedElastic AndAlso model.Solver = SolverType.Radioss) Then
                ' Only a user-defined tolerance is checked; automatic and infinite types ignore
                ' the stored value.
                If (ToleranceType = ToleranceTypeType.UserDefined) AndAlso (Me.PositionToleranceNative <= 0.0) Then
                    result.ReportError("Position tolerance is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
                End If
            End If
        End If

        If ContactType = ContactTypeType.BondedNormal Then
            ' Check for a large displacement problem.
            SelectionPropertyHelper.LargeDisplacementWarning(result, model, False, True)
        End If

        ' This check applies to the CCX solver with bonded elastic (thermal contact conductance) contact.
        If ContactType = ContactTypeType.BondedElastic AndAlso model.Solver = SolverType.CCX AndAlso ((model.AnalysisType = AnalysisTypeType.ThermalSteady3D) OrElse (model.AnalysisType = AnalysisTypeType.ThermalTransient3D)) Then
            If Me.ConductancePerAreaNative = 0.0 Then
                result.ReportError("Thermal conductance per unit area is zero. It must be strictly positive.", ErrorSeverity.Warning)
            End If
        End If

        ' CCX solver with unilateral and bonded elastic contact in a mechanical analysis.
        If (ContactType = ContactTypeType.BondedElastic OrElse ContactType = ContactTypeType.UnilateralElastic) AndAlso model.Solver = SolverType.CCX AndAlso model.IsMechanical() Then
            If AutomaticStiffness Then
                result.ReportError("Contact stiffness is Automatic. It must be set to User-defined for CCX.", ErrorSeverity.Fatal)
            Else
                If Me.NormalStiffnessNative <= 0.0 Then
                    result.ReportError("Normal stiffness per unit area is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
                End If
                ' Tangential stiffness is always required for bonded elastic contact, but for
                ' unilateral contact only when friction is nonzero. Example: unilateral contact
                ' with μ = 0 and tangential stiffness 0 passes.
                If (Me.TangentialStiffnessNative <= 0.0) And ((ContactType = ContactTypeType.BondedElastic) Or (Me.FrictionCoefficientNative <> 0.0)) Then
                    result.ReportError("Tangential stiffness per unit area is less than or equal to zero. It must be strictly positive.", ErrorSeverity.Fatal)
                End If
            End If
        End If

        If (ContactType = ContactTypeType.BondedElastic OrElse ContactType = ContactTypeType.UnilateralElastic) AndAlso model.Solver = SolverType.Radioss Then
            ' With SolverType.Radioss only automatic stiffness is accepted, and the factor should
            ' then be positive.
            If Not AutomaticStiffness Then
                result.ReportError("Contact stiffness is User-defined. It must be set to Automatic for OpenRadioss.", ErrorSeverity.Fatal)
            End If
            If (AutomaticStiffness) AndAlso (Me.StiffnessFactor.NativeValueTimeless <= 0.0) Then
                result.ReportError("Stiffness factor is less than or equal to zero. It should be strictly positive. Default value is 1.", ErrorSeverity.Warning)
            End If
        End If
        If model.IsComplexAcoustic Then
            result.ReportError(CommonUtilities.Capitalize(DefaultName) & " can not be used with " & spImpedance.DefaultNameShared & ".", ErrorSeverity.Fatal)
        End If
        SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, _MasterNamedSelection, DefaultName)
        SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, _SlaveNamedSelection, DefaultName)
    End Sub

    ''' <summary>
    ''' An empty string when no master selection is set, as written to the file.
    ''' </summary>
    Public ReadOnly Property NsNameMaster() As String
        Get
            If _MasterNamedSelection Is Nothing Then Return ""
            Return _MasterNamedSelection.Name
        End Get
    End Property
    Public ReadOnly Property NsNameSlave() As String
        Get
            If _SlaveNamedSelection Is Nothing Then Return ""
            Return _SlaveNamedSelection.Name
        End Get
    End Property
    ''' <summary>
    ''' Compares by reference, so only the identical selection object is cleared.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        If _MasterNamedSelection Is deletedNamedSelection Then _MasterNamedSelection = Nothing
        If _SlaveNamedSelection Is deletedNamedSelection Then _SlaveNamedSelection = Nothing
    End Sub
    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "contact"
        End Get
    End Property
    ''' <summary>
    ''' The element name that WriteLimlFile writes.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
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
    ''' Lists, per solver, the analysis types in which contact is offered; any other solver gives
    ''' False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean

        Select Case solver
            Case SolverType.Internal
                Return ((analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Eigen3D) Or
                        (analysisType = AnalysisTypeType.DynResp3D) Or (analysisType = AnalysisTypeType.Buckling3D) _
                                        Or (analysisType = AnalysisTypeType.ThermalSteady3D) Or (analysisType = AnalysisTypeType.ThermalTransient3D) _
                                    Or (analysisType = AnalysisTypeType.DCCurrent3D) Or (analysisType = AnalysisTypeType.HelmholtzAcoustic3D))

            Case SolverType.CCX
                Return ((analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Eigen3D) Or
                        (analysisType = AnalysisTypeType.DynResp3D) Or (analysisType = AnalysisTypeType.NonlinearDynResp3D) _
                                         Or (analysisType = AnalysisTypeType.Buckling3D) Or (analysisType = AnalysisTypeType.ThermalSteady3D) Or (analysisType = AnalysisTypeType.ThermalTransient3D) Or (analysisType = AnalysisTypeType.Nonlinear3D))
            Case SolverType.Radioss
                Return ((analysisType = AnalysisTypeType.NonlinearDynResp3D))
            Case SolverType.Mystran
                Return ((analysisType = AnalysisTypeType.Static3D) Or (analysisType = AnalysisTypeType.Eigen3D) Or (analysisType = AnalysisTypeType.Buckling3D))
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Tells whether a contact type is allowed for a solver and analysis type; ErrorCheck raises a
    ''' fatal error when it is False. Example: BondedElastic with SolverType.CCX is allowed in every
    ''' analysis type except Buckling3D.
    ''' </summary>
    Public Shared Function ValidityContactType(contactType As ContactTypeType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Select Case contactType
            Case ContactTypeType.BondedNormal
                Return solver = SolverType.Internal OrElse solver = SolverType.CCX OrElse solver = SolverType.Mystran
            Case ContactTypeType.BondedTie
                Return (solver = SolverType.CCX OrElse solver = SolverType.Radioss)
            Case ContactTypeType.BondedElastic
                Return (solver = SolverType.CCX AndAlso analysisType <> AnalysisTypeType.Buckling3D) OrElse (solver = SolverType.Radioss AndAlso analysisType = AnalysisTypeType.NonlinearDynResp3D)
            Case ContactTypeType.UnilateralElastic
                Return ((solver = SolverType.CCX OrElse solver = SolverType.Radioss) AndAlso (analysisType = AnalysisTypeType.NonlinearDynResp3D OrElse analysisType = AnalysisTypeType.Nonlinear3D))
        End Select
    End Function
    Public Overrides Sub BeingDeleted(namedSelections As Bridador.NamedSelectionCollection)
        ' Any numbered NS that this property uses directly should be deleted.  Nothing else should be done.
        If (_MasterNamedSelection IsNot Nothing) AndAlso _MasterNamedSelection.IsDirect Then
            namedSelections.Delete(_MasterNamedSelection)
        End If
        If (_SlaveNamedSelection IsNot Nothing) AndAlso _SlaveNamedSelection.IsDirect Then
            namedSelections.Delete(_SlaveNamedSelection)
        End If
    End Sub
    Public Overrides Sub NodesOrElementsWereDeleted(namedSelections As Bridador.NamedSelectionCollection)
        ' Deletes and clears each selection flagged for deletion, so later uses see Nothing.
        If (_MasterNamedSelection IsNot Nothing) AndAlso _MasterNamedSelection.ToBeDeleted Then
            namedSelections.Delete(_MasterNamedSelection)
            _MasterNamedSelection = Nothing
        End If
        If (_SlaveNamedSelection IsNot Nothing) AndAlso _SlaveNamedSelection.ToBeDeleted Then
            namedSelections.Delete(_SlaveNamedSelection)
            _SlaveNamedSelection = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Each scalar is rebuilt for the new unit system with convertValues passed through, and the
    ''' manager flag is set as in EditUI.
    ''' </summary>
    Public Overrides Sub ChangeUnits(newSystem As Bridador.UnitSystem, convertValues As Boolean)
        ' Update embedded LoadScalar's.
        TieTolerance = New LoadScalar(TieTolerance, newSystem, convertValues)
        NormalStiffness = New LoadScalar(NormalStiffness, newSystem, convertValues)
        TangentialStiffness = New LoadScalar(TangentialStiffness, newSystem, convertValues)
        FrictionCoefficientMu = New LoadScalar(FrictionCoefficientMu, newSystem, convertValues)
        ConductancePerArea = New LoadScalar(ConductancePerArea, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    Public Overrides Sub RenderActive(ByRef displayInfo As Bridador.ViewSettings, model As Bridador.ModelData, slimDXDevice As SlimDX.Direct3D9.Device, time As Double)
        Dim triangleList As New List(Of SlimDXCommon.VertexPositionColor2)
        ' Clockwise culling is set only for these two draws and reset to None afterwards, because
        ' the device keeps render states for later drawing.
        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.Clockwise)
        If _MasterNamedSelection IsNot Nothing Then
            ' Master faces get the master texture and slave faces the slave texture; the lambda
            ' limits drawing to faces of that selection.
            Bridador.ElementFacesForRendering.SomeElementFaces(model, displayInfo, slimDXDevice, Nothing, New List(Of Bridador.AFace)(_MasterNamedSelection.Faces()), Function(theFace As AFace) _MasterNamedSelection.ContainsFace(theFace), 0, 0, True).RenderWithTexture(SlimDXResources.GetInstance().Tex_Contact_Master, True, 0, -1, False, Nothing)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            Bridador.ElementFacesForRendering.SomeElementFaces(model, displayInfo, slimDXDevice, Nothing, New List(Of Bridador.AFace)(_SlaveNamedSelection.Faces()), Function(theFace As AFace) _SlaveNamedSelection.ContainsFace(theFace), 0, 0, True).RenderWithTexture(SlimDXResources.GetInstance().Tex_Contact_Slave, True, 0, -1, False, Nothing)
        End If
        slimDXDevice.SetRenderState(SlimDX.Direct3D9.RenderState.CullMode, SlimDX.Direct3D9.Cull.None)
    End Sub
    ''' <summary>
    ''' Used by ErrorCheck's positive-tolerance rule.
    ''' </summary>
    Public ReadOnly Property PositionToleranceNative As Double
        Get
            Return TieTolerance.NativeValueTimeless()
        End Get
    End Property
    Public ReadOnly Property NormalStiffnessNative As Double
        Get
            Return NormalStiffness.NativeValueTimeless
        End Get
    End Property
    Public ReadOnly Property TangentialStiffnessNative As Double
        Get
            Return TangentialStiffness.NativeValueTimeless
        End Get
    End Property
    Public ReadOnly Property FrictionCoefficientNative As Double
        Get
            Return FrictionCoefficientMu.NativeValueTimeless
        End Get
    End Property
    Public ReadOnly Property ConductancePerAreaNative As Double
        Get
            Return ConductancePerArea.NativeValueTimeless
        End Get
    End Property
    ''' <summary>
    ''' Updates each scalar's unit system in place, whereas ChangeUnits replaces the scalars.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(system As Bridador.UnitSystem)
        TieTolerance.UpdateUnitSystem(system)
        NormalStiffness.UpdateUnitSystem(system)
        TangentialStiffness.UpdateUnitSystem(system)
        FrictionCoefficientMu.UpdateUnitSystem(system)
        ConductancePerArea.UpdateUnitSystem(system)
    End Sub


    ''' <summary>
    ''' Returns only the selections that are set, so the list holds zero, one or two entries.
    ''' </summary>
    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Dim NsList As New List(Of INamedSelection)
        If _MasterNamedSelection IsNot Nothing Then
            NsList.Add(_MasterNamedSelection)
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            NsList.Add(_SlaveNamedSelection)
        End If
        Return NsList
    End Function
    ''' <summary>
    ''' Creates empty scalars that the constructors and the dialog later fill or replace.
    ''' </summary>
    Protected Overrides Sub InstantiateValues()
        TieTolerance = New LoadScalar()
        StiffnessFactor = New LoadScalar()
        NormalStiffness = New LoadScalar()
        TangentialStiffness = New LoadScalar()
        FrictionCoefficientMu = New LoadScalar()
        ConductancePerArea = New LoadScalar()
    End Sub
    ''' <summary>
    ''' Pairs each scalar with its quantity type and a key; "tolerance" is the same key the legacy
    ''' reader uses for TieTolerance.
    ''' </summary>
    Public Overrides Function ComponentsByName() As Bridador.LoadComponentsByName
        Dim components As New LoadComponentsByName
        components.AddScalar(TieTolerance, QuantityType.First, "tolerance")
        components.AddScalar(StiffnessFactor, QuantityType.Dimensionless, "stiffnessfactor")
        components.AddScalar(NormalStiffness, QuantityType.ForcePerLengthCubed, "normalstiffness")
        components.AddScalar(TangentialStiffness, QuantityType.ForcePerLengthCubed, "tangentialstiffness")
        components.AddScalar(FrictionCoefficientMu, QuantityType.Dimensionless, "frictioncoefficient")
        components.AddScalar(ConductancePerArea, QuantityType.HeatFluxPerUnitTemperature, "conductanceperarea")
        Return components
    End Function
    ''' <summary>
    ''' Exposes ContactType, which is otherwise private to the class.
    ''' </summary>
    Public ReadOnly Property GetContactType As ContactTypeType
        Get
            Return ContactType
        End Get
    End Property


End Class
