''' <summary>
''' Pairs a physical quantity with the unit its values are shown in, converting between that unit
''' and SI storage and parsing or printing values with unit symbols. Shared arrays indexed by
''' UnitType hold each unit's quantity, SI factor and symbol. Tables indexed by QuantityType give
''' the default unit of six predefined systems and the dimension exponents used to identify a
''' quantity from text. An instance keeps a fixed quantity and a changeable unit id. ConvertToNative
''' and ConvertToUser move values between the user's unit and SI, using offsets for Celsius and
''' Fahrenheit, while shared helpers build UnitSystem objects and map products and inverses of
''' quantities.
''' </summary>
Friend Class UnitClass
  ''' <summary>
  ''' Metres per inch. It is the SI factor for the inch entries of the length, velocity and
  ''' acceleration rows of SIConversionFactors.
  ''' </summary>
  Const Inch = 0.0254
  ''' <summary>
  ''' Metres per foot, 12 × 0.0254 = 0.3048, used in the same rows as Inch.
  ''' </summary>
  Const Foot = 12 * Inch
  ''' <summary>
  ''' SI factor for KilogramForce, so 2 kgf converts to 2 × 9.80665 = 19.6133 N.
  ''' </summary>
  Const StandardGravity = 9.80665
  ''' <summary>
  ''' Kilograms per pound. It is the factor for the PoundMass unit and also for the lb/s², lb/s and
  ''' lb/s³ entries of their quantity rows.
  ''' </summary>
  Const PoundMass = 0.45359237
  ''' <summary>
  ''' Kelvin per Fahrenheit or Rankine degree. It is the factor for DegreeRankine and the scale step
  ''' of both Fahrenheit conversions.
  ''' </summary>
  Const FahrenheitRatio = 5.0 / 9
  ''' <summary>
  ''' Offset added to a Celsius reading to get kelvin; ConvertToNative and ConvertToUser use it
  ''' instead of a factor.
  ''' </summary>
  Const CelsiusDelta = 273.15
  ''' <summary>
  ''' Offset added to a Fahrenheit reading before scaling by FahrenheitRatio, so 32 °F becomes (32 +
  ''' 459.67) × 5/9 = 273.15 K.
  ''' </summary>
  Const FahrenheitDelta = 459.66999999999996
  Const Btu = 1055.05585262
  ''' <summary>
  ''' Seconds per minute, the factor for the Minute time unit: 2 min becomes 120 s.
  ''' </summary>
  Const Minute = 60.0
  Const Hour = 3600.0

  ''' <summary>
  ''' Unit ids are array positions in QuantitiesOfUnits, SIConversionFactors and Symbols, so the
  ''' three arrays must keep the same order and length as this enum. Within a quantity, this order
  ''' is also the order in which UIEditControl lists the units.
  ''' </summary>
  Private Enum UnitType
    ''' <summary>
    ''' First shares the value 1 with Meter, so loops from First to Last start at the first real
    ''' unit and skip the placeholder slot 0 of the parallel arrays.
    ''' </summary>
    First = 1
    ' length -----------------------------
    Meter = 1
    Millimeter = 2
    Micron = 3
    Nanometer = 4
    Inch = 5
    Foot = 6
    ' force -----------------------------
    Newton = 7
    MicroNewton = 8
    KiloNewton = 9
    KilogramForce = 10
    PoundForce = 11
    KiloPoundForce = 12
    PoundInchPerSecondSquared = 13
    ' mass -----------------------------
    Kilogram = 14
    Tonne = 15
    Gram = 16
    PoundMass = 17
    PoundForceSecondSquaredPerInch = 18
    PoundForceSecondSquaredPerFoot = 19
    ' time -----------------------------
    Second = 20
    Minute = 21
    ' area land ------------------------
    MeterSquared = 22
    CentimeterSquared = 23
    MillimeterSquared = 24
    InchSquared = 25
    FootSquared = 26
    ' volume ----------------------------
    MeterCubed = 27
    MillimeterCubed = 28
    InchCubed = 29
    FootCubed = 30
    ' area moment of inertia ------------
    MeterToTheFour = 31
    CentimeterToTheFour = 32
    MillimeterToTheFour = 33
    InchToTheFour = 34
    FootToTheFour = 35
    ' mass density ----------------------
    KilogramPerMeterCubed = 36
    TonnePerMillimeterCubed = 37
    GramPerMillimeterCubed = 38
    GramPerCentimeterCubed = 39
    PoundForceSecondSquaredPerInchToTheFour = 40
    PoundForceSecondSquaredPerFootToTheFour = 41
    PoundPerInchCubed = 42
    PoundPerFootCubed = 43
    ' rotational inertia ---------------
    KilogramMeterSquared = 44
    GramMeterSquared = 45
    GramMillimeterSquared = 46
    PoundForceInchSecondSquared = 47
    PoundForceFootSecondSquared = 48
    PoundInchSquared = 49
    ' force per unit length ------------
    NewtonPerMeter = 50
    NewtonPerMillimeter = 51
    MicroNewtonPerMillimeter = 52
    PoundForcePerInch = 53
    PoundForcePerFoot = 54
    PoundPerSecondSquared = 55
    ' stress, pressure and energy density
    Pascal = 56
    KiloPascal = 57
    MegaPascal = 58
    GigaPascal = 59
    PoundForcePerInchSquared = 60
    KiloPoundForcePerInchSquared = 61
    PoundForcePerFootSquared = 62
    PoundPerInchPerSecondSquared = 63
    ' pressure gradient ----------------
    PascalPerMeter = 64
    GigaPascalPerMeter = 65
    MegaPascalPerMillimeter = 66
    PascalPerMillimeter = 67
    PoundForcePerInchCubed = 68
    PoundForcePerFootCubed = 69
    PoundPerInchSquaredPerSecondSquared = 70
    ' dynamic viscosity --------------
    NewtonSecondPerMeter = 71
    NewtonSecondPerMillimeter = 72
    MicroNewtonSecondPerMillimeter = 73
    KilogramPerSecond = 74
    PoundForceSecondPerInch = 75
    PoundForceSecondPerFoot = 76
    PoundPerSecond = 77
    ' moment -----------------------
    NewtonMeter = 78
    KiloNewtonMeter = 79
    NewtonMillimeter = 80
    MicroNewtonMillimeter = 81
    PoundForceInch = 82
    PoundForceFoot = 83
    KiloPoundForceFoot = 84
    PoundInchSquaredPerSecondSquared = 85
    ' power ----------------------------- 
    Watt = 86
    MilliWatt = 87
    NanoWatt = 88
    PoundForceInchPerSecond = 89
    PoundForceFootPerSecond = 90
    PoundInchSquaredPerSecondCubed = 91
    BtuPerHour = 92
    ' power per unit area --------------
    WattPerMeterSquared = 93
    KiloWattPerMeterSquared = 94
    NanoWattPerMillimeterSquared = 95
    PoundForcePerSecondPerInch = 96
    PoundForcePerSecondPerFoot = 97
    PoundPerSecondCubed = 98
    BtuPerHourPerFootSquared = 99
    ' power per unit volume -----------
    WattPerMeterCubed = 100
    MegaWattPerMeterCubed = 101
    PoundForcePerInchSquaredPerSecond = 102
    PoundForcePerFootSquaredPerSecond = 103
    PoundPerInchPerSecondCubed = 104
    ' dynamic viscosity -----------------
    PascalSecond = 105
    MegaPascalSecond = 106
    PoundForceSecondPerInchSquared = 107
    PoundForceSecondPerFootSquared = 108
    PoundPerInchPerSecond = 109
    ' velocity -------------------------- 
    MeterPerSecond = 110
    MillimeterPerSecond = 111
    InchPerSecond = 112
    FootPerSecond = 113
    ' angular velocity ------------------
    RadianPerSecond = 114
    Rpm = 115
    ' frequency --------------------------
    Hertz = 116
    InverseSecond = 117
    ' acceleration ---------------------
    MeterPerSecondSquared = 118
    MillimeterPerSecondSquared = 119
    InchPerSecondSquared = 120
    FootPerSecondSquared = 121
    ' volumetric flow rate -------------
    MeterCubedPerSecond = 122
    MillimeterCubedPerSecond = 123
    InchCubedPerSecond = 124
    FootCubedPerSecond = 125
    ' heat transfer coefficient --------
    WattPerMeterSquaredPerKelvin = 126
    KiloWattPerMeterSquaredPerKelvin = 127
    NanoWattPerMillimeterSquaredPerKelvin = 128
    PoundForcePerInchPerSecondPerFahrenheit = 129
    PoundForcePerFootPerSecondPerFahrenheit = 130
    PoundPerSecondCubedPerFahrenheit = 131
    BtuPerHourPerFootSquaredPerFahrenheit = 132
    ' heat capacity ----------------------
    JoulePerKilogramPerKelvin = 133
    NanoJoulePerGramPerKelvin = 134
    InchSquaredPerSecondSquaredPerFahrenheit = 135
    FootSquaredPerSecondSquaredPerFahrenheit = 136
    BtuPerPoundPerFahrenheit = 137
    ' Stefan Boltzmann constant -------------
    WattPerMeterSquaredPerKelvinToTheFour = 138
    KiloWattPerMeterSquaredPerKelvinToTheFour = 139
    NanoWattPerMillimeterSquaredPerKelvinToTheFour = 140
    PoundForcePerSecondPerInchPerRankineToTheFour = 141
    PoundForcePerSecondPerFootPerRankineToTheFour = 142
    PoundPerSecondCubedPerRankineToTheFour = 143
    BtuPerHourPerFootSquaredPerRankineToTheFour = 144
    ' strain per temperature change ------------------
    InverseDeltaKelvin = 145
    InverseDeltaFahrenheit = 146
    ' temperature ----------------------
    Kelvin = 147
    DegreeRankine = 148
    DegreeCelsius = 149
    DegreeFahrenheit = 150
    ' thermal conductivity --------------
    WattPerMeterPerKelvin = 151
    NanoWattPerMillimeterPerKelvin = 152
    PoundForcePerSecondPerFahrenheit = 153
    PoundInchPerSecondCubedPerFahrenheit = 154
    BtuPerHourPerFootPerFahrenheit = 155
    ' electric current ---------------------
    Amp = 156
    ' current density -----------------------
    AmpPerMeterSquared = 157
    AmpPerMillimeterSquared = 158
    ' electric potential -----------------
    Volt = 159
    NanoVolt = 160
    ' electric charge --------------------
    Coulomb = 161
    ' electric field strength -------------
    VoltPerMeter = 162
    NanoVoltPerMillimeter = 163
    ' electric flux density ----------------
    CoulombPerMeterSquared = 164
    CoulombPerMillimeterSquared = 165
    ' electric resistance -------------------
    Ohm = 166
    NanoOhm = 167
    ' electric conductivity -----------------
    SiemenPerMeter = 168
    GigaSiemenPerMillimeter = 169
    ' electric permittivity -----------------
    FaradPerMeter = 170
    GigaFaradPerMillimeter = 171
    ' magnetic permeability -----------------
    HenryPerMeter = 172
    NanoHenryPerMillimeter = 173
    ' magnetic flux density -------------
    Tesla = 174
    MilliTesla = 175
    ' magnetic field strength --------------
    AmpPerMeter = 176
    AmpPerMillimeter = 177
    ' inverse length ------------------
    Unit = 178
    Radian = 179
    Degree = 180
    ''' <summary>
    ''' SI belongs to QuantityType.Multiple with factor 1 and prints as "SIunits". It is the only
    ''' unit SIUnits gives for that quantity, and the other system tables leave it empty.
    ''' </summary>
    SI = 181
    InverseMeter = 182
    InverseMillimeter = 183
    InverseInch = 184
    InverseFoot = 185
    InverseRadian = 186
    InverseDegree = 187
    ' inverse voltage -----------------------
    InverseVolt = 188
    ' some inverses ------------------
    MeterSquaredPerNewton = 189
    InverseKelvin = 190
    NewtonPerMeterPerVolt = 191
    MeterPerVolt = 192
    RadianPerSecondSquared = 193
    ''' <summary>
    ''' Although listed among the inverses, Gal belongs to Acceleration with factor 0.01, so 250 Gal
    ''' is stored as 2.5 m/s².
    ''' </summary>
    Gal = 194
    MillimeterSquaredPerNewton = 195
    PascalSecondPerMeter = 196
    NewtonMeterPerRadian = 197
    NewtonMillimeterPerRadian = 198
    PoundForceInchPerRadian = 199
    PoundForceFootPerRadian = 200
    KelvinMeterSquared = 201
    KelvinMeterCubed = 202
    WattMeter = 203
    KilogramPerMeterSquared = 204
    TonnePerMillimeterSquared = 205
    GramPerMillimeterSquared = 206
    PoundForceSecondSquaredPerInchCubed = 207
    PoundForceSecondSquaredPerFootCubed = 208
    PoundPerInchSquared = 209
    ''' <summary>
    ''' Last aliases the final unit. Adding a unit means moving Last and extending
    ''' QuantitiesOfUnits, SIConversionFactors and Symbols at the same position.
    ''' </summary>
    Last = 209
  End Enum

  ''' <summary>
  ''' Set only by constructors, so an instance never changes its quantity; only the unit can change.
  ''' </summary>
  Private ReadOnly QuantityId As QuantityType
  ''' <summary>
  ''' Current display unit. ChangeUnit, ParseString, SetFromString and UpdateFromControl replace it,
  ''' and ToString and the conversions read it.
  ''' </summary>
  Private _UnitId As UnitType

  ''' <summary>
  ''' Maps a unit id to its quantity; slot 0 is a placeholder. SetFromString, UIEditControl and
  ''' UpdateFromControl use it to keep a unit within its quantity. The length group is tagged
  ''' QuantityType.First, and some late entries join earlier quantities: N/m/V counts as
  ''' ElectricFluxDensity and Gal as Acceleration, so they appear at the end of those quantities'
  ''' choosers.
  ''' </summary>
  Private Shared QuantitiesOfUnits() As QuantityType = {Nothing,
                                                        QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, ' length -----------
                                                        QuantityType.Force, QuantityType.Force, QuantityType.Force, QuantityType.Force, QuantityType.Force, QuantityType.Force, QuantityType.Force, ' force -----------
                                                        QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, ' mass -----------
                                                        QuantityType.Time, QuantityType.Time, ' time -----------
                                                        QuantityType.Area, QuantityType.Area, QuantityType.Area, QuantityType.Area, QuantityType.Area, ' area land ------------------------
                                                        QuantityType.Volume, QuantityType.Volume, QuantityType.Volume, QuantityType.Volume, ' volume ----------------------------
                                                        QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, ' area moment of inertia ------------
                                                        QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, ' mass density ----------------------
                                                        QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, ' rotational inertia ---------------
                                                        QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, ' force per unit length ------------
                                                        QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, ' stress, pressure and energy density
                                                        QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, ' pressure gradient ----------------
                                                        QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, ' dynamic viscosity --------------
                                                        QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, ' moment -----------------------
                                                        QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, ' power ----------------------------- 
                                                        QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, ' power per unit area --------------
                                                        QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, ' power per unit volume -----------
                                                        QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, ' dynamic viscosity -----------------
                                                        QuantityType.Velocity, QuantityType.Velocity, QuantityType.Velocity, QuantityType.Velocity, ' velocity -------------------------- 
                                                        QuantityType.AngularVelocity, QuantityType.AngularVelocity, ' angular velocity ------------------
                                                        QuantityType.Frequency, ' frequency --------------------------
                                                        QuantityType.InverseTime,
                                                        QuantityType.Acceleration, QuantityType.Acceleration, QuantityType.Acceleration, QuantityType.Acceleration, ' acceleration ---------------------
                                                        QuantityType.FlowRate, QuantityType.FlowRate, QuantityType.FlowRate, QuantityType.FlowRate, ' volumetric flow rate -------------
                                                        QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, ' heat transfer coefficient --------
                                                        QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, ' heat capacity ----------------------
                                                        QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, ' Stefan Boltzmann constant -------------
                                                        QuantityType.StrainPerTemperatureChange, QuantityType.StrainPerTemperatureChange, ' strain per temperature change ------------------
                                                        QuantityType.Temperature, QuantityType.Temperature, QuantityType.Temperature, QuantityType.Temperature, ' temperature ----------------------
                                                        QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, ' thermal conductivity --------------
                                                        QuantityType.Current, ' electric current ---------------------
                                                        QuantityType.CurrentPerUnitArea, QuantityType.CurrentPerUnitArea, ' current density -----------------------
                                                        QuantityType.Voltage, QuantityType.Voltage, ' electric potential -----------------
                                                        QuantityType.Charge, ' electric charge --------------------
                                                        QuantityType.ElectricField, QuantityType.ElectricField, ' electric field strength -------------
                                                        QuantityType.ElectricFluxDensity, QuantityType.ElectricFluxDensity, ' electric flux density ----------------
                                                        QuantityType.Resistance, QuantityType.Resistance, ' electric resistance -------------------
                                                        QuantityType.Conductivity, QuantityType.Conductivity, ' electric conductivity -----------------
                                                        QuantityType.Permittivity, QuantityType.Permittivity, ' electric permittivity -----------------
                                                        QuantityType.Permeability, QuantityType.Permeability, ' magnetic permeability -----------------
                                                        QuantityType.MagneticFluxDensity, QuantityType.MagneticFluxDensity, ' magnetic flux density -------------
                                                        QuantityType.MagneticFieldIntensity, QuantityType.MagneticFieldIntensity, ' magnetic field strength --------------
                                                        QuantityType.Dimensionless, QuantityType.Angle, QuantityType.Angle, QuantityType.Multiple,
                                                        QuantityType.InverseLength, QuantityType.InverseLength, QuantityType.InverseLength, QuantityType.InverseLength, QuantityType.InverseAngle, QuantityType.InverseAngle, ' inverse length and angle -----------------------
                                                        QuantityType.InverseVoltage, ' inverse voltage -----------------------
                                                        QuantityType.AreaPerUnitForce, QuantityType.InverseAbsoluteTemperature, QuantityType.ElectricFluxDensity, QuantityType.PiezoelectricD, QuantityType.AngularAcceleration, QuantityType.Acceleration, QuantityType.AreaPerUnitForce, QuantityType.SpecificAcousticImpedance, QuantityType.MomentPerUnitAngle, ' some inverses ------------------
                                                        QuantityType.MomentPerUnitAngle, QuantityType.MomentPerUnitAngle, QuantityType.MomentPerUnitAngle, QuantityType.TemperatureArea, QuantityType.TemperatureVolume, QuantityType.PowerLength, QuantityType.ArealDensity, QuantityType.ArealDensity, QuantityType.ArealDensity, QuantityType.ArealDensity, QuantityType.ArealDensity, QuantityType.ArealDensity}

  ''' <summary>
  ''' Multiplier from each unit to the SI unit of its quantity: native = user × factor. For example,
  ''' 3 mm gives 3 × 0.001 = 0.003 m, and 90° gives 90 × 0.017453292519943295 ≈ 1.5708 rad. The two
  ''' zeros in the temperature row belong to Celsius and Fahrenheit, which the conversion methods
  ''' handle with offsets before any lookup here.
  ''' </summary>
  Private Shared SIConversionFactors() As Double = {Nothing,
                                                    1, 0.001, 0.000001, 0.000000001, Inch, Foot, ' length -----------
                                                    1, 0.000001, 1000, StandardGravity, 4.4482216152605, 4448.2216152605, 0.011521246198, ' force -----------
                                                    1, 1000, 0.001, PoundMass, 175.12683524647636, 14.593902937206366, ' mass -----------
                                                    1, Minute, ' time -----------
                                                    1, 0.0001, 0.000001, 0.00064516, 0.09290303999999998, ' area land ------------------------
                                                    1, 0.000000001, 0.000016387064, 0.02831684659199999, ' volume ----------------------------
                                                    1, 0.00000001, 0.000000000001, 0.0000004162314255999999, 0.008630974841241595, ' area moment of inertia ------------
                                                    1, 1000000000000, 1000000, 1000, 10686895.178201318, 515.3788183931964, 27679.904710203125, 16.018463373960145, ' mass density ----------------------
                                                    1, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 0.0002926396534292, ' rotational inertia ---------------
                                                    1, 1000, 0.001, 175.12683524647636, 14.593902937206366, PoundMass, ' force per unit length ------------
                                                    1, 1000, 1000000, 1000000000, 6894.757293168361, 6894757.293168361, 47.88025898033585, 17.857967322834646, ' stress, pressure and energy density
                                                    1, 1000000000, 1000000000, 1000, 271447.1375263134, 157.08746384624624, 703.0695796391593, ' pressure gradient ----------------
                                                    1, 1000, 0.001, 1, 175.12683524647636, 14.593902937206366, PoundMass, ' dynamic viscosity --------------
                                                    1, 1000, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 1355.8179483314002, 0.0002926396534292, ' moment -----------------------
                                                    1, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 0.0002926396534292, 0.2930710701722222, ' power ----------------------------- 
                                                    1, 1000, 0.001, 175.12683524647636, 14.593902937206366, PoundMass, 3.1545907450630497, ' power per unit area --------------
                                                    1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, ' power per unit volume -----------
                                                    1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, ' dynamic viscosity -----------------
                                                    1, 0.001, Inch, Foot, ' velocity -------------------------- 
                                                    1, 0.10471975511965977, ' angular velocity ------------------
                                                    1, ' frequency --------------------------
                                                    1,
                                                    1, 0.001, Inch, Foot, ' acceleration ---------------------
                                                    1, 0.000000001, 0.000016387064, 0.02831684659199999, ' volumetric flow rate -------------
                                                    1, 1000, 0.001, 315.2283034436574, 26.269025286971456, 0.816466266, 5.678263341113489, ' heat transfer coefficient --------
                                                    1, 0.000001, 0.001161288, 0.16722547199999996, 4186.8, ' heat capacity ----------------------
                                                    1, 1000, 0.001, 1838.4114656834101, 153.20095547361754, 4.761631263311999, 33.115631805373866, ' Stefan Boltzmann constant -------------
                                                    1, 1.7999999999999998, ' strain per temperature change ------------------
                                                    1, FahrenheitRatio, 0, 0, ' temperature ----------------------
                                                    1, 0.000001, 8.006798907468898, 0.0207382431564, 1.7307346663713912, ' thermal conductivity --------------
                                                    1, ' electric current ---------------------
                                                    1, 1000000, ' current density -----------------------
                                                    1, 0.000000001, ' electric potential -----------------
                                                    1, ' electric charge --------------------
                                                    1, 0.000001, ' electric field strength -------------
                                                    1, 1000000, ' electric flux density ----------------
                                                    1, 0.000000001, ' electric resistance -------------------
                                                    1, 1000000000000, ' electric conductivity -----------------
                                                    1, 1000000000000, ' electric permittivity -----------------
                                                    1, 0.000001, ' magnetic permeability -----------------
                                                    1, 0.001, ' magnetic flux density -------------
                                                    1, 1000, ' magnetic field strength --------------
                                                    1, 1, 0.017453292519943295, 1,
                                                    1, 1000, 39.37007874015748, 3.280839895013124, 1, 57.29577951308232, ' inverse length and angle -----------------------
                                                    1, ' inverse voltage -----------------------
                                                    1, 1, 1, 1, 1, 0.01, 0.000001, 1, 1, 0.001, 0.11298482902761668,
                                                    1.3558179483314001, 1, 1, 1, 1, 1000000000, 1000, 271447.1375263134, 157.08746384624624, 703.0695796391593} ' some inverses ------------------

  ''' <summary>
  ''' Printed and parsed symbols, one per unit id and in enum order. Matching is exact, and "1/K"
  ''' appears for both InverseDeltaKelvin and InverseKelvin, so SetFromString relies on the quantity
  ''' filter to pick between them.
  ''' </summary>
  Private Shared Symbols() As String = {"", "m", "mm", "μm", "nm", "in", "ft", "N", "μN", "kN", "kgf", "lbf", "kip",
                                        "lb.in/s²", "kg", "t", "g", "lb", "lbf.s²/in", "lbf.s²/ft", "s", "min", "m²",
                                         "cm²", "mm²", "in²", "ft²", "m³", "mm³", "in³", "ft³", "m⁴", "cm⁴", "mm⁴",
                                         "in⁴", "ft⁴", "kg/m³", "t/mm³", "g/mm³", "g/cm³", "lbf.s²/in⁴", "lbf.s²/ft⁴",
                                         "lb/in³", "lb/ft³", "kg.m²", "g.m²", "g.mm²", "lbf.in.s²", "lbf.ft.s²", "lb.in²",
                                         "N/m", "N/mm", "mN/m", "lbf/in", "lbf/ft", "lb/s²", "Pa", "kPa", "MPa", "GPa",
                                         "lbf/in²", "ksi", "lbf/ft²", "lb/in/s²", "Pa/m", "GPa/m", "MPa/mm", "Pa/mm",
                                         "lbf/in³", "lbf/ft³", "lb/in²/s²", "N.s/m", "N.s/mm", "mN.s/m", "kg/s", "lbf.s/in",
                                         "lbf.s/ft", "lb/s", "N.m", "kN.m", "N.mm", "μN.mm", "lbf.in", "lbf.ft", "kip.ft", "lb.in²/s²",
                                         "W", "mW", "nW", "lbf.in/s", "lbf.ft/s", "lb.in²/s³", "Btu/h",
                                         "W/m²", "kW/m²", "mW/m²", "lbf/in/s", "lbf/ft/s", "lb/s³", "Btu/h/ft²",
                                         "W/m³", "MW/m³", "lbf/in²/s", "lbf/ft²/s", "lb/in/s³",
                                         "Pa.s", "MPa.s", "lbf.s/in²", "lbf.s/ft²", "lb/in/s",
                                         "m/s", "mm/s", "in/s", "ft/s", "rad/s", "r/min", "Hz", "1/s",
                                         "m/s²", "mm/s²", "in/s²", "ft/s²", "m³/s", "mm³/s", "in³/s", "ft³/s",
                                         "W/m²/K", "kW/m²/K", "mW/m²/K", "lbf/in/s/°F", "lbf/ft/s/°F",
                                         "lb/s³/°F", "Btu/h/ft²/°F",
                                         "J/kg/K", "μJ/kg/K", "in²/s²/°F", "ft²/s²/°F", "Btu/lb/°F",
                                         "W/m²/K⁴", "kW/m²/K⁴", "mW/m²/K⁴", "lbf/in/s/°R⁴", "lbf/ft/s/°R⁴",
                                         "lb/s³/°R⁴", "Btu/h/ft²/°R⁴",
                                         "1/K", "1/°F", "K", "°R", "°C", "°F",
                                         "W/m/K", "μW/m/K", "lbf/s/°F", "lb.in/s³/°F", "Btu/h/ft/°F",
                                         "A", "A/m²", "A/mm²", "V", "nV", "C", "V/m", "μV/m",
                                         "C/m²", "C/mm²", "Ω", "nΩ", "S/m", "GS/mm", "F/m", "GF/mm",
                                         "H/m", "μH/m", "T", "mT", "A/m", "A/mm", "",
                                         "rad", "°", "SIunits", "1/m", "1/mm", "1/in", "1/ft",
                                         "1/rad", "1/°", "1/V", "m²/N", "1/K", "N/m/V", "m/V", "rad/s²",
                                         "Gal", "mm²/N", "Pa.s/m", "N.m/rad", "N.mm/rad", "lbf.in/rad",
                                         "lbf.ft/rad", "K.m²", "K.m³", "W.m", "kg/m²", "t/mm²",
                                         "g/mm²", "lbf.s²/in³", "lbf.s²/ft³", "lb/in²"}

  ''' <summary>
  ''' Default unit per QuantityType for the SI system, indexed from 1 after the placeholder. New
  ''' instances start here, and ParseString falls back here, so every slot after the placeholder
  ''' names a unit.
  ''' </summary>
  Private Shared SIUnits() As UnitType = {Nothing, UnitType.First, UnitType.Kilogram, UnitType.RadianPerSecond,
                                          UnitType.NewtonPerMeter, UnitType.Pascal, UnitType.Newton, UnitType.NewtonMeter,
                                          UnitType.KilogramPerMeterCubed, UnitType.MeterCubedPerSecond, UnitType.WattPerMeterSquaredPerKelvin, UnitType.Kelvin,
                                          UnitType.WattPerMeterCubed, UnitType.Watt,
                                          UnitType.Radian, UnitType.PascalPerMeter, UnitType.Unit, UnitType.KilogramMeterSquared, UnitType.MeterPerSecond,
                                          UnitType.MeterPerSecondSquared, UnitType.SI, UnitType.Second, UnitType.MeterToTheFour,
                                          UnitType.MeterSquared, UnitType.InverseDeltaKelvin, UnitType.NewtonSecondPerMeter,
                                          UnitType.JoulePerKilogramPerKelvin, UnitType.WattPerMeterPerKelvin, UnitType.PascalSecond, UnitType.Ohm,
                                          UnitType.SiemenPerMeter, UnitType.FaradPerMeter,
                                          UnitType.HenryPerMeter,
                                          UnitType.WattPerMeterSquaredPerKelvinToTheFour, UnitType.WattPerMeterSquared, UnitType.Amp, UnitType.AmpPerMeterSquared,
                                          UnitType.Volt, UnitType.Coulomb, UnitType.Tesla, UnitType.AmpPerMeter, UnitType.VoltPerMeter, UnitType.CoulombPerMeterSquared, UnitType.InverseSecond,
                                          UnitType.MeterCubed, UnitType.Hertz,
                                          UnitType.InverseMeter, UnitType.InverseRadian, UnitType.InverseVolt, UnitType.MeterSquaredPerNewton, UnitType.InverseKelvin, UnitType.MeterPerVolt, UnitType.RadianPerSecondSquared,
                                          UnitType.PascalSecondPerMeter, UnitType.NewtonMeterPerRadian, UnitType.KelvinMeterSquared, UnitType.KelvinMeterCubed, UnitType.WattMeter, UnitType.KilogramPerMeterSquared}

  ''' <summary>
  ''' Default units of the mm-N-s system by QuantityType, in the same order as SIUnits. Nothing
  ''' marks a quantity the system does not cover: PredefinedSystem leaves it unset and
  ''' UnitOfPrefinedSystem returns Nothing for it.
  ''' </summary>
  Private Shared MmNsUnits() As UnitType = {Nothing, UnitType.Millimeter, UnitType.Tonne, UnitType.RadianPerSecond,
                                            UnitType.NewtonPerMillimeter, UnitType.MegaPascal, UnitType.Newton, UnitType.NewtonMillimeter,
                                            UnitType.TonnePerMillimeterCubed, UnitType.MillimeterCubedPerSecond, UnitType.KiloWattPerMeterSquaredPerKelvin, UnitType.Kelvin,
                                            UnitType.MegaWattPerMeterCubed, UnitType.MilliWatt,
                                            UnitType.Radian, UnitType.MegaPascalPerMillimeter, UnitType.Unit, UnitType.GramMeterSquared, UnitType.MillimeterPerSecond,
                                            UnitType.MillimeterPerSecondSquared, Nothing, UnitType.Second, UnitType.MillimeterToTheFour,
                                            UnitType.MillimeterSquared, UnitType.InverseDeltaKelvin, UnitType.NewtonSecondPerMillimeter,
                                            UnitType.NanoJoulePerGramPerKelvin, UnitType.WattPerMeterPerKelvin, UnitType.MegaPascalSecond, Nothing,
                                            Nothing, Nothing,
                                            Nothing,
                                            UnitType.KiloWattPerMeterSquaredPerKelvinToTheFour, UnitType.KiloWattPerMeterSquared, Nothing, Nothing,
                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                            UnitType.InverseSecond, UnitType.MillimeterCubed, UnitType.Hertz,
                                            UnitType.InverseMillimeter, UnitType.InverseRadian, Nothing, UnitType.MillimeterSquaredPerNewton, UnitType.InverseKelvin, Nothing, UnitType.RadianPerSecondSquared,
                                            Nothing, UnitType.NewtonMillimeterPerRadian, Nothing, Nothing, Nothing, UnitType.TonnePerMillimeterSquared}

  ''' <summary>
  ''' Default units of the mm-g-s system in SIUnits order. Unlike MmNs and the inch and foot tables,
  ''' it does give electrical and magnetic units, but it leaves gaps elsewhere, such as area per
  ''' force and the moment-per-angle slot.
  ''' </summary>
  Private Shared MmgsUnits() As UnitType = {Nothing, UnitType.Millimeter, UnitType.Gram, UnitType.RadianPerSecond,
                                            UnitType.MicroNewtonPerMillimeter, UnitType.Pascal, UnitType.MicroNewton, UnitType.MicroNewtonMillimeter,
                                            UnitType.GramPerMillimeterCubed, UnitType.MillimeterCubedPerSecond, UnitType.NanoWattPerMillimeterSquaredPerKelvin, UnitType.Kelvin,
                                            UnitType.WattPerMeterCubed, UnitType.NanoWatt,
                                            UnitType.Radian, UnitType.PascalPerMillimeter, UnitType.Unit, UnitType.GramMillimeterSquared, UnitType.MillimeterPerSecond,
                                            UnitType.MillimeterPerSecondSquared, Nothing, UnitType.Second, UnitType.MillimeterToTheFour,
                                            UnitType.MillimeterSquared, UnitType.InverseDeltaKelvin, UnitType.MicroNewtonSecondPerMillimeter,
                                            UnitType.NanoJoulePerGramPerKelvin, UnitType.NanoWattPerMillimeterPerKelvin, UnitType.PascalSecond, UnitType.NanoOhm,
                                            UnitType.GigaSiemenPerMillimeter, UnitType.GigaFaradPerMillimeter,
                                            UnitType.NanoHenryPerMillimeter,
                                            UnitType.NanoWattPerMillimeterSquaredPerKelvinToTheFour, UnitType.NanoWattPerMillimeterSquared, UnitType.Amp, UnitType.AmpPerMillimeterSquared,
                                            UnitType.NanoVolt, UnitType.Coulomb, UnitType.MilliTesla, UnitType.AmpPerMillimeter, UnitType.NanoVoltPerMillimeter, UnitType.CoulombPerMillimeterSquared, UnitType.InverseSecond,
                                            UnitType.MillimeterCubed, UnitType.Hertz,
                                            UnitType.InverseMillimeter, UnitType.InverseRadian, Nothing, Nothing, UnitType.InverseKelvin, Nothing, UnitType.RadianPerSecondSquared,
                                            Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.GramPerMillimeterSquared}

  ''' <summary>
  ''' Default units of the in-lbf-s system in SIUnits order, with Rankine for temperature and per-°F
  ''' units for thermal quantities; empty slots behave as in MmNsUnits.
  ''' </summary>
  Private Shared IpsUnits() As UnitType = {Nothing, UnitType.Inch, UnitType.PoundForceSecondSquaredPerInch, UnitType.RadianPerSecond,
                                           UnitType.PoundForcePerInch, UnitType.PoundForcePerInchSquared, UnitType.PoundForce, UnitType.PoundForceInch,
                                           UnitType.PoundForceSecondSquaredPerInchToTheFour, UnitType.InchCubedPerSecond, UnitType.PoundForcePerInchPerSecondPerFahrenheit, UnitType.DegreeRankine,
                                           UnitType.PoundForcePerInchSquaredPerSecond, UnitType.PoundForceInchPerSecond,
                                           UnitType.Radian, UnitType.PoundForcePerInchCubed, UnitType.Unit, UnitType.PoundForceInchSecondSquared, UnitType.InchPerSecond,
                                           UnitType.InchPerSecondSquared, Nothing, UnitType.Second, UnitType.InchToTheFour,
                                           UnitType.InchSquared, UnitType.InverseDeltaFahrenheit, UnitType.PoundForceSecondPerInch,
                                           UnitType.InchSquaredPerSecondSquaredPerFahrenheit, UnitType.PoundForcePerSecondPerFahrenheit, UnitType.PoundForceSecondPerInchSquared, Nothing,
                                           Nothing, Nothing,
                                           Nothing,
                                           UnitType.PoundForcePerSecondPerInchPerRankineToTheFour, UnitType.PoundForcePerSecondPerInch, Nothing, Nothing,
                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                           UnitType.InverseSecond, UnitType.InchCubed, UnitType.Hertz,
                                           UnitType.InverseInch, UnitType.InverseRadian, Nothing, Nothing, Nothing, Nothing, UnitType.RadianPerSecondSquared,
                                           Nothing, UnitType.PoundForceInchPerRadian, Nothing, Nothing, Nothing, UnitType.PoundForceSecondSquaredPerInchCubed}

  ''' <summary>
  ''' Foot-based counterpart of IpsUnits, slot for slot, with the same gaps.
  ''' </summary>
  Private Shared FpsUnits() As UnitType = {Nothing, UnitType.Foot, UnitType.PoundForceSecondSquaredPerFoot, UnitType.RadianPerSecond,
                                           UnitType.PoundForcePerFoot, UnitType.PoundForcePerFootSquared, UnitType.PoundForce, UnitType.PoundForceFoot,
                                           UnitType.PoundForceSecondSquaredPerFootToTheFour, UnitType.FootCubedPerSecond, UnitType.PoundForcePerFootPerSecondPerFahrenheit, UnitType.DegreeRankine,
                                           UnitType.PoundForcePerFootSquaredPerSecond, UnitType.PoundForceFootPerSecond,
                                           UnitType.Radian, UnitType.PoundForcePerFootCubed, UnitType.Unit, UnitType.PoundForceFootSecondSquared, UnitType.FootPerSecond,
                                           UnitType.FootPerSecondSquared, Nothing, UnitType.Second, UnitType.FootToTheFour,
                                           UnitType.FootSquared, UnitType.InverseDeltaFahrenheit, UnitType.PoundForceSecondPerFoot,
                                           UnitType.FootSquaredPerSecondSquaredPerFahrenheit, UnitType.PoundForcePerSecondPerFahrenheit, UnitType.PoundForceSecondPerFootSquared, Nothing,
                                           Nothing, Nothing,
                                           Nothing,
                                           UnitType.PoundForcePerSecondPerFootPerRankineToTheFour, UnitType.PoundForcePerSecondPerFoot, Nothing, Nothing,
                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                           UnitType.InverseSecond, UnitType.FootCubed, UnitType.Hertz,
                                           UnitType.InverseFoot, UnitType.InverseRadian, Nothing, Nothing, Nothing, Nothing, UnitType.RadianPerSecondSquared,
                                           Nothing, UnitType.PoundForceFootPerRadian, Nothing, Nothing, Nothing, UnitType.PoundForceSecondSquaredPerFootCubed}

  ''' <summary>
  ''' Inch-based system that uses pound mass instead of pound force, so force-derived quantities use
  ''' lb·in/s²-style units; it leaves the moment-per-angle slot empty, which the lbf tables fill.
  ''' </summary>
  Private Shared IPSmassUnits() As UnitType = {Nothing, UnitType.Inch, UnitType.PoundMass, UnitType.RadianPerSecond,
                                               UnitType.PoundPerSecondSquared, UnitType.PoundPerInchPerSecondSquared, UnitType.PoundInchPerSecondSquared, UnitType.PoundInchSquaredPerSecondSquared,
                                               UnitType.PoundPerInchCubed, UnitType.InchCubedPerSecond, UnitType.PoundPerSecondCubedPerFahrenheit, UnitType.DegreeRankine,
                                               UnitType.PoundPerInchPerSecondCubed, UnitType.PoundInchSquaredPerSecondCubed,
                                               UnitType.Radian, UnitType.PoundPerInchSquaredPerSecondSquared, UnitType.Unit, UnitType.PoundInchSquared, UnitType.InchPerSecond,
                                               UnitType.InchPerSecondSquared, Nothing, UnitType.Second, UnitType.InchToTheFour,
                                               UnitType.InchSquared, UnitType.InverseDeltaFahrenheit, UnitType.PoundPerSecond,
                                               UnitType.InchSquaredPerSecondSquaredPerFahrenheit, UnitType.PoundInchPerSecondCubedPerFahrenheit, UnitType.PoundPerInchPerSecond, Nothing,
                                               Nothing, Nothing,
                                               Nothing,
                                               UnitType.PoundPerSecondCubedPerRankineToTheFour, UnitType.PoundPerSecondCubed, Nothing, Nothing,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                               UnitType.InverseSecond, UnitType.InchCubed, UnitType.Hertz,
                                               UnitType.InverseInch, UnitType.InverseRadian, Nothing, Nothing, Nothing, Nothing, UnitType.RadianPerSecondSquared,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.PoundPerInchSquared}


  ''' <summary>
  ''' Dimension exponents per QuantityType, eight integers per row, aligned with SIUnits. For
  ''' example, row 2 is (0,1,0,…) beside Kilogram and row 21 is (0,0,1,…) beside Second, so the
  ''' first three positions are length, mass and time. Row 20, the Multiple slot, uses the Boolean
  ''' constructor instead of exponents. QuantityIdString and CompareQuantityIdString read IdString
  ''' from these rows.
  ''' </summary>
  Private Shared ReadOnly Exponents() As QuantityExponents = {Nothing,
                                                              New QuantityExponents(1, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 1, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, -1, 0, 0, 1, 0, 0),
                                                              New QuantityExponents(0, 1, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(-1, 1, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(1, 1, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(-3, 1, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(3, 0, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 1, -3, 0, -1, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, 1, 0, 0, 0),
                                                              New QuantityExponents(-1, 1, -3, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, -3, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, 0, 1, 0, 0),
                                                              New QuantityExponents(-2, 1, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(1, 0, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(1, 0, -2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(True),
                                                              New QuantityExponents(0, 0, 1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(4, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, -1, 0, 0, 0),
                                                              New QuantityExponents(0, 1, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 0, -2, 0, -1, 0, 0, 0),
                                                              New QuantityExponents(1, 1, -3, 0, -1, 0, 0, 0),
                                                              New QuantityExponents(-1, 1, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, -3, -2, 0, 0, 0, 0),
                                                              New QuantityExponents(-3, -1, 3, 2, 0, 0, 0, 0),
                                                              New QuantityExponents(-3, -1, 4, 2, 0, 0, 0, 0),
                                                              New QuantityExponents(1, 1, -2, -2, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 1, -3, 0, -4, 0, 0, 0),
                                                              New QuantityExponents(0, 1, -3, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(-2, 0, 0, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, -3, -1, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 1, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 1, -2, -1, 0, 0, 0, 0),
                                                              New QuantityExponents(-1, 0, 0, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(1, 1, -3, -1, 0, 0, 0, 0),
                                                              New QuantityExponents(-2, 0, 1, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(3, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, -1, 0, 0, 0, 1, 0),
                                                              New QuantityExponents(-1, 0, 0, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, 0, -1, 0, 0),
                                                              New QuantityExponents(-2, -1, 3, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(1, -1, 2, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, 0, 0, 0, 0, 0, -1),
                                                              New QuantityExponents(-1, -1, 3, 1, 0, 0, 0, 0),
                                                              New QuantityExponents(0, 0, -2, 0, 0, 1, 0, 0),
                                                              New QuantityExponents(-2, 1, -1, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(2, 1, -2, 0, 0, -1, 0, 0),
                                                              New QuantityExponents(2, 0, 0, 0, 1, 0, 0, 0),
                                                              New QuantityExponents(3, 0, 0, 0, 1, 0, 0, 0),
                                                              New QuantityExponents(3, 1, -3, 0, 0, 0, 0, 0),
                                                              New QuantityExponents(-2, 1, 0, 0, 0, 0, 0, 0)}

  ''' <summary>
  ''' Starts with the SI unit of the quantity, so a value parsed without a unit is read as SI.
  ''' </summary>
  Public Sub New(quantityId As QuantityType)
    Me.QuantityId = quantityId
    _UnitId = SIUnits(quantityId)
  End Sub

  ''' <summary>
  ''' Finds the quantity whose exponent IdString equals the given text and starts it with its SI
  ''' unit; an unmatched string throws E193455.
  ''' </summary>
  Public Sub New(quantityString As String)
    Dim foundSomething = False
    ' The loop does not stop at a match, so if several quantities share an id string, the
    ' highest-numbered one is kept.
    For quantityId As QuantityType = QuantityType.First To QuantityType.Last
      If CompareQuantityIdString(quantityId, quantityString) Then
        Me.QuantityId = quantityId
        foundSomething = True
      End If
    Next

    If Not foundSomething Then Throw New Exception("E193455 """ & quantityString & """ is invalid.")
    ' Reads Me.QuantityId rather than the loop variable, which is out of scope here and was last
    ' set by the matching iteration.
    _UnitId = SIUnits(Me.QuantityId)
  End Sub

  ''' <summary>
  ''' Pairs the two ids without checking that the unit belongs to the quantity; callers in this
  ''' class pass matching pairs except through LoneUnit.Unit.
  ''' </summary>
  Private Sub New(quantityId As QuantityType, unitId As UnitType)
    Me.QuantityId = quantityId
    _UnitId = unitId
  End Sub

  ''' <summary>
  ''' The copy is a new instance, so changing its unit later does not affect this one.
  ''' </summary>
  Public Function DeepCopy() As UnitClass
    Return New UnitClass(QuantityId, _UnitId)
  End Function

  Public ReadOnly Property Quantity() As QuantityType
    Get
      Return QuantityId
    End Get
  End Property

  ''' <summary>
  ''' Gives a readable name for only the quantities listed; any other quantity throws E169875, so
  ''' callers must restrict themselves to these cases.
  ''' </summary>
  Public Shared Function QuantityDisplayName(quantityId As QuantityType) As String
    Select Case quantityId
      Case QuantityType.First
        Return "length"
      Case QuantityType.AngularVelocity
        Return "angular velocity"
      Case QuantityType.ForcePerUnitLength
        Return "force per length"
      Case QuantityType.Pressure
        Return "stress, pressure, energy density"
      ' Force and moment per length share dimensions, so the label names both.
      Case QuantityType.Force
        Return "force, moment per length"
      Case QuantityType.Moment
        Return "moment"
      Case QuantityType.Density
        Return "density"
      Case QuantityType.Temperature
        Return "temperature"
      Case QuantityType.PowerPerUnitVolume
        Return "internal heat generation rate"
      Case QuantityType.Angle
        Return "angle"
      Case QuantityType.ForcePerLengthCubed
        Return "pressure gradient"
      Case QuantityType.Dimensionless
        Return "dimensionless"
      Case QuantityType.Velocity
        Return "velocity"
      Case QuantityType.Acceleration
        Return "acceleration"
      Case QuantityType.Multiple
        Return "unknown"
      Case QuantityType.Time
        Return "time"
      Case QuantityType.LengthToTheFour
        Return "length to the fourth"
      Case QuantityType.Area
        Return "area"
      Case QuantityType.SpecificHeat
        Return "specific heat"
      Case QuantityType.PowerPerUnitArea
        Return "heat flux"
      Case QuantityType.Current
        Return "electric current"
      Case QuantityType.CurrentPerUnitArea
        Return "current density"
      Case QuantityType.Voltage
        Return "electric potential"
      Case QuantityType.ElectricField
        Return "electric field"
      Case QuantityType.ElectricFluxDensity
        Return "electric flux density"
      Case Else
        Throw New Exception("E169875")
    End Select
  End Function

  ''' <summary>
  ''' Id string from the quantity's exponent row; the string constructor matches the same value.
  ''' </summary>
  Public Shared Function QuantityIdString(quantityId As QuantityType) As String
    Return Exponents(quantityId).IdString
  End Function

  Public Shared Function CompareQuantityIdString(quantityId As QuantityType, idString As String) As String
    ' Trailing '+' and '0' characters are stripped from the argument before comparing, so "x00+"
    ' compares as "x". The stored IdString is not trimmed.
    Return Exponents(quantityId).IdString = idString.TrimEnd("+"c, "0"c)
  End Function

  ''' <summary>
  ''' Turns a value in the current unit into the SI value stored internally.
  ''' </summary>
  Public Function ConvertToNative(userValue As Double) As Double
    Select Case _UnitId
      ' 20 °C + 273.15 = 293.15 K.
      Case UnitType.DegreeCelsius
        Return userValue + CelsiusDelta
      ' 68 °F gives (68 + 459.67) × 5/9 = 293.15 K, the same as 20 °C.
      Case UnitType.DegreeFahrenheit
        Return (userValue + FahrenheitDelta) * FahrenheitRatio
      Case Else
        ' Plain scaling for every other unit, including Rankine: 2 in × 0.0254 = 0.0508 m.
        Return userValue * SIConversionFactors(_UnitId)
    End Select
  End Function

  Public Function ConvertToMillimeter(userValue As Double) As Double
    ' Use for checking line clipping distance in the UI code.  Does not affect actual geometry values.
    If Me.QuantityId <> QuantityType.First Then Throw New Exception("E897353")
    ' Converts to metres, then divides by the millimetre factor: 2 in gives 0.0508 / 0.001 = 50.8
    ' mm.
    Return ConvertToNative(userValue) / SIConversionFactors(UnitType.Millimeter)
  End Function

  ''' <summary>
  ''' Inverse of ConvertToNative, turning a stored SI value into the current unit.
  ''' </summary>
  Public Function ConvertToUser(nativeValue As Double) As Double
    Select Case _UnitId
      Case UnitType.DegreeCelsius
        Return nativeValue - CelsiusDelta
      Case UnitType.DegreeFahrenheit
        ' 293.15 K gives 293.15 / (5/9) − 459.67 = 527.67 − 459.67 = 68 °F.
        Return nativeValue / FahrenheitRatio - FahrenheitDelta
      Case Else
        Return nativeValue / SIConversionFactors(_UnitId)
    End Select
  End Function

  ''' <summary>
  ''' Converts a value in this unit into otherUnit by going through SI; it does not compare the two
  ''' quantities.
  ''' </summary>
  Public Function ConvertToOther(userValue As Double, otherUnit As UnitClass) As Double
    ' Same unit: the value is returned untouched, avoiding a round trip through the factors.
    If otherUnit._UnitId = _UnitId Then
      Return userValue
    Else
      ' 1 ft becomes 0.3048 m, then 0.3048 / 0.0254 = 12 in.
      Return otherUnit.ConvertToUser(ConvertToNative(userValue))
    End If
  End Function

  ''' <summary>
  ''' Copies only the unit id of the system's entry for this quantity, leaving this instance's
  ''' quantity as it is.
  ''' </summary>
  Public Sub ChangeUnit(newSystem As UnitSystem)
    _UnitId = newSystem(QuantityId)._UnitId
  End Sub

  ''' <summary>
  ''' Hands this instance to the system as the candidate unit for its quantity; the system decides
  ''' what to do with it.
  ''' </summary>
  Public Sub UpdateUnitSystem(system As UnitSystem)
    system.SuggestUnit(QuantityId, Me)
  End Sub

  ''' <summary>
  ''' Gives the quantity obtained when a value of the given quantity is multiplied by a volume; any
  ''' pair not listed returns Multiple.
  ''' </summary>
  Public Shared Function MultiplyByVolume(factor As QuantityType) As QuantityType
    Select Case factor
      Case QuantityType.First
        Return QuantityType.LengthToTheFour
      Case QuantityType.Pressure
        ' Pressure times volume has the dimensions of N·m, which the table files under Moment.
        Return QuantityType.Moment
      Case QuantityType.Density
        Return QuantityType.Mass
      Case QuantityType.PowerPerUnitVolume
        Return QuantityType.Power
      Case QuantityType.ForcePerLengthCubed
        Return QuantityType.Force
      Case QuantityType.Dimensionless
        Return QuantityType.Volume
      Case QuantityType.InverseTime
        Return QuantityType.FlowRate
      Case QuantityType.Temperature
        Return QuantityType.TemperatureVolume
      Case QuantityType.PowerPerUnitArea
        Return QuantityType.PowerLength
      Case Else
        Return QuantityType.Multiple
    End Select
  End Function

  ''' <summary>
  ''' Same idea as MultiplyByVolume for an area factor; unlisted quantities return Multiple.
  ''' </summary>
  Public Shared Function MultiplyByArea(factor As QuantityType) As QuantityType
    Select Case factor
      Case QuantityType.First
        Return QuantityType.Volume
      Case QuantityType.Mass
        Return QuantityType.RotationalInertia
      Case QuantityType.ForcePerUnitLength
        Return QuantityType.Moment
      Case QuantityType.Pressure
        Return QuantityType.Force
      Case QuantityType.ForcePerLengthCubed
        Return QuantityType.ForcePerUnitLength
      Case QuantityType.Dimensionless
        Return QuantityType.Area
      Case QuantityType.Velocity
        Return QuantityType.FlowRate
      Case QuantityType.Area
        Return QuantityType.LengthToTheFour
      Case QuantityType.PowerPerUnitArea
        Return QuantityType.Power
      Case QuantityType.CurrentPerUnitArea
        Return QuantityType.Current
      Case QuantityType.InverseLength
        ' Inverse length times area gives a length, represented by QuantityType.First.
        Return QuantityType.First
      Case QuantityType.SpecificAcousticImpedance
        Return QuantityType.ForcePerUnitVelocity
      Case QuantityType.Temperature
        Return QuantityType.TemperatureArea

      Case Else
        Return QuantityType.Multiple
    End Select
  End Function

  ''' <summary>
  ''' Builds a chooser listing every unit of this quantity in enum order, each as a new instance,
  ''' with the current unit preselected. For length, it lists m, mm, μm, nm, in and ft.
  ''' </summary>
  Public Function UIEditControl() As UnitChooserControl
    Dim chooser = New UnitChooserControl(QuantityId)
    For unitId = UnitType.First To UnitType.Last
      If QuantitiesOfUnits(unitId) = QuantityId Then
        Dim uclass = New UnitClass(QuantityId, unitId)
        chooser.Items.Add(uclass)
        ' The selected item is the new list entry with the same unit id, not this instance, so the
        ' chooser never holds a reference to the caller's object.
        If uclass._UnitId = _UnitId Then chooser.SelectedItem = uclass
      End If
    Next
    Return chooser
  End Function

  ''' <summary>
  ''' Takes the unit chosen in the control; a control with no selection leaves the current unit
  ''' unchanged.
  ''' </summary>
  Public Sub UpdateFromControl(editControl As UnitChooserControl)
    If editControl.SelectedItem Is Nothing Then
    Else
      ' The chosen unit id is copied first, then checked against this quantity; a unit of another
      ' quantity raises E987133.
      _UnitId = CType(editControl.SelectedItem, UnitClass)._UnitId
      If QuantitiesOfUnits(_UnitId) <> QuantityId Then Throw New Exception("E987133")
    End If
  End Sub

  ''' <summary>
  ''' Joins the formatted number and the symbol with one space: 2.5 in mm gives "2.5 mm". TrimEnd
  ''' drops the space when the symbol is blank, as for the Unit entry.
  ''' </summary>
  Public Function MakeString(userValue As Double, Optional format As String = "") As String
    ' Use blank string to print number as full precision --- e.g. for writing files.
    Return (userValue.ToString(format) & " " & ToString()).TrimEnd
  End Function


  ''' <summary>
  ''' Same layout as MakeString, with the number text produced by CommonUtilities.PrettyNumber to
  ''' the given digits.
  ''' </summary>
  Public Function PrettyString(userValue As Double, digits As Integer) As String
    Return (CommonUtilities.PrettyNumber(userValue, digits) & " " & ToString()).TrimEnd
  End Function


  ''' <summary>
  ''' File-reading wrapper around ParseString that reports problems through CommonCode.FileReadError
  ''' and still returns a number, so reading can continue.
  ''' </summary>
  Public Function ParseStringFromLimlFile(textValue As String) As Double
    ' always catches ArgumentExceptions.
    Try
      ' Only ArgumentException is caught; any other exception type passes to the caller. After a
      ' bad unit the caller gets the parsed number, and the object holds the SI unit.
      Return ParseString(textValue)
    Catch ex As ArgumentException
      ' Reports the message, which for a bad unit already says which SI unit the value will be
      ' read in.
      CommonCode.FileReadError(ex.Message)
      ' ParseString stores the parsed number in Data("value") when only the unit was wrong, so
      ' that number is kept. Other argument errors yield 0.0.
      If ex.Data.Contains("value") Then Return CDbl(ex.Data("value"))
      Return 0.0
    End Try
  End Function

  ''' <summary>
  ''' Reads "number unit" text, sets this instance's unit from the symbol and returns the number in
  ''' that unit, not in SI.
  ''' </summary>
  Public Function ParseString(textValue As String) As Double
    ' Always throws ArgumentException if there are any problems.
    Dim normalized = textValue.Trim()

    ' Only the first space separates number from symbol; everything after it, including any
    ' further spaces, is compared to the symbols verbatim.
    Dim unitStart = normalized.IndexOf(" ")
    If unitStart = -1 Then
      ' No unit.
      Dim val = CommonUtilities.ValDbl(normalized)
      ' Text without a unit resets the instance to the SI unit, so "12.5" for a length means 12.5
      ' m.
      _UnitId = SIUnits(QuantityId)
      Return val
    Else
      ' "12.5 mm" gives the number 12.5 and the symbol "mm".
      Dim val = CommonUtilities.ValDbl(normalized.Substring(0, unitStart))
      If Not SetFromString(normalized.Substring(unitStart + 1)) Then
        ' On a bad symbol, the instance is reset to SI before the message is built, so MakeString
        ' in the message shows the SI symbol the value will be read in.
        _UnitId = SIUnits(QuantityId)
        Dim unitError = New ArgumentException("Incorrect unit in """ & normalized & """. It will be treated as """ & MakeString(val, "") & """.")
        ' Carries the parsed number to ParseStringFromLimlFile, which returns it instead of 0.
        unitError.Data("value") = val
        Throw unitError
      End If
      Return val
    End If
  End Function

  ''' <summary>
  ''' Accepts only a symbol that matches exactly, with case, one of this quantity's units. The first
  ''' match in enum order wins.
  ''' </summary>
  Public Function SetFromString(symbol As String) As Boolean
    ' If string is valid, set object and return True, else return False without setting object.

    For unitId As UnitType = UnitType.First To UnitType.Last
      ' Filtering by quantity lets the same symbol stand for different units in different
      ' quantities, as with "1/K".
      If symbol = Symbols(CInt(unitId)) AndAlso QuantitiesOfUnits(unitId) = QuantityId Then
        _UnitId = unitId
        Return True
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Like SetFromString, but an unknown symbol is reported as a file error and the unit stays as it
  ''' was.
  ''' </summary>
  Public Sub SetFromFileString(symbol As String)
    If Not SetFromString(symbol) Then
      CommonCode.FileReadError("Error in unit """ & symbol & """")
    End If
  End Sub

  ''' <summary>
  ''' The symbol of the current unit, which MakeString and PrettyString append and the chooser shows
  ''' for its entries.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Symbols(_UnitId)
  End Function

  ''' <summary>
  ''' Instances are equivalent when they share both unit and quantity; a null argument is never
  ''' equivalent.
  ''' </summary>
  Public Function IsEquivalentTo(other As UnitClass) As Boolean
    If other Is Nothing Then
      Return False
    ElseIf other Is Me Then
      Return True
    Else
      ' The quantity is compared too, because LoneUnit can attach the same unit id to different
      ' quantities.
      Return other._UnitId = _UnitId AndAlso other.QuantityId = QuantityId
    End If
  End Function


  ''' <summary>
  ''' Builds a UnitSystem from one of the six tables, with one new UnitClass per covered quantity.
  ''' The _deg variants use the same table but degrees for angles, and absoluteTemperature chooses
  ''' between absolute and offset temperature scales.
  ''' </summary>
  Public Shared Function PredefinedSystem(systemId As PredefinedSystemType, Optional absoluteTemperature As Boolean = True) As UnitSystem
    Dim unitIds() As UnitType
    Select Case systemId
      ' Each plain system and its _deg variant share a table; they differ only in the angle unit
      ' set below.
      Case PredefinedSystemType.SI, PredefinedSystemType.SI_deg
        unitIds = SIUnits
      Case PredefinedSystemType.MmNs, PredefinedSystemType.MmNs_deg
        unitIds = MmNsUnits
      Case PredefinedSystemType.Mmgs, PredefinedSystemType.Mmgs_deg
        unitIds = MmgsUnits
      Case PredefinedSystemType.Ips, PredefinedSystemType.Ips_deg
        unitIds = IpsUnits
      Case PredefinedSystemType.IpsMass, PredefinedSystemType.IpsMass_deg
        unitIds = IPSmassUnits
      Case PredefinedSystemType.Fps, PredefinedSystemType.Fps_deg
        unitIds = FpsUnits
    End Select

    Dim sys = New UnitSystem
    For quantityId As QuantityType = QuantityType.First To QuantityType.Last
      ' Zero slots mark quantities this system does not cover, and the system gets no entry for
      ' them.
      If unitIds(quantityId) <> 0 Then
        Dim unitId As UnitType
        ' The _deg variants replace the table's angle unit with Degree; And and Or here evaluate
        ' every operand.
        If quantityId = QuantityType.Angle And (systemId = PredefinedSystemType.SI_deg Or systemId = PredefinedSystemType.MmNs_deg Or systemId = PredefinedSystemType.Mmgs_deg Or systemId = PredefinedSystemType.Ips_deg Or systemId = PredefinedSystemType.IpsMass_deg Or systemId = PredefinedSystemType.Fps_deg) Then
          unitId = UnitType.Degree
        Else
          unitId = unitIds(quantityId)
        End If
        sys(quantityId) = New UnitClass(quantityId, unitId)
      End If
    Next

    ' Temperature is set last, overriding the table's entry.
    Dim unitId2 As UnitType
    Select Case unitIds(QuantityType.Temperature)
      Case UnitType.Kelvin, UnitType.DegreeCelsius
        ' Metric tables give Kelvin or Celsius. For example, absoluteTemperature False with MmNs
        ' gives °C, and with Ips (Rankine family) gives °F.
        If absoluteTemperature Then unitId2 = UnitType.Kelvin Else unitId2 = UnitType.DegreeCelsius
      Case UnitType.DegreeRankine, UnitType.DegreeFahrenheit
        If absoluteTemperature Then unitId2 = UnitType.DegreeRankine Else unitId2 = UnitType.DegreeFahrenheit
      Case Else
        unitId2 = UnitType.Kelvin
    End Select
    ' Overwrites the temperature entry created in the loop, so the chosen scale is the one the
    ' system keeps.
    sys(QuantityType.Temperature) = New UnitClass(QuantityType.Temperature, unitId2)

    Return sys
  End Function

  ''' <summary>
  ''' Returns one quantity's default unit in a predefined system, or Nothing when the system has no
  ''' unit for it. For example, MmNs has none for electric resistance.
  ''' </summary>
  Public Shared Function UnitOfPrefinedSystem(systemId As PredefinedSystemType, quantityId As QuantityType) As UnitClass
    Dim unitId As UnitType = 0

    Select Case systemId
      Case PredefinedSystemType.SI, PredefinedSystemType.SI_deg
        unitId = SIUnits(quantityId)
      Case PredefinedSystemType.MmNs, PredefinedSystemType.MmNs_deg
        unitId = MmNsUnits(quantityId)
      Case PredefinedSystemType.Mmgs, PredefinedSystemType.Mmgs_deg
        unitId = MmgsUnits(quantityId)
      Case PredefinedSystemType.Ips, PredefinedSystemType.Ips_deg
        unitId = IpsUnits(quantityId)
      Case PredefinedSystemType.IpsMass, PredefinedSystemType.IpsMass_deg
        unitId = IPSmassUnits(quantityId)
      Case PredefinedSystemType.Fps, PredefinedSystemType.Fps_deg
        unitId = FpsUnits(quantityId)
    End Select

    ' Degrees replace radians for angles in the _deg variants, as in PredefinedSystem. Unlike
    ' there, temperature is not switched here, so the table's Kelvin or Rankine is returned.
    If quantityId = QuantityType.Angle And (systemId = PredefinedSystemType.SI_deg Or systemId = PredefinedSystemType.MmNs_deg Or systemId = PredefinedSystemType.Mmgs_deg Or systemId = PredefinedSystemType.Ips_deg Or systemId = PredefinedSystemType.IpsMass_deg Or systemId = PredefinedSystemType.Fps_deg) Then unitId = UnitType.Degree

    ' A zero id is either an empty table slot or a systemId matched by no Case.
    If unitId = 0 Then
      Return Nothing
    Else
      Return New UnitClass(quantityId, unitId)
    End If
  End Function

  ''' <summary>
  ''' Maps a quantity to the quantity of its reciprocal for the few pairs listed. Temperature maps
  ''' to the absolute inverse, not the per-degree-change quantity, and all others return Multiple.
  ''' </summary>
  Public Shared Function InverseQuantity(quantity As QuantityType) As QuantityType
    Select Case quantity
      Case QuantityType.First
        Return QuantityType.InverseLength
      Case QuantityType.Angle
        Return QuantityType.InverseAngle
      Case QuantityType.Pressure
        Return QuantityType.AreaPerUnitForce
      Case QuantityType.Voltage
        Return QuantityType.InverseVoltage
      Case QuantityType.Temperature
        Return QuantityType.InverseAbsoluteTemperature
      Case Else
        Return QuantityType.Multiple
    End Select
  End Function

  ''' <summary>
  ''' Display names of the predefined systems; the ° suffix marks the degree-angle variants. Any
  ''' other id throws E138734.
  ''' </summary>
  Public Shared Function PredefinedSystemName(systemId As PredefinedSystemType) As String
    Select Case systemId
      Case PredefinedSystemType.SI
        Return "m kg s"
      Case PredefinedSystemType.MmNs
        Return "mm N s"
      Case PredefinedSystemType.Mmgs
        Return "mm g s"
      Case PredefinedSystemType.Ips
        Return "in lbf s"
      Case PredefinedSystemType.IpsMass
        Return "in lb(mass) s"
      Case PredefinedSystemType.Fps
        Return "ft lbf s"
      Case PredefinedSystemType.SI_deg
        Return "m kg s °"
      Case PredefinedSystemType.MmNs_deg
        Return "mm N s °"
      Case PredefinedSystemType.Mmgs_deg
        Return "mm g s °"
      Case PredefinedSystemType.Ips_deg
        Return "in lbf s °"
      Case PredefinedSystemType.IpsMass_deg
        Return "in lb(mass) s °"
      Case PredefinedSystemType.Fps_deg
        Return "ft lbf s °"
      Case Else
        Throw New Exception("E138734")
    End Select
  End Function


  ''' <summary>
  ''' Holds a bare unit id without a quantity, so it can be reattached to a quantity later.
  ''' </summary>
  Public Structure LoneUnit
    ''' <summary>
    ''' Only the unit id is copied from the source instance; its quantity is dropped.
    ''' </summary>
    Private UnitId As UnitType

    Public Sub New(from As UnitClass)
      UnitId = from._UnitId
    End Sub

    ''' <summary>
    ''' Rebuilds a UnitClass for any quantity without checking that the stored unit belongs to it.
    ''' </summary>
    Public Function Unit(quantityId As QuantityType) As UnitClass
      Return New UnitClass(quantityId, UnitId)
    End Function
  End Structure

End Class
