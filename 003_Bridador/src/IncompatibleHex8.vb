''' <summary>
''' The mathematics described in "An Incompatible 3D Hexahedral, Quadratic Tetrahedral and Quadratic Pyramid Finite Element For Linear Elastic Analysis"
''' by Taylor, Beresford and Wilson.
''' </summary>
Friend Class IncompatibleHex8

    Private ThisElement As ElementWrapper
    Private Pose As ElementPose
    Private NodeCoordinates() As VectorDouble

    ''' <summary>
    ''' Both caches are filled on first use and then reused for the life of this object.
    ''' </summary>
    Private UToAlphaCache As LittleMatrix
    Private GCorrectionCache As LittleMatrix

    ''' <summary>
    ''' Only HEX8 is accepted because the nine interior DOFs and the 8-node, 24-DOF layout below
    ''' assume it.
    ''' </summary>
    Sub New(ByVal thisElement As ElementWrapper, ByVal pose As ElementPose)
        If thisElement.Shape <> ShapeType.HEX8 Then
            Throw New Exception("E108652")  'Internal error
        End If
        Me.ThisElement = thisElement
        Me.Pose = pose
        ' Undeformed coordinates are read once here, so later geometry changes are not seen by
        ' this object.
        Me.NodeCoordinates = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        Me.UToAlphaCache = Nothing
        Me.GCorrectionCache = Nothing
    End Sub

    ''' <summary>
    ''' This method returns the transformation matrix U_incompatible to the error mode degrees.
    ''' Hence alpha = U_incompatible * { u_1...u_8 } where the u_N are node solution variables.
    ''' It conforms to Eq.(28).
    ''' </summary>
    Private Function UToAlpha() As LittleMatrix
        Dim K_Iu As LittleMatrix
        Dim K_II As LittleMatrix
        Dim matElasticity As Tensor4thOrder

        'u_tilde = {u_1...u_8}
        'K_Iu * {u_1...u_8}  =  enforcement forces on error modes alpha
        'Eq.(28):  alpha = U_incomatible * {u_1...u_8}
        '          U_incompatible = -inverse(K_II) * K_Iu

        'Error mode degrees are defined on a per-element basis (unlike normal solution DOFs
        'which are on nodes).  Hence there are nine (three modes in three directions) interior
        'DOFs per element.

        If Me.UToAlphaCache Is Nothing Then

            matElasticity = ThisElement.ElasticityTensor(Pose)

            K_Iu = ThisElement.IntegrateMatrix(New IntegrandMatrixStiffnessIncompatibleHex8Ua(ThisElement, matElasticity, GCorrection), False, NodeCoordinates, False)
            K_II = ThisElement.IntegrateMatrix(New IntegrandMatrixStiffnessIncompatibleHex8Aa(ThisElement, matElasticity, GCorrection), False, NodeCoordinates, False).Inverse(True, False)

            ' 9 x 24 for HEX8 (3 * 8 node DOFs).
            Me.UToAlphaCache = New LittleMatrix(9, 3 * ThisElement.Etype)
            ' K_Iu is integrated as 24 x 9, so it is transposed here; -inv(K_II) * transpose(K_Iu)
            ' gives the 9 x 24 map from nodal displacements to alpha.
            Me.UToAlphaCache.MatrixMatrixMultiply(K_II, K_Iu, -1.0#, False, True)
        End If

        Return Me.UToAlphaCache
    End Function

    Public Function Stiffness() As ElementMatrix
        'The stiffness of an incompatible element is K_solid(u_tilde) + K_Iu^T * alpha
        'where K_Iu contains the terms of the solid element stiffness multiplied by the (incompatible) err mode
        'Note that this is different from commercial codes which assume the solid stiffness *is* the incompatible
        'element stiffness.

        Dim Ka As LittleMatrix  'The incompatible terms
        Dim T_II_inv As LittleMatrix
        Dim Kalpha As LittleMatrix
        Dim matElasticity As Tensor4thOrder
        Dim condensedStiffness As LittleMatrix


        'Get the solid stiffness
        'Eq.(26):  K_Iu * u_tilde + K_II * alpha = P_enforcement
        matElasticity = ThisElement.ElasticityTensor(Pose)
        ' condensedStiffness starts as the plain 24 x 24 solid stiffness and receives the condensation term in
        ' place below.
        condensedStiffness = ThisElement.IntegrateMatrix(New IntegrandMatrixStiffnessSolid(ThisElement, matElasticity, Nothing), False, NodeCoordinates, False)
        Ka = ThisElement.IntegrateMatrix(New IntegrandMatrixStiffnessIncompatibleHex8Ua(ThisElement, matElasticity, GCorrection), False, NodeCoordinates, False)
        T_II_inv = ThisElement.IntegrateMatrix(New IntegrandMatrixStiffnessIncompatibleHex8Aa(ThisElement, matElasticity, GCorrection), False, NodeCoordinates, False).Inverse(True, False)
        ' A singular K_II leaves nothing to condense, so the element is rejected rather than given
        ' a partial stiffness.
        If T_II_inv Is Nothing Then
            Throw New SolverException("Can't invert k_II for element " & CStr(ThisElement.ElemId))
        End If

        'The terms of the stiffness matrix involving the incompatible (error) element mode alpha are
        '{u_1...u_8}^T * K_Iu * transpose(U_incompatible)

        Kalpha = New LittleMatrix(3 * ThisElement.Etype, 9)
        ' Kalpha = K_Iu * inv(K_II), 24 x 9.
        Kalpha.MatrixMatrixMultiply(Ka, T_II_inv, 1.0#, False, False)
        ' Static condensation: K_Iu * inv(K_II) * transpose(K_Iu) is taken off the solid
        ' stiffness, so the nine interior DOFs never reach the global system.
        condensedStiffness.MatrixMatrixMultiply(Kalpha, Ka, -1.0#, False, True)


        ' Only translational DOFs per node; the interior modes carry no DOF of their own.
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, condensedStiffness,
                                 New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY,
                                                                PointLoad.PointLoadType.DisplZ})
    End Function

    ''' <summary>
    ''' Returns the extra strain due to the enhancement displacements alpha.
    ''' </summary>
    Public Function Strain(nodeDisplacements() As VectorDouble, R As Double, S As Double, T As Double) As Vector6
        Dim enhancementDisps() As Double
        Dim DU As Integer
        Dim DerivativeX() As Double
        Dim DerivativeY() As Double
        Dim DerivativeZ() As Double
        Dim InvJac As LittleMatrix
        Dim ShapeDerivative As LittleMatrix
        Dim nodeDispVector() As Double
        Dim incompatStrainResult As Vector6
        Dim solidStrainResult As Vector6
        Dim arrIncompatStrainResult As Object
        Dim i As Integer
        Dim j As Integer

        ' Sized 0..3*Etype and filled 1-based; index 0 stays unused.
        ReDim enhancementDisps(3 * ThisElement.Etype)

        For i = 1 To ThisElement.Etype
            For j = 1 To 3
                ' Node 2, z (j = 3) goes to DU = 6.
                DU = (i - 1) * 3 + j
                enhancementDisps(DU) = nodeDisplacements(i)(j, 0)
            Next
        Next

        ' Gives the nine interior mode amplitudes alpha for this element.
        nodeDispVector = Me.UToAlpha.TimesVector(enhancementDisps)

        ReDim DerivativeX(ThisElement.Etype)
        ReDim DerivativeY(ThisElement.Etype)
        ReDim DerivativeZ(ThisElement.Etype)
        ' These derivatives are needed only to build the Jacobian at (R, S, T).
        ThisElement.ShapeFunctionDerivatives(R, S, T, DerivativeX, DerivativeY, DerivativeZ)

        InvJac = ThisElement.InverseJacobian(3, DerivativeX, DerivativeY, DerivativeZ, NodeCoordinates, Nothing, 0)

        ShapeDerivative = UncorrectedG(R, S, T, InvJac)
        ' Same corrected G as the stiffness integrands, so strain and stiffness use one definition
        ' of the modes.
        ShapeDerivative.Add(Me.GCorrection, 0)

        arrIncompatStrainResult = Vector6.From1BasedArray(ShapeDerivative.TimesVector(nodeDispVector))
        ' When the conversion yields Nothing, the incompatible part is taken as zero instead of
        ' failing.
        If arrIncompatStrainResult Is Nothing Then
            incompatStrainResult = New Vector6
        Else
            incompatStrainResult = CType(arrIncompatStrainResult, Vector6)
        End If

        'The solid bit (nodal displacements and weighting functions)
        solidStrainResult = SolutionVariableCollection.StrainSolidAtOnePointStandard(ThisElement, NodeCoordinates, nodeDisplacements, R, S, T)

        ' Total strain is the standard solid strain plus the enhancement strain.
        Return solidStrainResult.Plus(incompatStrainResult)


    End Function

    ''' <summary>
    ''' (Uncorrected verison of the latter)
    ''' </summary>
    ''' <param name="R"></param>
    ''' <param name="S"></param>
    ''' <param name="T"></param>
    ''' <param name="inverseJacobian"></param>
    ''' <returns></returns>
    Public Shared Function UncorrectedG(R As Double, S As Double, T As Double, inverseJacobian As LittleMatrix) As LittleMatrix
        'Shape function derivatives wrt x, y and then z at all nodes.
        'Index into array:  derivativeNode((shapefunctionNumber-1)*3 + derivAxis)

        Dim Dimensions As Integer
        Dim Nd As Integer
        Dim derivativeX() As Double
        Dim derivativeY() As Double
        Dim derivativeZ() As Double
        Dim result As LittleMatrix
        Dim i As Integer

        ' Three directions and three interior modes, so the result is 6 x 9.
        Dimensions = 3
        Nd = 3

        '(Reduced) stress tensors are 6 components in 3D:  xx, yy, zz, xy, yz, xz.
        'Strain tensors use engineering shear strains, i.e. xy = 2*e_xy
        Dim TxyTensorIndex As Integer = CommonUtilities.ContractTensorIndices(1, 2)
        ' Shear row positions come from ContractTensorIndices instead of being fixed numbers.
        Dim TyzTensorIndex As Integer = CommonUtilities.ContractTensorIndices(2, 3)
        Dim TzxTensorIndex As Integer = CommonUtilities.ContractTensorIndices(3, 1)

        ReDim derivativeX(Nd)
        ReDim derivativeY(Nd)
        ReDim derivativeZ(Nd)

        ' Each mode varies along one natural axis only; e.g. at R = 0.5 mode 1 has derivative -1
        ' along R and zero along S and T.
        derivativeX(1) = -2.0# * R
        derivativeY(2) = -2.0# * S
        derivativeZ(3) = -2.0# * T


        ' Column (i-1)*3 + d is mode i in direction d (1 = x, 2 = y, 3 = z).
        result = New LittleMatrix(2 * Dimensions, Dimensions * Nd)

        For i = 1 To Nd
            Dim Index As Integer
            Dim e_xx As Double
            Dim e_yy As Double
            Dim e_zz As Double
            Index = (i - 1) * 3 + 1


            'Displacement-strain matrix {strain} = G * {u}
            e_xx = inverseJacobian(1, 1) * derivativeX(i) + inverseJacobian(1, 2) * derivativeY(i) + inverseJacobian(1, 3) * derivativeZ(i)
            e_yy = inverseJacobian(2, 1) * derivativeX(i) + inverseJacobian(2, 2) * derivativeY(i) + inverseJacobian(2, 3) * derivativeZ(i)
            e_zz = inverseJacobian(3, 1) * derivativeX(i) + inverseJacobian(3, 2) * derivativeY(i) + inverseJacobian(3, 3) * derivativeZ(i)


            'Un-contracted tensor notation:
            'E_11:=e_xx*i_x*i_x+e_yy*j_y*j_y+e_zz*k_z*k_z+
            '       ((e_xy+e_xy)*i_x*j_y+(e_yz+e_yz)*j_y*k_z+(e_xz+e_xz)*k_z*i_x)/2;

            result(1, Index + 0) = e_xx
            result(2, Index + 1) = e_yy
            result(3, Index + 2) = e_zz

            ' Engineering shear pairs each displacement with the other axis's derivative: the xy
            ' row takes the y-derivative in the x column and the x-derivative in the y column.
            result(TxyTensorIndex, Index + 0) = e_yy
            result(TxyTensorIndex, Index + 1) = e_xx
            result(TyzTensorIndex, Index + 1) = e_zz
            result(TyzTensorIndex, Index + 2) = e_yy


            result(TzxTensorIndex, Index + 0) = e_zz
            result(TzxTensorIndex, Index + 2) = e_xx

        Next

        Return result

    End Function

    ''' <summary>
    ''' Accounts for the incompatible modes.
    ''' </summary>
    Private Function GCorrection() As LittleMatrix
        If Me.GCorrectionCache Is Nothing Then
            ' Element volume, the single entry of the integral of 1.
            Dim volume As Double = ThisElement.IntegrateMatrix(New IntegrandMatrixOne, False, NodeCoordinates, False)(1, 1)

            'Integrated by parts to get the boundary integral (no contribution since the residual is
            'orthogonal to linear strain fields) and a volume integral of -div(G).
            'div(G) is quite simple since G(i, , ) are linear strain fields.
            Me.GCorrectionCache = ThisElement.IntegrateMatrix(New IntegrandMatrixIncompatibleHex8BIC(volume), False, NodeCoordinates, False)
        End If

        Return Me.GCorrectionCache
    End Function

End Class


Friend Class IntegrandMatrixIncompatibleHex8BIC
    Implements IIntegrandMatrix

    Private Volume As Double

    Sub New(volume As Double)
        Me.Volume = volume
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Volume must be non-zero; zero gives Infinity or NaN entries under double division.
        Return IncompatibleHex8.UncorrectedG(R, S, T, inverseJacobian).Times(-1 / Volume)
    End Function
End Class


Friend Class IntegrandMatrixStiffnessIncompatibleHex8Ua
    Implements IIntegrandMatrix

    Private Elasticity As Tensor4thOrder
    Private GCorrection As LittleMatrix

    Public Sub New(ThisElement As ElementWrapper, elasticity As Tensor4thOrder, ByVal gCorrection As LittleMatrix)
        Me.Elasticity = elasticity
        Me.GCorrection = gCorrection
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value

        Dim Nstrain As Integer
        Dim NumNodes As Integer
        Dim Dimensions As Integer
        Dim StrainDisplacement As LittleMatrix
        Dim G As LittleMatrix
        Dim temp1 As LittleMatrix
        Dim Result As LittleMatrix

        Nstrain = 6
        Dimensions = 3
        ' Fixed at 8 nodes; this integrand serves HEX8 only.
        NumNodes = 8
        StrainDisplacement = ElementMatrices.StrainDisplacementSolid(NumNodes, inverseJacobian, NR, NS, NT)

        G = IncompatibleHex8.UncorrectedG(R, S, T, inverseJacobian)
        ' UncorrectedG returns a new matrix on each call, so adding the correction in place leaves
        ' the shared cache untouched.
        G.Add(Me.GCorrection, 0)

        'StrainDisplacement is a Nstrain x 3*NumNodes matrix matrix.
        'D is a Nstrain x Nstrain matrix.
        'K contains interior DOFs \alpha and so is (3*NumNodes x 9).
        '       K = transpose(S-D) * D * G

        temp1 = New LittleMatrix(Dimensions * NumNodes, Nstrain)
        ' transpose(StrainDisplacement) * D, 24 x 6.
        temp1.MatrixMatrixMultiply(StrainDisplacement, Me.Elasticity.Matrix, 1.0#, True, False)
        Result = New LittleMatrix(Dimensions * NumNodes, Dimensions * 3)
        ' 24 x 6 times 6 x 9 gives the 24 x 9 coupling block.
        Result.MatrixMatrixMultiply(temp1, G, 1.0#, False, False)
        Return Result
    End Function
End Class


Friend Class IntegrandMatrixStiffnessIncompatibleHex8Aa
    Implements IIntegrandMatrix

    Private Elasticity As Tensor4thOrder
    Private GCorrection As LittleMatrix

    Public Sub New(ByVal ThisElement As ElementWrapper, ByVal elasticity As Tensor4thOrder, ByVal gCorrection As LittleMatrix)
        Me.Elasticity = elasticity
        Me.GCorrection = gCorrection
    End Sub

    Public Function Value(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal NR() As Double, ByVal NS() As Double, ByVal NT() As Double, ByVal inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim Nstrain As Integer
        Dim Dimensions As Integer
        Dim G As LittleMatrix
        Dim temp As LittleMatrix

        Nstrain = 6
        Dimensions = 3
        G = IncompatibleHex8.UncorrectedG(R, S, T, inverseJacobian)
        G.Add(Me.GCorrection, 0)

        'K_II = transpose(G) * D * G

        'Alpha is incompatible.
        temp = New LittleMatrix(Dimensions * Dimensions, Dimensions * Dimensions)
        ' Forms transpose(G) * D * G, 9 x 9, over the six strain components.
        CurvedShellDll.BTDB6(temp, G, Me.Elasticity.Matrix, 1.0#)
        Return temp
    End Function
End Class
