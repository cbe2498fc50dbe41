''' <summary>
''' Holds a pressure gradient value, a ForcePerLengthCubed quantity, on the elements of a named
''' selection. ApplyLoads adds it to each element as a one-degree-of-freedom body load of the
''' NonNewtonianLoad type, with its sign flipped. For output it writes one v8 element carrying the
''' stored value, or for v7 one pressuregradient element per element ID, also negated. Unit changes
''' either rebuild the single value or update it in place.
''' </summary>
Friend Class spPressureGradient
	Inherits SelectionPropertyBase

#Region "State Variables"
	Private ScalarValue As LoadScalar
	Private ManagerNodeExpanded As Boolean
#End Region

#Region "Construction"
	Public Sub New(ByVal selection As INamedSelection)
		ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed)
		NamedSelection = selection
	End Sub

	Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
		Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
		NamedSelection = namedSelections.GetByName(selectionName)
		ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed, xpiter, "value")
	End Sub

	Public Sub New(ByVal value As Double, ByVal selection As INamedSelection)
		NamedSelection = selection
		ScalarValue = New LoadScalar(QuantityType.ForcePerLengthCubed, value)
	End Sub

#End Region

#Region "Apply Loads"

	Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
		For Each elemID As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
			' The sign is flipped before the load is applied, so a stored 3 becomes -3 for each
			' element in the selection.
			ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoad.PointLoadType.NonNewtonianLoad, (-1) * Me.ScalarValue.NativeValueTimeless, elemID)
		Next
	End Sub

	''' <summary>
	''' Only the value and the expanded flag are copied; the constructor is given Nothing as the
	''' selection.
	''' </summary>
	Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
		Dim copy As New spPressureGradient(Nothing)
		copy.ViewChanges = Me.ViewChanges
		copy.ScalarValue = Me.ScalarValue.DeepCopy
		copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
		Return copy
	End Function
#End Region

#Region "Write Model"
	Public Overrides ReadOnly Property DefaultName() As String
		Get
			Return DefaultNameShared
		End Get
	End Property
	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "pressure gradient Z"
		End Get
	End Property

	Public Shared ReadOnly Property TypeName() As String
		Get
			Return "pressuregradientz"
		End Get
	End Property

	Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
		If fileFormatVersion = LimlFormatVersion.v8 Then
			Writer.WriteStartElement(TypeName)
			If Suppressed Then Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
			Writer.WriteAttributeString("selection", "", NsName)
			ScalarValue.WriteLimlFile(Writer, "value")
			Writer.WriteEndElement()
		ElseIf fileFormatVersion = LimlFormatVersion.v7 Then
			If Me.NamedSelection IsNot Nothing AndAlso TypeOf (Me.NamedSelection) Is ElementSelection Then
				For Each eid As Integer In NamedSelection
					Writer.WriteStartElement("pressuregradient")
					Writer.WriteAttributeString("eid", "", eid)
					Writer.WriteAttributeString("value", "", -ScalarValue.NativeValueTimeless)
					Writer.WriteEndElement()
				Next
			End If
		End If
	End Sub

#End Region

#Region "Apply Loads"
	Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
		Get
			Return False
		End Get
	End Property
#End Region

	Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
		Me.ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
		ViewChanges.Manager = True
	End Sub

	Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
		ScalarValue.UpdateUnitSystem(system)
	End Sub
End Class
