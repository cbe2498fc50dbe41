Option Compare Binary

''' <summary>
''' *NFILL block: fills intermediate nodes between pairs of nodes taken from two boundary node
''' sets.
''' </summary>
Friend Class InpBlockNfill
    Implements IInpBlock

    Private Const ParamNSET As String = "NSET"
    Private Const ParamBIAS As String = "BIAS"
    Private Const ParamTWOSTEP As String = "TWOSTEP"
    Private Const ParamSINGULAR As String = "SINGULAR"
    Private NsetName As String
    Private Bias As Double 'Amount by which element sizes increase or decrease from  first-end to second-end. If omitted, element sizes are increased linearly.
    Private TwoStep As Boolean 'Indicated that the bias is smooth in the sense that the change in mesh bias through the middle of the region is 1.0. The mesh bias is then defined in two steps: the first half of the mesh has a mesh bias of R, while the second half has a mesh bias of 1/R. This option makes the mesh smooth with M being even, and bias is applied in both direction in the middle of the bias. This parameter can also be used to improve the quality of the mesh when the bias parameter is set to 1, in which case the mesh on the left half and the reversed mesh on the right half are connected well in the middle.
    Private Singular As Integer
    'Line 2+: Only appears if internal nodes do not lie on a line between the boundary node sets in the global coordinate system, else this line should be omitted.
    Private Structure FillLineType
        Public FirstBoundName As String
        Public SecondBoundName As String
        Public NumIntervals As Integer
        Public Increment As Integer
    End Structure
    Private FillLines As New List(Of FillLineType)
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property
    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamNSET, ParamBIAS, ParamTWOSTEP, ParamSINGULAR})
        NsetName = rawBlock(ParamNSET)
        ' A missing BIAS gives 1.0, which selects uniform spacing below.
        If rawBlock.Parameters.ContainsKey(ParamBIAS) Then
            Bias = CommonUtilities.ValDbl(rawBlock(ParamBIAS))
        Else
            Bias = 1.0
        End If
        TwoStep = rawBlock.Parameters.ContainsKey(ParamTWOSTEP)
        Singular = CommonUtilities.ValInt(rawBlock(ParamSINGULAR))
        For Each line In rawBlock.Data
            Dim newFillLine As FillLineType
            ' Each data line needs at least three fields (first set, second set, intervals);
            ' fewer throws. A missing increment defaults to 1.
            newFillLine.FirstBoundName = line(0)
            newFillLine.SecondBoundName = line(1)
            newFillLine.NumIntervals = CommonUtilities.ValInt(line(2))
            If line.Length > 3 Then
                newFillLine.Increment = CommonUtilities.ValInt(line(3))
            Else
                newFillLine.Increment = 1
            End If
            FillLines.Add(newFillLine)
        Next
    End Sub
    Public Shared Function KeyWord() As String
        Return "NFILL"
    End Function
    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        For Each line As FillLineType In FillLines
            Dim firstBound As ThingSet = model.NodeSets.GetSet(line.FirstBoundName)
            Dim secondBound As ThingSet = model.NodeSets.GetSet(line.SecondBoundName)
            ' Nodes are paired by position, so the second set must hold at least as many items
            ' as the first.
            For i = 0 To firstBound.Items().Count - 1 '***Not using sorted version
                Dim firstNode As Integer = firstBound.Items()(i)
                Dim secondNode As Integer = secondBound.Items()(i)
                ' Only interior nodes are created. NumIntervals of 1 or less creates none, but
                ' both end nodes are still added to the set.
                For m = 1 To line.NumIntervals - 1
                    ' Example: firstNode 100 with Increment 10 gives nodes 110, 120 and so on.
                    Dim newNodeNum As Integer = firstNode + m * line.Increment
                    Dim s As Double
                    ' Geometric spacing with r = 1/Bias. Example: Bias 2 and 3 intervals give
                    ' r 0.5 and s of 0.571 and 0.857, so the intervals shrink from 0.571 to
                    ' 0.286 to 0.143 towards the second bound.
                    If CommonUtilities.NonZero(1 - Bias) Then
                        Dim r As Double = 1 / Bias
                        Dim s1, s2 As Double
                        If TwoStep Then
                            ' Even m uses the geometric fraction at m/2 over half the
                            ' intervals; odd m averages its two neighbours. Example: Bias 2
                            ' and 4 intervals give s of 0.333, 0.667 and 0.833.
                            If m Mod 2 = 0 Then
                                s = (1.0 - r ^ (m \ 2)) / (1.0 - r ^ (line.NumIntervals \ 2))
                            Else
                                s1 = (1.0 - r ^ ((m - 1) \ 2)) / (1.0 - r ^ (line.NumIntervals \ 2))
                                s2 = (1.0 - r ^ ((m + 1) \ 2)) / (1.0 - r ^ (line.NumIntervals \ 2))
                                s = (s1 + s2) / 2.0
                            End If
                        Else
                            s = (1.0 - r ^ m) / (1.0 - r ^ line.NumIntervals)
                        End If
                    Else ' equivalent to bias =1
                        s = CDbl(m) / CDbl(line.NumIntervals)
                    End If

                    ' Linear interpolation between the paired boundary nodes. Any existing
                    ' node with newNodeNum is overwritten.
                    model(newNodeNum) = model(firstNode).Times(1.0 - s).Plus(model(secondNode).Times(s))
                    model.AddToNodeSet(NsetName, newNodeNum)
                Next
                ' The end nodes are added as well, so NSET covers the whole filled line.
                model.AddToNodeSet(NsetName, firstNode)
                model.AddToNodeSet(NsetName, secondNode)
            Next i
        Next line
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
    End Sub
End Class
