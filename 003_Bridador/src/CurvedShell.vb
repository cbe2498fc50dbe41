''' <summary>
''' Integrates a curved, possibly layered shell element over parametric r, s and through-thickness t
''' to produce stiffness, mass, stress-stiffness, conduction and load matrices, plus nodal strain,
''' stress and flux. Geometry is x + d·t·h/2, blended from node coordinates and per-node directors,
''' where h is the effective thickness. CovariantBasis, its Jacobian and the local Cartesian frame
''' feed nearly every integral. Derived classes supply shape functions, strain-displacement rows and
''' nodal parametric positions, and Create picks one by shape. When UseNative is set, a
''' CurvedShellDll built from the same coordinates and directors does the basis and strain work and
''' is released through Dispose.
''' </summary>
Friend MustInherit Class CurvedShell
  Implements IDisposable

  Protected ThisElement As ElementWrapper
  ''' <summary>
  ''' Pose supplies the per-node shell normals, the offset and the preset vector that fixes the
  ''' local u axis. The normals-only constructor leaves it unset.
  ''' </summary>
  Protected Pose As ElementPose
  Protected NodeCoordinates As VectorDouble()
  ''' <summary>
  ''' Distance along the director from the node surface to the material mid-surface, taken from the
  ''' Z part of the pose offset. It shifts every t coordinate and widens the effective thickness.
  ''' </summary>
  Protected Offset As Double
  ''' <summary>
  ''' Each node carries three translations followed by three rotations, in that order, in every
  ''' 6·Etype-sized vector and matrix here.
  ''' </summary>
  Protected ReadOnly DofsPerNode As Integer = 6
  Protected ReadOnly StrainOrder As Integer = 6
  ''' <summary>
  ''' These point sets are not assigned in this class. The integration and extrapolation methods
  ''' read them, so they must hold points before any of those methods run.
  ''' </summary>
  Protected IntegrationPoints As IIntegrationPoints
  Protected InLayerStrainPoints As IIntegrationPoints
  Protected TransverseShearStrainPoints As IIntegrationPoints
  ''' <summary>
  ''' Parametric value used for both r and s to locate the point whose local frame orients thermal
  ''' expansion.
  ''' </summary>
  Protected ReadOnly MidPointRS As Double
  ''' <summary>
  ''' When set, Jacobians in the load, volume and mass sums are taken at each through-thickness
  ''' point; otherwise they are taken at the mid-surface t. StiffnessMatrix and MassMatrix6Dof throw
  ''' without it.
  ''' </summary>
  Protected ReadOnly SuperThick As Boolean
  Private disposedValue As Boolean
  ''' <summary>
  ''' Native helper built only by the main constructor. While UseNative is set it replaces the
  ''' managed paths for basis, strain and B^T·D·B work.
  ''' </summary>
  Protected ReadOnly NativeShell As CurvedShellDll
  Protected UseNative As Boolean

#Region "Constructors"
  ''' <summary>
  ''' Holds the effective thickness after the first call to UniformEffectiveThickness, so later
  ''' calls skip the material lookup.
  ''' </summary>
  Private EffectiveThicknessCache As Double? = Nothing
  ''' <summary>
  ''' Unit director per node, 1-based with index 0 unused. It is sized from Etype, which serves as
  ''' the node count throughout this class.
  ''' </summary>
  Private ReadOnly NodeDirectors As VectorDouble() = Nothing

  ''' <summary>
  ''' Builds a shell for integration. Coordinates fall back to the element's undeformed ones when
  ''' none are passed, and directors come from the pose node by node. The native helper is created
  ''' from both, so the directors must be filled before it.
  ''' </summary>
  Protected Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal nodeCoordinates As VectorDouble(), midpointRS As Double)

    Me.ThisElement = thisElement
    Me.SuperThick = thisElement.SuperThickShell
    Me.Pose = pose
    ' Only the Z part of the pose offset matters here, because it lies along the director.
    Me.Offset = Me.Pose.OffsetUVW.Z
    Me.NodeCoordinates = If(nodeCoordinates, thisElement.GetAllCoordinatesNonDeformed(Nothing))
    Me.MidPointRS = midpointRS
    ReDim NodeDirectors(0 To thisElement.Etype)
    For node = 1 To thisElement.Etype
      NodeDirectors(node) = Me.Pose.ShellNormal(node)
    Next

    ' UseNative is forced on, so this constructor always creates the native helper and Dispose
    ' always releases it.
    Me.UseNative = True
    If Me.UseNative Then
      Me.NativeShell = New CurvedShellDll(thisElement.Etype, Me.NodeCoordinates, NodeDirectors)
    End If

  End Sub

  ''' <summary>
  ''' Builds a shell only for deriving default normals. Pose, Offset and the native helper stay
  ''' unset and UseNative is off, so MidsurfaceNormal takes its managed path. Passing False throws.
  ''' </summary>
  Protected Sub New(thisElement As ElementWrapper, forNormals As Boolean)
    If Not forNormals Then Throw New Exception("E629825")
    Me.ThisElement = thisElement
    Me.NodeCoordinates = thisElement.GetAllCoordinatesNonDeformed(Nothing)
    Me.UseNative = False
    ReDim NodeDirectors(0 To thisElement.Etype)
    Dim r, s As Double
    For node = 1 To thisElement.Etype
      RsAtNode(node, r, s)
      ' Each director is the unit cross product of dx/dr and dx/ds at the node's own parametric
      ' position, so it depends only on node geometry.
      NodeDirectors(node) = MidsurfaceNormal(r, s)
    Next
  End Sub

  ''' <summary>
  ''' Factory that chooses the derived shell by element shape; any shape other than the four listed
  ''' throws.
  ''' </summary>
  Public Shared Function Create(thisElement As ElementWrapper, pose As ElementPose, Optional nodeCoordinates As VectorDouble() = Nothing) As CurvedShell
    Select Case thisElement.Shape
      Case ShapeType.TRI3 : Return New CurvedShell3(thisElement, pose, nodeCoordinates)
      Case ShapeType.TRI6 : Return New CurvedShell6(thisElement, pose, nodeCoordinates)
      Case ShapeType.QUAD4 : Return New CurvedShell4(thisElement, pose, nodeCoordinates)
      Case ShapeType.QUAD8 : Return New CurvedShell8(thisElement, pose, nodeCoordinates)
      Case Else
        Throw New Exception("E064533")
    End Select
  End Function

  ''' <summary>
  ''' Returns geometry-only directors through the ByRef array, then disposes the temporary shell.
  ''' Dispose touches only the native helper, which this path never creates, so the handed-out array
  ''' is unaffected.
  ''' </summary>
  Public Shared Sub DefaultNormals(thisElement As ElementWrapper, ByRef normals As VectorDouble())
    Dim shell As CurvedShell
    Select Case thisElement.Shape
      Case ShapeType.TRI3 : shell = New CurvedShell3(thisElement, True)
      Case ShapeType.TRI6 : shell = New CurvedShell6(thisElement, True)
      Case ShapeType.QUAD4 : shell = New CurvedShell4(thisElement, True)
      Case ShapeType.QUAD8 : shell = New CurvedShell8(thisElement, True)
      Case Else
        Throw New Exception("E064534")
    End Select
    normals = shell.NodeDirectors
    shell.Dispose()
  End Sub

#End Region

  ''' <summary>
  ''' Sums B^T·D·B·|J|·w over each ply, each surface point and two Gauss points through that ply,
  ''' then adds the drilling spring. Each ply has its own D, so plies with different angles or
  ''' moduli each contribute their own stiffness.
  ''' </summary>
  Public Function StiffnessMatrix() As ElementMatrix
    If Not Me.SuperThick Then Throw New Exception("E087622")
    Dim stiffness = New LittleMatrix(Me.DofsPerNode * Me.ThisElement.Etype, Me.DofsPerNode * Me.ThisElement.Etype)
    ' The ply loop also runs once for a single-layer material, since the count covers composite or
    ' not.
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim D As LittleMatrix = Me.ElasticityMatrix(layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        For layerGP = -1 To 1 Step 2
          ' The points ±1/√3 are mapped onto the ply's t range. Example: tBot=-1 and tTop=0.2 give
          ' centre -0.4 and half width 0.6, so t is -0.7464 or -0.0536.
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          ' This is half the ply's t span. The two Gauss weights are 1, so together they cover the
          ' full span (1.2 in the example above).
          layerTWeight *= (tCoordTop - tCoordBot) / 2

          ' Both in-layer and transverse shear rows are requested, so all of D's shear terms
          ' contribute.
          Dim BbarTrans = Me.StrainDisplacementMatrix(r, s, t, StrainTerms.InLayer Or StrainTerms.Shear)
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, t)
          ' When UseNative is set the native call does the accumulation. The managed branch forms
          ' B^T·D as a 6·Etype by 6 matrix, then adds (B^T·D)·B scaled by the volume factor into
          ' stiffness.
          If Me.UseNative Then
            CurvedShellDll.BTDB6(stiffness, BbarTrans, D, Math.Abs(jacobian) * integrationPointWeight * layerTWeight)
          Else
            Dim BtD = New LittleMatrix(Me.DofsPerNode * Me.ThisElement.Etype, 6)
            BtD.MatrixMatrixMultiply(BbarTrans, D, 1, True, False)
            stiffness.MatrixMatrixMultiply(BtD, BbarTrans, Math.Abs(jacobian) * integrationPointWeight * layerTWeight, False, False)
          End If
        Next
      Next
    Next

    ' The drilling spring gives rotation about the director the small stiffness that the strain
    ' field alone does not provide.
    stiffness.Add(Me.DrillingSpringMatrix, 0)
    Return New ElementMatrix(Me.ThisElement.Dofs, Me.ThisElement.Links, stiffness, Nothing)
  End Function

  ''' <summary>
  ''' Consistent scalar mass with one degree of freedom per node: ∫ρ·N_a·N_b dV. Density is sampled
  ''' at each r,s,t through the delegate, and the Jacobian is always taken at the point's own t.
  ''' </summary>
  Public Function MassMatrix1Dof(density As IntegrandMatrixMass.LocalPositionScalar) As LittleMatrix
    Dim mass = New LittleMatrix(Me.ThisElement.Etype, Me.ThisElement.Etype)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        Dim N = Me.ShapeFunctions(r, s)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2

          Dim jacobian As Double = Me.JacobianDeterminant(r, s, t)
          ' The density delegate receives parametric coordinates, not global ones.
          Dim densityHere As Double = density(r, s, t)
          For localNodeA = 1 To Me.ThisElement.Etype
            For localNodeB = 1 To Me.ThisElement.Etype
              mass(localNodeA, localNodeB) += N(localNodeA) * N(localNodeB) * densityHere * Math.Abs(jacobian) * integrationPointWeight * layerTWeight
            Next
          Next
        Next
      Next
    Next
    Return mass
  End Function

  ''' <summary>
  ''' Consistent 6-dof mass ρ·Bm^T·Bm, where Bm maps a node's translations and rotations to the
  ''' displacement at the point. A tiny drilling inertia is then added at each node.
  ''' </summary>
  Public Function MassMatrix6Dof() As ElementMatrix
    If Not Me.SuperThick Then Throw New Exception("E087621")
    Dim numNodes As Integer = Me.ThisElement.Etype
    Dim mass = New LittleMatrix(Me.ThisElement.Etype * Me.DofsPerNode, Me.ThisElement.Etype * Me.DofsPerNode)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim rho As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.FirstDensity, layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        Dim N = Me.ShapeFunctions(r, s)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, t)
          Dim factorLayer As Double = rho * Math.Abs(jacobian) * integrationPointWeight * layerTWeight

          ' Bm is indexed 1-based by node; index 0 stays Nothing.
          Dim Bm(numNodes) As LittleMatrix

          For localNode = 1 To numNodes
            Dim dN As VectorDouble = Me.NodeDirectors(localNode)
            Dim thickness = Me.UniformEffectiveThickness()
            Dim BmTranslation = New LittleMatrix(3, 6)
            BmTranslation(1, 1) = N(localNode)
            BmTranslation(2, 2) = N(localNode)
            BmTranslation(3, 3) = N(localNode)
            ' The rotation part is the director's skew matrix scaled by -0.5·N·h and then by t.
            ' This is the same director arm t·h/2 that NodeTtoXyz uses for position, so rotations
            ' move points off the node surface in proportion to their t.
            Dim BmRotation = LittleMatrix.Skew(dN).Times(-0.5 * N(localNode) * thickness)
            Dim BmZRotationPart = New LittleMatrix(3, 6)
            For i = 1 To 3
              For j = 1 To 3
                BmZRotationPart(i, j + 3) = BmRotation(i, j)
              Next
            Next
            ' Translations fill columns 1 to 3 and the t-scaled rotation block fills columns 4 to
            ' 6 of the 3x6 map.
            Bm(localNode) = BmTranslation.Plus(BmZRotationPart.Times(t))
          Next
          For localNodeA = 1 To numNodes
            For localNodeB = 1 To numNodes
              Dim massThisComponent = New LittleMatrix(Me.DofsPerNode, Me.DofsPerNode)
              massThisComponent.MatrixMatrixMultiply(Bm(localNodeA), Bm(localNodeB), factorLayer, True, False)

              ' The 6x6 block for node pair A,B is scattered into rows and columns offset by 6 per
              ' node.
              Dim iMass As Integer = Me.DofsPerNode * (localNodeA - 1)
              Dim jMass As Integer = Me.DofsPerNode * (localNodeB - 1)
              For colA = 1 To 6
                For colB = 1 To 6
                  mass(iMass + colA, jMass + colB) += massThisComponent(colA, colB)
                Next
              Next
            Next
          Next
        Next
      Next
    Next

    'add a tiny inertia for rotation about the local normal at each node
    Dim rNode, sNode As Double
    ' For each node the 3x3 rotational block is expressed in the node's local frame as U^T·M·U. A
    ' mass k is added about the local normal only, with k = 1e-13 times the mean of the two
    ' in-plane rotational inertias, and U·P·U^T rotates it back. Example: in-plane terms 2e-6 and
    ' 4e-6 give k = 3e-19.
    For localNode = 1 To Me.ThisElement.Etype
      ' iMass is the index just before the node's rotation dofs, so iMass+1 to iMass+3 are θx, θy
      ' and θz.
      Dim iMass As Integer = Me.DofsPerNode * (localNode - 1) + 3
      Me.RsAtNode(localNode, rNode, sNode)
      Dim e = Me.CartesianLocalBasis(rNode, sNode, 0.0)
      Dim u = LittleMatrix.FromColumnVectors(e(1), e(2), e(3))
      Dim m = New LittleMatrix(3, 3)
      For i = 1 To 3
        For j = 1 To 3
          m(i, j) = mass(iMass + i, iMass + j)
        Next
      Next
      Dim umu = New LittleMatrix(3, 3)
      Dim product = New LittleMatrix(3, 3)
      product.MatrixMatrixMultiply(u, m, 1, True, False)
      umu.MatrixMatrixMultiply(product, u, 1, False, False)
      Dim k = 0.0000000000001 * (umu(1, 1) + umu(2, 2)) / 2
      Dim p = New LittleMatrix(3, 3)
      p(3, 3) = k
      product = New LittleMatrix(3, 3)
      product.MatrixMatrixMultiply(u, p, 1, False, False)
      Dim v = New LittleMatrix(3, 3)
      v.MatrixMatrixMultiply(product, u, 1, False, True)
      For i = 1 To 3
        For j = 1 To 3
          mass(iMass + i, iMass + j) += v(i, j)
        Next
      Next
    Next

    Return New ElementMatrix(Me.ThisElement.Dofs, Me.ThisElement.Links, mass, Nothing)
  End Function

  ''' <summary>
  ''' Geometric stiffness from membrane stress. Each ply's in-plane stress, minus thermal strain, is
  ''' integrated through its thickness into force resultants per surface point. Then
  ''' dN^T·S·dN·w·detJ is summed into the three translational dofs of each node pair; rotations get
  ''' no geometric terms.
  ''' </summary>
  Public Function StressStiffnessMatrix(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(),
                                        elementTemperatureDiffs As Double()) As ElementMatrix
    Dim stressTotals = New Vector6(Me.IntegrationPoints.NumPoints) {}
    Dim temperatures = New TemperatureField(elementTemperatureDiffs, AddressOf Me.ReduceTemperatureOrder, AddressOf Me.ReducedTemperaturesLinear)
    Dim thermalDisplacements = Me.CalcThermalDisplacements(temperatures)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim wBot As Double = Me.WCoordinateFromMidsurface(layerNo, -1.0)
      Dim wTop As Double = Me.WCoordinateFromMidsurface(layerNo, 1.0)
      For layerGP = -1 To 1 Step 2
        ' dwdt is half the ply thickness measured from the material mid-surface. With unit Gauss
        ' weights the two points together scale stress by the full ply thickness; for example, a
        ' 0.004 ply gives 0.002 per point.
        Dim tFactor As Double = layerGP / Math.Sqrt(3) 'fraction of swing between top and bottom, [-1,1]
        Dim dwdt As Double = 1.0 * (wTop - wBot) / 2
        For point = 1 To Me.IntegrationPoints.NumPoints
          Dim r As Double = Me.IntegrationPoints.R(point)
          Dim s As Double = Me.IntegrationPoints.S(point)

          ' tFactor is a ply-local t, which StressMembraneLocalAtPoint converts to the shell t.
          Dim stressPoint = Me.StressMembraneLocalAtPoint(nodeDisplacements, nodeRotations, thermalDisplacements, temperatures, r, s, layerNo, tFactor)
          stressTotals(point).UU += stressPoint.UU * dwdt
          stressTotals(point).VV += stressPoint.VV * dwdt
          stressTotals(point).UV += stressPoint.UV * dwdt
        Next
      Next
    Next

    Dim stiffness = New LittleMatrix(6 * Me.ThisElement.Etype, 6 * Me.ThisElement.Etype)

    For point = 1 To Me.IntegrationPoints.NumPoints
      Dim r As Double = Me.IntegrationPoints.R(point)
      Dim s As Double = Me.IntegrationPoints.S(point)
      Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)

      'evaluate shape functions derivatives wrt rs at the integration point
      Dim dNr(0 To Me.ThisElement.Etype) As Double
      Dim dNs(0 To Me.ThisElement.Etype) As Double
      Me.ShapeFunctionDerivatives(r, s, dNr, dNs)

      ' The 2x2 local Jacobian at the mid-surface t=0 turns r,s derivatives into derivatives along
      ' local u and v.
      Dim jLocal = Me.JacobianLocal(r, s, 0.0)
      Dim jInv As LittleMatrix = jLocal.Inverse(False, False)
      Dim detJ As Double = jLocal.Determinant
      Dim dNdx As New LittleMatrix(2, Me.ThisElement.Etype)
      For localNodeIter = 1 To Me.ThisElement.Etype
        dNdx(1, localNodeIter) = jInv(1, 1) * dNr(localNodeIter) + jInv(1, 2) * dNs(localNodeIter)
        dNdx(2, localNodeIter) = jInv(2, 1) * dNr(localNodeIter) + jInv(2, 2) * dNs(localNodeIter)
      Next
      Dim stressMatrix = New LittleMatrix(2, 2)
      stressMatrix(1, 1) = stressTotals(point).UU
      stressMatrix(1, 2) = stressTotals(point).UV
      stressMatrix(2, 1) = stressTotals(point).UV
      stressMatrix(2, 2) = stressTotals(point).VV

      ' BtIB(i,j) = dN_i^T·S·dN_j is the same for x, y and z, so it is added on the three
      ' translational diagonals of each 6x6 node block.
      Dim BtI = New LittleMatrix(Me.ThisElement.Etype, 2)
      BtI.MatrixMatrixMultiply(dNdx, stressMatrix, 1, True, False)
      Dim BtIB = New LittleMatrix(Me.ThisElement.Etype, Me.ThisElement.Etype)
      BtIB.MatrixMatrixMultiply(BtI, dNdx, 1, False, False)
      For iNode = 1 To Me.ThisElement.Etype
        For jNode = 1 To Me.ThisElement.Etype
          stiffness((iNode - 1) * 6 + 1, (jNode - 1) * 6 + 1) += BtIB(iNode, jNode) * integrationPointWeight * detJ
          stiffness((iNode - 1) * 6 + 2, (jNode - 1) * 6 + 2) += BtIB(iNode, jNode) * integrationPointWeight * detJ
          stiffness((iNode - 1) * 6 + 3, (jNode - 1) * 6 + 3) += BtIB(iNode, jNode) * integrationPointWeight * detJ
        Next
      Next
    Next

    Return New ElementMatrix(Me.ThisElement.Dofs, Me.ThisElement.Links, stiffness, Nothing)
  End Function

  ''' <summary>
  ''' Entry (i,j) of G^T·E is g_i·e_j, so the top-left 2x2 holds how local u and v change with r and
  ''' s. The t row and the e3 column are dropped.
  ''' </summary>
  Private Function JacobianLocal(r As Double, s As Double, t As Double) As LittleMatrix
    Dim g = Me.CovariantBasis(r, s, t)
    Dim gElem = LittleMatrix.FromColumnVectors(g(1), g(2), g(3))
    Dim e = Me.CartesianLocalBasis(r, s, t)
    Dim eElem = LittleMatrix.FromColumnVectors(e(1), e(2), e(3))
    Dim gAsExEbar = gElem.Transpose().Times(eElem)
    Dim jLocal = New LittleMatrix(2, 2)
    jLocal(1, 1) = gAsExEbar(1, 1)
    jLocal(1, 2) = gAsExEbar(1, 2)
    jLocal(2, 1) = gAsExEbar(2, 1)
    jLocal(2, 2) = gAsExEbar(2, 2)
    Return jLocal
  End Function

