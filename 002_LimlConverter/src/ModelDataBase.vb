''' <summary>
''' Holds the shared state of an analysis model: the mesh, the collections of materials, components,
''' selections, loads and results, the output options, and the deformation settings used to draw
''' results. Setters that affect display raise flags in ViewChanges, Manager or HeavyGraphics, so a
''' view can tell what it must refresh. Coordinate reads go through XGlobal, YGlobal and ZGlobal.
''' These return either the raw mesh coordinate or that coordinate plus a scaled displacement taken
''' from the group picked by ActiveFieldValueGroup. ChangeUnits passes a unit change on to each
''' collection that carries units and to the mesh, and the nested SolveStatsClass reads and writes
''' the solve timing element of a LIML file.
''' </summary>
Friend MustInherit Class ModelDataBase
    Implements IDisposable
    Public Const DefaultConvergenceTolerance As Double = 0.00000000001
    ''' <summary>
    ''' Flags read by views to decide what to redraw; setters below raise them on relevant changes,
    ''' and the constructor raises all three so the first view draws everything.
    ''' </summary>
    Public ViewChanges As ViewInvalidation
    Protected SolveStats As SolveStatsClass
    Public Property AnalysisType() As AnalysisTypeType
        Set(ByVal Value As AnalysisTypeType)
            ' Only a real change flags the manager, so assigning the same analysis type again
            ' causes no refresh.
            If _AnalysisType <> Value Then ViewChanges.Manager = True
            _AnalysisType = Value

        End Set
        Get
            Return (_AnalysisType)


        End Get
    End Property
    Private _AnalysisType As AnalysisTypeType
    Public NumberOfModes As Integer
    Public Out_NumberOfTimeSteps As Integer
    Public GPF_RELAX As Double
    Public GPF_TOL As Double
    Public DisplacementConvergenceCriterion, ForceConvergenceCriterion, WorkConvergenceCriterion As Boolean
    Public EigenShiftPoint As Double
    Public Out_reaction As Boolean
    Public Out_solutionfile As String
    Public Out_stiffnessfile As String
    Public Out_massfile As String
    Public Out_loadvectorfile As String
    Public Out_DOFreorderfile As String
    Public Out_SquareMatrixStiffness As Boolean
    Public Out_SquareMatrixMass As Boolean
    Public ReadOnly Property NNGESGlobal() As Integer
        Get
            Return (Mesh.NumberOfNodes)
        End Get
    End Property


    ''' <summary>
    ''' Holds coordinates, connectivity, shapes and clipping; the node and element members below
    ''' delegate to it.
    ''' </summary>
    Public Mesh As MeshClass
    Public Materials As MaterialCollection
    Public Components As ComponentCollection
    Public NamedSelections As NamedSelectionCollection
    Protected NodeTemperatures As NodeTemperatureCollection
    Public CoupledDOFs As CoupledDofCollection
    Public SelectionProperties As SelectionPropertyCollection
    Public InitialConditions As InitialConditionsCollection


    Public ReadOnly Property StressStiffening() As Boolean
        Get
            ' True as soon as any selection property of type spStressStiffening exists; no
            ' separate flag is stored.
            Return (Not SelectionProperties.FindByType(GetType(spStressStiffening)) Is Nothing)
        End Get
    End Property
    Public LoadCases As LoadCaseCollection
    Public Modes As ModeCollection
    Public FieldValues As FieldValueCollection
    Public TimeSteps As TimeStepCollection
#Region " Thermal"


#End Region

#Region " Tables"
    Protected Tables As TableCollection
#End Region

