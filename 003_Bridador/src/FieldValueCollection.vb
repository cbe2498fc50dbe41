' Turns element results into derived quantities for the field-value collection, whose Items
' dictionary maps each FieldValueType to its FieldValueClass. The shell and membrane helpers build
' a strain-displacement matrix from shape-function derivatives and SH_Jacobian, then multiply it
' into per-node PL values to get strains at nodes or Gauss points. BuildStressStiffnessMatrices
' first initialises per-element storage in CommonCode.Project. For each qualifying element it then
' gets Gauss-point stresses, lets GenerateStressStiffness integrate a node-by-node matrix, and
' copies that matrix out. GradOfFieldValue differentiates a nodal scalar field at each element
' node, and the general region averages nodal values per item and rebuilds vector magnitudes from
' their components.
Imports System.Math
Imports Bridador.CommonCode.Results
Imports CommonCode.Drawing

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    'This class is a collection of fielddataSets.

    Dim Items As ArrayDictionary(Of FieldValueClass)

#Region "Stress Stiffness related"
    ''' <summary>
    ''' Calculates the plate strains at the Gauss points of ThisElement.
    ''' </summary>
    Private Function SH_MINDLINPlateStrainAtGaussPoints(ByVal ThisElement As ElementWrapper, ByRef PL(,) As Double, ByRef EType As Integer, ByRef X() As Double, ByRef Y() As Double) As Double(,)
        'This is because there are no stresses for nodes so we will reduce the complexity by storing it in a simple 2d array
        Const MEMBRANEXX As Integer = 1, MEMBRANEYY As Integer = 2, MEMBRANEXY As Integer = 3, BENDINGXX As Integer = 4, BENDINGYY As Integer = 5

        Dim Count As Integer
        Dim GaussPointCount As Integer
        Dim SplineOrderMatrix(,) As Double
        Dim R As Double
        Dim S As Double

        ' Rows 1 to 5 follow the constants above and columns are Gauss points numbered from 1; row
        ' 0 and column 0 are never written and stay zero.
        Dim StrainAtGaussPoints(5, ThisElement.NumberOfGaussianPoints(False, False)) As Double

        Dim JacobianMatrix(2, 2) As Double
        Dim InverseJacobianMatrix(2, 2) As Double
        ' Rows 1 and 2 hold, per element node, the two derivative terms filled by
        ' SH_StrainDisplacementComponents; the column bound of 9 means EType may not exceed nine
        ' nodes.
        Dim StrainDisplaceCunctionMatrix(2, 9) As Double 'change to 9 for quadratic shape elements(9 for quadratic)
        Dim Determinant As Double
        ' Only indices 1 to 6 are used: 1 to 3 hold row 1 of the strain-displacement matrix times
        ' PL rows 1 to 3, and 4 to 6 hold row 2 times the same PL rows.
        Dim TempStrain(6) As Double 'an arbitrary seven to store the final solutions

        Dim dNdR(9) As Double
        Dim dNdS(9) As Double

        'find spline order
        ReDim SplineOrderMatrix(2, 2) 'as spline order could change work it out for different shape
        ' Each Gauss point is handled on its own; the only state carried from one iteration to the
        ' next is the result array.
        For GaussPointCount = 1 To ThisElement.NumberOfGaussianPoints(False, False)

            ' The same False, False arguments select the Gauss point set for R, S and the point
            ' count, so all three stay consistent.
            R = ThisElement.GP_R(GaussPointCount, False, False)
            S = ThisElement.GP_S(GaussPointCount, False, False)

            'create the DNDR and DNDS Matrices
            ThisElement.ShapeFunctionDerivatives(R, S, 0, dNdS, dNdR, Nothing, 0)
            ' The Jacobian is rebuilt at every point because the derivatives change with R and S.
            SH_Jacobian(dNdS, dNdR, Determinant, X, Y, EType, JacobianMatrix, InverseJacobianMatrix,
                        ThisElement.ElemId)

            ' Converts the derivatives into the two per-node rows using the JacobianMatrix
            ' SH_Jacobian has just produced, so this call must come after it.
            SH_StrainDisplacementComponents(StrainDisplaceCunctionMatrix, dNdS, dNdR, EType, JacobianMatrix)
            ' TempStrain is built up by addition, so it is zeroed at every Gauss point; without
            ' this, the sums of earlier points would carry into later ones.
            Array.Clear(TempStrain, 0, TempStrain.Length)
            'StrainDisplaceCunctionMatrix(3, 3*EType) in Lagrange shape element this will change in quatratic element
            For Count = 1 To EType 'EType is the total number of nodes in the element
                ' Column Count of PL is the node and its rows 1 to 3 are that node's three values;
                ' with EType 4, for example, each TempStrain entry sums four products.
                TempStrain(1) = TempStrain(1) + StrainDisplaceCunctionMatrix(1, Count) * PL(1, Count)
                TempStrain(2) = TempStrain(2) + StrainDisplaceCunctionMatrix(1, Count) * PL(2, Count)
                TempStrain(3) = TempStrain(3) + StrainDisplaceCunctionMatrix(1, Count) * PL(3, Count)
                TempStrain(4) = TempStrain(4) + StrainDisplaceCunctionMatrix(2, Count) * PL(1, Count)
                TempStrain(5) = TempStrain(5) + StrainDisplaceCunctionMatrix(2, Count) * PL(2, Count)
                TempStrain(6) = TempStrain(6) + StrainDisplaceCunctionMatrix(2, Count) * PL(3, Count)
            Next Count

            'Assign the value to Strain Matrix
            StrainAtGaussPoints(MEMBRANEXX, GaussPointCount) = TempStrain(2)
            ' XX and YY each take a single mixed product, while XY adds the two remaining mixed
            ' products, so a change to PL's row order shifts all three membrane entries.
            StrainAtGaussPoints(MEMBRANEYY, GaussPointCount) = TempStrain(6)
            StrainAtGaussPoints(MEMBRANEXY, GaussPointCount) = TempStrain(3) + TempStrain(5)

            ' The bending entries add a PL value to a row-1 or row-2 sum; that PL value is read at
            ' the column equal to the Gauss point number, so PL needs at least as many columns as
            ' there are Gauss points.
            StrainAtGaussPoints(BENDINGXX, GaussPointCount) = TempStrain(1) + PL(2, GaussPointCount)
            StrainAtGaussPoints(BENDINGYY, GaussPointCount) = TempStrain(4) + PL(3, GaussPointCount)

        Next GaussPointCount
        ' The caller receives the whole 0-based array and must read from index 1.
        Return StrainAtGaussPoints
    End Function

    ''' <summary>
    ''' Calculates the strain (not strain energy or stress) at the nodes of an element with multiple degrees of freedom for mechanical, thermal, and coupled thermal-mechanical analysis
    ''' </summary>
    Private Function SH_MembraneStrain(ByVal ThisElement As ElementWrapper, ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef PL() As Double, X() As Double, Y() As Double, temperatures() As Double) As Double(,)
        ' Row 1 holds x terms in odd columns, row 2 y terms in even columns, and row 3 both terms
        ' swapped. Columns 2n−1 and 2n belong to node n, so 24 columns allow twelve nodes. Entries
        ' never written stay zero, which lets the later sum run over every column of each row.
        Dim StrainDisplaceCunctionMatrix(4, 24) As Double

        ' These receive the first and second derivatives from ShapeFunctionDerivatives, indexed by
        ' node from 1; size 9 allows up to nine nodes.
        Dim StrainTemp(9) As Double
        Dim StrainSHTemp(9) As Double

        Dim NodeCount As Integer
        Dim R As Double
        Dim S As Double

        ' Rows 1 and 2 start from the X and Y expansion terms and row 3 from zero; there is one
        ' column per element node.
        Dim StrainAtNodes(3, ThisElement.EType) As Double

        Dim JacobianMatrix(2, 2) As Double
        Dim InverseJacobianMatrix(2, 2) As Double


        Dim Determinant As Double
        Dim Count As Integer
        ' This is the mean of the element's nodal temperatures and is applied at every node; for
        ' example, 10, 20 and 30 on three nodes give 20.
        Dim TotalTemperature As Double = 0

        For NodeCount = 1 To ThisElement.EType
            ' Dividing each term by EType makes the sum the mean; temperatures must have entries 1
            ' to EType.
            TotalTemperature += temperatures(NodeCount) / ThisElement.EType
        Next

        ' The strain is evaluated at each node's own R and S location, not carried over from Gauss
        ' points.
        For NodeCount = 1 To ThisElement.EType
            R = ThisElement.Node_R(NodeCount)
            S = ThisElement.Node_S(NodeCount)

            ThisElement.ShapeFunctionDerivatives(R, S, 0, StrainSHTemp, StrainTemp, Nothing, 0)
            ' JacobianMatrix is recomputed per node because the derivatives depend on R and S.
            SH_Jacobian(StrainSHTemp, StrainTemp, Determinant, X, Y, ThisElement.EType, JacobianMatrix, InverseJacobianMatrix,
                        ThisElement.ElemId)


            ' For node Count, the x term lands in column 2·Count−1 and the y term in 2·Count, so
            ' node 3 fills columns 5 and 6. Row 3 takes the y term under the first column and the
            ' x term under the second, so both components feed the third strain.
            For Count = 1 To ThisElement.EType
                StrainDisplaceCunctionMatrix(1, ((Count - 1) * 2) + 1) = JacobianMatrix(1, 1) * StrainSHTemp(Count) +
                                                                        JacobianMatrix(1, 2) * StrainTemp(Count)
                StrainDisplaceCunctionMatrix(2, ((Count - 1) * 2) + 2) = JacobianMatrix(2, 1) * StrainSHTemp(Count) +
                                                                            JacobianMatrix(2, 2) * StrainTemp(Count)
                StrainDisplaceCunctionMatrix(3, ((Count - 1) * 2) + 1) = StrainDisplaceCunctionMatrix(2, ((Count - 1) * 2) + 2)
                StrainDisplaceCunctionMatrix(3, ((Count - 1) * 2) + 2) = StrainDisplaceCunctionMatrix(1, ((Count - 1) * 2) + 1)
            Next Count

            'Subtract the free expansion
            StrainAtNodes(1, NodeCount) = -EXPANX * TotalTemperature
            ' Together with the X line above, this starts each strain from the negated expansion
            ' coefficient times the mean temperature; EXPANX 1E-5 with a mean of 20 gives −2E-4
            ' before any PL terms are added.
            StrainAtNodes(2, NodeCount) = -EXPANY * TotalTemperature
            ' The third row gets no expansion term, so it starts at zero.
            StrainAtNodes(3, NodeCount) = 0

            'then add the other values
            For Count = 1 To 2 * (ThisElement.EType)
                ' PL is read in the same interleaved order as the columns, two entries per node,
                ' so it needs indices 1 to 2·EType. Row 1 is zero in even columns and row 2 in odd
                ' ones, so each row picks up only its own component.
                StrainAtNodes(1, NodeCount) += StrainDisplaceCunctionMatrix(1, Count) * PL(Count)
                StrainAtNodes(2, NodeCount) += StrainDisplaceCunctionMatrix(2, Count) * PL(Count)
                StrainAtNodes(3, NodeCount) += StrainDisplaceCunctionMatrix(3, Count) * PL(Count)
            Next
        Next NodeCount

        ' The columns of the returned array are nodes 1 to EType; row 0 and column 0 stay zero.
        Return StrainAtNodes
    End Function

    ''' <summary>
    ''' Calculates the strain (not strain energy or stress) at the Gauss points of an element with multiple degrees of freedom for mechanical, thermal, and coupled thermal-mechanical analysis
    ''' </summary>
    Private Function SH_MembraneStrainAtGaussPoints(ByVal ThisElement As ElementWrapper, ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef PL() As Double, X() As Double, Y() As Double, temperatures() As Double) As Double(,)
        ' The column layout is the same as in SH_MembraneStrain: node n owns columns 2n−1 and 2n,
        ' and unwritten entries stay zero.
        Dim StrainDisplaceCunctionMatrix(4, 24) As Double

        Dim StrainTemp(9) As Double
        Dim StrainSHTemp(9) As Double

        Dim NodeCount As Integer
        Dim R As Double
        Dim S As Double

        ' There is one column per Gauss point rather than per node, although the name says nodes;
        ' the rows match the nodal version.
        Dim StrainAtNodes(3, ThisElement.NumberOfGaussianPoints(False, False)) As Double

        Dim JacobianMatrix(2, 2) As Double
        Dim InverseJacobianMatrix(2, 2) As Double

        Dim Determinant As Double
        Dim Count As Integer
        ' The temperature is still averaged over the element nodes, so every Gauss point gets the
        ' same expansion correction.
        Dim TotalTemperature As Double = 0

        For NodeCount = 1 To ThisElement.EType
            TotalTemperature += temperatures(NodeCount) / ThisElement.EType
        Next

        ' NodeCount counts Gauss points here; only the source of R and S differs from
        ' SH_MembraneStrain.
        For NodeCount = 1 To ThisElement.NumberOfGaussianPoints(False, False)

            R = ThisElement.GP_R(NodeCount, False, False)
            S = ThisElement.GP_S(NodeCount, False, False)

            ThisElement.ShapeFunctionDerivatives(R, S, 0, StrainSHTemp, StrainTemp, Nothing, 0)
            SH_Jacobian(StrainSHTemp, StrainTemp, Determinant, X, Y, ThisElement.EType, JacobianMatrix, InverseJacobianMatrix,
                        ThisElement.ElemId)

            ' Entries are overwritten at the same positions for every point, so the matrix needs
            ' no clearing between points.
            For Count = 1 To ThisElement.EType
                StrainDisplaceCunctionMatrix(1, ((Count - 1) * 2) + 1) = JacobianMatrix(1, 1) * StrainSHTemp(Count) +
                                                                        JacobianMatrix(1, 2) * StrainTemp(Count)
                StrainDisplaceCunctionMatrix(2, ((Count - 1) * 2) + 2) = JacobianMatrix(2, 1) * StrainSHTemp(Count) +
                                                                            JacobianMatrix(2, 2) * StrainTemp(Count)
                StrainDisplaceCunctionMatrix(3, ((Count - 1) * 2) + 1) = StrainDisplaceCunctionMatrix(2, ((Count - 1) * 2) + 2)
                StrainDisplaceCunctionMatrix(3, ((Count - 1) * 2) + 2) = StrainDisplaceCunctionMatrix(1, ((Count - 1) * 2) + 1)
            Next Count

            'Subtract the free expansion
            StrainAtNodes(1, NodeCount) = -EXPANX * TotalTemperature
            ' The start value is the same as in the nodal version; EXPANY 2E-5 with a mean of 50
            ' gives −1E-3 in row 2.
            StrainAtNodes(2, NodeCount) = -EXPANY * TotalTemperature
            StrainAtNodes(3, NodeCount) = 0

            'then add the other values
            For Count = 1 To 2 * (ThisElement.EType)
                ' Accumulates over PL entries 1 to 2·EType; the result goes into the column of the
                ' current Gauss point.
                StrainAtNodes(1, NodeCount) += StrainDisplaceCunctionMatrix(1, Count) * PL(Count)
                StrainAtNodes(2, NodeCount) += StrainDisplaceCunctionMatrix(2, Count) * PL(Count)
                StrainAtNodes(3, NodeCount) += StrainDisplaceCunctionMatrix(3, Count) * PL(Count)
            Next
        Next NodeCount

        Return StrainAtNodes
    End Function


    ''' <summary>
    ''' Fills CommonCode.Project with one EType-by-EType matrix per element, built from Gauss-point
    ''' stresses for volume and flat elements and from element forces for LINE2.
    ''' </summary>
    Private Sub BuildStressStiffnessMatrices(model As ModelData, thermalStrainTemperatures As LoadableThermalStrain)
        Dim thisElement As ElementWrapper
        Dim mat_stress_array(,) As Double
        Dim elemcount As Integer
        Dim inode As Integer
        Dim jnode As Integer
        Dim GPStresses As FieldValuesAtPoints

        ' The store must be sized for all NEGESGlobal elements before the loop writes into it;
        ' elements skipped by the shape test below keep whatever this initialisation leaves.
        CommonCode.Project.InitializeStressStiffness(model.NEGESGlobal)

        'Loop over the elements
        For elemcount = 1 To model.NEGESGlobal
            thisElement = model.element(elemcount)
            ' ReDim without Preserve gives each element a fresh all-zero matrix, which
            ' GenerateStressStiffness relies on because it only adds to or sets entries.
            ReDim mat_stress_array(thisElement.EType, thisElement.EType)

            ' Only volume elements and the LINE2, QUAD8 and TRI6 shapes get a matrix; every other
            ' shape skips the whole body.
            If thisElement.IsVolume() Or thisElement.Shape = ShapeType.LINE2 Or thisElement.Shape = ShapeType.QUAD8 Or
                thisElement.Shape = ShapeType.TRI6 Then
                ' Gauss-point stresses are used only by the volume and flat branches of
                ' GenerateStressStiffness; the LINE2 branch reads element forces instead.
                If thisElement.IsVolume() Or thisElement.IsFlat Then
                    GPStresses = GPMechanicalStress(thisElement.Material, thisElement, thermalStrainTemperatures)
                End If
                ' The element is passed both by index, for the LINE2 force lookup, and as a
                ' wrapper, for its geometry.
                GenerateStressStiffness(mat_stress_array, elemcount, model.element(elemcount), GPStresses)


                'end to end
                For inode = 1 To thisElement.EType
                    ' Copies the matrix one node pair at a time into the project store, using
                    ' 1-based indices.
                    For jnode = 1 To thisElement.EType
                        CommonCode.Project(elemcount, inode, jnode) = mat_stress_array(inode, jnode)
                    Next
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Adds the sum over Gauss points of weight × Jacobian determinant × (node a's global shape
    ''' gradient · stress · node b's gradient) into entry (a, b). For LINE2 only the two diagonal
    ''' entries are set. The caller must pass a zeroed matrix of at least EType by EType.
    ''' </summary>
    Private Sub GenerateStressStiffness(ByRef StressStiffness(,) As Double, ByVal EID As Integer, ByVal thisElement As ElementWrapper,
                                        ByVal GPStresses As FieldValuesAtPoints)
        If thisElement.IsVolume() Then
            Dim NumberOfDimensions As Integer = 3

            ' Row i holds derivatives along R, S or T and column j the X, Y or Z coordinate, so
            ' entry (1,2) is the sum of the R derivative times Y.
            Dim ShapeDerivativesBar(NumberOfDimensions, NumberOfDimensions) As Double

            Dim JacobianInverse(NumberOfDimensions, NumberOfDimensions) As Double
            Dim JacobianDeterminant As Double

            ' Row d, column n holds the derivative of node n's shape function along global axis d.
            Dim n_dof_nodes(NumberOfDimensions, thisElement.EType) As Double 'n_dof_nodes will be known as N

            Dim ShapeFunctionDerivativesGlobal(thisElement.EType, NumberOfDimensions) As Double 'table of Shape Function by non local Shape Differencial

            Dim BxN_Derivative(thisElement.EType, NumberOfDimensions) As Double
            Dim x_comp_stress As Double
            Dim ShapeFunctionDerivative_R(thisElement.EType) As Double
            Dim ShapeFunctionDerivative_S(thisElement.EType) As Double
            Dim ShapeFunctionDerivative_T(thisElement.EType) As Double
            Dim Temp1 As Double

            Dim X() As Double = thisElement.GetAllX()
            Dim Y() As Double = thisElement.GetAllY()
            Dim Z() As Double = thisElement.GetAllZ()

            Dim R As Double
            Dim S As Double
            Dim T As Double
            Dim WG As Double

            Dim gauss_point As Integer
            Dim local_node As Integer
            Dim jnode As Integer
            Dim row As Integer
            Dim col As Integer

            ' Integration runs over the element's Gauss points; the False, False arguments select
            ' the same point set for R, S, T and the weight.
            For gauss_point = 1 To thisElement.NumberOfGaussianPoints(False, False)
                'begin transforming displace to stresses
                R = thisElement.GP_R(gauss_point, False, False)
                S = thisElement.GP_S(gauss_point, False, False)
                T = thisElement.GP_T(gauss_point, False, False)

                ' ShapeFunctionDerivatives writes each node's R, S and T derivatives from index 1
                ' into the three arrays.
                thisElement.ShapeFunctionDerivatives(R, S, T, ShapeFunctionDerivative_R, ShapeFunctionDerivative_S, ShapeFunctionDerivative_T, 0)
                ' Cleared at every point because the loop below only adds to it.
                Array.Clear(ShapeDerivativesBar, 0, ShapeDerivativesBar.Length)

                'this part of code is essential to get the value of shape derivatives
                'and other Matrices Value
                For local_node = 1 To thisElement.EType
                    ShapeDerivativesBar(1, 1) = ShapeDerivativesBar(1, 1) + ShapeFunctionDerivative_R(local_node) * X(local_node)
                    ShapeDerivativesBar(2, 1) = ShapeDerivativesBar(2, 1) + ShapeFunctionDerivative_S(local_node) * X(local_node)
                    ShapeDerivativesBar(1, 2) = ShapeDerivativesBar(1, 2) + ShapeFunctionDerivative_R(local_node) * Y(local_node)
                    ShapeDerivativesBar(2, 2) = ShapeDerivativesBar(2, 2) + ShapeFunctionDerivative_S(local_node) * Y(local_node)
                    ShapeDerivativesBar(3, 1) = ShapeDerivativesBar(3, 1) + ShapeFunctionDerivative_T(local_node) * X(local_node)
                    ShapeDerivativesBar(3, 2) = ShapeDerivativesBar(3, 2) + ShapeFunctionDerivative_T(local_node) * Y(local_node)

                    ShapeDerivativesBar(1, 3) = ShapeDerivativesBar(1, 3) + ShapeFunctionDerivative_R(local_node) * Z(local_node)
                    ShapeDerivativesBar(2, 3) = ShapeDerivativesBar(2, 3) + ShapeFunctionDerivative_S(local_node) * Z(local_node)
                    ShapeDerivativesBar(3, 3) = ShapeDerivativesBar(3, 3) + ShapeFunctionDerivative_T(local_node) * Z(local_node)
                Next local_node

                'find it's determinant
                JacobianDeterminant = InvertAndDet3x3(ShapeDerivativesBar, JacobianInverse)

                ' Applies the inverse Jacobian to each node's natural derivatives to get
                ' derivatives along X, Y and Z.
                For local_node = 1 To thisElement.EType
                    n_dof_nodes(1, local_node) = JacobianInverse(1, 1) * ShapeFunctionDerivative_R(local_node) +
                                                JacobianInverse(1, 2) * ShapeFunctionDerivative_S(local_node) + JacobianInverse(1, 3) * ShapeFunctionDerivative_T(local_node)
                    n_dof_nodes(2, local_node) = JacobianInverse(2, 1) * ShapeFunctionDerivative_R(local_node) +
                                                JacobianInverse(2, 2) * ShapeFunctionDerivative_S(local_node) + JacobianInverse(2, 3) * ShapeFunctionDerivative_T(local_node)
                    n_dof_nodes(3, local_node) = JacobianInverse(3, 1) * ShapeFunctionDerivative_R(local_node) +
                                                JacobianInverse(3, 2) * ShapeFunctionDerivative_S(local_node) + JacobianInverse(3, 3) * ShapeFunctionDerivative_T(local_node)
                Next local_node

                'find it's transpose
                For local_node = 1 To NumberOfDimensions
                    ' The transpose has one row per node, so row n is node n's gradient vector.
                    For row = 1 To thisElement.EType
                        ShapeFunctionDerivativesGlobal(row, local_node) = n_dof_nodes(local_node, row)
                    Next row
                Next local_node

                'Do BxN derivative
                For row = 1 To thisElement.EType
                    ' Each row multiplies that node's gradient by the symmetric stress tensor
                    ' built from XX, YY, ZZ, XY, YZ and ZX at this point; column 1, for example,
                    ' is dN/dX·σXX + dN/dY·σXY + dN/dZ·σZX.
                    x_comp_stress = 0
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 1) * GPStresses(FieldValueType.StressXX, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 2) * GPStresses(FieldValueType.StressXY, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 3) * GPStresses(FieldValueType.StressZX, gauss_point)
                    BxN_Derivative(row, 1) = x_comp_stress

                    x_comp_stress = 0
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 1) * GPStresses(FieldValueType.StressXY, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 2) * GPStresses(FieldValueType.StressYY, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 3) * GPStresses(FieldValueType.StressYZ, gauss_point)
                    BxN_Derivative(row, 2) = x_comp_stress

                    x_comp_stress = 0
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 1) * GPStresses(FieldValueType.StressZX, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 2) * GPStresses(FieldValueType.StressYZ, gauss_point)
                    x_comp_stress = x_comp_stress + ShapeFunctionDerivativesGlobal(row, 3) * GPStresses(FieldValueType.StressZZ, gauss_point)
                    BxN_Derivative(row, 3) = x_comp_stress

                Next row

                ' The weight times the determinant turns the point value into its share of the
                ' volume integral.
                WG = thisElement.GaussWeight(gauss_point, False, False)

                ' Entry (a, b) adds the dot product of node a's stress-weighted gradient with node
                ' b's gradient; because the stress tensor is symmetric, the result is symmetric in
                ' a and b.
                For local_node = 1 To thisElement.EType
                    For jnode = 1 To thisElement.EType
                        Temp1 = 0
                        For col = 1 To NumberOfDimensions
                            Temp1 = Temp1 + BxN_Derivative(local_node, col) * n_dof_nodes(col, jnode)
                        Next col
                        StressStiffness(local_node, jnode) = StressStiffness(local_node, jnode) + WG * JacobianDeterminant * Temp1
                    Next jnode
                Next local_node
            Next gauss_point

        ElseIf thisElement.IsFlat() Then
            ' Flat elements work with two in-plane directions and the membrane stresses UU, VV and
            ' UV, scaled by the material thickness.
            Dim NumberOfDimensions As Integer = 2

            Dim InverseJacobianMatrix(NumberOfDimensions, NumberOfDimensions) As Double

            Dim ShapeFunctionDerivativesGlobal(thisElement.EType, NumberOfDimensions) As Double 'table of Shape Function by non local Shape Differential

            Dim Determinant As Double

            Dim ShapeDerivativesBar(NumberOfDimensions, NumberOfDimensions) As Double
            Dim ShapeFunctionDerivative_R(thisElement.EType) As Double
            Dim ShapeFunctionDerivative_S(thisElement.EType) As Double
            Dim ShapeFunctionDerivative_T(thisElement.EType) As Double

            Dim X() As Double = thisElement.GetAllX()
            Dim Y() As Double = thisElement.GetAllY()
            Dim Z() As Double = thisElement.GetAllZ()

            Dim R As Double
            Dim S As Double
            Dim WG As Double

            Dim gauss_point As Integer
            Dim local_node As Integer
            Dim jnode As Integer
            Dim row As Integer
            Dim col As Integer

            Dim n_dof_nodes(,) As Double 'n_dof_nodes will be known as N

            Dim X_Temp1 As Double

            Dim ThicknessCalcMatrix(thisElement.EType, NumberOfDimensions) As Double

            'find it's Jacobian
            Dim OrientationTransform(3, 3) As Double
            ' Sized once per element; every entry is overwritten at each Gauss point.
            ReDim n_dof_nodes(NumberOfDimensions, thisElement.EType)
            'Determine Orientation of Mesh Element... push for displacement data computation
            OrientationTransformMatrixShell(thisElement, OrientationTransform)
            ' Both calls run once per element before any Gauss point, so the X and Y used for the
            ' Jacobian are whatever SH_TRANSFM leaves in them.
            SH_TRANSFM(thisElement, X, Y, Z, OrientationTransform)

            For gauss_point = 1 To thisElement.NumberOfGaussianPoints(False, False)
                R = thisElement.GP_R(gauss_point, False, False)
                S = thisElement.GP_S(gauss_point, False, False)

                thisElement.ShapeFunctionDerivatives(R, S, 0, ShapeFunctionDerivative_R, ShapeFunctionDerivative_S, ShapeFunctionDerivative_T, 0)
                ' Cleared at every point because only additions follow.
                Array.Clear(ShapeDerivativesBar, 0, ShapeDerivativesBar.Length)

                'this part of code is essential to get the value of shape derivatives
                'and other Matrices Value
                For local_node = 1 To thisElement.EType
                    ' Only the R and S derivatives against X and Y enter the 2×2 Jacobian; T
                    ' derivatives and Z play no part here.
                    ShapeDerivativesBar(1, 1) = ShapeDerivativesBar(1, 1) + ShapeFunctionDerivative_R(local_node) * X(local_node)
                    ShapeDerivativesBar(2, 1) = ShapeDerivativesBar(2, 1) + ShapeFunctionDerivative_S(local_node) * X(local_node)
                    ShapeDerivativesBar(1, 2) = ShapeDerivativesBar(1, 2) + ShapeFunctionDerivative_R(local_node) * Y(local_node)
                    ShapeDerivativesBar(2, 2) = ShapeDerivativesBar(2, 2) + ShapeFunctionDerivative_S(local_node) * Y(local_node)
                Next local_node

                'find it's determinant
                Determinant = InvertAndDet2x2(ShapeDerivativesBar, InverseJacobianMatrix)

                ' The in-plane global derivatives come from the 2×2 inverse, one column per node.
                For local_node = 1 To thisElement.EType
                    n_dof_nodes(1, local_node) = InverseJacobianMatrix(1, 1) * ShapeFunctionDerivative_R(local_node) + InverseJacobianMatrix(1, 2) * ShapeFunctionDerivative_S(local_node)
                    n_dof_nodes(2, local_node) = InverseJacobianMatrix(2, 1) * ShapeFunctionDerivative_R(local_node) + InverseJacobianMatrix(2, 2) * ShapeFunctionDerivative_S(local_node)
                Next local_node

                'find it's transpose
                For local_node = 1 To NumberOfDimensions
                    For row = 1 To thisElement.EType
                        ShapeFunctionDerivativesGlobal(row, local_node) = n_dof_nodes(local_node, row)
                    Next row
                Next local_node

                'Do BxN derivative
                Dim thickness As Double = thisElement.Material.CalcThickNess
                ' Reset at every point; every entry is assigned below anyway.
                ReDim ThicknessCalcMatrix(thisElement.EType, NumberOfDimensions)
                'do bxD
                For row = 1 To thisElement.EType 'rows are horizontal lines are what we are interested in
                    ' Same pattern as the volume case in two dimensions: the node's in-plane
                    ' gradient times the membrane stress tensor, times thickness. Column 2, for
                    ' example, is (first derivative·σUV + second derivative·σVV)·t.
                    X_Temp1 = 0
                    X_Temp1 = X_Temp1 + ShapeFunctionDerivativesGlobal(row, 1) * GPStresses(FieldValueType.StressUU, gauss_point) * thickness
                    X_Temp1 = X_Temp1 + ShapeFunctionDerivativesGlobal(row, 2) * GPStresses(FieldValueType.StressUV, gauss_point) * thickness
                    ThicknessCalcMatrix(row, 1) = X_Temp1

                    X_Temp1 = 0
                    X_Temp1 = X_Temp1 + ShapeFunctionDerivativesGlobal(row, 1) * GPStresses(FieldValueType.StressUV, gauss_point) * thickness
                    X_Temp1 = X_Temp1 + ShapeFunctionDerivativesGlobal(row, 2) * GPStresses(FieldValueType.StressVV, gauss_point) * thickness
                    ThicknessCalcMatrix(row, 2) = X_Temp1
                Next row
                'Do DXN
                WG = thisElement.GaussWeight(gauss_point, False, False)
                ' Weighted by the Gauss weight and the 2×2 determinant; the thickness factor above
                ' supplies the third dimension of the integral.
                For local_node = 1 To thisElement.EType
                    For jnode = 1 To thisElement.EType
                        X_Temp1 = 0
                        For col = 1 To NumberOfDimensions
                            X_Temp1 = X_Temp1 + ThicknessCalcMatrix(local_node, col) * n_dof_nodes(col, jnode)
                        Next col
                        StressStiffness(local_node, jnode) = StressStiffness(local_node, jnode) + WG * Determinant * X_Temp1
                    Next jnode
                Next local_node
            Next gauss_point
        ElseIf thisElement.Shape = ShapeType.LINE2 Then
            ' A LINE2 element gets only diagonal entries, taken from the element's ForceTensile
            ' value at positions 1 and 2; the off-diagonal entries keep the caller's zeros.
            StressStiffness(1, 1) = Me.ElementValue(FieldValueType.ForceTensile, EID, 1)
            StressStiffness(2, 2) = Me.ElementValue(FieldValueType.ForceTensile, EID, 2)
        End If

    End Sub

