' Couples one reference node to a surface given as faces or nodes, and turns the chosen kind of
' coupling into low-level multi-point constraints (MPCs) that are handed to an MpcCombiner.
' Settings come from an XML element read in the constructor or from the edit dialog. WriteLimlFile
' writes them back under the same attribute names, so reading and writing must stay in step. MPC
' generation and drawing both go through Valid, which needs exactly one reference node (TheNodeId)
' and a non-empty surface that suits the coupling kind. Rigid (RBE2) coupling ties each surface
' node DOF to the reference node through small-rotation rigid-link equations, while distributing
' (RBE3) coupling makes the reference node follow a weighted fit of the surface, with weights
' taken from face integrals. ManagerTreeNode and ErrorCheck report setups that the chosen solver,
' analysis type or beam releases cannot handle.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Xml
Imports System.Collections.Generic
Imports CodersLab.Windows.Controls

''' <summary>
''' Holds two named selections (surface and reference node), the coupling kind and the surface
''' rotation flag; DeepCopyDerivedOnce copies these four, and the XML reader and writer map them to
''' attributes, besides the common part handled by WriteLimlFileCommon.
''' </summary>
Class spNodeSurfaceCoupling
    Inherits SelectionPropertyBase0

    ''' <summary>
    ''' Lower-case tokens of the XML type attribute; the constructor compares the trimmed, lowered
    ''' attribute against them and WriteLimlFile writes them back, so changing one stops saved files
    ''' from loading as that kind.
    ''' </summary>
    Private ReadOnly NameRigidBody As Object = "rigidbody"
    Private ReadOnly NameKinematic As Object = "kinematic"
    Private ReadOnly NameDistributing As Object = "distributing"
    Private ReadOnly NameRbe3 As Object = "rbe3"
    ''' <summary>
    ''' Shown when a file containing *DISTRIBUTING is read without the extra coupling options, and
    ''' again as a tree warning from ErrorCheck for such couplings.
    ''' </summary>
    Private ReadOnly Distributing219Warning As Object = "*DISTRIBUTING in CCX 2.19 only couples applied forces and moments on the reference node to the surface. You can apply them directly to the surface instead."
    ''' <summary>
    ''' Labels used for the dialog options and inside error texts; Rbe3Name also appears in the
    ''' surface-rotation exception thrown by GenerateMpcsRbe3.
    ''' </summary>
    Public ReadOnly Rbe2Name As String = "Rigid (RBE2)"
    Public ReadOnly Rbe3Name As String = "Distributing (RBE3)"

    Private _SurfaceNamedSelection As INamedSelection
    Private _NodeNamedSelection As INamedSelection
    ''' <summary>
    ''' ANDed into EditUI's allowTimeDependence argument, so that argument is always False there.
    ''' </summary>
    Private Const CanAllowTimeDependence As Boolean = False
    Private Const AllowPositionDependence As Boolean = False
    ''' <summary>
    ''' RBE2 is kept when the XML type attribute is missing or matches none of the tokens.
    ''' </summary>
    Public SubType As CouplingType = CouplingType.RBE2
    ''' <summary>
    ''' When False, rotational DOFs of surface nodes are masked out of RBE2 coupling and RBE3
    ''' rotational weights stay zero; when True, RBE3 needs HasRBE3SurfaceRotDofs or generation
    ''' throws.
    ''' </summary>
    Public CoupleSurfaceRotDofs As Boolean = False
    Public Shared ReadOnly CoupleSurfaceRotDofsText As String = "Couple surface node rotational DOFs"
    ''' <summary>
    ''' Builds a coupling with no selections; DeepCopyDerivedOnce uses it with Nothing
    ''' configurations and then fills the fields itself.
    ''' </summary>
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    ''' <summary>
    ''' Restores a coupling from its XML element: both selections are looked up by the names in the
    ''' selectionsurface and selectionnode attributes, and the type is matched after trimming and
    ''' lowering, so " RBE3 " becomes rbe3 and selects RBE3.
    ''' </summary>
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim NodeNsName As String
        NodeNsName = xpiter.Current.GetAttribute("selectionsurface", "")
        _SurfaceNamedSelection = namedSelections.GetByName(NodeNsName)
        NodeNsName = xpiter.Current.GetAttribute("selectionnode", "")
        _NodeNamedSelection = namedSelections.GetByName(NodeNsName)
        Dim TypeName As String = xpiter.Current.GetAttribute("type", "").Trim.ToLower
        If TypeName = NameDistributing Then
            SubType = CouplingType.Distributing
        ElseIf TypeName = NameKinematic Then
            SubType = CouplingType.Kinematic
        ElseIf TypeName = NameRigidBody Then
            SubType = CouplingType.RBE2
        ElseIf TypeName = NameRbe3 Then
            SubType = CouplingType.RBE3
        End If
        ' Without the extra coupling options, a loaded *KINEMATIC is reported and converted to
        ' RBE2, while *DISTRIBUTING is reported but kept, so EditUI still shows that option and
        ' ErrorCheck still warns about it.
        If Not UIState.CouplingOptions Then
            Select Case SubType
                Case CouplingType.Kinematic
                    FileReadError("The *KINEMATIC option in " & DefaultNameShared & " is deprecated. It will be changed to *RIGID BODY which has similar behaviour.")
                    SubType = CouplingType.RBE2
                Case CouplingType.Distributing
                    FileReadError("The *DISTRIBUTING option in " & DefaultNameShared & " is deprecated. " & Distributing219Warning)
            End Select
        End If
        ' WordToBool reads the surfacerot text that WriteLimlFile produces with BoolToWord.
        CoupleSurfaceRotDofs = WordToBool(xpiter.Current.GetAttribute("surfacerot", ""))
    End Sub
    ''' <summary>
    ''' Decides whether the setup can produce MPCs and be drawn. With CCX, every kind passes for the
    ''' analysis types ValidityAnalysisType allows, and Helmholtz acoustics with CCX accepts every
    ''' kind but RBE3. The Internal, Radioss, Mystran and CodeAster clauses accept RBE2 and RBE3
    ''' whatever the analysis type. For example Mystran, Static3D and Kinematic fail every clause,
    ''' so the result is False.
    ''' </summary>
    Public Function Valid(ByVal model As ModelData) As Boolean
        If (ValidityAnalysisType(model.AnalysisType, model.Solver) AndAlso (model.Solver = SolverType.CCX Or SubType = CouplingType.RBE2 Or SubType = CouplingType.RBE3)) Or
           (model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D AndAlso model.Solver = SolverType.CCX AndAlso (SubType = CouplingType.RBE2 Or SubType = CouplingType.Kinematic Or SubType = CouplingType.Distributing)) Or
           (model.Solver = SolverType.Internal AndAlso (SubType = CouplingType.RBE2 Or SubType = CouplingType.RBE3)) Or
           (model.Solver = SolverType.Radioss AndAlso (SubType = CouplingType.RBE2 Or SubType = CouplingType.RBE3)) Or
           (model.Solver = SolverType.Mystran AndAlso (SubType = CouplingType.RBE2 Or SubType = CouplingType.RBE3)) Or
           (model.Solver = SolverType.CodeAster AndAlso (SubType = CouplingType.RBE2 Or SubType = CouplingType.RBE3)) Then
            ' The geometric test then needs exactly one reference node and a surface selection.
            ' Node-type surfaces are accepted only for RBE2, because the RBE3 paths read only the
            ' faces of the selection, and an empty surface still fails.
            If TheNodeId.HasValue AndAlso _SurfaceNamedSelection IsNot Nothing Then
                If _SurfaceNamedSelection.MatchesType(SelectionType.Faces) Or (_SurfaceNamedSelection.MatchesType(SelectionType.Nodes) And SubType = CouplingType.RBE2) Then
                    Return _SurfaceNamedSelection.Count > 0
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' The coupling has no time dependence, so the time argument is ignored and the same MPCs are
    ''' applied at every time.
    ''' </summary>
    Public Overrides Sub ApplyMpcsAtTime(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal time As Double, ByVal poses As List(Of ElementPose))
        ApplyMpcs(model, target, poses)
    End Sub
    ''' <summary>
    ''' Adds every MPC from GenerateMpcs to the combiner; the list is complete before any MPC is
    ''' added, so an exception during generation leaves the combiner untouched.
    ''' </summary>
    Public Overrides Sub ApplyMpcs(ByVal model As ModelData, ByVal target As MpcCombiner, ByVal poses As List(Of ElementPose))
        For Each Mpc As MpcLowLevel In GenerateMpcs(model, poses)
            target.AddMpc(Mpc)
        Next
    End Sub
    Public Function GenerateMpcs(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As IEnumerable(Of MpcLowLevel)
        ' An invalid setup yields an empty list rather than an error, so nothing is added to
        ' the combiner. Kinematic or Distributing with a solver other than CCX is an error.
        If Valid(model) Then
            ' Only RBE2 and RBE3 have generators here; a Kinematic or Distributing coupling that
            ' passes Valid, which is possible with CCX, reaches Case Else and throws the internal
            ' error code.
            Select Case SubType
                Case CouplingType.RBE2
                    Return GenerateMpcsRigid(model)
                Case CouplingType.RBE3
                    Return GenerateMpcsRbe3(model, poses)
                Case Else
                    Throw New System.Exception("E027125")
            End Select
        ElseIf ValidityAnalysisType(model.AnalysisType, model.Solver) AndAlso (SubType = CouplingType.Kinematic Or SubType = CouplingType.Distributing) Then
            Throw New SolverException(Capitalize(SubTypeName) & " can only be used with the CCX solver.")
        Else
            ' Any other invalid setup, such as a missing reference node or an unsupported analysis
            ' type, gives an empty list.
            Return New List(Of MpcLowLevel)
        End If
    End Function
    ''' <summary>
    ''' Bit set of the DOF families a node carries; the values are powers of two so they combine
    ''' with Or and are tested with And.
    ''' </summary>
    <Flags>
    Public Enum SeveralDofs
        None = 0
        Displacement = 1
        Rotation = 2
        Electric = 4
        Temperature = 8
        Pressure = 16
    End Enum
    ''' <summary>
    ''' Maps an element to the DOF families it contributes under the current analysis type. In the
    ''' mechanical types, a mechanical element gives Displacement, and flat, beam or six-DOF spring
    ''' elements with rotations add Rotation; electrostatics adds Electric. The field analyses give
    ''' one family whatever the element. Any other analysis type gives None, so that element's nodes
    ''' get no RBE2 coupling.
    ''' </summary>
    Private Function ElementDofs(model As ModelData, thisElement As ElementWrapper) As SeveralDofs
        model.IsMechanical()
        Dim Result As SeveralDofs = SeveralDofs.None
        Select Case model.AnalysisType
            Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                If thisElement.HasMechanics Then
                    Result = Result Or SeveralDofs.Displacement
                    If thisElement.IsFlat Or thisElement.IsBeam Or thisElement.IsSixDofSpringWithRotations Then Result = Result Or SeveralDofs.Rotation
                End If
                If thisElement.HasElectrostatics Then Result = Result Or SeveralDofs.Electric
            Case AnalysisTypeType.DCCurrent3D
                Result = SeveralDofs.Electric
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                Result = SeveralDofs.Temperature
            Case AnalysisTypeType.HelmholtzAcoustic3D
                Result = SeveralDofs.Pressure
        End Select
        Return Result
    End Function
    Public Function Rbe2SlaveNodeDofs(model As ModelData) As Dictionary(Of Integer, SeveralDofs)
        Dim SlaveNodeDofs = New Dictionary(Of Integer, SeveralDofs)
        ' Mask of families to couple. With CoupleSurfaceRotDofs on, Not 0 sets every bit, so all
        ' families pass; with it off, Not Rotation clears only the Rotation bit, so Displacement
        ' Or Rotation (3) masked gives Displacement (1).
        Dim appliedDofs = CType(Not If(CoupleSurfaceRotDofs, 0, SeveralDofs.Rotation), SeveralDofs)
        ' Go through all elements connected to the surface and get a list of the nodes and the relevant surface node dofs for each node.
        For Each thisFace In _SurfaceNamedSelection.FacesOrdered
            Dim thisElement = model.Element(thisFace.ElemID)
            Dim dofs = ElementDofs(model, thisElement)
            With thisElement.Face(thisFace.FaceID)
                For FaceNodeId = 1 To .NumFaceNodes
                    Dim NodeId = .NodeId(FaceNodeId)
                    ' A node shared by several faces keeps the union of their families: And binds
                    ' tighter than Or, so the masked element DOFs are Or-ed into the stored value.
                    If Not SlaveNodeDofs.ContainsKey(NodeId) Then SlaveNodeDofs(NodeId) = SeveralDofs.None
                    SlaveNodeDofs(NodeId) = SlaveNodeDofs(NodeId) Or dofs And appliedDofs
                Next
            End With
        Next
        ' Each node entry of the surface selection gets the union over all elements connected to
        ' that node, masked the same way; this assignment replaces any value the face pass left
        ' for the same node.
        For Each NodeId As Integer In _SurfaceNamedSelection.NodesOrdered
            Dim NodeDofs = SeveralDofs.None
            For Each ElemId In model.ElementsConnectedToNode(NodeId)
                Dim thisElement = model.Element(ElemId)
                NodeDofs = NodeDofs Or ElementDofs(model, thisElement)
            Next
            SlaveNodeDofs(NodeId) = NodeDofs And appliedDofs
        Next
        ' The reference node is dropped so it is never coupled to itself, and Remove does nothing
        ' when that node is not on the surface. TheNodeId must have a value here, which Valid
        ' ensures before GenerateMpcsRigid runs.
        SlaveNodeDofs.Remove(TheNodeId.Value)
        Return SlaveNodeDofs
    End Function
    Private Function GenerateMpcsRigid(model As ModelData) As IEnumerable(Of MpcLowLevel)
        ' Use generic approach to get a combined set of MPCs covering the faces and nodes 
        ' Any nodes covered by faces will probably get multiple MPCs here, but that is ok
        ' since the CCX solver can deal with multiple definitions in MPCs.
        ' For the Internal solver the MpcCombiner class will take care of combining
        ' multiple MPCs.
        Dim Result As New List(Of MpcLowLevel)
        ' Each slave node gets one group of MPCs for each DOF family in its mask, all tied to the
        ' single master node, which is the reference node.
        Dim SlaveNodeDofs As Dictionary(Of Integer, SeveralDofs) = Rbe2SlaveNodeDofs(model)
        Dim masterNodeId As Integer = TheNodeId().Value
        For Each slaveNodeId In SlaveNodeDofs.Keys
            ' Displacement uses the rigid-link equations so that a rotation of the master moves
            ' offset slaves; every other family is a plain equality.
            If (SlaveNodeDofs(slaveNodeId) And SeveralDofs.Displacement) <> 0 Then
                Result.AddRange(coupleDisplacement(slaveNodeId, masterNodeId, model))
            End If
            If (SlaveNodeDofs(slaveNodeId) And SeveralDofs.Rotation) <> 0 Then
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.RotX))
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.RotY))
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.RotZ))
            End If
            If (SlaveNodeDofs(slaveNodeId) And SeveralDofs.Electric) <> 0 Then
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.ElectricPotential))
            End If
            If (SlaveNodeDofs(slaveNodeId) And SeveralDofs.Temperature) <> 0 Then
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.Temperature))
            End If
            If (SlaveNodeDofs(slaveNodeId) And SeveralDofs.Pressure) <> 0 Then
                Result.Add(couple1Dof(slaveNodeId, masterNodeId, PointLoad.PointLoadType.Pressure))
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Builds slave equals master for one DOF: the condensed slave term has coefficient -1 and the
    ''' retained master term +1, so the terms balance exactly when the two values match.
    ''' </summary>
    Private Function couple1Dof(slaveNodeId As Integer, masterNodeId As Integer, dof As PointLoad.PointLoadType) As MpcLowLevel
        Dim Result = New MpcLowLevel(True) With {.CondensedTerm = New NodeDofValue(slaveNodeId, dof, -1.0)}
        Result.AddRetainedTerm(New NodeDofValue(masterNodeId, dof, 1.0))
        Return Result
    End Function
    ''' <summary>
    ''' Small-rotation rigid link from master to slave. With d as the slave coordinates minus the
    ''' master coordinates, the three MPCs give the slave displacement as the master displacement
    ''' plus rot x d, for example uX_s = uX_m + rotY*dZ - rotZ*dY. For d = (0, 0, 2) this gives uX_s
    ''' = uX_m + 2 rotY, uY_s = uY_m - 2 rotX and uZ_s = uZ_m.
    ''' </summary>
    Private Function coupleDisplacement(slaveNodeId As Integer, masterNodeId As Integer, model As ModelData) As IEnumerable(Of MpcLowLevel)
        ' Couple displacements of slaveNodeId and masterNodeId.
        Dim diff = model.Mesh.Coordinates(slaveNodeId).Minus(model.Mesh.Coordinates(masterNodeId))
        Dim Result = New List(Of MpcLowLevel)
        Dim MpcX = New MpcLowLevel(False) With {.CondensedTerm = New NodeDofValue(slaveNodeId, PointLoad.PointLoadType.DisplX, -1.0)}
        MpcX.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotY, diff.Z))
        MpcX.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotZ, -diff.Y))
        MpcX.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.DisplX, +1.0))
        Result.Add(MpcX)
        Dim MpcY = New MpcLowLevel(False) With {.CondensedTerm = New NodeDofValue(slaveNodeId, PointLoad.PointLoadType.DisplY, -1.0)}
        MpcY.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotZ, diff.X))
        MpcY.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotX, -diff.Z))
        MpcY.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.DisplY, +1.0))
        Result.Add(MpcY)
        Dim MpcZ = New MpcLowLevel(False) With {.CondensedTerm = New NodeDofValue(slaveNodeId, PointLoad.PointLoadType.DisplZ, -1.0)}
        MpcZ.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotX, diff.Y))
        MpcZ.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.RotY, -diff.X))
        MpcZ.AddRetainedTerm(New NodeDofValue(masterNodeId, PointLoad.PointLoadType.DisplZ, 1.0))
        Result.Add(MpcZ)
        Return Result
    End Function
    ''' <summary>
    ''' Builds RBE3 MPCs. Mechanical models fit the reference node's six DOFs to the mechanical
    ''' faces, and add one averaged electric-potential equation when electrostatic faces exist.
    ''' Other models give one averaged equation for the analysis's single field DOF. The poses list
    ''' is indexed by element id.
    ''' </summary>
    Private Function GenerateMpcsRbe3(ByVal model As ModelData, ByVal poses As List(Of ElementPose)) As IEnumerable(Of MpcLowLevel)
        Dim Result As New List(Of MpcLowLevel)
        If model.IsMechanical() Then
            ' Structural
            If CoupleSurfaceRotDofs And Not HasRBE3SurfaceRotDofs Then Throw New SolverException(DefaultNameShared & ". " & CoupleSurfaceRotDofsText & " is not allowed with " & Rbe3Name & ".")
            ' Used as a set: its keys are the nodes of mechanical flat or beam faces whose
            ' rotations are coupled, and only these nodes get rotational weights below; it stays
            ' empty when CoupleSurfaceRotDofs is off.
            Dim setFaceCornerNodes As New Dictionary(Of Integer, Integer)
            Dim mechanicalNodeWeights As Dictionary(Of Integer, Double) = Rbe3MechanicalWeights(model, poses)
            For Each thisFace In _SurfaceNamedSelection.Faces
                Dim elem = model.Element(thisFace.ElemID)
                If elem.HasMechanics AndAlso CoupleSurfaceRotDofs AndAlso (elem.IsFlat OrElse elem.IsBeam) Then
                    For Each k In (New FaceWrapper(model, thisFace)).NodeIds0
                        setFaceCornerNodes(k) = 0
                    Next
                End If
            Next
            'Turn mapping into list without changing the order
            Dim rbe3Nodes = New List(Of Integer)(mechanicalNodeWeights.Keys).ToArray
            'Redimension arrays
            Dim NodeCoordinates(rbe3Nodes.GetUpperBound(0)) As VectorDouble
            ' Column 0 is unused; columns 1 to 3 hold translational weights and 4 to 6 rotational
            ' ones, in the DisplX..RotZ order GenerateMpcsRbe3Mechanical expects. Entries left at
            ' 0 mark a DOF that takes no part in the fit.
            Dim rbe3Weights(rbe3Nodes.GetUpperBound(0), 6) As Double
            For iRbe3Node = 0 To rbe3Nodes.GetUpperBound(0)
                Dim thisNodeId As Integer = rbe3Nodes(iRbe3Node)
                NodeCoordinates(iRbe3Node) = model.Mesh.Coordinates(thisNodeId)
                Dim nodeWeight = 0.0#
                ' The lookup succeeds because rbe3Nodes comes from the same dictionary.
                ' Translations get the node's weight, and rotations get it only for nodes in
                ' setFaceCornerNodes. For example, weight 0.25 on a coupled flat-face node fills
                ' all six columns, and otherwise the row is 0.25, 0.25, 0.25, 0, 0, 0.
                If mechanicalNodeWeights.TryGetValue(thisNodeId, nodeWeight) Then
                    For i = 1 To 3
                        rbe3Weights(iRbe3Node, i) = nodeWeight
                    Next
                    If setFaceCornerNodes.ContainsKey(thisNodeId) Then
                        For i = 4 To 6
                            rbe3Weights(iRbe3Node, i) = nodeWeight
                        Next
                    End If
                End If
            Next
            ' Skipped when no face is mechanical, so the fit never runs on empty arrays with zero
            ' equations.
            If mechanicalNodeWeights.Count > 0 Then Result.AddRange(GenerateMpcsRbe3Mechanical(model.Mesh.Coordinates(TheNodeId.Value), NodeCoordinates, rbe3Weights, TheNodeId.Value, rbe3Nodes))
            'End of structural
            ' Electrostatic
            Dim elementWeights = New Dictionary(Of Integer, Double)
            ' Electric potential uses its own weights, taken only from faces of electrostatic
            ' elements, and becomes one averaged equation separate from the six mechanical ones.
            For Each thisFace In _SurfaceNamedSelection.Faces
                If model.Element(thisFace.ElemID).HasElectrostatics Then Rbe3FaceWeights(model, New FaceWrapper(model, thisFace), elementWeights, poses(thisFace.ElemID))
            Next
            If elementWeights.Count > 0 Then
                Result.Add(GenerateMpcRbe31Dof(PointLoad.PointLoadType.ElectricPotential, elementWeights, TheNodeId.Value))
            End If
            ' end of electrostatic
        Else
            'Non-structural Rbe3
            Dim nodeWeights = New Dictionary(Of Integer, Double)
            ' Every surface face contributes, and Rbe3FaceWeights throws for a face without area
            ' even when the analysis type below adds no MPC.
            For Each thisFace In _SurfaceNamedSelection.Faces
                Rbe3FaceWeights(model, New FaceWrapper(model, thisFace), nodeWeights, poses(thisFace.ElemID))
            Next
            ' One weighted-average equation on the single field DOF; analysis types not listed
            ' here produce no MPC.
            Select Case model.AnalysisType
                Case AnalysisTypeType.DCCurrent3D
                    Result.Add(GenerateMpcRbe31Dof(PointLoad.PointLoadType.ElectricPotential, nodeWeights, TheNodeId.Value))
                Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                    Result.Add(GenerateMpcRbe31Dof(PointLoad.PointLoadType.Temperature, nodeWeights, TheNodeId.Value))
                Case AnalysisTypeType.HelmholtzAcoustic3D
                    Result.Add(GenerateMpcRbe31Dof(PointLoad.PointLoadType.Pressure, nodeWeights, TheNodeId.Value))
            End Select
            'End of non-structural Rbe3
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Per-node weights from faces of mechanical elements only; the keys of this dictionary become
    ''' the independent nodes of the mechanical RBE3 fit.
    ''' </summary>
    Public Function Rbe3MechanicalWeights(ByVal model As ModelData, poses As List(Of ElementPose)) As Dictionary(Of Integer, Double)
        Dim Result = New Dictionary(Of Integer, Double)
        For Each thisFace In _SurfaceNamedSelection.Faces
            If model.Element(thisFace.ElemID).HasMechanics Then Rbe3FaceWeights(model, New FaceWrapper(model, thisFace), Result, poses(thisFace.ElemID))
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Adds one face's per-node weights into weights, so a node shared by several faces accumulates
    ''' the sum of its shares. The face integral of the constant 1 is taken in consistent-mass mode,
    ''' and entry (facenode, 1) becomes that node's share. A node gets an entry even when its share
    ''' is 0.
    ''' </summary>
    Public Sub Rbe3FaceWeights(model As ModelData, ByVal thisFace As FaceWrapper, ByVal weights As Dictionary(Of Integer, Double), pose As ElementPose)
        If thisFace.ShouldHaveArea(model.AnalysisType) Then
            Dim integral As LittleMatrix = ElementMatrices.FaceIntegral(thisFace, ElementMatrices.IntegralMode.ConsistentMass, Nothing, False, Nothing, Function(position As VectorDouble) 1, Nothing, Nothing, model.AnalysisType, True, False, pose)
            Dim surfaceArea = 0.0#
            For facenode = 1 To thisFace.NumFaceNodes
                Dim nodeid = thisFace.NodeId(facenode)
                If Not weights.ContainsKey(nodeid) Then weights(nodeid) = 0.0#
                Dim Area = integral(facenode, 1)
                weights(nodeid) += Area
                ' surfaceArea only records that some share was nonzero, so the zero-area exception
                ' fires only when every share of the face is zero.
                If Area <> 0.0# Then surfaceArea = Area
            Next
            If surfaceArea = 0.0 Then
                Throw New SolverException(Capitalize(DefaultName) & ". Zero surface area for face of element " & thisFace.Element.ElemId & ".")
            End If
        Else
            ' Faces that have no area under the analysis type are rejected here; ErrorCheck
            ' reports the same condition in the tree for RBE3.
            Throw New SolverException(Capitalize(DefaultName) & " has invalid element " & thisFace.Element.ElemId & ".")
        End If
    End Sub
    ''' <summary>
    ''' Weighted least-squares RBE3: the reference node's six DOFs are set to the rigid-body motion
    ''' that best fits the independent node DOFs, u_ref = (A^T W A)^-1 A^T W u. Here A maps
    ''' reference motion to each independent DOF and W holds the weights. Only DOFs with nonzero
    ''' weight become rows, and each of the six returned MPCs condenses one reference DOF onto the
    ''' weighted independent DOFs.
    ''' </summary>
    Private Shared Function GenerateMpcsRbe3Mechanical(referenceNodeCoordinates As VectorDouble, independentNodeCoordinates() As VectorDouble,
                                                       weights(,) As Double, referenceNodeId As Integer, independentNodeIds() As Integer) As IEnumerable(Of MpcLowLevel)
        ' Index 0 is a placeholder so that DOF numbers 1 to 6 map straight to DisplX..RotZ.
        Dim NodeDofsLookup() As PointLoad.PointLoadType = {PointLoad.PointLoadType.Invalid, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY,
                    PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
        ' Upper bound, not count: nodes run from 0 to NumNodes.
        Dim NumNodes As Integer = independentNodeCoordinates.GetUpperBound(0)
        ' Compute relative coords
        Dim rc(NumNodes) As VectorDouble
        For n = 0 To NumNodes
            rc(n) = independentNodeCoordinates(n).Minus(referenceNodeCoordinates)
        Next
        'Count the number of equations that will be constructed
        Dim numEquations = 0
        ' Numbers every (node, DOF) pair with nonzero weight from 1 upwards, node by node, and
        ' stores -1 otherwise; numEquations ends as the number of such pairs. Four nodes with
        ' translational weights only give rows 1 to 12, with columns 4 to 6 set to -1.
        Dim indexEquation = New Integer(NumNodes, 6) {}
        Dim iEquation = 1
        For n = 0 To NumNodes
            For i = 1 To 6
                If weights(n, i) <> 0.0 Then
                    indexEquation(n, i) = iEquation
                    numEquations = iEquation
                    iEquation += 1
                Else
                    indexEquation(n, i) = -1
                End If
            Next
        Next
        ' Make matrix Ai1 of constraint equations
        Dim Ai1 = New LittleMatrix(numEquations, 6)
        ' Each row expresses one independent DOF through the reference's six DOFs, using the same
        ' small-rotation rigid link as coupleDisplacement with rc as the lever arm; rotational
        ' rows are plain equalities.
        For n = 0 To NumNodes
            ' u=x1-x0
            Dim i = indexEquation(n, 1)
            If i >= 0 Then
                Ai1(i, 1) = 1.0
                Ai1(i, 5) = rc(n).Z ' Rot y
                Ai1(i, 6) = -rc(n).Y ' Rot z
            End If
            ' v=y1-y0
            i = indexEquation(n, 2)
            If i >= 0 Then
                Ai1(i, 2) = 1.0
                Ai1(i, 6) = rc(n).X ' Rot z
                Ai1(i, 4) = -rc(n).Z ' Rot x
            End If
            ' w=z1-z0
            i = indexEquation(n, 3)
            If i >= 0 Then
                Ai1(i, 3) = 1.0
                Ai1(i, 4) = rc(n).Y ' Rot x
                Ai1(i, 5) = -rc(n).X ' Rot y
            End If
            ' a1=a0
            i = indexEquation(n, 4)
            If i >= 0 Then
                Ai1(i, 4) = 1.0
            End If
            ' b1=b0
            i = indexEquation(n, 5)
            If i >= 0 Then
                Ai1(i, 5) = 1.0
            End If
            ' c1=c0
            i = indexEquation(n, 6)
            If i >= 0 Then
                Ai1(i, 6) = 1.0
            End If
        Next
        ' Find average of rc.Magnitude, including the node at the origin
        Dim average = 0.0
        ' The mean distance of the nodes from the reference node serves as the length scale for
        ' the rotational weights.
        For n = 0 To NumNodes
            average += rc(n).Magnitude
        Next
        average /= NumNodes + 1
        ' Find smallest weight vector item
        Dim minCol As Double = Double.MaxValue
        ' minCol becomes the smallest magnitude among weights that became rows. The length scale
        ' is then reset to 1 when its square is at most 1e-8 times minCol, for example when every
        ' node coincides with the reference node and the mean distance is 0.
        For n = 0 To NumNodes
            For i = 1 To 6
                If indexEquation(n, i) >= 0 Then
                    Dim Ai = weights(n, i)
                    minCol = Math.Min(minCol, Math.Abs(Ai))
                End If
            Next
        Next
        ' Adjust average so that it is on similar scale to the smallest value if average is very small
        If average ^ 2 <= minCol * 0.00000001 Then average = 1
        ' Rescale the results obtained above to the scale of the average
        ' Get weight vector in the Wi column vector
        Dim Wi(numEquations) As Double
        ' Wi holds each row's weight, with index 0 unused. Rotational rows are multiplied by the
        ' squared length scale so that rotations weigh on the same scale as translations; a mean
        ' distance of 10 makes a rotational weight of 0.5 count as 50.
        For n = 0 To NumNodes
            For i = 1 To 6
                Dim j = indexEquation(n, i)
                If j >= 0 Then
                    Wi(j) = weights(n, i)
                    ' wi/wj terms
                    If i >= 4 Then Wi(j) *= average ^ 2
                End If
            Next
        Next
        ' Make Aw matrix
        Dim Aw As New LittleMatrix(6, numEquations)
        ' Aw is A^T W: column j is row j of Ai1 scaled by that row's weight.
        For n = 0 To NumNodes
            For i = 1 To 6
                Dim j = indexEquation(n, i)
                If j >= 0 Then
                    For nn As Integer = 1 To 6
                        Aw(nn, j) = Ai1(j, nn) * Wi(j)
                    Next
                End If
            Next
        Next
        'Get inverse of Aw.Ai
        Dim AwAi1 As LittleMatrix = Aw.Times(Ai1).Inverse(True, False)
        ' A Nothing result from Inverse is reported as a solver error. A^T W A is singular when
        ' the weighted DOFs cannot fix all six reference DOFs; nodes on one line with only
        ' translational weights, for example, leave the rotation about that line free.
        If AwAi1 Is Nothing Then Throw New SolverException(DefaultNameShared & ". Cannot invert matrix. Surface nodes may be collinear.")
        ' Construct MPC results
        Dim Result() As MpcLowLevel = New MpcLowLevel(5) {}
        ' Six MPCs, one per reference DOF in DisplX..RotZ order, each with that reference DOF as
        ' the condensed term and coefficient -1.
        For i = 0 To 5
            Result(i) = New MpcLowLevel(False)
            Result(i).CondensedTerm = New NodeDofValue(referenceNodeId, NodeDofsLookup(i + 1), -1.0)
        Next
        ' For each node, Aii collects its weighted rows (W A restricted to that node), and Aii
        ' times (A^T W A)^-1 gives the node's coefficients. Because that inverse is symmetric,
        ' column j+1 of the product holds the coefficients of the node's DOFs in the equation for
        ' reference DOF j+1.
        For n = 0 To NumNodes
            Dim ni = independentNodeIds(n)
            ' Produce a matrix just for the non-zero weight vector items
            ' Get number of rows
            Dim numRows As Integer = 0
            For i = 1 To 6
                If indexEquation(n, i) >= 0 Then numRows += 1
            Next
            ' Make matrix
            Dim Aii = New LittleMatrix(numRows, 6)
            Dim iAii As Integer = 1
            For i = 1 To 6
                Dim j = indexEquation(n, i)
                If j >= 0 Then
                    For nn = 1 To 6
                        Aii(iAii, nn) = Ai1(j, nn) * Wi(j)
                    Next
                    iAii += 1
                End If
            Next
            ' Multiply out matrices
            Dim AwwAwAi = Aii.Times(AwAi1)
            ' Move constraints to coefficient matrices
            For j = 0 To 5
                ' i2 walks the rows of Aii in the order they were filled, so it must skip exactly
                ' the DOFs whose index is -1, as the filling loop did.
                Dim i2 As Integer = 1
                For i = 1 To 6
                    If indexEquation(n, i) >= 0 Then
                        Result(j).AddRetainedTerm(New NodeDofValue(ni, NodeDofsLookup(i), AwwAwAi(i2, j + 1)))
                        i2 += 1
                    End If
                Next
            Next
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Sets the reference value to the weighted average of the node values, each node's coefficient
    ''' being its weight over the total; weights 1, 1 and 2 give coefficients 0.25, 0.25 and 0.5.
    ''' </summary>
    Private Function GenerateMpcRbe31Dof(dof As PointLoad.PointLoadType, wPerNode As Dictionary(Of Integer, Double), referenceNodeId As Integer) As MpcLowLevel
        Dim wTotal As Double = 0
        For Each weight As Double In wPerNode.Values
            wTotal += weight
        Next
        Dim Result = New MpcLowLevel(False) With {.CondensedTerm = New NodeDofValue(referenceNodeId, dof, -1.0)}
        For Each nodeId In wPerNode.Keys
            Result.AddRetainedTerm(New NodeDofValue(nodeId, dof, wPerNode(nodeId) / wTotal))
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Shows the coupling dialog with the current kind and selections preselected, and writes the
    ''' choices back only when the dialog returns OK; the return value tells whether OK was chosen.
    ''' </summary>
    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer,
                                     ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim EditResult As Boolean
        Dim AllowMoreOptions As Boolean = UIState.CouplingOptions
        Dim frm As New FrmNodeSurfaceCoupling()
        frm.Text = DefaultName
        ' Fix defaults for surface
        Dim canBePoint As Boolean = False
        Dim surfaceDefault As Boolean = False
        If namedSelections.CurrentType = SelectionType.Faces Then
            surfaceDefault = True
        ElseIf namedSelections.CurrentType = SelectionType.Nodes Then
            If namedSelections.Current.Count > 1 Then
                surfaceDefault = True
            Else
                canBePoint = True
            End If
        End If
        namedSelections.PopulateComboBox(frm.cboNsSurface, _SurfaceNamedSelection, SelectionType.Nodes Or SelectionType.Faces, DefaultName, surfaceDefault, False)
        namedSelections.PopulateComboBox(frm.cboNsNode, _NodeNamedSelection, SelectionType.Nodes, DefaultName, canBePoint, False)
        frm.OptRigidBody.Text = Rbe2Name
        frm.OptRbe3.Text = Rbe3Name & " (internal solver, OpenRadioss, Mystran, code_aster)"
        ' Kinematic and Distributing stay hidden unless the extra coupling options are on, but an
        ' existing coupling of either kind keeps its option visible so the dialog can show it
        ' checked.
        frm.OptKinematic.Visible = AllowMoreOptions
        frm.OptDistributing.Visible = AllowMoreOptions
        Select Case SubType
            Case CouplingType.RBE2
                frm.OptRigidBody.Checked = True
            Case CouplingType.RBE3
                frm.OptRbe3.Checked = True
            Case CouplingType.Kinematic
                frm.OptKinematic.Checked = True
                frm.OptKinematic.Visible = True
            Case CouplingType.Distributing
                frm.OptDistributing.Checked = True
                frm.OptDistributing.Visible = True
        End Select
        frm.ChkSurfaceRotDofs.Text = CoupleSurfaceRotDofsText & " (internal solver, OpenRadioss, Mystran, code_aster)"
        frm.ChkSurfaceRotDofs.Checked = CoupleSurfaceRotDofs
        frm.UpdateDetails()
        ' ViewChanges.Manager is raised here and cleared again at the end of ManagerTreeNode.
        If UIState.ShowForm(frm, True, Nothing) = DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelections(_SurfaceNamedSelection, _NodeNamedSelection, namedSelections, frm.cboNsSurface, frm.cboNsNode)
            ' The options are tested in this order and the first checked one wins; if none is
            ' checked, the previous kind stays.
            If frm.OptRigidBody.Checked Then
                SubType = CouplingType.RBE2
            ElseIf frm.OptRbe3.Checked Then
                SubType = CouplingType.RBE3
            ElseIf frm.OptDistributing.Checked Then
                SubType = CouplingType.Distributing
            ElseIf frm.OptKinematic.Checked Then
                SubType = CouplingType.Kinematic
            End If
            CoupleSurfaceRotDofs = frm.ChkSurfaceRotDofs.Checked
            EditResult = True
        Else
            EditResult = False
        End If
        Return EditResult
    End Function
    ''' <summary>
    ''' Gives a fresh instance built with Nothing configurations, carrying copies of both selections
    ''' made through CopyOfMe plus the kind and the rotation flag.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim Result As New spNodeSurfaceCoupling(Nothing)
        If _SurfaceNamedSelection IsNot Nothing Then Result._SurfaceNamedSelection = _SurfaceNamedSelection.CopyOfMe
        If _NodeNamedSelection IsNot Nothing Then Result._NodeNamedSelection = _NodeNamedSelection.CopyOfMe
        Result.SubType = SubType
        Result.CoupleSurfaceRotDofs = CoupleSurfaceRotDofs
        Return Result
    End Function
    ''' <summary>
    ''' Writes the attribute names the XML constructor reads; a missing selection is written through
    ''' NsNameSurface or NsNameNode, which handle Nothing.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selectionsurface", "", NsNameSurface)
        Writer.WriteAttributeString("selectionnode", "", NsNameNode)
        Dim strSubType As String
        Select Case SubType
            Case CouplingType.Distributing
                strSubType = CType(NameDistributing, String)
            Case CouplingType.Kinematic : strSubType = CType(NameKinematic, String)
            Case CouplingType.RBE2 : strSubType = CType(NameRigidBody, String)
            Case CouplingType.RBE3 : strSubType = CType(NameRbe3, String)
        End Select
        Writer.WriteAttributeString("type", "", strSubType)
        Writer.WriteAttributeString("surfacerot", "", BoolToWord(CoupleSurfaceRotDofs))
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub
    Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection,
                                              ByVal model As ModelData) As TreeNode
        ' Builds the tree entry with child nodes for the two selections and, unless the coupling
        ' is suppressed, attaches the selection checks and ErrorCheck's findings.
        Dim Result As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 73, "")
        SelectionPropertyHelper.ShowSuppressState(Result, SuppressedSomehow(container))

        If _SurfaceNamedSelection IsNot Nothing Then Result.Nodes.Add(_SurfaceNamedSelection.ManagerTreeNode(model, namedSelections, "Surface"))
        If _NodeNamedSelection IsNot Nothing Then Result.Nodes.Add(_NodeNamedSelection.ManagerTreeNode(model, namedSelections, "Reference node"))
        If Not SuppressedSomehow(container) Then
            Dim permittedTypes As SelectionType
            ' Node-type surfaces are permitted only for RBE2, matching the rule in Valid.
            If SubType = CouplingType.RBE2 Then
                permittedTypes = SelectionType.Faces Or SelectionType.Nodes
            Else
                permittedTypes = SelectionType.Faces
            End If
            SelectionPropertyHelper.ErrorCheck(model, Result, permittedTypes, _SurfaceNamedSelection, True, Nothing)
            ' The reference-node check receives whether the analysis type and solver support
            ' coupling at all, where the surface check receives True.
            SelectionPropertyHelper.ErrorCheck(model, Result, SelectionType.Nodes, _NodeNamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ErrorCheck(model, Result)
        End If
        If ManagerNodeExpanded Then Result.Expand()
        ViewChanges.Manager = False
        Return Result
    End Function

    ''' <summary>
    ''' Adds fatal errors and warnings to the tree node; the checks are independent, so several can
    ''' be reported together.
    ''' </summary>
    Private Sub ErrorCheck(ByVal model As ModelData, ByVal result As ManagerCustomTreeNode)
        ' TheNodeId needs exactly one node, so a node selection with more than one node is fatal.
        If _NodeNamedSelection IsNot Nothing AndAlso _NodeNamedSelection.MatchesType(SelectionType.Nodes) Then
            Dim NumNodes As Integer = _NodeNamedSelection.Count
            If NumNodes > 1 Then result.ReportError("Number of nodes is " & NumNodes & ". It must be 1.", ErrorSeverity.Fatal)
        End If

        If model.IsComplexAcoustic Then
            result.ReportError(Capitalize(DefaultName) & " can not be used with " & spImpedance.DefaultNameShared & ".", ErrorSeverity.Fatal)
        End If

        ' RBE3 weights come from face integrals, so one face without area is enough for a single
        ' fatal error, and the loop stops there.
        If SubType = CouplingType.RBE3 And _SurfaceNamedSelection IsNot Nothing Then
            For Each ActiveElementFace In _SurfaceNamedSelection.Faces
                If Not model.Element(ActiveElementFace.ElemID).Face(ActiveElementFace.FaceID).ShouldHaveArea(model.AnalysisType) Then
                    result.ReportError(Capitalize(SubTypeName) & " is applied to faces which have no surface area.", ErrorSeverity.Fatal)
                    Exit For
                End If
            Next
        End If

        ' The same rotation flag that RBE2 uses to widen the coupling mask is not accepted by CCX
        ' in mechanical models.
        If model.Solver = SolverType.CCX AndAlso model.IsMechanical() AndAlso SubType = CouplingType.RBE2 AndAlso CoupleSurfaceRotDofs Then
            result.ReportError(CoupleSurfaceRotDofsText & " is turned on. It must be off for the CCX solver.", ErrorSeverity.Fatal)
        End If

        If model.Solver = SolverType.CCX AndAlso SubType = CouplingType.RBE3 Then
            result.ReportError(Rbe3Name & " can not be used with the CCX solver.", ErrorSeverity.Fatal)
        End If

        If model.Solver = SolverType.CodeAster AndAlso SubType <> CouplingType.RBE2 AndAlso SubType <> CouplingType.RBE3 Then
            result.ReportError("Only " & Rbe2Name & " and " & Rbe3Name & " can be used with the code_aster solver.", ErrorSeverity.Fatal)
        End If

        If model.Solver = SolverType.CodeAster AndAlso model.AnalysisType = AnalysisTypeType.Nonlinear3D Then
            result.ReportError("Not for large rotations with the code_aster solver. The surface is coupled to the reference node by equations that are only accurate for small rotations of the reference node.", ErrorSeverity.Warning)
        End If

        ' Same condition as the exception in GenerateMpcsRbe3, reported here before any solve.
        If model.IsMechanical() AndAlso SubType = CouplingType.RBE3 AndAlso CoupleSurfaceRotDofs AndAlso Not HasRBE3SurfaceRotDofs Then
            result.ReportError(CoupleSurfaceRotDofsText & " is turned on. It must be off for " & Rbe3Name & ".", ErrorSeverity.Fatal)
        End If

        ' Offset elements on the surface need surface rotations coupled with the internal solver;
        ' the test reads the poses from the display cache.
        If model.Solver = SolverType.Internal AndAlso Not CoupleSurfaceRotDofs AndAlso spElementOffset.SelectionHasOffsets(model, _SurfaceNamedSelection, model.DisplayCache.Poses) Then
            result.ReportError("Offset elements require """ & Rbe2Name & """ and """ & CoupleSurfaceRotDofsText & """ with the internal solver.", ErrorSeverity.Fatal)
        End If

        ' Checks beam faces for DOFs released by a flexible joint: face 1 covers both beam ends,
        ' face 2 the first end and face 3 the second. Released translations are fatal, released
        ' rotations only a warning, and the loop stops at the first face reported.
        If _SurfaceNamedSelection IsNot Nothing Then
            For Each thisFace In _SurfaceNamedSelection.Faces
                Dim ep As ElementPose = model.DisplayCache.Pose(thisFace.ElemID)
                If ep.DofRelease(ElementPose.BeamLocalDofs.None) Then Continue For ' If nothing is released, then stop looking.
                Dim RotDofsReleased = False
                Dim TransDofsReleased = False
                ' See if any translational or rotational DOFs are released at the face.
                ' Don't worry about DOFs that are rigid since there will be no joint there.
                If thisFace.FaceID = 1 Or thisFace.FaceID = 2 Then
                    If ep.DofRelease(ElementPose.BeamLocalDofs.Node1TU) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node1TV) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node1TW) Then
                        TransDofsReleased = True
                    End If
                    If ep.DofRelease(ElementPose.BeamLocalDofs.Node1RU) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node1RV) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node1RW) Then
                        RotDofsReleased = True
                    End If
                End If
                If thisFace.FaceID = 1 Or thisFace.FaceID = 3 Then
                    If ep.DofRelease(ElementPose.BeamLocalDofs.Node2TU) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node2TV) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node2TW) Then
                        TransDofsReleased = True
                    End If
                    If ep.DofRelease(ElementPose.BeamLocalDofs.Node2RU) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node2RV) Or
                            ep.DofRelease(ElementPose.BeamLocalDofs.Node2RW) Then
                        RotDofsReleased = True
                    End If
                End If
                If TransDofsReleased Then ' Generally an error but a warning if RotDofsReleased
                    result.ReportError(Capitalize(DefaultNameShared) & " is applied to a beam face that also has " &
                            spFlexibleJoint.DefaultNameShared & " with released translational DOFs.", ErrorSeverity.Fatal)
                    Exit For
                ElseIf RotDofsReleased Then
                    result.ReportError(Capitalize(DefaultNameShared) & " is applied to a beam face that also has " &
                            spFlexibleJoint.DefaultNameShared & " with released rotational DOFs.", ErrorSeverity.Warning)
                    Exit For
                End If
            Next
        End If

        'Warn users against using beams/shells with CCX - it generally doesn't work.
        If model.Solver = SolverType.CCX AndAlso _NodeNamedSelection IsNot Nothing Then
            ' Exit For leaves only the element loop, so the warning is added at most once for each
            ' reference node.
            For Each NodeId In _NodeNamedSelection.NodesOrdered
                For Each ElemId In model.ElementsConnectedToNode(NodeId)
                    If model.Element(ElemId).IsBeam Or model.Element(ElemId).IsShell Then
                        result.ReportError("Reference node is shared by a beam or shell element. This can cause problems with the CCX solver.", ErrorSeverity.Warning)
                        Exit For
                    End If
                Next
            Next
        End If

        ' Repeats the *DISTRIBUTING notice from the XML constructor for couplings still of that
        ' kind.
        If Not UIState.CouplingOptions AndAlso SubType = CouplingType.Distributing Then
            result.ReportError(Distributing219Warning, ErrorSeverity.Warning)
        End If

        SelectionPropertyHelper.PyramidFaceErrorCheck(result, model, _SurfaceNamedSelection, DefaultName)
    End Sub
    ''' <summary>
    ''' Exposes the field as it stands, which may be Nothing after a deletion.
    ''' </summary>
    Public ReadOnly Property SurfaceNamedSelection As INamedSelection
        Get
            Return _SurfaceNamedSelection
        End Get
    End Property
    Public ReadOnly Property NodeNamedSelection As INamedSelection
        Get
            Return _NodeNamedSelection
        End Get
    End Property
    ''' <summary>
    ''' Returns the reference node only when the node selection is of node type with exactly one
    ''' node, and Nothing otherwise; the MPC generators and the drawing rely on it having a value
    ''' once Valid has passed.
    ''' </summary>
    Public Function TheNodeId() As Integer?
        If _NodeNamedSelection IsNot Nothing AndAlso _NodeNamedSelection.MatchesType(SelectionType.Nodes) AndAlso _NodeNamedSelection.Count = 1 Then
            Return GetFirst(_NodeNamedSelection.NodesOrdered)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Gives an empty name when no selection is set, so WriteLimlFile can always write the
    ''' attribute.
    ''' </summary>
    Public ReadOnly Property NsNameSurface As String
        Get
            If _SurfaceNamedSelection Is Nothing Then
                Return ""
            Else
                Return _SurfaceNamedSelection.Name
            End If
        End Get
    End Property
    Public ReadOnly Property NsNameNode As String
        Get
            If _NodeNamedSelection Is Nothing Then
                Return ""
            Else
                Return _NodeNamedSelection.Name
            End If
        End Get
    End Property
    ''' <summary>
    ''' Compares by reference, so only the exact deleted object is cleared.
    ''' </summary>
    Public Overrides Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        If _SurfaceNamedSelection Is deletedNamedSelection Then _SurfaceNamedSelection = Nothing
        If _NodeNamedSelection Is deletedNamedSelection Then _NodeNamedSelection = Nothing
    End Sub

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "node-surface coupling"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "nodesurfacecoupling"
        End Get
    End Property
    ''' <summary>
    ''' Names used in error messages; a value outside the four kinds throws an internal error code.
    ''' </summary>
    Public ReadOnly Property SubTypeName As String
        Get
            Select Case SubType
                Case CouplingType.RBE2 : Return "rigid (RBE2)"
                Case CouplingType.RBE3 : Return "distributing (RBE3)"
                Case CouplingType.Kinematic : Return "*KINEMATIC"
                Case CouplingType.Distributing : Return "*DISTRIBUTING"
                Case Else
                    Throw New System.Exception("E083613")
            End Select
        End Get
    End Property
    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces
    End Function
    ''' <summary>
    ''' Helmholtz with CCX is not listed here and is allowed separately by Valid. Radioss supports
    ''' only NonlinearDynResp3D, code_aster only Nonlinear3D, and any unlisted solver gets False.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Whether the node to surface coupling makes sense for the given modeltype and solver.
        Select Case solver
            Case SolverType.Internal : Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D _
                    Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Buckling3D _
                    Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D _
                    Or analysisType = AnalysisTypeType.DCCurrent3D
            Case SolverType.CCX : Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D _
                    Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D _
                    Or analysisType = AnalysisTypeType.Buckling3D
            Case SolverType.Radioss : Return analysisType = AnalysisTypeType.NonlinearDynResp3D
            Case SolverType.Mystran : Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.Eigen3D
            Case SolverType.CodeAster
                Return analysisType = AnalysisTypeType.Nonlinear3D
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Only selections marked IsDirect are deleted along with the coupling; the fields keep their
    ''' references.
    ''' </summary>
    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _SurfaceNamedSelection IsNot Nothing Then If _SurfaceNamedSelection.IsDirect Then namedSelections.Delete(_SurfaceNamedSelection)
        If _NodeNamedSelection IsNot Nothing Then If _NodeNamedSelection.IsDirect Then namedSelections.Delete(_NodeNamedSelection)
    End Sub
    ''' <summary>
    ''' Selections flagged by ToBeDeleted after a mesh change are deleted and cleared, so later
    ''' Valid calls return False instead of using them.
    ''' </summary>
    Public Overrides Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection)
        If _SurfaceNamedSelection IsNot Nothing AndAlso _SurfaceNamedSelection.ToBeDeleted() Then namedSelections.Delete(_SurfaceNamedSelection) : _SurfaceNamedSelection = Nothing
        If _NodeNamedSelection IsNot Nothing AndAlso _NodeNamedSelection.ToBeDeleted() Then namedSelections.Delete(_NodeNamedSelection) : _NodeNamedSelection = Nothing
    End Sub
    ''' <summary>
    ''' Nothing to convert: the coupling stores only selections, a kind and a flag, none with units.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, convertValues As Boolean)
    End Sub
    ''' <summary>
    ''' Draws one line from each surface node to the reference node, two vertices per line in a line
    ''' list; an invalid setup gives a buffer with no vertices.
    ''' </summary>
    Public Overrides Function RotatableVertexBuffer(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As Device, ByVal time As Double, ByVal isActive As Boolean) As IList(Of VertexBufferWrapper)
        Dim VertexList As New List(Of SlimDXCommon.VertexPositionColor2)
        If Valid(model) Then
            Dim refPos As Vector3 = model.NodeCoordinatesDisplay(TheNodeId).ToVector3
            Dim vp As New SlimDXCommon.VertexPositionColor2
            vp.Color = Drawing.Color.SkyBlue.ToArgb()
            ' vp is reused: only Position changes between the two vertices of each line, and the
            ' colour set once applies to all of them.
            For Each nid In model.NamedSelections.NodesInSelection(model, True, _SurfaceNamedSelection)
                vp.Position = model.NodeCoordinatesDisplay(nid).ToVector3
                VertexList.Add(vp)
                vp.Position = refPos
                VertexList.Add(vp)
            Next
        End If
        Return {New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, VertexList.ToArray, False)}
    End Function
    'This procedure added to make sure all members of a class are implemented.
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub
    ''' <summary>
    ''' Lists the selections this coupling refers to, skipping unset ones.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Dim Result As New List(Of INamedSelection)
        If _SurfaceNamedSelection IsNot Nothing Then Result.Add(_SurfaceNamedSelection)
        If _NodeNamedSelection IsNot Nothing Then Result.Add(_NodeNamedSelection)
        Return Result
    End Function
    Protected Overrides Sub InstantiateValues()
    End Sub
    ''' <summary>
    ''' The coupling has no load components, so an empty collection is returned.
    ''' </summary>
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName()
    End Function
    ''' <summary>
    ''' RBE2 is the first member and so the default value of this type; XML stores the name tokens,
    ''' not these numbers.
    ''' </summary>
    Public Enum CouplingType
        RBE2
        Kinematic
        Distributing
        RBE3
    End Enum
End Class
