''' <summary>
''' Degree-of-freedom and nodal load types, with their names in model files and messages.
''' </summary>
Public NotInheritable Class PointLoad

    ''' <summary>
    ''' The values index arrays sized 0 to 30 (GeneralDofKnower.DofTypeToDofNumber), so every type
    ''' that can be a solver dof stays at or below 30.
    ''' </summary>
    Public Enum PointLoadType
        Invalid = 0
        ''' <summary>
        ''' What DOFType gives for a name it does not know; the same value as Invalid.
        ''' </summary>
        Undefined = 0

        ForceX = 1
        ForceY = 2
        ForceZ = 3
        MomX = 4
        MomY = 5
        MomZ = 6
        NonNewtonianLoad = 7

        DisplX = 8
        DisplY = 9
        DisplZ = 10
        RotX = 11
        RotY = 12
        RotZ = 13

        VelX = 14
        VelY = 15
        VelZ = 16
        AngularVelX = 17
        AngularVelY = 18
        AngularVelZ = 19

        AccX = 20
        AccY = 21
        AccZ = 22

        Pressure = 23
        ElectricPotential = 24
        Current = 25
        PointCharge = 26
        Temperature = 27
        HeatFlux = 28
        ThermalStrainRefTemperature = 29
        AccelerationTimesArea = 30

        ''' <summary>
        ''' The same value as the last type, AccelerationTimesArea. LoadableQuadraticEigenvalue uses
        ''' it as the companion dof of each pressure dof.
        ''' </summary>
        MaxTypes = 30

        ''' <summary>
        ''' The unknown a thermal Robin (convection) condition acts on: the temperature dof.
        ''' </summary>
        Empty = Temperature
        ''' <summary>
        ''' The unknown an electric Robin condition acts on: the potential dof.
        ''' </summary>
        Flux = ElectricPotential
    End Enum

    ''' <summary>
    ''' Which family of three dofs AxisToDof picks.
    ''' </summary>
    Public Enum VectorDof
        Displ
        Rot
        Vel
        AngularVel
        Acc
    End Enum

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The dof of one family along a global axis, e.g. (Y, Rot) gives RotY. AxisType.None gives
    ''' Invalid.
    ''' </summary>
    Public Shared Function AxisToDof(axis As AxisType, vectorDof As VectorDof) As PointLoadType
        If axis < AxisType.X Or axis > AxisType.Z Then Return PointLoadType.Invalid
        Dim first As PointLoadType
        Select Case vectorDof
            Case VectorDof.Displ : first = PointLoadType.DisplX
            Case VectorDof.Rot : first = PointLoadType.RotX
            Case VectorDof.Vel : first = PointLoadType.VelX
            Case VectorDof.AngularVel : first = PointLoadType.AngularVelX
            Case VectorDof.Acc : first = PointLoadType.AccX
            Case Else : Return PointLoadType.Invalid
        End Select
        Return CType(first + (axis - AxisType.X), PointLoadType)
    End Function

    ''' <summary>
    ''' The axis (1 = X, 2 = Y, 3 = Z) of a directional dof or load, e.g. RotZ and ForceZ give 3.
    ''' Scalar types give 0 (AxisType.None).
    ''' </summary>
    Public Shared Function DofToAxis(dof As PointLoadType) As AxisType
        Select Case dof
            Case PointLoadType.ForceX, PointLoadType.MomX, PointLoadType.DisplX, PointLoadType.RotX, PointLoadType.VelX, PointLoadType.AngularVelX, PointLoadType.AccX
                Return AxisType.X
            Case PointLoadType.ForceY, PointLoadType.MomY, PointLoadType.DisplY, PointLoadType.RotY, PointLoadType.VelY, PointLoadType.AngularVelY, PointLoadType.AccY
                Return AxisType.Y
            Case PointLoadType.ForceZ, PointLoadType.MomZ, PointLoadType.DisplZ, PointLoadType.RotZ, PointLoadType.VelZ, PointLoadType.AngularVelZ, PointLoadType.AccZ
                Return AxisType.Z
            Case Else
                Return AxisType.None
        End Select
    End Function

    ''' <summary>
    ''' The quantity a dof or load is measured in.
    ''' </summary>
    Public Shared Function Quantity(dof As PointLoadType) As QuantityType
        Select Case dof
            Case PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ
                Return QuantityType.Force
            Case PointLoadType.MomX, PointLoadType.MomY, PointLoadType.MomZ
                Return QuantityType.Moment
            Case PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ
                Return QuantityType.Length
            Case PointLoadType.RotX, PointLoadType.RotY, PointLoadType.RotZ
                Return QuantityType.Angle
            Case PointLoadType.VelX, PointLoadType.VelY, PointLoadType.VelZ
                Return QuantityType.Velocity
            Case PointLoadType.AngularVelX, PointLoadType.AngularVelY, PointLoadType.AngularVelZ
                Return QuantityType.AngularVelocity
            Case PointLoadType.AccX, PointLoadType.AccY, PointLoadType.AccZ
                Return QuantityType.Acceleration
            Case PointLoadType.Pressure
                Return QuantityType.Pressure
            Case PointLoadType.ElectricPotential
                Return QuantityType.Voltage
            Case PointLoadType.Current
                Return QuantityType.Current
            Case PointLoadType.PointCharge
                Return QuantityType.Charge
            Case PointLoadType.Temperature, PointLoadType.ThermalStrainRefTemperature
                Return QuantityType.Temperature
            Case PointLoadType.HeatFlux
                Return QuantityType.Power
            Case Else
                Return QuantityType.Dimensionless
        End Select
    End Function

    ''' <summary>
    ''' These strings are element and attribute values in model files, so changing one breaks
    ''' reading existing files, e.g. Temperature maps to "nodetemperature".
    ''' </summary>
    Public Shared Function TypeToTypeName(ByVal type As PointLoadType) As String
        Select Case type
            Case PointLoadType.ForceX : Return "forcex"
            Case PointLoadType.ForceY : Return "forcey"
            Case PointLoadType.ForceZ : Return "forcez"
            Case PointLoadType.MomX : Return "momx"
            Case PointLoadType.MomY : Return "momy"
            Case PointLoadType.MomZ : Return "momz"
            Case PointLoadType.DisplX : Return "displx"
            Case PointLoadType.DisplY : Return "disply"
            Case PointLoadType.DisplZ : Return "displz"
            Case PointLoadType.RotX : Return "rotx"
            Case PointLoadType.RotY : Return "roty"
            Case PointLoadType.RotZ : Return "rotz"
            Case PointLoadType.VelX : Return "velx"
            Case PointLoadType.VelY : Return "vely"
            Case PointLoadType.VelZ : Return "velz"
            Case PointLoadType.AngularVelX : Return "angvelx"
            Case PointLoadType.AngularVelY : Return "angvely"
            Case PointLoadType.AngularVelZ : Return "angvelz"
            Case PointLoadType.AccX : Return "accx"
            Case PointLoadType.AccY : Return "accy"
            Case PointLoadType.AccZ : Return "accz"
            Case PointLoadType.Pressure : Return "nodepressure"
            Case PointLoadType.ElectricPotential : Return "electricpotential"
            Case PointLoadType.Current : Return "current"
            Case PointLoadType.PointCharge : Return "charge"
            Case PointLoadType.Temperature : Return "nodetemperature"
            Case PointLoadType.HeatFlux : Return "heatflux"
            ' Invalid, NonNewtonianLoad, ThermalStrainRefTemperature and AccelerationTimesArea have
            ' no file name.
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Short symbols for messages, tables and constraint equations, e.g. "ux", "rz", "T".
    ''' </summary>
    Public Shared Function TypeToShortTypeName(ByVal type As PointLoadType) As String
        Select Case type
            Case PointLoadType.ForceX : Return "fx"
            Case PointLoadType.ForceY : Return "fy"
            Case PointLoadType.ForceZ : Return "fz"
            Case PointLoadType.MomX : Return "mx"
            Case PointLoadType.MomY : Return "my"
            Case PointLoadType.MomZ : Return "mz"
            Case PointLoadType.DisplX : Return "ux"
            Case PointLoadType.DisplY : Return "uy"
            Case PointLoadType.DisplZ : Return "uz"
            Case PointLoadType.RotX : Return "rx"
            Case PointLoadType.RotY : Return "ry"
            Case PointLoadType.RotZ : Return "rz"
            Case PointLoadType.VelX : Return "vx"
            Case PointLoadType.VelY : Return "vy"
            Case PointLoadType.VelZ : Return "vz"
            Case PointLoadType.AngularVelX : Return "wx"
            Case PointLoadType.AngularVelY : Return "wy"
            Case PointLoadType.AngularVelZ : Return "wz"
            Case PointLoadType.AccX : Return "ax"
            Case PointLoadType.AccY : Return "ay"
            Case PointLoadType.AccZ : Return "az"
            Case PointLoadType.Pressure : Return "p"
            Case PointLoadType.ElectricPotential : Return "V"
            Case PointLoadType.Current : Return "I"
            Case PointLoadType.PointCharge : Return "Q"
            Case PointLoadType.Temperature : Return "T"
            Case PointLoadType.HeatFlux : Return "q"
            Case Else : Return "?"
        End Select
    End Function

    ''' <summary>
    ''' Reads a dof written by TypeToShortTypeName (exact case, since "q" and "Q" differ) or by
    ''' TypeToTypeName (any case, spaces trimmed). "temperature" is accepted for Temperature. Any
    ''' other name gives Undefined (0), which callers check for.
    ''' </summary>
    Public Shared Function DOFType(ByVal name As String) As PointLoadType
        If name Is Nothing Then Return PointLoadType.Undefined
        Dim trimmed = name.Trim()
        If trimmed = "" Then Return PointLoadType.Undefined
        For t = PointLoadType.ForceX To PointLoadType.MaxTypes
            If TypeToShortTypeName(t) = trimmed Then Return t
        Next
        Dim lower = trimmed.ToLowerInvariant()
        If lower = "temperature" Then Return PointLoadType.Temperature
        For t = PointLoadType.ForceX To PointLoadType.MaxTypes
            If TypeToTypeName(t) <> "" AndAlso TypeToTypeName(t) = lower Then Return t
        Next
        Return PointLoadType.Undefined
    End Function

End Class