#End Region


#Region "GradOfFieldValue"
    ''' <summary>
    ''' This function returns the gradient of the field value at each node of the element,
    ''' optionally multiplied by a matrix of factors.
    ''' </summary>
    ''' <param name="matrixFactor">The factors of value, eg the conductivity matrix. These are the factors of the field derivatives which results in Heat Flux for example. Nothing to leave the gradient as it is.</param>
    ''' <param name="FieldValuesOnNodes">The value of the field at the nodes, indexed by node, which are needed to find the field derivatives (gradient).</param>
    Private Sub GradOfFieldValue(ByVal Thiselement As ElementWrapper, ByRef gradX() As Double, ByRef gradY() As Double, ByRef gradZ() As Double, material As MaterialWrapper,
                             analysisType As AnalysisTypeType, is3d As Boolean, matrixFactor As LittleMatrix, FieldValuesOnNodes() As Double)

        ' 3×3 arrays are used for every element; flat elements pass them to the 2×2 routine
        ' instead.
        Dim JacobianMatrix(3, 3) As Double
        Dim InverseJacobianMatrix(3, 3) As Double
        Dim Determinant As Double
        Dim eType As Integer
        Dim shaperderR() As Double
        Dim shaperderS() As Double
        Dim shaperderT() As Double

        ' These local coordinate buffers take indices up to 20, so EType must not exceed 20.
        Dim X(20) As Double
        Dim Y(20) As Double

        Dim R1 As Double
        Dim S1 As Double
        Dim T1 As Double

        Dim LocNode As Integer
        Dim XYZ As Integer

        Dim OrientationTransform(3, 3) As Double

        ' The derivative arrays are sized by this element's node count and reused for every node.
        eType = Thiselement.EType
        ReDim shaperderR(eType)
        ReDim shaperderS(eType)
        ReDim shaperderT(eType)

        ' In a 3D model, flat elements are first projected onto their own plane: each node's X and
        ' Y become dot products of its global position with columns 1 and 2 of
        ' OrientationTransform.
        If Thiselement.IsFlat() And is3d Then
            'Determine Orientation of Mesh Element... push for displacement data computation
            OrientationTransformMatrixShell(Thiselement, OrientationTransform)
            For LocNode = 1 To Thiselement.EType
                X(LocNode) = OrientationTransform(1, 1) * Thiselement.GetX(LocNode) + OrientationTransform(2, 1) * Thiselement.GetY(LocNode) + OrientationTransform(3, 1) * Thiselement.GetZ(LocNode)
                Y(LocNode) = OrientationTransform(1, 2) * Thiselement.GetX(LocNode) + OrientationTransform(2, 2) * Thiselement.GetY(LocNode) + OrientationTransform(3, 2) * Thiselement.GetZ(LocNode)
            Next LocNode
        Else
            ' Otherwise the global X and Y are used directly; in both cases Z is read from the
            ' element inside the Jacobian loop.
            For LocNode = 1 To Thiselement.EType
                X(LocNode) = Thiselement.GetX(LocNode)
                Y(LocNode) = Thiselement.GetY(LocNode)
            Next LocNode
        End If

        ' The gradient is evaluated at each node's own R, S, T position, so gradX, gradY and gradZ
        ' need indices 1 to EType.
        For LocNode = 1 To eType
            R1 = Thiselement.Node_R(LocNode)
            S1 = Thiselement.Node_S(LocNode)
            T1 = Thiselement.Node_T(LocNode)

            Thiselement.ShapeFunctionDerivatives(R1, S1, T1, shaperderR, shaperderS, shaperderT, 0)
            ' Zeroed for each node because the loop below accumulates into it.
            JacobianMatrix(1, 1) = 0 : JacobianMatrix(1, 2) = 0 : JacobianMatrix(1, 3) = 0
            JacobianMatrix(2, 1) = 0 : JacobianMatrix(2, 2) = 0 : JacobianMatrix(2, 3) = 0
            JacobianMatrix(3, 1) = 0 : JacobianMatrix(3, 2) = 0 : JacobianMatrix(3, 3) = 0

            For XYZ = 1 To eType
                JacobianMatrix(1, 1) = JacobianMatrix(1, 1) + shaperderR(XYZ) * X(XYZ)
                JacobianMatrix(2, 1) = JacobianMatrix(2, 1) + shaperderS(XYZ) * X(XYZ)
                JacobianMatrix(3, 1) = JacobianMatrix(3, 1) + shaperderT(XYZ) * X(XYZ)

                JacobianMatrix(1, 2) = JacobianMatrix(1, 2) + shaperderR(XYZ) * Y(XYZ)
                JacobianMatrix(2, 2) = JacobianMatrix(2, 2) + shaperderS(XYZ) * Y(XYZ)
                JacobianMatrix(3, 2) = JacobianMatrix(3, 2) + shaperderT(XYZ) * Y(XYZ)

                JacobianMatrix(1, 3) = JacobianMatrix(1, 3) + shaperderR(XYZ) * Thiselement.GetZ(XYZ)
                JacobianMatrix(2, 3) = JacobianMatrix(2, 3) + shaperderS(XYZ) * Thiselement.GetZ(XYZ)
                JacobianMatrix(3, 3) = JacobianMatrix(3, 3) + shaperderT(XYZ) * Thiselement.GetZ(XYZ)

            Next XYZ

            ' Flat elements use the 2×2 inversion routine on the same 3×3 arrays.
            If Thiselement.IsFlat Then
                Determinant = InvertAndDet2x2(JacobianMatrix, InverseJacobianMatrix)
            Else
                Determinant = InvertAndDet3x3(JacobianMatrix, InverseJacobianMatrix)
            End If

            ' Each component is the sum over element nodes of the global shape derivative times
            ' the field value. FieldValuesOnNodes is indexed by the number the element returns for
            ' local node XYZ, not by the local number. A field equal to 2·x, for example, gives
            ' gradX 2 at every node.
            gradX(LocNode) = 0 : gradY(LocNode) = 0 : gradZ(LocNode) = 0
            For XYZ = 1 To eType

                gradX(LocNode) = gradX(LocNode) + (InverseJacobianMatrix(1, 1) * shaperderR(XYZ) +
                                        InverseJacobianMatrix(1, 2) * shaperderS(XYZ) +
                                        InverseJacobianMatrix(1, 3) * shaperderT(XYZ)) * FieldValuesOnNodes(Thiselement(XYZ))

                gradY(LocNode) = gradY(LocNode) + (InverseJacobianMatrix(2, 1) * shaperderR(XYZ) +
                                       InverseJacobianMatrix(2, 2) * shaperderS(XYZ) +
                                       InverseJacobianMatrix(2, 3) * shaperderT(XYZ)) * FieldValuesOnNodes(Thiselement(XYZ))

                gradZ(LocNode) = gradZ(LocNode) + (InverseJacobianMatrix(3, 1) * shaperderR(XYZ) +
                                       InverseJacobianMatrix(3, 2) * shaperderS(XYZ) +
                                       InverseJacobianMatrix(3, 3) * shaperderT(XYZ)) * FieldValuesOnNodes(Thiselement(XYZ))
            Next XYZ

            ' With a factor matrix such as a conductivity, the three components are replaced in
            ' place by the matrix times the gradient; Nothing leaves the gradient as it is.
            If Not matrixFactor Is Nothing Then
                matrixFactor.MatrixVectorMultiply(gradX(LocNode), gradY(LocNode), gradZ(LocNode))
            End If

            ' Rotates the local in-plane result back to global axes with columns 1 and 2 of
            ' OrientationTransform, the reverse of the projection above; the local third component
            ' is not used.
            If Thiselement.IsFlat() And is3d Then
                'Rotate the gradient back to global coordinates
                Dim globalGradX As Double = OrientationTransform(1, 1) * gradX(LocNode) + OrientationTransform(1, 2) * gradY(LocNode)
                Dim globalGradY As Double = OrientationTransform(2, 1) * gradX(LocNode) + OrientationTransform(2, 2) * gradY(LocNode)
                Dim globalGradZ As Double = OrientationTransform(3, 1) * gradX(LocNode) + OrientationTransform(3, 2) * gradY(LocNode)
                ' Written back only after all three values are computed, because each global
                ' component reads both local ones.
                gradX(LocNode) = globalGradX
                gradY(LocNode) = globalGradY
                gradZ(LocNode) = globalGradZ
            End If
        Next LocNode

    End Sub
