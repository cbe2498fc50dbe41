''' <summary>
''' Describes modal damping for a step and writes it as a MODAL DAMPING block carrying the RAYLEIGH
''' parameter. Alpha and Beta are fixed by the constructor and written by FillRawBlock on a single
''' data line. ToModel and AddToInpModel do nothing, ErrorMessages is always empty, and LineNumber
''' throws the same code as the DAMPING block.
''' </summary>
Friend Class InpBlockModalDamping
    Implements IInpBlock
    Implements IInpStepBlock

    Const ParamRAYLEIGH As String = "RAYLEIGH"

    Dim Alpha As Double
    Dim Beta As Double

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E113245")
        End Get
    End Property

    Public Sub New(alpha As Double, beta As Double)
        Me.Alpha = alpha
        Me.Beta = beta
    End Sub

    Public Shared Function KeyWord() As String
        Return "MODAL DAMPING"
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
    ''' Leaves the model, step and conversionErrors untouched. Unlike the DSLOAD block, whose
    ''' ToModel throws, this block passes through step conversion without effect.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel

    End Sub


    ''' <summary>
    ''' Unlike the DAMPING block, which writes its coefficients as parameters, this block writes
    ''' them as data-line fields.
    ''' </summary>
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' RAYLEIGH is written with an empty value.
        rawBlock.Parameters(ParamRAYLEIGH) = ""

        ' The first two fields stay blank, and Alpha and Beta go in the third and fourth
        ' positions.
        rawBlock.AddDataLine({"", "", InpFile.NumStr(Alpha, False), InpFile.NumStr(Beta, False)})
    End Sub

End Class
