' Holds one material's properties and moves them to and from LIML XML. Scalar properties live in a
' fixed array of unit-aware values indexed by MaterialProp; laminate layers are kept as a table in
' the user's laminate units and converted to native units when read. ReadLimlFile walks the mat
' element's geometric, mechanical, thermal, fluid and em children in that order, and for version 7
' input it upgrades legacy names, types and layer forms to the current layout. WriteLimlFile emits
' the same children and, when asked for version 7, turns current data back into the old names and
' forms. ChangeUnits and UpdateUnitSystem keep stored values and their units in step with a unit
' system.
Imports System.Xml
Imports System.Xml.XPath
Friend Class MaterialProperties
    ' Material properties of the mech component
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' Set only through Rename, or copied by DeepCopy. Clear leaves it untouched, so a cleared
    ''' material keeps its name.
    ''' </summary>
    Private _Name As String
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Replaced with a copy of the new system by ChangeUnits and copied by DeepCopy. Clear does not
    ''' reset it.
    ''' </summary>
    Private DefaultUnitSystem As UnitSystem = New UnitSystem()
    ''' <summary>
    ''' Per-temperature tables for conductivity and specific heat. Clear recreates them empty, and
    ''' they are read and written inside the thermal element.
    ''' </summary>
    Private TemperatureDependentThermalConductivity As TemperatureDependentProperty
    Private TemperatureDependentSpecificHeat As TemperatureDependentProperty

    ''' <summary>
    ''' Number of laminate layers; layer numbers run from 1 to this value. It can be smaller than
    ''' the allocated width of UserLayerData because that array only ever grows.
    ''' </summary>
    Private _NumberOfLayers As Integer
    ''' <summary>
    ''' Layer table. The first index is a LayerPropertyId row (rows 1 to 8 used, 0 to 10 allocated)
    ''' and the second is a 1-based layer number. Values are held in the units of the three Laminate
    ''' unit fields, not in native units, and NativeLayerValue converts them on the way out. Rows
    ''' are the first dimension because ReDim Preserve can resize only the last dimension, so layers
    ''' can be added without losing data.
    ''' </summary>
    Private UserLayerData(,) As Double
    ''' <summary>
    ''' Units for the thickness row, the angle row and the modulus rows of UserLayerData. Changing
    ''' one of them without converting its rows reinterprets the stored numbers in the new unit.
    ''' </summary>
    Private LaminateLengthUnit As UnitClass
    Private LaminateAngleUnit As UnitClass
    Private LaminatePressureUnit As UnitClass

    ''' <summary>
    ''' One slot per MaterialProp value; Nothing means the property is absent. Prop reads an absent
    ''' slot as 0, so only HasProp can tell absent from zero. The ID ranges walked by the reader and
    ''' writer (2-34, 39-86, 104-108, 111-120, 121-133) must stay inside these bounds.
    ''' </summary>
    Private Properties(0 To 133) As ValueWithUnit

    Private _GeometricType As GeometricPropertiesType
    Private _MechanicalType As MechanicalPropertiesType
    Private _ThermalType As ThermalPropertiesType
    Private _FluidType As FluidPropertiesType
    Private _EMType As ElectromagneticPropertiesType

    ''' <summary>
    ''' The five category types decide which child elements WriteLimlFile emits. A category whose
    ''' type is NoType is skipped entirely, even if its property slots hold values.
    ''' </summary>
    Public Property GeometricType() As GeometricPropertiesType
        Get
            Return _GeometricType
        End Get
        Set(ByVal Value As GeometricPropertiesType)
            _GeometricType = Value
        End Set
    End Property

    Public Property MechanicalType() As MechanicalPropertiesType
        Get
            Return _MechanicalType
        End Get
        Set(ByVal Value As MechanicalPropertiesType)
            _MechanicalType = Value
        End Set
    End Property


    Public Property ThermalType() As ThermalPropertiesType
        Get
            Return _ThermalType
        End Get
        Set(ByVal Value As ThermalPropertiesType)
            _ThermalType = Value
        End Set
    End Property


    Public Property FluidType() As FluidPropertiesType
        Get
            Return _FluidType
        End Get
        Set(ByVal Value As FluidPropertiesType)
            _FluidType = Value
        End Set
    End Property

    Public Property EMType() As ElectromagneticPropertiesType
        Get
            Return _EMType
        End Get
        Set(ByVal Value As ElectromagneticPropertiesType)
            _EMType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes a property in native units by MaterialProp ID, and an absent property reads
    ''' as 0. Setting always builds a fresh ValueWithUnit for the ID's quantity from PropQuantity
    ''' before storing the native value. Any unit or text the old slot carried is therefore
    ''' discarded, and an ID with no PropQuantity case throws.
    ''' </summary>
    Default Public Property Prop(ByVal PropertyID As MaterialProp) As Double
        Get
            If Not Properties(PropertyID) Is Nothing Then

                Return Properties(PropertyID).NativeValue

            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            ' A new object is created on every set, so any code still holding the previous
            ' ValueWithUnit for this slot does not see the new value.
            Properties(PropertyID) = New ValueWithUnit(PropQuantity(PropertyID))
            Properties(PropertyID).NativeValue = Value
        End Set
    End Property

    ''' <summary>
    ''' True whenever the slot holds a value, even a zero one. The writer relies on it to decide
    ''' which attributes to emit.
    ''' </summary>
    Public ReadOnly Property HasProp(ByVal PropertyID As MaterialProp) As Boolean
        Get
            Return Not (Properties(PropertyID) Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Replaces the slot with a new value of the ID's quantity and leaves parsing of the attribute
    ''' text to ValueWithUnit.FromLimlFileString. This differs from the legacy attributes, which are
    ''' read through ValDbl and stored via Prop.
    ''' </summary>
    Private Sub SetPropertyFromLimlFileString(ByVal propertyId As MaterialProp, ByVal fileText As String)
        Properties(propertyId) = New ValueWithUnit(PropQuantity(propertyId))
        Properties(propertyId).FromLimlFileString(fileText, False)
    End Sub

    ''' <summary>
    ''' Empties a slot, so HasProp turns false and Prop reads 0. Used to drop properties during
    ''' version 7 conversion.
    ''' </summary>
    Private Sub RemoveProp(ByVal propertyId As MaterialProp)
        Properties(propertyId) = Nothing
    End Sub

    ''' <summary>
    ''' Starts from the same empty state that Clear produces.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Builds a new instance, which its constructor clears, then fills it. Each present property
    ''' and each unit or table object gets its own DeepCopy, and the layer array is cloned, which
    ''' for a Double array copies every value. The copy's view flags, layer count and name match
    ''' this object's. As a side effect, the copy is also remembered in this object's _CopyOfMe.
    ''' </summary>
    Public Function DeepCopy() As MaterialProperties
        Dim Copy As New MaterialProperties
        ' Copies non-empty slots from index 1 upward; slots that are empty here stay Nothing in
        ' the freshly cleared copy.
        For j As Integer = 1 To Properties.GetUpperBound(0)
            If Not Properties(j) Is Nothing Then
                Copy.Properties(j) = Properties(j).DeepCopy
            End If
        Next
        Copy.GeometricType = GeometricType
        Copy.MechanicalType = MechanicalType
        Copy.ThermalType = ThermalType
        Copy.FluidType = FluidType
        Copy.EMType = EMType
        Copy.TemperatureDependentThermalConductivity = TemperatureDependentThermalConductivity.DeepCopy
        Copy.TemperatureDependentSpecificHeat = TemperatureDependentSpecificHeat.DeepCopy
        Copy._NumberOfLayers = _NumberOfLayers
        Copy.UserLayerData = CType(UserLayerData.Clone, Double(,))
        Copy.LaminateAngleUnit = LaminateAngleUnit.DeepCopy
        Copy.LaminateLengthUnit = LaminateLengthUnit.DeepCopy
        Copy.LaminatePressureUnit = LaminatePressureUnit.DeepCopy
        Copy.ViewChanges = ViewChanges
        Copy._Name = _Name
        Copy.DefaultUnitSystem = DefaultUnitSystem.DeepCopy
        ' Only this object's _CopyOfMe is set; the copy's own _CopyOfMe stays Nothing.
        _CopyOfMe = Copy
        Return Copy
    End Function

    ''' <summary>
    ''' Resets properties, category types, temperature tables and laminate data, and raises both
    ''' view flags. The name and DefaultUnitSystem keep their current values.
    ''' </summary>
    Public Sub Clear()

        ' Both flags are raised so that views refresh after a reset.
        ViewChanges.Graphics = True
        ViewChanges.Manager = True
        TemperatureDependentThermalConductivity = New TemperatureDependentProperty(QuantityType.ThermalConductivity)
        TemperatureDependentSpecificHeat = New TemperatureDependentProperty(QuantityType.SpecificHeat)

        _NumberOfLayers = 0
        ' Leaves 11 rows and no layer columns (upper bound -1), so the NumberOfLayers setter sees
        ' UBound -1 and allocates space when the first layer is set.
        ReDim UserLayerData(0 To 10, -1)
        ' QuantityType.First is the same quantity that PropQuantity assigns to the thickness and
        ' other length-like geometric IDs.
        LaminateLengthUnit = New UnitClass(QuantityType.First)
        LaminateAngleUnit = New UnitClass(QuantityType.Angle)
        LaminatePressureUnit = New UnitClass(QuantityType.Pressure)

        ' Sets every slot back to Nothing, which makes every property absent.
        Array.Clear(Properties, 0, Properties.Length)

        GeometricType = GeometricPropertiesType.NoType
        MechanicalType = MechanicalPropertiesType.NoType
        ThermalType = ThermalPropertiesType.NoType
        FluidType = FluidPropertiesType.NoType
        EMType = ElectromagneticPropertiesType.NoType

    End Sub


    ''' <summary>
    ''' Setting the count grows the layer table only when the new count is past its last column, and
    ''' then grows it to twice that number, so one-by-one additions rarely reallocate. Example: from
    ''' the cleared state (UBound -1), setting 3 allocates columns 0 to 6; setting 4 through 6
    ''' reuses them; setting 7 reallocates to columns 0 to 14. Lowering the count never shrinks the
    ''' array, so higher layers keep their old values in it.
    ''' </summary>
    Public Property NumberOfLayers() As Integer
        Get
            Return _NumberOfLayers
        End Get
        Set(ByVal Value As Integer)
            _NumberOfLayers = Value
            If UBound(UserLayerData, 2) < Value Then
                ' Preserve keeps every existing value; only the second (layer) dimension changes,
                ' and that is the only dimension Preserve allows to change.
                ReDim Preserve UserLayerData(0 To 10, 0 To Value * 2)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Row numbers in UserLayerData. ChangeUnits addresses rows by the literal numbers 1 to 8, so
    ''' these values and their order must stay as they are. Nu12 is row 5, the only row without a
    ''' unit.
    ''' </summary>
    Private Enum LayerPropertyId
        Thickness = 1
        Angle
        E1
        E2
        Nu12
        G12
        G23
        G31
    End Enum

    ''' <summary>
    ''' Native-unit thickness of a 1-based layer. A layer number above NumberOfLayers yields 0
    ''' rather than an error. There is no lower-bound check, so 0 reads column 0, which no reader or
    ''' writer here fills.
    ''' </summary>
    Public ReadOnly Property Thickness(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.Thickness, LayerNum)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same rule as Thickness: the angle is converted to native units through LaminateAngleUnit,
    ''' and 0 is returned past the last layer.
    ''' </summary>
    Public ReadOnly Property FibreAngle(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.Angle, LayerNum)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike Thickness and FibreAngle, the modulus and ratio getters throw when the layer number
    ''' is past NumberOfLayers. The version 7 writer calls them only for layers 1 to NumberOfLayers.
    ''' </summary>
    Public ReadOnly Property LayerE1(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.E1, LayerNum)
            Else
                Throw New Exception("E628743")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same guard as LayerE1; the value is converted through LaminatePressureUnit.
    ''' </summary>
    Public ReadOnly Property LayerE2(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.E2, LayerNum)
            Else
                Throw New Exception("E628744")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returned as stored, because the Poisson ratio row has no unit.
    ''' </summary>
    Public ReadOnly Property LayerNu12(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.Nu12, LayerNum)
            Else
                Throw New Exception("E628745")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same guard as LayerE1; the shear modulus is converted through LaminatePressureUnit.
    ''' </summary>
    Public ReadOnly Property LayerG12(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.G12, LayerNum)
            Else
                Throw New Exception("E628746")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same guard and pressure-unit conversion as LayerG12.
    ''' </summary>
    Public ReadOnly Property LayerG23(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.G23, LayerNum)
            Else
                Throw New Exception("E628747")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same guard and pressure-unit conversion as LayerG12.
    ''' </summary>
    Public ReadOnly Property LayerG31(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return NativeLayerValue(LayerPropertyId.G31, LayerNum)
            Else
                Throw New Exception("E628748")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Converts a stored layer value to native units using the unit its row belongs to: the length
    ''' unit for thickness, the angle unit for angle, none for Nu12, and the pressure unit for every
    ''' other row.
    ''' </summary>
    Private ReadOnly Property NativeLayerValue(ByVal ValueId As LayerPropertyId, ByVal layerNum As Integer) As Double
        Get
            Select Case ValueId
                Case LayerPropertyId.Thickness
                    Return LaminateLengthUnit.ConvertToNative(UserLayerData(ValueId, layerNum))
                Case LayerPropertyId.Angle
                    Return LaminateAngleUnit.ConvertToNative(UserLayerData(ValueId, layerNum))
                Case LayerPropertyId.Nu12 ' dimensionless value
                    Return UserLayerData(ValueId, layerNum)
                ' E1, E2, G12, G23 and G31 all land here. A new row ID added to the enum would
                ' also fall into this pressure case unless it is given its own Case.
                Case Else
                    ' pressure-unit-type values
                    Return LaminatePressureUnit.ConvertToNative(UserLayerData(ValueId, layerNum))

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Stores a value in user units. When the layer number is past the current count, it first
    ''' raises NumberOfLayers so the array is large enough. Readers can therefore write layers 1, 2,
    ''' 3 in turn without setting the count beforehand.
    ''' </summary>
    Private WriteOnly Property UserLayerValue(ByVal ValueId As LayerPropertyId, ByVal layerNum As Integer) As Double
        Set(ByVal value As Double)
            ' Example: writing layer 5 while the count is 2 makes the count 5; layers 3 and 4 then
            ' hold whatever their cells already contained, which is 0 for newly allocated columns.
            If layerNum > _NumberOfLayers Then
                NumberOfLayers = layerNum
            End If
            UserLayerData(ValueId, layerNum) = value
        End Set
    End Property


    ''' <summary>
    ''' Reads one material from the mat element under the iterator's current node. Each category
    ''' child is entered with MoveToChild and left with MoveToParent, so the node is back on mat
    ''' before the next category is looked for. Nothing is cleared first, so values set earlier and
    ''' not present in the file keep their values. Version 7 input gets the extra conversions below,
    ''' and problems are reported through FileReadError instead of stopping the read.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal analysisType As AnalysisTypeType, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Integer)

        ' MoveToChild returns False and leaves the position unchanged when there is no geometric
        ' child, so the whole geometric section is then skipped.
        If xpiter.Current.MoveToChild("geometric", "") Then
            ' read "geo" node
            ' type
            GeometricType = TypeFromNameGeo(xpiter.Current.GetAttribute("type", ""))

            ' properties
            For i As Integer = 2 To 34
                ' Only non-empty attributes are stored, so a property left out of the file stays
                ' absent. Every ID from 2 to 34 must have a PropName case, or the read throws.
                If xpiter.Current.GetAttribute(PropName(i), "") <> "" Then
                    SetPropertyFromLimlFileString(i, xpiter.Current.GetAttribute(PropName(i), ""))
                    ' In version 7 files, as soon as Cc is read, Cd is set to the same native
                    ' value through Prop.
                    If fileFormatVersion = 7 And i = MaterialProp.Cc Then
                        Prop(MaterialProp.Cd) = Prop(MaterialProp.Cc)
                    End If
                End If
            Next

            ' Legacy geometric types are recognised from the raw type attribute, because
            ' TypeFromNameGeo returns NoType for them. A parallel-plates gap width becomes the
            ' plate thickness, which is the FirstGeometric slot. The two tapered types become
            ' UniformGeneralSection with a message, and no extra values are derived for them.
            If fileFormatVersion = 7 Then

                ' convert parallelplates to a plate
                If xpiter.Current.GetAttribute("type", "").ToUpper = "PARALLELPLATES" Then
                    GeometricType = GeometricPropertiesType.Plate
                    If xpiter.Current.GetAttribute("gapwidth", "") <> "" Then
                        ' ValDbl reads a bare number without unit handling, and Prop stores it as
                        ' a native value.
                        Prop(MaterialProp.FirstGeometric) = ValDbl(xpiter.Current.GetAttribute("gapwidth", ""))
                    End If
                End If

                ' convert TaperedCircularTube to UniformGeneralSection
                If xpiter.Current.GetAttribute("type", "").ToUpper = "TAPEREDCIRCULARTUBE" Then
                    FileReadError("Tapered circular tube material type is no longer supported. It will be converted to a general section shape.")
                    GeometricType = GeometricPropertiesType.UniformGeneralSection
                End If

                ' convert TaperedGeneralSection to UniformGeneralSection
                If xpiter.Current.GetAttribute("type", "").ToUpper = "TAPEREDGENERALSECTION" Then
                    FileReadError("Tapered general section material type is no longer supported. It will be converted to a general section shape.")
                    GeometricType = GeometricPropertiesType.UniformGeneralSection
                End If

            End If

            ' Returns to mat so that the later MoveToChild calls search mat's children.
            xpiter.Current.MoveToParent()

        End If

        ' for electrostatic analysis without geometric data, assume plate
        ' version 7 only
        If fileFormatVersion = 7 AndAlso (analysisType = AnalysisTypeType.ElectroStatic2D Or analysisType = AnalysisTypeType.PotentialFlow2D) Then
            ' Version 7 electrostatic and 2D potential-flow models get a plate type only if no
            ' geometric type was read.
            If GeometricType = GeometricPropertiesType.NoType Then
                GeometricType = GeometricPropertiesType.Plate
            End If
            ' The thickness is forced to 1 whenever this branch runs, even if the geometric
            ' element supplied a thickness.
            Prop(MaterialProp.FirstGeometric) = 1
        End If

        ' Both flags start False and record whether the preload and damping-coefficient attributes
        ' were present in the mechanical element.
        Dim hasPreload, hasDampingCoefficient As Boolean
        Dim typeName As String
        Dim layerNum As Integer
        Dim q11, q12, q22 As Double

        If xpiter.Current.MoveToChild("mechanical", "") Then
            ' read "mech" node
            ' type
            typeName = xpiter.Current.GetAttribute("type", "")
            ' typeName keeps the raw attribute, so the version 7 checks below can recognise legacy
            ' names that TypeFromNameMech maps to NoType.
            MechanicalType = TypeFromNameMech(typeName)

            ' properties
            For i As Integer = 39 To 86
                ' Mechanical IDs 39 to 86, the same range the writer uses. Finding LastMechanical
                ' (attribute preload) or DampingCoefficient sets the matching flag.
                If xpiter.Current.GetAttribute(PropName(i), "") <> "" Then
                    SetPropertyFromLimlFileString(i, xpiter.Current.GetAttribute(PropName(i), ""))
                    If i = MaterialProp.LastMechanical Then
                        hasPreload = True
                    End If
                    If i = MaterialProp.DampingCoefficient Then
                        hasDampingCoefficient = True
                    End If
                End If
            Next
            ' Unless a damping coefficient is present, the preload value is replaced by a 0 or 1
            ' flag. CInt(True) is -1 in Visual Basic, so a present preload gives -(-1) = 1 and an
            ' absent one gives 0. Example: preload "5" with no damping coefficient is stored as 1.
            ' With a damping coefficient, the parsed 5 is kept, and an absent preload stays
            ' absent.
            If Not hasDampingCoefficient Then
                Prop(MaterialProp.LastMechanical) = -CInt(hasPreload)
            End If

            ' read material layer data
            If fileFormatVersion = 7 Then

                ' read material layer data
                'legacy files only
                'record sublayer data
                If xpiter.Current.MoveToChild("layer", "") Then
                    ' Version 7 layer elements are numbered from 1 in document order.
                    ' UserLayerValue raises NumberOfLayers to the last layer number read.
                    layerNum = 1
                    Do
                        UserLayerValue(LayerPropertyId.Thickness, layerNum) = ValDbl(xpiter.Current.GetAttribute("thickness", ""))
                        ' Thickness is taken as a bare number with ValDbl, while the angle goes
                        ' through LaminateAngleUnit's parser.
                        UserLayerValue(LayerPropertyId.Angle, layerNum) = LaminateAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("angle", ""), True)
                        layerNum += 1
                    Loop While xpiter.Current.MoveToNext("layer", "")
                    ' Steps back from the last layer element to the mechanical element.
                    xpiter.Current.MoveToParent()
                End If

                'convert 9 and 10 orthotropic types to general orthotropic
                If typeName.ToUpper = "ORTHOTROPICPLATE" Or typeName.ToUpper = "ORTHOTROPICSOLID" Then
                    ' Both legacy orthotropic names become the single Orthotropic type; otherwise
                    ' they would stay NoType from TypeFromNameMech.
                    MechanicalType = MechanicalPropertiesType.Orthotropic
                End If

                ' convert SandwichPlate to none
                If typeName.ToUpper = "SANDWICHPLATE" Then
                    ' Only a message is raised. MechanicalType stays NoType, though any properties
                    ' read in the ID loop above remain stored.
                    FileReadError("Sandwich plate material type is no longer supported. It will be converted to no mechanical material type in the loaded model.")
                End If

                ' convert HollowPlate to none
                If typeName.ToUpper = "HOLLOWPLATE" Then
                    ' As with the sandwich plate, only a message is raised and the type stays
                    ' NoType.
                    FileReadError("Hollow plate material type is no longer supported. It will be converted to no mechanical material type in the loaded model.")
                End If

                'convert laminate 9 to 11
                If typeName.ToUpper = "LAMINATE9" Then
                    ' Laminate 9 keeps fibre and matrix constants on the mechanical element
                    ' itself. They are first combined by weighted mixture rules into compliances,
                    ' then into orthotropic layer constants. The same result is written to every
                    ' layer already read, 1 to NumberOfLayers; with no layer elements the loop
                    ' body never runs.
                    MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 9 material type is no longer supported. It will be converted to the new laminate representation.")
                    'first convert 9 to 10
                    Dim volumeRatio As Double = ValDbl(xpiter.Current.GetAttribute("volumeratio", ""))
                    Dim chi As Double = 1 - volumeRatio
                    ' s11 is the inverse of the weighted sum of the longitudinal moduli. With
                    ' fibre 200, matrix 5 and volumeRatio 0.6, s11 = 1/(0.6*200 + 0.4*5) = 1/122.
                    Dim s11 As Double = 1 / (volumeRatio * ValDbl(xpiter.Current.GetAttribute("youngsmodulusfiberlong", "")) + chi * ValDbl(xpiter.Current.GetAttribute("youngsmodulusmatrix1", "")))
                    Dim s12 As Double = -(volumeRatio * ValDbl(xpiter.Current.GetAttribute("poissonratiofiber", "")) + chi * ValDbl(xpiter.Current.GetAttribute("poissionratiomatrix", ""))) * s11
                    Dim s22Prime As Double = volumeRatio / ValDbl(xpiter.Current.GetAttribute("youngsmodulusfibertrans", "")) + chi / ValDbl(xpiter.Current.GetAttribute("youngsmodulusmatrix2", ""))
                    Dim s22 As Double = 1 / (volumeRatio * ValDbl(xpiter.Current.GetAttribute("youngsmodulusfibertrans", "")) + chi * ValDbl(xpiter.Current.GetAttribute("youngsmodulusmatrix2", "")))
                    ' s22Prime weights the transverse compliances, s22 inverts the weighted
                    ' transverse moduli, and sPrime22 moves from s22Prime toward s22 by the weight
                    ' 0.2 + 0.4*volumeRatio. At volumeRatio 0.6 that weight is 0.44.
                    Dim sPrime22 As Double = s22Prime - (0.2 + 0.4 * volumeRatio) * (s22Prime - s22)
                    Dim ssmall66Prime As Double = volumeRatio / ValDbl(xpiter.Current.GetAttribute("shearmodulusfiber", "")) + chi / ValDbl(xpiter.Current.GetAttribute("shearmodulusmatrix", ""))
                    Dim ssmall66 As Double = 1 / (volumeRatio * ValDbl(xpiter.Current.GetAttribute("shearmodulusfiber", "")) + chi * ValDbl(xpiter.Current.GetAttribute("shearmodulusmatrix", "")))
                    ' The shear compliance is blended the same way, with weight 0.4 +
                    ' 0.4*volumeRatio, which is 0.64 at volumeRatio 0.6.
                    Dim ssmallPrime66 As Double = ssmall66Prime - (0.4 + 0.4 * volumeRatio) * (ssmall66Prime - ssmall66)
                    Dim s11Bar As Double, nu12Bar As Double, nu21Bar As Double
                    'now convert 10 to 11
                    s11Bar = s11 * sPrime22 - s12 ^ 2
                    nu12Bar = -s12 / s11
                    nu21Bar = -s12 / sPrime22
                    For layerNum = 1 To NumberOfLayers
                        ' Since nu12Bar = -s12/s11, the numerator equals s11Bar/s11, so E1
                        ' simplifies to 1/s11 (122 in the example above). Likewise E2 equals
                        ' 1/sPrime22.
                        UserLayerValue(LayerPropertyId.E1, layerNum) = (sPrime22 + s12 * nu12Bar) / s11Bar
                        UserLayerValue(LayerPropertyId.E2, layerNum) = (s11 + s12 * nu21Bar) / s11Bar
                        UserLayerValue(LayerPropertyId.Nu12, layerNum) = nu12Bar
                        UserLayerValue(LayerPropertyId.G12, layerNum) = 1 / ssmallPrime66
                        ' G23 and G31 are taken directly from the g44 and g55 attributes on the
                        ' mechanical element.
                        UserLayerValue(LayerPropertyId.G23, layerNum) = ValDbl(xpiter.Current.GetAttribute("g44", ""))
                        UserLayerValue(LayerPropertyId.G31, layerNum) = ValDbl(xpiter.Current.GetAttribute("g55", ""))
                    Next layerNum
                End If

                'Convert Laminate using 10 data to Laminate 11
                If typeName.ToUpper = "LAMINATE10" Then
                    ' Laminate 10 constants are read once from the mechanical element and copied
                    ' unchanged to every layer read earlier.
                    MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 10 material type is no longer supported. It will be converted to the new laminate representation.")

                    For layerNum = 1 To NumberOfLayers
                        UserLayerValue(LayerPropertyId.E1, layerNum) = ValDbl(xpiter.Current.GetAttribute("youngsmodulus11", ""))
                        UserLayerValue(LayerPropertyId.E2, layerNum) = ValDbl(xpiter.Current.GetAttribute("youngsmodulus22", ""))
                        UserLayerValue(LayerPropertyId.Nu12, layerNum) = ValDbl(xpiter.Current.GetAttribute("poissonratio21", ""))
                        UserLayerValue(LayerPropertyId.G12, layerNum) = ValDbl(xpiter.Current.GetAttribute("shearmodulus12", ""))
                        UserLayerValue(LayerPropertyId.G23, layerNum) = ValDbl(xpiter.Current.GetAttribute("shearmodulus23", ""))
                        UserLayerValue(LayerPropertyId.G31, layerNum) = ValDbl(xpiter.Current.GetAttribute("shearmodulus31", ""))
                    Next layerNum
                End If

                'Convert Laminate using 11 data to Laminate 11 without monoclinic terms
                If typeName.ToUpper = "LAMINATE11" Then
                    ' Laminate 11 layers carry reduced stiffness terms. This loop walks the same
                    ' layer elements that the common version 7 loop already read for thickness and
                    ' angle, again starting at layer 1, so the two sets of values line up. q16 and
                    ' q26 are not read.
                    MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 11 material type is no longer supported. It will be converted to the new laminate representation.")

                    'record sublayer data
                    If xpiter.Current.MoveToChild("layer", "") Then
                        layerNum = 1
                        Do
                            q11 = ValDbl(xpiter.Current.GetAttribute("q11", ""))
                            q12 = ValDbl(xpiter.Current.GetAttribute("q12", ""))
                            q22 = ValDbl(xpiter.Current.GetAttribute("q22", ""))
                            ' Inverts the stiffness block: E1 = q11 - q12²/q22, E2 = q22 -
                            ' q12²/q11, Nu12 = q12/q22. Example: q11 100, q12 20, q22 50 gives E1
                            ' 92, E2 46 and Nu12 0.4. The version 7 writer turns these back into
                            ' the same q values.
                            UserLayerValue(LayerPropertyId.E1, layerNum) = q11 - q12 ^ 2 / q22
                            UserLayerValue(LayerPropertyId.E2, layerNum) = q22 - q12 ^ 2 / q11
                            UserLayerValue(LayerPropertyId.Nu12, layerNum) = q12 / q22
                            UserLayerValue(LayerPropertyId.G12, layerNum) = ValDbl(xpiter.Current.GetAttribute("q66", ""))
                            UserLayerValue(LayerPropertyId.G23, layerNum) = ValDbl(xpiter.Current.GetAttribute("q44", ""))
                            UserLayerValue(LayerPropertyId.G31, layerNum) = ValDbl(xpiter.Current.GetAttribute("q55", ""))
                            layerNum += 1
                        Loop While xpiter.Current.MoveToNext("layer", "")
                        xpiter.Current.MoveToParent()
                    End If
                End If

                ' version7 and below only
                'read young modulus in x direction
                If xpiter.Current.GetAttribute("youngsmodulusx", "") <> "" Then
                    ' Version 7 used x, y, z and 1, 2, 3 attribute names. These blocks copy them
                    ' into the U, V and W properties as plain native numbers through ValDbl,
                    ' overriding anything the ID loop stored in the same slot.
                    Prop(MaterialProp.YoungsModulusU) = ValDbl(xpiter.Current.GetAttribute("youngsmodulusx", ""))
                End If

                ' read young modulus in y direction
                If xpiter.Current.GetAttribute("youngsmodulusy", "") <> "" Then
                    Prop(MaterialProp.YoungsModulusV) = ValDbl(xpiter.Current.GetAttribute("youngsmodulusy", ""))
                End If

                ' read young modulus in z direction
                If xpiter.Current.GetAttribute("youngsmodulusz", "") <> "" Then
                    Prop(MaterialProp.YoungsModulusW) = ValDbl(xpiter.Current.GetAttribute("youngsmodulusz", ""))
                End If

                ' read poisson ratio with respect to u direction strain
                If xpiter.Current.GetAttribute("poissonratio1", "") <> "" Then
                    ' poissonratio1 always maps to UV; poissonratio2 is read only for the
                    ' OrthotropicSolid legacy type.
                    Prop(MaterialProp.PoissonRatioUV) = ValDbl(xpiter.Current.GetAttribute("poissonratio1", ""))
                End If

                ' read poisson ratio with respect to v direction strain
                If xpiter.Current.GetAttribute("poissonratio2", "") <> "" AndAlso typeName.ToUpper = "ORTHOTROPICSOLID" Then
                    ' assume "2" is really VW
                    Prop(MaterialProp.PoissonRatioVW) = ValDbl(xpiter.Current.GetAttribute("poissonratio2", ""))
                End If

                ' read poisson ratio with respect to w direction strain
                If xpiter.Current.GetAttribute("poissonratio3", "") <> "" Then
                    Prop(MaterialProp.PoissonRatioWU) = ValDbl(xpiter.Current.GetAttribute("poissonratio3", ""))
                End If

                ' read shear modulus in uv plane
                If xpiter.Current.GetAttribute("shearmodulus1", "") <> "" Then
                    Prop(MaterialProp.ShearModulusUV) = ValDbl(xpiter.Current.GetAttribute("shearmodulus1", ""))
                End If

                ' read shear modulus in vw plane
                If xpiter.Current.GetAttribute("shearmodulus2", "") <> "" Then
                    Prop(MaterialProp.ShearModulusVW) = ValDbl(xpiter.Current.GetAttribute("shearmodulus2", ""))
                End If

                ' read shear modulus in wu plane
                If xpiter.Current.GetAttribute("shearmodulus3", "") <> "" Then
                    Prop(MaterialProp.ShearModulusWU) = ValDbl(xpiter.Current.GetAttribute("shearmodulus3", ""))
                End If

                ' read thermal expansion coefficient in u direction
                If xpiter.Current.GetAttribute("thermalexpansionx", "") <> "" Then
                    Prop(MaterialProp.ThermalExpansionCoeffU) = ValDbl(xpiter.Current.GetAttribute("thermalexpansionx", ""))
                End If

                ' read thermal expansion coefficient in v direction
                If xpiter.Current.GetAttribute("thermalexpansiony", "") <> "" Then
                    Prop(MaterialProp.ThermalExpansionCoeffV) = ValDbl(xpiter.Current.GetAttribute("thermalexpansiony", ""))
                End If

                ' read thermal expansion coefficient in w direction
                If xpiter.Current.GetAttribute("thermalexpansionz", "") <> "" Then
                    Prop(MaterialProp.ThermalExpansionCoeffW) = ValDbl(xpiter.Current.GetAttribute("thermalexpansionz", ""))
                End If

                ' read damping coefficient
                If xpiter.Current.GetAttribute("dampingcoeff", "") <> "" Then
                    ' The legacy dampingcoeff attribute only raises a message and is not stored,
                    ' unlike dampingcoefficient, which the ID loop reads.
                    FileReadError("Damping coefficient is specified but is no longer supported. It will be ignored.")
                End If

                ' read area density
                If analysisType = AnalysisTypeType.HelmholtzMembrane Then
                    ' For Helmholtz membrane models, the area density becomes Density on a plate
                    ' of thickness 1. Density times thickness then equals the area density again,
                    ' and that product is what the version 7 writer emits as areadensity.
                    If xpiter.Current.GetAttribute("areadensity", "") <> "" Then
                        Prop(MaterialProp.Density) = ValDbl(xpiter.Current.GetAttribute("areadensity", ""))
                        If GeometricType = GeometricPropertiesType.NoType Then
                            GeometricType = GeometricPropertiesType.Plate
                        End If
                        Prop(MaterialProp.FirstGeometric) = 1
                    End If
                End If

                ' for "AnisotropicPlate" And "AnisotropicSolid", check that the thermal expansion coefficients
                ' are not present - issue error if they are
                If MechanicalType = MechanicalPropertiesType.AnisotropicPlate Or MechanicalType = MechanicalPropertiesType.AnisotropicSolid Then

                    ' Prop reads absent slots as 0, so only a non-zero expansion coefficient
                    ' triggers this check.
                    If Prop(MaterialProp.ThermalExpansionCoeffU) <> 0 Or Prop(MaterialProp.ThermalExpansionCoeffV) <> 0 Or Prop(MaterialProp.ThermalExpansionCoeffW) <> 0 Then
                        FileReadError("A thermal expansion coefficient is specified in an anisotropic material. Thermal expansion is no longer supported for anisotropic materials and these properties will be ignored. You can use orthotropic material for thermal strain.")
                        ' When triggered, the directional moduli and Poisson ratios are removed
                        ' along with the expansion coefficients, not just the coefficients.
                        RemoveProp(MaterialProp.YoungsModulusU)
                        RemoveProp(MaterialProp.YoungsModulusV)
                        RemoveProp(MaterialProp.YoungsModulusW)
                        RemoveProp(MaterialProp.PoissonRatioUV)
                        RemoveProp(MaterialProp.PoissonRatioVW)
                        RemoveProp(MaterialProp.PoissonRatioWU)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffU)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffV)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffW)
                    End If

                End If

            ElseIf fileFormatVersion = 8 Then ' system version = 8

                ' Version 8 layers carry units. The current laminate units are kept in temporary
                ' copies, and the laminate units are then re-parsed from the first layer's
                ' strings, so the stored table takes those units. Each layer value is parsed
                ' through the matching temporary unit and converted from it into the laminate unit
                ' before it is stored.
                If xpiter.Current.MoveToChild("layer", "") Then

                    'compute and set laminate unit class defaults
                    Dim tempUnit As UnitClass = LaminateLengthUnit.DeepCopy
                    Dim tempAngleUnit As UnitClass = LaminateAngleUnit.DeepCopy
                    Dim tempPressureUnit As UnitClass = LaminatePressureUnit.DeepCopy

                    'setup ComputeDefaults
                    LaminateLengthUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("thickness", ""), False)
                    LaminateAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("angle", ""), True)
                    ' All five modulus rows share the pressure unit set from the first layer's
                    ' youngsmodulus1 string.
                    LaminatePressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("youngsmodulus1", ""), False)

                    layerNum = 1
                    Dim value As Double
                    Do
                        'read material layer data
                        value = tempUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("thickness", ""), False)
                        UserLayerValue(LayerPropertyId.Thickness, layerNum) = tempUnit.ConvertToOther(value, LaminateLengthUnit)
                        value = tempAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("angle", ""), True)
                        UserLayerValue(LayerPropertyId.Angle, layerNum) = tempAngleUnit.ConvertToOther(value, LaminateAngleUnit)
                        value = tempPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("youngsmodulus1", ""), False)
                        UserLayerValue(LayerPropertyId.E1, layerNum) = tempPressureUnit.ConvertToOther(value, LaminatePressureUnit)

                        value = tempPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("youngsmodulus2", ""), False)
                        UserLayerValue(LayerPropertyId.E2, layerNum) = tempPressureUnit.ConvertToOther(value, LaminatePressureUnit)

                        ' Nu12 has no unit, so it is read with ValDbl and stored as is.
                        value = ValDbl(xpiter.Current.GetAttribute("poissonratio12", ""))
                        UserLayerValue(LayerPropertyId.Nu12, layerNum) = value

                        value = tempPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("shearmodulus12", ""), False)
                        UserLayerValue(LayerPropertyId.G12, layerNum) = tempPressureUnit.ConvertToOther(value, LaminatePressureUnit)

                        value = tempPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("shearmodulus23", ""), False)
                        UserLayerValue(LayerPropertyId.G23, layerNum) = tempPressureUnit.ConvertToOther(value, LaminatePressureUnit)

                        value = tempPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("shearmodulus31", ""), False)
                        UserLayerValue(LayerPropertyId.G31, layerNum) = tempPressureUnit.ConvertToOther(value, LaminatePressureUnit)

                        layerNum += 1
                    Loop While xpiter.Current.MoveToNext("layer", "")
                    xpiter.Current.MoveToParent()
                End If

            End If

            ' Leaves the mechanical element.
            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild("thermal", "") Then
            ThermalType = TypeFromNameTherm(xpiter.Current.GetAttribute("type", ""))

            ' Thermal IDs 104 to 108, matching the range the writer uses.
            For i As Integer = 104 To 108
                If xpiter.Current.GetAttribute(PropName(i), "") <> "" Then
                    SetPropertyFromLimlFileString(i, xpiter.Current.GetAttribute(PropName(i), ""))
                End If
            Next i

            If fileFormatVersion = 7 Then
                ' version 7 only
                'read thermal conductivity in x direction
                If xpiter.Current.GetAttribute("thermalconductivityx", "") <> "" Then
                    ' Legacy x and y conductivities go to the U and V slots.
                    Prop(MaterialProp.ThermalConductivityU) = ValDbl(xpiter.Current.GetAttribute("thermalconductivityx", ""))
                End If

                ' read thermal conductivity in y direction
                If xpiter.Current.GetAttribute("thermalconductivityy", "") <> "" Then
                    Prop(MaterialProp.ThermalConductivityV) = ValDbl(xpiter.Current.GetAttribute("thermalconductivityy", ""))
                End If

                ' read thermal conductivity in z direction
                If xpiter.Current.GetAttribute("thermalconductivityz", "") <> "" Then
                    ' thermalconductivityz goes to LastThermal, whose current attribute name from
                    ' PropName is thermalconductivityw.
                    Prop(MaterialProp.LastThermal) = ValDbl(xpiter.Current.GetAttribute("thermalconductivityz", ""))
                End If
            End If

            ' read temperature dependent data
            ' specific heat
            TemperatureDependentSpecificHeat.ReadLimlFile(xpiter, "specificheat", convertTemperatures)

            ' thermal conductivity
            TemperatureDependentThermalConductivity.ReadLimlFile(xpiter, "thermalconductivity", convertTemperatures)

            ' Both temperature tables are read while the iterator sits on the thermal element;
            ' only afterwards does it return to mat.
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("fluid", "") Then
            ' read fluid node
            ' type
            FluidType = TypeFromNameFluid(xpiter.Current.GetAttribute("type", ""))
            ' An orthotropic fluid is dropped. The fluid type becomes NoType and ThermalType
            ' becomes OrthotropicLocal, replacing whatever the thermal element supplied, because
            ' the thermal element has already been read.
            If FluidType = FluidPropertiesType.Orthotropic Then
                FileReadError("Fluid material type ""Orthotropic"" is no longer supported.")
                FluidType = FluidPropertiesType.NoType
                ThermalType = ThermalPropertiesType.OrthotropicLocal
            End If

            ' properties
            For i As Integer = 111 To 120
                If xpiter.Current.GetAttribute(PropName(i), "") <> "" Then
                    Dim Value As Double
                    Value = ValDbl(xpiter.Current.GetAttribute(PropName(i), ""))
                    ' IDs 111 to 114 are never stored, and a message appears only when their value
                    ' differs from 1: a value of 1.0 is dropped silently, while 2 produces a
                    ' message. ID 115 is always reported and dropped, and IDs 116 to 120 are
                    ' parsed into their slots.
                    If i = 111 Or i = 112 Or i = 113 Or i = 114 Then
                        If Value <> 1.0 Then
                            FileReadError("Fluid material property " & PropName(i) & " is no longer supported.")
                        End If
                    Else
                        If i = 115 Then
                            FileReadError("Fluid material property " & PropName(i) & " is no longer supported.")
                        Else
                            SetPropertyFromLimlFileString(i, xpiter.Current.GetAttribute(PropName(i), ""))
                        End If
                    End If
                End If
            Next

            'version 7 only
            If fileFormatVersion = 7 Then

                'determine if the fluid has a yield stress or if it is Newtonian
                If FluidType = FluidPropertiesType.Isotropic Then
                    ' A version 7 isotropic fluid is classified by which properties are present,
                    ' not by their values. Call Viscosity V, and CriticalStress, ConsistenceFactor
                    ' or Exponentn N. N without V gives HerschelBulkley, V without N gives
                    ' Newtonian, neither gives NoType. Both give HerschelBulkley for
                    ' NonNewtonianVelocity analyses and Newtonian otherwise.
                    If Not HasProp(MaterialProp.Viscosity) And (HasProp(MaterialProp.CriticalStress) Or HasProp(MaterialProp.ConsistenceFactor) _
                    Or HasProp(MaterialProp.Exponentn)) Then
                        FluidType = FluidPropertiesType.HerschelBulkley
                    ElseIf HasProp(MaterialProp.Viscosity) And Not (HasProp(MaterialProp.CriticalStress) Or HasProp(MaterialProp.ConsistenceFactor) _
                    Or HasProp(MaterialProp.Exponentn)) Then
                        FluidType = FluidPropertiesType.Newtonian
                    ElseIf Not (HasProp(MaterialProp.CriticalStress) Or HasProp(MaterialProp.ConsistenceFactor) _
                    Or HasProp(MaterialProp.Exponentn)) Then
                        FluidType = FluidPropertiesType.NoType
                    ElseIf HasProp(MaterialProp.Viscosity) And (HasProp(MaterialProp.CriticalStress) Or HasProp(MaterialProp.ConsistenceFactor) _
                    Or HasProp(MaterialProp.Exponentn)) Then
                        ' this test is different for nonnewtonian velocity vs material manager
                        If analysisType = AnalysisTypeType.NonNewtonianVelocity Then
                            FluidType = FluidPropertiesType.HerschelBulkley
                        Else
                            FluidType = FluidPropertiesType.Newtonian
                        End If
                    Else
                        Throw New Exception("E909808")
                    End If

                    'convert kinematic viscosity to dynamic viscosity
                    If FluidType = FluidPropertiesType.Newtonian Then
                        ' For Newtonian fluids, the viscosity moves into LastFluid (attribute
                        ' dynamicviscosity). Navier-Stokes analyses treat the old value as
                        ' kinematic and multiply by density, e.g. 1e-6 × 1000 = 1e-3; an absent
                        ' density reads as 0 and gives 0. Other analyses copy the value as is, and
                        ' the Viscosity slot is removed afterwards.
                        If analysisType = AnalysisTypeType.NavierStokes2D Or analysisType = AnalysisTypeType.NavierStokesAxi Then
                            Prop(MaterialProp.LastFluid) = Prop(MaterialProp.Viscosity) * Prop(MaterialProp.Density)
                            FileReadError("Kinematic viscosity is not longer supported. It has been converted to dynamic viscosity by multiplying by density.")
                        Else
                            Prop(MaterialProp.LastFluid) = Prop(MaterialProp.Viscosity)
                        End If
                        ' remove viscosity after conversion
                        RemoveProp(MaterialProp.Viscosity)
                    End If

                End If


            End If

            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("em", "") Then
            ' read "em" node
            ' type
            EMType = TypeFromNameEM(xpiter.Current.GetAttribute("type", ""))

            ' properties
            For i As Integer = 121 To 133
                ' EM IDs 121 to 133, matching the range the writer uses.
                If xpiter.Current.GetAttribute(PropName(i), "") <> "" Then
                    SetPropertyFromLimlFileString(i, xpiter.Current.GetAttribute(PropName(i), ""))
                End If
            Next

            ' Legacy x, y and z names map to the U, V and W slots.
            If fileFormatVersion = 7 Then
                ' version 7 only
                'read permitivitty in x direction
                If xpiter.Current.GetAttribute("permittivityx", "") <> "" Then
                    Prop(MaterialProp.PermittivityU) = ValDbl(xpiter.Current.GetAttribute("permittivityx", ""))
                End If

                ' read permitivitty in y direction
                If xpiter.Current.GetAttribute("permittivityy", "") <> "" Then
                    Prop(MaterialProp.PermittivityV) = ValDbl(xpiter.Current.GetAttribute("permittivityy", ""))
                End If

                ' read permitivitty in z direction
                If xpiter.Current.GetAttribute("permittivityz", "") <> "" Then
                    Prop(MaterialProp.PermittivityW) = ValDbl(xpiter.Current.GetAttribute("permittivityz", ""))
                End If

                'read conductivity in x direction
                If xpiter.Current.GetAttribute("conductivityx", "") <> "" Then
                    Prop(MaterialProp.ConductivityU) = ValDbl(xpiter.Current.GetAttribute("conductivityx", ""))
                End If

                ' read conductivity in y direction
                If xpiter.Current.GetAttribute("conductivityy", "") <> "" Then
                    Prop(MaterialProp.ConductivityV) = ValDbl(xpiter.Current.GetAttribute("conductivityy", ""))
                End If

                ' read conductivity in z direction
                If xpiter.Current.GetAttribute("conductivityz", "") <> "" Then
                    Prop(MaterialProp.ConductivityW) = ValDbl(xpiter.Current.GetAttribute("conductivityz", ""))
                End If

                'read permeability in x direction
                If xpiter.Current.GetAttribute("permeabilityx", "") <> "" Then
                    Prop(MaterialProp.PermeabilityU) = ValDbl(xpiter.Current.GetAttribute("permeabilityx", ""))
                End If

                ' read permeability in y direction
                If xpiter.Current.GetAttribute("permeabilityy", "") <> "" Then
                    Prop(MaterialProp.PermeabilityV) = ValDbl(xpiter.Current.GetAttribute("permeabilityy", ""))
                End If

                ' read permeability in z direction
                If xpiter.Current.GetAttribute("permeabilityz", "") <> "" Then
                    ' permeabilityz goes to LastEM, whose current attribute name is permeabilityw.
                    Prop(MaterialProp.LastEM) = ValDbl(xpiter.Current.GetAttribute("permeabilityz", ""))
                End If

            End If

            xpiter.Current.MoveToParent()

        End If
    End Sub

    ''' <summary>
    ''' Writes one mat element with child elements for each category whose type is not NoType. For
    ''' version 7, values are written as plain native numbers through Prop, and several attributes
    ''' are renamed or recomputed into the old forms. For version 8, each property is written with
    ''' its ValueWithUnit's ToString. Writer is passed ByRef but never reassigned here.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal matID As Integer, ByVal analysisType As AnalysisTypeType, ByVal fileFormatVersion As LimlFormatVersion)
        Dim i As Integer, PropertyTypeName As String
        Dim OutputName As String

        Writer.WriteStartElement("mat")

        If fileFormatVersion = LimlFormatVersion.v7 Then
            ' The material ID is emitted only for version 7.
            Writer.WriteAttributeString("mid", "", matID)
        End If
        Writer.WriteAttributeString("name", "", Name)

        'write mat data
        If GeometricType <> GeometricPropertiesType.NoType Then
            ' Geometric IDs 2 to 34, the same range the reader walks.
            Writer.WriteStartElement("geometric")

            ' type attribute
            PropertyTypeName = GetTypeNameGeo()
            Writer.WriteAttributeString("type", "", PropertyTypeName)

            ' properties
            For i = 2 To 34
                ' Absent properties are skipped, so they remain absent when the file is read back.
                If HasProp(i) Then
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        ' Version 7 receives the native number, while version 8 receives the
                        ' value's own string form.
                        Writer.WriteAttributeString(PropName(i), "", Prop(i))
                    Else
                        Writer.WriteAttributeString(PropName(i), "", Properties(i).ToString)
                    End If
                End If
            Next

            Writer.WriteEndElement()

        End If

        If MechanicalType <> MechanicalPropertiesType.NoType Then
            Writer.WriteStartElement("mechanical")

            ' type attribute
            PropertyTypeName = GetTypeNameMech()

            ' Version 7 has no plain Orthotropic or Laminate type. Orthotropic is written as
            ' OrthotropicPlate for Static2D and as OrthotropicSolid otherwise; the reader maps
            ' both back to Orthotropic.
            If fileFormatVersion = LimlFormatVersion.v7 Then

                ' the type Orthotropic no longer explicitly recognized in v.8
                ' To resolve the following questions are needed:
                ' what is the difference between "OrthotropicPlate" and "OrthotropicSolid"?
                ' what is a "laminate" type version 7 file?
                If MechanicalType = MechanicalPropertiesType.Orthotropic Then
                    If analysisType = AnalysisTypeType.Static2D Then
                        PropertyTypeName = "OrthotropicPlate"
                    Else
                        PropertyTypeName = "OrthotropicSolid"
                    End If
                ElseIf MechanicalType = MechanicalPropertiesType.Laminate Then
                    ' The version 7 reader rebuilds E1, E2 and Nu12 for Laminate11 from the q
                    ' terms written further down.
                    PropertyTypeName = "Laminate11" 'default to 11 as there's no way to determine the difference between 9 and 10.
                End If
            End If

            Writer.WriteAttributeString("type", "", PropertyTypeName)

            ' properties
            For i = 39 To 86
                If HasProp(i) Then
                    OutputName = PropName(i)
                    If fileFormatVersion = LimlFormatVersion.v7 Then

                        'change these names to x instead of u
                        Select Case i
                            ' Maps the U, V and W names back to the version 7 x, y, z and 1, 2, 3
                            ' names, reversing the reader's legacy blocks.
                            Case MaterialProp.YoungsModulusU
                                OutputName = "youngsmodulusx"
                            Case MaterialProp.YoungsModulusV
                                OutputName = "youngsmodulusy"
                            Case MaterialProp.YoungsModulusW
                                OutputName = "youngsmodulusz"
                            Case MaterialProp.PoissonRatioUV
                                OutputName = "poissonratio1"
                                ' For Static2D, a second ratio is derived as nuUV × Ev / Eu and
                                ' written as poissonratio2. For example, 0.3 × 100 / 200 = 0.15.
                                If analysisType = AnalysisTypeType.Static2D Then
                                    'insert extra properties for v.7 backwards compatibility
                                    Writer.WriteAttributeString("poissonratio2", "", Prop(MaterialProp.PoissonRatioUV) * Prop(MaterialProp.YoungsModulusV) / Prop(MaterialProp.YoungsModulusU))
                                End If
                            Case MaterialProp.PoissonRatioVW
                                OutputName = "poissonratio2"
                            Case MaterialProp.PoissonRatioWU
                                OutputName = "poissonratio3"
                            Case MaterialProp.ShearModulusUV
                                OutputName = "shearmodulus1"
                            Case MaterialProp.ShearModulusVW
                                OutputName = "shearmodulus2"
                            Case MaterialProp.ShearModulusWU
                                OutputName = "shearmodulus3"
                            Case MaterialProp.ThermalExpansionCoeffU
                                OutputName = "thermalexpansionx"
                            Case MaterialProp.ThermalExpansionCoeffV
                                OutputName = "thermalexpansiony"
                            Case MaterialProp.ThermalExpansionCoeffW
                                OutputName = "thermalexpansionz"
                            ' Density is still written under its own name. When a thickness is
                            ' present, areadensity = density × thickness is written as well, e.g.
                            ' 7800 × 0.002 = 15.6.
                            Case MaterialProp.Density
                                'Area Density computation, density*thickness,
                                If HasProp(MaterialProp.FirstGeometric) Then
                                    Writer.WriteAttributeString("areadensity", "", Prop(MaterialProp.Density) * Prop(MaterialProp.FirstGeometric))
                                End If
                        End Select

                        ' Not Flagged as Preload?
                        ' in v.7 a value of zero for "preload" means not flaged, and doesn't get written out
                        ' the undefined value corresponds to v.7 not flagged (0)
                        If i <> MaterialProp.LastMechanical OrElse Prop(MaterialProp.LastMechanical) <> 0 Then
                            ' This pairs with the reader, which turns a present preload into 1 and
                            ' an absent one into 0 when there is no damping coefficient.
                            Writer.WriteAttributeString(OutputName, "", Prop(i))
                        End If
                    Else
                        ' Version 8 writes each present property's ToString under its PropName,
                        ' with no renaming.
                        Writer.WriteAttributeString(OutputName, "", Properties(i).ToString)
                    End If
                End If
            Next

            ' Layer elements are written only for Laminate materials, in the form the target
            ' version expects.
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                Dim tmpLayerNum As Integer
                If fileFormatVersion = LimlFormatVersion.v7 Then
                    'write layers for laminate
                    '9-->10 code from the MaterialForm--------------------------
                    'version 7 lamiante 9 conversion program
                    Dim torsionalRigidity As Double 'scratchProduct
                    For tmpLayerNum = 1 To NumberOfLayers
                        ' With d = 1 - Nu12² × E2 / E1, the reduced stiffnesses are q11 = E1/d,
                        ' q12 = Nu12 × E2/d and q22 = E2/d. Example: E1 92, E2 46, Nu12 0.4 gives
                        ' d = 0.92, and q11 100, q12 20, q22 50, matching the reader's Laminate11
                        ' inversion.
                        torsionalRigidity = 1 - LayerNu12(tmpLayerNum) ^ 2 _
                        * LayerE2(tmpLayerNum) / LayerE1(tmpLayerNum)
                        Writer.WriteStartElement("layer")
                        Writer.WriteAttributeString("thickness", Thickness(tmpLayerNum))
                        ' Thickness is written in native units. The native angle is multiplied by
                        ' 180/π, which turns a radian value into degrees.
                        Writer.WriteAttributeString("angle", FibreAngle(tmpLayerNum) * 180 / Math.PI)
                        Writer.WriteAttributeString("q11", LayerE1(tmpLayerNum) / torsionalRigidity)
                        Writer.WriteAttributeString("q12", LayerNu12(tmpLayerNum) * LayerE2(tmpLayerNum) / torsionalRigidity)
                        ' q16 and q26 are always written as 0; the reader ignores them.
                        Writer.WriteAttributeString("q16", 0)
                        Writer.WriteAttributeString("q22", LayerE2(tmpLayerNum) / torsionalRigidity)
                        Writer.WriteAttributeString("q26", 0)
                        Writer.WriteAttributeString("q44", LayerG23(tmpLayerNum))
                        Writer.WriteAttributeString("q55", LayerG31(tmpLayerNum))
                        Writer.WriteAttributeString("q66", LayerG12(tmpLayerNum))
                        Writer.WriteEndElement()
                    Next tmpLayerNum
                     '--------------------------------------------------------------------------------------

                ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
                    ' Version 8 layers are written from the stored user-unit values through
                    ' MakeString, so each value carries its laminate unit.
                    For tmpLayerNum = 1 To NumberOfLayers
                        Writer.WriteStartElement("layer")
                        Writer.WriteAttributeString("thickness", LaminateLengthUnit.MakeString(UserLayerData(LayerPropertyId.Thickness, tmpLayerNum), ""))
                        Writer.WriteAttributeString("angle", LaminateAngleUnit.MakeString(UserLayerData(LayerPropertyId.Angle, tmpLayerNum), ""))
                        Writer.WriteAttributeString("youngsmodulus1", LaminatePressureUnit.MakeString(UserLayerData(LayerPropertyId.E1, tmpLayerNum), ""))
                        Writer.WriteAttributeString("youngsmodulus2", LaminatePressureUnit.MakeString(UserLayerData(LayerPropertyId.E2, tmpLayerNum), ""))
                        ' Nu12 has no unit and is written as a bare number.
                        Writer.WriteAttributeString("poissonratio12", UserLayerData(LayerPropertyId.Nu12, tmpLayerNum))
                        Writer.WriteAttributeString("shearmodulus12", LaminatePressureUnit.MakeString(UserLayerData(LayerPropertyId.G12, tmpLayerNum), ""))
                        Writer.WriteAttributeString("shearmodulus23", LaminatePressureUnit.MakeString(UserLayerData(LayerPropertyId.G23, tmpLayerNum), ""))
                        Writer.WriteAttributeString("shearmodulus31", LaminatePressureUnit.MakeString(UserLayerData(LayerPropertyId.G31, tmpLayerNum), ""))
                        Writer.WriteEndElement()
                    Next tmpLayerNum
                End If
            End If
            Writer.WriteEndElement()

        End If

        ' Thermal IDs 104 to 108, followed by the two temperature tables.
        If ThermalType <> ThermalPropertiesType.NoType Then
            Writer.WriteStartElement("thermal")

            ' type attribute
            PropertyTypeName = GetTypeNameTherm()
            Writer.WriteAttributeString("type", "", PropertyTypeName)

            ' properties
            For i = 104 To 108
                If HasProp(i) Then
                    OutputName = PropName(i)
                    ' Version 7 uses x, y, z names for the directional conductivities, with
                    ' LastThermal written as thermalconductivityz.
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        ' I think it should be "Uu" etc...
                        Select Case i
                            Case MaterialProp.ThermalConductivityU
                                OutputName = "thermalconductivityx"
                            Case MaterialProp.ThermalConductivityV
                                OutputName = "thermalconductivityy"
                            Case MaterialProp.LastThermal
                                OutputName = "thermalconductivityz"
                        End Select

                        Writer.WriteAttributeString(OutputName, "", Prop(i))
                    Else
                        Writer.WriteAttributeString(OutputName, "", Properties(i).ToString)
                    End If
                End If
            Next

            ' SpecificHeat
            TemperatureDependentSpecificHeat.WriteLimlFile(Writer, "specificheat", fileFormatVersion)

            ' ThermalConductivity
            TemperatureDependentThermalConductivity.WriteLimlFile(Writer, "thermalconductivity", fileFormatVersion)

            ' The temperature tables are nested inside thermal, so this closing call must come
            ' after them.
            Writer.WriteEndElement()

        End If

        If FluidType <> FluidPropertiesType.NoType Then
            Writer.WriteStartElement("fluid")

            ' type attribute
            PropertyTypeName = GetTypeNameFluid()

            ' Newtonian and HerschelBulkley are both written as Isotropic for version 7. The
            ' version 7 reader then reclassifies isotropic fluids by which properties are present.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                If (FluidType = FluidPropertiesType.Newtonian Or FluidType = FluidPropertiesType.HerschelBulkley) _
                    Then PropertyTypeName = "Isotropic"
            End If

            Writer.WriteAttributeString("type", "", PropertyTypeName)

            ' properties
            For i = 111 To 120
                If HasProp(i) Then
                    OutputName = PropName(i)
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Dim value As Double = Prop(i)
                        ' ID 120 is written under the legacy name viscosity.
                        If i = 120 Then
                            OutputName = "viscosity"
                            If analysisType = AnalysisTypeType.NavierStokes2D OrElse analysisType = AnalysisTypeType.NavierStokesAxi Then
                                ' convert to kinematic viscosity
                                If NonZero(Prop(MaterialProp.Density)) Then
                                    ' For Navier-Stokes analyses, the dynamic viscosity is divided
                                    ' by density to give kinematic viscosity, e.g. 1e-3 / 1000 =
                                    ' 1e-6. When NonZero rejects the density, 0 is written
                                    ' instead.
                                    value = Prop(MaterialProp.LastFluid) / Prop(MaterialProp.Density)
                                Else
                                    value = 0
                                End If
                            End If
                        End If
                        Writer.WriteAttributeString(OutputName, "", value)
                    Else
                        Writer.WriteAttributeString(OutputName, "", Properties(i).ToString)
                    End If
                End If
            Next

            Writer.WriteEndElement()

        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso (analysisType = AnalysisTypeType.PotentialFlow2D Or analysisType = AnalysisTypeType.PotentialFlow3D) Then

            ' Version 7 potential-flow models with no fluid type still get an isotropic fluid
            ' element with darcy set to 1.
            Writer.WriteStartElement("fluid")
            Writer.WriteAttributeString("type", "", "Isotropic")
            Writer.WriteAttributeString("darcy", "", 1)
            Writer.WriteEndElement()

        End If
        ' EM IDs 121 to 133, with version 7 renaming as in the reader.
        If EMType <> ElectromagneticPropertiesType.NoType Then
            Writer.WriteStartElement("em")

            ' type attribute
            PropertyTypeName = GetTypeNameEM()
            Writer.WriteAttributeString("type", "", PropertyTypeName)

            ' properties
            For i = 121 To 133
                If HasProp(i) Then
                    OutputName = PropName(i)
                    ' Version 7 uses x, y, z names; LastEM is written as permeabilityz.
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case i
                            '  I think it should be "Uu" etc...
                            Case MaterialProp.PermittivityU
                                OutputName = "permittivityx"
                            Case MaterialProp.PermittivityV
                                OutputName = "permittivityy"
                            Case MaterialProp.PermittivityW
                                OutputName = "permittivityz"
                            Case MaterialProp.ConductivityU
                                OutputName = "conductivityx"
                            Case MaterialProp.ConductivityV
                                OutputName = "conductivityy"
                            Case MaterialProp.ConductivityW
                                OutputName = "conductivityz"
                            Case MaterialProp.PermeabilityU
                                OutputName = "permeabilityx"
                            Case MaterialProp.PermeabilityV
                                OutputName = "permeabilityy"
                            Case MaterialProp.LastEM
                                OutputName = "permeabilityz"
                        End Select

                        Writer.WriteAttributeString(OutputName, "", Prop(i))
                    Else
                        Writer.WriteAttributeString(OutputName, "", Properties(i).ToString)
                    End If
                End If
            Next

            Writer.WriteEndElement()
        End If

        Writer.WriteEndElement() 'end of material data

    End Sub

    ''' <summary>
    ''' Matches the name case-insensitively through UCase. A name matching none of the four has no
    ''' Return, so the function yields the enum's default value.
    ''' </summary>
    Private Shared Function TypeFromNameEM(ByVal TypeName As String) As ElectromagneticPropertiesType

        If UCase(TypeName) = "NONE" Then
            Return ElectromagneticPropertiesType.NoType
        ElseIf UCase(TypeName) = "ISOTROPIC" Then
            Return ElectromagneticPropertiesType.Isotropic
        ElseIf UCase(TypeName) = "ORTHOTROPIC" Then
            Return ElectromagneticPropertiesType.Orthotropic
        ElseIf UCase(TypeName) = "EXTENSIVE" Then
            Return ElectromagneticPropertiesType.Extensive
        End If

    End Function

    ''' <summary>
    ''' Case-insensitive match over five names; an unmatched name falls through with no Return and
    ''' yields the enum default.
    ''' </summary>
    Private Shared Function TypeFromNameFluid(ByVal TypeName As String) As FluidPropertiesType

        If UCase(TypeName) = "NONE" Then
            Return FluidPropertiesType.NoType
        ElseIf UCase(TypeName) = "ISOTROPIC" Then
            Return FluidPropertiesType.Isotropic
        ElseIf UCase(TypeName) = "ORTHOTROPIC" Then
            Return FluidPropertiesType.Orthotropic
        ElseIf UCase(TypeName) = "NEWTONIAN" Then
            Return FluidPropertiesType.Newtonian
        ElseIf UCase(TypeName) = "HERSCHELBULKLEY" Then
            Return FluidPropertiesType.HerschelBulkley
        End If

    End Function

    ''' <summary>
    ''' Case-insensitive. Each name is the uppercase form of what GetTypeNameGeo writes, so types
    ''' round-trip. Unknown names, including the legacy parallel-plates and tapered types, give
    ''' NoType, which the version 7 reader then patches.
    ''' </summary>
    Private Shared Function TypeFromNameGeo(ByVal TypeName As String) As GeometricPropertiesType

        Select Case UCase(TypeName)
            Case "NONE"
                Return GeometricPropertiesType.NoType
            Case "PLATE"
                Return GeometricPropertiesType.Plate
            Case "C"
                Return GeometricPropertiesType.CSection
            Case "T"
                Return GeometricPropertiesType.TSection
            Case "L"
                Return GeometricPropertiesType.LSection
            Case "I"
                Return GeometricPropertiesType.ISection
            Case "RECTBAR"
                Return GeometricPropertiesType.RectangularBar
            Case "RECTTUBE"
                Return GeometricPropertiesType.RectangularTube
            Case "CIRCULARBAR"
                Return GeometricPropertiesType.CircularBar
            Case "UNIFORMCIRCULARTUBE"
                Return GeometricPropertiesType.UniformCircularTube
            Case "UNIFORMGENERALSECTION"
                Return GeometricPropertiesType.UniformGeneralSection
            Case Else
                Return GeometricPropertiesType.NoType
        End Select

    End Function

    ''' <summary>
    ''' Both ORTHOTROPIC and ORTHOTROPICLOCAL give OrthotropicLocal. An unmatched name falls off the
    ''' Select with no Return and yields the enum default.
    ''' </summary>
    Private Shared Function TypeFromNameTherm(ByVal TypeName As String) As ThermalPropertiesType

        Select Case UCase(TypeName)

            Case "NONE"
                Return ThermalPropertiesType.NoType
            Case "ISOTROPIC"
                Return ThermalPropertiesType.Isotropic
            Case "ORTHOTROPIC" 'to handle old style files
                Return ThermalPropertiesType.OrthotropicLocal
            Case "TEMPDEPENDENT"
                Return ThermalPropertiesType.TempDependent
            Case "ORTHOTROPICLOCAL"
                Return ThermalPropertiesType.OrthotropicLocal
        End Select

    End Function

    ''' <summary>
    ''' SPRING maps to SpringDamper. Legacy names such as OrthotropicPlate or Laminate9 fall to
    ''' NoType, and the reader's version 7 block handles them by the raw typeName.
    ''' </summary>
    Private Shared Function TypeFromNameMech(ByVal TypeName As String) As MechanicalPropertiesType

        Select Case UCase(TypeName)
            Case "ISOTROPIC"
                Return MechanicalPropertiesType.Isotropic
            Case "ORTHOTROPIC" 'for version 7 & up files
                Return MechanicalPropertiesType.Orthotropic
            Case "ANISOTROPICSOLID"
                Return MechanicalPropertiesType.AnisotropicSolid
            Case "ANISOTROPICPLATE"
                Return MechanicalPropertiesType.AnisotropicPlate
            Case "LAMINATE"
                Return MechanicalPropertiesType.Laminate
            Case "SPRING"
                Return MechanicalPropertiesType.SpringDamper
            Case Else
                Return MechanicalPropertiesType.NoType
        End Select

    End Function

    ''' <summary>
    ''' Inverse of TypeFromNameEM; an enum value outside the four named ones throws.
    ''' </summary>
    Private Function GetTypeNameEM() As String

        Select Case EMType
            Case ElectromagneticPropertiesType.NoType
                Return "None"
            Case ElectromagneticPropertiesType.Isotropic
                Return "Isotropic"
            Case ElectromagneticPropertiesType.Orthotropic
                Return "Orthotropic"
            Case ElectromagneticPropertiesType.Extensive
                Return "Extensive"
            Case Else
                Throw New Exception("E226524")
        End Select

    End Function

    ''' <summary>
    ''' Inverse of TypeFromNameFluid; an unlisted value throws.
    ''' </summary>
    Private Function GetTypeNameFluid() As String

        Select Case FluidType
            Case FluidPropertiesType.NoType
                Return "None"
            Case FluidPropertiesType.Isotropic
                Return "Isotropic"
            Case FluidPropertiesType.Orthotropic
                Return "Orthotropic"
            Case FluidPropertiesType.Newtonian
                Return "Newtonian"
            Case FluidPropertiesType.HerschelBulkley
                Return "HerschelBulkley"
            Case Else
                Throw New Exception("E226524")
        End Select

    End Function

    Private Function GetTypeNameGeo() As String

        Select Case GeometricType
            Case GeometricPropertiesType.NoType
                Return "None"
            Case GeometricPropertiesType.Plate
                Return "Plate"
            Case GeometricPropertiesType.CSection
                Return "C"
            Case GeometricPropertiesType.TSection
                Return "T"
            Case GeometricPropertiesType.LSection
                Return "L"
            Case GeometricPropertiesType.ISection
                Return "I"
            Case GeometricPropertiesType.RectangularBar
                Return "RectBar"
            Case GeometricPropertiesType.RectangularTube
                Return "RectTube"
            Case GeometricPropertiesType.CircularBar
                Return "CircularBar"
            Case GeometricPropertiesType.UniformCircularTube
                Return "UniformCircularTube"
            Case GeometricPropertiesType.UniformGeneralSection
                Return "UniformGeneralSection"
            Case Else
                Throw New Exception("E181312")
        End Select

    End Function

    ''' <summary>
    ''' OrthotropicLocal is written as Orthotropic, which TypeFromNameTherm also accepts, so the
    ''' short name is what files carry.
    ''' </summary>
    Private Function GetTypeNameTherm() As String

        Select Case ThermalType
            Case ThermalPropertiesType.NoType
                Return "None"
            Case ThermalPropertiesType.Isotropic
                Return "Isotropic"
            Case ThermalPropertiesType.TempDependent
                Return "TempDependent"
            Case ThermalPropertiesType.OrthotropicLocal
                Return "Orthotropic"
            Case Else
                Throw New Exception("E226624")
        End Select

    End Function

    ''' <summary>
    ''' Inverse of TypeFromNameMech; Spring for SpringDamper keeps the round trip intact.
    ''' </summary>
    Private Function GetTypeNameMech() As String

        Select Case MechanicalType

            Case MechanicalPropertiesType.NoType
                Return "None"
            Case MechanicalPropertiesType.Isotropic
                Return "Isotropic"
            Case MechanicalPropertiesType.Orthotropic
                Return "Orthotropic"
            Case MechanicalPropertiesType.AnisotropicSolid
                Return "AnisotropicSolid"
            Case MechanicalPropertiesType.AnisotropicPlate
                Return "AnisotropicPlate"
            Case MechanicalPropertiesType.Laminate
                Return "Laminate"
            Case MechanicalPropertiesType.SpringDamper
                Return "Spring"
            Case Else
                Throw New Exception("E235235")
        End Select

    End Function

    ''' <summary>
    ''' Attribute name of each property ID, used for both reading and writing, so changing a name
    ''' changes the file format in both directions. The reader and writer loop over numeric ID
    ''' ranges and call this for every ID in them, so each ID in those ranges needs a case; any
    ''' other ID throws.
    ''' </summary>
    Public Shared Function PropName(ByVal PropertyID As MaterialProp) As String

        Select Case PropertyID
            Case MaterialProp.FirstGeometric
                Return "thickness"
            Case MaterialProp.Ca
                Return "ca"
            Case MaterialProp.Cb
                Return "cb"
            Case MaterialProp.Cc
                Return "cc"
            Case MaterialProp.Cd
                Return "cd"
            Case MaterialProp.Ta
                Return "ta"
            Case MaterialProp.Tb
                Return "tb"
            Case MaterialProp.Tc
                Return "tc"
            Case MaterialProp.Td
                Return "td"
            Case MaterialProp.La
                Return "la"
            Case MaterialProp.Lb
                Return "lb"
            Case MaterialProp.Lc
                Return "lc"
            Case MaterialProp.Ia
                Return "ia"
            Case MaterialProp.Ib
                Return "ib"
            Case MaterialProp.Ic
                Return "ic"
            Case MaterialProp.Id
                Return "id"
            Case MaterialProp.Recta
                Return "recta"
            Case MaterialProp.Rectb
                Return "rectb"
            Case MaterialProp.RectThickness
                Return "rectthickness"
            Case MaterialProp.RoundOD
                Return "roundod"
            Case MaterialProp.RoundID
                Return "roundid"
            Case MaterialProp.Iyy
                Return "iyy"
            Case MaterialProp.Izz
                Return "izz"
            Case MaterialProp.TorsionConstant
                Return "torsionconstant"
            Case MaterialProp.Perimeter
                Return "perimeter"
            Case MaterialProp.Area
                Return "area"
            Case MaterialProp.Area1
                Return "area1"
            Case MaterialProp.Area2
                Return "area2"
            Case MaterialProp.Perimeter1
                Return "perimeter1"
            Case MaterialProp.Perimeter2
                Return "perimeter2"
            Case MaterialProp.StressRecoveryY
                Return "pointy"
            Case MaterialProp.StressRecoveryZ
                Return "pointz"
            Case MaterialProp.LastGeometric
                Return "planestrain"
            Case MaterialProp.FirstMechanical
                Return "youngsmodulus"
            Case MaterialProp.YoungsModulusU
                Return "youngsmodulusu"
            Case MaterialProp.YoungsModulusV
                Return "youngsmodulusv"
            Case MaterialProp.YoungsModulusW
                Return "youngsmodulusw"
            Case MaterialProp.PoissonRatio
                Return "poissonratio"
            Case MaterialProp.PoissonRatioUV
                Return "poissonratiouv"
            Case MaterialProp.PoissonRatioVW
                Return "poissonratiovw"
            Case MaterialProp.PoissonRatioWU
                Return "poissonratiowu"
            Case MaterialProp.ShearModulusUV
                Return "shearmodulusuv"
            Case MaterialProp.ShearModulusVW
                Return "shearmodulusvw"
            Case MaterialProp.ShearModulusWU
                Return "shearmoduluswu"
            Case MaterialProp.Density
                Return "density"
            Case MaterialProp.ThermalExpansionCoeff
                Return "thermalexpansion"
            Case MaterialProp.ThermalExpansionCoeffU
                Return "thermalexpansionu"
            Case MaterialProp.ThermalExpansionCoeffV
                Return "thermalexpansionv"
            Case MaterialProp.ThermalExpansionCoeffW
                Return "thermalexpansionw"
            Case MaterialProp.sQ11
                Return "q11s"
            Case MaterialProp.sQ12
                Return "q12s"
            Case MaterialProp.sQ13
                Return "q13s"
            Case MaterialProp.sQ14
                Return "q14s"
            Case MaterialProp.sQ15
                Return "q15s"
            Case MaterialProp.sQ16
                Return "q16s"
            Case MaterialProp.sQ22
                Return "q22s"
            Case MaterialProp.sQ23
                Return "q23s"
            Case MaterialProp.sQ24
                Return "q24s"
            Case MaterialProp.sQ25
                Return "q25s"
            Case MaterialProp.sQ26
                Return "q26s"
            Case MaterialProp.sQ33
                Return "q33s"
            Case MaterialProp.sQ34
                Return "q34s"
            Case MaterialProp.sQ35
                Return "q35s"
            Case MaterialProp.sQ36
                Return "q36s"
            Case MaterialProp.sQ44
                Return "q44s"
            Case MaterialProp.sQ45
                Return "q45s"
            Case MaterialProp.sQ46
                Return "q46s"
            Case MaterialProp.sQ55
                Return "q55s"
            Case MaterialProp.sQ56
                Return "q56s"
            Case MaterialProp.sQ66
                Return "q66s"
            Case MaterialProp.pQ11
                Return "q11p"
            Case MaterialProp.pQ12
                Return "q12p"
            Case MaterialProp.pQ13
                Return "q13p"
            Case MaterialProp.pQ22
                Return "q22p"
            Case MaterialProp.pQ23
                Return "q23p"
            Case MaterialProp.pQ33
                Return "q33p"
            Case MaterialProp.SpeedOfSound
                Return "speedofsound"
            Case MaterialProp.SpringConstant
                Return "springconstant"
            Case MaterialProp.LastMechanical
                Return "preload"
            Case MaterialProp.FreeLength
                Return "freelength"
            Case MaterialProp.DampingCoefficient
                Return "dampingcoefficient"
            Case MaterialProp.SpecificHeat
                Return "specificheat"
            Case MaterialProp.FirstThermal
                Return "thermalconductivity"
            Case MaterialProp.ThermalConductivityU
                Return "thermalconductivityu"
            Case MaterialProp.ThermalConductivityV
                Return "thermalconductivityv"
            Case MaterialProp.LastThermal
                Return "thermalconductivityw"
            Case MaterialProp.SpecificStorage
                Return "specificstorage"
            Case MaterialProp.FirstFluid
                Return "darcy"
            Case MaterialProp.DarcyConstantX
                Return "darcyx"
            Case MaterialProp.DarcyConstantY
                Return "darcyy"
            Case MaterialProp.DarcyConstantZ
                Return "darcyz"
            Case MaterialProp.CriticalStress
                Return "criticalshear"
            Case MaterialProp.ConsistenceFactor
                Return "consistence"
            Case MaterialProp.Exponentn
                Return "n"
            Case MaterialProp.Viscosity
                Return "viscosity"
            Case MaterialProp.LastFluid
                Return "dynamicviscosity"
            Case MaterialProp.Resistance
                Return "resistance"
            Case MaterialProp.FirstEM
                Return "permittivity"
            Case MaterialProp.PermittivityU
                Return "permittivityu"
            Case MaterialProp.PermittivityV
                Return "permittivityv"
            Case MaterialProp.PermittivityW
                Return "permittivityw"
            Case MaterialProp.Conductivity
                Return "conductivity"
            Case MaterialProp.ConductivityU
                Return "conductivityu"
            Case MaterialProp.ConductivityV
                Return "conductivityv"
            Case MaterialProp.ConductivityW
                Return "conductivityw"
            Case MaterialProp.Permeability
                Return "permeability"
            Case MaterialProp.PermeabilityU
                Return "permeabilityu"
            Case MaterialProp.PermeabilityV
                Return "permeabilityv"
            Case MaterialProp.LastEM
                Return "permeabilityw"
            Case Else
                Throw New Exception("E112313")
        End Select

    End Function
    ''' <summary>
    ''' Quantity type used to build each property's ValueWithUnit. Every ID passed to Prop's setter
    ''' or to SetPropertyFromLimlFileString must have a case here, or the call throws.
    ''' </summary>
    Public Shared Function PropQuantity(ByVal PropertyID As MaterialProp) As QuantityType
        Select Case PropertyID
            Case MaterialProp.FirstGeometric
                Return QuantityType.First
            Case MaterialProp.Ca
                Return QuantityType.First
            Case MaterialProp.Cb
                Return QuantityType.First
            Case MaterialProp.Cc
                Return QuantityType.First
            Case MaterialProp.Cd
                Return QuantityType.First
            Case MaterialProp.Ta
                Return QuantityType.First
            Case MaterialProp.Tb
                Return QuantityType.First
            Case MaterialProp.Tc
                Return QuantityType.First
            Case MaterialProp.Td
                Return QuantityType.First
            Case MaterialProp.La
                Return QuantityType.First
            Case MaterialProp.Lb
                Return QuantityType.First
            Case MaterialProp.Lc
                Return QuantityType.First
            Case MaterialProp.Ia
                Return QuantityType.First
            Case MaterialProp.Ib
                Return QuantityType.First
            Case MaterialProp.Ic
                Return QuantityType.First
            Case MaterialProp.Id
                Return QuantityType.First
            Case MaterialProp.Recta
                Return QuantityType.First
            Case MaterialProp.Rectb
                Return QuantityType.First
            Case MaterialProp.RectThickness
                Return QuantityType.First
            Case MaterialProp.RoundOD
                Return QuantityType.First
            Case MaterialProp.RoundID
                Return QuantityType.First
            Case MaterialProp.Iyy
                Return QuantityType.LengthToTheFour
            Case MaterialProp.Izz
                Return QuantityType.LengthToTheFour
            Case MaterialProp.TorsionConstant
                Return QuantityType.LengthToTheFour
            Case MaterialProp.Perimeter
                Return QuantityType.First
            Case MaterialProp.Area
                Return QuantityType.Area
            Case MaterialProp.Area1
                Return QuantityType.Area
            Case MaterialProp.Area2
                Return QuantityType.Area
            Case MaterialProp.Perimeter1
                Return QuantityType.First
            Case MaterialProp.Perimeter2
                Return QuantityType.First
            Case MaterialProp.StressRecoveryY
                Return QuantityType.First
            Case MaterialProp.StressRecoveryZ
                Return QuantityType.First
            Case MaterialProp.LastGeometric
                Return QuantityType.Dimensionless
            Case MaterialProp.FirstMechanical
                Return QuantityType.Pressure
            Case MaterialProp.YoungsModulusU
                Return QuantityType.Pressure
            Case MaterialProp.YoungsModulusV
                Return QuantityType.Pressure
            Case MaterialProp.YoungsModulusW
                Return QuantityType.Pressure
            Case MaterialProp.PoissonRatio
                Return QuantityType.Dimensionless
            Case MaterialProp.PoissonRatioUV
                Return QuantityType.Dimensionless
            Case MaterialProp.PoissonRatioVW
                Return QuantityType.Dimensionless
            Case MaterialProp.PoissonRatioWU
                Return QuantityType.Dimensionless
            Case MaterialProp.ShearModulusUV
                Return QuantityType.Pressure
            Case MaterialProp.ShearModulusVW
                Return QuantityType.Pressure
            Case MaterialProp.ShearModulusWU
                Return QuantityType.Pressure
            Case MaterialProp.Density
                Return QuantityType.Density
            Case MaterialProp.ThermalExpansionCoeff
                Return QuantityType.StrainPerUnitTemperature
            Case MaterialProp.ThermalExpansionCoeffU
                Return QuantityType.StrainPerUnitTemperature
            Case MaterialProp.ThermalExpansionCoeffV
                Return QuantityType.StrainPerUnitTemperature
            Case MaterialProp.ThermalExpansionCoeffW
                Return QuantityType.StrainPerUnitTemperature
            Case MaterialProp.sQ11
                Return QuantityType.Pressure
            Case MaterialProp.sQ12
                Return QuantityType.Pressure
            Case MaterialProp.sQ13
                Return QuantityType.Pressure
            Case MaterialProp.sQ14
                Return QuantityType.Pressure
            Case MaterialProp.sQ15
                Return QuantityType.Pressure
            Case MaterialProp.sQ16
                Return QuantityType.Pressure
            Case MaterialProp.sQ22
                Return QuantityType.Pressure
            Case MaterialProp.sQ23
                Return QuantityType.Pressure
            Case MaterialProp.sQ24
                Return QuantityType.Pressure
            Case MaterialProp.sQ25
                Return QuantityType.Pressure
            Case MaterialProp.sQ26
                Return QuantityType.Pressure
            Case MaterialProp.sQ33
                Return QuantityType.Pressure
            Case MaterialProp.sQ34
                Return QuantityType.Pressure
            Case MaterialProp.sQ35
                Return QuantityType.Pressure
            Case MaterialProp.sQ36
                Return QuantityType.Pressure
            Case MaterialProp.sQ44
                Return QuantityType.Pressure
            Case MaterialProp.sQ45
                Return QuantityType.Pressure
            Case MaterialProp.sQ46
                Return QuantityType.Pressure
            Case MaterialProp.sQ55
                Return QuantityType.Pressure
            Case MaterialProp.sQ56
                Return QuantityType.Pressure
            Case MaterialProp.sQ66
                Return QuantityType.Pressure
            Case MaterialProp.pQ11
                Return QuantityType.Pressure
            Case MaterialProp.pQ12
                Return QuantityType.Pressure
            Case MaterialProp.pQ13
                Return QuantityType.Pressure
            Case MaterialProp.pQ22
                Return QuantityType.Pressure
            Case MaterialProp.pQ23
                Return QuantityType.Pressure
            Case MaterialProp.pQ33
                Return QuantityType.Pressure
            Case MaterialProp.SpeedOfSound
                Return QuantityType.Velocity
            Case MaterialProp.SpringConstant
                Return QuantityType.ForcePerUnitLength
            Case MaterialProp.LastMechanical
                Return QuantityType.Dimensionless
            Case MaterialProp.FreeLength
                Return QuantityType.First
            Case MaterialProp.DampingCoefficient
                Return QuantityType.ForcePerUnitVelocity
            Case MaterialProp.SpecificHeat
                Return QuantityType.SpecificHeat
            Case MaterialProp.FirstThermal
                Return QuantityType.ThermalConductivity
            Case MaterialProp.ThermalConductivityU
                Return QuantityType.ThermalConductivity
            Case MaterialProp.ThermalConductivityV
                Return QuantityType.ThermalConductivity
            Case MaterialProp.LastThermal
                Return QuantityType.ThermalConductivity
            Case MaterialProp.SpecificStorage
                Return QuantityType.Multiple
            Case MaterialProp.FirstFluid
                Return QuantityType.Multiple
            Case MaterialProp.DarcyConstantX
                Return QuantityType.Multiple
            Case MaterialProp.DarcyConstantY
                Return QuantityType.Multiple
            Case MaterialProp.DarcyConstantZ
                Return QuantityType.Multiple
            Case MaterialProp.CriticalStress
                Return QuantityType.Pressure
            Case MaterialProp.ConsistenceFactor
                Return QuantityType.PressureTimesTimeToTheN
            Case MaterialProp.Exponentn
                Return QuantityType.Dimensionless
            Case MaterialProp.Viscosity
                Return QuantityType.Multiple
            Case MaterialProp.LastFluid
                Return QuantityType.DynamicViscosity
            Case MaterialProp.Resistance
                Return QuantityType.Resistance
            Case MaterialProp.FirstEM
                Return QuantityType.Dimensionless
            Case MaterialProp.PermittivityU
                Return QuantityType.Dimensionless
            Case MaterialProp.PermittivityV
                Return QuantityType.Dimensionless
            Case MaterialProp.PermittivityW
                Return QuantityType.Dimensionless
            Case MaterialProp.Conductivity
                Return QuantityType.Conductivity
            Case MaterialProp.ConductivityU
                Return QuantityType.Conductivity
            Case MaterialProp.ConductivityV
                Return QuantityType.Conductivity
            Case MaterialProp.ConductivityW
                Return QuantityType.Conductivity
            Case MaterialProp.Permeability
                Return QuantityType.Dimensionless
            Case MaterialProp.PermeabilityU
                Return QuantityType.Dimensionless
            Case MaterialProp.PermeabilityV
                Return QuantityType.Dimensionless
            Case MaterialProp.LastEM
                Return QuantityType.Dimensionless
            Case Else
                Throw New Exception("E112313")
        End Select
    End Function

    ''' <summary>
    ''' Two flags telling views what changed. Because this is a structure, assigning ViewChanges in
    ''' DeepCopy copies the flags by value.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
        Public Graphics As Boolean
    End Structure

    ''' <summary>
    ''' Raises the Manager flag and stores the name that MaterialCollection.FixName returns for
    ''' newName, not newName itself.
    ''' </summary>
    Public Sub Rename(ByVal newName As String, ByVal materials As MaterialCollection)
        ViewChanges.Manager = True
        _Name = materials.FixName(newName)
    End Sub

    ''' <summary>
    ''' The last copy made by DeepCopy; it is only assigned within this class.
    ''' </summary>
    Private _CopyOfMe As MaterialProperties

    ''' <summary>
    ''' Makes the material a plate with thickness 1. Other geometric slots keep their values.
    ''' </summary>
    Public Sub Convert2dThermalOrDcShellTo3d()

        GeometricType = GeometricPropertiesType.Plate
        Prop(MaterialProp.FirstGeometric) = 1

    End Sub

    ''' <summary>
    ''' Moves every stored quantity to newSystem. With convertValues, the numbers are converted;
    ''' without it, the units change but the numbers are kept and the Graphics flag is raised.
    ''' Scalar properties and temperature tables use their own ChangeUnits, while laminate rows are
    ''' converted here.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal importingV78File As Boolean)

        If Not convertValues Then
            ViewChanges.Graphics = True
        End If

        ' A copy is stored, so later changes to the caller's system object do not reach this
        ' material.
        DefaultUnitSystem = newSystem.DeepCopy()
        'unit up the standard material properties
        For j As Integer = 1 To Properties.GetUpperBound(0)
            If Not Properties(j) Is Nothing Then
                Properties(j).ChangeUnits(newSystem, convertValues)
            End If
        Next

        'Unit up the temp dependent specific heat
        TemperatureDependentSpecificHeat.ChangeUnits(newSystem, convertValues)

        'Unit up the temp dependent thermal conductivity
        TemperatureDependentThermalConductivity.ChangeUnits(newSystem, convertValues)

        'unit up the laminate data
        Dim tempUnit As UnitClass
        Dim i As Integer

        'laminate length units
        tempUnit = LaminateLengthUnit.DeepCopy()
        ' The copy taken just before this call keeps the old unit, so ConvertToOther can map each
        ' stored value from the old unit to the new one after the laminate unit has changed.
        LaminateLengthUnit.ChangeUnit(newSystem)
        If convertValues Then
            For i = 1 To NumberOfLayers
                ' Row 1 is thickness.
                UserLayerData(1, i) = tempUnit.ConvertToOther(UserLayerData(1, i), LaminateLengthUnit)
            Next i
        End If

        ' When importingV78File is set, the angle unit and row 2 are left unchanged.
        If Not importingV78File Then
            ' laminate angle units
            tempUnit = LaminateAngleUnit.DeepCopy()
            LaminateAngleUnit.ChangeUnit(newSystem)
            If convertValues Then
                For i = 1 To NumberOfLayers
                    ' Row 2 holds the angles, converted from the old angle unit to the new one.
                    UserLayerData(2, i) = tempUnit.ConvertToOther(UserLayerData(2, i), LaminateAngleUnit)
                Next i
            End If
        End If

        'laminate pressure units
        tempUnit = LaminatePressureUnit.DeepCopy()
        ' A fresh copy keeps the old pressure unit for the conversions below.
        LaminatePressureUnit.ChangeUnit(newSystem)
        If convertValues Then
            ' Rows 3, 4, 6, 7 and 8 (E1, E2, G12, G23, G31) use the pressure unit; row 5, Nu12,
            ' has no unit and is skipped.
            For i = 1 To NumberOfLayers
                UserLayerData(3, i) = tempUnit.ConvertToOther(UserLayerData(3, i), LaminatePressureUnit)
                UserLayerData(4, i) = tempUnit.ConvertToOther(UserLayerData(4, i), LaminatePressureUnit)
                UserLayerData(6, i) = tempUnit.ConvertToOther(UserLayerData(6, i), LaminatePressureUnit)
                UserLayerData(7, i) = tempUnit.ConvertToOther(UserLayerData(7, i), LaminatePressureUnit)
                UserLayerData(8, i) = tempUnit.ConvertToOther(UserLayerData(8, i), LaminatePressureUnit)
            Next i
        End If

    End Sub


    ''' <summary>
    ''' Passes the system to every present property and to both temperature tables.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)

        Dim i As Integer

        For i = 1 To Properties.GetUpperBound(0)
            If Not Properties(i) Is Nothing Then
                Properties(i).UpdateUnitSystem(system)
            End If
        Next

        TemperatureDependentThermalConductivity.UpdateUnitSystem(system)
        TemperatureDependentSpecificHeat.UpdateUnitSystem(system)

        ' The laminate units are updated only when at least one layer exists.
        If NumberOfLayers > 0 Then
            LaminateLengthUnit.UpdateUnitSystem(system)
            LaminateAngleUnit.UpdateUnitSystem(system)
            LaminatePressureUnit.UpdateUnitSystem(system)
        End If

    End Sub

    ''' <summary>
    ''' Scales the four permeability properties by factor. Prop's setter builds a new value even for
    ''' absent ones, so afterwards all four are present, with absent ones stored as 0 × factor = 0.
    ''' </summary>
    Public Sub AdjustPermeabilities(factor As Double)

        prop(materialprop.Permeability) = prop(materialprop.Permeability) * factor
        prop(materialprop.PermeabilityU) = prop(materialprop.PermeabilityU) * factor
        prop(materialprop.PermeabilityV) = prop(materialprop.PermeabilityV) * factor
        prop(materialprop.LastEM) = prop(materialprop.LastEM) * factor

    End Sub


    ''' <summary>
    ''' Scales the four permittivity properties by factor. As with permeabilities, absent ones
    ''' become present with value 0.
    ''' </summary>
    Public Sub AdjustPermittivities(factor As Double)

        prop(materialprop.FirstEM) = prop(materialprop.FirstEM) * factor
        prop(materialprop.PermittivityU) = prop(materialprop.PermittivityU) * factor
        prop(materialprop.PermittivityV) = prop(materialprop.PermittivityV) * factor
        prop(materialprop.PermittivityW) = prop(materialprop.PermittivityW) * factor

    End Sub

End Class
