Partial Class MaterialProperties

    ''' <summary>
    ''' Shell stiffness through the thickness, ply by ply (a non-composite is one ply). Each ply's
    ''' plane-stress matrix in the order 11, 22, 12, rotated by the ply angle, adds Q·t to its layer
    ''' membrane (and so to the membrane total), Q·(z2² − z1²)/2 to the coupling and Q·(z2³ − z1³)/3
    ''' to the bending matrix. Coupling and Bending measure z from the material midsurface, the offset
    ''' forms from the node surface, which lies offset below the midsurface.
    ''' </summary>
    Public Function ShellStiffness(offset As Double) As ShellStiffnessMatrices
        Dim numberOfPliesLocal As Integer = NumberOfPliesCompositeOrNot
        Dim result As New ShellStiffnessMatrices(numberOfPliesLocal)
        Dim couplingOffset As New LittleMatrix(3, 3)
        Dim bendingOffset As New LittleMatrix(3, 3)
        Dim zBottom As Double = -CalcProp(MaterialProp.Thickness) / 2
        For ply = 1 To numberOfPliesLocal
            Dim zTop As Double = zBottom + ThickNessPlyOrNot(ply)
            Dim q As LittleMatrix = PlaneStressPlyMatrix(ply)
            For r = 1 To 3
                For c = 1 To 3
                    result.LayerMembrane(ply, r, c) = q(r, c) * (zTop - zBottom)
                    result.Coupling(r, c) += q(r, c) * (zTop ^ 2 - zBottom ^ 2) / 2
                    result.Bending(r, c) += q(r, c) * (zTop ^ 3 - zBottom ^ 3) / 3
                    couplingOffset(r, c) += q(r, c) * ((zTop + offset) ^ 2 - (zBottom + offset) ^ 2) / 2
                    bendingOffset(r, c) += q(r, c) * ((zTop + offset) ^ 3 - (zBottom + offset) ^ 3) / 3
                Next
            Next
            zBottom = zTop
        Next
        For r = 1 To 3
            For c = 1 To 3
                result.CouplingOffset(r, c) = couplingOffset(r, c)
                result.BendingOffset(r, c) = bendingOffset(r, c)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Plane-stress stiffness of one ply in the order 11, 22, 12 (engineering shear), rotated by the
    ''' ply angle. An isotropic material gives E/(1 − ν²)·[1, ν, 0; ν, 1, 0; 0, 0, (1 − ν)/2].
    ''' </summary>
    Private Function PlaneStressPlyMatrix(ply As Integer) As LittleMatrix
        Dim E1 As Double = PropPlyOrNot(MaterialProp.YoungsModulusU, ply)
        Dim E2 As Double = PropPlyOrNot(MaterialProp.YoungsModulusV, ply)
        Dim nu12 As Double = PropPlyOrNot(MaterialProp.PoissonRatioUV, ply)
        Dim nu21 As Double = nu12 * E2 / E1
        Dim q11 As Double = E1 / (1 - nu12 * nu21)
        Dim q12 As Double = E1 * nu21 / (1 - nu12 * nu21)
        Dim q22 As Double = E2 / (1 - nu12 * nu21)
        Dim q66 As Double = PropPlyOrNot(MaterialProp.ShearModulusUV, ply)
        Dim cang As Double = Math.Cos(PlyAnglePlyOrNot(ply))
        Dim sang As Double = Math.Sin(PlyAnglePlyOrNot(ply))
        Dim qBar As New LittleMatrix(3, 3)
        qBar(1, 1) = q11 * cang ^ 4 + 2 * (q12 + 2 * q66) * cang ^ 2 * sang ^ 2 + q22 * sang ^ 4
        qBar(1, 2) = (q11 + q22 - 4 * q66) * sang ^ 2 * cang ^ 2 + q12 * (cang ^ 4 + sang ^ 4)
        qBar(1, 3) = (q11 - q12 - 2 * q66) * sang * cang ^ 3 + (q12 - q22 + 2 * q66) * sang ^ 3 * cang
        qBar(2, 2) = q11 * sang ^ 4 + 2 * (q12 + 2 * q66) * cang ^ 2 * sang ^ 2 + q22 * cang ^ 4
        qBar(2, 3) = (q11 - q12 - 2 * q66) * sang ^ 3 * cang + (q12 - q22 + 2 * q66) * sang * cang ^ 3
        qBar(3, 3) = (q11 + q22 - 2 * q12 - 2 * q66) * cang ^ 2 * sang ^ 2 + q66 * (cang ^ 4 + sang ^ 4)
        qBar.EnforceSymmetryFromUpperTriangle()
        Return qBar
    End Function

End Class
