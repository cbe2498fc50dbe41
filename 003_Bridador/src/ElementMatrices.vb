' Builds element-level finite element quantities for a solver: stiffness, mass, damping and
' conductance or capacity matrices, nodal load vectors from body, surface, edge and line loads,
' and the orientation, offset and end-release transforms for line elements. ElementStiffness,
' ElementMass, ApplyElementDamping and ApplyElement1dof choose a builder from the analysis type
' and the element shape. Each builder either integrates through ElementWrapper.IntegrateMatrix or
' fills closed-form entries, and the closed-form symmetric builders fill only entries on and above
' the diagonal. Line elements are built in local axes and turned to global ones as GᵀKG, where G
' repeats the 3x3 axis matrix on each node block. Beam end releases use a matrix P derived from
' the unreleased local stiffness, applied as PᵀKP to stiffness and mass and as Pᵀf to loads,
' before offsets are applied through a coupling matrix. Arrays indexed by node or DOF are used
' from index 1, leaving index 0 empty.
Imports System.Linq.Enumerable

''' <summary>
''' Every member is Shared, so the class keeps no state between calls; each result depends only on
''' the arguments and the model objects passed in.
''' </summary>
Friend Class ElementMatrices
    ''' <summary>
    ''' Area-weighted centroid of a set of faces: each face adds its area times its centroid (its
    ''' first moment), and the summed moment is divided by the summed area. Example: a face of area
    ''' 1 at (0,0,0) and one of area 3 at (4,0,0) give moment (12,0,0) over area 4, so the centroid
    ''' is (3,0,0). poses is indexed by element ID, and displacements is read only when forDisplay
    ''' is False.
    ''' </summary>
    Public Shared Function FaceCentroid(faces As IEnumerable(Of AFace), model As ModelData, forDisplay As Boolean, poses As List(Of ElementPose), Optional displacements As IGlobalVector = Nothing) As VectorDouble
        Dim total, moment As VectorDouble, areaOfFaces As Double
        total = New VectorDouble()
        Dim centroidForElement As VectorDouble
        Dim area As Double
        For Each face As AFace In faces
            Dim elem As ElementWrapper = model.Element(face.ElemID)
            Dim faceWrapper As FaceWrapper = elem.Face(face.FaceID)
            moment = New VectorDouble
            If forDisplay Then
                ' Display mode uses the element's approximate face center and area for the face's
                ' pose instead of integrating, and forms the moment from those two values.
                centroidForElement = elem.FaceCenterApproxForDisplay(face.FaceID, poses(face.ElemID))
                area = faceWrapper.AreaApprox(poses(face.ElemID))
                moment = centroidForElement.Times(area)
            Else
                ' For actual model (as opposed to display), define centroid in terms of deformed configuration
                Dim deformedCoordinates As VectorDouble() = elem.DeformedCoordinates(displacements)
                ' The area is the integral of the constant 1 over the deformed face;
                ' ScalarToSingleScalar returns a 1x1 matrix, so entry (1,1) holds the area.
                area = ElementMatrices.FaceIntegral(faceWrapper, IntegralMode.ScalarToSingleScalar, deformedCoordinates, False, Nothing, Function(position As VectorDouble) 1.0, Nothing, Nothing, model.AnalysisType, True, False, poses(face.ElemID))(1, 1)
                ' The first moment is the integral of the position vector itself over the same
                ' deformed face; VectorToVector returns a 3x1 column, which is read back as a
                ' vector.
                moment = ElementMatrices.FaceIntegral(faceWrapper, IntegralMode.VectorToVector, deformedCoordinates, False, Nothing, Nothing, Function(position As VectorDouble) position, Nothing, model.AnalysisType, True, False, poses(face.ElemID)).ColumnVector(1)
            End If
            total = total.Plus(moment)
            areaOfFaces += area
        Next face
        ' Dividing the total moment by the total area gives the centroid. With no faces the area
        ' sum stays zero and 1/0 becomes an infinite double rather than an exception, so callers
        ' must pass at least one face of nonzero area.
        FaceCentroid = total.Times(1 / areaOfFaces)
    End Function
    ''' <summary>
    ''' Store the strain-displacement relation divided into submatrices. Indices of strain vector with Voigt notation.
    ''' </summary>
    Public Shared Function StrainDisplacementSolid(eType As Integer, inverseJacobian As LittleMatrix, NR() As Double, NS() As Double, NT() As Double) As LittleMatrix
        ' Builds the 6 x (3·eType) strain-displacement matrix B at one point: node i owns the
        ' three columns starting at (i-1)·3+1 for its u, v and w, and the rows are the six Voigt
        ' strain components. NR, NS and NT hold the shape-function derivatives with respect to the
        ' natural coordinates r, s and t, used from index 1.
        Dim [dim] As Integer = 3
        Dim dimStrain As Integer = 6
        ' Shear rows are looked up from their tensor index pair rather than hard-coded, so the row
        ' order follows the Voigt convention of ContractTensorIndices; the normal strains take
        ' rows 1 to 3.
        Dim dShear12 As Integer = CommonUtilities.ContractTensorIndices(1, 2)
        Dim dShear23 As Integer = CommonUtilities.ContractTensorIndices(2, 3)
        Dim dShear31 As Integer = CommonUtilities.ContractTensorIndices(3, 1)

        Dim localMatrix As LittleMatrix = New LittleMatrix(dimStrain, [dim] * eType)

        For i = 1 To eType
            ' First column of node i in B. Example: node 2 starts at column 4, so its u, v and w
            ' go to columns 4, 5 and 6.
            Dim B As Integer = (i - 1) * [dim] + 1
            ' b1, b2 and b3 are the physical gradients dN_i/dx, dN_i/dy and dN_i/dz, each a row of
            ' the inverse Jacobian multiplied by the natural derivatives (dN/dr, dN/ds, dN/dt).
            Dim b1 As Double = inverseJacobian(1, 1) * NR(i) + inverseJacobian(1, 2) * NS(i) + inverseJacobian(1, 3) * NT(i)
            Dim b2 As Double = inverseJacobian(2, 1) * NR(i) + inverseJacobian(2, 2) * NS(i) + inverseJacobian(2, 3) * NT(i)
            Dim b3 As Double = inverseJacobian(3, 1) * NR(i) + inverseJacobian(3, 2) * NS(i) + inverseJacobian(3, 3) * NT(i)

            localMatrix(1, B + 0) = b1
            localMatrix(2, B + 1) = b2
            localMatrix(3, B + 2) = b3

            ' Shear rows hold engineering strain; the 1-2 row, for instance, is du/dy + dv/dx, so
            ' each shear row gets two derivative entries per node.
            localMatrix(dShear12, B + 0) = b2
            localMatrix(dShear12, B + 1) = b1
            localMatrix(dShear23, B + 1) = b3
            localMatrix(dShear23, B + 2) = b2
            localMatrix(dShear31, B + 0) = b3
            localMatrix(dShear31, B + 2) = b1
        Next i
        StrainDisplacementSolid = localMatrix
    End Function
    ''' <summary>
    ''' Returns the stiffness or conductance matrix of one element for the given analysis type. The
    ''' Select picks a builder from the analysis type, then from the element's geometry and
    ''' material. Any combination that no branch handles leaves localMatrix as Nothing, and that is
    ''' raised as a SolverException instead of being returned. displacement is read only by the gap
    ''' and 3D truss branches through NodeDisplacements, and incompatibleModeHex8 matters only for
    ''' HEX8 solids with mechanics.
    ''' </summary>
    Public Shared Function ElementStiffness(thisElement As ElementWrapper, analysisType As AnalysisTypeType, displacement As GlobalVector, pose As ElementPose, incompatibleModeHex8 As Boolean) As ElementMatrix
        Dim thisEm As MaterialProperties
        thisEm = thisElement.MaterialNeverNone()
        Dim localMatrix As ElementMatrix
        Dim elecMatrix As ElementMatrix = Nothing
        Dim mechMatrix As ElementMatrix = Nothing

        Select Case analysisType
            Case AnalysisTypeType.DynRespAxi, AnalysisTypeType.StaticAxi
                localMatrix = StiffnessMembrane(thisElement, thisEm, True)
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.MinCode
                ' In 2D analyses only flat elements and LINE2 elements get a matrix. LINE2
                ' elements with the truss flag, or with a material that passes
                ' IsSpring6DofSpringDamperGap, take the 2D bar form; all other LINE2 elements are
                ' treated as beams.
                If thisElement.IsFlat Then
                    localMatrix = StiffnessMembrane(thisElement, thisEm, False)
                ElseIf thisElement.Shape = ShapeType.LINE2 Then
                    If (thisElement.Truss Or thisEm.IsSpring6DofSpringDamperGap) Then
                        localMatrix = (Stiffness2dTruss(thisElement, thisEm))
                    Else
                        localMatrix = StiffnessBeam2D(thisElement, thisEm)
                    End If
                End If
            Case AnalysisTypeType.DynResp3D, AnalysisTypeType.Eigen3D, AnalysisTypeType.Static3D, AnalysisTypeType.Buckling3D
                If thisElement.IsVolume Then
                    If thisElement.HasMechanics() Then
                        ' The incompatible-mode formulation is used only when the flag is set and
                        ' the element is HEX8; every other solid shape uses StiffnessSolid.
                        If (incompatibleModeHex8 And thisElement.Shape = ShapeType.HEX8) Then
                            mechMatrix = (New IncompatibleHex8(thisElement, pose).Stiffness)
                        Else
                            mechMatrix = (StiffnessSolid(thisElement, pose))
                        End If
                    End If
                    If thisElement.HasElectrostatics() Then
                        elecMatrix = (Conductance1dof3D(thisElement, thisEm.PermittivityMatrix3D, PointLoad.PointLoadType.ElectricPotential, pose))
                        ' The electrostatic conductance block is negated before it is combined, so
                        ' the potential DOFs enter the coupled system with the opposite sign to
                        ' the mechanical block.
                        elecMatrix.InternalMatrix.MultiplyByScalar(-1.0)
                    End If
                    ' For a piezoelectric element localMatrix is the same object as mechMatrix, so
                    ' the electric block and the coupling matrix are added into the mechanical
                    ' matrix in place. A volume element with neither physics cannot be assembled
                    ' and is rejected here, naming its material.
                    If thisElement.HasElectrostatics() And thisElement.HasMechanics() Then
                        localMatrix = mechMatrix
                        localMatrix.AddMatrix(elecMatrix)
                        localMatrix.AddMatrix(PiezoCouplingMatrixSolid(thisElement, thisEm, pose))
                    ElseIf thisElement.HasElectrostatics() And Not thisElement.HasMechanics() Then
                        localMatrix = elecMatrix
                    ElseIf Not thisElement.HasElectrostatics() And thisElement.HasMechanics() Then
                        localMatrix = mechMatrix
                    ElseIf Not thisElement.HasElectrostatics() And Not thisElement.HasMechanics() Then
                        Throw New SolverException("Invalid material type in material """ & thisEm.Name & """.")
                    End If
                ElseIf thisElement.IsFlat Then
                    If thisElement.HasMechanics() Then
                        ' The shell object is disposable; its stiffness matrix is taken inside the
                        ' Using block, so the shell is released before the matrix is used.
                        Using thisShell As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                            localMatrix = (thisShell.StiffnessMatrix)
                        End Using
                    End If
                ElseIf thisElement.Shape = ShapeType.LINE2 Then
                    If thisElement.HasMechanics Then
                        ' Gap and tension-only materials take the gap branch, whose stiffness
                        ' depends on the current nodal displacements and is zero while the gap is
                        ' open.
                        If thisEm.MechanicalType = MaterialTypeType.Gap Or thisEm.MechanicalType = MaterialTypeType.TensionOnly Then
                            localMatrix = StiffnessGap(thisElement, thisEm, thisElement.NodeDisplacements(displacement), pose)
                        ElseIf thisElement.IsSixDofSpring Then
                            ' Six-DOF springs read their six stiffnesses straight from the
                            ' material properties and act along global directions.
                            localMatrix = StiffnessSixDofSpring(thisElement.Links, thisEm.Prop(MaterialProp.KU), thisEm.Prop(MaterialProp.KV), thisEm.Prop(MaterialProp.KW), thisEm.Prop(MaterialProp.KRU), thisEm.Prop(MaterialProp.KRV), thisEm.Prop(MaterialProp.KRW))
                        ElseIf thisElement.IsTrussNotTensionOnly Or
                                    thisElement.IsSpring Or
                                    thisEm.MechanicalType = MaterialTypeType.Damper Then
                            localMatrix = (Stiffness3dTrussLinear(thisElement, thisEm, thisElement.NodeDisplacements(displacement)))
                        ElseIf thisElement.IsBeam Then
                            localMatrix = StiffnessBeam3D(thisElement, pose)
                        End If
                    End If
                End If
            Case AnalysisTypeType.HelmholtzAcoustic2D
                ' Acoustic elements use unit conductivity in every direction and a single pressure
                ' DOF per node; the 2D case integrates over the undeformed coordinates with unit
                ' thickness.
                localMatrix = Conductance1dof2D(thisElement, 1.0, 1.0, 1.0, thisElement.GetAllCoordinatesNonDeformed(Nothing), PointLoad.PointLoadType.Pressure)
            Case AnalysisTypeType.HelmholtzAcoustic3D
                localMatrix = (Conductance1dof3D(thisElement, 1.0, 1.0, 1.0, PointLoad.PointLoadType.Pressure, pose))
        End Select

        ' An unassigned reference-type local is Nothing in Visual Basic, so this test catches
        ' every branch that produced no matrix.
        If localMatrix Is Nothing Then
            Throw New SolverException("Invalid material type for element " & thisElement.ElemId.ToString & ", material """ & thisEm.Name & """.")
        End If
        ' Every stored entry is scanned, so a NaN or infinite value, for example from a zero
        ' element length in EA/L, stops the solve with the element ID instead of entering the
        ' assembled system.
        For Each v In localMatrix.InternalMatrix.Matrix1D
            If CommonUtilities.IsNaNOrInfinity(v) Then
                Throw New SolverException("Invalid stiffness for element " & CType(thisElement.ElemId, String) & ".")
            End If
        Next
        ElementStiffness = localMatrix
    End Function
    ''' <summary>
    ''' Returns the mass matrix of one element, taken from thisElement; elemId is not read. The
    ''' density is the material's first density, wrapped in constant lambdas so the integration
    ''' routines can evaluate it at any natural point (r, s, t). Elements that get no mass, such as
    ''' LINE2 elements whose material passes IsSpring6DofSpringDamperGap, end with an empty matrix
    ''' rather than Nothing.
    ''' </summary>
    Public Shared Function ElementMass(analysisType As AnalysisTypeType, thisElement As ElementWrapper, elemId As Integer, pose As ElementPose) As ElementMatrix
        Dim thisEM As MaterialProperties
        thisEM = thisElement.MaterialNeverNone
        Dim density As Double = thisEM.Prop(MaterialProp.FirstDensity)
        Dim result As ElementMatrix = Nothing

        Select Case analysisType
            Case AnalysisTypeType.DynRespAxi
                ' Axisymmetric mass integrates two DOFs per node with the isAxi flag passed to the
                ' mass integrand.
                result = MassConsistentPlane(thisElement, thisElement.GetAllCoordinatesNonDeformed(Nothing), thisEM.CalcProp(MaterialProp.Thickness, False), Function(r As Double, s As Double, t As Double) density, 2, True)
            Case AnalysisTypeType.DynResp2D
                If thisElement.Shape = ShapeType.LINE2 Then
                    If thisElement.Truss Or thisEM.IsSpring6DofSpringDamperGap Then
                        ' Among line elements flagged as truss or with a spring-like material,
                        ' only true trusses get mass; the materials passing
                        ' IsSpring6DofSpringDamperGap are left massless.
                        If Not thisEM.IsSpring6DofSpringDamperGap Then
                            result = (MassMatrix2dTruss(thisElement, density, thisEM.CalcProp(MaterialProp.CrossSectionalArea, False)))
                        End If
                    Else
                        result = MassMatrix2dBeam(thisElement)
                    End If
                Else
                    result = MassConsistentPlane(thisElement, thisElement.GetAllCoordinatesNonDeformed(Nothing), thisEM.CalcProp(MaterialProp.Thickness, False), Function(r As Double, s As Double, t As Double) density, 2, False)
                End If
            Case AnalysisTypeType.DynResp3D, AnalysisTypeType.Eigen3D
                If thisElement.Shape = ShapeType.LINE2 Then
                    If thisElement.Truss Or thisEM.IsSpring6DofSpringDamperGap Then
                        If Not thisEM.IsSpring6DofSpringDamperGap Then
                            result = (MassMatrix3dTruss(thisElement, thisEM))
                        End If
                    Else
                        result = (MassMatrix3dBeam(thisElement, thisEM, pose))
                    End If
                ElseIf thisElement.IsFlat() Then
                    Using thisShell As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                        result = thisShell.MassMatrix6Dof()
                    End Using
                Else
                    ' The remaining 3D shapes are solids, whose three translational DOFs per node
                    ' share one scalar consistent-mass pattern.
                    result = (MassConsistentSolid(thisElement, Function(r As Double, s As Double, t As Double) density, 3))
                End If
            Case AnalysisTypeType.HelmholtzAcoustic2D
                ' For acoustics the mass coefficient is 1/c², where c is the speed of sound, with
                ' one pressure DOF per node. For c = 340 the coefficient is about 8.65e-6.
                result = MassConsistentPlane(thisElement, thisElement.GetAllCoordinatesNonDeformed(Nothing), 1.0, Function(r As Double, s As Double, t As Double) 1 / thisEM.Prop(MaterialProp.SpeedOfSound) ^ 2, 1, False)
            Case AnalysisTypeType.HelmholtzAcoustic3D
                result = (MassConsistentSolid(thisElement, Function(r As Double, s As Double, t As Double) 1 / thisEM.Prop(MaterialProp.SpeedOfSound) ^ 2, 1))
        End Select
        ' A zero-node ElementMatrix lets callers assemble the result unconditionally without
        ' adding any mass.
        If result Is Nothing Then
            result = New ElementMatrix(0, New PointLoad.PointLoadType() {}, New Integer() {}, True)
        End If
        ElementMass = result
    End Function
    ''' <summary>
    ''' Adds the damping matrix of a LINE2 element with damper material to abstractEquations through
    ''' ApplyStiffnessMatrix, in 2D or 3D dynamic response. No other element, material or analysis
    ''' type contributes, and nothing is applied for them.
    ''' </summary>
    Public Shared Sub ApplyElementDamping(analysisType As AnalysisTypeType, thisElement As ElementWrapper, material As MaterialProperties, abstractEquations As ILoadable)
        Dim localMatrix As ElementMatrix = Nothing
        Select Case analysisType

            Case AnalysisTypeType.DynResp2D
                If thisElement.Shape = ShapeType.LINE2 Then
                    If (material.MechanicalType = MaterialTypeType.Damper) Then
                        localMatrix = (Damping2dDamper(thisElement, material))
                    End If
                End If
            Case AnalysisTypeType.DynResp3D
                If thisElement.Shape = ShapeType.LINE2 Then
                    If (material.MechanicalType = MaterialTypeType.Damper) Then
                        localMatrix = (Damping3dSpringDamper(thisElement, material))
                    End If
                End If
        End Select
        If localMatrix IsNot Nothing Then
            abstractEquations.ApplyStiffnessMatrix(localMatrix)
        End If
    End Sub
    ''' <summary>
    ''' Add the temperature effects to the stiffness matrix. Add temperature load to the the forces.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ApplyElement1dof(temperatures As GlobalVector, kFactor As Integer, mFactor As Double, analysisType As AnalysisTypeType, thisElement As ElementWrapper, material As MaterialProperties, abstractEquations As ILoadable, pose As ElementPose)
        ' Builds the conductance matrix of a thermal or DC-current element and, in transient
        ' thermal analysis, adds mFactor times the heat-capacity matrix before applying the sum to
        ' abstractEquations. Conductivities are evaluated once at the element's average nodal
        ' temperature, while the capacity uses specific heat at the temperature interpolated to
        ' each integration point. kFactor 0 keeps only the capacity part and 1 keeps the
        ' conductance; a nonzero mFactor needs ThermalTransient3D, the only type for which the
        ' capacity matrix is built.
        Dim localMatrix As ElementMatrix
        Dim localMConsistent As ElementMatrix
        ' Nodal temperatures by local node number from index 1, read from the global temperature
        ' vector at each linked model node.
        Dim localTemperatures(thisElement.Etype) As Double
        For i As Integer = 1 To thisElement.Etype
            localTemperatures(i) = temperatures.Value(thisElement.Link(i), PointLoad.PointLoadType.Temperature)
        Next
        ' Plain arithmetic mean of the nodal temperatures; for a LINE2 element at 20 and 40 it is
        ' 30.
        Dim aveElementTemperature As Double = 0
        For i As Integer = 1 To thisElement.Etype
            aveElementTemperature += localTemperatures(i) / thisElement.Etype
        Next i
        'Get conductivities
        Dim conductivityX As Double, conductivityY As Double, conductivityZ As Double
        Dim dof As PointLoad.PointLoadType
        ' Thermal analyses use the thermal conductivities and the temperature DOF, and DC current
        ' uses the electric conductivities and the potential DOF. Any other analysis type leaves
        ' all three conductivities at zero.
        Select Case analysisType
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                conductivityX = material.CalcThermalConductivityU(aveElementTemperature)
                conductivityY = material.CalcThermalConductivityV(aveElementTemperature)
                conductivityZ = material.CalcThermalConductivityW(aveElementTemperature)
                dof = PointLoad.PointLoadType.Temperature
            Case AnalysisTypeType.DCCurrent3D
                conductivityX = material.CalcConductivityU(aveElementTemperature)
                conductivityY = material.CalcConductivityV(aveElementTemperature)
                conductivityZ = material.CalcConductivityW(aveElementTemperature)
                dof = PointLoad.PointLoadType.ElectricPotential
        End Select



        Select Case thisElement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                ' A resistor line is given by its resistance, so its conductance 1/R replaces the
                ' product of area, conductivity and length.
                If material.EMType = MaterialTypeType.Resistor Then
                    localMatrix = (Conductance1DofLine(thisElement, True, material.Prop(MaterialProp.Resistance), conductivityX, 0))
                Else
                    localMatrix = (Conductance1DofLine(thisElement, False, 0, conductivityX, material.CalcProp(MaterialProp.CrossSectionalArea, False)))
                End If
                If (analysisType = AnalysisTypeType.ThermalTransient3D) Then
                    ' The line's node coordinates are rotated into its local axes, so the line
                    ' mass integration runs along the element axis.
                    Dim transform As LittleMatrix = OrientationTransformMatrixLineNoOffset(thisElement, True, pose)
                    Dim transformedCoordinates() As VectorDouble = thisElement.GetAllCoordinatesNonDeformed(Nothing)
                    TransformVectorsInPlace(transformedCoordinates, transform)
                    localMConsistent = (MassConsistentLine(thisElement, transformedCoordinates, material.CalcProp(MaterialProp.CrossSectionalArea, False), Function(r As Double, s As Double, t As Double) SpecificHeatTimesDensity(thisElement, Interpolate(thisElement, localTemperatures, r, s, t)), 1))
                End If
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                ' Surface elements use a 2x2 in-plane conductivity built from the first two
                ' conductivities; conductivityZ is not part of it.
                Using thisSurface As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                    Dim conductivity = New LittleMatrix(2, 2)
                    conductivity(1, 1) = conductivityX
                    conductivity(2, 2) = conductivityY
                    localMatrix = (thisSurface.ConductanceMatrix(conductivity))
                    If (analysisType = AnalysisTypeType.ThermalTransient3D) Then
                        ' The capacity density c·ρ is evaluated at each shell integration point
                        ' from the temperature interpolated there.
                        Dim massMatrix As LittleMatrix = thisSurface.MassMatrix1Dof(Function(r As Double, s As Double, t As Double) SpecificHeatTimesDensity(thisElement, thisSurface.Interpolate(localTemperatures, r, s)))
                        localMConsistent = New ElementMatrix(thisElement.Dofs, thisElement.Links, massMatrix, Nothing)
                    End If
                End Using
            ' Solid shapes use the full diagonal 3x3 conductivity, which Conductance1dof3D rotates
            ' by the element pose.
            Case ShapeType.HEX8, ShapeType.PYR5, ShapeType.PYR13, ShapeType.TET4, ShapeType.TET10, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.MaxShape
                localMatrix = (Conductance1dof3D(thisElement, conductivityX, conductivityY, conductivityZ, dof, pose))
                If (analysisType = AnalysisTypeType.ThermalTransient3D) Then
                    localMConsistent = (MassConsistentSolid(thisElement, Function(r As Double, s As Double, t As Double) SpecificHeatTimesDensity(thisElement, Interpolate(thisElement, localTemperatures, r, s, t)), 1))
                End If

            Case Else
                Throw New Exception("E235534")
        End Select


        ' kFactor 0 clears the conductance entries in place while keeping the matrix layout, so
        ' the mass-weighted part below can still be added into it.
        Select Case kFactor
            Case 0
                localMatrix.InternalMatrix.Clear()
            Case 1
            Case Else
                Throw New Exception("E093722")
        End Select

        ' Apply mass-weighted load
        If mFactor <> 0.0 Then
            ' Adds mFactor times the capacity matrix entry by entry. When the matrix enforces
            ' symmetry only entries with j ≥ i are stored, so the lower triangle is skipped;
            ' otherwise every entry is added. Both matrices share the element's node order, so
            ' ValueByIndex(i, j) names the same node pair in each.
            For i As Integer = 1 To thisElement.Etype
                For j As Integer = 1 To thisElement.Etype
                    If localMatrix.EnforcingSymmetry = False Or j >= i Then
                        localMatrix.ValueByIndex(i, j) += mFactor * localMConsistent.ValueByIndex(i, j)
                    End If
                Next
            Next
        End If

        ' The combined matrix goes through ApplyStiffnessMatrix even when it holds only capacity
        ' terms.
        abstractEquations.ApplyStiffnessMatrix(localMatrix)

    End Sub
    ''' <summary>
    ''' Interpolates nodal values to the natural point (r, s, t) as Σ N_i·v_i with the element's own
    ''' shape functions. Example: at the midpoint of a LINE2 both shape functions are 0.5, so values
    ''' 20 and 40 give 30.
    ''' </summary>
    Private Shared Function Interpolate(thisElement As ElementWrapper, valuesAtNodes() As Double, r As Double, s As Double, t As Double) As Double
        Dim sum As Double = 0.0
        Dim N(thisElement.Etype) As Double
        thisElement.ShapeFunctions(r, s, t, N)
        For i As Integer = 1 To thisElement.Etype
            sum += valuesAtNodes(i) * N(i)
        Next
        Interpolate = sum
    End Function
    ''' <summary>
    ''' Volumetric heat capacity: the temperature-dependent specific heat times the element
    ''' material's first density.
    ''' </summary>
    Private Shared Function SpecificHeatTimesDensity(thisElement As ElementWrapper, temperature As Double) As Double
        Return thisElement.MaterialNeverNone().CalcSpecificHeat(temperature) * thisElement.MaterialNeverNone().Prop(MaterialProp.FirstDensity)
    End Function
    ''' <summary>
    ''' Expresses a second-order tensor given in the pose axes in global axes as T·t·Tᵀ, where the
    ''' columns of T from OrientationTransformMatrixSolid are the pose axes. pose is passed ByRef
    ''' but is not reassigned here.
    ''' </summary>
    Public Shared Function Rotated3x3Tensor(tensor As LittleMatrix, ByRef pose As ElementPose) As LittleMatrix
        Dim transform As LittleMatrix = OrientationTransformMatrixSolid(pose)
        Dim rotatedTensor As New LittleMatrix(3, 3)
        Dim total As Double
        For i As Integer = 1 To 3
            For j As Integer = 1 To 3
                total = 0.0#
                For k As Integer = 1 To 3
                    For m As Integer = 1 To 3
                        ' Element (i, j) of T·t·Tᵀ: the sum over k and m of T(i,k)·t(k,m)·T(j,m).
                        total += tensor(k, m) * transform(i, k) * transform(j, m)
                    Next
                Next
                rotatedTensor(i, j) = total
            Next
        Next
        Return rotatedTensor
    End Function
    ''' <summary>
    ''' Builds a diagonal tensor with s11, s22 and s33 along the pose axes and rotates it; with the
    ''' default orientation the three values stay on the diagonal.
    ''' </summary>
    Public Shared Function Rotated3x3Tensor(s11 As Double, s22 As Double, s33 As Double, ByRef pose As ElementPose) As LittleMatrix
        Dim tensor As New LittleMatrix(3, 3)
        tensor(1, 1) = s11
        tensor(2, 2) = s22
        tensor(3, 3) = s33
        Return Rotated3x3Tensor(tensor, pose)
    End Function
    ''' <summary>
    ''' Consistent mass matrix of a 2D two-node bar: each translation gets m/3 on the diagonal and
    ''' m/6 between the two nodes, with m = ρ·A·L. Only the upper triangle is filled because the
    ''' matrix is created symmetric. density and area are ByRef but only read.
    ''' </summary>
    Public Shared Function MassMatrix2dTruss(thisElement As ElementWrapper, ByRef density As Double, ByRef area As Double) As ElementMatrix
        Dim localMatrix As ElementMatrix
        Dim length As Double

        localMatrix = New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)

        length = thisElement.LengthNonOffset

        ' Example: ρ·A·L = 6 gives 2 on each diagonal entry and 1 on each node-to-node coupling,
        ' so each row sums to 3, half of the total mass.
        localMatrix.Value(1, PointLoad.PointLoadType.DisplX, 1, PointLoad.PointLoadType.DisplX) = (density * area * length) / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplY, 1, PointLoad.PointLoadType.DisplY) = (density * area * length) / 3
        localMatrix.Value(2, PointLoad.PointLoadType.DisplX, 2, PointLoad.PointLoadType.DisplX) = (density * area * length) / 3
        localMatrix.Value(2, PointLoad.PointLoadType.DisplY, 2, PointLoad.PointLoadType.DisplY) = (density * area * length) / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplX, 2, PointLoad.PointLoadType.DisplX) = (density * area * length) / 6
        localMatrix.Value(1, PointLoad.PointLoadType.DisplY, 2, PointLoad.PointLoadType.DisplY) = (density * area * length) / 6

        MassMatrix2dTruss = localMatrix

    End Function
    ''' <summary>
    ''' Same consistent pattern as the 2D bar, extended to X, Y and Z, with the total mass ρ·A·L
    ''' computed once from the material.
    ''' </summary>
    Public Shared Function MassMatrix3dTruss(thisElement As ElementWrapper, material As MaterialProperties) As ElementMatrix
        Dim localMatrix As New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)


        Dim mass As Double = material.Prop(MaterialProp.FirstDensity) * material.CalcProp(MaterialProp.CrossSectionalArea, False) * thisElement.LengthNonOffset()

        localMatrix.Value(1, PointLoad.PointLoadType.DisplX, 1, PointLoad.PointLoadType.DisplX) = mass / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplX, 2, PointLoad.PointLoadType.DisplX) = mass / 6
        localMatrix.Value(2, PointLoad.PointLoadType.DisplX, 2, PointLoad.PointLoadType.DisplX) = mass / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplY, 1, PointLoad.PointLoadType.DisplY) = mass / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplY, 2, PointLoad.PointLoadType.DisplY) = mass / 6
        localMatrix.Value(2, PointLoad.PointLoadType.DisplY, 2, PointLoad.PointLoadType.DisplY) = mass / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplZ, 1, PointLoad.PointLoadType.DisplZ) = mass / 3
        localMatrix.Value(1, PointLoad.PointLoadType.DisplZ, 2, PointLoad.PointLoadType.DisplZ) = mass / 6
        localMatrix.Value(2, PointLoad.PointLoadType.DisplZ, 2, PointLoad.PointLoadType.DisplZ) = mass / 3

        Return localMatrix
    End Function
    ''' <summary>
    ''' Conductance matrix of a one-DOF line. The scalar factor is 1/R for a resistor and A·k/L
    ''' otherwise. Only entries with column ≥ row are set, and the symmetric ElementMatrix supplies
    ''' the rest. Example for LINE2: A = 2, k = 5 and L = 10 give factor 1 and the matrix [[1, -1],
    ''' [-1, 1]], so equal nodal values carry no flux.
    ''' </summary>
    Public Shared Function Conductance1DofLine(ThisElement As ElementWrapper, resistor As Boolean, resistance As Double, ByRef conductivity As Double, ByRef area As Double) As ElementMatrix
        Dim localMatrix As New ElementMatrix(ThisElement.Etype, ThisElement.Dofs, ThisElement.Links, True)
        Dim factor As Double
        If resistor Then
            factor = 1.0 / resistance
        Else
            factor = (area * conductivity) / (ThisElement.LengthNonOffset)
        End If
        If ThisElement.Shape = ShapeType.LINE2 Then
            localMatrix.ValueByIndex(1, 1) = factor
            localMatrix.ValueByIndex(1, 2) = -factor
            localMatrix.ValueByIndex(2, 2) = factor
        Else
            ' Three-node line: the quadratic bar pattern (1/3)·[7 -8 1; -8 16 -8; 1 -8 7] times
            ' the factor, which still uses the full element length; each row sums to zero.
            localMatrix.ValueByIndex(1, 1) = 7 * factor / 3
            localMatrix.ValueByIndex(1, 2) = -8 * factor / 3
            localMatrix.ValueByIndex(1, 3) = factor / 3
            localMatrix.ValueByIndex(2, 2) = 16 * factor / 3
            localMatrix.ValueByIndex(2, 3) = -8 * factor / 3
            localMatrix.ValueByIndex(3, 3) = 7 * factor / 3
        End If
        Conductance1DofLine = localMatrix
    End Function
    ''' <summary>
    ''' Integrates a 2D conductance with a diagonal conductivity over the given node coordinates and
    ''' a uniform thickness, giving one DOF of type dof per node. The ByRef conductivities are only
    ''' read.
    ''' </summary>
    Public Shared Function Conductance1dof2D(ThisElement As ElementWrapper, ByRef conductivityX As Double, ByRef conductivityY As Double, Thickness As Double, nodeCoordinates() As VectorDouble, dof As PointLoad.PointLoadType) As ElementMatrix
        Dim conductivity As New LittleMatrix(2, 2)
        conductivity(1, 1) = conductivityX
        conductivity(2, 2) = conductivityY
        Dim matrix As LittleMatrix = ThisElement.IntegrateMatrix(New IntegrandConductance2D(ThisElement, Thickness, conductivity), False, nodeCoordinates, False)
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, matrix, {dof})
    End Function
    ''' <summary>
    ''' Diagonal-conductivity overload that forwards to the tensor version, where the pose rotation
    ''' is applied.
    ''' </summary>
    Private Shared Function Conductance1dof3D(ThisElement As ElementWrapper, conductivityX As Double, conductivityY As Double, conductivityZ As Double, dof As PointLoad.PointLoadType, pose As ElementPose) As ElementMatrix
        Dim conductivity As New LittleMatrix(3, 3)
        conductivity(1, 1) = conductivityX
        conductivity(2, 2) = conductivityY
        conductivity(3, 3) = conductivityZ
        Return Conductance1dof3D(ThisElement, conductivity, dof, pose)
    End Function
    ''' <summary>
    ''' Rotates the conductivity tensor from the pose axes into global axes before integrating over
    ''' the undeformed coordinates, so orthotropic materials follow the element orientation. The
    ''' parameter is reassigned only locally; being ByVal, the caller's reference is not replaced.
    ''' </summary>
    Private Shared Function Conductance1dof3D(ThisElement As ElementWrapper, conductivity As LittleMatrix, dof As PointLoad.PointLoadType, pose As ElementPose) As ElementMatrix
        conductivity = Rotated3x3Tensor(conductivity, pose)
        Dim matrix As LittleMatrix = ThisElement.IntegrateMatrix(New IntegrandMatrixConductanceSolid(ThisElement, conductivity), False, ThisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, matrix, {dof})
    End Function
    ''' <summary>
    ''' 2D bar stiffness k·(t tᵀ) in the block pattern [[A, -A], [-A, A]], where t is the unit
    ''' direction from node 1 to node 2. k is the spring constant for springs, zero for dampers and
    ''' EA/L for isotropic materials, and it stays zero for any other mechanical type.
    ''' </summary>
    Private Shared Function Stiffness2dTruss(ThisElement As ElementWrapper, material As MaterialProperties) As ElementMatrix
        Dim stiffness As Double, length As Double
        length = ThisElement.LengthNonOffset
        Select Case material.MechanicalType
            Case MaterialTypeType.Spring
                stiffness = material.Prop(MaterialProp.SpringConstant)
            Case MaterialTypeType.Damper
                stiffness = 0.0
            Case MaterialTypeType.Isotropic
                stiffness = material.CalcProp(MaterialProp.ElasticModulus, False) * material.CalcProp(MaterialProp.CrossSectionalArea, False) / length
        End Select

        Dim localMatrix As ElementMatrix
        localMatrix = New ElementMatrix(ThisElement.Etype, ThisElement.Dofs, ThisElement.Links, True)

        Dim tx, ty As Double

        ' Direction cosines come from the undeformed node positions divided by the non-offset
        ' length; a zero length makes them NaN, which ElementStiffness then rejects.
        tx = (ThisElement.GetCoordinatesNonDeformed(2, Nothing).X - ThisElement.GetCoordinatesNonDeformed(1, Nothing).X) / length
        ty = (ThisElement.GetCoordinatesNonDeformed(2, Nothing).Y - ThisElement.GetCoordinatesNonDeformed(1, Nothing).Y) / length

        ' Example: a horizontal bar has tx = 1 and ty = 0, so only (1,1) = k, (1,3) = -k and (3,3)
        ' = k are nonzero and the bar resists only X motion.
        localMatrix.ValueByIndex(1, 1) = tx * tx * stiffness
        localMatrix.ValueByIndex(1, 2) = tx * ty * stiffness
        localMatrix.ValueByIndex(1, 3) = -tx * tx * stiffness
        localMatrix.ValueByIndex(1, 4) = -tx * ty * stiffness
        localMatrix.ValueByIndex(2, 2) = ty * ty * stiffness
        localMatrix.ValueByIndex(2, 3) = -tx * ty * stiffness
        localMatrix.ValueByIndex(2, 4) = -ty * ty * stiffness
        localMatrix.ValueByIndex(3, 3) = tx * tx * stiffness
        localMatrix.ValueByIndex(3, 4) = tx * ty * stiffness
        localMatrix.ValueByIndex(4, 4) = ty * ty * stiffness

        Stiffness2dTruss = localMatrix
    End Function
    ''' <summary>
    ''' 3D bar stiffness: k is chosen as in the 2D case, and the unit direction comes from the
    ''' undeformed positions of nodes 1 and 2.
    ''' </summary>
    Private Shared Function Stiffness3dTrussLinear(ThisElement As ElementWrapper, material As MaterialProperties, nodeDisplacements() As VectorDouble) As ElementMatrix
        Dim stiffness As Double
        Select Case material.MechanicalType
            Case MaterialTypeType.Spring
                stiffness = material.Prop(MaterialProp.SpringConstant)
            Case MaterialTypeType.Damper
                stiffness = 0.0
            Case MaterialTypeType.Isotropic
                stiffness = material.CalcProp(MaterialProp.ElasticModulus, False) * material.CalcProp(MaterialProp.CrossSectionalArea, False) / ThisElement.LengthNonOffset
        End Select

        Dim d As VectorDouble
        d = ThisElement.GetCoordinatesNonDeformed(2, Nothing)
        d = d.Minus(ThisElement.GetCoordinatesNonDeformed(1, Nothing))
        Dim direction As VectorDouble
        direction = d.Normalized()


        Return StiffnessSpring3D(ThisElement.Links, direction, stiffness)

    End Function
    ''' <summary>
    ''' Stiffness of a gap or tension-only link along the pose-dependent gap direction, built as a
    ''' 3D spring whose constant is zero while the gap is open.
    ''' </summary>
    Public Shared Function StiffnessGap(ThisElement As ElementWrapper, material As MaterialProperties, nodeDisplacements() As VectorDouble, pose As ElementPose) As ElementMatrix
        Dim k As Double
        k = AxialStiffnessGap(ThisElement, material, nodeDisplacements, pose)
        Return StiffnessSpring3D(ThisElement.Links, ThisElement.GapDirection(pose), k)
    End Function

    ''' <summary>
    ''' Axial stiffness of a gap-type link in its current state: EA/L for tension-only material and
    ''' the gap stiffness property for gap material. The result is 0 whenever GapClosed reports the
    ''' link open for the given nodal displacements and pose, and 0 for any other mechanical type.
    ''' </summary>
    Public Shared Function AxialStiffnessGap(ThisElement As ElementWrapper, material As MaterialProperties, nodeDisplacements() As VectorDouble, pose As ElementPose) As Double
        Dim direction As VectorDouble = ThisElement.GapDirection(pose)
        Dim stiffness As Double
        Select Case material.MechanicalType
            Case MaterialTypeType.TensionOnly
                stiffness = material.CalcProp(MaterialProp.ElasticModulus, False) * material.CalcProp(MaterialProp.CrossSectionalArea, False) / ThisElement.LengthNonOffset()
            Case MaterialTypeType.Gap
                stiffness = material.Prop(MaterialProp.GapStiffness)
        End Select
        Dim result As Double
        If ThisElement.GapClosed(nodeDisplacements, pose) Then
            result = stiffness
        Else
            result = 0
        End If
        AxialStiffnessGap = result
    End Function
    ''' <summary>
    ''' Two-node 3D spring stiffness k·(d dᵀ) in the block form [[A, -A], [-A, A]] with three
    ''' translational DOFs per node; only entries with column ≥ row are written. direction must be a
    ''' unit vector, since its length enters squared.
    ''' </summary>
    Public Shared Function StiffnessSpring3D(links() As Integer, direction As VectorDouble, springConstant As Double) As ElementMatrix
        Dim localMatrix As ElementMatrix
        localMatrix = New ElementMatrix(2, {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}, links, True)

        ' Example: direction (0, 0, 1) and k = 5 leave only (3,3) = 5, (3,6) = -5 and (6,6) = 5, a
        ' spring acting purely in Z.
        localMatrix.ValueByIndex(1, 1) = direction.X * direction.X * springConstant
        localMatrix.ValueByIndex(1, 2) = direction.X * direction.Y * springConstant
        localMatrix.ValueByIndex(1, 3) = direction.X * direction.Z * springConstant
        localMatrix.ValueByIndex(1, 4) = -direction.X * direction.X * springConstant
        localMatrix.ValueByIndex(1, 5) = -direction.X * direction.Y * springConstant
        localMatrix.ValueByIndex(1, 6) = -direction.X * direction.Z * springConstant
        localMatrix.ValueByIndex(2, 2) = direction.Y * direction.Y * springConstant
        localMatrix.ValueByIndex(2, 3) = direction.Y * direction.Z * springConstant
        localMatrix.ValueByIndex(2, 4) = -direction.Y * direction.X * springConstant
        localMatrix.ValueByIndex(2, 5) = -direction.Y * direction.Y * springConstant
        localMatrix.ValueByIndex(2, 6) = -direction.Y * direction.Z * springConstant
        localMatrix.ValueByIndex(3, 3) = direction.Z * direction.Z * springConstant
        localMatrix.ValueByIndex(3, 4) = -direction.Z * direction.X * springConstant
        localMatrix.ValueByIndex(3, 5) = -direction.Z * direction.Y * springConstant
        localMatrix.ValueByIndex(3, 6) = -direction.Z * direction.Z * springConstant
        localMatrix.ValueByIndex(4, 4) = direction.X * direction.X * springConstant
        localMatrix.ValueByIndex(4, 5) = direction.X * direction.Y * springConstant
        localMatrix.ValueByIndex(4, 6) = direction.X * direction.Z * springConstant
        localMatrix.ValueByIndex(5, 5) = direction.Y * direction.Y * springConstant
        localMatrix.ValueByIndex(5, 6) = direction.Y * direction.Z * springConstant
        localMatrix.ValueByIndex(6, 6) = direction.Z * direction.Z * springConstant

        Return localMatrix
    End Function
    ''' <summary>
    ''' Uncoupled two-node spring: each DOF of node 1 is tied to the same DOF of node 2 with its own
    ''' stiffness, along global directions. When all three rotational stiffnesses are zero the
    ''' matrix declares only the three translational DOFs per node.
    ''' </summary>
    Public Shared Function StiffnessSixDofSpring(links() As Integer, ku As Double, kv As Double, kw As Double, kru As Double, krv As Double, krw As Double) As ElementMatrix
        Dim k As Double()
        Dim dofs As PointLoad.PointLoadType()
        If kru = 0 AndAlso krv = 0 AndAlso krw = 0 Then
            k = {ku, kv, kw}
            dofs = {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
        Else
            k = {ku, kv, kw, kru, krv, krw}
            dofs = {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                    PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
        End If
        Dim dofsPerNode As Integer = dofs.Length
        Dim localMatrix As New ElementMatrix(2, dofs, links, True)

        ' Diagonal terms: DOF i of node 1 sits at index i and DOF i of node 2 at dofsPerNode + i.
        ' With three DOFs and ku = 5, entries (1,1) and (4,4) are 5.
        For link As Integer = 0 To 1
            For i As Integer = 1 To dofsPerNode
                localMatrix.ValueByIndex(link * dofsPerNode + i, link * dofsPerNode + i) = k(i - 1)
            Next i
        Next link
        ' Coupling terms -k between matching DOFs of the two nodes, upper triangle only; in the
        ' example above (1,4) is -5.
        For i As Integer = 1 To dofsPerNode
            localMatrix.ValueByIndex(i, dofsPerNode + i) = -k(i - 1)
        Next i
        Return localMatrix
    End Function
    ''' <summary>
    ''' 2D axial damper: the same direction-cosine pattern as the 2D bar, with the damping
    ''' coefficient in place of the stiffness.
    ''' </summary>
    Private Shared Function Damping2dDamper(ThisElement As ElementWrapper, material As MaterialProperties) As ElementMatrix
        Dim length As Double, tx As Double, ty As Double
        length = ThisElement.LengthNonOffset
        Dim damper As Double = material.Prop(MaterialProp.DampingCoefficient)
        Dim localMatrix As ElementMatrix
        localMatrix = New ElementMatrix(ThisElement.Etype, ThisElement.Dofs, ThisElement.Links, True)

        tx = (ThisElement.GetCoordinatesNonDeformed(2, Nothing).X - ThisElement.GetCoordinatesNonDeformed(1, Nothing).X) / length
        ty = (ThisElement.GetCoordinatesNonDeformed(2, Nothing).Y - ThisElement.GetCoordinatesNonDeformed(1, Nothing).Y) / length

        localMatrix.ValueByIndex(1, 1) = tx * tx * damper
        localMatrix.ValueByIndex(1, 2) = tx * ty * damper
        localMatrix.ValueByIndex(1, 3) = -tx * tx * damper
        localMatrix.ValueByIndex(1, 4) = -tx * ty * damper
        localMatrix.ValueByIndex(2, 2) = ty * ty * damper
        localMatrix.ValueByIndex(2, 3) = -tx * ty * damper
        localMatrix.ValueByIndex(2, 4) = -ty * ty * damper
        localMatrix.ValueByIndex(3, 3) = tx * tx * damper
        localMatrix.ValueByIndex(3, 4) = tx * ty * damper
        localMatrix.ValueByIndex(4, 4) = ty * ty * damper

        Return localMatrix
    End Function
    ''' <summary>
    ''' Consistent mass for a solid with dofsPerNode identical DOFs per node. The integrand returns
    ''' a node-by-node scalar matrix of ∫ρ·N_i·N_j, and each entry is copied to the matching DOF
    ''' pair of every component, leaving cross-component entries zero. The second IntegrateMatrix
    ''' argument is True only for TET4 and TET10.
    ''' </summary>
    Public Shared Function MassConsistentSolid(thisElement As ElementWrapper, density As IntegrandMatrixMass.LocalPositionScalar, dofsPerNode As Integer) As ElementMatrix
        Dim onlyVertexNodes As Boolean = (thisElement.Shape = ShapeType.TET4 Or thisElement.Shape = ShapeType.TET10)
        Dim consistentMatrix As LittleMatrix = thisElement.IntegrateMatrix(New IntegrandMatrixMass(thisElement, density, thisElement.GetAllCoordinatesNonDeformed(Nothing), 3, 0, False), onlyVertexNodes, thisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Dim massmatrix As New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)
        For row As Integer = 1 To thisElement.Etype
            For column As Integer = row To thisElement.Etype
                For j As Integer = 1 To dofsPerNode
                    ' Example: with dofsPerNode 3, node pair (2, 3) and component j = 1 go to
                    ' index (4, 7). Only column ≥ row is written because the matrix is symmetric.
                    massmatrix.ValueByIndex((row - 1) * dofsPerNode + j, (column - 1) * dofsPerNode + j) = consistentMatrix(row, column)
                Next j
            Next
        Next
        Return massmatrix
    End Function
    ''' <summary>
    ''' Consistent mass of a face carrying a surface density: the face integral of density·N_i·N_j
    ''' over the face nodes, spread over dofsPerNode DOFs per face node as in MassConsistentSolid.
    ''' unitThicknessIfEdge suppresses the edge thickness factor on 1D faces.
    ''' </summary>
    Public Shared Function MassConsistentSurface(thisFace As FaceWrapper, surfaceDensity As Double, dofsPerNode As Integer, unitThicknessIfEdge As Boolean, pose As ElementPose) As ElementMatrix
        Dim consistentMatrix As LittleMatrix = ElementMatrices.FaceIntegral(thisFace, IntegralMode.ScalarToMatrix, Nothing, False, Nothing, Function(position As VectorDouble) surfaceDensity, Nothing, Nothing, Nothing, True, unitThicknessIfEdge, pose)
        Dim massmatrix As New ElementMatrix(thisFace.NumFaceNodes, thisFace.Element.Dofs, thisFace.NodeIds1, True)
        For row As Integer = 1 To thisFace.NumFaceNodes
            For column As Integer = row To thisFace.NumFaceNodes
                For j As Integer = 1 To dofsPerNode
                    massmatrix.ValueByIndex((row - 1) * dofsPerNode + j, (column - 1) * dofsPerNode + j) = consistentMatrix(row, column)
                Next j
            Next
        Next
        Return massmatrix
    End Function
    ''' <summary>
    ''' Consistent mass for plane and axisymmetric elements with a given thickness, with isAxi
    ''' passed to the integrand. Components past the third are not written, so with dofsPerNode
    ''' above 3 those DOFs get no mass. nodeCoordinates and thickness are ByRef but only read.
    ''' </summary>
    Private Shared Function MassConsistentPlane(thisElement As ElementWrapper, ByRef nodeCoordinates() As VectorDouble, ByRef thickness As Double, density As IntegrandMatrixMass.LocalPositionScalar, dofsPerNode As Integer, isAxi As Boolean) As ElementMatrix
        Dim onlyVertexNodes As Boolean = thisElement.Shape = ShapeType.TRI3

        Dim consistentMatrix As LittleMatrix = thisElement.IntegrateMatrix(New IntegrandMatrixMass(thisElement, density, nodeCoordinates, 2, thickness, isAxi), onlyVertexNodes, nodeCoordinates, False)

        Dim massMatrix As New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)

        For row As Integer = 1 To thisElement.Etype
            For column As Integer = row To thisElement.Etype
                For j As Integer = 1 To Math.Min(dofsPerNode, 3)
                    massMatrix.ValueByIndex((row - 1) * dofsPerNode + j, (column - 1) * dofsPerNode + j) = consistentMatrix(row, column)
                Next j
            Next
        Next
        Return massMatrix
    End Function
    ''' <summary>
    ''' Consistent mass along a line, with the cross-sectional area passed in the integrand's
    ''' thickness position and dimension 1; ApplyElement1dof passes coordinates already rotated into
    ''' the line's local axes.
    ''' </summary>
    Private Shared Function MassConsistentLine(ByVal thisElement As ElementWrapper, ByRef nodeCoordinates() As VectorDouble, ByRef area As Double, ByVal density As IntegrandMatrixMass.LocalPositionScalar, ByVal dofsPerNode As Integer) As ElementMatrix
        Dim consistentMatrix As LittleMatrix = thisElement.IntegrateMatrix(New IntegrandMatrixMass(thisElement, density, nodeCoordinates, 1, area, False), False, nodeCoordinates, False)
        Dim massMatrix As New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)

        For row As Integer = 1 To thisElement.Etype
            For column As Integer = row To thisElement.Etype
                For j As Integer = 1 To Math.Min(dofsPerNode, 3)
                    massMatrix.ValueByIndex((row - 1) * dofsPerNode + j, (column - 1) * dofsPerNode + j) = consistentMatrix(row, column)
                Next j
            Next
        Next
        Return massMatrix
    End Function
    ''' <summary>
    ''' Solid stiffness ∫BᵀDB with the elasticity tensor oriented by the pose, integrated over
    ''' undeformed coordinates with three translational DOFs per node.
    ''' </summary>
    Private Shared Function StiffnessSolid(thisElement As ElementWrapper, pose As ElementPose) As ElementMatrix
        Dim stiffness As LittleMatrix
        stiffness = thisElement.IntegrateMatrix(New IntegrandMatrixStiffnessSolid(thisElement, thisElement.ElasticityTensor(pose), Nothing), False, thisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Return New ElementMatrix(thisElement.Dofs, thisElement.Links, stiffness, New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ})
    End Function
    ''' <summary>
    ''' Electromechanical coupling block for a piezoelectric solid with four DOFs per node, ordered
    ''' X, Y, Z and potential. The integrated matrix has one row per node and 4·Etype columns.
    ''' </summary>
    Private Shared Function PiezoCouplingMatrixSolid(thisElement As ElementWrapper, material As MaterialProperties, pose As ElementPose) As ElementMatrix
        Dim consistentMatrix As LittleMatrix = thisElement.IntegrateMatrix(New IntegrandMatrixPiezoelectricSolid(thisElement, thisElement.PiezoelectricEMatrix(pose)), False, thisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Dim stiffness As New LittleMatrix(thisElement.Etype * 4, thisElement.Etype * 4)
        For i As Integer = 1 To thisElement.Etype
            For j As Integer = 1 To 4 * thisElement.Etype
                ' Row i of the integral goes to row 4·i, the potential DOF of node i in the
                ' four-per-node layout.
                stiffness(4 * (i), j) = consistentMatrix(i, j)
            Next
        Next
        ' Adding the transpose copies the coupling into the mechanical rows and potential columns,
        ' so the block becomes symmetric.
        stiffness.Add(stiffness.Transpose, 0)
        Return New ElementMatrix(thisElement.Dofs, thisElement.Links, stiffness, New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.ElectricPotential})
    End Function
    ''' <summary>
    ''' Returns the 3x3 matrix whose rows are the line element's local axes in global coordinates,
    ''' so multiplying a global vector gives its local components. The element axis runs from node 1
    ''' to node 2 for LINE2 and from node 1 to node 3 for LINE3.
    ''' </summary>
    Private Shared Function OrientationTransformMatrixLine(ByVal thisElement As ElementWrapper, is3d As Boolean, pose As ElementPose, r1 As VectorDouble, r2 As VectorDouble, r3 As VectorDouble) As LittleMatrix
        Dim transform As LittleMatrix
        Dim continuumJ1, continuumJ2, continuumJ3 As VectorDouble
        If is3d Then
            ' With a user vector the local x axis is the chord, and UVWfromUV derives the y and z
            ' axes from pose.V and the pose angle.
            If pose.Way = OrientationType.VectorV Then
                If thisElement.Shape = ShapeType.LINE2 Then
                    continuumJ1 = r2.Minus(r1).Normalized()
                ElseIf thisElement.Shape = ShapeType.LINE3 Then
                    continuumJ1 = r3.Minus(r1).Normalized()
                End If
                UVWfromUV(continuumJ1, continuumJ2, continuumJ3, pose)
                transform = New LittleMatrix(3, 3)
                transform(1, 1) = continuumJ1.X : transform(1, 2) = continuumJ1.Y : transform(1, 3) = continuumJ1.Z
                transform(2, 1) = continuumJ2.X : transform(2, 2) = continuumJ2.Y : transform(2, 3) = continuumJ2.Z
                transform(3, 1) = continuumJ3.X : transform(3, 2) = continuumJ3.Y : transform(3, 3) = continuumJ3.Z
            ElseIf thisElement.MaterialNeverNone.MechanicalType = MaterialTypeType.SixDofSpring Then
                ' The orientation of 6-dof springs is not controllable
                transform = LittleMatrix.Identity(3)
            Else
                ' Without a user vector the default 3D construction chooses the local y axis from
                ' the chord alone.
                If thisElement.Shape = ShapeType.LINE2 Then
                    transform = OrientationTransformMatrixLineDefault3D(r1, r2)
                ElseIf thisElement.Shape = ShapeType.LINE3 Then
                    transform = OrientationTransformMatrixLineDefault3D(r1, r3)
                End If
            End If
        Else
            ' In 2D the chord is flattened to the XY plane and the frame turns about Z. Example:
            ' chord (3, 4) gives rows (0.6, 0.8, 0), (-0.8, 0.6, 0) and (0, 0, 1).
            Dim i2d As VectorDouble
            If thisElement.Shape = ShapeType.LINE2 Then
                i2d = r2.Minus(r1)
            ElseIf thisElement.Shape = ShapeType.LINE3 Then
                i2d = r3.Minus(r1)
            End If
            i2d.Z = 0.0#
            i2d.Normalize()
            transform = New LittleMatrix(3, 3)
            transform(1, 1) = i2d.X : transform(1, 2) = i2d.Y : transform(1, 3) = 0.0#
            transform(2, 1) = -i2d.Y : transform(2, 2) = i2d.X : transform(2, 3) = 0.0#
            transform(3, 1) = 0.0# : transform(3, 2) = 0.0# : transform(3, 3) = 1.0#
        End If
        Return transform
    End Function
    ''' <summary>
    ''' Orientation from node coordinates read through the pose, unlike
    ''' OrientationTransformMatrixLineNoOffset, which reads them with Nothing; r3 is read only for
    ''' LINE3.
    ''' </summary>
    Public Shared Function OrientationTransformMatrixLine(thisElement As ElementWrapper, is3d As Boolean, pose As ElementPose) As LittleMatrix
        Dim r1 As VectorDouble = thisElement.GetCoordinatesNonDeformed(1, pose)
        Dim r2 As VectorDouble = thisElement.GetCoordinatesNonDeformed(2, pose)
        Dim r3 As VectorDouble
        If thisElement.Shape = ShapeType.LINE3 Then
            r3 = thisElement.GetCoordinatesNonDeformed(3, pose)
        End If
        Return OrientationTransformMatrixLine(thisElement, is3d, pose, r1, r2, r3)
    End Function
    ''' <summary>
    ''' Pose version ignores offset.
    ''' </summary>
    Public Shared Function OrientationTransformMatrixLineNoOffset(thisElement As ElementWrapper, is3d As Boolean, pose As ElementPose) As LittleMatrix
        ' Coordinates are read without the pose, but the pose still decides the orientation method
        ' and angle.
        Dim r1 As VectorDouble = thisElement.GetCoordinatesNonDeformed(1, Nothing)
        Dim r2 As VectorDouble = thisElement.GetCoordinatesNonDeformed(2, Nothing)
        Dim r3 As VectorDouble
        If thisElement.Shape = ShapeType.LINE3 Then
            r3 = thisElement.GetCoordinatesNonDeformed(3, Nothing)
        End If
        ' A missing pose is replaced by a new ElementPose, so the orientation code can read
        ' pose.Way without a null check.
        pose = If(pose, New ElementPose())
        Return OrientationTransformMatrixLine(thisElement, is3d, pose, r1, r2, r3)
    End Function

    ''' <summary>
    ''' Default local axes of a 3D line from its end points. Row 1 is the unit chord (l, m, n); for
    ''' chords not parallel to Z, row 2 is the horizontal unit vector (-m, l, 0)/√(l²+m²), and row 3
    ''' is built from the first two. Example: a chord along +X gives l = 1, row 2 (0, 1, 0) and row
    ''' 3 (0, 0, 1), the identity.
    ''' </summary>
    Private Shared Function OrientationTransformMatrixLineDefault3D(ByVal coordinates1 As VectorDouble, ByVal coordinates2 As VectorDouble) As LittleMatrix
        Dim transform = New LittleMatrix(3, 3)
        Dim l As Double, m As Double, n As Double, length As Double
        Dim d As VectorDouble
        d = coordinates2.Minus(coordinates1)
        length = d.Magnitude
        l = d.X / length
        m = d.Y / length
        n = d.Z / length
        transform(1, 1) = l : transform(1, 2) = m : transform(1, 3) = n
        ' A nearly vertical chord has l and m close to zero, so dividing by √(l²+m²) would blow
        ' up; row 2 is built in the YZ plane from m and n instead, with its sign reversed when the
        ' chord points toward -Z.
        If ElementMatrices.IsParallelToZ(d) Then
            transform(2, 1) = 0.0#
            transform(2, 2) = n / Math.Sqrt(Math.Pow(n, 2) + Math.Pow(m, 2))
            transform(2, 3) = -m / Math.Sqrt(Math.Pow(n, 2) + Math.Pow(m, 2))
            If (n < 0) Then
                transform(2, 2) = -transform(2, 2)
                transform(2, 3) = -transform(2, 3)
            End If

        Else
            transform(2, 1) = -transform(1, 2) / Math.Sqrt(Math.Pow(l, 2) + Math.Pow(m, 2))
            transform(2, 2) = transform(1, 1) / Math.Sqrt(Math.Pow(l, 2) + Math.Pow(m, 2))
            transform(2, 3) = 0.0#
        End If
        ' Row 3 is formed from rows 1 and 2 so that, whenever transform(2,3) is zero, it equals
        ' their cross product and completes a right-handed frame.
        transform(3, 1) = -transform(1, 3) * transform(2, 2)
        transform(3, 2) = transform(1, 3) * transform(2, 1)
        transform(3, 3) = transform(1, 1) * transform(2, 2) - transform(1, 2) * transform(2, 1)
        Return transform
    End Function

    ''' <summary>
    ''' Builds the local y and z axes from the unit axis U, the pose's reference vector and the pose
    ''' angle; V and W are outputs only.
    ''' </summary>
    Private Shared Sub UVWfromUV(U As VectorDouble, ByRef V As VectorDouble, ByRef W As VectorDouble, pose As ElementPose)
        Dim userV As VectorDouble = pose.V
        ' (U × v) × U is the part of the reference vector perpendicular to U, and normalizing it
        ' gives the unrotated local y axis. A reference vector parallel to U has no such part.
        V = (U.Cross(userV)).Cross(U).Normalized()
        Dim originalV As VectorDouble = V
        Dim angle As Double = pose.Angle
        Dim dotProd As Double = (U.X * originalV.X + U.Y * originalV.Y + U.Z * originalV.Z)
        Dim axialYNode1 As Double = dotProd * (1 - Math.Cos(angle))
        ' Rotates V about U by the pose angle with Rodrigues' formula, V·cosθ + (U × V)·sinθ +
        ' U·(U·V)(1 - cosθ); the last term is zero up to rounding because V is perpendicular to U.
        ' Example: θ = 90° turns V into U × V.
        V.X = (U.X * axialYNode1) + (originalV.X * Math.Cos(angle)) + ((-U.Z * originalV.Y + U.Y * originalV.Z) * Math.Sin(angle))
        V.Y = (U.Y * axialYNode1) + (originalV.Y * Math.Cos(angle)) + ((-U.X * originalV.Z + U.Z * originalV.X) * Math.Sin(angle))
        V.Z = (U.Z * axialYNode1) + (originalV.Z * Math.Cos(angle)) + ((-U.Y * originalV.X + U.X * originalV.Y) * Math.Sin(angle))
        W = U.Cross(V)
    End Sub
    ''' <summary>
    ''' Tests the undeformed chord from node 1 to node 2.
    ''' </summary>
    Public Shared Function IsParallelToZ(ThisElement As ElementWrapper) As Boolean
        Dim d As VectorDouble
        d = ThisElement.GetCoordinatesNonDeformed(2, Nothing).Minus(ThisElement.GetCoordinatesNonDeformed(1, Nothing))
        Return IsParallelToZ(d)
    End Function
    ''' <summary>
    ''' True when the horizontal length of the vector is below 1e-4 times the magnitude of its Z
    ''' component, i.e. within about 0.006 degrees of the Z axis. A vector with zero Z gives an
    ''' infinite or NaN ratio, so it counts as not parallel.
    ''' </summary>
    Public Shared Function IsParallelToZ(vector As VectorDouble) As Boolean
        Return (Math.Abs(Math.Sqrt(vector.X ^ 2 + vector.Y ^ 2) / vector.Z) < 10 ^ -4)
    End Function
    ''' <summary>
    ''' Returns the 3x3 matrix whose columns are the pose axes in global coordinates: for VectorUV
    ''' they come from pose.U, pose.V and the pose angle, and DefaultWay gives the identity. A
    ''' Nothing pose, or any other orientation type, returns the matrix as constructed, with none of
    ''' these entries set.
    ''' </summary>
    Public Shared Function OrientationTransformMatrixSolid(ByRef pose As ElementPose) As LittleMatrix
        Dim transform As New LittleMatrix(3, 3)
        Dim continuumJ1, continuumJ2, continumJ3 As VectorDouble
        If pose IsNot Nothing Then
            Select Case pose.Way
                Case OrientationType.VectorUV
                    continuumJ1 = pose.U.Normalized
                    UVWfromUV(continuumJ1, continuumJ2, continumJ3, pose)
                    transform.ColumnVector(1) = continuumJ1
                    transform.ColumnVector(2) = continuumJ2
                    transform.ColumnVector(3) = continumJ3
                Case OrientationType.DefaultWay
                    transform(1, 1) = 1.0
                    transform(1, 2) = 0.0
                    transform(1, 3) = 0.0
                    transform(2, 1) = 0.0
                    transform(2, 2) = 1.0
                    transform(2, 3) = 0.0
                    transform(3, 1) = 0.0
                    transform(3, 2) = 0.0
                    transform(3, 3) = 1.0

            End Select
        End If
        Return transform
    End Function
    ''' <summary>
    ''' Membrane or axisymmetric stiffness ∫BᵀDB using the thickness and membrane elasticity matrix
    ''' from the material, over undeformed coordinates with two translational DOFs per node.
    ''' </summary>
    Private Shared Function StiffnessMembrane(thisElement As ElementWrapper, material As MaterialProperties, isAxi As Boolean) As ElementMatrix
        Dim stiffness As LittleMatrix
        stiffness = thisElement.IntegrateMatrix(New IntegrandMatrixStiffness2D(thisElement, isAxi, material.CalcProp(MaterialProp.Thickness, False), material.ElasticityMatrixMembrane(isAxi), 2, thisElement.GetAllCoordinatesNonDeformed(Nothing)), False, thisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Return New ElementMatrix(thisElement.Dofs, thisElement.Links, stiffness, New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY})
    End Function
    ''' <summary>
    ''' Size measure used to judge Jacobian determinants: the largest Manhattan distance from node 1
    ''' to any other node, squared in 2D or cubed in 3D. Example: a unit square with node 1 at the
    ''' origin gives distance 2 to the opposite corner and size 4. Any other dimension count returns
    ''' 0.
    ''' </summary>
    Public Shared Function RepresentativeSizeOfElement(nodeCoordinates() As VectorDouble, dimensions As Integer, eType As Integer) As Double
        Dim repLength As Double
        Dim repSize As Double 'maximum distance between two nodes
        If dimensions = 2 Then
            For i As Integer = 2 To eType
                repSize = Math.Max(repSize, Math.Abs(nodeCoordinates(i).X - nodeCoordinates(1).X) + Math.Abs(nodeCoordinates(i).Y - nodeCoordinates(1).Y))
            Next i
            repLength = repSize ^ 2
        ElseIf dimensions = 3 Then
            For i As Integer = 2 To eType
                repSize = Math.Max(repSize, Math.Abs(nodeCoordinates(i).X - nodeCoordinates(1).X) + Math.Abs(nodeCoordinates(i).Y - nodeCoordinates(1).Y) + Math.Abs(nodeCoordinates(i).Z - nodeCoordinates(1).Z))
            Next i
            repLength = repSize ^ 3
        End If
        Return repLength
    End Function

    ''' <summary>
    ''' Consistent nodal load vector for a one-DOF field, with the source given either as a function
    ''' of position (value) or as nodal values; value wins when both are given. The integral is
    ''' scaled by a section factor: the cross-sectional area for lines, the thickness for plane
    ''' elements and 1 for solids, while shells are handled wholly by CurvedShell. The result is
    ''' indexed by local node from 1.
    ''' </summary>
    Public Shared Function Get1DofBodyLoad(thisElement As ElementWrapper, value As DelegateVectorToDouble, localNodeValues As Double(), pose As ElementPose) As Double()
        Dim material As MaterialProperties = thisElement.MaterialNeverNone()
        Dim nodeCoordinates As VectorDouble() = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        Dim integrand As IIntegrandMatrix = Nothing
        Dim radius As Double
        Select Case thisElement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                ' Line coordinates are rotated into the local axes so the integral runs along the
                ' element axis; the unrotated coordinates are passed to the position-based
                ' integrand as well.
                Dim transform As LittleMatrix = OrientationTransformMatrixLineNoOffset(thisElement, True, Nothing)
                TransformVectorsInPlace(nodeCoordinates, transform)
                ' For lines, radius holds the cross-sectional area; for plane elements it holds
                ' the thickness.
                radius = material.CalcProp(MaterialProp.CrossSectionalArea, False)
            Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.TRI3, ShapeType.TRI6
                If thisElement.IsShell Then
                    Using thisShell As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                        Return thisShell.BodyLoadVector1Dof(value, localNodeValues)
                    End Using
                Else
                    radius = material.CalcProp(MaterialProp.Thickness, False)
                End If
            Case ShapeType.HEX8, ShapeType.PYR5, ShapeType.PYR13, ShapeType.TET4, ShapeType.TET10, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.MaxShape
                radius = 1.0
            Case Else
                Throw New Exception("E235534")
        End Select

        If value IsNot Nothing Then
            integrand = New IntegrandMatrixBodyLoadVector(thisElement, nodeCoordinates, thisElement.GetAllCoordinatesNonDeformed(Nothing), value)
        ElseIf localNodeValues IsNot Nothing Then
            integrand = New IntegrandMatrixBodyLoadNodeValues(thisElement, nodeCoordinates, localNodeValues)
        End If

        ' Column 1 of the integrated matrix holds the unscaled nodal values, one row per local
        ' node.
        Dim body As LittleMatrix = thisElement.IntegrateMatrix(integrand, True, nodeCoordinates, False)
        Dim bodyResult(thisElement.Etype) As Double
        For i As Integer = 1 To thisElement.Etype
            bodyResult(i) = body(i, 1) * radius
        Next
        Return bodyResult
    End Function
    ''' <summary>
    ''' Compute the nodal loads due to a given forcePerArea.
    ''' </summary>
    Public Shared Function LoadVectorForcePerArea(model As ModelData, thisElement As ElementWrapper, faceID As Integer, coordinates() As VectorDouble, forcePerArea As DelegateVectorToVector, forCcx As Boolean, pose As ElementPose) As Double()
        ' Six-per-node load vector for a force per unit area on face faceID. End faces of lines
        ' (point faces) get a concentrated force equal to traction times face area, side faces of
        ' line elements get a force per length equal to traction times perimeter, and all other
        ' faces are integrated. forCcx = True turns off both the span moments and the offset
        ' moments.
        Dim thecoordinates() As VectorDouble
        thecoordinates = coordinates

        If thisElement.FaceShape(faceID) = FaceShapeType.Point Then
            LoadVectorForcePerArea = LoadVectorEndFaceLine(thisElement, faceID, thecoordinates, forcePerArea, pose)
            ' LINE2 beams also get their end-release condensation and then the transpose of the
            ' offset coupling, which moves the force from the offset point onto the node together
            ' with the matching moments.
            If thisElement.Shape = ShapeType.LINE2 AndAlso thisElement.IsBeam Then
                LoadVectorForcePerArea = ReleaseBeamLoadVector(thisElement, model.Is3D, pose, LoadVectorForcePerArea)
                LoadVectorForcePerArea = BeamOffsetCouplingMatrix(pose).Transpose.TimesVector(LoadVectorForcePerArea)
            End If
        ElseIf thisElement.IsLine Then
            ' Lines without a cross section, as reported by LineElementHasCrossSection, get a zero
            ' factor and so no load.
            Dim forcePerAreaFactor As Double = 0
            If LineElementHasCrossSection(model.AnalysisType, thisElement.MaterialNeverNone()) <> 0 Then
                forcePerAreaFactor = thisElement.MaterialNeverNone().CalcProp(MaterialProp.CrossSectionalPerimeter, False)
            End If
            LoadVectorForcePerArea = LoadVectorForcePerLengthLine(model, thisElement.ElemId, Function(position As VectorDouble) forcePerArea(position).Times(forcePerAreaFactor), pose, coordinates, Not forCcx)
        Else
            ' Column 1 of the face integral is the six-per-node traction load vector for the whole
            ' element.
            LoadVectorForcePerArea = (FaceIntegral(thisElement.Face(faceID), IntegralMode.TractionLoadVector, thecoordinates, False, Nothing, Nothing, forcePerArea, Nothing, model.AnalysisType, Not forCcx, False, pose).Column(1))
        End If
    End Function
    ''' <summary>
    ''' Concentrated force on a line end face: the traction at the face's corner node times the face
    ''' area, placed in that node's X, Y and Z slots of a six-per-node vector. Example: traction (0,
    ''' 0, -2) on area 3 at node 2 gives -6 at index 9.
    ''' </summary>
    Private Shared Function LoadVectorEndFaceLine(thisElement As ElementWrapper, faceID As Integer, coordinates() As VectorDouble, forcePerArea As DelegateVectorToVector, pose As ElementPose) As Double()
        Dim nodeID As Integer = thisElement.FaceCornerNode(1, faceID)
        Dim faceArea As Double = thisElement.AreaOfFace(faceID, pose, Nothing)
        Dim force = forcePerArea(coordinates(nodeID)).Times(faceArea)
        Dim loadVector(6 * thisElement.Etype) As Double
        loadVector((nodeID - 1) * 6 + 1) = force.X
        loadVector((nodeID - 1) * 6 + 2) = force.Y
        loadVector((nodeID - 1) * 6 + 3) = force.Z
        Return loadVector
    End Function

    ''' <summary>
    ''' Add to elementLoads the beam-end forces due to forcePerArea.
    ''' </summary>
    Public Shared Sub AddBeamLoadCorrectionForcePerArea(model As ModelData, thisElement As ElementWrapper, faceID As Integer, coordinates() As VectorDouble, forcePerArea As DelegateVectorToVector, pose As ElementPose, elementLoads As Dictionary(Of Integer, Double()))
        ' Only LINE2 beams get a correction. An end-face load uses the concentrated force, and a
        ' side load becomes a force per length through the perimeter, as in
        ' LoadVectorForcePerArea.
        If IsBeamForLoadCorrection(thisElement) Then
            If thisElement.FaceShape(faceID) = FaceShapeType.Point Then
                Dim loadVecGlobal As Double() = LoadVectorEndFaceLine(thisElement, faceID, coordinates, forcePerArea, pose)
                AddBeamLoadCorrection(model, thisElement, pose, loadVecGlobal, True, elementLoads)
            Else
                Dim forcePerLengthFactor As Double = 0
                If LineElementHasCrossSection(model.AnalysisType, thisElement.MaterialNeverNone()) <> 0 Then
                    forcePerLengthFactor = thisElement.MaterialNeverNone().CalcProp(MaterialProp.CrossSectionalPerimeter, False)
                End If
                AddBeamLoadCorrectionForcePerLength(model, thisElement.ElemId, Function(position As VectorDouble) forcePerArea(position).Times(forcePerLengthFactor), pose, coordinates, elementLoads)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Add to elementLoads the beam-end forces due to a force per length.
    ''' </summary>
    Public Shared Sub AddBeamLoadCorrectionForcePerLength(model As ModelData, elemId As Integer, globalForcePerLength As DelegateVectorToVector, pose As ElementPose, coordinates As VectorDouble(), elementLoads As Dictionary(Of Integer, Double()))
        ' Starts from the unreleased consistent load with span moments, so the effect of the
        ' release is computed once, in AddBeamLoadCorrection.
        Dim thisElement As ElementWrapper = model.Element(elemId)
        If IsBeamForLoadCorrection(thisElement) Then
            Dim loadVecGlobal As Double() = LoadVectorForcePerLengthLineUnreleased(model, elemId, globalForcePerLength, pose, coordinates, True)
            AddBeamLoadCorrection(model, thisElement, pose, loadVecGlobal, False, elementLoads)
        End If
    End Sub
    ''' <summary>
    ''' Matches the 12x12 release and offset matrices that the correction uses.
    ''' </summary>
    Private Shared Function IsBeamForLoadCorrection(thisElement As ElementWrapper) As Boolean
        Return thisElement.Shape = ShapeType.LINE2 AndAlso thisElement.IsBeam
    End Function

    ''' <summary>
    ''' Rotates a global 12-entry beam load into local axes, applies the release, and accumulates
    ''' the result per element ID in elementLoads. The first load for an element creates a zeroed
    ''' 13-slot array (index 0 unused); later loads on the same element add to it.
    ''' </summary>
    Private Shared Sub AddBeamLoadCorrection(model As ModelData, thisElement As ElementWrapper, pose As ElementPose, loadVecGlobal As Double(), isEndFace As Boolean, elementLoads As Dictionary(Of Integer, Double()))
        Dim transformG As LittleMatrix = ExtendBeamTransform(OrientationTransformMatrixLine(thisElement, model.Is3D, pose))
        Dim loadVecLocal As Double() = transformG.TimesVector(loadVecGlobal)
        Dim releasedLoadVecLocal As Double() = ReleaseBeamVectorLocal(loadVecLocal, thisElement, pose)
        ' For an end-face load only the change made by the release is kept, released minus
        ' unreleased; a span load keeps the whole released local vector.
        If isEndFace Then
            For i As Integer = 1 To 12
                releasedLoadVecLocal(i) -= loadVecLocal(i)
            Next
        End If
        Dim element As Double() = Nothing
        If Not elementLoads.TryGetValue(thisElement.ElemId, element) Then
            element = New Double(12) {}
            elementLoads.Add(thisElement.ElemId, element)
        End If
        For i As Integer = 1 To 12
            element(i) += releasedLoadVecLocal(i)
        Next
    End Sub

    ''' <summary>
    ''' Consistent nodal forces of a uniform body force on a plane or axisymmetric element, three
    ''' slots per node (X, Y and an unused third), sized for up to eight nodes. Each Gauss point
    ''' adds N_i·w·detJ·t·f, where t is the thickness for plane elements and the local radius for
    ''' axisymmetric ones. The axisymmetric totals are then multiplied by 2π for the full
    ''' revolution.
    ''' </summary>
    Public Shared Function LoadVectorUniformBodyForceMembrane(thisElement As ElementWrapper, ByRef forcePerVolumeX As Double, ByRef forcePerVolumeY As Double, thickness As Double, isAxi As Boolean) As Double()
        Dim weight As Double, radius As Double, detJ As Double
        Dim shapeFunctions(9) As Double
        Dim derivativesNR(9) As Double
        Dim derivativesNS(9) As Double
        Dim inverseJacobian As LittleMatrix = Nothing
        Dim bodyForce(24) As Double
        Dim nodeCoordinates() As VectorDouble = thisElement.GetAllCoordinatesNonDeformed(Nothing)

        For gaussPoint As Integer = 1 To thisElement.IntegrationPoints(False, False).NumPoints()
            Dim r As Double, s As Double
            r = thisElement.IntegrationPoints(False, False).R(gaussPoint)
            s = thisElement.IntegrationPoints(False, False).S(gaussPoint)
            thisElement.ShapeFunctions(r, s, 0, shapeFunctions)
            thisElement.ShapeFunctionDerivatives(r, s, 0, derivativesNR, derivativesNS, Nothing)

            ' For an inverted element, InvertNodeValues adjusts N and both derivative arrays in
            ' the same way, so they stay matched to the node coordinates.
            If thisElement.Inverted(Nothing) Then
                thisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
                thisElement.InvertNodeValues(derivativesNR, ShapeType.None)
                thisElement.InvertNodeValues(derivativesNS, ShapeType.None)
            End If
            ElementMatrices.Jacobian2D(derivativesNR, derivativesNS, detJ, nodeCoordinates, thisElement.Etype, inverseJacobian, thisElement.ElemId(), Nothing)
            ' Called for its radius output, which for axisymmetric elements is the X coordinate
            ' interpolated at the Gauss point.
            StrainDisplacementMatrixMembrane(thisElement, inverseJacobian, derivativesNR, derivativesNS, isAxi, shapeFunctions, radius)
            If Not isAxi Then radius = thickness
            weight = thisElement.IntegrationPoints(False, False).Weight(gaussPoint)
            For i As Integer = 1 To thisElement.Etype
                bodyForce(i * 3 - 2) += shapeFunctions(i) * weight * radius * detJ * forcePerVolumeX
                bodyForce(i * 3 - 1) += shapeFunctions(i) * weight * radius * detJ * forcePerVolumeY
            Next i
        Next gaussPoint
        ' Example: a unit body force over a ring section integrates to ∫r dA per radian, and the
        ' factor 2π gives the force over the full circumference.
        If isAxi Then
            For i As Integer = 1 To thisElement.Etype()
                bodyForce((i - 1) * 3 + 1) = bodyForce((i - 1) * 3 + 1) * (Math.PI * 2)
                bodyForce((i - 1) * 3 + 2) = bodyForce((i - 1) * 3 + 2) * (Math.PI * 2)
            Next
        End If
        Return bodyForce
    End Function
    ''' <summary>
    ''' Applies a Robin boundary on one face: a matrix ∫c0·N_i·N_j on matrixDof, skipped when
    ''' matrixDof is 0, and loads -∫c1·N_i on loadDof at each face node, both integrated with the
    ''' given pose.
    ''' </summary>
    Public Shared Sub ApplyRobinBoundary(equations As ILoadable, loadDof As PointLoad.PointLoadType, matrixDof As PointLoad.PointLoadType, thisFace As FaceWrapper, c0 As DelegateVectorToDouble, c1 As DelegateVectorToDouble, pose As ElementPose)
        If matrixDof <> 0 Then
            Dim stiffness As LittleMatrix = FaceIntegral(thisFace, IntegralMode.ScalarToMatrix, Nothing, False, Nothing, c0, Nothing, Nothing, Nothing, True, False, pose)
            Dim stiffnessMatrix As New ElementMatrix({matrixDof}, thisFace.NodeIds1, stiffness, Nothing)
            equations.ApplyStiffnessMatrix(stiffnessMatrix)
        End If
        Dim loadVector As Double() = FaceIntegral(thisFace, IntegralMode.ScalarToScalarPerNode, Nothing, False, Nothing, Function(position As VectorDouble) -c1(position), Nothing, Nothing, Nothing, True, False, pose).Column(1)
        For node = 1 To thisFace.NumFaceNodes
            equations.ApplyLoad(thisFace.NodeId(node), loadDof, loadVector(node))
        Next
    End Sub
    ''' <summary>
    ''' Returns 0 when a line element carries no cross section for this analysis, meaning a resistor
    ''' in DC current or a material passing IsSpring6DofSpringDamperGap in the listed mechanical
    ''' analyses, and -1 otherwise. The callers here only compare the result with 0.
    ''' </summary>
    Public Shared Function LineElementHasCrossSection(analysisType As AnalysisTypeType, material As MaterialProperties) As Double
        If analysisType = AnalysisTypeType.DCCurrent3D And material.EMType = MaterialTypeType.Resistor Then
            Return 0
        ElseIf material.IsSpring6DofSpringDamperGap And (analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Nonlinear3D) Then
            Return 0
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Integrates over one face in the given mode and returns a matrix whose shape depends on the
    ''' mode. Point faces give a 1x1 value times the cross-sectional area; edges go to the shell
    ''' edge routine or EdgeIntegral; surfaces go to the shell or SurfaceIntegralSolid. When
    ''' elementCoordinates is Nothing, point faces and EdgeIntegral fall back to undeformed
    ''' coordinates. A face of none of these kinds returns Nothing.
    ''' </summary>
    Public Shared Function FaceIntegral(thisFace As FaceWrapper, mode As IntegralMode, elementCoordinates As VectorDouble(), superIntegration As Boolean, scalarPerNode As DelegateIntegerToDouble, scalar As DelegateVectorToDouble, vector As DelegateVectorToVector, matrix As DelegateVectorToMatrix, analysisType As AnalysisTypeType?, offsetMoments As Boolean, unitThicknessIfEdge As Boolean, pose As ElementPose) As LittleMatrix
        Dim localMatrix As LittleMatrix
        If thisFace.Shape = FaceShapeType.Point Then
            Select Case mode
                Case IntegralMode.ScalarToScalarPerNode, IntegralMode.ScalarPerNodeToSingleScalar, IntegralMode.ScalarToSingleScalar, IntegralMode.ScalarToMatrix
                    Dim crossSection As Double
                    ' The cross section is zeroed only when an analysis type is given and the line
                    ' has no section for it; without an analysis type the area is always used.
                    If analysisType.HasValue AndAlso LineElementHasCrossSection(analysisType.Value, thisFace.Element.MaterialNeverNone()) = 0 Then
                        crossSection = 0.0
                    Else
                        crossSection = thisFace.Element.MaterialNeverNone().CalcProp(MaterialProp.CrossSectionalArea, False)
                    End If
                    Dim loadScalar As Double
                    If mode = IntegralMode.ScalarPerNodeToSingleScalar Then
                        loadScalar = scalarPerNode(1)
                    ElseIf mode = IntegralMode.ScalarToSingleScalar Or mode = IntegralMode.ScalarToScalarPerNode Or mode = IntegralMode.ScalarToMatrix Then
                        ' A point face evaluates the scalar once, at the element node that forms
                        ' the face.
                        elementCoordinates = If(elementCoordinates, thisFace.Element.GetAllCoordinatesNonDeformed(Nothing))
                        loadScalar = scalar(elementCoordinates(thisFace.LocalNode(1)))
                    End If
                    localMatrix = New LittleMatrix(1, 1)
                    localMatrix(1, 1) = loadScalar * crossSection
                Case Else
                    Throw New Exception("E172672")
            End Select

        ElseIf thisFace.Is1D() Then
            ' Axisymmetric edges get their 2πr factor inside EdgeIntegral, so they are not also
            ' multiplied by a thickness.
            Dim isAxi As Boolean = analysisType.HasValue AndAlso ModelData.IsAxisymmetric(analysisType.Value)
            If thisFace.Element.IsShell() Then
                Using thisShell As CurvedShell = CurvedShell.Create(thisFace.Element, pose, elementCoordinates)
                    localMatrix = thisShell.SurfaceIntegralEdge(thisFace.FaceId, mode, scalarPerNode, scalar, vector, offsetMoments)
                End Using
            Else
                localMatrix = EdgeIntegral(thisFace, mode, scalarPerNode, scalar, vector, isAxi, elementCoordinates)
                ' Plane edges are scaled by the element thickness, turning a line integral into an
                ' area integral, unless the caller asked for unit thickness.
                If Not isAxi And Not unitThicknessIfEdge Then
                    localMatrix.MultiplyByScalar(thisFace.Element.ThicknessOfEdge1Dor2D(thisFace.FaceId))
                End If
            End If
        ElseIf thisFace.Is2D() Then
            If thisFace.Element.IsFlat() Then
                Using thisShell As CurvedShell = CurvedShell.Create(thisFace.Element, pose, elementCoordinates)
                    localMatrix = thisShell.SurfaceIntegral(thisFace.FaceId, mode, superIntegration, scalarPerNode, scalar, vector, matrix, False, offsetMoments)
                End Using
            Else
                ' Solid faces first take their own nodes' coordinates from the element coordinates
                ' and then integrate over them.
                localMatrix = SurfaceIntegralSolid(thisFace, mode, thisFace.CoordinatesFromLocalNodeCoordinates(elementCoordinates), superIntegration, scalarPerNode, scalar, vector, matrix)
            End If
        End If
        Return localMatrix
    End Function
    ''' <summary>
    ''' Gauss quadrature along a LINE2 or LINE3 face with natural coordinate r in [0, 1]. Each point
    ''' uses the isoparametric position Σ N_i·x_i and the length Jacobian |dx/dr|, times 2πr when
    ''' axisymmetric. Example: a straight LINE2 from (0,0,0) to (2,0,0) with scalar 1 in
    ''' ScalarToSingleScalar has |dx/dr| = 2 and weights summing to 1, so the result is 2, its
    ''' length.
    ''' </summary>
    Public Shared Function EdgeIntegral(thisFace As FaceWrapper, mode As IntegralMode, scalarPerNode As DelegateIntegerToDouble, scalar As DelegateVectorToDouble, vector As DelegateVectorToVector, isAxi As Boolean, Optional deformedCoordinates As VectorDouble() = Nothing) As LittleMatrix

        Dim numNodesFace As Integer = thisFace.NumFaceNodes
        Dim N(numNodesFace) As Double
        Dim NR(numNodesFace) As Double
        Dim r(numNodesFace) As Double
        Dim weights(numNodesFace) As Double
        Dim shape As ShapeType
        Dim localMatrix As LittleMatrix
        Dim thisElement As ElementWrapper = thisFace.Element
        Select Case mode
            Case IntegralMode.ScalarToSingleScalar, IntegralMode.ScalarPerNodeToSingleScalar
                localMatrix = New LittleMatrix(1, 1)
            Case IntegralMode.TractionLoadVector
                localMatrix = New LittleMatrix(thisElement.Etype * 6, 1)
            Case IntegralMode.ScalarToScalarPerNode
                localMatrix = New LittleMatrix(numNodesFace, 1)
            Case IntegralMode.ScalarToMatrix
                localMatrix = New LittleMatrix(numNodesFace, numNodesFace)
            Case IntegralMode.VectorToVector
                localMatrix = New LittleMatrix(3, 1)
        End Select
        ' Face node coordinates come from deformedCoordinates when given, otherwise from the
        ' undeformed element, and are reordered through LocalNode into face order.
        Dim coordinates2() As VectorDouble = If(deformedCoordinates, thisElement.GetAllCoordinatesNonDeformed(Nothing))
        Dim faceToElementNode(numNodesFace) As Integer
        Dim nodeCoordinates(numNodesFace) As VectorDouble
        For i As Integer = 1 To numNodesFace
            faceToElementNode(i) = thisFace.LocalNode(i)
            nodeCoordinates(i) = coordinates2(faceToElementNode(i))
        Next
        Dim integrationPoints As Integer
        Select Case thisFace.Shape()
            ' Two-point Gauss-Legendre rule mapped to [0, 1]: points 1/2 ± 1/(2√3) with weights
            ' 1/2, exact for cubic integrands.
            Case FaceShapeType.Line2 'Linear
                shape = ShapeType.LINE2
                integrationPoints = 2
                r(1) = 1 / 2 - 1 / 2 / Math.Sqrt(3)
                r(2) = 1 / 2 + 1 / 2 / Math.Sqrt(3)
                weights(1) = 1 / 2
                weights(2) = 1 / 2
            Case FaceShapeType.Line3 'Quadratic
                shape = ShapeType.LINE3
                integrationPoints = 3
                ' Three-point Gauss-Legendre rule on [0, 1]: points 1/2 and 1/2 ± √(3/5)/2 with
                ' weights 5/18, 8/18 and 5/18. Other face shapes set no points, so the loop below
                ' adds nothing.
                r(1) = 0.112701665379258
                r(2) = 0.5
                r(3) = 0.887298334620741
                weights(1) = 10.0 / 36.0
                weights(2) = 16.0 / 36.0
                weights(3) = weights(1)
        End Select

        ' compute the integral
        Dim detJac, weight, radius As Double
        For gaussPoint As Integer = 1 To integrationPoints
            ' compute the shape functions, derivatives, and Jacobian det
            ElementWrapper.ShapeFunctions(r(gaussPoint), 0.0, 0.0, N, shape)
            ElementWrapper.ShapeFunctionDerivatives(r(gaussPoint), 0.0, 0.0, NR, Nothing, Nothing, shape)
            Dim position As New VectorDouble
            For i As Integer = 1 To numNodesFace
                position = position.Plus(nodeCoordinates(i).Times(N(i)))
            Next
            Dim dxdr As New VectorDouble
            For i As Integer = 1 To numNodesFace
                dxdr = dxdr.Plus(nodeCoordinates(i).Times(NR(i)))
            Next
            detJac = dxdr.Magnitude
            weight = weights(gaussPoint) * detJac
            ' The axisymmetric factor 2πr uses the interpolated X coordinate as the radius.
            If isAxi Then
                Dim sum As Double = 0.0
                For i = 1 To numNodesFace
                    sum = sum + nodeCoordinates(i).X * N(i)
                Next
                radius = 2.0 * Math.PI * sum
            Else
                radius = 1
            End If

            Select Case mode
                Case IntegralMode.ScalarToScalarPerNode
                    For node As Integer = 1 To numNodesFace
                        localMatrix(node, 1) += weight * N(node) * scalar(position) * radius
                    Next
                Case IntegralMode.ScalarPerNodeToSingleScalar
                    Dim total As Double = 0
                    For node As Integer = 1 To numNodesFace
                        total += scalarPerNode(node) * N(node)
                    Next
                    localMatrix(1, 1) += weight * radius * total
                Case IntegralMode.ScalarToMatrix
                    For i As Integer = 1 To numNodesFace
                        For j As Integer = 1 To numNodesFace
                            localMatrix(i, j) += weight * N(i) * N(j) * scalar(position) * radius
                        Next
                    Next
                Case IntegralMode.TractionLoadVector
                    ' Traction loads go into the element's six-per-node layout at the element node
                    ' of each face node, translations only; the moment slots stay zero.
                    Dim weightedTraction = vector(position).Times(weight * radius)
                    For node As Integer = 1 To numNodesFace
                        Dim elementSideForce As VectorDouble = weightedTraction.Times(N(node))
                        localMatrix((faceToElementNode(node) - 1) * 6 + 1, 1) += elementSideForce.X
                        localMatrix((faceToElementNode(node) - 1) * 6 + 2, 1) += elementSideForce.Y
                        localMatrix((faceToElementNode(node) - 1) * 6 + 3, 1) += elementSideForce.Z
                    Next
                Case IntegralMode.ScalarToSingleScalar
                    localMatrix(1, 1) += weight * radius * scalar(position)
                Case IntegralMode.VectorToVector
                    Dim multiple As VectorDouble = vector(position).Times(weight * radius)
                    localMatrix(1, 1) += multiple.X
                    localMatrix(2, 1) += multiple.Y
                    localMatrix(3, 1) += multiple.Z
            End Select
        Next gaussPoint
        Return localMatrix
    End Function
    ''' <summary>
    ''' Gauss quadrature over a triangular or quadrilateral solid face. AreaNormalAtPoint returns a
    ''' normal whose length is the area Jacobian, so its magnitude times the weight is the area
    ''' element. Face node coordinates default to thisFace.GetAllCoordinates when Nothing is passed.
    ''' </summary>
    Private Shared Function SurfaceIntegralSolid(thisFace As FaceWrapper, mode As IntegralMode, faceNodeCoordinates() As VectorDouble, superIntegration As Boolean, scalarPerNode As DelegateIntegerToDouble, scalar As DelegateVectorToDouble, vector As DelegateVectorToVector, matrix As DelegateVectorToMatrix) As LittleMatrix
        Dim thisElement As ElementWrapper = thisFace.Element
        Dim shape As ShapeType = thisFace.FaceShapeAsElementShape()

        Dim localMatrix As LittleMatrix
        Dim integrationPoints As IIntegrationPoints = PointsForSurfaceIntegral(superIntegration, shape)
        faceNodeCoordinates = If(faceNodeCoordinates, thisFace.GetAllCoordinates)
        Dim numNodesFace As Integer = thisFace.NumFaceNodes
        Dim nodeOfFace(numNodesFace) As Integer
        For j As Integer = 1 To numNodesFace
            nodeOfFace(j) = thisFace.LocalNode(j)
        Next
        Select Case mode
            Case IntegralMode.ScalarToSingleScalar, IntegralMode.ScalarPerNodeToSingleScalar
                localMatrix = New LittleMatrix(1, 1)
            Case IntegralMode.VectorToVector
                localMatrix = New LittleMatrix(3, 1)
            Case IntegralMode.NormalPressure
                localMatrix = New LittleMatrix(thisElement.Etype * 3, 1)
            Case IntegralMode.TractionLoadVector
                localMatrix = New LittleMatrix(thisElement.Etype * 6, 1)
            Case IntegralMode.ScalarToScalarPerNode
                localMatrix = New LittleMatrix(thisFace.NumFaceNodes, 1)
            Case IntegralMode.ScalarToMatrix
                localMatrix = New LittleMatrix(thisFace.NumFaceNodes, thisFace.NumFaceNodes)
            Case IntegralMode.MatrixToMatrix
                localMatrix = New LittleMatrix(3, 3)
        End Select
        ' shapeN has room for up to nine face nodes, from index 1.
        Dim shapeN(9) As Double
        For gaussPoint As Integer = 1 To integrationPoints.NumPoints
            Dim r, s As Double
            r = integrationPoints.R(gaussPoint)
            s = integrationPoints.S(gaussPoint)
            ElementWrapper.ShapeFunctions(r, s, 0.0, shapeN, shape)

            Dim normalN As VectorDouble = thisFace.AreaNormalAtPoint(r, s, faceNodeCoordinates)
            Dim X As New VectorDouble
            For j As Integer = 1 To numNodesFace
                X = X.Plus(faceNodeCoordinates(j).Times(shapeN(j)))
            Next
            Dim weightTimesArea As Double = integrationPoints.Weight(gaussPoint) * normalN.Magnitude()

            Select Case mode
                Case IntegralMode.NormalPressure
                    Dim pressure As Double = scalar(X)
                    For j As Integer = 1 To numNodesFace
                        ' NormalPressure uses the unnormalized normal, which already carries the
                        ' area factor, and writes three entries per element node, whereas
                        ' TractionLoadVector writes six.
                        Dim elementSideForce As VectorDouble = normalN.Times(shapeN(j) * integrationPoints.Weight(gaussPoint) * pressure)
                        localMatrix(nodeOfFace(j) * 3 - 2, 1) += elementSideForce.X
                        localMatrix(nodeOfFace(j) * 3 - 1, 1) += elementSideForce.Y
                        localMatrix(nodeOfFace(j) * 3 - 0, 1) += elementSideForce.Z
                    Next
                Case IntegralMode.ScalarToScalarPerNode
                    Dim scalar1 As Double = scalar(X)
                    For j As Integer = 1 To numNodesFace
                        localMatrix(j, 1) += weightTimesArea * shapeN(j) * scalar1
                    Next
                Case IntegralMode.ScalarPerNodeToSingleScalar
                    Dim total As Double = 0
                    For j As Integer = 1 To numNodesFace
                        total += scalarPerNode(j) * shapeN(j)
                    Next
                    localMatrix(1, 1) += weightTimesArea * total
                Case IntegralMode.ScalarToMatrix
                    Dim scalar1 As Double = scalar(X)
                    For i As Integer = 1 To numNodesFace
                        For j As Integer = 1 To numNodesFace
                            localMatrix(i, j) += weightTimesArea * shapeN(i) * shapeN(j) * scalar1
                        Next
                    Next
                Case IntegralMode.VectorToVector
                    Dim vect As VectorDouble
                    vect = vector(X)
                    Dim multiple As VectorDouble = vect.Times(weightTimesArea)
                    localMatrix(1, 1) += multiple.X
                    localMatrix(2, 1) += multiple.Y
                    localMatrix(3, 1) += multiple.Z
                Case IntegralMode.TractionLoadVector
                    Dim vect As VectorDouble = vector(X)
                    For j As Integer = 1 To numNodesFace
                        Dim elementSideForce As VectorDouble = vect.Times(weightTimesArea * shapeN(j))
                        localMatrix((nodeOfFace(j) - 1) * 6 + 1, 1) += elementSideForce.X
                        localMatrix((nodeOfFace(j) - 1) * 6 + 2, 1) += elementSideForce.Y
                        localMatrix((nodeOfFace(j) - 1) * 6 + 3, 1) += elementSideForce.Z
                    Next
                Case IntegralMode.MatrixToMatrix
                    Dim scalar1 As Double = scalar(X)
                    ' MatrixToMatrix integrates scalar(X)·matrix(X), so both delegates must be
                    ' supplied.
                    localMatrix.Add(matrix(X).Times(weightTimesArea * scalar1), 0)
                Case IntegralMode.ScalarToSingleScalar
                    Dim pressure As Double = scalar(X)
                    localMatrix(1, 1) += weightTimesArea * pressure
            End Select
        Next gaussPoint
        Return localMatrix
    End Function
    ''' <summary>
    ''' Consistent load vector of a force per length on a line element in global DOFs; for beams
    ''' with span moments it is then condensed for end releases and moved from the offset axis onto
    ''' the nodes.
    ''' </summary>
    Public Shared Function LoadVectorForcePerLengthLine(model As ModelData, elemId As Integer, globalForcePerLength As DelegateVectorToVector, pose As ElementPose, coordinates As VectorDouble(), spanLoadMoments As Boolean) As Double()
        Dim thisElement As ElementWrapper = model.Element(elemId)
        Dim consistentLoad As Double() = LoadVectorForcePerLengthLineUnreleased(model, elemId, globalForcePerLength, pose, coordinates, spanLoadMoments)
        If spanLoadMoments AndAlso thisElement.IsBeam Then
            consistentLoad = ReleaseBeamLoadVector(thisElement, model.Is3D, pose, consistentLoad)
            consistentLoad = BeamOffsetCouplingMatrix(pose).Transpose.TimesVector(consistentLoad)
        End If
        Return consistentLoad
    End Function
    ''' <summary>
    ''' Consistent nodal forces come from EdgeIntegral over the element's first face. For LINE2
    ''' beams with span moments the end moments are added analytically: the force per length is
    ''' sampled at the two Gauss points, extrapolated linearly to the nodes and turned into local
    ''' axes, and the fixed-end moments of a linearly varying load are stored in slots 4-6 and 10-12
    ''' in global axes.
    ''' </summary>
    Private Shared Function LoadVectorForcePerLengthLineUnreleased(model As ModelData, elemId As Integer, globalForcePerLength As DelegateVectorToVector, pose As ElementPose, coordinates As VectorDouble(), spanLoadMoments As Boolean) As Double()
        Dim thisElement As ElementWrapper = model.Element(elemId)
        Dim consistentLoad As Double() = EdgeIntegral(thisElement.Face(1), IntegralMode.TractionLoadVector, Nothing, Nothing, globalForcePerLength, False, coordinates).Column(1)
        Dim l As Double
        l = thisElement.Length(coordinates)
        Dim transform As LittleMatrix
        If thisElement.Shape = ShapeType.LINE2 Then
            transform = OrientationTransformMatrixLine(thisElement, model.Is3D, pose)
        End If
        If spanLoadMoments AndAlso thisElement.IsBeam Then
            ' Span moments are defined only for two-node beams; any other shape that asks for them
            ' throws.
            If thisElement.Shape <> ShapeType.LINE2 Then Throw New Exception("E618762")
            Dim ipLine2 As IntegrationPointsLine2 = CType(IntegrationPointsLine2.GetInstance(), IntegrationPointsLine2)
            Dim r1 As Double = ipLine2.R(1)
            Dim r2 As Double = ipLine2.R(2)
            Dim pos1 As VectorDouble = thisElement.TransformRSTtoXYZ(New VectorDouble(r1, 0, 0), coordinates)
            Dim pos2 As VectorDouble = thisElement.TransformRSTtoXYZ(New VectorDouble(r2, 0, 0), coordinates)
            Dim globalForcePerLength1 As VectorDouble = globalForcePerLength(pos1)
            Dim globalForcePerLength2 As VectorDouble = globalForcePerLength(pos2)

            Dim forMoments As Vector6
            forMoments = New Vector6()
            forMoments.XX = globalForcePerLength1.X
            forMoments.YY = globalForcePerLength1.Y
            forMoments.ZZ = globalForcePerLength1.Z
            Dim force6Dof2 As Vector6
            force6Dof2 = New Vector6()
            force6Dof2.XX = globalForcePerLength2.X
            force6Dof2.YY = globalForcePerLength2.Y
            force6Dof2.ZZ = globalForcePerLength2.Z
            ' The array is 1-based like the rest of this code, so an empty Vector6 fills index 0;
            ' the nodal results are read from indexes 1 and 2.
            Dim valuesatNodes() As Vector6 = ipLine2.ExtrapolateToNodes(ShapeType.LINE2, New Vector6() {New Vector6, forMoments, force6Dof2})
            Dim q1 As VectorDouble = New VectorDouble(valuesatNodes(1).XX, valuesatNodes(1).YY, valuesatNodes(1).ZZ)
            Dim q2 As VectorDouble = New VectorDouble(valuesatNodes(2).XX, valuesatNodes(2).YY, valuesatNodes(2).ZZ)
            Dim q1Local As VectorDouble = transform.Times(q1)
            Dim q2Local As VectorDouble = transform.Times(q2)

            Dim moment1Local As VectorDouble = Nothing
            Dim moment2Local As VectorDouble = Nothing
            ' Fixed-end moments for a load varying linearly from q1 to q2: magnitude (6q1 +
            ' 4q2)L²/120 at node 1 and (4q1 + 6q2)L²/120 at node 2, with signs set per bending
            ' plane. For a uniform q both reduce to qL²/12; q = 3 and L = 2 give 1.
            moment1Local.Y = -(q1Local.Z * 6 + q2Local.Z * 4) * (l ^ 2) / 120
            moment2Local.Y = (q1Local.Z * 4 + q2Local.Z * 6) * (l ^ 2) / 120
            moment1Local.Z = (q1Local.Y * 6 + q2Local.Y * 4) * (l ^ 2) / 120
            moment2Local.Z = -(q1Local.Y * 4 + q2Local.Y * 6) * (l ^ 2) / 120

            ' The transform rows are the local axes, so TransposeTimes maps the local moments back
            ' to global components.
            Dim moment1Global As VectorDouble = transform.TransposeTimes(moment1Local)
            Dim moment2Global As VectorDouble = transform.TransposeTimes(moment2Local)
            consistentLoad(4) = moment1Global.X
            consistentLoad(5) = moment1Global.Y
            consistentLoad(6) = moment1Global.Z
            consistentLoad(10) = moment2Global.X
            consistentLoad(11) = moment2Global.Y
            consistentLoad(12) = moment2Global.Z
        End If

        Return consistentLoad
    End Function
    ''' <summary>
    ''' Rotates a third-order tensor stored as 3x6, its last two indices contracted by
    ''' ContractTensorIndices, as result_k(tv) = Σ T_ki·T_tj·T_vl·tensor_i(jl). Both orders of a
    ''' symmetric index pair write the same contracted column, so the stored tensor must be
    ''' symmetric in its last two indices.
    ''' </summary>
    Public Shared Function Transform3x3x3Tensor(tensor As LittleMatrix, transformationMatrix As LittleMatrix) As LittleMatrix
        ' Symmetry exploiting version
        Dim result As New LittleMatrix(3, 6)
        Dim total As Double
        For k As Integer = 1 To 3
            For t As Integer = 1 To 3
                For v As Integer = 1 To 3
                    total = 0.0
                    For i As Integer = 1 To 3
                        For j As Integer = 1 To 3
                            For l As Integer = 1 To 3
                                total += tensor(i, CommonUtilities.ContractTensorIndices(j, l)) * transformationMatrix(k, i) * transformationMatrix(t, j) * transformationMatrix(v, l)
                            Next l
                        Next j
                    Next i
                    result(k, CommonUtilities.ContractTensorIndices(t, v)) = total
                Next v
            Next t
        Next k
        Return result
    End Function
    ''' <summary>
    ''' Deformation gradient F = Σ x_i ⊗ ∂N_i/∂X at the natural point (R, S, T), with derivatives
    ''' taken with respect to the undeformed coordinates and x_i the supplied displaced coordinates.
    ''' Passing the undeformed coordinates themselves gives the identity.
    ''' </summary>
    Public Shared Function DeformationGradient(thisElement As ElementWrapper, R As Double, S As Double, T As Double, displacedCoordinates() As VectorDouble) As LittleMatrix
        Dim d11, d21, d31, d12, d22, d32, d13, d23, d33 As Double
        Dim transposedJacobianMatrix As New LittleMatrix(3, 3)
        Dim inverseJacobianMatrix As LittleMatrix
        Dim eType As Integer = thisElement.Etype()
        Dim derivativesNR(eType) As Double
        Dim derivativesNS(eType) As Double
        Dim derivativesNT(eType) As Double
        Dim nodeCoordinates As VectorDouble() = thisElement.GetAllCoordinatesNonDeformed(Nothing)
        thisElement.ShapeFunctionDerivatives(R, S, T, derivativesNR, derivativesNS, derivativesNT)
        d11 = 0.0
        d21 = 0.0
        d31 = 0.0
        d12 = 0.0
        d22 = 0.0
        d32 = 0.0
        d13 = 0.0
        d23 = 0.0
        d33 = 0.0
        For i As Integer = 1 To eType
            d11 += derivativesNR(i) * nodeCoordinates(i).X
            d21 += derivativesNS(i) * nodeCoordinates(i).X
            d31 += derivativesNT(i) * nodeCoordinates(i).X
            d12 += derivativesNR(i) * nodeCoordinates(i).Y
            d22 += derivativesNS(i) * nodeCoordinates(i).Y
            d32 += derivativesNT(i) * nodeCoordinates(i).Y
            d13 += derivativesNR(i) * nodeCoordinates(i).Z
            d23 += derivativesNS(i) * nodeCoordinates(i).Z
            d33 += derivativesNT(i) * nodeCoordinates(i).Z
        Next i

        ' This matrix has the r, s and t derivatives in its rows and x, y and z in its columns,
        ' the transpose of the usual Jacobian; its inverse maps natural derivatives to physical
        ' ones.
        transposedJacobianMatrix(1, 1) = d11
        transposedJacobianMatrix(1, 2) = d12
        transposedJacobianMatrix(1, 3) = d13
        transposedJacobianMatrix(2, 1) = d21
        transposedJacobianMatrix(2, 2) = d22
        transposedJacobianMatrix(2, 3) = d23
        transposedJacobianMatrix(3, 1) = d31
        transposedJacobianMatrix(3, 2) = d32
        transposedJacobianMatrix(3, 3) = d33


        inverseJacobianMatrix = transposedJacobianMatrix.Inverse(False, False)

        Dim h1 As New LittleMatrix(eType, 3)
        For i As Integer = 1 To eType
            ' Row i of h1 becomes the physical gradient ∂N_i/∂X of node i.
            inverseJacobianMatrix.TimesVector(derivativesNR(i), derivativesNS(i), derivativesNT(i), h1(i, 1), h1(i, 2), h1(i, 3))
        Next
        Dim h As New LittleMatrix(3, eType)
        For i As Integer = 1 To eType
            h.ColumnVector(i) = displacedCoordinates(i)
        Next

        Dim result As New LittleMatrix(3, 3)
        ' F = h·h1, a (3 x Etype) by (Etype x 3) product.
        result.MatrixMatrixMultiply(h, h1, 1, False, False)
        Return result
    End Function
    ''' <summary>
    ''' Consistent mass of a 2D beam in local axes with DOFs (u, v, θ) per node: the classic ρAL/420
    ''' pattern, with 140 and 70 for axial motion and 156, 54, 22L, 13L, 4L² and 3L² for bending. It
    ''' is scaled, mirrored into the lower triangle and rotated to global axes before being wrapped.
    ''' </summary>
    Private Shared Function MassMatrix2dBeam(thisElement As ElementWrapper) As ElementMatrix
        Dim localMatrix As New LittleMatrix(6, 6)
        Dim consistent As Double
        Dim length As Double
        length = thisElement.LengthNonOffset()

        localMatrix(1, 1) = 140.0#
        localMatrix(1, 4) = 70.0#
        localMatrix(2, 2) = 156.0#
        localMatrix(2, 3) = 22.0# * length
        localMatrix(2, 5) = 54.0#
        localMatrix(2, 6) = -13.0# * length
        localMatrix(3, 3) = 4.0# * length ^ 2
        localMatrix(3, 5) = 13.0# * length
        localMatrix(3, 6) = -3.0# * length ^ 2
        localMatrix(4, 4) = 140.0#
        localMatrix(5, 5) = 156.0#
        localMatrix(5, 6) = -22.0# * length
        localMatrix(6, 6) = 4.0# * length ^ 2
        consistent = thisElement.MaterialNeverNone.Prop(MaterialProp.FirstDensity) * thisElement.MaterialNeverNone().CalcProp(MaterialProp.CrossSectionalArea, False) * length

        For i As Integer = 1 To 6
            For j As Integer = 1 To 6
                ' Example: ρAL = 420 leaves the factors unscaled, so the axial diagonal is 140 and
                ' the axial coupling 70.
                localMatrix(i, j) *= consistent / 420.0#
            Next
        Next

        ' Fill lower triangular part of symmetric matrix
        For i As Integer = 1 To 6
            For j As Integer = i To 6
                localMatrix(j, i) = localMatrix(i, j)
            Next
        Next

        ' The rotation is applied in place as TᵀMT.
        TransformBeam2D(localMatrix, thisElement)
        Return New ElementMatrix(thisElement.Dofs(), thisElement.Links, localMatrix, Nothing)
    End Function
    ''' <summary>
    ''' Consistent 12x12 mass of a 3D beam in local axes with DOFs (u, v, w, θx, θy, θz) per node.
    ''' Axial motion and both bending planes use the ρAL/420 pattern, while the torsional terms use
    ''' density times the sum of the two radius-of-gyration properties in place of the area. The
    ''' matrix is mirrored, condensed for end releases with the same transform as the stiffness, and
    ''' rotated to global axes as GᵀMG.
    ''' </summary>
    Public Shared Function MassMatrix3dBeam(thisElement As ElementWrapper, material As MaterialProperties, pose As ElementPose) As ElementMatrix
        Dim consistent As Double
        Dim stiffnessLocal As New LittleMatrix(12, 12)
        Dim length As Double = thisElement.LengthNonOffset
        Dim transformGT As New LittleMatrix(12, 12)
        Dim transformG As LittleMatrix
        consistent = material.Prop(MaterialProp.FirstDensity) * material.CalcProp(MaterialProp.CrossSectionalArea, False) * length / 420.0#
        stiffnessLocal(1, 1) = consistent * 140.0#
        stiffnessLocal(1, 7) = consistent * 70.0#
        stiffnessLocal(7, 7) = consistent * 140.0#
        stiffnessLocal(4, 4) = material.Prop(MaterialProp.FirstDensity) * (material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationU, False) + material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationV, False)) * length / 420.0# * 140.0#
        stiffnessLocal(4, 10) = material.Prop(MaterialProp.FirstDensity) * (material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationU, False) + material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationV, False)) * length / 420.0# * 70.0#
        stiffnessLocal(10, 10) = material.Prop(MaterialProp.FirstDensity) * (material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationU, False) + material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationV, False)) * length / 420.0# * 140.0#
        stiffnessLocal(2, 2) = consistent * 156.0#
        stiffnessLocal(2, 8) = consistent * 54.0#
        stiffnessLocal(8, 8) = consistent * 156.0#
        stiffnessLocal(2, 6) = consistent * 22.0# * length
        stiffnessLocal(2, 12) = consistent * -13.0# * length
        stiffnessLocal(8, 12) = consistent * -22.0# * length
        stiffnessLocal(6, 8) = consistent * 13.0# * length
        stiffnessLocal(3, 3) = consistent * 156.0#
        stiffnessLocal(3, 9) = consistent * 54.0#
        stiffnessLocal(9, 9) = consistent * 156.0#
        ' The w-θy plane has the opposite sign to the v-θz plane on the L terms, because a
        ' positive θy turns the beam axis toward -w.
        stiffnessLocal(3, 5) = consistent * -22.0# * length
        stiffnessLocal(3, 11) = consistent * 13.0# * length
        stiffnessLocal(9, 11) = consistent * 22.0# * length
        stiffnessLocal(5, 9) = consistent * -13.0# * length
        stiffnessLocal(5, 5) = consistent * 4.0# * length ^ 2
        stiffnessLocal(5, 11) = consistent * -3.0# * length ^ 2
        stiffnessLocal(11, 11) = consistent * 4.0# * length ^ 2
        stiffnessLocal(6, 6) = consistent * 4.0# * length ^ 2
        stiffnessLocal(6, 12) = consistent * -3.0# * length ^ 2
        stiffnessLocal(12, 12) = consistent * 4.0# * length ^ 2

        ' Fill lower triangular part of symmetric matrix
        For i As Integer = 1 To 12
            For j As Integer = i To 12
                stiffnessLocal(j, i) = stiffnessLocal(i, j)
            Next
        Next
        ReleaseBeamMatrixLocal(stiffnessLocal, thisElement, pose)
        transformG = ExtendBeamTransform(OrientationTransformMatrixLine(thisElement, True, pose))
        ' transformGT first holds GᵀM; stiffnessLocal is then cleared and receives GᵀM·G.
        transformGT.MatrixMatrixMultiply(transformG, stiffnessLocal, 1, True, False)
        stiffnessLocal.Clear()
        stiffnessLocal.MatrixMatrixMultiply(transformGT, transformG, 1, False, False)
        Return New ElementMatrix(thisElement.Dofs(), thisElement.Links, stiffnessLocal, Nothing)
    End Function
    ''' <summary>
    ''' Repeats the 3x3 axis matrix on the four diagonal blocks: translations and rotations of node
    ''' 1, then those of node 2.
    ''' </summary>
    Private Shared Function ExtendBeamTransform(transform As LittleMatrix) As LittleMatrix
        Dim transformG As New LittleMatrix(12, 12)
        For i As Integer = 1 To 3
            For j As Integer = 1 To 3
                transformG(i + 0, j + 0) = transform(i, j)
                transformG(i + 3, j + 3) = transform(i, j)
                transformG(i + 6, j + 6) = transform(i, j)
                transformG(i + 9, j + 9) = transform(i, j)
            Next
        Next
        Return transformG
    End Function

    ''' <summary>
    ''' Condenses a local 12x12 beam matrix for the pose's end releases as PᵀKP, in place; with no
    ''' releases it is left unchanged.
    ''' </summary>
    Friend Shared Sub ReleaseBeamMatrixLocal(matrix As LittleMatrix, thisElement As ElementWrapper, pose As ElementPose)
        ApplyBeamRelease(matrix, BeamReleaseTransform(thisElement, pose))
    End Sub

    ''' <summary>
    ''' Load counterpart of ReleaseBeamMatrixLocal: returns Pᵀf, or a cloned copy of the vector when
    ''' there are no releases, so the caller may change the result freely.
    ''' </summary>
    Private Shared Function ReleaseBeamVectorLocal(vector As Double(), thisElement As ElementWrapper, pose As ElementPose) As Double()
        Dim beamReleaseMatrix As LittleMatrix = BeamReleaseTransform(thisElement, pose)
        If beamReleaseMatrix Is Nothing Then
            Return DirectCast(vector.Clone(), Double())
        End If
        Return beamReleaseMatrix.Transpose().TimesVector(vector)
    End Function

    ''' <summary>
    ''' Condenses a global beam load for end releases by going to local axes, applying Pᵀ and coming
    ''' back to global axes; with no releases the input array itself is returned.
    ''' </summary>
    Private Shared Function ReleaseBeamLoadVector(thisElement As ElementWrapper, is3D As Boolean, pose As ElementPose, loadVecGlobal As Double()) As Double()
        If pose.DofRelease(ElementPose.BeamLocalDofs.None) Then
            Return loadVecGlobal
        End If
        Dim transformG As LittleMatrix = ExtendBeamTransform(OrientationTransformMatrixLine(thisElement, is3D, pose))
        Dim loadVecLocal As Double() = transformG.TimesVector(loadVecGlobal)
        Dim releasedLoadVecLocal As Double() = ReleaseBeamVectorLocal(loadVecLocal, thisElement, pose)
        Return transformG.Transpose.TimesVector(releasedLoadVecLocal)
    End Function

    ''' <summary>
    ''' Replaces matrix by PᵀKP entry by entry, so the caller's object is updated in place; a
    ''' Nothing P means no releases.
    ''' </summary>
    Private Shared Sub ApplyBeamRelease(matrix As LittleMatrix, P As LittleMatrix)
        If P IsNot Nothing Then
            Dim PtransKPorig As LittleMatrix = P.Transpose.Times(matrix.Times(P))
            For i As Integer = 1 To 12
                For j As Integer = 1 To 12
                    matrix(i, j) = PtransKPorig(i, j)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Release transform built from the unreleased local stiffness of the element's own material
    ''' and pose length.
    ''' </summary>
    Private Shared Function BeamReleaseTransform(thisElement As ElementWrapper, pose As ElementPose) As LittleMatrix
        If pose.DofRelease(ElementPose.BeamLocalDofs.None) Then
            Return Nothing
        End If
        Return BeamReleaseTransform(StiffnessBeam3DInner(thisElement, thisElement.MaterialNeverNone, pose), pose, thisElement.Length(pose))
    End Function

    ''' <summary>
    ''' Builds P so that the local DOFs are P times the retained DOFs. Retained DOFs map to
    ''' themselves; released ones get zero on the diagonal and, in their row, the condensation
    ''' coefficients on the retained DOFs of the same coupled group. A fully released group has no
    ''' retained DOFs, so its released DOFs map to zero.
    ''' </summary>
    Private Shared Function BeamReleaseTransform(unreleasedStiffness As LittleMatrix, pose As ElementPose, length As Double) As LittleMatrix
        If pose.DofRelease(ElementPose.BeamLocalDofs.None) Then Return Nothing

        Dim dofRelease = New LittleMatrix(12, 12)
        For i As Integer = 1 To 12
            dofRelease(i, i) = 1.0#
        Next
        For Each partition As BeamReleasePartition In ReleasePartitions(unreleasedStiffness, pose, length)
            Dim retained = partition.Retained
            Dim condensed = partition.Condensed
            For Each dof In condensed
                dofRelease(dof, dof) = 0     ' Impose release
            Next
            If retained.Length > 0 Then
                ' Example: releasing both end rotations about z (DOFs 6 and 12) of an otherwise
                ' plain beam gives θ = (v2 - v1)/L in both rows, so the ends rotate with the chord
                ' and carry no moment.
                Dim staticCondensationTransform = CondensedDofTransform(retained, condensed, partition.RigidModes, length, unreleasedStiffness)
                For row = 1 To condensed.Length
                    For column = 1 To retained.Length
                        dofRelease(condensed(row - 1), retained(column - 1)) = staticCondensationTransform(row, column)
                    Next
                Next
            End If
        Next
        Return dofRelease
    End Function

    ''' <summary>
    ''' One coupled DOF group with releases. Retained and Condensed hold local DOF numbers 1 to 12,
    ''' and RigidModes holds 13-slot vectors, indexed by DOF, for the fully released subsets that
    ''' can move as a rigid body.
    ''' </summary>
    Private Class BeamReleasePartition
        Public Retained As Integer()
        Public Condensed As Integer()
        Public RigidModes As New List(Of Double())()
    End Class
    ''' <summary>
    ''' Splits the 12 local DOFs into the axial pair {1,7}, the torsion pair {4,10} and the bending
    ''' sets {2,6,8,12} and {3,5,9,11}, merges sets coupled by nonzero stiffness, and returns one
    ''' partition for each merged group that has any released DOF.
    ''' </summary>
    Private Shared Function ReleasePartitions(unreleasedStiffness As LittleMatrix, pose As ElementPose, length As Double) As List(Of BeamReleasePartition)
        ' DOF d counts as released when bit d-1 of the pose's release flags is set, so DOF 1 is
        ' flag 1 and DOF 12 is flag 2048.
        Dim Isreleased As Func(Of Integer, Boolean) = Function(dof As Integer) pose.DofRelease(CType(1 << (dof - 1), ElementPose.BeamLocalDofs))
        Dim p1 = {1, 7}
        Dim p2 = {4, 10}
        Dim t1 = {2, 6, 8, 12}
        Dim t2 = {3, 5, 9, 11}
        ' Within one bending set, three releases, or both translations released alone, are
        ' rejected before any condensation is attempted.
        For Each partition As Integer() In {t1, t2}
            Dim releasedDofsInPartition = partition.Where(Isreleased).ToArray()
            If releasedDofsInPartition.Length = 3 Or releasedDofsInPartition.SequenceEqual(New Integer() {2, 8}) Or releasedDofsInPartition.SequenceEqual(New Integer() {3, 9}) Then
                Throw New SolverException("Disallowed combination of beam DOFs released.")
            End If
        Next
        ' Merging is transitive: a new set absorbs every existing group it couples with, so a
        ' chain of couplings ends in a single group.
        Dim groups = New List(Of List(Of Integer()))()
        For Each partition As Integer() In {p1, p2, t1, t2}
            Dim group = New List(Of Integer())() From {partition}
            For Each existingGroup As List(Of Integer()) In groups.ToArray()
                If existingGroup.Any(Function(other As Integer()) GroupsCoupled(unreleasedStiffness, partition, other)) Then
                    group.AddRange(existingGroup)
                    groups.Remove(existingGroup)
                End If
            Next
            groups.Add(group)
        Next

        Dim release = New List(Of BeamReleasePartition)()
        For Each groupList As List(Of Integer()) In groups
            Dim group = groupList.SelectMany(Function(grp) grp).OrderBy(Function(dof) dof).ToArray()
            Dim released = group.Where(Isreleased).ToArray()
            If released.Length <> 0 Then
                Dim part = New BeamReleasePartition() With {
                    .Retained = group.Where(Function(dof As Integer) Not Isreleased(dof)).ToArray(),
                    .Condensed = released
                }
                ' Only a partly released group needs rigid modes; each of its subsets released on
                ' every DOF adds its rigid-body modes, which CondensedDofTransform uses to cope
                ' with a singular Kcc.
                If released.Length < group.Length Then
                    For Each partition As Integer() In groupList
                        If partition.All(Isreleased) Then
                            part.RigidModes.AddRange(GroupRigidModes(partition, length))
                        End If
                    Next
                End If
                release.Add(part)
            End If
        Next
        Return release
    End Function

    ''' <summary>
    ''' Rigid-body modes of one fully released set as 13-slot vectors indexed by DOF: equal motion
    ''' of both nodes along the set's first DOF, and for the bending sets also a rigid rotation with
    ''' unit end rotations and a node-2 translation of ±length. Example: for {2,6,8,12} the rotation
    ''' mode has θz = 1 at both ends and v2 = L.
    ''' </summary>
    Private Shared Function GroupRigidModes(group As Integer(), length As Double) As Double()()
        Dim translation As Double() = New Double(12) {}
        translation(group(0)) = 1.0#
        translation(group(0) + 6) = 1.0#

        Select Case group(0)
            Case 1, 4
                Return {translation}
            Case 2, 3
                Dim rotation As Double() = New Double(12) {}
                ' For the w-θy set the node-2 translation is -L, since a positive θy moves the far
                ' end toward -w.
                rotation(If(group(0) = 2, 6, 5)) = 1.0#
                rotation(If(group(0) = 2, 12, 11)) = 1.0#
                rotation(If(group(0) = 2, 8, 9)) = If(group(0) = 2, length, -length)
                Return {translation, rotation}
            Case Else
                Throw New Exception("E580214")
        End Select
    End Function

    ''' <summary>
    ''' Two DOF sets are coupled when any stiffness entry between them is exactly nonzero; no
    ''' tolerance is applied, which is why ShearCenterOffset sets tiny offsets to exact zero.
    ''' </summary>
    Private Shared Function GroupsCoupled(unreleasedStiffness As LittleMatrix, dofs1 As Integer(), dofs2 As Integer()) As Boolean
        For Each dof1 In dofs1
            For Each dof2 In dofs2
                If unreleasedStiffness(dof1, dof2) <> 0.0 Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the rows -Kcc⁻¹·Kcr that express the condensed DOFs through the retained DOFs, taken
    ''' from the unreleased stiffness. When rigid modes are given, Kcc is first bordered with them
    ''' and the top-left block of the bordered inverse replaces Kcc⁻¹. A singular matrix is reported
    ''' as a SolverException.
    ''' </summary>
    Private Shared Function CondensedDofTransform(retainedDofs As Integer(), condensedDofs As Integer(), rigidModes As List(Of Double()), length As Double, unreleasedStiffness As LittleMatrix) As LittleMatrix
        Dim unreleasedStiffnessCC As LittleMatrix = unreleasedStiffness
        Dim kcc = New LittleMatrix(condensedDofs.Length, condensedDofs.Length)
        For row = 1 To condensedDofs.Length
            For column = 1 To condensedDofs.Length
                kcc(row, column) = unreleasedStiffnessCC(condensedDofs(row - 1), condensedDofs(column - 1))
            Next
        Next
        Dim kcr = New LittleMatrix(condensedDofs.Length, retainedDofs.Length)
        For row = 1 To condensedDofs.Length
            For column = 1 To retainedDofs.Length
                kcr(row, column) = unreleasedStiffnessCC(condensedDofs(row - 1), retainedDofs(column - 1))
            Next
        Next

        If rigidModes.Count = 0 Then
            ' The main algorithm
            Dim inv = kcc.Inverse(True, False)
            If inv Is Nothing Then Throw New SolverException("Beam DOF release caused singular matrix.")
            Return inv.Times(kcr).Times(-1)
        End If

        ' Special handling for cases of pinned-pinned and pinned-free
        Dim maxDiagTerm As Double = 0.0
        ' The largest diagonal magnitude of Kcc sets the scale of the border terms, so they are
        ' comparable with the stiffness entries.
        For i = 1 To condensedDofs.Length
            maxDiagTerm = Math.Max(maxDiagTerm, Math.Abs(kcc(i, i)))
        Next
        Dim lambdaDim As Integer = condensedDofs.Length + rigidModes.Count
        Dim kccP = New LittleMatrix(lambdaDim, lambdaDim)
        For row = 1 To condensedDofs.Length
            For column = 1 To condensedDofs.Length
                kccP(row, column) = kcc(row, column)
            Next
        Next
        For partition As Integer = 1 To rigidModes.Count
            Dim rigidModeScaled = New Double(condensedDofs.Length) {}
            Dim rigidModeScaledMax As Double = 0
            For i = 1 To condensedDofs.Length
                Dim condensedIndex As Integer = condensedDofs(i - 1)
                Dim isRotation As Boolean = ((condensedIndex - 1) Mod 6) >= 3
                ' Rotational components are multiplied by length², since rotational entries of Kcc
                ' carry two more powers of length than translational ones (4EI/L against 12EI/L³).
                rigidModeScaled(i) = rigidModes(partition - 1)(condensedIndex) * (If(isRotation, length ^ 2, 1.0))
                rigidModeScaledMax = Math.Max(rigidModeScaledMax, Math.Abs(rigidModeScaled(i)))
            Next
            ' Each mode is then scaled so that its largest entry equals the largest diagonal term.
            Dim scale As Double = maxDiagTerm / rigidModeScaledMax
            Dim newDof As Integer = condensedDofs.Length + partition
            For i = 1 To condensedDofs.Length
                kccP(i, newDof) = rigidModeScaled(i) * scale
                kccP(newDof, i) = rigidModeScaled(i) * scale
            Next
        Next

        ' The bordered matrix has one extra row and column per rigid mode; only its top-left
        ' condensed block is kept.
        Dim beamReleaseP = kccP.Inverse(True, False)
        If beamReleaseP Is Nothing Then Throw New SolverException("Beam DOF release caused singular matrix.")
        Dim beamRelease = New LittleMatrix(condensedDofs.Length, condensedDofs.Length)
        For row As Integer = 1 To condensedDofs.Length
            For column = 1 To condensedDofs.Length
                beamRelease(row, column) = beamReleaseP(row, column)
            Next
        Next
        Return beamRelease.Times(kcr).Times(-1)
    End Function
    ''' <summary>Transform a local matrix (e.g. stiffness, mass) to global.</summary>
    Public Shared Sub TransformBeam2D(matrix As LittleMatrix, thisElement As ElementWrapper)
        ' Rotates a 6x6 local 2D beam matrix with DOFs (u, v, θ) per node to global axes as TᵀKT,
        ' in place; the third row of the 2D axis matrix is (0, 0, 1), so rotations pass through
        ' unchanged.
        Dim transform As LittleMatrix = OrientationTransformMatrixLineNoOffset(thisElement, False, Nothing)
        Dim sixByOneTransform = New LittleMatrix(6, 6)
        Dim transformTKOrig As LittleMatrix
        For i As Integer = 1 To 3
            For j As Integer = 1 To 3
                sixByOneTransform(i, j) = transform(i, j)
                sixByOneTransform(i + 3, j + 3) = transform(i, j)
            Next
        Next

        transformTKOrig = New LittleMatrix(6, 6)
        transformTKOrig.MatrixMatrixMultiply(sixByOneTransform, matrix, 1, True, False)
        matrix.Clear()
        matrix.MatrixMatrixMultiply(transformTKOrig, sixByOneTransform, 1, False, False)

    End Sub
    ''' <summary>
    ''' 3D counterpart: GᵀKG with the pose-based 12x12 transform, in place.
    ''' </summary>
    Public Shared Sub TransformBeam3D(matrix As LittleMatrix, ThisElement As ElementWrapper, pose As ElementPose)
        Dim sixByOneTransform As LittleMatrix = ExtendBeamTransform(OrientationTransformMatrixLine(ThisElement, True, pose))
        Dim transformTKOrig As New LittleMatrix(12, 12)
        transformTKOrig.MatrixMatrixMultiply(sixByOneTransform, matrix, 1, True, False)
        matrix.Clear()
        matrix.MatrixMatrixMultiply(transformTKOrig, sixByOneTransform, 1, False, False)
    End Sub
    ''' <summary>
    ''' Global 3D beam stiffness: the local stiffness with releases, rotated to global axes, then
    ''' Cᵀ·K·C with the offset coupling C, so the matrix acts on the nodes while the beam axis lies
    ''' at the pose offsets.
    ''' </summary>
    Private Shared Function StiffnessBeam3D(ThisElement As ElementWrapper, pose As ElementPose) As ElementMatrix
        Dim stiffnessLocal As LittleMatrix
        stiffnessLocal = StiffnessBeam3DLocal(ThisElement, ThisElement.MaterialNeverNone(), pose)
        TransformBeam3D(stiffnessLocal, ThisElement, pose)

        ' Shrink the beam to put the nodes at the center of the cross-section
        Dim beamOffset As LittleMatrix = BeamOffsetCouplingMatrix(pose)
        Dim shrinkStiffness1 = New LittleMatrix(12, 12)
        shrinkStiffness1.MatrixMatrixMultiply(stiffnessLocal, beamOffset, 1, False, False)
        Dim shrinkStiffness2 = New LittleMatrix(12, 12)
        shrinkStiffness2.MatrixMatrixMultiply(beamOffset, shrinkStiffness1, 1, True, False)
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, shrinkStiffness2, Nothing)
    End Function
    ''' <summary>
    ''' Get the coupling matrix to simulate the effect of beam offsets.
    ''' </summary>
    Public Shared Function BeamOffsetCouplingMatrix(pose As ElementPose) As LittleMatrix
        ' For each node the coupling is the identity plus the skew part that gives the
        ' displacement of the offset point, u + θ × e with e = pose(node). Example: e = (0, 0, 1)
        ' and θy = 0.1 move the offset point by 0.1 in X.
        Dim couplingMatrix As New LittleMatrix(12, 12)
        For node = 1 To 2
            For i As Integer = 1 To 6
                couplingMatrix((node - 1) * 6 + i, (node - 1) * 6 + i) = 1.0
            Next
            couplingMatrix((node - 1) * 6 + 1, (node - 1) * 6 + 5) = pose(node).Z
            couplingMatrix((node - 1) * 6 + 1, (node - 1) * 6 + 6) = -pose(node).Y
            couplingMatrix((node - 1) * 6 + 2, (node - 1) * 6 + 6) = pose(node).X
            couplingMatrix((node - 1) * 6 + 2, (node - 1) * 6 + 4) = -pose(node).Z
            couplingMatrix((node - 1) * 6 + 3, (node - 1) * 6 + 4) = pose(node).Y
            couplingMatrix((node - 1) * 6 + 3, (node - 1) * 6 + 5) = -pose(node).X
        Next
        Return couplingMatrix
    End Function
    ''' <summary>
    ''' Applies the offset coupling to nodal displacements and rotations (1-based, two nodes) and
    ''' returns the translations at the two offset points, at indexes 1 and 2.
    ''' </summary>
    Public Shared Function BeamOffsetCouplingApply(displacements As VectorDouble(), rotations As VectorDouble(), pose As ElementPose) As VectorDouble()
        Dim displacementRotations(12) As Double
        For node = 1 To 2
            For j = 1 To 3
                displacementRotations((node - 1) * 6 + j) = displacements(node).Component(CType(j, AxisType), 0)
                displacementRotations((node - 1) * 6 + j + 3) = rotations(node).Component(CType(j, AxisType), 0)
            Next
        Next
        displacementRotations = BeamOffsetCouplingMatrix(pose).TimesVector(displacementRotations)
        Dim displacementBeamAxis(2) As VectorDouble
        For node = 1 To 2
            displacementBeamAxis(node) = New VectorDouble()
            For j = 1 To 3
                displacementBeamAxis(node).Component(CType(j, AxisType), 0) = displacementRotations((node - 1) * 6 + j)
            Next
        Next
        Return displacementBeamAxis
    End Function

    ''' <summary>
    ''' Local 12x12 beam stiffness with the end releases already condensed; the release transform is
    ''' built from this same unreleased matrix before ApplyBeamRelease overwrites it.
    ''' </summary>
    Public Shared Function StiffnessBeam3DLocal(thisElement As ElementWrapper, material As MaterialProperties, pose As ElementPose) As LittleMatrix
        Dim stiffnessLocal As LittleMatrix = StiffnessBeam3DInner(thisElement, material, pose)
        ApplyBeamRelease(stiffnessLocal, BeamReleaseTransform(stiffnessLocal, pose, thisElement.Length(pose)))
        Return stiffnessLocal
    End Function

    ''' <summary>
    ''' Euler-Bernoulli 12x12 local stiffness with DOFs (u, v, w, θx, θy, θz) per node: IWW couples
    ''' v with θz, IVV couples w with θy, torsion uses GJ/L with G = E/(2(1+ν)), and axial stiffness
    ''' is EA/L. Only the lower triangle is written and then mirrored, and the shear-center offset
    ''' is applied last.
    ''' </summary>
    Private Shared Function StiffnessBeam3DInner(thisElement As ElementWrapper, material As MaterialProperties, pose As ElementPose) As LittleMatrix
        Dim stiffnessLocal = New LittleMatrix(12, 12)
        Dim length As Double = thisElement.Length(pose)
        Dim E As Double = material.CalcProp(MaterialProp.ElasticModulus, False)
        Dim section As New BeamSection(material)
        Dim Iww, Ivv, Ivw, aa, bb, torsionC As Double
        Iww = section.IWW()
        ' Example: E·Iww = 8 and L = 2 give 12·8/8 = 12 for v-v and 6·8/4 = 12 for θz-v at node 1.
        stiffnessLocal(2, 2) = 12.0# * E * Iww / Math.Pow(length, 3)
        stiffnessLocal(6, 2) = 6.0# * E * Iww / Math.Pow(length, 2)
        stiffnessLocal(6, 6) = 4.0# * E * Iww / length
        stiffnessLocal(8, 2) = -12.0# * E * Iww / Math.Pow(length, 3)
        stiffnessLocal(8, 6) = -6.0# * E * Iww / Math.Pow(length, 2)
        stiffnessLocal(8, 8) = 12.0# * E * Iww / Math.Pow(length, 3)
        stiffnessLocal(12, 2) = 6.0# * E * Iww / Math.Pow(length, 2)
        stiffnessLocal(12, 6) = 2.0# * E * Iww / length
        stiffnessLocal(12, 8) = -6.0# * E * Iww / Math.Pow(length, 2)
        stiffnessLocal(12, 12) = 4.0# * E * Iww / length
        Ivv = section.IVV()
        stiffnessLocal(3, 3) = 12.0# * E * Ivv / Math.Pow(length, 3)
        stiffnessLocal(5, 3) = -6.0# * E * Ivv / Math.Pow(length, 2)
        stiffnessLocal(5, 5) = 4.0# * E * Ivv / length
        stiffnessLocal(9, 3) = -12.0# * E * Ivv / Math.Pow(length, 3)
        stiffnessLocal(9, 5) = 6.0# * E * Ivv / Math.Pow(length, 2)
        stiffnessLocal(9, 9) = 12.0# * E * Ivv / Math.Pow(length, 3)
        stiffnessLocal(11, 3) = -6.0# * E * Ivv / Math.Pow(length, 2)
        stiffnessLocal(11, 5) = 2.0# * E * Ivv / length
        stiffnessLocal(11, 9) = 6.0# * E * Ivv / Math.Pow(length, 2)
        stiffnessLocal(11, 11) = 4.0# * E * Ivv / length
        ' Only axis-aligned L sections add product-of-inertia terms that couple the two bending
        ' planes; GroupsCoupled sees these terms and merges the two bending sets.
        If material.GeometricType = MaterialTypeType.LSectionAxisAligned Then
            Ivw = section.IVW()
            stiffnessLocal(3, 2) = 12.0# * E * Ivw / Math.Pow(length, 3)
            stiffnessLocal(5, 2) = -6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(9, 2) = -12.0# * E * Ivw / Math.Pow(length, 3)
            stiffnessLocal(11, 2) = -6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(6, 3) = 6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(6, 5) = -4.0# * E * Ivw / length
            stiffnessLocal(9, 6) = -6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(11, 6) = -2.0# * E * Ivw / length
            stiffnessLocal(8, 3) = -12.0# * E * Ivw / Math.Pow(length, 3)
            stiffnessLocal(8, 5) = 6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(9, 8) = 12.0# * E * Ivw / Math.Pow(length, 3)
            stiffnessLocal(11, 8) = 6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(12, 3) = 6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(12, 5) = -2.0# * E * Ivw / length
            stiffnessLocal(12, 9) = -6.0# * E * Ivw / Math.Pow(length, 2)
            stiffnessLocal(12, 11) = -4.0# * E * Ivw / length
        End If
        torsionC = E / (2.0# * (1 + material.Prop(MaterialProp.PoissonRatio))) * section.TorsionConstant() / length
        stiffnessLocal(4, 4) = torsionC
        stiffnessLocal(10, 4) = -torsionC
        stiffnessLocal(10, 10) = torsionC
        ' Example: E = 200, area 10 and L = 4 give EA/L = 500 on (1,1) and (7,7), and -500 between
        ' them.
        Dim axialStiffness As Double = E * section.Area / length
        stiffnessLocal(1, 1) = axialStiffness
        stiffnessLocal(7, 1) = -axialStiffness
        stiffnessLocal(7, 7) = axialStiffness

        For i As Integer = 2 To 12
            For j As Integer = 1 To i - 1
                stiffnessLocal(j, i) = stiffnessLocal(i, j)
            Next
        Next
        ShearCenterOffset(section, aa, bb)
        ApplyShearCenterOffset(stiffnessLocal, aa, bb)
        Return stiffnessLocal
    End Function
    ''' <summary>
    ''' Adjust a 12x12 beam stiffness matrix for the location of the shear center
    ''' </summary>
    Public Shared Sub ApplyShearCenterOffset(stiffness As LittleMatrix, ev As Double, ew As Double)
        ' Rewrites a local stiffness as CᵀKC, where C adds to v and w the motion of the shear
        ' center under torsion, v - ew·θx and w + ev·θx at each node. Zero offsets leave the
        ' matrix untouched.
        If ev = 0 And ew = 0 Then Return
        Dim couplingMatrix As New LittleMatrix(12, 12)
        For i As Integer = 1 To 12
            couplingMatrix(i, i) = 1.0
        Next
        For node = 1 To 2
            Dim i1 As Integer = (node - 1) * 6
            couplingMatrix(i1 + 2, i1 + 4) = -ew
            couplingMatrix(i1 + 3, i1 + 4) = ev
        Next
        Dim p As LittleMatrix = couplingMatrix.Transpose.Times(stiffness.Times(couplingMatrix))
        For i As Integer = 1 To 12
            For j As Integer = 1 To 12
                stiffness(i, j) = p(i, j)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Reads the shear-center offset from the section and sets each component to exact zero when it
    ''' is within 1e-9 times the section's maximum radius.
    ''' </summary>
    Public Shared Sub ShearCenterOffset(section As BeamSection, ByRef ev As Double, ByRef ew As Double)
        section.ShearCenter(ev, ew)
        If ev = 0 And ew = 0 Then Return
        ' If the offset is very small, replace it with an exact zero to avoid trouble in ApplyBeamRelease.
        Dim threshold As Double = 10 ^ -9 * section.MaximumRadius
        If Math.Abs(ev) <= threshold Then ev = 0
        If Math.Abs(ew) <= threshold Then ew = 0
    End Sub
    ''' <summary>
    ''' Global 2D beam stiffness: the local 6x6 matrix rotated in place by TransformBeam2D.
    ''' </summary>
    Public Shared Function StiffnessBeam2D(ThisElement As ElementWrapper, material As MaterialProperties) As ElementMatrix
        Dim sixMatrix As LittleMatrix
        sixMatrix = StiffnessBeam2DLocal(ThisElement, material)
        TransformBeam2D(sixMatrix, ThisElement)
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, sixMatrix, Nothing)
    End Function

    ''' <summary>
    ''' Local 6x6 Euler-Bernoulli stiffness of a 2D beam with DOFs (u, v, θ) per node. The bending
    ''' inertia is the U radius-of-gyration property for C sections and the V property for the other
    ''' listed section types, and it stays zero for any other geometric type.
    ''' </summary>
    Public Shared Function StiffnessBeam2DLocal(thisElement As ElementWrapper, material As MaterialProperties) As LittleMatrix
        Dim L As Double, Iyy As Double, E As Double, A As Double, EA_L As Double, EIyy_L3 As Double, EIyy_2L2 As Double, EIyy_4L As Double
        Dim stiffnessLocal As LittleMatrix

        Select Case material.GeometricType
            Case MaterialTypeType.CSection
                Iyy = material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationU, False)
            Case MaterialTypeType.ISection, MaterialTypeType.TSection, MaterialTypeType.RectangularBar, MaterialTypeType.RectangularTube, MaterialTypeType.CircularBar, MaterialTypeType.CircularTube, MaterialTypeType.UniformGeneralSection
                Iyy = material.CalcProp(MaterialProp.CrossSectionalRadiusGyrationV, False)
        End Select
        A = material.CalcProp(MaterialProp.CrossSectionalArea, False)
        E = material.CalcProp(MaterialProp.ElasticModulus, False)
        L = thisElement.LengthNonOffset()

        EA_L = E * A / L
        EIyy_L3 = 12.0# * E * Iyy / Math.Pow(L, 3)
        EIyy_2L2 = 6.0# * E * Iyy / Math.Pow(L, 2)
        ' EIyy_4L holds 2EI/L, so the diagonal rotation terms use twice it (4EI/L) and the
        ' rotation coupling uses it once. Example: EI = 6 and L = 3 give 8 on (3,3) and 4 on
        ' (3,6).
        EIyy_4L = 2.0# * E * Iyy / L

        stiffnessLocal = New LittleMatrix(6, 6)

        stiffnessLocal(1, 1) = EA_L               'Stiffness Matrix
        stiffnessLocal(1, 4) = -EA_L
        stiffnessLocal(2, 2) = EIyy_L3
        stiffnessLocal(2, 3) = EIyy_2L2
        stiffnessLocal(2, 5) = -EIyy_L3
        stiffnessLocal(2, 6) = EIyy_2L2
        stiffnessLocal(3, 3) = 2 * EIyy_4L
        stiffnessLocal(3, 5) = -EIyy_2L2
        stiffnessLocal(3, 6) = EIyy_4L
        stiffnessLocal(4, 4) = EA_L
        stiffnessLocal(5, 5) = EIyy_L3
        stiffnessLocal(5, 6) = -EIyy_2L2
        stiffnessLocal(6, 6) = 2 * EIyy_4L

        'Fill lower triangular part of symmetric matrix
        For i As Integer = 1 To 6
            For j As Integer = i To 6
                stiffnessLocal(j, i) = stiffnessLocal(i, j)
            Next
        Next
        Return stiffnessLocal
    End Function

    ''' <summary>
    ''' 3D axial damper: damping c between the axial DOFs of the two nodes in local axes, three
    ''' translational DOFs per node, rotated to global axes as TᵀCT using a new default ElementPose
    ''' for the orientation.
    ''' </summary>
    Private Shared Function Damping3dSpringDamper(ThisElement As ElementWrapper, material As MaterialProperties) As ElementMatrix
        Dim dampingLocal As New LittleMatrix(6, 6)
        Dim dampingGlobal As LittleMatrix
        Dim transformG As LittleMatrix
        Dim transformGT As New LittleMatrix(6, 6)
        Dim damper As Double
        transformG = OrientationTransformMatrixLineNoOffset(ThisElement, True, New ElementPose())
        For i As Integer = 1 To 3
            For j As Integer = 1 To 3
                transformGT(i, j) = transformG(i, j)
                transformGT(i + 3, j + 3) = transformG(i, j)
            Next
        Next
        damper = material.Prop(MaterialProp.DampingCoefficient)
        dampingLocal(1, 1) = damper
        dampingLocal(1, 4) = -damper
        dampingLocal(4, 1) = -damper
        dampingLocal(4, 4) = damper
        dampingGlobal = New LittleMatrix(6, 6)
        dampingGlobal.MatrixMatrixMultiply(transformGT, dampingLocal, 1, True, False)
        dampingLocal.Clear()
        dampingLocal.MatrixMatrixMultiply(dampingGlobal, transformGT, 1, False, False)
        Return New ElementMatrix(ThisElement.Dofs, ThisElement.Links, dampingLocal, Nothing)
    End Function

    ''' <summary>
    ''' Find normals to model surfaces based on adjacent model faces only.
    ''' </summary>
    Public Shared Function FindNormals(model As ModelData, faceSelection As INamedSelection, poses As List(Of ElementPose), Optional displacements As IGlobalVector = Nothing) As Dictionary(Of Integer, VectorDouble)
        ' For each model node, sums the normals of every selected face that touches it, each
        ' evaluated at that node's position on the face using deformed coordinates with offsets
        ' added. The sums are neither averaged nor normalized.
        Dim result As New Dictionary(Of Integer, VectorDouble)
        For Each face As AFace In model.NamedSelections.FacesInSelection(faceSelection)
            Dim elem As ElementWrapper = model.Element(face.ElemID)
            Dim faceWrapper As FaceWrapper = elem.Face(face.FaceID)
            ' Side faces of line elements are skipped; point end faces of lines still contribute.
            If elem.IsLine AndAlso (faceWrapper.Shape = FaceShapeType.Line2 Or faceWrapper.Shape = FaceShapeType.Line3) Then Continue For
            Dim deformedCoordinates As VectorDouble() = elem.DeformedCoordinates(displacements)
            elem.AddOffset(deformedCoordinates, poses(face.ElemID))
            For i As Integer = 1 To elem.NumFaceNodes(face.FaceID)
                Dim n As Integer = elem.FaceAnyNode(i, face.FaceID)
                Dim m As Integer = elem.Link(n)
                Dim normal As VectorDouble = faceWrapper.NormalAtPoint(faceWrapper.Node_R(i), faceWrapper.Node_S(i), deformedCoordinates)
                Dim prevNormal As VectorDouble
                ' A node seen for the first time starts from the default value that TryGetValue
                ' leaves in prevNormal when the key is missing.
                result.TryGetValue(m, prevNormal)
                result(m) = prevNormal.Plus(normal)
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' For each given model node ID, average the normals of adjacent shell elements to find a single, smooth average normal.
    ''' </summary>
    Public Shared Function AverageShellNormals(nodeIds As IEnumerable(Of Integer), model As ModelData, poses As List(Of ElementPose)) As Dictionary(Of Integer, VectorDouble)
        ' For each requested node, sums the pose shell normal at that node from every connected
        ' flat element; the sum is not normalized.
        Dim result As New Dictionary(Of Integer, VectorDouble)
        For Each nodeId In nodeIds
            Dim normalSum As New VectorDouble()
            For Each elemId In model.Mesh.ElementsConnectedToNode(nodeId)
                Dim element As ElementWrapper = model.Element(elemId)
                If Not element.IsFlat Then Continue For
                For eTypeIndex = 1 To element.Etype
                    ' The inner loop finds the node's local index within the element, which
                    ' ShellNormal needs.
                    If element(eTypeIndex) <> nodeId Then Continue For
                    Dim normal As VectorDouble = poses(elemId).ShellNormal(eTypeIndex)
                    If normal.Dot(normalSum) < 0 Then normal = normal.Times(-1) ' Flip as needed to stay consistently in one normal direction
                    normalSum = normalSum.Plus(normal)
                Next eTypeIndex
            Next elemId
            ' Nodes with no flat neighbours, or whose normals cancel exactly, are left out of the
            ' result rather than given a zero vector.
            If Not normalSum.Equals(New VectorDouble()) Then result(nodeId) = normalSum
        Next
        Return result
    End Function

    ''' <summary>
    ''' Replaces each vector from index 1 onward by transform·v; index 0 is left as it is, matching
    ''' the 1-based node arrays.
    ''' </summary>
    Public Shared Sub TransformVectorsInPlace(vectors As VectorDouble(), transformMatrix As LittleMatrix)
        For i As Integer = 1 To vectors.Length - 1
            vectors(i) = transformMatrix.Times(vectors(i))
        Next
    End Sub

    ''' <summary>
    ''' 2D Jacobian with rows (∂/∂r, ∂/∂s) and columns (x, y), plus its determinant and inverse. A
    ''' determinant at or below the element's size measure divided by 1e6, or NaN, is reported
    ''' through SolverJacobianError; negative determinants fall in that range too. Example: a unit
    ''' square with node 1 at the origin has size 4 and threshold 4e-6.
    ''' </summary>
    Public Shared Sub Jacobian2D(NR() As Double, NS() As Double, ByRef jacobianDet As Double, nodeCoordinates() As VectorDouble, eType As Integer, ByRef inverseJacobian As LittleMatrix, elemId As Integer, Optional ByRef jacobianMatrix As LittleMatrix = Nothing)
        jacobianMatrix = New LittleMatrix(2, 2)
        For i As Integer = 1 To eType
            jacobianMatrix(1, 1) += NR(i) * nodeCoordinates(i).X
            jacobianMatrix(1, 2) += NR(i) * nodeCoordinates(i).Y
            jacobianMatrix(2, 1) += NS(i) * nodeCoordinates(i).X
            jacobianMatrix(2, 2) += NS(i) * nodeCoordinates(i).Y
        Next i
        jacobianDet = jacobianMatrix.Determinant()
        inverseJacobian = jacobianMatrix.Inverse(False, False)
        If jacobianDet <= ElementMatrices.RepresentativeSizeOfElement(nodeCoordinates, 2, eType) / 10 ^ 6 Or Double.IsNaN(jacobianDet) Then
            CommonUtilities.SolverJacobianError(elemId)
        End If
    End Sub
    ''' <summary>
    ''' Store the strain-displacement relation divided into submatrices.
    ''' </summary>
    Public Shared Function StrainDisplacementMatrixMembrane(thisElement As ElementWrapper, inverseJacobian As LittleMatrix, NR() As Double, NS() As Double, isAxi As Boolean, shapeFunctions() As Double, ByRef radius As Double) As Double(,)
        ' Membrane strain-displacement rows εx, εy, γxy and, for axisymmetry, the hoop strain,
        ' with columns (u, v) per node in an array sized for up to nine nodes. radius is an output
        ' and is set only when isAxi.
        Dim locX As Integer, locY As Integer
        Dim b1 As Double, b2 As Double, b3 As Double, b4 As Double
        Dim localMatrix(4, 18) As Double
        For i As Integer = 1 To thisElement.Etype()
            locX = 2 * i - 1
            locY = 2 * i - 0

            b1 = inverseJacobian(1, 1) * NR(i)
            b2 = inverseJacobian(1, 2) * NS(i)
            b3 = inverseJacobian(2, 1) * NR(i)
            b4 = inverseJacobian(2, 2) * NS(i)

            ' b1 + b2 is ∂N_i/∂x and b3 + b4 is ∂N_i/∂y; the shear row takes ∂N_i/∂y on u and
            ' ∂N_i/∂x on v.
            localMatrix(1, locX) = b1 + b2
            localMatrix(2, locY) = b3 + b4
            localMatrix(3, locX) = localMatrix(2, locY)
            localMatrix(3, locY) = localMatrix(1, locX)
        Next i
        'For axisymmetric case, get the radius then add B(4,..) to the matrix
        If isAxi Then
            ' The hoop strain u/r puts N_i/r in each node's u column, with r the X coordinate
            ' interpolated at the point.
            radius = 0.0
            For i As Integer = 1 To thisElement.Etype()
                radius = radius + (shapeFunctions(i) * thisElement.GetCoordinatesNonDeformed(i, Nothing).X)
            Next i
            For i As Integer = 1 To thisElement.Etype()
                locX = 2 * i - 1
                localMatrix(4, locX) = shapeFunctions(i) / radius
            Next i
        End If

        Return localMatrix
    End Function
    ''' <summary>
    ''' Chooses quadrature for a face of the given equivalent shape: the superIntegration rules for
    ''' triangles and quadrilaterals, otherwise one rule each for TRI3, TRI6, QUAD4 and QUAD8. Any
    ''' other shape throws.
    ''' </summary>
    Private Shared Function PointsForSurfaceIntegral(superIntegration As Boolean, equivalentShape As ShapeType) As IIntegrationPoints
        If superIntegration Then
            Select Case equivalentShape
                Case ShapeType.TRI3, ShapeType.TRI6
                    Return IntegrationPointsTri88.GetInstance()
                Case ShapeType.QUAD4, ShapeType.QUAD8
                    Return IntegrationPointsQuad256.GetInstance()
                Case Else
                    Throw New SolverException("E263452")
            End Select
        Else
            Select Case equivalentShape
                Case ShapeType.TRI3
                    Return IntegrationPointsTri4.GetInstance()
                Case ShapeType.TRI6
                    Return IntegrationPointsTri7.GetInstance()
                Case ShapeType.QUAD4
                    Return IntegrationPointsQuad4.GetInstance()
                Case ShapeType.QUAD8
                    Return IntegrationPointsQuad9.GetInstance()
            End Select
        End If
        Throw New SolverException("E263452")
    End Function
    ''' <summary>
    ''' Passes a six-per-node load vector to applyLoad as forces X, Y, Z then moments X, Y, Z at
    ''' each linked model node, using indexes (i-1)·6+1 to (i-1)·6+6.
    ''' </summary>
    Public Shared Sub ApplyLoadVector6Dof(thisElement As ElementWrapper, applyLoad As DelegateApplyLoad, loadVector6Dof As Double())
        For i As Integer = 1 To thisElement.Etype
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.ForceX, loadVector6Dof((i - 1) * 6 + 1))
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.ForceY, loadVector6Dof((i - 1) * 6 + 2))
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.ForceZ, loadVector6Dof((i - 1) * 6 + 3))
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.MomX, loadVector6Dof((i - 1) * 6 + 4))
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.MomY, loadVector6Dof((i - 1) * 6 + 5))
            applyLoad(thisElement.Link(i), PointLoad.PointLoadType.MomZ, loadVector6Dof((i - 1) * 6 + 6))
        Next
    End Sub

    ''' <summary>
    ''' Chooses what FaceIntegral and its routines integrate, and the shape of the result: 1x1 for
    ''' ScalarToSingleScalar and ScalarPerNodeToSingleScalar, 3x1 for VectorToVector, one row per
    ''' face node for ScalarToScalarPerNode, a square face-node matrix for ScalarToMatrix, six rows
    ''' per element node for TractionLoadVector, three for NormalPressure and 3x3 for
    ''' MatrixToMatrix. EdgeIntegral has no NormalPressure or MatrixToMatrix case.
    ''' </summary>
    Public Enum IntegralMode
        NormalPressure
        ScalarToScalarPerNode
        ScalarPerNodeToSingleScalar
        ScalarToMatrix
        VectorToVector
        TractionLoadVector
        MatrixToMatrix
        ScalarToSingleScalar
        ' Older names for the modes above, still used by callers. Each integrates the scalar times
        ' N_i, one row per face node, except RhatSquared, which integrates a matrix.
        Mass = ScalarToScalarPerNode
        ConsistentMass = ScalarToScalarPerNode
        Fs_X_Fs = ScalarToScalarPerNode
        IntegrateResults = ScalarToScalarPerNode
        NoPartialDer = ScalarToScalarPerNode
        LoadScalingTerms = ScalarToScalarPerNode
        RhatSquared = MatrixToMatrix
    End Enum
End Class
