Partial Class Ccx12dFile

  ''' <summary>
  ''' Where each node of an expanded element comes from, by the number of original and expanded
  ''' nodes: entry k is the index of the original node that expanded node k stands for. Beams turn
  ''' into bricks around their axis; shells and plane elements into bricks through their thickness.
  ''' </summary>
  Private Shared ReadOnly ExpansionTables As New Dictionary(Of Tuple(Of Integer, Integer), Integer()) From {
    {Tuple.Create(2, 8), {0, 1, 1, 0, 0, 1, 1, 0}},
    {Tuple.Create(3, 20), {0, 2, 2, 0, 0, 2, 2, 0, 1, 2, 1, 0, 1, 2, 1, 0, 0, 2, 2, 0}},
    {Tuple.Create(3, 6), {0, 1, 2, 0, 1, 2}},
    {Tuple.Create(4, 8), {0, 1, 2, 3, 0, 1, 2, 3}},
    {Tuple.Create(6, 15), {0, 1, 2, 0, 1, 2, 3, 4, 5, 3, 4, 5, 0, 1, 2}},
    {Tuple.Create(8, 20), {0, 1, 2, 3, 0, 1, 2, 3, 4, 5, 6, 7, 4, 5, 6, 7, 0, 1, 2, 3}}}

  ''' <summary>
  ''' Reads the solver's list of expanded 1D and 2D elements: for each, a line "ELEMENT ... with
  ''' nodes:", the original nodes, a line "is expanded into ... with topology:", and the expanded
  ''' nodes up to the next empty line. Elements of unknown expansion map no nodes.
  ''' </summary>
  Public Sub New(ByVal fileName As String)
    ExpandedToOrig = New Generic.Dictionary(Of Integer, Integer)
    Dim lines As String() = IO.File.ReadAllLines(fileName)
    Dim i As Integer = 0
    While i < lines.Length
      If Not lines(i).TrimStart.StartsWith("ELEMENT") OrElse Not lines(i).Contains("with nodes:") Then
        i += 1
        Continue While
      End If
      i += 1
      Dim original As New Generic.List(Of Integer)
      While i < lines.Length AndAlso Not lines(i).Contains("expanded into")
        original.AddRange(ParseLineOfInts(lines(i)))
        i += 1
      End While
      i += 1
      Dim expanded As New Generic.List(Of Integer)
      While i < lines.Length AndAlso lines(i).Trim <> ""
        expanded.AddRange(ParseLineOfInts(lines(i)))
        i += 1
      End While
      Dim table As Integer() = Nothing
      If ExpansionTables.TryGetValue(Tuple.Create(original.Count, expanded.Count), table) Then
        For k = 0 To expanded.Count - 1
          ExpandedToOrig(expanded(k)) = original(table(k))
        Next
      End If
    End While
  End Sub

End Class
