''' <summary>
''' Describes a pressure load on a named surface inside a step and writes it as a DSLOAD block. The
''' constructor fixes the amplitude name, surface name and pressure. FillRawBlock turns these into
''' an optional AMPLITUDE parameter plus one data line. AddToInpModel is empty, ErrorMessages is
''' always empty, and ToModel throws, although the class implements the step-block interface.
''' </summary>
Friend Class InpBlockDsload
    Implements IInpBlock
    Implements IInpStepBlock

    Const ParamAMPLITUDE As String = "AMPLITUDE"
    Dim Amplitude As String
    Dim SurfaceName As String
    Dim Pressure As Double
    ''' <summary>
    ''' Never assigned by the shown code, so LineNumber returns the Integer default of 0.
    ''' </summary>
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return Me._LineNumber
        End Get
    End Property

    ''' <summary>
    ''' Pass an empty amplitude to omit the AMPLITUDE parameter.
    ''' </summary>
    Public Sub New(amplitude As String, surfaceName As String, pressure As Double)
        Me.Amplitude = amplitude
        Me.SurfaceName = surfaceName
        Me.Pressure = pressure
    End Sub

    Public Shared Function KeyWord() As String
        Return "DSLOAD"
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

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' VB string comparison treats Nothing as equal to "", so a Nothing amplitude also omits
        ' the parameter.
        If Amplitude <> "" Then
            ' Set through the raw block's default indexer rather than its Parameters property.
            rawBlock(ParamAMPLITUDE) = Amplitude
        End If
        ' Writes one data line: the surface name, load type P, then the pressure. This block
        ' writes only the uniform pressure type.
        rawBlock.AddDataLine({SurfaceName, "P", InpFile.NumStr(Pressure, False)})
    End Sub

    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        ' Converting this block to ModelData always throws with code E107357, so callers must not
        ' pass it to step conversion.
        Throw New Exception("E107357")
    End Sub

End Class
