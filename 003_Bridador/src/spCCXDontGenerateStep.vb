''' <summary>
''' A selection property with no values of its own, which acts as an on/off flag. It reports itself
''' as unique and saves as a bare element named by TypeName that holds only the common attributes
''' from WriteLimlFileCommon. Unit changes do nothing. Named selections and load components are
''' always empty. Editing succeeds at once without showing any form.
''' </summary>
Friend Class spCCXDontGenerateStep
	Inherits SelectionPropertyBase0

	''' <summary>
	''' The iterator is neither read nor passed on; only the configurations reach the base
	''' constructor.
	''' </summary>
	Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
	End Sub

	Public Sub New(ByVal configurations As IConfigurationCollection)
		MyBase.New(configurations)
	End Sub

	Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
		' Passes Nothing for configurations; there is no derived state to carry into the copy.
		Return New spCCXDontGenerateStep(Nothing)
	End Function

	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "don't generate STEP"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName() As String
		Get
			Return "ccxdontgeneratestep"
		End Get
	End Property

	Public Overrides Function IsUnique() As Boolean
		Return True
	End Function

	Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
		Dim t As New ManagerCustomTreeNode(Me.DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
		' The tree node reflects the suppressed state, but no error checks are run, because the
		' property has no values to validate.
		SelectionPropertyHelper.ShowSuppressState(t, SuppressedSomehow(container))
		ViewChanges.Manager = False
		Return t
	End Function

	Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
		Writer.WriteStartElement(TypeName)
		WriteLimlFileCommon(Writer)
		Writer.WriteEndElement()
	End Sub

	Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
	End Sub

	Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
	End Sub

	Public Overrides Function NamedSelections() As List(Of INamedSelection)
		Return New List(Of INamedSelection)()
	End Function

	''' <summary>
	''' Returns True without showing a form, as there is nothing to edit.
	''' </summary>
	Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
		Return True
	End Function

	Protected Overrides Sub InstantiateValues()
	End Sub

	Public Overrides Function ComponentsByName() As LoadComponentsByName
		Return New LoadComponentsByName()
	End Function
End Class
