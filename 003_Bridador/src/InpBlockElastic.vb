''' <summary>
''' ELASTIC block of a material: isotropic (E, nu), engineering constants (E1, E2, E3, nu12, nu13,
''' nu23, G12, G13, G23) or anisotropic (21 stiffness terms). Only the first line, at one
''' temperature, is applied.
''' </summary>
Friend Class InpBlockElastic
    Implements IInpBlock, IInpMaterialProperty

    Public Enum ElasticTypeType
        Isotropic
        EngineeringConstants
        Orthotropic
        Anisotropic
    End Enum

    Private Const ParamTYPE As String = "TYPE"
    Private Const ParamDEPENDENCIES As String = "DEPENDENCIES"

    ''' <summary>
    ''' Chosen from TYPE in the reading constructor; it sets how many values NumberOfValues expects
    ''' and which branch ToModel and FillRawBlock take.
    ''' </summary>
    Private ElasticType As ElasticTypeType
    ''' <summary>
    ''' Values in the order the keyword lists them; extra fields such as a temperature are kept too,
    ''' but ToModel reads only the leading ones.
    ''' </summary>
    Private Data As New List(Of Double)
    Private _ErrorMessages As New List(Of String)

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamTYPE, ParamDEPENDENCIES})
        ' An empty TYPE means isotropic; an unknown type is reported and read as isotropic, so
        ' only the first data line is taken.
        Select Case rawBlock(ParamTYPE)
            Case "", "ISO", "ISOTROPIC" : ElasticType = ElasticTypeType.Isotropic
            Case "ENGINEERINGCONSTANTS" : ElasticType = ElasticTypeType.EngineeringConstants
            Case "ORTHO", "ORTHOTROPIC" : ElasticType = ElasticTypeType.Orthotropic
            Case "ANISO", "ANISOTROPIC" : ElasticType = ElasticTypeType.Anisotropic
            Case Else
                _ErrorMessages.Add("Unsupported " & ParamTYPE & "=" & rawBlock(ParamTYPE) & ".")
                ElasticType = ElasticTypeType.Isotropic
        End Select
        ' Only isotropic blocks warn here, since for the other types the extra lines carry the
        ' remaining values rather than further temperatures.
        If rawBlock.DataCount > 1 AndAlso ElasticType = ElasticTypeType.Isotropic Then
            _ErrorMessages.Add("Temperature dependent elasticity is not supported. The first line is used.")
        End If
        ' Types with more values than fit on one line go on over the following lines.
        For Each line In rawBlock.Data
            For Each field In line
                If field <> "" Then Data.Add(CommonUtilities.ValDbl(field))
            Next
            ' Engineering constants need 9 values, which span a line of 8 and a line of 1, so the
            ' loop stops after the second line; anisotropic needs 21 values, so it stops after
            ' three lines.
            If ElasticType = ElasticTypeType.Isotropic OrElse Data.Count >= NumberOfValues() Then Exit For
        Next
    End Sub

    Public Sub New(elasticType As ElasticTypeType)
        Me.ElasticType = elasticType
    End Sub

    ''' <summary>
    ''' The count of values the type needs before reading stops; orthotropic and engineering
    ''' constants both need 9.
    ''' </summary>
    Private Function NumberOfValues() As Integer
        Select Case ElasticType
            Case ElasticTypeType.Isotropic : Return 2
            Case ElasticTypeType.Anisotropic : Return 21
            Case Else : Return 9
        End Select
    End Function

    ''' <summary>
    ''' index is 0-based in the order the keyword lists its values.
    ''' </summary>
    Public Sub SetData(index As Integer, value As Double)
        ' Pads with zeros so any index can be set in any order; for example SetData(3, x) on an
        ' empty list gives 0, 0, 0, x.
        While Data.Count <= index
            Data.Add(0.0)
        End While
        Data(index) = value
    End Sub

    Private Function Value(index As Integer) As Double
        ' Missing values read as zero, so a short data line gives zero constants rather than an
        ' exception.
        Return If(index < Data.Count, Data(index), 0.0)
    End Function

    Public Shared Function KeyWord() As String
        Return "ELASTIC"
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
        Select Case ElasticType
            Case ElasticTypeType.Isotropic
                bridadorMaterial.MechanicalType = MaterialTypeType.Isotropic
                bridadorMaterial.Prop(MaterialProp.YoungsModulus) = Value(0)
                bridadorMaterial.Prop(MaterialProp.PoissonRatio) = Value(1)
            Case ElasticTypeType.EngineeringConstants
                bridadorMaterial.MechanicalType = MaterialTypeType.Orthotropic
                bridadorMaterial.Prop(MaterialProp.YoungsModulusU) = Value(0)
                bridadorMaterial.Prop(MaterialProp.YoungsModulusV) = Value(1)
                bridadorMaterial.Prop(MaterialProp.YoungsModulusW) = Value(2)
                bridadorMaterial.Prop(MaterialProp.PoissonRatioUV) = Value(3)
                ' The keyword gives nu13; the material keeps nu31 = nu13 * E3 / E1.
                If Value(0) <> 0 Then
                    bridadorMaterial.Prop(MaterialProp.PoissonRatioWU) = Value(4) * Value(2) / Value(0)
                End If
                bridadorMaterial.Prop(MaterialProp.PoissonRatioVW) = Value(5)
                bridadorMaterial.Prop(MaterialProp.ShearModulusUV) = Value(6)
                bridadorMaterial.Prop(MaterialProp.ShearModulusWU) = Value(7)
                bridadorMaterial.Prop(MaterialProp.ShearModulusVW) = Value(8)
            ' Orthotropic and anisotropic data are kept for writing back but reported as not
            ' convertible; the material's properties are left untouched.
            Case Else
                conversionErrors.Add(InpFile.MessageHeader(Me) & "Orthotropic and anisotropic elasticity is not supported.")
        End Select
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Isotropic writes no TYPE, since that is the keyword's default.
        Select Case ElasticType
            Case ElasticTypeType.EngineeringConstants : rawBlock(ParamTYPE) = "ENGINEERING CONSTANTS"
            Case ElasticTypeType.Orthotropic : rawBlock(ParamTYPE) = "ORTHO"
            Case ElasticTypeType.Anisotropic : rawBlock(ParamTYPE) = "ANISO"
        End Select
        ' At most 8 values go on one line.
        Dim line As New List(Of String)
        For i = 0 To Data.Count - 1
            line.Add(InpFile.NumStr(Data(i), False))
            ' For example 21 anisotropic values give lines of 8, 8 and 5, and 9 values give 8 and
            ' 1; an empty Data list writes no data line.
            If line.Count = 8 OrElse i = Data.Count - 1 Then
                rawBlock.AddDataLine(line)
                line.Clear()
            End If
        Next
    End Sub
End Class
