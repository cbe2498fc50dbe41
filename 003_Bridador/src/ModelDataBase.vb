' Holds one finite element model, either for preprocessing or, when built for postprocessing, as a
' solution with its own number precision. The model consists of a mesh, materials, components,
' named selections, loads, initial conditions and result collections. Setters that affect the
' picture raise flags in ViewChanges instead of redrawing, and the DisplayData built from this
' instance doubles as the invalidator handed to the mesh. Node and element edits go to Mesh
' together with NamedSelections, SelectionProperties and InitialConditions. The deep-copy
' constructor and MergeFrom each pass one material table through materials and then components,
' and Dispose releases the display cache.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports Bridador.mw

Friend MustInherit Class ModelDataBase
    Implements IDisposable
#Region "some public constants"
    ''' <summary>
    ''' Returned by ConvergenceTolerance whenever the stored tolerance is exactly zero, i.e. 1e-11.
    ''' </summary>
    Public Const DefaultConvergenceTolerance As Double = 0.00000000001
#End Region 'some public constants

#Region "variables"
    Public ReadOnly DisplayCache As DisplayData
    Public ReadOnly DisplayInvalidator As IDisplayDataInvalidator
    ''' <summary>
    ''' Flags raised by setters and edit methods so the views know what to rebuild; the constructor
    ''' raises all three so the first display builds everything.
    ''' </summary>
    Public ViewChanges As ViewInvalidation

    ''' <summary>
    ''' Choose between the Femaster and Internal solvers.
    ''' </summary>
    ''' <remarks>Only valid for preprocessing.</remarks>
    Private _Solver As SolverType
    Public Femaster As Boolean = False

    ''' <summary>
    ''' Whether to solve the model in 3D or Planar strain/stress
    ''' </summary>
    ''' <remarks>Only valid for preprocessing.</remarks>
    Private _AnalysisType As AnalysisTypeType
    Private _ModalResponse As Boolean
    Public NumberOfModes As Integer
    ''' <summary>
    ''' Zero means "use DefaultConvergenceTolerance"; the constructor stores zero, so a new model
    ''' starts on the default.
    ''' </summary>
    Private _ConvergenceTolerance As Double
    Public TimeStepSettings As TimeStepSettingsClass

    ''' <summary>
    ''' Only valid for Ansys
    ''' </summary>
    Public EigenShiftPoint As Double
    Public IncompatibleModeHex8 As Boolean
    ''' <summary>
    ''' Complete collection of meshes (nodes and elements)
    ''' </summary>
    Public Mesh As MeshClass
    ''' <summary>
    ''' Collection of materials
    ''' </summary>
    Public Materials As MaterialCollection
    ''' <summary>
    ''' Collection of components
    ''' </summary>
    Public Components As ComponentCollection
    ''' <summary>
    ''' Collection of named selections
    ''' </summary>
    Public NamedSelections As NamedSelectionCollection
    ''' <summary>
    ''' Collection of selection properties
    ''' </summary>
    Public SelectionProperties As SelectionPropertyCollection
    ''' <summary>
    ''' Collection of initial conditions
    ''' </summary>
    Public InitialConditions As InitialConditionsCollection

    ''' <summary>
    ''' Collection of solution variables
    ''' </summary>
    Public FieldVariables As SolutionVariableCollection

    ''' <summary>
    ''' Collection of modes
    ''' </summary>
    Public Modes As ModeCollection
    ''' <summary>
    ''' Collection of time steps
    ''' </summary>
    Public TimeSteps As TimeStepCollection
    ''' <summary>
    ''' Warnings from the solver which aren't app problems; shown in a post-solution dialog
    ''' </summary>
    Public SolutionWarnings As List(Of String) = New List(Of String)
    ''' <summary>This store is used to record solver messages during a CCX solve, created from the ccx standard output and error streams.</summary>
    Public SolverMessages As SolverMessageData

    ''' <summary>
    ''' Field variables driving the displaced X, Y and Z coordinates, with a separate factor for the
    ''' real and the imaginary part; changing any of them through its property raises HeavyGraphics.
    ''' </summary>
    Protected _DeformXFieldVal As FieldVariableType
    Protected _DeformYFieldVal As FieldVariableType
    Protected _DeformZFieldVal As FieldVariableType
    Private _DeformFactor As Double
    Protected _DeformXImaginaryFieldVal As FieldVariableType
    Protected _DeformYImaginaryFieldVal As FieldVariableType
    Protected _DeformZImaginaryFieldVal As FieldVariableType
    Private _DeformFactorImaginary As Double

    ''' <summary>
    ''' Unlike the factors and field variables, these two have setters that raise no view flag.
    ''' </summary>
    Private _DeformAmplitude As Double
    Private _DeformEnabled As Boolean
