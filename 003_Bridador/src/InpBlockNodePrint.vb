''' <summary>
''' Represents a NODE PRINT block that is only written out. The constructor stores the requested
''' variable keys and a node-set name, and FillRawBlock turns them into the GLOBAL and NSET
''' parameters plus one data line of keys. AddToInpModel and ToModel have empty bodies,
''' ErrorMessages always returns an empty list, and reading LineNumber throws.
''' </summary>
Friend Class InpBlockNodePrint
    Implements IInpBlock, IInpStepBlock

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' The block stores no source line number, so any read of this property raises an
            ' internal error instead of returning a value.
            Throw New Exception("E267253") 'Internal error.
        End Get
    End Property

    ''' <summary>
    ''' Nothing in the class changes this field after initialisation, so FillRawBlock always writes
    ''' GLOBAL=YES.
    ''' </summary>
    Private GlobalCoords As Boolean = True
    Private VariableKeys As New List(Of String)
    Private Nset As String

    Private Const ParamGlobal As String = "GLOBAL"
    Private Const ParamNset As String = "NSET"

    Public Sub New(ByVal variableKeys As IEnumerable(Of String), ByVal nset As String)
        ' The keys are copied into the class's own list, so later changes to the caller's sequence
        ' do not alter the data line.
        Me.VariableKeys.AddRange(variableKeys)
        Me.Nset = nset
    End Sub

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)()
    End Function

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Me.GlobalCoords Then
            rawBlock(ParamGlobal) = "YES"
        Else
            rawBlock(ParamGlobal) = "NO"
        End If
        rawBlock(ParamNset) = Nset

        ' All keys are passed in one call as a single data line, in the order given to the
        ' constructor.
        rawBlock.AddDataLine(VariableKeys)

    End Sub

    Public Shared Function KeyWord() As String
        Return "NODE PRINT"
    End Function
    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel

    End Sub
End Class
