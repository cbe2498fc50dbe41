''' <summary>
''' Holds one specific gas constant for a SPECIFIC GAS CONSTANT material block and writes it as a
''' single one-field data line. AddToInpModel does nothing, while ToModel and LineNumber throw, so
''' this class cannot turn the value back into material properties.
''' </summary>
Friend Class InpBlockSpecificGasConstant
    Implements IInpBlock
    Implements IInpMaterialProperty

    Private SpecificGasConstant As Double
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E157243")
        End Get
    End Property
    Public Sub New(specificGasConstant As Double)
        Me.SpecificGasConstant = specificGasConstant
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub
    Public Shared Function KeyWord() As String
        Return "SPECIFIC GAS CONSTANT"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E276350")
    End Sub
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Only this one value is written, and the block sets no header parameters.
        rawBlock.AddDataLine(New String() {
            InpFile.NumStr(SpecificGasConstant, False)
            })
    End Sub
End Class