#End Region

#Region "General"
    ''' <summary>
    ''' After all, results are generated calculate nodal averages of field values.
    ''' Directional magnitudes are done differently from the rest, because doing them
    ''' in terms of averages does not make more sense (compare to other analysis software
    ''' to see what I mean.) Since directional magnitudes are required all the time, I think 
    ''' it's best to keep it here and on the fly
    ''' </summary>
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        ' Each field value class averages its own nodal values; the collection only forwards the
        ' model.
        For Each fv As FieldValueClass In Items.Values
            fv.GenerateNodalAveragedFieldValues(model)
        Next
    End Sub

    ''' <summary>
    ''' Recomputes every magnitude field whose components are stored, at all nodes and at element
    ''' positions 1 to 20, as the square root of the sum of the squared components.
    ''' </summary>
    Public Sub GenerateVectorMagnitudes()
        ' A component equal to this value is treated as having no data; the comparison is exact,
        ' so only equal values count as missing.
        Const NoDataValue As Double = 1.0633823966279327E+37
        ' Used as a set of magnitude types: the Integer value is never read, and a key reached
        ' from several components is stored only once.
        Dim VectorMagCollection As New Dictionary(Of FieldValueType, Integer)
        Dim VCompX As FieldValueType
        Dim VCompY As FieldValueType
        Dim VCompZ As FieldValueType
        Dim VCompX_NDV As Double 'VCompX_no_data_value
        Dim VCompY_NDV As Double
        Dim VCompZ_NDV As Double

        For Each fv As FieldValueType In Items.Keys()
            ' Only positive VectorMag results are collected; assigning by key means that several
            ' components mapping to the same result add one entry.
            If VectorMag(fv) > 0 Then VectorMagCollection(VectorMag(fv)) = 0
        Next fv
        For Each vm In VectorMagCollection.Keys
            Dim node As Integer
            Dim elem As Integer
            Dim ip As Integer

            ' Component types are derived from the magnitude type; a type with no case in
            ' VectorXComponent gives Nothing, which for an enum is its zero value.
            VCompX = VectorXComponent(vm)
            VCompY = VectorYComponent(vm)
            VCompZ = VectorZComponent(vm)

            ' Indexing Me by type and node reads and writes nodal values.
            For node = 1 To Me.NumberOfNodes
                VCompX_NDV = Me(VCompX, node)
                VCompY_NDV = Me(VCompY, node)
                VCompZ_NDV = Me(VCompZ, node)

                ' A magnitude is written if at least one component has data, with missing
                ' components counted as zero; X 3, Y missing and Z 4 give 5. When all three are
                ' missing, the magnitude entry is left as it was.
                If VCompX_NDV <> NoDataValue Or VCompY_NDV <> NoDataValue Or VCompZ_NDV <> NoDataValue Then
                    If VCompX_NDV = NoDataValue Then VCompX_NDV = 0
                    If VCompY_NDV = NoDataValue Then VCompY_NDV = 0
                    If VCompZ_NDV = NoDataValue Then VCompZ_NDV = 0
                    Me(vm, node) = Sqrt(VCompX_NDV ^ 2 + VCompY_NDV ^ 2 + VCompZ_NDV ^ 2)
                End If
            Next

            For elem = 1 To Me.NumberOfElements
                ' Element values are visited at positions 1 to 20 for every element, whatever its
                ' node or point count; positions where all three components hold the no-data value
                ' are skipped by the test below.
                For ip = 1 To 20

                    VCompX_NDV = Me.ElementValue(VCompX, elem, ip)
                    VCompY_NDV = Me.ElementValue(VCompY, elem, ip)
                    VCompZ_NDV = Me.ElementValue(VCompZ, elem, ip)

                    If VCompX_NDV <> NoDataValue Or VCompY_NDV <> NoDataValue Or VCompZ_NDV <> NoDataValue Then
                        If VCompX_NDV = NoDataValue Then VCompX_NDV = 0
                        If VCompY_NDV = NoDataValue Then VCompY_NDV = 0
                        If VCompZ_NDV = NoDataValue Then VCompZ_NDV = 0
                        Me.ElementValue(vm, elem, ip) = Sqrt(VCompX_NDV ^ 2 + VCompY_NDV ^ 2 + VCompZ_NDV ^ 2)
                    End If

                Next

            Next
        Next vm
    End Sub

    ''' <summary>
    ''' Maps any component or the magnitude of a listed vector quantity to its X-component type.
    ''' </summary>
    Private Shared Function VectorXComponent(FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ, FieldValueType.AccelerationMag
                Return FieldValueType.AccelerationX

            Case FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ, FieldValueType.CurrentDensityMag
                Return FieldValueType.CurrentDensityX

            Case FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ, FieldValueType.DisplacementMag
                Return FieldValueType.DisplacementX

            Case FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ, FieldValueType.ElectricFieldMag
                Return FieldValueType.ElectricFieldX

            Case FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ, FieldValueType.ElectricFluxDensityMag
                Return FieldValueType.ElectricFluxDensityX

            Case FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ, FieldValueType.HeatFluxMag
                Return FieldValueType.HeatFluxX

            ' Magnetic flux density and field intensity list no Z component here, so only X, Y and
            ' the magnitude map to their X type.
            Case FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY, FieldValueType.MagneticFluxDensityMag
                Return FieldValueType.MagneticFluxDensityX

            Case FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY, FieldValueType.MagneticFieldIntensityMag
                Return FieldValueType.MagneticFieldIntensityX

            Case FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ, FieldValueType.VelocityMag
                Return FieldValueType.VelocityX

            Case FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ, FieldValueType.VorticityMag
                Return FieldValueType.VorticityX

            Case FieldValueType.ReactionForceX, FieldValueType.ReactionForceY, FieldValueType.ReactionForceZ, FieldValueType.ReactionForceMag
                Return FieldValueType.ReactionForceX

            Case FieldValueType.ReactionMomentX, FieldValueType.ReactionMomentY, FieldValueType.ReactionMomentZ, FieldValueType.ReactionMomentMag
                Return FieldValueType.ReactionMomentX

            ' Types that are not part of a listed vector return Nothing, the enum's zero value.
            Case Else
                Return Nothing

        End Select
    End Function

#End Region
End Class
