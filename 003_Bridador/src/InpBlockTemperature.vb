''' <summary>
''' Builds a *TEMPERATURE step block for output from rows that give a temperature either to a named
''' node set or to a single node number, plus an optional amplitude name. The parameterised
''' constructor starts with one node-set row, and the empty one starts with no rows for AddLine
''' calls. FillRawBlock writes the rows in the order they were added, while ToModel throws and
''' AddToInpModel does nothing.
''' </summary>
Friend Class InpBlockTemperature
    Implements IInpBlock
    Implements IInpStepBlock

    ''' <summary>
    ''' One data row. The constructor fills only NodeSetLabel and AddLine fills only NodeNumber.
    ''' </summary>
    Private Class TemperatureLine
        Public NodeSetLabel As String
        Public NodeNumber As Integer
        Public Temperature As Double
    End Class
    Const ParamAMPLITUDE As String = "AMPLITUDE"
    Dim Amplitude As String
    Dim Lines As New List(Of TemperatureLine)
    Public Sub New(nodeSetLabel As String, temperature As Double, Optional amplitude As String = "")
        Dim tLine As New TemperatureLine
        tLine.NodeSetLabel = nodeSetLabel
        tLine.Temperature = temperature
        Lines.Add(tLine)
        Me.Amplitude = amplitude
    End Sub

    Public Sub New()
        Me.Amplitude = ""
    End Sub

    Public Sub AddLine(nodeNumber As Integer, temperature As Double)
        Dim tLine As New TemperatureLine
        tLine.NodeNumber = nodeNumber
        tLine.Temperature = temperature
        Lines.Add(tLine)
    End Sub

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987550")
        End Get
    End Property
    Public Shared Function KeyWord() As String
        Return "TEMPERATURE"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property


    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        Throw New Exception("E887357")
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' An empty amplitude leaves the AMPLITUDE parameter out completely.
        If Amplitude <> "" Then
            rawBlock(ParamAMPLITUDE) = Amplitude
        End If
        For Each tLine As TemperatureLine In Lines
            ' A node number of 0 marks a node-set row, because the label constructor never sets
            ' NodeNumber. A row passed to AddLine therefore needs a nonzero node number to be
            ' written as a node row.
            If tLine.NodeNumber = 0 Then
                rawBlock.AddDataLine({tLine.NodeSetLabel, InpFile.NumStr(tLine.Temperature, False)})
            Else
                rawBlock.AddDataLine({InpFile.NumStr(tLine.NodeNumber, False), InpFile.NumStr(tLine.Temperature, False)})
            End If
        Next
    End Sub

End Class
