''' <summary>
''' Writes a FLUID SECTION block that links an element set to a material by name through the ELSET
''' and MATERIAL header parameters. It has no data lines. AddToInpModel and ToModel do nothing and
''' LineNumber throws, so an instance serves only FillRawBlock output.
''' </summary>
Friend Class InpBlockFluidSection
    Implements IInpBlock
    Implements IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private ElsetName As String
    Private Const ParamMATERIAL As String = "MATERIAL"
    Private MaterialName As String

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E157243")
        End Get
    End Property

    Public Sub New(ByVal elSet As String, ByVal material As String)
        Me.ElsetName = elSet
        Me.MaterialName = material
    End Sub
    Public Shared Function KeyWord() As String
        Return "FLUID SECTION"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Both names are written as given; nothing here checks that the set or the material
        ' exists.
        rawBlock(ParamELSET) = ElsetName
        rawBlock(ParamMATERIAL) = MaterialName
    End Sub

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
    End Sub

End Class
