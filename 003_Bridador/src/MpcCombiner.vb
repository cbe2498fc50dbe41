''' <summary>
''' Collects the constraints of all loads and supports and reduces them to a set the solver can
''' eliminate one at a time (MpcsForSolver): every condensed (slave) dof is condensed once only and
''' never appears as a retained term of any constraint, and redundant constraints are dropped.
''' A constraint whose condensed dof is already a slave is substituted and condensed on another of
''' its dofs. Constraints that contradict earlier ones throw a SolverException naming the nodes.
''' </summary>
Friend Class MpcCombiner

    Private ReadOnly Added As New List(Of MpcLowLevel)
    ''' <summary>
    ''' The reduced set, built on demand and dropped whenever a constraint is added.
    ''' </summary>
    Private Reduced As List(Of MpcLowLevel)

    ''' <summary>
    ''' u_slave = Constant + Σ Terms(dof)·u_dof, in terms of dofs that are not slaves.
    ''' </summary>
    Private Class SlaveExpression
        Public Constant As Double
        Public ReadOnly Terms As New Dictionary(Of NodeAndDof, Double)
        Public Yields As Boolean
    End Class

    ''' <summary>
    ''' Coefficients smaller than this fraction of the largest one in a constraint count as zero.
    ''' </summary>
    Private Const RelativeTolerance As Double = 0.000000001

    Public Sub AddMpc(ByVal mpc As MpcLowLevel)
        Added.Add(mpc)
        Reduced = Nothing
    End Sub

    ''' <summary>
    ''' The constraints as they were added.
    ''' </summary>
    Public Function UnreducedMpcs() As IList(Of MpcLowLevel)
        Return Added
    End Function

    Public Function DeepCopy() As MpcCombiner
        Dim copy As New MpcCombiner
        For Each m In Added
            copy.Added.Add(m.DeepCopy())
        Next
        Return copy
    End Function

    ''' <summary>
    ''' Every node and dof that any added constraint refers to, each once.
    ''' </summary>
    Public Function GetDofs() As IEnumerable(Of NodeAndDof)
        Dim dofs As New Dictionary(Of NodeAndDof, Integer)
        For Each m In Added
            dofs(m.CondensedTerm.NodeDof()) = 0
            For Each t In m.RetainedTerms
                dofs(t.NodeDof()) = 0
            Next
        Next
        Return dofs.Keys
    End Function

    ''' <summary>
    ''' The condensed dofs of the reduced set, each with its constraint.
    ''' </summary>
    Public Function SlaveDofs() As Dictionary(Of NodeAndDof, MpcLowLevel)
        Dim result As New Dictionary(Of NodeAndDof, MpcLowLevel)
        For Each m In MpcsForSolver()
            result(m.CondensedTerm.NodeDof()) = m
        Next
        Return result
    End Function

    ''' <summary>
    ''' The reduced constraints that fix one dof to a value (no retained terms), e.g. a fixed
    ''' support gives 0 and a prescribed displacement its value.
    ''' </summary>
    Public Function FindSpcs() As Dictionary(Of NodeAndDof, Double)
        Dim result As New Dictionary(Of NodeAndDof, Double)
        For Each m In MpcsForSolver()
            If m.NumberOfRetainedTerms = 0 Then
                result(m.CondensedTerm.NodeDof()) = m.Constant / m.CondensedTerm.Value
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' True when other reduces to the same condensed and retained dofs in the same order, so the
    ''' same matrix structure serves both. compareValues also requires equal coefficients and
    ''' constants. Nothing never matches.
    ''' </summary>
    Public Function SameStructure(ByVal other As MpcCombiner, ByVal compareValues As Boolean) As Boolean
        If other Is Nothing Then Return False
        Dim mine = MpcsForSolver()
        Dim theirs = other.MpcsForSolver()
        If mine.Count <> theirs.Count Then Return False
        For i = 0 To mine.Count - 1
            Dim a = mine(i)
            Dim b = theirs(i)
            If Not SameTerm(a.CondensedTerm, b.CondensedTerm, compareValues) Then Return False
            If a.NumberOfRetainedTerms <> b.NumberOfRetainedTerms Then Return False
            For j = 0 To a.NumberOfRetainedTerms - 1
                If Not SameTerm(a.RetainedTerms(j), b.RetainedTerms(j), compareValues) Then Return False
            Next
            If compareValues AndAlso a.Constant <> b.Constant Then Return False
        Next
        Return True
    End Function

    Private Shared Function SameTerm(ByVal a As NodeDofValue, ByVal b As NodeDofValue, ByVal compareValues As Boolean) As Boolean
        Return a.NodeId = b.NodeId AndAlso a.Dof = b.Dof AndAlso (Not compareValues OrElse a.Value = b.Value)
    End Function

    ''' <summary>
    ''' The reduced set, in the order the slaves were made. Each is written
    ''' 1·u_slave − Σ a·u_retained = constant.
    ''' </summary>
    ''' <exception cref="SolverException">When constraints contradict each other.</exception>
    Public Function MpcsForSolver() As IList(Of MpcLowLevel)
        If Reduced Is Nothing Then Reduced = Reduce()
        Return Reduced
    End Function

    Private Function Reduce() As List(Of MpcLowLevel)
        Dim slaves As New Dictionary(Of NodeAndDof, SlaveExpression)
        Dim slaveOrder As New List(Of NodeAndDof)
        ' For each retained dof, the slaves whose expressions contain it.
        Dim usedBy As New Dictionary(Of NodeAndDof, List(Of NodeAndDof))
        Dim conflictNodes As New Dictionary(Of Integer, Integer)

        ' Non-yielding constraints first, so a yielding one never takes a dof a firm one needs.
        Dim ordered As New List(Of MpcLowLevel)
        ordered.AddRange(Added.Where(Function(m) Not m.YieldsToOtherConstraints))
        ordered.AddRange(Added.Where(Function(m) m.YieldsToOtherConstraints))

        For Each mpc In ordered
            Dim ownSlave = mpc.CondensedTerm.NodeDof()
            If mpc.YieldsToOtherConstraints AndAlso slaves.ContainsKey(ownSlave) Then Continue For

            ' The equation with every slave replaced by its expression.
            Dim equation As New Dictionary(Of NodeAndDof, Double)
            Dim constant As Double = mpc.Constant
            Dim constantScale As Double = Math.Abs(mpc.Constant)
            Dim largest As Double = 0
            Dim allTerms As New List(Of NodeDofValue)
            allTerms.Add(mpc.CondensedTerm)
            allTerms.AddRange(mpc.RetainedTerms)
            For Each term In allTerms
                largest = Math.Max(largest, Math.Abs(term.Value))
                Dim key = term.NodeDof()
                Dim expression As SlaveExpression = Nothing
                If slaves.TryGetValue(key, expression) Then
                    constant -= term.Value * expression.Constant
                    constantScale += Math.Abs(term.Value * expression.Constant)
                    For Each pair In expression.Terms
                        AddTo(equation, pair.Key, term.Value * pair.Value)
                    Next
                Else
                    AddTo(equation, key, term.Value)
                End If
            Next
            Dim largestNow As Double = 0
            For Each v In equation.Values
                largestNow = Math.Max(largestNow, Math.Abs(v))
            Next
            For Each key In equation.Keys.ToList()
                If Math.Abs(equation(key)) <= RelativeTolerance * Math.Max(largest, largestNow) Then equation.Remove(key)
            Next

            If equation.Count = 0 Then
                ' Either a repeat of earlier constraints (0 = 0) or a contradiction of them.
                If constant <> 0 AndAlso Math.Abs(constant) > RelativeTolerance * constantScale AndAlso Not mpc.YieldsToOtherConstraints Then
                    conflictNodes(mpc.CondensedTerm.NodeId) = 0
                End If
                Continue For
            End If

            ' The constraint's own condensed dof is kept where it is still free and not tiny,
            ' otherwise the dof with the largest coefficient is condensed.
            Dim pivot As NodeAndDof = Nothing
            Dim pivotValue As Double = 0
            For Each pair In equation
                If Math.Abs(pair.Value) > Math.Abs(pivotValue) Then
                    pivot = pair.Key
                    pivotValue = pair.Value
                End If
            Next
            Dim ownValue As Double
            If equation.TryGetValue(ownSlave, ownValue) AndAlso Math.Abs(ownValue) >= 0.1 * Math.Abs(pivotValue) Then
                pivot = ownSlave
                pivotValue = ownValue
            End If

            Dim newExpression As New SlaveExpression With {.Constant = constant / pivotValue, .Yields = mpc.YieldsToOtherConstraints}
            For Each pair In equation
                If Not pair.Key.Equals(pivot) Then newExpression.Terms(pair.Key) = -pair.Value / pivotValue
            Next

            ' Earlier slaves that retain the new slave get its expression in its place.
            Dim dependents As List(Of NodeAndDof) = Nothing
            If usedBy.TryGetValue(pivot, dependents) Then
                usedBy.Remove(pivot)
                For Each dependentKey In dependents
                    Dim dependent = slaves(dependentKey)
                    Dim factor As Double
                    If Not dependent.Terms.TryGetValue(pivot, factor) Then Continue For
                    dependent.Terms.Remove(pivot)
                    dependent.Constant += factor * newExpression.Constant
                    Dim scale As Double = Math.Abs(factor)
                    For Each pair In newExpression.Terms
                        AddTo(dependent.Terms, pair.Key, factor * pair.Value)
                        MarkUsed(usedBy, pair.Key, dependentKey)
                        scale = Math.Max(scale, Math.Abs(dependent.Terms(pair.Key)))
                    Next
                    For Each key In dependent.Terms.Keys.ToList()
                        If Math.Abs(dependent.Terms(key)) <= RelativeTolerance * scale Then dependent.Terms.Remove(key)
                    Next
                Next
            End If

            slaves(pivot) = newExpression
            slaveOrder.Add(pivot)
            For Each key In newExpression.Terms.Keys
                MarkUsed(usedBy, key, pivot)
            Next
        Next

        If conflictNodes.Count > 0 Then Throw New SolverException("Conflicting constraints on " + CommonUtilities.Pluralify("node", conflictNodes.Count) + " " + CommonUtilities.GenerateCompactList(conflictNodes.Keys, 100) + ".")

        Dim result As New List(Of MpcLowLevel)
        For Each slaveKey In slaveOrder
            Dim expression = slaves(slaveKey)
            Dim mpc As New MpcLowLevel(expression.Yields)
            mpc.CondensedTerm = New NodeDofValue(slaveKey.NodeId, slaveKey.Dof, 1.0)
            mpc.Constant = expression.Constant
            For Each pair In expression.Terms
                mpc.AddRetainedTerm(New NodeDofValue(pair.Key.NodeId, pair.Key.Dof, -pair.Value))
            Next
            result.Add(mpc)
        Next
        Return result
    End Function

    Private Shared Sub AddTo(ByVal terms As Dictionary(Of NodeAndDof, Double), ByVal key As NodeAndDof, ByVal value As Double)
        Dim old As Double
        If terms.TryGetValue(key, old) Then
            terms(key) = old + value
        Else
            terms(key) = value
        End If
    End Sub

    Private Shared Sub MarkUsed(ByVal usedBy As Dictionary(Of NodeAndDof, List(Of NodeAndDof)), ByVal retained As NodeAndDof, ByVal slave As NodeAndDof)
        Dim list As List(Of NodeAndDof) = Nothing
        If Not usedBy.TryGetValue(retained, list) Then
            list = New List(Of NodeAndDof)
            usedBy(retained) = list
        End If
        If Not list.Contains(slave) Then list.Add(slave)
    End Sub

End Class
