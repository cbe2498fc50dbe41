' Collects a square sparse matrix's pattern row by row, packs it into one-based compressed-row
' arrays, lets entries be filled by (row, col) and solves several right-hand sides at once through
' MathDll.PardisoUnsym. Calls must run in this order: New, SetNonZeroInStructure, AllocateMatrix
' once, then Matrix and SetRhs, then Solve and GetSolution.
Imports System.Collections.Generic
Class EquationsUnsymmetric
    Dim RHSs(,), Solutions(,) As Double ' (rhs,row)
    Dim NumRows As Integer
    Dim NumRHSs As Integer
    Dim RowColLinks() As SortedList(Of Integer, Integer)
    Public Sub New(numRows As Integer, numRHSs As Integer)
        Me.NumRows = numRows
        Me.NumRHSs = numRHSs
        ReDim RHSs(0 To numRHSs - 1, 0 To numRows - 1)
        ReDim Solutions(0 To numRHSs - 1, 0 To numRows - 1)
        ' Slot 0 is unused, so rows index from 1; each SortedList keeps its row's columns in
        ' ascending order, which the binary search in MatrixSearch needs.
        ReDim RowColLinks(0 To numRows)
        For i = 1 To numRows
            RowColLinks(i) = New SortedList(Of Integer, Integer)
        Next
        For i = 1 To numRows
            RowColLinks(i)(i) = 0 ' pre-initialise leading diagonal for speed
        Next
    End Sub
    Public Sub SetNonZeroInStructure(row As Integer, col As Integer)
        ' Only the key matters; setting the same pair twice overwrites it, so duplicates add no
        ' entry.
        RowColLinks(row)(col) = 0
    End Sub
    Dim A() As Double
    Dim ia() As Integer
    Dim ja() As Integer
    ''' <summary>
    ''' Ready to fill the matrix. Must be called once before using Matrix()
    ''' </summary>
    Public Sub AllocateMatrix()
        Dim count As Integer = 0
        For i = 1 To NumRows
            count += RowColLinks(i).Count
        Next
        ReDim A(0 To count - 1)
        ReDim ja(0 To count - 1)
        ReDim ia(0 To NumRows)
        ' ia holds one-based positions into A and ja, and ia(NumRows) = count + 1 closes the last
        ' row.
        Dim index As Integer = 1
        For i = 1 To NumRows
            ia(i - 1) = index
            For Each colKey In RowColLinks(i).Keys
                ja(index - 1) = colKey
                index += 1
            Next
        Next
        ia(NumRows) = count + 1
    End Sub
    Private Function MatrixSearch(row As Integer, col As Integer) As Integer
        ' binary search for the index of the matrix entry matching row(base 1) col(base1)
        ' return -1 if the entry is not found
        If row > 0 Then
            ' lo and hi bracket the row's entries exclusively: ia(row-1)=4 and ia(row)=7 give lo=3
            ' and hi=7, which probes 5, then 4 or 6, and returns -1 once the gap halves to 0; a
            ' hit is returned zero-based for indexing A.
            Dim lo As Integer = ia(row - 1) - 1
            Dim hi As Integer = ia(row) - 1 + 1
            Dim region As Integer
            Do
                region = (hi - lo) \ 2
                If region <= 0 Then
                    Return -1
                End If
                region = lo + region
                If ja(region - 1) < col Then
                    lo = region
                ElseIf ja(region - 1) > col Then
                    hi = region
                Else
                    Return region - 1
                End If
            Loop
        Else
            Return -1
        End If
    End Function
    Default Public Property Matrix(row As Integer, col As Integer) As Double
        Get
            Dim i As Integer = MatrixSearch(row, col)
            ' Entries outside the structure read as 0, but the setter throws for them, so every
            ' entry to be written must be in the structure.
            If i >= 0 Then
                Return A(i)
            Else
                Return 0.0
            End If
        End Get
        Set(value As Double)
            Dim i As Integer = MatrixSearch(row, col)
            If i >= 0 Then
                A(i) = value
            Else
                Throw New Exception("E159563")
            End If
        End Set
    End Property
    Public Sub SetRhs(rhs As Integer, row As Integer, value As Double)
        RHSs(rhs - 1, row - 1) = value
    End Sub
    ''' <summary>
    ''' With no rows the solver is skipped and 0 is returned; otherwise Solve itself is passed as
    ''' the last argument to carry the solver's result.
    ''' </summary>
    Public Function Solve() As Integer
        If NumRows > 0 Then
            Call MathDll.PardisoUnsym(NumRows, A, ia, ja, NumRHSs, RHSs, Solutions, Solve)
        End If
    End Function
    Public Function GetSolution(rhs As Integer, row As Integer) As Double
        Return Solutions(rhs - 1, row - 1)
    End Function
End Class
