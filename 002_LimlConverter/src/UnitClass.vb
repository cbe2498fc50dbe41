''' <summary>
''' Holds a physical quantity and the unit its values are expressed in, and converts values between
''' that unit and SI. Conversions go through SI: ConvertToNative scales a user value into SI (with
''' an offset for Celsius and Fahrenheit), ConvertToUser reverses it, and ConvertToOther chains the
''' two. The unit is set from file text by ParseStringFromLimlFile, copied from a UnitSystem, or
''' taken from the preset tables by the shared factories. Everything is table-driven: UnitType
''' values index the quantity, factor and symbol arrays position by position, while quantity ids
''' index the per-system preset arrays, where a zero entry means the SI unit applies.
''' </summary>
Friend Class UnitClass
#Region "Variables"
   ''' <summary>
   ''' Metres in one inch, used as the inch entry of the SI factor table, so 2 in converts to 2 ×
   ''' 0.0254 = 0.0508 m.
   ''' </summary>
   Private Const Inch As Double = 0.0254
   ''' <summary>
   ''' Metres in one foot, used as the foot entry of the SI factor table, so 10 ft converts to 3.048
   ''' m.
   ''' </summary>
   Private Const Foot As Double = 0.30479999999999996
   Private Const StandardGravity As Double = 9.80665
   ''' <summary>
   ''' Kilograms in one pound; it is the pound-mass factor and also the factor of other pound-based
   ''' units whose ratio to SI reduces to the same number, such as lb/s² and lb/s.
   ''' </summary>
   Private Const PoundMass As Double = 0.45359237
   ''' <summary>
   ''' Kelvin per degree Rankine (5/9); it is the Rankine factor and also the scale applied after a
   ''' Fahrenheit value has been shifted onto the Rankine scale.
   ''' </summary>
   Private Const FahrenheitRatio As Double = 5 / 9
   ''' <summary>
   ''' Offset between the Celsius and kelvin scales; Celsius is converted by adding or subtracting
   ''' it rather than by a factor, because zero on the two scales does not coincide.
   ''' </summary>
   Private Const CelsiusDelta As Double = 273.15
   ''' <summary>
   ''' Offset between the Fahrenheit and Rankine scales; a Fahrenheit value is first shifted by this
   ''' amount and only then scaled by FahrenheitRatio.
   ''' </summary>
   Private Const FahrenheitDelta As Double = 459.66999999999996
   Private Const Btu As Double = 1055.05585262
   ''' <summary>
   ''' Seconds per minute, used as the factor of the minute unit, so 2 min converts to 120 s.
   ''' </summary>
   Private Const Minute As Double = 60
   Private Const Hour As Double = 3600
   ''' <summary>
   ''' Quantity this instance measures; it is fixed at construction and selects the entry taken from
   ''' a UnitSystem, from the preset tables and from the SI table.
   ''' </summary>
   Private ReadOnly QuantityId As QuantityType
   ''' <summary>
   ''' Current unit, as an index into the UnitType-indexed tables; parsing, ChangeUnit, DeepCopy and
   ''' the shared factories write it directly rather than through a property.
   ''' </summary>
   Private _UnitId As UnitType
