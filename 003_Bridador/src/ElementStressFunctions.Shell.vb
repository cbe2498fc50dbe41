Partial Friend Class ElementStressFunctions

    ''' <summary>
    ''' Membrane strain of a shell at (R, S) in its local plane, 1-based: 11, 22 and the engineering
    ''' shear 12. Displacements and coordinates are in the local plane (X, Y). The thermal strain
    ''' alpha·dT, with dT interpolated from the node temperature differences, is taken off the two
    ''' direct strains.
    ''' </summary>
    Public Shared Function ShellMembraneStrainOnePoint(thisElement As ElementWrapper, nodeDisplacements() As VectorDouble, R As Double, S As Double,
                                                       nodeCoordinatesLocal() As VectorDouble, thermalExpansionU As Double, thermalExpansionV As Double,
                                                       localNodeTempDiffs() As Double) As Double()
        Dim NR(9), NS(9), NT(9), N(9) As Double
        thisElement.ShapeFunctionDerivatives(R, S, 0.0, NR, NS, NT)
        thisElement.ShapeFunctions(R, S, 0.0, N)
        Dim jacobianDet As Double
        Dim inverseJacobian As LittleMatrix = Nothing
        ElementMatrices.Jacobian2D(NR, NS, jacobianDet, nodeCoordinatesLocal, thisElement.Etype, inverseJacobian, thisElement.ElemId)

        Dim strain(3) As Double
        Dim temperatureDiff As Double = 0
        For i = 1 To thisElement.Etype
            Dim dNdx As Double = inverseJacobian(1, 1) * NR(i) + inverseJacobian(1, 2) * NS(i)
            Dim dNdy As Double = inverseJacobian(2, 1) * NR(i) + inverseJacobian(2, 2) * NS(i)
            strain(1) += dNdx * nodeDisplacements(i).X
            strain(2) += dNdy * nodeDisplacements(i).Y
            strain(3) += dNdy * nodeDisplacements(i).X + dNdx * nodeDisplacements(i).Y
            If localNodeTempDiffs IsNot Nothing Then temperatureDiff += N(i) * localNodeTempDiffs(i)
        Next
        strain(1) -= thermalExpansionU * temperatureDiff
        strain(2) -= thermalExpansionV * temperatureDiff
        Return strain
    End Function

End Class
