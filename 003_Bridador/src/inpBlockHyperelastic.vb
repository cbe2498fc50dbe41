''' <summary>
''' Describes a hyperelastic material for output: one strain-energy model picked from the enum, an
''' order N, and a flat list of coefficients added with AddValue. FillRawBlock turns the model into
''' a parameter with an empty value and adds N only for the Ogden and polynomial forms. It then
''' spreads the coefficients across data lines. AddToInpModel does nothing and ToModel throws.
''' </summary>
Friend Class inpBlockHyperelastic
    Implements IInpBlock
    Implements IInpMaterialProperty
    Enum MaterialModelType
        ArrudaBoyce
        MooneyRivlin
        NeoHooke
        Ogden
        Polynomial
        ReducedPolynomial
        Yeoh
    End Enum

    Const ParamARRUDABOYCE As String = "ARRUDA-BOYCE"
    Const ParamMOONEYRIVLIN As String = "MOONEY-RIVLIN"
    Const ParamNEOHOOKE As String = "NEO HOOKE"
    Const ParamOGDEN As String = "OGDEN"
    Const ParamPOLYNOMIAL As String = "POLYNOMIAL"
    Const ParamREDUCEDPOLYNOMIAL As String = "REDUCED POLYNOMIAL"
    Const ParamYEOH As String = "YEOH"
    Const ParamN As String = "N"

    Dim MaterialModel As MaterialModelType
    ''' <summary>
    ''' Defaults to 1 and is written only for Ogden, Polynomial and ReducedPolynomial. The other
    ''' models leave it unused.
    ''' </summary>
    Dim N As Integer
    Dim Data As New List(Of Double)

    Public Sub New(materialModel As MaterialModelType, Optional n As Integer = 1)
        Me.MaterialModel = materialModel
        Me.N = n
    End Sub

    Public Sub AddValue(newValue As Double)
        Data.Add(newValue)
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987550")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "HYPERELASTIC"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property


    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        Select Case MaterialModel
            Case MaterialModelType.ArrudaBoyce
                ' Each model is given as its name with an empty value. An enum value with no
                ' matching Case would write no model parameter at all.
                rawBlock(ParamARRUDABOYCE) = ""
            Case MaterialModelType.MooneyRivlin
                rawBlock(ParamMOONEYRIVLIN) = ""
            Case MaterialModelType.NeoHooke
                rawBlock(ParamNEOHOOKE) = ""
            Case MaterialModelType.Ogden
                rawBlock(ParamOGDEN) = ""
                rawBlock(ParamN) = InpFile.NumStr(N, False)
            Case MaterialModelType.Polynomial
                rawBlock(ParamPOLYNOMIAL) = ""
                rawBlock(ParamN) = InpFile.NumStr(N, False)
            Case MaterialModelType.ReducedPolynomial
                rawBlock(ParamREDUCEDPOLYNOMIAL) = ""
                rawBlock(ParamN) = InpFile.NumStr(N, False)
            Case MaterialModelType.Yeoh
                rawBlock(ParamYEOH) = ""
        End Select
        ' Coefficients are grouped eight to a data line, and the last partial group is written
        ' when the final index is reached. For example, 11 values give one line of 8 and one of 3,
        ' and no values give no data line.
        Dim thisLine As New List(Of String)
        Dim dataCount = Data.Count
        For index = 0 To dataCount - 1
            thisLine.Add(InpFile.NumStr(Data(index), False))
            ' With exactly 8 values, both conditions hold at index 7, and a single line is
            ' written.
            If thisLine.Count = 8 Or index = dataCount - 1 Then
                rawBlock.AddDataLine(thisLine)
                thisLine.Clear()
            End If
        Next
    End Sub

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E887357")
    End Sub

End Class
