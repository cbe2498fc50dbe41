''' <summary>
''' Constructors, node adding and the questions about the analysis type that the rest of the
''' program asks of a model.
''' </summary>
Partial Friend Class ModelData

#Region "Constructors"
    ''' <summary>
    ''' An empty preprocessing model using the project's configurations.
    ''' </summary>
    Public Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations, False, Nothing)
    End Sub

    ''' <summary>
    ''' An empty solution model, e.g. what a solver run installs when its results can't be read.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' An empty solution model, its results held in single precision when
    ''' singlePrecision is True and in double when False, e.g. the results read from a .frd file;
    ''' also a scratch model for meshers.
    ''' </summary>
    Public Sub New(singlePrecision As Boolean)
        Me.New(singlePrecision, False)
    End Sub

    ''' <summary>
    ''' An empty model with one configuration of its own, as solution copies have
    ''' (ConfigurationCollectionSingle). Unless forPreProcessing, it is a solution model
    ''' whose results are held in double precision when doublePrecision is True (a results element
    ''' with precision="double", as the configuration reader passes it), single when it is False,
    ''' and double (the default) when it is Nothing, e.g. unknown before the file says.
    ''' </summary>
    Public Sub New(doublePrecision As Boolean?, forPreProcessing As Boolean)
        MyBase.New(New ConfigurationCollectionSingle(), Not forPreProcessing, If(forPreProcessing, CType(Nothing, Boolean?), doublePrecision))
    End Sub

    ''' <summary>
    ''' A copy of another model of the same kind (see ModelDataBase's copy constructor for what is
    ''' copied; results are not).
    ''' </summary>
    Public Sub New(deepCopyFrom As ModelData)
        MyBase.New(deepCopyFrom, deepCopyFrom.IsSolution, If(deepCopyFrom.IsSolution, CType(deepCopyFrom.ThisSolutionDoublePrecision, Boolean?), Nothing))
    End Sub

    ''' <summary>
    ''' A copy of a model to solve. With forPostPro it is a solution model that receives the
    ''' results, in single or double precision; otherwise a preprocessing copy, e.g. to write an
    ''' external solver's input.
    ''' </summary>
    Public Sub New(deepCopyFrom As ModelData, forPostPro As Boolean, singlePrecision As Boolean)
        MyBase.New(deepCopyFrom, forPostPro, If(forPostPro, CType(Not singlePrecision, Boolean?), Nothing))
    End Sub
#End Region

