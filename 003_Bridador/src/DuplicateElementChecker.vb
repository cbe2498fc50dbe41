''' <summary>
''' Collects ids of elements whose corner nodes match another element in both directions.
''' </summary>
Friend Class DuplicateElementChecker
    Private DuplicateElemIds As New List(Of Integer)

    Public Sub New(model As ModelData)
        ' Indexed by element id from 1 to NumElements.
        Dim elemFound(model.NumElements) As Boolean
        For n = 1 To model.NumNodes
            For Each elemId1 In model.ElementsConnectedToNode(n)
                If Not elemFound(elemId1) Then
                    Dim element1 = model.Element(elemId1)
                    Dim matchingIds As New List(Of Integer)
                    elemFound(elemId1) = True

                    ' finding elements which connect to the same node as element1 with a different element number
                    For Each elemId2 In model.ElementsConnectedToNode(n)
                        If elemId1 = elemId2 Then
                            Continue For ' continuing to the next item in the nbr of elements connected to the node.
                        End If
                        Dim element2 = model.Element(elemId2)
                        If Not MatchElements(element1, element2) Then
                            Continue For
                        End If
                        'if the corners also match the other way round, element1 and element2 are duplicates, mark element2
                        'as found, add its id to matchingIds.
                        If MatchElements(element2, element1) Then
                            elemFound(elemId2) = True
                            matchingIds.Add(elemId2)
                        End If

                    Next
                    ' elemId1 itself is never added, so one element of each matching set stays off
                    ' the list.
                    For Each elemId In matchingIds
                        DuplicateElemIds.Add(elemId)
                    Next
                End If
            Next
        Next
    End Sub

    Private Shared Function MatchElements(firstElement As ElementWrapper, secondElement As ElementWrapper) As Boolean
        For j = 1 To firstElement.Etype
            If firstElement.IsCorner(j) Then
                Dim matched = False
                ' All node positions of the second element are searched, not only its corners.
                For k = 1 To secondElement.Etype
                    If secondElement(k) = firstElement(j) Then
                        matched = True
                    End If
                Next
                If Not matched Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Public Function ElemIds() As List(Of Integer)
        ' Returns a copy so callers cannot change the stored list.
        Return New List(Of Integer)(DuplicateElemIds)
    End Function
End Class
