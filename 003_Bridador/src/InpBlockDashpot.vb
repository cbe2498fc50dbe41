''' <summary>
''' DASHPOT block for the axial dashpots (DASHPOTA) of ELSET: a blank first data line, then the
''' damping coefficient.
''' </summary>
Friend Class InpBlockDashpot
    Implements IInpBlock, IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private Const ParamORIENTATION As String = "ORIENTATION"

    ''' <summary>
    ''' Also used as the name of the material and the component that ToModel creates.
    ''' </summary>
    Private ElsetName As String
    Private Coefficient As Double
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamELSET, ParamORIENTATION})
        ElsetName = rawBlock(ParamELSET)
        ' Blank lines are dropped when reading, so the last data line holds the coefficient.
        If rawBlock.DataCount > 0 Then
            Coefficient = CommonUtilities.ValDbl(rawBlock.Data(rawBlock.DataCount - 1)(0))
        Else
            ' Coefficient then stays 0.
            _ErrorMessages.Add("Damping coefficient is missing.")
        End If
    End Sub

    Public Sub New(elSet As String, coefficient As Double)
        ElsetName = elSet
        Me.Coefficient = coefficient
    End Sub

    Public Shared Function KeyWord() As String
        Return "DASHPOT"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        ' If the set is missing, conversion stops with a message and nothing is created.
        Dim elset = inpModel.ElemSets.GetSet(ElsetName)
        If elset Is Nothing Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Element set " & ElsetName & " does not exist.")
            Exit Sub
        End If
        ' Each dashpot block makes its own Damper material and component, both named after the
        ' set.
        Dim newMaterial As MaterialProperties = model.Materials.Add(ElsetName)
        newMaterial.MechanicalType = MaterialTypeType.Damper
        newMaterial.Prop(MaterialProp.DampingCoefficient) = Coefficient
        Dim newComponent As Integer = model.Components.Add(ElsetName)
        model.Components.Material(newComponent) = newMaterial
        For Each elem In elset.Items
            ' Element numbers above NumElements are skipped without a message.
            If elem <= model.NumElements Then model.SetElementComponent(elem, newComponent)
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        ' The blank first line comes before the coefficient line; the constructor reads the
        ' coefficient from the last line.
        rawBlock.AddDataLine(New String() {""})
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Coefficient, False)})
    End Sub
End Class
