''' <summary>
''' Holds a friction coefficient and a stick slope given at construction and writes them, in that
''' order, as the single data line of a friction block; nothing is parsed, added to the model or
''' reported as an error.
''' </summary>
Friend Class InpBlockFriction
    Implements IInpBlock

    Dim FrictionCoefficient As Double
    Dim StickSlope As Double

    Public Sub New(frictionCoefficient As Double, stickSlope As Double)
        Me.FrictionCoefficient = frictionCoefficient
        Me.StickSlope = stickSlope
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' The constructor records no source line, so reading this property raises an exception instead
    ''' of returning a number.
    ''' </summary>
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property


    Public Shared Function KeyWord() As String
        Return "FRICTION"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock.AddDataLine(New String() {InpFile.NumStr(FrictionCoefficient, False), InpFile.NumStr(StickSlope, False)})
    End Sub
End Class