#Region "Stiffness/Mass Helpers"

  ''' <summary>
  ''' Builds the 6 by 6·Etype covariant strain-displacement matrix ε_ij = 0.5(g_i·∂u/∂j +
  ''' g_j·∂u/∂i), with u = Σ N_k(u_k + t·h/2·θ_k×d_k). Only rows whose Voigt index lies in [rowFrom,
  ''' rowTo] are filled, so callers can request in-layer or shear rows alone.
  ''' </summary>
  Protected Function CovariantStrainDirectInterpolation(r As Double, s As Double, t As Double, rowFrom As Integer, rowTo As Integer) As LittleMatrix
    If UseNative Then Return NativeShell.CovariantStrainDirectInterpolation(r, s, t, Me.UniformEffectiveThickness(), rowFrom, rowTo)

    'interpolate strains directly along the surface for stress calculations
    Dim effectiveThickness As Double = Me.UniformEffectiveThickness()
    Dim N = Me.ShapeFunctions(r, s)
    Dim g = Me.CovariantBasis(r, s, t)
    'evaluate shape function derivatives wrt rs at the integration point
    Dim dNr(0 To Me.ThisElement.Etype) As Double
    Dim dNs(0 To Me.ThisElement.Etype) As Double
    Me.ShapeFunctionDerivatives(r, s, dNr, dNs)
    Dim Bl = New LittleMatrix(6, Me.DofsPerNode * Me.ThisElement.Etype)
    ' rowU runs 1 to 2 and rowV from rowU to 3, covering pairs 11, 12, 13, 22 and 23. The 33 row
    ' is never filled, so through-thickness normal strain stays zero.
    For rowU = 1 To 2
      For rowV = rowU To 3
        Dim mapped As Integer = CommonUtilities.ContractTensorIndices(rowU, rowV)
        If mapped < rowFrom Or mapped > rowTo Then Continue For
        For localNodeIter = 1 To Me.ThisElement.Etype
          Dim iStart As Integer = (localNodeIter - 1) * Me.DofsPerNode
          Dim dN As VectorDouble = Me.NodeDirectors(localNodeIter)
          ' Derivative table indexed by direction: 1 is r, 2 is s, and 3 (t) is zero because N has
          ' no t dependence. Index 0 is padding.
          Dim dN123 = {0.0, dNr(localNodeIter), dNs(localNodeIter), 0.0}
          Bl(mapped, iStart + 1) = 0.5 * (dN123(rowU) * g(rowV).X + dN123(rowV) * g(rowU).X)
          Bl(mapped, iStart + 2) = 0.5 * (dN123(rowU) * g(rowV).Y + dN123(rowV) * g(rowU).Y)
          Bl(mapped, iStart + 3) = 0.5 * (dN123(rowU) * g(rowV).Z + dN123(rowV) * g(rowU).Z)
          ' The rotation columns carry g·(θ×d) rewritten as θ·(d×g), giving the components of d×g
          ' times t·h/4·∂N.
          Bl(mapped, iStart + 4) = effectiveThickness / 4 * t * dN123(rowU) * (g(rowV).Z * dN.Y - g(rowV).Y * dN.Z)
          Bl(mapped, iStart + 5) = effectiveThickness / 4 * t * dN123(rowU) * (g(rowV).X * dN.Z - g(rowV).Z * dN.X)
          Bl(mapped, iStart + 6) = effectiveThickness / 4 * t * dN123(rowU) * (g(rowV).Y * dN.X - g(rowV).X * dN.Y)
          ' For a t derivative the rotation term comes from ∂(t·h/2·N)/∂t, which drops t and
          ' leaves N·h/4.
          If rowV = 3 Then
            Bl(mapped, iStart + 4) += effectiveThickness / 4 * N(localNodeIter) * (g(rowU).Z * dN.Y - g(rowU).Y * dN.Z)
            Bl(mapped, iStart + 5) += effectiveThickness / 4 * N(localNodeIter) * (g(rowU).X * dN.Z - g(rowU).Z * dN.X)
            Bl(mapped, iStart + 6) += effectiveThickness / 4 * N(localNodeIter) * (g(rowU).Y * dN.X - g(rowU).X * dN.Y)
          Else
            Bl(mapped, iStart + 4) += effectiveThickness / 4 * t * dN123(rowV) * (g(rowU).Z * dN.Y - g(rowU).Y * dN.Z)
            Bl(mapped, iStart + 5) += effectiveThickness / 4 * t * dN123(rowV) * (g(rowU).X * dN.Z - g(rowU).Z * dN.X)
            Bl(mapped, iStart + 6) += effectiveThickness / 4 * t * dN123(rowV) * (g(rowU).Y * dN.X - g(rowU).X * dN.Y)
          End If
        Next
      Next
    Next
    Return Bl
  End Function

  ''' <summary>
  ''' Rotates a symmetric strain-displacement matrix. Each output row (a,b) sums T(a,i)·T(b,j)·B(ij)
  ''' over all nine i,j, so an off-diagonal tensor row is counted through both (i,j) and (j,i).
  ''' Shear rows 4 to 6 are then doubled to engineering shear.
  ''' </summary>
  Protected Function TransformStrainDisplacementAndDoubleShear(B As LittleMatrix, transform As LittleMatrix) As LittleMatrix
    If UseNative Then Return NativeShell.TransformStrainDisplacementAndDoubleShear(B, transform)

    ' Index 0 is padding. Rows 1 to 6 map to tensor pairs 11, 22, 33, 12, 23 and 13, matching the
    ' UU VV WW UV VW WU order.
    Dim rowToVoigt As Integer() = {0, 1, 2, 3, 1, 2, 1}
    Dim colToVoigt As Integer() = {0, 1, 2, 3, 2, 3, 3}

    Dim Bbar = New LittleMatrix(6, Me.DofsPerNode * Me.ThisElement.Etype)
    For voigtRowIndex = 1 To 6
      Dim tensorRow As Integer = rowToVoigt(voigtRowIndex)
      Dim tensorCol As Integer = colToVoigt(voigtRowIndex)
      For row = 1 To 3
        For col = 1 To 3
          Dim mapped As Integer = CommonUtilities.ContractTensorIndices(row, col)
          Dim transformFactor As Double = transform(tensorRow, row) * transform(tensorCol, col)
          For colBar = 1 To Me.DofsPerNode * Me.ThisElement.Etype
            Bbar(voigtRowIndex, colBar) += B(mapped, colBar) * transformFactor
          Next
        Next
      Next
    Next
    DoubleShearComponents(Bbar)
    Return Bbar
  End Function

  ''' <summary>
  ''' Engineering shear is twice the tensor shear, so rows 4 to 6 are doubled in place.
  ''' </summary>
  Private Sub DoubleShearComponents(B As LittleMatrix)
    For component = 4 To 6
      For col = 1 To Me.ThisElement.Etype * Me.DofsPerNode
        B(component, col) *= 2
      Next
    Next
  End Sub

  ''' <summary>
  ''' Transform entry (a,i) = e_a·g^i maps covariant strain components onto the local Cartesian
  ''' frame, since ε_ab = Σ (e_a·g^i)(e_b·g^j)ε_ij.
  ''' </summary>
  Protected Function TransformContravariantToLocalAndDoubleShear(B As LittleMatrix, r As Double, s As Double, t As Double) As LittleMatrix
    Dim gLower = Me.CovariantBasis(r, s, t)
    Dim gUpper = Me.ContravariantBasis(gLower)
    Dim e = Me.CartesianLocalBasis(r, s, t)
    Dim localToCartTrans = LittleMatrix.FromRowVectors(e(1), e(2), e(3))
    Dim xyToLocalTrans = LittleMatrix.FromColumnVectors(gUpper(1), gUpper(2), gUpper(3))
    Dim localToLocalTrans = localToCartTrans.Times(xyToLocalTrans)
    Return Me.TransformStrainDisplacementAndDoubleShear(B, localToLocalTrans)
  End Function

  ''' <summary>
  ''' Dual basis with g^i·g_j equal to 1 when i=j and 0 otherwise, built from cross products divided
  ''' by the triple product. A flat or degenerate basis makes that product zero and the result
  ''' non-finite.
  ''' </summary>
  Protected Function ContravariantBasis(g As VectorDouble()) As VectorDouble()
    'on entry, g is 1-indexed, an array containing the covariant basis vectors at a point
    Dim gUp(0 To 3) As VectorDouble
    'gUp is filled with elements 1-3, element 0 left at its default
    Dim oneOverJ As Double = 1 / (g(1).Dot(g(2).Cross(g(3))))
    gUp(1) = g(2).Cross(g(3)).Times(oneOverJ)
    gUp(2) = g(3).Cross(g(1)).Times(oneOverJ)
    gUp(3) = g(1).Cross(g(2)).Times(oneOverJ)
    Return gUp
  End Function

  ''' <summary>
  ''' Position w along the director of a point in a ply, measured from the surface that lies
  ''' shellOffset from the material mid-surface. It starts at the bottom of the stack, adds the
  ''' whole plies below, then adds fraction (layerT+1)/2 of this ply. Example: for plies 0.004 and
  ''' 0.006 with shellOffset 0, layer 2 at layerT=-1 gives -0.005+0.004 = -0.001.
  ''' </summary>
  Private ReadOnly Property ShellWCoordinateFromNodeSurface(layerNo As Integer, shellOffset As Double, layerT As Double) As Double
    Get
      Dim mp As MaterialProperties = Me.ThisElement.MaterialNeverNone()
      Dim wCoord As Double = -mp.CalcProp(MaterialProp.ThicknessNoPly, False) / 2 + shellOffset
      For priorLayerNo = 1 To layerNo - 1
        wCoord += mp.ThickNessPlyOrNot(priorLayerNo)
      Next
      wCoord += (layerT + 1.0) / 2 * mp.ThickNessPlyOrNot(layerNo)
      Return wCoord
    End Get
  End Property

  ''' <summary>
  ''' Shell t of a point in a ply. With Offset 0.002 and thickness 0.01, the bottom of the stack is
  ''' at w=-0.003, which is t=-0.4286, and the top is at w=0.007, which is t=1.
  ''' </summary>
  Public Function TCoordinate(layerNo As Integer, layerT As Double) As Double
    'fraction along the swing through the layers, [-1,1]
    Return Me.TCoordinateFromW(Me.ShellWCoordinateFromNodeSurface(layerNo, Me.Offset, layerT))
  End Function

  ''' <summary>
  ''' Divides by half the effective thickness, |Offset|+h/2. The face on the offset side reaches
  ''' t=±1, and the opposite face falls short of -1 or 1.
  ''' </summary>
  Public Function TCoordinateFromW(w As Double) As Double
    'fraction along the swing through the layers, [-1,1]
    Dim h As Double = Me.UniformMaterialThickness()
    Dim roffset As Double = Math.Abs(Me.Offset) + h / 2
    Return w / roffset
  End Function

  ''' <summary>
  ''' bottomTop values -1, 0 and 1 give the bottom of ply 1, the material mid-surface and the top of
  ''' the last ply. Any other value gives 0.
  ''' </summary>
  Public Function TCoordinate(bottomTop As Integer) As Double
    ' With zero offset and zero thickness, TCoordinateFromW would divide 0 by 0, so bottomTop is
    ' returned directly.
    If Me.Offset = 0.0 And Me.UniformMaterialThickness() = 0.0 Then 'degenerate output, e.g. force vector for 3 equal-z nodes
      Return bottomTop
    Else
      Select Case bottomTop
        Case -1
          Return Me.TCoordinate(1, -1.0)
        Case 0
          ' Offset is the w of the material mid-surface, so this gives the mid-surface t. With the
          ' numbers above, 0.002/0.007 = 0.2857, midway between -0.4286 and 1.
          Return Me.TCoordinateFromW(Me.Offset)
        Case 1
          Return Me.TCoordinate(Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot, 1.0)
        Case Else
          Return 0.0
      End Select
    End If
  End Function

  ''' <summary>
  ''' Same measure as the node-surface version with zero offset, so w is measured from the material
  ''' mid-surface.
  ''' </summary>
  Public Function WCoordinateFromMidsurface(layerNo As Integer, layerT As Double) As Double
    Return Me.ShellWCoordinateFromNodeSurface(layerNo, 0, layerT)
  End Function

  ''' <summary>
  ''' Per-ply 6x6 matrix in UU VV WW UV VW WU order. Isotropic, orthotropic and composite materials
  ''' use the orthotropic form, with transverse shear correction 1 for composites and 5/6 otherwise.
  ''' Other material types give Nothing.
  ''' </summary>
  Protected Function ElasticityMatrix(layerNo As Integer) As LittleMatrix
    Dim mp As MaterialProperties = Me.ThisElement.MaterialNeverNone()
    If mp.MechanicalType = MaterialTypeType.Isotropic Or mp.MechanicalType = MaterialTypeType.Orthotropic Or
     mp.GeometricType = MaterialTypeType.Composite Then
      Return Me.OrthotropicElasticityMatrix(mp.PropPlyOrNot(MaterialProp.YoungsModulusU, layerNo),
                                            mp.PropPlyOrNot(MaterialProp.YoungsModulusV, layerNo),
                                            mp.PropPlyOrNot(MaterialProp.PoissonRatioUV, layerNo),
                                            mp.PropPlyOrNot(MaterialProp.ShearModulusUV, layerNo),
                                            mp.PropPlyOrNot(MaterialProp.ShearModulusVW, layerNo),
                                            mp.PropPlyOrNot(MaterialProp.ShearModulusWU, layerNo),
                                            If(mp.GeometricType = MaterialTypeType.Composite, 1.0, 5.0 / 6),
                                            mp.PlyAnglePlyOrNot(layerNo))
    Else
      'properties not found or not suited... no material properties are input for this element
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Plane-stress reduced stiffness rotated by the ply angle in radians. Row and column 3 stay
  ''' zero, so through-thickness normal strain carries no stress. Example: E1=200, E2=100, ν12=0.3
  ''' gives ν21=0.15, Q11=209.4, Q12=31.4 and Q22=104.7.
  ''' </summary>
  Private Function OrthotropicElasticityMatrix(E1 As Double, E2 As Double, nu12 As Double, G12 As Double, G23 As Double, G31 As Double,
                                               shearCorrectionFactor As Double, angle As Double) As LittleMatrix
    Dim mat As New LittleMatrix(6, 6)
    ' Reciprocity gives the minor Poisson ratio from the major one.
    Dim nu21 As Double = nu12 * E2 / E1
    mat(1, 1) = E1 / (1 - nu12 * nu21)
    mat(1, 2) = E1 * nu21 / (1 - nu12 * nu21)
    mat(2, 1) = mat(1, 2)
    mat(2, 2) = E2 / (1 - nu12 * nu21)
    mat(4, 4) = G12
    mat(5, 5) = G23 * shearCorrectionFactor
    mat(6, 6) = G31 * shearCorrectionFactor

    Dim matbar As New LittleMatrix(6, 6)
    Dim cang As Double = Math.Cos(angle)
    Dim sang As Double = Math.Sin(angle)
    ' Only the upper triangle is written here; the symmetry call copies it into the lower
    ' triangle.
    matbar(1, 1) = mat(1, 1) * cang ^ 4 + 2 * (mat(1, 2) + 2 * mat(4, 4)) * cang ^ 2 * sang ^ 2 + mat(2, 2) * sang ^ 4
    matbar(1, 2) = (mat(1, 1) + mat(2, 2) - 4 * mat(4, 4)) * sang ^ 2 * cang ^ 2 + mat(1, 2) * (cang ^ 4 + sang ^ 4)
    matbar(1, 4) = (mat(1, 1) - mat(1, 2) - 2 * mat(4, 4)) * sang * cang ^ 3 + (mat(1, 2) - mat(2, 2) + 2 * mat(4, 4)) * sang ^ 3 * cang
    matbar(2, 2) = mat(1, 1) * sang ^ 4 + 2 * (mat(1, 2) + 2 * mat(4, 4)) * cang ^ 2 * sang ^ 2 + mat(2, 2) * cang ^ 4
    matbar(2, 4) = (mat(1, 1) - mat(1, 2) - 2 * mat(4, 4)) * sang ^ 3 * cang + (mat(1, 2) - mat(2, 2) + 2 * mat(4, 4)) * sang * cang ^ 3
    matbar(4, 4) = (mat(1, 1) + mat(2, 2) - 2 * mat(1, 2) - 2 * mat(4, 4)) * cang ^ 2 * sang ^ 2 + mat(4, 4) * (cang ^ 4 + sang ^ 4)
    ' The transverse shears rotate on their own, mixing the two shear moduli by cos² and sin².
    matbar(5, 5) = mat(5, 5) * cang * cang + mat(6, 6) * sang * sang
    matbar(5, 6) = mat(6, 6) * cang * sang - mat(5, 5) * cang * sang
    matbar(6, 6) = mat(5, 5) * sang * sang + mat(6, 6) * cang * cang

    matbar.EnforceSymmetryFromUpperTriangle()
    Return matbar
  End Function

  ''' <summary>
  ''' Effective thickness is twice |Offset|+h/2, so t=±1 reaches the farther material face on either
  ''' side. With Offset 0.002 and h=0.01 it is 0.014.
  ''' </summary>
  Protected Function UniformEffectiveThickness() As Double
    If Not Me.EffectiveThicknessCache.HasValue Then
      Me.EffectiveThicknessCache = 2 * (Math.Abs(Me.Offset) + Me.UniformMaterialThickness / 2)
    End If
    Return Me.EffectiveThicknessCache.Value
  End Function

  Private Function UniformMaterialThickness() As Double
    Return Me.ThisElement.MaterialNeverNone.CalcProp(MaterialProp.ThicknessNoPly, False)
  End Function

  ''' <summary>
  ''' Triple product g1·(g2×g3). Callers take its absolute value because a left-handed r,s,t frame
  ''' makes it negative.
  ''' </summary>
  Protected Function JacobianDeterminant(r As Double, s As Double, t As Double) As Double
    Dim g = Me.CovariantBasis(r, s, t)
    Return g(1).Dot(g(2).Cross(g(3)))
  End Function

  ''' <summary>
  ''' Derivatives of x = Σ N(x_k + d_k·t·h/2) with respect to r, s and t. g3 has no derivative term
  ''' because N does not depend on t. UseNative chooses between the native and managed paths.
  ''' </summary>
  Public Function CovariantBasis(r As Double, s As Double, t As Double) As VectorDouble()
    'on exit, g is 1-indexed, an array containing 3 VectorDoubles representing the covariant basis vectors at a point
    Dim effectiveThickness = Me.UniformEffectiveThickness()
    If Me.UseNative Then Return Me.NativeShell.CovariantBasis(r, s, t, effectiveThickness)

    'evaluate shape function derivatives wrt rs at the integration point
    Dim dNr(0 To Me.ThisElement.Etype) As Double
    Dim dNs(0 To Me.ThisElement.Etype) As Double
    Me.ShapeFunctionDerivatives(r, s, dNr, dNs)
    Dim N = Me.ShapeFunctions(r, s)

    'calculate basis at this point
    Dim g1 As New VectorDouble
    Dim g2 As New VectorDouble
    Dim g3 As New VectorDouble
    For localNodeIter = 1 To Me.ThisElement.Etype
      Dim x = Me.NodeCoordinates(localNodeIter)
      Dim dN As VectorDouble = Me.NodeDirectors(localNodeIter)
      Dim dNrLocal As Double = dNr(localNodeIter)
      Dim dNsLocal As Double = dNs(localNodeIter)
      g1 = g1.Plus(x.Times(dNrLocal).Plus(dN.Times(t / 2 * dNrLocal * effectiveThickness)))
      g2 = g2.Plus(x.Times(dNsLocal).Plus(dN.Times(t / 2 * dNsLocal * effectiveThickness)))
      g3 = g3.Plus(dN.Times(effectiveThickness / 2 * N(localNodeIter)))
    Next
    ' Index 0 is padding, so callers read g(1) to g(3).
    Dim g(0 To 3) As VectorDouble
    g(0) = New VectorDouble()
    g(1) = g1
    g(2) = g2
    g(3) = g3
    Return g
  End Function

  Public Function DirectorVectorAtNode(localNode As Integer) As VectorDouble
    Return Me.NodeDirectors(localNode)
  End Function

  ''' <summary>
  ''' Director at a face midpoint, found by interpolating the node directors at that face's r,s and
  ''' renormalizing.
  ''' </summary>
  Public Function DirectorVectorAtMidface(faceId As Integer) As VectorDouble
    Dim r, s As Double
    Me.RsAtFaceMidpoint(faceId, r, s)
    Return Me.InterpolatedDirectorVector(r, s)
  End Function

  ''' <summary>
  ''' Returns the interpolated director, not the geometric surface normal.
  ''' </summary>
  Public Function NormalAtRS(r As Double, s As Double) As VectorDouble
    Return InterpolatedDirectorVector(r, s)
  End Function

  ''' <summary>
  ''' Shape-function blend of the node directors, rescaled to unit length.
  ''' </summary>
  Private Function InterpolatedDirectorVector(r As Double, s As Double) As VectorDouble
    Dim N As Double() = Me.ShapeFunctions(r, s)
    Dim normal As New VectorDouble
    For iLocalNode = 1 To Me.ThisElement.Etype
      normal = normal.Plus(Me.NodeDirectors(iLocalNode).Times(N(iLocalNode)))
    Next
    Return normal.Normalized
  End Function

  ''' <summary>
  ''' Unit normal from the cross product of the mid-surface tangents dx/dr and dx/ds. The
  ''' normals-only constructor relies on it.
  ''' </summary>
  Private Function MidsurfaceNormal(r As Double, s As Double) As VectorDouble
    If UseNative Then Return NativeShell.MidsurfaceNormal(r, s)

    Dim dNr(0 To Me.ThisElement.Etype) As Double
    Dim dNs(0 To Me.ThisElement.Etype) As Double
    Me.ShapeFunctionDerivatives(r, s, dNr, dNs)
    Dim dxdr As New VectorDouble
    Dim dxds As New VectorDouble
    For localNodeIter = 1 To Me.ThisElement.Etype
      Dim x = Me.NodeCoordinates(localNodeIter)
      dxdr = dxdr.Plus(x.Times(dNr(localNodeIter)))
      dxds = dxds.Plus(x.Times(dNs(localNodeIter)))
    Next
    Return dxdr.Cross(dxds).Normalized

  End Function

  ''' <summary>
  ''' Local frame: e3 is the interpolated director, e1 is the pose's preset vector projected onto
  ''' the plane normal to e3, and e2 = e3×e1. t is accepted, but the frame does not change with it;
  ''' index 0 is padding.
  ''' </summary>
  Protected Function CartesianLocalBasis(r As Double, s As Double, t As Double) As VectorDouble()
    Dim eZ As VectorDouble = Me.InterpolatedDirectorVector(r, s)
    Dim eX As VectorDouble = Me.ShellUAxis(eZ, Me.ThisElement.Shape)
    Dim eY As VectorDouble = eZ.Cross(eX)
    Dim e(0 To 3) As VectorDouble
    e(0) = New VectorDouble()
    e(1) = eX
    e(2) = eY
    e(3) = eZ
    Return e
  End Function

  Private Function ShellUAxis(localZ As VectorDouble, shape As ShapeType) As VectorDouble
    Dim preset As VectorDouble = Me.Pose.ShellDefiningVector(Me.NodeCoordinates, shape)

    ' For a unit z, (z×p)×z equals p minus its component along z, so eX is the in-plane part of
    ' the preset vector before normalizing.
    Dim eX As VectorDouble = localZ.Cross(preset).Cross(localZ)
    eX.Normalize()
    Return eX
  End Function

  Public Function CartesianLocalBasisAtMidpoint() As VectorDouble()
    Return Me.CartesianLocalBasis(Me.MidPointRS, Me.MidPointRS, 0.0)
  End Function

  ''' <summary>
  ''' Maps parametric r,s,t to space by blending each node's point at t along its director.
  ''' </summary>
  Protected Function RstToXyz(r As Double, s As Double, t As Double) As VectorDouble
    Dim N = Me.ShapeFunctions(r, s)
    Dim xyz As New VectorDouble
    For node = 1 To Me.ThisElement.Etype
      xyz = xyz.Plus(Me.NodeTtoXyz(node, t).Times(N(node)))
    Next
    Return xyz
  End Function

  ''' <summary>
  ''' Point at distance t·h/2 from the node along its director, where h is the effective thickness.
  ''' For example, t=1 with h=0.014 moves the point 0.007.
  ''' </summary>
  Private Function NodeTtoXyz(localNode As Integer, t As Double) As VectorDouble
    Dim defnPoint As VectorDouble = Me.NodeCoordinates(localNode)
    Dim effectiveThickness As Double = Me.UniformEffectiveThickness()
    Dim dN As VectorDouble = Me.NodeDirectors(localNode)
    Return defnPoint.Plus(dN.Times(t / 2 * effectiveThickness))
  End Function

