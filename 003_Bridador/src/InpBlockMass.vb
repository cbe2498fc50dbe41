''' <summary>
''' MASS block: the mass of each point mass element of ELSET. Written only.
''' </summary>
Friend Class InpBlockMass
    Implements IInpBlock

    Private Const ParamELSET As String = "ELSET"
    Private ElsetName As String
    ''' <summary>
    ''' One mass value, written as the single data line and applied to every element of the set.
    ''' </summary>
    Private Mass As Double

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' A block built in code has no source line.
            Throw New Exception("E388140")
        End Get
    End Property

    Public Sub New(elSet As String, mass As Double)
        ElsetName = elSet
        Me.Mass = mass
    End Sub

    Public Shared Function KeyWord() As String
        Return "MASS"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        ' Blocks built in code collect no errors, so a new empty list is returned on each call.
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' ELSET is always written, even when the name is empty.
        rawBlock(ParamELSET) = ElsetName
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Mass, False)})
    End Sub
End Class
