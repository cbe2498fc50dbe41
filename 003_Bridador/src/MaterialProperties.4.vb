' Turns per-category type conflicts into user messages, reads one material element of a project
' XML file into this object, writes the same structure back out, orders materials by name and maps
' geometric type names to enum values. ReadLimlFile expects the navigator on the material element.
' It steps into each optional category group, reads its type and then its attributes, and returns
' to the parent, so the navigator ends where it began. Ply names, spring preload and a combined
' damping value go back through ByRef arguments for the caller to resolve. Group and attribute
' names are shared with WriteLimlFile, so a written material reads back into the same category
' types and property values.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml

Partial Class MaterialProperties
    Implements IProjectEntity, IComparable


    'Laminate or composite material





    Private Function GenerateCategoryError(ByVal categoriesWithError As Dictionary(Of CategoryType, Integer), ByVal model As ModelData, ByVal shapesUsingIt As ArrayDictionary(Of Integer)) As IEnumerable(Of ErrorMessageWithSeverity)

        ' Builds one message per category key, in the dictionary's key order. Only the keys are
        ' read, not the counts stored against them.
        Dim errors As New List(Of ErrorMessageWithSeverity)
        Dim textError As String
        Dim currentType As String
        ' textError is the category label shown to the user, and currentType is the name of the
        ' type currently set for that category, from the matching GetTypeName call with no
        ' argument.
        For Each iCategory As CategoryType In categoriesWithError.Keys
            Select Case iCategory
                Case CategoryType.geometric
                    textError = "geometric"
                    currentType = GetTypeNameGeo()
                Case CategoryType.mechanical
                    textError = "mechanical"
                    currentType = GetTypeNameMech()
                Case CategoryType.thermal
                    textError = "thermal"
                    currentType = GetTypeNameTherm()
                Case CategoryType.EM
                    textError = "electric"
                    currentType = GetTypeNameEM()
                Case CategoryType.FailureCriteria
                    textError = "failure criteria"
                    currentType = GetTypeNameFailure()
                Case CategoryType.Piezoelectric
                    textError = "piezoelectric"
                    currentType = GetTypeNamePiezoelectric()
                Case CategoryType.Plastic
                    textError = "plastic"
                    currentType = GetTypeNamePlastic()
                Case CategoryType.Density
                    textError = "density"
                    currentType = GetTypeNameDensity()
                Case CategoryType.Ccx
                    textError = "ccx"
                    currentType = GetTypeNameCcx()
                Case CategoryType.Radioss
                    textError = "openradioss"
                    currentType = GetTypeNameRadioss()
            End Select

            ' A failure criteria type under the CCX solver is only a warning and does not block
            ' the run. Every other category falls through to a fatal message.
            If iCategory = CategoryType.FailureCriteria And model.Solver = SolverType.CCX Then
                errors.Add(New ErrorMessageWithSeverity("The " & textError & " material type """ & currentType & """ will be ignored with the CCX solver.", ErrorSeverity.Warning))
            Else
                Dim additionalText As String
                ' For a plate geometry, shapesUsingIt gives the number of elements of each shape
                ' using this material. The first line shape with a positive count names the
                ' element kind. If neither count is positive, additionalText stays Nothing, which
                ' concatenates as an empty string.
                If iCategory = CategoryType.geometric And GeometricType = MaterialTypeType.Plate Then
                    Dim list = {ShapeType.LINE2, ShapeType.LINE3}
                    For Each iShapeType In list
                        If shapesUsingIt(iShapeType) > 0 Then
                            additionalText = ". It is used with at least one " & ElementWrapper.ShapeName(iShapeType) & " element."
                            Exit For
                        End If
                    Next
                ElseIf _CcxType = MaterialTypeType.CcxCustom And Not iCategory = CategoryType.geometric And Not iCategory = CategoryType.Ccx Then
                    additionalText = " with a Custom CCX material."
                ElseIf _RadiossType = MaterialTypeType.RadiossCustom And Not iCategory = CategoryType.geometric And Not iCategory = CategoryType.Radioss Then
                    additionalText = " with a Custom OpenRadioss material."
                ElseIf IsSpring6DofSpringDamperGap And (iCategory = CategoryType.geometric Or iCategory = CategoryType.Density) Then
                    additionalText = " with a spring, damper, gap or 6 DOF spring."
                Else
                    additionalText = "."
                End If
                ' For example, a mechanical conflict on a custom CCX material named X gives "The
                ' mechanical material type "X" is not allowed with a Custom CCX material." at
                ' Fatal severity.
                errors.Add(New ErrorMessageWithSeverity("The " & textError & " material type """ & currentType & """ is not allowed" & additionalText, ErrorSeverity.Fatal))
            End If
        Next

        Return errors
    End Function


    ''' <summary>
    ''' Reads the groups in a fixed order: geometric, mechanical, density, plastic, thermal,
    ''' electric, failure, piezoelectric, CCX and Radioss. It then zeroes properties that do not fit
    ''' the final types. A density group read later overrides density taken from the mechanical
    ''' element.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator,
                            ByVal analysisType As AnalysisTypeType,
                            ByVal fileFormatVersion As Integer,
                            ByRef springPreload As ValueWithUnit,
                            ByRef dampingCoeff As ValueWithUnit,
                            ByRef plyMaterialNames As Dictionary(Of Integer, String))

        ' Round-trips with WriteLimlFile, which writes the expanded attribute only when this flag
        ' is True.
        _ManagerNodeExpandedInverted = WordToBool(xpiter.Current.GetAttribute("expanded", ""))

        If xpiter.Current.MoveToChild(GroupNameGeometric, "") Then
            _GeometricType = TypeFromNameGeo(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstGeometric To MaterialProp.LastGeometric
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            ' Each ply's thickness and angle strings carry their own unit. The composite units are
            ' first set from the first ply. The deep copies keep the composite units unchanged
            ' while each ply is parsed, and ConvertToOther expresses every value in the composite
            ' units.
            If xpiter.Current.MoveToChild("ply", "") Then
                Dim originalLengthUnit As UnitClass = CompositeLengthUnit.DeepCopy()
                Dim originalAngleUnit As UnitClass = CompositeAngleUnit.DeepCopy()

                CompositeLengthUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("thickness", ""))
                CompositeAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("angle", ""))

                ' Ply indexes start at 1, matching the 1 To NumberOfPlies loop in WriteLimlFile.
                ' The first ply is read without a check because MoveToChild already succeeded.
                ' MoveToNext then walks the sibling ply elements.
                Dim layerIndex As Integer = 1
                Do
                    plyMaterialNames(layerIndex) = xpiter.Current.GetAttribute("material", "")

                    Dim num As Double
                    num = originalLengthUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("thickness", ""))
                    UserPlyThickness(layerIndex) = originalLengthUnit.ConvertToOther(num, CompositeLengthUnit)

                    num = originalAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("angle", ""))
                    UserPlyAngle(layerIndex) = originalAngleUnit.ConvertToOther(num, CompositeAngleUnit)

                    layerIndex += 1
                Loop While xpiter.Current.MoveToNext("ply", "")

                ' The first step up returns from the last ply to the geometric group, and the
                ' second returns to the material element.
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()

        End If

        ' An older layout stored density as an attribute of the mechanical element.
        ' densitySameAsMechanical stays True only when that density attribute is present, no other
        ' mechanical attribute is present and there are no child elements. In that case only
        ' density is taken and no mechanical type is set.
        If xpiter.Current.MoveToChild(GroupNameMechanical, "") Then
            Dim mechanicalType As String
            Dim densitySameAsMechanical As Boolean
            mechanicalType = xpiter.Current.GetAttribute("type", "")
            densitySameAsMechanical = xpiter.Current.GetAttribute(PropName(MaterialProp.FirstDensity), "") <> ""
            For iProp As MaterialProp = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                If iProp <> MaterialProp.FirstDensity Then

                    If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                        densitySameAsMechanical = False
                    End If
                End If
            Next
            If xpiter.Current.HasChildren Then
                densitySameAsMechanical = False
            End If

            ' Density is first taken from the mechanical element as a simple density. It is reset
            ' to no density when no value results, for example when the attribute is absent.
            DensityType = MaterialTypeType.SimpleDensity
            SetPropertyFromLimlFileString(MaterialProp.FirstDensity, xpiter.Current.GetAttribute(PropName(MaterialProp.FirstDensity), ""))

            If Not HasProp(MaterialProp.FirstDensity) Then
                DensityType = MaterialTypeType.NoDensityType
            End If

            If Not densitySameAsMechanical Then
                ' The anisotropic plate type is rejected with a read error. Its properties are not
                ' loaded and the mechanical type stays empty.
                If UCase(mechanicalType) = "ANISOTROPICPLATE" Then
                    ' mechanical type is no longer available, instead use Stiffness matrix with solid
                    Me.MechanicalType = MaterialTypeType.NoMechanicalType
                    FileReadError("Anisotropic 2D material type is not longer available. Please use Stiffness matrix with solid elements or Orthotropic.")
                Else
                    Dim oneProp As Boolean = False

                    ' An older spring element could hold both stiffness and damping. With no
                    ' damping it becomes a Spring and dampingCoeff is cleared. With damping but no
                    ' stiffness it becomes a Damper and dampingCoeff is cleared, so the property
                    ' loop loads the damping. With both, it stays a Spring, oneProp skips
                    ' DampingCoefficient below, and dampingCoeff goes back to the caller.
                    If UCase(mechanicalType) = "SPRING" Then
                        Dim tmpStiffness As ValueWithUnit
                        Dim hasStiffness As Boolean
                        Dim hasDamping As Boolean
                        tmpStiffness = New ValueWithUnit(PropQuantity(MaterialProp.SpringConstant))
                        tmpStiffness.FromLimlFileString(xpiter.Current.GetAttribute(PropName(MaterialProp.SpringConstant), ""))
                        hasStiffness = tmpStiffness.UserValue <> 0

                        dampingCoeff = New ValueWithUnit(PropQuantity(MaterialProp.DampingCoefficient))
                        dampingCoeff.FromLimlFileString(xpiter.Current.GetAttribute(PropName(MaterialProp.DampingCoefficient), ""))
                        hasDamping = dampingCoeff.UserValue <> 0

                        If Not hasDamping Then
                            mechanicalType = GetTypeNameMech(MaterialTypeType.Spring)
                            dampingCoeff = Nothing
                        ElseIf hasDamping And Not hasStiffness Then
                            mechanicalType = GetTypeNameMech(MaterialTypeType.Damper)
                            dampingCoeff = Nothing
                        ElseIf hasStiffness And hasDamping Then
                            mechanicalType = GetTypeNameMech(MaterialTypeType.Spring)
                            oneProp = True
                        End If

                    End If
                    ' The name may have been rewritten above, so a SPRING entry with only damping
                    ' maps to the Damper type here.
                    Me.MechanicalType = TypeFromNameMech(mechanicalType)


                    ' Only attributes present on the element are set, so missing properties keep
                    ' their current values until the validity pass at the end.
                    For iProp As MaterialProp = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                        If oneProp And iProp = MaterialProp.DampingCoefficient Then
                            Continue For
                        End If
                        If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                            SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                        End If
                    Next
                    ' AndAlso means the preload attribute is parsed only for springs and dampers.
                    ' A nonzero preload flag makes the freelength attribute the preload value
                    ' passed back to the caller.
                    If (Me.MechanicalType = MaterialTypeType.Spring Or Me.MechanicalType = MaterialTypeType.Damper) AndAlso ValInt(xpiter.Current.GetAttribute("preload", "")) <> 0 Then
                        springPreload = New ValueWithUnit(QuantityType.First)
                        springPreload.FromLimlFileString(xpiter.Current.GetAttribute("freelength", ""))
                    End If


                    ' Files of format version 33 or earlier keep laminate layers under the
                    ' mechanical element. They are read with the same unit pattern as plies.
                    If fileFormatVersion <= 33 Then
                        If xpiter.Current.MoveToChild("layer", "") Then
                            'Save unit type

                            Dim originalLengthUnit As UnitClass = LaminateLengthUnit.DeepCopy()
                            Dim originalAngleUnit As UnitClass = LaminateAngleUnit.DeepCopy()
                            Dim originalPressureUnit As UnitClass = LaminatePressureUnit.DeepCopy()

                            LaminateLengthUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.Thickness), ""))
                            LaminateAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.Angle), ""))
                            ' The pressure unit comes from the first layer's E1 string and is used
                            ' to convert E2, G12, G23, G31 and E3. Nu12 has no unit and is read as
                            ' a plain number.
                            LaminatePressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.E1), ""))

                            Dim layerIndex As Integer
                            Dim num As Double
                            Dim num2 As Double
                            Dim tmp As String
                            layerIndex = 1
                            Do
                                num = originalLengthUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.Thickness), ""))
                                UserLayerValue(LayerPropertyId.Thickness, layerIndex) = originalLengthUnit.ConvertToOther(num, LaminateLengthUnit)

                                num = originalAngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.Angle), ""))
                                UserLayerValue(LayerPropertyId.Angle, layerIndex) = originalAngleUnit.ConvertToOther(num, LaminateAngleUnit)

                                num = originalPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.E1), ""))
                                ' E1 in laminate units is kept in num2 because the E3 default for
                                ' old files is derived from it.
                                num2 = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)
                                UserLayerValue(LayerPropertyId.E1, layerIndex) = num2


                                num = originalPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.E2), ""))
                                UserLayerValue(LayerPropertyId.E2, layerIndex) = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)

                                num = ValDbl(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.Nu12), ""))
                                UserLayerValue(LayerPropertyId.Nu12, layerIndex) = num

                                num = originalPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.G12), ""))
                                UserLayerValue(LayerPropertyId.G12, layerIndex) = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)

                                num = originalPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.G23), ""))
                                UserLayerValue(LayerPropertyId.G23, layerIndex) = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)

                                num = originalPressureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.G31), ""))
                                UserLayerValue(LayerPropertyId.G31, layerIndex) = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)

                                tmp = xpiter.Current.GetAttribute(LayerPropName(LayerPropertyId.E3), "")
                                ' Compatibility with previous version that does not save that value
                                If fileFormatVersion <= 13 AndAlso String.IsNullOrEmpty(tmp) Then
                                    num = num2 * 1000
                                Else
                                    num = originalPressureUnit.ParseStringFromLimlFile(tmp)
                                    num = originalPressureUnit.ConvertToOther(num, LaminatePressureUnit)
                                End If

                                UserLayerValue(LayerPropertyId.E3, layerIndex) = num

                                layerIndex += 1
                            Loop While xpiter.Current.MoveToNext("layer", "")
                            xpiter.Current.MoveToParent()
                        End If
                    End If

                End If
            End If

            ' Returns from the mechanical group to the material element, whichever branch was
            ' taken.
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(GroupNameDensity, "") Then
            ' The explicit density group type replaces the type inferred from the mechanical
            ' element above.
            DensityType = TypeFromNameDensity(xpiter.Current.GetAttribute("type", ""))

            For iProp As MaterialProp = MaterialProp.FirstDensity To MaterialProp.LastDensity
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild(GroupNamePlastic, "") Then
            PlasticType = TypeFromNamePlastic(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstPlastic To MaterialProp.LastPlastic
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            ' The hardening curve is read from the plastic element after its scalar attributes,
            ' with the navigator still on that element.
            _PlasticHardeningCurve = New StressStrainCurve(xpiter)
            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild(GroupNameThermal, "") Then
            ThermalType = TypeFromNameTherm(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstThermal To MaterialProp.LastThermal
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            ' The child names "specificheat" and "thermalconductivity" must match those used by
            ' WriteLimlFile.
            TemperatureDependentSpecificHeat.ReadLimlFile(xpiter, "specificheat")
            TemperatureDependentThermalConductivity.ReadLimlFile(xpiter, "thermalconductivity")

            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild(GroupNameEM, "") Then
            EMType = TypeFromNameEM(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstEM To MaterialProp.LastEM
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            TemperatureDependentConductivity.ReadLimlFile(xpiter, "conductivity")

            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild(GroupNameFailure, "") Then
            FailureType = TypeFromNameFailure(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstFailure To MaterialProp.LastFailure
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild(GroupNamePiezoelectric, "") Then
            PiezoElectricType = TypeFromNamePiezoelectric(xpiter.Current.GetAttribute("type", ""))
            For iProp As MaterialProp = MaterialProp.FirstPiezoelectric To MaterialProp.LastPiezoelectric
                If xpiter.Current.GetAttribute(PropName(iProp), "") <> "" Then
                    SetPropertyFromLimlFileString(iProp, xpiter.Current.GetAttribute(PropName(iProp), ""))
                End If
            Next
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(GroupNameCcx, "") Then
            CcxType = TypeFromNameCcx(xpiter.Current.GetAttribute("type", ""))
            If xpiter.Current.MoveToChild(PropNameCcxCustomMaterial, "") Then
                ' Value of an element is its concatenated text content, so the custom deck is read
                ' as one string.
                CcxCustomText = xpiter.Current.Value
                xpiter.Current.MoveToParent()
            End If

            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild(GroupNameRadioss, "") Then
            RadiossType = TypeFromNameRadioss(xpiter.Current.GetAttribute("type", ""))
            RadiossLawName = xpiter.Current.GetAttribute(PropNameRadiossLawName, "")
            ' WriteLimlFile writes the unit id only when it is positive.
            RadiossUnitId = ValInt(xpiter.Current.GetAttribute(PropNameRadiossUnitId, ""))
            If xpiter.Current.MoveToChild(PropNameRadiossCustomMaterial, "") Then
                RadiossCustomText = xpiter.Current.Value
                xpiter.Current.MoveToParent()
            End If

            xpiter.Current.MoveToParent()
        End If

        ' Clears any nonzero property, from enum value 0 up to LastPlastic, that is not valid for
        ' the types now set. This stops stray attributes from older files surviving. Properties
        ' above LastPlastic are not part of this pass.
        For iProp As MaterialProp = CType(0, MaterialProp) To MaterialProp.LastPlastic
            If Prop(iProp) <> 0 And Not PropertyValidForType(iProp) Then
                Prop(iProp) = 0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Materials sort by name, so sorted lists of materials read alphabetically.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' Compares names without case, using the current culture. DirectCast raises
        ' InvalidCastException when obj is not a MaterialProperties.
        Return String.Compare(Name, DirectCast(obj, MaterialProperties).Name, StringComparison.CurrentCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes one mat element. Each category group is written only when its type is set, and each
    ''' property only when HasProp is true. Attributes are written before any child element, as
    ''' XmlWriter requires.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal analysisType As AnalysisTypeType) Implements IProjectEntity.WriteLimlFile
        Writer.WriteStartElement("mat")
        Writer.WriteAttributeString("name", "", Name)
        If _ManagerNodeExpandedInverted Then
            Writer.WriteAttributeString("expanded", BoolToWord(True))
        End If

        ' The geometric group is left out when the type's underlying value is 0.
        If GeometricType <> 0 Then
            Writer.WriteStartElement(GroupNameGeometric)
            Writer.WriteAttributeString("type", "", GetTypeNameGeo())

            For iProp As MaterialProp = MaterialProp.FirstGeometric To MaterialProp.LastGeometric
                If HasProp(iProp) Then
                    Writer.WriteAttributeString(PropName(iProp), "", Properties(iProp).ToString)
                End If
            Next
            ' Plies are written only for Composite geometry, 1 through NumberOfPlies. The material
            ' attribute is left out when a ply has no material. On read, GetAttribute then returns
            ' an empty string for that ply's name.
            If GeometricType = MaterialTypeType.Composite Then
                For layerIndex As Integer = 1 To NumberOfPlies
                    Writer.WriteStartElement("ply")
                    If PlyData(layerIndex).Material IsNot Nothing Then
                        Writer.WriteAttributeString("material", PlyData(layerIndex).Material.Name)
                    End If
                    ' MakeString includes the composite unit. On read, the first ply's string sets
                    ' that unit again.
                    Writer.WriteAttributeString("thickness", CompositeLengthUnit.MakeString(PlyData(layerIndex).UserThickness))
                    Writer.WriteAttributeString("angle", CompositeAngleUnit.MakeString(PlyData(layerIndex).UserAngle))
                    Writer.WriteEndElement()
                Next
            End If
            Writer.WriteEndElement()
        End If

        ' The type and scalar attributes are written here. The laminate layer reader applies only
        ' to files of format 33 or earlier.
        If MechanicalType <> MaterialTypeType.NoMechanicalType Then
            Writer.WriteStartElement(GroupNameMechanical)
            Writer.WriteAttributeString("type", "", GetTypeNameMech())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            Writer.WriteEndElement()

        End If


        ' Density always has its own group here. The reader lets this group override any density
        ' found on the mechanical element.
        If DensityType <> MaterialTypeType.NoDensityType Then
            Writer.WriteStartElement(GroupNameDensity)
            Writer.WriteAttributeString("type", "", GetTypeNameDensity())

            Dim tmp As String

            For iProp As MaterialProp = MaterialProp.FirstDensity To MaterialProp.LastDensity
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            Writer.WriteEndElement()

        End If


        If FailureType <> MaterialTypeType.NoFailureType Then
            Writer.WriteStartElement(GroupNameFailure)
            Writer.WriteAttributeString("type", "", GetTypeNameFailure())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstFailure To MaterialProp.LastFailure
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            Writer.WriteEndElement()

        End If

        If PlasticType <> MaterialTypeType.NoPlasticType Then
            Writer.WriteStartElement(GroupNamePlastic)
            Writer.WriteAttributeString("type", "", GetTypeNamePlastic())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstPlastic To MaterialProp.LastPlastic
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            ' The curve is written after the plastic attributes, because attributes cannot follow
            ' child content in XmlWriter.
            _PlasticHardeningCurve.WriteLimlFile(Writer)

            Writer.WriteEndElement()

        End If

        If ThermalType <> MaterialTypeType.NoThermalType Then


            Writer.WriteStartElement(GroupNameThermal)
            Writer.WriteAttributeString("type", "", GetTypeNameTherm())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstThermal To MaterialProp.LastThermal
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            ' These child names must match those read in ReadLimlFile.
            TemperatureDependentSpecificHeat.WriteLimlFile(Writer, "specificheat")
            TemperatureDependentThermalConductivity.WriteLimlFile(Writer, "thermalconductivity")

            Writer.WriteEndElement()

        End If

        If EMType <> MaterialTypeType.NoEMType Then


            Writer.WriteStartElement(GroupNameEM)
            Writer.WriteAttributeString("type", "", GetTypeNameEM())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstEM To MaterialProp.LastEM
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            TemperatureDependentConductivity.WriteLimlFile(Writer, "conductivity")

            Writer.WriteEndElement()

        End If

        If PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then
            Writer.WriteStartElement(GroupNamePiezoelectric)
            Writer.WriteAttributeString("type", "", GetTypeNamePiezoelectric())

            Dim tmp As String
            For iProp As MaterialProp = MaterialProp.FirstPiezoelectric To MaterialProp.LastPiezoelectric
                If HasProp(iProp) Then
                    tmp = PropName(iProp)
                    Writer.WriteAttributeString(tmp, "", Properties(iProp).ToString)
                End If
            Next

            Writer.WriteEndElement()
        End If


        ' The custom text child is written whenever a CCX type is set, even if the text is empty.
        If CcxType <> MaterialTypeType.NoCcxMaterialType Then
            Writer.WriteStartElement(GroupNameCcx)
            Writer.WriteAttributeString("type", "", GetTypeNameCcx())

            Writer.WriteStartElement(PropNameCcxCustomMaterial)
            Writer.WriteString(CcxCustomText)
            Writer.WriteEndElement() ' text

            Writer.WriteEndElement()
        End If

        If RadiossType <> MaterialTypeType.NoRadiossMaterialType Then
            Writer.WriteStartElement(GroupNameRadioss)
            Writer.WriteAttributeString("type", "", GetTypeNameRadioss())
            Writer.WriteAttributeString(PropNameRadiossLawName, "", RadiossLawName)
            ' A unit id of 0 or less is left out. On read, ValInt of the missing attribute then
            ' supplies the value.
            If RadiossUnitId > 0 Then Writer.WriteAttributeString(PropNameRadiossUnitId, "", CStr(RadiossUnitId))

            Writer.WriteStartElement(PropNameRadiossCustomMaterial)
            Writer.WriteString(RadiossCustomText)
            Writer.WriteEndElement() ' text

            Writer.WriteEndElement()
        End If

        ' Closes the mat element opened at the start. Every group element opened above is closed
        ' inside its own branch.
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Matches names without case through UCase, so "rectbar" gives RectangularBar. An unknown name
    ''' such as "Box" returns NoGeometricType and sets invalid to True. "NONE" returns the same
    ''' value without the flag. invalid is never reset to False, so callers that pass it must start
    ''' it at False. ReadLimlFile omits it, so unknown names read as no geometric type.
    ''' </summary>
    Public Shared Function TypeFromNameGeo(TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoGeometricType
            Case "PLATE"
                Return MaterialTypeType.Plate
            Case "COMPOSITE"
                Return MaterialTypeType.Composite
            Case "C"
                Return MaterialTypeType.CSection
            Case "T"
                Return MaterialTypeType.TSection
            Case "L"
                Return MaterialTypeType.LSection
            Case "LAXISALIGNED"
                Return MaterialTypeType.LSectionAxisAligned
            Case "I"
                Return MaterialTypeType.ISection
            Case "RECTBAR"
                Return MaterialTypeType.RectangularBar
            Case "RECTTUBE"
                Return MaterialTypeType.RectangularTube
            Case "CIRCULARBAR"
                Return MaterialTypeType.CircularBar
            Case "UNIFORMCIRCULARTUBE"
                Return MaterialTypeType.CircularTube
            Case "UNIFORMGENERALSECTION"
                Return MaterialTypeType.UniformGeneralSection
            Case Else
                invalid = True
                Return MaterialTypeType.NoGeometricType
        End Select

    End Function


End Class