#End Region 'variables

#Region "Constructor"
    ''' <summary>
    ''' A Nothing precision means none was given; the constructor only accepts a value when the
    ''' model is built for postprocessing.
    ''' </summary>
    Private ReadOnly _IsSolution As Boolean
    Private ReadOnly _SolutionIsDoublePrecision As Boolean?
    Protected FileImportErrors As List(Of String) = New List(Of String)

    Protected DeformedCoordinates As VectorDouble()
    Protected DeformedCoordinatesSingle As Vector3()
    Protected UnDeformedCoordinatesSingle As Vector3()

    ''' <summary>
    ''' Different configurations based on loaded loads and contacts
    ''' </summary>
    Public ReadOnly Configurations As IConfigurationCollection

    Public HasRotationBoundaryConditionsOnCcxShells As Boolean
    Public HasCCXElasticContact As Boolean
    ''' <summary>
    ''' Created with the field, so a deep copy starts with its own empty collection and copies no
    ''' labels.
    ''' </summary>
    Public ReadOnly GraphicsLabels As GraphicsLabelCollection = New GraphicsLabelCollection
    Public ShellNormalPreset As Integer

    ''' <summary>
    ''' Setting zero restores the default: after Set 0 the getter returns 1e-11, after Set 1e-6 it
    ''' returns 1e-6.
    ''' </summary>
    Public Property ConvergenceTolerance As Double
        Get
            If IsToleranceDefault() Then
                Return DefaultConvergenceTolerance
            Else
                Return _ConvergenceTolerance
            End If
        End Get
        Set(value As Double)
            _ConvergenceTolerance = value
        End Set
    End Property

    ''' <summary>
    ''' Exact comparison, so only a stored value of exactly 0.0 counts as default; a tiny nonzero
    ''' tolerance is kept as given.
    ''' </summary>
    Public Function IsToleranceDefault() As Boolean
        Return _ConvergenceTolerance = 0.0
    End Function

    ''' <summary>
    ''' For any analysis type other than Eigen3D this is False without looking at loads; for Eigen3D
    ''' it returns True on the first unsuppressed load that IsLoadForStressStiffening accepts.
    ''' </summary>
    Public ReadOnly Property StressStiffening As Boolean
        Get
            If AnalysisType = AnalysisTypeType.Eigen3D Then
                For Each load As ISelectionProperty In SelectionProperties.UnsuppressedItems()
                    If IsLoadForStressStiffening(load) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' TypeOf ... Is also matches types derived from those listed, so a subclass of spForce counts
    ''' as a stiffening load too.
    ''' </summary>
    Public Shared Function IsLoadForStressStiffening(load As ISelectionProperty) As Boolean
        Return TypeOf load Is spCentrifugal OrElse TypeOf load Is spForce OrElse TypeOf load Is spGravity OrElse
            TypeOf load Is spHydrostaticPressure OrElse TypeOf load Is spLinePressure OrElse TypeOf load Is spPressure OrElse
            TypeOf load Is spTraction OrElse TypeOf load Is spThermalStress OrElse TypeOf load Is spMoment OrElse
            TypeOf load Is spPretensionSection
    End Function

    ''' <summary>
    ''' Order matters here: DisplayCache must exist before Mesh because Mesh takes it as
    ''' invalidator, and Mesh must exist before AnalysisType is assigned, since that setter calls
    ''' Mesh.GeometryChangedAll2DElements when the value differs from the current one.
    ''' </summary>
    Protected Sub New(configurations As IConfigurationCollection, forPostPro As Boolean, doublePrecision As Boolean?)
        _IsSolution = forPostPro
        _SolutionIsDoublePrecision = doublePrecision
        ' A preprocessing model given any precision (True or False) is rejected; with `And` both
        ' sides are evaluated.
        If Not forPostPro And doublePrecision IsNot Nothing Then
            Throw New Exception("E465672")
        End If

        ' DisplayData receives this instance before the collections below are created.
        DisplayCache = New DisplayData(Me)
        DisplayInvalidator = DisplayCache

        Mesh = New MeshClass(DisplayInvalidator)

        Me.Configurations = configurations

        AnalysisType = AnalysisTypeType.Static3D
        _Solver = SolverType.Internal
        ViewChanges.HeavyGraphics = True
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        Me.DeformFactor = 0.0
        Me.DeformXFieldVariable = FieldVariableType.None
        Me.DeformYFieldVariable = FieldVariableType.None
        Me.DeformZFieldVariable = FieldVariableType.None

        Me.DeformFactorImaginary = 0.0
        Me.DeformXImaginaryFieldVariable = FieldVariableType.None
        Me.DeformYImaginaryFieldVariable = FieldVariableType.None
        Me.DeformZImaginaryFieldVariable = FieldVariableType.None

        Me.DeformEnabled = False
        Materials = New MaterialCollection
        Components = New ComponentCollection(True)

        NamedSelections = New NamedSelectionCollection(forPostPro)
        SelectionProperties = New SelectionPropertyCollection
        InitialConditions = New InitialConditionsCollection
        NumberOfModes = 0
        _ConvergenceTolerance = 0
        EigenShiftPoint = 0
        IncompatibleModeHex8 = True
        TimeStepSettings = New TimeStepSettingsClass()
        ' Runs after _SolutionIsDoublePrecision is set, because the result collections are sized
        ' by ThisSolutionDoublePrecision.
        InstantiateSolutionVariables()

        FileImportErrors.Clear()
    End Sub

    ''' <summary>
    ''' Chains to the first constructor, so every collection is first created empty and then
    ''' replaced by a copy. Role and precision come from the arguments, not from the source, so a
    ''' copy may change between preprocessing and postprocessing. Modes, FieldVariables and
    ''' TimeSteps are not copied and keep the empty collections made by
    ''' InstantiateSolutionVariables.
    ''' </summary>
    Protected Sub New(deepCopyFrom As ModelDataBase, forPostPro As Boolean, doublePrecision As Boolean?)
        Me.New(deepCopyFrom.Configurations.DeepCopyOnce, forPostPro, doublePrecision)
        ' Backing fields are assigned directly, which skips the setters' Manager flag and their
        ' call on the still empty new Mesh.
        _Solver = deepCopyFrom._Solver
        _AnalysisType = deepCopyFrom._AnalysisType
        Femaster = deepCopyFrom.Femaster
        _ModalResponse = deepCopyFrom._ModalResponse
        NumberOfModes = deepCopyFrom.NumberOfModes
        TimeStepSettings = deepCopyFrom.TimeStepSettings.DeepCopy
        NamedSelections = deepCopyFrom.NamedSelections.DeepCopy
        ' One table is passed to Materials.DeepCopy and then to Components.DeepCopy, so components
        ' can be paired with the copied materials; the two calls must stay in this order.
        Dim matTable As New ObjectDictionary(Of MaterialProperties, MaterialProperties)
        Materials = deepCopyFrom.Materials.DeepCopy(matTable)
        Components = deepCopyFrom.Components.DeepCopy(matTable)
        SelectionProperties = deepCopyFrom.SelectionProperties.DeepCopy
        InitialConditions = deepCopyFrom.InitialConditions.DeepCopy

        ' The copied mesh is bound to this instance's own DisplayInvalidator, so it reports to the
        ' copy's display cache rather than the source's.
        Mesh = deepCopyFrom.Mesh.DeepCopy(DisplayInvalidator)

        ' These go through the setters, which raise HeavyGraphics; that flag is already set by the
        ' chained constructor.
        DeformXFieldVariable = deepCopyFrom.DeformXFieldVariable
        DeformYFieldVariable = deepCopyFrom.DeformYFieldVariable
        DeformZFieldVariable = deepCopyFrom.DeformZFieldVariable
        DeformFactor = deepCopyFrom.DeformFactor
        DeformXImaginaryFieldVariable = deepCopyFrom.DeformXImaginaryFieldVariable
        DeformYImaginaryFieldVariable = deepCopyFrom.DeformYImaginaryFieldVariable
        DeformZImaginaryFieldVariable = deepCopyFrom.DeformZImaginaryFieldVariable
        DeformFactorImaginary = deepCopyFrom.DeformFactorImaginary
        DeformEnabled = deepCopyFrom.DeformEnabled
        ' The raw field is copied rather than the property, so a source on the default (zero)
        ' stays on the default instead of storing 1e-11.
        _ConvergenceTolerance = deepCopyFrom._ConvergenceTolerance
        EigenShiftPoint = deepCopyFrom.EigenShiftPoint
        IncompatibleModeHex8 = deepCopyFrom.IncompatibleModeHex8

        ' Copied by contents into this instance's own lists, so later additions to either model do
        ' not show up in the other.
        FileImportErrors.Clear()
        FileImportErrors.AddRange(deepCopyFrom.FileImportErrors)
        SolutionWarnings.Clear()
        SolutionWarnings.AddRange(deepCopyFrom.SolutionWarnings)

        HasRotationBoundaryConditionsOnCcxShells = deepCopyFrom.HasRotationBoundaryConditionsOnCcxShells
        HasCCXElasticContact = deepCopyFrom.HasCCXElasticContact
        ShellNormalPreset = deepCopyFrom.ShellNormalPreset
    End Sub

    ''' <summary>
    ''' Replaces all three result collections with new empty ones of the current precision, dropping
    ''' any results held before.
    ''' </summary>
    Protected Sub InstantiateSolutionVariables()
        Modes = New ModeCollection(ThisSolutionDoublePrecision)
        FieldVariables = New SolutionVariableCollection(ThisSolutionDoublePrecision)
        TimeSteps = New TimeStepCollection(ThisSolutionDoublePrecision)
    End Sub

    Public ReadOnly Property IsSolution As Boolean
        Get
            Return _IsSolution
        End Get
    End Property

    ''' <summary>
    ''' Nothing maps to True, so a preprocessing model (which cannot be given a precision) always
    ''' reports double precision.
    ''' </summary>
    Public ReadOnly Property ThisSolutionDoublePrecision As Boolean
        Get
            Return _SolutionIsDoublePrecision.GetValueOrDefault(True)
        End Get
    End Property


#End Region

#Region "accessors and modifiers"
    ''' <summary>
    ''' Only a real change raises the Manager flag and notifies Mesh that all 2D elements changed
    ''' geometry; assigning the same solver just stores it again.
    ''' </summary>
    Public Property Solver As SolverType
        Get
            Return _Solver
        End Get
        Set(value As SolverType)
            If _Solver <> value Then
                ViewChanges.Manager = True
                Mesh.GeometryChangedAll2DElements()
            End If
            _Solver = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Solver: a change of analysis type also affects 2D elements, so Mesh is told
    ''' their geometry changed.
    ''' </summary>
    Public Property AnalysisType As AnalysisTypeType
        Get
            Return _AnalysisType
        End Get
        Set(value As AnalysisTypeType)
            If _AnalysisType <> value Then
                ViewChanges.Manager = True
                Mesh.GeometryChangedAll2DElements()
            End If
            _AnalysisType = value
        End Set
    End Property

    Public Property ModalResponse() As Boolean
        Get
            Return _ModalResponse
        End Get
        Set(ByVal value As Boolean)
            ' A change here only needs the manager tree refreshed; graphics are not flagged.
            If _ModalResponse <> value Then ViewChanges.Manager = True
            _ModalResponse = value
        End Set
    End Property

    Public ReadOnly Property NumNodes() As Integer
        Get
            Return Mesh.NumberOfNodes
        End Get
    End Property

    Public Sub DeleteNode(ByVal NodeNumber As Integer)
        ' The selection, load and initial condition collections are passed with the node so Mesh
        ' can act on them along with the deletion.
        Mesh.DeleteNode(NodeNumber, NamedSelections, SelectionProperties, InitialConditions)
    End Sub

    ''' <summary>
    ''' Materializes the mesh's sequence into a new list that the caller owns.
    ''' </summary>
    Public Function ElementsConnectedToNode(nodeID As Integer) As List(Of Integer)
        Dim results As New List(Of Integer)()
        For Each elemId In Mesh.ElementsConnectedToNode(nodeID)
            results.Add(elemId)
        Next
        Return results
    End Function

    ''' <summary>
    ''' A clipped node is never visible. A node with no elements is visible, because visible starts
    ''' True when the count is zero. Otherwise at least one connected element must be unclipped and
    ''' in a visible component: a node whose two elements are one clipped and one in a hidden
    ''' component returns False.
    ''' </summary>
    Public Function NodeVisible(ByVal NodeID As Integer) As Boolean
        If Not Me.NodeClipped(NodeID) Then
            Dim visible = Mesh.ElementsConnectedToNode(NodeID).Count = 0
            For Each ElemID As Integer In Mesh.ElementsConnectedToNode(NodeID)
                If Not Mesh.Element(ElemID).Clipped And Components.Visible(Mesh.Element(ElemID).ComponentId) Then
                    visible = True
                    Exit For
                End If
            Next
            If visible Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Default property, so model(nodeId) reads or sets the clip state of that node.
    ''' </summary>
    Default Public Property NodeClipped(ByVal NodeID As Integer) As Boolean
        Get
            Return Mesh.Clipped(NodeID)
        End Get
        Set(ByVal value As Boolean)
            Mesh.Clipped(NodeID) = value
        End Set
    End Property

    Public Property NodeSelected(ByVal NodeID As Integer) As Boolean
        Get
            Return NamedSelections.Current.HasNodeID(NodeID)
        End Get
        Set(ByVal value As Boolean)
            ' Out-of-range ids are silently ignored, which shows node ids run from 1 to NumNodes;
            ' the getter has no such check.
            If NodeID <= NumNodes And NodeID >= 1 Then
                NamedSelections.Current.HasNodeID(NodeID) = value
            End If
        End Set
    End Property

    Public ReadOnly Property NumElements() As Integer
        Get
            Return Mesh.NumberOfElements
        End Get
    End Property

    ''' <summary>
    ''' The new element is the last one, so its id is NumElements after the add: a mesh with 10
    ''' elements returns 11. Its units are reset to the default unit system before returning.
    ''' </summary>
    Public Function AddElement(ByVal Shape As ShapeType, ByVal ParamArray Links0() As Integer) As Integer
        Mesh.AddElement(Shape, Links0)
        Mesh.Element(NumElements).ChangeUnits(CommonCode.DefaultUnitSystem, False, False)
        Return NumElements
    End Function

    ''' <summary>
    ''' Adds an empty element and overwrites it with a deep copy of the source bound to this model's
    ''' DisplayInvalidator; the copy also joins the current selection when the source is in it.
    ''' </summary>
    Public Function AddDuplicateElement(ByVal ElementNumber As Integer) As Integer
        Mesh.AddElement()
        Mesh.OverwriteElement(NumElements, Mesh.Element(ElementNumber).DeepCopy(DisplayInvalidator))
        NamedSelections.IfHasAllElementsThenAddElement(NumElements, ElementNumber)
        If NamedSelections.CurrentSelectionHasElement(ElementNumber) Then
            NamedSelections.CurrentSelectionHasElement(NumElements) = True
        End If
        Return NumElements
    End Function

    Public Sub DeleteElements(elementsToDelete As IEnumerable(Of Integer), Optional deleteNodes As Boolean = False)
        ' With deleteNodes True the elements' nodes are deleted too, as DeleteComponent does.
        Mesh.DeleteElements(elementsToDelete, NamedSelections, SelectionProperties, InitialConditions, deleteNodes)
    End Sub

    Public Sub DeleteElement(ByVal elemId As Integer)
        Mesh.DeleteElement(elemId, NamedSelections, SelectionProperties, InitialConditions)
    End Sub

    Public Property ElementNode(ByVal elemID As Integer, ByVal localNode As Integer) As Integer
        Get
            Return Mesh(elemID, localNode)
        End Get

        Set(ByVal value As Integer)
            Mesh(elemID, localNode) = value
        End Set
    End Property

    Public WriteOnly Property ElementShape(ByVal elemID As Integer) As ShapeType
        Set(ByVal value As ShapeType)
            Mesh.ElementShape(elemID) = value
        End Set
    End Property

#Region "Material property functions"
    ''' <summary>
    ''' The node loop must run before Mesh.Clear, since its bound NumNodes is read from the mesh.
    ''' Named selections are emptied but kept, then display caches are invalidated and the manager
    ''' flagged.
    ''' </summary>
    Public Sub ClearMesh()
        For Each ns In NamedSelections.Items
            ns.Clear()
        Next
        NamedSelections.ClearCurrent()
        For J = 1 To NumNodes
            InitialConditions.SelectionProperties.RemoveNode(J)
            SelectionProperties.RemoveNode(J)
        Next
        Mesh.Clear()
        DisplayInvalidator.InvalidateBadElemIds()
        DisplayInvalidator.InvalidatePoses()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Components drop the material before it leaves the collection, so no component is left
    ''' pointing at a deleted material.
    ''' </summary>
    Public Sub DeleteMaterial(material As MaterialProperties)
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        Components.RemoveMaterial(material)
        Materials.Delete(material)
    End Sub

    Public Sub DeleteNamedSelection(namedSelection As INamedSelection)
        'Set all selection properties with target nodeset to empty
        NamedSelections.Delete(namedSelection)
        ' The selection is removed first, then loads and initial conditions are told which
        ' selection went away.
        SelectionProperties.NamedSelectionWasDeleted(namedSelection)
        InitialConditions.NamedSelectionWasDeleted(namedSelection)
    End Sub

