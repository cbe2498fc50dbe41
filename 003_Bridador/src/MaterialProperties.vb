' Holds one material or section definition as an array of unit-carrying values indexed by property
' id, plus one type selector for each of ten groups: geometric, mechanical, density, plastic,
' thermal, EM, failure, piezoelectric, and the two custom solver groups. Raw values are read
' through Prop or Item. CalcProp derives values: beam section quantities, a bulk modulus, the
' total thickness of a composite, and directional elastic values for an isotropic material.
' PropertyValidForType asks PropertiesForType whether an id belongs to any selected type. Setting
' Prop clears the stiffness, permittivity and e-matrix fields. DeepCopy walks ply materials
' recursively through a shared dictionary of originals to copies.
Partial Friend Class MaterialProperties
    ''' <summary>
    ''' Copied as is by DeepCopy; no other member shown here reads or writes it.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private _Name As String
    Private DefaultUnitSystem As UnitSystem
    ''' <summary>
    ''' The three temperature-dependent tables are kept outside Properties; DeepCopy copies each
    ''' through its own DeepCopy.
    ''' </summary>
    Private TemperatureDependentThermalConductivity As TemperatureDependentProperty
    Private TemperatureDependentSpecificHeat As TemperatureDependentProperty
    Private TemperatureDependentConductivity As TemperatureDependentProperty
    ''' <summary>
    ''' DeepCopy copies this array with Clone.
    ''' </summary>
    Private LayerData() As PlyDefinition
    ''' <summary>
    ''' Public unit fields for laminate data; DeepCopy copies each one separately.
    ''' </summary>
    Public LaminateLengthUnit As UnitClass, LaminateAngleUnit As UnitClass, LaminatePressureUnit As UnitClass
    ''' <summary>
    ''' DeepCopy walks plies from index 1 to NumberOfPlies, and the GeometricType setter resets this
    ''' array to a single element.
    ''' </summary>
    Private PlyData() As PlyDefinition
    Public CompositeLengthUnit As UnitClass, CompositeAngleUnit As UnitClass
    ''' <summary>
    ''' Read by CalcProp, through PlasticHardeningCurve, when the plastic type is one of the two
    ''' hardening-curve types.
    ''' </summary>
    Private _PlasticHardeningCurve As StressStrainCurve

    Private _CcxCustomText As String
    Public RadiossLawName As String
    Public RadiossUnitId As Integer
    Private _RadiossCustomText As String
    ''' <summary>
    ''' Group and property name strings shared by every instance; they are Shared fields rather than
    ''' Const, so any code can reassign them.
    ''' </summary>
    Public Shared GroupNameGeometric As String = "geometric"
    Public Shared GroupNameMechanical As String = "mechanical"
    Public Shared GroupNameDensity As String = "density"
    Public Shared GroupNamePlastic As String = "plastic"
    Public Shared GroupNameThermal As String = "thermal"
    Public Shared GroupNameEM As String = "em"
    Public Shared GroupNameFailure As String = "failure"
    Public Shared GroupNamePiezoelectric As String = "piezoelectric"
    Public Shared GroupNameCcx As String = "ccx"
    Public Shared GroupNameRadioss As String = "openradioss"
    Public Shared PropNameCcxCustomMaterial As String = "materialdefinition"
    Public Shared PropNameRadiossLawName As String = "law"
    Public Shared PropNameRadiossUnitId As String = "unitid"
    Public Shared PropNameRadiossCustomMaterial As String = "fieldcontents"
    ''' <summary>
    ''' One slot per MaterialProp id, used as the array index. A Nothing slot means the property was
    ''' never set: Prop then reads 0 and Item returns a fresh default value.
    ''' </summary>
    Private Properties(233) As ValueWithUnit
    ''' <summary>
    ''' One type selector per group; PropertyValidForType checks all ten against PropertiesForType.
    ''' </summary>
    Private _GeometricType As MaterialTypeType
    Private _MechanicalType As MaterialTypeType
    Private _DensityType As MaterialTypeType
    Private _PlasticType As MaterialTypeType
    Private _ThermalType As MaterialTypeType
    Private _EMType As MaterialTypeType
    Private _FailureType As MaterialTypeType
    Private _PiezoElectricType As MaterialTypeType
    Private _CcxType As MaterialTypeType
    Private _RadiossType As MaterialTypeType
    Private MaterialStiffness As Tensor4thOrder
    Private PermittivityMatrix As LittleMatrix
    Private eMatrix As LittleMatrix
    ''' <summary>
    ''' Built on the first call to PropertyIdFromName and then reused for the life of the instance.
    ''' </summary>
    Private PropertyNamesToIds As Dictionary(Of String, Integer)

    ''' <summary>
    ''' The name-to-id map is built lazily, once per instance, from PropName over the id ranges of
    ''' eight groups: geometric, mechanical, density, thermal, EM, failure, piezoelectric and
    ''' plastic. Only ids inside those ranges can be found. Assignment by indexer means a name
    ''' shared by two ids keeps the id from the later loop and raises no duplicate-key error. An
    ''' unknown name yields Nothing, not an exception.
    ''' </summary>
    Public Function PropertyIdFromName(propertyName As String) As Integer?
        If Me.PropertyNamesToIds Is Nothing Then
            Me.PropertyNamesToIds = New Dictionary(Of String, Integer)
            For p = MaterialProp.FirstGeometric To MaterialProp.LastGeometric
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstDensity To MaterialProp.LastDensity
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstThermal To MaterialProp.LastThermal
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstEM To MaterialProp.LastEM
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstFailure To MaterialProp.LastFailure
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            For p = MaterialProp.FirstPiezoelectric To MaterialProp.LastPiezoelectric
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
            ' The plastic range is added last, so if a plastic name matches a name from an earlier
            ' group, the plastic id wins.
            For p = MaterialProp.FirstPlastic To MaterialProp.LastPlastic
                Me.PropertyNamesToIds(MaterialProperties.PropName(p)) = p
            Next
        End If
        Dim p2 As Integer
        ' The dictionary uses the default string comparer, so lookup is case-sensitive; a Nothing
        ' name makes TryGetValue throw ArgumentNullException.
        If Me.PropertyNamesToIds.TryGetValue(propertyName, p2) Then
            Return New Integer?(p2)
        Else
            ' In a function returning Integer?, Nothing gives an empty nullable, which callers
            ' must test with HasValue.
            Return Nothing
        End If
    End Function

    Public ReadOnly Property LastTreeNode As TreeNode
        Get
            Return Me._LastTreeNode
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me._Name
        End Get
    End Property

    ''' <summary>
    ''' Composite is refused here and must be set through SetCompositeType, which checks ply
    ''' references first. Any other assignment, even of the current value, replaces PlyData with a
    ''' one-element array and drops existing plies. For example, switching a composite to Plate
    ''' loses its ply list.
    ''' </summary>
    Public Property GeometricType As MaterialTypeType
        Get
            Return _GeometricType
        End Get
        Set
            If Value = MaterialTypeType.Composite Then
                Throw New Exception("E574531")
            End If
            ReDim PlyData(0)
            _GeometricType = Value
        End Set
    End Property

    ''' <summary>
    ''' Refuses to make this material a composite while any composite in the collection uses it as a
    ''' ply, so a composite cannot become a ply of another composite. It writes _GeometricType
    ''' directly and leaves PlyData as it is.
    ''' </summary>
    Public Sub SetCompositeType(materials As MaterialCollection)
        Dim plyReferences As List(Of MaterialProperties)
        plyReferences = materials.FindPlyReferences(Me)
        If plyReferences.Count > 0 Then
            Throw New Exception("Attempt to change type of material """ & Me.Name & """ to """ & GetTypeNameGeo(MaterialTypeType.Composite) & """ when it is a ply material of another composite.")
        End If
        _GeometricType = MaterialTypeType.Composite
    End Sub

    ''' <summary>
    ''' This setter and the other type setters store the value without checks, so values entered for
    ''' the previous type stay in Properties.
    ''' </summary>
    Public Property MechanicalType As MaterialTypeType
        Get
            Return _MechanicalType
        End Get
        Set
            _MechanicalType = Value
        End Set
    End Property

    Public Property DensityType As MaterialTypeType
        Get
            Return _DensityType
        End Get
        Set
            _DensityType = Value
        End Set
    End Property

    Public Property PlasticType As MaterialTypeType
        Get
            Return _PlasticType
        End Get
        Set
            _PlasticType = Value
        End Set
    End Property

    Public Property ThermalType As MaterialTypeType
        Get
            Return _ThermalType
        End Get
        Set
            _ThermalType = Value
        End Set
    End Property

    Public Property EMType As MaterialTypeType
        Get
            Return _EMType
        End Get
        Set
            _EMType = Value
        End Set
    End Property

    Public Property FailureType As MaterialTypeType
        Get
            Return _FailureType
        End Get
        Set
            _FailureType = Value
        End Set
    End Property

    Public Property PiezoElectricType As MaterialTypeType
        Get
            Return _PiezoElectricType
        End Get
        Set
            _PiezoElectricType = Value
        End Set
    End Property

    Public Property CcxType As MaterialTypeType
        Get
            Return _CcxType
        End Get
        Set
            _CcxType = Value
        End Set
    End Property

    Public Property RadiossType As MaterialTypeType
        Get
            Return _RadiossType
        End Get
        Set
            _RadiossType = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns a deep copy, so callers can't change the stored value through it. For an
    ''' empty slot it builds a new value of the id's quantity, converted to DefaultUnitSystem. That
    ''' default is not stored, so Prop still reads 0 for the id. The setter also stores a deep copy,
    ''' and Nothing empties the slot. An id outside 0 to 233 throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Item(PropertyID As MaterialProp) As ValueWithUnit
        Get
            If Me.Properties(PropertyID) IsNot Nothing Then
                Return Me.Properties(PropertyID).DeepCopy()
            End If
            Dim default_valueWithUnit As New ValueWithUnit(PropQuantity(PropertyID))
            default_valueWithUnit.ChangeUnits(Me.DefaultUnitSystem, False)
            Return default_valueWithUnit
        End Get
        Set
            Me.Properties(PropertyID) = If(Value IsNot Nothing, Value.DeepCopy(), Nothing)
            'this allows user-entered value tobe used whether or not it is valid for the current type
        End Set
    End Property

    ''' <summary>
    ''' Returns a derived value when a case below applies; otherwise it returns the stored Prop
    ''' value. The valid argument is set in every path. For beam section ids it reports
    ''' BeamSection.IsValid. In the fall-through it reports whether any selected type lists the id.
    ''' A caller that omits valid never sees the flag.
    ''' </summary>
    Public Function CalcProp(propertyId As MaterialProp, Optional ByRef valid As Boolean = False) As Double
        Select Case propertyId
            ' Each beam case builds a fresh BeamSection from this material, so no result is cached
            ' between calls.
            Case MaterialProp.Area
                Dim section As New BeamSection(Me)
                valid = section.IsValid
                Return section.Area()
            Case MaterialProp.Iyy
                Dim section As New BeamSection(Me)
                valid = section.IsValid
                Return section.IVV()
            Case MaterialProp.Izz
                Dim section As New BeamSection(Me)
                valid = section.IsValid
                Return section.IWW()
            Case MaterialProp.TorsionConstant
                Dim section As New BeamSection(Me)
                valid = section.IsValid
                Return section.TorsionConstant()
            Case MaterialProp.Perimeter
                Dim section As New BeamSection(Me)
                valid = section.IsValid
                Return section.Perimeter()
            ' Voigt bulk modulus of the solid stiffness, K = (C11 + C22 + C33 + 2(C12 + C13 + C23)) / 9.
            ' For an isotropic material this is E / (3(1 - 2nu)), e.g. E = 200000 and nu = 0.3 give
            ' about 166667. Mechanical types without a solid stiffness give 0.
            Case MaterialProp.BulkModulus
                ' Here valid is true only for the four mechanical types named. The sum is returned
                ' whatever the type, so callers must check valid. The matrix is indexed from 1.
                Dim c As LittleMatrix = Me.ElasticityTensorSolid().Matrix
                valid = Me.MechanicalType = MaterialTypeType.Isotropic Or Me.MechanicalType = MaterialTypeType.Orthotropic Or
                        Me.MechanicalType = MaterialTypeType.StiffnessMatrix Or Me.MechanicalType = MaterialTypeType.ComplianceMatrix
                Return (c(1, 1) + c(2, 2) + c(3, 3) + 2 * (c(1, 2) + c(1, 3) + c(2, 3))) / 9
            ' Only a composite computes its thickness here. Any other geometric type leaves this
            ' Select and falls through to the stored value and the type check below.
            Case MaterialProp.FirstGeometric
                If Me.GeometricType = MaterialTypeType.Composite Then
                    ' The sum over plies is computed once and then reused while
                    ' _CompositeTotalThickness has a value. For example, plies 0.1, 0.2 and 0.1
                    ' thick give 0.4.
                    If Not Me._CompositeTotalThickness.HasValue Then
                        ' Setting the nullable to 0 first is required: adding to an empty nullable
                        ' would leave it empty, and .Value would then throw.
                        Me._CompositeTotalThickness = 0.0
                        Dim numberOfPliesLocal As Integer = Me.NumberOfPlies
                        For plyIndex As Integer = 1 To numberOfPliesLocal
                            Me._CompositeTotalThickness += Me.ThickNessPlyOrNot(plyIndex)
                        Next
                    End If
                    valid = True
                    Return Me._CompositeTotalThickness.Value
                End If
            ' Only an isotropic mechanical type derives these values. For other types, and for ids
            ' the inner Selects don't handle, control falls through to the stored value.
            Case MaterialProp.FirstMechanical, MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW,
                 MaterialProp.PoissonRatioUV, MaterialProp.PoissonRatioVW, MaterialProp.PoissonRatioWU,
                 MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU,
                 MaterialProp.ThermalExpansionCoeffU, MaterialProp.ThermalExpansionCoeffV, MaterialProp.ThermalExpansionCoeffW
                If Me.MechanicalType = MaterialTypeType.Isotropic Then
                    ' With a hardening curve, E comes from the curve rather than the stored value,
                    ' and GetValueOrDefault gives 0 when the curve yields no modulus. Poisson
                    ' ratio and expansion ids are not handled here and go on to the Select below.
                    If Me.PlasticType = MaterialTypeType.IsotropicHardeningCurve Or
                       Me.PlasticType = MaterialTypeType.KinematicHardeningCurve Then
                        Select Case propertyId
                            Case MaterialProp.FirstMechanical, MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW
                                valid = True
                                Return Me.PlasticHardeningCurve.CalcYoungsModulus().GetValueOrDefault()
                            Case MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU
                                valid = True
                                ' G = E / (2(1 + nu)) with E from the curve. For example, E =
                                ' 210000 and nu = 0.3 give about 80769.
                                Return Me.PlasticHardeningCurve.CalcYoungsModulus().GetValueOrDefault() / (2.0# * (1.0 + Me.Prop(MaterialProp.PoissonRatio)))
                        End Select
                    End If
                    ' Each directional id mirrors the single isotropic value, so code that reads
                    ' U, V and W values gets consistent numbers from an isotropic material.
                    ' FirstMechanical itself is not matched here and falls through to its stored
                    ' value.
                    Select Case propertyId
                        Case MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW
                            valid = True
                            Return Me.Prop(MaterialProp.FirstMechanical)
                        Case MaterialProp.PoissonRatioUV, MaterialProp.PoissonRatioVW, MaterialProp.PoissonRatioWU
                            valid = True
                            Return Me.Prop(MaterialProp.PoissonRatio)
                        Case MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU
                            valid = True
                            ' The same shear relation uses the stored E. For example, E = 70000
                            ' and nu = 0.25 give 28000.
                            Return Me.Prop(MaterialProp.FirstMechanical) / (2.0# * (1.0 + Me.Prop(MaterialProp.PoissonRatio)))
                        Case MaterialProp.ThermalExpansionCoeffU
                            valid = True
                            Return Me.Prop(MaterialProp.ThermalExpansionCoeff)
                        Case MaterialProp.ThermalExpansionCoeffV
                            valid = True
                            Return Me.Prop(MaterialProp.ThermalExpansionCoeff)
                        Case MaterialProp.ThermalExpansionCoeffW
                            valid = True
                            Return Me.Prop(MaterialProp.ThermalExpansionCoeff)
                    End Select
                End If
        End Select
        ' This fall-through covers ids with no derivation. The result is the stored value, or 0
        ' when unset, whether or not the id is valid for the current types.
        valid = Me.PropertyValidForType(propertyId)
        Return Me.Prop(propertyId)
    End Function

    ''' <summary>
    ''' Get reads the stored NativeValue, or 0 for an empty slot, so an unset id and an explicit 0
    ''' read the same. Set always replaces the slot with a new value of the id's quantity, which
    ''' drops any unit choice the previous object carried. It then clears the three matrix fields.
    ''' </summary>
    Public Property Prop(PropertyID As MaterialProp) As Double
        Get
            If Me.Properties(PropertyID) IsNot Nothing Then
                Return Me.Properties(PropertyID).NativeValue
            End If
            Return 0.0
        End Get
        Set
            Me.Properties(PropertyID) = New ValueWithUnit(PropQuantity(PropertyID))
            Me.Properties(PropertyID).NativeValue = Value
            Me.MaterialStiffness = Nothing
            Me.PermittivityMatrix = Nothing
            Me.eMatrix = Nothing
        End Set
    End Property

    ''' <summary>
    ''' An explicitly stored 0 counts as absent, since this only tests Prop for nonzero.
    ''' </summary>
    Public ReadOnly Property HasProp(PropertyID As MaterialProp) As Boolean
        Get
            Return Me.Prop(PropertyID) <> 0
        End Get
    End Property

    ''' <summary>
    ''' True when any of the three rotational stiffnesses is nonzero; the translational ones are not
    ''' checked.
    ''' </summary>
    Public Function HasSixDofSpringRotationalStiffness() As Boolean
        Return Me.HasProp(MaterialProp.KRU) OrElse Me.HasProp(MaterialProp.KRV) OrElse Me.HasProp(MaterialProp.KRW)
    End Function

    ''' <summary>
    ''' An id counts as valid if the type selected in any of the ten groups lists it. OrElse stops
    ''' at the first match, so an unlisted type value in a later group, which makes
    ''' PropertiesForType throw, is reached only when no earlier group matched.
    ''' </summary>
    Public Function PropertyValidForType(propertyId As MaterialProp) As Boolean
        Return PropertiesForType(Me.GeometricType).Contains(propertyId) OrElse
               PropertiesForType(Me.MechanicalType).Contains(propertyId) OrElse
               PropertiesForType(Me.DensityType).Contains(propertyId) OrElse
               PropertiesForType(Me.ThermalType).Contains(propertyId) OrElse
               PropertiesForType(Me.EMType).Contains(propertyId) OrElse
               PropertiesForType(Me.FailureType).Contains(propertyId) OrElse
               PropertiesForType(Me.PiezoElectricType).Contains(propertyId) OrElse
               PropertiesForType(Me.PlasticType).Contains(propertyId) OrElse
               PropertiesForType(Me.CcxType).Contains(propertyId) OrElse
               PropertiesForType(Me.RadiossType).Contains(propertyId)
    End Function

    ''' <summary>
    ''' Matches ids 3 to 29 and 31 up to LastGeometric by number, so ids 1, 2, 30 and all ids above
    ''' the geometric range return False.
    ''' </summary>
    Public Shared Function IsBeamSectionProp(propertyId As MaterialProp) As Boolean
        Select Case propertyId
            Case 3 To 29, 31 To MaterialProp.LastGeometric
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Each call builds a new array from its literal, so callers may hold the list without it
    ''' changing. Types such as Composite, Laminate, the hardening curves, the temperature-dependent
    ''' types and the custom solver types return empty lists, so no Properties id is valid for them.
    ''' A type value not listed here reaches the throw at the end.
    ''' </summary>
    Public Shared Function PropertiesForType(materialType As MaterialTypeType) As IList(Of MaterialProp)
        Select Case materialType
            Case MaterialTypeType.NoGeometricType
                Return {}
            Case MaterialTypeType.Plate
                Return {MaterialProp.FirstGeometric, MaterialProp.PlaneStrain}
            Case MaterialTypeType.Composite
                Return {}
            Case MaterialTypeType.CSection
                Return {MaterialProp.Ca, MaterialProp.Cb, MaterialProp.Cc, MaterialProp.Cd, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.TSection
                Return {MaterialProp.Ta, MaterialProp.Tb, MaterialProp.Tc, MaterialProp.Td, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                Return {MaterialProp.La, MaterialProp.Lb, MaterialProp.Lc, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.ISection
                Return {MaterialProp.Ia, MaterialProp.Ib, MaterialProp.Ic, MaterialProp.Id, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.RectangularBar
                Return {MaterialProp.Recta, MaterialProp.Rectb, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.RectangularTube
                Return {MaterialProp.Recta, MaterialProp.Rectb, MaterialProp.RectThickness, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.CircularBar
                Return {MaterialProp.RoundOD, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.CircularTube
                Return {MaterialProp.RoundOD, MaterialProp.RoundID, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ}
            Case MaterialTypeType.UniformGeneralSection
                Return {MaterialProp.Iyy, MaterialProp.Izz, MaterialProp.TorsionConstant, MaterialProp.Area, MaterialProp.Perimeter, MaterialProp.StressRecoveryY, MaterialProp.StressRecoveryZ, MaterialProp.ShearFlexibility, MaterialProp.ShearFactorV, MaterialProp.ShearFactorW, MaterialProp.ShearCenterV, MaterialProp.LastGeometric}
            Case MaterialTypeType.NoMechanicalType
                Return {}
            Case MaterialTypeType.Isotropic
                Return {MaterialProp.FirstMechanical, MaterialProp.PoissonRatio, MaterialProp.ThermalExpansionCoeff, MaterialProp.SpeedOfSound}
            Case MaterialTypeType.Orthotropic
                Return {MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW, MaterialProp.PoissonRatioUV, MaterialProp.PoissonRatioVW, MaterialProp.PoissonRatioWU, MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU, MaterialProp.ThermalExpansionCoeffU, MaterialProp.ThermalExpansionCoeffV, MaterialProp.ThermalExpansionCoeffW}
            Case MaterialTypeType.StiffnessMatrix
                Return {MaterialProp.C11, MaterialProp.C12, MaterialProp.C13, MaterialProp.C14, MaterialProp.C15, MaterialProp.C16, MaterialProp.C22, MaterialProp.C23, MaterialProp.C24, MaterialProp.C25, MaterialProp.C26, MaterialProp.C33, MaterialProp.C34, MaterialProp.C35, MaterialProp.C36, MaterialProp.C44, MaterialProp.C45, MaterialProp.C46, MaterialProp.C55, MaterialProp.C56, MaterialProp.C66}
            Case MaterialTypeType.Spring
                Return {MaterialProp.SpringConstant}
            Case MaterialTypeType.Damper
                Return {MaterialProp.DampingCoefficient}

            Case MaterialTypeType.Laminate
                Return {}

            Case MaterialTypeType.ComplianceMatrix
                Return {MaterialProp.S11, MaterialProp.S12, MaterialProp.S13, MaterialProp.S14, MaterialProp.S15, MaterialProp.S16, MaterialProp.S22, MaterialProp.S23, MaterialProp.S24, MaterialProp.S25, MaterialProp.S26, MaterialProp.S33, MaterialProp.S34, MaterialProp.S35, MaterialProp.S36, MaterialProp.S44, MaterialProp.S45, MaterialProp.S46, MaterialProp.S55, MaterialProp.S56, MaterialProp.S66}
            Case MaterialTypeType.TensionOnly
                Return {MaterialProp.FirstMechanical, MaterialProp.LastMechanical}
            Case MaterialTypeType.Gap
                Return {MaterialProp.InitialClearance, MaterialProp.GapStiffness, MaterialProp.GapForce}
            Case MaterialTypeType.SixDofSpring
                Return {MaterialProp.KU, MaterialProp.KV, MaterialProp.KW, MaterialProp.KRU, MaterialProp.KRV, MaterialProp.KRW}
            Case MaterialTypeType.NeoHooke
                Return {MaterialProp.HyperElasticC10, MaterialProp.HyperElasticD1, MaterialProp.ThermalExpansionCoeff}
            Case MaterialTypeType.MooneyRivlin
                Return {MaterialProp.HyperElasticC10, MaterialProp.HyperElasticC01, MaterialProp.HyperElasticD1, MaterialProp.ThermalExpansionCoeff}
            Case MaterialTypeType.NoDensityType
                Return {}
            Case MaterialTypeType.SimpleDensity
                Return {MaterialProp.FirstDensity}
            Case MaterialTypeType.Mass
                Return {MaterialProp.Mass, MaterialProp.LastDensity}
            Case MaterialTypeType.NoPlasticType
                Return {}
            Case MaterialTypeType.BilinearIsotropicHardening, MaterialTypeType.BilinearKinematicHardening
                Return {MaterialProp.FirstPlastic, MaterialProp.TangentModulus}
            Case MaterialTypeType.IsotropicHardeningCurve, MaterialTypeType.KinematicHardeningCurve
                Return {}
            Case MaterialTypeType.RambergOsgood
                Return {MaterialProp.FirstPlastic, MaterialProp.RambergOsgoodExponent, MaterialProp.LastPlastic}
            Case MaterialTypeType.NoThermalType
                Return {}
            Case MaterialTypeType.IsotropicThermal
                Return {MaterialProp.FirstThermal, MaterialProp.SpecificHeat}
            Case MaterialTypeType.TempDependentThermal
                Return {}
            Case MaterialTypeType.OrthotropicThermal
                Return {MaterialProp.ThermalConductivityU, MaterialProp.ThermalConductivityV, MaterialProp.LastThermal, MaterialProp.SpecificHeat}
            Case MaterialTypeType.NoEMType
                Return {}
            Case MaterialTypeType.IsotropicEM
                Return {MaterialProp.FirstEM, MaterialProp.Conductivity, MaterialProp.PermittivityConstantStress}
            Case MaterialTypeType.OrthotropicEM
                Return {MaterialProp.Permittivity11_U, MaterialProp.Permittivity22_V, MaterialProp.Permittivity33_W, MaterialProp.ConductivityU, MaterialProp.ConductivityV, MaterialProp.LastEM, MaterialProp.PermittivityConstantStress}
            Case MaterialTypeType.TempDependentEM
                Return {}
            Case MaterialTypeType.PermittivityMatrix
                Return {MaterialProp.Permittivity11_U, MaterialProp.Permittivity12, MaterialProp.Permittivity13, MaterialProp.Permittivity22_V, MaterialProp.Permittivity23, MaterialProp.Permittivity33_W, MaterialProp.PermittivityConstantStress}
            Case MaterialTypeType.Resistor
                Return {MaterialProp.Resistance}
            Case MaterialTypeType.NoFailureType
                Return {}
            Case MaterialTypeType.VonMises
                Return {MaterialProp.FirstFailure}
            Case MaterialTypeType.TsaiWu
                Return {MaterialProp.TensileStrength1, MaterialProp.CompressiveStrength1, MaterialProp.TensileStrength2, MaterialProp.CompressiveStrength2, MaterialProp.ShearStrength12, MaterialProp.LastFailure}
            Case MaterialTypeType.NoPiezoelectricType
                Return {}
            Case MaterialTypeType.EMatrix
                Return {MaterialProp.FirstPiezoelectric, MaterialProp.EMatrix122, MaterialProp.EMatrix133, MaterialProp.EMatrix112, MaterialProp.EMatrix113, MaterialProp.EMatrix123, MaterialProp.EMatrix211, MaterialProp.EMatrix222, MaterialProp.EMatrix233, MaterialProp.EMatrix212, MaterialProp.EMatrix213, MaterialProp.EMatrix223, MaterialProp.EMatrix311, MaterialProp.EMatrix322, MaterialProp.EMatrix333, MaterialProp.LastPiezoE, MaterialProp.EMatrix313, MaterialProp.EMatrix323}
            Case MaterialTypeType.DMatrix
                Return {MaterialProp.FirstPiezoD, MaterialProp.DMatrix122, MaterialProp.DMatrix133, MaterialProp.DMatrix112, MaterialProp.DMatrix113, MaterialProp.DMatrix123, MaterialProp.DMatrix211, MaterialProp.DMatrix222, MaterialProp.DMatrix233, MaterialProp.DMatrix212, MaterialProp.DMatrix213, MaterialProp.DMatrix223, MaterialProp.DMatrix311, MaterialProp.DMatrix322, MaterialProp.DMatrix333, MaterialProp.LastPiezoelectric, MaterialProp.DMatrix313, MaterialProp.DMatrix323}
            Case MaterialTypeType.NoCcxMaterialType
                Return {}
            Case MaterialTypeType.CcxCustom
                Return {}
            Case MaterialTypeType.NoRadiossMaterialType
                Return {}
            Case MaterialTypeType.RadiossCustom
                Return {}
        End Select
        ' Any MaterialTypeType not matched above ends here, including values added to the enum
        ' later without a case here.
        Throw New Exception("E130263")
    End Function

    ''' <summary>
    ''' Unlike Item, it passes the stored object itself to GetEditControl when the slot is set. For
    ''' an empty slot it builds a temporary default in DefaultUnitSystem that is not stored in
    ''' Properties.
    ''' </summary>
    Public Function EditControlOneProperty(propertyId As MaterialProp) As ValueEditor
        If Properties(propertyId) IsNot Nothing Then
            Return Properties(propertyId).GetEditControl(True)
        Else
            Dim vu As New ValueWithUnit(PropQuantity(propertyId))
            vu.ChangeUnits(Me.DefaultUnitSystem, False)
            Return vu.GetEditControl(True)
        End If
    End Function

    ''' <summary>
    ''' Always puts a new value object in the slot before reading the editor, so any object given
    ''' earlier to EditControlOneProperty is no longer the one stored.
    ''' </summary>
    Public Sub UpdateFromControl(propertyId As MaterialProp, editControl As ValueEditor)
        Me.Properties(propertyId) = New ValueWithUnit(PropQuantity(propertyId))
        Me.Properties(propertyId).UpdateFromControl(editControl, False)
    End Sub

    ''' <summary>
    ''' Follows the same pattern as UpdateFromControl: a new value of the id's quantity is created,
    ''' then filled from the file text.
    ''' </summary>
    Private Sub SetPropertyFromLimlFileString(propertyId As MaterialProp, fileText As String)
        Me.Properties(propertyId) = New ValueWithUnit(PropQuantity(propertyId))
        Me.Properties(propertyId).FromLimlFileString(fileText)
    End Sub

    ''' <summary>
    ''' DefaultUnitSystem is assigned before Clear is called.
    ''' </summary>
    Public Sub New()
        DefaultUnitSystem = New UnitSystem
        Me.Clear()
    End Sub

    ''' <summary>
    ''' materialCopies is shared across the recursion and maps each original to its copy. A material
    ''' already in the map returns an empty list, so a ply material used by several plies or
    ''' composites is copied only once, and cycles end. The copy is registered before plies are
    ''' visited. The result lists the originals copied by this call and its recursive calls. For
    ''' example, composite A with plies of B returns A and B on the first call and an empty list on
    ''' the next.
    ''' </summary>
    Function DeepCopy(materialCopies As ObjectDictionary(Of MaterialProperties, MaterialProperties)) As List(Of MaterialProperties)
        Dim materialsNeedingCopies As New List(Of MaterialProperties)
        If materialCopies.ContainsKey(Me) Then
            Return materialsNeedingCopies
        End If
        Dim copy As New MaterialProperties
        materialCopies(Me) = copy
        materialsNeedingCopies.Add(Me)
        ' The loop starts at 1, so slot 0 of Properties is not copied. An empty slot stays Nothing
        ' because of the ?. operator.
        For p = 1 To Me.Properties.GetUpperBound(0)
            copy.Properties(p) = Me.Properties(p)?.DeepCopy
        Next
        ' The backing field is written directly because the GeometricType setter would reject
        ' Composite and would reset PlyData.
        copy._GeometricType = Me._GeometricType
        copy.MechanicalType = Me.MechanicalType
        copy.DensityType = Me.DensityType
        copy.PlasticType = Me.PlasticType
        copy.ThermalType = Me.ThermalType
        copy.EMType = Me.EMType
        copy.FailureType = Me.FailureType
        copy.PiezoElectricType = Me.PiezoElectricType
        copy.CcxType = Me.CcxType
        copy.RadiossType = Me.RadiossType
        copy.TemperatureDependentThermalConductivity = Me.TemperatureDependentThermalConductivity.DeepCopy
        copy.TemperatureDependentSpecificHeat = Me.TemperatureDependentSpecificHeat.DeepCopy
        copy.TemperatureDependentConductivity = Me.TemperatureDependentConductivity.DeepCopy
        ' The arrays are cloned first. Below, each ply material in the copy is then replaced with
        ' its copy through PlyMaterial.
        copy.LayerData = Me.LayerData.Clone()
        copy.LaminateAngleUnit = Me.LaminateAngleUnit.DeepCopy
        copy.LaminateLengthUnit = Me.LaminateLengthUnit.DeepCopy
        copy.LaminatePressureUnit = Me.LaminatePressureUnit.DeepCopy
        copy.PlyData = Me.PlyData.Clone()
        For i = 1 To Me.NumberOfPlies
            Dim plyMaterial As MaterialProperties = Me.PlyData(i).Material
            If plyMaterial IsNot Nothing Then
                ' The recursive call runs before the lookup, so materialCopies always holds
                ' plyMaterial by the next line, whether it was copied just now or earlier.
                Dim materialsFromNextMaterial = plyMaterial.DeepCopy(materialCopies)
                copy.PlyMaterial(i) = materialCopies(plyMaterial)
                materialsNeedingCopies.AddRange(materialsFromNextMaterial)
            End If
        Next
        copy.CompositeLengthUnit = Me.CompositeLengthUnit.DeepCopy
        copy.CompositeAngleUnit = Me.CompositeAngleUnit.DeepCopy
        copy._PlasticHardeningCurve = Me._PlasticHardeningCurve.DeepCopy
        copy._CcxCustomText = Me._CcxCustomText
        copy.RadiossLawName = Me.RadiossLawName
        copy.RadiossUnitId = Me.RadiossUnitId
        copy._RadiossCustomText = Me._RadiossCustomText
        copy.ViewChanges = Me.ViewChanges
        copy._Name = Me._Name
        ' The copy receives its own DefaultUnitSystem from DeepCopy, not the original's instance.
        copy.DefaultUnitSystem = Me.DefaultUnitSystem.DeepCopy
        copy._ManagerNodeExpanded = Me._ManagerNodeExpanded
        copy._ManagerNodeExpandedInverted = Me._ManagerNodeExpandedInverted
        Return materialsNeedingCopies
    End Function

    ''' <summary>
    ''' Fixed warning text about beams whose shear center is offset from the centroid; being
    ''' Private, it can be read only inside this class.
    ''' </summary>
    Private Const WagnerEffectMessage As String =
        "Buckling and stress stiffening of beams with the shear center offset from the centroid do not include the Wagner/monosymmetry effect, which changes lateral-torsional buckling under bending moments."
End Class
