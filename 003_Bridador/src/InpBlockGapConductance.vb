''' <summary>
''' Holds one constant conductance per unit area.
''' </summary>
Friend Class InpBlockGapConductance
    Implements IInpBlock

    Dim ConductancePerArea As Double

    ''' <summary>
    ''' The value is stored as given, with no range check, and is written later by FillRawBlock.
    ''' </summary>
    Public Sub New(conductancePerArea As Double)
        Me.ConductancePerArea = conductancePerArea
    End Sub

    ''' <summary>
    ''' Nothing is added to the model and blockIndex is left unchanged.
    ''' </summary>
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    ''' <summary>
    ''' A new empty list is returned on each call, so this block never reports errors.
    ''' </summary>
    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' No source line is stored for this block, so reading LineNumber always throws with
            ' code E987349.
            Throw New Exception("E987349")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "GAP CONDUCTANCE"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    ''' <summary>
    ''' No parameters are set, so the written block consists of the keyword and this one line.
    ''' </summary>
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' Writes a single data line: the conductance followed by two fields that are always 0.
        rawBlock.AddDataLine({InpFile.NumStr(ConductancePerArea, False), InpFile.NumStr(0.0, False), InpFile.NumStr(0.0, False)})
    End Sub

End Class
