''' <summary>
''' Declares a solution object that groups field variables, optionally under named components, and
''' keeps one of them active. Implementers give display units, names and the maximum and minimum for
''' the active variable. They store the expanded state of manager tree nodes at macro, component and
''' field-variable level, and generate values from a model with optional time, temperatures, poses
''' and mode frequency. Dependencies and ValidityAnalysisType relate the macro to a solver and an
''' analysis type.
''' </summary>
Friend Interface ISolutionVariableMacro
  Inherits ISolutionObjectNonGlobal

  Property ActiveComponent As String
  Property ActiveThing As SolutionVariableCollection.FieldVariableThingType
  Function IncludedFieldVariables() As IList(Of FieldVariableType)
  Function Components() As Dictionary(Of String, List(Of FieldVariableType))
  Sub StoreExpandedState(isExpanded As Boolean)
  Sub StoreComponentExpandedState(componentName As String, isExpanded As Boolean)
  Sub StoreFieldVarExpandedState(fieldVariableId As FieldVariableType, isExpanded As Boolean)
  Function IsUnique() As Boolean
  ReadOnly Property DisplayUnit(fieldVariableId As FieldVariableType) As UnitClass
  ''' <summary>
  ''' The one unit shared by all field variables of the macro, or Nothing when they differ.
  ''' </summary>
  ReadOnly Property DisplayUnitOnlyOne As UnitClass
  ''' <summary>
  ''' Being Default, this indexed property can be read or set as macro(fieldVariables) without
  ''' naming it, and the active id is looked up against the collection passed in.
  ''' </summary>
  Default Property ActiveFieldVariableId(fieldVariables As SolutionVariableCollection) As FieldVariableType
  Sub GraphicsUnitChanger(mouseX As Integer, mouseY As Integer)
  Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
  Function MacroDisplayName() As String
  Function ActiveCombinedNameSubNameForDisplay(fieldVariables As SolutionVariableCollection) As String
  ''' <summary>
  ''' componentName and fieldVariables default to Nothing, so a caller may pass only the field
  ''' variable id.
  ''' </summary>
  Function CombinedName(fieldVariableId As FieldVariableType, Optional componentName As String = Nothing, Optional fieldVariables As SolutionVariableCollection = Nothing) As String
  Function ActiveMaxAndMin(fieldVariables As SolutionVariableCollection) As MaxAndMinClass
  ''' <summary>
  ''' time and modeFrequency are nullable, so callers can pass Nothing when there is no time point
  ''' or mode.
  ''' </summary>
  Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, globalTemperatureDiffs As Double(), poses As List(Of ElementPose), modeFrequency As Double?)
  ReadOnly Property MacroId() As FieldVariableType
  Function Dependencies(solver As SolverType) As IList(Of FieldVariableType)
  Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
  Function VectorMagnitude() As FieldVariableType
  ReadOnly Property IsStress() As Boolean
  ReadOnly Property IconIndex(hasData As Boolean) As Integer
  Property ManagerNodeExpanded As Boolean
  Property ComponentNodesExpanded As Dictionary(Of String, Boolean)
  Property FieldVarNodesExpanded As Dictionary(Of FieldVariableType, Boolean)
  Function MacroNameForCombining() As String
  Function FieldVariableSubNameForDisplay(fieldVariableId As FieldVariableType, fieldVariables As SolutionVariableCollection, componentName As String) As String
  Sub ErrorMessage(fieldVariables As SolutionVariableCollection, model As ModelData, modelerAnalysisType As AnalysisTypeType, modelerSolver As SolverType, macroNode As ManagerCustomTreeNode)
End Interface
