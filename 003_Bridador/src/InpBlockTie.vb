''' <summary>
''' Writes a tie block that pairs a slave and a master surface by name, with all values fixed at
''' construction; nothing is parsed, added to the model or reported as an error. FillRawBlock sets
''' NAME when one is given, always sets POSITION TOLERANCE, adds CYCLIC SYMMETRY only as a flag, and
''' then writes one data line with the slave first and the master second.
''' </summary>
Friend Class InpBlockTie
    Implements IInpBlock

    Const ParamNAME = "NAME"
    Const ParamPOSITIONTOLERANCE = "POSITION TOLERANCE"
    Const ParamCYCLICSYMMETRY = "CYCLIC SYMMETRY"

    Dim _Name As String
    Dim SlaveSurfaceName As String
    Dim MasterSurfaceName As String
    Dim PositionTolerance As Double
    Dim CyclicSymmetry As Boolean

    Public Sub New(name As String, slaveName As String, masterName As String, positionTolerance As Double, cyclicSymmetry As Boolean)
        Me._Name = name
        Me.SlaveSurfaceName = slaveName
        Me.MasterSurfaceName = masterName
        Me.PositionTolerance = positionTolerance
        Me.CyclicSymmetry = cyclicSymmetry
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
        Return "TIE"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' A null or empty name leaves the NAME parameter out entirely.
        If Not String.IsNullOrEmpty(_Name) Then
            rawBlock(ParamNAME) = _Name
        End If

        rawBlock(ParamPOSITIONTOLERANCE) = InpFile.NumStr(PositionTolerance, False)

        If CyclicSymmetry Then
            ' Stored with an empty value; when CyclicSymmetry is false the parameter is left out
            ' altogether.
            rawBlock(ParamCYCLICSYMMETRY) = ""
        End If

        ' Order matters: the slave surface comes first and the master second.
        rawBlock.AddDataLine(New String() {SlaveSurfaceName, MasterSurfaceName})
    End Sub
End Class
