''' <summary>
''' SPECIFIC HEAT block of a material: lines of (c, T). Several lines give a temperature dependent
''' specific heat.
''' </summary>
Friend Class InpBlockSpecificHeat
    Implements IInpBlock, IInpMaterialProperty

    ' Each line: the specific heat, then the temperature.
    Private Lines As New List(Of Double())
    Private _ErrorMessages As New List(Of String)

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(rawBlock As InpRawBlock)
        ' The backing field of the auto-implemented LineNumber property is set only here; the
        ' other constructors leave it at 0.
        _LineNumber = rawBlock.LineNumber
        For Each fields In rawBlock.Data
            ' Each line becomes a two-slot array of specific heat and temperature. A one-field
            ' line such as {"1.2"} gives {1.2, 0}, and any fields past the second are ignored.
            Dim values(1) As Double
            For i = 0 To Math.Min(fields.Length, 2) - 1
                values(i) = CommonUtilities.ValDbl(fields(i))
            Next
            Lines.Add(values)
        Next
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The temperature 0 is only a filler. With a single line, ToModel reads just the value, so the
    ''' property stays constant.
    ''' </summary>
    Public Sub New(specificHeat As Double)
        Lines.Add({specificHeat, 0.0})
    End Sub

    ''' <summary>
    ''' Pairs are stored in call order. ToModel passes them on in that order without sorting.
    ''' </summary>
    Public Sub AddSpecificHeatTemperaturePair(specificHeat As Double, temperature As Double)
        Lines.Add({specificHeat, temperature})
    End Sub

    Public Shared Function KeyWord() As String
        Return "SPECIFIC HEAT"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        'The material block collects this one.
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        ' One line sets a constant property and ignores its temperature. Several lines pass
        ' temperatures (column 1) and values (column 0) as parallel lists. No lines leave the
        ' material unchanged.
        If Lines.Count = 1 Then
            bridadorMaterial.Prop(MaterialProp.SpecificHeat) = Lines(0)(0)
        ElseIf Lines.Count > 1 Then
            bridadorMaterial.SetTempDependentValues(MaterialProp.SpecificHeat, Lines.Select(Function(l) l(1)).ToList, Lines.Select(Function(l) l(0)).ToList)
        End If
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        For Each values In Lines
            ' The value is written before the temperature, as the raw-block constructor reads
            ' them, so a written block reads back the same.
            rawBlock.AddDataLine(New String() {InpFile.NumStr(values(0), False), InpFile.NumStr(values(1), False)})
        Next
    End Sub
End Class
