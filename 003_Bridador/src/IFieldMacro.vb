''' <summary>
''' Defines the contract for a non-global solution object that groups field variables under
''' component names and tracks one active component and one active field-variable kind. Implementers
''' build their results in Generate, which receives the model, the solution variable collection, an
''' optional time, temperature data, element orientations and an optional mode frequency.
''' Dependencies takes a solver type and returns a list of field variables, and ValidityAnalysisType
''' answers yes or no for a given analysis type and solver. Other members give names, max and min
''' values and display units, switch unit systems with or without converting values, and store
''' expanded states for the macro, a component or a field variable.
''' </summary>
Interface IFieldMacro
    Inherits ISolutionObjectNonGlobal
    Property ActiveComponent As String
    Property ActiveThing As SolutionVariableCollection.FieldVariableThingType
    Function IncludedFieldVariables() As IList(Of FieldVariableType)
    Function Components() As Dictionary(Of String, List(Of FieldVariableType))
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
    Sub StoreComponentExpandedState(ByVal componentName As String, ByVal isExpanded As Boolean)
    Sub StoreFieldVarExpandedState(ByVal fieldVariableId As FieldVariableType, ByVal isExpanded As Boolean)
    Function IsUnique() As Boolean
    ReadOnly Property DisplayUnit As UnitClass
    Sub GraphicsUnitChanger(ByVal mouseX As Integer, ByVal mouseY As Integer)
    Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    Function MacroDisplayName() As String
    Function ActiveCombinedNameSubNameForDisplay(ByVal fieldVariables As SolutionVariableCollection) As String
    Function CombinedName(ByVal fieldVariableId As FieldVariableType, Optional ByVal componentName As String = Nothing, Optional ByVal fieldVariables As SolutionVariableCollection = Nothing) As String
    Function ActiveMaxAndMin(ByVal fieldVariables As SolutionVariableCollection) As MaxAndMinClass
    Sub Generate(ByVal model As ModelData, ByVal fieldVariables As SolutionVariableCollection, ByVal time? As Double, ByVal temperatures As GlobalVector, ByVal globalTemperatureDiffs As Double(), ByVal elementOrientations As List(Of ElementProperties), ByVal modeFrequency As Double?)
    ReadOnly Property MacroId As FieldVariableType
    Function Dependencies(ByVal solver As SolverType) As IList(Of FieldVariableType)
    Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
    Function VectorMagnitude() As FieldVariableType
    ReadOnly Property IsStress As Boolean
End Interface
