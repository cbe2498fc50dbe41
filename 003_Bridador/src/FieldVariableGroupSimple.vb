''' <summary>
''' Presents one SolutionVariableCollection as a field-variable group and forwards queries, table
''' filling, deletion and maximum-displacement requests to it. Because it keeps no mesh-dependent
''' data, it never asks for a mesh rebuild. Generate hands the collection to a field macro.
''' GenerateSingleValue has a single-value solution object evaluate into the same collection, which
''' stores that result under the object's id. DeleteSingleValue removes that entry again.
''' </summary>
Friend Class FieldVariableGroupSimple
	Implements IFieldVariableGroup

	''' <summary>
	''' This is the only state. The constructor assigns it once and nothing here replaces it.
	''' </summary>
	Private FieldVariables As SolutionVariableCollection

	Public Sub New(fieldVariables As SolutionVariableCollection)
		Me.FieldVariables = fieldVariables
	End Sub

	''' <summary>
	''' Returns False for both deformed and undeformed views, so RebuiltMesh has nothing to reset.
	''' </summary>
	Public Function DoesItNeedToRebuildMesh(isDeformed As Boolean) As Boolean Implements IFieldVariableGroup.DoesItNeedToRebuildMesh
		Return False
	End Function

	Public Function FillTable(table As TableData, columnOffset As Integer, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer Implements IFieldVariableGroup.FillTable
		Return Me.FieldVariables.FillTable(table, columnOffset, fieldVarInfo)
	End Function

	Public Function MaximumDisplacement(XFieldVariable As FieldVariableType, YFieldVariable As FieldVariableType, ZFieldVariable As FieldVariableType, XImaginaryFieldVariable As FieldVariableType, YImaginaryFieldVariable As FieldVariableType, ZImaginaryFieldVariable As FieldVariableType) As Double Implements IFieldVariableGroup.MaximumDisplacement
		Return Me.FieldVariables.MaximumDisplacement(XFieldVariable, YFieldVariable, ZFieldVariable, XImaginaryFieldVariable, YImaginaryFieldVariable, ZImaginaryFieldVariable)
	End Function

	Public Sub RebuiltMesh() Implements IFieldVariableGroup.RebuiltMesh
	End Sub

	Public Function ActiveFieldVariables() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariables
		Return Me.FieldVariables
	End Function
	''' <summary>
	''' This group keeps no separate summary, so the summary view is the same collection as the
	''' active one.
	''' </summary>
	Private Function ActiveFieldVariables1() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariablesSummary
		Return Me.ActiveFieldVariables()
	End Function

	Public Function HasFieldVariable(fieldVariableId As FieldVariableType) As Boolean Implements IFieldVariableGroup.HasFieldVariable
		Return Me.FieldVariables.HasFieldVariable(fieldVariableId)
	End Function

	Public Sub DeleteFieldVariable(fieldVariableId As FieldVariableType) Implements IFieldVariableGroup.DeleteFieldVariable
		Me.FieldVariables.DeleteFieldVariable(fieldVariableId)
	End Sub

	Public Sub Generate([model] As ModelData, fieldMacro As IFieldMacro, temperatures As GlobalVector, temperatureDiffs() As Double, elementOrientations As List(Of ElementProperties)) Implements IFieldVariableGroup.Generate
		fieldMacro.Generate([model], Me.FieldVariables, Nothing, temperatures, temperatureDiffs, elementOrientations, Nothing)
	End Sub

	Public Sub GenerateSingleValue(model As ModelData, solutionObject As SolutionObjectSingleValue)
		' The object first deletes its old entry under SingleValueId, then evaluates and stores
		' the new value. It stores Nothing with an error message when no field variable is chosen.
		solutionObject.Generate(model, Me.FieldVariables)
	End Sub

	Public Sub DeleteSingleValue(singleValueId As Integer)
		Me.FieldVariables.DeleteSingleValue(singleValueId)
	End Sub
End Class
