''' <summary>
''' Holds a named table of time/value pairs and writes it as an AMPLITUDE block, with NAME as a
''' parameter and one data line per pair. Its model-import hook does nothing, its error list is
''' always empty, and LineNumber throws.
''' </summary>
Friend Class inpBlockAmplitude
	Implements IInpBlock

	Const ParamNAME As String = "NAME"

	Private _Name As String
	''' <summary>
	''' Times and Values are parallel lists. Only AddPair appends to them, so their lengths stay
	''' equal.
	''' </summary>
	Private Times As New List(Of Double)
	Private Values As New List(Of Double)

	Public Sub New(ByVal name As String)
		_Name = name
	End Sub

	Public Sub AddPair(ByVal newTime As Double, ByVal newValue As Double)
		Times.Add(newTime)
		Values.Add(newValue)
	End Sub

	Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
	End Sub

	Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
		Return New List(Of String)
	End Function

	Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
		rawBlock(ParamNAME) = _Name
		' Pairs are written in insertion order. For example, AddPair(0, 0) followed by AddPair(1,
		' 2.5) gives two data lines.
		For i As Integer = 0 To Times.Count - 1
			rawBlock.AddDataLine(New String() {InpFile.NumStr(Times(i), False), InpFile.NumStr(Values(i), False)})
		Next
	End Sub

	Public Shared Function KeyWord() As String
		Return "AMPLITUDE"
	End Function

	ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
		Get
			Return KeyWord()
		End Get
	End Property

	ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
		Get
			Throw New Exception("E987348")
		End Get
	End Property

	ReadOnly Property Name As String
		Get
			Return Me._Name
		End Get
	End Property

End Class
