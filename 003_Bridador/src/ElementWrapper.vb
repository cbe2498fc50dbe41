''' <summary>
''' Wraps one mesh element and answers geometry, topology, material and integration questions for
''' it. Local node numbers are 1-based throughout, and node coordinate arrays are indexed by local
''' node with slot 0 unused. A wrapper built from a model knows the analysis, the components and the
''' display state; one built from a bare mesh (with or without components) answers only what the
''' mesh and the components can tell. Parent coordinates: lines, triangles and quads use [0,1],
''' tets the unit simplex, pyramids a [-1,1] base with the apex at t = 1, wedges r, s in [0,1] and
''' t in [-1,1], bricks [-1,1]^3 (the shape-function tables are in ElementWrapper.2.vb).
''' </summary>
Partial Friend Class ElementWrapper
    Implements IElementForSolver

    Private ReadOnly actualElement As ElementImplementation
    Private ReadOnly model As ModelData
    Private ReadOnly mesh As MeshClass
    Private ReadOnly components As ComponentCollection
    Private ReadOnly _ElemId As Integer

    ''' <summary>
    ''' Stands for a component without a material, so MaterialNeverNone always has types to read
    ''' (all of them "No...Type").
    ''' </summary>
    Private Shared _NoMaterial As MaterialProperties

    ''' <summary>
    ''' Per-element properties whose validity depends on the analysis type and the shape.
    ''' </summary>
    Public Enum ElemPropID
        Truss = 0
        ShellOffset = 1
    End Enum

    Public Sub New(ByVal ownerModel As ModelData, ByVal elementImplementation As ElementImplementation, ByVal elemId As Integer)
        model = ownerModel
        mesh = ownerModel.Mesh
        components = ownerModel.Components
        actualElement = elementImplementation
        _ElemId = elemId
    End Sub

    ''' <summary>
    ''' For meshes that belong to no model, such as face meshes. components may be Nothing, and
    ''' then the element has no material.
    ''' </summary>
    Public Sub New(ByVal mesh As MeshClass, ByVal elemId As Integer, ByVal components As ComponentCollection)
        Me.mesh = mesh
        Me.components = components
        actualElement = mesh.Element(elemId)
        _ElemId = elemId
    End Sub

