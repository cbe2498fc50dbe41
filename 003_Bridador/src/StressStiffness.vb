''' <summary>
''' Builds stress-stiffness element matrices from a solved state. The displacements, rotations, beam
''' forces, temperature differences and pretension displacements all come from the collections
''' supplied once to the constructor. StressStiffnessMatrix picks a builder by element kind. Solids
''' integrate a per-node-pair kernel and spread it over three translational dofs per node. Beams
''' assemble a 12 by 12 local matrix from axial force, end moments and torque, then release and
''' transform it. Trusses and springs use tension over length and rotate the result to global axes.
''' </summary>
Class StressStiffness
    Private ThermalStrainTemperatures As LoadableThermalStrain
    Private FieldVariables As SolutionVariableCollection
    Private Poses As List(Of ElementPose)
    Private PretensionDisplacements As Dictionary(Of Integer, Double)

    Sub New(ByVal thermalStrainTemperatures As LoadableThermalStrain, ByVal fieldVariables As SolutionVariableCollection, ByVal Poses As List(Of ElementPose), ByVal pretensionDisplacements As Dictionary(Of Integer, Double))
        Me.ThermalStrainTemperatures = thermalStrainTemperatures
        Me.FieldVariables = fieldVariables
        Me.Poses = Poses
        Me.PretensionDisplacements = pretensionDisplacements
    End Sub

    Function StressStiffnessMatrix(ByVal thisElement As ElementWrapper, ByVal incompatibleModeHex8 As Boolean) As ElementMatrix
        ' Poses is indexed by element id, so it must cover every element passed in.
        Dim ThisPose As ElementPose = Poses(thisElement.ElemId)
        ' Holds one temperature difference per node, indexed 1 to Etype, with room for up to 20
        ' nodes. The entries stay zero when there is no thermal strain.
        Dim dt(20) As Double
        If ThermalStrainTemperatures IsNot Nothing Then
            For i = 1 To thisElement.Etype
                dt(i) = ThermalStrainTemperatures.TemperatureDifference(thisElement.Nodes(i))
            Next
        End If

        ' Checks run in this order and the first match wins. Six-dof springs get an empty matrix,
        ' and any other kind throws.
        If thisElement.IsVolume Then
            Return StressStiffnessSolid(thisElement, FieldVariables, dt, ThisPose, incompatibleModeHex8)
        ElseIf thisElement.IsShell Then
            ' The curved shell object is disposed after it returns its matrix.
            Using curvedShell = Bridador.CurvedShell.Create(thisElement, ThisPose, Nothing)
                Dim disp = FieldVariables.NodeDisplacements(thisElement, 3)
                Dim rots = FieldVariables.NodeRotations(thisElement, 3)
                Return curvedShell.StressStiffnessMatrix(disp, rots, dt)
            End Using
        ElseIf thisElement.IsBeam Then
            Return StressStiffnessBeam3d(thisElement, FieldVariables, dt, ThisPose)
        ElseIf thisElement.IsTrussNotTensionOnly Or thisElement.IsSpring Then
            Return StressStiffnessTruss3D(thisElement, FieldVariables, dt, PretensionDisplacements)
        ElseIf thisElement.IsSixDofSpring Then
            Return New ElementMatrix(2, thisElement.Dofs, thisElement.Links, True)
        Else
            Throw New Exception("E352286")
        End If

    End Function

    Private Function StressStiffnessSolid(ByVal thisElement As ElementWrapper, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatureDiffs() As Double, ByVal pose As ElementPose, ByVal incompatibleModeHex8 As Boolean) As ElementMatrix
        ' Displacements are required for solids, and their absence throws.
        Dim disp = fieldVariables.NodeDisplacements(thisElement, 3)
        If disp Is Nothing Then Throw New Exception("E259834")

        Dim IncompatibleHex8 As IncompatibleHex8 = Nothing
        ' The incompatible-mode helper is created only for HEX8 elements when the flag is on.
        ' Otherwise Nothing is passed to the integrand.
        If thisElement.Shape = ShapeType.HEX8 And incompatibleModeHex8 Then
            IncompatibleHex8 = New IncompatibleHex8(thisElement, pose)
        End If

        ' kt holds one scalar per node pair. The same value is placed on the x, y and z diagonals
        ' of that node-pair block. For example, i = 2, j = 3 fills (4,7), (5,8) and (6,9). Only
        ' entries with j >= i are set.
        Dim kt = thisElement.IntegrateMatrix(New IntegrandMatrixStressStiffnessSolid(thisElement, disp, temperatureDiffs, Nothing, pose, IncompatibleHex8), False, thisElement.GetAllCoordinatesNonDeformed(Nothing), False)
        Dim Em As New ElementMatrix(thisElement.Etype, thisElement.Dofs, thisElement.Links, True)
        For i = 1 To thisElement.Etype
            For j = i To thisElement.Etype
                Em.ValueByIndex((i - 1) * 3 + 1, (j - 1) * 3 + 1) = kt(i, j)
                Em.ValueByIndex((i - 1) * 3 + 2, (j - 1) * 3 + 2) = kt(i, j)
                Em.ValueByIndex((i - 1) * 3 + 3, (j - 1) * 3 + 3) = kt(i, j)
            Next
        Next

        Return Em
    End Function

    Private Function StressStiffnessBeam3d(ByVal thisElement As ElementWrapper, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatureDiffs() As Double, ByVal pose As ElementPose) As ElementMatrix
        Dim LocalStiffnessMatrix As New LittleMatrix(12, 12)
        ' Beam length without end offsets. It divides most of the terms below.
        Dim xeb = thisElement.LengthNonOffset

        ' G / Es is the squared polar radius of gyration (Iyy + Izz) / A of the torsion term below.
        Dim Es As Double = thisElement.MaterialNeverNone.CalcProp(MaterialProp.Area, False)
        Dim G As Double = thisElement.MaterialNeverNone.CalcProp(MaterialProp.Iyy, False) + thisElement.MaterialNeverNone.CalcProp(MaterialProp.Izz, False)

        Dim sox As Double = 0
        Dim soy As Double = 0
        ' Fills sox and soy by reference. Both stay zero unless the section has a shear-centre
        ' offset.
        ElementMatrices.ShearCenterOffset(New BeamSection(thisElement.MaterialNeverNone), sox, soy)

        '***************************************************************************************************
        'Stress stiffness (Nonlinear) matrix for beams
        '
        'Purpose:  Stress stiffness matrix computed from values of force
        ' for 3D beams with or without axial load
        'Variables Used:
        '     x = direction of tangent of line from first to second node
        '***************************************************************************************************

        '******************************************************************************************************
        'First we need to obtain P, the axial force
        Dim mForce() = fieldVariables.BeamForcesInElementCoordinates3D(thisElement, temperatureDiffs, pose, False, Nothing)

        ' The force vector uses the same 1 to 12 ordering as the matrix, with six entries per node
        ' and node 2 starting at 7.
        Dim P = mForce(1)
        Dim My1 = mForce(5)
        Dim Mz1 = mForce(6)
        Dim My2 = mForce(11)
        Dim Mz2 = mForce(12)

        'Here we will account for the offset of the beam coordinate system
        Dim Mt = mForce(10) + soy * mForce(8) - sox * mForce(9)

        'v1,v1
        LocalStiffnessMatrix(2, 2) = 6 * P / (5 * xeb)
        'v1,v2
        LocalStiffnessMatrix(2, 8) = -LocalStiffnessMatrix(2, 2)
        ' With P = 1000 and L = 2, every v and w diagonal term is 6 * 1000 / 10 = 600, and each
        ' cross-node term is -600.
        LocalStiffnessMatrix(3, 3) = LocalStiffnessMatrix(2, 2)
        LocalStiffnessMatrix(3, 9) = -LocalStiffnessMatrix(2, 2)
        LocalStiffnessMatrix(8, 8) = LocalStiffnessMatrix(2, 2)
        LocalStiffnessMatrix(9, 9) = LocalStiffnessMatrix(2, 2)

        'Moment terms at the nodes
        LocalStiffnessMatrix(2, 4) = -My1 / xeb
        LocalStiffnessMatrix(2, 10) = My2 / xeb
        LocalStiffnessMatrix(3, 4) = -Mz1 / xeb
        LocalStiffnessMatrix(3, 10) = Mz2 / xeb
        LocalStiffnessMatrix(4, 8) = My1 / xeb
        LocalStiffnessMatrix(4, 9) = Mz1 / xeb
        LocalStiffnessMatrix(8, 10) = -My2 / xeb
        LocalStiffnessMatrix(9, 10) = -Mz2 / xeb

        '******************************************************************************************************

        LocalStiffnessMatrix(2, 6) = P / 10.0
        LocalStiffnessMatrix(2, 12) = LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(3, 5) = -LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(3, 11) = -LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(5, 9) = LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(6, 8) = -LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(8, 12) = -LocalStiffnessMatrix(2, 6)
        LocalStiffnessMatrix(9, 11) = LocalStiffnessMatrix(2, 6)

        'Torsional terms
        LocalStiffnessMatrix(4, 4) = (G / Es + sox ^ 2 + soy ^ 2) * P / xeb
        LocalStiffnessMatrix(4, 10) = -LocalStiffnessMatrix(4, 4)
        LocalStiffnessMatrix(10, 10) = LocalStiffnessMatrix(4, 4)

        'Shear center offset contributions
        Dim AxialPerLength = P / xeb
        LocalStiffnessMatrix(2, 4) += soy * AxialPerLength
        LocalStiffnessMatrix(2, 10) += -soy * AxialPerLength
        LocalStiffnessMatrix(4, 8) += -soy * AxialPerLength
        LocalStiffnessMatrix(8, 10) += soy * AxialPerLength
        LocalStiffnessMatrix(3, 4) += -sox * AxialPerLength
        LocalStiffnessMatrix(3, 10) += sox * AxialPerLength
        LocalStiffnessMatrix(4, 9) += sox * AxialPerLength
        LocalStiffnessMatrix(9, 10) += -sox * AxialPerLength

        'Coupling terms between theta y and theta z for both nodes 1 and 2
        Dim Mya = -My1
        Dim Mza = -Mz1
        Dim Myb = My2
        Dim Mzb = Mz2
        LocalStiffnessMatrix(4, 5) = -(2 * Mza - Mzb) / 6.0
        LocalStiffnessMatrix(4, 6) = (2 * Mya - Myb) / 6.0
        LocalStiffnessMatrix(4, 11) = -(Mza + Mzb) / 6.0
        LocalStiffnessMatrix(4, 12) = (Mya + Myb) / 6.0

        LocalStiffnessMatrix(5, 10) = -(Mza + Mzb) / 6.0
        LocalStiffnessMatrix(6, 10) = (Mya + Myb) / 6.0
        LocalStiffnessMatrix(10, 11) = (Mza - 2 * Mzb) / 6.0
        LocalStiffnessMatrix(10, 12) = -(Mya - 2 * Myb) / 6.0

        'Bending terms
        LocalStiffnessMatrix(5, 5) = 2 * P * xeb / 15.0
        LocalStiffnessMatrix(5, 11) = -P * xeb / 30.0
        LocalStiffnessMatrix(6, 6) = LocalStiffnessMatrix(5, 5)
        LocalStiffnessMatrix(6, 12) = LocalStiffnessMatrix(5, 11)
        LocalStiffnessMatrix(11, 11) = LocalStiffnessMatrix(5, 5)
        LocalStiffnessMatrix(12, 12) = LocalStiffnessMatrix(5, 5)

        '******************************************************************************************************
        'Terms from Mt-Theta
        LocalStiffnessMatrix(2, 5) = Mt / xeb
        LocalStiffnessMatrix(2, 11) = -Mt / xeb
        LocalStiffnessMatrix(3, 6) = Mt / xeb
        LocalStiffnessMatrix(3, 12) = -Mt / xeb
        LocalStiffnessMatrix(5, 8) = -Mt / xeb
        LocalStiffnessMatrix(6, 9) = -Mt / xeb
        LocalStiffnessMatrix(8, 11) = Mt / xeb
        LocalStiffnessMatrix(9, 12) = Mt / xeb

        LocalStiffnessMatrix(5, 12) = Mt / 2
        LocalStiffnessMatrix(6, 11) = -Mt / 2
        'FILL IN LOWER OF MATRIX...SYMMETRIC
        For i = 1 To 12

            For j = i To 12
                LocalStiffnessMatrix(j, i) = LocalStiffnessMatrix(i, j)
            Next
        Next
        ' The order is shear-centre offset, then end releases in local axes, then transformation
        ' to global.
        ElementMatrices.ApplyShearCenterOffset(LocalStiffnessMatrix, sox, soy)
        ElementMatrices.ReleaseBeamMatrixLocal(LocalStiffnessMatrix, thisElement, pose)
        '******************************************************************************************************

        ElementMatrices.TransformBeam3D(LocalStiffnessMatrix, thisElement, pose)

        Return New ElementMatrix(thisElement.Dofs, thisElement.Links, LocalStiffnessMatrix, Nothing)


    End Function

    Private Function StressStiffnessTruss3D(ByVal thisElement As ElementWrapper, ByVal fieldVariables As SolutionVariableCollection, ByVal temperatureDiffs() As Double, ByVal pretensionDisplacements As Dictionary(Of Integer, Double)) As ElementMatrix
        'Full stiffness matrix is
        '  k= [KD]+[KG]
        '  = stress-displacement (differential) stiffness matrix
        '     +stress-geometric stiffness matrix

        Dim LocalStiffnessMatrix As New LittleMatrix(6, 6)

        Dim disp As VectorDouble() = fieldVariables.NodeDisplacements(thisElement, 3)
        ' Axial tension, including pretension, divided by length. It uses a default pose rather
        ' than the element's pose.
        Dim N_L = ElementStressFunctions.LineTensileForceLinear(thisElement, disp, temperatureDiffs, True, pretensionDisplacements, New ElementPose) / thisElement.LengthNonOffset()  '=tension/length-load conversion factor
        'initialize
        LocalStiffnessMatrix(2, 2) = N_L
        LocalStiffnessMatrix(2, 5) = -N_L
        LocalStiffnessMatrix(3, 3) = N_L
        LocalStiffnessMatrix(3, 6) = -N_L
        LocalStiffnessMatrix(5, 2) = -N_L
        LocalStiffnessMatrix(5, 5) = N_L
        LocalStiffnessMatrix(6, 3) = -N_L
        LocalStiffnessMatrix(6, 6) = N_L

        ' The 3 by 3 orientation matrix is copied into both diagonal blocks of a 6 by 6 rotation,
        ' one block per node.
        Dim T = ElementMatrices.OrientationTransformMatrixLineNoOffset(thisElement, True, New ElementPose)
        Dim R As New LittleMatrix(6, 6)

        For i = 1 To 3
            For j = 1 To 3
                R(i + 0, j + 0) = T(i, j)
                R(i + 3, j + 3) = T(i, j)
            Next
        Next

        Dim rta As New LittleMatrix(6, 6)
        ' The first product has its transpose flag set on R and the second does not, forming
        ' Rᵀ·K·R in global axes.
        rta.MatrixMatrixMultiply(R, LocalStiffnessMatrix, 1, True, False)

        Dim RTar As New LittleMatrix(6, 6)
        RTar.MatrixMatrixMultiply(rta, R, 1, False, False)

        Return New ElementMatrix(thisElement.Dofs, thisElement.Links, RTar, Nothing)
    End Function

End Class
