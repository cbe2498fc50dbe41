''' <summary>
''' FREQUENCY step block: the data line gives the number of eigenvalues wanted.
''' </summary>
Friend Class InpBlockFrequency
    Implements IInpBlock, IInpStepBlock

    Private Const ParamSOLVER As String = "SOLVER"
    Private Const ParamSTORAGE As String = "STORAGE"

    ''' <summary>
    ''' Stays zero when the data line is missing; ToModel then leaves the model's mode count as it
    ''' is.
    ''' </summary>
    Private NumberOfModes As Integer
    Private Storage As Boolean
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        ' SOLVER is accepted but not kept; STORAGE is only written, never read from the raw block.
        rawBlock.CompleteParameterNames(New String() {ParamSOLVER, ParamSTORAGE})
        If rawBlock.DataCount > 0 AndAlso rawBlock.Data(0).Length > 0 Then
            ' Only the first field counts; further fields on the line are ignored.
            NumberOfModes = CommonUtilities.ValInt(rawBlock.Data(0)(0))
        Else
            _ErrorMessages.Add("Number of eigenvalues is missing.")
        End If
    End Sub

    ''' <summary>
    ''' storage writes STORAGE=YES, which makes the solver keep the modes for a later modal step.
    ''' </summary>
    Public Sub New(numberOfModes As Integer, Optional storage As Boolean = False)
        Me.NumberOfModes = numberOfModes
        Me.Storage = storage
    End Sub

    Public Shared Function KeyWord() As String
        Return "FREQUENCY"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    ''' <summary>
    ''' A step block reaches the model only through ToModel, so nothing is added here.
    ''' </summary>
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        ' A non-3D model is reported but still given the 3D eigenvalue analysis type.
        If dimensions <> 3 Then conversionErrors.Add(InpFile.MessageHeader(Me) & "Only 3D frequency analysis is supported.")
        model.AnalysisType = AnalysisTypeType.Eigen3D
        ' A zero or negative count keeps whatever mode count the model already has.
        If NumberOfModes > 0 Then model.NumberOfModes = NumberOfModes
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Storage Then rawBlock(ParamSTORAGE) = "YES"
        ' The count is written even when it is zero.
        rawBlock.AddDataLine(New String() {InpFile.NumStr(NumberOfModes, False)})
    End Sub
End Class
