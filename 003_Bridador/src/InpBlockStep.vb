''' <summary>
''' Represents a STEP block. It records whether nonlinear geometry is on and, when applied, creates
''' a model step and gathers the step-level blocks that follow it, up to END STEP. AddToInpModel
''' moves the ByRef block index past every block it consumes, so a loop driving that index resumes
''' after the step's contents.
''' </summary>
Friend Class InpBlockStep
    Implements IInpBlock
    Private Const ParamAMPLITUDE As String = "AMPLITUDE"
    Private Const ParamCONVERTSDI As String = "CONVERTSDI"
    Private Const ParamDSA As String = "DSA"
    Private Const ParamEXTRAPOLATION As String = "EXTRAPOLATION"
    Private Const ParamINC As String = "INC"
    Private Const ParamNAME As String = "NAME"
    Private Const ParamNLGEOM As String = "NLGEOM"
    Private Const ParamPERTURBATION As String = "PERTURBATION"
    Private Const ParamSOLVER As String = "SOLVER"
    Private Const ParamUNSYMM As String = "UNSYMM"
    Private _ErrorMessages As New List(Of String)
    Private _NlGeom As Boolean
    Private _Inc As Integer
    Private _Perturbation As Boolean
    Private _AmplitudeStep As Boolean
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber() As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property
    Public Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamAMPLITUDE, ParamCONVERTSDI, ParamDSA, ParamEXTRAPOLATION, ParamINC, _
            ParamNAME, ParamNLGEOM, ParamPERTURBATION, ParamSOLVER, ParamUNSYMM})
        ' NLGEOM counts as on when its value is YES, or when it appears with no value, e.g.
        ' "*STEP, NLGEOM". The other recognised parameters are not stored by this constructor.
        _NlGeom = rawBlock(ParamNLGEOM) = "YES" Or (rawBlock(ParamNLGEOM) = "" And rawBlock.Parameters.ContainsKey(ParamNLGEOM))
    End Sub
    Public Sub New(ByVal nlGeom As Boolean, ByVal perturbation As Boolean, ByVal inc As Integer, ByVal amplitudeStep As Boolean)
        _NlGeom = nlGeom
        _Perturbation = perturbation
        _Inc = inc
        _AmplitudeStep = amplitudeStep
    End Sub
    Public Shared Function KeyWord() As String
        Return "STEP"
    End Function
    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim m As New InpStep
        m.NlGeom = _NlGeom
        ' The step is added to the model before any of its blocks are attached to it.
        model.AddStep(m)
        ' Blocks that are neither step blocks nor END STEP are passed over but still consumed.
        ' Without an END STEP, the loop runs to the last block in the list.
        While blockIndex < blocks.Count - 1
            blockIndex = blockIndex + 1
            If TypeOf blocks(blockIndex) Is IInpStepBlock Then
                m.AddBlock(CType(blocks(blockIndex), IInpStepBlock))
            ElseIf TypeOf blocks(blockIndex) Is InpBlockEndStep Then
                Exit While
            End If
        End While
    End Sub
    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function
    ''' <summary>
    ''' Only settings that are on are written: NLGEOM=YES, a bare PERTURBATION, INC when it is
    ''' nonzero, and AMPLITUDE=STEP.
    ''' </summary>
    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If _NlGeom Then rawBlock.Parameters(ParamNLGEOM) = "YES"
        If _Perturbation Then rawBlock.Parameters(ParamPERTURBATION) = ""
        If _Inc <> 0 Then rawBlock.Parameters(ParamINC) = InpFile.NumStr(_Inc, False)
        If _AmplitudeStep Then rawBlock.Parameters(ParamAMPLITUDE) = "STEP"
    End Sub
End Class
