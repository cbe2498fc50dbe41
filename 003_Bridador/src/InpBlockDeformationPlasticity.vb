''' <summary>
''' Holds the five deformation-plasticity constants of a material, built in code rather than parsed,
''' and writes them back as one data line of a *DEFORMATION PLASTICITY block through FillRawBlock.
''' It is used only for output: AddToInpModel does nothing, ErrorMessages is always empty and
''' ToModel throws.
''' </summary>
Friend Class InpBlockDeformationPlasticity
    Implements IInpBlock
    Implements IInpMaterialProperty

    Dim YoungsModulus As Double
    Dim PoissonRatio As Double
    Dim YieldStress As Double
    Dim Exponent As Double
    Dim YieldOffset As Double

    Public Sub New(youngsModulus As Double, poissonRatio As Double, yieldStress As Double, exponent As Double, yieldOffset As Double)
        Me.YoungsModulus = youngsModulus
        Me.PoissonRatio = poissonRatio
        Me.YieldStress = yieldStress
        Me.Exponent = exponent
        Me.YieldOffset = yieldOffset
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' No source line number is stored for this block, so reading LineNumber throws instead
            ' of returning a value.
            Throw New Exception("E977350")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "DEFORMATION PLASTICITY"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' The order on the line is fixed as modulus, Poisson ratio, yield stress, exponent and
        ' yield offset, the same order as the constructor's arguments.
        rawBlock.AddDataLine({InpFile.NumStr(YoungsModulus, False), InpFile.NumStr(PoissonRatio, False), InpFile.NumStr(YieldStress, False), InpFile.NumStr(Exponent, False), InpFile.NumStr(YieldOffset, False)})
    End Sub

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E886350")
    End Sub
End Class