#End Region

  ''' <summary>
  ''' Builds the 6·Etype dof vector in translation-then-rotation order per node, leaving index 0
  ''' unused. It then multiplies that vector by the requested rows of the strain-displacement
  ''' matrix.
  ''' </summary>
  Private Function StrainAtPoint(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), r As Double, s As Double, t As Double,
                                 terms As StrainTerms) As Vector6
    'returns dof order [UU VV WW UV VW WU]

    Dim Bbar As LittleMatrix = Me.StrainDisplacementMatrix(r, s, t, terms)
    Dim array(0 To Me.DofsPerNode * Me.ThisElement.Etype) As Double
    For localNode = 1 To Me.ThisElement.Etype
      array((localNode - 1) * Me.DofsPerNode + 1) = nodeDisplacements(localNode).X
      array((localNode - 1) * Me.DofsPerNode + 2) = nodeDisplacements(localNode).Y
      array((localNode - 1) * Me.DofsPerNode + 3) = nodeDisplacements(localNode).Z
      array((localNode - 1) * Me.DofsPerNode + 4) = nodeRotations(localNode).X
      array((localNode - 1) * Me.DofsPerNode + 5) = nodeRotations(localNode).Y
      array((localNode - 1) * Me.DofsPerNode + 6) = nodeRotations(localNode).Z
    Next
    Return Vector6.From1BasedArray(Bbar.TimesVector(array))
  End Function

  ''' <summary>
  ''' Local nodal strains rotated to global axes; True selects the multiplier 2 used for the strain
  ''' shears.
  ''' </summary>
  Public Function StrainGlobalAtNodes(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), t As Double) As Vector6()
    Dim local = Me.StrainLocalAtNodes(nodeDisplacements, nodeRotations, t)
    Return Me.TransformLocalToGlobal(local, t, True)
  End Function

  ''' <summary>
  ''' The layer point is converted to shell t so that the rotation uses the frame at that depth.
  ''' </summary>
  Public Function StressGlobalAtNodes(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), elementTemperatureDiffs As Double(),
                                      layerNo As Integer, layerT As Double) As Vector6()
    Dim local As Vector6() = Me.StressLocalAtNodes(nodeDisplacements, nodeRotations, elementTemperatureDiffs, layerNo, layerT)
    Return Me.TransformLocalToGlobal(local, Me.TCoordinate(layerNo, layerT), False)
  End Function

  ''' <summary>
  ''' At each node, the local frame columns e1, e2 and e3 form the rotation applied to that node's
  ''' tensor. mult is 2 when shear2 is set and 1 otherwise.
  ''' </summary>
  Public Function TransformLocalToGlobal(localVectors As Vector6(), t As Double, shear2 As Boolean) As Vector6()
    Dim globalVectors = New Vector6(Me.ThisElement.Etype) {}
    Dim mult As Double = If(shear2, 2, 1)
    For localNode = 1 To Me.ThisElement.Etype
      Dim r, s As Double
      Me.RsAtNode(localNode, r, s)
      Dim e() = Me.CartesianLocalBasis(r, s, t)
      Dim trans As New LittleMatrix(3, 3)
      trans.ColumnVector(1) = e(1)
      trans.ColumnVector(2) = e(2)
      trans.ColumnVector(3) = e(3)
      globalVectors(localNode) = localVectors(localNode).Transform(trans, mult, False)
    Next
    Return globalVectors
  End Function

  ''' <summary>
  ''' Nodal stress at a point in a ply: mechanical strain, with the thermal part removed, times that
  ''' ply's elasticity matrix.
  ''' </summary>
  Public Function StressLocalAtNodes(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), elementTemperatureDiffs As Double(),
                                     layerNo As Integer, layerT As Double) As Vector6()
    Dim strains = New Vector6(Me.ThisElement.Etype) {}
    Dim t As Double = Me.TCoordinate(layerNo, layerT)
    strains = Me.MechanicalStrainLocalAtNodes(nodeDisplacements, nodeRotations, elementTemperatureDiffs, t)
    Dim ret = New Vector6(Me.ThisElement.Etype) {}
    For node = 1 To Me.ThisElement.Etype
      Dim e = strains(node)
      ret(node) = Vector6.From1BasedArray(Me.ElasticityMatrix(layerNo).TimesVector(e.ToArray))
    Next
    Return ret
  End Function

  ''' <summary>
  ''' Stress at one surface point from in-layer strain only, after subtracting the thermal strain at
  ''' the same point.
  ''' </summary>
  Private Function StressMembraneLocalAtPoint(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), thermalDisplacements As VectorDouble(),
                                              temperatures As TemperatureField, r As Double, s As Double, layerNo As Integer, layerT As Double) As Vector6
    Dim t As Double = Me.TCoordinate(layerNo, layerT)
    Dim strain As Vector6 = Me.StrainAtPoint(nodeDisplacements, nodeRotations, r, s, t, StrainTerms.InLayer)
    Dim tinyStrain As Vector6 = Me.ThermalStrain(thermalDisplacements, temperatures, r, s, t, StrainTerms.InLayer)

    Dim strainMechanical = strain.Minus(tinyStrain)
    Dim stress = Me.ElasticityMatrix(layerNo).TimesVector(strainMechanical.ToArray)
    Return Vector6.From1BasedArray(stress)
  End Function

