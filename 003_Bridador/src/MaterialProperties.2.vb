' Holds the composite-ply, laminate-layer, temperature-table and manager-tree parts of a material.
' Plies and layers live in arrays whose slot 0 is never a real entry, so each count equals the
' array's upper bound and numbering starts at 1. Writing past the end of either array grows it.
' Thermal and electrical lookups pick a stored scalar, a per-direction stored value or a
' temperature table according to ThermalType or EMType. ViewChanges flags mark the manager tree
' and graphics as stale: Clear raises both, building a tree node lowers Manager, and
' RenderGraphics lowers Graphics. The PlyOrNot members let callers treat a non-composite as a
' single ply numbered 1.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Xml.Serialization

<Serializable>
Partial Class MaterialProperties


    ''' <summary>
    ''' Resets the material in place. Both view flags are raised first so the tree and graphics are
    ''' redrawn after the reset. The ReDims leave only slot 0, so NumberOfPlies and NumberOfLayers
    ''' read 0 afterwards; resizing the arrays directly also bypasses the composite check in the
    ''' NumberOfPlies setter. Properties keeps its length and only its values are zeroed. Each type
    ''' selector is set to its "no type" value, so no type-specific Calc branch matches until a type
    ''' is chosen again.
    ''' </summary>
    Public Sub Clear()
        'Set up empty material,
        'otherwise clear everything except maybe the name.
        ViewChanges.Graphics = True
        ViewChanges.Manager = True
        ' Each temperature table is replaced by a fresh object built only from its property's
        ' quantity, which discards any earlier temperature/value pairs.
        TemperatureDependentThermalConductivity = New TemperatureDependentProperty(PropQuantity(MaterialProp.FirstThermal))
        TemperatureDependentSpecificHeat = New TemperatureDependentProperty(PropQuantity(MaterialProp.SpecificHeat))
        TemperatureDependentConductivity = New TemperatureDependentProperty(PropQuantity(MaterialProp.Conductivity))
        ReDim LayerData(0)
        ' Unit objects are recreated from their quantity type, so any unit the user picked for
        ' laminate or composite input is dropped.
        LaminateLengthUnit = New UnitClass(QuantityType.First)
        LaminateAngleUnit = New UnitClass(QuantityType.Angle)
        LaminatePressureUnit = New UnitClass(QuantityType.Pressure)
        ReDim PlyData(0)
        CompositeLengthUnit = New UnitClass(QuantityType.First)
        CompositeAngleUnit = New UnitClass(QuantityType.Angle)
        _PlasticHardeningCurve = New StressStrainCurve
        _CcxCustomText = ""
        RadiossLawName = Nothing
        RadiossUnitId = Nothing
        _RadiossCustomText = ""
        Array.Clear(Properties, 0, Properties.Length)

        GeometricType = MaterialTypeType.NoGeometricType
        MechanicalType = MaterialTypeType.NoMechanicalType
        DensityType = MaterialTypeType.NoDensityType
        PlasticType = MaterialTypeType.NoPlasticType
        ThermalType = MaterialTypeType.NoThermalType
        EMType = MaterialTypeType.NoEMType
        FailureType = MaterialTypeType.NoFailureType
        PiezoElectricType = MaterialTypeType.NoPiezoelectricType
        CcxType = MaterialTypeType.NoCcxMaterialType
        RadiossType = MaterialTypeType.NoRadiossMaterialType
    End Sub

    ''' <summary>
    ''' Clear raises this flag, and both tree-building methods lower it once they have rebuilt this
    ''' material's node.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function
    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.Graphics
    End Function
    Public Sub RenderGraphics()
        'This just clears the flag.
        'The graphics change just gets done elsewhere.
        ViewChanges.Graphics = False
    End Sub

    '------------------Composite Design
    Public Property NumberOfPlies() As Integer
        Get
            ' PlyData always keeps slot 0, so the count is the upper bound. After Clear the array
            ' has one element and the count is 0.
            Return PlyData.GetUpperBound(0)
        End Get
        Set(ByVal value As Integer)
            ' A non-composite may only be set to zero plies. Both operands of And are always
            ' evaluated. ReDim Preserve keeps existing plies when growing and drops the
            ' highest-numbered ones when shrinking.
            If value <> 0 And GeometricType <> MaterialTypeType.Composite Then Throw New Exception("Attempt to add plies to a material that is not a composite.")
            ReDim Preserve PlyData(value)
        End Set
    End Property
    Public Property PlyMaterial(ByVal plyNum As Integer) As MaterialProperties
        Get
            ' A ply number past the end gives Nothing rather than an exception. A negative number
            ' still fails on the array index.
            If plyNum <= NumberOfPlies Then
                Return PlyData(plyNum).Material
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As MaterialProperties)
            ' When value is Nothing, the null-conditional comparison yields Nothing, which If
            ' treats as False, so assigning Nothing empties the ply. At assignment time, a
            ' composite, or the material itself, is refused as a ply material.
            If value?.GeometricType = MaterialTypeType.Composite Then Throw New Exception("Attempt to assign composite material " + value.Name + " to composite ply of " + Name + ".")
            If value Is Me Then Throw New Exception("Attempt to assign material " + value.Name + " to composite ply of itself.")
            ' Writing past the end grows the array through NumberOfPlies, which throws for
            ' non-composites. For example, setting ply 3 on an empty composite makes NumberOfPlies
            ' 3 and leaves plies 1 and 2 at their default values.
            If plyNum > NumberOfPlies Then NumberOfPlies = plyNum
            PlyData(plyNum).Material = value
        End Set
    End Property

    Public Property UserPlyThickness(ByVal plyNum As Integer) As Double
        Get
            If plyNum <= NumberOfPlies Then
                Return PlyData(plyNum).UserThickness
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If plyNum > NumberOfPlies Then NumberOfPlies = plyNum
            PlyData(plyNum).UserThickness = value
            ' Every change of ply thickness resets the nullable total to Nothing, so a total taken
            ' from the old thicknesses is not reused.
            _CompositeTotalThickness = Nothing
        End Set
    End Property
    Public Property PlyThickness(ByVal plyNum As Integer) As Double
        Get
            ' Thicknesses are stored in user units and converted through CompositeLengthUnit on
            ' every access, so replacing that unit changes the native value of every stored ply
            ' thickness. A ply past the end reads 0 through UserPlyThickness.
            Return CompositeLengthUnit.ConvertToNative(UserPlyThickness(plyNum))
        End Get
        Set(ByVal value As Double)
            UserPlyThickness(plyNum) = CompositeLengthUnit.ConvertToUser(value)
        End Set
    End Property

    Public ReadOnly Property ThickNessPlyOrNot(ByVal plyNum As Integer) As Double
        Get
            ' A non-composite counts as one ply numbered 1, whose thickness is the FirstGeometric
            ' property. Any other ply number throws.
            If GeometricType = MaterialTypeType.Composite Then
                Return PlyThickness(plyNum)
            Else
                If plyNum = 1 Then
                    Return Prop(MaterialProp.FirstGeometric)
                Else
                    Throw New Exception("E038725")
                End If
            End If
        End Get
    End Property
    'Composite ply angles.
    Public Property UserPlyAngle(ByVal plyNum As Integer) As Double
        Get
            If plyNum <= NumberOfPlies Then
                Return PlyData(plyNum).UserAngle
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If plyNum > NumberOfPlies Then NumberOfPlies = plyNum
            PlyData(plyNum).UserAngle = value
        End Set
    End Property
    Public WriteOnly Property PlyAngle(ByVal plyNum As Integer) As Double
        Set(ByVal value As Double)
            ' Takes a native angle and stores it in user units through CompositeAngleUnit. The
            ' native angle is read back through PlyAnglePlyOrNot, since this property has no
            ' getter.
            UserPlyAngle(plyNum) = CompositeAngleUnit.ConvertToUser(value)
        End Set
    End Property

    Public ReadOnly Property PlyAnglePlyOrNot(ByVal plyNum As Integer) As Double
        Get
            If GeometricType = MaterialTypeType.Composite Then
                ' Converts the stored user angle to native units. Non-composites and plies past
                ' the end give 0 instead of throwing.
                If plyNum <= NumberOfPlies Then
                    Return CompositeAngleUnit.ConvertToNative(PlyData(plyNum).UserAngle)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property NumberOfPliesCompositeOrNot() As Integer
        Get
            ' Returns 1 for a non-composite, so a loop from 1 to this count lines up with
            ' ThickNessPlyOrNot and PropPlyOrNot, which accept only ply 1 for such materials.
            If GeometricType = MaterialTypeType.Composite Then
                Return NumberOfPlies
            Else
                Return 1
            End If
        End Get
    End Property
    'Ply layers.
    Public Property NumberOfLayers() As Integer
        Get
            ' Layers use the same slot-0 convention as plies. Unlike NumberOfPlies, this setter
            ' has no composite check.
            Return LayerData.GetUpperBound(0)
        End Get
        Set(ByVal value As Integer)
            ReDim Preserve LayerData(value)
        End Set
    End Property
    Public Function PropPlyOrNot(ByVal propertyId As MaterialProp, ByVal plyNum As Integer) As Double
        If GeometricType = MaterialTypeType.Composite Then
            ' There is no bounds check here, so a ply number past NumberOfPlies throws from the
            ' array index, while an empty ply gives 0. The ply's own CalcProp is called with the
            ' same False argument used for a non-composite material.
            Dim p As MaterialProperties = PlyData(plyNum).Material
            Return If(p Is Nothing, 0, p.CalcProp(propertyId, False))
        Else
            If plyNum = 1 Then
                Return CalcProp(propertyId, False)
            End If
        End If
    End Function
    Public Property UserLayerValue(ByVal ValueId As LayerPropertyId, ByVal layerNum As Integer) As Double
        'When adding layers, we need to do it in order.
        Get
            ' The getter does not grow the array, so a layer past NumberOfLayers throws.
            Select Case ValueId
                Case LayerPropertyId.Thickness
                    Return LayerData(layerNum).UserThickness
                Case LayerPropertyId.Angle
                    Return LayerData(layerNum).UserAngle
                Case LayerPropertyId.E1
                    Return LayerData(layerNum).UserE1
                Case LayerPropertyId.E2
                    Return LayerData(layerNum).UserE2
                Case LayerPropertyId.E3
                    Return LayerData(layerNum).UserE3
                Case LayerPropertyId.G12
                    Return LayerData(layerNum).UserG12
                Case LayerPropertyId.G23
                    Return LayerData(layerNum).UserG23
                Case LayerPropertyId.G31
                    Return LayerData(layerNum).UserG31
                Case LayerPropertyId.Nu12
                    Return LayerData(layerNum).UserNu12
            End Select
        End Get
        Set(ByVal value As Double)
            ' Writing any value to a higher layer number extends the count. For example, writing
            ' layer 4 when there are 2 layers also creates layer 3 with default values.
            If layerNum > NumberOfLayers Then NumberOfLayers = layerNum
            Select Case ValueId
                Case LayerPropertyId.Thickness
                    LayerData(layerNum).UserThickness = value
                Case LayerPropertyId.Angle
                    LayerData(layerNum).UserAngle = value
                Case LayerPropertyId.E1
                    LayerData(layerNum).UserE1 = value
                Case LayerPropertyId.E2
                    LayerData(layerNum).UserE2 = value
                Case LayerPropertyId.Nu12
                    LayerData(layerNum).UserNu12 = value
                Case LayerPropertyId.G12
                    LayerData(layerNum).UserG12 = value
                Case LayerPropertyId.G23
                    LayerData(layerNum).UserG23 = value
                Case LayerPropertyId.G31
                    LayerData(layerNum).UserG31 = value
                Case LayerPropertyId.E3
                    LayerData(layerNum).UserE3 = value
            End Select
            ' Only thickness changes reset the stored total thickness; angle and stiffness values
            ' leave it as it is.
            If ValueId = LayerPropertyId.Thickness Then _CompositeTotalThickness = Nothing

        End Set
    End Property

    Public Function PlasticHardeningUiEditControl() As ListEditorControl
        ' Editing of the hardening curve is delegated to the curve object: it supplies the control
        ' and later reads the edited values back from it.
        Return _PlasticHardeningCurve.UIEditControl
    End Function
    Public Sub UpdatePlasticHardeningFromUI(editingControl As ListEditorControl)
        _PlasticHardeningCurve.UpdateFromUI(editingControl)
    End Sub


    Public Property CcxCustomText As String
        Get
            Return _CcxCustomText
        End Get
        Set(value As String)
            _CcxCustomText = value
        End Set
    End Property
    Public Property RadiossCustomText As String
        Get
            Return _RadiossCustomText
        End Get
        Set(value As String)
            _RadiossCustomText = value
        End Set
    End Property

    Public Sub SetTempDependentValues(propertyID As MaterialProp, temperatures As IList(Of Double), values As IList(Of Double))
        ' The new table is built before the id is checked. It replaces the previous table whole
        ' rather than merging points. Ids other than the three temperature-dependent ones throw.
        Dim ChangedProperty As New TemperatureDependentProperty(PropQuantity(propertyID), temperatures, values)
        Select Case propertyID
            Case MaterialProp.FirstThermal
                TemperatureDependentThermalConductivity = ChangedProperty
            Case MaterialProp.SpecificHeat
                TemperatureDependentSpecificHeat = ChangedProperty
            Case MaterialProp.Conductivity
                TemperatureDependentConductivity = ChangedProperty
            Case Else
                Throw New Exception("E268974")
        End Select
    End Sub
    Public Function GetTempDependentValues(propertyID As MaterialProp) As Dictionary(Of Double, Double)
        Select Case propertyID
            Case MaterialProp.FirstThermal
                ' Returns the NativePairs dictionary of the table for the same three ids that
                ' SetTempDependentValues accepts.
                Return TemperatureDependentThermalConductivity.NativePairs
            Case MaterialProp.SpecificHeat
                Return TemperatureDependentSpecificHeat.NativePairs
            Case MaterialProp.Conductivity
                Return TemperatureDependentConductivity.NativePairs
            Case Else
                Throw New Exception("E268973")
        End Select
    End Function

    Public Function TempDepThermalConductivitiyUiEditControl() As ListEditorControl
        ' Edits are applied to whichever table object is current when the update method is called.
        ' SetTempDependentValues and Clear both replace that object.
        Return TemperatureDependentThermalConductivity.UIEditControl
    End Function
    Public Function TempDepSpecificHeatUiEditControl() As ListEditorControl
        Return TemperatureDependentSpecificHeat.UIEditControl
    End Function
    Public Sub UpdateTempDepThermalConductivityFromUI(editingControl As ListEditorControl)
        TemperatureDependentThermalConductivity.UpdateFromUI(editingControl)
    End Sub
    Public Sub UpdateTempDepSpecificHeatFromUI(editingControl As ListEditorControl)
        TemperatureDependentSpecificHeat.UpdateFromUI(editingControl)
    End Sub
    Public Function CalcThermalConductivity(Tavg As Double) As Double
        'The average temperature of the last increment.
        Select Case ThermalType
            ' ThermalType picks the source: the single stored conductivity for isotropic, or a
            ' table lookup at Tavg for temperature-dependent. Orthotropic gives 0 here, and its
            ' values come from the U, V and W versions. A type matching no case falls out of the
            ' Select and returns the Double default, 0.
            Case MaterialTypeType.IsotropicThermal
                Return Prop(MaterialProp.FirstThermal)
            Case MaterialTypeType.TempDependentThermal
                Return TemperatureDependentThermalConductivity.NativeValueAtTemperature(Tavg)
            Case MaterialTypeType.OrthotropicThermal
                Return 0
        End Select
    End Function
    Public Function CalcThermalConductivityU(Tavg As Double) As Double
        'The average temperature of the last increment.
        Select Case ThermalType
            ' Isotropic and temperature-dependent materials return the same value in all three
            ' directions. Orthotropic reads ThermalConductivityU, ThermalConductivityV and
            ' LastThermal for U, V and W respectively.
            Case MaterialTypeType.IsotropicThermal
                Return Prop(MaterialProp.FirstThermal)
            Case MaterialTypeType.OrthotropicThermal
                Return Prop(MaterialProp.ThermalConductivityU)
            Case MaterialTypeType.TempDependentThermal
                Return TemperatureDependentThermalConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcThermalConductivityV(Tavg As Double) As Double
        'The average temperature of the last increment.
        Select Case ThermalType
            Case MaterialTypeType.IsotropicThermal
                Return Prop(MaterialProp.FirstThermal)
            Case MaterialTypeType.OrthotropicThermal
                Return Prop(MaterialProp.ThermalConductivityV)
            Case MaterialTypeType.TempDependentThermal
                Return TemperatureDependentThermalConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcThermalConductivityW(Tavg As Double) As Double
        'The average temperature of the last increment.
        Select Case ThermalType
            Case MaterialTypeType.IsotropicThermal
                Return Prop(MaterialProp.FirstThermal)
            Case MaterialTypeType.OrthotropicThermal
                Return Prop(MaterialProp.LastThermal)
            Case MaterialTypeType.TempDependentThermal
                Return TemperatureDependentThermalConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcSpecificHeat(Tavg As Double) As Double
        Select Case ThermalType
            ' Isotropic and orthotropic thermal types share one stored specific heat; only the
            ' temperature-dependent type uses Tavg.
            Case MaterialTypeType.IsotropicThermal, MaterialTypeType.OrthotropicThermal
                Return Prop(MaterialProp.SpecificHeat)
            Case MaterialTypeType.TempDependentThermal
                Return TemperatureDependentSpecificHeat.NativeValueAtTemperature(Tavg)
        End Select
    End Function

    Public Function TempDepConductivityUiEditControl() As ListEditorControl
        Return TemperatureDependentConductivity.UIEditControl
    End Function
    Public Sub UpdateTempDepConductivityFromUI(editingControl As ListEditorControl)
        TemperatureDependentConductivity.UpdateFromUI(editingControl)
    End Sub
    'Conductivity.
    Public Function CalcConductivity(Tavg As Double) As Double
        'Conductivity.
        'The average temperature of the last increment.
        Select Case EMType
            ' EMType picks the source in the same way ThermalType does for heat conduction.
            ' Orthotropic gives 0 from this scalar version.
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.Conductivity)
            Case MaterialTypeType.OrthotropicEM
                Return 0
            Case MaterialTypeType.TempDependentEM
                Return TemperatureDependentConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcConductivityU(Tavg As Double) As Double
        'Conductivity.
        'The average temperature of the last increment.
        Select Case EMType
            ' Orthotropic reads ConductivityU, ConductivityV and LastEM for U, V and W. The other
            ' types give the same value in all three directions.
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.Conductivity)
            Case MaterialTypeType.OrthotropicEM
                Return Prop(MaterialProp.ConductivityU)
            Case MaterialTypeType.TempDependentEM
                Return TemperatureDependentConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcConductivityV(Tavg As Double) As Double
        'Conductivity.
        'The average temperature of the last increment.
        Select Case EMType
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.Conductivity)
            Case MaterialTypeType.OrthotropicEM
                Return Prop(MaterialProp.ConductivityV)
            Case MaterialTypeType.TempDependentEM
                Return TemperatureDependentConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function
    Public Function CalcConductivityW(Tavg As Double) As Double
        'Conductivity.
        'The average temperature of the last increment.
        Select Case EMType
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.Conductivity)
            Case MaterialTypeType.OrthotropicEM
                Return Prop(MaterialProp.LastEM)
            Case MaterialTypeType.TempDependentEM
                Return TemperatureDependentConductivity.NativeValueAtTemperature(Tavg)
        End Select
    End Function

    Public Function ManagerTreeNode(model As ModelData, container As MaterialCollection, componentlookup As MaterialToElement) As TreeNode
        ' Image index 100 marks composites in the tree, and 1 marks every other material.
        Dim imageIndex As Integer = If(GeometricType = MaterialTypeType.Composite, 100, 1)
        ' The callback records the node's expanded state in _ManagerNodeExpanded, so a later
        ' rebuild can expand the node again.
        Dim node As New ManagerCustomTreeNode(Name, New MaterialOperations(model, container, Me, Sub(isExpanded As Boolean) _ManagerNodeExpanded = isExpanded), imageIndex, "")
        If GeometricType = MaterialTypeType.Composite Then
            ' The dictionary serves as a set, so a material used in several plies gets only one
            ' child node; the stored 0 is never read. Children are built by this same method, so
            ' they carry their own error reports.
            Dim addedPlyMaterials As New ObjectDictionary(Of MaterialProperties, Integer)
            For plyNum As Integer = 1 To NumberOfPlies
                Dim plyMat As MaterialProperties = PlyMaterial(plyNum)
                If plyMat IsNot Nothing AndAlso Not addedPlyMaterials.ContainsKey(plyMat) Then
                    node.Nodes.Add(plyMat.ManagerTreeNode(model, container, componentlookup))
                    addedPlyMaterials(plyMat) = 0
                End If
            Next
        End If
        If _ManagerNodeExpanded Then node.Expand()
        ' Errors from ErrorCheck are attached to the node again on every rebuild.
        For Each errorMessage As ErrorMessageWithSeverity In ErrorCheck(model, componentlookup)
            node.ReportError(errorMessage.Message, errorMessage.Severity)
        Next
        ' Building the node lowers the Manager flag and keeps the node in _LastTreeNode.
        ViewChanges.Manager = False
        _LastTreeNode = node
        Return node
    End Function

    Public Function ManagerTreeNodeInverted(model As ModelData, container As MaterialCollection, componentlookup As MaterialToElement, isUnusedBranch As Boolean) As TreeNode
        Dim imageIndex As Integer = If(GeometricType = MaterialTypeType.Composite, 100, 1)
        ' In the inverted view this material is the parent of the composites that use it as a ply
        ' and of the components assigned to it. It keeps its own expanded flag, so each view
        ' remembers expansion separately.
        Dim node As New ManagerCustomTreeNode(Name, New MaterialOperations(model, container, Me, Sub(isExpanded As Boolean) _ManagerNodeExpandedInverted = isExpanded), imageIndex, Nothing)
        For Each composite As MaterialProperties In componentlookup.CompositesOfPly(Me)
            node.Nodes.Add(composite.ManagerTreeNodeInverted(model, container, componentlookup, isUnusedBranch))
        Next
        For Each componentId As Integer In componentlookup.ComponentIdsOfMaterial(Me)
            node.Nodes.Add(model.Components.Item(componentId).ManagerNode(model, model.Components, componentId, False, componentlookup))
        Next
        If _ManagerNodeExpandedInverted Then node.Expand()
        ' Nodes in the unused branch skip error reporting.
        If Not isUnusedBranch Then
            For Each errorMessage As ErrorMessageWithSeverity In ErrorCheck(model, componentlookup)
                node.ReportError(errorMessage.Message, errorMessage.Severity)
            Next
        End If
        ViewChanges.Manager = False
        _LastTreeNode = node
        Return node
    End Function


    ''' <summary>
    ''' Nothing means no total thickness is held. The ply and layer thickness setters reset the
    ''' field to Nothing.
    ''' </summary>
    <NonSerialized>
    Private _CompositeTotalThickness As Double?
    <NonSerialized>
    Private _LastTreeNode As TreeNode
    ''' <summary>
    ''' The expansion flags are excluded from serialization, so after deserialization both tree
    ''' views start collapsed.
    ''' </summary>
    <NonSerialized>
    Private _ManagerNodeExpanded As Boolean
    <NonSerialized>
    Private _ManagerNodeExpandedInverted As Boolean
End Class
