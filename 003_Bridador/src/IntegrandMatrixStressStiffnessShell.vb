''' <summary>
''' Builds the stress-stiffness integrand of a shell at one integration point as an Etype-by-Etype
''' matrix. The constructor keeps the element, nodal displacements, local node coordinates, node
''' temperature differences and material constants. Value then takes the local x and y
''' shape-function derivatives and gets membrane strains from the displacements. It turns those
''' strains into membrane forces and places that 2-by-2 force tensor between the transposed and
''' plain derivative matrix.
''' </summary>
Class IntegrandMatrixStressStiffnessShell
    Implements IIntegrandMatrix

    Private ThisElement As ElementWrapper
    Private NodeDisplacements() As VectorDouble

    Private MembraneQ As LittleMatrix
    Private ThermalExpansionU As Double
    Private ThermalExpansionV As Double
    Private LocalNodeTempDiffs() As Double
    Private NodeCoordinatesLocal() As VectorDouble

    Dim Thickness As Double
    Sub New(thisElement As ElementWrapper, nodeDisplacements() As VectorDouble, ByRef localNodeTempDiffs() As Double, nodeCoordinatesLocal() As VectorDouble)
        Me.ThisElement = thisElement
        Me.NodeDisplacements = nodeDisplacements
        Me.LocalNodeTempDiffs = localNodeTempDiffs
        Me.NodeCoordinatesLocal = nodeCoordinatesLocal
        Dim stiff = thisElement.Material.ShellStiffness(thisElement.ShellOffset)

        ' Dividing by thickness here and multiplying the stresses by Thickness in Value cancel
        ' out, so the forces equal MembraneMatrix times strain; a zero thickness gives non-finite
        ' entries.
        MembraneQ = stiff.MembraneMatrix.times(1.0 / thisElement.Material.CalcProp(MaterialProp.Thickness))
        Thickness = thisElement.Material.CalcProp(MaterialProp.Thickness)
        ThermalExpansionU = thisElement.Material.Prop(MaterialProp.ThermalExpansionCoeff)
        ThermalExpansionV = thisElement.Material.Prop(MaterialProp.ThermalExpansionCoeff)

    End Sub


    Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value

        ' Row 1 holds each node's x derivative and row 2 its y derivative, mapped from the R and S
        ' derivatives through the inverse Jacobian.
        Dim Y As New LittleMatrix(2, ThisElement.Etype)

        For i = 1 To ThisElement.Etype
            Y(1, i) = inverseJacobian(1, 1) * NR(i) + inverseJacobian(1, 2) * NS(i)
            Y(2, i) = inverseJacobian(2, 1) * NR(i) + inverseJacobian(2, 2) * NS(i)
        Next

        Dim StrainMembrane() As Double = ElementStressFunctions.ShellMembraneStrainOnePoint(ThisElement, NodeDisplacements, R, S, NodeCoordinatesLocal, ThermalExpansionU, ThermalExpansionV, LocalNodeTempDiffs)

        Dim StressMembrane(3) As Double
        MembraneQ.TimesVector(StrainMembrane(1), StrainMembrane(2), StrainMembrane(3), StressMembrane(1), StressMembrane(2), StressMembrane(3))

        ' Symmetric force tensor: the normal forces sit on the diagonal and the third component,
        ' shear, sits off it.
        Dim TempMemb As New LittleMatrix(2, 2)
        TempMemb(1, 1) = StressMembrane(1) * Thickness
        TempMemb(1, 2) = StressMembrane(3) * Thickness
        TempMemb(2, 1) = StressMembrane(3) * Thickness
        TempMemb(2, 2) = StressMembrane(2) * Thickness


        Dim Temp As New LittleMatrix(ThisElement.Etype, 2)

        ' Temp is Y transposed times the force tensor, Etype by 2; the next product with Y gives
        ' the square result.
        Temp.MatrixMatrixMultiply(Y, TempMemb, 1.0, True, False)

        Dim Expr As New LittleMatrix(ThisElement.Etype, ThisElement.Etype)

        Expr.MatrixMatrixMultiply(Temp, Y, 1.0, False, False)

        Return Expr
    End Function

    Function NumberOfColumns(etype As Integer) As Integer
        Return etype
    End Function

    Function NumberOfRows(etype As Integer) As Integer

        Return etype
    End Function
End Class
