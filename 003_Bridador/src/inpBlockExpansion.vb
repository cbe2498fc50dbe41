''' <summary>
''' Stores a thermal expansion definition, either one isotropic coefficient or three orthotropic
''' ones depending on which constructor is called. It writes this as an *EXPANSION block with
''' TYPE=ISO or TYPE=ORTHO. It is used only for output: AddToInpModel does nothing, ErrorMessages is
''' always empty and ToModel throws.
''' </summary>
Friend Class inpBlockExpansion
    Implements IInpBlock
    Implements IInpMaterialProperty
    Const ParamTYPE As String = "TYPE"
    Dim Coefficient As Double
    Dim Coefficient11 As Double
    Dim Coefficient22 As Double
    Dim Coefficient33 As Double
    ''' <summary>
    ''' Set only by the constructors, and it decides which coefficient fields FillRawBlock reads.
    ''' The fields of the other form stay at 0.
    ''' </summary>
    Dim TropicType As TypeType

    Const TypeISO As String = "ISO"
    Const TypeORTHO As String = "ORTHO"

    Private Enum TypeType
        Iso
        Ortho
    End Enum

    Public Sub New(coefficient As Double)
        TropicType = TypeType.Iso
        Me.Coefficient = coefficient
    End Sub

    Public Sub New(coefficient11 As Double, coefficient22 As Double, coefficient33 As Double)
        TropicType = TypeType.Ortho
        Me.Coefficient11 = coefficient11
        Me.Coefficient22 = coefficient22
        Me.Coefficient33 = coefficient33
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' No source line number is stored for this block, so reading LineNumber throws.
            Throw New Exception("E988349")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "EXPANSION"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' The TYPE parameter and the length of the data line go together: ISO writes one value,
        ' and ORTHO writes three in the order 11, 22, 33.
        Select Case TropicType
            Case TypeType.Iso
                rawBlock(ParamTYPE) = TypeISO
                rawBlock.AddDataLine({InpFile.NumStr(Coefficient, False)})
            Case TypeType.Ortho
                rawBlock(ParamTYPE) = TypeORTHO
                rawBlock.AddDataLine({InpFile.NumStr(Coefficient11, False), InpFile.NumStr(Coefficient22, False), InpFile.NumStr(Coefficient33, False)})
        End Select
    End Sub

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E987357")
    End Sub

End Class
