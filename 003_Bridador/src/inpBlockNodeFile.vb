''' <summary>
''' Represents a NODE FILE output request inside a step. GLOBAL is written on every block.
''' FREQUENCY, TIME POINTS and CONTACT ELEMENTS are added only when they differ from their defaults,
''' and the variable keys follow as one data line. The import and step-conversion hooks do nothing,
''' the error list is always empty, and LineNumber throws.
''' </summary>
Friend Class InpBlockNodeFile
	Implements IInpBlock
	Implements IInpStepBlock

	''' <summary>
	''' No member assigns this field after initialization, so it keeps the value True.
	''' </summary>
	Private GlobalCoords As Boolean = True
	Private ContactElements As Boolean = False
	Private Frequency As Integer = 1
	Private TimePointsName As String = Nothing
	Private VariableKeys As List(Of String)

	Const ParamGlobal As String = "GLOBAL"
	Const ParamOutput As String = "OUTPUT"
	Const ParamFrequency As String = "FREQUENCY"
	Const ParamTimePoints As String = "TIME POINTS"
	Const ParamContactElements As String = "CONTACT ELEMENTS"

	ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
		Get
			Throw New Exception("E097253")
		End Get
	End Property


	Sub New(frequency As Integer, timePointsName As String, contactElements As Boolean, variableKeys As IEnumerable(Of String))
		Me.Frequency = frequency
		Me.TimePointsName = timePointsName
		Me.ContactElements = contactElements
		Me.VariableKeys = New List(Of String)()
		' The keys are copied into a new list, so later changes to the caller's collection are not
		' written.
		Me.VariableKeys.AddRange(variableKeys)
	End Sub

	Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
	End Sub

	Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
		Return New List(Of String)()
	End Function

	Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
		If GlobalCoords Then
			rawBlock(ParamGlobal) = "YES"
		Else
			rawBlock(ParamGlobal) = "NO"
		End If
		' A frequency of 1 is the default and is not written.
		If Frequency <> 1 Then
			rawBlock(ParamFrequency) = InpFile.NumStr(Frequency, False)
		End If
		' Both Nothing and an empty string omit TIME POINTS.
		If Not String.IsNullOrEmpty(TimePointsName) Then
			rawBlock(ParamTimePoints) = TimePointsName
		End If
		If ContactElements Then
			' CONTACT ELEMENTS carries an empty value and acts as a flag.
			rawBlock(ParamContactElements) = ""
		End If
		' Every requested key goes onto one data line, in the given order.
		rawBlock.AddDataLine(VariableKeys)
	End Sub

	Public Shared Function KeyWord() As String
		Return "NODE FILE"
	End Function

	ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
		Get
			Return KeyWord()
		End Get
	End Property

	Sub ToModel(ByVal model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
	End Sub
End Class
