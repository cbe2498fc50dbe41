''' <summary>
''' Expands each *ELGEN data line into copies of an existing master element, laid out in rows and
''' layers, and puts the master and all its copies into one element set. The constructor only parses
''' numbers into ElgenLine records. AddToInpModel then does the generation against the model: it
''' reads the master's type and nodes from the model and writes the new elements back. A data line
''' whose master element is not yet in the model is skipped, so the master must be defined before
''' this block is applied.
''' </summary>
Friend Class InpBlockElgen
    Implements IInpBlock
    ' Syntax
    '*ELGEN, ELSET=<element set>
    '<Master element id>, <Number of elements>, <Node increment row>, <Element increment row>,
    '   <Number of rows>, <Node increment layer>, <Element increment layer>, <Number of layers>,
    '   <Node increment block>, <Element increment block>

    Private ElSetName As String
    ' Elements to be created.
    Private Lines As Generic.List(Of ElgenLine)


    ''' <summary>
    ''' One parsed data line; fields past the first two keep these defaults when the line is
    ''' shorter, so "10, 3" gives one row and one layer with all increments equal to 1.
    ''' </summary>
    Private Class ElgenLine
        Public MasterElemId As Integer
        Public NumElements As Integer
        Public NodeIncrementRow As Integer = 1
        Public ElementIncrementRow As Integer = 1
        Public NumRows As Integer = 1
        Public NodeIncrementLayer As Integer = 1
        Public ElementIncrementLayer As Integer = 1
        Public NumLayers As Integer = 1
        Public NodeIncrementBlock As Integer = 1
        Public ElementIncrementBlock As Integer = 1
    End Class

    Private ParamALLNODES As String = "ALLNODES"
    Private ParamELSET As String = "ELSET"

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(ByVal rawBlock As InpRawBlock)
        LineNumber = rawBlock.LineNumber

        rawBlock.CompleteParameterNames(New String(){ParamALLNODES _
                                                        , ParamELSET _
                                                        })

        ElSetName = rawBlock(ParamELSET)

        Lines = New Generic.List(Of ElgenLine)
        Dim thisLine As ElgenLine
        ' Fields 0 and 1 are read for every line; each later field is read only when the line is
        ' long enough to hold it.
        For Each l As String() In rawBlock.Data
            thisLine = New ElgenLine
            thisLine.MasterElemId = CommonUtilities.ValInt(l(0))
            thisLine.NumElements = CommonUtilities.ValInt(l(1))
            If l.Length >= 3 Then thisLine.NodeIncrementRow = CommonUtilities.ValInt(l(2))
            If l.Length >= 4 Then thisLine.ElementIncrementRow = CommonUtilities.ValInt(l(3))
            If l.Length >= 5 Then thisLine.NumRows = CommonUtilities.ValInt(l(4))
            If l.Length >= 6 Then thisLine.NodeIncrementLayer = CommonUtilities.ValInt(l(5))
            If l.Length >= 7 Then thisLine.ElementIncrementLayer = CommonUtilities.ValInt(l(6))
            If l.Length >= 8 Then thisLine.NumLayers = CommonUtilities.ValInt(l(7))
            If l.Length >= 9 Then thisLine.NodeIncrementBlock = CommonUtilities.ValInt(l(8))
            If l.Length >= 10 Then thisLine.ElementIncrementBlock = CommonUtilities.ValInt(l(9))
            Lines.Add(thisLine)
        Next
    End Sub

    Public Shared Function KeyWord() As String
        Return "ELGEN"
    End Function

    Public ReadOnly Property KeywordName As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        For Each thisLine In Lines
            If model.ElementType(thisLine.MasterElemId) Is Nothing Then
                Continue For
            End If

            ' The loops walk layer l, row r and element e; index (0,0,0) is the master itself,
            ' which is left untouched.
            For l As Integer = 0 To thisLine.NumLayers - 1
                For r As Integer = 0 To thisLine.NumRows - 1
                    For e As Integer = 0 To thisLine.NumElements - 1
                        If l = 0 And r = 0 And e = 0 Then
                            Continue For
                        End If

                        ' The id offset is linear in e, r and l. Example: master 10, NumElements
                        ' 3, ElementIncrementRow 1, NumRows 2 and ElementIncrementLayer 100 give
                        ' 11 and 12 in the first row, then 110, 111 and 112 in the second.
                        Dim newElemId As Integer = thisLine.MasterElemId + thisLine.ElementIncrementRow * e + thisLine.ElementIncrementLayer * r + thisLine.ElementIncrementBlock * l
                        model.ElementType(newElemId) = model.ElementType(thisLine.MasterElemId)
                        For n As Integer = 1 To model.ElementType(thisLine.MasterElemId).NumberOfNodes
                            ' Each node of the copy is the master's node at the same position,
                            ' shifted by the node increments. For example, with NodeIncrementRow
                            ' 1, master node 5 becomes 6 in the e=1 copy and 7 in the e=2 copy.
                            model.ElementNode(newElemId, n) = model.ElementNode(thisLine.MasterElemId, n) + _
                                        thisLine.NodeIncrementRow * e + thisLine.NodeIncrementLayer * r + thisLine.NodeIncrementBlock * l
                        Next
                        model.AddToElemSet(ElSetName, newElemId)

                    Next
                Next
            Next
            ' The master joins the set after its copies; when a count is zero or negative, no
            ' copies are made but the master is still added.
            model.AddToElemSet(ElSetName, thisLine.MasterElemId)

        Next
    End Sub

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock

    End Sub

End Class
