' Stores key/value pairs in two parallel arrays sorted by key and looks up values by linear
' interpolation between neighbouring keys. There are two ways to fill the table. AddNextPair
' writes, in ascending key order, into the size given to the constructor. AddUnsortedPair is
' followed by one FinishAddingUnsortedPairs, which sorts and resizes. The enumerator walks the
' same arrays and yields each pair as a two-element {key, value} array.
Imports System.Collections
Imports System.Collections.Generic

Friend Class InterpolationTable
    Implements IEnumerable(Of Double())

    Private Keys() As Double
    Private Values() As Double

    Private NumPairs As Integer
    Private CurrentPos As Integer
    Private SortedPairs As SortedDictionary(Of Double, Double)

    Public Sub New(ByVal size As Integer)
        NumPairs = size
        ReDim Keys(NumPairs - 1)
        ReDim Values(NumPairs - 1)

        SortedPairs = New SortedDictionary(Of Double, Double)

        CurrentPos = 0
    End Sub

    ''' <summary>
    ''' Copies the arrays and the fill position; pairs added by AddUnsortedPair but not yet finished
    ''' are not carried over, as the copy's SortedPairs starts empty.
    ''' </summary>
    Public Function DeepCopy() As InterpolationTable
        Dim Copy As New InterpolationTable(Me.NumPairs)
        Array.Copy(Keys, Copy.Keys, Me.Keys.Length)
        Array.Copy(Values, Copy.Values, Me.Values.Length)
        Copy.CurrentPos = Me.CurrentPos

        Return Copy
    End Function

    'these table adding functions assume the table is being filled in properly
    Public Sub AddNextPair(ByVal key As Double, ByVal value As Double)
        Keys(CurrentPos) = key
        Values(CurrentPos) = value
        CurrentPos = CurrentPos + 1
    End Sub

    ''' <summary>
    ''' A repeated key overwrites the earlier value, so duplicates collapse to the last one added.
    ''' </summary>
    Public Sub AddUnsortedPair(ByVal key As Double, ByVal value As Double)
        SortedPairs.Item(key) = value
    End Sub

    Public Sub FinishAddingUnsortedPairs()
        ' NumPairs becomes the number of distinct keys, replacing the constructor's size;
        ' SortedDictionary returns keys in ascending order, which the BinarySearch in
        ' InterpolateLinear relies on.
        NumPairs = SortedPairs.Count
        ReDim Keys(NumPairs - 1)
        ReDim Values(NumPairs - 1)

        Dim i As Integer
        For Each x As Double In SortedPairs.Keys
            Keys(i) = x
            Values(i) = SortedPairs(x)
            i = i + 1
        Next
        SortedPairs.Clear()
    End Sub

    Public Function Count() As Integer
        Return NumPairs
    End Function

    'given a key, find the value at that key
    Public Function InterpolateLinear(ByVal desiredKey As Double) As Double
        ' BinarySearch needs ascending keys; on a miss it returns the bitwise complement of the
        ' index of the first larger key, which Not Result recovers.
        Dim Result As Integer = Array.BinarySearch(Keys, desiredKey)

        'handle the 0 length case
        If NumPairs = 0 Then
            Return 0
        ElseIf Result >= 0 Then
            Return Values(Result)
        ElseIf Result < 0 And (Not Result) >= NumPairs Then
            Return Values(NumPairs - 1)
        ElseIf Result < 0 And (Not Result) < NumPairs Then
            ' Interpolates between the two bracketing keys. Example: keys {0,10,20}, values
            ' {5,15,35}, key 12 gives Not Result = 2, Percent = 0.2, result 15*0.8 + 35*0.2 = 19.
            ' Keys below the first or above the last clamp to the end values.
            If (Not Result) <> 0 Then
                Dim Percent As Double
                Percent = (desiredKey - Keys((Not Result) - 1)) / _
                          (Keys(Not Result) - Keys((Not Result) - 1))
                Return Values((Not Result) - 1) * (1 - Percent) + _
                       Values(Not Result) * Percent
            Else
                Return Values(0)
            End If
        End If
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Double()) Implements System.Collections.Generic.IEnumerable(Of Double()).GetEnumerator
        Return New InterpolationTableEnumerator(Keys, Values)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Sub ChangeUnits(ByVal oldKeyUnit As UnitClass, ByVal newKeyUnit As UnitClass, ByVal oldValueUnit As UnitClass, ByVal newValueUnit As UnitClass)
        ' Only the first NumPairs entries are converted, the keys and the values each with their
        ' own pair of units.
        For i As Integer = 0 To NumPairs - 1
            Keys(i) = oldKeyUnit.ConvertToOther(Keys(i), newKeyUnit)
            Values(i) = oldValueUnit.ConvertToOther(Values(i), newValueUnit)
        Next
    End Sub
End Class

Friend Class InterpolationTableEnumerator
    Implements IEnumerator(Of Double())
    Private CurrentIndex As Integer
    Private Keys() As Double
    Private Values() As Double

    Public Sub New(ByVal keys() As Double, ByVal values() As Double)
        Me.Keys = keys
        Me.Values = values
        CurrentIndex = -1
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#End Region

    Public ReadOnly Property Current() As Double() Implements System.Collections.Generic.IEnumerator(Of Double()).Current
        Get
            ' A new array is built on each call, so callers may keep or change it without touching
            ' the table.
            Return New Double() {Keys(CurrentIndex), Values(CurrentIndex)}
        End Get
    End Property

    Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        CurrentIndex = CurrentIndex + 1
        ' Runs over the whole Keys array, whose length equals NumPairs after either fill method.
        Return CurrentIndex <= Keys.Length - 1
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        CurrentIndex = -1
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