#Region " Active field value fields"
    ''' <summary>
    ''' Field value ids used to displace X, Y and Z; 0, the constructor default, leaves that axis
    ''' undeformed (see DeformedCoordinate). Only a real change flags HeavyGraphics.
    ''' </summary>
    Public Property DeformXFieldVal() As FieldValueType
        Set(ByVal Value As FieldValueType)
            If _DeformXFieldVal <> Value Then ViewChanges.HeavyGraphics = True
            _DeformXFieldVal = Value
        End Set
        Get
            Return (_DeformXFieldVal)
        End Get
    End Property
    Private _DeformXFieldVal As FieldValueType
    Public Property DeformYFieldVal() As FieldValueType
        Set(ByVal Value As FieldValueType)
            If _DeformYFieldVal <> Value Then ViewChanges.HeavyGraphics = True
            _DeformYFieldVal = Value
        End Set
        Get
            Return (_DeformYFieldVal)
        End Get
    End Property
    Private _DeformYFieldVal As FieldValueType
    Public Property DeformZFieldVal() As FieldValueType
        Set(ByVal Value As FieldValueType)
            If _DeformZFieldVal <> Value Then ViewChanges.HeavyGraphics = True
            _DeformZFieldVal = Value
        End Set
        Get
            Return (_DeformZFieldVal)
        End Get
    End Property
    Private _DeformZFieldVal As FieldValueType
    Public Property DeformFactor() As Double
        Set(ByVal Value As Double)
            ' Unlike the field value setters, this flags HeavyGraphics even when the factor is
            ' unchanged.
            ViewChanges.HeavyGraphics = True
            _DeformFactor = Value
        End Set
        Get
            Return (_DeformFactor)
        End Get
    End Property
    Private _DeformFactor As Double
    Public Property DeformEnabled() As Boolean
        Set(ByVal Value As Boolean)
            ' Only stored, with no redraw flag; XGlobal, YGlobal and ZGlobal read it on every
            ' call.
            _DeformEnabled = Value
        End Set
        Get
            Return (_DeformEnabled)
        End Get
    End Property
    Private _DeformEnabled As Boolean

    ''' <summary>
    ''' Moves one coordinate by a scaled result value from the active group. A node without a value
    ''' (NoValue) counts as zero displacement and stays at its mesh position. Example: ordinate 10,
    ''' displacement 0.5 and factor 2 give 10 + 0.5 * 2 = 11.
    ''' </summary>
    Private Function Deform(ByVal nodeId As Integer, ByVal fieldValue As FieldValueType, ByVal ordinate As Double, ByVal factor As Double) As Double
        Dim disp As Double
        disp = ActiveFieldValueGroup.ActiveNodeValue(fieldValue, nodeId)
        If disp = NoValue Then disp = 0
        Return (ordinate + disp * factor)
    End Function
#End Region

    ''' <summary>
    ''' Protected so that derived classes can set or clear the cached choice.
    ''' </summary>
    Protected _ActiveFieldValueGroup As IFieldValueGroup
    ''' <summary>
    ''' Chosen on first read in the priority TimeSteps, Modes, LoadCases, then FieldValues, and
    ''' cached. Items added later to a higher-priority collection do not change the choice unless
    ''' the field is cleared. Example: no time steps and three modes selects Modes.
    ''' </summary>
    Public ReadOnly Property ActiveFieldValueGroup() As IFieldValueGroup
        Get
            If _ActiveFieldValueGroup Is Nothing Then
                If TimeSteps.Count > 0 Then
                    _ActiveFieldValueGroup = TimeSteps
                ElseIf Modes.Count > 0 Then
                    _ActiveFieldValueGroup = Modes
                ElseIf LoadCases.Count > 0 Then
                    _ActiveFieldValueGroup = LoadCases
                Else
                    _ActiveFieldValueGroup = FieldValues
                End If
            End If
            Return _ActiveFieldValueGroup
        End Get
    End Property

    'this is stored here (or in BaseComponent) only so that LimlImport and edit can
    'share the same code without LimlImport having to create a duplicate dummy
    'model.
    Private _IsSolution As Boolean
    Public ReadOnly Property IsSolution() As Boolean
        Get
            Return _IsSolution
        End Get
    End Property
    Private DefaultUnits As UnitSystem
    ''' <summary>
    ''' forPostPro marks the model as a solution and, only in that case, adds a table to Tables. The
    ''' AnalysisType and deform setters touch only ViewChanges, so they can run before the
    ''' collections exist. The view flags are raised explicitly afterwards.
    ''' </summary>
    Public Sub New(ByVal forPostPro As Boolean)
        _IsSolution = forPostPro
        AnalysisType = AnalysisTypeType.Static3D
        ViewChanges.HeavyGraphics = True
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        DeformFactor = 0
        DeformXFieldVal = 0
        DeformYFieldVal = 0
        DeformZFieldVal = 0
        DeformEnabled = False
        Materials = New MaterialCollection
        Components = New ComponentCollection(True)
        SolveStats = Nothing
        Tables = New TableCollection
        NamedSelections = New NamedSelectionCollection
        Out_reaction = True
        Out_solutionfile = ""
        Out_stiffnessfile = ""
        Out_massfile = ""
        Out_loadvectorfile = ""
        Out_DOFreorderfile = ""
        Out_SquareMatrixStiffness = False
        Out_SquareMatrixMass = False

        Out_NumberOfTimeSteps = 0
        NodeTemperatures = New NodeTemperatureCollection
        SelectionProperties = New SelectionPropertyCollection
        InitialConditions = New InitialConditionsCollection
        NumberOfModes = 0
        Mesh = New MeshClass
        CoupledDOFs = New CoupledDofCollection
        GPF_RELAX = 0
        GPF_TOL = 0
        EigenShiftPoint = 0
        _ActiveFieldValueGroup = Nothing
        If forPostPro Then Tables.Add()

        LoadCases = New LoadCaseCollection
        Modes = New ModeCollection
        FieldValues = New FieldValueCollection
        TimeSteps = New TimeStepCollection
        DefaultUnits = New UnitSystem

    End Sub


    Public Function AddNode(Optional X As Double = 0, Optional Y As Double = 0, Optional Z As Double = 0) As Integer
        Return Mesh.AddNode(X, Y, Z)
    End Function
    Public Function ElementsConnectedToNode(ByVal nodeID As Integer) As System.Collections.ArrayList
        Dim anID As Integer
        Dim returnThing As New ArrayList
        ' Copies the mesh's connected ids into a new ArrayList, so callers can change the result
        ' without touching the mesh.
        For Each anID In Mesh.ElementsConnectedToNode(nodeID)
            returnThing.Add(anID)
        Next
        Return (returnThing)
    End Function
    ''' <summary>
    ''' Default property. The getter gives the deformed position when DeformEnabled is set or the
    ''' caller passes deformed True. The setter always writes the undeformed mesh coordinate,
    ''' whatever deformed says.
    ''' </summary>
    Default Public Property XGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get

            If DeformEnabled Or deformed Then
                Return DeformedCoordinate(NodeID, 1)
            Else
                Return (Mesh.X(NodeID))
            End If

        End Get
        Set(ByVal value As Double)
            Mesh.X(NodeID) = value
        End Set
    End Property
    Property YGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get
            If DeformEnabled Or deformed Then
                Return DeformedCoordinate(NodeID, 2)
            Else
                Return (Mesh.Y(NodeID))
            End If

        End Get
        Set(ByVal value As Double)
            Mesh.Y(NodeID) = value
        End Set
    End Property
    Property ZGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get

            If DeformEnabled Or deformed Then
                Return DeformedCoordinate(NodeID, 3)
            Else
                Return (Mesh.Z(NodeID))
            End If

        End Get
        Set(ByVal value As Double)
            Mesh.Z(NodeID) = value
        End Set
    End Property
    ''' <summary>
    ''' Starts from the raw mesh coordinate for axis 1, 2 or 3 and adds a displacement only when
    ''' that axis has a field value id above 0; any other axis number returns 0. Example: X = 5, a
    ''' displacement of 0.2 and a DeformFactor of 10 give 7.
    ''' </summary>
    Private Function DeformedCoordinate(ByVal nodeId As Integer, ByVal axis As Integer) As Double
        Dim c As Double

        Select Case axis
            Case 1
                c = Me.Mesh.X(nodeId)
            Case 2
                c = Me.Mesh.Y(nodeId)
            Case 3
                c = Me.Mesh.Z(nodeId)
        End Select
        Select Case axis
            Case 1
                If _DeformXFieldVal > 0 Then c = Deform(nodeId, _DeformXFieldVal, c, DeformFactor)
            Case 2
                If _DeformYFieldVal > 0 Then c = Deform(nodeId, _DeformYFieldVal, c, DeformFactor)
            Case 3
                If _DeformZFieldVal > 0 Then c = Deform(nodeId, _DeformZFieldVal, c, DeformFactor)
        End Select

        Return (c)
    End Function
    ''' <summary>
    ''' A clipped node is hidden. A node with no connected elements is shown on its own. Otherwise
    ''' it is shown as soon as one connected element is both unclipped and in a visible component.
    ''' </summary>
    Public Function NodeVisible(ByVal NodeID As Integer) As Boolean
        If NodeClipped(NodeID) Then Return False

        Dim eid As Integer
        Dim ElementsAreVisible As Boolean

        If Mesh.ElementsConnectedToNode(NodeID).Count = 0 Then
            ElementsAreVisible = True

        Else

            For Each eid In Mesh.ElementsConnectedToNode(NodeID)

                If Not Mesh.Element(eid).Clipped And Components.Visible(Mesh.Element(eid).ComponentId) Then
                    ElementsAreVisible = True
                    Exit For
                End If

            Next

        End If

        If ElementsAreVisible Then
            Return True
        Else
            Return False
        End If
    End Function
    Public ReadOnly Property NodeClipped(ByVal NodeID As Integer) As Boolean
        Get
            Return (Mesh.Clipped(NodeID))
        End Get
    End Property

