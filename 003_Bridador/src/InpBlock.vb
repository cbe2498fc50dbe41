' Collects a keyword, named parameters and rows of data values, either at construction or through
' AddDataLine. FillRawBlock later copies all of them into an InpRawBlock. The class implements
' both IInpBlock and IInpMaterialProperty.
Partial Friend Class InpBlock
    Implements IInpBlock
    Implements IInpMaterialProperty

    Private _Keyword As String
    Private Parameters As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private Data As List(Of String()) = New List(Of String())
    Private FirstLineNo As Integer

    Public Sub New(ByVal keyword As String, Optional ByVal params As IEnumerable(Of (String, String)) = Nothing,
                   Optional ByVal dataLine As String() = Nothing)
        _Keyword = keyword
        If params IsNot Nothing Then
            For Each param As (String, String) In params
                ' A repeated parameter name keeps the last value given.
                Parameters(param.Item1) = param.Item2
            Next
        End If
        If dataLine IsNot Nothing Then
            Data.Add(dataLine)
        End If
    End Sub

    Public ReadOnly Property Keyword As String Implements IInpBlock.Keyword
        Get
            Return _Keyword
        End Get
    End Property

    Public Sub AddDataLine(ByVal values As IList(Of String))
        ' ToArray takes a snapshot, so later changes to the passed list do not reach the stored
        ' row.
        Data.Add(values.ToArray())
    End Sub

    Public Sub AddDataLine(ByVal ParamArray values() As String)
        Data.Add(values)
    End Sub

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock.Keyword = _Keyword
        ' Parameters are written through the raw block's indexer first, then data rows are added
        ' in the order they were collected.
        For Each paramName As String In Parameters.Keys
            rawBlock(paramName) = Parameters(paramName)
        Next
        For Each dataLine As String() In Data
            rawBlock.AddDataLine(dataLine)
        Next
    End Sub
End Class
