''' <summary>
''' Writes a surface interaction block with only the NAME parameter, taken unchanged from the
''' constructor, and no data lines; nothing is parsed, added to the model or reported as an error.
''' </summary>
Friend Class InpBlockSurfaceInteraction
    Implements IInpBlock

    Const ParamNAME = "NAME"

    Dim _Name As String

    Public Sub New(Name As String)
        Me._Name = Name
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "SURFACE INTERACTION"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Set even when the name is null or empty, unlike the tie block, which leaves out an empty
        ' name.
        rawBlock(ParamNAME) = _Name
    End Sub
End Class
