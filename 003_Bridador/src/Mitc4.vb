' Builds the stiffness matrix of a four-node shell element with six degrees of freedom per node
' (three translations, then three rotations) and recovers strains and stresses from nodal results.
' StiffnessMatrix integrates Bᵀ·C·B over a 2×2×2 Gauss grid. B comes from
' StrainDisplacementMatrix: natural membrane strains from bilinear shape derivatives, plus
' transverse shear tied at the four edge midpoints, all mapped to an orthonormal local frame.
' Geometry is rebuilt on each call from the nodal coordinates captured in the constructor, the
' midsurface normal used as director and the constant material thickness. The strain and stress
' routines multiply the same B by gathered nodal displacements and rotations, then rotate the
' resulting tensor into the global or shell frame.
Imports SlimDX

Class Mitc4

    Dim ThisElement As ElementWrapper
    Dim Orientation As ElemOrientation
    ''' <summary>
    ''' Midsurface node positions, read as entries 1 to Etype by every geometry routine.
    ''' </summary>
    Dim NodeCoordinates() As VectorDouble
    ''' <summary>
    ''' Three translations followed by three rotations, so column (e−1)·6+k of B and of the
    ''' stiffness belongs to DOF k of local node e; node 3 owns columns 13 to 18.
    ''' </summary>
    Const DofsPerNode As Integer = 6

    Public Sub New(ByVal element As ElementWrapper, ByVal elementOrientation As ElemOrientation)
        ThisElement = element
        Orientation = elementOrientation
        NodeCoordinates = element.GetAllCoordinates()
    End Sub

    Public Function StiffnessMatrix() As ElementMatrix

        ' Any material that is not isotropic yields Nothing here, and the element then returns no
        ' matrix at all.
        Dim material = ElasticityMatrix()
        If material Is Nothing Then Return Nothing

        'Integrate to get full stiffness.
        Dim stiffness As New LittleMatrix(DofsPerNode * ThisElement.Etype, DofsPerNode * ThisElement.Etype)
        ' Eight Gauss points at ±1/√3 in each natural direction, each with weight 1. s, h and r
        ' are passed as the first, second and third natural coordinate, so r here is the thickness
        ' coordinate.
        For i = -1 To 1 Step 2
            Dim s = i / Math.Sqrt(3)
            For j = -1 To 1 Step 2
                Dim h = j / Math.Sqrt(3)
                For k = -1 To 1 Step 2
                    Dim r = k / Math.Sqrt(3)

                    Dim B = StrainDisplacementMatrix(s, h, r)
                    Dim C = material.Matrix5x5()
                    ' BC holds Bᵀ·C (the True flag transposes B), so it is 24×5 for four nodes.
                    Dim BC As New LittleMatrix(DofsPerNode * ThisElement.Etype, 5)
                    BC.MatrixMatrixMultiply(B, C, 1, True, False)

                    Dim G = CovariantBasis(s, h, r)
                    ' Jacobian determinant as the triple product of the covariant vectors. Taking
                    ' its absolute value keeps the volume weight positive even when the node order
                    ' makes the basis left-handed.
                    Dim detJ = G(3).Dot(G(1).Cross(G(2)))
                    Dim integrationWeight As Double = 1 ' 1 * 1 * 1

                    ' Contribution of this point to the integral: BC·B scaled by |detJ| times the
                    ' weight.
                    stiffness.MatrixMatrixMultiply(BC, B, Math.Abs(detJ) * integrationWeight, False, False)
                Next
            Next
        Next

        'Add small amount of stiffness to any singular terms.
        For e = 1 To ThisElement.Etype
            ' Despite its name, max ends as the smallest nonzero magnitude among the node's first
            ' five diagonal terms (three translations and two rotations).
            Dim max As Double = Double.MaxValue
            For i = (e - 1) * 6 + 1 To (e - 1) * 6 + 5
                Dim v = stiffness(i, i)
                If (Math.Abs(v) < max) And (v <> 0) Then max = Math.Abs(v)
            Next
            ' A rotation along a node's director produces no strain in B, so the matrix is
            ' singular in that direction; a small addition on all three rotational diagonals
            ' removes that. Example: for node 2 with smallest term 5e6 among DOFs 7–11, DOFs 10,
            ' 11 and 12 each gain 0.05.
            For j = (e - 1) * 6 + 4 To (e - 1) * 6 + 6
                stiffness(j, j) += 0.00000001 * max
            Next
        Next

        Return New ElementMatrix(ThisElement.Dofs(), ThisElement.Links, stiffness, Nothing)
    End Function

    ''' <summary>
    ''' Returns the 5×(6·nodes) strain-displacement matrix at natural point (r, s, t). Rows are ε11,
    ''' ε22, γ12, γ23, γ13 in the orthonormal frame of CartesianLocalBasis, with the shear rows in
    ''' engineering form.
    ''' </summary>
    Private Function StrainDisplacementMatrix(ByVal r As Double, ByVal s As Double, ByVal t As Double) As LittleMatrix

        Dim CB = CovariantBasis(r, s, t)

        ' BPhi first collects covariant strains in natural coordinates: rows 1–3 are ε_rr, ε_ss,
        ' ε_rs and rows 4–5 are the tied transverse shears ε_st and ε_rt.
        Dim BPhi As New LittleMatrix(5, DofsPerNode * ThisElement.Etype)

        Dim N(4) As Double
        Dim NR(4) As Double
        ' Fills NR with ∂N/∂r and N with ∂N/∂s, so N holds derivatives, not shape values.
        ShapeFunctionDerivatives(r, s, NR, N)

        For e = 1 To ThisElement.Etype
            Dim bs = (e - 1) * DofsPerNode + 1
            Dim nodeThickness = Me.Thickness(e)
            Dim director = DirectorVector(e)

            Dim Nxi = NR(e)
            Dim Neta = N(e)
            'Nzeta = 0

            BPhi(1, bs + 0) = Nxi * CB(1).X
            BPhi(1, bs + 1) = Nxi * CB(1).Y
            BPhi(1, bs + 2) = Nxi * CB(1).Z

            ' Rotation columns: a nodal rotation θ moves a point by (t/2)·a·(θ × d), and (θ ×
            ' d)·g1 = θ·(d × g1). Each entry is therefore a component of d × g1 scaled by
            ' Nxi·t·a/2.
            BPhi(1, bs + 3) = t / 2 * nodeThickness * Nxi * (+CB(1).Z * director.Y - CB(1).Y * director.Z)
            BPhi(1, bs + 4) = t / 2 * nodeThickness * Nxi * (+CB(1).X * director.Z - CB(1).Z * director.X)
            BPhi(1, bs + 5) = t / 2 * nodeThickness * Nxi * (+CB(1).Y * director.X - CB(1).X * director.Y)

            BPhi(2, bs + 0) = Neta * CB(2).X
            BPhi(2, bs + 1) = Neta * CB(2).Y
            BPhi(2, bs + 2) = Neta * CB(2).Z

            BPhi(2, bs + 3) = t / 2 * nodeThickness * Neta * (+CB(2).Z * director.Y - CB(2).Y * director.Z)
            BPhi(2, bs + 4) = t / 2 * nodeThickness * Neta * (+CB(2).X * director.Z - CB(2).Z * director.X)
            BPhi(2, bs + 5) = t / 2 * nodeThickness * Neta * (+CB(2).Y * director.X - CB(2).X * director.Y)

            ' Row 3 is the symmetric tensor shear ½(u,r·g2 + u,s·g1), hence the 0.5 here and t/4 =
            ' ½·t/2 in the rotation columns.
            BPhi(3, bs + 0) = 0.5 * (Neta * CB(1).X + Nxi * CB(2).X)
            BPhi(3, bs + 1) = 0.5 * (Neta * CB(1).Y + Nxi * CB(2).Y)
            BPhi(3, bs + 2) = 0.5 * (Neta * CB(1).Z + Nxi * CB(2).Z)

            BPhi(3, bs + 3) = t / 4 * nodeThickness * (Neta * (+CB(1).Z * director.Y - CB(1).Y * director.Z) +
                                                  Nxi * (+CB(2).Z * director.Y - CB(2).Y * director.Z))
            BPhi(3, bs + 4) = t / 4 * nodeThickness * (Neta * (+CB(1).X * director.Z - CB(1).Z * director.X) +
                                                  Nxi * (+CB(2).X * director.Z - CB(2).Z * director.X))
            BPhi(3, bs + 5) = t / 4 * nodeThickness * (Neta * (+CB(1).Y * director.X - CB(1).X * director.Y) +
                                                  Nxi * (+CB(2).Y * director.X - CB(2).X * director.Y))
        Next

        'Interpolate transverse shear strains with appropriate shape functions.
        Dim thicknessA = Me.Thickness(1)
        Dim thicknessB = Me.Thickness(2)
        Dim thicknessC = Me.Thickness(3)
        Dim thicknessD = Me.Thickness(4)
        Dim directorA = DirectorVector(1)
        Dim directorB = DirectorVector(2)
        Dim directorC = DirectorVector(3)
        Dim directorD = DirectorVector(4)

        ' Covariant bases at the four edge midpoints on the midsurface (t = 0): top s = 1, left r
        ' = −1, bottom s = −1, right r = 1. Shear is sampled only there, so rows 4 and 5 do not
        ' vary with t. The column numbers below are fixed for four nodes.
        Dim gTop = CovariantBasis(0, 1, 0)
        Dim gLeft = CovariantBasis(-1, 0, 0)
        Dim gBottom = CovariantBasis(0, -1, 0)
        Dim gRight = CovariantBasis(1, 0, 0)

        '4-5
        BPhi(4, 13) = 1 / 8 * (1 + r) * gRight(3).X
        BPhi(4, 14) = 1 / 8 * (1 + r) * gRight(3).Y
        BPhi(4, 15) = 1 / 8 * (1 + r) * gRight(3).Z
        BPhi(4, 7) = 1 / 8 * (1 + r) * -gRight(3).X
        BPhi(4, 8) = 1 / 8 * (1 + r) * -gRight(3).Y
        BPhi(4, 9) = 1 / 8 * (1 + r) * -gRight(3).Z
        ' Rotation terms use each node's own director and thickness with the edge tangent g2, as
        ' a·½·(d × g2).
        BPhi(4, 16) = 1 / 8 * (1 + r) * (1 / 2 * thicknessC * (+gRight(2).Z * directorC.Y - gRight(2).Y * directorC.Z))
        BPhi(4, 17) = 1 / 8 * (1 + r) * (1 / 2 * thicknessC * (+gRight(2).X * directorC.Z - gRight(2).Z * directorC.X))
        BPhi(4, 18) = 1 / 8 * (1 + r) * (1 / 2 * thicknessC * (+gRight(2).Y * directorC.X - gRight(2).X * directorC.Y))
        BPhi(4, 10) = 1 / 8 * (1 + r) * (1 / 2 * thicknessB * (+gRight(2).Z * directorB.Y - gRight(2).Y * directorB.Z))
        BPhi(4, 11) = 1 / 8 * (1 + r) * (1 / 2 * thicknessB * (+gRight(2).X * directorB.Z - gRight(2).Z * directorB.X))
        BPhi(4, 12) = 1 / 8 * (1 + r) * (1 / 2 * thicknessB * (+gRight(2).Y * directorB.X - gRight(2).X * directorB.Y))
        '1-2
        BPhi(4, 19) = 1 / 8 * (1 - r) * gLeft(3).X
        BPhi(4, 20) = 1 / 8 * (1 - r) * gLeft(3).Y
        BPhi(4, 21) = 1 / 8 * (1 - r) * gLeft(3).Z
        BPhi(4, 1) = 1 / 8 * (1 - r) * -gLeft(3).X
        BPhi(4, 2) = 1 / 8 * (1 - r) * -gLeft(3).Y
        BPhi(4, 3) = 1 / 8 * (1 - r) * -gLeft(3).Z
        BPhi(4, 22) = 1 / 8 * (1 - r) * (1 / 2 * thicknessD * (+gLeft(2).Z * directorD.Y - gLeft(2).Y * directorD.Z))
        BPhi(4, 23) = 1 / 8 * (1 - r) * (1 / 2 * thicknessD * (+gLeft(2).X * directorD.Z - gLeft(2).Z * directorD.X))
        BPhi(4, 24) = 1 / 8 * (1 - r) * (1 / 2 * thicknessD * (+gLeft(2).Y * directorD.X - gLeft(2).X * directorD.Y))
        BPhi(4, 4) = 1 / 8 * (1 - r) * (1 / 2 * thicknessA * (+gLeft(2).Z * directorA.Y - gLeft(2).Y * directorA.Z))
        BPhi(4, 5) = 1 / 8 * (1 - r) * (1 / 2 * thicknessA * (+gLeft(2).X * directorA.Z - gLeft(2).Z * directorA.X))
        BPhi(4, 6) = 1 / 8 * (1 - r) * (1 / 2 * thicknessA * (+gLeft(2).Y * directorA.X - gLeft(2).X * directorA.Y))

        '5-6
        BPhi(5, 13) = 1 / 8 * (1 + s) * gTop(3).X
        BPhi(5, 14) = 1 / 8 * (1 + s) * gTop(3).Y
        BPhi(5, 15) = 1 / 8 * (1 + s) * gTop(3).Z
        BPhi(5, 19) = 1 / 8 * (1 + s) * -gTop(3).X
        BPhi(5, 20) = 1 / 8 * (1 + s) * -gTop(3).Y
        BPhi(5, 21) = 1 / 8 * (1 + s) * -gTop(3).Z
        BPhi(5, 16) = 1 / 8 * (1 + s) * (1 / 2 * thicknessC * (+gTop(1).Z * directorC.Y - gTop(1).Y * directorC.Z))
        BPhi(5, 17) = 1 / 8 * (1 + s) * (1 / 2 * thicknessC * (+gTop(1).X * directorC.Z - gTop(1).Z * directorC.X))
        BPhi(5, 18) = 1 / 8 * (1 + s) * (1 / 2 * thicknessC * (+gTop(1).Y * directorC.X - gTop(1).X * directorC.Y))
        BPhi(5, 22) = 1 / 8 * (1 + s) * (1 / 2 * thicknessD * (+gTop(1).Z * directorD.Y - gTop(1).Y * directorD.Z))
        BPhi(5, 23) = 1 / 8 * (1 + s) * (1 / 2 * thicknessD * (+gTop(1).X * directorD.Z - gTop(1).Z * directorD.X))
        BPhi(5, 24) = 1 / 8 * (1 + s) * (1 / 2 * thicknessD * (+gTop(1).Y * directorD.X - gTop(1).X * directorD.Y))
        '1-4
        BPhi(5, 7) = 1 / 8 * (1 - s) * gBottom(3).X
        BPhi(5, 8) = 1 / 8 * (1 - s) * gBottom(3).Y
        BPhi(5, 9) = 1 / 8 * (1 - s) * gBottom(3).Z
        BPhi(5, 1) = 1 / 8 * (1 - s) * -gBottom(3).X
        BPhi(5, 2) = 1 / 8 * (1 - s) * -gBottom(3).Y
        BPhi(5, 3) = 1 / 8 * (1 - s) * -gBottom(3).Z
        BPhi(5, 10) = 1 / 8 * (1 - s) * (1 / 2 * thicknessB * (+gBottom(1).Z * directorB.Y - gBottom(1).Y * directorB.Z))
        BPhi(5, 11) = 1 / 8 * (1 - s) * (1 / 2 * thicknessB * (+gBottom(1).X * directorB.Z - gBottom(1).Z * directorB.X))
        BPhi(5, 12) = 1 / 8 * (1 - s) * (1 / 2 * thicknessB * (+gBottom(1).Y * directorB.X - gBottom(1).X * directorB.Y))
        BPhi(5, 4) = 1 / 8 * (1 - s) * (1 / 2 * thicknessA * (+gBottom(1).Z * directorA.Y - gBottom(1).Y * directorA.Z))
        BPhi(5, 5) = 1 / 8 * (1 - s) * (1 / 2 * thicknessA * (+gBottom(1).X * directorA.Z - gBottom(1).Z * directorA.X))
        BPhi(5, 6) = 1 / 8 * (1 - s) * (1 / 2 * thicknessA * (+gBottom(1).Y * directorA.X - gBottom(1).X * directorA.Y))

        'Transformation of B in Cartesian basis.

        Dim BTilde(3) As VectorDouble
        ' Despite its name, detJ is the reciprocal of the triple product. BTilde are then the
        ' contravariant vectors g^i, with g^i·g_j equal to 1 when i = j and 0 otherwise.
        Dim detJ = 1 / CB(1).Dot(CB(2).Cross(CB(3)))
        BTilde(1) = CB(2).Cross(CB(3)).Times(detJ)
        BTilde(2) = CB(3).Cross(CB(1)).Times(detJ)
        BTilde(3) = CB(1).Cross(CB(2)).Times(detJ)

        Dim cbb = CartesianLocalBasis(r, s, t)
        ' Index 0 is unused; entries 1–5 give the component pairs (1,1), (2,2), (1,2), (2,3),
        ' (1,3), matching the strain row order.
        Dim indexB As Integer() = {0, 1, 2, 1, 2, 1}
        Dim indexC As Integer() = {0, 1, 2, 2, 3, 3}
        'BHat
        Dim BHat As New LittleMatrix(5, 5)
        If True Then
            For i = 1 To 5
                For j = 1 To 5
                    Dim indB = indexB(j)
                    Dim indC = indexC(j)
                    Dim i1 = indexB(i)
                    Dim i2 = indexC(i)
                    ' Maps natural component pair j to local Cartesian pair i: BHat(i,j) =
                    ' (g^a·e_k)(g^b·e_l) for column pair (a,b) and row pair (k,l).
                    BHat(i, j) = BTilde(indB).Dot(cbb(i1)) * BTilde(indC).Dot(cbb(i2))
                Next
            Next
        End If

        'BBarBar
        Dim BBarBar As New LittleMatrix(5, DofsPerNode * ThisElement.Etype)
        ' BBarBar = BHat·BPhi, still holding tensor shear components.
        BBarBar.MatrixMatrixMultiply(BHat, BPhi, 1, False, False)

        'MakeBbarnodal
        For e = 1 To ThisElement.Etype
            ' Doubles rows 3–5 in every column to turn tensor shear into engineering shear, e.g.
            ' ε12 = 0.001 becomes γ12 = 0.002. StressLocal and StrainGlobal halve these again.
            For i = 1 To 6
                For j = 3 To 5
                    BBarBar(j, (e - 1) * 6 + i) *= 2
                Next
            Next
        Next

        Return BBarBar
    End Function

    ''' <summary>
    ''' Builds an isotropic plane-stress constitutive matrix in the local frame. Any other material
    ''' type returns Nothing, which StiffnessMatrix passes on as a missing matrix.
    ''' </summary>
    Private Function ElasticityMatrix() As Tensor4thOrder
        Dim result As Tensor4thOrder

        If ThisElement.Material().MechanicalType = MaterialTypeType.Isotropic Then
            Dim Diso As New LittleMatrix(6, 6)
            Dim E = ThisElement.Material.CalcProp(MaterialProp.FirstMechanical)
            Dim v = ThisElement.Material.CalcProp(MaterialProp.PoissonRatio)
            ' The 5/6 shear correction applies only to the transverse shear terms in rows 5 and 6.
            ' Row and column 3 stay zero, so there is no through-thickness normal stiffness.
            Dim k = 5 / 6
            ' Example: E = 200000 and v = 0.3 give 219780.2 on the membrane diagonal, 65934.1 off
            ' it, G = 76923.1 and k·G = 64102.6.
            Diso(1, 1) = E / (1 - v ^ 2)
            Diso(1, 2) = v * E / (1 - v ^ 2)
            Diso(2, 1) = v * E / (1 - v ^ 2)
            Diso(2, 2) = E / (1 - v ^ 2)
            Diso(4, 4) = E / (2 * (1 + v))
            Diso(5, 5) = k * E / (2 * (1 + v))
            Diso(6, 6) = k * E / (2 * (1 + v))

            result = New Tensor4thOrder(Diso)
        Else
            Return Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Orthonormal right-handed frame at a point: e3 along g3, e1 perpendicular to both g2 and e3,
    ''' and e2 = e3 × e1. e2 is already unit length because e3 and e1 are unit and perpendicular.
    ''' The array holds this frame, not contravariant vectors.
    ''' </summary>
    Private Function CartesianLocalBasis(ByVal r As Double, ByVal s As Double, ByVal t As Double) As VectorDouble()
        Dim covariant = CovariantBasis(r, s, t)
        Dim contravariantBasis(3) As VectorDouble
        contravariantBasis(3) = covariant(3).Normalized
        contravariantBasis(1) = covariant(2).Cross(contravariantBasis(3)).Normalized
        contravariantBasis(2) = contravariantBasis(3).Cross(contravariantBasis(1))

        Return contravariantBasis
    End Function

    ''' <summary>
    ''' Covariant vectors at (r, s, t): g1 and g2 differentiate x = Σ N_e·(x_e + t/2·a_e·d_e) in r
    ''' and s, and g3 = ∂x/∂t is the director at the point scaled by half the thickness.
    ''' </summary>
    Private Function CovariantBasis(ByVal r As Double, ByVal s As Double, ByVal t As Double) As VectorDouble()
        'Derivatives are relative to local coordinates c.
        Dim N(4) As Double, NR(4) As Double
        ShapeFunctionDerivatives(r, s, NR, N)
        Dim DcXDr As New VectorDouble
        Dim DcXDs As New VectorDouble

        For e = 1 To ThisElement.Etype
            Dim nodeXyz = NodeCoordinates(e)
            Dim nodeThickness = Me.Thickness(e)
            Dim director = DirectorVector(e)
            Dim dr = NR(e)
            Dim ds = N(e)
            Dim ret As VectorDouble

            ret = nodeXyz.Times(dr)
            DcXDr = DcXDr.Plus(ret.Plus(director.Times(t / 2 * dr * nodeThickness)))

            ret = nodeXyz.Times(ds)
            DcXDs = DcXDs.Plus(ret.Plus(director.Times(t / 2 * ds * nodeThickness)))
        Next

        'Eq. (7.1.1-9), k-intialization.
        'v are the initial nodal director vectors from their midplane to outer surface.
        Dim thicknessD = Me.Thickness(r, s)
        Dim directorD = Me.DirectorVector(r, s)
        Dim ret1 = directorD.Times(1 / 2 * thicknessD)

        Dim CB(3) As VectorDouble
        CB(1) = DcXDr
        CB(2) = DcXDs
        CB(3) = ret1

        Return CB
    End Function

    ''' <summary>Unit vectors in directions of natural lines in increasing local coordinate direction.</summary>
    Private Function OrientationBasis(ByVal r As Double, ByVal s As Double) As VectorDouble()
        'Construct shell coordinate system by traversing natural coordinates.
        Dim directorD = DirectorVector(r, s)
        ' v is d × u, so the axes are ordered (u, d × u, d) with the director third; u comes from
        ' ElementMatrices.ShellUAxis and the element orientation.
        Dim uAxis = ElementMatrices.ShellUAxis(directorD, Orientation, ThisElement.Shape, NodeCoordinates)
        Dim vAxis = directorD.Cross(uAxis)
        Dim result(3) As VectorDouble
        result(1) = uAxis
        result(2) = vAxis
        result(3) = directorD
        Return result
    End Function

    ''' <summary>
    ''' Bilinear shape values whose node order matches RsAtNode. The four values sum to 1, e.g. 0.25
    ''' each at the center.
    ''' </summary>
    Private Function ShapeFunctions(ByVal r As Double, ByVal s As Double) As Double()
        Dim result(4) As Double
        result(1) = 0.25 * (1.0 - r) * (1.0 - s)
        result(2) = 0.25 * (1.0 + r) * (1.0 - s)
        result(3) = 0.25 * (1.0 + r) * (1.0 + s)
        result(4) = 0.25 * (1.0 - r) * (1.0 + s)
        Return result
    End Function

    ''' <summary>
    ''' NR gets ∂N/∂r and NS gets ∂N/∂s, both in entries 1–4. NS is passed ByVal, but an array is a
    ''' reference type, so the caller's array is still filled.
    ''' </summary>
    Private Sub ShapeFunctionDerivatives(ByVal r As Double, ByVal s As Double, ByRef NR() As Double, ByVal NS() As Double)
        NR(1) = 0.25 * (-1.0 + s)
        NR(2) = 0.25 * (1.0 - s)
        NR(3) = 0.25 * (1.0 + s)
        NR(4) = 0.25 * (-1.0 + -s)

        NS(1) = 0.25 * (-1.0 + r)
        NS(2) = 0.25 * (-1.0 - r)
        NS(3) = 0.25 * (1.0 + r)
        NS(4) = 0.25 * (1.0 - r)
    End Sub

    ''' <summary>
    ''' Unit normal to the midsurface at (r, s), from the cross product of the tangents dX/dr and
    ''' dX/ds; its sign follows the node numbering.
    ''' </summary>
    Private Function DirectorVector(ByVal r As Double, ByVal s As Double) As VectorDouble
        Dim N(4) As Double, NR(4) As Double
        ShapeFunctionDerivatives(r, s, NR, N)
        Dim DXDr As New VectorDouble
        Dim DXDs As New VectorDouble

        For e = 1 To ThisElement.Etype
            Dim nodeXyz = NodeCoordinates(e)
            Dim dr = NR(e)
            Dim ds = N(e)
            DXDr = DXDr.Plus(nodeXyz.Times(dr))
            DXDs = DXDs.Plus(nodeXyz.Times(ds))
        Next

        'a=DXDr x DXDs
        Return (DXDr.Cross(DXDs)).Normalized
    End Function

    ''' <summary>Local node is 1, 2, ...</summary>
    Private Sub RsAtNode(ByVal localNode As Integer, ByRef r As Double, ByRef s As Double)

        ' Any node number outside 1–4 leaves r and s unchanged. Callers pass fresh locals, so that
        ' case yields the center (0, 0).
        Select Case localNode
            Case 1
                r = -1.0
                s = -1.0
            Case 2
                r = 1
                s = -1.0
            Case 3
                r = 1
                s = 1
            Case 4
                r = -1.0
                s = 1
        End Select
    End Sub

    ''' <summary>Local node is 1, 2, ...</summary>
    Private Function DirectorVector(ByVal localNode As Integer) As VectorDouble
        ' A nodal director is the surface normal evaluated at that node's corner.
        Dim r As Double, s As Double
        RsAtNode(localNode, r, s)
        Return DirectorVector(r, s)
    End Function

    'Eq. (7.1.1-10)
    ''' <summary>Ring/frusta cones are not supported.</summary>
    Private Function Thickness(ByVal r As Double, ByVal s As Double) As Double
        ' Position is ignored; thickness is the material's constant value everywhere.
        Return Me.ThisElement.Material.CalcProp(MaterialProp.Thickness)
    End Function

    ''' <summary>Local node is 1, 2, ...</summary>
    Private Function Thickness(ByVal localNode As Integer) As Double
        ' The node number is ignored, as in the positional overload.
        Return Me.ThisElement.Material.CalcProp(MaterialProp.Thickness)
    End Function

    ''' <summary>
    ''' Maps natural coordinates to a global position: midsurface interpolation plus the director
    ''' offset. t = 1 lies half a thickness along the nodal directors from the midsurface, and t =
    ''' −1 half a thickness the other way.
    ''' </summary>
    Public Function RstToXyz(ByVal r As Double, ByVal s As Double, ByVal t As Double) As VectorDouble
        Dim shapeValues = ShapeFunctions(r, s)

        Dim xyz As New VectorDouble
        For e = 1 To ThisElement.Etype
            Dim nodeXyz = NodeCoordinates(e)
            Dim nodeThickness = Me.Thickness(e)
            Dim director = DirectorVector(e)
            Dim shape = shapeValues(e)

            xyz = xyz.Plus(nodeXyz.Times(shape).Plus(director.Times(t / 2 * shape * nodeThickness)))
        Next

        Return xyz
    End Function

    ''' <summary>
    ''' Evaluates stress at a node's corner at thickness coordinate t and returns the shell-frame
    ''' components. Index 3, the through-thickness normal stress, is not reported.
    ''' </summary>
    Public Sub StressLocalAtNode(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble,
                                     ByVal localNode As Integer, ByVal t As Double, ByRef stressUU As Double, ByRef stressVV As Double,
                                     ByRef stressUV As Double, ByRef stressVW As Double, ByRef stressWU As Double)

        Dim r As Double, s As Double
        RsAtNode(localNode, r, s)

        Dim lcs = StressLocal(nodeDisplacements, nodeRotations, r, s, t)
        stressUU = lcs(1)
        stressVV = lcs(2)
        stressUV = lcs(4)
        stressVW = lcs(5)
        stressWU = lcs(6)
    End Sub

    ''' <summary>
    ''' Turns the local Cartesian strain vector into a symmetric tensor by halving the engineering
    ''' shears, then rotates it into the shell u, v, w frame. It repacks the result in Voigt order
    ''' uu, vv, ww, uv, vw, wu with shear doubled back, and applies the 6×6 elasticity matrix.
    ''' </summary>
    Private Function StressLocal(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble,
                                    ByVal r As Double, ByVal s As Double, ByVal t As Double) As Double()

        Dim lc = StrainCartesianLocal(nodeDisplacements, nodeRotations, r, s, t)

        ' lc is ordered ε11, ε22, γ12, γ23, γ13 as produced by StrainDisplacementMatrix; the
        ' through-thickness normal strain is taken as zero.
        Dim d As New LittleMatrix(3, 3) 'Cartesian
        d(1, 1) = lc(1)
        d(2, 2) = lc(2)
        d(3, 3) = 0
        d(1, 2) = lc(3) / 2
        d(2, 1) = lc(3) / 2
        d(2, 3) = lc(4) / 2
        d(3, 2) = lc(4) / 2
        d(3, 1) = lc(5) / 2
        d(1, 3) = lc(5) / 2


        'Transformation from local Cartesian basis to global Cartesian.
        Dim cbb = CartesianLocalBasis(r, s, t) 'Usually z is in t direction.
        Dim gCartesianLocal = LittleMatrix.FromColumnVectors(cbb(1), cbb(2), cbb(3)) 'Read down row, then next column.
        'Transformation from shell basis to global basis.
        Dim shellBasis = OrientationBasis(r, s)
        Dim GlbToShell = LittleMatrix.FromColumnVectors(shellBasis(1), shellBasis(2), shellBasis(3))
        Dim d1 As New LittleMatrix(3, 3)
        ' d1 = (shell axes)ᵀ·(local axes), whose entry (i,j) is shell axis i dotted with local
        ' axis j. Then d3 = d1·d·d1ᵀ is the strain tensor in shell axes.
        d1.MatrixMatrixMultiply(GlbToShell, gCartesianLocal, 1, True, False)
        Dim d2 As New LittleMatrix(3, 3)

        d2.MatrixMatrixMultiply(d1, d, 1, False, False)
        Dim d3 As New LittleMatrix(3, 3)
        d3.MatrixMatrixMultiply(d2, d1, 1, False, True)

        'Stress... Read in cols.
        Dim shellStress(6) As Double
        shellStress(1) = d3(1, 1)
        shellStress(2) = d3(2, 2)
        shellStress(3) = d3(3, 3)
        shellStress(4) = d3(1, 2) * 2
        shellStress(5) = d3(2, 3) * 2
        shellStress(6) = d3(3, 1) * 2

        ' shellStress holds strains until this multiplication turns them into stresses;
        ' ElasticityMatrix is rebuilt on every call.
        Dim stressDincl = ElasticityMatrix()
        Return stressDincl.Matrix.TimesVector(shellStress)
    End Function

    ''' <summary>Integrate strains across element.</summary>
    Public Function StrainGlobalAtNodes(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble,
                                        ByVal t As Double) As Double()()
        Dim strains(ThisElement.Etype)() As Double
        For e = 1 To ThisElement.Etype
            ReDim strains(e)(6) 'Zero base.

            Dim r As Double, s As Double
            RsAtNode(e, r, s)
            strains(e) = StrainGlobal(nodeDisplacements, nodeRotations, r, s, t)
        Next

        Return strains
    End Function

    ''' <summary>
    ''' Uses the same tensor assembly as StressLocal, but rotates to global axes with the local axes
    ''' as columns of G: global tensor = G·d·Gᵀ.
    ''' </summary>
    Private Function StrainGlobal(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble,
                                        ByVal r As Double, ByVal s As Double, ByVal t As Double) As Double()

        Dim lc = StrainCartesianLocal(nodeDisplacements, nodeRotations, r, s, t)

        Dim d As New LittleMatrix(3, 3) 'Cartesian
        d(1, 1) = lc(1)
        d(2, 2) = lc(2)
        d(3, 3) = 0
        d(1, 2) = lc(3) / 2
        d(2, 1) = lc(3) / 2
        d(2, 3) = lc(4) / 2
        d(3, 2) = lc(4) / 2
        d(3, 1) = lc(5) / 2
        d(1, 3) = lc(5) / 2

        'Transformation from local Cartesian basis to global Cartesian.
        Dim cbb = CartesianLocalBasis(r, s, t) 'Usually z is in t direction.
        'Transformation matrix rotates global to local coordinates (LCO columns in XYZ). 
        Dim gCartesianLocal As New LittleMatrix(3, 3)
        gCartesianLocal.ColumnVector(1) = cbb(1)
        gCartesianLocal.ColumnVector(2) = cbb(2)
        gCartesianLocal.ColumnVector(3) = cbb(3)

        Dim d1 As New LittleMatrix(3, 3)
        d1.MatrixMatrixMultiply(gCartesianLocal, d, 1, False, False)
        Dim d2 As New LittleMatrix(3, 3)
        d2.MatrixMatrixMultiply(d1, gCartesianLocal, 1, False, True)

        Dim gStrain(6) As Double
        gStrain(1) = d2(1, 1)
        gStrain(2) = d2(2, 2)
        gStrain(3) = d2(3, 3)
        gStrain(4) = d2(1, 2) * 2
        gStrain(5) = d2(2, 3) * 2
        gStrain(6) = d2(3, 1) * 2

        Return gStrain

    End Function

    ''' <summary>
    ''' Gathers nodal results into one vector matching B's columns: for node e, slots (e−1)·6+1..3
    ''' take displacements and +4..6 take rotations, so node 2 fills 7–9 and 10–12. Slot 0 stays
    ''' unused, matching the 1-based matrices.
    ''' </summary>
    Private Function StrainCartesianLocal(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble,
                                    ByVal r As Double, ByVal s As Double, ByVal t As Double) As Double()
        Dim solution(DofsPerNode * ThisElement.Etype) As Double
        For e = 1 To ThisElement.Etype
            For i = 1 To 3
                solution((e - 1) * DofsPerNode + i) = nodeDisplacements(e)(i, 0)
                solution((e - 1) * DofsPerNode + 3 + i) = nodeRotations(e)(i, 0)
            Next
        Next

        ' Multiplying by B yields the local Cartesian strains ε11, ε22, γ12, γ23, γ13.
        Dim b = StrainDisplacementMatrix(r, s, t)
        Return b.TimesVector(solution)
    End Function

End Class
