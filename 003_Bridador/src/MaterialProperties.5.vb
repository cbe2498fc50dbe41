' Translates between the text names of material model kinds and MaterialTypeType values, with one
' pair of routines per category such as mechanical, density, plastic, thermal, electromagnetic,
' failure, piezoelectric, and the two custom solver categories. The shared TypeFromName functions
' parse a name by upper-casing it, so any capitalisation matches, and report an unrecognised name
' through the optional ByRef invalid flag while returning that category's "none" value. The
' GetTypeName functions go the other way, turning the instance's current type for a category into
' its name, and throw an exception carrying a code string for any value they do not list. Parsing
' and naming are not exact mirrors in every category, so a name read in may not be the name
' written back out.
Imports System.Runtime.InteropServices

Partial Class MaterialProperties

	''' <summary>
	''' Parses a mechanical model name. The match ignores case because the input is upper-cased
	''' before comparison, so "Isotropic", "isotropic" and "ISOTROPIC" all give Isotropic.
	''' </summary>
	Public Shared Function TypeFromNameMech(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoMechanicalType
            Case "ISOTROPIC"
                Return MaterialTypeType.Isotropic
            Case "ORTHOTROPIC"
                Return MaterialTypeType.Orthotropic
            Case "STIFFNESSMATRIX"
                Return MaterialTypeType.StiffnessMatrix
            Case "LAMINATE"
                Return MaterialTypeType.Laminate
            Case "SPRING"
                Return MaterialTypeType.Spring
            Case "DAMPER"
                Return MaterialTypeType.Damper
            Case "TENSIONONLY"
                Return MaterialTypeType.TensionOnly
            Case "GAP"
                Return MaterialTypeType.Gap
            Case "SIXDOFSPRING"
                Return MaterialTypeType.SixDofSpring
            Case "COMPLIANCEMATRIX"
                Return MaterialTypeType.ComplianceMatrix
            Case "NEOHOOKE"
                Return MaterialTypeType.NeoHooke
            Case "MOONEYRIVLIN"
                Return MaterialTypeType.MooneyRivlin
            Case Else
                ' The flag is only ever set here and never cleared, so a caller must start it at
                ' False. Passing the same variable to several parse calls leaves it True if any of
                ' them failed, and the call still returns NoMechanicalType.
                invalid = True
                Return MaterialTypeType.NoMechanicalType
        End Select
    End Function

    ''' <summary>
    ''' Parses a density model name, either "none", "simple" or "mass", following the same pattern
    ''' as the mechanical parser, including the fallback to NoDensityType on an unknown name.
    ''' </summary>
    Public Shared Function TypeFromNameDensity(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoDensityType
            Case "SIMPLE"
                Return MaterialTypeType.SimpleDensity
            Case "MASS"
                Return MaterialTypeType.Mass
            Case Else
                invalid = True
                Return MaterialTypeType.NoDensityType
        End Select
    End Function

    ''' <summary>
    ''' Parses a plastic model name. Here plain "ISOTROPIC" and "KINEMATIC" mean the hardening-curve
    ''' models, while the bilinear variants need the "BILINEAR" prefix, so the same word maps to a
    ''' different value than in the mechanical parser.
    ''' </summary>
    Public Shared Function TypeFromNamePlastic(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoPlasticType
            Case "BILINEARISOTROPIC"
                Return MaterialTypeType.BilinearIsotropicHardening
            Case "BILINEARKINEMATIC"
                Return MaterialTypeType.BilinearKinematicHardening
            Case "ISOTROPIC"
                Return MaterialTypeType.IsotropicHardeningCurve
            Case "KINEMATIC"
                Return MaterialTypeType.KinematicHardeningCurve
            Case "RAMBERGOSGOOD"
                Return MaterialTypeType.RambergOsgood
            Case Else
                invalid = True
                Return MaterialTypeType.NoPlasticType
        End Select
    End Function

    ''' <summary>
    ''' Parses a thermal model name using the same matching and fallback rules as the other parsers.
    ''' </summary>
    Public Shared Function TypeFromNameTherm(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType

        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoThermalType
            Case "ISOTROPIC"
                Return MaterialTypeType.IsotropicThermal
            Case "ORTHOTROPIC"
                Return MaterialTypeType.OrthotropicThermal
            Case "TEMPDEPENDENT"
                Return MaterialTypeType.TempDependentThermal
            ' Two names lead to OrthotropicThermal. GetTypeNameTherm always writes that value back
            ' as "Orthotropic", so a material read in as "OrthotropicLocal" comes back out under
            ' the plain name.
            Case "ORTHOTROPICLOCAL"
                Return MaterialTypeType.OrthotropicThermal
            Case Else
                invalid = True
                Return MaterialTypeType.NoThermalType
        End Select

    End Function

    ''' <summary>
    ''' Parses an electromagnetic model name with the same case-insensitive matching and NoEMType
    ''' fallback.
    ''' </summary>
    Public Shared Function TypeFromNameEM(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoEMType
            Case "ISOTROPIC"
                Return MaterialTypeType.IsotropicEM
            Case "ORTHOTROPIC"
                Return MaterialTypeType.OrthotropicEM
            Case "PERMITTIVITYMATRIX"
                Return MaterialTypeType.PermittivityMatrix
            Case "TEMPDEPENDENT"
                Return MaterialTypeType.TempDependentEM
            ' The text name and the enum member differ. "EXTENSIVE" yields Resistor, and
            ' GetTypeNameEM turns Resistor back into "Extensive", so the pair round-trips.
            Case "EXTENSIVE"
                Return MaterialTypeType.Resistor
            Case Else
                invalid = True
                Return MaterialTypeType.NoEMType
        End Select
    End Function

    ''' <summary>
    ''' Parses a failure criterion name, either "none", "VonMises" or "TsaiWu" in any case, falling
    ''' back to NoFailureType.
    ''' </summary>
    Public Shared Function TypeFromNameFailure(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoFailureType
            Case "VONMISES"
                Return MaterialTypeType.VonMises
            Case "TSAIWU"
                Return MaterialTypeType.TsaiWu
            Case Else
                invalid = True
                Return MaterialTypeType.NoFailureType
        End Select
    End Function

    ''' <summary>
    ''' Parses a piezoelectric model name. GetTypeNamePiezoelectric writes "eMatrix" and "dMatrix"
    ''' in mixed case, and those still parse back here because the comparison is done on the
    ''' upper-cased input.
    ''' </summary>
    Public Shared Function TypeFromNamePiezoelectric(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoPiezoelectricType
            Case "EMATRIX"
                Return MaterialTypeType.EMatrix
            Case "DMATRIX"
                Return MaterialTypeType.DMatrix
            Case Else
                invalid = True
                Return MaterialTypeType.NoPiezoelectricType
        End Select
    End Function

    ''' <summary>
    ''' Parses the Ccx category, which has only "none" and "custom".
    ''' </summary>
    Public Shared Function TypeFromNameCcx(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoCcxMaterialType
            Case "CUSTOM"
                Return MaterialTypeType.CcxCustom
            Case Else
                invalid = True
                Return MaterialTypeType.NoCcxMaterialType
        End Select
    End Function

    ''' <summary>
    ''' Parses the Radioss category, which mirrors the Ccx parser with its own pair of values.
    ''' </summary>
    Public Shared Function TypeFromNameRadioss(ByVal TypeName As String, Optional ByRef invalid As Boolean = False) As MaterialTypeType
        Select Case UCase(TypeName)
            Case "NONE"
                Return MaterialTypeType.NoRadiossMaterialType
            Case "CUSTOM"
                Return MaterialTypeType.RadiossCustom
            Case Else
                invalid = True
                Return MaterialTypeType.NoRadiossMaterialType
        End Select
    End Function

	''' <summary>
	''' Returns the name of this instance's GeometricType by passing it to the shared overload.
	''' </summary>
	Public Function GetTypeNameGeo() As String
		Return GetTypeNameGeo(GeometricType)
	End Function

    ''' <summary>
    ''' Maps a geometric section or shell kind to its text name. Several names are abbreviated, for
    ''' example CSection becomes "C" and RectangularBar becomes "RectBar", so any reader of these
    ''' names must expect exactly these strings.
    ''' </summary>
    Public Shared Function GetTypeNameGeo(ByVal geoType As MaterialTypeType) As String
        Select Case geoType
            Case Bridador.MaterialTypeType.NoGeometricType
                Return "None"
            Case Bridador.MaterialTypeType.Plate
                Return "Plate"
            Case Bridador.MaterialTypeType.Composite
                Return "Composite"
            Case Bridador.MaterialTypeType.CSection
                Return "C"
            Case Bridador.MaterialTypeType.TSection
                Return "T"
            Case Bridador.MaterialTypeType.LSection
                Return "L"
            Case Bridador.MaterialTypeType.LSectionAxisAligned
                Return "LAxisAligned"
            Case Bridador.MaterialTypeType.ISection
                Return "I"
            Case Bridador.MaterialTypeType.RectangularBar
                Return "RectBar"
            Case Bridador.MaterialTypeType.RectangularTube
                Return "RectTube"
            Case Bridador.MaterialTypeType.CircularBar
                Return "CircularBar"
            Case Bridador.MaterialTypeType.CircularTube
                ' The name for CircularTube carries a "Uniform" prefix that the enum member does
                ' not have.
                Return "UniformCircularTube"
            Case Bridador.MaterialTypeType.UniformGeneralSection
                Return "UniformGeneralSection"
            Case Else
                ' Any value not listed, including values from other categories of
                ' MaterialTypeType, ends in this exception rather than a default name.
                Throw New Exception("E181312")
        End Select
    End Function

	''' <summary>
	''' Returns the name of this instance's MechanicalType through the private shared overload.
	''' </summary>
	Public Function GetTypeNameMech() As String
		Return GetTypeNameMech(MechanicalType)
	End Function

	''' <summary>
	''' Produces the same spellings that TypeFromNameMech accepts, so a mechanical type written with
	''' this function parses back to the same value.
	''' </summary>
	Private Shared Function GetTypeNameMech(ByVal mechType As MaterialTypeType) As String
		Select Case mechType
            Case Bridador.MaterialTypeType.NoMechanicalType
                Return "None"
            Case Bridador.MaterialTypeType.Isotropic
                Return "Isotropic"
            Case Bridador.MaterialTypeType.Orthotropic
                Return "Orthotropic"
            Case Bridador.MaterialTypeType.StiffnessMatrix
                Return "StiffnessMatrix"
            Case Bridador.MaterialTypeType.Spring
                Return "Spring"
            Case Bridador.MaterialTypeType.Damper
                Return "Damper"
            Case Bridador.MaterialTypeType.TensionOnly
                Return "TensionOnly"
            Case Bridador.MaterialTypeType.Gap
                Return "Gap"
            Case Bridador.MaterialTypeType.SixDofSpring
                Return "SixDofSpring"
            Case Bridador.MaterialTypeType.ComplianceMatrix
                Return "ComplianceMatrix"
            Case Bridador.MaterialTypeType.NeoHooke
                Return "NeoHooke"
            Case Bridador.MaterialTypeType.MooneyRivlin
                Return "MooneyRivlin"
            Case Bridador.MaterialTypeType.Laminate
                Return "Laminate"
            Case Else
                Throw New Exception("E235235")
        End Select
	End Function

	''' <summary>
	''' Names the current DensityType. Its three outputs match the three names TypeFromNameDensity
	''' accepts.
	''' </summary>
	Public Function GetTypeNameDensity() As String
        Select Case DensityType

            Case Bridador.MaterialTypeType.NoDensityType
                Return "None"
            Case Bridador.MaterialTypeType.SimpleDensity
                Return "Simple"
            Case Bridador.MaterialTypeType.Mass
                Return "Mass"
            Case Else
                Throw New Exception("E235147")
        End Select
	End Function

	''' <summary>
	''' Names the current PlasticType. The hardening-curve models come out as bare "Isotropic" and
	''' "Kinematic", which TypeFromNamePlastic maps back to the curve models rather than the
	''' bilinear ones.
	''' </summary>
	Public Function GetTypeNamePlastic() As String
        Select Case PlasticType
            Case Bridador.MaterialTypeType.NoPlasticType
                Return "None"
            Case Bridador.MaterialTypeType.BilinearIsotropicHardening
                Return "BilinearIsotropic"
            Case Bridador.MaterialTypeType.BilinearKinematicHardening
                Return "BilinearKinematic"
            Case Bridador.MaterialTypeType.IsotropicHardeningCurve
                Return "Isotropic"
            Case Bridador.MaterialTypeType.KinematicHardeningCurve
                Return "Kinematic"
            Case Bridador.MaterialTypeType.RambergOsgood
                Return "RambergOsgood"
            Case Else
                Throw New Exception("E235247")
        End Select
	End Function

	''' <summary>
	''' Names the current ThermalType. Only four values are handled, and any other value throws.
	''' </summary>
	Public Function GetTypeNameTherm() As String
        Select Case ThermalType

            Case Bridador.MaterialTypeType.NoThermalType
                Return "None"
            Case Bridador.MaterialTypeType.IsotropicThermal
                Return "Isotropic"
            Case Bridador.MaterialTypeType.TempDependentThermal
                Return "TempDependent"
            Case Bridador.MaterialTypeType.OrthotropicThermal
                Return "Orthotropic"
            Case Else
                Throw New Exception("E226624")
        End Select
	End Function

	''' <summary>
	''' Names the current EMType. TempDependentEM comes out as "TempDependent", the same text the
	''' thermal category uses, so the category decides which parser must read it.
	''' </summary>
	Public Function GetTypeNameEM() As String
        Select Case EMType

            Case Bridador.MaterialTypeType.NoEMType
                Return "None"
            Case Bridador.MaterialTypeType.IsotropicEM
                Return "Isotropic"
            Case Bridador.MaterialTypeType.OrthotropicEM
                Return "Orthotropic"
            Case Bridador.MaterialTypeType.PermittivityMatrix
                Return "PermittivityMatrix"
            Case Bridador.MaterialTypeType.TempDependentEM
                Return "TempDependent"
            Case Bridador.MaterialTypeType.Resistor
                Return "Extensive"
            Case Else
                Throw New Exception("E226524")
        End Select
	End Function

	''' <summary>
	''' Names the current FailureType. Any value other than the three listed throws.
	''' </summary>
	Public Function GetTypeNameFailure() As String
        Select Case FailureType
            Case Bridador.MaterialTypeType.NoFailureType
                Return "None"
            Case Bridador.MaterialTypeType.VonMises
                Return "VonMises"
            Case Bridador.MaterialTypeType.TsaiWu
                Return "TsaiWu"
            Case Else
                Throw New Exception("E235236")
        End Select
	End Function

	''' <summary>
	''' Names the current PiezoElectricType in the mixed-case form that TypeFromNamePiezoelectric
	''' accepts after upper-casing.
	''' </summary>
	Public Function GetTypeNamePiezoelectric() As String
		Select Case PiezoElectricType
			Case MaterialTypeType.NoPiezoelectricType
				Return "None"
			Case MaterialTypeType.EMatrix
				Return "eMatrix"
			Case MaterialTypeType.DMatrix
				Return "dMatrix"
			Case Else
				Throw New Exception("E235237")
		End Select
	End Function

	''' <summary>
	''' Names the current CcxType. Both names also appear in the Radioss category, so which parser
	''' reads them depends on the category.
	''' </summary>
	Public Function GetTypeNameCcx() As String
		Select Case CcxType
			Case Bridador.MaterialTypeType.NoCcxMaterialType
				Return "None"
			Case Bridador.MaterialTypeType.CcxCustom
				Return "Custom"
			Case Else
				Throw New Exception("E235238")
		End Select
	End Function

    ''' <summary>
    ''' Names the current RadiossType in the same way as GetTypeNameCcx. An unlisted value throws
    ''' its own code string.
    ''' </summary>
    Public Function GetTypeNameRadioss() As String
        Select Case RadiossType
            Case Bridador.MaterialTypeType.NoRadiossMaterialType
                Return "None"
            Case Bridador.MaterialTypeType.RadiossCustom
                Return "Custom"
            Case Else
                Throw New Exception("E235239")
        End Select
    End Function

End Class
