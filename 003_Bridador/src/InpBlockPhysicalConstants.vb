''' <summary>
''' Reads and writes the physical-constants block. The parsing constructor keeps the absolute zero
''' value and only checks the Stefan-Boltzmann parameter against 5.670373E-08. AddToInpModel passes
''' the absolute zero on to the model, and FillRawBlock writes the stored values back out.
''' </summary>
Friend Class InpBlockPhysicalConstants
    Implements IInpBlock

    Private Const ParamABSOLUTEZERO As String = "ABSOLUTEZERO"
    Private Const ParamSTEFANBOLTZMANN As String = "STEFANBOLTZMANN"
    Private Const ParamUNIVERSALGASCONSTANT As String = "UNIVERSALGASCONSTANT"
    Private Const ParamSPLREFERENCEPRESSURE As String = "SPLREFERENCEPRESSURE"

    Private _ErrorMessages As New List(Of String)

    Private AbsoluteZero As Double
    Private StefanBoltzmann As Double

    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(ByVal absoluteZero As Double, ByVal stefanBoltzmann As Double)
        Me.AbsoluteZero = absoluteZero
        Me.StefanBoltzmann = stefanBoltzmann
    End Sub
    Public Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        ' The last two names are passed to CompleteParameterNames, but their values are never read
        ' afterwards.
        rawBlock.CompleteParameterNames(New String() {ParamABSOLUTEZERO, ParamSTEFANBOLTZMANN, ParamUNIVERSALGASCONSTANT, ParamSPLREFERENCEPRESSURE})
        AbsoluteZero = ValDbl(rawBlock(ParamABSOLUTEZERO))
        If rawBlock.Parameters.ContainsKey(ParamSTEFANBOLTZMANN) Then
            Dim value = ValDbl(rawBlock(ParamSTEFANBOLTZMANN))
            ' This is a relative check with a 1% tolerance: 5.7E-08 gives |1 - 1.0052| = 0.005, so
            ' no message is added, while 6E-08 gives 0.058 and adds a warning; the given value is
            ' never stored in the field.
            If System.Math.Abs(1 - (value / 5.670373E-08)) > 0.01 Then
                _ErrorMessages.Add("The STEFAN BOLTZMANN parameter is ignored. However it is " & value & " but the value " & 5.670373E-08 & " W/m^2/K^4 will be used instead.")
            End If
        End If
    End Sub

    Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' Only absolute zero reaches the model; the Stefan-Boltzmann value is not passed on.
        model.AbsoluteZero = AbsoluteZero
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Shared Function KeyWord() As String
        Return "PHYSICAL CONSTANTS"
    End Function

    Public ReadOnly Property KeywordText As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamABSOLUTEZERO) = InpFile.NumStr(AbsoluteZero, False)
        ' StefanBoltzmann is set only by the two-argument constructor, so a block parsed from a
        ' raw block writes just ABSOLUTEZERO.
        If StefanBoltzmann <> 0 Then
            rawBlock(ParamSTEFANBOLTZMANN) = InpFile.NumStr(StefanBoltzmann, False)
        End If
    End Sub
End Class
