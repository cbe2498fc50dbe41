''' <summary>
''' The type decides which mechanism to use to combine and reduce multiple constraints on a node.
''' </summary>
Friend Class RotatedConstraintCombiner
    ''' <summary>
    ''' Mustn't contain Nothing nodes, or nodes with no constraints on them.
    ''' </summary>
    Dim NodeTranslations As New Dictionary(Of Integer, NodeConstraints)
    ''' <summary>
    ''' Keyed by node id like NodeTranslations. Rotational constraints are kept apart so each set is
    ''' reduced and checked on its own, and a node may appear in either dictionary, both, or
    ''' neither.
    ''' </summary>
    Dim NodeRotations As New Dictionary(Of Integer, NodeConstraints)
    ''' <param name="timeTableIndex">The index of the time table or zero, not the time table ID.</param>
    Sub AddTranslation(nodeId As Integer, direction As VectorDouble, value As Double, timeTableIndex As Integer)
        ' The per-node collector is created on the first constraint for that node, so every later
        ' constraint on the same node joins the same equation list and is reduced together with
        ' it.
        If Not NodeTranslations.ContainsKey(nodeId) Then NodeTranslations(nodeId) = New NodeConstraints()
        NodeTranslations(nodeId).Add(direction, value, timeTableIndex)
    End Sub
    ''' <param name="timeTableIndex">The index of the time table or zero, not the time table ID.</param>
    Sub AddRotation(nodeId As Integer, direction As VectorDouble, value As Double, timeTableIndex As Integer)
        If Not NodeRotations.ContainsKey(nodeId) Then NodeRotations(nodeId) = New NodeConstraints()
        NodeRotations(nodeId).Add(direction, value, timeTableIndex)
    End Sub

    ''' <summary>
    ''' Every node is reduced and turned into MPCs before any error is raised, so one exception
    ''' names all nodes whose constraints conflict, not only the first one found.
    ''' </summary>
    Sub ApplyMpcs(target As MpcCombiner)
        ' Used as a set: the value is ignored, and a node that conflicts in both its translations
        ' and its rotations is listed once.
        Dim conflictNodes As New Dictionary(Of Integer, Integer)
        For Each nodeId In NodeTranslations.Keys
            ' A false result means the constraint values disagree with their directions. The other
            ' error raised inside reduction, for mixed time tables, is a plain Exception and
            ' propagates at once instead of being collected here.
            If Not NodeTranslations(nodeId).ApplyMpcs(target, PointLoad.VectorDof.Displ, nodeId) Then conflictNodes(nodeId) = 0
        Next
        For Each nodeId In NodeRotations.Keys
            If Not NodeRotations(nodeId).ApplyMpcs(target, PointLoad.VectorDof.Rot, nodeId) Then conflictNodes(nodeId) = 0
        Next
        If conflictNodes.Count > 0 Then Throw New SolverException("Conflicting constraints on " + CommonUtilities.Pluralify("node", conflictNodes.Count) + " " + CommonUtilities.GenerateCompactList(conflictNodes.Keys, 100) + ".")
    End Sub

    ''' <summary>
    ''' One reduced constraint, given as a direction in global coordinates with its value.
    ''' RotatedAxis records which local axis slot it came from, and GetRotatedConstraints uses it to
    ''' look up the matching direction on the other DOF type.
    ''' </summary>
    Structure OneNodeConstraint
        Public ReadOnly Direction As VectorDouble
        Public ReadOnly Constant As Double
        Public ReadOnly IsRotation As Boolean
        Public ReadOnly RotatedAxis As AxisType
        Public ReadOnly TimeTableIndex As Integer
        ''' <param name="timeTableIndex">The index of the time table or zero, not the time table ID.</param>
        Sub New(direction As VectorDouble, constant As Double, rotatedAxis As AxisType, isRotation As Boolean, timeTableIndex As Integer)
            Me.RotatedAxis = rotatedAxis
            Me.IsRotation = isRotation
            Me.Direction = direction
            Me.Constant = constant
            Me.TimeTableIndex = timeTableIndex
        End Sub
    End Structure
    ''' <exception cref="SolverException">On inconsistent constraints on the node.</exception>
    Function EvaluateAll(dofMeaningProvider As IDofKnower, translationalVector As PointLoad.VectorDof, rotationalVector As PointLoad.VectorDof) As GlobalVector
        ' Each constrained node gets all three components written, so axes that carry no
        ' constraint are written as zero rather than left untouched, while nodes with no
        ' constraints keep what a new GlobalVector holds.
        Dim vct = New GlobalVector(dofMeaningProvider)
        For Each nodeId In NodeTranslations.Keys
            Dim vect = NodeTranslations(nodeId).Evaluate(False, nodeId)
            For Each axis In CommonCode.AllAxes
                ' AxisToDof maps each axis to the DOF of the requested vector kind, so the same
                ' reduced values can fill displacement, velocity or other slots depending on the
                ' caller.
                vct.Value(nodeId, PointLoad.AxisToDof(axis, translationalVector)) = vect(axis)
            Next
        Next
        For Each nodeId In NodeRotations.Keys
            Dim vect = NodeRotations(nodeId).Evaluate(True, nodeId)
            For Each axis In CommonCode.AllAxes
                vct.Value(nodeId, PointLoad.AxisToDof(axis, rotationalVector)) = vect(axis)
            Next
        Next
        Return vct
    End Function

    ''' <summary>
    ''' At each constrained node, removes the part of the vector lying in the span of that node's
    ''' constraint directions, leaving only the free components. Nothing is passed as the time
    ''' tables because only the directions are used here.
    ''' </summary>
    Sub RemoveConstrainedComponents(vector As GlobalVector, translationalVector As PointLoad.VectorDof, rotationalVector As PointLoad.VectorDof)
        For Each nodeId In NodeTranslations.Keys
            RemoveComponents(vector, nodeId, NodeTranslations(nodeId).GetDirectionsConstantsDofs(Nothing, False, nodeId), translationalVector)
        Next
        For Each nodeId In NodeRotations.Keys
            RemoveComponents(vector, nodeId, NodeRotations(nodeId).GetDirectionsConstantsDofs(Nothing, True, nodeId), rotationalVector)
        Next
    End Sub
    ''' <param name="constraints">Any constraints in this list which are inconsistent with earlier constraints are ignored.</param>
    Private Shared Sub RemoveComponents(vector As GlobalVector, nodeId As Integer, constraints As IEnumerable(Of OneNodeConstraint), vectorDof As PointLoad.VectorDof)
        ' Gathers the node's current three components for this vector kind before projecting.
        Dim oldComponents = New VectorDouble()
        For Each axis In CommonCode.AllAxes
            oldComponents(axis) = vector.Value(nodeId, PointLoad.AxisToDof(axis, vectorDof))
        Next
        ' Gram-Schmidt: each direction has its projections onto earlier accepted directions
        ' subtracted. It is normalised and kept only if more than 1e-6 of its length remains, so a
        ' direction parallel to earlier ones adds nothing. Example: X and (1,1,0)/√2 give the
        ' basis X, Y.
        Dim orthonormalDirections As New List(Of VectorDouble)
        For Each constraint In constraints
            Dim cleared = constraint.Direction
            For Each former In orthonormalDirections
                cleared = cleared.Minus(former.Times(cleared.Dot(former)))
            Next
            Dim mag = cleared.Magnitude
            If mag > 0.000001 Then orthonormalDirections.Add(cleared.Times(1 / mag))
        Next
        ' Subtracting the projection onto each orthonormal direction removes the constrained
        ' subspace; with basis X and Y, a vector (3,4,5) becomes (0,0,5).
        For Each old In orthonormalDirections
            oldComponents = oldComponents.Minus(old.Times(oldComponents.Dot(old)))
        Next
        For Each axis In CommonCode.AllAxes
            vector.Value(nodeId, PointLoad.AxisToDof(axis, vectorDof)) = oldComponents(axis)
        Next
    End Sub

    ''' <summary>
    ''' Returns the node's reduced translational constraints followed by its rotational ones. The
    ''' GetDirectionsConstantsDofs calls also run the reductions that AllDirectionsZero depends on,
    ''' so they must come before the checks below.
    ''' </summary>
    Function GetRotatedConstraints(nodeId As Integer, timeTables As List(Of InterpolationTable)) As List(Of OneNodeConstraint)
        Dim allConstraints = New List(Of OneNodeConstraint)
        If NodeTranslations.ContainsKey(nodeId) Then
            allConstraints.AddRange(NodeTranslations(nodeId).GetDirectionsConstantsDofs(timeTables, False, nodeId))
        End If
        If NodeRotations.ContainsKey(nodeId) Then
            allConstraints.AddRange(NodeRotations(nodeId).GetDirectionsConstantsDofs(timeTables, True, nodeId))
        End If

        'Applying a very dirty and simple 90% solution for now.
        If NodeTranslations.ContainsKey(nodeId) And NodeRotations.ContainsKey(nodeId) Then
            Dim newConstrList = New List(Of OneNodeConstraint)
            ' When all three translations are fixed at zero, the translational constraints are
            ' rewritten along the rotation set's local directions with value zero and time table
            ' index 0, so both sets share one frame. The zero values keep the node fully fixed
            ' provided those three directions are independent.
            If NodeTranslations(nodeId).AllDirectionsZero() Then
                For Each c In allConstraints
                    If Not c.IsRotation Then
                        newConstrList.Add(New OneNodeConstraint(NodeRotations(nodeId).TransformationVector(c.RotatedAxis), 0, c.RotatedAxis, c.IsRotation, 0))
                    Else
                        newConstrList.Add(c)
                    End If
                Next
                allConstraints = newConstrList
            ElseIf NodeRotations(nodeId).AllDirectionsZero() Then
                For Each c In allConstraints
                    If c.IsRotation Then
                        newConstrList.Add(New OneNodeConstraint(NodeTranslations(nodeId).TransformationVector(c.RotatedAxis), 0, c.RotatedAxis, c.IsRotation, 0))
                    Else
                        newConstrList.Add(c)
                    End If
                Next
                allConstraints = newConstrList
            End If
        End If
        Return allConstraints
    End Function

    ''' <summary>
    ''' Holds the raw constraint equations of one node for one DOF type and reduces them once into
    ''' at most three values on local axes. Evaluations, projections and MPC generation are then
    ''' answered from that reduced form.
    ''' </summary>
    Private Class NodeConstraints
        ''' <summary>
        ''' Raw equations, one per Add, each with a unit direction in A, B, C and the prescribed
        ''' value in Rhs.
        ''' </summary>
        Private ConstrEquations As New List(Of NodeConstEqn)
        ''' <summary>
        ''' Nothing means the local axes are the global ones. Otherwise its columns are the local
        ''' axis directions in global coordinates.
        ''' </summary>
        Private TransformationMatrix As LittleMatrix
        ''' <summary>
        ''' Reduced result filled by Reduce; the values are along the local axes given by
        ''' TransformationMatrix.
        ''' </summary>
        Private Constraints As New List(Of ConstraintAndValue)
        ''' <summary>
        ''' Set once reduction succeeds, after which Reduce returns at once. Equations added later
        ''' do not change Constraints, so all Add calls must come before the first reduction.
        ''' </summary>
        Private IsReduced As Boolean
        Private Structure ConstraintAndValue
            Public Axis As AxisType
            Public Value As Double
            Public TimeTableIndex As Integer
            Public Sub New(axis As AxisType, value As Double, timeTableIndex As Integer)
                Me.Axis = axis
                Me.Value = value
                Me.TimeTableIndex = timeTableIndex
            End Sub
        End Structure
        Private Class NodeConstEqn
            Sub New(A As Double, B As Double, C As Double, RHS As Double, Optional timeTableIndex As Integer = 0)
                Me.A = A
                Me.B = B
                Me.C = C
                Me.Rhs = RHS
                Me.TimeTableIndex = timeTableIndex
            End Sub
            ''' <summary>
            ''' Coefficients of the equation A*x + B*y + C*z = Rhs.
            ''' </summary>
            Public A, B, C, Rhs As Double
            Public TimeTableIndex As Integer
            ''' <summary>
            ''' Index 1, 2 or 3 selects A, B or C. Any other index reads as 0 and writes to it are
            ''' ignored, which lets callers index directly by axis number and leave slot 0 of their
            ''' arrays unused.
            ''' </summary>
            Default Property Coefficient(term As Integer) As Double
                Get
                    Select Case term
                        Case 1 : Return A
                        Case 2 : Return B
                        Case 3 : Return C
                        Case Else : Return 0
                    End Select
                End Get
                Set(value As Double)
                    Select Case term
                        Case 1 : A = value
                        Case 2 : B = value
                        Case 3 : C = value
                    End Select
                End Set
            End Property
        End Class
        Sub Add(direction As VectorDouble, displacement As Double, timeTableIndex As Integer)
            ' Directions are stored normalised, so later code can treat the coefficients as
            ' unit-vector components; for example (0, 3, 4) is stored as (0, 0.6, 0.8).
            direction.Normalize()
            ' A normalised direction has magnitude about 1, so the 0.1 threshold separates it from
            ' a zero-length input.
            If direction.Magnitude > 0.1 Then
                ConstrEquations.Add(New NodeConstEqn(direction.X, direction.Y, direction.Z, displacement, timeTableIndex))
            Else
                Throw New Exception("Direction vector for constraint has zero magnitude.")
            End If
        End Sub

        ''' <returns>True if reduction occurred successfully, and false if inconsistent constraints were found.</returns>
        Private Function Reduce(isRotations As Boolean, nodeId As Integer) As Boolean
            ' The reduction result is cached; Evaluate, ApplyMpcs and GetDirectionsConstantsDofs
            ' all call this first.
            If IsReduced Then Return True

            ' Ends as the single time table index shared by all non-zero constraints, when there
            ' is one.
            Dim timeDep As Integer?
            Dim allConstInTimeDepFunction As Boolean = True
            For Each Eqn In ConstrEquations
                ' Zero-valued constraints do not count in this check, so they combine with
                ' non-zero constraints on any single table.
                If Eqn.RHS = 0 Then Continue For
                If timeDep.HasValue Then
                    If Eqn.TimeTableIndex <> timeDep.Value Then
                        'Inconsistent usage of a constraint function.
                        allConstInTimeDepFunction = False
                    End If
                Else
                    timeDep = Eqn.TimeTableIndex
                End If
            Next
            ' If every value is zero, no table was picked above, and the index of the last
            ' equation is taken so that timeDep.Value can be read later.
            If allConstInTimeDepFunction And Not timeDep.HasValue Then
                For Each Eqn In ConstrEquations
                    timeDep = Eqn.TimeTableIndex
                Next
            End If

            If allConstInTimeDepFunction Then
                'All time dependent constraints use the same constraint function.
                Dim constrMat = New LittleMatrix(4, ConstrEquations.Count)
                For r = 1 To ConstrEquations.Count
                    constrMat(1, r) = ConstrEquations(r - 1).A
                    constrMat(2, r) = ConstrEquations(r - 1).B
                    constrMat(3, r) = ConstrEquations(r - 1).C
                    constrMat(4, r) = ConstrEquations(r - 1).RHS
                Next
                Dim rankEstimates = constrMat.QR()
                Dim ConstrainingRank = 0
                ' Only values from QR whose magnitude exceeds 1e-10 count toward the rank. At most
                ' four are examined, or fewer when there are fewer equations.
                For ii = 0 To Math.Min(3, ConstrEquations.Count - 1)
                    If Math.Abs(rankEstimates(ii)) > 0.0000000001 Then ConstrainingRank += 1
                Next

                Dim constrOnAxesMat = New LittleMatrix(3, ConstrEquations.Count)
                For r = 1 To ConstrEquations.Count
                    constrOnAxesMat(1, r) = ConstrEquations(r - 1).A
                    constrOnAxesMat(2, r) = ConstrEquations(r - 1).B
                    constrOnAxesMat(3, r) = ConstrEquations(r - 1).C
                Next
                rankEstimates = constrOnAxesMat.QR()
                Dim RankOfAxialConstraints = 0
                For ii = 0 To Math.Min(2, ConstrEquations.Count - 1)
                    If Math.Abs(rankEstimates(ii)) > 0.0000000001 Then RankOfAxialConstraints += 1
                Next

                ' Example: two constraints along X with values 1 and 2 give direction rank 1 but
                ' augmented rank 2, so Reduce returns false. With values 1 and 1, both ranks are 1
                ' and the constraints merge.
                If ConstrainingRank = RankOfAxialConstraints Then
                    'If the rank of the axial constraints is equal to the rank of all the constraints, then
                    'the constraint values are consistent with their directions.
                    Select Case RankOfAxialConstraints
                        Case 1
                            'If RankOfAxialConstraints = 1 then all constraints act along one direction.
                            'A constraint along the Z-axis is used directly if there is one, otherwise
                            'the direction of the first constraint becomes the local X axis.
                            Dim constraintToUse As NodeConstEqn = Nothing
                            ' Looks for an equation whose direction is purely along Z.
                            For Each eqn In ConstrEquations
                                If eqn.A = 0 And eqn.B = 0 And eqn.C <> 0 Then constraintToUse = eqn : Exit For
                            Next
                            If constraintToUse IsNot Nothing Then
                                ' Directions are unit length, so C is ±1 here. Multiplying the
                                ' value by the sign of C turns a direction (0,0,-1) with value 3
                                ' into Z = -3.
                                Constraints.Add(New ConstraintAndValue(AxisType.Z, Math.Sign(constraintToUse.C) * constraintToUse.RHS, timeDep.Value))
                            Else
                                'There is no Z constraint in this rank=1 system. The direction of
                                'the constraint becomes the local X axis.
                                Dim Norm = Math.Sqrt((constrMat(1, 1) ^ 2) + (constrMat(2, 1) ^ 2) + (constrMat(3, 1) ^ 2))
                                ' Norm is the length of the first direction, which is 1 after
                                ' normalisation, so the local X value equals that equation's
                                ' value. Other rank-one equations are parallel and consistent, so
                                ' they describe the same restriction.
                                Constraints.Add(New ConstraintAndValue(AxisType.X, constrMat(4, 1) / Norm, timeDep.Value))
                                Dim DirnVect As VectorDouble
                                For ii = 1 To 3
                                    DirnVect(CType(ii, AxisType)) = constrMat(ii, 1)
                                Next
                                DirnVect.Normalize()
                                'Deal with the implied constraints on Y and Z
                                Dim tmpY = CommonUtilities.ArbitraryOrthogonalVector(DirnVect)
                                Dim tmpZ = DirnVect.Cross(tmpY)
                                ' The frame's first column is the constraint direction, and tmpZ
                                ' is normal to it and to tmpY. Only local X is constrained, so
                                ' motion along local Y and Z stays free.
                                TransformationMatrix = LittleMatrix.FromColumnVectors(DirnVect, tmpY, tmpZ)
                            End If
                        Case 2
                            'There's a two-axis constraint. Construct a transformation matrix
                            'whose first 2 columns are the 2 original direction vectors.
                            'The remaining direction is chosen to be the cross
                            'product of the first 2 for convenience of implementation. Also,
                            'don't introduce a constraining effect on an axis that no
                            'constraint refers to. (A linear combination will be found later.)
                            Dim second = 2
                            For jj = 3 To ConstrEquations.Count
                                ' The column whose cross product with the first direction is
                                ' largest is the least parallel to it, which keeps the two-column
                                ' frame well conditioned. The default is the second equation.
                                If ColumnOf(constrOnAxesMat, 1).Cross(ColumnOf(constrOnAxesMat, jj)).Magnitude > ColumnOf(constrOnAxesMat, 1).Cross(ColumnOf(constrOnAxesMat, second)).Magnitude Then second = jj
                            Next
                            TransformationMatrix = New LittleMatrix(3, 3)
                            For ii = 1 To 3
                                TransformationMatrix(ii, 1) = constrOnAxesMat(ii, 1)
                                TransformationMatrix(ii, 2) = constrOnAxesMat(ii, second)
                            Next
                            For ii = 1 To 3
                                Dim allZeros = True
                                For Each Eqn In ConstrEquations
                                    ' A Double converts to True when non-zero, so any non-zero
                                    ' coefficient marks that global axis as used by some equation.
                                    If Eqn(ii) Then allZeros = False
                                Next
                                If allZeros Then TransformationMatrix(ii, 1) = 0 : TransformationMatrix(ii, 2) = 0
                            Next
                            ' Local X and Y are the first and the least parallel constraint directions and need not
                            ' be orthogonal. The third column is normal to both.
                            TransformationMatrix.ColumnVector(3) = TransformationMatrix.ColumnVector(1).Cross(TransformationMatrix.ColumnVector(2))
                            'We must still find the linear combinations of X and Y
                            'to express the original direction vectors.
                            Dim Coefficients = New Double(2) {}
                            ' The two chosen directions and their normal act as three equations
                            ' with values v1, v2 and 0. Coefficients therefore becomes the global
                            ' vector that meets both constraints and has no component along the
                            ' normal.
                            Dim tmpmat = New LittleMatrix(3, 3)
                            Dim tmpRHS = New Double(2) {}
                            For ii = 1 To 3
                                For jj = 1 To 2
                                    tmpmat(ii, jj) = constrMat(ii, If(jj = 1, 1, second))
                                Next
                                tmpmat(ii, 3) = TransformationMatrix(ii, 3)
                            Next
                            tmpRHS(0) = constrMat(4, 1) : tmpRHS(1) = constrMat(4, second) : tmpRHS(2) = 0
                            tmpmat.SolveColumnEquations(tmpRHS, Coefficients)
                            ' Projecting that vector onto local X and Y recovers the values along
                            ' the two chosen directions. Any other rank-two equations follow from
                            ' these two, because the ranks matched.
                            Constraints.Add(New ConstraintAndValue(AxisType.X, _
                                            TransformationMatrix(1, 1) * Coefficients(0) + _
                                            TransformationMatrix(2, 1) * Coefficients(1) + _
                                            TransformationMatrix(3, 1) * Coefficients(2), _
                                            timeDep.Value))
                            Constraints.Add(New ConstraintAndValue(AxisType.Y, _
                                            TransformationMatrix(1, 2) * Coefficients(0) + _
                                            TransformationMatrix(2, 2) * Coefficients(1) + _
                                            TransformationMatrix(3, 2) * Coefficients(2), _
                                            timeDep.Value))
                        Case 3
                            Dim tmpmat = New LittleMatrix(3, 3)
                            Dim rhs = New Double(2) {}
                            Dim cols = New Integer() {1, 2, 3}
                            ' Three independent directions fix the vector completely. The second
                            ' column chosen is the one least parallel to the first, and the third
                            ' is the one with the largest triple product with them, meaning
                            ' furthest out of their plane.
                            For jj = 2 To ConstrEquations.Count
                                If ColumnOf(constrMat, 1).Cross(ColumnOf(constrMat, jj)).Magnitude > ColumnOf(constrMat, 1).Cross(ColumnOf(constrMat, cols(1))).Magnitude Then cols(1) = jj
                            Next
                            For jj = 2 To ConstrEquations.Count
                                If Math.Abs(ColumnOf(constrMat, 1).Cross(ColumnOf(constrMat, cols(1))).Dot(ColumnOf(constrMat, jj))) > Math.Abs(ColumnOf(constrMat, 1).Cross(ColumnOf(constrMat, cols(1))).Dot(ColumnOf(constrMat, cols(2)))) Then cols(2) = jj
                            Next
                            For c = 1 To 3
                                For r = 1 To 3
                                    tmpmat(r, c) = constrMat(r, cols(c - 1))
                                Next
                                rhs(c - 1) = constrMat(4, cols(c - 1))
                            Next
                            Dim sln = New Double(2) {}
                            ' The solution is the full global vector. It is stored as X, Y and Z
                            ' values with no TransformationMatrix, so the result is axis-aligned.
                            tmpmat.SolveColumnEquations(rhs, sln)
                            Constraints.Add(New ConstraintAndValue(AxisType.X, sln(0), timeDep.Value))
                            Constraints.Add(New ConstraintAndValue(AxisType.Y, sln(1), timeDep.Value))
                            Constraints.Add(New ConstraintAndValue(AxisType.Z, sln(2), timeDep.Value))
                    End Select
                    IsReduced = True
                    Return True
                Else
                    'The constraint values are inconsistent with their directions.
                    Return False
                End If
            Else
                'Constraints are not in the same constraint function. They can still be
                'combined when every direction vector is aligned with a single axis.
                Dim XYZ = New NodeConstEqn(3) {}
                ' With non-zero values on different time tables, merging is allowed only when each
                ' equation lies on one global axis and no axis repeats, so each axis keeps its own
                ' table. XYZ slots 1 to 3 hold the accepted equation for each axis.
                Dim OnlyAxialConstraints = True
                For Each Eqn In ConstrEquations
                    Dim hasAxialCNZ = False
                    For Each BestCoefficient In {1, 2, 3}
                        If Eqn(CInt(CommonUtilities.ChooseAxis(CType(BestCoefficient, AxisType), 0))) <> 0 And _
                           Eqn(CInt(CommonUtilities.ChooseAxis(CType(BestCoefficient, AxisType), 1))) = 0 And _
                           Eqn(CInt(CommonUtilities.ChooseAxis(CType(BestCoefficient, AxisType), 2))) = 0 Then
                            hasAxialCNZ = True
                            ' A second equation on an axis already used rejects the whole set,
                            ' even when its value matches.
                            If XYZ(BestCoefficient) Is Nothing Then
                                ' The value is sign-corrected so it refers to the positive axis: a
                                ' direction (0,-1,0) with value 2 stores -2.
                                Dim RHS = Eqn.RHS * Math.Sign(Eqn(BestCoefficient))
                                XYZ(BestCoefficient) = New NodeConstEqn(Eqn.A, Eqn.B, Eqn.C, RHS, Eqn.TimeTableIndex)
                            Else : OnlyAxialConstraints = False
                            End If
                        End If
                    Next
                    'Each constraint must lie along a single axis, and each axis may be constrained only once.
                    If Not hasAxialCNZ Then OnlyAxialConstraints = False
                Next
                If OnlyAxialConstraints Then
                    For Each ax In CommonCode.AllAxes
                        If XYZ(CInt(ax)) IsNot Nothing Then
                            Constraints.Add(New ConstraintAndValue(ax, XYZ(CInt(ax)).RHS, XYZ(CInt(ax)).TimeTableIndex))
                        End If
                    Next
                    IsReduced = True
                    Return True
                Else
                    Dim rotstr = If(isRotations, "rotational", "translational")
                    ' This is a plain Exception rather than a SolverException, so it is not
                    ' gathered into the conflict list of the outer ApplyMpcs.
                    Throw New Exception("A time dependent and a non-zero " + rotstr + " constraint share the same node and " + rotstr + " constraints on that node aren't all orthogonal and axis-aligned. Node " + CStr(nodeId) + ".")
                End If
            End If

        End Function

        ''' <summary>
        ''' Copies rows 1 to 3 of column c, which drops the value row of the augmented matrix.
        ''' </summary>
        Private Shared Function ColumnOf(m As LittleMatrix, c As Integer) As VectorDouble
            Dim v = New VectorDouble()
            For ii = 1 To 3
                v(CType(ii, AxisType)) = m(ii, c)
            Next
            Return v
        End Function

        ''' <summary>
        ''' This is the direction of the DOF at this node corresponding to the given axis.
        ''' </summary>
        Function TransformationVector(axis As AxisType) As VectorDouble
            ' Without a local frame, each axis maps to its global unit vector.
            If TransformationMatrix Is Nothing Then Return VectorDouble.UnitAxis(axis)
            Return TransformationMatrix.ColumnVector(CInt(axis))
        End Function

        ''' <exception cref="SolverException">On inconsistent constraints on the node.</exception>
        Function GetDirectionsConstantsDofs(timeTables As List(Of InterpolationTable), isRotations As Boolean, nodeId As Integer) As IEnumerable(Of OneNodeConstraint)
            ' Each returned constraint pairs a local axis direction, in global coordinates, with
            ' the reduced value along it.
            If Not Reduce(isRotations, nodeId) Then Throw New SolverException("Conflicting constraints on node " + CStr(nodeId) + ".")
            Dim Constr = New List(Of OneNodeConstraint)
            For Each Eqn In Constraints
                Dim v = TransformationVector(Eqn.Axis)
                Constr.Add(New OneNodeConstraint(v, Eqn.Value, Eqn.Axis, isRotations, Eqn.TimeTableIndex))
            Next
            Return Constr
        End Function

        Function AllDirectionsZero() As Boolean
            ' True only when reduction left three constraints all valued zero, meaning the node is
            ' fully fixed at zero; fewer than three gives False. Reduce never stores more than
            ' three. Constraints is read without calling Reduce, so a reduction must have run
            ' first.
            If Constraints.Count = 3 Then
                For Each C In Constraints
                    ' A Double converts to True when non-zero, so any non-zero value returns
                    ' False.
                    If C.Value Then Return False
                Next
                Return True
            ElseIf Constraints.Count < 3 Then
                Return False
            Else : Throw New Exception("E319374") 'Assert false.
            End If
        End Function

        ''' <exception cref="SolverException">On inconsistent constraints on the node.</exception>
        Function Evaluate(isRotations As Boolean, nodeId As Integer) As VectorDouble
            If Not Reduce(isRotations, nodeId) Then Throw New SolverException("Conflicting constraints on node " + CStr(nodeId) + ".")
            ' Values along the local axes; axes without a constraint stay zero.
            Dim start = New VectorDouble()
            For Each c In Constraints
                start(c.Axis) = c.Value
            Next
            If TransformationMatrix Is Nothing Then Return start
            ' Local axes need not be orthogonal, so the global vector is solved from the values along them.
            Dim sln = New Double(2) {}
            TransformationMatrix.SolveColumnEquations(New Double() {start.X, start.Y, start.Z}, sln)
            Dim result = New VectorDouble()
            For ii = 1 To 3
                result(CType(ii, AxisType)) = sln(ii - 1)
            Next
            Return result
        End Function


        ''' <param name="vector">Vector component type.</param>
        ''' <returns>True if reduction occurred successfully, and false if inconsistent constraints were found.</returns>
        Function ApplyMpcs(target As MpcCombiner, vector As PointLoad.VectorDof, nodeId As Integer) As Boolean
            Dim isRot As Boolean
            ' Velocity, angular velocity and acceleration reuse the same reduction, with angular
            ' velocity treated as rotational. Any other kind leaves isRot at its default of False.
            Select Case vector
                Case PointLoad.VectorDof.Displ : isRot = False
                Case PointLoad.VectorDof.Rot : isRot = True
                Case PointLoad.VectorDof.Vel : isRot = False
                Case PointLoad.VectorDof.AngularVel : isRot = True
                Case PointLoad.VectorDof.Acc : isRot = False
            End Select
            If Not Reduce(isRot, nodeId) Then Return False

            ' Slots 1 to 3 hold the DOF for each axis of this vector kind; slot 0 is unused so
            ' axis numbers index directly.
            Dim dofByAxis() As PointLoad.PointLoadType = New PointLoad.PointLoadType(3) {}
            For Each axis In CommonCode.AllAxes
                dofByAxis(CInt(axis)) = PointLoad.AxisToDof(axis, vector)
            Next

            'Combine constraints.
            Dim XYZ = New NodeConstEqn(3) {}
            For i = 1 To Constraints.Count
                ' The local axis number picks the TransformationMatrix column holding that axis's
                ' global direction.
                Dim th = CInt(Constraints(i - 1).Axis)
                ' Without a local frame, each reduced value fixes one global DOF directly.
                If TransformationMatrix Is Nothing Then
                    target.AddMpc(New MpcLowLevel(nodeId, dofByAxis(CInt(Constraints(i - 1).Axis)), Constraints(i - 1).Value))
                ElseIf Constraints.Count = 2 Then
                    ' Two constraints on a local frame are gathered into XYZ and turned into two
                    ' MPCs after the loop, since each must eliminate a different DOF.
                    XYZ(i) = New NodeConstEqn(TransformationMatrix(1, th), TransformationMatrix(2, th), TransformationMatrix(3, th), Constraints(i - 1).Value)
                Else
                    'Condense the DOF with the largest coefficient and retain the others.
                    Dim best = 0.0
                    Dim bestCoefficient As Integer = 0
                    For s = 1 To 3
                        Dim val = Math.Abs(TransformationMatrix(s, th))
                        If val > best Then
                            bestCoefficient = s
                            best = val
                        End If
                    Next
                    Dim MyMpc = New MpcLowLevel(False)
                    MyMpc.Constant = Constraints(i - 1).Value
                    MyMpc.CondensedTerm = New NodeDofValue(nodeId, dofByAxis(bestCoefficient), TransformationMatrix(bestCoefficient, th))
                    For t = 1 To 3
                        If t <> bestCoefficient And TransformationMatrix(t, th) <> 0 Then MyMpc.AddRetainedTerm(New NodeDofValue(nodeId, dofByAxis(t), TransformationMatrix(t, th)))
                    Next
                    target.AddMpc(MyMpc)
                End If
            Next
            ' biggestCoefficient is the first equation's largest axis, and sndBiggestCoefficient
            ' is the second equation's largest other axis. Each MPC condenses one of these and
            ' retains only the remaining axis, so the two MPCs never condense the same DOF.
            If Constraints.Count = 2 AndAlso XYZ(1) IsNot Nothing Then
                Dim biggestCoefficient = 0
                Dim sndBiggestCoefficient = 0
                Dim largest = 0.0
                If Math.Abs(XYZ(1).A) > largest Then biggestCoefficient = 1 : largest = Math.Abs(XYZ(1).A)
                If Math.Abs(XYZ(1).B) > largest Then biggestCoefficient = 2 : largest = Math.Abs(XYZ(1).B)
                If Math.Abs(XYZ(1).C) > largest Then biggestCoefficient = 3 : largest = Math.Abs(XYZ(1).C)
                largest = 0
                If Math.Abs(XYZ(2).A) > largest And biggestCoefficient <> 1 Then sndBiggestCoefficient = 1 : largest = Math.Abs(XYZ(2).A)
                If Math.Abs(XYZ(2).B) > largest And biggestCoefficient <> 2 Then sndBiggestCoefficient = 2 : largest = Math.Abs(XYZ(2).B)
                If Math.Abs(XYZ(2).C) > largest And biggestCoefficient <> 3 Then sndBiggestCoefficient = 3 : largest = Math.Abs(XYZ(2).C)
                If sndBiggestCoefficient = 0 Then
                    ' The second constraint lies only along the first one's largest axis, so the two swap roles.
                    Dim swapEqn = XYZ(1)
                    XYZ(1) = XYZ(2)
                    XYZ(2) = swapEqn
                    ' The new second equation is the old first one, scanned again while
                    ' biggestCoefficient stays unchanged.
                    If Math.Abs(XYZ(2).A) > largest And biggestCoefficient <> 1 Then sndBiggestCoefficient = 1 : largest = Math.Abs(XYZ(2).A)
                    If Math.Abs(XYZ(2).B) > largest And biggestCoefficient <> 2 Then sndBiggestCoefficient = 2 : largest = Math.Abs(XYZ(2).B)
                    If Math.Abs(XYZ(2).C) > largest And biggestCoefficient <> 3 Then sndBiggestCoefficient = 3 : largest = Math.Abs(XYZ(2).C)
                End If
                Dim otherCoefficient As Integer
                ' otherCoefficient is the third axis, the one left once the two condensed axes are
                ' chosen.
                If biggestCoefficient = 1 And sndBiggestCoefficient = 2 Then otherCoefficient = 3
                If biggestCoefficient = 1 And sndBiggestCoefficient = 3 Then otherCoefficient = 2
                If biggestCoefficient = 2 And sndBiggestCoefficient = 1 Then otherCoefficient = 3
                If biggestCoefficient = 2 And sndBiggestCoefficient = 3 Then otherCoefficient = 1
                If biggestCoefficient = 3 And sndBiggestCoefficient = 1 Then otherCoefficient = 2
                If biggestCoefficient = 3 And sndBiggestCoefficient = 2 Then otherCoefficient = 1

                ' Coefficients are reordered so that A is the other axis, B the second axis and C
                ' the biggest axis.
                Dim BestEqn = New NodeConstEqn(XYZ(1)(otherCoefficient), XYZ(1)(sndBiggestCoefficient), XYZ(1)(biggestCoefficient), XYZ(1).RHS)
                Dim sndBestEqn = New NodeConstEqn(XYZ(2)(otherCoefficient), XYZ(2)(sndBiggestCoefficient), XYZ(2)(biggestCoefficient), XYZ(2).RHS)
                ' TmpEqn removes the second axis from the first equation, and TmpEqn2 removes the
                ' biggest axis from the second. Both divisors were chosen as largest, so they are
                ' non-zero. Example: X = 1 and 0.6X + 0.8Y = 5 give TmpEqn 1·X = 1 and TmpEqn2
                ' 0.8·Y = 4.4, so Y = 5.5.
                Dim TmpEqn = New NodeConstEqn(BestEqn.A - sndBestEqn.A * BestEqn.B / sndBestEqn.B, 0, BestEqn.C - sndBestEqn.C * BestEqn.B / sndBestEqn.B, BestEqn.RHS - sndBestEqn.RHS * BestEqn.B / sndBestEqn.B)
                Dim TmpEqn2 = New NodeConstEqn(sndBestEqn.A - BestEqn.A * sndBestEqn.C / BestEqn.C, sndBestEqn.B - BestEqn.B * sndBestEqn.C / BestEqn.C, 0, sndBestEqn.RHS - BestEqn.RHS * sndBestEqn.C / BestEqn.C)
                Dim MyMpc = New MpcLowLevel(False)
                MyMpc.CondensedTerm = New NodeDofValue(nodeId, dofByAxis(biggestCoefficient), TmpEqn.C)
                MyMpc.AddRetainedTerm(New NodeDofValue(nodeId, dofByAxis(otherCoefficient), TmpEqn.A))
                MyMpc.Constant = TmpEqn.RHS
                target.AddMpc(MyMpc)
                MyMpc = New MpcLowLevel(False)
                MyMpc.CondensedTerm = New NodeDofValue(nodeId, dofByAxis(sndBiggestCoefficient), TmpEqn2.B)
                MyMpc.AddRetainedTerm(New NodeDofValue(nodeId, dofByAxis(otherCoefficient), TmpEqn2.A))
                MyMpc.Constant = TmpEqn2.RHS
                target.AddMpc(MyMpc)
            End If

            'Return true ==> success.
            Return True
        End Function
    End Class
End Class