#Region "Thermal"

  ''' <summary>
  ''' Equivalent thermal load ∫B^T·D·ε_th dV, summed over plies, surface points and two through-ply
  ''' points, using both in-layer and shear thermal strain.
  ''' </summary>
  Public Function ThermalLoadVector(elementTemperatureDiffs As Double()) As Double()
    Dim temperatures = New TemperatureField(elementTemperatureDiffs, AddressOf Me.ReduceTemperatureOrder, AddressOf Me.ReducedTemperaturesLinear)
    Dim thermalDisplacements = Me.CalcThermalDisplacements(temperatures)
    Dim vector = New LittleMatrix(Me.DofsPerNode * Me.ThisElement.Etype, 1)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim D = Me.ElasticityMatrix(layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2

          Dim Bbar = Me.StrainDisplacementMatrix(r, s, t, StrainTerms.InLayer Or StrainTerms.Shear)
          Dim BtExD = New LittleMatrix(Me.DofsPerNode * Me.ThisElement.Etype, 6)
          BtExD.MatrixMatrixMultiply(Bbar, D, 1, True, False)
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, t)
          Dim epsTAtPoint = New LittleMatrix(Me.ThermalStrain(thermalDisplacements, temperatures, r, s, t, StrainTerms.InLayer Or StrainTerms.Shear))
          ' Accumulates (B^T·D)·ε_th scaled by the volume factor into the single-column result.
          vector.MatrixMatrixMultiply(BtExD, epsTAtPoint, Math.Abs(jacobian) * integrationPointWeight * layerTWeight, False, False)
        Next
      Next
    Next
    Return vector.Column(1)
  End Function

  ''' <summary>
  ''' Sum of N_k·value_k; valuesAtNodes is read 1-based.
  ''' </summary>
  Public Function Interpolate(valuesAtNodes As Double(), r As Double, s As Double) As Double
    Dim shapeFns As Double() = Me.ShapeFunctions(r, s)
    Dim value As Double = 0
    For localNode = 1 To Me.ThisElement.Etype
      value += shapeFns(localNode) * valuesAtNodes(localNode)
    Next
    Return value
  End Function

  ''' <summary>
  ''' Displacements of free expansion under the average temperature. Each node's point, moved by
  ''' Offset along its director, is expressed in the midpoint local frame, scaled by diag(αu, αv,
  ''' mean α) times the average, and rotated back. Because the field is linear in position, its
  ''' strain is a uniform α·ΔT. Example: αu=1e-5, αv=2e-5, average 10 and local point (1,2,0) give
  ''' local displacement (1e-4, 4e-4, 0).
  ''' </summary>
  Protected Function CalcThermalDisplacements(temperatures As TemperatureField) As VectorDouble()
    Dim gRst = Me.CartesianLocalBasisAtMidpoint()
    Dim R = LittleMatrix.FromColumnVectors(gRst)
    Dim Din = New LittleMatrix(3, 3)
    Din(1, 1) = Me.ThisElement.MaterialNeverNone().CalcProp(MaterialProp.ThermalExpansionCoeffU, False)
    Din(1, 2) = 0.0
    Din(2, 1) = Din(1, 2)
    Din(2, 2) = Me.ThisElement.MaterialNeverNone().CalcProp(MaterialProp.ThermalExpansionCoeffV, False)
    ' The normal direction uses the mean of the two in-plane coefficients.
    Din(3, 3) = (Din(1, 1) + Din(2, 2)) / 2
    Dim thermalNodeDisplacements = New VectorDouble(Me.ThisElement.Etype) {}
    For localNode = 1 To Me.ThisElement.Etype
      Dim xyzi As VectorDouble = Me.ThisElement.GetCoordinatesNonDeformed(localNode, Nothing)
      ' The point is moved onto the material mid-surface, where Offset places it along the
      ' director.
      xyzi = xyzi.Plus(Me.NodeDirectors(localNode).Times(Me.Offset))
      ' R^T maps global coordinates into the midpoint local frame, and R maps them back.
      Dim rstVec As VectorDouble = R.TransposeTimes(xyzi)
      Dim coordsThermal As VectorDouble = Din.Times(rstVec).Times(temperatures.Average)
      thermalNodeDisplacements(localNode) = R.Times(coordsThermal)
    Next
    Return thermalNodeDisplacements
  End Function

  ''' <summary>
  ''' Strain of the uniform thermal displacements with zero rotations, plus α times the interpolated
  ''' deviation from the average for UU and VV only.
  ''' </summary>
  Protected Function ThermalStrain(thermalDisplacements As VectorDouble(), temperatures As TemperatureField, r As Double, s As Double,
                                   t As Double, terms As StrainTerms) As Vector6
    'strain from the uniform thermal displacements plus the direct strain of the temperature nonuniformity
    Dim zeroDisplacement(0 To Me.ThisElement.Etype) As VectorDouble
    Dim totalThermalStrains As Vector6 = Me.StrainAtPoint(thermalDisplacements, zeroDisplacement, r, s, t, terms)
    'only normal components
    Dim averageFromNodes As Double = Me.Interpolate(temperatures.Nonuniformity, r, s)
    ' The nonuniform part has no shear and no through-thickness component.
    Dim linearThermalStrain As New Vector6()
    linearThermalStrain.UU = averageFromNodes * Me.ThisElement.MaterialNeverNone().CalcProp(MaterialProp.ThermalExpansionCoeffU, False)
    linearThermalStrain.VV = averageFromNodes * Me.ThisElement.MaterialNeverNone().CalcProp(MaterialProp.ThermalExpansionCoeffV, False)
    Return totalThermalStrains.Plus(linearThermalStrain)
  End Function

#End Region

#Region "Drill"

  ''' <summary>
  ''' Penalty on the difference between each node's rotation about its director and the in-plane
  ''' rotation implied by its two neighbours' translations. The spring constant is 1e-11 times the
  ''' approximate area times Σ min(Eu, Ev, Guv)·ply thickness.
  ''' </summary>
  Protected Function DrillingSpringMatrix() As LittleMatrix
    Dim drillSpring = New LittleMatrix(Me.DofsPerNode * Me.ThisElement.Etype, Me.DofsPerNode * Me.ThisElement.Etype)
    'first, total stiffness of the element
    Dim E As Double = 0.0
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim Exx As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.YoungsModulusU, layerNo)
      Dim Eyy As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.YoungsModulusV, layerNo)
      Dim Gxy As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.ShearModulusUV, layerNo)
      E += Math.Min(Math.Min(Exx, Eyy), Gxy) *
           Me.ThisElement.MaterialNeverNone.ThickNessPlyOrNot(layerNo)
    Next
    Dim A As Double = Me.AreaApproximate
    Dim springConstant As Double = 0.00000000001 * E * A

    For localNode = 1 To Me.ThisElement.Etype
      Dim matrixL As New LittleMatrix(1, Me.DofsPerNode * Me.ThisElement.Etype)

      Dim dN As VectorDouble = Me.NodeDirectors(localNode)
      Dim la As Integer = localNode - 1
      ' Neighbours are the previous and next local nodes, wrapping around. With 4 nodes, node 1
      ' pairs with 4 and 2, and node 4 pairs with 3 and 1.
      If la < 1 Then la = Me.ThisElement.Etype
      Dim lb As Integer = (localNode) Mod Me.ThisElement.Etype + 1
      Dim X As VectorDouble = Me.NodeCoordinates(localNode)
      Dim XminusXa As VectorDouble = Me.NodeCoordinates(la).Minus(X)
      Dim XminusXb As VectorDouble = Me.NodeCoordinates(lb).Minus(X)
      'dN x (Xa - X)/(2|Xa-X|^2) * ra
      Dim dNxXminusXa = dN.Cross(XminusXa)
      ' afactor·(ua−u) = (d×(Xa−X))·(ua−u)/(2|Xa−X|²), which is half the rotation of edge X→Xa
      ' about d. Together with the b edge, the two halves give the mean edge rotation.
      Dim scaleAMiddle As Double = 1 / (2 * XminusXa.MagnitudeSquared)
      Dim afactor As VectorDouble = dNxXminusXa.Times(scaleAMiddle)
      Dim ia As Integer = (la - 1) * Me.DofsPerNode
      matrixL(1, ia + 1) = -afactor.X
      matrixL(1, ia + 2) = -afactor.Y
      matrixL(1, ia + 3) = -afactor.Z
      'dN x (Xb - X)/(2|Xb-X|^2) * rb
      Dim dNxXminusXb = dN.Cross(XminusXb)
      Dim scaleBMiddle As Double = 1 / (2 * XminusXb.MagnitudeSquared)
      Dim bfactor As VectorDouble = dNxXminusXb.Times(scaleBMiddle)
      Dim ib As Integer = (lb - 1) * Me.DofsPerNode
      matrixL(1, ib + 1) = -bfactor.X
      matrixL(1, ib + 2) = -bfactor.Y
      matrixL(1, ib + 3) = -bfactor.Z
      'translations for middle
      Dim mif As Integer = (localNode - 1) * Me.DofsPerNode
      ' The node's own translations enter with the opposite sign, because the edge rotations
      ' depend on ua−u and ub−u. Its rotation dofs then enter as d·θ.
      Dim midfactor As VectorDouble = afactor.Plus(bfactor)
      matrixL(1, mif + 1) = midfactor.X
      matrixL(1, mif + 2) = midfactor.Y
      matrixL(1, mif + 3) = midfactor.Z
      'rotations for middle
      matrixL(1, mif + 4) = dN.X
      matrixL(1, mif + 5) = dN.Y
      matrixL(1, mif + 6) = dN.Z

      ' Accumulates k·L^T·L, so the energy is k/2 times the square of d·θ minus the mean edge
      ' rotation.
      drillSpring.MatrixMatrixMultiply(matrixL, matrixL, springConstant, True, False)
    Next
    Return drillSpring
  End Function

#End Region

#Region "Grid Post Processing"

  ''' <summary>
  ''' In-layer strains come from the in-layer point set and the transverse shears VW and WU from
  ''' their own set. Each set is extrapolated to the nodes, and the shear results overwrite those
  ''' two components.
  ''' </summary>
  Public Function StrainLocalAtNodes(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(), t As Double) As Vector6()

    Dim localStrainAtNodes As Vector6() = Nothing
    Dim strainInLayerAtGp = New Vector6(Me.InLayerStrainPoints.NumPoints) {}
    For gp = 1 To Me.InLayerStrainPoints.NumPoints
      strainInLayerAtGp(gp) = Me.StrainAtPoint(nodeDisplacements, nodeRotations, Me.InLayerStrainPoints.R(gp), Me.InLayerStrainPoints.S(gp),
                                               t, StrainTerms.InLayer)
    Next
    localStrainAtNodes = Me.InLayerStrainPoints.ExtrapolateToNodes(Me.ThisElement.Shape, strainInLayerAtGp)

    Dim gpTransverseShearOnly = New Vector6(Me.TransverseShearStrainPoints.NumPoints) {}
    For gp = 1 To Me.TransverseShearStrainPoints.NumPoints
      gpTransverseShearOnly(gp) = Me.StrainAtPoint(nodeDisplacements, nodeRotations, Me.TransverseShearStrainPoints.R(gp),
                                                   Me.TransverseShearStrainPoints.S(gp), t, StrainTerms.Shear)
    Next
    ' Only VW and WU are taken from the shear extrapolation; its other components are discarded.
    Dim transverse As Vector6() = Me.TransverseShearStrainPoints.ExtrapolateToNodes(Me.ThisElement.Shape, gpTransverseShearOnly)
    For node = 1 To Me.ThisElement.Etype
      localStrainAtNodes(node).VW = transverse(node).VW
      localStrainAtNodes(node).WU = transverse(node).WU
    Next
    Return localStrainAtNodes
  End Function

  ''' <summary>
  ''' Uses the same two-set scheme as StrainLocalAtNodes, with thermal strain subtracted at every
  ''' sampling point before extrapolation.
  ''' </summary>
  Public Function MechanicalStrainLocalAtNodes(nodeDisplacements As VectorDouble(), nodeRotations As VectorDouble(),
                                               elementTemperatureDiffs As Double(), t As Double) As Vector6()
    'same as strain except for removing components that don't push the material
    Dim temperatures = New TemperatureField(elementTemperatureDiffs, AddressOf Me.ReduceTemperatureOrder, AddressOf Me.ReducedTemperaturesLinear)
    Dim thermalDisplacements = Me.CalcThermalDisplacements(temperatures)
    Dim localStrainAtNodes As Vector6() = Nothing
    'interpolate strains directly along the surface for stress calculations
    Dim strainsNoTemp(0 To Me.InLayerStrainPoints.NumPoints) As Vector6
    Dim strainsGp(0 To Me.InLayerStrainPoints.NumPoints) As Vector6
    For gp = 1 To Me.InLayerStrainPoints.NumPoints
      Dim r As Double = Me.InLayerStrainPoints.R(gp)
      Dim s As Double = Me.InLayerStrainPoints.S(gp)
      strainsNoTemp(gp) = Me.StrainAtPoint(nodeDisplacements, nodeRotations, r, s, t, StrainTerms.InLayer)
      Dim thermal = Me.ThermalStrain(thermalDisplacements, temperatures, r, s, t, StrainTerms.InLayer)
      strainsGp(gp) = strainsNoTemp(gp).Minus(thermal)
    Next
    localStrainAtNodes = Me.InLayerStrainPoints.ExtrapolateToNodes(Me.ThisElement.Shape, strainsGp)

    Dim strainTransverseNoTemp(0 To Me.TransverseShearStrainPoints.NumPoints) As Vector6
    Dim strainTransverseGp(0 To Me.InLayerStrainPoints.NumPoints) As Vector6
    For gp = 1 To Me.TransverseShearStrainPoints.NumPoints
      Dim r As Double = Me.TransverseShearStrainPoints.R(gp)
      Dim s As Double = Me.TransverseShearStrainPoints.S(gp)
      strainTransverseNoTemp(gp) = Me.StrainAtPoint(nodeDisplacements, nodeRotations, r, s, t, StrainTerms.Shear)
      Dim thermal = Me.ThermalStrain(thermalDisplacements, temperatures, r, s, t, StrainTerms.Shear)
      strainTransverseGp(gp) = strainTransverseNoTemp(gp).Minus(thermal)
    Next
    Dim transverse As Vector6() = Me.TransverseShearStrainPoints.ExtrapolateToNodes(Me.ThisElement.Shape, strainTransverseGp)
    For node = 1 To Me.ThisElement.Etype
      localStrainAtNodes(node).VW = transverse(node).VW
      localStrainAtNodes(node).WU = transverse(node).WU
    Next

    Return localStrainAtNodes
  End Function

#End Region

#Region "Element Sizes"

  ''' <summary>
  ''' Area of the corner triangle of face 5, as half the magnitude of the edge cross product.
  ''' Midside nodes are ignored.
  ''' </summary>
  Protected Function AreaApproximateTri() As Double
    Dim face = Me.ThisElement.Face(5)
    Dim a As Integer = face.FaceNodeFromCornerNode(1)
    Dim b As Integer = face.FaceNodeFromCornerNode(2)
    Dim c As Integer = face.FaceNodeFromCornerNode(3)
    Dim ab As VectorDouble = Me.NodeCoordinates(b).Minus(Me.NodeCoordinates(a))
    ab = ab.Cross(Me.NodeCoordinates(c).Minus(Me.NodeCoordinates(a)))
    Return ab.Magnitude / 2
  End Function

  ''' <summary>
  ''' Splits the corner quadrilateral into triangles a-b-d and c-b-d and adds their areas.
  ''' </summary>
  Protected Function AreaApproximateQuad() As Double
    Dim face = Me.ThisElement.Face(5)
    Dim a As Integer = face.FaceNodeFromCornerNode(1)
    Dim b As Integer = face.FaceNodeFromCornerNode(2)
    Dim c As Integer = face.FaceNodeFromCornerNode(3)
    Dim d As Integer = face.FaceNodeFromCornerNode(4)
    Dim ab As VectorDouble = Me.NodeCoordinates(b).Minus(Me.NodeCoordinates(a))
    ab = ab.Cross(Me.NodeCoordinates(d).Minus(Me.NodeCoordinates(a)))
    Dim area As Double = ab.Magnitude / 2
    ab = Me.NodeCoordinates(b).Minus(Me.NodeCoordinates(c))
    ab = ab.Cross(Me.NodeCoordinates(d).Minus(Me.NodeCoordinates(c)))
    area += ab.Magnitude / 2
    Return area
  End Function

#End Region

  ''' <summary>
  ''' Every node gets the plain average, returned in a 1-based array. For example, 10, 20 and 30
  ''' give 20 at each node.
  ''' </summary>
  Protected Function ReducedTemperaturesLinear(elementTemperatureDiffs As Double()) As Double()
    Dim average As Double = 0
    For localNode = 1 To Me.ThisElement.Etype
      average += elementTemperatureDiffs(localNode) / Me.ThisElement.Etype
    Next
    Dim temperatures As Double() = New Double(Me.ThisElement.Etype) {}
    For localNode = 1 To Me.ThisElement.Etype
      temperatures(localNode) = average
    Next
    Return temperatures
  End Function

  ''' <summary>
  ''' Corner nodes keep their values, and each other node takes the mean of its numeric neighbours,
  ''' wrapping at Etype. This relies on each midside node sitting between its two corners in local
  ''' numbering.
  ''' </summary>
  Protected Function ReducedTemperaturesQuadratic(elementTemperatureDiffs As Double()) As Double()
    'average the two nodes for midside nodes
    Dim temperatures As Double() = New Double(Me.ThisElement.Etype) {}
    For localNode = 1 To Me.ThisElement.Etype
      If Me.ThisElement.IsCorner(localNode) Then
        temperatures(localNode) = elementTemperatureDiffs(localNode)
      Else
        ' Example with 8 nodes: node 2 averages nodes 1 and 3, and node 8 averages nodes 7 and 1.
        Dim neighborA As Integer = ((localNode - 1) - 1) Mod Me.ThisElement.Etype + 1
        Dim neighborB As Integer = ((localNode + 1) - 1) Mod Me.ThisElement.Etype + 1
        temperatures(localNode) = (elementTemperatureDiffs(neighborA) + elementTemperatureDiffs(neighborB)) / 2
      End If
    Next
    Return temperatures
  End Function

#Region "Body force"

  ''' <summary>
  ''' Consistent nodal forces N·f·dV plus moments (d·t·h/2)×f·N·dV, where the lever arm runs from
  ''' the node to the point along the director. A per-volume delegate takes precedence; otherwise
  ''' the per-mass one is scaled by ply density.
  ''' </summary>
  Public Function BodyForceLoadVector(forcePerVolume As DelegateVectorToVector, forcePerMass As DelegateVectorToVector) As Double()
    Dim loadVector(0 To Me.DofsPerNode * Me.ThisElement.Etype) As Double
    ' Mid-surface t, used for Jacobians when the shell is not SuperThick.
    Dim t As Double = Me.TCoordinate(0)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim rho As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.FirstDensity, layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        Dim N As Double() = Me.ShapeFunctions(r, s)
        For layerGP = -1 To 1 Step 2
          Dim tLayer As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2

          ' The force position always uses the true through-ply t, even when the Jacobian uses the
          ' mid-surface.
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, tLayer, t))
          Dim xPt As VectorDouble = Me.RstToXyz(r, s, tLayer)
          For localNode = 1 To Me.ThisElement.Etype
            Dim contributionFactor As Double = Math.Abs(jacobian) * integrationPointWeight * layerTWeight * N(localNode)
            Dim forceVector As VectorDouble
            If forcePerVolume IsNot Nothing Then
              forceVector = forcePerVolume(xPt)
            Else
              forceVector = forcePerMass(xPt).Times(rho)
            End If
            loadVector((localNode - 1) * Me.DofsPerNode + 1) += forceVector.X * contributionFactor
            loadVector((localNode - 1) * Me.DofsPerNode + 2) += forceVector.Y * contributionFactor
            loadVector((localNode - 1) * Me.DofsPerNode + 3) += forceVector.Z * contributionFactor
            'equivalent moments from shell offset
            Dim moments As VectorDouble = Me.NodeDirectors(localNode).Times(tLayer * Me.UniformEffectiveThickness / 2).Cross(forceVector)
            ' Moment rows 4 to 6 receive the offset moment of the same weighted force.
            loadVector((localNode - 1) * Me.DofsPerNode + 4) += moments.X * contributionFactor
            loadVector((localNode - 1) * Me.DofsPerNode + 5) += moments.Y * contributionFactor
            loadVector((localNode - 1) * Me.DofsPerNode + 6) += moments.Z * contributionFactor
          Next
        Next
      Next
    Next
    Return loadVector
  End Function

  ''' <summary>
  ''' Two-point integration over the full thickness, from the bottom to the top of the stack rather
  ''' than ply by ply.
  ''' </summary>
  Public Function Volume() As Double
    ' Zero material thickness returns 0 immediately.
    If Me.UniformMaterialThickness() = 0 Then Return 0 'midface
    Dim volume0 As Double = 0.0
    Dim tCoordBot As Double = Me.TCoordinate(-1)
    Dim tCoordMid As Double = Me.TCoordinate(0)
    Dim tCoordTop As Double = Me.TCoordinate(1)
    For point = 1 To Me.IntegrationPoints.NumPoints
      Dim r As Double = Me.IntegrationPoints.R(point)
      Dim s As Double = Me.IntegrationPoints.S(point)
      Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
      For layerGP = -1 To 1 Step 2
        Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
        Dim layerTWeight As Double = 1.0
        layerTWeight *= (tCoordTop - tCoordBot) / 2
        Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, t, tCoordMid))
        volume0 += Math.Abs(jacobian) * integrationPointWeight * layerTWeight
      Next
    Next
    Return volume0
  End Function

  ''' <summary>
  ''' Volume-weighted mean position over the same points as Volume, divided by Volume.
  ''' </summary>
  Public Function Centroid() As VectorDouble
    Dim centerCg As New VectorDouble
    Dim tCoordBot As Double = Me.TCoordinate(-1)
    Dim tCoordMid As Double = Me.TCoordinate(0)
    Dim tCoordTop As Double = Me.TCoordinate(1)
    For point = 1 To Me.IntegrationPoints.NumPoints
      Dim r As Double = Me.IntegrationPoints.R(point)
      Dim s As Double = Me.IntegrationPoints.S(point)
      Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
      For layerGP = -1 To 1 Step 2
        Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
        Dim layerTWeight As Double = 1.0
        layerTWeight *= (tCoordTop - tCoordBot) / 2
        Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, t, tCoordMid))
        centerCg = centerCg.Plus(Me.RstToXyz(r, s, t).Times(Math.Abs(jacobian) * integrationPointWeight * layerTWeight))
      Next
    Next
    Return centerCg.Times(1 / Me.Volume)
  End Function

  ''' <summary>
  ''' Density-weighted mean position, summed ply by ply.
  ''' </summary>
  Public Function CenterOfMass() As VectorDouble
    Dim totalM As Double = Mass()
    ' Zero total mass falls back to the geometric centroid.
    If totalM = 0 Then Return Centroid()

    'overall mass centroid is sum of each layer centroid weighted by layer mass
    Dim totalMx As New VectorDouble
    Dim tCoordMid As Double = Me.TCoordinate(0)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim rho As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.FirstDensity, layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, t, tCoordMid))
          totalMx = totalMx.Plus(Me.RstToXyz(r, s, t).Times(rho * Math.Abs(jacobian) * integrationPointWeight * layerTWeight))
        Next
      Next
    Next
    Return totalMx.Times(1 / totalM)
  End Function

  ''' <summary>
  ''' Sum of ρ·|J|·w over plies and points; zero thickness returns 0 at once.
  ''' </summary>
  Public Function Mass() As Double
    If Me.UniformMaterialThickness() = 0 Then Return 0 'midface
    Dim totalM As Double = 0
    Dim tCoordMid As Double = Me.TCoordinate(0)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim rho As Double = Me.ThisElement.MaterialNeverNone.PropPlyOrNot(MaterialProp.FirstDensity, layerNo)
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, t, tCoordMid))
          totalM += rho * Math.Abs(jacobian) * integrationPointWeight * layerTWeight
        Next
      Next
    Next
    Return totalM
  End Function