#End Region


   ' The class constructor
   Public Sub New(ByVal quantityId As QuantityType)
      Me.QuantityId = quantityId
      ' Each new instance starts in the SI unit of its quantity; DeepCopy and the shared factories
      ' overwrite _UnitId right after construction to pick another unit.
      _UnitId = SIUnits(quantityId)
   End Sub

   ''' <summary>
   ''' Returns an independent instance with the same quantity and unit. The read-only quantity can
   ''' only be supplied through the constructor, and the unit has to be copied afterwards because
   ''' the constructor always sets the SI unit.
   ''' </summary>
   Public Function DeepCopy() As UnitClass
      Dim copy As UnitClass = New UnitClass(QuantityId)
      copy._UnitId = Me._UnitId
      Return copy
   End Function

   ''' <summary>
   ''' Converts a value in the current unit to SI by multiplying by the unit's factor, e.g. 25 mm ×
   ''' 0.001 = 0.025 m. The offset scales cannot use a factor: 20 °C becomes 293.15 K, and 32 °F
   ''' becomes (32 + 459.67) × 5/9 = 273.15 K.
   ''' </summary>
   Public Function ConvertToNative(ByVal userValue As Double) As Double
      Select Case _UnitId
         Case UnitType.DegreeCelsius : Return userValue + CelsiusDelta
         Case UnitType.DegreeFahrenheit : Return (userValue + FahrenheitDelta) * FahrenheitRatio
         Case Else : Return userValue * SIConversionFactors(_UnitId)
      End Select
   End Function

   ''' <summary>
   ''' Inverse of ConvertToNative: divides by the factor, or for temperatures undoes the scaling
   ''' before the offset, e.g. 273.15 K gives 273.15 × 9/5 − 459.67 = 32 °F, and 293.15 K gives 20
   ''' °C.
   ''' </summary>
   Public Function ConvertToUser(ByVal nativeValue As Double) As Double
      Select Case _UnitId
         Case UnitType.DegreeCelsius : Return nativeValue - CelsiusDelta
         Case UnitType.DegreeFahrenheit : Return nativeValue / FahrenheitRatio - FahrenheitDelta
         Case Else : Return nativeValue / SIConversionFactors(_UnitId)
      End Select
   End Function

   ''' <summary>
   ''' Converts a value from this unit into otherUnit's unit through SI, e.g. 2 in gives 0.0508 m
   ''' and then 0.0508 / 0.001 = 50.8 mm. Equal unit ids return the value untouched, skipping the
   ''' round trip and its rounding. Both instances are expected to measure the same quantity; only
   ''' the unit ids are compared here.
   ''' </summary>
   Public Function ConvertToOther(ByVal userValue As Double, ByVal otherUnit As UnitClass) As Double
      ' Convert this unit to another unitvv.
      If otherUnit._UnitId = Me._UnitId Then Return userValue
      Return otherUnit.ConvertToUser(Me.ConvertToNative(userValue))
   End Function

   ''' <summary>
   ''' Adopts the unit that newSystem holds for this quantity; only the unit id is copied, so later
   ''' changes to the system's entry do not reach this instance.
   ''' </summary>
   Public Sub ChangeUnit(ByVal newSystem As UnitSystem)
      _UnitId = newSystem(Me.QuantityId)._UnitId
   End Sub

   ''' <summary>
   ''' Passes this instance to the system as a suggestion for its quantity; what is kept is decided
   ''' entirely by UnitSystem.SuggestUnit.
   ''' </summary>
   Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
      system.SuggestUnit(QuantityId, Me)
   End Sub

   ''' <summary>
   ''' Formats the value, a space and the unit symbol, e.g. 3.5 with format "0.00" in millimetres
   ''' gives "3.50 mm". TrimEnd removes the trailing space when the symbol is empty, as for the
   ''' dimensionless unit. The number follows the current culture's formatting, since
   ''' Double.ToString is called without a provider.
   ''' </summary>
   Public Function MakeString(ByVal userValue As Double, Optional ByVal format As String = "") As String
      Return (userValue.ToString(format) & " " & Me.ToString).TrimEnd
   End Function

   ''' <summary>
   ''' Reads text of the form "number symbol", sets this instance's unit from the symbol and returns
   ''' the number unscaled, i.e. still in that unit; a caller needing SI passes the result through
   ''' ConvertToNative afterwards. The current unit is replaced on every path, so the returned
   ''' number only has meaning together with the unit left behind.
   ''' </summary>
   Public Function ParseStringFromLimlFile(ByVal textValue As String, Optional ByVal defaultToMillimeterOrDegrees As Boolean = False) As Double
      ' This function reads the last part of the string, which represents the unit,
      ' and adjust this quantity unit with it.
      Dim sValue As String = textValue.Trim
      ' Find units in the strings
      Dim spacePosition As Integer = sValue.IndexOf(" ")
      ' After trimming, a bare number such as "25" has no space, so the unit is chosen by rule
      ' rather than read from the text.
      If spacePosition = -1 Then
         ' If no unit is present take the default unit
         ParseStringFromLimlFile = CommonUtilities.ValDbl(sValue)
         ' With the flag set, a bare length is taken as millimetres and a bare angle as degrees,
         ' so "25" read for a length means 25 mm; any other quantity with the flag set raises an
         ' exception.
         If defaultToMillimeterOrDegrees Then
            If QuantityId = QuantityType.First Then Me._UnitId = UnitType.Millimeter
            If QuantityId = QuantityType.Angle Then Me._UnitId = UnitType.Degree
            If (QuantityId <> QuantityType.First) And (QuantityId <> QuantityType.Angle) Then Throw New Exception("E222342")
         Else
            ' Without the flag a bare number is taken in the SI unit, so "25" read for a length
            ' means 25 m.
            Me._UnitId = SIUnits(QuantityId)
         End If
         ' Exit Function returns the value already assigned to the function name above.
         Exit Function
      End If
      ' The number is the text before the first space; converting it to Double is left to
      ' CommonUtilities.ValDbl.
      ParseStringFromLimlFile = CommonUtilities.ValDbl(sValue.Substring(0, spacePosition))

      ' The symbol is everything after the first space, taken verbatim, so "25  mm" with two
      ' spaces yields " mm" with a leading blank, which matches no symbol and takes the fallback
      ' below.
      Dim symbol As String = sValue.Substring(spacePosition + 1)
      ' If units are present, check if it is the correct one, 
      ' in the opposite case take the unit in SI 
      Dim found As Boolean = False
      ' Linear search over every unit in enum order, comparing symbols exactly and
      ' case-sensitively. The first unit whose symbol matches and whose quantity equals this
      ' instance's quantity wins, so a valid symbol that belongs to a different quantity is
      ' rejected rather than adopted.
      For unit As UnitType = UnitType.First To UnitType.Last
         If symbol = Symbols(unit) Then
            If QuantitiesOfUnits(unit) = QuantityId Then
               Me._UnitId = unit
               found = True
               Exit For
            End If
         End If
      Next
      ' An unknown or mismatched symbol falls back to SI without rescaling the number: "3 kg" read
      ' for a length returns 3 and is reported as "3 m". The unit is reset before the message is
      ' built so that MakeString shows the SI symbol.
      If Not found Then
         Me._UnitId = SIUnits(QuantityId)
         CommonCode.FileReadError("Incorrect unit in """ & sValue & """. It will be treated as """ & MakeString(ParseStringFromLimlFile, "") & """.")
      End If
   End Function

   ''' <summary>
   ''' Returns the symbol of the current unit; MakeString appends it, and ParseStringFromLimlFile
   ''' compares file text against the same table, so formatted output can be read back.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return Symbols(_UnitId)
   End Function
   
   ''' <summary>
   ''' True only when other has both the same quantity and the same unit; Nothing gives False and
   ''' the same instance short-circuits to True. No values are compared, only the unit choice.
   ''' </summary>
   Public Function IsEquivalentTo(ByVal other As UnitClass) As Boolean
      If other Is Nothing Then Return False
      If other Is Me Then Return True
      If other._UnitId <> Me._UnitId OrElse other.QuantityId <> Me.QuantityId Then
         Return False
      End If
      Return True
   End Function
