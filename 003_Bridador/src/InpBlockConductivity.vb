''' <summary>
''' CONDUCTIVITY block of a material: isotropic (k, T) or orthotropic (k1, k2, k3, T) lines. Several
''' lines give a temperature dependent conductivity.
''' </summary>
Friend Class InpBlockConductivity
    Implements IInpBlock, IInpMaterialProperty

    Private Const ParamTYPE As String = "TYPE"
    ''' <summary>
    ''' False unless TYPE=ORTHO is read or the three-value constructor is used.
    ''' </summary>
    Private IsOrthotropic As Boolean
    ' Each line: the conductivities, then the temperature.
    Private Lines As New List(Of Double())
    Private _ErrorMessages As New List(Of String)

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamTYPE})
        Select Case rawBlock(ParamTYPE)
            Case "", "ISO" : IsOrthotropic = False
            Case "ORTHO" : IsOrthotropic = True
            Case Else : _ErrorMessages.Add("Unsupported " & ParamTYPE & "=" & rawBlock(ParamTYPE) & ".")
        End Select
        ' Values per line: 2 for isotropic (k, T) and 4 for orthotropic (k1, k2, k3, T).
        Dim n As Integer = If(IsOrthotropic, 4, 2)
        For Each fields In rawBlock.Data
            ' Missing fields stay 0 and fields beyond n are ignored. For example, an orthotropic
            ' line "10, 20" gives {10, 20, 0, 0}.
            Dim values(n - 1) As Double
            For i = 0 To Math.Min(fields.Length, n) - 1
                values(i) = CommonUtilities.ValDbl(fields(i))
            Next
            Lines.Add(values)
        Next
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(conductivity As Double)
        ' A temperature of 0 is stored so the line keeps the (k, T) shape the other lines use.
        Lines.Add({conductivity, 0.0})
    End Sub

    Public Sub New(conductivityU As Double, conductivityV As Double, conductivityW As Double)
        IsOrthotropic = True
        Lines.Add({conductivityU, conductivityV, conductivityW, 0.0})
    End Sub

    ''' <summary>
    ''' Adds an isotropic two-value line. Once there is more than one line, ToModel treats the
    ''' conductivity as temperature dependent.
    ''' </summary>
    Public Sub AddConductivityTemperaturePair(conductivity As Double, temperature As Double)
        Lines.Add({conductivity, temperature})
    End Sub

    Public Shared Function KeyWord() As String
        Return "CONDUCTIVITY"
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
        ' An empty block leaves the material unchanged.
        If Lines.Count = 0 Then Return
        If IsOrthotropic Then
            bridadorMaterial.ThermalType = MaterialTypeType.OrthotropicThermal
            ' The three conductivities come from the first line; its temperature column is not
            ' used.
            bridadorMaterial.Prop(MaterialProp.ThermalConductivityU) = Lines(0)(0)
            bridadorMaterial.Prop(MaterialProp.ThermalConductivityV) = Lines(0)(1)
            bridadorMaterial.Prop(MaterialProp.LastThermal) = Lines(0)(2)
            If Lines.Count > 1 Then conversionErrors.Add(InpFile.MessageHeader(Me) & "Temperature dependent orthotropic conductivity is not supported. The first line is used.")
        ElseIf Lines.Count = 1 Then
            bridadorMaterial.ThermalType = MaterialTypeType.IsotropicThermal
            bridadorMaterial.Prop(MaterialProp.FirstThermal) = Lines(0)(0)
        Else
            bridadorMaterial.ThermalType = MaterialTypeType.TempDependentThermal
            ' Temperatures come from the second column and conductivities from the first, both in
            ' file order.
            bridadorMaterial.SetTempDependentValues(MaterialProp.FirstThermal, Lines.Select(Function(l) l(1)).ToList, Lines.Select(Function(l) l(0)).ToList)
        End If
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Isotropic writes no TYPE, which reads back as isotropic.
        If IsOrthotropic Then rawBlock(ParamTYPE) = "ORTHO"
        For Each values In Lines
            rawBlock.AddDataLine(values.Select(Function(v) InpFile.NumStr(v, False)).ToList)
        Next
    End Sub
End Class