#End Region

#Region "Heat transfer"

  ''' <summary>
  ''' Computes ∫B^T·k·B dV with B the 2-row in-plane gradient matrix. Conductivity is therefore read
  ''' as a 2x2 local tensor, and there is no through-thickness conduction.
  ''' </summary>
  Public Function ConductanceMatrix(conductivity As LittleMatrix) As ElementMatrix
    'surface conductivities scale with thickness
    Dim cond = New LittleMatrix(Me.ThisElement.Etype, Me.ThisElement.Etype)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        For layerGP = -1 To 1 Step 2
          Dim t As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2
          Dim Bbar = Me.GradientMatrixLocal(r, s, t)
          Dim KTimesB = New LittleMatrix(Me.ThisElement.Etype, 2)
          KTimesB.MatrixMatrixMultiply(Bbar, conductivity, 1, True, False)
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, t)
          cond.MatrixMatrixMultiply(KTimesB, Bbar, Math.Abs(jacobian) * integrationPointWeight * layerTWeight, False, False)
        Next
      Next
    Next
    Return New ElementMatrix(Me.ThisElement.Dofs, Me.ThisElement.Links, cond, Nothing)
  End Function

  ''' <summary>
  ''' Global gradient ∇N = g^1·∂N/∂r + g^2·∂N/∂s, with no t term since N does not vary with t. It is
  ''' rotated into the local frame by rows e1 to e3, and only the u and v rows are kept.
  ''' </summary>
  Private Function GradientMatrixLocal(r As Double, s As Double, t As Double) As LittleMatrix
    Dim Bbar = New LittleMatrix(3, Me.ThisElement.Etype)
    Dim gUpper = Me.ContravariantBasis(Me.CovariantBasis(r, s, t))
    'evaluate shape functions derivatives wrt rs at the integration point
    Dim dNr(0 To Me.ThisElement.Etype) As Double
    Dim dNs(0 To Me.ThisElement.Etype) As Double
    Me.ShapeFunctionDerivatives(r, s, dNr, dNs)
    For localNodeIter = 1 To Me.ThisElement.Etype
      Bbar(1, localNodeIter) = gUpper(1).X * dNr(localNodeIter) + gUpper(2).X * dNs(localNodeIter)
      Bbar(2, localNodeIter) = gUpper(1).Y * dNr(localNodeIter) + gUpper(2).Y * dNs(localNodeIter)
      Bbar(3, localNodeIter) = gUpper(1).Z * dNr(localNodeIter) + gUpper(2).Z * dNs(localNodeIter)
    Next

    Dim gRst() = Me.CartesianLocalBasis(r, s, t)
    Dim eExGbar As LittleMatrix = LittleMatrix.FromRowVectors(gRst(1), gRst(2), gRst(3))

    Dim gradientLocal = New LittleMatrix(3, Me.ThisElement.Etype)
    gradientLocal.MatrixMatrixMultiply(eExGbar, Bbar, 1, False, False)

    Dim cxy = New LittleMatrix(2, Me.ThisElement.Etype)
    For row = 1 To 2
      For localNodeIter = 1 To Me.ThisElement.Etype
        cxy(row, localNodeIter) = gradientLocal(row, localNodeIter)
      Next
    Next

    Return cxy
  End Function

  ''' <summary>
  ''' Flux −k·∇T in local u,v at each node, evaluated at each ply's mid t, rotated to global and
  ''' weighted by the ply's share of the total thickness; a single ply gets weight 1.
  ''' </summary>
  Public Function FluxGlobalAtNodes(nodeValues As Double(), conductivity As LittleMatrix) As VectorDouble()
    'calculate heat flux at each node of each layer, weighted by layer thickness
    Dim fluxAtNodes(0 To Me.ThisElement.Etype) As VectorDouble

    Dim k As New LittleMatrix(2, 2)
    For row = 1 To 2
      For col = 1 To 2
        k(row, col) = conductivity(row, col)
      Next
    Next

    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim t As Double = Me.TCoordinate(layerNo, 0.0)
      ' The ply weights sum to 1 when ply thicknesses add up to the total thickness.
      Dim weight As Double = Me.ThisElement.MaterialNeverNone.ThickNessPlyOrNot(layerNo) / Me.UniformMaterialThickness()
      'average contribution from each layer by weight
      For localNode = 1 To Me.ThisElement.Etype
        Dim r, s As Double
        Me.RsAtNode(localNode, r, s)
        Dim Bbar = Me.GradientMatrixLocal(r, s, t)
        Dim grads As Double() = Bbar.TimesVector(nodeValues)
        Dim fluxNode As Double() = k.TimesVector(grads)
        ' The normal flux component is set to zero before rotating to global.
        Dim fluxNodeVec As New VectorDouble(-fluxNode(1), -fluxNode(2), 0.0)
        Dim e As VectorDouble() = Me.CartesianLocalBasis(r, s, t)
        Dim fluxGlobalAtThisNode = LittleMatrix.FromColumnVectors(e(1), e(2), e(3)).Times(fluxNodeVec)
        fluxAtNodes(localNode) = fluxAtNodes(localNode).Plus(fluxGlobalAtThisNode.Times(weight))
      Next
    Next
    Return fluxAtNodes
  End Function

