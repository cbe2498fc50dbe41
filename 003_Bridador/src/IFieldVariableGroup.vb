''' <summary>
''' A group of field variables that Generate and GenerateSingleValue fill from a model. Afterwards
''' they are queried, written into a table, deleted one at a time, and used to tell whether the
''' displayed mesh must be rebuilt.
''' </summary>
Friend Interface IFieldVariableGroup

  Function ActiveFieldVariables() As SolutionVariableCollection
  Function ActiveFieldVariablesSummary() As SolutionVariableCollection

  Function DoesItNeedToRebuildMesh(isDeformed As Boolean) As Boolean
  Sub RebuiltMesh()

  ''' <summary>
  ''' Receives a column offset along with the titles dictionary, so several groups can write side by
  ''' side into one table; the Integer result comes back to the caller.
  ''' </summary>
  Function FillTable(table As TableData, columnOffset As Integer,
                     fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer

  Function HasVariable(fieldVariableId As FieldVariableType) As Boolean

  ''' <summary>
  ''' Takes the ids of the real and imaginary X, Y and Z variables as arguments rather than fixing
  ''' them, so a caller can choose which components count.
  ''' </summary>
  Function MaximumDisplacement(
      XFieldVariable As FieldVariableType,
      YFieldVariable As FieldVariableType,
      ZFieldVariable As FieldVariableType,
      XImaginaryFieldVariable As FieldVariableType,
      YImaginaryFieldVariable As FieldVariableType,
      ZImaginaryFieldVariable As FieldVariableType) As Double

  Sub DeleteFieldVariable(fieldVariableId As FieldVariableType)
  Sub DeleteSingleValue(singleValueId As Integer)

  Sub Generate(model As ModelData, fieldMacro As ISolutionVariableMacro, temperatures As GlobalVector, temperatureDiffs As Double(), poses As List(Of ElementPose))
  Sub GenerateSingleValue(model As ModelData, solutionObject As SolutionSingleValueFunction)

End Interface
