''' <summary>
''' Computes element-level results after a solve: field gradients at a point, nodal values
''' extrapolated from integration-point values, continuum and membrane stresses at nodes, and axial
''' force in line elements. StressContinuumOneElement is the entry point for continuum stresses. It
''' evaluates 3D volume elements directly at each node's natural coordinates and sends 2D flat
''' elements to StressMembrane. StressMembrane works differently: it computes stresses at
''' integration points and extrapolates them to nodes. All node-indexed arrays are 1-based up to
''' Etype, and index 0 is left unused. The class holds no state; every value comes in through
''' parameters.
''' </summary>
Friend Class ElementStressFunctions
    Public Shared Function GradAtPoint(thisElement As ElementWrapper, R As Double, S As Double, T As Double, nodeCoordinates() As VectorDouble, fieldVariableAtNodes() As Double) As VectorDouble
        ' If every nodal value is zero, the loop stops without touching shape functions or the
        ' Jacobian. The method then returns the zero vector, so a degenerate element with a zero
        ' field never throws.
        Dim isNonZero As Boolean = False
        Dim grad As New VectorDouble
        For n As Integer = 1 To thisElement.Etype
            If fieldVariableAtNodes(n) <> 0 Then
                isNonZero = True
                Exit For
            End If
        Next
        If isNonZero Then
            Dim pr(thisElement.Etype), ps(thisElement.Etype), pt(thisElement.Etype) As Double
            Dim gradMat As New LittleMatrix(3, 3)
            ' pr, ps and pt receive dN/dr, dN/ds and dN/dt for each node, each sized Etype+1 so
            ' they can be indexed from 1.
            thisElement.ShapeFunctionDerivatives(R, S, T, pr, ps, pt)
            If thisElement.IsFlat Then
                ' Each row of the Jacobian holds derivatives with respect to one natural
                ' coordinate, and each column holds one global axis, so entry (i,j) is the sum of
                ' dN_n/dr_i times node n's coordinate j.
                Dim jacobian As New LittleMatrix(2, 2)
                For n As Integer = 1 To thisElement.Etype
                    jacobian(1, 1) += pr(n) * nodeCoordinates(n).X
                    jacobian(2, 1) += ps(n) * nodeCoordinates(n).X
                    jacobian(1, 2) += pr(n) * nodeCoordinates(n).Y
                    jacobian(2, 2) += ps(n) * nodeCoordinates(n).Y
                Next
                ' Only the 2x2 inverse is copied into the upper-left of gradMat, and the third row
                ' and column keep their initial zeros. As a result, a flat element always gets a
                ' zero Z component in its gradient.
                Dim inverseJacobian As LittleMatrix = jacobian.Inverse(False, False)
                ' A Nothing result from Inverse signals a singular Jacobian, meaning collapsed or
                ' zero-area geometry, and this is reported as a SolverException.
                If inverseJacobian Is Nothing Then Throw New SolverException("Invalid element shape for element " & thisElement.ElemId)
                For row As Integer = 1 To 2
                    For col As Integer = 1 To 2
                        gradMat(row, col) = inverseJacobian(row, col)
                    Next
                Next
            Else
                Dim jacobian As New LittleMatrix(3, 3)
                For n As Integer = 1 To thisElement.Etype
                    jacobian(1, 1) += pr(n) * nodeCoordinates(n).X
                    jacobian(2, 1) += ps(n) * nodeCoordinates(n).X
                    jacobian(3, 1) += pt(n) * nodeCoordinates(n).X
                    jacobian(1, 2) += pr(n) * nodeCoordinates(n).Y
                    jacobian(2, 2) += ps(n) * nodeCoordinates(n).Y
                    jacobian(3, 2) += pt(n) * nodeCoordinates(n).Y
                    jacobian(1, 3) += pr(n) * nodeCoordinates(n).Z
                    jacobian(2, 3) += ps(n) * nodeCoordinates(n).Z
                    jacobian(3, 3) += pt(n) * nodeCoordinates(n).Z
                Next
                ' For solid elements gradMat is replaced by the full 3x3 inverse. That inverse can
                ' be Nothing, which the check after the If handles.
                gradMat = jacobian.Inverse(False, False)
            End If
            If gradMat Is Nothing Then Throw New SolverException("Invalid element shape for element " & thisElement.ElemId)
            ' The global gradient is the sum over nodes of J^-1 times (dN/dr, dN/ds, dN/dt) times
            ' the nodal value. For example, J = diag(2, 0.5) gives J^-1 = diag(0.5, 2), so dN/dx =
            ' 0.5·dN/dr and dN/dy = 2·dN/ds.
            For n As Integer = 1 To thisElement.Etype
                grad = grad.Plus(gradMat.Times(New VectorDouble(pr(n), ps(n), pt(n))).Times(fieldVariableAtNodes(n)))
            Next
        End If
        Return grad
    End Function
    ''' <summary>
    ''' Each node's value is found by evaluating the integration-point shape functions at that
    ''' node's position, given in coordinates where the integration points act as nodes, and
    ''' weighting each point's value by them. For example, with two points at values 10 and 20 and N
    ''' = (1.5, -0.5) at a node, the result is 15 − 10 = 5, which lies outside the range of the
    ''' point values.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double, NodeSInGaussElementCoordinates() As Double) As Double()
        Dim values(ElementImplementation.EType(elementShape)) As Double
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            ' S is taken from the supplied array and T is fixed at 0, so this overload serves 2D
            ' shapes.
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), NodeSInGaussElementCoordinates(node), 0)
            For iPt As Integer = 1 To integrationPoints.NumPoints
                values(node) += valuesAtIntegrationPoints(iPt) * N(iPt)
            Next
        Next
        Return values
    End Function
    ''' <summary>
    ''' This is the one-dimensional form for Vector6 values: only R comes from the node array, and S
    ''' and T are passed as 0. Every stress component is extrapolated with the same weights.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double) As Vector6()
        Dim values(ElementImplementation.EType(elementShape)) As Vector6
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), 0, 0)
            For iPt As Integer = 1 To integrationPoints.NumPoints
                ' Each Vector6 starts from the array's default element and accumulates the
                ' weighted sum component by component.
                values(node) = values(node).Plus(valuesAtIntegrationPoints(iPt).Times(N(iPt)))
            Next
        Next
        Return values
    End Function
    ''' <summary>
    ''' This is the two-dimensional form for Vector6 values; T is fixed at 0.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double, NodeSInGaussElementCoordinates() As Double) As Vector6()
        Dim values(ElementImplementation.EType(elementShape)) As Vector6
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), NodeSInGaussElementCoordinates(node), 0)
            For iPt As Integer = 1 To integrationPoints.NumPoints
                values(node) = values(node).Plus(valuesAtIntegrationPoints(iPt).Times(N(iPt)))
            Next
        Next
        Return values
    End Function
    ''' <summary>
    ''' This is the three-dimensional form for Vector6 values, with R, S and T all read per node.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double, NodeSInGaussElementCoordinates() As Double, NodeTInGaussElementCoordinates() As Double) As Vector6()
        Dim values(ElementImplementation.EType(elementShape)) As Vector6
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), NodeSInGaussElementCoordinates(node), NodeTInGaussElementCoordinates(node))
            For iPt As Integer = 1 To integrationPoints.NumPoints
                values(node) = values(node).Plus(valuesAtIntegrationPoints(iPt).Times(N(iPt)))
            Next
        Next
        Return values
    End Function
    ''' <summary>
    ''' Returns Nothing in three cases: no displacements are available, a 3D analysis element is not
    ''' a volume, or a 2D analysis element is not flat. Otherwise it returns one Vector6 per node,
    ''' indexed from 1.
    ''' </summary>
    Public Shared Function StressContinuumOneElement(analysisType As AnalysisTypeType, thisElement As ElementWrapper, globalTemperatureDiffs() As Double, fieldVariables As SolutionVariableCollection, pose As ElementPose, globalCoordinates As Boolean, incompatibleModeHex8 As Boolean) As Vector6()
        ' Displacements are requested with three components in 3D analyses and two otherwise.
        ' StressMembrane reads only X and Y.
        Dim nodeDisplacements() As VectorDouble = If(ModelData.Is3D(analysisType), fieldVariables.NodeDisplacements(thisElement, 3), fieldVariables.NodeDisplacements(thisElement, 2))
        Dim stresses() As Vector6 = Nothing
        If nodeDisplacements Is Nothing Then
            stresses = Nothing
        Else
            Dim elementTemperatureDiffs(thisElement.Etype) As Double
            For node As Integer = 1 To thisElement.Etype
                ' Temperature differences are indexed by global node number, so
                ' globalTemperatureDiffs must cover every node id this element references.
                elementTemperatureDiffs(node) = globalTemperatureDiffs(thisElement.Node(node))
            Next
            Dim elementPotentials() As Double = Nothing 'piezoelectric
            ' Potentials are gathered only when the element carries the electric-potential DOF.
            ' Otherwise elementPotentials stays Nothing and is passed on that way.
            If thisElement.Dofs.Contains(PointLoad.PointLoadType.ElectricPotential) Then
                ReDim elementPotentials(thisElement.Etype)
                For node As Integer = 1 To thisElement.Etype
                    elementPotentials(node) = fieldVariables.NodeValue(FieldVariableType.ElectricPotential, thisElement.Node(node))
                Next
            End If
            If ModelData.Is3D(analysisType) Then
                If thisElement.IsVolume Then
                    ReDim stresses(thisElement.Etype)
                    Dim elasticityTensor As Tensor4thOrder = thisElement.ElasticityTensor(pose)
                    Dim alphaX As Double = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff1)
                    Dim alphaY As Double = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff2)
                    Dim alphaZ As Double = thisElement.MaterialNeverNone.CalcProp(MaterialProp.ThermalExpansionCoeff3)
                    Dim nodeCoordinates() As VectorDouble = thisElement.GetAllCoordinatesNonDeformed(Nothing)
                    Dim eMatrixTransposed As LittleMatrix = thisElement.PiezoelectricEMatrix(pose).Transpose
                    ' Incompatible-mode data is built only for HEX8 shapes and only when the
                    ' caller asks for it; every other element passes Nothing.
                    Dim hex8Incompat As IncompatibleHex8 = If(thisElement.Shape = ShapeType.HEX8 And incompatibleModeHex8, New IncompatibleHex8(thisElement, pose), Nothing)
                    ReDim stresses(thisElement.Etype)
                    Dim stressAtEachNode() As Double
                    For node As Integer = 1 To thisElement.Etype
                        ' Stresses are evaluated at each node's own natural coordinates (Node_R,
                        ' Node_S, Node_T) rather than extrapolated from integration points, which
                        ' differs from the membrane path.
                        stressAtEachNode = SolutionVariableCollection.StressSolidAtOnePoint(thisElement, nodeCoordinates, elementTemperatureDiffs, nodeDisplacements, elasticityTensor.Matrix, thisElement.Node_R(node), thisElement.Node_S(node), thisElement.Node_T(node), alphaX, alphaY, alphaZ, eMatrixTransposed, elementPotentials, pose, hex8Incompat)
                        stresses(node) = Vector6.From1BasedArray(stressAtEachNode)
                    Next

                    ' Without this step stresses stay in global axes. With it, they are rotated
                    ' into the element orientation given by pose.
                    If Not globalCoordinates Then
                        Dim transformSolid As LittleMatrix = ElementMatrices.OrientationTransformMatrixSolid(pose)
                        For node As Integer = 1 To thisElement.Etype
                            stresses(node) = stresses(node).Transform(transformSolid, 1, True)
                        Next
                    End If
                End If
            Else
                If thisElement.IsFlat Then
                    stresses = StressMembrane(thisElement, nodeDisplacements, thisElement.MaterialNeverNone, elementTemperatureDiffs, ModelData.IsAxisymmetric(analysisType))
                End If
            End If
        End If
        Return stresses
    End Function
    ''' <summary>
    ''' Stresses are computed at each integration point from the strain-displacement matrix and
    ''' thermal strains, then extrapolated to nodes through the integration rule.
    ''' </summary>
    Private Shared Function StressMembrane(thisElement As ElementWrapper, ByRef nodeDisplacements() As VectorDouble, material As MaterialProperties, elementTempDiffs() As Double, isAxi As Boolean) As Vector6()
        Dim xi, eta, detJacobian As Double
        Dim nstr As Integer
        Dim nodeStrainsA(4) As Double ' alpha
        Dim BMatrix(,) As Double
        Dim thermalStrains(4) As Double ' alpha
        ' Next there are some working variables.  It is convenient to identify
        ' the size of these one based arrays with the number 9.
        Dim prx(9), psx(9) As Double ' coordinate derivs
        ' There is an array for the element nodes...
        Dim nodeCoordinates() As VectorDouble
        Dim alpha1, alpha2, shearFactor As Double
        Dim jacobian As LittleMatrix = Nothing
        nodeCoordinates = thisElement.GetAllCoordinatesNonDeformed(Nothing)

        'get full thermal strain vector no and apply it to the problem
        If material.MechanicalType = MaterialTypeType.Isotropic Then
            ' For isotropic material the same coefficient fills both in-plane terms and the fourth
            ' thermal-strain term.
            alpha1 = material.Prop(MaterialProp.ThermalExpansionCoeff)
            alpha2 = material.Prop(MaterialProp.ThermalExpansionCoeff)
            shearFactor = material.Prop(MaterialProp.ThermalExpansionCoeff)
        ElseIf material.MechanicalType = MaterialTypeType.Orthotropic Then
            ' For orthotropic material shearFactor stays 0, so the fourth thermal strain is zero.
            ' For any other material type all three factors stay 0 and no thermal strain is
            ' applied.
            alpha1 = material.Prop(MaterialProp.ThermalExpansionCoeffU)
            alpha2 = material.Prop(MaterialProp.ThermalExpansionCoeffV)
        End If


        ' The row count of this matrix decides how many strain and stress components are formed.
        ' Only when it is 4 is the fourth stress stored.
        Dim dPlaneStress As LittleMatrix = material.ElasticityMatrixMembrane(isAxi)
        ' ...and set the no of components of stress
        nstr = dPlaneStress.NumRows
        ' Get a temporary shape function array
        Dim pn(9) As Double
        ' Define the integration points
        Dim gaussTri As IIntegrationPoints
        If thisElement.Shape = ShapeType.TRI6 Then
            ' TRI6 elements use a three-point triangle rule, so their stresses come from three
            ' sampling points and are then extrapolated to all six nodes.
            gaussTri = IntegrationPointsTri3.GetInstance
        Else
            gaussTri = thisElement.IntegrationPoints(False, False)
        End If


        ' Hold integrated stresses for average at end
        Dim stressXs(gaussTri.NumPoints), stressYs(gaussTri.NumPoints),
        stressZs(gaussTri.NumPoints), stressXYs(gaussTri.NumPoints) As Double

        Dim ngp As Integer = gaussTri.NumPoints
        ' Do a loop over the integration points...
        For intpt As Integer = 1 To ngp
            ' Get position of integr'n pt.
            xi = gaussTri.R(intpt)
            eta = gaussTri.S(intpt)
            ' Evaluate shape funs. and derivs w.r.t. xi, eta in pn, prx and psx
            thisElement.ShapeFunctions(xi, eta, 0, pn)
            ' Passing Nothing for the T derivatives means only the in-plane derivatives are
            ' produced for these flat elements.
            thisElement.ShapeFunctionDerivatives(xi, eta, 0, prx, psx, Nothing)
            ' Invert the node values if the element is inverted
            If thisElement.Inverted(nodeCoordinates) Then
                ' When the node order is inverted, the node-indexed arrays are reordered here. The
                ' final nodal stresses are then restored with UnInvertNodeValues before return.
                thisElement.InvertNodeValues(pn, ShapeType.None)
                thisElement.InvertNodeValues(prx, ShapeType.None)
                thisElement.InvertNodeValues(psx, ShapeType.None)
            End If
            ' Get element temperature difference at gauss point
            Dim elemTempDiffGP As Double = 0
            For node As Integer = 1 To thisElement.Etype
                ' The temperature at the point is interpolated from the nodal differences with the
                ' same shape functions used for displacement.
                elemTempDiffGP += elementTempDiffs(node) * pn(node)
            Next
            ' Now the element and gauss point have been fully specified, so
            ' everything else should follow...

            ' Get thermal strains
            thermalStrains(1) = alpha1 * elemTempDiffGP
            thermalStrains(2) = alpha2 * elemTempDiffGP
            ' The third component gets no thermal strain.
            thermalStrains(3) = 0
            thermalStrains(4) = shearFactor * elemTempDiffGP
            ' Get strain-displacement matrix
            ElementMatrices.Jacobian2D(prx, psx, 0, nodeCoordinates, thisElement.Etype, jacobian, thisElement.ElemId, Nothing)
            ' BMatrix interleaves columns per node, X first then Y, so node j uses columns 2j−1
            ' and 2j. For example, node 3 uses columns 5 and 6.
            BMatrix = ElementMatrices.StrainDisplacementMatrixMembrane(thisElement, jacobian, prx, psx, isAxi, pn, detJacobian)

            ' Do a loop over stress components...
            For i As Integer = 1 To nstr

                ' The value is reset for each point because nodeStrainsA is reused across
                ' integration points.
                nodeStrainsA(i) = 0.0
                ' Sum B-matrix products into strains...
                For j As Integer = 1 To thisElement.Etype
                    nodeStrainsA(i) += BMatrix(i, (j - 1) * 2 + 1) * nodeDisplacements(j).X
                    nodeStrainsA(i) += BMatrix(i, (j - 1) * 2 + 2) * nodeDisplacements(j).Y
                Next j
                ' Correct using initial strains...
                nodeStrainsA(i) -= thermalStrains(i)
            Next i

            ' Stress equals D times (total strain − thermal strain), with components laid out in
            ' the elasticity matrix's row order.
            Dim stressXY() As Double = dPlaneStress.TimesVector(nodeStrainsA)
            stressXs(intpt) = stressXY(1)
            stressYs(intpt) = stressXY(2)
            stressZs(intpt) = stressXY(3)
            If nstr = 4 Then stressXYs(intpt) = stressXY(4)
        Next intpt

        ' Each stress component is extrapolated on its own with the rule that produced it.
        ' stressXYs stays all zero when nstr is below 4.
        Dim stressXNd() As Double = gaussTri.ExtrapolateToNodes(thisElement.Shape, stressXs)
        Dim stressYNd() As Double = gaussTri.ExtrapolateToNodes(thisElement.Shape, stressYs)
        Dim stressZNd() As Double = gaussTri.ExtrapolateToNodes(thisElement.Shape, stressZs)
        Dim stressXYNd() As Double = gaussTri.ExtrapolateToNodes(thisElement.Shape, stressXYs)
        ' Only the in-plane results are filled here; YZ and ZX are set to zero.
        Dim stressNd(thisElement.Etype) As Vector6
        For node As Integer = 1 To thisElement.Etype
            stressNd(node).XX = stressXNd(node)
            stressNd(node).YY = stressYNd(node)
            stressNd(node).ZZ = stressXYNd(node)
            stressNd(node).XY = stressZNd(node)
            stressNd(node).YZ = 0
            stressNd(node).ZX = 0
        Next
        If thisElement.Inverted(nodeCoordinates) Then thisElement.UnInvertNodeValues(stressNd)

        Return stressNd
    End Function
    ''' <summary>
    ''' Returns the axial force in a two-node line element. For springs this is k times (elongation
    ''' + pretension). For isotropic bars it is E·A·(elongation/L − α·ΔT). If displacements are
    ''' Nothing, or no branch matches, it returns 0.
    ''' </summary>
    Public Shared Function LineTensileForceLinear(thisElement As ElementWrapper, nodeDisplacements() As VectorDouble, elementTemperatureDiffs() As Double, is3D As Boolean, preTensionDisplacements As System.Collections.Generic.Dictionary(Of Integer, Double), pose As ElementPose) As Double
        Dim axialForce As Double
        ' The temperature change is the mean of the two nodes' differences, so
        ' elementTemperatureDiffs must hold at least indices 1 and 2.
        Dim thisTemp As Double = (elementTemperatureDiffs(1) + elementTemperatureDiffs(2)) / 2
        Dim axialElongation As Double

        If is3D Then
            If nodeDisplacements IsNot Nothing Then
                Dim dr As VectorDouble
                If thisElement.IsGap Then
                    ' Gap elements take their direction from the pose-dependent gap direction.
                    ' Other elements use the unit vector from node 1 to node 2.
                    dr = thisElement.GapDirection(pose)
                Else
                    dr = thisElement.GetCoordinatesNonDeformed(2, Nothing)
                    dr = dr.Minus(thisElement.GetCoordinatesNonDeformed(1, Nothing))
                    dr = dr.Normalized
                End If

                ' Elongation is the relative displacement of node 2 over node 1, projected on the
                ' axis; a positive value means stretching.
                axialElongation = dr.Dot(nodeDisplacements(2).Minus(nodeDisplacements(1)))
                If thisElement.IsSpring Then
                    Dim preTension As Double
                    ' A pretension entry is added only when one exists for this element id.
                    ' preTensionDisplacements must not be Nothing when the element is a spring.
                    If preTensionDisplacements.TryGetValue(thisElement.ElemId, preTension) Then
                        axialForce = thisElement.MaterialNeverNone.Prop(MaterialProp.SpringConstant) * (axialElongation + preTension)
                    Else
                        axialForce = axialElongation * thisElement.MaterialNeverNone.Prop(MaterialProp.SpringConstant)
                    End If
                Else
                    If thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.Isotropic Then
                        ' For example, E = 200e9, A = 1e-4, L = 2, elongation = 1e-3 and ΔT = 0
                        ' give a strain of 5e-4 and a force of 1e4.
                        axialForce = thisElement.MaterialNeverNone.CalcProp(MaterialProp.YoungsModulus) * thisElement.MaterialNeverNone.CalcProp(MaterialProp.CrossSecArea) * ((axialElongation / thisElement.LengthNonOffset) - thisElement.MaterialNeverNone.Prop(MaterialProp.ThermalExpansionCoeff) * thisTemp)
                    ElseIf thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.TensionOnly Or thisElement.IsGap Then
                        axialForce = axialElongation * ElementMatrices.AxialStiffnessGap(thisElement, thisElement.MaterialNeverNone, nodeDisplacements, pose)
                    End If
                End If
            End If
        Else
            Dim dr As VectorDouble
            ' The 2D direction is built from X and Y only and is computed before the displacement
            ' check.
            dr.X = thisElement.GetCoordinatesNonDeformed(2, Nothing).X - thisElement.GetCoordinatesNonDeformed(1, Nothing).X
            dr.Y = thisElement.GetCoordinatesNonDeformed(2, Nothing).Y - thisElement.GetCoordinatesNonDeformed(1, Nothing).Y
            dr.Normalize()
            If nodeDisplacements IsNot Nothing Then
                axialElongation = nodeDisplacements(2).Dot(dr) - nodeDisplacements(1).Dot(dr)
                If thisElement.IsSpring Then
                    Dim preTension As Double
                    If preTensionDisplacements.TryGetValue(thisElement.ElemId, preTension) Then
                        axialForce = thisElement.MaterialNeverNone.Prop(MaterialProp.SpringConstant) * (axialElongation + preTension)
                    Else
                        axialForce = axialElongation * thisElement.MaterialNeverNone.Prop(MaterialProp.SpringConstant)
                    End If
                ElseIf thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.Isotropic Or thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.TensionOnly Then
                    axialForce = thisElement.MaterialNeverNone.CalcProp(MaterialProp.YoungsModulus) * thisElement.MaterialNeverNone.CalcProp(MaterialProp.CrossSecArea) * ((axialElongation / thisElement.LengthNonOffset) - thisElement.MaterialNeverNone.Prop(MaterialProp.ThermalExpansionCoeff) * thisTemp)
                End If
            End If
        End If
        Return axialForce
    End Function
End Class
