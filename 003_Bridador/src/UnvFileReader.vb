Imports System.IO
Imports System.Text

''' <summary>
''' Reads Universal File Format (UFF) files.
''' </summary>
Friend Class UnvFileReader

  ''' <summary>
  ''' Maps a physical property table id to its name. StoreComponentName keeps the first name seen
  ''' for an id, so a later table with the same id does not overwrite it.
  ''' </summary>
  Dim PhysicalPropertyNames As New Dictionary(Of Integer, String)
  ''' <summary>
  ''' Caches the model component index assigned to each physical property table id. GetComponent
  ''' fills it on first use, so every element sharing a table gets the same component.
  ''' </summary>
  Dim PhysicalPropertyComponentIds As New Dictionary(Of Integer, Integer)

  ''' <summary>
  ''' Reads the mesh data from the UNV file into the given model.
  ''' </summary>
  Public Sub Read(fileName As String, model As Bridador.ModelData, ByRef hasUnits As Boolean, ignoreUnits As Boolean)

    ' Lines, DataSets and CurrentLine are shared with ReadNextDataSet and FindNextDelimiter, which
    ' walk the file line by line. They must be reset here before the splitting loop runs.
    Lines = File.ReadAllLines(fileName)
    DataSets = New List(Of UnvDataSet)
    CurrentLine = 0

    ' Each pass consumes one block bounded by "    -1" delimiter lines, so the loop ends once no
    ' further delimiter is found.
    While CurrentLine < Lines.Length
      ReadNextDataSet()
    End While

    ' Read node coordinates.
    Dim nodesDataSet As UnvDataSet = FindFirstDataSet(2411)
    If nodesDataSet IsNot Nothing Then
      ' Each node in data set 2411 takes two lines. The first line holds the node id in columns
      ' 0-9, and the second holds three 25-character coordinates. A trailing odd line is ignored.
      For i = 0 To nodesDataSet.Content.Length \ 2 - 1
        Dim nodeId As Integer = ValInt(nodesDataSet.Content(i * 2).Substring(0, 10))
        ' Pads the model with NoValue nodes up to nodeId so the file's node id can be used
        ' directly as the model index. For example, with 3 nodes present and nodeId 7, nodes 4 to
        ' 7 are added. Ids that skip numbers leave NoValue nodes in between.
        For j As Integer = model.NumNodes + 1 To nodeId
          model.AddNode(NoValue, NoValue, NoValue)
        Next
        model.Mesh.X(nodeId) = ParseFortranDouble(nodesDataSet.Content(i * 2 + 1).Substring(0, 25))
        model.Mesh.Y(nodeId) = ParseFortranDouble(nodesDataSet.Content(i * 2 + 1).Substring(25, 25))
        model.Mesh.Z(nodeId) = ParseFortranDouble(nodesDataSet.Content(i * 2 + 1).Substring(50, 25))
      Next
    End If

    ' Read physical property table.
    Dim physicalPropertiesDataSet As UnvDataSet = FindFirstDataSet(2470)
    If physicalPropertiesDataSet IsNot Nothing Then
      Dim i = 0
      ' Each record has a header line with the id in columns 0-9 and the property count in columns
      ' 20-29, followed by a name line and then the property blocks. The condition makes sure both
      ' the header and the name line exist.
      While i + 1 < physicalPropertiesDataSet.Content.Length
        Dim id As Integer = ValInt(physicalPropertiesDataSet.Content(i).Substring(0, 10))
        Dim numNames As Integer = ValInt(physicalPropertiesDataSet.Content(i).Substring(20, 10))
        i += 1
        Dim name = physicalPropertiesDataSet.Content(i).Trim
        i += 1
        For j As Integer = 1 To numNames
          ReadNextProperty(physicalPropertiesDataSet.Content, i)
        Next
        StoreComponentName(id, name)
      End While
    End If

    ' The highest element dimension, 0 to 3, is needed before any element is stored. The second
    ' pass keeps or drops each element depending on it, so a separate first pass over the whole
    ' set is required.
    Dim maxElementDimension As Integer = 0
    ' Find the element data set.
    Dim elementsDataSet As UnvDataSet = FindFirstDataSet(2412)

    If elementsDataSet IsNot Nothing Then
      ' Find highest-dimensionality shape.
      Dim i As Integer = 0
      While i < elementsDataSet.Content.Length
        Dim elemId As Integer, shape As ShapeType, physicalPropertiesTable As Integer, unvNodes As Integer()
        ' This pass only needs the shape, but ReadElement still advances i past the whole record,
        ' which keeps the loop in step with the record boundaries.
        ReadElement(elementsDataSet, i, Nothing, elemId, shape, physicalPropertiesTable, unvNodes)
        If ElementWrapper.IsLine(shape) Then
          maxElementDimension = Math.Max(maxElementDimension, 1)
        ElseIf ElementWrapper.IsFlat(shape) Then
          maxElementDimension = Math.Max(maxElementDimension, 2)
        ElseIf ElementWrapper.IsVolume(shape) Then
          maxElementDimension = Math.Max(maxElementDimension, 3)
        End If
      End While

      ' Read element connectivity, with shapes available.
      i = 0
      While i < elementsDataSet.Content.Length
        Dim links As Integer()

        Dim elemId As Integer, shape As ShapeType, physicalPropertiesTable As Integer, unvNodes As Integer()
        ReadElement(elementsDataSet, i, links, elemId, shape, physicalPropertiesTable, unvNodes)

        ' VB's And binds tighter than Or. The rule therefore keeps line elements only in a pure
        ' line mesh, and drops them whenever flat or volume elements exist. For example, in a mesh
        ' of beams and hexahedra the beams are skipped. Elements of unknown shape are always
        ' skipped.
        If shape <> ShapeType.None And (maxElementDimension = 1 And ElementWrapper.IsLine(shape) Or maxElementDimension > 1 And Not ElementWrapper.IsLine(shape)) Then
          ' Pads the element list up to elemId, the same way nodes are padded, so the file's
          ' element id is the model index.
          For j As Integer = model.NumElements + 1 To elemId
            model.Mesh.AddElement()
          Next
          model.Element(elemId).Clipped = True
          model.ElementShape(elemId) = shape
          ' Position j of the model element takes the file node at position unvNodes(j-1), which
          ' reorders the nodes. For example, a QUAD8 from descriptor 44 gets model node 2 from
          ' file node 5.
          For j = 1 To ElementImplementation.EType(shape)
            model.ElementNode(elemId, j) = links(unvNodes(j - 1))
          Next
          ' In a volume mesh, flat elements are not assigned a component, so their property tables
          ' do not create components.
          If Not (maxElementDimension = 3 And ElementWrapper.IsFlat(shape)) Then
            model.Element(elemId).ComponentId = GetComponent(model, physicalPropertiesTable)
          End If
        End If
      End While
    End If

    ' Find the node set data to read in named selections.
    Dim nodeSelectionsDataSet As UnvDataSet
    ' The variable starts as Nothing, so the group data sets are tried in the order 2477, 2467,
    ' 2452, 2435. Only the first one found is read.
    If nodeSelectionsDataSet Is Nothing Then nodeSelectionsDataSet = FindFirstDataSet(2477)
    If nodeSelectionsDataSet Is Nothing Then nodeSelectionsDataSet = FindFirstDataSet(2467)
    If nodeSelectionsDataSet Is Nothing Then nodeSelectionsDataSet = FindFirstDataSet(2452)
    If nodeSelectionsDataSet Is Nothing Then nodeSelectionsDataSet = FindFirstDataSet(2435)
    If nodeSelectionsDataSet IsNot Nothing Then
      Dim i = 0
      While i < nodeSelectionsDataSet.Content.Length
        ' A group header carries the entity count in columns 70-79. The next line is the group
        ' name, and the entity lines follow it.
        Dim numIds As Integer = ValInt(nodeSelectionsDataSet.Content(i).Substring(70, 10))
        Dim name As String = nodeSelectionsDataSet.Content(i + 1).Trim
        If numIds > 0 Then
          ' The type code of the first entry decides the kind of selection: 7 for nodes, 8 for
          ' elements.
          Dim selectionWhatCode As Integer = CommonUtilities.ValInt(nodeSelectionsDataSet.Content(i + 2).Substring(0, 10))
          Dim isVolumeSelection As Boolean = False
          Dim selection As INamedSelection
          Select Case selectionWhatCode
            Case 7
              selection = model.NamedSelections.AddNodeSelection(name, False)
            Case 8
              ' The second field of the first entry is an element id. If that element is flat in a
              ' volume mesh, the group becomes a face selection. This relies on the elements
              ' having been read above.
              Dim targetView As Integer = CommonUtilities.ValInt(nodeSelectionsDataSet.Content(i + 2).Substring(10, 10))
              If targetView = 0 Then
                selection = model.NamedSelections.AddElementSelection(name, False)
              ElseIf model.Element(targetView).IsFlat And maxElementDimension = 3 Then
                selection = model.NamedSelections.AddFaceSelection(name, False)
                isVolumeSelection = True
              Else
                selection = model.NamedSelections.AddElementSelection(name, False)
              End If
          End Select
          Dim sb As New StringBuilder()
          ' Entries are packed two per line, so (numIds-1)\2+1 lines are joined. For example,
          ' numIds 5 joins 3 lines. Each line must be 80 characters wide for the fixed
          ' 40-character offsets below to line up.
          For j As Integer = 0 To (numIds - 1) \ 2
            sb.Append(nodeSelectionsDataSet.Content(i + 2 + j))
          Next
          Dim s As String = sb.ToString
          For n = 1 To numIds
            ' Entry n starts at character (n-1)*40, with its type code in the first 10 characters
            ' and the object id in the next 10.
            Dim whatCode As Integer = ValInt(s.Substring((n - 1) * 40, 10))
            Dim objectId As Integer = ValInt(s.Substring((n - 1) * 40 + 10, 10))
            ' Entries whose type code differs from the first entry's, and entries with a zero id,
            ' are skipped.
            If objectId > 0 And whatCode = selectionWhatCode AndAlso selection IsNot Nothing Then
              If isVolumeSelection Then
                If model.Element(objectId).IsFlat Then
                  selection.Add(New AFace(objectId, 5))
                End If
              Else
                selection.Add(objectId)
              End If
            End If
          Next
        End If
        ' Steps past the header and name lines plus (numIds+1)\2 entry lines. For example, numIds
        ' 5 advances 2+3 = 5 lines, and numIds 0 advances only 2.
        i += 2
        i += (numIds + 1) \ 2
      End While

    End If

    InpModel.DeleteNonExistantNodesAndElements(model)
    ' Runs after the deletion, so transfers work on the trimmed model.
    model.TransferFaceSelectionsToVolumeElements()

    ' Coordinates are divided by the length factor from the second line of data set 164. For
    ' example, a factor of 0.001 turns 2.5 into 2500. hasUnits reports whether this scaling
    ' happened.
    Dim unitsDataSet As UnvDataSet = FindFirstDataSet(164)
    If Not ignoreUnits And unitsDataSet IsNot Nothing Then
      ' Read units of measure.
      Dim length As Double = ParseFortranDouble(unitsDataSet.Content(1).Substring(0, 25))
      For i = 1 To model.NumNodes
        model.Mesh.Coordinates(i) = model.Mesh.Coordinates(i).Times(1 / length)
      Next
      hasUnits = True
    Else
      hasUnits = False
    End If

  End Sub

  ''' <summary>
  ''' Skips one property block. The header line holds the type in columns 10-19 and the item count
  ''' in columns 20-29. Data lines hold 8, 5 or 80 items for types 1, 2 and 3. For example, type 2
  ''' with 12 items skips (11\5+1) = 3 lines. With 0 items, -1\5 truncates to 0, so one line is
  ''' still skipped. Other types skip only the header.
  ''' </summary>
  Private Sub ReadNextProperty(lines As String(), ByRef index As Integer)
    Dim propertyType As Integer = ValInt(lines(index).Substring(10, 10))
    Dim numItems As Integer = ValInt(lines(index).Substring(20, 10))
    index += 1
    Select Case propertyType
      Case 1
        index += ((numItems - 1) \ 8 + 1)
      Case 2
        index += ((numItems - 1) \ 5 + 1)
      Case 3
        index += ((numItems - 1) \ 80 + 1)
    End Select
  End Sub

  ''' <summary>
  ''' The first property id seen renames the model's existing component 0 instead of adding a new
  ''' one, which requires at least one component to exist. Later ids add new components. A missing
  ''' or empty name falls back to "Component".
  ''' </summary>
  Private Function GetComponent(model As ModelData, physicalPropertyId As Integer) As Integer
    If Not PhysicalPropertyComponentIds.ContainsKey(physicalPropertyId) Then
      Dim componentName As String
      PhysicalPropertyNames.TryGetValue(physicalPropertyId, componentName)
      If String.IsNullOrEmpty(componentName) Then componentName = "Component"
      If PhysicalPropertyComponentIds.Count = 0 Then
        PhysicalPropertyComponentIds.Item(physicalPropertyId) = 0
        model.Components.Rename(model.Components.Items(0), componentName)
      Else
        PhysicalPropertyComponentIds.Item(physicalPropertyId) = model.Components.Add(componentName)
      End If
    End If
    Return PhysicalPropertyComponentIds.Item(physicalPropertyId)
  End Function

  Private Sub StoreComponentName(physicalPropertyId As Integer, name As String)
    If Not PhysicalPropertyNames.ContainsKey(physicalPropertyId) Then
      PhysicalPropertyNames.Item(physicalPropertyId) = name
    End If
  End Sub

  ''' <summary>
  ''' Parses one element record starting at lineNo and leaves lineNo on the next record. The header
  ''' holds the id in columns 0-9, the descriptor in 10-19, the property table in 20-29 and the node
  ''' count in 50-59.
  ''' </summary>
  Private Sub ReadElement(elementData As UnvDataSet, ByRef lineNo As Integer, ByRef links As Integer(), ByRef elemId As Integer, ByRef shape As ShapeType,
                          ByRef physicalPropertiesTable As Integer, ByRef unvNodes As Integer())
    elemId = ValInt(elementData.Content(lineNo).Substring(0, 10))
    Dim fe = ValInt(elementData.Content(lineNo).Substring(10, 10))
    physicalPropertiesTable = ValInt(elementData.Content(lineNo).Substring(20, 10))
    Dim numNodes As Integer = ValInt(elementData.Content(lineNo).Substring(50, 10))
    lineNo += 1

    ' Line elements have an extra definition line.
    If fe = 11 OrElse (fe >= 21 AndAlso fe <= 24) OrElse (fe >= 31 AndAlso fe <= 32) Then
      lineNo += 1
    End If

    ' Get nodes
    ReDim links(numNodes)
    For i = 1 To Math.Min(8, numNodes)
      links(i) = ValInt(elementData.Content(lineNo).Substring(10 * (i - 1), 10))
    Next
    ' At least one node line is always consumed, even when numNodes is 0.
    lineNo += 1
    If numNodes > 8 Then
      For i = 9 To Math.Min(16, numNodes)
        links(i) = ValInt(elementData.Content(lineNo).Substring(10 * (i - 9), 10))
      Next
      lineNo += 1
    End If
    If numNodes > 16 Then
      For i = 17 To Math.Min(24, numNodes)
        links(i) = ValInt(elementData.Content(lineNo).Substring(10 * (i - 17), 10))
      Next
      lineNo += 1
    End If
    ' Node ids beyond the 24th are not stored, but their lines are skipped. For example, 27 nodes
    ' skip (2\8+1) = 1 more line. Every order map uses positions up to 20 at most.
    If numNodes > 24 Then
      lineNo += ((numNodes - 25) \ 8 + 1)
    End If

    shape = ShapeType.None
    ' Descriptors up to 32 yield only LINE2 or LINE3. Any other node count leaves the shape as
    ' None.
    If (fe <= 32) Then
      If fe = 11 OrElse (fe >= 21 AndAlso fe <= 24) OrElse (fe >= 31 AndAlso fe <= 32) Then
        If numNodes = 2 Then
          shape = ShapeType.LINE2
          unvNodes = {1, 2}
        ElseIf numNodes = 3 Then
          shape = ShapeType.LINE3
          unvNodes = {1, 2, 3}
        End If
      End If
    Else
      ' The shape depends on both the descriptor and the node count. Combinations that do not
      ' match leave the shape as None and leave unvNodes unchanged.
      Select Case fe
        Case 41, 51, 61, 74, 81, 91
          shape = ShapeType.TRI3
          unvNodes = {1, 2, 3}
        Case 44, 54, 64, 71, 84, 94
          If numNodes = 4 Then
            shape = ShapeType.QUAD4
            unvNodes = {1, 2, 3, 4}
          ElseIf numNodes = 8 Or numNodes = 9 Then
            shape = ShapeType.QUAD8
            unvNodes = {1, 5, 2, 6, 3, 7, 4, 8}
          End If
        Case 45, 55, 65, 75, 85, 95
          If numNodes = 8 Then
            shape = ShapeType.QUAD8
            unvNodes = {1, 2, 3, 4, 5, 6, 7, 8}
          End If
        Case 42, 52, 62, 72, 82, 92
          shape = ShapeType.TRI6
          unvNodes = {1, 2, 3, 4, 5, 6}
        Case 111
          shape = ShapeType.TET4
          unvNodes = {1, 2, 3, 4}
        Case 101, 112
          If numNodes = 6 Then
            shape = ShapeType.WEDGE6
            unvNodes = {1, 2, 3, 4, 5, 6}
          ElseIf numNodes = 18 Then
            shape = ShapeType.WEDGE15
            unvNodes = {1, 2, 3, 4, 5, 6, 7, 10, 8, 9, 11, 12, 13, 15, 14}
          End If
        Case 102, 113
          If numNodes = 15 Then
            shape = ShapeType.WEDGE15
            unvNodes = {1, 3, 5, 10, 12, 14, 2, 4, 6, 7, 8, 9, 11, 13, 15}
          End If
        Case 104, 115
          If numNodes = 8 Then
            shape = ShapeType.HEX8
            unvNodes = {1, 2, 3, 4, 5, 6, 7, 8}
          ElseIf numNodes = 27 Then
            shape = ShapeType.HEX20
            unvNodes = {1, 2, 3, 4, 5, 6, 7, 8, 9, 12, 14, 10, 11, 13, 15, 16, 17, 19, 20, 18}
          End If
        Case 105, 116
          If numNodes = 20 Then
            shape = ShapeType.HEX20
            unvNodes = {1, 3, 5, 7, 13, 15, 17, 19, 2, 4, 6, 8, 9, 10, 11, 12, 14, 16, 18, 20}
          End If
        Case 118
          shape = ShapeType.TET10
          unvNodes = {1, 3, 5, 10, 2, 4, 6, 7, 8, 9}
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Linear search that returns the first data set with the number, so later duplicates are
  ''' ignored. It returns Nothing when the number is absent.
  ''' </summary>
  Private Function FindFirstDataSet(dataSetNumber As Integer) As UnvDataSet
    For Each d In DataSets
      If d.DataSetNumber = dataSetNumber Then
        Return d
      End If
    Next
    Return Nothing
  End Function

  Private Sub ReadNextDataSet()
    FindNextDelimiter()
    ' Text after the last delimiter forms no data set.
    If CurrentLine >= Lines.Length Then Return
    Dim firstLineNumber = CurrentLine
    FindNextDelimiter()
    Dim lastLineNumber = CurrentLine - 2

    Dim content As String() = New String(lastLineNumber - firstLineNumber - 1) {}
    For i = firstLineNumber + 1 To lastLineNumber
      content(i - firstLineNumber - 1) = Lines(i)
    Next

    DataSets.Add(New UnvDataSet(Lines(firstLineNumber), content))
  End Sub

  ''' <summary>
  ''' Leaves CurrentLine one past the matching line, or at Lines.Length if no line starts with "
  ''' -1".
  ''' </summary>
  Private Sub FindNextDelimiter()
    While CurrentLine < Lines.Length
      CurrentLine += 1
      If Lines(CurrentLine - 1).StartsWith("    -1") Then
        Exit While
      End If
    End While

  End Sub

  ''' <summary>
  ''' Parse state shared by Read, ReadNextDataSet, FindNextDelimiter and FindFirstDataSet.
  ''' </summary>
  Private Lines As String()
  Private CurrentLine As Integer
  Private DataSets As List(Of UnvDataSet)

End Class
