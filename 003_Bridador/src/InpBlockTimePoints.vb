''' <summary>
''' Writes a named TIME POINTS block, either as an explicit list of values or, with GENERATE, as one
''' line of three values. The constructor copies the values and checks their count, AddToInpModel
''' registers the block as a section, and FillRawBlock picks the layout from the Generate flag.
''' </summary>
Friend Class InpBlockTimePoints
    Implements IInpBlock

    Private Const ParamNAME As String = "NAME"
    Private Name As String
    Private Const ParamGENERATE As String = "GENERATE"
    Private Generate As Boolean
    Private Data As Generic.List(Of Double)
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E037351")
        End Get
    End Property
    Public Sub New(ByVal name As String, ByVal generate As Boolean, ByVal data As IEnumerable(Of Double))
        Me.Name = name
        Me.Generate = generate
        Me.Data = New Generic.List(Of Double)(data)
        ' With generate set, any count other than exactly three throws; without it, any count is
        ' accepted, including none.
        If generate And Not Me.Data.Count = 3 Then Throw New Exception("E039311") 'format wrong
    End Sub
    Public Shared Function KeyWord() As String
        Return "TIME POINTS"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub

    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamNAME) = Name
        If Generate Then
            ' GENERATE is written as a flag with an empty value, followed by the first three
            ' values on one data line.
            rawBlock(ParamGENERATE) = ""
            rawBlock.AddDataLine(New String() {InpFile.NumStr(Data(0), False), InpFile.NumStr(Data(1), False), InpFile.NumStr(Data(2), False)})
        Else
            ' Each value gets its own line, so {0.5, 1.0} becomes two data lines.
            For Each d In Data
                rawBlock.AddDataLine(New String() {InpFile.NumStr(d, False)})
            Next
        End If
    End Sub
End Class
