''' <summary>
''' ELEMENT block: one element type, optionally put into ELSET. The node list of an element can go
''' on over further data lines until the type's node count is reached.
''' </summary>
Friend Class InpBlockElement
    Implements IInpBlock

    Private Const ParamTYPE As String = "TYPE"
    Private Const ParamELSET As String = "ELSET"
    Private Const ParamINPUT As String = "INPUT"

    Private ElementType As InpElementType
    Private ElsetName As String
    ''' <summary>
    ''' Each entry pairs an element id with a node array whose index 0 is unused, so nodes sit at
    ''' indices 1 to the type's node count.
    ''' </summary>
    Private Elements As New List(Of KeyValuePair(Of Integer, Integer()))
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock, filePath As String)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamTYPE, ParamELSET, ParamINPUT})
        ElsetName = rawBlock(ParamELSET)
        Try
            ' An unconvertible TYPE leaves ElementType as Nothing and no elements are read, which
            ' AddToInpModel then skips.
            ElementType = CType(rawBlock(ParamTYPE), InpElementType)
        Catch ex As InvalidCastException
            _ErrorMessages.Add("Element type " & rawBlock(ParamTYPE) & " is not supported.")
            Return
        End Try

        Dim dataLines As New List(Of String())
        If rawBlock(ParamINPUT) = "" Then
            dataLines.AddRange(rawBlock.Data)
        Else
            Dim file As String = rawBlock(ParamINPUT)
            ' A relative INPUT path is joined to filePath; comment lines starting with * and empty
            ' lines in that file are skipped.
            If Not System.IO.Path.IsPathRooted(file) Then file = System.IO.Path.Combine(filePath, file)
            Try
                For Each line In InpFile.ReadFileLines(file)
                    If line.Text.StartsWith("*") OrElse line.Text = "" Then Continue For
                    dataLines.Add(line.Text.Split(","c))
                Next
            Catch
                ' Any failure while reading is reported, and lines already collected before it are
                ' still parsed below.
                _ErrorMessages.Add("Error reading element file " & file)
            End Try
        End If

        ' Values are gathered until the element has its id and all its nodes; empty fields from
        ' a trailing comma are dropped.
        Dim values As New List(Of Integer)
        For Each line In dataLines
            For Each field In line
                If field <> "" Then values.Add(CommonUtilities.ValInt(field))
            Next
            ' For example, for a type with 4 nodes the line "1, 10, 11, 12," gives 4 values and
            ' waits. A next line "13" makes 5, so element 1 gets nodes 10 to 13. Values beyond the
            ' count on the same line are dropped by the Clear.
            If values.Count >= ElementType.NumberOfNodes + 1 Then
                Dim links(ElementType.NumberOfNodes) As Integer
                For i = 1 To ElementType.NumberOfNodes
                    links(i) = values(i)
                Next
                Elements.Add(New KeyValuePair(Of Integer, Integer())(values(0), links))
                values.Clear()
            End If
        Next
        ' Values still left after the last line form an incomplete element, named by its first
        ' value.
        If values.Count > 0 Then
            _ErrorMessages.Add("Element " & values(0) & " has too few nodes.")
        End If
    End Sub

    Public Sub New(elementType As InpElementType)
        Me.ElementType = elementType
    End Sub

    ''' <summary>
    ''' links is 1-based, as InpElement.Links; only the type's node count is written.
    ''' </summary>
    Public Sub AddElement(elemId As Integer, links As Integer())
        ' The array must hold at least the type's node count plus one entries, since FillRawBlock
        ' and AddToInpModel read indices 1 to that count.
        Elements.Add(New KeyValuePair(Of Integer, Integer())(elemId, links))
    End Sub

    Public Shared Function KeyWord() As String
        Return "ELEMENT"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' No elements were read when the type failed to convert.
        If ElementType Is Nothing Then Return
        For Each e In Elements
            Dim newElement As New InpElement(ElementType)
            For i = 1 To ElementType.NumberOfNodes
                ' Links are copied one by one into the element's own 1-based array. The element is
                ' then added under its id and, if ELSET was given, into that set.
                newElement.Links(i) = e.Value(i)
            Next
            model.AddElement(e.Key, newElement)
            If ElsetName <> "" Then model.AddToElemSet(ElsetName, e.Key)
        Next
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamTYPE) = ElementType.TypeName
        If ElsetName <> "" Then rawBlock(ParamELSET) = ElsetName
        For Each e In Elements
            Dim line As New List(Of String) From {InpFile.NumStr(e.Key, False)}
            ' Each element is written on one line: its id followed by every node.
            For i = 1 To ElementType.NumberOfNodes
                line.Add(InpFile.NumStr(e.Value(i), False))
            Next
            rawBlock.AddDataLine(line)
        Next
    End Sub
End Class
