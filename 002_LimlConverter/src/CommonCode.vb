' Holds process-wide shared state and constants, and translates between FieldValueType members,
' their lowercase short names and the QuantityType each one is measured in. The Project property
' owns the current project and disposes the one it replaces. The forward name table is built
' lazily on the first call to FieldValueShortName. The reverse table is built from the forward one
' on the first call to FieldValueFromShortName, which forces the forward build itself, so callers
' need not call them in any particular order. FileReadError and FileReadErrorReset share one
' counter that limits how many message boxes a run of reads can raise.
Option Strict On
Option Explicit On
Imports System.Math
Module CommonCode
  ''' <summary>
  ''' Backing store for Project. Only the property setter writes it, so that the previous project is
  ''' always disposed when it is replaced.
  ''' </summary>
  Private _Project As ProjectClass
  Public Property Project As ProjectClass
    Get
      Return _Project
    End Get
    Set(value As ProjectClass)
      ' The setter takes ownership: whatever project was held before is disposed before the new
      ' one is stored. Callers must not keep using an old project after assigning a new one.
      ' Assigning Nothing disposes the current project and leaves none held.
      If _Project IsNot Nothing Then
        _Project.Dispose()
      End If
      _Project = value
    End Set
  End Property

    Public GraphicsWidth As Integer, GraphicsHeight As Integer
  Public GraphicsWindow As IntPtr

  'Fatal errors still throw exceptions which terminate the solver
  Public SolverSucceeded As Boolean
  ''' <summary>
  ''' A single shared generator, so every caller draws from one sequence instead of creating
  ''' separately seeded instances.
  ''' </summary>
  Public RandomNumber As New Random
  'We might as well export good values, with a result that is within .05%
  Public CompactNumberFormat As String = "G4"

  ''' <summary>
  ''' When True, FileReadError returns at once, so no dialog blocks an unattended run.
  ''' </summary>
  Public AutoCloseSolver As Boolean

  Public Const NoValue As Single = 1.0633824E+37F
  Public Const AutoMergeToleranceFactor As Double = 0.0000001

  ''' <summary>
  ''' A custom .NET date format: the T is copied literally and HH is the 24-hour clock. FF writes up
  ''' to two fractional-second digits with trailing zeros dropped, and a zero fraction drops the
  ''' point as well.
  ''' </summary>
  Public Const TIMEFORMAT As String = "yyyy-MM-ddTHH:mm:ss.FF"
  ''' <summary>
  ''' Axis numbers start at 1, not 0, so they must be adjusted before being used as zero-based array
  ''' indexes.
  ''' </summary>
  Public Const X_AXIS As Integer = 1
  Public Const Y_AXIS As Integer = 2
  Public Const Z_AXIS As Integer = 3

  ''' <summary>
  ''' The number of read errors reported since the last FileReadErrorReset. FileReadError compares
  ''' it with MaxFileReadErrors to decide whether to show a dialog.
  ''' </summary>
  Public HadAFileReadError As Integer
  Public Const MaxFileReadErrors As Integer = 5
  ''' <summary>
  ''' Call this before each new read so that its first errors are shown again rather than staying
  ''' suppressed by an earlier read's count.
  ''' </summary>
  Public Sub FileReadErrorReset()
    HadAFileReadError = 0
  End Sub

  ''' <summary>
  ''' The counter is tested before it is incremented. With MaxFileReadErrors = 5, calls made while
  ''' the counter is 0 through 5 show their message, which is six dialogs. The call made at 6 shows
  ''' a single suppression notice, and every later call shows nothing but still increments the
  ''' counter.
  ''' </summary>
  Public Sub FileReadError(ByVal ErrorMessage As String)
    ' In auto-close mode the sub leaves before the increment, so the counter does not advance
    ' while that mode is on.
    If AutoCloseSolver Then Exit Sub
    If HadAFileReadError <= CommonCode.MaxFileReadErrors Then
      MsgBox(ErrorMessage, MsgBoxStyle.Exclamation)
    ElseIf HadAFileReadError = CommonCode.MaxFileReadErrors + 1 Then
      MsgBox("Further errors/warnings suppressed", MsgBoxStyle.Information)
    End If
    HadAFileReadError += 1
  End Sub

  ''' <summary>
  ''' Add this to a Celsius temperature to get kelvin, and subtract it to go back.
  ''' </summary>
  Public Const CelsiusOffset As Double = 273.15
  ''' <summary>
  ''' The Stefan-Boltzmann constant in W/(m²·K⁴), used with absolute (kelvin) temperatures.
  ''' </summary>
  Public Const StefanBoltzmannSI As Double = 5.670373E-08
  ''' <summary>
  ''' The vacuum permeability μ0 = 4π×10⁻⁷ H/m. PI comes from the System.Math import, and the whole
  ''' expression is folded into a constant.
  ''' </summary>
  Public Const PermeabilityOfFreeSpaceSI As Double = 4 * PI / 10000000.0
  ''' <summary>
  ''' Derived as ε0 = 1/(μ0·c²) with c = 299792458 m/s, which gives about 8.854×10⁻¹² F/m. It
  ''' therefore stays consistent with the permeability constant above.
  ''' </summary>
  Public Const PermittivityOfFreeSpaceSI As Double = 1 / (PermeabilityOfFreeSpaceSI * 299792458 ^ 2)

  Public Const Version_Major As Integer = 1
  Public Const Version_Minor As Integer = 0
  Public Const SuppressedLiml As String = "suppressed" 'Can't contain any punctuation marks. Never Case sensitive

  Public Const CurrentSelectionColor As UInt32 = 4278190335
  Public Const BackOfCurrentSelectionColor As UInt32 = 4281545574
  Public Const BackOfNamedSelectionColor As UInt32 = 4284900915
  Public Const ManagerCommentStart As String = "<"
  Public Const ManagerCommentEnd As String = ">"

  ''' <summary>
  ''' Maps each FieldValueType to its short name. It stays Nothing until the first call to
  ''' FieldValueShortName fills it.
  ''' </summary>
  Private FieldValueShortNames As Dictionary(Of FieldValueType, String)
  ''' <summary>
  ''' The inverse of FieldValueShortNames. FieldValueFromShortName builds it from that table on
  ''' first use.
  ''' </summary>
  Private FieldValuesFromShortNames As Dictionary(Of String, FieldValueType)

  ''' <summary>
  ''' On the first call, fills the forward table: first the named entries, then the generated
  ''' laminate entries. Each later call is a plain dictionary lookup.
  ''' </summary>
  Public Function FieldValueShortName(ByVal FieldValueID As FieldValueType) As String
    If FieldValueShortNames Is Nothing Then
      FieldValueShortNames = New Dictionary(Of FieldValueType, String)

      ' Dictionary.Add throws if a key is added twice, so each enum member may appear only once.
      ' Names should also be unique, because the reverse table keeps only one member per name.
      FieldValueShortNames.Add(FieldValueType.StressXX, "stressxx")
      FieldValueShortNames.Add(FieldValueType.StressYY, "stressyy")
      FieldValueShortNames.Add(FieldValueType.StressZZ, "stresszz")
      FieldValueShortNames.Add(FieldValueType.StressXY, "stressxy")
      FieldValueShortNames.Add(FieldValueType.StressYZ, "stressyz")
      FieldValueShortNames.Add(FieldValueType.StressZX, "stresszx")
      FieldValueShortNames.Add(FieldValueType.StressRR, "stressrr")
      FieldValueShortNames.Add(FieldValueType.StressRZ, "stressrz")
      FieldValueShortNames.Add(FieldValueType.StressNormal, "normalstress")
      FieldValueShortNames.Add(FieldValueType.StressVonMises, "vonmises")
      FieldValueShortNames.Add(FieldValueType.StressVonMisesUpper, "vonmisesu")
      FieldValueShortNames.Add(FieldValueType.StressVonMisesBottom, "vonmisesb")
      FieldValueShortNames.Add(FieldValueType.StressVonMisesMembrane, "vonmisesm")
      FieldValueShortNames.Add(FieldValueType.StressVonMisesMax, "vonmisesmax")
      FieldValueShortNames.Add(FieldValueType.StressTresca, "tresca")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal1, "principal1")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal2, "principal2")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal3, "principal3")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal1US, "principal1u")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal2US, "principal2u")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal1BS, "principal1b")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal2BS, "principal2b")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal1Membrane, "principal1m")
      FieldValueShortNames.Add(FieldValueType.StressPrincipal2Membrane, "principal2m")
      FieldValueShortNames.Add(FieldValueType.MomentX, "momx")
      FieldValueShortNames.Add(FieldValueType.MomentY, "momy")
      FieldValueShortNames.Add(FieldValueType.MomentXY, "momxy")
      FieldValueShortNames.Add(FieldValueType.MomentMaxPrincipal, "momprincmax")
      FieldValueShortNames.Add(FieldValueType.MomentMinPrincipal, "momprincmin")
      FieldValueShortNames.Add(FieldValueType.ShearXZ, "shearxz")
      FieldValueShortNames.Add(FieldValueType.ShearYZ, "shearyz")
      FieldValueShortNames.Add(FieldValueType.Angle, "angle")
      FieldValueShortNames.Add(FieldValueType.DisplacementMag, "displmag")
      FieldValueShortNames.Add(FieldValueType.DisplacementX, "displx")
      FieldValueShortNames.Add(FieldValueType.DisplacementY, "disply")
      FieldValueShortNames.Add(FieldValueType.DisplacementZ, "displz")
      FieldValueShortNames.Add(FieldValueType.RotationX, "rotx")
      FieldValueShortNames.Add(FieldValueType.RotationY, "roty")
      FieldValueShortNames.Add(FieldValueType.RotationZ, "rotz")
      FieldValueShortNames.Add(FieldValueType.Temperature, "temperature")
      FieldValueShortNames.Add(FieldValueType.ForceTensile, "tensileforce")
      FieldValueShortNames.Add(FieldValueType.ForceShearLocalY, "sheary")
      FieldValueShortNames.Add(FieldValueType.ForceShearLocalZ, "shearz")
      FieldValueShortNames.Add(FieldValueType.Torsion, "torsion")
      FieldValueShortNames.Add(FieldValueType.BendingMomentLocalY, "bendingmomy")
      FieldValueShortNames.Add(FieldValueType.BendingMomentLocalZ, "bendingmomz")
      FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint1, "stresspt1")
      FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint2, "stresspt2")
      FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint3, "stresspt3")
      FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint4, "stresspt4")
      FieldValueShortNames.Add(FieldValueType.StressLongitudinalUserDefined, "stressptu")
      FieldValueShortNames.Add(FieldValueType.AccelerationMag, "accmag")
      FieldValueShortNames.Add(FieldValueType.AccelerationX, "accx")
      FieldValueShortNames.Add(FieldValueType.AccelerationY, "accy")
      FieldValueShortNames.Add(FieldValueType.AccelerationZ, "accz")
      FieldValueShortNames.Add(FieldValueType.VelocityMag, "velmag")
      FieldValueShortNames.Add(FieldValueType.VelocityX, "velx")
      FieldValueShortNames.Add(FieldValueType.VelocityY, "vely")
      FieldValueShortNames.Add(FieldValueType.VelocityZ, "velz")
      FieldValueShortNames.Add(FieldValueType.Pressure, "pressure")
      FieldValueShortNames.Add(FieldValueType.VelocityPotential, "velocitypotential")
      FieldValueShortNames.Add(FieldValueType.StreamFunction, "streamfunction")
      FieldValueShortNames.Add(FieldValueType.Vorticity, "vorticity")
      FieldValueShortNames.Add(FieldValueType.ElectricVoltage, "electricpotential")
      FieldValueShortNames.Add(FieldValueType.ElectricCurrent, "current")
      FieldValueShortNames.Add(FieldValueType.AverageVelocity, "averagevelocity")
      FieldValueShortNames.Add(FieldValueType.Velocity, "velocity")
      FieldValueShortNames.Add(FieldValueType.FlowRate, "flowrate")
      FieldValueShortNames.Add(FieldValueType.dPdX, "dpdx")
      FieldValueShortNames.Add(FieldValueType.dPdY, "dpdy")
      FieldValueShortNames.Add(FieldValueType.dZdX, "dzdx")
      FieldValueShortNames.Add(FieldValueType.dZdY, "dzdy")
      FieldValueShortNames.Add(FieldValueType.dBdX, "dbdx")
      FieldValueShortNames.Add(FieldValueType.dBdY, "dbdy")
      FieldValueShortNames.Add(FieldValueType.MagneticFieldStrength, "b")
      FieldValueShortNames.Add(FieldValueType.HeatFluxMag, "heatfluxmag")
      FieldValueShortNames.Add(FieldValueType.HeatFluxX, "heatfluxx")
      FieldValueShortNames.Add(FieldValueType.HeatFluxY, "heatfluxy")
      FieldValueShortNames.Add(FieldValueType.HeatFluxZ, "heatfluxz")
      FieldValueShortNames.Add(FieldValueType.CurrentDensityMag, "currentdensitymag")
      FieldValueShortNames.Add(FieldValueType.CurrentDensityX, "currentdensityx")
      FieldValueShortNames.Add(FieldValueType.CurrentDensityY, "currentdensityy")
      FieldValueShortNames.Add(FieldValueType.CurrentDensityZ, "currentdensityz")
      FieldValueShortNames.Add(FieldValueType.ElectricFieldMag, "electricfieldmag")
      FieldValueShortNames.Add(FieldValueType.ElectricFieldX, "electricfieldx")
      FieldValueShortNames.Add(FieldValueType.ElectricFieldY, "electricfieldy")
      FieldValueShortNames.Add(FieldValueType.ElectricFieldZ, "electricfieldz")
      FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityMag, "electricfluxdensitymag")
      FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityX, "electricfluxdensityx")
      FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityY, "electricfluxdensityy")
      FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityZ, "electricfluxdensityz")
      FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityMag, "bmag")
      FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityX, "bx")
      FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityY, "by")
      FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityMag, "hmag")
      FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityX, "hx")
      FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityY, "hy")
      FieldValueShortNames.Add(FieldValueType.MagneticFluxLines, "magneticfluxlines")
      FieldValueShortNames.Add(FieldValueType.PowerDensity, "powerdensity")
      FieldValueShortNames.Add(FieldValueType.EnergyDensity, "energydensity")
      FieldValueShortNames.Add(FieldValueType.TwistAngle, "twistangle")
      FieldValueShortNames.Add(FieldValueType.Custom1, "custom1")

      ' A second block of explicit entries. These are still below the laminate range, so
      ' FieldValueQuantity must list each of them in its Select Case as well.
      FieldValueShortNames.Add(FieldValueType.VorticityMag, "vorticitymag")
      FieldValueShortNames.Add(FieldValueType.VorticityX, "vorticityx")
      FieldValueShortNames.Add(FieldValueType.VorticityY, "vorticityy")
      FieldValueShortNames.Add(FieldValueType.VorticityZ, "vorticityz")
      FieldValueShortNames.Add(FieldValueType.StressUU, "stressuu")
      FieldValueShortNames.Add(FieldValueType.StressVV, "stressvv")
      FieldValueShortNames.Add(FieldValueType.StressUV, "stressuv")
      FieldValueShortNames.Add(FieldValueType.MomentU, "momentu")
      FieldValueShortNames.Add(FieldValueType.MomentV, "momentv")
      FieldValueShortNames.Add(FieldValueType.MomentUV, "momentuv")
      FieldValueShortNames.Add(FieldValueType.ShearUW, "shearuw")
      FieldValueShortNames.Add(FieldValueType.ShearVW, "shearvw")
      FieldValueShortNames.Add(FieldValueType.DynamicPressure, "dynamicpressure")
      FieldValueShortNames.Add(FieldValueType.ReactionForceX, "reactionforcex")
      FieldValueShortNames.Add(FieldValueType.ReactionForceY, "reactionforcey")
      FieldValueShortNames.Add(FieldValueType.ReactionForceZ, "reactionforcez")
      FieldValueShortNames.Add(FieldValueType.ReactionMomentX, "reactionmomx")
      FieldValueShortNames.Add(FieldValueType.ReactionMomentY, "reactionmomy")
      FieldValueShortNames.Add(FieldValueType.ReactionMomentZ, "reactionmomz")


      'All of the laminate values, with short names B1U1 to B40U6
      For LaminateNumber As Integer = 1 To 40
        'B1..
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 1, FieldValueType), "lamp1b" & CStr(LaminateNumber))
        ' With the line above, this generates six codes for each of 40 laminates: code = 200 +
        ' (n−1)·6 + k, with k from 1 to 6. For n = 1 that gives 201 to 206 (lamp1b1, lamp2b1,
        ' lamuvb1, lamp1u1, lamp2u1, lamuvu1). For n = 40 the base is 200 + 39·6 = 434, giving 435
        ' to 440. CType lets these integers become FieldValueType values even where the enum has
        ' no named member for them.
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 2, FieldValueType), "lamp2b" & CStr(LaminateNumber))
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 3, FieldValueType), "lamuvb" & CStr(LaminateNumber))
        'U1...
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 4, FieldValueType), "lamp1u" & CStr(LaminateNumber))
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 5, FieldValueType), "lamp2u" & CStr(LaminateNumber))
        FieldValueShortNames.Add(CType(200 + (LaminateNumber - 1) * 6 + 6, FieldValueType), "lamuvu" & CStr(LaminateNumber))
      Next LaminateNumber
    End If
    ' The indexer throws KeyNotFoundException for any value without an entry. One example is
    ' FieldValueType.None, which the table never adds.
    Return FieldValueShortNames(FieldValueID)
  End Function

  ''' <summary>
  ''' Returns FieldValueType.None for an unknown name instead of throwing, unlike
  ''' FieldValueShortName.
  ''' </summary>
  Public Function FieldValueFromShortName(ByVal FieldValueName As String) As FieldValueType
    If FieldValuesFromShortNames Is Nothing Then
      FieldValuesFromShortNames = New Dictionary(Of String, FieldValueType)
      'Default the short names
      FieldValueShortName(FieldValueType.DisplacementX)
      ' Both tables hold the same set of pairs, including the 240 laminate codes, so any name
      ' FieldValueShortName returns converts back to the same member.
      For Each FieldValueID As FieldValueType In FieldValueShortNames.Keys
        ' Assignment is used rather than Add, so a duplicated name would not throw. Instead it
        ' would silently map to whichever member the enumeration reaches last.
        FieldValuesFromShortNames(FieldValueShortNames(FieldValueID)) = FieldValueID
      Next FieldValueID
    End If

    ' The default string comparer is case-sensitive, so "stressxx" matches but "StressXX" returns
    ' None, and so does an empty string. Only the Boolean result of TryGetValue is used, and the
    ' value is then read by a second lookup.
    If Not FieldValuesFromShortNames.TryGetValue(FieldValueName, Nothing) Then
      Return FieldValueType.None
    End If
    Return FieldValuesFromShortNames(FieldValueName)
  End Function

  ''' <summary>
  ''' Gives the quantity used to interpret a field value's units. Generated laminate codes are
  ''' handled by the range test, and every other member needs its own Case.
  ''' </summary>
  Public Function FieldValueQuantity(ByVal fieldValueID As FieldValueType) As QuantityType
    ' The test is strictly greater than 200, so the whole generated range 201 to 440 returns
    ' Pressure. Code 205 (lamuvb1), for example, gives Pressure. Codes above 440 also take this
    ' branch even though they have no short name, while 200 itself goes on to the Select Case.
    If CInt(fieldValueID) > 200 Then
      Return QuantityType.Pressure
    End If
    Select Case fieldValueID
      Case FieldValueType.StressXX : Return QuantityType.Pressure
      Case FieldValueType.StressYY : Return QuantityType.Pressure
      Case FieldValueType.StressZZ : Return QuantityType.Pressure
      Case FieldValueType.StressXY : Return QuantityType.Pressure
      Case FieldValueType.StressYZ : Return QuantityType.Pressure
      Case FieldValueType.StressZX : Return QuantityType.Pressure
      Case FieldValueType.StressRR : Return QuantityType.Pressure
      Case FieldValueType.StressRZ : Return QuantityType.Pressure
      Case FieldValueType.StressNormal : Return QuantityType.Pressure
      Case FieldValueType.StressVonMises : Return QuantityType.Pressure
      Case FieldValueType.StressVonMisesUpper : Return QuantityType.Pressure
      Case FieldValueType.StressVonMisesBottom : Return QuantityType.Pressure
      Case FieldValueType.StressVonMisesMembrane : Return QuantityType.Pressure
      Case FieldValueType.StressVonMisesMax : Return QuantityType.Pressure
      Case FieldValueType.StressTresca : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal1 : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal2 : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal3 : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal1US : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal2US : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal1BS : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal2BS : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal1Membrane : Return QuantityType.Pressure
      Case FieldValueType.StressPrincipal2Membrane : Return QuantityType.Pressure
      Case FieldValueType.MomentX : Return QuantityType.Force
      Case FieldValueType.MomentY : Return QuantityType.Force
      Case FieldValueType.MomentXY : Return QuantityType.Force
      ' Unlike MomentX, MomentY and MomentXY, which return Force, the principal moments return
      ' Multiple.
      Case FieldValueType.MomentMaxPrincipal : Return QuantityType.Multiple
      Case FieldValueType.MomentMinPrincipal : Return QuantityType.Multiple
      Case FieldValueType.ShearXZ : Return QuantityType.Pressure
      Case FieldValueType.ShearYZ : Return QuantityType.Pressure
      Case FieldValueType.Angle : Return QuantityType.Angle
      Case FieldValueType.DisplacementMag : Return QuantityType.First
      Case FieldValueType.DisplacementX : Return QuantityType.First
      Case FieldValueType.DisplacementY : Return QuantityType.First
      Case FieldValueType.DisplacementZ : Return QuantityType.First
      Case FieldValueType.RotationX : Return QuantityType.Angle
      Case FieldValueType.RotationY : Return QuantityType.Angle
      Case FieldValueType.RotationZ : Return QuantityType.Angle
      Case FieldValueType.Temperature : Return QuantityType.Temperature
      Case FieldValueType.ForceTensile : Return QuantityType.Force
      Case FieldValueType.ForceShearLocalY : Return QuantityType.Force
      Case FieldValueType.ForceShearLocalZ : Return QuantityType.Force
      Case FieldValueType.Torsion : Return QuantityType.Moment
      Case FieldValueType.BendingMomentLocalY : Return QuantityType.Moment
      Case FieldValueType.BendingMomentLocalZ : Return QuantityType.Moment
      Case FieldValueType.StressLongitudinalPoint1 : Return QuantityType.Pressure
      Case FieldValueType.StressLongitudinalPoint2 : Return QuantityType.Pressure
      Case FieldValueType.StressLongitudinalPoint3 : Return QuantityType.Pressure
      Case FieldValueType.StressLongitudinalPoint4 : Return QuantityType.Pressure
      Case FieldValueType.StressLongitudinalUserDefined : Return QuantityType.Pressure

      Case FieldValueType.AccelerationMag : Return QuantityType.Acceleration
      Case FieldValueType.AccelerationX : Return QuantityType.Acceleration
      Case FieldValueType.AccelerationY : Return QuantityType.Acceleration
      Case FieldValueType.AccelerationZ : Return QuantityType.Acceleration
      Case FieldValueType.VelocityMag : Return QuantityType.Velocity
      Case FieldValueType.VelocityX : Return QuantityType.Velocity
      Case FieldValueType.VelocityY : Return QuantityType.Velocity
      Case FieldValueType.VelocityZ : Return QuantityType.Velocity

      Case FieldValueType.Pressure : Return QuantityType.Pressure
      Case FieldValueType.VelocityPotential : Return QuantityType.VelocityPotential

      Case FieldValueType.StreamFunction : Return QuantityType.Multiple
      Case FieldValueType.Vorticity : Return QuantityType.Multiple

      Case FieldValueType.ElectricVoltage : Return QuantityType.Voltage
      Case FieldValueType.ElectricCurrent : Return QuantityType.Current

      Case FieldValueType.AverageVelocity : Return QuantityType.Velocity
      Case FieldValueType.Velocity : Return QuantityType.Velocity
      Case FieldValueType.FlowRate : Return QuantityType.FlowRate
      ' A pressure gradient has units of N/m² per metre, that is N/m³, hence force per length
      ' cubed.
      Case FieldValueType.dPdX : Return QuantityType.ForcePerLengthCubed
      Case FieldValueType.dPdY : Return QuantityType.ForcePerLengthCubed
      ' Surface slopes are length divided by length, so they carry no unit.
      Case FieldValueType.dZdX : Return QuantityType.Dimensionless
      Case FieldValueType.dZdY : Return QuantityType.Dimensionless
      Case FieldValueType.dBdX : Return QuantityType.Multiple
      Case FieldValueType.dBdY : Return QuantityType.Multiple

      Case FieldValueType.MagneticFieldStrength : Return QuantityType.Multiple

      Case FieldValueType.HeatFluxMag : Return QuantityType.PowerPerUnitArea
      Case FieldValueType.HeatFluxX : Return QuantityType.PowerPerUnitArea
      Case FieldValueType.HeatFluxY : Return QuantityType.PowerPerUnitArea
      Case FieldValueType.HeatFluxZ : Return QuantityType.PowerPerUnitArea

      Case FieldValueType.CurrentDensityMag : Return QuantityType.CurrentPerUnitArea
      Case FieldValueType.CurrentDensityX : Return QuantityType.CurrentPerUnitArea
      Case FieldValueType.CurrentDensityY : Return QuantityType.CurrentPerUnitArea
      Case FieldValueType.CurrentDensityZ : Return QuantityType.CurrentPerUnitArea

      Case FieldValueType.ElectricFieldMag : Return QuantityType.ElectricField
      Case FieldValueType.ElectricFieldX : Return QuantityType.ElectricField
      Case FieldValueType.ElectricFieldY : Return QuantityType.ElectricField
      Case FieldValueType.ElectricFieldZ : Return QuantityType.ElectricField

      Case FieldValueType.ElectricFluxDensityMag : Return QuantityType.ElectricFluxDensity
      Case FieldValueType.ElectricFluxDensityX : Return QuantityType.ElectricFluxDensity
      Case FieldValueType.ElectricFluxDensityY : Return QuantityType.ElectricFluxDensity
      Case FieldValueType.ElectricFluxDensityZ : Return QuantityType.ElectricFluxDensity

      Case FieldValueType.MagneticFluxDensityMag : Return QuantityType.MagneticFluxDensity
      Case FieldValueType.MagneticFluxDensityX : Return QuantityType.MagneticFluxDensity
      Case FieldValueType.MagneticFluxDensityY : Return QuantityType.MagneticFluxDensity

      Case FieldValueType.MagneticFieldIntensityMag : Return QuantityType.MagneticFieldIntensity
      Case FieldValueType.MagneticFieldIntensityX : Return QuantityType.MagneticFieldIntensity
      Case FieldValueType.MagneticFieldIntensityY : Return QuantityType.MagneticFieldIntensity

      Case FieldValueType.MagneticFluxLines : Return QuantityType.MagneticPotential

      Case FieldValueType.PowerDensity : Return QuantityType.PowerPerUnitVolume
      ' Energy per unit volume (J/m³) has the same units as pressure (N/m²), so energy density is
      ' reported as Pressure.
      Case FieldValueType.EnergyDensity : Return QuantityType.Pressure
      Case FieldValueType.TwistAngle : Return QuantityType.Angle

      Case FieldValueType.Custom1 : Return QuantityType.Multiple

      ' Vorticity components are velocity divided by length, which reduces to one over time. The
      ' scalar Vorticity member above returns Multiple instead.
      Case FieldValueType.VorticityMag : Return QuantityType.InverseTime
      Case FieldValueType.VorticityX : Return QuantityType.InverseTime
      Case FieldValueType.VorticityY : Return QuantityType.InverseTime
      Case FieldValueType.VorticityZ : Return QuantityType.InverseTime
      Case FieldValueType.StressUU : Return QuantityType.Pressure
      Case FieldValueType.StressVV : Return QuantityType.Pressure
      Case FieldValueType.StressUV : Return QuantityType.Pressure
      Case FieldValueType.MomentU : Return QuantityType.Force
      Case FieldValueType.MomentV : Return QuantityType.Force
      Case FieldValueType.MomentUV : Return QuantityType.Force
      Case FieldValueType.ShearUW : Return QuantityType.ForcePerUnitLength
      Case FieldValueType.ShearVW : Return QuantityType.ForcePerUnitLength
      Case FieldValueType.DynamicPressure : Return QuantityType.Pressure
      Case FieldValueType.ReactionForceX : Return QuantityType.Force
      Case FieldValueType.ReactionForceY : Return QuantityType.Force
      Case FieldValueType.ReactionForceZ : Return QuantityType.Force
      Case FieldValueType.ReactionMomentX : Return QuantityType.Moment
      Case FieldValueType.ReactionMomentY : Return QuantityType.Moment
      Case FieldValueType.ReactionMomentZ : Return QuantityType.Moment

      ' Any value of 200 or less that has no Case here throws a generic Exception. A new enum
      ' member in that range therefore needs a Case here and an entry in the short-name table.
      Case Else : Throw New Exception("E735473")
    End Select
  End Function


End Module
