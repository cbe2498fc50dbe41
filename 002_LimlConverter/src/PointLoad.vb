''' <summary>
''' Defines the numeric codes for point-load kinds and maps each one to the XML element name used in
''' LIML files. NodeTemperatureCollection uses TypeToTypeName to name its temperature elements, so a
''' name returned here is what both its reader and writer look for.
''' </summary>
Friend Module PointLoad

    ''' <summary>
    ''' The values are fixed codes rather than a running count: 7 is listed out of order, and
    ''' MaxTypes shares the value 47 with AccelerationTimesArea.
    ''' </summary>
    Public Enum PointLoadType
        MaxTypes = 47

        Invalid = 0

        ForceX = 1
        ForceY = 2
        ForceZ = 3
        MomX = 4
        MomY = 5
        MomZ = 6

        DisplX = 8
        DisplY = 9
        DisplZ = 10
        RotX = 11
        RotY = 12
        RotZ = 13

        VelX = 14
        VelY = 15
        VelZ = 16
        AngVelX = 17
        AngVelY = 18
        AngVelZ = 19

        AccX = 20
        AccY = 21
        AccZ = 22

        StartVelX = 23
        StartVelY = 24
        StartPressure = 25
        EffectiveViscosity = 26

        Pressure = 27
        Velocity = 28
        FlowRate = 29
        StreamFunction = 30
        VelocityPotential = 31

        Voltage = 32
        Current = 33
        PointCharge = 34

        Temperature = 35
        HeatFlux = 36

        MagneticFieldStrength = 37
        MagneticPotential = 38

        TransformRX = 39
        TransformRY = 40
        TransformRZ = 41

        PointMass = 42
        RotationalInertiaX = 43
        RotationalInertiaY = 44
        RotationalInertiaZ = 45

        NonNewtonianLoad = 7
        ''' <summary>
        ''' This gives 45 + 1 = 46, and the next member gets 45 + 2 = 47.
        ''' </summary>
        ThermalStrainRefTemperature = PointLoadType.RotationalInertiaZ + 1
        AccelerationTimesArea = PointLoadType.RotationalInertiaZ + 2
    End Enum

    ''' <summary>
    ''' Most names are the lowercased member name. The exceptions are Pressure and Temperature,
    ''' which take a "node" prefix, Voltage as "electricpotential", PointCharge as "charge",
    ''' MagneticFieldStrength as "b" and PointMass as "mass".
    ''' </summary>
    Public Function TypeToTypeName(ByVal Type As PointLoadType) As String
        Select Case Type
            Case PointLoadType.ForceX
                Return "forcex"

            Case PointLoadType.ForceY
                Return "forcey"

            Case PointLoadType.ForceZ
                Return "forcez"

            Case PointLoadType.MomX
                Return "momx"

            Case PointLoadType.MomY
                Return "momy"

            Case PointLoadType.MomZ
                Return "momz"

            Case PointLoadType.DisplX
                Return "displx"

            Case PointLoadType.DisplY
                Return "disply"

            Case PointLoadType.DisplZ
                Return "displz"

            Case PointLoadType.VelX
                Return "velx"

            Case PointLoadType.VelY
                Return "vely"

            Case PointLoadType.VelZ
                Return "velz"

            Case PointLoadType.AccX
                Return "accx"

            Case PointLoadType.AccY
                Return "accy"

            Case PointLoadType.AccZ
                Return "accz"

            Case PointLoadType.Pressure
                Return "nodepressure"

            Case PointLoadType.StartVelX
                Return "startvelx"

            Case PointLoadType.StartVelY
                Return "startvely"

            Case PointLoadType.StartPressure
                Return "startpressure"

            Case PointLoadType.EffectiveViscosity
                Return "effectiveviscosity"

            Case PointLoadType.Velocity
                Return "velocity"

            Case PointLoadType.FlowRate
                Return "flowrate"

            Case PointLoadType.Voltage
                Return "electricpotential"

            Case PointLoadType.Current
                Return "current"

            Case PointLoadType.PointCharge
                Return "charge"

            Case PointLoadType.StreamFunction
                Return "streamfunction"

            Case PointLoadType.VelocityPotential
                Return "velocitypotential"

            ' This is the element name NodeTemperatureCollection reads and writes for formats
            ' other than version 7.
            Case PointLoadType.Temperature
                Return "nodetemperature"

            Case PointLoadType.HeatFlux
                Return "heatflux"

            Case PointLoadType.RotX
                Return "rotx"

            Case PointLoadType.RotY
                Return "roty"

            Case PointLoadType.RotZ
                Return "rotz"

            Case PointLoadType.AngVelX
                Return "angvelx"

            Case PointLoadType.AngVelY
                Return "angvely"

            Case PointLoadType.AngVelZ
                Return "angvelz"

            Case PointLoadType.MagneticFieldStrength
                Return "b"

            Case PointLoadType.MagneticPotential
                Return "magneticpotential"

            Case PointLoadType.TransformRX
                Return "transformrx"

            Case PointLoadType.TransformRY
                Return "transformry"

            Case PointLoadType.TransformRZ
                Return "transformrz"

            Case PointLoadType.PointMass
                Return "mass"

            Case PointLoadType.RotationalInertiaX
                Return "rotationalinertiax"

            Case PointLoadType.RotationalInertiaY
                Return "rotationalinertiay"

            Case PointLoadType.RotationalInertiaZ
                Return "rotationalinertiaz"

            ' Invalid, NonNewtonianLoad, ThermalStrainRefTemperature, AccelerationTimesArea (and
            ' so MaxTypes) fall through here, as does any number that is not a member, and callers
            ' get an empty name.
            Case Else
                Return ""
        End Select
    End Function

End Module
