''' <summary>
''' STATIC step block. The data line gives the initial time increment, the time period and the
''' smallest and largest increments.
''' </summary>
Friend Class InpBlockStatic
    Implements IInpBlock, IInpStepBlock

    Private Const ParamDIRECT As String = "DIRECT"
    Private Const ParamSOLVER As String = "SOLVER"

    Private Direct As Boolean
    Private Increments As New List(Of Double)
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamDIRECT, ParamSOLVER})
        Direct = rawBlock.Parameters.ContainsKey(ParamDIRECT)
        If rawBlock.DataCount > 0 Then
            For Each field In rawBlock.Data(0)
                If field <> "" Then Increments.Add(CommonUtilities.ValDbl(field))
            Next
        End If
    End Sub

    ''' <summary>
    ''' A zero time period writes no data line, so the solver's defaults apply.
    ''' </summary>
    Public Sub New(initialIncrement As Double, timePeriod As Double, minIncrement As Double, maxIncrement As Double, direct As Boolean)
        Me.Direct = direct
        If timePeriod <> 0 Then Increments.AddRange({initialIncrement, timePeriod, minIncrement, maxIncrement})
    End Sub

    Public Shared Function KeyWord() As String
        Return "STATIC"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        ' Dimensions 4 marks axisymmetric elements. A geometrically nonlinear step is the nonlinear
        ' analysis.
        Select Case dimensions
            Case 2 : model.AnalysisType = AnalysisTypeType.Static2D
            Case 4 : model.AnalysisType = AnalysisTypeType.StaticAxi
            Case Else : model.AnalysisType = If(stepObj IsNot Nothing AndAlso stepObj.NlGeom, AnalysisTypeType.Nonlinear3D, AnalysisTypeType.Static3D)
        End Select
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Direct Then rawBlock(ParamDIRECT) = ""
        ' The solver reads empty fields as its defaults, so zero increments are left empty.
        If Increments.Count > 0 Then rawBlock.AddDataLine(Increments.Select(Function(v) If(v = 0, "", InpFile.NumStr(v, False))).ToList)
    End Sub
End Class
