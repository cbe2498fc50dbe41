' Provides one result quantity per instance, chosen by a FieldVariableType, and derives that
' quantity's values from the primary solution held in a SolutionVariableCollection. Shared tables
' (ComponentsStatic, NameForFileStatic, DisplayNameStatic, ValidityAnalysisTypeStatic) give each
' supported id its components, names and the solver and analysis types that offer it, and the
' instance members forward to them with MacroId. Generate is the entry point. For the internal
' solver it calls one private generator chosen by MacroId and then node-averages; each generator
' does nothing if its output already exists. Other solvers only derive the Zienkiewicz-Zhu
' quantities or average. Dependencies says what must already be in the collection before Generate
' runs, and ActiveMaxAndMin caches a combined display range for the two-component beam resultants.
Imports Bridador.CommonCode
Imports Bridador.CommonUtilities
Imports Bridador.Utilities
Imports mecwayg.BridadorCommon
Imports System.Runtime.InteropServices


Partial Class FieldMacroCommon
    Inherits FieldMacroBase
    ''' <summary>
    ''' The id this instance stands for. It is set once in the constructor and chooses the branch in
    ''' every Select Case below: tables, generator, element types, validity and range.
    ''' </summary>
    Private ReadOnly _MacroId As FieldVariableType
    Overrides ReadOnly Property MacroId As FieldVariableType
        Get
            Return _MacroId
        End Get
    End Property
    ''' <summary>
    ''' Combined maximum and minimum over the V and W components of bending moment or shear force.
    ''' ActiveMaxAndMin builds it lazily and reuses it while the same collection object is passed
    ''' in.
    ''' </summary>
    Private MultiMaxAndMin As MaxAndMinClass
    ''' <summary>
    ''' The collection MultiMaxAndMin was computed from. It is compared by reference, so passing a
    ''' different collection object discards the cached range.
    ''' </summary>
    Private FieldVariablesForMultiMaxAndMin As SolutionVariableCollection
    ''' <summary>
    ''' Every id this class is built to handle. Each one has a case in ComponentsStatic,
    ''' NameForFileStatic and ValidityAnalysisTypeStatic, so an id added here needs a case in all
    ''' three or those methods throw. Several entries (BendingMomentV, RotationX, dPdX, the
    ''' per-length and contact ids) name only the first component of a multi-component quantity; the
    ''' remaining components are reached through ComponentsStatic.
    ''' </summary>
    Public Shared ReadOnly MacroIds As IList(Of FieldVariableType) =
    New FieldVariableType() {
        FieldVariableType.BendingMomentV,
        FieldVariableType.Pressure,
        FieldVariableType.RotationX,
        FieldVariableType.SectionForceV,
        FieldVariableType.Temperature,
        FieldVariableType.SectionForceU,
        FieldVariableType.Torsion,
        FieldVariableType.ElectricPotential,
        FieldVariableType.ElectricCurrent,
        FieldVariableType.dPdX,
        FieldVariableType.PowerDensity,
        FieldVariableType.ElectricalEnergyDensity,
        FieldVariableType.TwistAngle,
        FieldVariableType.MomentPerLengthU,
        FieldVariableType.ForcePerLengthU,
        FieldVariableType.FactorOfSafety,
        FieldVariableType.StrainEnergyDensity,
        FieldVariableType.EquivalentPlasticStrain,
        FieldVariableType.ZienkiewiczZhuStressXX,
        FieldVariableType.ZZStressPrincipal1,
        FieldVariableType.ZZStressVonMises,
        FieldVariableType.ContactDisplacementNormal,
        FieldVariableType.ContactPressure,
        FieldVariableType.ContactState,
        FieldVariableType.ElementTimeStep
        }

    ''' <summary>
    ''' Six stress components in the order XX, YY, ZZ, XY, YZ, ZX, which is the field order of
    ''' Vector6.
    ''' </summary>
    Public Shared ReadOnly StressTensorComponents As FieldVariableType() =
        {FieldVariableType.StressXX, FieldVariableType.StressYY, FieldVariableType.StressZZ,
         FieldVariableType.StressXY, FieldVariableType.StressYZ, FieldVariableType.StressZX}

    ''' <summary>
    ''' Strain components in the same six-entry order as StressTensorComponents.
    ''' </summary>
    Public Shared ReadOnly StrainVectorComponents As FieldVariableType() =
        {FieldVariableType.StrainXX, FieldVariableType.StrainYY, FieldVariableType.StrainZZ,
         FieldVariableType.StrainXY, FieldVariableType.StrainYZ, FieldVariableType.StrainZX}

    ''' <summary>
    ''' Green-Lagrange strain components, also ordered XX, YY, ZZ, XY, YZ, ZX.
    ''' </summary>
    Public Shared ReadOnly GreenLagrangeStrainComponents As FieldVariableType() =
        {FieldVariableType.GreenLagrangeStrainXX, FieldVariableType.GreenLagrangeStrainYY,
         FieldVariableType.GreenLagrangeStrainZZ,
         FieldVariableType.GreenLagrangeStrainXY, FieldVariableType.GreenLagrangeStrainYZ,
         FieldVariableType.GreenLagrangeStrainZX}

    ''' <summary>
    ''' GenerateForCcx reads this array by position. Index 0 to 5 must stay XX, YY, ZZ, XY, YZ, ZX
    ''' to fill the matching Vector6 fields. The entry at index 0 also decides whether any
    ''' Zienkiewicz-Zhu data is present at all.
    ''' </summary>
    Public Shared ReadOnly ZZstressTensorComponents As FieldVariableType() =
        {FieldVariableType.ZienkiewiczZhuStressXX, FieldVariableType.ZienkiewiczZhuStressYY, FieldVariableType.ZienkiewiczZhuStressZZ,
         FieldVariableType.ZienkiewiczZhuStressXY, FieldVariableType.ZienkiewiczZhuStressYZ, FieldVariableType.ZienkiewiczZhuStressZX}


    Public Overrides ReadOnly Property IconIndex(hasData As Boolean) As Integer
        Get
            ' The two beam resultants with V and W components get fixed icon indices. Every other
            ' id falls back to the base class icon, which may depend on hasData.
            Select Case MacroId
                Case FieldVariableType.BendingMomentV
                    Return 85
                Case FieldVariableType.SectionForceV
                    Return 84
                Case Else
                    Return MyBase.IconIndex(hasData)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Maps an id to its components. Each key is the suffix shown for a component ("" when there is
    ''' only one), and each value lists the field variables stored under that key. A new dictionary
    ''' is built on every call, so callers may change it freely. For example, ForcePerLengthU gives
    ''' five keys (U, V, UV, VW, WU) with one id each, while Pressure gives a single "" key holding
    ''' both the real and imaginary parts.
    ''' </summary>
    Public Shared Function ComponentsStatic(macroId As FieldVariableType) As Dictionary(Of String, List(Of FieldVariableType))
        Dim list As New Dictionary(Of String, List(Of FieldVariableType))

        Select Case macroId
            Case FieldVariableType.BendingMomentV
                list("V") = New List(Of FieldVariableType)({FieldVariableType.BendingMomentV})
                list("W") = New List(Of FieldVariableType)({FieldVariableType.BendingMomentW})
            Case FieldVariableType.Pressure
                ' Real and imaginary pressure share the one "" key. FieldVariableSubNameForDisplay
                ' counts how many of these two are present to decide whether the real part needs a
                ' label.
                list("") = New List(Of FieldVariableType)({FieldVariableType.Pressure, FieldVariableType.PressureImaginary})
            Case FieldVariableType.RotationX
                list("X") = New List(Of FieldVariableType)({FieldVariableType.RotationX})
                list("Y") = New List(Of FieldVariableType)({FieldVariableType.RotationY})
                list("Z") = New List(Of FieldVariableType)({FieldVariableType.RotationZ})
            Case FieldVariableType.SectionForceV
                list("V") = New List(Of FieldVariableType)({FieldVariableType.SectionForceV})
                list("W") = New List(Of FieldVariableType)({FieldVariableType.SectionForceW})
            Case FieldVariableType.Temperature
                list("") = New List(Of FieldVariableType)({FieldVariableType.Temperature})
            Case FieldVariableType.SectionForceU
                list("") = New List(Of FieldVariableType)({FieldVariableType.SectionForceU})
            Case FieldVariableType.Torsion
                list("") = New List(Of FieldVariableType)({FieldVariableType.Torsion})
            Case FieldVariableType.ElectricPotential
                list("") = New List(Of FieldVariableType)({FieldVariableType.ElectricPotential})
            Case FieldVariableType.ElectricCurrent
                list("") = New List(Of FieldVariableType)({FieldVariableType.ElectricCurrent})
            Case FieldVariableType.dPdX
                list("dP/dX") = New List(Of FieldVariableType)({FieldVariableType.dPdX})
                list("dP/dY") = New List(Of FieldVariableType)({FieldVariableType.dPdY})
            Case FieldVariableType.PowerDensity
                list("") = New List(Of FieldVariableType)({FieldVariableType.PowerDensity})
            Case FieldVariableType.ElectricalEnergyDensity
                list("") = New List(Of FieldVariableType)({FieldVariableType.ElectricalEnergyDensity})
            Case FieldVariableType.TwistAngle
                list("") = New List(Of FieldVariableType)({FieldVariableType.TwistAngle})
            Case FieldVariableType.MomentPerLengthU
                list("U") = New List(Of FieldVariableType)({FieldVariableType.MomentPerLengthU})
                list("V") = New List(Of FieldVariableType)({FieldVariableType.MomentPerLengthV})
                list("UV") = New List(Of FieldVariableType)({FieldVariableType.MomentPerLengthUV})
            Case FieldVariableType.ForcePerLengthU
                list("U") = New List(Of FieldVariableType)({FieldVariableType.ForcePerLengthU})
                list("V") = New List(Of FieldVariableType)({FieldVariableType.ForcePerLengthV})
                list("UV") = New List(Of FieldVariableType)({FieldVariableType.ForcePerLengthUV})
                list("VW") = New List(Of FieldVariableType)({FieldVariableType.ForcePerLengthVW})
                list("WU") = New List(Of FieldVariableType)({FieldVariableType.ForcePerLengthWU})
            Case FieldVariableType.FactorOfSafety
                ' Besides the safety factor, this set carries the ply index and the through-ply
                ' position that GenerateFailure records for composite shells.
                list("factor of safety") = New List(Of FieldVariableType)({FieldVariableType.FactorOfSafety})
                list("first ply to fail") = New List(Of FieldVariableType)({FieldVariableType.FirstLayerToFail})
                list("position in ply") = New List(Of FieldVariableType)({FieldVariableType.FailurePositionInLayer})
            Case FieldVariableType.StrainEnergyDensity
                list("") = New List(Of FieldVariableType)({FieldVariableType.StrainEnergyDensity})
            Case FieldVariableType.EquivalentPlasticStrain
                list("") = New List(Of FieldVariableType)({FieldVariableType.EquivalentPlasticStrain})
            Case FieldVariableType.ZienkiewiczZhuStressXX
                list("XX") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressXX})
                list("YY") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressYY})
                list("ZZ") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressZZ})
                list("XY") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressXY})
                list("YZ") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressYZ})
                list("ZX") = New List(Of FieldVariableType)({FieldVariableType.ZienkiewiczZhuStressZX})
            Case FieldVariableType.ZZStressPrincipal1
                list("1") = New List(Of FieldVariableType)({FieldVariableType.ZZStressPrincipal1})
                list("2") = New List(Of FieldVariableType)({FieldVariableType.ZZStressPrincipal2})
                list("3") = New List(Of FieldVariableType)({FieldVariableType.ZZStressPrincipal3})
            Case FieldVariableType.ZZStressVonMises
                list("") = New List(Of FieldVariableType)({FieldVariableType.ZZStressVonMises})
            Case FieldVariableType.ContactDisplacementNormal
                list("clearance") = New List(Of FieldVariableType)({FieldVariableType.ContactDisplacementNormal})
                list("tangential 1") = New List(Of FieldVariableType)({FieldVariableType.ContactDisplacementTangential1})
                list("tangential 2") = New List(Of FieldVariableType)({FieldVariableType.ContactDisplacementTangential2})
            Case FieldVariableType.ContactPressure
                list("pressure") = New List(Of FieldVariableType)({FieldVariableType.ContactPressure})
                list("shear 1") = New List(Of FieldVariableType)({FieldVariableType.ContactStressShear1})
                list("shear 2") = New List(Of FieldVariableType)({FieldVariableType.ContactStressShear2})
            Case FieldVariableType.ContactState
                list("") = New List(Of FieldVariableType)({FieldVariableType.ContactState})
            Case FieldVariableType.ElementTimeStep
                list("") = New List(Of FieldVariableType)({FieldVariableType.ElementTimeStep})
            Case Else
                ' Any id outside MacroIds lands here and throws, so Components,
                ' IncludedFieldVariables and the display code built on them fail for such an id.
                Throw New Exception("E013434")
        End Select

        Return list
    End Function

    Public Overrides Function Components() As Dictionary(Of String, List(Of FieldVariableType))
        Return ComponentsStatic(Me.MacroId)
    End Function

    ''' <summary>
    ''' For pressure, labels the real part only when both the real and imaginary parts exist.
    ''' Example: with Pressure and PressureImaginary both present under key "", count is 2 and the
    ''' name becomes RealSubName, since the base name for Pressure is "". With only Pressure
    ''' present, count is 1 and the name stays "". componentName must be a key of Components(), or
    ''' the dictionary lookup throws.
    ''' </summary>
    Public Overrides Function FieldVariableSubNameForDisplay(fieldVariableId As FieldVariableType, fieldVariables As SolutionVariableCollection, componentName As String) As String
        ' fieldVariables is used for FieldMacroCommon but not all FieldMacroBase instances
        Dim name As String = FieldVariableSubName(fieldVariableId)
        Select Case fieldVariableId
            Case FieldVariableType.Pressure
                Dim count As Integer = 0
                ' Components() rebuilds the dictionary on each call. For pressure its only key is
                ' "", so componentName is expected to be "" here.
                For Each id As FieldVariableType In Me.Components()(componentName)
                    If fieldVariables.HasVariable(id) Then
                        count += 1
                    End If
                Next
                ' A count of 1 means a purely real result, so no suffix is added.
                If count > 1 Then

                    '  113635 add manual _Real suffix since for harmonic analyzes, results are complex
                    '  and the user needs to specify
                    '  however, suffix is not needed for other results since they are all real
                    If name = "" Then
                        name = RealSubName
                    Else
                        name += " " + RealSubName
                    End If
                End If
        End Select
        Return name
    End Function

    ''' <summary>
    ''' Only the imaginary pressure gets a suffix here. Every other id returns "", and
    ''' FieldVariableSubNameForDisplay may then extend the real pressure's name.
    ''' </summary>
    Public Overrides Function FieldVariableSubName(ByVal fieldVariableId As FieldVariableType) As String
        Dim name As String = ""
        Select Case fieldVariableId
            Case FieldVariableType.PressureImaginary
                name = ImaginarySubName
        End Select
        Return name
    End Function

    ''' <summary>
    ''' Flattens the component lists into one list, key by key in the order the dictionary
    ''' enumerates them. For ZienkiewiczZhuStressXX this gives six ids, one per tensor component.
    ''' For Pressure it gives Pressure and PressureImaginary. Duplicates would be kept, though none
    ''' of the shown tables repeats an id within one macro.
    ''' </summary>
    Public Shared Function IncludedFieldVariablesStatic(macroId As FieldVariableType) As IList(Of FieldVariableType)
        Dim list As New List(Of FieldVariableType)
        Dim components As Dictionary(Of String, List(Of FieldVariableType)) = ComponentsStatic(macroId)
        For Each key As String In components.Keys
            For Each piece As FieldVariableType In components(key)
                list.Add(piece)
            Next
        Next
        Return list
    End Function

    ''' <summary>
    ''' Differs from NameForFileStatic only for BendingMomentV ("bending moment" against "bending
    ''' moment 2") and SectionForceU ("axial force" against "tensile force"). For every other id the
    ''' display name and the file name are the same, and unknown ids throw through
    ''' NameForFileStatic.
    ''' </summary>
    Public Shared Function DisplayNameStatic(macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.BendingMomentV : Return "bending moment"
            Case FieldVariableType.SectionForceU : Return "axial force"
            Case Else : Return NameForFileStatic(macroId)
        End Select
    End Function
    Public Overrides Function MacroNameForFile() As String
        Return NameForFileStatic(MacroId)
    End Function
    ''' <summary>
    ''' Name used for files and, for most ids, also for display. The twenty-five cases match
    ''' MacroIds one for one, so only ids outside that list reach the throw.
    ''' </summary>
    Public Shared Function NameForFileStatic(macroId As FieldVariableType) As String
        Select Case macroId
            Case FieldVariableType.BendingMomentV : Return "bending moment 2"
            Case FieldVariableType.Pressure : Return "pressure"
            Case FieldVariableType.RotationX : Return "rotation"
            Case FieldVariableType.SectionForceV : Return "shear force"
            Case FieldVariableType.Temperature : Return "temperature"
            Case FieldVariableType.SectionForceU : Return "tensile force"
            Case FieldVariableType.Torsion : Return "torsion moment"
            Case FieldVariableType.ElectricPotential : Return "electric potential"
            Case FieldVariableType.ElectricCurrent
                Return "current"
            Case FieldVariableType.dPdX : Return "pressure gradient"
            Case FieldVariableType.PowerDensity : Return "power density"
            Case FieldVariableType.ElectricalEnergyDensity
                Return "electrical energy density"
            Case FieldVariableType.TwistAngle : Return "twist angle"
            Case FieldVariableType.MomentPerLengthU : Return "moment per length"
            Case FieldVariableType.ForcePerLengthU : Return "force per length"
            Case FieldVariableType.FactorOfSafety : Return "failure"
            Case FieldVariableType.StrainEnergyDensity : Return "strain energy density"
            Case FieldVariableType.EquivalentPlasticStrain : Return "equivalent plastic strain"
            Case FieldVariableType.ZienkiewiczZhuStressXX : Return "Zienkiewicz-Zhu stress"
            Case FieldVariableType.ZZStressPrincipal1 : Return "Zienkiewicz-Zhu principal stress"
            Case FieldVariableType.ZZStressVonMises : Return "Zienkiewicz-Zhu von Mises stress"
            Case FieldVariableType.ContactDisplacementNormal : Return "contact displacement"
            Case FieldVariableType.ContactPressure : Return "contact stress"
            Case FieldVariableType.ContactState : Return "contact state"
            Case FieldVariableType.ElementTimeStep : Return "element time step"
            Case Else : Throw New Exception("E303434")
        End Select
    End Function

    ''' <summary>
    ''' Stores the id. For the four beam resultants (bending moment, axial force, shear force,
    ''' torsion), which the generators write only as per-element end values, it sets ActiveThing to
    ''' ElementValues; every other id keeps the base default. The id is not checked here, so an
    ''' unsupported id first fails when a table method is called.
    ''' </summary>
    Public Sub New(macroId As FieldVariableType)
        _MacroId = macroId
        Select Case macroId
            Case FieldVariableType.BendingMomentV, FieldVariableType.SectionForceU, FieldVariableType.SectionForceV, FieldVariableType.Torsion
                ActiveThing = SolutionVariableCollection.FieldVariableThingType.ElementValues
        End Select
    End Sub


    ''' <summary>
    ''' Copies only the id. In the copy, the cached MultiMaxAndMin and its collection reference
    ''' start empty, and ActiveThing is set again by the constructor.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As FieldMacroBase
        Return New FieldMacroCommon(MacroId)
    End Function

    Public Overrides Function MacroDisplayName() As String
        Return DisplayNameStatic(MacroId)
    End Function

    Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
        Return IncludedFieldVariablesStatic(MacroId)
    End Function

    ''' <summary>
    ''' For each 3D resistor, computes current as (potential at node 2 minus potential at node 1)
    ''' divided by resistance and stores the same value at both ends. Example: potentials 0 and 10
    ''' with resistance 5 give 2 at nodes 1 and 2, and swapping the potentials gives -2. It runs
    ''' only while current is missing and potentials exist, so existing current values are never
    ''' overwritten.
    ''' </summary>
    Private Sub GenerateElectricCurrent(model As ModelData, fieldVariables As SolutionVariableCollection)
        If fieldVariables.ElementItem(FieldVariableType.ElectricCurrent) Is Nothing AndAlso fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Resistor)
                Dim current As Double = (fieldVariables.NodeItem(FieldVariableType.ElectricPotential)(element(2)) - fieldVariables.NodeItem(FieldVariableType.ElectricPotential)(element(1))) / element.MaterialNeverNone().Prop(MaterialProp.Resistance)
                fieldVariables.ElementValue(FieldVariableType.ElectricCurrent, element.ElemId, 1) = current
                fieldVariables.ElementValue(FieldVariableType.ElectricCurrent, element.ElemId, 2) = current
            Next
        End If
    End Sub

    Private Sub GeneratePowerDensity(model As ModelData, fieldVariables As SolutionVariableCollection, temperatures As GlobalVector, poses As List(Of ElementPose))
        ' Power density is derived only for DCCurrent3D with nodal potentials present and no
        ' existing power density. Shells and continua are handled in the first loop, and two-node
        ' DC beams in the second.
        If fieldVariables.ElementItem(FieldVariableType.PowerDensity) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.DCCurrent3D And fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Shell Or ElementType.Continuum)
                ' Calling FluxGlobalAtNodes with the identity tensor and then with the
                ' conductivity tensor gives two per-node vectors from the same routine and frame
                ' that differ only by the material tensor. Their dot product at each node is the
                ' power density.
                Dim gradient As VectorDouble() = fieldVariables.FluxGlobalAtNodes(element, LittleMatrix.Identity(3), FieldVariableType.ElectricPotential, poses(element.ElemId))
                Dim conductivity As LittleMatrix = element.ElectricConductivityTensor(temperatures, poses(element.ElemId))
                Dim flux As VectorDouble() = fieldVariables.FluxGlobalAtNodes(element, conductivity, FieldVariableType.ElectricPotential, poses(element.ElemId))
                ' Etype serves as the element's node count, and the per-node arrays are read from
                ' index 1 upward to match local node numbering.
                For node As Integer = 1 To element.Etype
                    fieldVariables.ElementValue(FieldVariableType.PowerDensity, element.ElemId, node) = gradient(node).Dot(flux(node))
                Next
            Next

            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.DCBeam)
                ' Only LINE2 DC beams get a value. The gradient is the potential difference over
                ' the undeformed length, and the flux is the first diagonal conductivity entry
                ' times minus the gradient, so the product is conductivity times gradient squared.
                ' Example: potentials 0 and 2, length 1 and conductivity 3 give gradient 2, flux
                ' -6 and power density 12 at every node.
                If element.Shape = ShapeType.LINE2 Then
                    Dim gradient As Double = (fieldVariables.NodeValue(FieldVariableType.ElectricPotential, element(2)) - fieldVariables.NodeValue(FieldVariableType.ElectricPotential, element(1))) / element.LengthNonOffset()
                    Dim flux As Double = element.ElectricConductivityTensor(temperatures, poses(element.ElemId))(1, 1) * -gradient
                    For node As Integer = 1 To element.Etype
                        fieldVariables.ElementValue(FieldVariableType.PowerDensity, element.ElemId, node) = -gradient * flux
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub GenerateElectricalEnergyDensity(model As ModelData, fieldVariables As SolutionVariableCollection, poses As List(Of ElementPose))
        ' Runs only for Static3D with nodal potentials and no existing energy density. The
        ' electric displacement is minus permittivity times the potential gradient, and the
        ' density is half of minus the gradient dotted with it, which equals half of gradient
        ' times permittivity times gradient. Example: isotropic permittivity 2 and gradient (3, 0,
        ' 0) give displacement (-6, 0, 0) and density 0.5 × 18 = 9.
        If fieldVariables.ElementItem(FieldVariableType.ElectricalEnergyDensity) Is Nothing AndAlso model.AnalysisType = AnalysisTypeType.Static3D AndAlso fieldVariables.NodeItem(FieldVariableType.ElectricPotential) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Continuum)
                ' Continuum elements without an electric potential degree of freedom get no value,
                ' so a mixed model has energy density only on its electrical parts.
                If element.Dofs().Contains(PointLoad.PointLoadType.ElectricPotential) Then
                    Dim gradient As VectorDouble() = fieldVariables.GradOfFieldVariable(element, FieldVariableType.ElectricPotential)
                    Dim permittivity As LittleMatrix = element.PermittivityTensor(poses(element.ElemId))
                    For node As Integer = 1 To element.Etype
                        Dim displacementField As VectorDouble = permittivity.Times(gradient(node)).Times(-1.0)
                        fieldVariables.ElementValue(FieldVariableType.ElectricalEnergyDensity, element.ElemId, node) = 0.5 * -gradient(node).Dot(displacementField)
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub GeneratePressureGradient(model As ModelData, fieldVariables As SolutionVariableCollection)
        ' Only for HelmholtzAcoustic2D with nodal pressure present. The per-node pressure gradient
        ' is split into its X part (dPdX) and its Y part (dPdY), matching the two keys
        ' ComponentsStatic gives dPdX. The guard tests only dPdX because both are always written
        ' together.
        If fieldVariables.ElementItem(FieldVariableType.dPdX) Is Nothing AndAlso model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D AndAlso fieldVariables.NodeItem(FieldVariableType.Pressure) IsNot Nothing Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D, ElementType.Continuum)
                Dim gradient As VectorDouble() = fieldVariables.GradOfFieldVariable(element, FieldVariableType.Pressure)
                For node As Integer = 1 To element.Etype
                    fieldVariables.ElementValue(FieldVariableType.dPdX, element.ElemId, node) = gradient(node).X
                    fieldVariables.ElementValue(FieldVariableType.dPdY, element.ElemId, node) = gradient(node).Y
                Next
            Next
        End If
    End Sub

    Private Sub GenerateTwistAngle(model As ModelData, fieldVariables As SolutionVariableCollection, poses As List(Of ElementPose))
        ' Twist is the rotation about the element's own axis at each end of a 3D beam or
        ' spring-damper-gap, in Static3D, Eigen3D or DynResp3D. Trusses get 0.0 at both ends.
        ' Other elements have their nodal rotations turned into element axes, and the local X
        ' component is stored. Elements with no nodal rotations get no value.
        If fieldVariables.ElementItem(FieldVariableType.TwistAngle) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.Eigen3D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Beam Or ElementType.SpringDamperGap)
                If element.HasMechanics() Then
                    If element.Truss Then
                        fieldVariables.ElementValue(FieldVariableType.TwistAngle, element.ElemId, 1) = 0.0
                        fieldVariables.ElementValue(FieldVariableType.TwistAngle, element.ElemId, 2) = 0.0
                    Else
                        Dim rotations As VectorDouble() = fieldVariables.NodeRotations(element, 3)
                        If rotations IsNot Nothing Then
                            Dim transform As LittleMatrix = ElementMatrices.OrientationTransformMatrixLine(element, True, poses(element.ElemId))
                            ' The transform overwrites the rotations array in place, so after this
                            ' line rotations(1) and rotations(2) are in element axes, and X is the
                            ' rotation about the element axis.
                            ElementMatrices.TransformVectorsInPlace(rotations, transform)
                            fieldVariables.ElementValue(FieldVariableType.TwistAngle, element.ElemId, 1) = rotations(1).X
                            fieldVariables.ElementValue(FieldVariableType.TwistAngle, element.ElemId, 2) = rotations(2).X
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes bending moments at both ends of each beam or spring-damper-gap. The 3D end-force
    ''' array is read from index 1 to 12: 1 to 6 belong to node 1 and 7 to 12 to node 2, in the
    ''' order axial, shear V, shear W, torsion, moment V, moment W, as the generators in this class
    ''' use them. In 2D, entries 3 and 6 are read as moment W at node 1 and node 2.
    ''' </summary>
    Private Sub GenerateBendingMomentNew(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' The guard tests BendingMomentW because both branches write W, while the 2D branch never
        ' writes V.
        If fieldVariables.ElementItem(FieldVariableType.BendingMomentW) Is Nothing Then
            If model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D Then
                ' Load corrections are computed once per call for the whole model and then passed
                ' to every element's end-force calculation.
                Dim beamLoadCorrections As Dictionary(Of Integer, Double()) = model.SelectionProperties.BeamLoadCorrections(model, time, poses)
                For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Beam Or ElementType.SpringDamperGap)
                    If element.HasMechanics() Then
                        ' The temperature array is indexed from 1, with a placeholder 0.0 at index
                        ' 0. It holds the differences at element nodes 1 and 2, taken from the
                        ' global per-node array through the element's node numbers.
                        Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates3D(element, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId), False, beamLoadCorrections)
                        ' Elements for which no end forces come back are left without a value
                        ' instead of being set to zero.
                        If forces IsNot Nothing Then
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentV, element.ElemId, 1) = forces(5)
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentW, element.ElemId, 1) = forces(6)
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentV, element.ElemId, 2) = forces(11)
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentW, element.ElemId, 2) = forces(12)
                        End If
                    End If
                Next
            ElseIf model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.DynResp2D Then
                ' MinCode and DynResp2D use 2D elements, which have only an in-plane moment, so
                ' only W is written.
                For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D, ElementType.Beam Or ElementType.SpringDamperGap)
                    If element.HasMechanics() Then
                        Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates2D(element, fieldVariables, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId))
                        If forces IsNot Nothing Then
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentW, element.ElemId, 1) = forces(3)
                            fieldVariables.ElementValue(FieldVariableType.BendingMomentW, element.ElemId, 2) = forces(6)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shear force reads the same end-force arrays as bending: in 3D, entries 2 and 3 are V and W
    ''' at node 1 and entries 8 and 9 are V and W at node 2; in 2D, entries 2 and 5 are V at the two
    ''' ends. The guard tests V because both branches write it.
    ''' </summary>
    Private Sub GenerateShearForce(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.SectionForceV) Is Nothing Then
            If model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D Then
                Dim beamLoadCorrections As Dictionary(Of Integer, Double()) = model.SelectionProperties.BeamLoadCorrections(model, time, poses)
                For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Beam Or ElementType.SpringDamperGap)
                    If element.HasMechanics() Then
                        Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates3D(element, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId), False, beamLoadCorrections)
                        If forces IsNot Nothing Then
                            fieldVariables.ElementValue(FieldVariableType.SectionForceV, element.ElemId, 1) = forces(2)
                            fieldVariables.ElementValue(FieldVariableType.SectionForceW, element.ElemId, 1) = forces(3)
                            fieldVariables.ElementValue(FieldVariableType.SectionForceV, element.ElemId, 2) = forces(8)
                            fieldVariables.ElementValue(FieldVariableType.SectionForceW, element.ElemId, 2) = forces(9)
                        End If
                    End If
                Next
            ElseIf model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.DynResp2D Then
                For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D, ElementType.Beam Or ElementType.SpringDamperGap)
                    If element.HasMechanics() Then
                        Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates2D(element, fieldVariables, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId))
                        If forces IsNot Nothing Then
                            fieldVariables.ElementValue(FieldVariableType.SectionForceV, element.ElemId, 1) = forces(2)
                            fieldVariables.ElementValue(FieldVariableType.SectionForceV, element.ElemId, 2) = forces(5)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub GenerateTorsion(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Torsion is computed only in 3D (Static3D or DynResp3D). Entries 4 and 10 of the
        ' end-force array are the twisting moments at node 1 and node 2.
        If fieldVariables.ElementItem(FieldVariableType.Torsion) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
            Dim beamLoadCorrections As Dictionary(Of Integer, Double()) = model.SelectionProperties.BeamLoadCorrections(model, time, poses)
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Beam Or ElementType.SpringDamperGap)
                If element.HasMechanics() Then
                    Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates3D(element, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId), False, beamLoadCorrections)
                    If forces IsNot Nothing Then
                        fieldVariables.ElementValue(FieldVariableType.Torsion, element.ElemId, 1) = forces(4)
                        fieldVariables.ElementValue(FieldVariableType.Torsion, element.ElemId, 2) = forces(10)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Axial force for 2D and 3D beams, springs, gaps and dampers, by analysis type: MinCode,
    ''' DynResp2D, Static3D, DynResp3D. Each element starts with NoValue at both ends and takes its
    ''' force from the first matching source. 3D beams use entries 1 and 7 of the end-force array.
    ''' Springs, gaps, and isotropic or tension-only line elements use one linear tensile force for
    ''' both ends. Dampers in dynamic response are then overwritten with a viscous force.
    ''' </summary>
    Private Sub GenerateAxialForce(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, globalTemperatureDiffs As Double(), modelDimensions As Integer, poses As List(Of ElementPose))
        If fieldVariables.ElementItem(FieldVariableType.SectionForceU) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.DynResp2D Or model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
            ' Pretension section displacements are gathered once here and passed to
            ' LineTensileForceLinear for every element.
            Dim lineDisplacements As Dictionary(Of Integer, Double) = spPretensionSection.LineDisplacements(model)
            Dim beamLoadCorrections As Dictionary(Of Integer, Double()) = model.SelectionProperties.BeamLoadCorrections(model, time, poses)
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._2D Or Dimension._3D, ElementType.Beam Or ElementType.SpringDamperGap)
                If element.HasMechanics() Then
                    Dim force1 As Double = NoValue
                    Dim force2 As Double = NoValue
                    If element.IsBeam() AndAlso model.Is3D() Then
                        ' This call passes True where the bending, shear and torsion generators
                        ' pass False; otherwise the arguments are the same.
                        Dim forces As Double() = fieldVariables.BeamForcesInElementCoordinates3D(element, New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}, poses(element.ElemId), True, beamLoadCorrections)
                        If forces IsNot Nothing Then
                            force1 = forces(1)
                            force2 = forces(7)
                        End If
                    ElseIf element.IsSpring() Or element.MaterialNeverNone().MechanicalType = MaterialTypeType.Isotropic Or element.MaterialNeverNone().MechanicalType = MaterialTypeType.TensionOnly Or element.IsGap() Then
                        ' The same force is stored at both ends because this linear calculation
                        ' gives a single axial force per element.
                        Dim displacements As VectorDouble() = fieldVariables.NodeDisplacements(element, modelDimensions)
                        If displacements IsNot Nothing Then
                            Dim temperatureDiffs As Double() = New Double() {0.0, globalTemperatureDiffs(element(1)), globalTemperatureDiffs(element(2))}
                            force1 = ElementStressFunctions.LineTensileForceLinear(element, displacements, temperatureDiffs, model.Is3D(), lineDisplacements, poses(element.ElemId))
                            force2 = force1
                        End If
                    End If

                    ' In DynResp2D or DynResp3D, a damper's force is the damping coefficient times
                    ' the relative velocity of its ends along the undeformed axis, and it replaces
                    ' any force found above. Example: axis (1, 0, 0), end X velocities 0 and 0.2
                    ' and coefficient 100 give 20 at both ends. If any velocity component is
                    ' NoValue, the earlier result is kept.
                    If element.MaterialNeverNone().MechanicalType = MaterialTypeType.Damper AndAlso (model.AnalysisType = AnalysisTypeType.DynResp2D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
                        Dim velocity1 As New VectorDouble(fieldVariables.NodeValue(FieldVariableType.VelocityX, element(1)), fieldVariables.NodeValue(FieldVariableType.VelocityY, element(1)), fieldVariables.NodeValue(FieldVariableType.VelocityZ, element(1)))
                        Dim velocity2 As New VectorDouble(fieldVariables.NodeValue(FieldVariableType.VelocityX, element(2)), fieldVariables.NodeValue(FieldVariableType.VelocityY, element(2)), fieldVariables.NodeValue(FieldVariableType.VelocityZ, element(2)))
                        Dim direction As VectorDouble = element.GetCoordinatesNonDeformed(2, Nothing).Minus(element.GetCoordinatesNonDeformed(1, Nothing)).Normalized()
                        ' In 2D dynamic response, the Z components are cleared so only in-plane
                        ' motion contributes to the relative velocity.
                        If model.AnalysisType = AnalysisTypeType.DynResp2D Then
                            velocity1.Z = 0.0
                            velocity2.Z = 0.0
                            direction.Z = 0.0
                        End If
                        If Not velocity1.X = NoValue And Not velocity1.Y = NoValue And Not velocity1.Z = NoValue And Not velocity2.X = NoValue And Not velocity2.Y = NoValue And Not velocity2.Z = NoValue Then
                            Dim relativeVelocity As Double = velocity2.Dot(direction) - velocity1.Dot(direction)
                            force1 = element.MaterialNeverNone().Prop(MaterialProp.DampingCoefficient) * relativeVelocity
                            force2 = force1
                        End If
                    End If

                    ' NoValue here means no source produced a force, so the element is left
                    ' without an entry instead of storing the marker.
                    If force1 <> NoValue Then
                        fieldVariables.ElementValue(FieldVariableType.SectionForceU, element.ElemId, 1) = force1
                        fieldVariables.ElementValue(FieldVariableType.SectionForceU, element.ElemId, 2) = force2
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub GenerateForcePerLength(model As ModelData, fieldVariables As SolutionVariableCollection, globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Shell membrane and transverse shear forces per unit length, for Static3D or DynResp3D.
        ' Stresses are integrated through the thickness ply by ply with two-point Gauss
        ' quadrature. Elements missing nodal displacements or rotations get no value.
        If fieldVariables.ElementItem(FieldVariableType.ForcePerLengthU) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Shell)
                Dim displacements As VectorDouble() = fieldVariables.NodeDisplacements(element, 3)
                Dim rotations As VectorDouble() = fieldVariables.NodeRotations(element, 3)
                ' The nodal temperature-difference array is indexed from 1 to Etype and filled
                ' from the global per-node array through the element's node numbers.
                Dim temperatureDiffs(element.Etype) As Double
                For node As Integer = 1 To element.Etype
                    temperatureDiffs(node) = globalTemperatureDiffs(element(node))
                Next
                If displacements IsNot Nothing AndAlso rotations IsNot Nothing Then
                    ' The shell object is disposed at End Using. It is built with the element's
                    ' pose and returns per-node Vector6 stresses whose UU, VV, UV, VW and WU
                    ' fields are summed below.
                    Using shellElement As CurvedShell = CurvedShell.Create(element, poses(element.ElemId), Nothing)
                        ' Vector6 is used as a value type here (its fields are set without New),
                        ' so every entry starts at zero and the sums accumulate from there.
                        Dim forces(element.Etype) As Vector6
                        For ply As Integer = 1 To element.MaterialNeverNone().NumberOfPliesCompositeOrNot
                            Dim wBottom As Double = shellElement.WCoordinateFromMidsurface(ply, -1.0)
                            Dim wTop As Double = shellElement.WCoordinateFromMidsurface(ply, 1.0)
                            ' Positions -1 and 1 give Gauss points at t = ±1/(square root of 3),
                            ' which integrate polynomials up to cubic in t exactly across each
                            ' ply.
                            For gaussPoint As Integer = -1 To 1 Step 2
                                Dim t As Double = gaussPoint / Math.Sqrt(3.0)
                                Dim stresses As Vector6() = shellElement.StressLocalAtNodes(displacements, rotations, temperatureDiffs, ply, t)
                                ' Both Gauss weights are 1, and dw/dt is (wTop − wBottom)/2, so
                                ' each point contributes half the ply thickness. Example: one ply
                                ' from w = −0.5 to 0.5 under constant stress 10 gives 10 × 0.5 +
                                ' 10 × 0.5 = 10, which is stress times thickness.
                                Dim weight As Double = 1.0 * (wTop - wBottom) / 2.0
                                For node As Integer = 1 To element.Etype
                                    forces(node).UU += stresses(node).UU * weight
                                    forces(node).VV += stresses(node).VV * weight
                                    forces(node).UV += stresses(node).UV * weight
                                    forces(node).VW += stresses(node).VW * weight
                                    forces(node).WU += stresses(node).WU * weight
                                Next
                            Next
                        Next
                        For node As Integer = 1 To element.Etype
                            fieldVariables.ElementValue(FieldVariableType.ForcePerLengthU, element.ElemId, node) = forces(node).UU
                            fieldVariables.ElementValue(FieldVariableType.ForcePerLengthV, element.ElemId, node) = forces(node).VV
                            fieldVariables.ElementValue(FieldVariableType.ForcePerLengthUV, element.ElemId, node) = forces(node).UV
                            fieldVariables.ElementValue(FieldVariableType.ForcePerLengthVW, element.ElemId, node) = forces(node).VW
                            fieldVariables.ElementValue(FieldVariableType.ForcePerLengthWU, element.ElemId, node) = forces(node).WU
                        Next
                    End Using
                End If
            Next
        End If
    End Sub

    Private Sub GenerateMomentPerLength(model As ModelData, fieldVariables As SolutionVariableCollection, globalTemperatureDiffs As Double(), poses As List(Of ElementPose))
        ' Bending and twisting moments per unit length. They are integrated like
        ' GenerateForcePerLength, but each stress is also multiplied by its distance z from the
        ' midsurface. Transverse shear components produce no moment and are not accumulated.
        If fieldVariables.ElementItem(FieldVariableType.MomentPerLengthU) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.DynResp3D) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Shell)
                Dim displacements As VectorDouble() = fieldVariables.NodeDisplacements(element, 3)
                Dim rotations As VectorDouble() = fieldVariables.NodeRotations(element, 3)
                Dim temperatureDiffs(element.Etype) As Double
                For node As Integer = 1 To element.Etype
                    temperatureDiffs(node) = globalTemperatureDiffs(element(node))
                Next
                If displacements IsNot Nothing And rotations IsNot Nothing Then
                    Using shellElement As CurvedShell = CurvedShell.Create(element, poses(element.ElemId), Nothing)
                        Dim moments(element.Etype) As Vector6
                        For ply As Integer = 1 To element.MaterialNeverNone().NumberOfPliesCompositeOrNot
                            Dim wBottom As Double = shellElement.WCoordinateFromMidsurface(ply, -1.0)
                            Dim wTop As Double = shellElement.WCoordinateFromMidsurface(ply, 1.0)
                            For gaussPoint As Integer = -1 To 1 Step 2
                                Dim t As Double = gaussPoint / Math.Sqrt(3.0)
                                Dim stresses As Vector6() = shellElement.StressLocalAtNodes(displacements, rotations, temperatureDiffs, ply, t)
                                Dim weight As Double = 1.0 * (wTop - wBottom) / 2.0
                                ' Maps t in [−1, 1] linearly onto the ply's W range. Example: a
                                ' ply from −0.5 to 0.5 gives z = ±0.2887, and a stress of 12z then
                                ' sums to 12 × 0.0833 × 0.5 × 2 = 1, equal to the exact integral
                                ' of 12z² over the ply.
                                Dim z As Double = (wTop - wBottom) / 2.0 * t + (wBottom + wTop) / 2.0
                                For node As Integer = 1 To element.Etype
                                    moments(node).UU += stresses(node).UU * z * weight
                                    moments(node).VV += stresses(node).VV * z * weight
                                    moments(node).UV += stresses(node).UV * z * weight
                                Next
                            Next
                        Next
                        For node As Integer = 1 To element.Etype
                            fieldVariables.ElementValue(FieldVariableType.MomentPerLengthU, element.ElemId, node) = moments(node).UU
                            fieldVariables.ElementValue(FieldVariableType.MomentPerLengthV, element.ElemId, node) = moments(node).VV
                            fieldVariables.ElementValue(FieldVariableType.MomentPerLengthUV, element.ElemId, node) = moments(node).UV
                        Next
                    End Using
                End If
            Next
        End If
    End Sub

    Private Sub GenerateFailure(model As ModelData, fieldVariables As SolutionVariableCollection, globalTemperatureDiffs As Double(), modelDimensions As Integer, poses As List(Of ElementPose))
        ' Factor of safety for shells and continua in the listed static, dynamic and nonlinear
        ' analyses. For shells, a factor is computed at every ply, at both positions −1 and 1 and
        ' at every node, and each node keeps the smallest valid one. Composites also record which
        ' ply and position gave that minimum. Shell elements whose material has no Tsai-Wu or von
        ' Mises criterion are skipped entirely.
        If fieldVariables.ElementItem(FieldVariableType.FactorOfSafety) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.MinCode Or model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.StaticAxi Or model.AnalysisType = AnalysisTypeType.DynResp2D Or model.AnalysisType = AnalysisTypeType.DynResp3D Or model.AnalysisType = AnalysisTypeType.DynRespAxi Or model.AnalysisType = AnalysisTypeType.Nonlinear3D) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Shell)
                Dim material As MaterialProperties = element.MaterialNeverNone()
                Dim hasFailureCriterion As Boolean
                ' A composite counts as having a criterion when any of its plies has a material
                ' using Tsai-Wu or von Mises. Plies without a material are ignored in this test.
                If material.GeometricType = MaterialTypeType.Composite Then
                    hasFailureCriterion = False
                    For ply As Integer = 1 To material.NumberOfPlies
                        Dim plyMaterial As MaterialProperties = material.PlyMaterial(ply)
                        If plyMaterial IsNot Nothing AndAlso (plyMaterial.FailureType = MaterialTypeType.TsaiWu Or plyMaterial.FailureType = MaterialTypeType.VonMises) Then
                            hasFailureCriterion = True
                        End If
                    Next
                Else
                    hasFailureCriterion = material.FailureType = MaterialTypeType.TsaiWu Or material.FailureType = MaterialTypeType.VonMises
                End If

                If hasFailureCriterion Then
                    Dim displacements As VectorDouble() = fieldVariables.NodeDisplacements(element, modelDimensions)
                    Dim rotations As VectorDouble() = fieldVariables.NodeRotations(element, modelDimensions)
                    If displacements IsNot Nothing And rotations IsNot Nothing Then
                        Dim stresses As New ShellStresses(displacements, rotations, globalTemperatureDiffs, element, poses(element.ElemId), False)
                        ' Double.MaxValue marks a node that has no factor yet. A node that never
                        ' gets a valid factor keeps it and is left without a result below.
                        Dim minFactors(element.Etype) As Double
                        For node As Integer = 1 To element.Etype
                            minFactors(node) = Double.MaxValue
                        Next
                        Dim failingPly(element.Etype) As Integer
                        Dim failingPosition(element.Etype) As Integer
                        For ply As Integer = 1 To material.NumberOfPliesCompositeOrNot
                            Dim plyMaterial As MaterialProperties = Nothing
                            If material.GeometricType = MaterialTypeType.Composite Then
                                plyMaterial = material.PlyMaterial(ply)
                            End If
                            ' The stresses are looked up by ply, position (−1 or 1) and node, and
                            ' the position is stored as FailurePositionInLayer when that
                            ' combination gives the minimum.
                            For position As Integer = -1 To 1 Step 2
                                For node As Integer = 1 To element.Etype
                                    Dim localStress As Vector6 = stresses(ply, position, node)
                                    ' Rotates the in-plane stresses from element axes into ply
                                    ' axes by the ply angle (in radians, as Math.Cos and Math.Sin
                                    ' take). The transverse shears rotate by the angle itself.
                                    ' Example: angle 0 leaves XX = UU, YY = VV, XY = UV, YZ = VW,
                                    ' ZX = WU. Angle π/2 gives XX = VV, YY = UU, XY = −UV, YZ =
                                    ' −WU, ZX = VW.
                                    Dim angle As Double = material.PlyAnglePlyOrNot(ply)
                                    Dim plyStress As New Vector6()
                                    plyStress.XX = (localStress.UU + localStress.VV) / 2.0 + (localStress.UU - localStress.VV) / 2.0 * Math.Cos(2.0 * angle) + localStress.UV * Math.Sin(2.0 * angle)
                                    plyStress.YY = (localStress.UU + localStress.VV) / 2.0 - (localStress.UU - localStress.VV) / 2.0 * Math.Cos(2.0 * angle) - localStress.UV * Math.Sin(2.0 * angle)
                                    plyStress.XY = -(localStress.UU - localStress.VV) / 2.0 * Math.Sin(2.0 * angle) + localStress.UV * Math.Cos(2.0 * angle)
                                    plyStress.YZ = -Math.Sin(angle) * localStress.WU + Math.Cos(angle) * localStress.VW
                                    plyStress.ZX = Math.Cos(angle) * localStress.WU + Math.Sin(angle) * localStress.VW
                                    Dim safetyFactor As Double
                                    ' Composites evaluate each ply with that ply's own material.
                                    ' Other shells use the element material for every ply.
                                    If material.GeometricType = MaterialTypeType.Composite Then
                                        safetyFactor = FactorOfSafety(plyMaterial, plyStress)
                                    Else
                                        safetyFactor = FactorOfSafety(material, plyStress)
                                    End If
                                    ' The strict less-than keeps the earliest ply and position, in
                                    ' loop order, when factors tie. NoValue factors, such as those
                                    ' from a material with NoFailureType, are never chosen as the
                                    ' minimum.
                                    If Not safetyFactor = NoValue And safetyFactor < minFactors(node) Then
                                        minFactors(node) = safetyFactor
                                        failingPly(node) = ply
                                        failingPosition(node) = position
                                    End If
                                Next
                            Next
                        Next
                        For node As Integer = 1 To element.Etype
                            ' Ply and position are written only for composites, matching the extra
                            ' components ComponentsStatic lists for FactorOfSafety.
                            If minFactors(node) <> Double.MaxValue Then
                                fieldVariables.ElementValue(FieldVariableType.FactorOfSafety, element.ElemId, node) = minFactors(node)
                                If material.GeometricType = MaterialTypeType.Composite Then
                                    fieldVariables.ElementValue(FieldVariableType.FirstLayerToFail, element.ElemId, node) = failingPly(node)
                                    fieldVariables.ElementValue(FieldVariableType.FailurePositionInLayer, element.ElemId, node) = failingPosition(node)
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Continuum elements of any dimension with a von Mises criterion take their factor
            ' directly from their nodal stresses. Unlike shells, no minimum is taken, and a
            ' NoValue factor is stored as it is.
            For Each element As ElementWrapper In New FilteredElements(model, Dimension.All, ElementType.Continuum)
                If element.MaterialNeverNone().FailureType = MaterialTypeType.VonMises Then
                    Dim stresses As Vector6() = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, element, globalTemperatureDiffs, fieldVariables, poses(element.ElemId), True, model.IncompatibleModeHex8)
                    If stresses IsNot Nothing Then
                        For node As Integer = 1 To element.Etype
                            fieldVariables.ElementValue(FieldVariableType.FactorOfSafety, element.ElemId, node) = FactorOfSafety(element.MaterialNeverNone(), stresses(node))
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the load multiplier R at which the stress state s reaches failure. Von Mises: the
    ''' FirstFailure property divided by the equivalent stress, so 250 over 100 gives 2.5. Tsai-Wu:
    ''' the positive root of quadratic·R² + linear·R − 1 = 0, where the interaction coefficient f12
    ''' is the LastFailure property times the square root of f11·f22. NoFailureType gives NoValue,
    ''' and any other failure type throws.
    ''' </summary>
    Private Shared Function FactorOfSafety(material As MaterialProperties, s As Vector6) As Double
        Dim factor As Double
        Select Case material.FailureType
            Case MaterialTypeType.VonMises
                factor = material.Prop(MaterialProp.FirstFailure) / SolutionVariableCollection.VonMisesEquivalentStress(s)
            Case MaterialTypeType.TsaiWu
                Dim f1 As Double = 1.0 / material.Prop(MaterialProp.TensileStrength1) - 1.0 / material.Prop(MaterialProp.CompressiveStrength1)
                Dim f2 As Double = 1.0 / material.Prop(MaterialProp.TensileStrength2) - 1.0 / material.Prop(MaterialProp.CompressiveStrength2)
                Dim f11 As Double = 1.0 / (material.Prop(MaterialProp.TensileStrength1) * material.Prop(MaterialProp.CompressiveStrength1))
                Dim f22 As Double = 1.0 / (material.Prop(MaterialProp.TensileStrength2) * material.Prop(MaterialProp.CompressiveStrength2))
                Dim f66 As Double = 1.0 / material.Prop(MaterialProp.ShearStrength12) ^ 2.0
                Dim f12 As Double = material.Prop(MaterialProp.LastFailure) * Math.Sqrt(f11 * f22)
                Dim quadratic As Double = f11 * s.XX ^ 2.0 + f22 * s.YY ^ 2.0 + 2.0 * f12 * s.XX * s.YY + f66 * s.XY ^ 2.0
                Dim linear As Double = f1 * s.XX + f2 * s.YY
                ' Example: equal tensile and compressive strengths of 10 in direction 1 give f1 =
                ' 0 and f11 = 0.01. With only s.XX = 5, quadratic is 0.25 and linear is 0, so R =
                ' 1 / 0.5 = 2, which is strength over stress.
                factor = (-linear + Math.Sqrt(linear ^ 2.0 + 4.0 * quadratic)) / (2.0 * quadratic)
            Case MaterialTypeType.NoFailureType
                factor = NoValue
            Case Else
                Throw New Exception("E987345")
        End Select
        ' Any NaN or infinity becomes NoValue, the value this class uses throughout
        ' to mean "no result". For example, zero stress under von Mises gives FirstFailure / 0 =
        ' infinity. Callers must test for this marker and not treat it as a real factor.
        If CommonUtilities.IsNaNOrInfinity(factor) Then
            factor = NoValue
        End If
        Return factor
    End Function

    Private Sub GenerateStrainEnergyDensity(model As ModelData, fieldVariables As SolutionVariableCollection, globalTemperatureDiffs As Double(), modelDimensions As Integer, poses As List(Of ElementPose))
        ' Strain energy density for 3D non-piezoelectric continua with isotropic mechanical
        ' material, in Static3D or Eigen3D. At each node it is half the sum of the six
        ' stress-times-strain products. Strains are evaluated at each node's natural coordinates
        ' R, S, T. Stresses come from StressContinuumOneElement, the same routine GenerateFailure
        ' uses for continua.
        If fieldVariables.ElementItem(FieldVariableType.StrainEnergyDensity) Is Nothing AndAlso (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.Eigen3D) Then
            For Each element As ElementWrapper In New FilteredElements(model, Dimension._3D, ElementType.Continuum)
                Dim material As MaterialProperties = element.MaterialNeverNone()
                If Not element.IsPiezoElectric() AndAlso material.MechanicalType = MaterialTypeType.Isotropic Then
                    Dim displacements As VectorDouble() = fieldVariables.NodeDisplacements(element, 3)
                    If displacements IsNot Nothing Then
                        Dim temperatureDiffs(element.Etype) As Double
                        For node As Integer = 1 To element.Etype
                            temperatureDiffs(node) = globalTemperatureDiffs(element(node))
                        Next
                        Dim strains(element.Etype) As Vector6
                        Dim incompatibleHex As IncompatibleHex8 = Nothing
                        ' The IncompatibleHex8 helper is built only for HEX8 shapes when the model
                        ' enables incompatible modes, and Nothing is passed otherwise. The same
                        ' model flag is also passed to the stress routine below, so strains and
                        ' stresses use matching element formulations.
                        If element.Shape = ShapeType.HEX8 AndAlso model.IncompatibleModeHex8 Then
                            incompatibleHex = New IncompatibleHex8(element, poses(element.ElemId))
                        End If
                        For node As Integer = 1 To element.Etype
                            ' Nodal temperature differences and the three thermal expansion
                            ' coefficients are passed along with the displacements, so the strain
                            ' routine has everything it needs to separate thermal strain.
                            strains(node) = SolutionVariableCollection.MechanicalStrainSolidAtOnePoint(element, element.GetAllCoordinatesNonDeformed(Nothing), temperatureDiffs, displacements, element.Node_R(node), element.Node_S(node), element.Node_T(node), material.CalcProp(MaterialProp.ThermalExpansionX, False), material.CalcProp(MaterialProp.ThermalExpansionY, False), material.CalcProp(MaterialProp.ThermalExpansionZ, False), poses(element.ElemId), incompatibleHex)
                        Next
                        Dim stresses As Vector6() = ElementStressFunctions.StressContinuumOneElement(model.AnalysisType, element, globalTemperatureDiffs, fieldVariables, poses(element.ElemId), True, model.IncompatibleModeHex8)
                        If stresses IsNot Nothing Then
                            For node As Integer = 1 To element.Etype
                                Dim stress As Vector6 = stresses(node)
                                Dim strain As Vector6 = strains(node)
                                ' Example: stress XX = 200 with strain XX = 0.001 and all other
                                ' components zero gives 0.5 × 0.2 = 0.1.
                                Dim energyDensity As Double = 0.5 * (stress.XX * strain.XX + stress.YY * strain.YY + stress.ZZ * strain.ZZ + stress.XY * strain.XY + stress.YZ * strain.YZ + stress.ZX * strain.ZX)
                                fieldVariables.ElementValue(FieldVariableType.StrainEnergyDensity, element.ElemId, node) = energyDensity
                            Next
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For CCX results, derives Zienkiewicz-Zhu principal stresses or von Mises stress at nodes
    ''' from the six recovered stress components. Principal stresses return at once if they already
    ''' exist. Von Mises has no such check and is recomputed on each call. Any other MacroId passes
    ''' through both Select blocks without effect.
    ''' </summary>
    Private Sub GenerateForCcx(fieldVariables As SolutionVariableCollection)
        Select Case MacroId
            Case FieldVariableType.ZZStressPrincipal1
                If fieldVariables.NodeItem(FieldVariableType.ZZStressPrincipal1) IsNot Nothing Then
                    Return
                End If
        End Select

        Select Case MacroId
            Case FieldVariableType.ZZStressPrincipal1, FieldVariableType.ZZStressVonMises
                Dim components As FieldVariableType() = ZZstressTensorComponents
                Dim firstComponent As NodeFieldVariable = fieldVariables.NodeItem(components(0))
                If firstComponent IsNot Nothing Then
                    ' Nodes are numbered from 1 to the first component's Count, so the other five
                    ' components are expected to cover the same node numbers.
                    For node As Integer = 1 To firstComponent.Count
                        Dim allDefined As Boolean = True
                        For Each component As FieldVariableType In components
                            ' One missing component makes the whole tensor unusable, so such nodes
                            ' get no derived value instead of a partial one.
                            If fieldVariables.NodeValue(component, node) = NoValue Then
                                allDefined = False
                                Exit For
                            End If
                        Next
                        If allDefined Then
                            Dim stress As Vector6
                            stress.XX = fieldVariables.NodeValue(components(0), node)
                            stress.YY = fieldVariables.NodeValue(components(1), node)
                            stress.ZZ = fieldVariables.NodeValue(components(2), node)
                            stress.XY = fieldVariables.NodeValue(components(3), node)
                            stress.YZ = fieldVariables.NodeValue(components(4), node)
                            stress.ZX = fieldVariables.NodeValue(components(5), node)
                            Select Case MacroId
                                Case FieldVariableType.ZZStressPrincipal1
                                    Dim principal1, principal2, principal3 As Double
                                    SolutionVariableCollection.PrincipalStress3D(stress, principal1, principal2, principal3)
                                    fieldVariables.NodeValue(FieldVariableType.ZZStressPrincipal1, node) = principal1
                                    fieldVariables.NodeValue(FieldVariableType.ZZStressPrincipal2, node) = principal2
                                    fieldVariables.NodeValue(FieldVariableType.ZZStressPrincipal3, node) = principal3
                                Case FieldVariableType.ZZStressVonMises
                                    fieldVariables.NodeValue(FieldVariableType.ZZStressVonMises, node) = SolutionVariableCollection.VonMisesEquivalentStress(stress)
                            End Select
                        End If
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fills this quantity into the collection, depending on the solver. For the internal solver it
    ''' calls at most one generator chosen by MacroId and then node-averages; ids with no generator
    ''' here, such as Temperature, are only averaged. CCX derives the Zienkiewicz-Zhu results and
    ''' averages only when model.Femaster is set. Radioss and Mystran only average. CodeAster
    ''' averages only force and moment per length. Any other solver does nothing.
    ''' </summary>
    Public Overloads Overrides Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, globalTemperatureDiffs As Double(), poses As List(Of ElementPose), modeFrequency As Double?)
        Select Case model.Solver
            Case SolverType.Internal
                ' IsStress is true only for StrainEnergyDensity, so this exit skips that quantity
                ' when stress stiffness is applied, and no averaging is done in that case either.
                If Me.IsStress And model.StressStiffnessApply() Then
                    Return
                End If

                ' The model's dimension count (3 or 2) is passed to the generators that fetch
                ' nodal displacements and rotations for failure, axial force and strain energy.
                Dim modelDimensions As Integer
                If model.Is3D Then
                    modelDimensions = 3
                Else
                    modelDimensions = 2
                End If

                Select Case MacroId
                    Case FieldVariableType.ElectricCurrent
                        GenerateElectricCurrent(model, fieldVariables)
                    Case FieldVariableType.PowerDensity
                        GeneratePowerDensity(model, fieldVariables, temperatures, poses)
                    Case FieldVariableType.ElectricalEnergyDensity
                        GenerateElectricalEnergyDensity(model, fieldVariables, poses)
                    Case FieldVariableType.dPdX
                        GeneratePressureGradient(model, fieldVariables)
                    Case FieldVariableType.TwistAngle
                        GenerateTwistAngle(model, fieldVariables, poses)
                    Case FieldVariableType.BendingMomentV ' for 2D beams at least
                        GenerateBendingMomentNew(model, fieldVariables, time, globalTemperatureDiffs, poses)
                    Case FieldVariableType.SectionForceV ' for 2D beams at least
                        GenerateShearForce(model, fieldVariables, time, globalTemperatureDiffs, poses)
                    Case FieldVariableType.Torsion
                        GenerateTorsion(model, fieldVariables, time, globalTemperatureDiffs, poses)
                    Case FieldVariableType.SectionForceU
                        GenerateAxialForce(model, fieldVariables, time, globalTemperatureDiffs, modelDimensions, poses)
                    Case FieldVariableType.ForcePerLengthU
                        GenerateForcePerLength(model, fieldVariables, globalTemperatureDiffs, poses)
                    Case FieldVariableType.MomentPerLengthU
                        GenerateMomentPerLength(model, fieldVariables, globalTemperatureDiffs, poses)
                    Case FieldVariableType.FactorOfSafety
                        GenerateFailure(model, fieldVariables, globalTemperatureDiffs, modelDimensions, poses)
                    Case FieldVariableType.StrainEnergyDensity
                        GenerateStrainEnergyDensity(model, fieldVariables, globalTemperatureDiffs, modelDimensions, poses)
                End Select
                ' Averaging runs even when the generator returned early because its output already
                ' existed or the analysis type did not match.
                NodeAveraging(model, fieldVariables)

            Case SolverType.CCX
                GenerateForCcx(fieldVariables)
                If model.Femaster Then
                    NodeAveraging(model, fieldVariables)
                End If

            Case SolverType.Radioss
                NodeAveraging(model, fieldVariables)

            Case SolverType.Mystran
                NodeAveraging(model, fieldVariables)
            Case SolverType.CodeAster
                'not implemented that CodeAster gives us nodal data, so it needs to be done here
                If Me.MacroId = FieldVariableType.ForcePerLengthU Or Me.MacroId = FieldVariableType.MomentPerLengthU Then
                    NodeAveraging(model, fieldVariables)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lists the field variables that must already be in the collection before Generate runs for
    ''' this id and solver. An empty list means none. The internal entries match what the generators
    ''' read: beam and shell resultants need displacements and rotations, and axial force also needs
    ''' velocities for dampers.
    ''' </summary>
    Public Overrides Function Dependencies(solver As SolverType) As IList(Of FieldVariableType)
        Select Case solver
            Case SolverType.Internal
                Select Case MacroId
                    Case FieldVariableType.ElectricCurrent
                        Return {FieldVariableType.ElectricPotential}
                    Case FieldVariableType.PowerDensity
                        Return {FieldVariableType.ElectricPotential}
                    Case FieldVariableType.ElectricalEnergyDensity
                        Return {FieldVariableType.ElectricPotential}
                    Case FieldVariableType.dPdX
                        Return {FieldVariableType.Pressure}
                    Case FieldVariableType.TwistAngle
                        Return {FieldVariableType.RotationX}
                    Case FieldVariableType.BendingMomentV
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.SectionForceV
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.Torsion
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.SectionForceU
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.VelocityMag}
                    Case FieldVariableType.ForcePerLengthU
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.MomentPerLengthU
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                    Case FieldVariableType.FactorOfSafety
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX, FieldVariableType.ElectricPotential}
                    Case FieldVariableType.StrainEnergyDensity
                        Return {FieldVariableType.DisplacementMag, FieldVariableType.RotationX}
                End Select
            ' Under CCX, the derived Zienkiewicz-Zhu results need the recovered stress tensor,
            ' which GenerateForCcx reads starting from its XX component.
            Case SolverType.CCX
                Select Case MacroId
                    Case FieldVariableType.ZZStressPrincipal1
                        Return {FieldVariableType.ZienkiewiczZhuStressXX}
                    Case FieldVariableType.ZZStressVonMises
                        Return {FieldVariableType.ZienkiewiczZhuStressXX}
                End Select
        End Select
        Return New List(Of FieldVariableType)()
    End Function

    ''' <summary>
    ''' Element types this quantity can be shown on. Most ids ignore the solver. RotationX and
    ''' StrainEnergyDensity depend on it, and a solver not listed in their inner Select falls
    ''' through to the final return of ElementType.All. Flags are combined with Or, so Beam Or
    ''' SpringDamperGap allows either kind.
    ''' </summary>
    Public Overrides Function ValidElementTypes(solver As SolverType) As ElementType
        Select Case MacroId
            Case FieldVariableType.BendingMomentV
                Return ElementType.Beam Or ElementType.SpringDamperGap
            Case FieldVariableType.Pressure
                Return ElementType.Continuum
            Case FieldVariableType.RotationX
                Select Case solver
                    Case SolverType.Internal
                        Return ElementType.Beam Or ElementType.Shell
                    Case SolverType.Radioss
                        Return ElementType.All
                    Case SolverType.Mystran
                        Return ElementType.All
                    Case SolverType.CodeAster
                        Return ElementType.Beam Or ElementType.Shell
                End Select
            Case FieldVariableType.SectionForceV
                Return ElementType.Beam Or ElementType.SpringDamperGap
            Case FieldVariableType.Temperature
                Return ElementType.All
            Case FieldVariableType.SectionForceU
                Return ElementType.Beam Or ElementType.SpringDamperGap
            Case FieldVariableType.Torsion
                Return ElementType.Beam Or ElementType.SpringDamperGap
            Case FieldVariableType.ElectricPotential
                Return ElementType.All
            Case FieldVariableType.ElectricCurrent
                Return ElementType.Resistor
            Case FieldVariableType.dPdX
                Return ElementType.Continuum
            Case FieldVariableType.PowerDensity
                Return ElementType.Shell Or ElementType.Continuum Or ElementType.DCBeam
            Case FieldVariableType.ElectricalEnergyDensity
                Return ElementType.Continuum
            Case FieldVariableType.TwistAngle
                Return ElementType.Beam Or ElementType.SpringDamperGap
            Case FieldVariableType.MomentPerLengthU
                Return ElementType.Shell
            Case FieldVariableType.ForcePerLengthU
                Return ElementType.Shell
            Case FieldVariableType.FactorOfSafety
                Return ElementType.Shell Or ElementType.Continuum
            Case FieldVariableType.ZienkiewiczZhuStressXX
                Return ElementType.All
            Case FieldVariableType.ZZStressPrincipal1
                Return ElementType.All
            Case FieldVariableType.ZZStressVonMises
                Return ElementType.All
            Case FieldVariableType.StrainEnergyDensity
                Select Case solver
                    Case SolverType.Internal
                        Return ElementType.Continuum
                    Case SolverType.CCX
                        Return ElementType.All
                End Select
            Case FieldVariableType.EquivalentPlasticStrain
                Return ElementType.All
            Case FieldVariableType.ContactDisplacementNormal
                Return ElementType.All
            Case FieldVariableType.ContactPressure
                Return ElementType.All
            Case FieldVariableType.ContactState
                Return ElementType.All
            Case FieldVariableType.ElementTimeStep
                Return ElementType.All
            Case Else
                Return ElementType.All
        End Select
        Return ElementType.All
    End Function

    ' Copied from FieldVariableIdTypeX.ActiveAnalysisType and .Dependencies
    Public Shared Function ValidityAnalysisTypeStatic(macroId As FieldVariableType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        ' Decides whether an id is offered for a given analysis type and solver. Ids with no
        ' solver split, such as ElectricCurrent, are valid for their listed analysis types with
        ' any solver. Temperature under CCX and ContactState defer to other classes. Ids outside
        ' MacroIds throw.
        Select Case macroId
            Case FieldVariableType.BendingMomentV
                Select Case solver
                    ' For the internal solver, these analysis types are the same ones
                    ' GenerateBendingMomentNew computes for, so the two lists must change together
                    ' or the quantity is offered without being generated.
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.Pressure
                Return analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D

            Case FieldVariableType.RotationX
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.Buckling3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.SectionForceV
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.Temperature
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.ThermalSteady3D Or analysisType = AnalysisTypeType.ThermalTransient3D
                    Case SolverType.CCX
                        Return spTemperature.ValidityAnalysisType(analysisType, solver, False)
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.SectionForceU
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.Torsion
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ElectricPotential
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DCCurrent3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ElectricCurrent
                Return analysisType = AnalysisTypeType.DCCurrent3D

            Case FieldVariableType.dPdX
                Return analysisType = AnalysisTypeType.HelmholtzAcoustic2D

            Case FieldVariableType.PowerDensity
                Return analysisType = AnalysisTypeType.DCCurrent3D

            Case FieldVariableType.ElectricalEnergyDensity
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.TwistAngle
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.MomentPerLengthU
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ForcePerLengthU
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.DynResp3D
                    Case SolverType.Mystran
                        Return analysisType = AnalysisTypeType.Static3D
                    Case SolverType.CodeAster
                        Return analysisType = AnalysisTypeType.Nonlinear3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.FactorOfSafety
                ' The internal list matches the analysis types GenerateFailure checks, so the two
                ' must stay in step.
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi
                    Case Else
                        Return False
                End Select

            ' The three Zienkiewicz-Zhu ids are offered only with CCX, which matches Generate
            ' deriving them only in its CCX branch.
            Case FieldVariableType.ZienkiewiczZhuStressXX, FieldVariableType.ZZStressPrincipal1, FieldVariableType.ZZStressVonMises
                Select Case solver
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case FieldVariableType.StrainEnergyDensity
                Select Case solver
                    Case SolverType.Internal
                        Return analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.NonlinearDynResp3D Or analysisType = AnalysisTypeType.Eigen3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.EquivalentPlasticStrain
                Select Case solver
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ContactDisplacementNormal, FieldVariableType.ContactPressure
                Select Case solver
                    Case SolverType.CCX
                        Return analysisType = AnalysisTypeType.Nonlinear3D Or analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select

            Case FieldVariableType.ContactState
                Return spContact.ValidityAnalysisType(analysisType, solver)

            Case FieldVariableType.ElementTimeStep
                Select Case solver
                    Case SolverType.Radioss
                        Return analysisType = AnalysisTypeType.NonlinearDynResp3D
                    Case Else
                        Return False
                End Select
            Case Else
                Throw New Exception("E083335")
        End Select
    End Function

    Public Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return ValidityAnalysisTypeStatic(MacroId, analysisType, solver)
    End Function

    ''' <summary>
    ''' Returns the value range used for display. When the base class gives a range and factor of
    ''' safety is the active variable, the maximum is capped at UIState.FoSMax. When the base gives
    ''' no range, bending moment and shear force fall back to one range combining their V and W
    ''' components, and every other id returns Nothing.
    ''' </summary>
    Public Overrides Function ActiveMaxAndMin(fieldVariables As SolutionVariableCollection) As MaxAndMinClass
        Dim maxAndMin As MaxAndMinClass = MyBase.ActiveMaxAndMin(fieldVariables)
        If maxAndMin IsNot Nothing AndAlso Me.ActiveFieldVariableId(fieldVariables) = FieldVariableType.FactorOfSafety Then
            maxAndMin.CapMax = UIState.FoSMax
        End If

        If maxAndMin Is Nothing Then
            '  allow reuse of old maxAndMin
            If Not fieldVariables Is FieldVariablesForMultiMaxAndMin Then
                MultiMaxAndMin = Nothing
            End If
            If MultiMaxAndMin Is Nothing Then
                Select Case MacroId
                    Case FieldVariableType.BendingMomentV
                        ' The storage kind for the combined range is taken from BendingMomentW's
                        ' preferred kind and then applied to both V and W.
                        Dim thingTypeId As SolutionVariableCollection.FieldVariableThingType =
                            fieldVariables.PreferredThingId(FieldVariableType.BendingMomentW, SolutionVariableCollection.FieldVariableThingType.ElementValues)
                        MultiMaxAndMin = MaxAndMinClass.CombineMaxAndMin(fieldVariables, thingTypeId, {FieldVariableType.BendingMomentV, FieldVariableType.BendingMomentW})
                        FieldVariablesForMultiMaxAndMin = fieldVariables
                    Case FieldVariableType.SectionForceV
                        Dim thingTypeId As SolutionVariableCollection.FieldVariableThingType =
                            fieldVariables.PreferredThingId(FieldVariableType.SectionForceV, SolutionVariableCollection.FieldVariableThingType.ElementValues)
                        MultiMaxAndMin = MaxAndMinClass.CombineMaxAndMin(fieldVariables, thingTypeId, {FieldVariableType.SectionForceV, FieldVariableType.SectionForceW})
                        FieldVariablesForMultiMaxAndMin = fieldVariables
                End Select
            End If
            maxAndMin = MultiMaxAndMin
        End If
        Return maxAndMin
    End Function

    ''' <summary>
    ''' True only for strain energy density. Generate uses this to skip that quantity when the model
    ''' applies stress stiffness.
    ''' </summary>
    Public Overrides ReadOnly Property IsStress As Boolean
        Get
            Return Me.MacroId = FieldVariableType.StrainEnergyDensity
        End Get
    End Property

End Class
