''' <summary>
''' Represents an EL FILE output request inside a step. Options that differ from their defaults
''' become keyword parameters, and the requested variable keys are written as one data line. The
''' import and step-conversion hooks do nothing, the error list is always empty, and LineNumber
''' throws.
''' </summary>
Friend Class InpBlockElFile
	Implements IInpBlock
	Implements IInpStepBlock

	Private Output2D As Boolean
	Private SectionForces As Boolean
	Private Frequency As Integer = 1
	Private TimePointsName As String = Nothing
	''' <summary>
	''' The constructor copies the given keys into a new list, so later changes to the caller's
	''' collection do not alter what is written.
	''' </summary>
	Private VariableKeys As List(Of String)

	Const ParamOutput As String = "OUTPUT"
	Const ParamSectionForces As String = "SECTION FORCES"
	Const ParamFrequency As String = "FREQUENCY"
	Const ParamTimePoints As String = "TIME POINTS"

	ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
		Get
			Throw New Exception("E097263")
		End Get
	End Property


	Sub New(output2d As Boolean, sectionForces As Boolean, frequency As Integer, timePointsName As String, variableKeys As IEnumerable(Of String))
		Me.Output2D = output2d
		Me.SectionForces = sectionForces
		Me.Frequency = frequency
		Me.TimePointsName = timePointsName
		Me.VariableKeys = New List(Of String)()
		Me.VariableKeys.AddRange(variableKeys)
	End Sub

	Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
	End Sub

	Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
		Return New List(Of String)()
	End Function

	Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
		' OUTPUT is written only for the 2D case. Otherwise the parameter is omitted.
		If Output2D Then
			rawBlock.Parameters(ParamOutput) = "2D"
		End If
		If SectionForces Then
			' SECTION FORCES is written as a parameter with an empty value, acting as a flag.
			rawBlock.Parameters(ParamSectionForces) = ""
		End If
		' A frequency of 1 is omitted. Any other value, such as 5, is written through NumStr.
		If Frequency <> 1 Then
			rawBlock(ParamFrequency) = InpFile.NumStr(Frequency, False)
		End If
		' Both Nothing and an empty name leave TIME POINTS out.
		If Not String.IsNullOrEmpty(TimePointsName) Then
			rawBlock(ParamTimePoints) = TimePointsName
		End If
		' All keys go on a single data line, so an empty key list still adds one line.
		rawBlock.AddDataLine(VariableKeys)
	End Sub

	Public Shared Function KeyWord() As String
		Return "EL FILE"
	End Function

	ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
		Get
			Return KeyWord()
		End Get
	End Property

	Sub ToModel(ByVal model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
	End Sub
End Class
