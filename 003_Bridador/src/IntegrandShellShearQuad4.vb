''' <summary>
''' Builds a shell's transverse-shear stiffness integrand from sampled shear strains rather than
''' ones taken directly at the integration point. The constructor runs BSAMP once, which evaluates
''' strain-displacement terms at six sampling points per natural direction and stores them in BMEXI
''' and BMETA. Each Value call maps R and S to xi and eta and gets interpolation weights from SFRM.
''' BMOTPB then blends the stored samples for each node and turns them into x and y components, and
''' Value forms B transposed times Elasticity times B. SHAP1, SHAP2, BSHE and B are reused across
''' calls.
''' </summary>
Class IntegrandShellShearQuad4
    Implements IIntegrandMatrix

    Private ThisElement As ElementWrapper
    Private DofsPerNode As Integer = 3
    Private Elasticity As LittleMatrix

    Private B As LittleMatrix

    ''' <summary>
    ''' Row is the sampling point 1 to 6; columns hold three entries per node, leaving room for nine
    ''' nodes.
    ''' </summary>
    Private BMETA(6, 27) As Double
    Private BMEXI(6, 27) As Double
    Private BSHE(2, 3) As Double
    Private SHAP1(6) As Double
    Private SHAP2(6) As Double
    Sub New(thisElement As ElementWrapper, elasticity As LittleMatrix, nodeCoordinates() As VectorDouble)
        Me.ThisElement = thisElement
        Me.Elasticity = elasticity
        B = New LittleMatrix(2, DofsPerNode * thisElement.Etype)

        BSAMP(BMEXI, BMETA, nodeCoordinates, thisElement)

    End Sub

    ''' <summary>
    ''' Both sizes use the stored element's Etype and ignore the argument.
    ''' </summary>
    Function NumberOfColumns(etype As Integer) As Integer
        Return DofsPerNode * ThisElement.Etype
    End Function

    Function NumberOfRows(etype As Integer) As Integer
        Return DofsPerNode * ThisElement.Etype
    End Function

    ''' <summary>
    ''' Weights for the six sampling points: SHAP1 is linear in xi between -1/sqrt(3) and 1/sqrt(3)
    ''' and quadratic in eta through 1, 0 and -1, while SHAP2 swaps the roles. Each weight is 1 at
    ''' its own point and 0 at the other five, e.g. SHAP1(1) at xi = -1/sqrt(3), eta = 1 is 0.25 * 2
    ''' * 1 * 2 = 1.
    ''' </summary>
    Private Sub SFRM(ByRef xi As Double, ByRef eta As Double, ByRef SHAP1() As Double, ByRef SHAP2() As Double)

        SHAP1(1) = 0.25 * (1.0 - xi * Math.Sqrt(3.0)) * eta * (1.0 + eta)
        SHAP1(2) = 0.5 * (1.0 - xi * Math.Sqrt(3.0)) * (1.0 - eta * eta)
        SHAP1(3) = 0.25 * (1.0 - xi * Math.Sqrt(3.0)) * eta * (eta - 1.0)
        SHAP1(4) = 0.25 * (1.0 + xi * Math.Sqrt(3.0)) * eta * (1.0 + eta)
        SHAP1(5) = 0.5 * (1.0 + xi * Math.Sqrt(3.0)) * (1.0 - eta * eta)
        SHAP1(6) = 0.25 * (1.0 + xi * Math.Sqrt(3.0)) * eta * (eta - 1.0)

        SHAP2(1) = 0.25 * (1.0 - eta * Math.Sqrt(3.0)) * xi * (1.0 + xi)
        SHAP2(2) = 0.5 * (1.0 - eta * Math.Sqrt(3.0)) * (1.0 - xi * xi)
        SHAP2(3) = 0.25 * (1.0 - eta * Math.Sqrt(3.0)) * xi * (xi - 1.0)
        SHAP2(4) = 0.25 * (1.0 + eta * Math.Sqrt(3.0)) * xi * (1.0 + xi)
        SHAP2(5) = 0.5 * (1.0 + eta * Math.Sqrt(3.0)) * (1.0 - xi * xi)
        SHAP2(6) = 0.25 * (1.0 + eta * Math.Sqrt(3.0)) * xi * (xi - 1.0)

    End Sub

    ''' <summary>
    ''' IPOSN arrives by value as the column just before a node's first entry, so the loop reads
    ''' that node's three columns. Row 1 of BMEAC blends the xi samples with SHAP1 and row 2 blends
    ''' the eta samples with SHAP2. The inverse Jacobian then turns these natural components into
    ''' the x and y rows of BSHEI.
    ''' </summary>
    Private Sub BMOTPB(ByRef BMEXI(,) As Double, ByRef BMETA(,) As Double, ByRef BSHEI(,) As Double, IPOSN As Integer, ByRef SHAP1() As Double, ByRef SHAP2() As Double, inverseJacobian As LittleMatrix)

        'For this subrutine, all the constant values for the given elem have been calculated
        'here we go from discrete values of BSHE to integration points BSHE
        Dim BMEAC(2, 3) As Double
        For K = 1 To 3
            BMEAC(1, K) = 0.0
            BMEAC(2, K) = 0.0

            IPOSN = IPOSN + 1

            For J = 1 To 6

                BMEAC(1, K) += BMEXI(J, IPOSN) * SHAP1(J)
                BMEAC(2, K) += BMETA(J, IPOSN) * SHAP2(J)
            Next

        Next

        BSHEI(1, 1) = inverseJacobian(1, 1) * BMEAC(1, 1) + inverseJacobian(1, 2) * BMEAC(2, 1)
        BSHEI(1, 2) = inverseJacobian(1, 1) * BMEAC(1, 2) + inverseJacobian(1, 2) * BMEAC(2, 2)
        BSHEI(1, 3) = inverseJacobian(1, 1) * BMEAC(1, 3) + inverseJacobian(1, 2) * BMEAC(2, 3)

        BSHEI(2, 1) = inverseJacobian(2, 1) * BMEAC(1, 1) + inverseJacobian(2, 2) * BMEAC(2, 1)
        BSHEI(2, 2) = inverseJacobian(2, 1) * BMEAC(1, 2) + inverseJacobian(2, 2) * BMEAC(2, 2)
        BSHEI(2, 3) = inverseJacobian(2, 1) * BMEAC(1, 3) + inverseJacobian(2, 2) * BMEAC(2, 3)

    End Sub

    ''' <summary>
    ''' Fills BMEXI and BMETA for the node coordinates given to the constructor; the two loops
    ''' repeat the same steps and differ only in the sampling points and the Jacobian row used.
    ''' </summary>
    Private Sub BSAMP(ByRef BMEXI(,) As Double, ByRef BMETA(,) As Double, ByRef nodeCoordinates() As VectorDouble, thisElement As ElementWrapper)

        Dim RI As Double
        Dim SI As Double

        'First of all obtain the strains AT EACH VECOR points
        Dim SFDV1(9), SFDV2(9) As Double
        Dim JINV As LittleMatrix
        Dim JAC1 As LittleMatrix
        Dim BSHEI(,) As Double
        Dim h1(9) As Double
        Dim nelx = thisElement.ETYPE

        'FOR THE GAUSS POINT XI
        Dim RR, SS As Double
        Dim JJJ, KKK As Integer
        Dim ZERO As Double
        ' Point order must match the weights in SFRM: points 1 to 3 lie at xi = -1/sqrt(3) and
        ' points 4 to 6 at +1/sqrt(3), each with eta 1, 0, -1 in turn.
        For JJJ = 1 To 6
            Select Case JJJ
                Case 1
                    RI = -1.0 / Math.Sqrt(3.0)
                    SI = 1.0
                Case 2
                    RI = -1.0 / Math.Sqrt(3.0)
                    SI = 0.0
                Case 3
                    RI = -1.0 / Math.Sqrt(3.0)
                    SI = -1.0
                Case 4
                    RI = 1.0 / Math.Sqrt(3.0)
                    SI = 1.0
                Case 5
                    RI = 1.0 / Math.Sqrt(3.0)
                    SI = 0.0
                Case 6
                    RI = 1.0 / Math.Sqrt(3.0)
                    SI = -1.0
            End Select
            ' The element routines take parameters from 0 to 1, so -1/sqrt(3) becomes (1 - 0.577)
            ' / 2, about 0.211.
            RR = (RI + 1) / 2.0
            SS = (SI + 1) / 2.0

            thisElement.ShapeFunctionDerivatives(RR, SS, 0.0, SFDV1, SFDV2, Nothing)
            ZERO = 0.0

            ElementMatrices.Jacobian2D(SFDV1, SFDV2, ZERO, nodeCoordinates, nelx, JINV, thisElement.ElemId, JAC1)


            BSHEI = ElementMatrices.ShellStrainDisplacementComponents(SFDV1, SFDV2, nelx, JINV)
            thisElement.ShapeFunctions(RR, SS, 0.0, h1)

            For JJ = 1 To nelx
                KKK = (JJ - 1) * 3
                ' Jacobian row 1 projects the x and y derivative terms and the -H terms back onto
                ' the xi direction.
                BMEXI(JJJ, KKK + 1) = JAC1(1, 1) * BSHEI(1, JJ) + JAC1(1, 2) * BSHEI(2, JJ)
                BMEXI(JJJ, KKK + 2) = JAC1(1, 1) * (-H1(JJ))
                BMEXI(JJJ, KKK + 3) = JAC1(1, 2) * (-H1(JJ))
            Next

        Next

        'FOR THE GAUSS POINTS ETA
        Dim J As Integer
        ' Here eta is fixed at -1/sqrt(3) or +1/sqrt(3) and xi runs 1, 0, -1, the order SHAP2
        ' expects.
        For J = 1 To 6
            Select Case J
                Case 1
                    SI = -1.0 / Math.Sqrt(3.0)
                    RI = 1.0
                Case 2
                    SI = -1.0 / Math.Sqrt(3.0)
                    RI = 0.0
                Case 3
                    SI = -1.0 / Math.Sqrt(3.0)
                    RI = -1.0
                Case 4
                    SI = 1.0 / Math.Sqrt(3.0)
                    RI = 1.0
                Case 5
                    SI = 1.0 / Math.Sqrt(3.0)
                    RI = 0.0
                Case 6
                    SI = 1.0 / Math.Sqrt(3.0)
                    RI = -1.0
            End Select
            RR = (RI + 1) / 2.0
            SS = (SI + 1) / 2.0

            thisElement.ShapeFunctionDerivatives(RR, SS, 0.0, SFDV1, SFDV2, Nothing)
            ZERO = 0.0

            ElementMatrices.Jacobian2D(SFDV1, SFDV2, ZERO, nodeCoordinates, nelx, JINV, thisElement.ElemId, JAC1)

            BSHEI = ElementMatrices.ShellStrainDisplacementComponents(SFDV1, SFDV2, nelx, JINV)
            thisElement.ShapeFunctions(RR, SS, 0.0, h1)

            For JJ = 1 To nelx
                KKK = (JJ - 1) * 3
                ' Same projection with Jacobian row 2, giving the eta-direction component.
                BMETA(J, KKK + 1) = JAC1(2, 1) * BSHEI(1, JJ) + JAC1(2, 2) * BSHEI(2, JJ)
                BMETA(J, KKK + 2) = JAC1(2, 1) * (-H1(JJ))
                BMETA(J, KKK + 3) = JAC1(2, 2) * (-H1(JJ))
            Next

        Next

    End Sub

    Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim XX1, SS1 As Double
        XX1 = 2.0 * R - 1.0 'converting R,S Gauss points to XI, ETA Gauss Points
        SS1 = 2.0 * S - 1.0
        SFRM(XX1, SS1, SHAP1, SHAP2)

        ' Node nn reads and writes the three columns starting after offset (nn - 1) * 3.
        For nn = 1 To ThisElement.Etype
            BMOTPB(BMEXI, BMETA, BSHE, (nn - 1) * 3, SHAP1, SHAP2, inverseJacobian)

            'Note : The minus sign below are correct, it is nessary to keep shear 
            ' force consitent with bending moment 
            B(1, (nn - 1) * DofsPerNode + 1) = BSHE(1, 1)
            B(1, (nn - 1) * DofsPerNode + 2) = -BSHE(1, 2)
            B(1, (nn - 1) * DofsPerNode + 3) = BSHE(1, 3)

            B(2, (nn - 1) * DofsPerNode + 1) = BSHE(2, 1)
            B(2, (nn - 1) * DofsPerNode + 2) = -BSHE(2, 2)
            B(2, (nn - 1) * DofsPerNode + 3) = BSHE(2, 3)

        Next

        ' Temp is B transposed times the 2-by-2 Elasticity; multiplying by B gives the square 3 *
        ' Etype result.
        Dim Temp As New LittleMatrix(DofsPerNode * ThisElement.Etype, 2)
        Temp.MatrixMatrixMultiply(B, Elasticity, 1.0, True, False)
        Dim Expr = New LittleMatrix(DofsPerNode * ThisElement.Etype, DofsPerNode * ThisElement.Etype)
        Expr.MatrixMatrixMultiply(Temp, B, 1.0, False, False)
        Return Expr
    End Function

End Class