#End Region

#Region "Other Loads"

  ''' <summary>
  ''' Scalar nodal load ∫N·q dV per node, integrated through each ply.
  ''' </summary>
  Public Function BodyLoadVector1Dof(loadValue As DelegateVectorToDouble, localNodeLoadValues As Double()) As Double()
    Dim loadVector(0 To Me.ThisElement.Etype) As Double
    Dim t As Double = Me.TCoordinate(0)
    For layerNo = 1 To Me.ThisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot
      Dim tCoordBot As Double = Me.TCoordinate(layerNo, -1.0)
      Dim tCoordTop As Double = Me.TCoordinate(layerNo, 1.0)
      For point = 1 To Me.IntegrationPoints.NumPoints
        Dim r As Double = Me.IntegrationPoints.R(point)
        Dim s As Double = Me.IntegrationPoints.S(point)
        Dim integrationPointWeight As Double = Me.IntegrationPoints.Weight(point)
        Dim N As Double() = Me.ShapeFunctions(r, s)
        For layerGP = -1 To 1 Step 2
          Dim tLayer As Double = layerGP / Math.Sqrt(3.0) * (tCoordTop - tCoordBot) / 2 + (tCoordBot + tCoordTop) / 2
          Dim layerTWeight As Double = 1.0
          layerTWeight *= (tCoordTop - tCoordBot) / 2
          Dim jacobian As Double = Me.JacobianDeterminant(r, s, If(Me.SuperThick, tLayer, t))

          Dim loadHere As Double
          ' Per-node load values, when given, are interpolated in place of the position delegate.
          If localNodeLoadValues IsNot Nothing Then
            loadHere = Me.Interpolate(localNodeLoadValues, r, s)
          Else
            Dim xPt As VectorDouble = Me.RstToXyz(r, s, tLayer)
            loadHere = loadValue(xPt)
          End If
          For localNode = 1 To Me.ThisElement.Etype
            Dim contributionFactor As Double = loadHere * Math.Abs(jacobian) * integrationPointWeight * layerTWeight * N(localNode)
            loadVector(localNode) += contributionFactor
          Next
        Next
      Next
    Next
    Return loadVector
  End Function

#End Region

#Region "SurfaceIntegration"

  ''' <summary>
  ''' Integrates over an edge face through the full thickness, using points along the edge times two
  ''' through-thickness points. The result's shape depends on mode, and only Line2 and Line3 edges
  ''' get integration points.
  ''' </summary>
  Public Function SurfaceIntegralEdge(faceId As Integer, mode As ElementMatrices.IntegralMode, scalarPerNode As DelegateIntegerToDouble,
                                      scalar As DelegateVectorToDouble, vector As DelegateVectorToVector, offsetMoments As Boolean) As LittleMatrix
    Dim face As FaceWrapper = Me.ThisElement.Face(faceId)
    Dim numFaceNodes As Integer = face.NumFaceNodes
    Dim integral As LittleMatrix = Nothing 'need to know size before I start
    Select Case mode
      Case ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar,
           ElementMatrices.IntegralMode.ScalarToSingleScalar : integral = New LittleMatrix(1, 1)
      Case ElementMatrices.IntegralMode.TractionLoadVector : integral = New LittleMatrix(Me.ThisElement.Etype * 6, 1)
      Case ElementMatrices.IntegralMode.ScalarToScalarPerNode : integral = New LittleMatrix(numFaceNodes, 1)
      Case ElementMatrices.IntegralMode.ScalarToMatrix : integral = New LittleMatrix(numFaceNodes, numFaceNodes)
    End Select

    'set up local nodes
    Dim localNodes(0 To numFaceNodes) As Integer
    For faceNode = 1 To numFaceNodes
      localNodes(faceNode) = face.LocalNode(faceNode)
    Next

    'set up IP
    Dim ip As IIntegrationPoints = Nothing
    Select Case face.Shape
      Case FaceShapeType.Line2 : ip = IntegrationPointsLine2Center0.GetInstance()
      Case FaceShapeType.Line3 : ip = IntegrationPointsLine3Center0.GetInstance()
    End Select
    Dim t As Double = Me.TCoordinate(0)
    For point = 1 To ip.NumPoints

      'position
      Dim r As Double = ip.R(point)
      Dim rWeight As Double = ip.Weight(point)
      Dim N(0 To numFaceNodes) As Double
      Select Case face.Shape
        Case FaceShapeType.Line2
          ' Line3 nodes sit at r=-1, 0 and +1 in face order 1, 2, 3.
          N(1) = (1 - r) / 2
          N(2) = (1 + r) / 2
        Case FaceShapeType.Line3
          N(1) = r * (r - 1) / 2
          N(2) = (1 + r) * (1 - r)
          N(3) = r * (r + 1) / 2
      End Select
      'dN/dr
      Dim dN(0 To numFaceNodes) As Double
      Select Case face.Shape
        Case FaceShapeType.Line2
          dN(1) = -0.5
          dN(2) = 0.5
        Case FaceShapeType.Line3
          dN(1) = r - 0.5
          dN(2) = -2 * r
          dN(3) = r + 0.5
      End Select

      Dim tBot As Double = Me.TCoordinate(-1)
      Dim tTop As Double = Me.TCoordinate(1)

      'director interpolated along the edge
      Dim shellDirector As New VectorDouble()
      ' The director is blended along the edge and not renormalized.
      For faceNode = 1 To numFaceNodes
        shellDirector = shellDirector.Plus(Me.NodeDirectors(localNodes(faceNode)).Times(N(faceNode)))
      Next

      For layerGP = -1 To 1 Step 2
        Dim tLayer As Double = layerGP / Math.Sqrt(3.0) * (tTop - tBot) / 2 + (tBot + tTop) / 2
        Dim layerTWeight As Double = 1.0
        layerTWeight *= (tTop - tBot) / 2

        Dim xAtPoint As New VectorDouble()
        For faceNode = 1 To numFaceNodes
          Dim xAtNode As VectorDouble = Me.NodeTtoXyz(localNodes(faceNode), tLayer)
          xAtPoint = xAtPoint.Plus(xAtNode.Times(N(faceNode)))
        Next
        ' edgeOffset is the arm from the node surface. Without offsetMoments, Offset is removed so
        ' that the arm is measured from the material mid-surface instead.
        Dim edgeOffset As Double = tLayer * Me.UniformEffectiveThickness / 2
        If Not offsetMoments Then edgeOffset -= Me.Offset
        Dim covariant As VectorDouble() = Me.CovariantBasisEdgeFace(If(Me.SuperThick, tLayer, t), dN, N, localNodes, numFaceNodes)
        Dim densityFactor As Double
        ' SuperThick uses |g1×g_t|, where the t vector is returned at index 2. Otherwise the
        ' factor is the edge length rate |g1| times h/2 per unit t. Example: |g1|=0.5, h=0.014 and
        ' t from -1 to 1 give 0.0035 per point, which over weights 2 in r and 2 in t totals 0.014,
        ' the edge length times the thickness.
        If Me.SuperThick Then
          Dim cross As VectorDouble = covariant(1).Cross(covariant(2))
          densityFactor = cross.Magnitude
        Else
          densityFactor = covariant(1).Magnitude * Me.UniformEffectiveThickness / 2
        End If
        Dim factor As Double = densityFactor * rWeight * layerTWeight
        Select Case mode
          Case ElementMatrices.IntegralMode.ScalarToScalarPerNode
            Dim scalarHere As Double = scalar(xAtPoint)
            For faceNode = 1 To numFaceNodes
              integral(faceNode, 1) += factor * N(faceNode) * scalarHere
            Next
          Case ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar
            Dim scalarHere As Double = 0.0

            For node = 1 To numFaceNodes
              scalarHere += scalarPerNode(node) * N(node)
            Next
            integral(1, 1) += factor * scalarHere
          Case ElementMatrices.IntegralMode.ScalarToMatrix
            Dim scalarHere As Double = scalar(xAtPoint)
            For localNodeA = 1 To numFaceNodes
              For localNodeB = 1 To numFaceNodes
                integral(localNodeA, localNodeB) += factor * N(localNodeA) * N(localNodeB) * scalarHere
              Next
            Next
          Case ElementMatrices.IntegralMode.TractionLoadVector
            ' The moment at each edge node is (director·edgeOffset)×force.
            Dim M As VectorDouble = shellDirector.Times(edgeOffset)
            Dim p As VectorDouble = vector(xAtPoint)

            Dim pf As VectorDouble = p.Times(factor)
            For localNode = 1 To numFaceNodes
              Dim contributionPf As VectorDouble = pf.Times(N(localNode))
              integral((localNodes(localNode) - 1) * 6 + 1, 1) += contributionPf.X
              integral((localNodes(localNode) - 1) * 6 + 2, 1) += contributionPf.Y
              integral((localNodes(localNode) - 1) * 6 + 3, 1) += contributionPf.Z
              Dim contributionM As VectorDouble = M.Cross(contributionPf)
              integral((localNodes(localNode) - 1) * 6 + 4, 1) += contributionM.X
              integral((localNodes(localNode) - 1) * 6 + 5, 1) += contributionM.Y
              integral((localNodes(localNode) - 1) * 6 + 6, 1) += contributionM.Z
            Next
          Case ElementMatrices.IntegralMode.ScalarToSingleScalar
            integral(1, 1) += factor * scalar(xAtPoint)
        End Select
      Next
    Next

    ' Moment entries negligible against the forces are cleared after the sum.
    If mode = ElementMatrices.IntegralMode.TractionLoadVector Then
      ZeroTinyMoments(integral, offsetMoments)
    End If

    Return integral
  End Function

  ''' <summary>
  ''' Edge tangent g1 = Σ dN(x + d·t·h/2) and director vector Σ N·d·h/2, returned as {empty, g1,
  ''' g3}, so the director vector sits at index 2.
  ''' </summary>
  Private Function CovariantBasisEdgeFace(t As Double, NQ As Double(), N As Double(), localNodes As Integer(), numFaceNodes As Integer) As VectorDouble()
    'on exit, g is 1-indexed, containing the basis vector along the edge and the director basis vector

    Dim g1 As New VectorDouble
    Dim g3 As New VectorDouble
    Dim effectiveThickness As Double = Me.UniformEffectiveThickness()
    For faceNode = 1 To numFaceNodes
      Dim x = Me.NodeCoordinates(localNodes(faceNode))
      Dim dN As VectorDouble = Me.NodeDirectors(localNodes(faceNode))
      Dim NQn As Double = NQ(faceNode)
      Dim g1Contrib As VectorDouble = x.Times(NQn)
      g1 = g1.Plus(g1Contrib.Plus(dN.Times(t / 2 * NQn * effectiveThickness)))

      'shell director vector
      g3 = g3.Plus(dN.Times(effectiveThickness / 2 * N(faceNode)))
    Next
    Return {New VectorDouble(), g1, g3}
  End Function

  ''' <summary>
  ''' Integrates over face 5 (top, t=+1) or face 6 (bottom, t=-1), or over the mid-surface when
  ''' midplane is set with face 5; other face ids throw. Points come from the element's own set or,
  ''' with superIntegration, from a dense rule for triangles or quadrilaterals.
  ''' </summary>
  Public Function SurfaceIntegral(faceId As Integer, mode As ElementMatrices.IntegralMode, superIntegration As Boolean,
                                  scalarPerNode As DelegateIntegerToDouble, scalar As DelegateVectorToDouble, vector As DelegateVectorToVector,
                                  matrix As DelegateVectorToMatrix, midplane As Boolean, offsetMoments As Boolean) As LittleMatrix

    If faceId <> 5 And faceId <> 6 Then Throw New Exception("E083253")
    If midplane And faceId <> 5 Then Throw New Exception("E134564")
    Dim numNodes As Integer = Me.ThisElement.Etype
    Dim integral As LittleMatrix = Nothing 'need to know size before I start
    Dim numFaceNodes As Integer = numNodes
    Select Case mode
      Case ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar, ElementMatrices.IntegralMode.ScalarToSingleScalar : integral = New LittleMatrix(1, 1)
      Case ElementMatrices.IntegralMode.VectorToVector : integral = New LittleMatrix(3, 1)
      Case ElementMatrices.IntegralMode.NormalPressure : integral = New LittleMatrix(Me.ThisElement.Etype * 3, 1)
      Case ElementMatrices.IntegralMode.TractionLoadVector : integral = New LittleMatrix(Me.ThisElement.Etype * 6, 1)
      Case ElementMatrices.IntegralMode.ScalarToScalarPerNode : integral = New LittleMatrix(numFaceNodes, 1)
      Case ElementMatrices.IntegralMode.ScalarToMatrix : integral = New LittleMatrix(numFaceNodes, numFaceNodes)
      Case ElementMatrices.IntegralMode.MatrixToMatrix : integral = New LittleMatrix(3, 3)
    End Select

    'set up local nodes
    Dim localNodes(0 To numFaceNodes) As Integer
    For faceNode = 1 To numFaceNodes
      localNodes(faceNode) = Me.ThisElement.FaceAnyNode(faceNode, faceId)
    Next

    'set up t: 0 at the midplane, +1 for face 5, -1 for face 6
    Dim tInt As Integer
    If midplane Then
      tInt = 0
    ElseIf faceId = 5 Then
      tInt = 1
    ElseIf faceId = 6 Then
      tInt = -1
    End If
    ' For face 5 this is the top of the stack and for face 6 the bottom; shellCoord is the
    ' mid-surface.
    Dim tCoord As Double = Me.TCoordinate(tInt)
    Dim shellCoord As Double = Me.TCoordinate(0)

    'set up IP
    Dim ip As IIntegrationPoints = Nothing
    If superIntegration Then
      Select Case Me.ThisElement.Shape
        Case ShapeType.TRI3, ShapeType.TRI6 : ip = IntegrationPointsTri88.GetInstance()
        Case ShapeType.QUAD4, ShapeType.QUAD8 : ip = IntegrationPointsQuad256Center0.GetInstance()
      End Select
    Else
      ip = Me.IntegrationPoints
    End If
    For point = 1 To ip.NumPoints
      'position
      Dim r As Double = ip.R(point)
      Dim s As Double = ip.S(point)
      Dim rsWeight As Double = ip.Weight(point)

      'covariant basis vectors and detJ
      Dim g = Me.CovariantBasis(r, s, If(Me.SuperThick, tCoord, shellCoord))
      ' dA = g1×g2 is the area normal scaled by area per unit r,s, so its magnitude times the
      ' weight is the area for that point.
      Dim dA As VectorDouble = g(1).Cross(g(2))
      Dim dAMag As Double = dA.Magnitude() * rsWeight 'loading represented as force per undeformed area

      'x-y-z coordinates
      Dim xAtIP As VectorDouble = Me.RstToXyz(r, s, tCoord)

      'evaluation of shape functions
      Dim N As Double() = Me.ShapeFunctions(r, s)

      'this is an element size factor multiplied by the normal vector; accounts for non-orthogonal domain
      Select Case mode
        Case ElementMatrices.IntegralMode.NormalPressure
          Dim pDtau As Double = scalar.Invoke(xAtIP)
          For localNode = 1 To Me.ThisElement.Etype
            ' The face sets the pressure direction: along g1 × g2 for face 5 and against it for face
            ' 6.
            Dim contribution As VectorDouble = dA.Times(N(localNode) * rsWeight * pDtau * If(faceId = 6, -1.0, 1.0))
            ' Normal pressure fills three force entries per node, not six, and the pressure
            ' direction comes from dA itself.
            integral(localNode * 3 - 2, 1) += contribution.X
            integral(localNode * 3 - 1, 1) += contribution.Y
            integral(localNode * 3 - 0, 1) += contribution.Z
          Next
        Case ElementMatrices.IntegralMode.ScalarToScalarPerNode
          Dim scalarHere As Double = scalar.Invoke(xAtIP)
          For faceNode = 1 To Me.ThisElement.Etype
            integral(faceNode, 1) += dAMag * N(localNodes(faceNode)) * scalarHere
          Next
        Case ElementMatrices.IntegralMode.ScalarPerNodeToSingleScalar
          Dim scalarHere As Double = 0.0
          For faceNode = 1 To Me.ThisElement.Etype
            scalarHere += scalarPerNode(faceNode) * N(localNodes(faceNode))
          Next
          integral(1, 1) += dAMag * scalarHere
        Case ElementMatrices.IntegralMode.ScalarToMatrix
          For faceNodeA = 1 To Me.ThisElement.Etype
            For faceNodeB = 1 To Me.ThisElement.Etype
              integral(faceNodeA, faceNodeB) += dAMag * N(localNodes(faceNodeA)) * N(localNodes(faceNodeB)) * scalar.Invoke(xAtIP)
            Next
          Next
        Case ElementMatrices.IntegralMode.VectorToVector
          Dim v As VectorDouble = vector.Invoke(xAtIP)
          Dim dtr As VectorDouble = v.Times(dAMag)
          integral(1, 1) += dtr.X
          integral(2, 1) += dtr.Y
          integral(3, 1) += dtr.Z
        Case ElementMatrices.IntegralMode.TractionLoadVector
          Dim pAtIP As VectorDouble = vector.Invoke(xAtIP)
          ' Arm from the material mid-surface to the loaded face; adding Offset measures it from
          ' the node surface instead.
          Dim edgeOffset As Double = tInt * Me.UniformMaterialThickness() / 2
          If offsetMoments Then edgeOffset += Me.Offset
          For localNode = 1 To Me.ThisElement.Etype
            Dim contributionPf As VectorDouble = pAtIP.Times(dAMag * N(localNode))
            integral((localNode - 1) * 6 + 1, 1) += contributionPf.X
            integral((localNode - 1) * 6 + 2, 1) += contributionPf.Y
            integral((localNode - 1) * 6 + 3, 1) += contributionPf.Z

            Dim M As VectorDouble
            ' SuperThick uses each node's own director for the arm; otherwise the arm follows the
            ' unit area normal at the point.
            If Me.SuperThick Then
              Dim directorTimesOffset As VectorDouble = Me.NodeDirectors(localNode).Times(edgeOffset)
              M = directorTimesOffset.Cross(contributionPf)
            Else
              Dim normalVector As VectorDouble = dA.Normalized().Times(edgeOffset)
              M = normalVector.Cross(contributionPf)
            End If
            integral((localNode - 1) * 6 + 4, 1) += M.X
            integral((localNode - 1) * 6 + 5, 1) += M.Y
            integral((localNode - 1) * 6 + 6, 1) += M.Z
          Next
        Case ElementMatrices.IntegralMode.MatrixToMatrix
          Dim matrixHere As LittleMatrix = matrix.Invoke(xAtIP)
          ' The matrix delegate's value is scaled by the scalar delegate and the area before it is
          ' summed.
          integral.Add(matrixHere.Times(dAMag * scalar.Invoke(xAtIP)), 0)
        Case ElementMatrices.IntegralMode.ScalarToSingleScalar
          integral(1, 1) += dAMag * scalar.Invoke(xAtIP)
      End Select
    Next

    If mode = ElementMatrices.IntegralMode.TractionLoadVector Then
      ZeroTinyMoments(integral, offsetMoments)
    End If

    Return integral
  End Function

  ''' <summary>
  ''' Sets to zero any moment entry below 1e-10 times the largest nodal force times the largest
  ''' lever arm. Example: force 100, thickness 0.01 and Offset 0.002 with offsetMoments give arm
  ''' 0.007, so moments under 7e-11 become zero.
  ''' </summary>
  Private Sub ZeroTinyMoments(matrixOutput As LittleMatrix, offsetMoments As Boolean)
    'zero moment terms that are negligible compared with the nodal forces times the largest lever arm

    Dim maxArm As Double = UniformMaterialThickness() / 2 + If(offsetMoments, Math.Abs(Offset), 0.0)

    Dim maxNodalForce As Double = 0.0
    For localNode = 1 To Me.ThisElement.Etype
      ' Node k's forces sit in rows 6k-5 to 6k-3.
      Dim forceThisNode As New VectorDouble(matrixOutput(localNode * 6 - 5, 1), matrixOutput(localNode * 6 - 4, 1), matrixOutput(localNode * 6 - 3, 1))
      maxNodalForce = Math.Max(maxNodalForce, forceThisNode.Magnitude * maxArm)
    Next

    Dim maxNodalForceEpsilon As Double = maxNodalForce * 0.0000000001
    For localNode = 1 To Me.ThisElement.Etype
      For col = 4 To 6 'only moments
        Dim contVectI As Integer = (localNode - 1) * 6 + col
        If Math.Abs(matrixOutput(contVectI, 1)) < maxNodalForceEpsilon Then
          matrixOutput(contVectI, 1) = 0.0
        End If
      Next
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Preset direction for a point. Codes ±1, ±2 and ±3 drop the X, Y or Z part, leaving the
  ''' direction from that axis, and negative codes flip it; 5 and 6 use fixed shifts or a fixed
  ''' vector. Any other code returns the point's own direction, and the result is always normalized.
  ''' </summary>
  Public Shared Function NormalPreset(globalPoint As VectorDouble, shellNormalPreset As Integer) As VectorDouble
    Select Case shellNormalPreset
      Case -1 : globalPoint.X = 0 : globalPoint = globalPoint.Times(-1)
      Case -2 : globalPoint.Y = 0 : globalPoint = globalPoint.Times(-1)
      Case -3 : globalPoint.Z = 0 : globalPoint = globalPoint.Times(-1)
      Case 1 : globalPoint.X = 0
      Case 2 : globalPoint.Y = 0
      Case 3 : globalPoint.Z = 0
      ' Code 5 drops Y, then shifts X by one of two constants depending on the sign of Z, flipping
      ' the vector when Z is zero or negative.
      Case 5
        globalPoint.Y = 0
        If globalPoint.Z <= 0 Then
          globalPoint.X += 0.35559999999999997
          globalPoint = globalPoint.Times(-1)
        Else
          globalPoint.X -= 1.1683999999999999
        End If
      Case 6 : globalPoint = New VectorDouble(0, 1, 2)
    End Select
    Return globalPoint.Normalized()
  End Function

  ''' <summary>
  ''' Returns the strain-displacement rows for the requested StrainTerms at r,s,t, with 6·Etype
  ''' columns.
  ''' </summary>
  Protected MustOverride Function StrainDisplacementMatrix(r As Double, s As Double, t As Double, terms As StrainTerms) As LittleMatrix
  ''' <summary>
  ''' Reduces the nodal temperature differences to the order the element interpolates;
  ''' TemperatureField then averages the result.
  ''' </summary>
  Protected MustOverride Function ReduceTemperatureOrder(elementTemperatureDiffs As Double()) As Double()
  Protected MustOverride Function AreaApproximate() As Double
  ''' <summary>
  ''' Returns 1-based shape-function values at r,s.
  ''' </summary>
  Protected MustOverride Function ShapeFunctions(r As Double, s As Double) As Double()
  ''' <summary>
  ''' Fills 1-based dN/dr and dN/ds arrays that the caller allocates.
  ''' </summary>
  Protected MustOverride Sub ShapeFunctionDerivatives(r As Double, s As Double, ByRef NR As Double(), NS As Double())
  ''' <summary>
  ''' Gives the parametric r,s of a local node, used for nodal frames, normals and flux.
  ''' </summary>
  Public MustOverride Sub RsAtNode(localNode As Integer, ByRef r As Double, ByRef s As Double)
  Protected MustOverride Sub RsAtFaceMidpoint(faceId As Integer, ByRef r As Double, ByRef s As Double)

  Protected Structure RstTriple
    Public ReadOnly R As Double
    Public ReadOnly S As Double
    Public ReadOnly T As Double
    Public Sub New(r As Double, s As Double, t As Double)
      Me.R = r : Me.S = s : Me.T = t
    End Sub
  End Structure

  ''' <summary>
  ''' Splits nodal temperature differences into their reduced form, an average, and per-node
  ''' deviations from that average. Example: reduced values 10, 20 and 30 give average 20 and
  ''' deviations -10, 0 and 10.
  ''' </summary>
  Protected Structure TemperatureField
    Public ReadOnly ReducedNodeTemperatures As Double()
    Public ReadOnly Average As Double
    Public ReadOnly Nonuniformity As Double()
    Public Sub New(elementTemperatureDiffs As Double(), ReduceTemperatureOrder As DelegateDoublesToDoubles,
                   ReduceTemperaturesLinear As DelegateDoublesToDoubles)
      Me.ReducedNodeTemperatures = ReduceTemperatureOrder.Invoke(elementTemperatureDiffs)
      ' The linear reduction fills every node with the same average, so its first entry is that
      ' average.
      Me.Average = ReduceTemperaturesLinear.Invoke(Me.ReducedNodeTemperatures)(1)
      Dim n As Integer = Me.ReducedNodeTemperatures.GetUpperBound(0)
      ReDim Me.Nonuniformity(0 To n)
      For node = 1 To n
        Me.Nonuniformity(node) = Me.ReducedNodeTemperatures(node) - Me.Average
      Next
    End Sub
  End Structure

  ''' <summary>
  ''' Flags that select strain rows; InLayer Or Shear requests both sets.
  ''' </summary>
  <Flags> Protected Enum StrainTerms
    None = 0
    InLayer = 1
    Shear = 2
  End Enum

  ''' <summary>
  ''' Releases the native helper once; later calls return at the guard. It is released only when
  ''' UseNative is set.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Me.disposedValue Then Return
    If disposing Then
      If UseNative Then Me.NativeShell.Dispose()
    End If
    Me.disposedValue = True
  End Sub

  ''' <summary>
  ''' Runs the disposing path and skips finalization.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
