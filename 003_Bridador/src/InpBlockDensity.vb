' Holds the density block of an input deck, built either from a parsed raw block or from a single
' density value. Each data line becomes one array of doubles. A single data set maps to a simple
' density on the material. More than one data set is recorded as an error, and the material is
' left unchanged. Export writes the value back only when there is one set holding one number.
Imports Bridador.UtilsNS

Class InpBlockDensity
    Implements IInpBlock, IInpMaterialProperty

    Const ParamDEPENDENCIES = "DEPENDENCIES"
    Const ParamPOREFLUID = "POREFLUID"

    Dim _ErrorMessages As New List(Of String)

    Private NumDependencies As Integer
    Private DataSets As New List(Of Double())

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    ''' <summary>
    ''' Builds a single one-value data set, so both ToModel and FillRawBlock act on it.
    ''' </summary>
    Sub New(ByVal density As Double)
        DataSets.Add(New Double() {density})
    End Sub

    ''' <summary>
    ''' Each data line is one data set: the density, then the temperature and any field variables
    ''' named by DEPENDENCIES.
    ''' </summary>
    Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(ParamDEPENDENCIES, ParamPOREFLUID)
        NumDependencies = CommonUtilities.ValInt(rawBlock(ParamDEPENDENCIES))
        For Each fields In rawBlock.Data
            DataSets.Add(fields.Select(Function(f) CommonUtilities.ValDbl(f)).ToArray)
        Next
        ' Several data lines mean the density varies with temperature. The block is still built,
        ' but only the error is kept, and ToModel later skips it.
        If DataSets.Count > 1 Then _ErrorMessages.Add("Temperature dependent density is not supported.")
    End Sub
#Region "Export"
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        'no action
    End Sub

    Public Shared Function KeyWord() As String
        Return "DENSITY"
    End Function

    ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        ' With zero or several data sets, nothing is set. For example, one line "7850" sets
        ' SimpleDensity with FirstDensity 7850.
        If DataSets.Count = 1 Then
            bridadorMaterial.DensityType = MaterialTypeType.SimpleDensity
            bridadorMaterial.Prop(MaterialProp.FirstDensity) = DataSets(0)(0)
        End If
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' A line such as "7850, 20" holds two values and is not written back. Only a lone density
        ' like "7850" is emitted.
        If DataSets.Count = 1 AndAlso DataSets(0).Length = 1 Then
            rawBlock.AddDataLine(InpFile.NumStr(DataSets(0)(0)))
        End If
    End Sub

#End Region

End Class