#Region "Shared Properties"
   ''' <summary>
   ''' Builds a UnitSystem from one preset table. Each _deg id shares the table of its base system
   ''' but puts angles in degrees, and the temperature entry is rebuilt at the end to honour
   ''' absoluteTemperature. systemId must be one of the ids listed below, as unitPresets is assigned
   ''' only in those cases.
   ''' </summary>
   Public Shared Function PredefinedSystem(ByVal systemId As PredefinedSystemType, Optional ByVal absoluteTemperature As Boolean = True) As UnitSystem
      ' Read the presets of the unit system to use
      ' Handle the degrees options
      Dim unitPresets As UnitType()
      Select Case systemId
         Case PredefinedSystemType.SI, PredefinedSystemType.SI_deg : unitPresets = SIUnits
         Case PredefinedSystemType.MmNs, PredefinedSystemType.MmNs_deg : unitPresets = MmNsUnits
         Case PredefinedSystemType.Mmgs, PredefinedSystemType.Mmgs_deg : unitPresets = MmgsUnits
         Case PredefinedSystemType.Ips, PredefinedSystemType.Ips_deg : unitPresets = IpsUnits
         Case PredefinedSystemType.IpsMass, PredefinedSystemType.IpsMass_deg : unitPresets = IPSmassUnits
         Case PredefinedSystemType.Fps, PredefinedSystemType.Fps_deg : unitPresets = FpsUnits
      End Select

      ' The system is filled entry by entry; quantities skipped in the loop keep whatever the new
      ' UnitSystem holds for them.
      Dim result As New UnitSystem
      Dim unit As UnitClass

      For Quantity As QuantityType = QuantityType.First To QuantityType.Last
         ' If the unit associated to the quantity is 0, I will use the SI unit system.
         If unitPresets(Quantity) = 0 Then Continue For
         ' A fresh instance is created for each quantity, so systems returned by separate calls do
         ' not share UnitClass objects.
         unit = New UnitClass(Quantity)
         ' For the _deg variants the preset angle unit is replaced by degrees; every other
         ' quantity, and the angle in the base variants, takes its preset unit unchanged.
         If Quantity = QuantityType.Angle And (systemId = PredefinedSystemType.SI_deg Or _
                                               systemId = PredefinedSystemType.MmNs_deg Or _
                                               systemId = PredefinedSystemType.Mmgs_deg Or _
                                               systemId = PredefinedSystemType.Ips_deg Or _
                                               systemId = PredefinedSystemType.IpsMass_deg Or _
                                               systemId = PredefinedSystemType.Fps_deg) Then
            unit._UnitId = UnitType.Degree
         Else
            unit._UnitId = unitPresets(Quantity)
         End If
         result(Quantity) = unit
      Next

      ' Handle the temperature separately
      unit = New UnitClass(QuantityType.Temperature)
      ' Index 11 is the slot holding Kelvin or DegreeRankine in each preset table. Only the scale
      ' family is taken from it; absoluteTemperature then picks between the absolute and the
      ' offset scale, e.g. Ips with absoluteTemperature False yields °F and SI yields °C.
      Select Case unitPresets(11)
         Case UnitType.Kelvin, UnitType.DegreeCelsius
            If absoluteTemperature Then unit._UnitId = UnitType.Kelvin Else unit._UnitId = UnitType.DegreeCelsius
         Case UnitType.DegreeRankine, UnitType.DegreeFahrenheit
            If absoluteTemperature Then unit._UnitId = UnitType.DegreeRankine Else unit._UnitId = UnitType.DegreeFahrenheit
      End Select
      ' This replaces whatever temperature entry the loop stored above, so the absoluteTemperature
      ' choice always wins.
      result(QuantityType.Temperature) = unit
      Return result
   End Function

   ''' <summary>
   ''' Returns the unit one preset system uses for a single quantity, with the same degree rule for
   ''' angles as PredefinedSystem. Temperature keeps the table's absolute unit, Kelvin or
   ''' DegreeRankine, since there is no absoluteTemperature option here. An unlisted systemId leaves
   ''' the SI unit set by the constructor.
   ''' </summary>
   Public Shared Function UnitOfPrefinedSystem(ByVal systemId As PredefinedSystemType, ByVal quantityId As QuantityType) As UnitClass
      Dim uc As New UnitClass(quantityId)
      Select Case systemId
         Case PredefinedSystemType.SI, PredefinedSystemType.SI_deg : uc._UnitId = SIUnits(quantityId)
         Case PredefinedSystemType.MmNs, PredefinedSystemType.MmNs_deg : uc._UnitId = MmNsUnits(quantityId)
         Case PredefinedSystemType.Mmgs, PredefinedSystemType.Mmgs_deg : uc._UnitId = MmgsUnits(quantityId)
         Case PredefinedSystemType.Ips, PredefinedSystemType.Ips_deg : uc._UnitId = IpsUnits(quantityId)
         Case PredefinedSystemType.IpsMass, PredefinedSystemType.IpsMass_deg : uc._UnitId = IPSmassUnits(quantityId)
         Case PredefinedSystemType.Fps, PredefinedSystemType.Fps_deg : uc._UnitId = FpsUnits(quantityId)
      End Select
      ' Applied after the table lookup so that, for the _deg variants, degrees override the
      ' table's angle unit.
      If quantityId = QuantityType.Angle And (systemId = PredefinedSystemType.SI_deg Or _
                                               systemId = PredefinedSystemType.MmNs_deg Or _
                                               systemId = PredefinedSystemType.Mmgs_deg Or _
                                               systemId = PredefinedSystemType.Ips_deg Or _
                                               systemId = PredefinedSystemType.IpsMass_deg Or _
                                               systemId = PredefinedSystemType.Fps_deg) Then
         uc._UnitId = UnitType.Degree
      End If
      ' A zero entry means the system defines no unit for this quantity, e.g. the MmNs slots where
      ' SIUnits holds Ohm or Amp, so the SI unit is used instead.
      If uc._UnitId = 0 Then uc._UnitId = SIUnits(quantityId)
      Return uc
   End Function
#End Region
#Region "Nested types"
   ''' <summary>
   ''' Powers of length, mass, time, current and temperature that make up a quantity's SI unit;
   ''' ToString renders them as a symbol string such as kg/m/s².
   ''' </summary>
   Private Structure DimensionalExponents
      Public Length As Integer
      Public Mass As Integer
      Public Time As Integer
      Public Current As Integer
      Public Temperature As Integer
      Public Sub New(ByVal lengthExponent As Integer, ByVal massExponent As Integer, ByVal timeExponent As Integer, ByVal currentExponent As Integer, ByVal temperatureExponent As Integer)
         Length = lengthExponent
         Mass = massExponent
         Time = timeExponent
         Current = currentExponent
         Temperature = temperatureExponent
      End Sub
      ''' <summary>
      ''' Maps a quantity id to one of the five fields; any other quantity falls out of the Select
      ''' and returns the Integer default, 0.
      ''' </summary>
      Private Function ExponentOf(ByVal quantityID As QuantityType) As Integer
         Select Case quantityID
            Case QuantityType.First : Return Length
            Case QuantityType.Mass : Return Mass
            Case QuantityType.Time : Return Time
            Case QuantityType.Current : Return Current
            Case QuantityType.Temperature : Return Temperature
         End Select
      End Function
      ''' <summary>
      ''' Appends mass, length, time, current and temperature in that order, positive powers after
      ''' "." and negative after "/"; the leading "." is then dropped and a leading "/" gets a "1".
      ''' Example: (-1, 1, -2, 0, 0) gives ".kg/m/s²" and then "kg/m/s²"; (0, 0, -1, 0, 0) gives
      ''' "/s" and then "1/s"; all zeros give an empty string.
      ''' </summary>
      Public Overrides Function ToString() As String
         Dim m As String
         m &= ExponentToString(QuantityType.Mass, "kg")
         m &= ExponentToString(QuantityType.First, "m")
         m &= ExponentToString(QuantityType.Time, "s")
         m &= ExponentToString(QuantityType.Current, "A")
         m &= ExponentToString(QuantityType.Temperature, "K")
         If m.StartsWith(".") Then m = m.Substring(1)
         If m.StartsWith("/") Then m = "1" & m
         Return m
      End Function
      ''' <summary>
      ''' Renders one dimension with superscript digits for powers 2 to 4; powers from −4 to 4 are
      ''' supported, while zero and any value outside that range add nothing.
      ''' </summary>
      Private Function ExponentToString(ByVal quantityId As QuantityType, ByVal unitSymbol As String) As String
         Select Case ExponentOf(quantityId)
            Case -4 : Return "/" & unitSymbol & "⁴"
            Case -3 : Return "/" & unitSymbol & "³"
            Case -2 : Return "/" & unitSymbol & "²"
            Case -1 : Return "/" & unitSymbol
            Case 0 : Return ""
            Case 1 : Return "." & unitSymbol
            Case 2 : Return "." & unitSymbol & "²"
            Case 3 : Return "." & unitSymbol & "³"
            Case 4 : Return "." & unitSymbol & "⁴"
            Case Else : Return ""
         End Select
      End Function
   End Structure

   Private Structure CompoundUnitComponent
      Public Quantity As QuantityType
      Public Exponent As Integer
   End Structure
