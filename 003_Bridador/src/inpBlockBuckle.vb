''' <summary>
''' Represents a BUCKLE step block, holding the number of buckling factors and an accuracy value.
''' FillRawBlock writes both as a single data line with no parameters. The import and
''' step-conversion hooks do nothing, the error list is always empty, and LineNumber throws.
''' </summary>
Friend Class InpBlockBuckle
	Implements IInpBlock
	Implements IInpStepBlock

	Private NumberOfBucklingFactors As Integer
	Private Accuracy As Double

	Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
		Get
			Throw New Exception("E233243")
		End Get
	End Property

	Public Sub New(numberOfBucklingFactors As Integer, accuracy As Double)
		Me.NumberOfBucklingFactors = numberOfBucklingFactors
		Me.Accuracy = accuracy
	End Sub

	Public Shared Function KeyWord() As String
		Return "BUCKLE"
	End Function

	Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
		Get
			Return KeyWord()
		End Get
	End Property

	Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
	End Sub

	Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
		Return New List(Of String)()
	End Function

	Sub ToModel(ByVal model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
	End Sub

	Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
		' The integer count is formatted through the same NumStr call as the accuracy.
		rawBlock.AddDataLine(New String() {InpFile.NumStr(NumberOfBucklingFactors, False), InpFile.NumStr(Accuracy, False)})
	End Sub

End Class
