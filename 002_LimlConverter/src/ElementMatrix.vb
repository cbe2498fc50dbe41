''' <summary>
''' Holds one element's square matrix with the ordered freedom types of its nodes and its node
''' links; the constructor sizes the matrix from these, and the default indexer mirrors each write
''' across the diagonal unless symmetry is turned off.
''' </summary>
Class ElementMatrix
    Private Matrix As LittleMatrix
    Private _NumberOfNodes As Integer
    Private _DofsPerNode As Integer
    Private Links() As Integer
    Private EnforceSymmetry As Boolean
    Private _Dofs As New List(Of PointLoad.PointLoadType)
    Private DofReverse(PointLoad.PointLoadType.MaxTypes) As Integer
    Sub New(ByVal eType As Integer, ByVal elementDofs As IEnumerable(Of PointLoad.PointLoadType), ByVal elementLinks() As Integer, Optional ByVal enforceSymmetry As Boolean = True)
        _NumberOfNodes = eType
        Dim dof As Integer = 1
        For Each x In elementDofs
            _Dofs.Add(x)
            ' Records each freedom type's 1-based position in the given order, so the type listed
            ' second maps to 2.
            DofReverse(x) = dof
            dof += 1
        Next
        _DofsPerNode = _Dofs.Count
        Links = elementLinks
        EnforceSymmetry = enforceSymmetry
        ' Side length is nodes times freedoms per node: 4 nodes with 3 freedoms gives a 12 by 12
        ' matrix.
        Matrix = New LittleMatrix(NumberOfNodes * _DofsPerNode, NumberOfNodes * _DofsPerNode)
    End Sub
    ReadOnly Property NumberOfNodes() As Integer
        Get
            Return _NumberOfNodes
        End Get
    End Property

    Default Public WriteOnly Property ValueByIndex(ByVal row As Integer, ByVal col As Integer) As Double
        Set(ByVal value As Double)
            Matrix(row, col) = value
            If EnforceSymmetry = True Then
                Matrix(col, row) = value
            End If
        End Set
    End Property

End Class