#End Region

    ''' <summary>
    ''' Menu handler: the undo snapshot is taken before the selection is created, so undo returns to
    ''' the state without it. The new selection gets an empty name.
    ''' </summary>
    Public Sub CreateFromCurrent_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Dim newSelection = NamedSelections.CreateFromCurrent("")
        NewSelectionLastStep(newSelection)
    End Sub

    ''' <summary>
    ''' Refreshes the views first, then selects the new selection's tree node in the main window's
    ''' manager, but only while a model is active.
    ''' </summary>
    Public Sub NewSelectionLastStep(newSelection As INamedSelection)
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
        If CommonCode.Project.AModelActive Then
            frmMain.ManagerSingleSelect(CType(newSelection.LastTreeNode, ManagerCustomTreeNode))
        End If
    End Sub

    ''' <summary>
    ''' Collects the ids of every element in the component (the list holds element ids despite its
    ''' name) and deletes them with their nodes. Then elements of the highest component id,
    ''' Components.Count - 1, are given the deleted id before Components.Delete runs. Example: with
    ''' components 0 to 3, deleting 1 removes its elements, moves elements of 3 to 1, then deletes
    ''' component 1.
    ''' </summary>
    Public Sub DeleteComponent(ByVal componentId As Integer)
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        Dim nodeList As New List(Of Integer)
        For E As Integer = 1 To NumElements
            If Mesh.Element(E).ComponentId = componentId Then
                nodeList.Add(E)
            End If
        Next
        DeleteElements(nodeList, True)
        ' NumElements is read after the deletion, so only remaining elements are scanned.
        For Each elemId In Enumerable.Range(1, NumElements)
            If Mesh.Element(elemId).ComponentId = Components.Count - 1 Then
                Mesh.Element(elemId).ComponentId = componentId
            End If
        Next
        Components.Delete(componentId)
    End Sub

    ''' <summary>
    ''' The dictionary only gathers distinct component ids of elements touching nodes in the current
    ''' selection; its values are unused. Each such component is hidden and the views refreshed.
    ''' </summary>
    Public Sub HideSelectedElementsComponent_Click(sender As Object, e As EventArgs)
        'get list of components that contain selection
        Dim comp As New Dictionary(Of Integer, Integer)
        For Each N As Integer In NamedSelections.NodesInCurrentSelection(Me, True)
            For Each elemId In ElementsConnectedToNode(N)
                comp.Item(Mesh.Element(elemId).ComponentId) = 0
            Next
        Next
        'hide them
        For Each i In comp.Keys
            Components.Item(i).Visible = False
        Next
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)

    End Sub

    ''' <summary>
    ''' A component change alters both the manager tree and the element graphics, so both flags are
    ''' raised.
    ''' </summary>
    Public Sub SetElementComponent(elemId As Integer, componentId As Integer)
        ViewChanges.Manager = True
        ViewChanges.HeavyGraphics = True
        Mesh.Element(elemId).ComponentId = componentId
    End Sub

    ''' <summary>
    ''' TimePeriod divided by the requested step, rounded by CInt to the nearest integer with ties
    ''' to even: 1.0 / 0.3 gives 3 and 1.0 / 0.4 = 2.5 gives 2. A step that NonZero rejects returns
    ''' 0 instead of dividing.
    ''' </summary>
    Public ReadOnly Property NumberOfTimeStepsRequested() As Integer
        Get
            Dim timeStepSizeRequested As Double = TimeStepSettings.RequestedTimeStepSize.NativeValue
            If CommonUtilities.NonZero(timeStepSizeRequested) Then
                Return CInt(TimeStepSettings.TimePeriod / timeStepSizeRequested)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike NumberOfTimeStepsRequested this applies no zero check.
    ''' </summary>
    Public ReadOnly Property TimeStepSize() As Double
        Get
            Return TimeStepSettings.RequestedTimeStepSize.NativeValue
        End Get
    End Property

    ''' <summary>
    ''' This and the other five field variable setters raise HeavyGraphics only when the value
    ''' actually changes.
    ''' </summary>
    Public Property DeformXFieldVariable() As FieldVariableType
        Get
            Return _DeformXFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformXFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformXFieldVal = value
        End Set
    End Property

    Public Property DeformYFieldVariable() As FieldVariableType
        Get
            Return _DeformYFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformYFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformYFieldVal = value
        End Set
    End Property

    Public Property DeformZFieldVariable() As FieldVariableType
        Get
            Return _DeformZFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformZFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformZFieldVal = value
        End Set
    End Property

    ''' <summary>
    ''' Both factor setters raise HeavyGraphics on every assignment, even when the value is
    ''' unchanged.
    ''' </summary>
    Public Property DeformFactor() As Double
        Get
            Return _DeformFactor
        End Get
        Set(ByVal value As Double)
            ViewChanges.HeavyGraphics = True
            _DeformFactor = value
        End Set
    End Property

    Public Property DeformXImaginaryFieldVariable() As FieldVariableType
        Get
            Return _DeformXImaginaryFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformXImaginaryFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformXImaginaryFieldVal = value
        End Set
    End Property

    Public Property DeformYImaginaryFieldVariable() As FieldVariableType
        Get
            Return _DeformYImaginaryFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformYImaginaryFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformYImaginaryFieldVal = value
        End Set
    End Property

    Public Property DeformZImaginaryFieldVariable() As FieldVariableType
        Get
            Return _DeformZImaginaryFieldVal
        End Get
        Set(ByVal value As FieldVariableType)
            If _DeformZImaginaryFieldVal <> value Then
                ViewChanges.HeavyGraphics = True
            End If
            _DeformZImaginaryFieldVal = value
        End Set
    End Property

    Public Property DeformFactorImaginary() As Double
        Get
            Return _DeformFactorImaginary
        End Get
        Set(ByVal value As Double)
            ViewChanges.HeavyGraphics = True
            _DeformFactorImaginary = value
        End Set
    End Property

    ''' <summary>
    ''' True when either factor is nonzero. Setting False zeroes both factors and flags heavy
    ''' graphics; setting True throws, since no factor can be chosen from a Boolean.
    ''' </summary>
    Public Property IsDeformed() As Boolean
        Get
            Return (_DeformFactor <> 0.0) Or (_DeformFactorImaginary <> 0.0)
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                ViewChanges.HeavyGraphics = True
                _DeformFactor = 0.0
                _DeformFactorImaginary = 0.0
            Else
                Throw New Exception("E102345")
            End If
        End Set
    End Property

    Public Property DeformAmplitude() As Double
        Get
            Return _DeformAmplitude
        End Get
        Set(ByVal value As Double)
            _DeformAmplitude = value
        End Set
    End Property

    Public Property DeformEnabled() As Boolean
        Get
            Return _DeformEnabled
        End Get
        Set(ByVal value As Boolean)
            _DeformEnabled = value
        End Set
    End Property

    'Solution data accessors
    'Set nodal field value. Nodal field variables are always stored as doubles
    Public WriteOnly Property NodeFieldVariable(fieldVariable As FieldVariableType, ByVal NodeID As Integer) As Double
        Set(ByVal value As Double)
            ' Writes into FieldVariables, which takes the field and the node id.
            FieldVariables.NodeValue(fieldVariable, NodeID) = value
        End Set
    End Property

    'End solution data accessors
#End Region

#Region "Merging"
    ''' <summary>
    ''' The offsets are the node and element counts before Mesh.MergeFrom grows the mesh, so they
    ''' must be read first. Materials fill matTable before Components uses it, and Components
    ''' returns the component id map that Mesh needs, so this order is required.
    ''' </summary>
    Public Sub MergeFrom(incomingModel As ModelDataBase,
                                geometryIdMap As Dictionary(Of Integer, Integer))
        Dim nodeOffset = NumNodes
        Dim elementOffset = NumElements
        With incomingModel
            Dim matTable As New ObjectDictionary(Of MaterialProperties, MaterialProperties)
            Materials.MergeFrom(.Materials, matTable)
            Dim compIdMap = Components.MergeFrom(.Components, geometryIdMap, incomingModel.Mesh, matTable)
            Mesh.MergeFrom(incomingModel.Mesh, compIdMap)

            NamedSelections.MergeFrom(.NamedSelections, nodeOffset, elementOffset, geometryIdMap)
            SelectionProperties.MergeFrom(.SelectionProperties, nodeOffset)
            InitialConditions.MergeFrom(.InitialConditions, nodeOffset)
            'Note: update the deep copy code above whenever you add to these models.
        End With
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' DisplayCache is released only on the first call and only when called with disposing
        ' True; the flag is set in both cases.
        If Not disposedValue Then
            If disposing Then
                If DisplayCache IsNot Nothing Then
                    DisplayCache.Dispose()
                End If
            End If
        End If
        disposedValue = True
    End Sub

    ''' <summary>
    ''' Public entry point; derived classes extend cleanup by overriding the protected
    ''' Dispose(Boolean).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region
End Class
