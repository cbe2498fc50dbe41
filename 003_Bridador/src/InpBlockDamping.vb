''' <summary>
''' Carries mass- and stiffness-proportional damping coefficients, fixed by the constructor, and
''' writes them as a DAMPING keyword block. FillRawBlock is where the values are emitted.
''' AddToInpModel does nothing, ErrorMessages is always empty, and LineNumber throws.
''' </summary>
Friend Class InpBlockDamping
    Implements IInpBlock

    Const ParamALPHA As String = "ALPHA"
    Const ParamBETA As String = "BETA"

    Dim Alpha As Double
    Dim Beta As Double

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' No source line is stored for this block, so reading LineNumber always throws with
            ' code E113245.
            Throw New Exception("E113245")
        End Get
    End Property

    Public Sub New(alpha As Double, beta As Double)
        Me.Alpha = alpha
        Me.Beta = beta
    End Sub

    Public Shared Function KeyWord() As String
        ' Shared so the keyword is available without an instance; BlockKeyword returns the same
        ' text.
        Return "DAMPING"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property


    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Alpha (mass-proportional) and Beta (stiffness-proportional) are written only as ALPHA and
    ''' BETA parameters, with no data lines.
    ''' </summary>
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Both coefficients go through NumStr with False, the same as every other block in these
        ' files.
        rawBlock.Parameters(ParamALPHA) = InpFile.NumStr(Alpha, False)
        rawBlock.Parameters(ParamBETA) = InpFile.NumStr(Beta, False)
    End Sub


End Class
