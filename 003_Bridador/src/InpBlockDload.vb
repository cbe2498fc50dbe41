''' <summary>
''' DLOAD, FILM or RADIATE block: distributed face loads, one InpDLoadLine per data line. Always a
''' step block.
''' </summary>
Friend Class InpBlockDload
    Implements IInpBlock, IInpStepBlock

    ''' <summary>
    ''' Chooses the keyword written and used in selection names; each line's label sets its own load
    ''' type.
    ''' </summary>
    Public Enum FaceLoadKeyword
        Dload
        Film
        Radiate
    End Enum

    Private Const ParamAMPLITUDE As String = "AMPLITUDE"
    Private Const ParamOP As String = "OP"

    Private FaceKeyword As FaceLoadKeyword
    Private Amplitude As String
    Private Lines As New List(Of InpDLoadLine)
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    ''' <summary>
    ''' Data lines: element or element set, load label, then the values the label takes (magnitude;
    ''' sink temperature and coefficient or emissivity; gravity or centrifugal axis).
    ''' </summary>
    Public Sub New(rawBlock As InpRawBlock, faceKeyword As FaceLoadKeyword)
        _LineNumber = rawBlock.LineNumber
        Me.FaceKeyword = faceKeyword
        rawBlock.CompleteParameterNames(New String() {ParamAMPLITUDE, ParamOP})
        Amplitude = rawBlock(ParamAMPLITUDE)
        For Each fields In rawBlock.Data
            ' A line needs the element or set and a non-empty load label.
            If fields.Length < 2 OrElse fields(1) = "" Then
                _ErrorMessages.Add("Too few values on a data line.")
                Continue For
            End If
            ' InpDLoadLine turns the label into a LoadType; an unknown label gives None, and the
            ' line is dropped with a message.
            Dim line As New InpDLoadLine(fields(1))
            If line.LoadType = InpDLoadLine.typeOfLoad.None Then
                _ErrorMessages.Add("Load type " & fields(1) & " is not supported.")
                Continue For
            End If
            If Not Integer.TryParse(fields(0), line.ElementId) Then line.ElementSetLabel = fields(0)
            ' Nine slots hold fields 2 to 10; extra fields are ignored and missing ones stay 0.
            ' For example, "5, GRAV, 9.81, 0, 0, -1" gives magnitude 9.81 and gravity vector (0,
            ' 0, -1).
            Dim values(8) As Double
            For i = 2 To Math.Min(fields.Length - 1, 10)
                values(i - 2) = CommonUtilities.ValDbl(fields(i))
            Next
            Select Case line.LoadType
                ' Film and forced convection take the sink temperature, then the film coefficient.
                Case InpDLoadLine.typeOfLoad.Film, InpDLoadLine.typeOfLoad.ForcedConvection
                    line.Temperature = values(0)
                    line.Coefficient = values(1)
                ' Radiation lines take the sink temperature, then the emissivity.
                Case InpDLoadLine.typeOfLoad.Radiation, InpDLoadLine.typeOfLoad.CavityRadiation
                    line.Temperature = values(0)
                    line.Emissivity = values(1)
                Case InpDLoadLine.typeOfLoad.Grav
                    line.Magnitude = values(0)
                    line.GravityVector = New VectorDouble(values(1), values(2), values(3))
                Case InpDLoadLine.typeOfLoad.Centrif
                    line.Magnitude = values(0)
                    line.CentrifPt1 = New VectorDouble(values(1), values(2), values(3))
                    line.CentrifPt2 = New VectorDouble(values(4), values(5), values(6))
                ' Every other type uses only the first value, as the magnitude.
                Case Else
                    line.Magnitude = values(0)
            End Select
            Lines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' An empty amplitude means none is written.
    ''' </summary>
    Public Sub New(faceKeyword As FaceLoadKeyword, amplitudeName As String)
        Me.FaceKeyword = faceKeyword
        Amplitude = amplitudeName
    End Sub

    Public Sub AddLine(line As InpDLoadLine)
        Lines.Add(line)
    End Sub

    Public Shared Function KeyWord(faceKeyword As FaceLoadKeyword) As String
        Select Case faceKeyword
            Case FaceLoadKeyword.Film : Return "FILM"
            Case FaceLoadKeyword.Radiate : Return "RADIATE"
            Case Else : Return "DLOAD"
        End Select
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord(FaceKeyword)
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    ''' <summary>
    ''' Each face load line gets its own face selection; gravity and centrifugal lines are not
    ''' face loads and are reported.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        For Each line In Lines
            Select Case line.LoadType
                ' Surface loads are ignored with a message too, along with gravity and centrifugal
                ' loads.
                Case InpDLoadLine.typeOfLoad.Grav, InpDLoadLine.typeOfLoad.Centrif, InpDLoadLine.typeOfLoad.Surface
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Load type " & line.LoadTypeLabel & " is ignored.")
                Case Else
                    ' Every converted line gets a new face selection named with the keyword and
                    ' load label; line.ToModel fills it and adds the load.
                    Dim faceSelection = model.NamedSelections.AddFaceSelection(BlockKeyword & " " & line.LoadTypeLabel, False)
                    line.ToModel(model, inpModel, conversionErrors, faceSelection)
            End Select
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Amplitude <> "" Then rawBlock(ParamAMPLITUDE) = Amplitude
        For Each line In Lines
            ' A line whose ToInpLine result is empty is not written.
            Dim fields = line.ToInpLine()
            If fields.Count > 0 Then rawBlock.AddDataLine(fields)
        Next
    End Sub
End Class