#Region " Element-Related"


    Public ReadOnly Property NEGESGlobal() As Integer
        Get
            Return (Mesh.NumberOfElements)
        End Get
    End Property

    ''' <summary>
    ''' Element ids run from 1 to NEGESGlobal, and each step builds a fresh ElementWrapper through
    ''' element.
    ''' </summary>
    Public Iterator Function Elements() As IEnumerable(Of ElementWrapper)
        For elemId As Integer = 1 To NEGESGlobal
            Yield element(elemId)
        Next
    End Function

    Public ReadOnly Property element(ByVal ElemID As Integer) As ElementWrapper
        Get
            ' A new wrapper is built on every read, so callers never share one.
            Return New ElementWrapper(Me, Me.Mesh.Element(ElemID), ElemID)
        End Get
    End Property

    Public WriteOnly Property ElementNode(ByVal elemID As Integer, ByVal localNode As Integer) As Integer
        Set(ByVal value As Integer)
            ' Sets the mesh node id stored at one local node position of an element.
            Mesh(elemID, localNode) = value

            Return
        End Set
    End Property
    Public Property ElementShape(ByVal elemID As Integer) As ShapeType
        Get
            Return (Mesh.ElementShape(elemID))
        End Get
        Set(value As ShapeType)
            Mesh.ElementShape(elemID) = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The value is held by TimeSteps; no copy is kept here.
    ''' </summary>
    Public Property NumberOfTimeSteps As Integer
        Get
            Return TimeSteps.NumberOfTimeSteps
        End Get
        Set(ByVal Value As Integer)
            TimeSteps.NumberOfTimeSteps = Value
        End Set
    End Property
    Public ReadOnly Property TimeStepSize() As Double
        Get
            ' The native value of TimeStepSizeWithUnit.
            Return TimeSteps.TimeStepSizeWithUnit.NativeValue
        End Get
    End Property
    Public ReadOnly Property TimeStepSizeWithUnit() As ValueWithUnit
        Get
            Return TimeSteps.TimeStepSizeWithUnit
        End Get
    End Property
    Public ReadOnly Property DefaultUnitSystem() As UnitSystem
        Get
            Return DefaultUnits
        End Get
    End Property
    ''' <summary>
    ''' Passes the new unit system to each collection that has units and to the mesh. convertValues
    ''' is forwarded as given, and only Materials, CoupledDOFs and Mesh receive importingV78File.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal importingV78File As Boolean)
        Materials.ChangeUnits(newSystem, convertValues, importingV78File)
        SelectionProperties.ChangeUnits(newSystem, convertValues)
        NodeTemperatures.ChangeUnits(newSystem, convertValues)
        CoupledDOFs.ChangeUnits(newSystem, convertValues, importingV78File)
        InitialConditions.ChangeUnits(newSystem, convertValues)
        LoadCases.ChangeUnits(newSystem, convertValues)
        TimeSteps.ChangeUnits(newSystem, convertValues)
        ' The mesh is also told the system its coordinates are in now: the First quantity of the
        ' predefined SI system for importingV78File, otherwise that of DefaultUnitSystem.
        If importingV78File Then
            Mesh.ChangeUnits(newSystem, convertValues, _
                             UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), importingV78File)
        Else
            Mesh.ChangeUnits(newSystem, convertValues, DefaultUnitSystem(QuantityType.First), importingV78File)
        End If
        FieldValues.ChangeUnits(newSystem, convertValues)
        Modes.ChangeUnits(newSystem, convertValues)

    End Sub

    Protected Class SolveStatsClass
        Public StartTime As DateTime
        Public EndTime As DateTime
        ''' <summary>
        ''' Expects the navigator on the parent of a stats element. If there is none, it returns
        ''' Nothing and the navigator is not moved. Otherwise it moves back to the parent before
        ''' returning, so the caller can go on reading.
        ''' </summary>
        Public Shared Function ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) As SolveStatsClass
            If xpiter.Current.MoveToChild("stats", "") Then
                Dim ret = New SolveStatsClass
                ' A missing or differently formatted attribute does not fail the read; the time
                ' keeps the DateTime default instead.
                If Not Date.TryParseExact(xpiter.Current.GetAttribute("start", ""), "yyyy-MM-ddTHH:mm:ss.FF", _
                                          Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, ret.StartTime) _
                    Then ret.StartTime = Nothing
                If Not Date.TryParseExact(xpiter.Current.GetAttribute("end", ""), "yyyy-MM-ddTHH:mm:ss.FF", _
                                          Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, ret.EndTime) _
                    Then ret.EndTime = Nothing
                xpiter.Current.MoveToParent()
                Return ret
            End If
            Return Nothing
        End Function
        Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
            '<stats start="2000-01-30T12:59:00.00" end="2000-01-30T12:59:55.50" duration="55.5" />
            Writer.WriteStartElement("stats")
            Writer.WriteAttributeString("start", Me.StartTime.ToString("yyyy-MM-ddTHH:mm:ss.FF", Globalization.CultureInfo.InvariantCulture))
            Writer.WriteAttributeString("end", Me.EndTime.ToString("yyyy-MM-ddTHH:mm:ss.FF", Globalization.CultureInfo.InvariantCulture))
            ' Duration is EndTime minus StartTime in seconds, with at most two decimals. 55.5 s
            ' writes 55.5, and a zero duration writes an empty string because the format has only
            ' optional digits.
            Writer.WriteAttributeString("duration", Me.EndTime.Subtract(Me.StartTime).TotalSeconds.ToString("########.##"))
            Writer.WriteEndElement()
        End Sub
    End Class


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already run, so finalization is suppressed for this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
