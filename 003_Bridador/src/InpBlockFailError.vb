''' <summary>
''' Wraps a raw block by keeping only its keyword and line number, and exposes that keyword as its
''' own. It always reports exactly one generic error message. It contributes nothing to the model
''' when added and writes no parameters or data when exported.
''' </summary>
Class InpBlockFailError
    Implements IInpBlock

    Dim Keyword As String
    ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        Me.Keyword = rawBlock.Keyword
    End Sub
#Region "Export"

    Private ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return Keyword
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New String() {"Unknown error."}
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
    End Sub
#End Region
End Class
