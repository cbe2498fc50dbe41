''' <summary>
''' Holds shell stiffness blocks: per-layer membrane matrices with their running sum, bending and
''' coupling matrices, and bending and coupling offset terms. CombinedOffset assembles the summed
''' membrane and the two offset blocks into one 6-by-6 matrix.
''' </summary>
Class ShellStiffnessMatrices
    
    Private NumLayers As Integer

    Public Sub New(numberOfLayers As Integer)
        NumLayers = numberOfLayers

        ' Creates NumLayers + 1 matrices, at indices 0 to NumLayers.
        Me._LayerMembrane = New List(Of LittleMatrix)
        For i = 0 To NumLayers
            Dim p As New LittleMatrix(3, 3)
            _LayerMembrane.Add(p)
        Next
    End Sub

    Public Function CombinedOffset() As LittleMatrix
        'Note a few coordinate systems overlap here
        Dim ret As New LittleMatrix(6, 6)
        ' Membrane fills the top-left block and the bending offset the bottom-right block. The
        ' coupling offset fills both off-diagonal blocks untransposed, e.g. coupling entry (1, 2)
        ' lands at (1, 5) and (4, 2).
        For r = 1 To 3
            For c = 1 To 3
                ret(r, c) = Me.Membrane(r, c)
                ret(r, c + 3) = Me._CouplingOffset(r, c)
                ret(r + 3, c) = Me._CouplingOffset(r, c)
                ret(r + 3, c + 3) = Me._BendingOffset(r, c)
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    ''' The offset arrays are declared (3, 3), so indices 1 to 3 are valid; CombinedOffset never
    ''' reads index 0.
    ''' </summary>
    Default WriteOnly Property BendingOffset(row As Integer, col As Integer) As Double
        Set(value As Double)
            _BendingOffset(row, col) = value
        End Set
    End Property

    WriteOnly Property CouplingOffset(row As Integer, col As Integer) As Double
        Set(value As Double)
            _CouplingOffset(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a value also adds it into the summed membrane, so writing the same entry twice
    ''' counts both values there.
    ''' </summary>
    Property LayerMembrane(layerNo As Integer, row As Integer, col As Integer) As Double
        Get
            Return _LayerMembrane(layerNo)(row, col)
        End Get
        Set(value As Double)
            _LayerMembrane(layerNo)(row, col) = value
            _Membrane(row, col) += value
        End Set
    End Property
    Public ReadOnly Property LayerMembraneMatrix(layerNo As Integer) As LittleMatrix
        Get
            Return _LayerMembrane(layerNo)
        End Get
    End Property
    ReadOnly Property Membrane(row As Integer, col As Integer) As Double
        Get
            Return _Membrane(row, col)
        End Get
    End Property

    Public ReadOnly Property MembraneMatrix As LittleMatrix
        Get
            Return _Membrane
        End Get
    End Property
    Private _LayerMembrane As List(Of LittleMatrix)
    Private _Membrane As New LittleMatrix(3, 3)
    Public Bending As New LittleMatrix(3, 3)
    Public Coupling As New LittleMatrix(3, 3)
    Private _BendingOffset(3, 3) As Double
    Private _CouplingOffset(3, 3) As Double
    Public Shear(6, 6), Q(6, 6) As Double
End Class
