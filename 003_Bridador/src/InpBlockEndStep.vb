''' <summary>
''' Marks the end of a step in the block sequence. It carries no data, adds nothing to the model,
''' reports no errors and writes no parameters or data lines, only supplying its keyword. Reading
''' its line number throws an exception instead of returning a value.
''' </summary>
Class InpBlockEndStep
    Implements IInpBlock

    Dim _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E345653")
        End Get
    End Property

#Region "Export"
    Public Shared Function KeyWord() As String
        Return "END STEP"
    End Function

    ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        'no action
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
    End Sub
#End Region
End Class
