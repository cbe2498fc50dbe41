' Stores a set of integer ids. Built from a sequence, it starts as a list that keeps insertion
' order and any duplicates. The first Add moves it for good into a dictionary keyed by id. The
' parameterless constructor starts out sorted.
Option Compare Binary

Friend Class ThingSet
    Private ReadOnly SortedItems As New Dictionary(Of Integer, Integer)
    Private UnsortedItems As List(Of Integer)
    Public Sub New(items As IEnumerable(Of Integer))
        UnsortedItems = New List(Of Integer)
        UnsortedItems.AddRange(items)
    End Sub
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The first Add copies the list into the dictionary, which merges duplicates, then drops the
    ''' list. After that, IsSorted stays true.
    ''' </summary>
    Public Sub Add(thingId As Integer)
        If Not IsSorted Then
            SortedItems.Clear()
            For Each item As Integer In UnsortedItems
                SortedItems(item) = 0
            Next
            UnsortedItems = Nothing
        End If
        SortedItems(thingId) = 0
    End Sub
    ''' <summary>
    ''' Returns a new list on each call. For example, the unsorted list {5,2,5} gives 5,2,5, but
    ''' after Add(1) it gives 1,2,5.
    ''' </summary>
    Public Function Items() As IList(Of Integer)
        Dim out As New List(Of Integer)
        If IsSorted Then
            out.AddRange(SortedItems.Keys)
            out.Sort()
        Else
            out.AddRange(UnsortedItems)
        End If
        Return out
    End Function

    Public ReadOnly Property IsSorted As Boolean
        Get
            Return UnsortedItems Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Checks only the dictionary. It compares counts, then membership of each given id.
    ''' </summary>
    Public Function MatchesSorted(sortedContents As IList(Of Integer)) As Boolean
        If sortedContents.Count = SortedItems.Count Then
            For i As Integer = 0 To sortedContents.Count - 1
                If Not SortedItems.ContainsKey(sortedContents(i)) Then
                    Return False
                End If
            Next
            Return True
        End If
        Return False
    End Function
End Class
