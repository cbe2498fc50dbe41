''' <summary>
''' Builds a node set from one of three sources, checked in this order: the nodes of every element
''' in an ELSET, GENERATE ranges of ids, or a plain list mixing node ids with names of existing node
''' sets. The constructor only stores the raw input. Node lists are resolved in AddToInpModel
''' against the model's current elements and sets, so any set or element referred to here must be
''' defined by earlier blocks. The second constructor wraps an existing id collection as a plain
''' list, so it follows the same path as parsed text.
''' </summary>
Friend Class InpBlockNset
    Implements IInpBlock
    Private Structure GenerateType
        Public FirstNode As Integer
        Public LastNode As Integer
        Public Increment As Integer
    End Structure
    Private NsetName As String
    Private ElsetName As String
    Private Generate As Boolean
    Private GenerateData As List(Of GenerateType)
    Private Unsorted As Boolean
    ''' <summary>
    ''' Entries are kept as text so that ids and set names can share one list; integers are told
    ''' apart only when the block is applied.
    ''' </summary>
    Private NodeAndNSetList As List(Of String)
    Private Const ParamNSET As String = "NSET"
    Private Const ParamELSET As String = "ELSET"
    Private Const ParamGENERATE As String = "GENERATE"
    Private Const ParamINSTANCE As String = "INSTANCE"
    Private Const ParamINTERNAL As String = "INTERNAL"
    Private Const ParamUNSORTED As String = "UNSORTED"
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber() As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property
    Public Shared Function KeyWord() As String
        Return ParamNSET
    End Function
    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamNSET, ParamELSET, ParamGENERATE, ParamINSTANCE, ParamINTERNAL, ParamUNSORTED})
        NsetName = rawBlock(ParamNSET)
        ElsetName = rawBlock(ParamELSET)
        Generate = rawBlock.Parameters.ContainsKey(ParamGENERATE)
        Unsorted = rawBlock.Parameters.ContainsKey(ParamUNSORTED)
        Dim generateOne As GenerateType
        ' When ELSET is present, the data lines are ignored entirely and neither GenerateData nor
        ' NodeAndNSetList is filled.
        If ElsetName = "" Then
            If Generate Then
                GenerateData = New List(Of GenerateType)
                For Each fields In rawBlock.Data
                    generateOne.FirstNode = ValInt(fields(0))
                    generateOne.LastNode = ValInt(fields(1))
                    If fields.Length > 2 Then
                        generateOne.Increment = ValInt(fields(2))
                    Else
                        generateOne.Increment = 1
                    End If
                    ' An increment of 0 becomes 1 so the range loop advances. For example, 1, 9, 4
                    ' yields 1, 5, 9, and 1, 3 without an increment yields 1, 2, 3.
                    If generateOne.Increment = 0 Then generateOne.Increment = 1
                    GenerateData.Add(generateOne)
                Next fields
            Else
                NodeAndNSetList = New List(Of String)
                For Each fields In rawBlock.Data
                    NodeAndNSetList.AddRange(fields)
                Next
            End If
        End If
    End Sub
    Public Sub New(ByVal nSet As String, ByVal nodeIds As ThingSet)
        NsetName = nSet
        NodeAndNSetList = New List(Of String)
        For Each nodeId As Integer In nodeIds.Items
            ' Ids are stored as text so this path is resolved exactly like a parsed plain list.
            NodeAndNSetList.Add(InpFile.NumStr(nodeId, False))
        Next
    End Sub
    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As System.Collections.Generic.IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim nodeList As New List(Of Integer)
        If ElsetName <> "" Then
            If Not model.ElemSets.GetSet(ElsetName) Is Nothing Then
                For Each nel As Integer In model.ElemSets.GetSet(ElsetName).Items
                    ' Elements with no known type are skipped. A node shared by several elements
                    ' appears in nodeList once per element.
                    If Not model.ElementType(nel) Is Nothing Then
                        For iNodeEl As Integer = 1 To model.ElementType(nel).NumberOfNodes
                            nodeList.Add(model.ElementNode(nel, iNodeEl))
                        Next iNodeEl
                    End If
                Next nel
            End If
        ElseIf Generate Then
            Dim n1 As Integer
            Dim n2 As Integer
            Dim Inc As Integer
            For Each genInfo As GenerateType In GenerateData
                n1 = genInfo.FirstNode
                n2 = genInfo.LastNode
                Inc = genInfo.Increment
                For i As Integer = n1 To n2 Step Inc
                    nodeList.Add(i)
                Next i
            Next genInfo
        Else
            Dim iNode As Integer
            For Each param As String In NodeAndNSetList
                If Integer.TryParse(param, iNode) Then
                    nodeList.Add(iNode)
                Else
                    ' Entries that are neither integers nor names of existing node sets are
                    ' silently dropped.
                    If Not model.NodeSets.GetSet(param) Is Nothing Then
                        nodeList.AddRange(model.NodeSets.GetSet(param).Items)
                    End If
                End If
            Next param
        End If
        ' UNSORTED keeps insertion order: the set's existing members come first, then the new
        ' ones, and the combined list is handed to AddUnsortedNodeSet. ELSET blocks always take
        ' the plain path, node by node.
        If Unsorted And ElsetName = "" Then
            Dim oldNodeList As New List(Of Integer)
            If Not model.NodeSets.GetSet(NsetName) Is Nothing Then
                oldNodeList.AddRange(model.NodeSets.GetSet(NsetName).Items)
            End If
            oldNodeList.AddRange(nodeList)
            model.AddUnsortedNodeSet(NsetName, oldNodeList)
        Else
            For Each n2 As Integer In nodeList
                model.AddToNodeSet(NsetName, n2)
            Next n2
        End If
    End Sub
    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function
    ''' <summary>
    ''' Writes back only the source that was used: the ELSET name, GENERATE with an empty value plus
    ''' one first, last, increment triple per range, or one entry per data line.
    ''' </summary>
    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamNSET) = NsetName
        If ElsetName <> "" Then
            rawBlock(ParamELSET) = ElsetName
        ElseIf Generate Then
            rawBlock(ParamGENERATE) = ""
            For Each g As GenerateType In GenerateData
                rawBlock.AddDataLine({InpFile.NumStr(g.FirstNode, False), InpFile.NumStr(g.LastNode, False), InpFile.NumStr(g.Increment, False)})
            Next
        Else
            For Each s In NodeAndNSetList
                rawBlock.AddDataLine({s})
            Next
        End If
    End Sub
End Class
