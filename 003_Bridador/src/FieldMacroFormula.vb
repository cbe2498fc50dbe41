''' <summary>
''' Turns a user-typed formula into a scalar field with one value per mesh node. VariableList builds
''' one fixed ordered list of inputs: coordinates, time, built-in solution variables, per-ply
''' variants of those variables, and material properties. A variable's 1-based position in that list
''' is the index shared by VariableNames, UserFormula.HasVariable and the per-node input array in
''' Generate. Generate deletes the old output, checks that every input the formula uses is
''' available, and converts native inputs into the user units held in Units. It then evaluates the
''' formula and stores the result, converted back from ResultUnit to native units, under
''' ScalarFieldVariableId. ReadLimlFile and WriteLimlFile persist the units, the formula text and
''' the output variable names, and AssignFieldVariableNamesAndIds registers any output ids that are
''' still unset.
''' </summary>
Friend Class FieldMacroFormula
    Inherits FieldMacroBase

    ''' <summary>
    ''' Symbols of VariableList in the same order, so entry i-1 is the name of formula variable i;
    ''' every MathExpression built here is parsed against this array.
    ''' </summary>
    Private ReadOnly VariableNames() As String
    Private _Name As String
    ''' <summary>
    ''' Never Nothing after construction, and never edited in place: every change parses new text
    ''' into a fresh MathExpression against VariableNames.
    ''' </summary>
    Private UserFormula As MathExpression
    ''' <summary>
    ''' Unit the formula's result is expressed in; Generate passes the evaluated value through its
    ''' ConvertToNative before storing it. It starts dimensionless until a file or caller sets
    ''' another.
    ''' </summary>
    Private _ResultUnit As New UnitClass(QuantityType.Dimensionless)
    ''' <summary>
    ''' ReadLimlFile sets this from the field attributes it finds, and Generate sets it to
    ''' ScalarField; Components, IncludedFieldVariables, VectorMagnitude and WriteLimlFile all
    ''' branch on it.
    ''' </summary>
    Private ResultType As FieldType
    Private ScalarFieldVariableId As FieldVariableType
    ''' <summary>
    ''' Four slots: 0 is the magnitude, 1 to 3 are the X, Y and Z components, matching the keys
    ''' Components returns and the attributes WriteLimlFile writes.
    ''' </summary>
    Private VectorFieldVariableIds(3) As FieldVariableType
    ''' <summary>
    ''' One unit per quantity rather than per variable, so variables sharing a quantity (x, y and z
    ''' all use QuantityType.First) are converted with the same unit. Generate looks up every used
    ''' variable's QuantityId here, so each quantity in VariableList needs an entry.
    ''' </summary>
    Private Units As New Dictionary(Of QuantityType, UnitClass)



    Sub New()
        MyBase.new()
        ' The list is rebuilt here and in every method that indexes variables; all calls produce
        ' the same order, which keeps those indexes aligned with VariableNames.
        Dim vars = VariableList()
        ReDim VariableNames(vars.Count() - 1)
        ' Every quantity a variable may have gets its unit of the default system, as a read file
        ' gives them; the formula takes its inputs in these units.
        For i = 1 To vars.Count()
            VariableNames(i - 1) = vars(i - 1).Symbol
            Units(vars(i - 1).QuantityId) = CommonCode.DefaultUnitSystem(vars(i - 1).QuantityId)
        Next
        ' Used only as a set: a symbol appearing twice would give two variable positions one name,
        ' so construction fails on the second occurrence. As an example, "s.uu.1" and the ply
        ' symbol "s.uu.1b" differ and pass.
        Dim varExist As New Dictionary(Of String, Integer)
        For Each s In VariableNames
            If varExist.ContainsKey(s) Then
                Throw New Exception("E118914")
            End If
            varExist(s) = 0
        Next
        ' An empty formula makes UserFormula usable before any text exists, since other members
        ' call HasVariable, HasError and RawExpression on it without a null check.
        UserFormula = New MathExpression("", VariableNames)
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Order is the contract: each entry's index is the variable index used by the formula, so
    ''' adding an entry changes the index of everything after it. Symbols must be unique or the
    ''' constructor throws, and field-variable entries must be built-in ids or VariableData throws.
    ''' </summary>
    Public Shared Function VariableList() As IList(Of VariableData)
        Dim ret As New List(Of VariableData)
        ' Maps the through-thickness position iz of -1, 0 and 1 to a suffix through charZ(iz + 1),
        ' giving "b", "m" and "t" respectively.
        Dim charZ() = {"b", "m", "t"}
        ret.Add(New VariableData(VariableData.VariableType.x, "x"))
        ret.Add(New VariableData(VariableData.VariableType.y, "y"))
        ret.Add(New VariableData(VariableData.VariableType.z, "z"))
        ret.Add(New VariableData(VariableData.VariableType.t, "t"))
        ret.Add(New VariableData(FieldVariableType.DisplacementX, "u.x"))
        ret.Add(New VariableData(FieldVariableType.DisplacementY, "u.y"))
        ret.Add(New VariableData(FieldVariableType.DisplacementZ, "u.z"))
        ret.Add(New VariableData(FieldVariableType.ContactDisplacementNormal, "cdis.c"))
        ret.Add(New VariableData(FieldVariableType.ContactDisplacementTangential1, "cdis.1"))
        ret.Add(New VariableData(FieldVariableType.ContactDisplacementTangential2, "cdis.2"))
        ret.Add(New VariableData(FieldVariableType.RotationX, "r.x"))
        ret.Add(New VariableData(FieldVariableType.RotationY, "r.y"))
        ret.Add(New VariableData(FieldVariableType.RotationZ, "r.z"))
        ret.Add(New VariableData(FieldVariableType.AccelerationX, "a.x"))
        ret.Add(New VariableData(FieldVariableType.AccelerationY, "a.y"))
        ret.Add(New VariableData(FieldVariableType.AccelerationZ, "a.z"))
        ret.Add(New VariableData(FieldVariableType.VelocityX, "v.x"))
        ret.Add(New VariableData(FieldVariableType.VelocityY, "v.y"))
        ret.Add(New VariableData(FieldVariableType.VelocityZ, "v.z"))
        ret.Add(New VariableData(FieldVariableType.TwistAngle, "r.u"))
        ret.Add(New VariableData(FieldVariableType.AngularVelocityX, "av.x"))
        ret.Add(New VariableData(FieldVariableType.AngularVelocityY, "av.y"))
        ret.Add(New VariableData(FieldVariableType.AngularVelocityZ, "av.z"))
        ret.Add(New VariableData(FieldVariableType.SectionForceU, "FI.u"))
        ret.Add(New VariableData(FieldVariableType.SectionForceV, "FI.v"))
        ret.Add(New VariableData(FieldVariableType.SectionForceW, "FI.w"))
        ret.Add(New VariableData(FieldVariableType.Torsion, "MI.u"))
        ret.Add(New VariableData(FieldVariableType.BendingMomentV, "MI.v"))
        ret.Add(New VariableData(FieldVariableType.BendingMomentW, "MI.w"))
        ret.Add(New VariableData(FieldVariableType.MomentPerLengthU, "ML.uu"))
        ret.Add(New VariableData(FieldVariableType.MomentPerLengthV, "ML.vv"))
        ret.Add(New VariableData(FieldVariableType.MomentPerLengthUV, "ML.uv"))
        ret.Add(New VariableData(FieldVariableType.ForcePerLengthU, "FL.uu"))
        ret.Add(New VariableData(FieldVariableType.ForcePerLengthV, "FL.vv"))
        ret.Add(New VariableData(FieldVariableType.ForcePerLengthUV, "FL.uv"))
        ret.Add(New VariableData(FieldVariableType.ForcePerLengthVW, "FL.vw"))
        ret.Add(New VariableData(FieldVariableType.ForcePerLengthWU, "FL.wu"))
        ret.Add(New VariableData(FieldVariableType.ReactionForceX, "FR.x"))
        ret.Add(New VariableData(FieldVariableType.ReactionForceY, "FR.y"))
        ret.Add(New VariableData(FieldVariableType.ReactionForceZ, "FR.z"))
        ret.Add(New VariableData(FieldVariableType.ReactionMomentX, "MR.x"))
        ret.Add(New VariableData(FieldVariableType.ReactionMomentY, "MR.y"))
        ret.Add(New VariableData(FieldVariableType.ReactionMomentZ, "MR.z"))
        ret.Add(New VariableData(FieldVariableType.ExternalForceX, "FE.x"))
        ret.Add(New VariableData(FieldVariableType.ExternalForceY, "FE.y"))
        ret.Add(New VariableData(FieldVariableType.ExternalForceZ, "FE.z"))
        ret.Add(New VariableData(FieldVariableType.StressXX, "s.xx"))
        ret.Add(New VariableData(FieldVariableType.StressYY, "s.yy"))
        ret.Add(New VariableData(FieldVariableType.StressZZ, "s.zz"))
        ret.Add(New VariableData(FieldVariableType.StressXY, "s.xy"))
        ret.Add(New VariableData(FieldVariableType.StressYZ, "s.yz"))
        ret.Add(New VariableData(FieldVariableType.StressZX, "s.zx"))
        ' For every ply from 1 to MaxCompositePlies and each of the three positions, six symbols
        ' are added, so this block contributes 18 entries per ply.
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ' PlyVariable gives the id for one base variable at one ply and position; the
                ' symbol appends ply number and suffix, for example ply 2 at iz = -1 yields
                ' "s.xx.2b".
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressXX, imesh, iz), "s.xx." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressYY, imesh, iz), "s.yy." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressZZ, imesh, iz), "s.zz." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressXY, imesh, iz), "s.xy." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressYZ, imesh, iz), "s.yz." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressZX, imesh, iz), "s.zx." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ' Principal stresses are listed without and then with ply variants, each ply adding three
        ' entries (one per principal value and position combination times three positions gives
        ' nine per ply).
        ret.Add(New VariableData(FieldVariableType.StressPrincipal1, "s1"))
        ret.Add(New VariableData(FieldVariableType.StressPrincipal2, "s2"))
        ret.Add(New VariableData(FieldVariableType.StressPrincipal3, "s3"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal1, imesh, iz), "s1." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal2, imesh, iz), "s2." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressPrincipal3, imesh, iz), "s3." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.StressVonMises, "vm"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressVonMises, imesh, iz), "vm." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.StressTresca, "tr"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressTresca, imesh, iz), "tr." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.FactorOfSafety, "fos"))
        ret.Add(New VariableData(FieldVariableType.StressUU, "s.uu"))
        ret.Add(New VariableData(FieldVariableType.StressVV, "s.vv"))
        ret.Add(New VariableData(FieldVariableType.StressWW, "s.ww"))
        ret.Add(New VariableData(FieldVariableType.StressUV, "s.uv"))
        ret.Add(New VariableData(FieldVariableType.StressVW, "s.vw"))
        ret.Add(New VariableData(FieldVariableType.StressWU, "s.wu"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressUU, imesh, iz), "s.uu." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressVV, imesh, iz), "s.vv." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressWW, imesh, iz), "s.ww." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressUV, imesh, iz), "s.uv." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressVW, imesh, iz), "s.vw." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StressWU, imesh, iz), "s.wu." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ' These single-digit suffixes have no position letter, so they cannot collide with ply
        ' symbols such as "s.uu.1b" from the loop above.
        ret.Add(New VariableData(FieldVariableType.StressLongitudinalPoint1, "s.uu.1"))
        ret.Add(New VariableData(FieldVariableType.StressLongitudinalPoint2, "s.uu.2"))
        ret.Add(New VariableData(FieldVariableType.StressLongitudinalPoint3, "s.uu.3"))
        ret.Add(New VariableData(FieldVariableType.StressLongitudinalPoint4, "s.uu.4"))
        ret.Add(New VariableData(FieldVariableType.StressLongitudinalUserDefined, "s.uu.u"))
        ret.Add(New VariableData(FieldVariableType.Stress11, "s.11"))
        ret.Add(New VariableData(FieldVariableType.Stress22, "s.22"))
        ret.Add(New VariableData(FieldVariableType.Stress12, "s.12"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Stress11, imesh, iz), "s.11." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Stress22, imesh, iz), "s.22." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Stress12, imesh, iz), "s.12." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.ContactPressure, "cstr.P"))
        ret.Add(New VariableData(FieldVariableType.ContactStressShear1, "cstr.1"))
        ret.Add(New VariableData(FieldVariableType.ContactStressShear2, "cstr.2"))
        ret.Add(New VariableData(FieldVariableType.StrainEnergyDensity, "Ue"))
        ret.Add(New VariableData(FieldVariableType.EquivalentPlasticStrain, "peeq"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressXX, "ZZs.xx"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressYY, "ZZs.yy"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressZZ, "ZZs.zz"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressXY, "ZZs.xy"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressYZ, "ZZs.yz"))
        ret.Add(New VariableData(FieldVariableType.ZienkiewiczZhuStressZX, "ZZs.zx"))
        ret.Add(New VariableData(FieldVariableType.ZZStressPrincipal1, "ZZs1"))
        ret.Add(New VariableData(FieldVariableType.ZZStressPrincipal2, "ZZs2"))
        ret.Add(New VariableData(FieldVariableType.ZZStressPrincipal3, "ZZs3"))
        ret.Add(New VariableData(FieldVariableType.ZZStressVonMises, "ZZvm"))
        ret.Add(New VariableData(FieldVariableType.StrainXX, "e.xx"))
        ret.Add(New VariableData(FieldVariableType.StrainYY, "e.yy"))
        ret.Add(New VariableData(FieldVariableType.StrainZZ, "e.zz"))
        ret.Add(New VariableData(FieldVariableType.StrainXY, "g.xy"))
        ret.Add(New VariableData(FieldVariableType.StrainYZ, "g.yz"))
        ret.Add(New VariableData(FieldVariableType.StrainZX, "g.zx"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainXX, imesh, iz), "e.xx." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainYY, imesh, iz), "e.yy." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainZZ, imesh, iz), "e.zz." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainXY, imesh, iz), "g.xy." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainYZ, imesh, iz), "g.yz." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.StrainZX, imesh, iz), "g.zx." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.Strain11, "e.11"))
        ret.Add(New VariableData(FieldVariableType.Strain22, "e.22"))
        ret.Add(New VariableData(FieldVariableType.Strain12, "g.12"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Strain11, imesh, iz), "e.11." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Strain22, imesh, iz), "e.22." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.Strain12, imesh, iz), "g.12." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ret.Add(New VariableData(FieldVariableType.PrincipalStrain1, "e1"))
        ret.Add(New VariableData(FieldVariableType.PrincipalStrain2, "e2"))
        ret.Add(New VariableData(FieldVariableType.PrincipalStrain3, "e3"))
        For imesh = 1 To FieldVariableNames.MaxCompositePlies
            For iz = -1 To 1
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain1, imesh, iz), "e1." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain2, imesh, iz), "e2." + CStr(imesh) + charZ(iz + 1)))
                ret.Add(New VariableData(FieldVariableNames.PlyVariable(FieldVariableType.PrincipalStrain3, imesh, iz), "e3." + CStr(imesh) + charZ(iz + 1)))
            Next
        Next
        ' Strain symbols above and these Green-Lagrange symbols are the pairs that ReadLimlFile
        ' substitutes when an older file's strains carry the Green-Lagrange meaning.
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainXX, "GLe.xx"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainYY, "GLe.yy"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainZZ, "GLe.zz"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainXY, "GLg.xy"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainYZ, "GLg.yz"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangeStrainZX, "GLg.zx"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangePrincipalStrain1, "GLe1"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangePrincipalStrain2, "GLe2"))
        ret.Add(New VariableData(FieldVariableType.GreenLagrangePrincipalStrain3, "GLe3"))
        ret.Add(New VariableData(FieldVariableType.Temperature, "T"))
        ret.Add(New VariableData(FieldVariableType.Pressure, "P"))
        ret.Add(New VariableData(FieldVariableType.dPdX, "dPd.x"))
        ret.Add(New VariableData(FieldVariableType.dPdY, "dPd.y"))
        ret.Add(New VariableData(FieldVariableType.HeatFluxX, "qf.x"))
        ret.Add(New VariableData(FieldVariableType.HeatFluxY, "qf.y"))
        ret.Add(New VariableData(FieldVariableType.HeatFluxZ, "qf.z"))
        ret.Add(New VariableData(FieldVariableType.ElectricPotential, "V"))
        ret.Add(New VariableData(FieldVariableType.ElectricCurrent, "I"))
        ret.Add(New VariableData(FieldVariableType.CurrentDensityX, "J.x"))
        ret.Add(New VariableData(FieldVariableType.CurrentDensityY, "J.y"))
        ret.Add(New VariableData(FieldVariableType.CurrentDensityZ, "J.z"))
        ret.Add(New VariableData(FieldVariableType.ElectricFieldX, "E.x"))
        ret.Add(New VariableData(FieldVariableType.ElectricFieldY, "E.y"))
        ret.Add(New VariableData(FieldVariableType.ElectricFieldZ, "E.z"))
        ret.Add(New VariableData(FieldVariableType.ElectricFluxDensityX, "D.x"))
        ret.Add(New VariableData(FieldVariableType.ElectricFluxDensityY, "D.y"))
        ret.Add(New VariableData(FieldVariableType.ElectricFluxDensityZ, "D.z"))
        ret.Add(New VariableData(FieldVariableType.PowerDensity, "qd"))
        ret.Add(New VariableData(FieldVariableType.ElectricalEnergyDensity, "UE"))
        ' Material-property entries take their symbol from PropName and their quantity from
        ' PropQuantity; those symbols also enter the uniqueness check in the constructor.
        ret.Add(New VariableData(MaterialProp.Iyy))
        ret.Add(New VariableData(MaterialProp.Izz))
        ret.Add(New VariableData(MaterialProp.TorsionConstant))
        ret.Add(New VariableData(MaterialProp.Area))
        ret.Add(New VariableData(MaterialProp.Perimeter))
        ret.Add(New VariableData(MaterialProp.Ca))
        ret.Add(New VariableData(MaterialProp.Cb))
        ret.Add(New VariableData(MaterialProp.Cc))
        ret.Add(New VariableData(MaterialProp.Cd))
        ret.Add(New VariableData(MaterialProp.Ta))
        ret.Add(New VariableData(MaterialProp.Tb))
        ret.Add(New VariableData(MaterialProp.Tc))
        ret.Add(New VariableData(MaterialProp.Td))
        ret.Add(New VariableData(MaterialProp.La))
        ret.Add(New VariableData(MaterialProp.Lb))
        ret.Add(New VariableData(MaterialProp.Lc))
        ret.Add(New VariableData(MaterialProp.Ia))
        ret.Add(New VariableData(MaterialProp.Ib))
        ret.Add(New VariableData(MaterialProp.Ic))
        ret.Add(New VariableData(MaterialProp.Id))
        ret.Add(New VariableData(MaterialProp.Recta))
        ret.Add(New VariableData(MaterialProp.Rectb))
        ret.Add(New VariableData(MaterialProp.RectThickness))
        ret.Add(New VariableData(MaterialProp.RoundOD))
        ret.Add(New VariableData(MaterialProp.RoundID))
        ret.Add(New VariableData(MaterialProp.FirstMechanical))
        ret.Add(New VariableData(MaterialProp.PoissonRatio))
        ret.Add(New VariableData(MaterialProp.FirstDensity))
        ret.Add(New VariableData(MaterialProp.SpecificHeat))
        Return ret
    End Function

    ''' <summary>
    ''' Writes through this setter keep a DeepCopy of the value rather than the value itself. When
    ''' the quantity changes, the inherited _DisplayUnit is cleared so no display unit of the old
    ''' quantity stays attached to the new result.
    ''' </summary>
    Private Property ResultUnit As UnitClass
        Get
            Return _ResultUnit
        End Get
        Set(value As UnitClass)
            If _ResultUnit.Quantity <> value.Quantity Then
                _DisplayUnit = Nothing
            End If
            _ResultUnit = value.DeepCopy
        End Set
    End Property

    ''' <summary>
    ''' Builds an independent macro: the formula is reparsed from its raw text, the vector id array
    ''' is cloned, and each input unit is copied per key. The output ids are copied, not reassigned,
    ''' so the copy writes to the same field variables as the original.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As FieldMacroBase
        Dim ret As New FieldMacroFormula
        ret._Name = _Name
        ret.ResultType = ResultType
        ret.ScalarFieldVariableId = ScalarFieldVariableId
        ret.VectorFieldVariableIds = DirectCast(VectorFieldVariableIds.Clone(), FieldVariableType())
        ret.UserFormula = New MathExpression(UserFormula.RawExpression, VariableNames)
        ret.ResultUnit = ResultUnit.DeepCopy()
        For Each Key In Units.Keys
            ret.Units(Key) = Units(Key).DeepCopy
        Next
        Return ret
    End Function

    Public Shared Function DefaultDisplayNameStatic() As String
        Return "formula"
    End Function

    ''' <summary>
    ''' Returns, for each field variable the formula uses, the id of the macro that produces it
    ''' according to SolutionObjectCollection. Coordinates, time and material properties add
    ''' nothing, and inputs for which no macro is found (None) are skipped.
    ''' </summary>
    Public Overrides Function Dependencies(solver As SolverType) As IList(Of FieldVariableType)
        Dim vars = VariableList()
        Dim retList As New List(Of FieldVariableType)
        Dim n = vars.Count()
        For ivar = 1 To n
            ' Only positions the parsed formula actually references count, so a variable in the
            ' list but absent from the formula creates no dependency.
            If UserFormula.HasVariable(ivar) AndAlso vars(ivar - 1).Type = VariableData.VariableType.FieldVariable Then
                Dim id = SolutionObjectCollection.FindFieldMacroId(vars(ivar - 1).FieldVariableId)
                If id <> FieldVariableType.None Then
                    retList.Add(id)
                End If
            End If
        Next
        Return retList
    End Function

    Public Overrides Function ValidElementTypes(solver As SolverType) As ElementType
        Return ElementType.All
    End Function

    ''' <summary>
    ''' A scalar field has one component under the empty key; a vector field exposes its four ids
    ''' under "magnitude", "X", "Y" and "Z". Both single types return an empty dictionary.
    ''' </summary>
    Public Overrides Function Components() As Dictionary(Of String, List(Of FieldVariableType))
        Dim ret As New Dictionary(Of String, List(Of FieldVariableType))
        Select Case ResultType
            Case FieldType.ScalarField
                ret("") = New List(Of FieldVariableType)({ScalarFieldVariableId})
            Case FieldType.VectorField
                ret("magnitude") = New List(Of FieldVariableType)({VectorFieldVariableIds(0)})
                ret("X") = New List(Of FieldVariableType)({VectorFieldVariableIds(1)})
                ret("Y") = New List(Of FieldVariableType)({VectorFieldVariableIds(2)})
                ret("Z") = New List(Of FieldVariableType)({VectorFieldVariableIds(3)})
            Case FieldType.ScalarSingle
            Case FieldType.VectorSingle
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Lists the output ids of the current result type, which Generate deletes before recomputing;
    ''' the new List copies the array elements, so callers cannot alter VectorFieldVariableIds
    ''' through it.
    ''' </summary>
    Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
        Dim a() As FieldVariableType
        Select Case ResultType
            Case FieldType.ScalarField
                a = {ScalarFieldVariableId}
            Case FieldType.VectorField
                a = VectorFieldVariableIds
            Case Else
                a = {}
        End Select
        Return New List(Of FieldVariableType)(a)
    End Function

    ''' <summary>
    ''' Every formula macro reports None here, so it is identified by its name and its user-defined
    ''' output ids rather than by a built-in id.
    ''' </summary>
    Public Overrides ReadOnly Property MacroId() As FieldVariableType
        Get
            Return FieldVariableType.None
        End Get
    End Property

    Public Overrides Function MacroDisplayName() As String
        Return _Name
    End Function

    Public Overrides ReadOnly Property IconIndex(hasData As Boolean) As Integer
        Get
            Return 24
        End Get
    End Property

    ''' <summary>
    ''' Reads a macro element: the result unit, the base class's part, the input units, the formula,
    ''' then the output-name attributes. Each child is entered with MoveToChild and left with
    ''' MoveToParent, and MoveToParent runs only when MoveToChild succeeded, since a failed move
    ''' leaves the navigator in place. This returns every later lookup to the macro element.
    ''' </summary>
    Public Overloads Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, v33Strain As V33StrainConverter.Meaning)
        If xpiter.Current.MoveToChild("resultunit", "") Then
            ' The exponents attribute fixes the unit's quantity before SetFromFileString reads the
            ' unit text, mirroring what WriteLimlFile writes.
            Dim ex = xpiter.Current.GetAttribute("exponents", "")
            Dim u = New UnitClass(ex)
            u.SetFromFileString(xpiter.Current.Value)
            ' Goes through the ResultUnit setter, so a stored copy is kept and a change of
            ' quantity clears the display unit.
            ResultUnit = u
            xpiter.Current.MoveToParent()
        End If
        MyBase.ReadLimlFile(xpiter)
        If xpiter.Current.MoveToChild("unit", "") Then
            ' Reads the first unit found by MoveToChild, then every following "unit" sibling. Each
            ' one replaces the constructor's default for its quantity, quantities absent from the
            ' file keep their defaults, and a repeated quantity ends with the last one read.
            Do
                Dim ex = xpiter.Current.GetAttribute("exponents", "")
                Dim u = New UnitClass(ex)
                u.SetFromFileString(xpiter.Current.Value)
                Units(u.Quantity) = u
            Loop While xpiter.Current.MoveToNext("unit", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("formula", "") Then
            Dim form = xpiter.Current.Value
            ' An absent formula element leaves the empty formula from the constructor in place.
            UserFormula = New MathExpression(form, VariableNames)
            xpiter.Current.MoveToParent()
        End If
        ' Runs only for a formula that parsed without error. Each of the nine substitutions
        ' reparses the result, so the next one works on already rewritten text; the same renamed
        ' flag is passed to every call, and the message is reported once after all of them.
        If v33Strain = V33StrainConverter.Meaning.GreenLagrange AndAlso Not UserFormula.HasError Then
            Dim renamed As Boolean = False
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e.xx", "GLe.xx", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e.yy", "GLe.yy", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e.zz", "GLe.zz", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("g.xy", "GLg.xy", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("g.yz", "GLg.yz", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("g.zx", "GLg.zx", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e1", "GLe1", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e2", "GLe2", renamed), VariableNames)
            UserFormula = New MathExpression(UserFormula.SubstituteVariable("e3", "GLe3", renamed), VariableNames)
            If renamed Then
                CommonCode.FileReadError("Strain solution variables will be renamed to Green-Lagrange strain. This includes rewriting formulas containing e, g, e1, e2, e3 to GLe, GLg, GLe1, GLe2, GLe3 respectively.")
            End If
        End If
        ' Attributes are read from the macro element itself, since every child visit above
        ' returned to it. A vector attribute is checked after the scalar one, so if both kinds are
        ' present the result type ends as VectorField. AddOrFindUserDefinedVariable reuses an
        ' existing id for a name already registered.
        Dim scalarName = xpiter.Current.GetAttribute("fieldscalar", "")
        If Not String.IsNullOrEmpty(scalarName) Then
            ResultType = FieldType.ScalarField
            ScalarFieldVariableId = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(scalarName)
        End If
        Dim magName = xpiter.Current.GetAttribute("fieldmag", "")
        If Not String.IsNullOrEmpty(magName) Then
            ResultType = FieldType.VectorField
            VectorFieldVariableIds(0) = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(magName)
        End If
        Dim XName = xpiter.Current.GetAttribute("fieldx", "")
        If Not String.IsNullOrEmpty(XName) Then
            ResultType = FieldType.VectorField
            VectorFieldVariableIds(1) = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(XName)
        End If
        Dim YName = xpiter.Current.GetAttribute("fieldy", "")
        If Not String.IsNullOrEmpty(YName) Then
            ResultType = FieldType.VectorField
            VectorFieldVariableIds(2) = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(YName)
        End If
        Dim ZName = xpiter.Current.GetAttribute("fieldz", "")
        If Not String.IsNullOrEmpty(ZName) Then
            ResultType = FieldType.VectorField
            VectorFieldVariableIds(3) = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(ZName)
        End If
        ' Registers ids only for slots that are still None, so ids found from the file's
        ' attributes are kept.
        AssignFieldVariableNamesAndIds()
    End Sub

    ''' <summary>
    ''' Writes what ReadLimlFile reads. The field variable names are written for the result type,
    ''' so reading them back restores both the type and the ids.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        ' Attributes are all written before the first child element, because XmlWriter cannot add
        ' attributes to an element once content has been written into it.
        Dim names = FieldVariableNames.GetInstance()
        ' The element is named by DefaultDisplayNameStatic, giving "formula"; the formula text
        ' later goes into a child element of that same name.
        Writer.WriteStartElement(DefaultDisplayNameStatic())
        Writer.WriteAttributeString("name", _Name)
        WriteLimlFileCommon(Writer)
        ' Single result types write no field attributes, so on reading back ResultType is not set
        ' from attributes.
        If ResultType = FieldType.ScalarField Then
            Writer.WriteAttributeString("fieldscalar", names.FieldVariableShortName(ScalarFieldVariableId))
        ElseIf ResultType = FieldType.VectorField Then
            Writer.WriteAttributeString("fieldmag", names.FieldVariableShortName(VectorFieldVariableIds(0)))
            Writer.WriteAttributeString("fieldx", names.FieldVariableShortName(VectorFieldVariableIds(1)))
            Writer.WriteAttributeString("fieldy", names.FieldVariableShortName(VectorFieldVariableIds(2)))
            Writer.WriteAttributeString("fieldz", names.FieldVariableShortName(VectorFieldVariableIds(3)))
        End If
        Writer.WriteStartElement("resultunit")
        ' The quantity is written as an exponents attribute so ReadLimlFile can build a UnitClass
        ' of that quantity before parsing the unit text.
        Writer.WriteAttributeString("exponents", UnitClass.QuantityIdString(ResultUnit.Quantity))
        Writer.WriteString(ResultUnit.ToString())
        Writer.WriteEndElement()
        ' Every input unit is written, defaults included, so a read restores the full per-quantity
        ' table.
        For Each u As UnitClass In Units.Values
            Writer.WriteStartElement("unit")
            Writer.WriteAttributeString("exponents", UnitClass.QuantityIdString(u.Quantity))
            Writer.WriteString(u.ToString())
            Writer.WriteEndElement()
        Next
        ' The raw text the user typed is stored, not a reformatted expression, and ReadLimlFile
        ' parses it again.
        Writer.WriteElementString("formula", FormulaString())
        Writer.WriteEndElement()
    End Sub

    Public Overrides Function UnitQuantity() As QuantityType
        Return ResultUnit.Quantity
    End Function

    Public Shared Function ValidityAnalysisTypeStatic(macroId As FieldVariableType, analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Only the time variable restricts validity: if the formula uses t and ModelData.CanHaveTime
    ''' rejects the analysis type, the macro is invalid. For example "s.xx*t" fails where time is
    ''' not allowed while "s.xx*2" passes, after which the static check returns True.
    ''' </summary>
    Public Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Dim vars = VariableList()
        Dim ok As Boolean = True
        Dim n = vars.Count()
        For ivar = 1 To n
            If UserFormula.HasVariable(ivar) Then
                Dim VariableType = vars(ivar - 1).Type
                Select Case VariableType
                    Case VariableData.VariableType.t
                        If Not ModelData.CanHaveTime(analysisType) Then
                            ok = False
                        End If
                End Select
            End If
        Next
        If Not ok Then
            Return False
        End If
        Return ValidityAnalysisTypeStatic(FieldVariableType.None, analysisType, solver)
    End Function

    ''' <summary>
    ''' Throws for every call, so callers must not rely on it for this class; WriteLimlFile names
    ''' the element with DefaultDisplayNameStatic instead.
    ''' </summary>
    Public Overrides Function MacroNameForFile() As String
        Throw New Exception("E169835")
    End Function

    ''' <summary>
    ''' Clears all five output ids so AssignFieldVariableNamesAndIds registers fresh ones built from
    ''' the current _Name instead of keeping ids found earlier.
    ''' </summary>
    Public Sub ReassignFieldVariableNamesAndIds()
        ScalarFieldVariableId = FieldVariableType.None
        For i = 0 To 3
            VectorFieldVariableIds(i) = FieldVariableType.None
        Next
        AssignFieldVariableNamesAndIds()
    End Sub

    ''' <summary>
    ''' Fills only ids that are still None, creating names from _Name: for _Name "fx" the ids are
    ''' registered as "fx", "fx_magnitude", "fx_x", "fx_y" and "fx_z". Scalar and vector ids are all
    ''' registered whatever ResultType is, and AddUserDefinedVariable is used here rather than
    ''' AddOrFindUserDefinedVariable.
    ''' </summary>
    Public Sub AssignFieldVariableNamesAndIds()
        If ScalarFieldVariableId = FieldVariableType.None Then
            ScalarFieldVariableId = FieldVariableNames.GetInstance().AddUserDefinedVariable(_Name)
        End If
        Dim name As String
        For i = 0 To 3
            If VectorFieldVariableIds(i) = FieldVariableType.None Then
                Select Case i
                    Case 0
                        name = "magnitude"
                    Case 1
                        name = "x"
                    Case 2
                        name = "y"
                    Case 3
                        name = "z"
                End Select
                VectorFieldVariableIds(i) = FieldVariableNames.GetInstance().AddUserDefinedVariable(_Name + "_" + name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The form edits a copy of the text and the units; only on OK are the formula reparsed, the
    ''' units replaced and output ids assigned. The return value tells the caller whether anything
    ''' changed.
    ''' </summary>
    Public Overrides Function EditUI(configurations As ConfigurationCollection) As Boolean
        Dim form As New frmFormula
        form.SetupForm(VariableList(), UserFormula.RawExpression, Units)
        If UIState.ShowForm(form, True, Nothing) = DialogResult.OK Then
            UserFormula = New MathExpression(form.rtbFormula.Text, VariableNames)
            Units = form.GetUnits()
            AssignFieldVariableNamesAndIds()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Input units follow the new unit system alongside whatever the base class updates.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
        MyBase.UpdateUnitSystem(system)
        For Each Unit In Units.Values
            Unit.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' A formula that failed to parse is reported as fatal before the base class adds its own
    ''' checks.
    ''' </summary>
    Public Overrides Sub ErrorMessage(fieldVariables As SolutionVariableCollection, model As ModelData, modelerAnalysisType As AnalysisTypeType, modelerSolver As SolverType, macroNode As ManagerCustomTreeNode)
        If UserFormula.HasError Then
            macroNode.ReportError("Error in formula", Bridador.ErrorSeverity.Fatal)
        End If
        MyBase.ErrorMessage(fieldVariables, model, modelerAnalysisType, modelerSolver, macroNode)
    End Sub

    ''' <summary>
    ''' Temperatures, poses and mode frequency play no part in a formula, so this override forwards
    ''' only model, fields and time.
    ''' </summary>
    Public Overrides Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?, temperatures As GlobalVector, globalTemperatureDiffs() As Double, poses As List(Of ElementPose), modeFrequency As Double?)
        Generate(model, fieldVariables, time)
    End Sub

    ''' <summary>
    ''' Deletes any old output, collects the variables the formula uses and checks they are
    ''' available. If all are available and the formula parsed, it evaluates node by node. When an
    ''' input is unavailable or the formula has an error, the old output stays deleted and nothing
    ''' is written.
    ''' </summary>
    Public Overloads Sub Generate(model As ModelData, fieldVariables As SolutionVariableCollection, time As Double?)
        For Each id In IncludedFieldVariables()
            fieldVariables.DeleteVariable(id)
        Next
        Dim tval As Double
        If time.HasValue Then
            tval = time.Value
        Else
            ' NoValue marks missing time; it is only read when the formula uses t, and that case
            ' already needs a time to pass the check below.
            tval = NoValue
        End If
        Dim vars = VariableList()
        Dim relevant As New List(Of Integer)
        Dim n = vars.Count()
        ' relevant holds 1-based positions of referenced variables, so later lookups use vars(ivar
        ' - 1) and inputs(ivar - 1).
        For ivar = 1 To n
            If UserFormula.HasVariable(ivar) Then
                relevant.Add(ivar)
            End If
        Next
        Dim allIncluded As Boolean = True

        ' Availability is checked for the whole model before evaluating: a field variable must be
        ' present in the collection, a material property must be found in at least one component's
        ' material, and t needs a time. Coordinates are always available.
        For Each ivar In relevant
            Dim datum = vars(ivar - 1)
            Dim VariableType = datum.Type
            Select Case VariableType
                Case VariableData.VariableType.FieldVariable
                    If fieldVariables.HasVariable(datum.FieldVariableId) Then

                    Else
                        allIncluded = False
                    End If
                Case VariableData.VariableType.MaterialProperty
                    Dim hasMP = False
                    For Each comp In model.Components.Items
                        If comp.Material IsNot Nothing Then
                            Dim found As Boolean = False
                            comp.Material.CalcProp(datum.MaterialProperty, found)
                            If found Then
                                hasMP = True
                            End If
                        End If
                    Next
                    If Not hasMP Then
                        allIncluded = False
                    End If
                Case VariableData.VariableType.t
                    If Not time.HasValue Then
                        allIncluded = False
                    End If
                Case VariableData.VariableType.x
                Case VariableData.VariableType.y
                Case VariableData.VariableType.z
                    'Do nothing

            End Select
        Next
        ' Generate always produces a scalar field, and setting ResultType here makes Components
        ' and IncludedFieldVariables report ScalarFieldVariableId afterwards.
        ResultType = FieldType.ScalarField

        If allIncluded And Not UserFormula.HasError Then
            Select Case ResultType
                Case FieldType.ScalarField
                    For imesh = 1 To model.NumNodes
                        ' A fresh array for each node, sized to the whole list; only the relevant
                        ' slots are filled and read.
                        Dim inputs(vars.Count() - 1) As Double
                        Dim coordinate = model.Mesh.Coordinates(imesh)
                        For Each ivar In relevant
                            Dim datum = vars(ivar - 1)
                            Select Case datum.Type
                                Case VariableData.VariableType.x
                                    inputs(ivar - 1) = coordinate.X
                                Case VariableData.VariableType.y
                                    inputs(ivar - 1) = coordinate.Y
                                Case VariableData.VariableType.z
                                    inputs(ivar - 1) = coordinate.Z
                                Case VariableData.VariableType.t
                                    inputs(ivar - 1) = tval
                                Case VariableData.VariableType.FieldVariable
                                    inputs(ivar - 1) = fieldVariables.NodeValue(datum.FieldVariableId, imesh)
                                Case VariableData.VariableType.MaterialProperty
                                    Dim sum As Double = 0
                                    Dim num As Integer = 0
                                    ' A material property at a node is the mean over the connected
                                    ' elements that supply it. Beam-section properties count only
                                    ' for line elements, so for a node shared by a line element
                                    ' giving 2 and another line element giving 4 the input is 3. A
                                    ' component without material leaves found False and is
                                    ' skipped.
                                    For Each ielem In model.Mesh.ElementsConnectedToNode(imesh)
                                        Dim material = model.Components.Item(model.Mesh.Element(ielem).ComponentId).Material
                                        Dim found As Boolean = False
                                        Dim val As Double? = material?.CalcProp(datum.MaterialProperty, found)
                                        If found AndAlso MaterialProperties.IsBeamSectionProp(datum.MaterialProperty) AndAlso Not model.Element(ielem).IsLine() Then
                                            found = False
                                        End If
                                        If found Then
                                            sum += val.Value
                                            num += 1
                                        End If
                                    Next
                                    ' No connected element supplying the property leaves NoValue,
                                    ' which the check below turns into a NoValue result at this
                                    ' node.
                                    If num = 0 Then
                                        inputs(ivar - 1) = NoValue
                                    Else
                                        inputs(ivar - 1) = sum / num
                                    End If

                            End Select
                        Next
                        ' A node with any missing input gets NoValue instead of being evaluated
                        ' with a placeholder.
                        Dim allFound As Boolean = True
                        For Each ivar In relevant
                            If inputs(ivar - 1) = NoValue Then
                                allFound = False
                            End If
                        Next
                        If allFound Then
                            For Each ivar In relevant
                                ' Inputs are stored in native units but the formula is written in
                                ' the units of Units, so each is converted per quantity before
                                ' evaluation; x, y and z share the length entry.
                                inputs(ivar - 1) = Units(vars(ivar - 1).QuantityId).ConvertToUser(inputs(ivar - 1))
                            Next
                            Dim value = UserFormula.EvaluateSomeVars(relevant, inputs)
                            ' The formula's result is taken to be in ResultUnit and converted to
                            ' native units for storage.
                            fieldVariables.NodeValue(ScalarFieldVariableId, imesh) = ResultUnit.ConvertToNative(value)
                        Else
                            fieldVariables.NodeValue(ScalarFieldVariableId, imesh) = NoValue
                        End If
                    Next
                Case FieldType.VectorField
                    Throw New Exception("E103434")
            End Select

        End If
    End Sub

    ''' <summary>
    ''' When the base class finds no range for a vector result, the range of the magnitude
    ''' component's node values is used, if those values exist.
    ''' </summary>
    Public Overrides Function ActiveMaxAndMin(fieldVariables As SolutionVariableCollection) As MaxAndMinClass
        Dim ret = MyBase.ActiveMaxAndMin(fieldVariables)
        If ret Is Nothing And ResultType = FieldType.VectorField Then
            Dim v = fieldVariables.Item(VectorFieldVariableIds(0), SolutionVariableCollection.FieldVariableThingType.NodeValues)
            If v IsNot Nothing Then
                ret = v.MaxAndMin
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Only a vector result has a magnitude id; every other result type returns None.
    ''' </summary>
    Public Overrides Function VectorMagnitude() As FieldVariableType
        If ResultType = FieldType.VectorField Then
            Return VectorFieldVariableIds(0)
        End If
        Return FieldVariableType.None
    End Function

    ''' <summary>
    ''' Returns every variable symbol followed by the 52 single letters a to z and A to Z, built
    ''' from character codes so that i = 2 gives "c" and "C". Symbols that are also single letters,
    ''' such as "x", "t" and "T", appear twice in the list.
    ''' </summary>
    Public Shared Function ReservedVariableNames() As List(Of String)
        Dim ret As New List(Of String)
        For Each x In VariableList()
            ret.Add(x.Symbol)
        Next
        For i = 0 To 25
            ret.Add(CStr(Chr(Asc("a") + i)))
            ret.Add(CStr(Chr(Asc("A") + i)))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' One formula input. Each constructor sets Type and fills only the fields its kind uses, so
    ''' FieldVariableId and MaterialProperty keep default values in the other kinds.
    ''' </summary>
    Public Structure VariableData
        Dim Type As VariableType
        Dim FieldVariableId As FieldVariableType
        Dim MaterialProperty As MaterialProp
        Dim Symbol As String
        Dim QuantityId As QuantityType

        ''' <summary>
        ''' Only coordinates and time may use this constructor: coordinates get QuantityType.First,
        ''' time gets QuantityType.Time, and any other type throws.
        ''' </summary>
        Public Sub New(type As VariableType, symbol As String)
            Me.Type = type
            Me.Symbol = symbol
            Select Case type
                Case VariableType.x, VariableType.y, VariableType.z
                    QuantityId = QuantityType.First
                Case VariableType.t
                    QuantityId = QuantityType.Time
                Case Else
                    Throw New Exception("E111863")
            End Select
        End Sub

        ''' <summary>
        ''' Only built-in field variables are accepted; a user-defined id throws with the symbol
        ''' attached. This also covers ids returned by PlyVariable in VariableList.
        ''' </summary>
        Public Sub New(fieldVariableId As FieldVariableType, symbol As String)
            Type = VariableType.FieldVariable
            Me.FieldVariableId = fieldVariableId
            Me.Symbol = symbol
            If FieldVariableNames.IsUserDefined(fieldVariableId) Then
                Throw New Exception("E203443 " + symbol)
            End If
            QuantityId = FieldMacroBase.BuiltInFieldVariableQuantity(fieldVariableId)
        End Sub

        ''' <summary>
        ''' Symbol and quantity both come from MaterialProperties, so the symbol a formula uses for
        ''' a property is its PropName.
        ''' </summary>
        Public Sub New(materialProperty As MaterialProp)
            Type = VariableType.MaterialProperty
            Me.MaterialProperty = materialProperty
            Symbol = MaterialProperties.PropName(materialProperty)
            QuantityId = MaterialProperties.PropQuantity(materialProperty)
        End Sub

        Public Enum VariableType
            x
            y
            z
            t
            FieldVariable
            MaterialProperty
        End Enum

    End Structure

    ''' <summary>
    ''' Gives the raw text rather than a normalised form, which is what WriteLimlFile stores and
    ''' ReadLimlFile reparses.
    ''' </summary>
    Public Function FormulaString() As String
        Return UserFormula.RawExpression
    End Function

    ''' <summary>
    ''' ReadLimlFile and Generate set only ScalarField or VectorField; the single types make
    ''' Components, IncludedFieldVariables and WriteLimlFile produce nothing.
    ''' </summary>
    Private Enum FieldType
        ScalarSingle
        VectorSingle
        ScalarField
        VectorField
    End Enum

End Class