#Region "Nodes"
    ''' <summary>
    ''' Adds a node at the end and returns its id.
    ''' </summary>
    Public Function AddNode(coordinates As VectorDouble) As Integer
        Return Mesh.AddNode(coordinates)
    End Function

    Public Function AddNode(x As Double, y As Double, z As Double) As Integer
        Return Mesh.AddNode(New VectorDouble(x, y, z))
    End Function

    ''' <summary>
    ''' Puts a node with a given id (as read from a file) at coordinates. Missing ids below it are
    ''' added first, without coordinates; an existing node is moved.
    ''' </summary>
    Public Function AddNode(nodeId As Integer, coordinates As VectorDouble) As Integer
        While Mesh.NumberOfNodes < nodeId
            Mesh.AddNode()
        End While
        Mesh.Coordinates(nodeId) = coordinates
        Return nodeId
    End Function

    ''' <summary>
    ''' The old names of NumNodes and NumElements.
    ''' </summary>
    Public ReadOnly Property NNGESGlobal As Integer
        Get
            Return NumNodes
        End Get
    End Property

    Public ReadOnly Property NEGESGlobal As Integer
        Get
            Return NumElements
        End Get
    End Property

    ''' <summary>
    ''' A node's Y or Z coordinate, as displayed (deformed) or as meshed.
    ''' </summary>
    Public ReadOnly Property YGlobal(nodeId As Integer, deformed As Boolean) As Double
        Get
            Return If(deformed, NodeCoordinatesDisplay(nodeId).Y, Mesh.Y(nodeId))
        End Get
    End Property

    Public ReadOnly Property ZGlobal(nodeId As Integer, deformed As Boolean) As Double
        Get
            Return If(deformed, NodeCoordinatesDisplay(nodeId).Z, Mesh.Z(nodeId))
        End Get
    End Property

    ''' <summary>
    ''' For 2D and axisymmetric analyses, which need the model in the XY plane: sets every Z
    ''' coordinate to 0 and tells whether any was not 0. A 3D model is left as it is.
    ''' </summary>
    Public Function ZeroZ() As Boolean
        If Is3D() Then Return False
        Dim anyNonZero As Boolean = False
        For nodeId = 1 To NumNodes
            If Mesh.Z(nodeId) <> 0 Then
                anyNonZero = True
                Mesh.Z(nodeId) = 0
            End If
        Next
        Return anyNonZero
    End Function

    ''' <summary>
    ''' For 2D and axisymmetric analyses, which need the model in the XY plane: whether a node
    ''' lies off it by more than a millionth of the model's size. 3D models give False.
    ''' </summary>
    Public Function ZTooBig() As Boolean
        If Is3D() OrElse NumNodes = 0 Then Return False
        Dim minX, maxX, minY, maxY As Double
        minX = Double.MaxValue : minY = Double.MaxValue : maxX = Double.MinValue : maxY = Double.MinValue
        For nodeId = 1 To NumNodes
            minX = Math.Min(minX, Mesh.X(nodeId)) : maxX = Math.Max(maxX, Mesh.X(nodeId))
            minY = Math.Min(minY, Mesh.Y(nodeId)) : maxY = Math.Max(maxY, Mesh.Y(nodeId))
        Next
        Dim tolerance = 0.000001 * Math.Max(maxX - minX, maxY - minY)
        For nodeId = 1 To NumNodes
            If Math.Abs(Mesh.Z(nodeId)) > tolerance Then Return True
        Next
        Return False
    End Function
#End Region

#Region "Analysis type"
    Public Shared Function Is2D(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.DynResp2D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.BeamSection2D
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsAxisymmetric(analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DynRespAxi
    End Function

    ''' <summary>
    ''' Everything that is neither planar nor axisymmetric.
    ''' </summary>
    Public Shared Function Is3D(analysisType As AnalysisTypeType) As Boolean
        Return Not (Is2D(analysisType) Or IsAxisymmetric(analysisType))
    End Function

    Public Function Is2D() As Boolean
        Return Is2D(AnalysisType)
    End Function

    Public Function IsAxisymmetric() As Boolean
        Return IsAxisymmetric(AnalysisType)
    End Function

    Public Function Is3D() As Boolean
        Return Is3D(AnalysisType)
    End Function

    ''' <summary>
    ''' Analyses with displacements as unknowns.
    ''' </summary>
    Public Function IsMechanical() As Boolean
        Return IsMechanical(AnalysisType)
    End Function

    Public Shared Function IsMechanical(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D, AnalysisTypeType.Eigen3D,
                 AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.Buckling3D,
                 AnalysisTypeType.Nonlinear3D, AnalysisTypeType.NonlinearDynResp3D
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsThermal() As Boolean
        Return IsThermal(AnalysisType)
    End Function

    Public Shared Function IsThermal(analysisType As AnalysisTypeType) As Boolean
        Return analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
    End Function

    ''' <summary>
    ''' The acoustic analyses, solved with complex pressures.
    ''' </summary>
    Public Function IsComplexAcoustic() As Boolean
        Return AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Or AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D
    End Function

    ''' <summary>
    ''' Analyses whose loads may vary with time: the transient ones and nonlinear static, which
    ''' steps through a time period when it has one.
    ''' </summary>
    Public Shared Function CanHaveTime(analysisType As AnalysisTypeType) As Boolean
        Select Case analysisType
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D, AnalysisTypeType.ThermalTransient3D,
                 AnalysisTypeType.NonlinearDynResp3D, AnalysisTypeType.Nonlinear3D
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Whether this model's analysis runs through time: always for the transient analyses, and for
    ''' nonlinear static only with a time period.
    ''' </summary>
    Public Function HasTime() As Boolean
        If Not CanHaveTime(AnalysisType) Then Return False
        If AnalysisType = AnalysisTypeType.Nonlinear3D Then Return TimeStepSettings.HasTimePeriod
        Return True
    End Function

    Public Shared Function SolverName(solver As SolverType) As String
        Select Case solver
            Case SolverType.Internal : Return "internal"
            Case SolverType.CCX : Return "CCX"
            Case SolverType.CodeAster : Return "code_aster"
            Case SolverType.Mystran : Return "Mystran"
            Case SolverType.Radioss : Return "OpenRadioss"
            Case Else : Return solver.ToString()
        End Select
    End Function

    ''' <summary>
    ''' The code of an analysis type in model files (the type attribute of analysis). Any other
    ''' value throws.
    ''' </summary>
    Public Shared Function AnalysisTypeCode(analysisType As AnalysisTypeType) As String
        Select Case analysisType
            Case AnalysisTypeType.Static2D : Return "S20"
            Case AnalysisTypeType.StaticAxi : Return "SA0"
            Case AnalysisTypeType.Static3D : Return "S30"
            Case AnalysisTypeType.Eigen3D : Return "V30"
            Case AnalysisTypeType.DynResp2D : Return "D20"
            Case AnalysisTypeType.DynRespAxi : Return "DA0"
            Case AnalysisTypeType.DynResp3D : Return "D30"
            Case AnalysisTypeType.ThermalSteady3D : Return "T30"
            Case AnalysisTypeType.ThermalTransient3D : Return "T31"
            Case AnalysisTypeType.DCCurrent3D : Return "E30"
            Case AnalysisTypeType.HelmholtzAcoustic2D : Return "A20"
            Case AnalysisTypeType.HelmholtzAcoustic3D : Return "A30"
            Case AnalysisTypeType.Buckling3D : Return "B30"
            Case AnalysisTypeType.Nonlinear3D : Return "L30"
            Case AnalysisTypeType.NonlinearDynResp3D : Return "D31"
            Case AnalysisTypeType.BeamSection2D : Return "X20"
            Case Else : Throw New Exception("E527395")
        End Select
    End Function

    ''' <summary>
    ''' The analysis type of a code, any case. An unknown code gives 0, which is no analysis type.
    ''' </summary>
    Public Shared Function AnalysisTypeByCode(code As String) As AnalysisTypeType
        For t = AnalysisTypeType.MinCode To AnalysisTypeType.MaxCode
            If AnalysisTypeCode(t) = UCase(code) Then Return t
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sets the analysis type from a file's code. Codes of older versions are taken as the type
    ''' that replaced them. Any other code leaves Static3D and gives False.
    ''' </summary>
    Public Function SetAnalysisTypeByCode(code As String) As Boolean
        Dim t As AnalysisTypeType = AnalysisTypeByCode(code)
        If t = 0 Then
            Select Case UCase(code)
                Case "A21" : t = AnalysisTypeType.HelmholtzAcoustic2D
                Case "S21" : t = AnalysisTypeType.Static3D
                Case "F24", "F34", "T21" : t = AnalysisTypeType.ThermalTransient3D
                Case "T20" : t = AnalysisTypeType.ThermalSteady3D
                Case "E20" : t = AnalysisTypeType.DCCurrent3D
                Case "D10" : t = AnalysisTypeType.DynResp2D
                Case "V31" : t = AnalysisTypeType.Eigen3D
                Case Else
                    AnalysisType = AnalysisTypeType.Static3D
                    Return False
            End Select
        End If
        AnalysisType = t
        Return True
    End Function
#End Region

#Region "Solver input"
    ''' <summary>
    ''' The elements handed to the solver's equations: all real elements, or with a count above 0
    ''' only those with ids up to it (e.g. the elements of one cyclic segment).
    ''' </summary>
    Public Function ElementListForSolver(numberOfElements As Integer) As IList(Of IElementForSolver)
        Dim result As New List(Of IElementForSolver)
        For Each elemId In Mesh.RealElementIds()
            If numberOfElements > 0 AndAlso elemId > numberOfElements Then Continue For
            result.Add(Element(elemId))
        Next
        Return result
    End Function
#End Region

#Region "Results"
    Public Sub GenerateMaxAndMin()
        FieldVariables.GenerateMaxAndMin(Me)
        Modes.GenerateMaxAndMin(Me)
        TimeSteps.GenerateMaxAndMin(Me)
    End Sub

    ''' <summary>
    ''' Derives the field variables of one macro (e.g. von Mises stress) from the solved ones, in
    ''' every mode or time step, with the model's temperatures for thermal strains.
    ''' </summary>
    Public Sub GenerateFieldVariables(fieldMacro As ISolutionVariableMacro)
        Dim dependencies As New SolutionDependencyData(Me)
        FieldVariableGroup.Generate(Me, fieldMacro, dependencies.NodeTemperatures, dependencies.TemperatureDiffs, dependencies.Poses)
    End Sub

    ''' <summary>
    ''' GenerateFieldVariables for every macro, then the single values.
    ''' </summary>
    Public Sub GenerateAllFieldVariables(solutionObjects As SolutionObjectCollection)
        Dim dependencies As New SolutionDependencyData(Me)
        For Each macro In solutionObjects.TypeItems(Of ISolutionVariableMacro)()
            FieldVariableGroup.Generate(Me, macro, dependencies.NodeTemperatures, dependencies.TemperatureDiffs, dependencies.Poses)
        Next
        For Each singleValue In solutionObjects.TypeItems(Of SolutionSingleValueFunction)()
            FieldVariableGroup.GenerateSingleValue(Me, singleValue)
        Next
    End Sub
#End Region

End Class
