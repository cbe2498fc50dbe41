''' <summary>
''' Collects a temperature for each node and one reference temperature through ILoadable.ApplyLoad.
''' Apply then turns each element's temperature difference into equivalent nodal forces and passes
''' them to another ILoadable. Node temperatures and the reference both start at the same large
''' constant, and TemperatureDifference gives zero while either still holds it, so the temperature
''' loads must be received before Apply has any effect. Apply dispatches on analysis type and
''' element shape to membrane, 2D truss, solid, curved shell or 3D beam routines. Some routines fill
''' a buffer with three translational entries per node; the others return a six-DOF vector that is
''' applied through ElementMatrices.ApplyLoadVector6Dof.
''' </summary>
Friend Class LoadableThermalStrain
    Implements ILoadable


    Private Temperatures() As Double
    Private NodeCount As Integer

    Private _ReferenceTemperature As Double

    Sub New(ByVal numberOfNodes As Integer)
        NodeCount = numberOfNodes
        ' ReDim gives numberOfNodes+1 slots and node ids are used directly as indices, so slot 0
        ' is never filled; for example, 5 nodes use indices 1 to 5.
        ReDim Temperatures(numberOfNodes)
        Dim i As Integer
        For i = 1 To numberOfNodes
            Temperatures(i) = 1.0633823966279327E+37
        Next

        ' Until a ThermalStrainRefTemperature load replaces this value, Apply returns without
        ' applying anything.
        _ReferenceTemperature = 1.0633823966279327E+37
    End Sub

    Public Function DeepCopy() As LoadableThermalStrain
        Dim copy As New LoadableThermalStrain(NodeCount)
        copy._ReferenceTemperature = _ReferenceTemperature
        ' The array built by the constructor is replaced by a clone, so both objects hold separate
        ' arrays of the same Double values.
        copy.Temperatures = CType(Me.Temperatures.Clone, Double())
        Return copy
    End Function

    Public Function TemperatureDifference(ByVal nodeId As Integer) As Double
        ' With reference 20 and node temperature 80 the result is 60. A node still holding the
        ' constructor's constant contributes 0, as does every node when the reference still holds
        ' it.
        If _ReferenceTemperature = 1.0633823966279327E+37 Then Return 0.0
        If Temperatures(nodeId) = 1.0633823966279327E+37 Then Return 0.0
        Return Temperatures(nodeId) - _ReferenceTemperature
    End Function

    Public Function GetTemperature(ByVal nodeId As Integer) As Double
        Dim LocalTemp As Double = Temperatures(nodeId)
        ' An unset node falls back to the reference temperature. If the reference is also unset,
        ' the constant itself is returned.
        If LocalTemp = 1.0633823966279327E+37 Then
            Return _ReferenceTemperature
        Else
            Return LocalTemp
        End If
    End Function


    Public Sub Apply(ByRef Model As ModelData, ByVal equations As ILoadable, ByVal poses As System.Collections.Generic.List(Of ElementPose))
        If _ReferenceTemperature = 1.0633823966279327E+37 Then Return

        Dim E As ElementWrapper
        Dim M As MaterialProperties
        Dim Lc As Double()
        Dim LoadVec() As Double

        For ElementId As Integer = 1 To Model.NumElements
            ' Lc is reallocated for each element so no forces carry over between elements. Node k
            ' uses entries (k-1)*3+1 to (k-1)*3+3, so for a 4-node element entries 1 to 12 are
            ' filled.
            ReDim Lc(120)
            Array.Clear(Lc, 0, Lc.Length)
            ' Cleared on every element so that the fallback branch below uses Lc unless this
            ' element's branch produced a six-DOF vector.
            LoadVec = Nothing

            E = Model.Element(ElementId)
            M = E.MaterialNeverNone()

            If E.IsPiezoElectric Then
                ' The exception stops Apply partway, so loads already passed to equations for
                ' earlier elements stay applied.
                Throw New SolverException("Thermal stress cannot be used with piezoelectric material.")
            End If

            ' For analysis types not listed, and for shapes not matched, Lc stays all zero and the
            ' loop below still calls ApplyLoad with zero forces for each node.
            Select Case Model.AnalysisType
                Case AnalysisTypeType.Static2D, AnalysisTypeType.FrequencySweep2D, AnalysisTypeType.Modal2D
                    If M.IsSpring6DofSpringDamperGap Then
                        'No thermal stress
                    ElseIf E.IsFlat Then
                        MembraneThermalStress(E, E.GetAllCoordinatesNonDeformed(Nothing), Lc, M, Model.IsAxisymmetric, M.Prop(MaterialProp.PlaneStrain) = 1.0)
                    ElseIf E.Shape = ShapeType.LINE2 Then
                        BeamTruss2DThermalStress(E, Lc, M)
                    End If
                Case AnalysisTypeType.Static3D
                    If E.IsVolume Then
                        SolidThermalLoadVector(E, Lc, M, poses(ElementId))
                    ElseIf M.IsSpring6DofSpringDamperGap Then
                        'No thermal stress
                    ElseIf E.IsFlat Then
                        Using shell As CurvedShell = CurvedShell.Create(E, poses(ElementId), Nothing)
                            ' Slot 0 of nodeDTs is unused; the shell is disposed when the Using
                            ' block ends.
                            Dim nodeDTs(E.Etype) As Double
                            For iNode As Integer = 1 To E.Etype
                                nodeDTs(iNode) = TemperatureDifference(E(iNode))
                            Next
                            LoadVec = shell.ThermalLoadVector(nodeDTs)
                        End Using
                    ElseIf E.Shape = ShapeType.LINE2 Then
                        LoadVec = BeamTruss3DThermalStress(E, M, poses(ElementId))
                    End If
            End Select


            If LoadVec IsNot Nothing Then
                ' Six-DOF vectors from the shell and 3D beam branches go through the coupling
                ' helper; all other branches use the X, Y and Z entries of Lc for each node.
                ElementMatrices.ApplyLoadVector6Dof(E, AddressOf equations.ApplyLoad, LoadVec)
            Else
                ' Apply loads for each node
                For iNode As Integer = 1 To E.Etype
                    equations.ApplyLoad(E(iNode), PointLoad.PointLoadType.ForceX, Lc((iNode - 1) * 3 + 1))
                    equations.ApplyLoad(E(iNode), PointLoad.PointLoadType.ForceY, Lc((iNode - 1) * 3 + 2))
                    equations.ApplyLoad(E(iNode), PointLoad.PointLoadType.ForceZ, Lc((iNode - 1) * 3 + 3))
                Next
            End If

        Next
    End Sub

    Private Sub BeamTruss2DThermalStress(ByVal ThisElement As ElementWrapper, ByRef loadVector() As Double, ByVal material As MaterialProperties)

        Dim direction As VectorDouble = ThisElement.GetCoordinatesNonDeformed(2, Nothing).Minus(ThisElement.GetCoordinatesNonDeformed(1, Nothing))
        Dim iLength As Double = direction.Magnitude
        direction = direction.Times(1.0 / iLength)
        ' The axial load uses the mean of the two end differences; for example, ends at 10 and 30
        ' give 20.
        Dim deltaT As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        ' The axial force is section area times Young's modulus times expansion coefficient times
        ' the mean temperature difference. It is applied as equal and opposite forces along the
        ' unit direction, with node 1 negative and node 2 positive.
        Dim direction_lambda As Double = material.CalcProp(MaterialProp.SectionArea, False) * material.CalcProp(MaterialProp.YoungsModulus, False) * material.Prop(MaterialProp.ThermalExpansionCoeff) * deltaT

        loadVector(1) = -direction.X * direction_lambda
        loadVector(2) = -direction.Y * direction_lambda
        ' Node 2 starts at entry 4 because Lc holds three entries per node; entries 3 and 6 stay
        ' zero in 2D.
        loadVector(4) = direction.X * direction_lambda
        loadVector(5) = direction.Y * direction_lambda
    End Sub


    Private Function BeamTruss3DThermalStress(ByVal ThisElement As ElementWrapper, ByVal material As MaterialProperties, ByVal pose As ElementPose) As Double()

        ' Unlike the 2D routine, coordinates here come from the element pose.
        Dim nodeCoords() As VectorDouble = ThisElement.GetAllCoordinatesNonDeformed(pose)
        Dim direction As VectorDouble = nodeCoords(2).Minus(nodeCoords(1))
        Dim iLength As Double = direction.Magnitude
        direction = direction.Times(1.0 / iLength)
        Dim deltaT As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        Dim direction_lambda As Double = material.CalcProp(MaterialProp.SectionArea, False) * material.CalcProp(MaterialProp.YoungsModulus, False) * material.Prop(MaterialProp.ThermalExpansionCoeff) * deltaT

        ' Indices 1 to 12 hold six DOFs per node, so the translations of node 1 are entries 1 to 3
        ' and those of node 2 are entries 7 to 9.
        Dim loadVector(12) As Double
        loadVector(1) = -direction.X * direction_lambda
        loadVector(2) = -direction.Y * direction_lambda
        loadVector(3) = -direction.Z * direction_lambda
        loadVector(7) = direction.X * direction_lambda
        loadVector(8) = direction.Y * direction_lambda
        loadVector(9) = direction.Z * direction_lambda

        ' If either end releases its axial translation, the whole vector is zeroed and the element
        ' adds no thermal force.
        If pose.DofRelease(ElementPose.BeamLocalDofs.Node1TU) Or pose.DofRelease(ElementPose.BeamLocalDofs.Node2TU) Then
            For i As Integer = 1 To 12
                loadVector(i) = 0
            Next
        End If

        ' The transposed offset coupling matrix for the pose maps the end forces onto the node
        ' DOFs.
        Return ElementMatrices.BeamOffsetCouplingMatrix(pose).Transpose.TimesVector(loadVector)
    End Function

    ' Apply the force associated with an imposed temperature
    ' to the equation loads associated with the nodes of this element.
    Private Sub MembraneThermalStress(ByVal thisElement As ElementWrapper, ByVal nodeCoordinates() As VectorDouble, ByRef loadVec() As Double,
                                      ByVal material As MaterialProperties, ByVal isAxi As Boolean, ByVal isPlaneStrain As Boolean)
        Dim PoissonsRatio As Double = material.Prop(MaterialProp.PoissonRatio)
        Dim temperatureStress(4) As Double
        Dim EMod As New LittleMatrix(4, 4)

        '--------------------
        'Initialize EMod matrix and temp array
        If isAxi Or isPlaneStrain Then
            temperatureStress(1) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - 2.0 * PoissonsRatio)
            temperatureStress(2) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - 2.0 * PoissonsRatio)
            temperatureStress(3) = 0.0
            temperatureStress(4) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - 2.0 * PoissonsRatio)
        Else
            EMod(1, 1) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - PoissonsRatio ^ 2.0)
            EMod(1, 2) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - PoissonsRatio ^ 2.0) * PoissonsRatio
            EMod(2, 1) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - PoissonsRatio ^ 2.0) * PoissonsRatio
            EMod(2, 2) = material.CalcProp(MaterialProp.YoungsModulus, False) / (1.0 - PoissonsRatio ^ 2.0)
        End If

        '--------------------
        'Do integration for stresses
        For intKount As Integer = 1 To thisElement.IntegrationPoints(False, False).NumPoints
            Dim StressCompXX As Double
            Dim radius As Double
            Dim d(4) As Double
            Dim Sr(9), Ss(9) As Double
            Dim R As Double = thisElement.IntegrationPoints(False, False).R(intKount)
            Dim s As Double = thisElement.IntegrationPoints(False, False).S(intKount)
            Dim sz(9) As Double
            thisElement.ShapeFunctions(R, s, 0, sz)
            thisElement.ShapeFunctionDerivatives(R, s, 0, Sr, Ss, Nothing)

            'If element is inverted swap nodes 3 and 4 field values
            If thisElement.Inverted(nodeCoordinates) Then
                thisElement.InvertNodeValues(sz, ShapeType.None)
                thisElement.InvertNodeValues(Sr, ShapeType.None)
                thisElement.InvertNodeValues(Ss, ShapeType.None)
            End If

            ' The temperature difference is interpolated to the integration point with the shape
            ' functions.
            Dim DeltaTemp As Double = 0.0
            For NodeInx As Integer = 1 To thisElement.Etype
                DeltaTemp += TemperatureDifference(thisElement(NodeInx)) * sz(NodeInx)
            Next

            ' Component 3 stays zero, so shear gets no thermal strain.
            Dim ThermalStrain(4) As Double
            ThermalStrain(1) = material.Prop(MaterialProp.ThermalExpansionCoeff) * DeltaTemp
            ThermalStrain(2) = material.Prop(MaterialProp.ThermalExpansionCoeff) * DeltaTemp
            ThermalStrain(4) = material.Prop(MaterialProp.ThermalExpansionCoeff) * DeltaTemp

            If isAxi Or isPlaneStrain Then
                For i As Integer = 1 To 4
                    d(i) = temperatureStress(i) * ThermalStrain(i)
                Next
            Else
                ' Rows 3 and 4 of EMod are zero, so in plane stress only d(1) and d(2) are
                ' nonzero.
                d = EMod.TimesVector(ThermalStrain)
            End If

            Dim detJ As Double
            Dim xs As LittleMatrix
            ' detJ and xs are left unset above and are filled by this call before use.
            ElementMatrices.Jacobian2D(Sr, Ss, detJ, nodeCoordinates, thisElement.Etype, xs, thisElement.ElemId, Nothing)

            ' radius is assigned only through this call; in the axisymmetric case the
            ' circumference 2πr then serves as the thickness.
            Dim XX(,) As Double = ElementMatrices.StrainDisplacementMatrixMembrane(thisElement, xs, Sr, Ss, isAxi, sz, radius)
            Dim thickness As Double

            If isAxi Then
                thickness = radius * 2 * Math.PI
            Else
                thickness = material.CalcProp(MaterialProp.Thickness, False)
            End If

            ' Despite its name, jac holds the integration weight; detJ is applied separately
            ' below.
            Dim jac As Double = thisElement.IntegrationPoints(False, False).Weight(intKount)

            ' XX has two columns per node, while loadVec has three entries per node, so the Z
            ' entry of each node is left untouched.
            For k1 As Integer = 1 To thisElement.Etype
                For k2 As Integer = 1 To 2
                    StressCompXX = 0.0
                    For StressComponent As Integer = 1 To 4
                        StressCompXX = StressCompXX + XX(StressComponent, (k1 - 1) * 2 + k2) * d(StressComponent)
                    Next
                    '-----------------
                    'Apply the force associated with unit temperature to the force into the model.
                    loadVec((k1 - 1) * 3 + k2) += StressCompXX * thickness * jac * detJ
                Next
            Next

        Next
    End Sub

    ''' <summary>
    ''' Interpolates the node temperature differences at the local point with up to 20 shape
    ''' functions. It builds a strain vector from the expansion tensor, doubling the off-diagonal
    ''' terms as engineering shear, and scales it by the interpolated difference. For example, a
    ''' diagonal of 1e-5 and a difference of 50 give normal strains of 5e-4.
    ''' </summary>
    Public Shared Function ThermalStrainVector(ByVal thisElement As ElementWrapper, ByVal localNodeTemperatureDiffs() As Double,
                                              ByVal thermalExpansionCoefficientTensor As LittleMatrix, ByVal localCoords As VectorDouble) As Vector6

        Dim DeltaTemp As Double = 0.0
        Dim shapeFunctions(20) As Double
        thisElement.ShapeFunctions(localCoords.X, localCoords.Y, localCoords.Z, shapeFunctions)
        For NodeInx As Integer = 1 To thisElement.Etype
            DeltaTemp += localNodeTemperatureDiffs(NodeInx) * shapeFunctions(NodeInx)
        Next
        Dim thermalStrain As New Vector6 With {.c11 = thermalExpansionCoefficientTensor(1, 1), .c22 = thermalExpansionCoefficientTensor(2, 2), .c33 = thermalExpansionCoefficientTensor(3, 3),
                                     .c12 = 2.0 * thermalExpansionCoefficientTensor(1, 2), .c23 = 2.0 * thermalExpansionCoefficientTensor(2, 3), .c31 = 2.0 * thermalExpansionCoefficientTensor(1, 3)}
        Return thermalStrain.Times(DeltaTemp)
    End Function


    Private Sub SolidThermalLoadVector(ByVal ThisElement As ElementWrapper, ByRef LoadVector() As Double, ByVal material As MaterialProperties, ByVal pose As ElementPose)

        Dim alphaX As Double = material.CalcProp(MaterialProp.ThermalExpansionCoeff_x, False)
        Dim alphaY As Double = material.CalcProp(MaterialProp.ThermalExpansionCoeff_y, False)
        Dim alphaZ As Double = material.CalcProp(MaterialProp.ThermalExpansionCoeff_z, False)
        ' The three expansion coefficients are rotated by the pose, so the thermal strain follows
        ' the element's orientation.
        Dim thermalTensor As LittleMatrix = ElementMatrices.Rotated3x3Tensor(alphaX, alphaY, alphaZ, pose)

        Dim deltaTemp(ThisElement.Etype) As Double
        For iNode As Integer = 1 To ThisElement.Etype
            deltaTemp(iNode) = TemperatureDifference(ThisElement(iNode))
        Next

        ' The lambda captures deltaTemp and thermalTensor and is called at each integration point.
        ' The first column of the result holds three entries per node, which are copied into
        ' LoadVector.
        Dim integrals As LittleMatrix = ThisElement.IntegrateMatrix(New IntegrandThermalStressLoadVector(ThisElement, ThisElement.ElasticityTensor(pose),
                                                                     Function(rst As VectorDouble) LoadableThermalStrain.ThermalStrainVector(ThisElement, deltaTemp, thermalTensor, rst)), False, ThisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        For nodeInd As Integer = 1 To ThisElement.Etype
            LoadVector((nodeInd - 1) * 3 + 1) = integrals((nodeInd - 1) * 3 + 1, 1)
            LoadVector((nodeInd - 1) * 3 + 2) = integrals((nodeInd - 1) * 3 + 2, 1)
            LoadVector((nodeInd - 1) * 3 + 3) = integrals((nodeInd - 1) * 3 + 3, 1)
        Next
    End Sub

    ''' <summary>
    ''' Only Temperature and ThermalStrainRefTemperature loads are stored, and all other load types
    ''' are ignored. A repeated load for the same node or for the reference overwrites the earlier
    ''' value.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyLoad
        If dof = PointLoad.PointLoadType.Temperature Then
            Temperatures(nodeId) = value
        ElseIf dof = PointLoad.PointLoadType.ThermalStrainRefTemperature Then
            _ReferenceTemperature = value
        End If
    End Sub

    ''' <summary>
    ''' Stiffness, mass, damping and node transforms sent here are discarded, so this object holds
    ''' only the temperature data.
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix

    End Sub

    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix

    End Sub

    Public Sub ApplyDampingMatrix(ByVal matrixReal As Bridador.ElementMatrix, ByVal matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix

    End Sub

    Public Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform

    End Sub

End Class
