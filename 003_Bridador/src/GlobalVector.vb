''' <summary>
''' Holds one Double per global degree of freedom and uses an IDofKnower to translate between (node,
''' dof type) pairs and global dof numbers, which start at 1. Entries are filled either in global
''' dof order through AddValue or by node and dof through the default property. The arithmetic and
''' norm methods walk global dofs 1 to NumberOfDofs, and those that return a vector build a new
''' GlobalVector on the same dof knower, leaving the operands unchanged. The array length is fixed
''' when the vector is constructed.
''' </summary>
Friend Class GlobalVector
    Implements IGlobalVector


    ''' <summary>
    ''' Indexed by global dof number, so element 0 is never used.
    ''' </summary>
    Private values() As Double
    Private DofMeaningProvider As IDofKnower
    ''' <summary>
    ''' Next global dof slot that AddValue will fill.
    ''' </summary>
    Private IteratorForAdding As Integer

    Public Sub New(dofMeaningProvider As IDofKnower)
        Me.DofMeaningProvider = dofMeaningProvider
        ' ReDim values(n) gives indices 0 to n, so every global dof 1 to n has a slot; for example
        ' 6 dofs give 7 elements.
        ReDim values(dofMeaningProvider.NumberOfDofs)
        Me.IteratorForAdding = 1
    End Sub

    Public Sub SetDofMeaningProvider(value As IDofKnower) Implements IGlobalVector.SetDofMeaningProvider
        DofMeaningProvider = value
    End Sub

    Public Sub AddValue(value As Double) Implements IGlobalVector.AddValue
        ' Values must arrive in global dof order; after NumberOfDofs calls, any further call
        ' throws.
        If IteratorForAdding <= DofMeaningProvider.NumberOfDofs Then
            values(IteratorForAdding) = value
            IteratorForAdding += 1
        Else
            Throw New Exception("E657432")
        End If
    End Sub

    'Check to see if the specified dof has a value in this vector
    Public Function HasValue(nodeId As Integer, dof As PointLoad.PointLoadType) As Boolean
        ' GetGlobalDof returns -1 when the node is out of range or does not carry this dof type.
        Return DofMeaningProvider.GetGlobalDof(nodeId, dof) >= 0
    End Function

    'Get the value of a specified global vector entry
    Default Public Property Value(nodeId As Integer, dof As PointLoad.PointLoadType) As Double Implements IGlobalVector.Value
        Get
            ' A dof that is not present reads as 0.0 instead of failing, and the setter ignores
            ' writes to it.
            If DofMeaningProvider.GetGlobalDof(nodeId, dof) >= 0 Then
                Return values(DofMeaningProvider.GetGlobalDof(nodeId, dof))
            Else : Return 0.0
            End If
        End Get
        Set(value As Double)
            If DofMeaningProvider.GetGlobalDof(nodeId, dof) >= 0 Then
                values(DofMeaningProvider.GetGlobalDof(nodeId, dof)) = value
            End If
        End Set
    End Property

    'Make a completely separate copy of this global vector
    Public Function DeepCopy() As GlobalVector
        ' The copy shares the same dof knower; only the numbers are duplicated.
        Dim retval As New GlobalVector(DofMeaningProvider)
        For i = 1 To DofMeaningProvider.NumberOfDofs
            retval.values(i) = values(i)
        Next
        Return retval
    End Function

    'Multiply a global vector by a constant
    Public Overloads Function Times(constant As Double) As GlobalVector
        Dim retval As New GlobalVector(DofMeaningProvider)
        For i = 1 To DofMeaningProvider.NumberOfDofs
            retval.values(i) = values(i) * constant
        Next
        Return retval
    End Function

    'Add two global vectors
    Public Overloads Function Plus(otherVector As GlobalVector) As GlobalVector
        Dim retval As New GlobalVector(DofMeaningProvider)
        For i = 1 To DofMeaningProvider.NumberOfDofs
            ' Entries are paired by global dof number, so both vectors must use the same dof
            ' numbering.
            retval.values(i) = values(i) + otherVector.values(i)
        Next
        Return retval
    End Function

    'Subtract two global vectors
    Public Overloads Function Minus(otherVector As GlobalVector) As GlobalVector
        Dim retval As New GlobalVector(DofMeaningProvider)
        For i = 1 To DofMeaningProvider.NumberOfDofs
            retval.values(i) = values(i) - otherVector.values(i)
        Next
        Return retval
    End Function

    'Norm of global vector
    Public Function Norm2() As Double Implements IGlobalVector.Norm2
        Dim sum As Double
        For i = 1 To DofMeaningProvider.NumberOfDofs
            sum += values(i) ^ 2
        Next
        Return Math.Sqrt(sum)
    End Function

    'Norm of a subset of dofs in a global vector
    Public Function Norm2Restricted(dof1 As PointLoad.PointLoadType, Optional dof2 As PointLoad.PointLoadType = PointLoad.PointLoadType.Invalid, Optional dof3 As PointLoad.PointLoadType = PointLoad.PointLoadType.Invalid) As Double
        Dim sum As Double
        For i = 1 To DofMeaningProvider.NumberOfDofs
            Dim Dof As PointLoad.PointLoadType = DofMeaningProvider.GetDof(i)
            ' The unused optional dof types default to Invalid, so for example Norm2Restricted(a,
            ' b) sums the squares of only the entries whose type is a or b.
            If Dof = dof1 Or Dof = dof2 Or Dof = dof3 Then
                sum += values(i) ^ 2
            End If
        Next
        Return Math.Sqrt(sum)
    End Function

    Public Function MaxAbsValue(ByRef maxNodeId As Integer, dof1 As PointLoad.PointLoadType, Optional dof2 As PointLoad.PointLoadType = PointLoad.PointLoadType.Invalid, Optional dof3 As PointLoad.PointLoadType = PointLoad.PointLoadType.Invalid) As Double
        Dim absVal As Double = 0
        maxNodeId = 0
        For i = 1 To DofMeaningProvider.NumberOfDofs
            Dim Dof As PointLoad.PointLoadType = DofMeaningProvider.GetDof(i)
            If Dof = dof1 Or Dof = dof2 Or Dof = dof3 Then
                Dim thisAbsVal = Math.Abs(values(i))
                ' Because the comparison is >=, a tie goes to the later global dof; if no dof
                ' matches, maxNodeId stays 0 and the result is 0.
                If thisAbsVal >= absVal Then
                    absVal = thisAbsVal
                    maxNodeId = DofMeaningProvider.GetNodeId(i)
                End If
            End If
        Next
        Return absVal
    End Function

    'Transposed global vector multiplied by a global vector
    Public Overloads Function TransposeTimes(otherVector As GlobalVector) As Double
        Dim sum As Double
        For i = 1 To DofMeaningProvider.NumberOfDofs
            sum += values(i) * otherVector.values(i)
        Next
        Return sum
    End Function

    'Allows you to get the value of a global vector entry by its global dof number
    Public ReadOnly Property ValueByGlobalDof(globalDof As Integer) As Double Implements IGlobalVector.ValueByGlobalDof
        Get
            ' The global dof number is used directly as the array index, with no check against the
            ' dof knower.
            Return values(globalDof)
        End Get
    End Property

    Public Function GetAll() As IEnumerable(Of NodeDofValue)
        Dim retList As New List(Of NodeDofValue)
        For i = 1 To DofMeaningProvider.NumberOfDofs
            ' Entries come out in global dof order, each paired with its node and dof type.
            retList.Add(New NodeDofValue(DofMeaningProvider.GetNodeId(i), DofMeaningProvider.GetDof(i), values(i)))
        Next
        Return retList
    End Function

    Public Function GetAll1Dof() As Double()
        ' One slot per node, indexed by node id, with slot 0 unused; a node with no dof stays 0,
        ' and if a node carries several dofs, the value of the highest-numbered one is kept.
        Dim retList(DofMeaningProvider.NumberOfNodes) As Double
        For i = 1 To DofMeaningProvider.NumberOfDofs
            Dim nodeId As Integer = DofMeaningProvider.GetNodeId(i)
            retList(nodeId) = values(i)
        Next
        Return retList
    End Function


End Class
