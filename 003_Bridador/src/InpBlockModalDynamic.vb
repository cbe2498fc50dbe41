''' <summary>
''' Holds an initial time increment and a time period and writes them, in that order, as the single
''' data line of a modal dynamic step block. The step conversion into ModelData and AddToInpModel
''' both do nothing, and no errors are reported.
''' </summary>
Friend Class InpBlockModalDynamic
    Implements IInpBlock
    Implements IInpStepBlock

    Dim InitialTimeIncrement As Double
    Dim TimePeriod As Double

    ''' <summary>
    ''' The constructor records no source line, so reading this property raises an exception.
    ''' </summary>
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    Public Sub New(initialTimeIncrement As Double, timePeriod As Double)
        Me.InitialTimeIncrement = initialTimeIncrement
        Me.TimePeriod = timePeriod
    End Sub

    Public Shared Function KeyWord() As String
        Return "MODAL DYNAMIC"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Leaves model, inpModel and conversionErrors untouched.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel

    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock.AddDataLine(New String() {InpFile.NumStr(InitialTimeIncrement, False), InpFile.NumStr(TimePeriod, False)})
    End Sub
End Class
