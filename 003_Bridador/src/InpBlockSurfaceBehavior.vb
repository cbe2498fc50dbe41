''' <summary>
''' Writes a surface behavior block whose PRESSURE-OVERCLOSURE parameter comes from an enum given at
''' construction, followed by one data line of two numbers. Linear and Tied write K and
''' SigmaInfinity; Exponential and Tabular write two zeros and ignore the stored values. Nothing is
''' parsed, added to the model or reported as an error.
''' </summary>
Friend Class InpBlockSurfaceBehavior
    Implements IInpBlock

    Public Enum PressureOverClosureType
        Exponential = 0
        Linear = 1
        Tabular = 2
        Tied = 3
    End Enum

    Const ParamPRESSUREOVERCLOSURE = "PRESSURE-OVERCLOSURE"

    ''' <summary>
    ''' Chooses both the parameter text and which numbers FillRawBlock writes.
    ''' </summary>
    Dim PressureOverclosure As PressureOverClosureType
    Dim K As Double
    Dim SigmaInfinity As Double

    Public Sub New(pressureOverclosure As PressureOverClosureType, k As Double, sigmaInfinity As Double)
        Me.PressureOverclosure = pressureOverclosure
        Me.K = k
        Me.SigmaInfinity = sigmaInfinity
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "SURFACE BEHAVIOR"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        Select Case PressureOverclosure
            Case PressureOverClosureType.Exponential
                rawBlock(ParamPRESSUREOVERCLOSURE) = "EXPONENTIAL"
                rawBlock.AddDataLine(New String() {InpFile.NumStr(0.0, False), InpFile.NumStr(0.0, False)})
            Case PressureOverClosureType.Linear
                rawBlock(ParamPRESSUREOVERCLOSURE) = "LINEAR"
                rawBlock.AddDataLine(New String() {InpFile.NumStr(K, False), InpFile.NumStr(SigmaInfinity, False)})
            Case PressureOverClosureType.Tabular
                rawBlock(ParamPRESSUREOVERCLOSURE) = "TABULAR"
                rawBlock.AddDataLine(New String() {InpFile.NumStr(0.0, False), InpFile.NumStr(0.0, False)})
            Case PressureOverClosureType.Tied
                rawBlock(ParamPRESSUREOVERCLOSURE) = "TIED"
                rawBlock.AddDataLine(New String() {InpFile.NumStr(K, False), InpFile.NumStr(SigmaInfinity, False)})
        End Select
    End Sub

End Class
