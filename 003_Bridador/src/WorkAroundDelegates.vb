''' <summary>
''' Named delegate types for passing small functions and callbacks: conversions among numbers,
''' vectors, strings, matrices and complex values; predicates; subs with zero, one or two arguments;
''' and a generic parameterless factory. The attributes on the first declaration silence two
''' code-analysis design rules for it.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage(
  "Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly"), _
System.Diagnostics.CodeAnalysis.SuppressMessage(
  "Microsoft.Design", "CA1913:DelegateSignaturesShouldBeCLSCompliant", _
  Scope:="Generator")>
Friend Delegate Function DelegateAfaceToBoolean(face As AFace) As Boolean
Friend Delegate Function DelegateAnTypeSolverToBoolean(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
''' <summary>
''' Has the same signature as ILoadable.ApplyLoad, so that method can be passed where a
''' DelegateApplyLoad is expected.
''' </summary>
Friend Delegate Sub DelegateApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
Friend Delegate Function DelegateBooleanFunction() As Boolean
Friend Delegate Function DelegateDoubleToDouble(input As Double) As Double
Friend Delegate Function DelegateVectorToDouble(input As VectorDouble) As Double
Friend Delegate Function DelegateVectorToVector(input As VectorDouble) As VectorDouble
Friend Delegate Function DelegateVectorToVector6(input As VectorDouble) As Vector6
Friend Delegate Function DelegateVectorToMatrix(input As VectorDouble) As LittleMatrix
Friend Delegate Function DelegateIntegerToBoolean(input As Integer) As Boolean
Friend Delegate Function DelegateStringToBoolean(input As String) As Boolean
''' <summary>
''' Resolves a surface name to its InpBlockSurface.
''' </summary>
Friend Delegate Function DelegateStringToInpBlockSurface(name As String) As InpBlockSurface
Friend Delegate Sub DelegateTwoDoublesSub(in1 As Double, in2 As Double)
Friend Delegate Function DelegateIntegerFunction() As Integer
Friend Delegate Function DelegateIntegerToDouble(input As Integer) As Double
Friend Delegate Function DelegateIntegerToVector(input As Integer) As VectorDouble
Friend Delegate Function DelegateDoubleToInteger(input As Double) As Integer
''' <summary>
''' The task receives the SlowThreadBgw it runs on.
''' </summary>
Friend Delegate Sub DelegateBackgroundworkerTask(bgw As SlowThreadBgw)
Friend Delegate Function DelegateTwoIntegersToDouble(in1 As Integer, in2 As Integer) As Double
Friend Delegate Function DelegateStringToString(input As String) As String
Friend Delegate Function DelegateTwoIntegersToInteger(in1 As Integer, in2 As Integer) As Integer
''' <summary>
''' Returns a MathDll.MKL_Complex16 double-precision complex value from two integers.
''' </summary>
Friend Delegate Function DelegateTwoIntegersToComplex(in1 As Integer, in2 As Integer) As MathDll.MKL_Complex16
''' <summary>
''' The culture is passed in, so number formatting can follow it rather than the thread's culture.
''' </summary>
Friend Delegate Function DelegateIntegerCultureInfoToString(input As Integer, culture As System.Globalization.CultureInfo) As String
Friend Delegate Function DelegateTwoIntegersCultureInfoToString(in1 As Integer, in2 As Integer, culture As System.Globalization.CultureInfo) As String
Friend Delegate Sub DelegateBooleanSub(input As Boolean)
''' <summary>
''' Used as the value type of the menu dictionary that IManagerNodeOperations.MultiSelectContextMenu
''' returns.
''' </summary>
Friend Delegate Sub DelegateObjectSub(input As Object)
''' <summary>
''' Used as the afterChange callback of IRefinement.ManagerTreeNode.
''' </summary>
Friend Delegate Sub DelegateParameterlessSub()
Friend Delegate Function DelegateQuantityTypeToQuantityType(input As QuantityType) As QuantityType
Friend Delegate Sub DelegateStringSub(value As String)
''' <summary>
''' Generic over the result type, so one delegate covers any parameterless function.
''' </summary>
Friend Delegate Function DelegateFunction(Of T)() As T
''' <summary>
''' Looks up an ISolutionObject by integer id.
''' </summary>
Friend Delegate Function DelegateIntegerToISolutionObject(id As Integer) As ISolutionObject
Friend Delegate Sub DelegateIntegerVector(in1 As Integer, in2 As VectorDouble)
Friend Delegate Function DelegateDoublesToDoubles(input() As Double) As Double()
''' <summary>
''' Passes several field variable ids in one call.
''' </summary>
Friend Delegate Sub DelegateFieldVariableTypes(fieldVariableTypes As IEnumerable(Of FieldVariableType))
