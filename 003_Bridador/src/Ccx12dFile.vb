''' <summary>
''' Looks up original node numbers from expanded ones, with 0 for any number it does not know.
''' </summary>
Class Ccx12dFile

  Private ExpandedToOrig As Generic.Dictionary(Of Integer, Integer)
  ''' <summary>
  ''' Tokens split on spaces; only values above 0 are kept, in order.
  ''' </summary>
  Private Function ParseLineOfInts(ByVal line As String) As Generic.IList(Of Integer)
    Dim tokens = line.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
    Dim expandedResultNodeIds As New Generic.List(Of Integer)
    For Each token In tokens
      Dim val = CommonUtilities.ValInt(token)
      If val > 0 Then
        expandedResultNodeIds.Add(val)
      End If
    Next
    Return expandedResultNodeIds

  End Function

  Public Function OriginalNodeId(ByVal expandedNodeId As Integer) As Integer
    Dim MaxNodeId As Integer
    If ExpandedToOrig.TryGetValue(expandedNodeId, MaxNodeId) Then
      Return MaxNodeId
    Else
      Return 0 ' Don't recognize the node.
    End If
  End Function


End Class
