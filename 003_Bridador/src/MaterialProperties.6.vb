' Maps two property enums to fixed lowercase string keys and maps material properties to readable
' labels. PropName turns each MaterialProp value into its key, and LayerPropName does the same for
' LayerPropertyId values. PropDisplayName gives English labels for geometric and a few common
' properties and falls back to PropName for every other value. None of these functions keeps
' state, so they can be called in any order, but a value PropName rejects makes PropDisplayName
' throw too.
Partial Class MaterialProperties

    Public Shared Function PropName(propertyID As MaterialProp) As String
        Select Case propertyID
            ' Geometric keys mostly repeat the member name in lowercase, with exceptions noted
            ' below, so a key cannot always be guessed from the enum member.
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
            ' The stress recovery point keys are "pointy" and "pointz", not the lowercased member
            ' names.
            Case MaterialProp.StressRecoveryY
                Return "pointy"
            Case MaterialProp.StressRecoveryZ
                Return "pointz"
            Case MaterialProp.PlaneStrain
                Return "planestrain"
            Case MaterialProp.ShearFlexibility
                Return "shearflexibility"
            Case MaterialProp.ShearFactorV
                Return "shearfactorv"
            Case MaterialProp.ShearFactorW
                Return "shearfactorw"
            Case MaterialProp.ShearCenterV
                Return "shearcenterv"
            Case MaterialProp.LastGeometric
                Return "shearcenterw"

            ' The unsuffixed key is the isotropic value; the directional variants append u, v or
            ' w. Off-diagonal Poisson and shear keys use the cyclic pairs uv, vw and wu.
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
            Case MaterialProp.ThermalExpansionCoeff
                Return "thermalexpansion"
            Case MaterialProp.ThermalExpansionCoeffU
                Return "thermalexpansionu"
            Case MaterialProp.ThermalExpansionCoeffV
                Return "thermalexpansionv"
            Case MaterialProp.ThermalExpansionCoeffW
                Return "thermalexpansionw"
            ' The C and S blocks each list 21 entries, the upper triangle of a 6 by 6 matrix with
            ' row index not above column index (6+5+4+3+2+1). Each key is the letter plus both
            ' digits, so C34 gives "c34".
            Case MaterialProp.C11
                Return "c11"
            Case MaterialProp.C12
                Return "c12"
            Case MaterialProp.C13
                Return "c13"
            Case MaterialProp.C14
                Return "c14"
            Case MaterialProp.C15
                Return "c15"
            Case MaterialProp.C16
                Return "c16"
            Case MaterialProp.C22
                Return "c22"
            Case MaterialProp.C23
                Return "c23"
            Case MaterialProp.C24
                Return "c24"
            Case MaterialProp.C25
                Return "c25"
            Case MaterialProp.C26
                Return "c26"
            Case MaterialProp.C33
                Return "c33"
            Case MaterialProp.C34
                Return "c34"
            Case MaterialProp.C35
                Return "c35"
            Case MaterialProp.C36
                Return "c36"
            Case MaterialProp.C44
                Return "c44"
            Case MaterialProp.C45
                Return "c45"
            Case MaterialProp.C46
                Return "c46"
            Case MaterialProp.C55
                Return "c55"
            Case MaterialProp.C56
                Return "c56"
            Case MaterialProp.C66
                Return "c66"
            Case MaterialProp.S11
                Return "s11"
            Case MaterialProp.S12
                Return "s12"
            Case MaterialProp.S13
                Return "s13"
            Case MaterialProp.S14
                Return "s14"
            Case MaterialProp.S15
                Return "s15"
            Case MaterialProp.S16
                Return "s16"
            Case MaterialProp.S22
                Return "s22"
            Case MaterialProp.S23
                Return "s23"
            Case MaterialProp.S24
                Return "s24"
            Case MaterialProp.S25
                Return "s25"
            Case MaterialProp.S26
                Return "s26"
            Case MaterialProp.S33
                Return "s33"
            Case MaterialProp.S34
                Return "s34"
            Case MaterialProp.S35
                Return "s35"
            Case MaterialProp.S36
                Return "s36"
            Case MaterialProp.S44
                Return "s44"
            Case MaterialProp.S45
                Return "s45"
            Case MaterialProp.S46
                Return "s46"
            Case MaterialProp.S55
                Return "s55"
            Case MaterialProp.S56
                Return "s56"
            Case MaterialProp.S66
                Return "s66"
            Case MaterialProp.SpeedOfSound
                Return "speedofsound"
            Case MaterialProp.SpringConstant
                Return "springconstant"
            Case MaterialProp.DampingCoefficient
                Return "dampingcoefficient"
            ' D1 maps to plain "d1", while its siblings keep the "hyperelastic" prefix. It still
            ' differs from the two-digit piezoelectric keys such as "d11".
            Case MaterialProp.HyperElasticD1
                Return "d1"
            Case MaterialProp.HyperElasticC10
                Return "hyperelasticc10"
            Case MaterialProp.HyperElasticC01
                Return "hyperelasticc01"

            ' Gap keys follow the gap state rather than the member names: GapStiffness gives
            ' "closedstiffness" and GapForce gives "openforce".
            Case MaterialProp.InitialClearance
                Return "initialclearance"
            Case MaterialProp.GapStiffness
                Return "closedstiffness"
            Case MaterialProp.GapForce
                Return "openforce"

            ' Spring stiffness keys are "stiffness" plus an axis. Rotational ones insert "r", so
            ' KRV gives "stiffnessrv".
            Case MaterialProp.KU
                Return "stiffnessu"
            Case MaterialProp.KV
                Return "stiffnessv"
            Case MaterialProp.KW
                Return "stiffnessw"
            Case MaterialProp.KRU
                Return "stiffnessru"
            Case MaterialProp.KRV
                Return "stiffnessrv"
            Case MaterialProp.KRW
                Return "stiffnessrw"
            ' The last mechanical marker holds the compressive-to-tensile modulus ratio key.
            Case MaterialProp.LastMechanical
                Return "compressivetensilemodulusratio"

            ' FirstDensity and LastDensity enclose mass, and LastDensity itself is
            ' "rotationalinertia". SpecificHeat follows it as a separate case.
            Case MaterialProp.FirstDensity
                Return "density"
            Case MaterialProp.Mass
                Return "mass"
            Case MaterialProp.LastDensity
                Return "rotationalinertia"
            Case MaterialProp.SpecificHeat
                Return "specificheat"

            ' The unsuffixed conductivity is the isotropic key, and LastThermal carries the w
            ' component.
            Case MaterialProp.FirstThermal
                Return "thermalconductivity"
            Case MaterialProp.ThermalConductivityU
                Return "thermalconductivityu"
            Case MaterialProp.ThermalConductivityV
                Return "thermalconductivityv"
            Case MaterialProp.LastThermal
                Return "thermalconductivityw"
            Case MaterialProp.Resistance
                Return "resistance"

            ' Off-diagonal permittivity keys use the same cyclic axis pairs as the mechanical
            ' keys. Permittivity13 therefore gives "permittivitywu", not "permittivityuw", and
            ' diagonal terms use a single axis letter.
            Case MaterialProp.FirstEM
                Return "permittivity"
            Case MaterialProp.Permittivity11_U
                Return "permittivityu"
            Case MaterialProp.Permittivity12
                Return "permittivityuv"
            Case MaterialProp.Permittivity13
                Return "permittivitywu"
            Case MaterialProp.Permittivity22_V
                Return "permittivityv"
            Case MaterialProp.Permittivity23
                Return "permittivityvw"
            Case MaterialProp.Permittivity33_W
                Return "permittivityw"
            Case MaterialProp.PermittivityConstantStress
                Return "constantstress"
            Case MaterialProp.Conductivity
                Return "conductivity"
            ' Electrical conductivity follows the thermal conductivity pattern, and LastEM holds
            ' the w component.
            Case MaterialProp.ConductivityU
                Return "conductivityu"
            Case MaterialProp.ConductivityV
                Return "conductivityv"
            Case MaterialProp.LastEM
                Return "conductivityw"

            ' Failure strength keys combine "strength" with t or c for tension or compression and
            ' an axis digit. ShearStrength12 drops the letter and becomes "strength12".
            Case MaterialProp.FirstFailure
                Return "tensilestrength"
            Case MaterialProp.TensileStrength1
                Return "strengtht1"
            Case MaterialProp.CompressiveStrength1
                Return "strengthc1"
            Case MaterialProp.TensileStrength2
                Return "strengtht2"
            Case MaterialProp.CompressiveStrength2
                Return "strengthc2"
            Case MaterialProp.ShearStrength12
                Return "strength12"
            Case MaterialProp.LastFailure
                Return "tsaiwufstar12"

            ' Piezoelectric e keys are row then column 1 to 6. The member names give a row digit
            ' and an index pair, and the pair maps to the column in Voigt order: 11 to 1, 22 to 2,
            ' 33 to 3, 23 to 4, 13 to 5, 12 to 6. So EMatrix223 is row 2, pair 23, giving "e24".
            ' LastPiezoE stands for e36.
            Case MaterialProp.FirstPiezoelectric
                Return "e11"
            Case MaterialProp.EMatrix122
                Return "e12"
            Case MaterialProp.EMatrix133
                Return "e13"
            Case MaterialProp.EMatrix123
                Return "e14"
            Case MaterialProp.EMatrix113
                Return "e15"
            Case MaterialProp.EMatrix112
                Return "e16"
            Case MaterialProp.EMatrix211
                Return "e21"
            Case MaterialProp.EMatrix222
                Return "e22"
            Case MaterialProp.EMatrix233
                Return "e23"
            Case MaterialProp.EMatrix223
                Return "e24"
            Case MaterialProp.EMatrix213
                Return "e25"
            Case MaterialProp.EMatrix212
                Return "e26"
            Case MaterialProp.EMatrix311
                Return "e31"
            Case MaterialProp.EMatrix322
                Return "e32"
            Case MaterialProp.EMatrix333
                Return "e33"
            Case MaterialProp.EMatrix323
                Return "e34"
            Case MaterialProp.EMatrix313
                Return "e35"
            Case MaterialProp.LastPiezoE
                Return "e36"

            ' The d block repeats the e mapping exactly: DMatrix313 is row 3, pair 13, giving
            ' "d35". LastPiezoelectric holds "d36", so it closes the d block, not the e block.
            Case MaterialProp.FirstPiezoD
                Return "d11"
            Case MaterialProp.DMatrix122
                Return "d12"
            Case MaterialProp.DMatrix133
                Return "d13"
            Case MaterialProp.DMatrix123
                Return "d14"
            Case MaterialProp.DMatrix113
                Return "d15"
            Case MaterialProp.DMatrix112
                Return "d16"
            Case MaterialProp.DMatrix211
                Return "d21"
            Case MaterialProp.DMatrix222
                Return "d22"
            Case MaterialProp.DMatrix233
                Return "d23"
            Case MaterialProp.DMatrix223
                Return "d24"
            Case MaterialProp.DMatrix213
                Return "d25"
            Case MaterialProp.DMatrix212
                Return "d26"
            Case MaterialProp.DMatrix311
                Return "d31"
            Case MaterialProp.DMatrix322
                Return "d32"
            Case MaterialProp.DMatrix333
                Return "d33"
            Case MaterialProp.DMatrix323
                Return "d34"
            Case MaterialProp.DMatrix313
                Return "d35"
            Case MaterialProp.LastPiezoelectric
                Return "d36"

            ' Plastic keys are returned exactly as written here. Code that looks them up must use
            ' the same spelling, including the LastPlastic key.
            Case MaterialProp.FirstPlastic
                Return "yieldstrength"
            Case MaterialProp.TangentModulus
                Return "tangentmodulus"
            Case MaterialProp.RambergOsgoodExponent
                Return "rambergosgoodexponent"
            Case MaterialProp.LastPlastic
                Return "rambergossgoodalpha"

            ' Any value without a Case throws a plain Exception whose message is the code followed
            ' by the numeric enum value. For example, a value of 9999 gives "E112314 9999".
            ' PropDisplayName reaches this throw through its fallback.
            Case Else
                Throw New Exception("E112314 " & CInt(propertyID))

        End Select
    End Function


    ''' <summary>
    ''' Layer keys number the in-plane and through-thickness axes 1, 2 and 3, and shear moduli use
    ''' the pairs 12, 23 and 31. An unknown value throws with only the error code and without the
    ''' numeric value, unlike PropName.
    ''' </summary>
    Public Shared Function LayerPropName(layerPropId As LayerPropertyId) As String
        Select Case layerPropId
            Case LayerPropertyId.Thickness
                Return "thickness"
            Case LayerPropertyId.Angle
                Return "angle"
            ' Each modulus key appends its axis digit, so E3 gives "youngsmodulus3" even though it
            ' is listed after the shear moduli.
            Case LayerPropertyId.E1
                Return "youngsmodulus1"
            Case LayerPropertyId.E2
                Return "youngsmodulus2"
            Case LayerPropertyId.Nu12
                Return "poissonratio12"
            Case LayerPropertyId.G12
                Return "shearmodulus12"
            Case LayerPropertyId.G23
                Return "shearmodulus23"
            Case LayerPropertyId.G31
                Return "shearmodulus31"
            Case LayerPropertyId.E3
                Return "youngsmodulus3"

            Case Else
                Throw New Exception("E259827")
        End Select

    End Function

    ''' <summary>
    ''' Returns a readable label where one is defined here and otherwise returns PropName's key. For
    ''' example, YoungsModulusU displays as "youngsmodulusu" and FirstGeometric displays as
    ''' "thickness". An unknown value raises PropName's exception, not a label.
    ''' </summary>
    Public Shared Function PropDisplayName(propertyId As MaterialProp) As String
        Select Case propertyId
            ' The second moments of area are labelled by the V and W axes, although their keys are
            ' "iyy" and "izz".
            Case MaterialProp.Iyy
                Return "2nd moment of area about V"
            Case MaterialProp.Izz
                Return "2nd moment of area about W"
            Case MaterialProp.TorsionConstant
                Return "torsion constant"
            Case MaterialProp.Perimeter
                Return "perimeter length"
            Case MaterialProp.Area
                Return "cross sectional area"
            ' Section dimension labels name the section shape and keep the same letter as the
            ' PropName key. Ca shows as "C section a" for key "ca".
            Case MaterialProp.Ca
                Return "C section a"
            Case MaterialProp.Cb
                Return "C section b"
            Case MaterialProp.Cc
                Return "C section c"
            Case MaterialProp.Cd
                Return "C section d"
            Case MaterialProp.Ta
                Return "T section a"
            Case MaterialProp.Tb
                Return "T section b"
            Case MaterialProp.Tc
                Return "T section c"
            Case MaterialProp.Td
                Return "T section d"
            Case MaterialProp.La
                Return "L section a"
            Case MaterialProp.Lb
                Return "L section b"
            Case MaterialProp.Lc
                Return "L section c"
            Case MaterialProp.Ia
                Return "I section a"
            Case MaterialProp.Ib
                Return "I section b"
            Case MaterialProp.Ic
                Return "I section c"
            Case MaterialProp.Id
                Return "I section d"
            ' RectThickness is labelled as dimension c of a rectangular tube, although its key is
            ' "rectthickness". Recta and Rectb serve both bars and tubes.
            Case MaterialProp.Recta
                Return "rectangular bar/tube a"
            Case MaterialProp.Rectb
                Return "rectangular bar/tube b"
            Case MaterialProp.RectThickness
                Return "rectangular tube c"
            ' One OD value covers both solid bars and tubes. RoundID applies only to tubes.
            Case MaterialProp.RoundOD
                Return "circular bar diameter/tube OD"
            Case MaterialProp.RoundID
                Return "circular tube ID"
            ' The shear labels expand the compact keys. StressRecoveryY, StressRecoveryZ and
            ' PlaneStrain have no Case here, so they show their raw keys.
            Case MaterialProp.ShearFlexibility
                Return "shear flexibility"
            Case MaterialProp.ShearFactorV
                Return "shear correction factor V"
            Case MaterialProp.ShearFactorW
                Return "shear correction factor W"
            Case MaterialProp.ShearCenterV
                Return "shear center V"
            Case MaterialProp.LastGeometric
                Return "shear center W"

            ' Only the isotropic modulus, Poisson's ratio and the modulus ratio get labels in the
            ' mechanical range. Directional, matrix, gap and spring properties show their keys.
            Case MaterialProp.FirstMechanical
                Return "Young's modulus"
            Case MaterialProp.PoissonRatio
                Return "Poisson's ratio"
            Case MaterialProp.LastMechanical
                Return "compressive-to-tensile modulus ratio"

            ' Mass, LastDensity and all thermal, electromagnetic, failure, piezoelectric and
            ' plastic properties fall through to their keys.
            Case MaterialProp.FirstDensity
                Return "density"
            Case MaterialProp.SpecificHeat
                Return "specific heat"

            ' The fallback means a new MaterialProp needs a PropName case to display at all. A
            ' PropDisplayName case is optional.
            Case Else
                Return PropName(propertyId)

        End Select
    End Function

End Class
