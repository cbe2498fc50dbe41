Imports System.Xml
Imports System.Xml.XPath

''' <summary>
'''Provide base class for ISolutionObjectNonGlobal for solution objects that evaluate into a single value.
''' </summary>
Friend MustInherit Class SolutionObjectSingleValue
Implements ISolutionObjectNonGlobal

	''' <summary>
	''' Pending view updates; Manager is set by Generate and cleared once ManagerTreeNode rebuilds
	''' the node.
	''' </summary>
	Structure ViewNotificationType
		Dim Manager As Boolean 'Controls mangager treenode updating
	End Structure

	Protected ViewChanges As ViewNotificationType

	Protected FieldVariableId As FieldVariableType = FieldVariableType.None
	Protected ComponentNames As New List(Of String)
	Protected NamedSelectionNames As New List(Of String)
	Public DisplayUnit As UnitClass

	''' <summary>
	''' Key of this object's result in a SolutionVariableCollection; the same id survives DeepCopy.
	''' </summary>
	Public ReadOnly SingleValueId As Integer

	'Members needed to react to changed data
	Protected ErrorMessage As String = Nothing

	''' <summary>
	'''Construct with given id
	''' </summary>
	''' <param name="singleValueId">Solution Object id</param>
	Protected Sub New(singleValueId As Integer)
		Me.SingleValueId = singleValueId
	End Sub

	''' <summary>
	'''Construct from xml iterator for opening a Liml file
	''' </summary>
	''' <param name="xpiter">XPathNodeIterator pointing at this solution object</param>
	Protected Sub New(xpiter As XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), convertToResultQuantity As DelegateQuantityTypeToQuantityType)
		' A missing or non-numeric id attribute becomes whatever ValInt returns, because the id is
		' read-only after construction.
		Me.New(CommonUtilities.ValInt(xpiter.Current.GetAttribute("id", "")))
		Dim fieldVariableShortName = xpiter.Current.GetAttribute("fieldvariable", "")
		' DisplayUnit is only restored when a field variable is named; otherwise it stays Nothing
		' and the tree node shows no value.
		If Not String.IsNullOrEmpty(fieldVariableShortName) Then
			Me.FieldVariableId = FieldVariableNames.GetInstance.FieldVariableFromShortNameGenerate(fieldVariableShortName)
			Dim displayUnitText = xpiter.Current.GetAttribute("displayunit", "")
			'Get quantity of field variable
			Dim fieldVariableQuantity As QuantityType
			' Quantity lookup order: the file's field variable titles, then built-in variables,
			' else Multiple for user-defined variables without titles.
			If fieldVarInfo.ContainsKey(Me.FieldVariableId) Then
				fieldVariableQuantity = fieldVarInfo(Me.FieldVariableId).Unit.Quantity
			ElseIf Not FieldVariableNames.IsUserDefined(Me.FieldVariableId) Then
				fieldVariableQuantity = FieldMacroBase.BuiltInFieldVariableQuantity(Me.FieldVariableId)
			Else
				fieldVariableQuantity = QuantityType.Multiple
			End If
			' The display unit takes the converted result quantity rather than the variable's own
			' quantity, so the stored unit text is interpreted in that quantity.
			Dim integratedQuantity = convertToResultQuantity(fieldVariableQuantity)
			Me.DisplayUnit = New UnitClass(integratedQuantity)
			Me.DisplayUnit.SetFromFileString(displayUnitText)
		End If
		'Read components and named selections
		If xpiter.Current.MoveToFirstChild Then
			Do
				Select Case xpiter.Current.Name
					Case "component"
						Me.ComponentNames.Add(xpiter.Current.Value)
					Case "namedselection"
						Me.NamedSelectionNames.Add(xpiter.Current.Value)
				End Select
			Loop While xpiter.Current.MoveToNext
			' Return the iterator to this object's element so the caller continues from the same
			' node it passed in.
			xpiter.Current.MoveToParent()
		End If
	End Sub

	Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
		' The derived class creates its own part with the same id; shared base state is copied
		' here.
		Dim copy = Me.DeepCopyDerived(Me.SingleValueId)
		copy.ViewChanges = Me.ViewChanges
		copy.FieldVariableId = Me.FieldVariableId
		' New lists, so dialog edits on the copy leave the original's selections untouched.
		copy.ComponentNames = New List(Of String)(Me.ComponentNames)
		copy.NamedSelectionNames = New List(Of String)(Me.NamedSelectionNames)
		copy.DisplayUnit = If(Me.DisplayUnit Is Nothing, Nothing, Me.DisplayUnit.DeepCopy)
		Return copy
	End Function
	Protected MustOverride Function DeepCopyDerived(newSingleValueId As Integer) As SolutionObjectSingleValue

	''' <summary>
	'''Display name for treeview and comboboxes
	''' </summary>
	Public MustOverride ReadOnly Property DisplayName() As String Implements ISolutionObject.DisplayName

	''' <summary>
	'''Tag indicating solution object type for Liml file
	''' </summary>
	Protected MustOverride ReadOnly Property TypeName() As String

	''' <summary>
	'''Index into simulation analysis icons
	''' </summary>
	Protected MustOverride ReadOnly Property IconIndex() As Integer

	''' <summary>
	'''Nominal quantity for single value result.  If variable-dependent, specify variable's quantity.
	''' </summary>
	Public MustOverride Function QuantityId() As QuantityType Implements ISolutionObjectNonGlobal.QuantityId

	Public MustOverride Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double? Implements ISolutionObjectNonGlobal.EvaluateNative

	''' <summary>
	'''Value of parameter frmIntegral.Function to pass to SolutionObjectSingleValue when activating a SolutionObjectSingleValue
	''' </summary>
	Protected MustOverride ReadOnly Property functionId As frmIntegral.FunctionType

	Public MustOverride Sub Activate(model As ModelData)

	''' <summary>
	''' Element and attribute names must match what the reading constructor expects; fieldvariable
	''' is omitted for None.
	''' </summary>
	Public Sub WriteLimlFile(ByRef Writer As XmlWriter) Implements ISolutionObject.WriteLimlFile
		Writer.WriteStartElement(Me.TypeName)
		Writer.WriteAttributeString("id", CStr(Me.SingleValueId))
		If Me.FieldVariableId <> FieldVariableType.None Then
			Writer.WriteAttributeString("fieldvariable", FieldVariableNames.GetInstance.FieldVariableShortName(Me.FieldVariableId))
		End If
		If Me.DisplayUnit IsNot Nothing Then
			Writer.WriteAttributeString("displayunit", Me.DisplayUnit.ToString)
		End If
		For Each name In Me.ComponentNames
			Writer.WriteElementString("component", name)
		Next
		For Each name In Me.NamedSelectionNames
			Writer.WriteElementString("namedselection", name)
		Next
		Writer.WriteEndElement()
	End Sub

	Public Sub ReadLimlFile(xpiter As XPathNodeIterator) Implements ISolutionObject.ReadLimlFile
		' Loading happens through the XPathNodeIterator constructor instead.
		Throw New Exception("E236733")
	End Sub

	Public Function ManagerTreeNode(fieldVariables As SolutionVariableCollection, model As ModelData, modelerAnalysisType As AnalysisTypeType, modelerSolver As SolverType, modelerStressStiffening As Boolean, hasSectionForces As Boolean, modelerHasElasticSupport As Boolean) As TreeNode Implements ISolutionObject.ManagerTreeNode
		Dim postfix = ""
		Dim value = fieldVariables.Item(Me.SingleValueId)
		' A value is shown only when both a result and a display unit exist, formatted in user
		' units with 3 as the precision argument.
		If value.HasValue And Me.DisplayUnit IsNot Nothing Then
			postfix = " <" & Me.DisplayUnit.PrettyString(Me.DisplayUnit.ConvertToUser(value.Value), 3) & ">"
		End If
		Dim node = New ManagerCustomTreeNode(Me.DisplayName & postfix, New SolutionObjectOperations(CommonCode.Project, Me), Me.IconIndex, "")
		SelectionPropertyHelper.ShowSuppressState(node, Me.Suppressed(False))
		If Not String.IsNullOrEmpty(Me.ErrorMessage) Then
			node.ReportError(Me.ErrorMessage, ErrorSeverity.Fatal)
		End If
		' Clears the refresh flag set by Generate, so DoesItNeedToRefreshManager returns False
		' until the next Generate.
		Me.ViewChanges.Manager = False
		Return node
	End Function

	''' <summary>
	''' Always False for the active configuration; asking across all configurations or assigning
	''' throws.
	''' </summary>
	Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
		Get
			'Single value solution objects are not suppressed.
			If allConfigurations Then
				Throw New Exception("E199678")
			End If
			Return False
		End Get
		Set
			Throw New Exception("E196225")
		End Set
	End Property
	ReadOnly Property Suppressable As Boolean Implements ISolutionObject.Suppressable
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Single values are held in the field variable collection and need no separate save.
	''' </summary>
	Public Sub SaveOnSolve(userPathify As DelegateStringToString, [model] As ModelData, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub, configurationName As String) Implements ISolutionObject.SaveOnSolve
	End Sub

	''' <summary>
	''' Nothing is drawn for a single number.
	''' </summary>
	Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObject.RenderGraphics
	End Sub

	''' <summary>
	'''Update solution object for change in unit system
	''' </summary>
	''' <param name="system">New unit system</param>
	Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
		' Without a display unit there is nothing to convert.
		If Me.DisplayUnit IsNot Nothing Then Me.DisplayUnit.UpdateUnitSystem(system)
	End Sub

	Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
		Return Me.ViewChanges.Manager
	End Function

	''' <summary>
	'''Launch edit form and update solution object data with user input
	''' </summary>
	''' <returns>True if user not cancel</returns>
	Public Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
		' The current result is passed so the dialog can show it; a missing value stays empty.
		Dim value = configurations.ActiveConfiguration.SolutionModel.FieldVariableGroup.ActiveFieldVariables().Item(Me.SingleValueId)
		Dim form = New frmIntegral
		form.SetupForm(Me.functionId, Me.DisplayName, Me.FieldVariableId, Me.ComponentNames, Me.NamedSelectionNames, value, Me.DisplayUnit)
		' Settings are read back only on OK; Cancel leaves all fields unchanged.
		If CommonCode.UIState.ShowForm(form, True, Nothing) = DialogResult.OK Then
			form.GetSettings(Me.FieldVariableId, Me.ComponentNames, Me.NamedSelectionNames, Me.DisplayUnit)
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' No geometry, so an empty set keeps bounding box calculations unaffected.
	''' </summary>
	Public Function BoundingPoints() As IEnumerable(Of VectorDouble) Implements ISolutionObject.BoundingPoints
		Return New List(Of VectorDouble)
	End Function

	''' <summary>
	'''Calculate set of elements contained in given components and named selections
	''' </summary>
	''' <param name="model"></param>
	''' <param name="componentNames">Set of components</param>
	''' <param name="namedSelectionNames">Set of named selections</param>
	''' <returns>Set of element ids</returns>
	Protected Shared Function Elements([model] As ModelData, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of Integer)
		' Used as a set: the indexer overwrites instead of throwing, so an element in both a
		' component and a selection is counted once.
		Dim uniqueElementIDs As New Dictionary(Of Integer, Integer)
		'Get elements from components
		For Each nextcomponentname In componentNames
			Dim componentId = model.Components.GetIdByName(nextcomponentname)
			' Unknown component names return a negative id and are skipped.
			If componentId >= 0 Then
				' Element ids run from 1 to NumElements.
				For elementId = 1 To model.NumElements
					If model.Mesh.Element(elementId).ComponentId = componentId Then
						uniqueElementIDs.Item(elementId) = 0
					End If
				Next
			End If
		Next
		'Get elements from named selections
		For Each nextElementSelectionName In namedSelectionNames
			Dim selection = model.NamedSelections.GetByName(nextElementSelectionName)
			' Unknown selection names are skipped rather than failing the evaluation.
			If selection IsNot Nothing Then
				For Each elementID In selection.ElementsOrdered
					uniqueElementIDs.Item(elementID) = 0
				Next
			End If
		Next
		Return uniqueElementIDs.Keys
	End Function

	''' <summary>
	'''Calculate set of faces contained in given named selections
	''' </summary>
	''' <param name="model"></param>
	''' <param name="namedSelectionNames">Set of named selections</param>
	''' <returns>Set of faces</returns>
	Protected Shared Function Faces([model] As ModelData, namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of AFace)
		Dim uniqueFaces As New Dictionary(Of AFace, Integer)
		For Each nextFaceSelectionName In namedSelectionNames
			Dim selection = model.NamedSelections.GetByName(nextFaceSelectionName)
			If selection IsNot Nothing Then
				For Each face In selection.FacesOrdered
					uniqueFaces.Item(face) = 0
				Next
			End If
		Next
		Return uniqueFaces.Keys
	End Function

	''' <summary>
	'''Calculate set of nodes contained in given components and named selections
	''' </summary>
	''' <param name="model"></param>
	''' <param name="componentNames">Set of components</param>
	''' <param name="namedSelectionNames">Set of named selections</param>
	''' <returns>Set of node ids</returns>
	Protected Shared Function Nodes([model] As ModelData, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String)) As IEnumerable(Of Integer)
		Dim uniqueIDs As New Dictionary(Of Integer, Integer)
		'Get nodes from components
		For Each nextcomponentname In componentNames
			Dim componentId = model.Components.GetIdByName(nextcomponentname)
			If componentId >= 0 Then
				For elementId = 1 To model.NumElements
					Dim element = model.Mesh.Element(elementId)
					If element.ComponentId = componentId Then
						' Node slots of an element run from 1 to EType.
						For nodeIndex = 1 To element.EType
							uniqueIDs.Item(element.Item(nodeIndex)) = 0
						Next
					End If
				Next
			End If
		Next
		'Get nodes from named selections
		For Each nextElementSelectionName In namedSelectionNames
			Dim selection = model.NamedSelections.GetByName(nextElementSelectionName)
			If selection IsNot Nothing Then
				For Each node In selection.ToNodeSelection(model)
					uniqueIDs.Item(CInt(node)) = 0
				Next
			End If
		Next
		Return uniqueIDs.Keys
	End Function

	''' <summary>
	'''Recalculate single value given model configuration data
	''' </summary>
	''' <param name="model">Model</param>
	''' <param name="fieldVariables">Configuration's field variables</param>
	Public Sub Generate([model] As ModelData, fieldVariables As SolutionVariableCollection) Implements ISolutionObject.Generate
		' Remove the old result first so the evaluation runs without the previous value present.
		fieldVariables.DeleteSingleValue(Me.SingleValueId)
		Dim message As String = Nothing
		Dim value = Me.EvaluateNative([model], fieldVariables, message)
		' Without a variable, any evaluated value is discarded and replaced by an error.
		If Me.FieldVariableId = FieldVariableType.None Then
			value = Nothing
			message = "No variable specified."
		End If
		' Nothing clears an earlier error on the tree node.
		Me.ErrorMessage = message
		fieldVariables.Item(Me.SingleValueId) = value
		' Tells the manager tree to rebuild this node with the new value or error.
		Me.ViewChanges.Manager = True
	End Sub

End Class
