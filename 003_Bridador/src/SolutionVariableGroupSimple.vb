''' <summary>
''' Holds one SolutionVariableCollection and forwards every IFieldVariableGroup call to it.
''' </summary>
Friend Class SolutionVariableGroupSimple
    Implements IFieldVariableGroup
    ''' <summary>
    ''' The one collection that every member reads or changes. Table filling, displacement, lookups,
    ''' deletions and generation all go to it, so this group keeps no state of its own.
    ''' </summary>
    Private FieldVariables As SolutionVariableCollection
    ''' <summary>
    ''' Expects a collection that is not Nothing, because the other members use it without any
    ''' check.
    ''' </summary>
    Public Sub New(fieldVariables As SolutionVariableCollection)
        Me.FieldVariables = fieldVariables
    End Sub

    ''' <summary>
    ''' Always False whatever isDeformed is, so RebuiltMesh has nothing to update.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(isDeformed As Boolean) As Boolean Implements IFieldVariableGroup.DoesItNeedToRebuildMesh
        Return False
    End Function
    ''' <summary>
    ''' Passes the table, column offset and title map through unchanged, and returns the
    ''' collection's own result as it is.
    ''' </summary>
    Public Function FillTable(table As TableData, columnOffset As Integer, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles)) As Integer Implements IFieldVariableGroup.FillTable
        Return FieldVariables.FillTable(table, columnOffset, fieldVarInfo)
    End Function
    ''' <summary>
    ''' Forwards the real and imaginary component types for each axis in the same order, with no
    ''' scaling or combining added here.
    ''' </summary>
    Public Function MaximumDisplacement(XFieldVariable As FieldVariableType, YFieldVariable As FieldVariableType,
                                        ZFieldVariable As FieldVariableType, XImaginaryFieldVariable As FieldVariableType,
                                        YImaginaryFieldVariable As FieldVariableType, ZImaginaryFieldVariable As FieldVariableType) As Double Implements IFieldVariableGroup.MaximumDisplacement
        Return FieldVariables.MaximumDisplacement(XFieldVariable, YFieldVariable, ZFieldVariable,
                                                  XImaginaryFieldVariable, YImaginaryFieldVariable, ZImaginaryFieldVariable)
    End Function
    ''' <summary>
    ''' Left empty to match DoesItNeedToRebuildMesh returning False, since this group holds no mesh
    ''' state to refresh.
    ''' </summary>
    Public Sub RebuiltMesh() Implements IFieldVariableGroup.RebuiltMesh

    End Sub
    ''' <summary>
    ''' The two private interface members below both go through this accessor, so changing it
    ''' changes both interface views.
    ''' </summary>
    Public Function ActiveFieldVariables() As SolutionVariableCollection
        Return FieldVariables
    End Function
    ''' <summary>
    ''' The full and summary views both return the same collection; there is no separate summary
    ''' set.
    ''' </summary>
    Private Function ActiveFieldVariables1() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariables
        Return ActiveFieldVariables()
    End Function
    Private Function ActiveFieldVariables2() As SolutionVariableCollection Implements IFieldVariableGroup.ActiveFieldVariablesSummary
        Return ActiveFieldVariables()
    End Function

    ''' <summary>
    ''' Lookups and deletions act on the held collection directly, so a deletion shows up in the
    ''' next HasVariable or FillTable call.
    ''' </summary>
    Public Function HasVariable(fieldVariableId As FieldVariableType) As Boolean Implements IFieldVariableGroup.HasVariable
        Return FieldVariables.HasVariable(fieldVariableId)
    End Function
    Public Sub DeleteFieldVariable(fieldVariableId As FieldVariableType) Implements IFieldVariableGroup.DeleteFieldVariable
        FieldVariables.DeleteVariable(fieldVariableId)
    End Sub
    ''' <summary>
    ''' Passes the held collection as the macro's second argument, with the temperatures,
    ''' differences and poses exactly as received.
    ''' </summary>
    Public Sub Generate(model As ModelData, fieldMacro As ISolutionVariableMacro,
                        temperatures As GlobalVector, temperatureDiffs() As Double,
                        poses As List(Of ElementPose)) Implements IFieldVariableGroup.Generate
        ' The two remaining arguments are always Nothing from this group.
        fieldMacro.Generate(model, FieldVariables, Nothing, temperatures, temperatureDiffs, poses, Nothing)
    End Sub
    ''' <summary>
    ''' The function gets the held collection, so its output lands where DeleteSingleValue later
    ''' removes entries by id.
    ''' </summary>
    Public Sub GenerateSingleValue(model As ModelData, solutionObject As SolutionSingleValueFunction) Implements IFieldVariableGroup.GenerateSingleValue
        solutionObject.Generate(model, FieldVariables)
    End Sub
    Public Sub DeleteSingleValue(singleValueId As Integer) Implements IFieldVariableGroup.DeleteSingleValue
        FieldVariables.DeleteSingleValue(singleValueId)
    End Sub
End Class
