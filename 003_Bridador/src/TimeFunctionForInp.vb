''' <summary>
'''Information needed to set time function for load component
''' </summary>
Friend Class TimeFunctionForInp
	''' <summary>
	'''Link to load component in Bridador
	''' </summary>
	Public LoadComponent As ILoadComponent
	''' <summary>
	'''Name of amplitude function
	''' </summary>
	Public AmplitudeName As String
	''' <summary>
	''' AmplitudeName stays Nothing until the caller assigns it.
	''' </summary>
	Public Sub New(loadComponent As ILoadComponent)
		Me.LoadComponent = loadComponent
	End Sub
End Class