#End Region
#Region "Enumerations"
   ''' <summary>
   ''' Every unit the class knows. Values start at 1 so that 0 (Nothing) can mean "no unit" in the
   ''' preset tables, and First and Last bound the symbol search. QuantitiesOfUnits,
   ''' SIConversionFactors and Symbols are indexed by these values, so a unit added here needs an
   ''' entry at the same position in all three arrays.
   ''' </summary>
   Private Enum UnitType
      First = 1
      ''' <summary>
      ''' Meter aliases First, so First is both the start of the symbol search and the metre.
      ''' </summary>
      Meter = First
      Millimeter
      Micron
      Nanometer
      Inch
      Foot
      Newton
      MicroNewton
      PoundForce
      PoundInchPerSecondSquared
      Kilogram
      Tonne
      Gram
      PoundMass
      PoundForceSecondSquaredPerInch
      PoundForceSecondSquaredPerFoot
      Second
      Minute
      MeterSquared
      MillimeterSquared
      InchSquared
      FootSquared
      MeterCubed
      MillimeterCubed
      InchCubed
      FootCubed
      MeterToTheFour
      MillimeterToTheFour
      InchToTheFour
      FootToTheFour
      KilogramPerMeterCubed
      TonnePerMillimeterCubed
      GramPerMillimeterCubed
      PoundForceSecondSquaredPerInchToTheFour
      PoundForceSecondSquaredPerFootToTheFour
      PoundPerInchCubed
      KilogramMeterSquared
      GramMeterSquared
      GramMillimeterSquared
      PoundForceInchSecondSquared
      PoundForceFootSecondSquared
      PoundInchSquared
      NewtonPerMeter
      NewtonPerMillimeter
      MicroNewtonPerMillimeter
      PoundForcePerInch
      PoundForcePerFoot
      PoundPerSecondSquared
      Pascal
      MegaPascal
      PoundForcePerInchSquared
      PoundForcePerFootSquared
      PoundPerInchPerSecondSquared
      PascalPerMeter
      GigaPascalPerMeter
      PascalPerMillimeter
      PoundForcePerInchCubed
      PoundForcePerFootCubed
      PoundPerInchSquaredPerSecondSquared
      NewtonSecondPerMeter
      NewtonSecondPerMillimeter
      MicroNewtonSecondPerMillimeter
      PoundForceSecondPerInch
      PoundForceSecondPerFoot
      PoundPerSecond
      NewtonMeter
      NewtonMillimeter
      MicroNewtonMillimeter
      PoundForceInch
      PoundForceFoot
      PoundInchSquaredPerSecondSquared
      Watt
      MilliWatt
      NanoWatt
      PoundForceInchPerSecond
      PoundForceFootPerSecond
      PoundInchSquaredPerSecondCubed
      BtuPerHour
      WattPerMeterSquared
      KiloWattPerMeterSquared
      NanoWattPerMillimeterSquared
      PoundForcePerSecondPerInch
      PoundForcePerSecondPerFoot
      PoundPerSecondCubed
      BtuPerHourPerFootSquared
      WattPerMeterCubed
      MegaWattPerMeterCubed
      PoundForcePerInchSquaredPerSecond
      PoundForcePerFootSquaredPerSecond
      PoundPerInchPerSecondCubed
      PascalSecond
      MegaPascalSecond
      PoundForceSecondPerInchSquared
      PoundForceSecondPerFootSquared
      PoundPerInchPerSecond
      PascalSecondToTheN
      MegaPascalSecondToTheN
      PoundForceSecondToTheNPerInchSquared
      PoundForceSecondToTheNPerFootSquared
      PoundSecondToTheNMinusTwoPerInch
      MeterPerSecond
      MillimeterPerSecond
      InchPerSecond
      FootPerSecond
      RadianPerSecond
      Rpm
      Hertz
      InverseSecond
      MeterPerSecondSquared
      MillimeterPerSecondSquared
      InchPerSecondSquared
      FootPerSecondSquared
      MeterSquaredPerSecond
      MillimeterSquaredPerSecond
      InchSquaredPerSecond
      FootSquaredPerSecond
      MeterCubedPerSecond
      MillimeterCubedPerSecond
      InchCubedPerSecond
      FootCubedPerSecond
      WattPerMeterSquaredPerKelvin
      KiloWattPerMeterSquaredPerKelvin
      NanoWattPerMillimeterSquaredPerKelvin
      PoundForcePerInchPerSecondPerFahrenheit
      PoundForcePerFootPerSecondPerFahrenheit
      PoundPerSecondCubedPerFahrenheit
      BtuPerHourPerFootSquaredPerFahrenheit
      JoulePerKilogramPerKelvin
      NanoJoulePerGramPerKelvin
      InchSquaredPerSecondSquaredPerFahrenheit
      FootSquaredPerSecondSquaredPerFahrenheit
      BtuPerPoundPerFahrenheit
      WattPerMeterSquaredPerKelvinToTheFour
      KiloWattPerMeterSquaredPerKelvinToTheFour
      NanoWattPerMillimeterSquaredPerKelvinToTheFour
      PoundForcePerSecondPerInchPerRankineToTheFour
      PoundForcePerSecondPerFootPerRankineToTheFour
      PoundPerSecondCubedPerRankineToTheFour
      BtuPerHourPerFootSquaredPerRankineToTheFour
      InverseKelvin
      InverseFahrenheit
      Kelvin
      DegreeRankine
      DegreeCelsius
      DegreeFahrenheit
      WattPerMeterPerKelvin
      NanoWattPerMillimeterPerKelvin
      PoundForcePerSecondPerFahrenheit
      PoundInchPerSecondCubedPerFahrenheit
      BtuPerHourPerFootPerFahrenheit
      Amp
      AmpPerMeterSquared
      AmpPerMillimeterSquared
      Volt
      NanoVolt
      Coulomb
      VoltPerMeter
      NanoVoltPerMillimeter
      CoulombPerMeterSquared
      CoulombPerMillimeterSquared
      Ohm
      NanoOhm
      SiemenPerMeter
      GigaSiemenPerMillimeter
      FaradPerMeter
      GigaFaradPerMillimeter
      HenryPerMeter
      NanoHenryPerMillimeter
      WeberPerMeter
      NanoVoltSecondPerMillimeter
      Tesla
      MilliTesla
      AmpPerMeter
      AmpPerMillimeter
      ''' <summary>
      ''' Unit has an empty symbol and a factor of 1 and belongs to the dimensionless quantity;
      ''' MakeString then prints just the number.
      ''' </summary>
      Unit
      Radian
      Degree
      ''' <summary>
      ''' SI is the final member and, through Last, the end of the symbol search; its symbol is
      ''' "SIunits" and its quantity is Multiple.
      ''' </summary>
      SI
      Last = SI
   End Enum
#End Region
#Region "Arrays"
   ''' <summary>
   ''' Quantity of each unit, indexed by UnitType with a placeholder at 0; ParseStringFromLimlFile
   ''' uses it to reject a symbol that belongs to a different quantity.
   ''' </summary>
   Private Shared QuantitiesOfUnits As QuantityType() = _
   {Nothing, _
      QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, QuantityType.First, _
      QuantityType.Force, QuantityType.Force, QuantityType.Force, QuantityType.Force, _
      QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, QuantityType.Mass, _
      QuantityType.Time, QuantityType.Time, _
      QuantityType.Area, QuantityType.Area, QuantityType.Area, QuantityType.Area, _
      QuantityType.Volume, QuantityType.Volume, QuantityType.Volume, QuantityType.Volume, _
      QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, QuantityType.LengthToTheFour, _
      QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, QuantityType.Density, _
      QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, QuantityType.RotationalInertia, _
      QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, QuantityType.ForcePerUnitLength, _
      QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, QuantityType.Pressure, _
      QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, QuantityType.ForcePerLengthCubed, _
      QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, QuantityType.ForcePerUnitVelocity, _
      QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, QuantityType.Moment, _
      QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, QuantityType.Power, _
      QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, QuantityType.PowerPerUnitArea, _
      QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, QuantityType.PowerPerUnitVolume, _
      QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, QuantityType.DynamicViscosity, _
      QuantityType.PressureTimesTimeToTheN, QuantityType.PressureTimesTimeToTheN, QuantityType.PressureTimesTimeToTheN, QuantityType.PressureTimesTimeToTheN, QuantityType.PressureTimesTimeToTheN, _
      QuantityType.Velocity, QuantityType.Velocity, QuantityType.Velocity, QuantityType.Velocity, _
      QuantityType.AngularVelocity, QuantityType.AngularVelocity, QuantityType.Frequency, QuantityType.InverseTime, _
      QuantityType.Acceleration, QuantityType.Acceleration, QuantityType.Acceleration, QuantityType.Acceleration, _
      QuantityType.VelocityPotential, QuantityType.VelocityPotential, QuantityType.VelocityPotential, QuantityType.VelocityPotential, _
      QuantityType.FlowRate, QuantityType.FlowRate, QuantityType.FlowRate, QuantityType.FlowRate, _
      QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, QuantityType.HeatFluxPerUnitTemperature, _
      QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, QuantityType.SpecificHeat, _
      QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, QuantityType.StefanBoltzmannConstant, _
      QuantityType.StrainPerUnitTemperature, QuantityType.StrainPerUnitTemperature, _
      QuantityType.Temperature, QuantityType.Temperature, QuantityType.Temperature, QuantityType.Temperature, _
      QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, QuantityType.ThermalConductivity, _
      QuantityType.Current, QuantityType.CurrentPerUnitArea, QuantityType.CurrentPerUnitArea, QuantityType.Voltage, QuantityType.Voltage, QuantityType.Charge, QuantityType.ElectricField, QuantityType.ElectricField, QuantityType.ElectricFluxDensity, QuantityType.ElectricFluxDensity, _
      QuantityType.Resistance, QuantityType.Resistance, QuantityType.Conductivity, QuantityType.Conductivity, _
      QuantityType.Permittivity, QuantityType.Permittivity, QuantityType.Permeability, QuantityType.Permeability, QuantityType.MagneticPotential, QuantityType.MagneticPotential, _
      QuantityType.MagneticFluxDensity, QuantityType.MagneticFluxDensity, QuantityType.MagneticFieldIntensity, QuantityType.MagneticFieldIntensity, _
      QuantityType.Dimensionless, _
      QuantityType.Angle, QuantityType.Angle, QuantityType.Multiple}

   ''' <summary>
   ''' Multiplier from each unit to the SI unit of its quantity, indexed by UnitType with a
   ''' placeholder at 0: SI value = user value × factor. For example r/min has 2π/60, so 60 r/min is
   ''' 2π rad/s, and ° has π/180. Rankine uses 5/9 and 1/°F uses 1.8; Celsius and Fahrenheit hold 0
   ''' and are never read, because both conversion methods handle them with offsets first.
   ''' </summary>
   Private Shared SIConversionFactors As Double() = _
      {Nothing, _
      1, 0.001, 0.000001, 0.000000001, Inch, Foot, _
      1, 0.000001, 4.4482216152605, 0.011521246198, _
      1, 1000, 0.001, PoundMass, 175.12683524647636, 14.593902937206366, _
      1, Minute, _
      1, 0.000001, 0.00064516, 0.09290303999999998, _
      1, 0.000000001, 0.000016387064, 0.02831684659199999, _
      1, 0.000000000001, 4.162314255999999E-07, 0.008630974841241595, _
      1, 1.0E+12, 1000000, 10686895.178201318, 515.3788183931964, 27679.904710203125, _
      1, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 0.0002926396534292, _
      1, 1000, 0.001, 175.12683524647636, 14.593902937206366, PoundMass, _
      1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, _
      1, 1000000000, 1000, 271447.1375263134, 157.08746384624624, 703.0695796391593, _
      1, 1000, 0.001, 175.12683524647636, 14.593902937206366, PoundMass, _
      1, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 0.0002926396534292, _
      1, 0.001, 0.000000001, 0.11298482902761668, 1.3558179483314001, 0.0002926396534292, 0.2930710701722222, _
      1, 1000, 0.001, 175.12683524647636, 14.593902937206366, PoundMass, 3.1545907450630497, _
      1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, _
      1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, _
      1, 1000000, 6894.757293168361, 47.88025898033585, 17.857967322834646, _
      1, 0.001, Inch, Foot, _
      1, 0.10471975511965977, 1, 1, _
      1, 0.001, Inch, Foot, _
      1, 0.000001, 0.00064516, 0.09290303999999998, _
      1, 0.000000001, 0.000016387064, 0.02831684659199999, _
      1, 1000, 0.001, 315.2283034436574, 26.269025286971456, 0.816466266, 5.678263341113489, _
      1, 0.000001, 0.001161288, 0.16722547199999996, 4186.8, _
      1, 1000, 0.001, 1838.4114656834101, 153.20095547361754, 4.761631263311999, 33.115631805373866, _
      1, 1.7999999999999998, _
      1, FahrenheitRatio, 0, 0, _
      1, 0.000001, 8.006798907468898, 0.0207382431564, 1.7307346663713912, _
      1, 1, 1000000, 1, 0.000000001, 1, 1, 0.000001, 1, 1000000, _
      1, 0.000000001, 1, 1.0E+12, 1, 1.0E+12, 1, 0.000001, 1, 0.000001, _
      1, 0.001, 1, 1000, _
      1, _
      1, 0.017453292519943295, _
      1}

   ''' <summary>
   ''' Display and file symbol of each unit, indexed by UnitType with an empty placeholder at 0;
   ''' ToString returns these and the parser matches file text against them exactly, including
   ''' superscripts and the °, μ and Ω characters.
   ''' </summary>
   Private Shared Symbols As String() = { _
   "", _
   "m", "mm", "μm", "nm", "in", "ft", _
   "N", "μN", "lbf", "lb.in/s²", _
   "kg", "t", "g", "lb", "lbf.s²/in", "lbf.s²/ft", _
   "s", "min", _
   "m²", "mm²", "in²", "ft²", _
   "m³", "mm³", "in³", "ft³", _
   "m⁴", "mm⁴", "in⁴", "ft⁴", _
   "kg/m³", "t/mm³", "g/mm³", "lbf.s²/in⁴", "lbf.s²/ft⁴", "lb/in³", _
   "kg.m²", "g.m²", "g.mm²", "lbf.in.s²", "lbf.ft.s²", "lb.in²", _
   "N/m", "N/mm", "mN/m", "lbf/in", "lbf/ft", "lb/s²", _
   "Pa", "MPa", "lbf/in²", "lbf/ft²", "lb/in/s²", _
   "Pa/m", "GPa/m", "Pa/mm", "lbf/in³", "lbf/ft³", "lb/in²/s²", _
   "N.s/m", "N.s/mm", "mN.s/m", "lbf.s/in", "lbf.s/ft", "lb/s", _
   "N.m", "N.mm", "μN.mm", "lbf.in", "lbf.ft", "lb.in²/s²", _
   "W", "mW", "nW", "lbf.in/s", "lbf.ft/s", "lb.in²/s³", "Btu/h", _
   "W/m²", "kW/m²", "mW/m²", "lbf/in/s", "lbf/ft/s", "lb/s³", "Btu/h/ft²", _
   "W/m³", "MW/m³", "lbf/in²/s", "lbf/ft²/s", "lb/in/s³", _
   "Pa.s", "MPa.s", "lbf.s/in²", "lbf.s/ft²", "lb/in/s", _
   "Pa.sⁿ", "MPa.sⁿ", "lbf.sⁿ/in²", "lbf.sⁿ/ft²", "lb.sⁿ/in/s²", _
   "m/s", "mm/s", "in/s", "ft/s", _
   "rad/s", "r/min", "Hz", "1/s", _
   "m/s²", "mm/s²", "in/s²", "ft/s²", _
   "m²/s", "mm²/s", "in²/s", "ft²/s", _
   "m³/s", "mm³/s", "in³/s", "ft³/s", _
   "W/m²/K", "kW/m²/K", "mW/m²/K", "lbf/in/s/°F", "lbf/ft/s/°F", "lb/s³/°F", "Btu/h/ft²/°F", _
   "J/kg/K", "μJ/kg/K", "in²/s²/°F", "ft²/s²/°F", "Btu/lb/°F", _
   "W/m²/K⁴", "kW/m²/K⁴", "mW/m²/K⁴", "lbf/in/s/°R⁴", "lbf/ft/s/°R⁴", "lb/s³/°R⁴", "Btu/h/ft²/°R⁴", _
   "1/K", "1/°F", _
   "K", "°R", "°C", "°F", _
   "W/m/K", "μW/m/K", "lbf/s/°F", "lb.in/s³/°F", "Btu/h/ft/°F", _
   "A", "A/m²", "A/mm²", "V", "nV", "C", "V/m", "μV/m", "C/m²", "C/mm²", _
   "Ω", "nΩ", "S/m", "GS/mm", "F/m", "GF/mm", "H/m", "μH/m", "Wb/m", "μWb/m", _
   "T", "mT", "A/m", "A/mm", _
   "", _
   "rad", "°", "SIunits"}

   ''' <summary>
   ''' SI unit for each quantity, indexed by quantity id with a placeholder at 0. The constructor
   ''' reads it for every instance, and it is the fallback wherever a preset table holds zero.
   ''' </summary>
   Private Shared SIUnits As UnitType() = _
   {Nothing, _
      UnitType.First, UnitType.Kilogram, UnitType.RadianPerSecond, _
      UnitType.NewtonPerMeter, UnitType.Pascal, UnitType.Newton, _
      UnitType.NewtonMeter, UnitType.KilogramPerMeterCubed, UnitType.MeterCubedPerSecond, _
      UnitType.WattPerMeterSquaredPerKelvin, UnitType.Kelvin, UnitType.WattPerMeterCubed, _
      UnitType.Watt, UnitType.Radian, UnitType.PascalPerMeter, UnitType.Unit, _
      UnitType.KilogramMeterSquared, UnitType.MeterPerSecond, UnitType.MeterSquaredPerSecond, _
      UnitType.MeterPerSecondSquared, UnitType.WeberPerMeter, UnitType.SI, UnitType.Second, _
      UnitType.MeterToTheFour, UnitType.MeterSquared, _
      UnitType.InverseKelvin, UnitType.NewtonSecondPerMeter, UnitType.JoulePerKilogramPerKelvin, _
      UnitType.WattPerMeterPerKelvin, UnitType.PascalSecondToTheN, UnitType.PascalSecond, _
      UnitType.Ohm, UnitType.SiemenPerMeter, UnitType.FaradPerMeter, UnitType.HenryPerMeter, _
      UnitType.WattPerMeterSquaredPerKelvinToTheFour, UnitType.WattPerMeterSquared, _
      UnitType.Amp, UnitType.AmpPerMeterSquared, UnitType.Volt, UnitType.Coulomb, _
      UnitType.Tesla, UnitType.AmpPerMeter, UnitType.VoltPerMeter, UnitType.CoulombPerMeterSquared, UnitType.InverseSecond, UnitType.MeterCubed, UnitType.Hertz}

   ''' <summary>
   ''' Preset units of the MmNs system by quantity id, aligned slot for slot with SIUnits; zero
   ''' entries mean no preset, so PredefinedSystem skips them and UnitOfPrefinedSystem falls back to
   ''' SI.
   ''' </summary>
   Private Shared MmNsUnits As UnitType() = _
   {Nothing, _
      UnitType.Millimeter, UnitType.Tonne, UnitType.RadianPerSecond, _
      UnitType.NewtonPerMillimeter, UnitType.MegaPascal, UnitType.Newton, _
      UnitType.NewtonMillimeter, UnitType.TonnePerMillimeterCubed, UnitType.MillimeterCubedPerSecond, _
      UnitType.KiloWattPerMeterSquaredPerKelvin, UnitType.Kelvin, UnitType.MegaWattPerMeterCubed, _
      UnitType.MilliWatt, UnitType.Radian, UnitType.GigaPascalPerMeter, UnitType.Unit, _
      UnitType.GramMeterSquared, UnitType.MillimeterPerSecond, UnitType.MillimeterSquaredPerSecond, _
      UnitType.MillimeterPerSecondSquared, Nothing, Nothing, UnitType.Second, _
      UnitType.MillimeterToTheFour, UnitType.MillimeterSquared, _
      UnitType.InverseKelvin, UnitType.NewtonSecondPerMillimeter, UnitType.NanoJoulePerGramPerKelvin, _
      UnitType.WattPerMeterPerKelvin, UnitType.MegaPascalSecondToTheN, UnitType.MegaPascalSecond, _
      Nothing, Nothing, Nothing, Nothing, _
      UnitType.KiloWattPerMeterSquaredPerKelvinToTheFour, UnitType.KiloWattPerMeterSquared, _
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.InverseSecond, UnitType.MillimeterCubed, UnitType.Hertz}

   ''' <summary>
   ''' Preset units of the Mmgs system, aligned with SIUnits in the same way; apart from the
   ''' placeholder, its only zero entry is the slot where SIUnits holds UnitType.SI.
   ''' </summary>
   Private Shared MmgsUnits As UnitType() = _
   {Nothing, _
      UnitType.Millimeter, UnitType.Gram, UnitType.RadianPerSecond, _
      UnitType.MicroNewtonPerMillimeter, UnitType.Pascal, UnitType.MicroNewton, _
      UnitType.MicroNewtonMillimeter, UnitType.GramPerMillimeterCubed, UnitType.MillimeterCubedPerSecond, _
      UnitType.NanoWattPerMillimeterSquaredPerKelvin, UnitType.Kelvin, UnitType.WattPerMeterCubed, _
      UnitType.NanoWatt, UnitType.Radian, UnitType.PascalPerMillimeter, UnitType.Unit, _
      UnitType.GramMillimeterSquared, UnitType.MillimeterPerSecond, UnitType.MillimeterSquaredPerSecond, _
      UnitType.MillimeterPerSecondSquared, UnitType.NanoVoltSecondPerMillimeter, Nothing, UnitType.Second, _
      UnitType.MillimeterToTheFour, UnitType.MillimeterSquared, _
      UnitType.InverseKelvin, UnitType.MicroNewtonSecondPerMillimeter, UnitType.NanoJoulePerGramPerKelvin, _
      UnitType.NanoWattPerMillimeterPerKelvin, UnitType.PascalSecondToTheN, UnitType.PascalSecond, _
      UnitType.NanoOhm, UnitType.GigaSiemenPerMillimeter, UnitType.GigaFaradPerMillimeter, UnitType.NanoHenryPerMillimeter, _
      UnitType.NanoWattPerMillimeterSquaredPerKelvinToTheFour, UnitType.NanoWattPerMillimeterSquared, _
      UnitType.Amp, UnitType.AmpPerMillimeterSquared, UnitType.NanoVolt, UnitType.Coulomb, _
      UnitType.MilliTesla, UnitType.AmpPerMillimeter, UnitType.NanoVoltPerMillimeter, UnitType.CoulombPerMillimeterSquared, UnitType.InverseSecond, UnitType.MillimeterCubed, UnitType.Hertz}

   ''' <summary>
   ''' Preset units of the Ips system; temperature-related entries use Fahrenheit or Rankine, and
   ''' the temperature slot holds DegreeRankine, which PredefinedSystem can swap for
   ''' DegreeFahrenheit.
   ''' </summary>
   Private Shared IpsUnits As UnitType() = _
   {Nothing, _
      UnitType.Inch, UnitType.PoundForceSecondSquaredPerInch, UnitType.RadianPerSecond, _
      UnitType.PoundForcePerInch, UnitType.PoundForcePerInchSquared, UnitType.PoundForce, _
      UnitType.PoundForceInch, UnitType.PoundForceSecondSquaredPerInchToTheFour, UnitType.InchCubedPerSecond, _
      UnitType.PoundForcePerInchPerSecondPerFahrenheit, UnitType.DegreeRankine, UnitType.PoundForcePerInchSquaredPerSecond, _
      UnitType.PoundForceInchPerSecond, UnitType.Radian, UnitType.PoundForcePerInchCubed, UnitType.Unit, _
      UnitType.PoundForceInchSecondSquared, UnitType.InchPerSecond, UnitType.InchSquaredPerSecond, _
      UnitType.InchPerSecondSquared, Nothing, Nothing, UnitType.Second, _
      UnitType.InchToTheFour, UnitType.InchSquared, _
      UnitType.InverseFahrenheit, UnitType.PoundForceSecondPerInch, UnitType.InchSquaredPerSecondSquaredPerFahrenheit, _
      UnitType.PoundForcePerSecondPerFahrenheit, UnitType.PoundForceSecondToTheNPerInchSquared, UnitType.PoundForceSecondPerInchSquared, _
      Nothing, Nothing, Nothing, Nothing, _
      UnitType.PoundForcePerSecondPerInchPerRankineToTheFour, UnitType.PoundForcePerSecondPerInch, _
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.InverseSecond, UnitType.InchCubed, UnitType.Hertz}

   ''' <summary>
   ''' Foot-based counterpart of IpsUnits, aligned in the same way and with zero entries in the same
   ''' slots.
   ''' </summary>
   Private Shared FpsUnits As UnitType() = _
    {Nothing, _
       UnitType.Foot, UnitType.PoundForceSecondSquaredPerFoot, UnitType.RadianPerSecond, _
       UnitType.PoundForcePerFoot, UnitType.PoundForcePerFootSquared, UnitType.PoundForce, _
       UnitType.PoundForceFoot, UnitType.PoundForceSecondSquaredPerFootToTheFour, UnitType.FootCubedPerSecond, _
       UnitType.PoundForcePerFootPerSecondPerFahrenheit, UnitType.DegreeRankine, UnitType.PoundForcePerFootSquaredPerSecond, _
       UnitType.PoundForceFootPerSecond, UnitType.Radian, UnitType.PoundForcePerFootCubed, UnitType.Unit, _
       UnitType.PoundForceFootSecondSquared, UnitType.FootPerSecond, UnitType.FootSquaredPerSecond, _
       UnitType.FootPerSecondSquared, Nothing, Nothing, UnitType.Second, _
       UnitType.FootToTheFour, UnitType.FootSquared, _
       UnitType.InverseFahrenheit, UnitType.PoundForceSecondPerFoot, UnitType.FootSquaredPerSecondSquaredPerFahrenheit, _
       UnitType.PoundForcePerSecondPerFahrenheit, UnitType.PoundForceSecondToTheNPerFootSquared, UnitType.PoundForceSecondPerFootSquared, _
       Nothing, Nothing, Nothing, Nothing, _
       UnitType.PoundForcePerSecondPerFootPerRankineToTheFour, UnitType.PoundForcePerSecondPerFoot, _
       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.InverseSecond, UnitType.FootCubed, UnitType.Hertz}

   ''' <summary>
   ''' Inch-based preset that expresses mass in pounds (lb) instead of lbf.s²/in, so derived units
   ''' are written with lb, e.g. lb/in³ for density and lb.in² for rotational inertia; its zero
   ''' entries sit in the same slots as in IpsUnits.
   ''' </summary>
   Private Shared IPSmassUnits As UnitType() = _
    {Nothing, _
       UnitType.Inch, UnitType.PoundMass, UnitType.RadianPerSecond, _
       UnitType.PoundPerSecondSquared, UnitType.PoundPerInchPerSecondSquared, UnitType.PoundInchPerSecondSquared, _
       UnitType.PoundInchSquaredPerSecondSquared, UnitType.PoundPerInchCubed, UnitType.InchCubedPerSecond, _
       UnitType.PoundPerSecondCubedPerFahrenheit, UnitType.DegreeRankine, UnitType.PoundPerInchPerSecondCubed, _
       UnitType.PoundInchSquaredPerSecondCubed, UnitType.Radian, UnitType.PoundPerInchSquaredPerSecondSquared, UnitType.Unit, _
       UnitType.PoundInchSquared, UnitType.InchPerSecond, UnitType.InchSquaredPerSecond, _
       UnitType.InchPerSecondSquared, Nothing, Nothing, UnitType.Second, _
       UnitType.InchToTheFour, UnitType.InchSquared, _
       UnitType.InverseFahrenheit, UnitType.PoundPerSecond, UnitType.InchSquaredPerSecondSquaredPerFahrenheit, _
       UnitType.PoundInchPerSecondCubedPerFahrenheit, UnitType.PoundSecondToTheNMinusTwoPerInch, UnitType.PoundPerInchPerSecond, _
       Nothing, Nothing, Nothing, Nothing, _
       UnitType.PoundPerSecondCubedPerRankineToTheFour, UnitType.PoundPerSecondCubed, _
       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UnitType.InverseSecond, UnitType.InchCubed, UnitType.Hertz}

   ''' <summary>
   ''' Dimensional powers of each quantity's SI unit, indexed by quantity id and aligned with
   ''' SIUnits; for example the slot holding Pascal is (-1, 1, -2, 0, 0), which ToString renders as
   ''' kg/m/s². Slot 0 is an all-zero placeholder.
   ''' </summary>
   Private Shared Exponents As DimensionalExponents() = _
   {New DimensionalExponents(), _
      New DimensionalExponents(1, 0, 0, 0, 0), _
      New DimensionalExponents(0, 1, 0, 0, 0), _
      New DimensionalExponents(0, 0, -1, 0, 0), _
      New DimensionalExponents(0, 1, -2, 0, 0), _
      New DimensionalExponents(-1, 1, -2, 0, 0), _
      New DimensionalExponents(1, 1, -2, 0, 0), _
      New DimensionalExponents(2, 1, -2, 0, 0), _
      New DimensionalExponents(-3, 1, 0, 0, 0), _
      New DimensionalExponents(3, 0, -1, 0, 0), _
      New DimensionalExponents(0, 1, -3, 0, -1), _
      New DimensionalExponents(0, 0, 0, 0, 1), _
      New DimensionalExponents(-1, 1, -3, 0, 0), _
      New DimensionalExponents(2, 1, -3, 0, 0), _
      New DimensionalExponents(0, 0, 0, 0, 0), _
      New DimensionalExponents(-2, 1, -2, 0, 0), _
      New DimensionalExponents(0, 0, 0, 0, 0), _
      New DimensionalExponents(2, 1, 0, 0, 0), _
      New DimensionalExponents(1, 0, -1, 0, 0), _
      New DimensionalExponents(2, 0, -1, 0, 0), _
      New DimensionalExponents(1, 0, -2, 0, 0), _
      New DimensionalExponents(1, 1, -2, -1, 0), _
      New DimensionalExponents(55, 55, 55, 55, 55), _
      New DimensionalExponents(0, 0, 1, 0, 0), _
      New DimensionalExponents(4, 0, 0, 0, 0), _
      New DimensionalExponents(2, 0, 0, 0, 0), _
      New DimensionalExponents(0, 0, 0, 0, -1), _
      New DimensionalExponents(0, 1, -1, 0, 0), _
      New DimensionalExponents(2, 0, -2, 0, -1), _
      New DimensionalExponents(1, 1, -3, 0, -1), _
      New DimensionalExponents(55, 55, 55, 55, 55), _
      New DimensionalExponents(-1, 1, -1, 0, 0), _
      New DimensionalExponents(2, 1, -3, -2, 0), _
      New DimensionalExponents(-3, -1, 3, 2, 0), _
      New DimensionalExponents(-3, -1, 4, 2, 0), _
      New DimensionalExponents(1, 1, -2, -2, 0), _
      New DimensionalExponents(0, 1, -3, 0, -4), _
      New DimensionalExponents(0, 1, -3, 0, 0), _
      New DimensionalExponents(0, 0, 0, 1, 0), _
      New DimensionalExponents(-2, 0, 0, 1, 0), _
      New DimensionalExponents(2, 1, -3, -1, 0), _
      New DimensionalExponents(0, 0, 1, 1, 0), _
      New DimensionalExponents(0, 1, -2, -1, 0), _
      New DimensionalExponents(-1, 0, 0, 1, 0), _
      New DimensionalExponents(1, 1, -3, -1, 0), _
      New DimensionalExponents(-2, 0, 1, 1, 0), _
      New DimensionalExponents(0, 0, -1, 0, 0), _
      New DimensionalExponents(3, 0, 0, 0, 0), _
      New DimensionalExponents(0, 0, -1, 0, 0)}
#End Region
End Class
