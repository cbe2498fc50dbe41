''' <summary>
''' Writes a RIGID BODY header that names a node set and, when given, a reference node and a
''' rotation node; the block has no data lines. AddToInpModel does nothing and LineNumber throws.
''' </summary>
Friend Class InpBlockRigidBody
    Implements IInpBlock

    Private Const ParamNSET As String = "NSET"
    Private NSetName As String
    Private Const ParamREFNODE As String = "REF NODE"
    Private Const ParamROTNODE As String = "ROT NODE"
    Private RefNode As Integer?
    Private RotNode As Integer?
    Public Sub New(ByVal nSetName As String, ByVal refNode As Integer?, ByVal rotNode As Integer?)
        Me.NSetName = nSetName
        Me.RefNode = refNode
        Me.RotNode = rotNode
    End Sub
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987350")
        End Get
    End Property
    Public Shared Function KeyWord() As String
        Return "RIGID BODY"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamNSET) = NSetName
        ' A Nothing RefNode or RotNode leaves that parameter out of the header entirely instead of
        ' writing an empty value, so each one can be omitted on its own.
        If RefNode IsNot Nothing Then
            rawBlock(ParamREFNODE) = InpFile.NumStr(RefNode.Value, False)
        End If
        If RotNode IsNot Nothing Then
            rawBlock(ParamROTNODE) = InpFile.NumStr(RotNode.Value, False)
        End If
    End Sub
End Class