#Region "General element properties"
    Public ReadOnly Property ElemId As Integer
        Get
            Return _ElemId
        End Get
    End Property

    ''' <summary>Global node id of a local node.</summary>
    Default Public ReadOnly Property Node(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    Public ReadOnly Property Link(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    Public ReadOnly Property Links(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    ''' <summary>
    ''' A copy of the links, 1-based: entry i is the global node of local node i, entry 0 is
    ''' unused.
    ''' </summary>
    Public ReadOnly Property Links() As Integer() Implements IElementForSolver.Links
        Get
            Return actualElement.LinksCopy
        End Get
    End Property

    Public ReadOnly Property Nodes(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    Public ReadOnly Property NodeID(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    Public ReadOnly Property I(ByVal localNode As Integer) As Integer
        Get
            Return actualElement.Link(localNode)
        End Get
    End Property

    ''' <summary>The local node that uses the global node, or 0 when the element does not use it.</summary>
    Public Function LocalNodeFromGlobal(ByVal nodeId As Integer) As Integer
        For localNode As Integer = 1 To EType
            If actualElement.Link(localNode) = nodeId Then Return localNode
        Next
        Return 0
    End Function

    Public ReadOnly Property Shape() As ShapeType
        Get
            Return actualElement.Shape
        End Get
    End Property

    ''' <summary>
    ''' Shape from its file name, ignoring case and surrounding spaces. A name that is not
    ''' recognised gives LINE2.
    ''' </summary>
    Public Shared Function ShapeByName(ByVal name As String) As ShapeType
        Select Case name.ToLower.Trim
            Case "line2" : Return ShapeType.LINE2
            Case "line3" : Return ShapeType.LINE3
            Case "tri3" : Return ShapeType.TRI3
            Case "tri6" : Return ShapeType.TRI6
            Case "quad4" : Return ShapeType.QUAD4
            Case "quad8" : Return ShapeType.QUAD8
            Case "tet4" : Return ShapeType.TET4
            Case "tet10" : Return ShapeType.TET10
            Case "pyr5" : Return ShapeType.PYR5
            Case "pyr13" : Return ShapeType.PYR13
            Case "wedge6" : Return ShapeType.WEDGE6
            Case "wedge15" : Return ShapeType.WEDGE15
            Case "hex8" : Return ShapeType.HEX8
            Case "hex20" : Return ShapeType.HEX20
        End Select
        Return ShapeType.LINE2
    End Function

    ''' <summary>The file name of a shape, as ShapeByName reads it; an unnamed shape throws.</summary>
    Public Shared Function ShapeName(ByVal shape As ShapeType) As String
        Select Case shape
            Case ShapeType.LINE2 : Return "line2"
            Case ShapeType.LINE3 : Return "line3"
            Case ShapeType.TRI3 : Return "tri3"
            Case ShapeType.TRI6 : Return "tri6"
            Case ShapeType.QUAD4 : Return "quad4"
            Case ShapeType.QUAD8 : Return "quad8"
            Case ShapeType.TET4 : Return "tet4"
            Case ShapeType.TET10 : Return "tet10"
            Case ShapeType.PYR5 : Return "pyr5"
            Case ShapeType.PYR13 : Return "pyr13"
            Case ShapeType.WEDGE6 : Return "wedge6"
            Case ShapeType.WEDGE15 : Return "wedge15"
            Case ShapeType.HEX8 : Return "hex8"
            Case ShapeType.HEX20 : Return "hex20"
        End Select
        Throw New Exception("E890802")
    End Function

    ''' <summary>The number of nodes of the shape.</summary>
    Public ReadOnly Property EType() As Integer Implements IElementForSolver.Etype
        Get
            Return actualElement.EType
        End Get
    End Property

    Public Property ComponentId() As Integer
        Get
            Return actualElement.ComponentId
        End Get
        Set(ByVal value As Integer)
            If model IsNot Nothing Then model.ViewChanges.MeshInterior = True
            actualElement.ComponentId = value
        End Set
    End Property

    Public Property Clipped As Boolean
        Get
            Return actualElement.Clipped
        End Get
        Set(ByVal value As Boolean)
            actualElement.Clipped = value
        End Set
    End Property

    Public Property Truss() As Boolean
        Get
            Return actualElement.Truss
        End Get
        Set(ByVal value As Boolean)
            actualElement.Truss = value
        End Set
    End Property

    ''' <summary>Shown unless clipped or in a hidden component.</summary>
    Public Function Visible() As Boolean
        If actualElement.Clipped Then Return False
        If components Is Nothing Then Return True
        Return components.Visible(ComponentId)
    End Function

    Public Function ElementColor() As Color
        Return components(ComponentId)
    End Function

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, Optional ByVal convertValues As Boolean = False)
        actualElement.ChangeUnits(newSystem, convertValues)
    End Sub
#End Region

#Region "Material"
    ''' <summary>The material of the element's component, or Nothing when it has none.</summary>
    Public Function MaterialCanBeNone() As MaterialProperties
        If components Is Nothing Then Return Nothing
        If ComponentId < 0 OrElse ComponentId >= components.Count Then Return Nothing
        Return components.Item(ComponentId).Material
    End Function

    ''' <summary>
    ''' The material of the element's component; an element without one gets an empty material
    ''' whose types are all "No...Type".
    ''' </summary>
    Public Function MaterialNeverNone() As MaterialProperties
        Dim result As MaterialProperties = MaterialCanBeNone()
        If result IsNot Nothing Then Return result
        If _NoMaterial Is Nothing Then _NoMaterial = New MaterialProperties()
        Return _NoMaterial
    End Function

    Public Function Material() As MaterialProperties
        Return MaterialNeverNone()
    End Function

    Public Function HasMechanics() As Boolean
        Select Case MaterialNeverNone().MechanicalType
            Case MaterialTypeType.NoMechanicalType, MaterialTypeType.NoGeometricType
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Function IsPiezoElectric() As Boolean
        Select Case MaterialNeverNone().PiezoElectricType
            Case MaterialTypeType.NoPiezoelectricType, MaterialTypeType.NoGeometricType
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' True for continuum elements whose material carries a permittivity: piezoelectric materials
    ''' and dielectrics (a permittivity matrix, or an isotropic/orthotropic EM material with a
    ''' non-zero permittivity).
    ''' </summary>
    Public Function HasElectrostatics() As Boolean
        If IsLine() Then Return False
        If IsPiezoElectric() Then Return True
        Dim mat As MaterialProperties = MaterialNeverNone()
        Select Case mat.EMType
            Case MaterialTypeType.PermittivityMatrix
                Return True
            Case MaterialTypeType.IsotropicEM
                Return mat.Prop(MaterialProp.Permittivity) <> 0
            Case MaterialTypeType.OrthotropicEM
                Return mat.Prop(MaterialProp.Permittivity11_U) <> 0
        End Select
        Return False
    End Function

    ''' <summary>Element stiffness tensor in global axes; solids with a VectorUV pose are rotated.</summary>
    Public Function ElasticityTensor(ByVal pose As ElementPose) As Tensor4thOrder
        Dim tensor As Tensor4thOrder = MaterialNeverNone().ElasticityTensorSolid()
        If IsRotatingPose(pose) Then
            Return tensor.Transform(ElementMatrices.OrientationTransformMatrixSolid(pose))
        End If
        Return tensor
    End Function

    ''' <summary>
    ''' Electric conductivity in global axes at the mean node temperature (temperatures may be
    ''' Nothing, which reads as 0). Line elements get their conductivity along the line in (1,1).
    ''' </summary>
    Public Function ElectricConductivityTensor(ByVal temperatures As GlobalVector, ByVal pose As ElementPose) As LittleMatrix
        Dim mat As MaterialProperties = MaterialNeverNone()
        Dim tAvg As Double = 0
        If temperatures IsNot Nothing Then
            For localNode As Integer = 1 To EType
                tAvg += temperatures.Value(Node(localNode), PointLoad.PointLoadType.Temperature)
            Next
            tAvg /= EType
        End If
        Dim conductivity As New LittleMatrix(3, 3)
        conductivity(1, 1) = mat.CalcConductivityU(tAvg)
        conductivity(2, 2) = mat.CalcConductivityV(tAvg)
        conductivity(3, 3) = mat.CalcConductivityW(tAvg)
        If Not IsLine() Then Return Rotated3x3(conductivity, pose)
        Return conductivity
    End Function

    Public Function PermittivityTensor(ByVal pose As ElementPose) As LittleMatrix
        Return Rotated3x3(MaterialNeverNone().PermittivityMatrix3D(), pose)
    End Function

    ''' <summary>
    ''' The 3x6 piezoelectric e matrix in global axes, e'(i,jk) = T(i,a) T(j,b) T(k,c) e(a,bc), with
    ''' the column pairs contracted as in the stiffness.
    ''' </summary>
    Public Function PiezoelectricEMatrix(ByVal pose As ElementPose) As LittleMatrix
        Dim eMatrix As LittleMatrix = MaterialNeverNone().PiezoelectricEMatrixSolid()
        If Not IsRotatingPose(pose) Then Return eMatrix
        Dim t As LittleMatrix = ElementMatrices.OrientationTransformMatrixSolid(pose)
        Dim result As New LittleMatrix(3, 6)
        For i As Integer = 1 To 3
            For j As Integer = 1 To 3
                For k As Integer = j To 3
                    Dim sum As Double = 0
                    For a As Integer = 1 To 3
                        For b As Integer = 1 To 3
                            For c As Integer = 1 To 3
                                sum += t(i, a) * t(j, b) * t(k, c) * eMatrix(a, CommonUtilities.ContractTensorIndices(b, c))
                            Next
                        Next
                    Next
                    result(i, CommonUtilities.ContractTensorIndices(j, k)) = sum
                Next
            Next
        Next
        Return result
    End Function

    Private Shared Function IsRotatingPose(ByVal pose As ElementPose) As Boolean
        Return pose IsNot Nothing AndAlso pose.Way = OrientationType.VectorUV
    End Function

    Private Shared Function Rotated3x3(ByVal tensor As LittleMatrix, ByVal pose As ElementPose) As LittleMatrix
        If IsRotatingPose(pose) Then Return ElementMatrices.Rotated3x3Tensor(tensor, pose)
        Return tensor
    End Function
#End Region

#Region "Kind of element"
    Public Shared Function IsLine(ByVal shape As ShapeType) As Boolean
        Return shape = ShapeType.LINE2 Or shape = ShapeType.LINE3
    End Function
    Public Shared Function IsFlat(ByVal shape As ShapeType) As Boolean
        Return shape = ShapeType.TRI3 Or shape = ShapeType.TRI6 Or shape = ShapeType.QUAD4 Or shape = ShapeType.QUAD8
    End Function
    Public Shared Function IsVolume(ByVal shape As ShapeType) As Boolean
        Select Case shape
            Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13,
                 ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                Return True
        End Select
        Return False
    End Function

    Public Function IsLine() As Boolean
        Return IsLine(Shape)
    End Function
    Public Function IsFlat() As Boolean
        Return IsFlat(Shape)
    End Function
    Public Function IsVolume() As Boolean
        Return IsVolume(Shape)
    End Function

    ''' <summary>Flat elements in a 3D analysis (or in a mesh without a model).</summary>
    Public Function IsShell() As Boolean
        If Not IsFlat() Then Return False
        If model Is Nothing Then Return True
        Return Is3DAnalysis(model.AnalysisType)
    End Function

    ''' <summary>
    ''' Line elements with a mechanical material that are neither trusses, springs, dampers, gaps
    ''' nor tension-only members.
    ''' </summary>
    Public Function IsBeam() As Boolean
        If Not IsLine() OrElse Truss Then Return False
        Dim mat As MaterialProperties = MaterialNeverNone()
        If Not HasMechanics() OrElse mat.IsSpring6DofSpringDamperGap Then Return False
        Return mat.MechanicalType <> MaterialTypeType.TensionOnly
    End Function

    Public Function IsSpring() As Boolean
        Return IsLine() AndAlso MaterialNeverNone().MechanicalType = MaterialTypeType.Spring
    End Function

    Public Function IsSixDofSpring() As Boolean
        Return IsLine() AndAlso MaterialNeverNone().MechanicalType = MaterialTypeType.SixDofSpring
    End Function

    ''' <summary>Six-DOF springs with any rotational stiffness, which need rotation DOFs.</summary>
    Public Function IsSixDofSpringWithRotations() As Boolean
        If Not IsSixDofSpring() Then Return False
        Dim mat As MaterialProperties = MaterialNeverNone()
        Return mat.Prop(MaterialProp.KRU) <> 0 OrElse mat.Prop(MaterialProp.KRV) <> 0 OrElse mat.Prop(MaterialProp.KRW) <> 0
    End Function

    Public Function IsGap() As Boolean
        Return IsLine() AndAlso MaterialNeverNone().MechanicalType = MaterialTypeType.Gap
    End Function

    ''' <summary>Axial members: truss-flagged lines and tension-only lines, not springs, dampers or gaps.</summary>
    Public Function IsTrussInclTensionOnly() As Boolean
        If Not IsLine() Then Return False
        Dim mat As MaterialProperties = MaterialNeverNone()
        If mat.IsSpring6DofSpringDamperGap Then Return False
        Return Truss OrElse mat.MechanicalType = MaterialTypeType.TensionOnly
    End Function

    Public Function IsTrussNotTensionOnly() As Boolean
        Return IsTrussInclTensionOnly() AndAlso MaterialNeverNone().MechanicalType <> MaterialTypeType.TensionOnly
    End Function

    ''' <summary>
    ''' Line elements of a thermal analysis that a forced convection uses as its fluid network.
    ''' </summary>
    Public Function IsFluidNetwork() As Boolean
        If model Is Nothing OrElse Not IsLine() Then Return False
        If model.AnalysisType <> AnalysisTypeType.ThermalSteady3D And model.AnalysisType <> AnalysisTypeType.ThermalTransient3D Then Return False
        For Each convection As spForcedConvection In model.SelectionProperties.UnsuppressedItems(Of spForcedConvection)()
            If convection.NsNameNetwork Is Nothing Then Continue For
            Dim network As INamedSelection = model.NamedSelections.GetByName(convection.NsNameNetwork)
            If network Is Nothing Then Continue For
            For Each elemIdInNetwork As Integer In model.NamedSelections.ElementsInSelection(model, False, network)
                If elemIdInNetwork = _ElemId Then Return True
            Next
        Next
        Return False
    End Function

    Public Function SuperThickShell() As Boolean
        If model Is Nothing Then Return True
        Return model.SuperThickShells
    End Function

    Private Shared Function Is3DAnalysis(ByVal analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi,
                 AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.BeamSection2D
                Return False
        End Select
        Return True
    End Function

    Private Shared Function IsMechanicalAnalysis(ByVal analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D,
                 AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D,
                 AnalysisTypeType.Buckling3D, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                Return True
        End Select
        Return False
    End Function

    Private Shared Function IsAxisymmetricAnalysis(ByVal analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DynRespAxi
    End Function

    ''' <summary>
    ''' Truss may be chosen for two-node lines in mechanical analyses; the shell offset applies to
    ''' flat elements in 3D mechanical analyses. Anything else is IGNORED.
    ''' </summary>
    Public Function ValidityElemProperties(ByVal prop As ElemPropID) As VALID
        If model Is Nothing OrElse Not IsMechanicalAnalysis(model.AnalysisType) Then Return VALID.IGNORED
        Select Case prop
            Case ElemPropID.Truss
                If Shape = ShapeType.LINE2 AndAlso Not IsAxisymmetricAnalysis(model.AnalysisType) Then Return VALID.USEFUL
            Case ElemPropID.ShellOffset
                If IsFlat() AndAlso Is3DAnalysis(model.AnalysisType) Then Return VALID.USEFUL
        End Select
        Return VALID.IGNORED
    End Function

    ''' <summary>
    ''' Solids take U and V, shells U, beams V with an angle and gaps U; 6-DOF springs keep the
    ''' global axes. The default way is always allowed.
    ''' </summary>
    Public Function ValidityOrientationWay(ByVal way As OrientationType) As VALID
        If way = OrientationType.DefaultWay Then Return VALID.USEFUL
        Dim allowed As OrientationType
        If IsVolume() Then
            allowed = OrientationType.VectorUV
        ElseIf IsFlat() Then
            allowed = OrientationType.VectorU
        ElseIf IsGap() Then
            allowed = OrientationType.VectorU
        ElseIf IsSixDofSpring() Then
            Return VALID.NOTALLOWED
        ElseIf IsBeam() Then
            allowed = OrientationType.VectorV
        Else
            Return VALID.IGNORED
        End If
        Return If(way = allowed, VALID.USEFUL, VALID.NOTALLOWED)
    End Function
#End Region

#Region "Degrees of freedom"
    ''' <summary>
    ''' The nodal unknowns of this element for the model's analysis type, in the order element
    ''' matrices use. With allDofs, six-DOF springs list their rotations even without rotational
    ''' stiffness (for constraints, which may hold more DOFs than the solver needs).
    ''' </summary>
    Public Function Dofs(Optional ByVal allDofs As Boolean = False) As IList(Of PointLoad.PointLoadType)
        Dim result As New List(Of PointLoad.PointLoadType)
        Select Case model.AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.DynResp2D
                result.Add(PointLoad.PointLoadType.DisplX)
                result.Add(PointLoad.PointLoadType.DisplY)
                If IsBeam() Then result.Add(PointLoad.PointLoadType.RotZ)
            Case AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi
                result.Add(PointLoad.PointLoadType.DisplX)
                result.Add(PointLoad.PointLoadType.DisplY)
            Case AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D,
                 AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                If HasMechanics() Then
                    result.Add(PointLoad.PointLoadType.DisplX)
                    result.Add(PointLoad.PointLoadType.DisplY)
                    result.Add(PointLoad.PointLoadType.DisplZ)
                    If IsFlat() OrElse IsBeam() OrElse IsSixDofSpringWithRotations() OrElse (allDofs AndAlso IsSixDofSpring()) Then
                        result.Add(PointLoad.PointLoadType.RotX)
                        result.Add(PointLoad.PointLoadType.RotY)
                        result.Add(PointLoad.PointLoadType.RotZ)
                    End If
                End If
                If HasElectrostatics() Then result.Add(PointLoad.PointLoadType.ElectricPotential)
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                result.Add(PointLoad.PointLoadType.Temperature)
            Case AnalysisTypeType.DCCurrent3D
                result.Add(PointLoad.PointLoadType.ElectricPotential)
            Case AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D
                result.Add(PointLoad.PointLoadType.Pressure)
            Case Else
                Throw New Exception("E235253")
        End Select
        Return result
    End Function

    ''' <summary>The solvers' view: Dofs with its optional argument left out.</summary>
    Private Function DofsForSolver() As IList(Of PointLoad.PointLoadType) Implements IElementForSolver.Dofs
        Return Dofs()
    End Function

    ''' <summary>Node displacements by local node; all zero when displacement is Nothing.</summary>
    Public Function NodeDisplacements(ByVal displacement As GlobalVector) As VectorDouble()
        Dim result(EType) As VectorDouble
        If displacement IsNot Nothing Then
            For localNode As Integer = 1 To EType
                result(localNode) = New VectorDouble(displacement.Value(Node(localNode), PointLoad.PointLoadType.DisplX),
                                                     displacement.Value(Node(localNode), PointLoad.PointLoadType.DisplY),
                                                     displacement.Value(Node(localNode), PointLoad.PointLoadType.DisplZ))
            Next
        End If
        Return result
    End Function
#End Region

#Region "Coordinates"
    Public Function GetX(ByVal localNode As Integer) As Double
        Return mesh.X(Node(localNode))
    End Function
    Public Function GetY(ByVal localNode As Integer) As Double
        Return mesh.Y(Node(localNode))
    End Function
    Public Function GetZ(ByVal localNode As Integer) As Double
        Return mesh.Z(Node(localNode))
    End Function

    ' The arrays are 1-based; index 0 is unused and stays 0.
    Public Function GetAllX() As Double()
        Dim result(EType) As Double
        For localNode As Integer = 1 To EType
            result(localNode) = GetX(localNode)
        Next
        Return result
    End Function
    Public Function GetAllY() As Double()
        Dim result(EType) As Double
        For localNode As Integer = 1 To EType
            result(localNode) = GetY(localNode)
        Next
        Return result
    End Function
    Public Function GetAllZ() As Double()
        Dim result(EType) As Double
        For localNode As Integer = 1 To EType
            result(localNode) = GetZ(localNode)
        Next
        Return result
    End Function

    ''' <summary>Mesh coordinates of all nodes, without offsets.</summary>
    Public Function GetAllCoordinates() As VectorDouble()
        Return GetAllCoordinatesNonDeformed(Nothing)
    End Function

    ''' <summary>
    ''' Mesh coordinates of a node. With a pose, the node's offset (beam offsets) is added; Nothing
    ''' gives the bare mesh position.
    ''' </summary>
    Public Function GetCoordinatesNonDeformed(ByVal localNode As Integer, Optional ByVal pose As ElementPose = Nothing) As VectorDouble
        Return mesh.Coordinates(Node(localNode)).Plus(NodeOffset(localNode, pose))
    End Function

    Public Function GetAllCoordinatesNonDeformed(Optional ByVal pose As ElementPose = Nothing) As VectorDouble()
        Dim result(EType) As VectorDouble
        For localNode As Integer = 1 To EType
            result(localNode) = GetCoordinatesNonDeformed(localNode, pose)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Position of a node as it is drawn: the displayed (possibly deformed) node position plus the
    ''' offset from the pose, if one is given.
    ''' </summary>
    Public Function GetCoordinatesForDisplay(ByVal localNode As Integer, Optional ByVal pose As ElementPose = Nothing) As VectorDouble
        Dim position As VectorDouble
        If model IsNot Nothing Then
            position = model.NodeCoordinatesDisplay(Node(localNode))
        Else
            position = mesh.Coordinates(Node(localNode))
        End If
        Return position.Plus(NodeOffset(localNode, pose))
    End Function

    Public Function GetAllCoordinatesForDisplay(Optional ByVal pose As ElementPose = Nothing) As VectorDouble()
        Dim result(EType) As VectorDouble
        For localNode As Integer = 1 To EType
            result(localNode) = GetCoordinatesForDisplay(localNode, pose)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Mesh coordinates plus the translations in displacements (no offsets). Without a
    ''' displacement vector the mesh coordinates are returned.
    ''' </summary>
    Public Function DeformedCoordinates(ByVal displacements As IGlobalVector) As VectorDouble()
        Dim result As VectorDouble() = GetAllCoordinatesNonDeformed(Nothing)
        Dim values As GlobalVector = TryCast(displacements, GlobalVector)
        If values IsNot Nothing Then
            For localNode As Integer = 1 To EType
                Dim nodeId As Integer = Node(localNode)
                result(localNode) = result(localNode).Plus(New VectorDouble(values.Value(nodeId, PointLoad.PointLoadType.DisplX),
                                                                            values.Value(nodeId, PointLoad.PointLoadType.DisplY),
                                                                            values.Value(nodeId, PointLoad.PointLoadType.DisplZ)))
            Next
        End If
        Return result
    End Function

    ''' <summary>Adds the pose's node offsets (beam offsets) to coordinates, in place.</summary>
    Public Sub AddOffset(ByVal coordinates As VectorDouble(), ByVal pose As ElementPose)
        If coordinates Is Nothing Then Return
        For localNode As Integer = 1 To EType
            coordinates(localNode) = coordinates(localNode).Plus(NodeOffset(localNode, pose))
        Next
    End Sub

    ''' <summary>
    ''' The offset of a node in global axes. Only line elements carry per-node offsets (slots 1 to
    ''' 3 of the pose); shells keep their offset along the normal in the pose and apply it
    ''' themselves.
    ''' </summary>
    Private Function NodeOffset(ByVal localNode As Integer, ByVal pose As ElementPose) As VectorDouble
        If pose Is Nothing OrElse Not IsLine() OrElse localNode > 3 Then Return New VectorDouble()
        Return pose(localNode)
    End Function

    Public Function MidpointOfNodesNonDeformed(Optional ByVal pose As ElementPose = Nothing) As VectorDouble
        Return Mean(GetAllCoordinatesNonDeformed(pose), False)
    End Function

    Public Function Midpoint() As VectorDouble
        Return MidpointOfNodesNonDeformed(Nothing)
    End Function

    Public Function MidpointOfNodesForDisplay(ByVal pose As ElementPose) As VectorDouble
        Return Mean(GetAllCoordinatesForDisplay(pose), False)
    End Function

    ''' <summary>The mean of the corner nodes as drawn.</summary>
    Public Function ElementCenterApproxForDisplay(ByVal pose As ElementPose) As VectorDouble
        Return Mean(GetAllCoordinatesForDisplay(pose), True)
    End Function

    ''' <summary>The mean of a face's corner nodes as drawn.</summary>
    Public Function FaceCenterApproxForDisplay(ByVal faceId As Integer, ByVal pose As ElementPose) As VectorDouble
        Return FaceCornerMean(faceId, GetAllCoordinatesForDisplay(pose))
    End Function

    Public Function FaceCenterApproxNonDeformed(ByVal faceId As Integer, ByVal pose As ElementPose) As VectorDouble
        Return FaceCornerMean(faceId, GetAllCoordinatesNonDeformed(pose))
    End Function

    Private Function FaceCornerMean(ByVal faceId As Integer, ByVal coordinates As VectorDouble()) As VectorDouble
        Dim sum As New VectorDouble()
        Dim count As Integer = NumFaceCornerNodes(faceId)
        For corner As Integer = 1 To count
            sum = sum.Plus(coordinates(FaceCornerNode(corner, faceId)))
        Next
        Return sum.Times(1.0 / count)
    End Function

    Private Function Mean(ByVal coordinates As VectorDouble(), ByVal cornersOnly As Boolean) As VectorDouble
        Dim sum As New VectorDouble()
        Dim count As Integer = 0
        For localNode As Integer = 1 To EType
            If Not cornersOnly OrElse IsCorner(localNode) Then
                sum = sum.Plus(coordinates(localNode))
                count += 1
            End If
        Next
        Return sum.Times(1.0 / count)
    End Function

    ''' <summary>
    ''' Maps parent coordinates (R, S, T in X, Y, Z) to a position through the shape functions.
    ''' Without coordinates the mesh coordinates are used.
    ''' </summary>
    Public Function TransformRSTtoXYZ(ByVal rst As VectorDouble, ByVal coordinates As VectorDouble()) As VectorDouble
        If coordinates Is Nothing Then coordinates = GetAllCoordinatesNonDeformed(Nothing)
        Dim N(20) As Double
        ShapeFunctions(rst.X, rst.Y, rst.Z, N)
        Dim position As New VectorDouble()
        For localNode As Integer = 1 To EType
            position = position.Plus(coordinates(localNode).Times(N(localNode)))
        Next
        Return position
    End Function

    ''' <summary>Quadratic interpolation along a LINE3 at f in [0,1] (nodes at 0, 1/2 and 1).</summary>
    Public Function InterpolateLine3(ByVal f As Double, ByVal value1 As Double, ByVal valueMid As Double, ByVal value2 As Double) As Double
        Dim N(3) As Double
        ShapeFunctions(f, 0, 0, N, ShapeType.LINE3)
        Return N(1) * value1 + N(2) * valueMid + N(3) * value2
    End Function
#End Region

#Region "Orientation and offset"
    Public ReadOnly Property PerElementOrientation() As ElemOrientation
        Get
            Return actualElement.PerElementOrientation
        End Get
    End Property

    ''' <summary>The element's own orientation (not including orientation properties), as a pose.</summary>
    Public ReadOnly Property Orientation() As ElementPose
        Get
            Dim o As ElemOrientation = actualElement.PerElementOrientation
            Dim result As New ElementPose()
            result.SetOrientation(o.OrientationWay, o.VectorU, o.VectorV, o.AngleWithUnit.NativeValue)
            Return result
        End Get
    End Property

    Public WriteOnly Property OrientationWay() As OrientationType
        Set(ByVal value As OrientationType)
            Dim o As ElemOrientation = actualElement.PerElementOrientation
            actualElement.SetPerElementOrientation(value, o.VectorU, o.VectorV, o.AngleWithUnit)
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUX() As Double
        Set(ByVal value As Double)
            Dim o As ElemOrientation = actualElement.PerElementOrientation
            Dim u As VectorDouble = o.VectorU
            u.X = value
            actualElement.SetPerElementOrientation(o.OrientationWay, u, o.VectorV, o.AngleWithUnit)
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUY() As Double
        Set(ByVal value As Double)
            Dim o As ElemOrientation = actualElement.PerElementOrientation
            Dim u As VectorDouble = o.VectorU
            u.Y = value
            actualElement.SetPerElementOrientation(o.OrientationWay, u, o.VectorV, o.AngleWithUnit)
        End Set
    End Property
    Public WriteOnly Property OrientationVectorUZ() As Double
        Set(ByVal value As Double)
            Dim o As ElemOrientation = actualElement.PerElementOrientation
            Dim u As VectorDouble = o.VectorU
            u.Z = value
            actualElement.SetPerElementOrientation(o.OrientationWay, u, o.VectorV, o.AngleWithUnit)
        End Set
    End Property

    ''' <summary>The element's own shell offset, in native units.</summary>
    Public Property perElementShellOffset() As Double
        Get
            Return actualElement.ShellOffset.NativeValue
        End Get
        Set(ByVal value As Double)
            actualElement.ShellOffset.NativeValue = value
        End Set
    End Property

    ''' <summary>The element's own shell offset with its unit (the stored object, so edits stick).</summary>
    Public ReadOnly Property ShellOffsetWithUnit() As ValueWithUnit
        Get
            Return actualElement.ShellOffset
        End Get
    End Property

    ''' <summary>
    ''' The shell offset in effect, from the element's pose (per-element offsets and offset
    ''' properties); without a model, the element's own offset.
    ''' </summary>
    Public ReadOnly Property ShellOffset() As Double
        Get
            If model Is Nothing Then Return perElementShellOffset
            Return model.DisplayCache.Pose(_ElemId).OffsetUVW.Z
        End Get
    End Property

    ''' <summary>
    ''' Thickness drawn for a shell: its material thickness when thick shells are shown (or
    ''' surfaces are forced), otherwise 0. Plane 2D elements are drawn flat.
    ''' </summary>
    Public Function RenderedThickness(ByVal displayInfo As ViewSettings, Optional ByVal forceSurfaces As Boolean = False) As Double
        If Not IsShell() Then Return 0
        If Not displayInfo.ThickShells Then Return 0
        If Not (displayInfo.ShowElementSurfaces Or forceSurfaces) Then Return 0
        Return MaterialNeverNone().CalcProp(MaterialProp.Thickness)
    End Function
#End Region

#Region "Gaps"
    ''' <summary>
    ''' The gap's axis: the pose's U vector when the orientation gives one, otherwise the unit
    ''' vector from node 1 to node 2.
    ''' </summary>
    Public Function GapDirection(ByVal pose As ElementPose) As VectorDouble
        If PoseHasU(pose) Then Return pose.U.Normalized()
        Return GetCoordinatesNonDeformed(2, Nothing).Minus(GetCoordinatesNonDeformed(1, Nothing)).Normalized()
    End Function

    ''' <summary>A gap with coincident nodes and no orientation has no direction.</summary>
    Public Function GapZeroDirectionError(ByVal pose As ElementPose) As Boolean
        If PoseHasU(pose) Then Return False
        Return GetCoordinatesNonDeformed(2, Nothing).Minus(GetCoordinatesNonDeformed(1, Nothing)).IsZero
    End Function

    Private Shared Function PoseHasU(ByVal pose As ElementPose) As Boolean
        If pose Is Nothing Then Return False
        If pose.Way <> OrientationType.VectorU And pose.Way <> OrientationType.VectorUV Then Return False
        Return Not pose.U.IsZero
    End Function

    ''' <summary>
    ''' Whether the gap carries load for these node displacements. The elongation is measured along
    ''' GapDirection: a gap closes once shortened by its initial clearance, and a tension-only
    ''' member is active while it is not shortened.
    ''' </summary>
    Public Function GapClosed(ByVal nodeDisplacements As VectorDouble(), ByVal pose As ElementPose) As Boolean
        Dim elongation As Double = 0
        If nodeDisplacements IsNot Nothing Then
            elongation = GapDirection(pose).Dot(nodeDisplacements(2).Minus(nodeDisplacements(1)))
        End If
        Dim mat As MaterialProperties = MaterialNeverNone()
        If mat.MechanicalType = MaterialTypeType.TensionOnly Then
            Return elongation >= 0
        End If
        Return -elongation >= mat.Prop(MaterialProp.InitialClearance)
    End Function
#End Region

End Class
