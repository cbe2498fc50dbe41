''' <summary>
''' Holds a hardening rule and a table of stress versus plastic strain pairs, built in code through
''' AddPair, and writes them as a *PLASTIC block with a HARDENING parameter and one data line per
''' pair. It is used only for output: AddToInpModel does nothing and ToModel throws.
''' </summary>
Friend Class InpBlockPlastic
    Implements IInpBlock
    Implements IInpMaterialProperty
    Enum HardeningType
        Isotropic
        Kinematic
    End Enum

    Const ParamHARDENING As String = "HARDENING"

    Dim Hardening As HardeningType
    Dim Stresses As New List(Of Double)
    Dim PlasticStrains As New List(Of Double)

    Public Sub New(hardening As HardeningType)
        Me.Hardening = hardening
    End Sub

    ''' <summary>
    ''' Stresses and PlasticStrains are parallel lists. Adding to both in one call keeps their
    ''' counts equal, which FillRawBlock relies on when it reads PlasticStrains at each stress
    ''' index.
    ''' </summary>
    Public Sub AddPair(newStress As Double, newPlasticStrain As Double)
        Stresses.Add(newStress)
        PlasticStrains.Add(newPlasticStrain)
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages

        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987350")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "PLASTIC"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        Select Case Hardening
            Case HardeningType.Isotropic
                rawBlock(ParamHARDENING) = "ISOTROPIC"
            Case HardeningType.Kinematic
                rawBlock(ParamHARDENING) = "KINEMATIC"
        End Select
        ' Pairs are written in the order they were added. For example, AddPair(250, 0) followed by
        ' AddPair(300, 0.05) gives two lines, each with the stress first and the strain second.
        For i = 0 To Stresses.Count - 1
            rawBlock.AddDataLine({InpFile.NumStr(Stresses(i), False), InpFile.NumStr(PlasticStrains(i), False)})
        Next
    End Sub

    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E887350")
    End Sub

End Class
